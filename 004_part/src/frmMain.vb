' Runs the main window in two modes. In model mode the window is a borderless layered picture,
' trailed by separate input and output balloon forms. In simple mode it has a plain background and
' its own command box. The registered hotkey, a left click on the tray icon, WM_COPYDATA messages
' and still single clicks all lead to doHotkeyAction, which shows the balloons or, with toggling
' on, hides them. Menu, typed, double-clicked and dropped commands go to
' frmInput.invokeCommandExecuter in model mode, or to this form's invokeCommandExecuter in simple
' mode. setBackground must run before getLocation, because anchoring reads the FormBackgroundSize
' it records; timers then swap images to blink and fade the picture.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

''' <summary>メインフォーム</summary>
Public Class frmMain

    ''' <summary>
    ''' Prefix joined with the current method name in the calls to Util.startOf, Util.endOf and
    ''' Util.log.
    ''' </summary>
    Private Const THIS = "frmMain."

    ''' <summary>UpdateLayeredWindowを使用するのに必要</summary>
    Private Const WS_EX_LAYERED As Integer = &H80000
    ''' <summary>
    ''' Both style bits are cleared in CreateParams, so the window is created without a border or a
    ''' sizing frame.
    ''' </summary>
    Private Const WS_BORDER As Integer = &H800000
    Private Const WS_THICKFRAME As Integer = &H40000


    ''' <summary>透過指定</summary>
    Private Const AC_SRC_OVER As Byte = &H0
    ''' <summary>透過指定</summary>
    Private Const AC_SRC_ALPHA As Byte = &H1
    ''' <summary>透過色指定</summary>
    Private Const ULW_ALPHA As Int32 = &H2

    ''' <summary>クリック後非表示経過フラグ(trueでATOK処理済み)</summary>
    Public HideCanceled As Boolean

    ''' <summary>ダブルクリックされた座標</summary>
    Private mousePoint, mousePoint2, dcPoint As Point

    ''' <summary>フォームが非表示で開始されたフラグ(trueで非表示開始)</summary>
    Private FormHidden As Boolean

    ''' <summary>ダブルクリックエリア</summary>
    Private ClickArea() As DoubleClickAction

    ''' <summary>透過部分を含まないサイズ</summary>
    Private FormBackgroundSize As Size

    ''' <summary>アイコンファイル</summary>
    Public FolderIcon As Bitmap = My.Resources.foldericon
    ''' <summary>
    ''' These bitmaps, with FolderIcon above, are the menu images that addMenuItem picks from a
    ''' command's execution path. DenIcon marks the start item built in init.
    ''' </summary>
    Public AppIcon As Bitmap = My.Resources.appicon
    Public InternetIcon As Bitmap = My.Resources.webicon
    Public MakerIcon As Bitmap = My.Resources.makericon
    Public HideIcon As Bitmap = My.Resources.hideicon
    Public DenIcon As Bitmap = My.Resources.denicon
    Public QuitIcon As Bitmap = My.Resources.quiticon
    Public EditIcon As Bitmap = My.Resources.editicon
    Public ChangeIcon As Bitmap = My.Resources.changeicon
    ''' <summary>スタートメニューのパス（共通・ユーザ）</summary>
    Private csp As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonPrograms)
    ''' <summary>
    ''' csp and usp are the all-users and per-user Programs folders. addChildren maps a per-user
    ''' path to its all-users twin by replacing usp with csp, so the two trees merge level by level.
    ''' </summary>
    Private usp As String = Environment.GetFolderPath(Environment.SpecialFolder.Programs)

    ''' <summary>まばたき用カウンタ</summary>
    Public MabatakiCounter As Integer = 0
    ''' <summary>いもうとメーカーのプロセス</summary>
    Public IMProc As Process

    'EyeTimer用
    ''' <summary>目の状態（開いているか閉じているか）用アルファ値</summary>
    Public AlphaValue As Integer = 255
    ''' <summary>アルファ値調整用カウンタ</summary>
    Public AlphaCounter As Integer = 80
    ''' <summary>アルファ値調整用カウンタステップ</summary>
    Public AlphaCounterStep As Integer = CInt(AppConf("PREF/ALPHASTEP"))
    ''' <summary>アルファ値調整用最小値</summary>
    Public AlphaMinumum As Integer = CInt(AppConf("PREF/ALPHAMIN"))

    ''' <summary>出力領域表示フラグ</summary>
    Public OutputVisible As Boolean = False
    ''' <summary>入力領域表示フラグ</summary>
    Public InputVisible As Boolean = False


    ''' <summary>ウィンドウメッセージ</summary>
    Public Const WM_HOTKEY As Integer = &H312
    ''' <summary>
    ''' WM_COPYDATA carries a text payload from another process; WndProc treats it either as a
    ''' control word or as a command.
    ''' </summary>
    Public Const WM_COPYDATA As Integer = &H4A
    ''' <summary>定数</summary>
    Public Const MOD_ALT As UInt32 = &H1                'Altキー
    ''' <summary>
    ''' Modifier flags for RegisterHotKey. Register only ever picks one of ALT, CTRL, SHIFT or WIN
    ''' from PREF/HOTKEY_MOD and never adds MOD_NOREPEAT.
    ''' </summary>
    Public Const MOD_CONTROL As UInt32 = &H2            'Ctrlキー
    Public Const MOD_SHIFT As UInt32 = &H4              'Shiftキー
    Public Const MOD_WIN As UInt32 = &H8                'Winキー
    Public Const MOD_NOREPEAT As UInt32 = &H4000        'キーリピート無効

    ''' <summary>UpdateLayeredWindow関数で使用するパラメータ用構造体</summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Private Structure BLENDFUNCTION
        ''' <summary>
        ''' Pack 1 keeps the four bytes in the native BLENDFUNCTION order that UpdateLayeredWindow
        ''' expects; setBackground fills in a fresh one on each call.
        ''' </summary>
        Public BlendOp As Byte
        Public BlendFlags As Byte
        Public SourceConstantAlpha As Byte
        Public AlphaFormat As Byte
    End Structure

    ''' <summary>
    ''' Mirrors the native COPYDATASTRUCT. Because lpData is declared as String, m.GetLParam in
    ''' WndProc marshals the payload straight into text.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure COPYDATASTRUCT
        Public dwData As IntPtr
        Public cbData As Integer
        Public lpData As String
    End Structure

    ''' <summary>ダブルクリックエリアと実行コマンド</summary>
    Private Structure DoubleClickAction
        ''' <summary>
        ''' Hit region built in addClickableArea, either as a rectangle from two corner points or as
        ''' a polygon; it is tested with IsVisible against form-relative points.
        ''' </summary>
        Public Area As Region
        ''' <summary>
        ''' A command ending in "|" marks a drop target that gets file paths appended. Any other
        ''' command is run on a double-click inside Area.
        ''' </summary>
        Public ExecuteCommand As String
    End Structure

#Region "Win32 Functions"

    ' ==============================================================
    ' Win32 APIのエントリポイント
    ' ==============================================================
    <DllImport("gdi32.dll", ExactSpelling:=True, SetLastError:=True)> _
    Public Shared Function CreateCompatibleDC(ByVal hDC As IntPtr) As IntPtr
    End Function

    <DllImport("gdi32.dll", ExactSpelling:=True, SetLastError:=True)> _
    Public Shared Function DeleteDC(ByVal hdc As IntPtr) As Boolean
    End Function

    <DllImport("gdi32.dll", ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' SelectObject returns the previously selected object, which setBackground puts back before
    ''' deleting its own bitmap.
    ''' </summary>
    <DllImport("gdi32.dll", ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Function SelectObject(ByVal hDC As IntPtr, _
            ByVal hObject As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll", ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Function GetDC(ByVal hWnd As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll", ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Function ReleaseDC(ByVal hWnd As IntPtr, _
            ByVal hDC As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Pushes a whole bitmap to a layered window in one call. It only works on windows created with
    ''' WS_EX_LAYERED, which CreateParams adds in model mode only.
    ''' </summary>
    <DllImport("user32.dll", ExactSpelling:=True, SetLastError:=True)> _
    Private Shared Function UpdateLayeredWindow( _
            ByVal hwnd As IntPtr, _
            ByVal hdcDst As IntPtr, _
            <[In]()> ByRef pptDst As Point, _
            <[In]()> ByRef psize As Size, _
            ByVal hdcSrc As IntPtr, _
            <[In]()> ByRef pptSrc As Point, _
            ByRef crKey As Integer, _
            <[In]()> ByRef pblend As BLENDFUNCTION, _
            ByVal dwFlags As Integer) As Boolean
    End Function

    'キーの登録
    Public Declare Auto Function RegisterHotKey Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal id As Integer, ByVal fsModifiers As UInteger, ByVal vk As UInteger) As Integer
    'キーの登録解除
    Public Declare Auto Function UnregisterHotKey Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal id As Integer) As Integer


#End Region
    ''' <summary>
    ''' Id passed to both RegisterHotKey and UnregisterHotKey. No line of this class assigns it, so
    ''' both calls use 0.
    ''' </summary>
    Private hotKeyId As Integer
    Private hotKeyModifiers As UInt32
    Private hotKeyKey As UInt32
    ''' <summary>
    ''' lParam that WM_HOTKEY is expected to carry, recorded by Register; WndProc ignores hotkey
    ''' messages whose lParam differs.
    ''' </summary>
    Private hotKeyLParam As IntPtr

    ''' <summary>
    ''' Shows the windows or hides them. In model mode it swaps to the CMD/FOCUS image, shows the
    ''' output balloon with that entry's message and voice and, when ShowInput is True, shows and
    ''' focuses the input balloon. In simple mode it clears, shows and focuses txtCommand. With
    ''' PREF/TOGGLE "1" and the command box already focused, it hides and returns instead; in model
    ''' mode, FromHotkey False (used for launch messages) skips that toggle.
    ''' </summary>
    Public Sub doHotkeyAction(Optional ByVal ShowInput As Boolean = True, Optional ByVal FromHotkey As Boolean = True)
        Util.startOf(THIS & System.Reflection.MethodBase.GetCurrentMethod().Name)

        ' Restores full opacity, undoing any fade done by MabatakiTimer_Tick, before the new image
        ' is drawn.
        AlphaValue = 255

        If Not SimpleMode Then
            'モデルモード
            If AppConf("PREF/TOGGLE") = "1" And frmInput.txtCommand.Focused And FromHotkey And Not (frmInput.txtCommand.Text.StartsWith("?") And frmInput.txtCommand.SelectionLength > 0) Then
                '入力中にホットキーを押した場合で、トグル設定がオンなら終了
                Util.log("トグルで非表示処理します", "frmMain.doHotkeyAction")
                ' Cancels any pending re-show from KakureTimer and any pending single-click
                ' action, so neither brings the windows back after this hide. The condition above
                ' skips the toggle when the text starts with "?" and has a selection, which is the
                ' state invokeCommandExecuter leaves after an error in simple mode.
                KakureTimer.Enabled = False
                ClickTimer.Enabled = False
                frmInput.txtCommand.Text = ""
                ' PREF/ESCAPE_ACTION "1" hides only the balloons, "2" leaves everything shown, and
                ' any other value also hides AppInitializer.f.
                If AppConf("PREF/ESCAPE_ACTION") = "1" Then
                    frmOutput.txtMessage.Text = ""
                    frmOutput.Hide()
                    frmOutputBack.Hide()
                    frmInput.Hide()
                    frmInputBack.Hide()
                ElseIf AppConf("PREF/ESCAPE_ACTION") = "2" Then
                    'Hideで終了しない場合
                    'NOP
                Else
                    frmOutput.txtMessage.Text = ""
                    frmOutput.Hide()
                    frmOutputBack.Hide()
                    frmInput.Hide()
                    frmInputBack.Hide()
                    AppInitializer.f.Hide()
                End If
                Return
            End If

            ' Read by IMProc_OnExit through AppInitializer.f.HideCanceled; once it is set, that
            ' delayed balloon hide is skipped.
            HideCanceled = True
            ' CMD/FOCUS supplies the image, message and voice used each time the windows are
            ' summoned.
            Dim cmd As ConfigManager.ModelData = ConfigManager.getModelData("CMD/FOCUS", "", "")
            Util.log("背景画像を変更します（" & cmd.Image & "）", THIS & System.Reflection.MethodBase.GetCurrentMethod().Name)
            Me.setBackground(Images.Item(cmd.Image))
            Util.log("背景画像を変更しました（" & cmd.Image & "）", THIS & System.Reflection.MethodBase.GetCurrentMethod().Name)

            ' StyleTimer later restores main.png and restarts MabatakiTimer. The focus image
            ' therefore stays up for one StyleTimer interval, and no blink can overwrite it in the
            ' meantime.
            StyleTimer.Enabled = True
            MabatakiTimer.Enabled = False

            '吹き出し再表示
            frmOutputBack.Show()
            frmOutput.Show()
            frmOutput.txtMessage.Text = ""
            frmOutput.txtMessage.Text = cmd.Message

            'フォーカス音声
            ConfigManager.playMedia(cmd.VoiceFile)

            Me.Show()

            If ShowInput Then

                'frmInput再表示
                frmInput.txtCommand.Text = ""
                frmInput.Show()
                frmInputBack.Show()
                frmInput.Activate()
                ' PREF/IME holds the numeric ImeMode applied every time the box is shown; Int
                ' truncates the setting before assignment.
                frmInput.txtCommand.ImeMode = Int(ConfigManager.AppConf("PREF/IME"))
                frmInput.txtCommand.Focus()
            End If

        Else
            'シンプルモード
            If AppConf("PREF/TOGGLE") = "1" And txtCommand.Focused And Not (txtCommand.Text.StartsWith("?") And txtCommand.SelectionLength > 0) Then
                '入力中にホットキーを押した場合で、トグル設定がオンなら終了
                Util.log("トグルで非表示処理します", "frmMain.doHotkeyAction")
                ' Simple mode has only this form to hide; any ESCAPE_ACTION other than "2" hides
                ' it.
                KakureTimer.Enabled = False
                txtCommand.Text = ""
                If AppConf("PREF/ESCAPE_ACTION") <> "2" Then
                    Me.Hide()
                End If
                Return
            Else
                txtCommand.Text = ""
                Me.Show()
                Me.Activate()
                txtCommand.ImeMode = Int(ConfigManager.AppConf("PREF/IME"))
                txtCommand.Focus()
            End If
        End If
        Util.endOf(THIS & System.Reflection.MethodBase.GetCurrentMethod().Name)
    End Sub

    ''' <summary>
    ''' Builds the modifier and virtual key from PREF/HOTKEY_MOD and PREF/HOTKEY_VALUE, records the
    ''' lParam that WM_HOTKEY will carry, and registers the hotkey for this window. Returns
    ''' RegisterHotKey's result, which is 0 when registration fails, such as when the combination is
    ''' already taken; init reports that with a message box.
    ''' </summary>
    Public Function Register() As Integer
        Util.startOf(THIS & System.Reflection.MethodBase.GetCurrentMethod().Name)
        ' Any other value leaves hotKeyModifiers unchanged (0 on the first call), so the key
        ' registers with no modifier.
        Select Case AppConf("PREF/HOTKEY_MOD")
            Case "ALT"
                hotKeyModifiers = MOD_ALT
            Case "CTRL"
                hotKeyModifiers = MOD_CONTROL
            Case "SHIFT"
                hotKeyModifiers = MOD_SHIFT
            Case "WIN"
                hotKeyModifiers = MOD_WIN
        End Select
        ' Parsed by name into the Keys enum ignoring case, so "space" and "Space" both give
        ' Keys.Space; an unknown name throws.
        hotKeyKey = [Enum].Parse(GetType(Keys), AppConf("PREF/HOTKEY_VALUE"), True)
        ' WM_HOTKEY puts the modifiers in the low word and the virtual key in the high word. For
        ' CTRL+Space, 2 Or (&H20 << 16) gives &H200002.
        hotKeyLParam = New IntPtr(hotKeyModifiers Or (hotKeyKey << 16))
        Return RegisterHotKey(Me.Handle, hotKeyId, hotKeyModifiers, hotKeyKey)
    End Function

    ''' <summary>
    ''' Releases the registration made by Register, using the same hotKeyId on this window handle.
    ''' </summary>
    Public Function Unregister() As Integer
        Util.startOf(THIS & System.Reflection.MethodBase.GetCurrentMethod().Name)
        Return UnregisterHotKey(Me.Handle, hotKeyId)
    End Function

    ''' <summary>
    ''' ウィンドウメッセージを処理するメソッド
    ''' </summary>
    ''' <param name="m">ウィンドウメッセージ</param>
    Protected Overrides Sub WndProc(ByRef m As Message)

        ' Every message, handled or not, still reaches MyBase.WndProc at the end, so default
        ' processing is kept.
        If m.Msg = WM_HOTKEY Then
            ' Compared with the lParam recorded by Register, so only the configured combination
            ' triggers the action.
            If m.LParam = hotKeyLParam Then
                'ホットキーが押されたとき
                Util.log("ホットキーを受け付けました", THIS & System.Reflection.MethodBase.GetCurrentMethod().Name)
                doHotkeyAction()
            End If
        ElseIf m.Msg = WM_COPYDATA Then
            ' Reads the sender's COPYDATASTRUCT from lParam; only lpData is used.
            Dim strMsg As String = CType(m.GetLParam(GetType(COPYDATASTRUCT)), COPYDATASTRUCT).lpData
            Util.log("リスナがメッセージを受信しました：" & strMsg, "")
            ' $TTPC_FOCUS acts like the hotkey, toggle included. $TTPC_LAUNCHED passes FromHotkey
            ' False, so it shows the windows instead of toggling them. Any other text is executed
            ' as a command.
            If strMsg = "$TTPC_FOCUS" Then
                doHotkeyAction()
            ElseIf strMsg = "$TTPC_LAUNCHED" Then
                ' With PREF/TOUCH_ONLAUNCH "1" the list view opens and keeps focus, and the input
                ' balloon is not shown.
                If AppConf("PREF/TOUCH_ONLAUNCH") = "1" Then
                    frmListView.Show()
                    frmListView.Focus()
                    doHotkeyAction(False, False)
                    frmListView.Activate()
                Else
                    doHotkeyAction(True, False)
                    frmInput.Activate()
                End If
            Else
                ' Model mode shows this window before running the text through frmInput; simple
                ' mode hands it to AppInitializer.f.
                If Not SimpleMode Then
                    Me.Show()
                    frmInput.invokeCommandExecuter(strMsg)
                Else
                    AppInitializer.f.invokeCommandExecuter(strMsg)
                End If
            End If
        End If

        MyBase.WndProc(m)

    End Sub

#Region "初期処理"

    ''' <summary>透過処理を行う</summary>
    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            ' Read when the window handle is created, so SimpleMode decides the styles only for
            ' handles created afterwards.
            Dim cp As System.Windows.Forms.CreateParams = MyBase.CreateParams

            'CreateParams を返すときに WS_EX_LAYERED を加える
            If Not SimpleMode Then
                ' WS_EX_LAYERED makes the window's picture come only from UpdateLayeredWindow in
                ' setBackground; simple mode leaves it off so BackgroundImage paints normally.
                cp.ExStyle = cp.ExStyle Or WS_EX_LAYERED
            End If

            'タイトルバー削除
            cp.Style = cp.Style And (Not WS_BORDER)
            cp.Style = cp.Style And (Not WS_THICKFRAME)

            Return cp
        End Get
    End Property

    ''' <summary>
    ''' Construction order: read PREF/HIDDEN_MODE into FormHidden, build the context menu and hotkey
    ''' in init, fill autocomplete in simple mode, then lay out the mode's UI, which uses FormHidden
    ''' for visibility. doHotkey only applies in model mode; simple mode just focuses its text box.
    ''' MessageKey picks the CMD entry whose image and message are shown first.
    ''' </summary>
    Public Sub New(Optional ByVal doHotkey As Boolean = False, Optional ByVal MessageKey As String = "")

        '呼び出しコードで必要 
        Util.startOf("frmMain.New")
        InitializeComponent()

        '完全に隠す場合
        If AppConf("PREF/HIDDEN_MODE") = "1" Then
            ' Only "1" hides everything from the start; "2" is handled elsewhere as hiding just
            ' the balloons after certain events.
            FormHidden = True
        Else
            FormHidden = False
        End If

        init()
        If SimpleMode Then
            loadCommands()
        End If

        initUI(MessageKey)

        If SimpleMode Then
            txtCommand.Focus()
        ElseIf doHotkey Then
            'ホットキーを押されたとき
            doHotkeyAction()
        End If
        ' A single click waits one system double-click interval in ClickTimer, so a double-click
        ' can cancel it before doHotkeyAction runs.
        ClickTimer.Interval = SystemInformation.DoubleClickTime
        Util.endOf("frmMain.New")

        ' These two handlers are attached by hand after initialization, while the other events use
        ' Handles clauses.
        AddHandler Me.MouseDoubleClick, AddressOf frmMain_MouseDoubleClick
        AddHandler Me.MouseDown, AddressOf frmMain_MouseDown
    End Sub


    ''' <summary>
    ''' Rebuilds the context menu and registers the hotkey. Clearing first lets a repeated call
    ''' rebuild the menu instead of duplicating items.
    ''' </summary>
    Public Sub init(Optional ByVal ReloadMode As Boolean = False)
        Util.startOf("frmMain.init")

        'コンテキストメニュー構成
        ContextMenuStrip1.Items.Clear()

        ' Start item whose submenu mirrors the merged per-user and all-users Programs folders
        ' through addChildren.
        Dim denItem As New ToolStripMenuItem("スタート")
        denItem.Image = DenIcon

        ' PREF/STARTBUTTON "0" puts the start item on top followed by a separator, "1" puts it at
        ' the bottom after one, and any other value omits it.
        If AppConf("PREF/STARTBUTTON") = "0" Then
            Util.log("スタートメニューをコンテキストメニュー最上部に表示します", "")
            ' Any error while reading the folders is logged and the start item is not added; the
            ' rest of the menu is still built.
            Try
                addChildren(denItem, usp)
                ContextMenuStrip1.Items.Add(denItem)
                ContextMenuStrip1.Items.Add("-")
            Catch ex As Exception
                Util.log("スタートメニューの追加に失敗しました", "")
                Util.log(ex.Message, "")
                Util.log(ex.StackTrace, "")
            End Try
        End If

        Util.log("コマンドをコンテキストメニューに追加します", "")
        ' Entries with DontShow "Yes" are skipped and "[区切り線]" rows become separators; the other
        ' entries become items in CommandList order.
        For Each c As ConfigManager.CommandInfo In CommandList
            If c.DontShow <> "Yes" Then
                If c.Command = "[区切り線]" Then
                    ContextMenuStrip1.Items.Add("-")
                Else
                    addMenuItem(c.Command, c.ExecutionPath)
                End If
            End If
        Next

        If AppConf("PREF/STARTBUTTON") = "1" Then
            Util.log("スタートメニューをコンテキストメニュー最下部に表示します", "")
            Try
                ' Added before addChildren, so this separator remains even when reading the
                ' folders fails.
                ContextMenuStrip1.Items.Add("-")
                addChildren(denItem, usp)
                ContextMenuStrip1.Items.Add(denItem)
            Catch ex As Exception
                Util.log("スタートメニューの追加に失敗しました", "")
                Util.log(ex.Message, "")
                Util.log(ex.StackTrace, "")
            End Try
        End If

        'ホットキー登録
        If Register() = 0 Then
            ' ホットキーがすでに登録されている場合はエラー・メッセージを表示する
            MessageBox.Show("ホットキーが既に登録済みです", "ホットキー登録済み", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End If
        Util.endOf("frmMain.init")
    End Sub

    ''' <summary>コマンド1件をコンテキストメニューに加える</summary>
    Public Sub addMenuItem(ByVal command As String, ByVal path As String)
        ' Adds one item whose image depends on the execution path. Its click runs the command by
        ' name through MenuItemClicked, and Tag keeps the path.
        Dim c As ConfigManager.CommandInfo
        c.Command = command
        c.ExecutionPath = path
        Dim tsmi As New ToolStripMenuItem(c.Command)
        ' Reserved $TTPC_ prefixes map to fixed icons, checked in this order. $TTPC_TOUCH uses
        ' icon.ico from the current model folder, or from model_simple in simple mode.
        If c.ExecutionPath.StartsWith("$TTPC_MODEL") Then
            'モデル変更
            tsmi.Image = MakerIcon
        ElseIf c.ExecutionPath.StartsWith("$TTPC_HIDE") Then
            '非表示
            tsmi.Image = HideIcon
        ElseIf c.ExecutionPath.StartsWith("$TTPC_EXIT") Then
            '終了
            tsmi.Image = QuitIcon
        ElseIf c.ExecutionPath.StartsWith("$TTPC_CHANGE") Then
            'シンプルモード切り替え
            tsmi.Image = ChangeIcon
        ElseIf c.ExecutionPath.StartsWith("$TTPC_EDIT") Then
            '編集
            tsmi.Image = EditIcon
        ElseIf c.ExecutionPath.StartsWith("$TTPC_TOUCH") Then
            'タッチメニュー
            If SimpleMode Then
                tsmi.Image = Util.loadBitmap(AppPath() & "model_simple\icon.ico")
            Else
                Dim iconPath As String = AppPath() & AppConf("PREF/MODEL") & "\icon.ico"
                tsmi.Image = New Icon(iconPath).ToBitmap()
            End If
        ElseIf c.ExecutionPath.StartsWith("http://") Or c.ExecutionPath.StartsWith("https://") Then
            tsmi.Image = InternetIcon
        Else
            ' Only the trimmed part before the first "|" is inspected as a path; for "C:\Tools |
            ' -v", checkPath is "C:\Tools".
            Dim checkPath As String = Trim(Split(c.ExecutionPath, "|")(0))
            ' A leading "@" names an item relative to the extention folder; the rest of the name
            ' is passed to Util.getFullPath with that folder as base.
            If checkPath.StartsWith("@") Then
                '拡張
                checkPath = Util.getFullPath(Mid(checkPath, 2), AppPath() & "extention\")
            End If
            If System.IO.Directory.Exists(checkPath) Then
                'フォルダ
                tsmi.Image = FolderIcon
            Else
                ' A name that is not an existing file and contains no ":" is passed to
                ' Util.getFullPath with an empty base before the final check. Names with a drive
                ' colon are used as they are.
                If Not System.IO.File.Exists(checkPath) And Not checkPath.Contains(":") Then
                    'ファイルの場合
                    checkPath = Util.getFullPath(checkPath, "")
                End If

                ' Files get their associated shell icon. If extraction throws, the item simply has
                ' no image, and a path that matches nothing also stays without one.
                If System.IO.File.Exists(checkPath) Then
                    Try
                        Using ico As Icon = Icon.ExtractAssociatedIcon(checkPath)
                            tsmi.Image = ico.ToBitmap()
                        End Using
                    Catch ex As Exception
                        Util.log("アイコンの設定に失敗しました：" & checkPath, "")
                    End Try
                End If
            End If
        End If
        ' MenuItemClicked sends the item's Text, not this Tag, to the executer.
        AddHandler tsmi.Click, AddressOf MenuItemClicked
        tsmi.Tag = c.ExecutionPath
        ContextMenuStrip1.Items.Add(tsmi)
    End Sub

    ''' <summary>
    ''' Chooses the mode's layout, allows drag and drop only in model mode, then applies FormHidden.
    ''' </summary>
    Private Sub initUI(Optional ByVal MessageKey As String = "")
        Util.startOf("frmMain.initUI")

        If SimpleMode Then
            initSimpleUI()
            Me.AllowDrop = False
        Else
            initModelUI(MessageKey)
            Me.AllowDrop = True
        End If

        ' Hiding keeps the window out of sight, but Register in init has already created its
        ' handle, so the hotkey and WM_COPYDATA still arrive.
        If FormHidden Then
            Me.Hide()
        Else
            Me.Visible = True
        End If
        Util.endOf("frmMain.initUI")
    End Sub

    ''' <summary>メインフォームの表示位置を取得する</summary>
    Private Function getLocation() As Point
        ' Computes the new window position. When AppInitializer holds a location and size cached
        ' before a restart, the corner named by PREF/ANCHOR stays fixed: "0" top left, "1" bottom
        ' left, "2" top right, "3" bottom right, anything else top left. Without a cache it uses
        ' PREF/LEFT and PREF/TOP when PREF/CONFIG_VER is set, otherwise (0,0).
        Util.startOf("frmMain.getLocation")
        Dim fx, fy As Integer
        Try

            ' A cached Point or Size equal to Nothing, meaning (0,0) or an empty size, counts as
            ' no cache.
            If (AppInitializer.fLocBefore <> Nothing) And (AppInitializer.fSizeBefore <> Nothing) Then
                Select Case AppConf("PREF/ANCHOR")
                    Case "0" ' 左上
                        fx = AppInitializer.fLocBefore.X
                        fy = AppInitializer.fLocBefore.Y
                    Case "1" ' 左下
                        fx = AppInitializer.fLocBefore.X
                        fy = AppInitializer.fLocBefore.Y - (FormBackgroundSize.Height - AppInitializer.fSizeBefore.Height)
                    Case "2" ' 右上
                        fx = AppInitializer.fLocBefore.X - (FormBackgroundSize.Width - AppInitializer.fSizeBefore.Width)
                        fy = AppInitializer.fLocBefore.Y
                    Case "3" ' 右下
                        ' Example for "3": a cached location of (500,400), a cached size of
                        ' 200x300 and a new background of 250x320 give (450,380). The bottom right
                        ' corner stays at (700,700) in both cases.
                        fx = AppInitializer.fLocBefore.X - (FormBackgroundSize.Width - AppInitializer.fSizeBefore.Width)
                        fy = AppInitializer.fLocBefore.Y - (FormBackgroundSize.Height - AppInitializer.fSizeBefore.Height)
                    Case Else ' 左上
                        fx = AppInitializer.fLocBefore.X
                        fy = AppInitializer.fLocBefore.Y
                End Select
                Util.log("キャッシュの位置を適用します（SimpleMode=" & SimpleMode & "）", "")

            ElseIf AppConf("PREF/CONFIG_VER") <> "" Then
                'キャッシュがない初期起動時
                fx = CInt(AppConf("PREF/LEFT"))
                ' CInt throws on a non-numeric setting; the Catch then returns Nothing, and the
                ' caller keeps the current location.
                fy = CInt(AppConf("PREF/TOP"))
                Util.log("設定ファイルの位置を適用します（SimpleMode=" & SimpleMode & "）", "")
            Else
                Util.log(".NETバージョンの以前の設定ファイルです。位置を適用します", "")
            End If
            Util.log("位置=(" & fx & "," & fy & ")", "")
            Return New Point(fx, fy)
        Catch ex As Exception
            Util.log("エラーが発生したため、位置を適用しません", "")
            Util.log(ex.ToString, "")
            ' Nothing becomes Point (0,0). Callers skip applying any result equal to (0,0),
            ' including a genuinely computed (0,0).
            Return Nothing
        Finally
            Util.endOf("frmMain.getLocation")
        End Try
    End Function

#End Region


    ''' <summary>本体のクリックイベント</summary>
    Private Sub frmMain_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Click
        ' Clicks on the form do nothing in simple mode.
        If SimpleMode Then Return

        ' Alt is the default hide modifier; PREF/HIDEKEY may pick CTRL or SHIFT instead.
        Dim EscKey As Keys = Keys.Alt
        Select Case AppConf("PREF/HIDEKEY")
            Case "ALT"
                EscKey = Keys.Alt
            Case "CTRL"
                EscKey = Keys.Control
            Case "SHIFT"
                EscKey = Keys.Shift
        End Select

        ' Exact equality: the hide path runs only while that one modifier alone is held, so
        ' Ctrl+Alt with Alt configured counts as a normal click.
        If (Control.ModifierKeys = EscKey) Then
            'Altキーが押されていたら状態を退避してから隠す
            OutputVisible = frmOutput.Visible
            InputVisible = frmInput.Visible

            ' The states saved just above let KakureTimer_Tick restore only the balloons that were
            ' shown.
            frmOutput.Hide()
            frmOutputBack.Hide()
            frmInput.Hide()
            frmInputBack.Hide()
            AppInitializer.f.Hide()
            ' With PREF/CLICK_BACKGROUND "1", a synthetic left click is sent after the windows are
            ' hidden, so it lands on whatever lies under the cursor.
            If AppConf("PREF/CLICK_BACKGROUND") = "1" Then
                clickBackground()
            End If
            ' PREF/SHOWWAIT is in seconds, so "3" sets KakureTimer to 3000 ms. Zero or less leaves
            ' the windows hidden until they are summoned.
            If CInt(AppConf("PREF/SHOWWAIT")) > 0 Then
                KakureTimer.Interval = CInt(AppConf("PREF/SHOWWAIT")) * 1000
                KakureTimer.Start()
            End If
        Else
            frmInput.Activate()
            frmInput.txtCommand.Focus()
            ' A drag also ends in Click. The form only counts as clicked when it has not moved
            ' since MouseDown stored mousePoint2, so a drag does not start ClickTimer.
            If Me.Left = mousePoint2.X And Me.Top = mousePoint2.Y Then
                AlphaValue = 255
                ClickTimer.Enabled = True
            End If
        End If


    End Sub

    ''' <summary>ドラッグ開始位置と、クリック判定用のフォーム位置を取っておく</summary>
    Private Sub frmMain_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' mousePoint is the grab offset inside the window that MouseMove uses; mousePoint2 is the
        ' window position that the click check in frmMain_Click compares against.
        If (e.Button And MouseButtons.Left) = MouseButtons.Left Then
            mousePoint = New Point(e.X, e.Y)
            mousePoint2 = New Point(Me.Left, Me.Top)
        End If
    End Sub

    ''' <summary>シングルクリックの処理を止め、ダブルクリックされた座標のコマンドを AsyncTimer で実行する</summary>
    Private Sub frmMain_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Stops the pending single-click action, so a double-click never also triggers
        ' doHotkeyAction.
        ClickTimer.Enabled = False
        dcPoint = New Point(e.X, e.Y)
        ' The area lookup runs on the next AsyncTimer tick rather than inside the mouse handler.
        AsyncTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Fires one double-click interval after a still click with no double-click in between;
    ''' disabling it first makes it one-shot.
    ''' </summary>
    Private Sub ClickTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClickTimer.Tick
        ClickTimer.Enabled = False
        doHotkeyAction()
    End Sub


    ''' <summary>
    ''' Resolves a double-click in three steps. First, in model mode, the first area in ClickArea
    ''' that contains dcPoint and whose command does not end in "|" wins. Next comes
    ''' PREF/DCLICK_ACTION if it is set. Otherwise the first CommandList entry whose path is
    ''' $TTPC_EDIT is run by its command name.
    ''' </summary>
    Private Sub AsyncTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AsyncTimer.Tick
        AsyncTimer.Enabled = False

        Util.log("ダブルクリックされた座標：(" & dcPoint.X & "," & dcPoint.Y & ")", "")

        If Not SimpleMode And ClickArea IsNot Nothing Then
            For Each Item As DoubleClickAction In ClickArea
                ' Drop-target areas ending in "|" are passed over here, so a double-click on one
                ' falls through to the default handling.
                If Item.Area.IsVisible(dcPoint) Then
                    'エリアをクリックされたとき
                    If Not Item.ExecuteCommand.EndsWith("|") Then
                        Util.log("登録エリアに該当しました。コマンドを実行します：" & Item.ExecuteCommand, "")
                        frmInput.invokeCommandExecuter(Item.ExecuteCommand)
                        Return
                    End If
                End If
            Next
        End If

        Util.log("デフォルトのダブルクリック処理を行います", "")

        If AppConf("PREF/DCLICK_ACTION") <> "" Then
            '設定ファイルにダブルクリック時の動作が設定されていれば実行
            If Not SimpleMode Then
                frmInput.invokeCommandExecuter(AppConf("PREF/DCLICK_ACTION"))
            Else
                invokeCommandExecuter(AppConf("PREF/DCLICK_ACTION"))
            End If
        Else
            '設定メニューを開く
            For Each Item As ConfigManager.CommandInfo In CommandList
                ' Commands run by name, so the settings entry is found by its path and then
                ' invoked through its Command text.
                If Item.ExecutionPath = "$TTPC_EDIT" Then
                    If Not SimpleMode Then
                        frmInput.invokeCommandExecuter(Item.Command)
                    Else
                        invokeCommandExecuter(Item.Command)
                    End If
                    Return
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Copies config.txt to a file named config_ plus a yyyyMMddHHmmss stamp, then writes the
    ''' window position into PREF/LEFT and PREF/TOP and saves. getLocation reads these values at the
    ''' next start when no cache exists.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Util.startOf("frmMain.frmMain_FormClosing")

        Dim fn As String = AppPath() & "config.txt"
        Dim backFn As String = AppPath() & "config_" & Format(Now, "yyyyMMddHHmmss") & ".txt"
        If fn <> backFn Then
            System.IO.File.Copy(fn, backFn, True)
        End If

        AppConf("PREF/LEFT") = Me.Left
        AppConf("PREF/TOP") = Me.Top
        ConfigManager.saveAppConfig()
        NotifyIcon1.Visible = False
        Util.endOf("frmMain.frmMain_FormClosing")
    End Sub

    ''' <summary>左クリックドラッグでウィンドウの位置を移動する</summary>
    Private Sub frmMain_MouseMove(ByVal sender As Object, _
                ByVal e As System.Windows.Forms.MouseEventArgs) _
                Handles Me.MouseMove
        ' Moves the window by the pointer's offset from the grab point: grabbed at (10,10) and now
        ' at (15,12) in client terms, the window shifts 5 right and 2 down. Because the window
        ' follows the pointer, e stays near the grab point.
        If (e.Button And System.Windows.Forms.MouseButtons.Left) = _
                       System.Windows.Forms.MouseButtons.Left Then
            'マウスの動いた相対距離を計算する
            Me.Left += e.X - mousePoint.X
            Me.Top += e.Y - mousePoint.Y
        End If
    End Sub

    ''' <summary>位置に要素まわってこないからサブフォームでついてこさせる</summary>
    Private Sub frmMain_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
        ' Keeps the balloon forms at fixed offsets from this window; for example, Left 300 with
        ' CONF/UBAL_LEFT 120 puts frmInput at 420. Each back form sits exactly under its front
        ' form.
        If Not SimpleMode Then
            frmInput.Left = Me.Left + ConfigManager.ModelConf("CONF/UBAL_LEFT")
            frmInput.Top = Me.Top + ConfigManager.ModelConf("CONF/UBAL_TOP")
            frmInputBack.Left = frmInput.Left
            frmInputBack.Top = frmInput.Top
            frmOutput.Left = Me.Left + ConfigManager.ModelConf("CONF/MBAL_LEFT")
            frmOutput.Top = Me.Top + ConfigManager.ModelConf("CONF/MBAL_TOP")
            frmOutputBack.Left = frmOutput.Left
            frmOutputBack.Top = frmOutput.Top

            'フォーカス音声再生用にとっておく
            ConfigManager.frmMainLeft = Me.Left
            ConfigManager.frmMainTop = Me.Top
        End If
        ' The list view's Left follows in both modes, offset by PREF/TOUCH_LEFT; its Top is not
        ' changed here.
        frmListView.Left = Me.Left + ConfigManager.AppConf("PREF/TOUCH_LEFT")
    End Sub

#Region "ドラッグ＆ドロップ処理"

    ''' <summary>ドラッグ中のラグを低減するためにドロップ時のイベントを分離しておく</summary>
    Private Sub frmMain_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        Util.startOf("frmMain.frmMain_DragEnter")
        ' Only file drops get the Copy effect, so only those can be dropped on the form.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If
        Util.endOf("frmMain.frmMain_DragEnter")
    End Sub

    ''' <summary>ドラッグされた情報をコマンドとして読み込みモードへ追加する</summary>
    Private Sub frmMain_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        ' e.X and e.Y are screen coordinates; subtracting the window position makes them
        ' comparable with the form-relative click areas.
        Util.log("ドロップされた座標：(" & e.X - Me.Left & "," & e.Y - Me.Top & ")", "")
        Dim mp As Point = New Point(e.X - Me.Left, e.Y - Me.Top)

        If SimpleMode Or ClickArea Is Nothing Then
            Return
        End If

        ' Unlike the double-click lookup, every matching drop area runs, not just the first.
        For Each Item As DoubleClickAction In ClickArea
            If Item.Area.IsVisible(mp) Then
                If Item.ExecuteCommand.EndsWith("|") Then
                    'エリアをドロップされたとき
                    Dim itm As String = ""
                    For Each drp As String In e.Data.GetData(DataFormats.FileDrop)
                        ' Each path is quoted and followed by a space. Dropping C:\a.txt and C:\b
                        ' c.txt on app.exe| runs app.exe|"C:\a.txt" "C:\b c.txt" with a trailing
                        ' space.
                        itm &= """" & drp & """ "
                    Next
                    Util.log("登録エリアに該当しました。コマンドを実行します：" & Item.ExecuteCommand & itm, "")
                    frmInput.invokeCommandExecuter(Item.ExecuteCommand & itm)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Hides an open list view, then runs the item by its Text, which the executer treats as a
    ''' command name; model mode shows this window first.
    ''' </summary>
    Private Sub MenuItemClicked(ByVal sender As Object, ByVal e As EventArgs)
        Util.startOf("frmMain.MenuItemClicked")
        If frmListView.Visible Then
            frmListView.hideForm(False)
        End If
        Dim itm As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

        If Not SimpleMode Then
            'モデルモードバージョン
            Me.Show()
            frmInput.invokeCommandExecuter(itm.Text)
        Else
            'シンプルモードバージョン
            invokeCommandExecuter(itm.Text)
        End If
        Util.endOf("frmMain.MenuItemClicked")
    End Sub

    ''' <summary>
    ''' Works like MenuItemClicked, but runs the item's Tag, which is the full path of a start menu
    ''' file or of a folder with no entries.
    ''' </summary>
    Private Sub StartMenuItemClicked(ByVal sender As Object, ByVal e As EventArgs)
        Util.startOf("frmMain.StartMenuItemClicked")
        If frmListView.Visible Then
            frmListView.hideForm(False)
        End If
        Dim itm As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

        If Not SimpleMode Then
            'モデルモードバージョン
            Me.Show()
            frmInput.invokeCommandExecuter(CStr(itm.Tag))
        Else
            'シンプルモードバージョン
            invokeCommandExecuter(CStr(itm.Tag))
        End If
        Util.endOf("frmMain.StartMenuItemClicked")
    End Sub

#End Region

    ''' <summary>トレイアイコンの左クリックで呼び出す</summary>
    Private Sub NotifyIcon1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseUp
        Util.startOf("frmMain.NotifyIcon1_MouseUp")
        ' Only a left-button release calls doHotkeyAction.
        If e.Button = MouseButtons.Left Then
            doHotkeyAction()
        End If
        Util.endOf("frmMain.NotifyIcon1_MouseUp")
    End Sub

    ''' <summary>スタートメニューの項目を子メニューとして加える</summary>
    Private Sub addChildren(ByRef TargetItem As ToolStripMenuItem, ByVal ParentPath As String)
        ' Fills TargetItem with one submenu level for ParentPath and recurses into subfolders.
        ' Per-user entries come first; entries from the matching all-users folder are added only
        ' when their file name is not already taken, so a user entry shadows a common one of the
        ' same name. Items are sorted by file name with extension, shown without it, and carry
        ' their full path in Tag.
        Dim commonEntries() As String
        Dim idx As Integer
        Dim children() As ToolStripMenuItem
        Dim entries As New SortedList(Of String, String)
        ' Throws when ParentPath does not exist; init catches that at the top level.
        Dim userEntries() As String = System.IO.Directory.GetFileSystemEntries(ParentPath, "*")

        'ユーザのスタートメニュー
        For Each entry As String In userEntries
            ' Hidden entries are left out. Names within one folder are unique, so Add cannot meet
            ' a duplicate key in this loop.
            If (System.IO.File.GetAttributes(entry) And System.IO.FileAttributes.Hidden) <> System.IO.FileAttributes.Hidden Then
                Util.log("ユーザメニューの追加：" & entry, "")
                entries.Add(System.IO.Path.GetFileName(entry), entry)
            End If
        Next

        '共通のスタートメニュー
        If Not ParentPath.StartsWith(csp) And System.IO.Directory.Exists(Replace(ParentPath, usp, csp)) Then
            ' Common entries are merged only for paths outside the all-users tree. A folder
            ' reached through a common entry is already common, so its level is not merged again.
            commonEntries = System.IO.Directory.GetFileSystemEntries(Replace(ParentPath, usp, csp), "*")
            For Each entry As String In commonEntries
                If (System.IO.File.GetAttributes(entry) And System.IO.FileAttributes.Hidden) <> System.IO.FileAttributes.Hidden Then
                    Util.log("ユーザメニューの追加：" & entry, "")
                    Dim entryName As String = System.IO.Path.GetFileName(entry)
                    If Not entries.ContainsKey(entryName) Then
                        entries.Add(entryName, entry)
                    End If
                End If
            Next
        End If

        ' An empty folder gives a zero-length array and adds no dropdown items.
        ReDim children(entries.Count - 1)
        idx = 0
        For Each itemPath As String In entries.Values
            children(idx) = New ToolStripMenuItem(System.IO.Path.GetFileNameWithoutExtension(itemPath))
            children(idx).Tag = itemPath
            If System.IO.Directory.Exists(itemPath) Then
                'フォルダ
                children(idx).Image = FolderIcon
                ' Recursion fills the folder first. A folder that ends up with no children gets a
                ' click handler instead, so choosing it runs its path.
                addChildren(children(idx), itemPath)
                If Not children(idx).HasDropDownItems Then
                    AddHandler children(idx).Click, AddressOf StartMenuItemClicked
                End If
            Else
                'ファイル
                Using ico As Icon = Icon.ExtractAssociatedIcon(itemPath)
                    children(idx).Image = ico.ToBitmap()
                End Using
                AddHandler children(idx).Click, AddressOf StartMenuItemClicked
            End If
            idx += 1
        Next
        TargetItem.DropDownItems.AddRange(children)
    End Sub

    ''' <summary>
    ''' Dropping a file on the command box opens frmConfig as a new entry. The first dropped path
    ''' fills the execution path, the edit, HR and delete buttons are disabled, and the placeholder
    ''' name is selected so it can be typed over.
    ''' </summary>
    Private Sub txtCommand_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtCommand.DragDrop
        Util.startOf("frmMain.txtCommand_DragDrop")
        If frmListView.Visible Then
            frmListView.hideForm(False)
        End If
        frmConfig.Show()
        frmConfig.txtExecutionPath.Text = e.Data.GetData(DataFormats.FileDrop)(0)
        frmConfig.cmdEdit.Enabled = False
        frmConfig.cmdHR.Enabled = False
        frmConfig.cmdDelete.Enabled = False
        frmConfig.txtCommand.Text = "あたらしいコマンド"
        frmConfig.txtCommand.SelectAll()
        frmConfig.txtCommand.Focus()
        Util.endOf("frmMain.txtCommand_DragDrop")
    End Sub

#Region "崩す"

    ''' <summary>モデルモードでの初期化</summary>
    Private Sub initModelUI(Optional ByVal MessageKey As String = "")
        ' Lays out model mode. It sizes the output balloon from balloon_model.png, picks the first
        ' background image, positions the window, builds click areas from AreaConf and sizes the
        ' input balloon. It then sets balloon visibility from FormHidden and MessageKey, and
        ' applies the icon, title, font and TopMost. The background must be set before
        ' getLocation, because setBackground stores the FormBackgroundSize that getLocation reads.
        Util.startOf("frmMain.initModelUI")
        Dim THISINFO As String = THIS & System.Reflection.MethodBase.GetCurrentMethod().Name
        ' The form's own command box belongs to simple mode; model mode uses frmInput's.
        txtCommand.Visible = False

        'デフォルトメッセージ表示
        Dim bmpMessage As System.Drawing.Bitmap
        bmpMessage = CType(Images("balloon_model.png"), System.Drawing.Bitmap)
        With frmOutput
            .Width = bmpMessage.Width
            .Height = bmpMessage.Height
            .txtMessage.Left = ConfigManager.ModelConf("CONF/TXT_LEFT")
            .txtMessage.Top = ConfigManager.ModelConf("CONF/TXT_TOP")
            .txtMessage.Width = ConfigManager.ModelConf("CONF/TXT_WIDTH")
            .txtMessage.Height = ConfigManager.ModelConf("CONF/TXT_HEIGHT")
        End With
        frmOutputBack.setAlphaBackground(bmpMessage)
        Dim cmd As ConfigManager.ModelData

        ' Visible start: StyleTimer later swaps back to main.png and starts the blinking.
        If FormHidden = False Then

            'スタイルタイマー起動
            Util.log("表示モードとして処理を行います", THISINFO)
            StyleTimer.Enabled = True
            MabatakiTimer.Enabled = False

            If MessageKey <> "" Then

                'CMD/設定保存、CMD/モデル保存の場合はSTART_MSGを表示
                Util.log("メッセージキーの指定がありました：" & MessageKey, THISINFO)
                cmd = ConfigManager.getModelData(MessageKey, "", "")
                ' An empty image means MessageKey has no entry, so main.png is shown with a
                ' message naming the missing key.
                If cmd.Image <> "" Then
                    Util.log("指定の画像を反映させます：" & cmd.Image, THISINFO)
                    Me.setBackground(Images(cmd.Image))
                    frmOutput.txtMessage.Text = cmd.Message
                    'フォーカス音声
                    ConfigManager.playMedia(cmd.VoiceFile)
                Else
                    Util.log("画像が指定されていないため標準画像を反映させます", THISINFO)
                    Me.setBackground(Images("main.png"))
                    frmOutput.txtMessage.Text = "「" & MessageKey & "」に対応する応答メッセージが未登録です"
                End If

            Else

                '表示処理
                Util.log("メッセージキーの指定がないため標準画像を反映させます", THISINFO)
                Me.setBackground(Images("main.png"))

            End If

        Else

            '表示フラグOFFの場合は常に標準画像となるようにする
            Util.log("非表示モードとして処理を行います（標準画像の反映のみ）", THISINFO)
            Me.setBackground(Images("main.png"))

        End If

        '表示位置
        Dim loc As Point = getLocation()
        ' A (0,0) result is treated as failure, and the current location is kept.
        If loc <> Nothing Then
            Util.log("ロケーションを取得しました", "")
            Me.Location = loc
        Else
            Util.log("ロケーションの取得に失敗しました", "")
        End If

        'クリッカブルエリアを設定
        For Each s As String In AreaConf.Values
            ' Each AreaConf value is split on tabs: field 1 is the command, and fields from 2 on
            ' are "x,y" points.
            Dim params() As String = Split(s, vbTab)
            addClickableArea(getPointsFromConfig(params), params(1))
        Next

        'frmListView用
        ConfigManager.frmMainLeft = Me.Left
        ConfigManager.frmMainTop = Me.Top

        Dim bmpInput As System.Drawing.Bitmap
        bmpInput = CType(Images("balloon_user.png"), System.Drawing.Bitmap)
        With frmInput
            .Width = bmpInput.Width
            .Height = bmpInput.Height
            .txtCommand.Left = ConfigManager.ModelConf("CONF/INPUT_LEFT")
            .txtCommand.Top = ConfigManager.ModelConf("CONF/INPUT_TOP")
            .txtCommand.Width = ConfigManager.ModelConf("CONF/INPUT_WIDTH")
        End With
        frmInputBack.setAlphaBackground(bmpInput)

        ' A hidden start hides every balloon. After CMD/設定保存 with PREF/HIDDEN_MODE "2", only the
        ' output balloon shows. Otherwise both balloons show.
        If FormHidden Then

            Util.log("完全非表示モードのため吹き出しを非表示にします", "")
            frmInput.Hide()
            frmInputBack.Hide()
            frmOutput.Hide()
            frmOutputBack.Hide()

        ElseIf MessageKey = "CMD/設定保存" And AppConf("PREF/HIDDEN_MODE") = "2" Then
            '設定保存時に吹き出し非表示モードならモデルの吹き出しは表示

            Util.log("吹き出し非表示モードのためモデルの吹き出しのみ表示します", "")
            frmOutputBack.Show()
            frmOutput.Show()

        Else

            '入力用背景画像・吹き出し表示
            Util.log("表示モードのため吹き出しを表示します", "")
            frmInput.Show()
            frmInputBack.Show()
            frmOutputBack.Show()
            frmOutput.Show()

        End If

        Util.log("アイコンを読み込みます", "")

        'アイコン
        Dim iconPath As String = AppPath() & AppConf("PREF/MODEL") & "\icon.ico"
        ' The model folder named by PREF/MODEL supplies both the window icon and the tray icon.
        Me.Icon = New Icon(iconPath)
        Me.NotifyIcon1.Icon = Me.Icon

        If Trim(ConfigManager.ModelConf("CONF/APPNAME")) <> "" Then
            ' The title gets the IMOUTOMAIN_ prefix plus CONF/APPNAME, the same format the
            ' simple-mode title uses; an empty APPNAME keeps the existing title.
            Me.Text = "IMOUTOMAIN_" & Trim(ConfigManager.ModelConf("CONF/APPNAME"))
            Me.NotifyIcon1.Text = Trim(ConfigManager.ModelConf("CONF/APPNAME"))
        End If

        ' Only the face comes from CONF/FONTNAME; the size is fixed at 8 points.
        Dim fontStr As String = ConfigManager.ModelConf("CONF/FONTNAME")
        If ConfigManager.ModelConf("CONF/FONTNAME") <> "" Then
            'メッセージフォント設定
            frmOutput.txtMessage.Font = New Font(fontStr, 8.0)
        End If

        'すべてのコントロールでTopMost設定
        frmOutputBack.TopMost = True
        frmOutput.TopMost = True
        Me.TopMost = True
        frmInputBack.TopMost = True
        frmInput.TopMost = True

        Util.endOf("frmMain.initModelUI")
    End Sub

    ''' <summary>指定の画像で透過処理する</summary>
    Public Sub setBackground(ByRef srcBitmap As Bitmap)
        ' Draws srcBitmap onto the layered window at its current location with per-pixel alpha,
        ' scaled by AlphaValue raised to at least AlphaMinumum, and records the bitmap size in
        ' FormBackgroundSize. Each call creates and frees its own device contexts and GDI bitmap.
        Dim screenDc As IntPtr = GetDC(IntPtr.Zero)
        Dim memDc As IntPtr = CreateCompatibleDC(screenDc)
        Dim bmp As IntPtr = IntPtr.Zero
        Dim oldBmp As IntPtr = IntPtr.Zero

        Try
            bmp = srcBitmap.GetHbitmap(Color.FromArgb(0))
            oldBmp = SelectObject(memDc, bmp)

            Dim blend As New BLENDFUNCTION()
            blend.BlendOp = AC_SRC_OVER
            blend.BlendFlags = 0
            ' Example: with AlphaMinumum 100, an AlphaValue of 90 is drawn at 100, and an
            ' AlphaValue of 200 is drawn at 200.
            If AlphaValue < AlphaMinumum Then
                blend.SourceConstantAlpha = CByte(AlphaMinumum)
            Else
                blend.SourceConstantAlpha = CByte(AlphaValue)
            End If
            ' AC_SRC_ALPHA makes the window use each pixel's own alpha, with SourceConstantAlpha
            ' scaling the whole image on top of that.
            blend.AlphaFormat = AC_SRC_ALPHA

            ' The position and size are passed along with the image, so this call also sizes the
            ' window to the bitmap.
            UpdateLayeredWindow(Me.Handle, screenDc, Me.Location, New Size(srcBitmap.Width, srcBitmap.Height), memDc, New Point(0, 0), 0, blend, ULW_ALPHA)

        Finally
            ReleaseDC(IntPtr.Zero, screenDc)
            If bmp <> IntPtr.Zero Then
                ' The original bitmap goes back into memDc before DeleteObject, because a bitmap
                ' still selected into a DC cannot be deleted.
                SelectObject(memDc, oldBmp)
                DeleteObject(bmp)
            End If
            DeleteDC(memDc)
        End Try
        FormBackgroundSize = srcBitmap.Size
    End Sub

    Private Sub StyleTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StyleTimer.Tick
        ' One-shot: ends the focus image by restoring main.png and hands over to MabatakiTimer.
        StyleTimer.Enabled = False
        MabatakiTimer.Enabled = True
        Dim THISINFO As String = THIS & System.Reflection.MethodBase.GetCurrentMethod().Name
        Util.log("背景画像を変更します（main.png）", THISINFO)
        Me.setBackground(Images("main.png"))
        Util.log("背景画像を変更しました（main.png）", THISINFO)

    End Sub

    ''' <summary>EyesTimerで動作・スタイルタイマー稼働中一時停止</summary>
    Private Sub MabatakiTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MabatakiTimer.Tick
        ' Each tick lowers AlphaCounter by AlphaCounterStep. When it reaches 0 or less while the
        ' output balloon is hidden, it resets to 80 and AlphaValue drops by 1, but not below
        ' AlphaMinumum; with a step of 4, that is one unit every 20 ticks. MabatakiCounter cycles
        ' through 80 ticks: the 80th tick draws the closed-eyes image and resets the counter, and
        ' the next tick restores main.png, so the eyes stay closed for one tick.
        MabatakiCounter += 1
        AlphaCounter -= AlphaCounterStep
        If MabatakiCounter = 80 Then
            '4秒おきに目が閉じる
            If AlphaCounter <= 0 And frmOutput.Visible = False Then
                AlphaCounter = 80
                If AlphaValue > AlphaMinumum Then
                    AlphaValue -= 1
                End If
            End If
            '閉じた目の状態設定
            Me.setBackground(Images("eyes_closed.png"))
            MabatakiCounter = 0

            ' AlphaValue only reaches 0 when AlphaMinumum is 0 or less; AppInitializer.f is then
            ' hidden.
            If AlphaValue = 0 And AppInitializer.f.Visible Then
                AppInitializer.f.Hide()
            End If

        ElseIf MabatakiCounter = 1 Then

            If AlphaCounter <= 0 And frmOutput.Visible = False Then
                AlphaCounter = 80
                If AlphaValue > AlphaMinumum Then
                    AlphaValue -= 1
                End If
            End If

            '通常背景設定
            Me.setBackground(Images("main.png"))

            If AlphaValue = 0 And AppInitializer.f.Visible Then
                AppInitializer.f.Hide()
            End If
        Else
            ' Between blinks, the window is redrawn only when the alpha actually drops, giving one
            ' setBackground call per fade step.
            If AlphaCounter <= 0 And frmOutput.Visible = False Then
                AlphaCounter = 80
                If AlphaValue > AlphaMinumum Then
                    AlphaValue -= 1

                    '通常背景設定
                    Me.setBackground(Images("main.png"))

                    If AlphaValue = 0 And AppInitializer.f.Visible Then
                        AppInitializer.f.Hide()
                    End If
                End If
            End If
        End If

    End Sub

#End Region

    ''' <summary>既存リストにクリッカブルエリアを任意の座標で加える</summary>
    Private Sub addClickableArea(ByVal pts() As Point, ByVal cmd As String)
        ' Builds a Region and appends it with cmd to ClickArea. Two points become the rectangle
        ' they span, in either corner order; three or more become a polygon. Fewer than two points
        ' add nothing, and a Nothing array throws on Length, which the Catch logs. Example:
        ' (110,80) and (10,20) give a rectangle at (10,20) sized 100x60.
        Dim gp As GraphicsPath = Nothing
        Try
            If pts.Length = 2 Then
                Dim lt As Point
                Dim x, y As Integer
                If pts(0).X - pts(1).X > 0 Then
                    x = pts(1).X
                Else
                    x = pts(0).X
                End If
                If pts(0).Y - pts(1).Y > 0 Then
                    y = pts(1).Y
                Else
                    y = pts(0).Y
                End If
                lt = New Point(x, y)
                gp = New GraphicsPath()
                gp.AddRectangle(New Rectangle(lt, New Size(Math.Abs(pts(0).X - pts(1).X), Math.Abs(pts(0).Y - pts(1).Y))))
            ElseIf pts.Length > 2 Then
                gp = New GraphicsPath()
                gp.AddPolygon(pts)
            End If

            If gp IsNot Nothing Then
                Dim idx As Integer
                If ClickArea Is Nothing Then
                    idx = -1
                Else
                    idx = ClickArea.Length - 1
                End If

                ' ClickArea starts as Nothing, so idx -1 makes the first ReDim create a
                ' one-element array; each later area grows it by one.
                ReDim Preserve ClickArea(idx + 1)
                ClickArea(idx + 1).Area = New Region(gp)
                ClickArea(idx + 1).ExecuteCommand = cmd
            End If
        Catch ex As Exception
            Util.log("エリア生成エラー", "")
            Util.log(ex.ToString, "")
        End Try
    End Sub

    ''' <summary>点群を返す</summary>
    Private Function getPointsFromConfig(ByVal vals() As String) As Point()
        ' Parses each field from index 2 on that contains a comma as "x,y", and skips the others.
        ' Int floors, so "10.7,20" gives X 10. Any failed conversion, such as "10,abc" or "10,",
        ' returns Nothing. Input with no such field also yields Nothing, since pts is then never
        ' allocated.
        Dim idx As Integer
        Dim pts() As Point
        Util.startOf("frmMain.getPointsFromConfig")
        For i As Integer = 2 To UBound(vals)
            If InStr(vals(i), ",") > 0 Then
                Util.log(vals(i) & "", "")
                Dim tokens() As String = Split(vals(i), ",")
                ReDim Preserve pts(idx)
                Try
                    pts(idx).X = Int(tokens(0))
                    pts(idx).Y = Int(tokens(1))
                    Util.log("(" & pts(idx).X & "," & pts(idx).Y & ")", "")
                    idx += 1
                Catch ex As Exception
                    getPointsFromConfig = Nothing
                    Util.log("座標変換に失敗しました", "")
                    Return getPointsFromConfig
                End Try
            End If
        Next i
        getPointsFromConfig = pts
        Util.endOf("frmMain.getPointsFromConfig")
    End Function

#Region "ATOK対策関連処理 "

    ''' <summary>いもうとメーカーの終了イベントが発生したとき再起動する</summary>
    Public Sub IMProc_OnExit(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Caches AppInitializer.f's size and location, so getLocation can keep the anchored corner
        ' in place, then restarts with the CMD/モデル保存 message. Under any PREF/HIDDEN_MODE other
        ' than "0" the input balloon is hidden. Under "2" it then waits PREF/HIDDEN_DELAY and
        ' hides all balloons, unless doHotkeyAction has set HideCanceled in the meantime.
        Util.startOf("frmMain.IMProc_OnExit")
        Util.log("いもうとメーカーの終了を受信しました。再読み込み処理を開始します", "frmMain.IMProc_OnExit")

        AppInitializer.fSizeBefore = AppInitializer.f.Size
        AppInitializer.fLocBefore = AppInitializer.f.Location

        AppInitializer.reStart(False, False, "CMD/モデル保存")

        If AppConf("PREF/HIDDEN_MODE") <> "0" Then
            frmInput.Hide()
            frmInputBack.Hide()
        End If

        Util.log("非表示処理を開始します", "frmMain.IMProc_OnExit")
        If AppConf("PREF/HIDDEN_MODE") = "2" Then
            '吹き出し非表示モードの場合はいもうとメーカー終了時に伝える

            Util.log("吹き出し非表示の待ち受けを開始します", "frmMain.IMProc_OnExit")
            Util.wait(Int(AppConf("PREF/HIDDEN_DELAY")))
            ' The flag is read from AppInitializer.f rather than from this instance.
            If Not AppInitializer.f.HideCanceled Then
                Util.log("吹き出し非表示の処理を開始します", "frmMain.IMProc_OnExit")
                frmInput.Hide()
                frmInputBack.Hide()
                frmOutput.Hide()
                frmOutputBack.Hide()
            Else
                Util.log("吹き出し非表示はキャンセルされました", "frmMain.IMProc_OnExit")
            End If

        End If

        Util.endOf("frmMain.IMProc_OnExit")
    End Sub

#End Region

#Region "ダブルクリック時の透過部クリック処理"

    ''' <summary>
    ''' Managed layout of the Win32 MOUSEINPUT; clickBackground sets only type and dwFlags to
    ''' non-zero values.
    ''' </summary>
    <StructLayoutAttribute(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
    Private Structure MOUSEINPUT
        Dim dx As Int32
        Dim dy As Int32
        Dim mouseData As Int32
        Dim dwFlags As Int32
        Dim time As Int32
        Dim dwExtraInfo As IntPtr
    End Structure

    <StructLayoutAttribute(LayoutKind.Sequential, Size:=28)> _
    Private Structure INPUT
        Dim type As Int32
        Dim mi As MOUSEINPUT
    End Structure

    <DllImport("user32.dll", CharSet:=CharSet.Auto)> _
    Private Shared Function SendInput(ByVal nInputs As Int32, ByVal pInputs() As INPUT, ByVal cbsize As Int32) As Int32
    End Function

    <DllImport("user32.dll")> _
    Private Shared Function ShowWindowAsync(ByVal hWnd As System.IntPtr, ByVal nCmdShow As Int32) As Boolean
    End Function

    Private Sub clickBackground()
        ' Sends a left button down and a left button up as one SendInput batch. dx and dy are 0
        ' and no move flag is set, so the click happens at the current cursor position, on
        ' whatever window is there once these windows are hidden.
        Dim inp(1) As INPUT

        inp(0).type = 0 '0 : INPUT_MOUSE (マウスイベント)
        inp(0).mi.dx = 0
        inp(0).mi.dy = 0
        inp(0).mi.mouseData = 0
        inp(0).mi.dwFlags = &H2 'MOUSEEVENTF_LEFTDOWN
        inp(0).mi.time = 0
        inp(0).mi.dwExtraInfo = IntPtr.Zero

        inp(1).type = 0 '0 : INPUT_MOUSE (マウスイベント)
        inp(1).mi.dx = 0
        inp(1).mi.dy = 0
        inp(1).mi.mouseData = 0
        inp(1).mi.dwFlags = &H4 'MOUSEEVENTF_LEFTUP
        inp(1).mi.time = 0
        inp(1).mi.dwExtraInfo = IntPtr.Zero
        ' SendInput takes the count of entries and the size of a single INPUT element.
        SendInput(inp.Length(), inp, Marshal.SizeOf(GetType(INPUT)))
    End Sub

    Private Sub KakureTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KakureTimer.Tick
        ' One-shot. If AppInitializer.f is still hidden, it is shown again through ShowWindowAsync
        ' with command 4. Each balloon pair is shown only if it was visible when frmMain_Click hid
        ' it; if AppInitializer.f was already brought back, nothing is touched.
        KakureTimer.Stop()

        If AppInitializer.f.Visible = False Then
            ShowWindowAsync(AppInitializer.f.Handle, 4)
            If OutputVisible Then
                ShowWindowAsync(frmOutputBack.Handle, 4)
                ShowWindowAsync(frmOutput.Handle, 4)
            End If
            If InputVisible Then
                ShowWindowAsync(frmInputBack.Handle, 4)
                ShowWindowAsync(frmInput.Handle, 4)
            End If
        End If
    End Sub

#End Region

#Region "シンプルモード用処理"

    ''' <summary>シンプルモードでの初期化</summary>
    Private Sub initSimpleUI()
        ' Simple mode draws main.png as an ordinary BackgroundImage and sizes the window to it. It
        ' records FormBackgroundSize before getLocation, so anchoring works as in model mode. The
        ' icon and title come from model_simple and ConfigManager.getAppName.
        Util.startOf("frmMain.initSimpleUI")

        '背景
        Dim bmpBackGround As Bitmap
        bmpBackGround = Images("main.png")
        Me.BackgroundImage = bmpBackGround
        Me.Width = bmpBackGround.Width
        Me.Height = bmpBackGround.Height
        FormBackgroundSize = Me.Size

        'キーワード入力
        txtCommand.Left = ConfigManager.ModelConf("CONF/INPUT_LEFT")
        txtCommand.Top = ConfigManager.ModelConf("CONF/INPUT_TOP")
        txtCommand.Width = ConfigManager.ModelConf("CONF/INPUT_WIDTH")
        txtCommand.Visible = True

        '表示位置
        Dim loc As Point = getLocation()
        If loc <> Nothing Then
            Util.log("ロケーションを取得しました", "")
            Me.Location = loc
        Else
            Util.log("ロケーションの取得に失敗しました", "")
        End If

        'アイコン
        Me.Icon = New Icon(AppPath() & "model_simple\icon.ico")
        Me.Text = "IMOUTOMAIN_" & ConfigManager.getAppName()
        NotifyIcon1.Icon = Me.Icon
        NotifyIcon1.Text = ConfigManager.getAppName()
        Util.endOf("frmMain.initSimpleUI")
    End Sub

    Private Sub txtCommand_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCommand.KeyDown
        ' Enter runs non-empty text. Escape clears the text, cancels pending KakureTimer and
        ' ClickTimer actions, hides the form unless PREF/ESCAPE_ACTION is "2", and closes an open
        ' list view.
        Select Case e.KeyCode
            Case Keys.Enter
                'コマンドの実行
                If txtCommand.Text <> "" Then
                    invokeCommandExecuter(txtCommand.Text)
                End If
            Case Keys.Escape
                '何も実行せずテキストボックスを初期化
                KakureTimer.Enabled = False
                ClickTimer.Enabled = False
                txtCommand.Text = ""
                If AppConf("PREF/ESCAPE_ACTION") <> "2" Then
                    Me.Hide()
                End If
                If frmListView.Visible Then
                    frmListView.hideForm(False)
                End If
        End Select
    End Sub

    Public Sub invokeCommandExecuter(ByVal cmd As String)
        ' Simple-mode counterpart of frmInput.invokeCommandExecuter: runs cmd through
        ' CommandExecuter.execute and reacts to result.Action. Cases that Return skip the final
        ' check; otherwise PREF/HIDDEN_MODE "1" hides the form, unless the touch menu was just
        ' opened.
        Util.startOf("frmMain.invokeCommandExecuter")
        Dim result As ConfigManager.ModelData = CommandExecuter.execute(cmd)
        Select Case result.Action
            Case "CMD/終了"
                AppInitializer.terminate()
            Case "CMD/設定"
                txtCommand.Text = ""
                frmConfig.Show()
                If frmListView.Visible Then
                    frmListView.hideForm(False)
                End If
            Case "CMD/モデル"
                txtCommand.Text = ""
                MsgBox("この機能はシンプルモードでは利用できません", MsgBoxStyle.Information)
            Case "CMD/表示変更"
                If frmListView.Visible Then
                    frmListView.hideForm(False)
                End If
                ' Caching the location and size lets getLocation keep the anchored corner across
                ' the restart.
                AppInitializer.fLocBefore = Me.Location
                AppInitializer.fSizeBefore = Me.Size
                AppInitializer.reStart(True, True, "")
                Return
            Case "CMD/エラー"
                MessageBox.Show(result.Message)
                ' A failed command is put back prefixed with "?" and selected. doHotkeyAction's
                ' toggle check exempts exactly this state, so the hotkey shows the form rather
                ' than hiding it.
                txtCommand.Text = "?" & cmd
                Me.Activate()
                txtCommand.Focus()
                txtCommand.SelectAll()
                Return
            Case "CMD/非表示"
                txtCommand.Text = ""
                Me.Hide()
                If frmListView.Visible Then
                    frmListView.hideForm(False)
                End If
                Return
            Case "CMD/タッチメニュー"
                txtCommand.Text = ""
                frmListView.Show()
            Case Else
                txtCommand.Text = ""
                If frmListView.Visible Then
                    frmListView.hideForm(False)
                End If
        End Select
        If AppConf("PREF/HIDDEN_MODE") = "1" And result.Action <> "CMD/タッチメニュー" Then
            '完全に隠す設定の場合
            Me.Hide()
        End If
        Util.endOf("frmMain.invokeCommandExecuter")
    End Sub

    Public Sub loadCommands()
        Util.startOf("frmMain.loadCommands")

        ' Autocomplete lists every command except separator rows, including those that DontShow
        ' keeps out of the context menu.
        txtCommand.AutoCompleteCustomSource.Clear()
        For Each Item As ConfigManager.CommandInfo In CommandList
            If Item.Command <> "[区切り線]" Then
                txtCommand.AutoCompleteCustomSource.Add(Item.Command)
            End If
        Next
        Util.endOf("frmMain.loadCommands")
    End Sub

    ''' <summary>ドラッグ中のラグを低減するためにドロップ時のイベントを分離しておく</summary>
    Private Sub txtCommand_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtCommand.DragEnter
        ' Same file-only acceptance as the form's DragEnter; a drop then reaches
        ' txtCommand_DragDrop.
        Util.startOf("frmMain.txtCommand_DragEnter")
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If
        Util.endOf("frmMain.txtCommand_DragEnter")
    End Sub

#End Region

End Class
