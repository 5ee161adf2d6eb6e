<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso _
               components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.StyleTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MabatakiTimer = New System.Windows.Forms.Timer(Me.components)
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.txtCommand = New System.Windows.Forms.TextBox()
        Me.AsyncTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ClickTimer = New System.Windows.Forms.Timer(Me.components)
        Me.KakureTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'StyleTimer
        '
        Me.StyleTimer.Interval = 5000
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(61, 4)
        '
        'MabatakiTimer
        '
        Me.MabatakiTimer.Interval = 50
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.NotifyIcon1.Text = "いもうとランチャー"
        Me.NotifyIcon1.Visible = True
        '
        'txtCommand
        '
        Me.txtCommand.AllowDrop = True
        Me.txtCommand.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtCommand.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.txtCommand.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCommand.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.txtCommand.Location = New System.Drawing.Point(32, 64)
        Me.txtCommand.Name = "txtCommand"
        Me.txtCommand.Size = New System.Drawing.Size(165, 19)
        Me.txtCommand.TabIndex = 3
        Me.txtCommand.Visible = False
        '
        'AsyncTimer
        '
        '
        'ClickTimer
        '
        '
        'KakureTimer
        '
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(229, 147)
        Me.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Controls.Add(Me.txtCommand)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "メイン"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StyleTimer As System.Windows.Forms.Timer
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MabatakiTimer As System.Windows.Forms.Timer
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents txtCommand As System.Windows.Forms.TextBox
    Friend WithEvents AsyncTimer As System.Windows.Forms.Timer
    Friend WithEvents ClickTimer As System.Windows.Forms.Timer
    Friend WithEvents KakureTimer As System.Windows.Forms.Timer
End Class
