''' <summary>
''' いもうとの吹き出し。frmOutputBack の上に返答を表示する
''' </summary>
Public Class frmOutput

    Private Const THIS As String = "frmOutput."

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim param As CreateParams = MyBase.CreateParams
            ' WS_EX_TOOLWINDOW keeps the balloon off the taskbar.
            param.ExStyle = param.ExStyle Or &H80 ' Toolウインドウに
            Return param
        End Get
    End Property

    Private Sub frmOutput_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Util.startOf(THIS & "frmOutput_Load")
        ' The position is the main window's position plus the model's MBAL offsets, so a main left
        ' of 100 with an offset of 20 gives 120. frmOutputBack uses the same offsets so the two
        ' forms overlap.
        Me.Left = ConfigManager.frmMainLeft + ConfigManager.ModelConf("CONF/MBAL_LEFT")
        Me.Top = ConfigManager.frmMainTop + ConfigManager.ModelConf("CONF/MBAL_TOP")
        Util.endOf(THIS & "frmOutput_Load")
    End Sub

End Class
