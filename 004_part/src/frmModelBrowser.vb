''' <summary>
''' Lets the user pick a model from a modal dialog with an image preview and returns the chosen
''' name. getModelName fills the list, shows the current model and blocks in ShowDialog. Selection
''' changes update ModelName only when the preview loads. Done copies ModelName out.
''' </summary>
Public Class frmModelBrowser
    Dim ModelName As String = ""
    Dim ReturnModelName As String = ""

    Public Function getModelName() As String
        ReturnModelName = ""

        'モデル名を取得
        For Each m As String In ConfigManager.getModelNames()
            cboModelName.Items.Add(m)
        Next

        '現在のモデル名を取得
        ModelName = ConfigManager.AppConf("PREF/MODEL")
        cboModelName.Text = ModelName
        setImageToPic(ModelName)

        'アイコン設定
        Me.Icon = AppInitializer.f.Icon

        Me.ShowDialog()

        ' This stays empty unless Done was clicked, so closing the dialog any other way returns an
        ' empty string.
        Return ReturnModelName
    End Function

    Private Sub cmdDone_Click(sender As Object, e As EventArgs) Handles cmdDone.Click
        ReturnModelName = ModelName
        hide()
    End Sub

    Private Function setImageToPic(mn As String) As Boolean
        Try
            picModel.Image = Util.loadBitmap(Util.AppPath + mn + "\main.png")
            picModel.Height = picModel.Image.Height
            picModel.Width = picModel.Image.Width
            Return True
        Catch ex As Exception
            Util.log(ex.ToString, "")
            Return False
        End Try
    End Function

    Private Sub cboModelName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboModelName.SelectedIndexChanged
        ' If the image fails to load, ModelName keeps its previous value, so Done returns the last
        ' model that previewed successfully.
        If (setImageToPic(cboModelName.Text)) Then
            ModelName = cboModelName.Text
        End If
    End Sub
End Class
