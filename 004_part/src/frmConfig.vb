''' <summary>
''' コマンドの編集画面。保存するまで ConfigManager.CommandList には反映しない
''' </summary>
Public Class frmConfig

    Private Const THIS As String = "frmConfig."
    ''' <summary>
    ''' This working list stays aligned index for index with lstCommand.Items, and every edit
    ''' changes both at the same index.
    ''' </summary>
    Private Commands As New ArrayList

    Private Sub frmConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Util.startOf(THIS & "frmConfig_Load")
        Me.Icon = AppInitializer.f.Icon
        ' Copying the list means additions, deletions and reordering leave
        ' ConfigManager.CommandList untouched until save.
        Commands = New ArrayList(ConfigManager.CommandList)
        lstCommand.Items.Clear()
        For Each c As ConfigManager.CommandInfo In Commands
            lstCommand.Items.Add(c.Command)
        Next
        Util.endOf(THIS & "frmConfig_Load")
    End Sub

    Private Sub lstCommand_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstCommand.SelectedIndexChanged
        ' Clearing the selection also raises this event with -1, which is ignored.
        If lstCommand.SelectedIndex < 0 Then Return
        Dim c As ConfigManager.CommandInfo = Commands(lstCommand.SelectedIndex)
        txtCommand.Text = c.Command
        txtExecutionPath.Text = c.ExecutionPath
        cmdEdit.Enabled = True
        cmdHR.Enabled = True
        cmdDelete.Enabled = True
    End Sub

    Private Function inputCommand() As ConfigManager.CommandInfo
        Dim c As New ConfigManager.CommandInfo
        c.Command = txtCommand.Text
        c.ExecutionPath = txtExecutionPath.Text
        c.WorkDirectory = ""
        Return c
    End Function

    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        ' A command with an empty name is never added.
        If txtCommand.Text = "" Then Return
        Commands.Add(inputCommand())
        lstCommand.Items.Add(txtCommand.Text)
        ' Selecting the new row raises SelectedIndexChanged, which fills the text boxes and
        ' enables edit, separator and delete.
        lstCommand.SelectedIndex = lstCommand.Items.Count - 1
    End Sub

    Private Sub cmdEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        Dim idx As Integer = lstCommand.SelectedIndex
        If idx < 0 Or txtCommand.Text = "" Then Return
        ' 作業フォルダと非表示の指定はそのまま残す
        Dim c As ConfigManager.CommandInfo = Commands(idx)
        c.Command = txtCommand.Text
        c.ExecutionPath = txtExecutionPath.Text
        ' Storing c back keeps the change in the list whatever kind of type CommandInfo is.
        Commands(idx) = c
        lstCommand.Items(idx) = c.Command
    End Sub

    ''' <summary>選択中の行の前に区切り線を入れる（選択がなければ末尾）</summary>
    Private Sub cmdHR_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdHR.Click
        Dim c As New ConfigManager.CommandInfo
        c.Command = "[区切り線]"
        c.ExecutionPath = ""
        c.WorkDirectory = ""
        Dim idx As Integer = lstCommand.SelectedIndex
        ' With nothing selected, an index of Count makes Insert append at the end.
        If idx < 0 Then idx = Commands.Count
        Commands.Insert(idx, c)
        lstCommand.Items.Insert(idx, c.Command)
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim idx As Integer = lstCommand.SelectedIndex
        ' Delete does nothing without a selection.
        If idx < 0 Then Return
        Commands.RemoveAt(idx)
        lstCommand.Items.RemoveAt(idx)
    End Sub

    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Util.startOf(THIS & "cmdSave_Click")
        ' The working list itself is handed over and then written out by saveAppConfig.
        ConfigManager.CommandList = Commands
        ConfigManager.saveAppConfig()
        Me.Close()
        AppInitializer.reStart(False, False, "CMD/設定保存")
        Util.endOf(THIS & "cmdSave_Click")
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Closing without saving discards every edit, since only the working copy was changed.
        Me.Close()
    End Sub

End Class
