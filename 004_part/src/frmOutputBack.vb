''' <summary>
''' いもうとの吹き出しの背景。frmInputBack と同じ処理を frmOutput の位置で行う
''' </summary>
Public Class frmOutputBack
    Inherits frmInputBack

    Private Sub frmOutputBack_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' These are the same offsets as frmOutput, so this background lies exactly behind the
        ' balloon.
        Me.Left = ConfigManager.frmMainLeft + ConfigManager.ModelConf("CONF/MBAL_LEFT")
        Me.Top = ConfigManager.frmMainTop + ConfigManager.ModelConf("CONF/MBAL_TOP")
    End Sub

End Class
