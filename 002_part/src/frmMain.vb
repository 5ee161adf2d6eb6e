' Lists the top-level windows whose titles start with "IMOUTOMAIN_" and sends typed text to the
' chosen one. On load and on Button1, searchImoutos clears cboTo and calls EnumWindows, which runs
' disp_hwnd once per window to read its title and add the part after the prefix. Sending by
' cmdSend or by the Enter key passes cboTo.Text and txtMessage.Text to modMain.talkToImouto, which
' rebuilds the full title to find the window again. The combo box text is the only state linking
' search to send.
Imports System.Runtime.InteropServices
Imports System.Text

Public Class frmMain
    ''' <summary>
    ''' ウィンドウにメッセージを送る
    ''' </summary>
    ''' <param name="hWnd">メッセージを送るウィンドウのハンドル</param>
    ''' <param name="MSG">送信するメッセージ</param>
    ''' <param name="wParam">メッセージの追加情報</param>
    ''' <param name="lParam">メッセージの追加情報</param>
    ''' <returns>メッセージ処理の結果</returns>
    Public Declare Function SendMessageStr Lib "user32.dll" Alias _
      "SendMessageA" (ByVal hWnd As Integer, _
      ByVal MSG As Integer, ByVal wParam As Integer, _
        ByVal lParam As StringBuilder) As Integer
    Public Declare Function SendMessageInt Lib "user32.dll" Alias _
    "SendMessageA" (ByVal hWnd As Integer, _
    ByVal MSG As Integer, ByVal wParam As Integer, _
      ByVal lParam As Integer) As Integer

    Public Const WM_GETTEXT = &HD
    Public Const WM_GETTEXTLENGTH = &HE
    Public Delegate Function EnumWinProc(ByVal hwnd As IntPtr, ByVal lParam As Integer) As Boolean
    ''' <summary>
    ''' ウィンドウを列挙する
    ''' </summary>
    ''' <param name="Proc">各ウィンドウハンドルを受け取る関数</param>
    ''' <param name="lParam">アプリケーション定義の値</param>
    ''' <returns>true:終了 false:中断</returns>
    Declare Function EnumWindows Lib "User32.dll" (ByVal Proc As EnumWinProc, _
                     ByVal lParam As Integer) As Boolean

    Private Sub cmdSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSend.Click
        If txtMessage.Text = "" Then
            Exit Sub
        End If

        Dim result As String = ""
        ' A NOT_FOUND result means no window now has the title "IMOUTOMAIN_" plus the combo text,
        ' for example because it closed after the search; MSG_EMPTY cannot come back here because
        ' empty text exits above.
        result = modMain.talkToImouto(cboTo.Text, txtMessage.Text)
        If result = modMain.NOT_FOUND Then
            MsgBox(cboTo.Text & "がみつかりません", MsgBoxStyle.Information, cboTo.Text & "がみつかりません")
        End If


        ' The text is cleared whether or not the target was found.
        txtMessage.Text = ""
    End Sub

    ''' <summary>
    ''' いもうとを検索する
    ''' </summary>
    Private Sub searchImoutos()
        Me.cboTo.Items.Clear()

        ' EnumWindows calls disp_hwnd synchronously, so all items are added by the time it
        ' returns; the lParam of 0 is ignored by disp_hwnd.
        EnumWindows(AddressOf disp_hwnd, &H0)

        If Me.cboTo.Items.Count = 0 Then
            MsgBox("いもうとが見つかりませんでした", MsgBoxStyle.Information, "いもうとがいません")
            Me.cboTo.Text = ""
        Else
            ' Selecting the first match fills cboTo.Text so a send works right away.
            Me.cboTo.SelectedIndex = 0
        End If

    End Sub
    ''' <summary>
    ''' Returning True keeps the enumeration going over every remaining window.
    ''' </summary>
    Private Function disp_hwnd(ByVal hwnd As IntPtr, ByVal lParam As Integer) As Boolean
        Dim nLeng As Integer
        ' The buffer is sized nLeng + 1 because WM_GETTEXT counts the terminating null in wParam;
        ' a 14-character title needs 15.
        Dim strTitle As StringBuilder
        ' ウィンドウタイトル長取得
        nLeng = SendMessageInt(hwnd, WM_GETTEXTLENGTH, 0, 0)

        ' 文字列格納領域確保
        strTitle = New StringBuilder("", nLeng + 1)

        ' ウィンドウタイトル取得
        SendMessageStr(hwnd, WM_GETTEXT, nLeng + 1, strTitle)

        Dim windowName As String
        windowName = strTitle.ToString()
        If windowName.StartsWith("IMOUTOMAIN_") Then
            ' Mid is 1-based, so starting at 12 skips the 11 prefix characters: "IMOUTOMAIN_abc"
            ' adds "abc". Two windows with the same title add duplicate items.
            Me.cboTo.Items.Add(Mid(windowName, 12))
        End If

        Return True

    End Function

    ''' <summary>
    ''' End is needed because Main runs Application.Run() with no form, so closing this form alone
    ''' would leave the message loop running.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        End

    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        searchImoutos()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        searchImoutos()

    End Sub

    Private Sub txtMessage_KeyDown(sender As Object, e As Windows.Forms.KeyEventArgs) Handles txtMessage.KeyDown
        If txtMessage.Text = "" Then
            Exit Sub
        End If

        ' Enter sends exactly as cmdSend does, and Escape clears the text; the empty check above
        ' means Escape on empty text does nothing.
        Select Case e.KeyCode
            Case Keys.Return
                Dim result As String = ""
                result = modMain.talkToImouto(cboTo.Text, txtMessage.Text)
                If result = modMain.NOT_FOUND Then
                    MsgBox(cboTo.Text & "がみつかりません", MsgBoxStyle.Information, cboTo.Text & "がみつかりません")
                End If
                txtMessage.Text = ""
            Case Keys.Escape
                txtMessage.Text = ""
        End Select

    End Sub
End Class
