<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class skirt4d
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(skirt4d))
        Me.txtCommand = New System.Windows.Forms.TextBox()
        Me.chkMove = New System.Windows.Forms.CheckBox()
        Me.cmdExecute = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.optSkirt = New System.Windows.Forms.RadioButton()
        Me.optExtention = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtPath = New System.Windows.Forms.TextBox()
        Me.txtItemTag = New System.Windows.Forms.TextBox()
        Me.txtSubTag = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'txtCommand
        '
        Me.txtCommand.Location = New System.Drawing.Point(59, 12)
        Me.txtCommand.Name = "txtCommand"
        Me.txtCommand.Size = New System.Drawing.Size(240, 19)
        Me.txtCommand.TabIndex = 30
        '
        'chkMove
        '
        Me.chkMove.AutoSize = True
        Me.chkMove.Location = New System.Drawing.Point(251, 62)
        Me.chkMove.Name = "chkMove"
        Me.chkMove.Size = New System.Drawing.Size(48, 16)
        Me.chkMove.TabIndex = 20
        Me.chkMove.Text = "移動"
        Me.chkMove.UseVisualStyleBackColor = True
        '
        'cmdExecute
        '
        Me.cmdExecute.Location = New System.Drawing.Point(210, 234)
        Me.cmdExecute.Name = "cmdExecute"
        Me.cmdExecute.Size = New System.Drawing.Size(89, 23)
        Me.cmdExecute.TabIndex = 98
        Me.cmdExecute.Text = "格納"
        Me.cmdExecute.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(96, 234)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(89, 23)
        Me.cmdCancel.TabIndex = 99
        Me.cmdCancel.Text = "キャンセル"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'optSkirt
        '
        Me.optSkirt.AutoSize = True
        Me.optSkirt.Location = New System.Drawing.Point(59, 62)
        Me.optSkirt.Name = "optSkirt"
        Me.optSkirt.Size = New System.Drawing.Size(59, 16)
        Me.optSkirt.TabIndex = 9
        Me.optSkirt.TabStop = True
        Me.optSkirt.Text = "スカート"
        Me.optSkirt.UseVisualStyleBackColor = True
        '
        'optExtention
        '
        Me.optExtention.AutoSize = True
        Me.optExtention.Location = New System.Drawing.Point(124, 62)
        Me.optExtention.Name = "optExtention"
        Me.optExtention.Size = New System.Drawing.Size(106, 16)
        Me.optExtention.TabIndex = 10
        Me.optExtention.TabStop = True
        Me.optExtention.Text = "拡張機能フォルダ"
        Me.optExtention.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(40, 12)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "コマンド"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(24, 86)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(29, 12)
        Me.Label3.TabIndex = 100
        Me.Label3.Text = "候補"
        '
        'ListView1
        '
        Me.ListView1.HideSelection = False
        Me.ListView1.Location = New System.Drawing.Point(59, 84)
        Me.ListView1.MultiSelect = False
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(240, 135)
        Me.ListView1.TabIndex = 101
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(29, 40)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(24, 12)
        Me.Label4.TabIndex = 102
        Me.Label4.Text = "パス"
        '
        'txtPath
        '
        Me.txtPath.Location = New System.Drawing.Point(59, 37)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.ReadOnly = True
        Me.txtPath.Size = New System.Drawing.Size(240, 19)
        Me.txtPath.TabIndex = 103
        Me.txtPath.TabStop = False
        '
        'txtItemTag
        '
        Me.txtItemTag.Location = New System.Drawing.Point(12, 200)
        Me.txtItemTag.Name = "txtItemTag"
        Me.txtItemTag.Size = New System.Drawing.Size(78, 19)
        Me.txtItemTag.TabIndex = 104
        Me.txtItemTag.Visible = False
        '
        'txtSubTag
        '
        Me.txtSubTag.Location = New System.Drawing.Point(12, 225)
        Me.txtSubTag.Name = "txtSubTag"
        Me.txtSubTag.Size = New System.Drawing.Size(78, 19)
        Me.txtSubTag.TabIndex = 105
        Me.txtSubTag.Visible = False
        '
        'skirt4d
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(311, 272)
        Me.Controls.Add(Me.txtSubTag)
        Me.Controls.Add(Me.txtItemTag)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtPath)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.optExtention)
        Me.Controls.Add(Me.optSkirt)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdExecute)
        Me.Controls.Add(Me.chkMove)
        Me.Controls.Add(Me.txtCommand)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "skirt4d"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "四次元スカート"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtCommand As System.Windows.Forms.TextBox
    Friend WithEvents chkMove As System.Windows.Forms.CheckBox
    Friend WithEvents cmdExecute As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents optSkirt As System.Windows.Forms.RadioButton
    Friend WithEvents optExtention As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents txtItemTag As System.Windows.Forms.TextBox
    Friend WithEvents txtSubTag As System.Windows.Forms.TextBox
End Class
