Imports System.Windows.Forms

Public Class frmInput

    ''' <summary>
    ''' Prefix that each Util.startOf and Util.endOf call in this class joins to a method name, so
    ''' trace entries read like "frmInput.init".
    ''' </summary>
    Private Const THIS As String = "frmInput."

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            ' The base parameters are read first, and the extended style is then ORed in, so every
            ' style bit the base class already set is kept.
            Dim param As CreateParams = MyBase.CreateParams
            ' &H80 is WS_EX_TOOLWINDOW, which keeps the box off the taskbar and the Alt+Tab list.
            param.ExStyle = param.ExStyle Or &H80 ' Toolウインドウに
            Return param
        End Get
    End Property

    Public Sub New()
        Util.startOf(THIS & "New")
        InitializeComponent()
        Util.endOf(THIS & "New")
    End Sub

    ''' <summary>
    ''' Clears before filling so that calling this again after the command list changes leaves no
    ''' stale or duplicate entries. Separator rows are never offered.
    ''' </summary>
    Public Sub init()
        Util.startOf(THIS & "init")
        txtCommand.AutoCompleteCustomSource.Clear()
        Dim ci As ConfigManager.CommandInfo

        For Each ci In ConfigManager.CommandList
            If ci.Command <> "[区切り線]" Then
                txtCommand.AutoCompleteCustomSource.Add(ci.Command)
            End If
        Next
        Util.endOf(THIS & "init")
    End Sub

    Private Sub txtCommand_KeyDown(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCommand.KeyDown

        ' Only Enter and Escape are handled here. Every other key reaches the text box unchanged.
        Select Case e.KeyCode
            Case Keys.Enter
                Util.log("エンターキーを受け付けました", "")
                ' An empty box runs nothing.
                If txtCommand.Text <> "" Then
                    ' After an error reply the box holds "?" plus the command, so pressing Enter
                    ' again without editing sends that prefixed text.
                    invokeCommandExecuter(txtCommand.Text)

                End If

            Case Keys.Escape
                Util.log("エスケープキーを受け付けました", "")
                ' Both timers are stopped whatever ESCAPE_ACTION is, including "2".
                AppInitializer.f.KakureTimer.Enabled = False
                AppInitializer.f.ClickTimer.Enabled = False
                txtCommand.Text = "" 'ESC押されたらクリア

                ' "1" hides the output and input windows, "2" only clears the box, and any other
                ' value, including an unset one, also hides AppInitializer.f.
                If ConfigManager.AppConf("PREF/ESCAPE_ACTION") = "1" Then
                    frmOutput.txtMessage.Text = ""
                    frmOutput.Hide()
                    frmOutputBack.Hide()
                    Me.Hide()
                    frmInputBack.Hide()
                ElseIf ConfigManager.AppConf("PREF/ESCAPE_ACTION") = "2" Then
                    '何もしない(Do nothing.)
                Else
                    ' This branch does everything the "1" branch does and also hides
                    ' AppInitializer.f, which is the same set of windows that hideAll hides.
                    frmOutput.txtMessage.Text = ""
                    frmOutput.Hide()
                    frmOutputBack.Hide()
                    Me.Hide()
                    frmInputBack.Hide()
                    AppInitializer.f.Hide()

                End If

                ' This runs after every ESCAPE_ACTION branch.
                If frmListView.Visible = True Then
                    frmListView.hideForm(False)
                End If

        End Select

    End Sub

    Private Sub txtCommand_DragEnter(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.DragEventArgs) Handles txtCommand.DragEnter
        Util.startOf(THIS & "txtCommand_DragEnter")
        'ファイルがドラッグされている場合、カーソルを変更する
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' If the effect is left at None for other data, WinForms does not raise DragDrop, so
            ' the DragDrop handler below only ever sees file drops.
            e.Effect = DragDropEffects.Copy
        End If

        Util.endOf(THIS & "txtCommand_DragEnter")
    End Sub

    Private Sub txtCommand_DragDrop(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.DragEventArgs) Handles txtCommand.DragDrop
        Util.startOf(THIS & "txtCommand_DragDrop")

        If frmListView.Visible = True Then
            frmListView.hideForm(False)
        End If

        ' frmConfig is shown before its fields are filled, and the fields are then written on that
        ' same shown instance.
        frmConfig.Show()
        ' DragEnter allows Copy only for file drops, and of several dropped files only the first
        ' is used.
        frmConfig.txtExecutionPath.Text = e.Data.GetData(DataFormats.FileDrop)(0)

        frmConfig.cmdEdit.Enabled = False
        frmConfig.cmdHR.Enabled = False
        frmConfig.cmdDelete.Enabled = False
        ' The placeholder name is selected and focused, so the first keystroke in frmConfig
        ' replaces it.
        frmConfig.txtCommand.Text = "あたらしいコマンド"
        frmConfig.txtCommand.SelectAll()
        frmConfig.txtCommand.Focus()
        Util.endOf(THIS & "txtCommand_DragDrop")
    End Sub

    ''' <summary>
    ''' コマンドを実行し、返答をモデルの画像・吹き出し・音声で表示する（frmMain.invokeCommandExecuter のモデルモード版）
    ''' </summary>
    Public Sub invokeCommandExecuter(ByVal cmd As String)
        Util.startOf(THIS & "invokeCommandExecuter")
        ' The Action string returned by CommandExecuter.execute picks one branch. Branches that do
        ' not Return fall through to the HIDDEN_MODE check at the end.
        Dim result As ConfigManager.ModelData = CommandExecuter.execute(cmd)
        Select Case result.Action
            Case "CMD/終了"
                ' There is no Return after terminate, so control still reaches the HIDDEN_MODE
                ' check and endOf if terminate comes back.
                AppInitializer.terminate()
            Case "CMD/表示変更"
                If frmListView.Visible Then
                    frmListView.hideForm(False)
                End If
                ' The current location and size of the main form are copied into AppInitializer
                ' before reStart. The Return skips the HIDDEN_MODE check.
                AppInitializer.fLocBefore = AppInitializer.f.Location
                AppInitializer.fSizeBefore = AppInitializer.f.Size
                AppInitializer.reStart(True, True, "")
                Return
            Case "CMD/エラー"
                showReply(result)
                ' The box is reactivated and its text selected so it can be retyped. Because this
                ' branch returns, the box stays visible even when HIDDEN_MODE is "1".
                txtCommand.Text = "?" & cmd
                Me.Activate()
                txtCommand.Focus()
                txtCommand.SelectAll()
                Return
            Case "CMD/非表示"
                txtCommand.Text = ""
                hideAll()
                If frmListView.Visible Then
                    frmListView.hideForm(False)
                End If
                Return
            Case "CMD/設定"
                txtCommand.Text = ""
                showReply(result)
                ' The config form is opened, and the flow then falls through. With HIDDEN_MODE set
                ' to "1", hideAll hides the main windows but leaves frmConfig open.
                frmConfig.Show()
                If frmListView.Visible Then
                    frmListView.hideForm(False)
                End If
            Case "CMD/モデル"
                txtCommand.Text = ""
                showReply(result)
                ' getModelName adds the names to the list of the same instance at each opening.
                frmModelBrowser.cboModelName.Items.Clear()
                Dim modelName As String = frmModelBrowser.getModelName()
                ' An empty name leaves PREF/MODEL as it was, and control falls through to the
                ' HIDDEN_MODE check.
                If modelName <> "" Then
                    ' いもうとメーカー終了時と同じく位置を保ったまま読み込み直す
                    ConfigManager.AppConf("PREF/MODEL") = modelName
                    ' The new model name is saved to the config before IMProc_OnExit runs, so it
                    ' is already stored when the exit handling starts.
                    ConfigManager.saveAppConfig()
                    AppInitializer.f.IMProc_OnExit(Me, EventArgs.Empty)
                    Return
                End If
            Case "CMD/タッチメニュー"
                txtCommand.Text = ""
                showReply(result)
                ' This is the only action that opens the list view rather than hiding it. It is
                ' also the only action excluded from the HIDDEN_MODE check below.
                frmListView.Show()
            Case Else
                txtCommand.Text = ""
                showReply(result)
                If frmListView.Visible Then
                    frmListView.hideForm(False)
                End If
        End Select
        ' Example: with HIDDEN_MODE set to "1" and action "CMD/設定", the reply is shown and then
        ' all windows are hidden at once. With the touch-menu action they stay visible. Both
        ' operands of And are always evaluated.
        If ConfigManager.AppConf("PREF/HIDDEN_MODE") = "1" And result.Action <> "CMD/タッチメニュー" Then
            '完全に隠す設定の場合
            hideAll()
        End If
        Util.endOf(THIS & "invokeCommandExecuter")
    End Sub

    ''' <summary>返答の画像（StyleTimer の後に main.png へ戻る）、メッセージ、音声を出す</summary>
    Private Sub showReply(ByVal result As ConfigManager.ModelData)
        ' An empty Image keeps the current background and leaves the timers untouched.
        If result.Image <> "" Then
            AppInitializer.f.setBackground(ConfigManager.Images(result.Image))
            ' Turning StyleTimer off and then on restarts its interval from zero, so a second
            ' reply gets the full display time. MabatakiTimer stays stopped while the reply image
            ' is up.
            AppInitializer.f.StyleTimer.Enabled = False
            AppInitializer.f.StyleTimer.Enabled = True
            AppInitializer.f.MabatakiTimer.Enabled = False
        End If
        ' frmOutputBack is shown first so that frmOutput, shown after it, ends up on top of its
        ' background.
        frmOutputBack.Show()
        frmOutput.Show()
        frmOutput.txtMessage.Text = result.Message
        ' playMedia is called even when VoiceFile is empty. Any handling of that case is left to
        ' ConfigManager.
        ConfigManager.playMedia(result.VoiceFile)
    End Sub

    ''' <summary>
    ''' Hides the same windows as the default Escape branch, but leaves frmOutput's message text in
    ''' place.
    ''' </summary>
    Private Sub hideAll()
        frmOutput.Hide()
        frmOutputBack.Hide()
        Me.Hide()
        frmInputBack.Hide()
        AppInitializer.f.Hide()
    End Sub

    Private Sub frmInput_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Util.startOf(THIS & "frmInput_Load")
        ' Uses the same offset as frmInputBack, so the box stays over its background.
        Me.Left = ConfigManager.frmMainLeft + ConfigManager.ModelConf("CONF/UBAL_LEFT")
        Me.Top = ConfigManager.frmMainTop + ConfigManager.ModelConf("CONF/UBAL_TOP")
        Util.endOf(THIS & "frmInput_Load")
    End Sub

End Class
