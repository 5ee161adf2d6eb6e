' Starts the program either as a one-shot sender or as the GUI, and sends text to another window
' with WM_COPYDATA. With two or more command-line arguments, Main sends the second to the window
' named by the first and returns without showing anything. Otherwise it shows frmMain and runs a
' message loop. talkToImouto finds the target by its exact title and returns "", NOT_FOUND or
' MSG_EMPTY.
Imports System.Runtime.InteropServices
Imports System.Text

Module modMain
    Public f As frmMain
    Public Const NOT_FOUND As String = "IMOUTO_NOT_FOUND"
    Public Const MSG_EMPTY As String = "MSG_EMPTY"

    Public Const WM_COPYDATA = &H4A
    Public Const WM_USER = &H400

    ' メッセージ受け取りや、メッセージの送信に必要な構造体
    Structure COPYDATASTRUCT
        Dim dwData As Integer
        Dim cbData As Integer
        ''' <summary>
        ''' The marshaller passes lpData as a pointer to the string, and cbData tells the receiver
        ''' how many bytes to copy.
        ''' </summary>
        Dim lpData As String
    End Structure

    ''' <summary>
    ''' 指定されたクラス名とウィンドウ名を持つウィンドウを検索する
    ''' </summary>
    ''' <param name="lpClassName">クラス名</param>
    ''' <param name="lpWindowName">ウィンドウ名</param>
    ''' <returns>見つかったウィンドウのハンドル</returns>
    Private Declare Auto Function FindWindow Lib "user32.dll" Alias _
      "FindWindow" (<MarshalAs(UnmanagedType.LPTStr)> ByVal lpClassName As String, _
      <MarshalAs(UnmanagedType.LPTStr)> ByVal lpWindowName As String) As IntPtr

    ''' <summary>
    ''' ウィンドウにメッセージを送る
    ''' </summary>
    ''' <param name="hWnd">メッセージを送るウィンドウのハンドル</param>
    ''' <param name="wMsg">送信するメッセージ</param>
    ''' <param name="wParam">メッセージの追加情報</param>
    ''' <param name="lParam">メッセージの追加情報</param>
    ''' <returns>メッセージ処理の結果</returns>
    Public Declare Auto Function SendMessage Lib "user32.dll" Alias _
      "SendMessage" (ByVal hWnd As IntPtr, _
      ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As COPYDATASTRUCT) As Integer

    <STAThread()> _
    Public Sub Main(ByVal CmdArgs() As String)
        ' Arguments past the second are ignored, and fewer than two start the GUI instead.
        If CmdArgs.Length >= 2 Then
            talkToImouto(CmdArgs(0), CmdArgs(1))

        Else
            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(False)
            f = New frmMain()
            f.Show()

            ' Run without a form keeps looping until End in frmMain's FormClosing.
            Application.Run()
        End If
    End Sub
    Public Function talkToImouto(ByVal name As String, ByVal msg As String) As String
        'メッセージを送るウィンドウのハンドルを取得する
        Dim hWnd As Integer = FindWindow(Nothing, "IMOUTOMAIN_" & name)
        ' FindWindow with a null class matches any class but needs an exact title, and it gives 0
        ' when no window matches.
        If hWnd = 0 Then
            talkToImouto = NOT_FOUND
        ElseIf (msg <> String.Empty) Then
            Dim cd As COPYDATASTRUCT
            Dim data() As Byte

            'メッセージが空でない場合、メッセージを送信する
            data = System.Text.Encoding.Default.GetBytes(msg)

            cd.dwData = 0
            cd.lpData = msg
            ' The length is counted in the system default encoding plus one for the terminating
            ' null, so "hi" gives 3.
            cd.cbData = data.Length + 1

            ' SendMessage waits until the target handles the message, so cd stays valid while the
            ' data is copied; the return value is not used.
            SendMessage(hWnd, WM_COPYDATA, 0, cd)
            talkToImouto = ""
        Else
            talkToImouto = MSG_EMPTY
        End If
    End Function
End Module
