Imports System.IO
Imports Xunit
Imports 四次元スカート

''' <summary>
''' The tool's jobs through modMain, in-process where the path ends normally and as a started
''' program where it ends with End or waits on a window. Runs under the README's test command
''' (display, MONO_IOMAP, Shift-JIS locale, xdg-open stand-in).
''' </summary>
Public Class SkirtTests
    Implements IDisposable
    ''' <summary>
    ''' The tool keeps its settings in 4d.txt beside the built program. The constructor deletes that
    ''' file so every test starts with nothing saved.
    ''' </summary>
    Private ReadOnly appDir As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' A folder unique to this test instance, named from a GUID in N format (hex digits only).
    ''' Dispose deletes it with everything inside.
    ''' </summary>
    Private ReadOnly work As String = Path.Combine(Path.GetTempPath(), "skirt-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly store As String = Path.Combine(work, "store")

    Public Sub New()
        Directory.CreateDirectory(store)
        File.Delete(Path.Combine(appDir, "4d.txt"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(work, True)
    End Sub

    ''' <summary>
    ''' Each source file holds its own name as text, so a copy in the store can be matched to its
    ''' source by content.
    ''' </summary>
    Private Function source(name As String) As String
        Dim p As String = Path.Combine(work, name)
        File.WriteAllText(p, name)
        Return p
    End Function

    ''' <summary>
    ''' Writes the settings through the tool's own saveConfig. A test can then change the shared
    ''' fields and check that Main reads them back.
    ''' </summary>
    Private Sub storeSettings(folder As String, move As Boolean)
        modMain.TargetPath = folder
        modMain.MoveFile = move
        modMain.saveConfig()
    End Sub

    ''' <summary>Starts a program with System's own Process (the tool's stand-in shares its name).</summary>
    Private Shared Function start(file As String, args As String) As Object
        ' Takes Process from the assembly that defines ProcessStartInfo and calls its Start
        ' through reflection. The result is typed Object, so the later WaitForExit, Kill and
        ' StandardOutput calls are late-bound.
        Dim realProcess As Type = GetType(ProcessStartInfo).Assembly.GetType("System.Diagnostics.Process")
        Dim psi As New ProcessStartInfo(file, args) With {.UseShellExecute = False}
        If file = "xwininfo" Then
            ' Only xwininfo's output is read. Decoding it with the system default encoding lets
            ' window titles with Japanese text compare equal to the strings in the tests.
            psi.RedirectStandardOutput = True
            psi.StandardOutputEncoding = Text.Encoding.Default
        End If
        Return realProcess.GetMethod("Start", {GetType(ProcessStartInfo)}).Invoke(Nothing, {psi})
    End Function

    Private Function run(ParamArray args() As String) As Object
        ' Only the program path is quoted; the arguments are joined with single spaces as they
        ' are.
        Return start("mono", """" & Path.Combine(appDir, "four-d-skirt.exe") & """ " & String.Join(" ", args))
    End Function

    ''' <summary>Waits for the top-level window with this title and gives its id.</summary>
    Private Shared Function window(title As String) As String
        ' Lists the top-level windows up to 100 times, 100 ms apart. A match waits one more second
        ' so the window can finish starting, and its id is the first space-separated token of the
        ' trimmed line. An empty string means the title never appeared.
        For i As Integer = 1 To 100
            For Each line As String In start("xwininfo", "-root -children").StandardOutput.ReadToEnd().Split(vbLf)
                If line.Contains("""" & title & """") Then
                    Threading.Thread.Sleep(1000)
                    Return line.Trim().Split(" "c)(0)
                End If
            Next
            Threading.Thread.Sleep(100)
        Next
        Return ""
    End Function

    Private Sub xdotool(args As String)
        ' Waits for each xdotool call to end, so mouse moves, typing and keys reach the window in
        ' order.
        start("xdotool", args).WaitForExit()
    End Sub

    <Fact>
    Public Sub ViewOpensTheStoredFolderThroughTheShell()
        Dim log As String = Path.Combine(work, "xdg-open.log")
        ' The variable is set on this process, so the programs it starts inherit it and know where
        ' to log the opened path.
        Environment.SetEnvironmentVariable("XDG_OPEN_LOG", log)
        storeSettings(store, True)
        ' Clearing the fields after saving means the assertions below can only pass if the view
        ' path reloaded them from 4d.txt.
        modMain.TargetPath = ""
        modMain.MoveFile = False

        modMain.Main({"-v "})

        ' loadConfig read back what saveConfig wrote.
        Assert.Equal(store, modMain.TargetPath)
        Assert.True(modMain.MoveFile)
        ' The opener runs as its own process and may write the log after Main returns, so this
        ' polls for up to 5 seconds.
        For i As Integer = 1 To 50
            If File.Exists(log) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal(store, File.ReadAllText(log).Trim())
    End Sub

    <Fact>
    Public Sub CopiesFilesAndFoldersIntoTheStore()
        Dim folder As String = Path.Combine(work, "folder")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "inner.txt"), "inner")
        storeSettings(store, False)

        modMain.Main({source("a.txt"), source("b.txt"), folder})

        Assert.Equal("a.txt", File.ReadAllText(Path.Combine(store, "a.txt")))
        Assert.Equal("b.txt", File.ReadAllText(Path.Combine(store, "b.txt")))
        Assert.Equal("inner", File.ReadAllText(Path.Combine(store, "folder", "inner.txt")))
        ' With MoveFile False the sources stay where they were.
        Assert.True(File.Exists(Path.Combine(work, "a.txt")))
        Assert.True(Directory.Exists(folder))
    End Sub

    <Fact>
    Public Sub MovesWhenTheSettingSaysSo()
        Dim folder As String = Path.Combine(work, "folder")
        Directory.CreateDirectory(folder)
        storeSettings(store, True)

        modMain.Main({source("a.txt"), folder})

        Assert.True(File.Exists(Path.Combine(store, "a.txt")))
        Assert.True(Directory.Exists(Path.Combine(store, "folder")))
        Assert.False(File.Exists(Path.Combine(work, "a.txt")))
        Assert.False(Directory.Exists(folder))
    End Sub

    <Fact>
    Public Sub StopsAtASourceAlreadyInTheStore()
        storeSettings(store, False)
        Dim inside As String = Path.Combine(store, "in.txt")
        File.WriteAllText(inside, "in")

        ' This runs as a separate program because the notice blocks. a.txt is copied first, in.txt
        ' lies inside the store and is refused, and c.txt comes after it.
        Dim p As Object = run(source("a.txt"), inside, source("c.txt"))
        Try
            ' The notice waits for the user, and nothing after the refused source is copied.
            Assert.False(p.WaitForExit(4000))
            Assert.True(File.Exists(Path.Combine(store, "a.txt")))
            Assert.False(File.Exists(Path.Combine(store, "c.txt")))
        Finally
            ' Kill sits in Finally so the blocked program is stopped even when an assertion fails.
            p.Kill()
        End Try

        ' The same source given relative to the folder a user starts the tool from.
        Dim here As String = Environment.CurrentDirectory
        ' The started program inherits this current directory, so the bare name in.txt resolves
        ' inside the store. The old directory is put back in Finally.
        Environment.CurrentDirectory = store
        p = run("in.txt")
        Try
            Assert.False(p.WaitForExit(4000))
        Finally
            ' Only a program that is still running is killed here, since the assertion may have
            ' seen it exit.
            If Not p.HasExited Then p.Kill()
            Environment.CurrentDirectory = here
        End Try
    End Sub

    <Fact>
    Public Sub SettingsWindowSavesTheFolderAndTheMoveOption()
        ' With no arguments the tool opens its settings window instead of copying.
        Dim p As Object = run()
        Try
            ' Clicks into the window at 70,20 and selects what is there, so the typed path
            ' replaces it. The keys that follow are expected to tick the move option and confirm,
            ' after which the program must exit within 10 seconds.
            xdotool("mousemove --window " & window("四次元スカートの設定") & " 70 20 click 1 key ctrl+a")
            xdotool("type --delay 20 " & store)
            xdotool("key Tab Tab space Tab space")
            Assert.True(p.WaitForExit(10000))
        Finally
            If Not p.HasExited Then p.Kill()
        End Try

        ' The settings file is Shift-JIS text of exactly two lines, each a name, a tab and a
        ' value, ended by CR LF.
        Dim saved As String = File.ReadAllText(Path.Combine(appDir, "4d.txt"), Text.Encoding.GetEncoding("shift_jis"))
        Assert.Equal("TargetPath" & vbTab & store & vbCrLf & "MoveFile" & vbTab & "True" & vbCrLf, saved)
    End Sub
End Class
