Imports System.IO
Imports System.Runtime.InteropServices
Imports Xunit
Imports いもうとランチャー

''' <summary>
''' The launcher's jobs that end the process or need two of them: each started with mono from its
''' own copy of the built folder, and reached as the messenger reaches it.
''' </summary>
Public Class StartedLauncherTests
    Implements IDisposable

    ''' <summary>
    ''' With a class name of Nothing, FindWindow matches on the window title alone.
    ''' </summary>
    Private Declare Auto Function FindWindow Lib "user32.dll" (<MarshalAs(UnmanagedType.LPTStr)> ByVal lpClassName As String, <MarshalAs(UnmanagedType.LPTStr)> ByVal lpWindowName As String) As IntPtr

    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "launcher-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Every process that launch starts is kept here so Dispose can kill any that are still
    ''' running.
    ''' </summary>
    Private ReadOnly started As New List(Of Object)

    Public Sub New()
        Dim built As String = AppDomain.CurrentDomain.BaseDirectory
        ' Copies the whole built folder tree, cutting the base directory's length off each path to
        ' find its place in the copy. Each test's launcher then writes only to its own files.
        For Each file As String In Directory.GetFiles(built, "*", SearchOption.AllDirectories)
            Dim copy As String = Path.Combine(folder, file.Substring(built.Length))
            Directory.CreateDirectory(Path.GetDirectoryName(copy))
            IO.File.Copy(file, copy)
        Next
        ' If LauncherTests has saved the shipped config as config.orig, it is put back so this
        ' copy starts from the same text.
        If IO.File.Exists(Path.Combine(folder, "config.orig")) Then IO.File.Copy(Path.Combine(folder, "config.orig"), Path.Combine(folder, "config.txt"), True)
        ' A name and a hotkey of their own, apart from the launchers the other tests start.
        IO.File.WriteAllText(Path.Combine(folder, "config.txt"), config().Replace("PREF/HOTKEY_VALUE" & vbTab & "Z", "PREF/HOTKEY_VALUE" & vbTab & "X"), System.Text.Encoding.Default)
        Dim model As String = Path.Combine(folder, "model", "model.conf")
        ' Renaming the app in model.conf gives the window the title IMOUTOMAIN_べつのいもうと, which
        ' window looks for by default.
        IO.File.WriteAllText(model, IO.File.ReadAllText(model, System.Text.Encoding.Default).Replace("CONF/APPNAME" & vbTab & "いもうと", "CONF/APPNAME" & vbTab & "べつのいもうと"), System.Text.Encoding.Default)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p As Object In started
            If Not p.HasExited Then p.Kill()
        Next
        Directory.Delete(folder, True)
    End Sub

    Private Function launch() As Object
        Dim realProcess As Type = GetType(ProcessStartInfo).Assembly.GetType("System.Diagnostics.Process")
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(folder, "launcher.exe") & """") With {.UseShellExecute = False}
        ' Started through reflection as in the other test classes. The Object result makes
        ' HasExited, Kill and WaitForExit late-bound.
        Dim p As Object = realProcess.GetMethod("Start", {GetType(ProcessStartInfo)}).Invoke(Nothing, {psi})
        started.Add(p)
        Return p
    End Function

    Private Function window(Optional title As String = "IMOUTOMAIN_べつのいもうと") As IntPtr
        Dim limit As Date = Now.AddSeconds(20)
        ' Polls every 100 ms for up to 20 seconds, then waits 500 ms more so the launcher can
        ' finish starting. IntPtr.Zero comes back if the window never appeared.
        Do While FindWindow(Nothing, title) = IntPtr.Zero And Now < limit
            Threading.Thread.Sleep(100)
        Loop
        Threading.Thread.Sleep(500)
        Return FindWindow(Nothing, title)
    End Function

    Private Shared Sub send(hWnd As IntPtr, text As String)
        ' cbData counts the text's characters plus one for the terminator. The message reaches the
        ' launcher through the same SendMessage and WM_COPYDATA the launcher itself declares.
        Dim cds As New AppInitializer.COPYDATASTRUCT With {.lpData = text, .cbData = text.Length + 1}
        AppInitializer.SendMessage(hWnd, AppInitializer.WM_COPYDATA, 0, cds)
    End Sub

    Private Function config() As String
        Return IO.File.ReadAllText(Path.Combine(folder, "config.txt"), System.Text.Encoding.Default)
    End Function

    <Fact>
    Public Sub ExitCommandSavesTheConfigAfterADatedCopy()
        ' Blanking STYLE's value checks that the saved file writes 0 back. before holds the text
        ' the dated copy must match.
        Dim before As String = config().Replace("PREF/STYLE" & vbTab & "0", "PREF/STYLE" & vbTab)
        IO.File.WriteAllText(Path.Combine(folder, "config.txt"), before, System.Text.Encoding.Default)
        Dim p As Object = launch()

        send(window(), "終了")

        Assert.True(p.WaitForExit(10000))
        Dim copies As String() = Directory.GetFiles(folder, "config_*.txt")
        ' There must be exactly one dated copy, and it holds the text as it was before the exit
        ' saved.
        Assert.Single(copies)
        Assert.Equal(before, IO.File.ReadAllText(copies(0), System.Text.Encoding.Default))
        Assert.Contains("PREF/LEFT" & vbTab & "700" & vbCrLf, config())
        Assert.Contains("PREF/STYLE" & vbTab & "0" & vbCrLf, config())
        Assert.Contains("終了" & vbTab & "$TTPC_EXIT" & vbTab & vbTab & vbCrLf, config())
    End Sub

    <Fact>
    Public Sub SecondStartBringsTheFirstForwardAndEndsAndTheTraceLogShowsIt()
        ' DEBUG_MODE 1 makes this launcher write debug.log beside it.
        IO.File.WriteAllText(Path.Combine(folder, "config.txt"), config().Replace("PREF/DEBUG_MODE" & vbTab & "0", "PREF/DEBUG_MODE" & vbTab & "1"), System.Text.Encoding.Default)
        Dim first As Object = launch()
        send(window(), "隠れる")

        ' The second launch must end within 10 seconds while the first keeps running.
        Dim second As Object = launch()

        Assert.True(second.WaitForExit(10000))
        Assert.False(first.HasExited)
        Dim log As String = IO.File.ReadAllText(Path.Combine(folder, "debug.log"), System.Text.Encoding.Default)
        Dim received As Integer = log.IndexOf("リスナがメッセージを受信しました：$TTPC_LAUNCHED")
        ' The first launcher logs that it received the launched notice, and only after that point
        ' in the log does it start doHotkeyAction.
        Assert.True(received > 0)
        Assert.Contains("開始：frmMain.doHotkeyAction", log.Substring(received))
    End Sub

    <Fact>
    Public Sub StartWithoutAModelReportsItAndWaitsForOK()
        ' main.png is removed from every folder of the copy, so no model can load. The launcher
        ' then shows its failure window and stays open.
        For Each model As String In Directory.GetDirectories(folder)
            IO.File.Delete(Path.Combine(model, "main.png"))
        Next
        Dim p As Object = launch()

        Assert.NotEqual(IntPtr.Zero, window("いもうとランチャー モデル読み込み失敗"))
        Assert.False(p.HasExited)
    End Sub
End Class
