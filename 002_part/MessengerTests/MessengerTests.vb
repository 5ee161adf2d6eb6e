Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Xunit
Imports いもうとメッセンジャー

''' <summary>
''' The messenger's jobs through modMain and frmMain, against a window titled as a launcher's.
''' </summary>
Public Class MessengerTests
    Implements IDisposable

    ''' <summary>A form titled IMOUTOMAIN_テスト that keeps the text WM_COPYDATA brings to its WndProc.</summary>
    Private Class Launcher
        Inherits Form

        Private Declare Auto Function RegisterHotKey Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal id As Integer, ByVal modifiers As UInteger, ByVal vk As UInteger) As Integer
        Private Declare Auto Function UnregisterHotKey Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal id As Integer) As Integer

        ''' <summary>
        ''' Sequential layout keeps the fields in the native order dwData, cbData, lpData. That lets
        ''' PtrToStructure read the block whose address the sender passed in LParam and turn lpData
        ''' back into a string.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Private Structure COPYDATASTRUCT
            Public dwData As IntPtr
            Public cbData As Integer
            Public lpData As String
        End Structure

        ''' <summary>
        ''' Stays Nothing until a WM_COPYDATA message arrives, and each later one overwrites it.
        ''' xUnit builds a new MessengerTests, and so a new Launcher, for every test, so each test
        ''' starts with Nothing.
        ''' </summary>
        Public Received As String

        Public Sub New()
            Text = "IMOUTOMAIN_テスト"
            Show()
            ' Like the launcher's frmMain, which registers its hotkey while it starts.
            RegisterHotKey(Handle, 1, 2 Or 4, &H78)
        End Sub

        Protected Overrides Sub WndProc(ByRef m As Message)
            If m.Msg = &H4A Then
                Received = CType(Marshal.PtrToStructure(m.LParam, GetType(COPYDATASTRUCT)), COPYDATASTRUCT).lpData
            End If
            ' The text is taken before the base WndProc runs, and every message, WM_COPYDATA
            ' included, still reaches the base class.
            MyBase.WndProc(m)
        End Sub

        ''' <summary>
        ''' Pumps this thread's message queue every 10 ms until text has arrived or 5 seconds have
        ''' passed. A Nothing result means nothing was sent in that time, which the last test relies
        ''' on.
        ''' </summary>
        Public Function WaitForText() As String
            Dim limit As Date = Now.AddSeconds(5)
            Do While Received Is Nothing And Now < limit
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            Loop
            Return Received
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            ' Releases hotkey id 1, the one the constructor registered on the same handle, before
            ' the form is torn down.
            UnregisterHotKey(Handle, 1)
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Private ReadOnly window As New Launcher()

    Public Sub Dispose() Implements IDisposable.Dispose
        window.Dispose()
    End Sub

    <Fact>
    Public Sub WindowListsTheLauncherAndSendsTheTypedText()
        Dim f As New frmMain()
        f.Show()

        ' The recipient list is expected to show the launcher's title without its IMOUTOMAIN_
        ' prefix, so IMOUTOMAIN_テスト appears as テスト.
        Assert.Contains("テスト", f.cboTo.Items.Cast(Of String)())
        f.cboTo.Text = "テスト"
        f.txtMessage.Text = "メモ|a.txt"
        f.cmdSend.PerformClick()

        Assert.Equal("メモ|a.txt", window.WaitForText())
        Assert.Equal("", f.txtMessage.Text)
        f.Hide()
    End Sub

    <Fact>
    Public Sub CommandLineSendsTheTextOnce()
        ' The first argument names the recipient and the second is the text. The third is there to
        ' show that extra arguments are ignored, and no form is created on this path.
        modMain.Main({"テスト", "おはよう", "ignored"})

        Assert.Equal("おはよう", window.WaitForText())
        Assert.Null(modMain.f)
    End Sub

    <Fact>
    Public Sub AnswersNotFoundForAMissingNameAndEmptyForNoText()
        Assert.Equal(modMain.NOT_FOUND, modMain.talkToImouto("いない", "おはよう"))
        Assert.Equal(modMain.MSG_EMPTY, modMain.talkToImouto("テスト", ""))
        Assert.Null(window.WaitForText())
    End Sub
End Class
