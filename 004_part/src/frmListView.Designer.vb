<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmListView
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
        Me.components = New System.ComponentModel.Container()
        Me.imgListIcon = New System.Windows.Forms.ImageList(Me.components)
        Me.txtCommand = New System.Windows.Forms.TextBox()
        Me.cmdExecute = New System.Windows.Forms.Button()
        Me.AsyncTimer = New System.Windows.Forms.Timer(Me.components)
        Me.HideTimer = New System.Windows.Forms.Timer(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lstCommand = New System.Windows.Forms.ListView()
        Me.SuspendLayout()
        '
        'imgListIcon
        '
        Me.imgListIcon.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.imgListIcon.ImageSize = New System.Drawing.Size(16, 16)
        Me.imgListIcon.TransparentColor = System.Drawing.Color.Transparent
        '
        'txtCommand
        '
        Me.txtCommand.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtCommand.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.txtCommand.Font = New System.Drawing.Font("MS UI Gothic", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtCommand.Location = New System.Drawing.Point(18, 12)
        Me.txtCommand.Name = "txtCommand"
        Me.txtCommand.Size = New System.Drawing.Size(198, 34)
        Me.txtCommand.TabIndex = 10
        '
        'cmdExecute
        '
        Me.cmdExecute.Location = New System.Drawing.Point(222, 17)
        Me.cmdExecute.Name = "cmdExecute"
        Me.cmdExecute.Size = New System.Drawing.Size(31, 35)
        Me.cmdExecute.TabIndex = 20
        Me.cmdExecute.UseVisualStyleBackColor = True
        '
        'AsyncTimer
        '
        Me.AsyncTimer.Interval = 1
        '
        'HideTimer
        '
        Me.HideTimer.Interval = 1
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("ＭＳ ゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdCancel.Location = New System.Drawing.Point(12, 18)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(35, 34)
        Me.cmdCancel.TabIndex = 100
        Me.cmdCancel.Text = "×"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lstCommand
        '
        Me.lstCommand.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lstCommand.Location = New System.Drawing.Point(12, 52)
        Me.lstCommand.MultiSelect = False
        Me.lstCommand.Name = "lstCommand"
        Me.lstCommand.Size = New System.Drawing.Size(121, 97)
        Me.lstCommand.TabIndex = 0
        Me.lstCommand.TileSize = New System.Drawing.Size(10, 100)
        Me.lstCommand.UseCompatibleStateImageBehavior = False
        Me.lstCommand.View = System.Windows.Forms.View.List
        '
        'frmListView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(284, 262)
        Me.Controls.Add(Me.lstCommand)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdExecute)
        Me.Controls.Add(Me.txtCommand)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmListView"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "いもうとタッチ"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents imgListIcon As System.Windows.Forms.ImageList
    Friend WithEvents txtCommand As System.Windows.Forms.TextBox
    Friend WithEvents cmdExecute As System.Windows.Forms.Button
    Friend WithEvents AsyncTimer As System.Windows.Forms.Timer
    Friend WithEvents HideTimer As System.Windows.Forms.Timer
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lstCommand As System.Windows.Forms.ListView
End Class
