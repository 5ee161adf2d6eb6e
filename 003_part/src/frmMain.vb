''' <summary>
''' Settings window whose Save button copies the text box and checkbox into the shared TargetPath
''' and MoveFile, writes them through saveConfig and ends the process. Cancel and closing the window
''' also end it, without saving. Browse fills the text box only when the dialog returns OK.
''' </summary>
Public Class frmMain
    ''' <summary>
    ''' End is needed because showUI starts Application.Run() without a main form, so closing this
    ''' window alone would leave the message loop running.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        End
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub


    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        End
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        TargetPath = txtTargetPath.Text
        MoveFile = chkMove.Checked

        saveConfig()

        End
    End Sub

    Private Sub cmdRefTarget_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefTarget.Click
        Dim fd As New FolderBrowserDialog
        fd.Description = "コピー先を指定してください"
        fd.RootFolder = Environment.SpecialFolder.Desktop

        If fd.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            txtTargetPath.Text = fd.SelectedPath
        End If
    End Sub
End Class
