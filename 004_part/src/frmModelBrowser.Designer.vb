<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmModelBrowser
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.picModel = New System.Windows.Forms.PictureBox()
        Me.cboModelName = New System.Windows.Forms.ComboBox()
        Me.cmdDone = New System.Windows.Forms.Button()
        CType(Me.picModel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picModel
        '
        Me.picModel.BackColor = System.Drawing.Color.PowderBlue
        Me.picModel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picModel.Location = New System.Drawing.Point(12, 38)
        Me.picModel.Name = "picModel"
        Me.picModel.Size = New System.Drawing.Size(350, 300)
        Me.picModel.TabIndex = 0
        Me.picModel.TabStop = False
        '
        'cboModelName
        '
        Me.cboModelName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboModelName.FormattingEnabled = True
        Me.cboModelName.Location = New System.Drawing.Point(12, 12)
        Me.cboModelName.Name = "cboModelName"
        Me.cboModelName.Size = New System.Drawing.Size(208, 20)
        Me.cboModelName.TabIndex = 1
        '
        'cmdDone
        '
        Me.cmdDone.Location = New System.Drawing.Point(242, 9)
        Me.cmdDone.Name = "cmdDone"
        Me.cmdDone.Size = New System.Drawing.Size(120, 23)
        Me.cmdDone.TabIndex = 2
        Me.cmdDone.Text = "この子に決めた！"
        Me.cmdDone.UseVisualStyleBackColor = True
        '
        'frmModelBrowser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(375, 350)
        Me.Controls.Add(Me.cmdDone)
        Me.Controls.Add(Me.cboModelName)
        Me.Controls.Add(Me.picModel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmModelBrowser"
        Me.Text = "いもうとブラウザー"
        CType(Me.picModel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picModel As System.Windows.Forms.PictureBox
    Friend WithEvents cboModelName As System.Windows.Forms.ComboBox
    Friend WithEvents cmdDone As System.Windows.Forms.Button
End Class
