<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfig
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lstCommand = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtCommand = New System.Windows.Forms.TextBox()
        Me.txtExecutionPath = New System.Windows.Forms.TextBox()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.cmdHR = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lstCommand
        '
        Me.lstCommand.ItemHeight = 12
        Me.lstCommand.Location = New System.Drawing.Point(12, 12)
        Me.lstCommand.Name = "lstCommand"
        Me.lstCommand.Size = New System.Drawing.Size(200, 232)
        Me.lstCommand.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(224, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "コマンド"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(224, 63)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "実行パス"
        '
        'txtCommand
        '
        Me.txtCommand.Location = New System.Drawing.Point(224, 33)
        Me.txtCommand.Name = "txtCommand"
        Me.txtCommand.Size = New System.Drawing.Size(260, 19)
        Me.txtCommand.TabIndex = 1
        '
        'txtExecutionPath
        '
        Me.txtExecutionPath.Location = New System.Drawing.Point(224, 81)
        Me.txtExecutionPath.Name = "txtExecutionPath"
        Me.txtExecutionPath.Size = New System.Drawing.Size(260, 19)
        Me.txtExecutionPath.TabIndex = 2
        '
        'cmdAdd
        '
        Me.cmdAdd.Location = New System.Drawing.Point(224, 112)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(60, 23)
        Me.cmdAdd.TabIndex = 3
        Me.cmdAdd.Text = "追加"
        '
        'cmdEdit
        '
        Me.cmdEdit.Location = New System.Drawing.Point(290, 112)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(60, 23)
        Me.cmdEdit.TabIndex = 4
        Me.cmdEdit.Text = "変更"
        '
        'cmdHR
        '
        Me.cmdHR.Location = New System.Drawing.Point(356, 112)
        Me.cmdHR.Name = "cmdHR"
        Me.cmdHR.Size = New System.Drawing.Size(60, 23)
        Me.cmdHR.TabIndex = 5
        Me.cmdHR.Text = "区切り線"
        '
        'cmdDelete
        '
        Me.cmdDelete.Location = New System.Drawing.Point(422, 112)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(60, 23)
        Me.cmdDelete.TabIndex = 6
        Me.cmdDelete.Text = "削除"
        '
        'cmdSave
        '
        Me.cmdSave.Location = New System.Drawing.Point(380, 221)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(104, 23)
        Me.cmdSave.TabIndex = 7
        Me.cmdSave.Text = "保存して閉じる"
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(270, 221)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(104, 23)
        Me.cmdCancel.TabIndex = 8
        Me.cmdCancel.Text = "キャンセル"
        '
        'frmConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(496, 256)
        Me.Controls.Add(Me.lstCommand)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtCommand)
        Me.Controls.Add(Me.txtExecutionPath)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.cmdEdit)
        Me.Controls.Add(Me.cmdHR)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfig"
        Me.Text = "コマンドの設定"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstCommand As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtCommand As System.Windows.Forms.TextBox
    Friend WithEvents txtExecutionPath As System.Windows.Forms.TextBox
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents cmdHR As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
