' Shows a touch-style command picker that slides down from above the screen, lists the main form's
' context-menu commands as large icons, and passes a picked or typed command to the command
' executer. Loading sizes the panel and fills the list, and showing animates it down to the
' configured top. Picking an item, or pressing Enter on text, stores the text in TempCommand and
' starts AsyncTimer, whose tick hides the panel and runs the command. Hiding starts HideTimer,
' which slides the panel back up and closes it; Escape and the cancel button can also hide the
' main input and output forms, depending on configuration.
Imports System.Threading

Public Class frmListView

    ''' <summary>
    ''' Final Top where the slide-in stops, read once when the form is created.
    ''' </summary>
    Private TargetTop As Integer = ConfigManager.AppConf.Item("PREF/TOUCH_TOP")
    ''' <summary>
    ''' Holds the chosen command text from the click or selection until the AsyncTimer tick uses it
    ''' and clears it.
    ''' </summary>
    Private TempCommand As String = ""

#Region "フォームサイズ分周検知制御"
    Private Sub frmListView_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        reloadAll()
    End Sub
#End Region

    Private Sub frmListView_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        showForm()
    End Sub

    ''' <summary>
    ''' Starting from Top = -Height (set by reloadAll), the first loop moves down in growing steps
    ''' of 5, 10, 15 and so on, so the panel accelerates. With Height 300 and target 100, the tops
    ''' are -295, -285, -270 … 90, 155. DoEvents lets the window repaint between steps.
    ''' </summary>
    Public Sub showForm()

        Me.Left = AppInitializer.f.Left + ConfigManager.AppConf.Item("PREF/TOUCH_LEFT")
        Me.Show()
        Dim slideStep As Long
        While Me.Top <= TargetTop
            slideStep += 5
            Me.Top = Me.Top + slideStep
            Application.DoEvents()
            Thread.Sleep(1)
        End While
        ' The accelerating loop overshoots the target, so this loop backs up 5 pixels at a time
        ' (155 to 100 in the example), and the next line snaps to the exact value.
        While Me.Top > TargetTop
            Me.Top = Me.Top - 5
            Application.DoEvents()
            Thread.Sleep(1)
        End While
        Me.Top = TargetTop
        Activate()
    End Sub

    Public Sub reloadAll()

        Me.Width = ConfigManager.AppConf.Item("PREF/TOUCH_WIDTH")
        Me.Height = ConfigManager.AppConf.Item("PREF/TOUCH_HEIGHT")

        ' Places the panel fully above the screen so that showForm's slide starts out of sight.
        Me.Top = Me.Height * -1

        ' Both buttons are squares as tall as the text box. The top row is cancel, then the text
        ' box, then execute, with 2-pixel gaps and margins.
        cmdExecute.Size = New Size(txtCommand.Height, txtCommand.Height)
        cmdCancel.Size = cmdExecute.Size

        cmdCancel.Location = New Point(2, 2)
        txtCommand.Location = New Point(cmdCancel.Right + 2, 2)
        ' Client width minus two margins, two gaps and both button widths leaves the text box
        ' exactly the space between the buttons.
        txtCommand.Width = Me.ClientSize.Width - 2 - cmdCancel.Width - cmdExecute.Width - 2 - 2

        cmdExecute.Top = 2
        cmdExecute.Left = txtCommand.Right + 2

        lstCommand.Location = New Point(2, txtCommand.Bottom + 2)
        lstCommand.Width = Me.ClientSize.Width - 2 - 2
        lstCommand.Height = Me.ClientSize.Height - txtCommand.Bottom - 2 - 2

        Icon = AppInitializer.f.Icon
        cmdExecute.Image = AppInitializer.f.Icon.ToBitmap

        ' Clears both the list and the image list, so calling reloadAll again does not duplicate
        ' entries.
        lstCommand.Items.Clear()
        lstCommand.View = View.LargeIcon
        lstCommand.LargeImageList = imgListIcon
        imgListIcon.Images.Clear()
        imgListIcon.ImageSize = New Size(32, 32)
        imgListIcon.ColorDepth = ColorDepth.Depth32Bit
        loadCommandData()

        txtCommand.AutoCompleteCustomSource.Clear()
        ' Shares the autocomplete list of whichever input box is active in the current mode.
        If ConfigManager.SimpleMode = False Then
            txtCommand.AutoCompleteCustomSource = My.Forms.frmInput.txtCommand.AutoCompleteCustomSource
        Else
            txtCommand.AutoCompleteCustomSource = AppInitializer.f.txtCommand.AutoCompleteCustomSource
        End If
    End Sub

    Private Sub loadCommandData()

        Dim SourceMenu As ToolStripItemCollection = AppInitializer.f.ContextMenuStrip1.Items

        Dim item As Object
        For Each item In SourceMenu
            If TypeOf (item) Is ToolStripMenuItem Then
                Dim TargetItem As ToolStripMenuItem = item
                ' Takes only top-level items without submenus, skips the one tagged $TTPC_TOUCH,
                ' and uses the app icon when an item has no image. The image is keyed by the item
                ' text, which the ListViewItem then uses as its image key.
                If TargetItem.HasDropDownItems = False And TargetItem.Tag <> "$TTPC_TOUCH" Then
                    If Not (TargetItem.Image Is Nothing) Then
                        imgListIcon.Images.Add(TargetItem.Text, TargetItem.Image)
                    Else
                        imgListIcon.Images.Add(TargetItem.Text, My.Resources.appicon)
                    End If

                    lstCommand.Items.Add(New ListViewItem(TargetItem.Text, TargetItem.Text))
                End If
            End If
        Next

    End Sub

#Region "リストビューテクニック"

    Private Sub lstCommand_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstCommand.SelectedIndexChanged

        ' Changing the selection fires this event once with no items selected, so acting only on
        ' exactly one avoids running a command twice or with nothing chosen.
        If lstCommand.SelectedItems.Count = 1 Then
            TempCommand = lstCommand.SelectedItems(0).Text
            executeCommand()
        End If

    End Sub

#End Region

    Private Sub cmdExecute_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExecute.Click

        If txtCommand.Text = "" Then
            Return
        Else
            TempCommand = txtCommand.Text
            executeCommand()
            txtCommand.Text = ""
        End If

    End Sub

    Private Sub executeCommand()
        ' Defers the work to the timer, so the calling event handler returns before the form is
        ' hidden and the command runs.
        AsyncTimer.Enabled = True
    End Sub

    Private Sub AsyncTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AsyncTimer.Tick
        AsyncTimer.Enabled = False

        ' Copy first, then clear, so a later trigger cannot reuse a stale command.
        Dim CopyCommand As String = TempCommand
        TempCommand = ""
        hideForm()

        If ConfigManager.SimpleMode = False Then
            My.Forms.frmInput.invokeCommandExecuter(CopyCommand)
        Else
            AppInitializer.f.invokeCommandExecuter(CopyCommand)
        End If

    End Sub

#Region "キーボード入力"

    Private Sub txtCommand_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCommand.KeyDown

        Select Case e.KeyCode

            Case Keys.Enter
                Util.log("エンターキーを受け付けました", "")
                If txtCommand.Text <> "" Then
                    cmdExecute_Click(sender, e)
                End If

            Case Keys.Escape
                Util.log("エスケープキーを受け付けました", "")
                hideForm(True)

        End Select

    End Sub

#End Region

    ''' <summary>
    ''' Always starts the slide-out. When hideModel is True, it also stops the main form's timers
    ''' and applies ESCAPE_ACTION: "1" clears and hides the input and output forms, "2" leaves them
    ''' as they are, and any other value also hides the main form. In simple mode, any value but "2"
    ''' clears and hides the main form.
    ''' </summary>
    Public Sub hideForm(Optional ByVal hideModel As Boolean = False)

        HideTimer.Enabled = True
        If hideModel Then

            AppInitializer.f.KakureTimer.Enabled = False
            AppInitializer.f.ClickTimer.Enabled = False
            If ConfigManager.SimpleMode = False Then
                If ConfigManager.AppConf.Item("PREF/ESCAPE_ACTION") = "1" Then
                    My.Forms.frmInput.txtCommand.Text = ""
                    My.Forms.frmOutput.txtMessage.Text = ""
                    My.Forms.frmOutput.Hide()
                    My.Forms.frmOutputBack.Hide()
                    My.Forms.frmInput.Hide()
                    My.Forms.frmInputBack.Hide()
                ElseIf ConfigManager.AppConf.Item("PREF/ESCAPE_ACTION") = "2" Then
                Else
                    My.Forms.frmInput.txtCommand.Text = ""
                    My.Forms.frmOutput.txtMessage.Text = ""
                    My.Forms.frmOutput.Hide()
                    My.Forms.frmOutputBack.Hide()
                    My.Forms.frmInput.Hide()
                    My.Forms.frmInputBack.Hide()
                    AppInitializer.f.Hide()
                End If
            Else
                If ConfigManager.AppConf.Item("PREF/ESCAPE_ACTION") <> "2" Then
                    AppInitializer.f.txtCommand.Text = ""
                    AppInitializer.f.Hide()
                End If
            End If
        End If

    End Sub


    Private Sub HideTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles HideTimer.Tick
        HideTimer.Enabled = False

        Dim slideStep As Long
        ' Accelerates upward until Top reaches -Height, snaps to that value, then closes the form.
        While Me.Top > Me.Height * -1
            slideStep += 5
            Me.Top = Me.Top - slideStep
            Application.DoEvents()
            Thread.Sleep(1)
        End While
        Me.Top = Me.Height * -1
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' When TOUCH_HIDEWITH is "1", the other forms are hidden first; hideForm(True) then still
        ' applies the escape action.
        If ConfigManager.AppConf.Item("PREF/TOUCH_HIDEWITH") = "1" Then
            My.Forms.frmOutput.txtMessage.Text = ""
            My.Forms.frmOutput.Hide()
            My.Forms.frmOutputBack.Hide()
            My.Forms.frmInput.Hide()
            My.Forms.frmInputBack.Hide()
            AppInitializer.f.Hide()
        End If
        hideForm(True)
    End Sub

End Class
