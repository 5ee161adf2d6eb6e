' Prevents a second running copy and builds the application's forms. Main uses getAppName, which
' reads config.txt for the PREF/MODEL value, stores it in SharedModelName, then reads that model's
' model.conf for the CONF/APPNAME value. If a window with the derived title already exists, Main
' sends it a WM_COPYDATA notice and exits. Otherwise it sets up logging and configuration, creates
' the main form and runs a message loop with no owning form. The field f holds the current main
' form, which reStart, disposeForm and terminate all use, so init must have run before any of
' them.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Security.AccessControl
Imports System.Text
Module AppInitializer
    Private Const THIS As String = "AppInitializer."
    Public f As frmMain
    Public fSizeBefore As Size
    Public fLocBefore As Point


    Private Declare Auto Function FindWindow Lib "user32.dll" ( _
    <MarshalAs(UnmanagedType.LPTStr)> ByVal lpClassName As String, _
    <MarshalAs(UnmanagedType.LPTStr)> ByVal lpWindowName As String) As IntPtr

    Declare Auto Function SendMessage Lib "user32.dll" ( _
    ByVal hWnd As IntPtr, _
    ByVal wMsg As Integer, _
    ByVal wParam As Integer, _
    ByRef lParam As COPYDATASTRUCT) As Integer

    Public Structure COPYDATASTRUCT
        Public dwData As Integer
        Public cbData As Integer
        Public lpData As String
    End Structure

    ' Class member.
    Public Const WM_COPYDATA As Integer = &H4A
    Public GraphicReady As Boolean = False

    ''' <summary>
    ''' 一燈要素の共有モデル名
    ''' </summary>
    ''' <remarks></remarks>
    Public SharedModelName As String = ""

    Public Sub Main()
        '監視された時の監視抜け以外での二重起動防止

        Dim AppName As String = getAppName()
        ' A Nothing class name makes FindWindow match by window title alone. The returned handle
        ' is narrowed to Integer, and any nonzero value means another instance's window exists.
        Dim hWndFind As Integer = FindWindow(Nothing, "IMOUTOMAIN_" + AppName)

        If hWndFind <> 0 Then
            Dim cds As New COPYDATASTRUCT
            Dim s As String = "$TTPC_LAUNCHED"
            Dim msg As Byte() = Encoding.Default.GetBytes(s)

            cds.dwData = 0
            cds.lpData = s
            ' The byte count is the string's length in the default ANSI code page plus one for a
            ' terminating null.
            cds.cbData = msg.Length + 1
            ' After notifying the existing window, the process ends immediately, so only one
            ' instance keeps running.
            SendMessage(hWndFind, WM_COPYDATA, 0, cds)

            End
        End If


        ' Logging is forced on before the configuration is loaded, so the startup is recorded;
        ' init later switches it off unless debug mode is set.
        initLogger(True)
        Util.log("/*********************************************************")
        Util.log(" * いもうとランチャー 1.86 (2014.5.25)")
        Util.log(" *********************************************************/")

        Util.startOf(THIS & "Main")


        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)


        ''コンフィグマネージャの初期化
        '最初frmMainが起動し完了する瞬間に空のIdleイベントが流れてforms各種の生成がスタートする。
        init(True)
        ' Run is called without a form, so closing the main form alone does not stop the loop; the
        ' process stops through End in terminate or in getAppName's error paths.
        Application.Run()
        Util.endOf(THIS & "Main")
    End Sub


    ''' <summary>
    ''' 初期化処理
    ''' </summary>
    ''' <param name="doHotkey"></param>
    ''' <remarks></remarks>
    Public Sub init(Optional ByVal doHotkey As Boolean = False, _
                    Optional ByVal changeSimpleMode As Boolean = False, _
                    Optional ByVal MessageKey As String = "")

        Util.startOf(THIS & "init")

        '初期化処理
        ConfigManager.init(changeSimpleMode)

        ' Any value other than "1" turns off logging for the rest of the run.
        If ConfigManager.AppConf("PREF/DEBUG_MODE") <> "1" Then
            Util.log("デバッグモードではないため以後ログ出力は行われません")
            initLogger(False)
        Else
            Util.log("デバッグモードのため詳細なログが出力されます")
            initLogger(True)
        End If


        ' In simple mode frmInput is not initialised here; f is then replaced by a new frmMain in
        ' every mode.
        If Not ConfigManager.SimpleMode Then
            frmInput.init()
        End If

        'シンプルモードではデフォルトで生成します。itemmodeの場合は「シングルモードへ」ボタンが押されたときにインスタン
        '生成されます。
        f = New frmMain(doHotkey, MessageKey)


        Util.endOf(THIS & "init")

    End Sub
    ''' <summary>
    ''' シンプルモードへの移行など
    ''' </summary>
    ''' <param name="doHotkey"></param>
    ''' <remarks></remarks>
    Public Sub reStart(Optional ByVal doHotkey As Boolean = False, _
                    Optional ByVal changeSimpleMode As Boolean = False, _
                    Optional ByVal MessageKey As String = "")
        Util.startOf(THIS & "reStart")
        'タイマーを止める
        f.MabatakiTimer.Enabled = False
        f.StyleTimer.Enabled = False
        'ホットキーを解除
        f.Unregister()
        ' The old forms and f are disposed before init assigns a fresh frmMain to f.
        disposeForm()
        init(doHotkey, changeSimpleMode, MessageKey)
        Util.endOf(THIS & "reStart")
    End Sub

    Public Sub disposeForm()

        Util.startOf(THIS & "disposeForm")
        frmInput.Dispose()
        frmInputBack.Dispose()
        frmOutput.Dispose()
        frmOutputBack.Dispose()
        f.Dispose()
        Util.endOf(THIS & "disposeForm")
    End Sub

    Public Sub terminate()

        Util.startOf(THIS & "terminate")

        '指定の設定ファイルへ書き込み
        ConfigManager.AppConf("PREF/STYLE") = Util.boolToStr(ConfigManager.SimpleMode)
        ' The current SimpleMode flag is written back as PREF/STYLE before the forms close.
        frmOutput.Close()
        frmOutputBack.Close()
        frmInput.Close()
        frmInputBack.Close()
        f.Close()

        Util.endOf(THIS & "terminate")
        End
    End Sub

    Public Function getAppName() As String

        Util.startOf(THIS & "getAppName")

        Dim configPath As String = Util.AppPath() & "config.txt"
        Dim sr As IO.StreamReader
        ' The model falls back to "model" when config.txt has no PREF/MODEL line.
        Dim model As String = "model"
        Try
            sr = New IO.StreamReader(configPath, System.Text.Encoding.Default)
        Catch ex As Exception
            MessageBox.Show("アプリケーションの設定ファイルの読み込みができません。プログラムを終了します", "いもうとランチャー 設定読み込み失敗")
            initLogger(True)
            Util.log("アプリケーション設定ファイル読み込みでエラーが発生しました")
            Util.log(ex.ToString)
            End
        End Try
        ' Each line is trimmed, and only lines that contain a tab are split; the first field must
        ' equal the key exactly. For example, "PREF/MODEL<tab>abc" sets model to "abc". Fields
        ' after the second are ignored, and the first match wins.
        While sr.Peek() >= 0
            Dim singleConfig As String = Trim(sr.ReadLine())
            If InStr(singleConfig, vbTab) > 0 Then
                Dim singleConfigs() As String = Split(singleConfig, vbTab)
                If singleConfigs(0) = "PREF/MODEL" Then
                    model = singleConfigs(1)
                    Exit While
                End If
            End If
        End While
        SharedModelName = model
        sr.Close()

        ' This default is returned when model.conf has no CONF/APPNAME line.
        Dim modelConf As String = "いもうとランチャー"
        Dim configPath2 As String = Util.AppPath() & model & "\model.conf"
        Dim sr2 As IO.StreamReader
        Try
            sr2 = New IO.StreamReader(configPath2, System.Text.Encoding.Default)
        Catch ex As Exception
            MessageBox.Show("モデル情報設定ファイルの読み込みができません。プログラムを終了します", "いもうとランチャー 設定読み込み失敗")
            initLogger(True)
            Util.log("モデル情報設定ファイル読み込みでエラーが発生しました")
            Util.log(ex.ToString)
            End
        End Try
        While sr2.Peek() >= 0
            Dim singleConfig As String = Trim(sr2.ReadLine())
            If InStr(singleConfig, vbTab) > 0 Then
                Dim singleConfigs() As String = Split(singleConfig, vbTab)

                If singleConfigs(0) = "CONF/APPNAME" Then
                    modelConf = singleConfigs(1)
                    Exit While
                End If
            End If
        End While
        sr2.Close()

        ' The value returned here becomes part of the "IMOUTOMAIN_" window title that Main
        ' searches for.
        getAppName = modelConf
        Util.endOf(THIS & "getAppName")

    End Function
End Module
