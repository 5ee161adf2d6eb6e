Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports いもうとランチャー

''' <summary>
''' The launcher's jobs in-process, started as AppInitializer.Main starts it (init), on the shipped
''' config.txt and model folders beside the test runner. Each test puts config.txt back first and
''' unregisters the hotkey and disposes the forms after.
''' </summary>
Public Class LauncherTests
    Implements IDisposable

    ''' <summary>
    ''' The built folder holding config.txt, model and extention. Tests write into it, which is why
    ''' the constructor resets config.txt first.
    ''' </summary>
    Private ReadOnly appDir As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly work As String = Path.Combine(Path.GetTempPath(), "launcher-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The file where opened targets are expected to appear, one per line. Its path reaches started
    ''' programs through XDG_OPEN_LOG.
    ''' </summary>
    Private ReadOnly opened As String = Path.Combine(work, "xdg-open.log")

    Public Sub New()
        Directory.CreateDirectory(work)
        ' config.orig is made from config.txt the first time any test runs and is never replaced
        ' afterwards. Every later test therefore copies the shipped config back over whatever an
        ' earlier test saved.
        Dim original As String = Path.Combine(appDir, "config.orig")
        If Not File.Exists(original) Then File.Copy(Path.Combine(appDir, "config.txt"), original)
        File.Copy(original, Path.Combine(appDir, "config.txt"), True)
        Environment.SetEnvironmentVariable("XDG_OPEN_LOG", opened)
        ' Resets shared state left by an earlier test: simple mode goes off, and the remembered
        ' location and size are cleared so init places the form from the config.
        ConfigManager.SimpleMode = False
        AppInitializer.fLocBefore = Nothing
        AppInitializer.fSizeBefore = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only a live form is cleaned up. The hotkey is released first, then every other open form
        ' is disposed from a ToList snapshot, because disposing changes Application.OpenForms
        ' while it is walked. The main form goes last through disposeForm, and f is cleared either
        ' way so the next init starts fresh.
        If AppInitializer.f IsNot Nothing AndAlso Not AppInitializer.f.IsDisposed Then
            AppInitializer.f.Unregister()
            For Each form As Form In Application.OpenForms.Cast(Of Form).ToList()
                If form IsNot AppInitializer.f Then form.Dispose()
            Next
            AppInitializer.disposeForm()
        End If
        AppInitializer.f = Nothing
        Directory.Delete(work, True)
    End Sub

    ''' <summary>The launcher's own default form instances (My.Forms).</summary>
    Private Shared ReadOnly Property forms As いもうとランチャー.My.MyProject.MyForms
        Get
            Return いもうとランチャー.My.MyProject.Forms
        End Get
    End Property

    Private Function start(Optional simple As Boolean = False) As frmMain
        ' Starts the launcher the same way every time, with a first argument of False. It hands
        ' back the frmMain that init stored in AppInitializer.f.
        AppInitializer.init(False, simple)
        Return AppInitializer.f
    End Function

    ''' <summary>Runs window messages until the condition holds or the time is up.</summary>
    Private Shared Function pump(condition As Func(Of Boolean), Optional seconds As Double = 5) As Boolean
        Dim limit As Date = Now.AddSeconds(seconds)
        ' OrElse skips the time check once the condition holds. The condition is evaluated once
        ' more at the end, so the caller gets its final state, which is False on timeout.
        Do Until condition() OrElse Now > limit
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return condition()
    End Function

    Private Shared Sub raise(target As Control, handler As String, e As EventArgs)
        ' Calls a private event handler by name, with the control itself as sender, so handlers
        ' can be driven without real input. A name that does not match leaves GetMethod returning
        ' Nothing, and the Invoke then throws.
        target.GetType().GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, {target, e})
    End Sub

    ''' <summary>Starts a program with System's own Process (the launcher's stand-in shares its name).</summary>
    Private Shared Sub run(file As String, args As String)
        Dim realProcess As Type = GetType(ProcessStartInfo).Assembly.GetType("System.Diagnostics.Process")
        ' Reaches System.Diagnostics.Process through the same reflection path as the other helpers
        ' and waits for the program to end before returning.
        realProcess.GetMethod("Start", {GetType(String), GetType(String)}).Invoke(Nothing, {file, args}).WaitForExit()
    End Sub

    Private Shared Sub addCommand(name As String, path As String, Optional folder As String = "")
        ' The command goes straight into the shared CommandList, so later lookups see it without
        ' any save to config.txt.
        Dim c As New ConfigManager.CommandInfo
        c.Command = name
        c.ExecutionPath = path
        c.WorkDirectory = folder
        ConfigManager.CommandList.Add(c)
    End Sub

    <Fact>
    Public Sub StartsInModelModeWithTitleBalloonsAndMenu()
        Dim rows As String = Path.Combine(appDir, "model", "model.conf")
        Dim shipped As String = File.ReadAllText(rows, System.Text.Encoding.Default)
        ' Appends a row with only a name and an image column. The Finally writes the shipped text
        ' back even if init throws, so other tests read an unchanged model.conf.
        File.AppendAllText(rows, "ねむい" & vbTab & "main.png" & vbCrLf, System.Text.Encoding.Default)
        Dim f As frmMain
        Try
            f = start()
        Finally
            File.WriteAllText(rows, shipped, System.Text.Encoding.Default)
        End Try

        Assert.Equal("IMOUTOMAIN_いもうと", f.Text)
        Assert.True(f.Visible And forms.frmInput.Visible And forms.frmOutput.Visible)
        ' The output balloon sits MBAL_LEFT pixels to the right of the character's left edge.
        Assert.Equal(f.Left + CInt(ConfigManager.ModelConf("CONF/MBAL_LEFT")), forms.frmOutput.Left)
        Dim items As String() = f.ContextMenuStrip1.Items.OfType(Of ToolStripMenuItem).Select(Function(i) i.Text).ToArray()
        Assert.Equal({"設定", "モデル", "タッチ", "表示切替", "開く", "隠れる", "終了"}, items)
        ' Counted over all items, index 4 is the separator, which falls between the fourth and
        ' fifth menu entries.
        Assert.IsType(Of ToolStripSeparator)(f.ContextMenuStrip1.Items(4))
        Assert.Same(f.EditIcon, f.ContextMenuStrip1.Items(0).Image)
        ' A row of two columns loads, with no message.
        Assert.Equal("main.png", ConfigManager.getModelData("ねむい").Image)
    End Sub

    <Fact>
    Public Sub StartsInSimpleModeWithTheCommandBox()
        Dim f As frmMain = start(simple:=True)

        Assert.True(ConfigManager.SimpleMode)
        Assert.True(f.txtCommand.Visible)
        ' Simple mode shrinks the main form to a 200 by 36 box holding the command field.
        Assert.Equal(New Size(200, 36), f.Size)
        Assert.Equal("IMOUTOMAIN_いもうと", f.Text)
        Assert.Contains("終了", f.txtCommand.AutoCompleteCustomSource.Cast(Of String))
    End Sub

    <Fact>
    Public Sub RegisteredCommandRunsWithTheUsersArgumentsAndReplies()
        start()
        ' The part after the first bar becomes the arguments. <EXECARG> is replaced by what the
        ' user typed after the command's own bar, and the working folder is the test folder, so
        ' out.txt lands there.
        addCommand("書く", "/bin/sh|-c ""echo <EXECARG> > out.txt""", work)

        forms.frmInput.invokeCommandExecuter("書く|hello world")

        ' The shell runs on its own, so the test waits for its file instead of expecting it at
        ' once.
        Assert.True(pump(Function() File.Exists(Path.Combine(work, "out.txt"))))
        Assert.Equal("hello world", File.ReadAllText(Path.Combine(work, "out.txt")).Trim())
        Assert.Equal("書くを実行したよ", forms.frmOutput.txtMessage.Text)
        Assert.Equal("", forms.frmInput.txtCommand.Text)
    End Sub

    <Fact>
    Public Sub ExecuterSplitsAtTheFirstBarAndExpandsExecArgAndTheExtentionFolder()
        start()
        Directory.CreateDirectory(Path.Combine(appDir, "extention"))
        Dim tool As String = Path.Combine(appDir, "extention", "args.sh")
        ' The script writes all its arguments into a file in the test folder named after its first
        ' argument, so each command below leaves its own file.
        File.WriteAllText(tool, "#!/bin/sh" & vbLf & "echo ""$@"" > """ & Path.Combine(work, "$1") & """" & vbLf)
        run("chmod", "+x " & tool)
        ' The @ prefix is expected to find args.sh inside the extention folder.
        addCommand("前", "@args.sh|first <EXECARG> last")
        addCommand("後", "@args.sh|appended")
        addCommand("空", "@args.sh|empty <EXECARG>")
        addCommand("逃", "@args.sh|escaped <EXECARG_ESC>")

        ' Worked cases: 前|a|b splits only at the first bar, so <EXECARG> gets a|b and the script
        ' sees first a|b last. 後|x has no placeholder, so x is appended. 空 has no bar, so the
        ' placeholder becomes empty. 逃|a b&c is URL-encoded, with the space becoming + and &
        ' becoming %26.
        CommandExecuter.execute("前|a|b")
        CommandExecuter.execute("後|x")
        CommandExecuter.execute("空")
        CommandExecuter.execute("逃|a b&c")

        ' The shell's redirect creates the file before echo writes to it. A file therefore counts
        ' as written only once it ends with the line feed that echo adds.
        Dim written = Function(name As String) File.Exists(Path.Combine(work, name)) AndAlso File.ReadAllText(Path.Combine(work, name)).EndsWith(vbLf)
        Assert.True(pump(Function() written("first") And written("appended") And written("empty") And written("escaped")))
        Assert.Equal("first a|b last", File.ReadAllText(Path.Combine(work, "first")).Trim())
        Assert.Equal("appended x", File.ReadAllText(Path.Combine(work, "appended")).Trim())
        Assert.Equal("empty", File.ReadAllText(Path.Combine(work, "empty")).Trim())
        Assert.Equal("escaped a+b%26c", File.ReadAllText(Path.Combine(work, "escaped")).Trim())
    End Sub

    <Fact>
    Public Sub ConversationWordRepliesByTsundereLevelWithPlaceholders()
        start()

        ' The first read uses the shipped tsundere level. After PREF/TSUNDERE is set to 7, the
        ' same word gives a different message and a voice file.
        Dim dere As ConfigManager.ModelData = ConfigManager.getModelData("おはよう")
        ConfigManager.AppConf("PREF/TSUNDERE") = "7"
        Dim tsun As ConfigManager.ModelData = ConfigManager.getModelData("おはよう")
        ' With a second argument of x, the reply for this word carries no Action.
        Dim none As ConfigManager.ModelData = ConfigManager.getModelData("さようなら", "x")

        Assert.Equal("おはよう、お兄ちゃん！" & vbCrLf & "今日もがんばろうね", dere.Message)
        Assert.Equal("……おはよ。べつに待ってないから", tsun.Message)
        Assert.Equal("ohayo.mp3", tsun.VoiceFile)
        Assert.Null(none.Action)

        forms.frmInput.invokeCommandExecuter("おはよう")
        ' Typing the word shows the reply for the current level, which is the one just read at
        ' level 7.
        Assert.Equal(tsun.Message, forms.frmOutput.txtMessage.Text)
    End Sub

    <Fact>
    Public Sub SearchAndAddressGoToTheShellOrToTheBrowserObject()
        start()

        ' A leading full-width question mark makes the rest a search. The reply quotes the query,
        ' and the query is URL-encoded into the search address with the space as +.
        Dim search As ConfigManager.ModelData = CommandExecuter.execute("？mono 窓")
        CommandExecuter.execute("https://example.com/a?b=c")
        ' Console output is captured because, with PREF/NEWIE at 1, the search goes to a browser
        ' object whose Navigate2 line is expected there. The console is restored before any
        ' assertion.
        Dim out As New StringWriter()
        Dim console As TextWriter = System.Console.Out
        System.Console.SetOut(out)
        ConfigManager.AppConf("PREF/NEWIE") = "1"
        CommandExecuter.execute("?ie")
        System.Console.SetOut(console)

        Assert.Equal("「mono 窓」を検索するね", search.Message)
        ' Both opens run as separate processes and may finish in either order, so the test waits
        ' for two lines and sorts them.
        Assert.True(pump(Function() File.Exists(opened) AndAlso File.ReadAllLines(opened).Length = 2))
        Assert.Equal({"https://example.com/a?b=c", "https://www.google.co.jp/search?q=mono+%e7%aa%93"}, File.ReadAllLines(opened).Select(Function(l) l.Trim()).OrderBy(Function(l) l).ToArray())
        Assert.Contains("InternetExplorer.Navigate2: https://www.google.co.jp/search?q=ie", out.ToString())
    End Sub

    <Fact>
    Public Sub TextThatCannotRunGivesTheErrorReplyAndComesBackSelected()
        start()

        forms.frmInput.invokeCommandExecuter("no-such-program")

        Assert.EndsWith("は実行できなかったよ", forms.frmOutput.txtMessage.Text)
        ' Text that failed comes back with a ? in front and fully selected, so the next keystroke
        ' replaces it.
        Assert.Equal("?no-such-program", forms.frmInput.txtCommand.Text)
        Assert.Equal(forms.frmInput.txtCommand.Text.Length, forms.frmInput.txtCommand.SelectionLength)
    End Sub

    <Fact>
    Public Sub SpecialCommandsHideEditTouchAndSwitchMode()
        Dim f As frmMain = start()

        forms.frmInput.invokeCommandExecuter("設定")
        Assert.True(forms.frmConfig.Visible)
        Assert.Equal("コマンドの設定だよ", forms.frmOutput.txtMessage.Text)
        forms.frmConfig.Close()

        forms.frmInput.invokeCommandExecuter("タッチ")
        Assert.True(forms.frmListView.Visible)
        Assert.Contains("隠れる", forms.frmListView.lstCommand.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        forms.frmListView.Close()

        forms.frmInput.invokeCommandExecuter("隠れる")
        Assert.False(f.Visible Or forms.frmInput.Visible Or forms.frmOutput.Visible)

        forms.frmInput.invokeCommandExecuter("表示切替")
        Assert.True(ConfigManager.SimpleMode)
        ' Switching mode builds a new main form, so AppInitializer.f no longer holds the one
        ' started above.
        Assert.NotSame(f, AppInitializer.f)
        Assert.True(AppInitializer.f.txtCommand.Visible)
    End Sub

    <Fact>
    Public Sub ModelCommandReloadsWithTheChosenModel()
        ' model2 is a copy of the shipped model folder. It is made once and left in the built
        ' folder for later runs.
        Dim second As String = Path.Combine(appDir, "model2")
        If Not Directory.Exists(second) Then
            Directory.CreateDirectory(second)
            For Each file As String In Directory.GetFiles(Path.Combine(appDir, "model"))
                IO.File.Copy(file, Path.Combine(second, Path.GetFileName(file)))
            Next
        End If
        Dim f As frmMain = start()
        Dim listed As String() = {}
        ' Timer ticks run on this thread's message loop while the model browser is open. Each
        ' timer is started just before the call that opens the browser, and the Stop at the top of
        ' each tick makes it act only once.
        Dim chooser As New Timer With {.Interval = 300}
        AddHandler chooser.Tick, Sub()
                                     chooser.Stop()
                                     listed = forms.frmModelBrowser.cboModelName.Items.Cast(Of String).ToArray()
                                     forms.frmModelBrowser.cboModelName.SelectedItem = "model2"
                                     forms.frmModelBrowser.cmdDone.PerformClick()
                                 End Sub
        Dim closer As New Timer With {.Interval = 300}
        AddHandler closer.Tick, Sub()
                                    closer.Stop()
                                    forms.frmModelBrowser.Close()
                                End Sub
        ' The first opening is closed with the close box; the second chooses.
        closer.Start()
        forms.frmInput.invokeCommandExecuter("モデル")
        chooser.Start()
        ' These are set between the two openings, so the reload that follows the choice runs with
        ' HIDDEN_MODE 2 and a delay of 1.
        ConfigManager.AppConf("PREF/HIDDEN_MODE") = "2"
        ConfigManager.AppConf("PREF/HIDDEN_DELAY") = "1"

        forms.frmInput.invokeCommandExecuter("モデル")

        ' listed was captured at the chooser's tick, so the browser offered exactly the names that
        ' getModelNames gives.
        Assert.Equal(ConfigManager.getModelNames(), listed)
        Assert.Equal("model2", ConfigManager.AppConf("PREF/MODEL"))
        Assert.Contains("PREF/MODEL" & vbTab & "model2", File.ReadAllText(Path.Combine(appDir, "config.txt"), System.Text.Encoding.Default))
        Assert.NotSame(f, AppInitializer.f)
        Assert.Equal("よろしくね、お兄ちゃん", forms.frmOutput.txtMessage.Text)
        ' The reloaded form keeps the old form's location.
        Assert.Equal(f.Location, AppInitializer.f.Location)
        ' HIDDEN_MODE 2 hides the balloons once HIDDEN_DELAY has passed after the reload.
        Assert.False(forms.frmOutput.Visible Or forms.frmInput.Visible)
        Assert.True(AppInitializer.f.Visible)
    End Sub

    <Fact>
    Public Sub MenuItemRunsItsCommand()
        Dim f As frmMain = start()

        f.ContextMenuStrip1.Items.Cast(Of ToolStripItem).First(Function(i) i.Text = "隠れる").PerformClick()

        Assert.False(f.Visible)
    End Sub

    <Fact>
    Public Sub DoubleClickRunsTheRegionsCommandElseTheEditor()
        Dim f As frmMain = start()

        ' At 50,30 in client coordinates, the double-click opens the command editor.
        raise(f, "frmMain_MouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 50, 30, 0))
        Assert.True(pump(Function() forms.frmConfig.Visible))
        forms.frmConfig.Close()

        ' In the drop region, whose command ends in "|", a double-click falls back to the default.
        ConfigManager.AppConf("PREF/DCLICK_ACTION") = "隠れる"
        ' At 50,200 the point is in the drop region, so the double-click falls back to
        ' PREF/DCLICK_ACTION, set here to the hide command.
        raise(f, "frmMain_MouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 50, 200, 0))
        Assert.True(pump(Function() Not f.Visible))
    End Sub

    <Fact>
    Public Sub FilesDroppedOnTheDropRegionRunItsCommandQuoted()
        Dim f As frmMain = start()
        Dim data As New DataObject(DataFormats.FileDrop, New String() {"/tmp/a b.txt", "/tmp/c.txt"})

        ' Drop coordinates are screen points, so they are given as offsets from the form's
        ' position. The drop at +200 is in the drop region and runs its command with both paths,
        ' while the one at +30 is expected to open nothing.
        raise(f, "frmMain_DragDrop", New DragEventArgs(data, 0, f.Left + 80, f.Top + 200, DragDropEffects.Copy, DragDropEffects.Copy))
        raise(f, "frmMain_DragDrop", New DragEventArgs(data, 0, f.Left + 80, f.Top + 30, DragDropEffects.Copy, DragDropEffects.Copy))

        Assert.True(pump(Function() File.Exists(opened)))
        ' After the first line appears the test waits 300 ms more, so that a second open, had
        ' there been one, would have reached the log.
        Threading.Thread.Sleep(300)
        Assert.Equal({"/tmp/a b.txt /tmp/c.txt"}, File.ReadAllLines(opened).Select(Function(l) l.Trim()).ToArray())
    End Sub

    <Fact>
    Public Sub FileDroppedOnTheCommandBoxOpensTheEditorAndSavingReloads()
        start()
        Dim data As New DataObject(DataFormats.FileDrop, New String() {"/usr/bin/xclock"})

        ' A file dropped on the command box opens the editor with a new-command name and the edit
        ' button turned off.
        raise(forms.frmInput, "txtCommand_DragDrop", New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))

        Assert.True(forms.frmConfig.Visible)
        Assert.Equal("あたらしいコマンド", forms.frmConfig.txtCommand.Text)
        Assert.False(forms.frmConfig.cmdEdit.Enabled)
        forms.frmConfig.txtCommand.Text = "時計"
        ' Traced on the shipped list of eight commands: adding appends 時計 as the ninth, and
        ' renaming index 0 gives せってい. Deleting index 1 removes モデル, a separator is then inserted
        ' at index 1, and saving gives the nine names asserted below.
        forms.frmConfig.cmdAdd.PerformClick()
        forms.frmConfig.lstCommand.SelectedIndex = 0
        forms.frmConfig.txtCommand.Text = "せってい"
        forms.frmConfig.cmdEdit.PerformClick()
        forms.frmConfig.lstCommand.SelectedIndex = 1
        forms.frmConfig.cmdDelete.PerformClick()
        forms.frmConfig.lstCommand.SelectedIndex = 1
        forms.frmConfig.cmdHR.PerformClick()
        forms.frmConfig.cmdSave.PerformClick()

        Dim names As String() = ConfigManager.CommandList.Cast(Of ConfigManager.CommandInfo).Select(Function(c) c.Command).ToArray()
        Assert.Equal({"せってい", "[区切り線]", "タッチ", "表示切替", "[区切り線]", "開く", "隠れる", "終了", "時計"}, names)
        Assert.Equal("/usr/bin/xclock", ConfigManager.getCommandInfo("時計").ExecutionPath)
        Assert.Equal("設定を保存したよ", forms.frmOutput.txtMessage.Text)
        ' After the save, the command box's autocomplete list includes the new command.
        Assert.Contains("時計", forms.frmInput.txtCommand.AutoCompleteCustomSource.Cast(Of String))
    End Sub

    <Fact>
    Public Sub HotkeyShowsTheCharacterWithTheFocusReply()
        Dim f As frmMain = start()
        forms.frmInput.invokeCommandExecuter("隠れる")

        ' xdotool sends the key through the X server, so the launcher's registered hotkey fires as
        ' it would for a real user. The z matches PREF/HOTKEY_VALUE in the shipped config.
        run("xdotool", "key alt+z")

        Assert.True(pump(Function() f.Visible And forms.frmInput.Visible))
        Assert.Equal("なあに、お兄ちゃん？", forms.frmOutput.txtMessage.Text)
    End Sub

    <Fact>
    Public Sub EyesCloseEveryFourSecondsAndTheCharacterFadesWhileTheBalloonIsHidden()
        Dim f As frmMain = start()
        ' A large step with a floor of 250 makes the fade reach its minimum quickly while the
        ' output balloon is hidden.
        f.AlphaCounterStep = 80
        f.AlphaMinumum = 250
        forms.frmOutput.Hide()

        ' The handler is run directly 800 times, with no timer. Afterwards the blink counter is
        ' expected to be back at 0 and the alpha to rest at the minimum, not below it.
        For tick As Integer = 1 To 80 * 10
            raise(f, "MabatakiTimer_Tick", EventArgs.Empty)
        Next

        Assert.Equal(0, f.MabatakiCounter)
        Assert.Equal(250, f.AlphaValue)
    End Sub

    <Fact>
    Public Sub DraggingMovesTheCharacterAndItsBalloons()
        Dim f As frmMain = start()
        Dim before As Point = f.Location

        ' A press at 10,10 and a move to 40,30 with the left button held move the form by 30,20.
        ' Both balloons then follow at their configured offsets.
        raise(f, "frmMain_MouseDown", New MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0))
        raise(f, "frmMain_MouseMove", New MouseEventArgs(MouseButtons.Left, 0, 40, 30, 0))

        Assert.Equal(New Point(before.X + 30, before.Y + 20), f.Location)
        Assert.Equal(f.Left + CInt(ConfigManager.ModelConf("CONF/UBAL_LEFT")), forms.frmInput.Left)
        Assert.Equal(f.Top + CInt(ConfigManager.ModelConf("CONF/MBAL_TOP")), forms.frmOutput.Top)
    End Sub

    <Fact>
    Public Sub EscapeClearsAndHidesAndHiddenModeHidesAfterACommand()
        Dim f As frmMain = start()
        forms.frmInput.txtCommand.Text = "途中"

        ' Escape clears the typed text and hides the character and its input balloon.
        raise(forms.frmInput, "txtCommand_KeyDown", New KeyEventArgs(Keys.Escape))
        Assert.Equal("", forms.frmInput.txtCommand.Text)
        Assert.False(f.Visible Or forms.frmInput.Visible)

        f.Show()
        ' With HIDDEN_MODE 1 the character and its reply hide right after the command, with no
        ' wait.
        ConfigManager.AppConf("PREF/HIDDEN_MODE") = "1"
        forms.frmInput.invokeCommandExecuter("おはよう")
        Assert.False(f.Visible Or forms.frmOutput.Visible)
    End Sub

    <Fact>
    Public Sub VoicePlaysWhenPlaySoundIsOn()
        start()
        Dim out As New StringWriter()
        Dim console As TextWriter = System.Console.Out
        System.Console.SetOut(out)

        ' The first call runs with PLAYSOUND off and prints nothing. Only the second, with it set
        ' to 1, prints the play line, so the trimmed output is exactly one line.
        forms.frmInput.invokeCommandExecuter("おはよう")
        ConfigManager.AppConf("PREF/PLAYSOUND") = "1"
        forms.frmInput.invokeCommandExecuter("おはよう")
        System.Console.SetOut(console)

        Assert.Equal("WMPLib.play: " & Util.AppPath() & "model\ohayo.mp3", out.ToString().Trim())
    End Sub

    <Fact>
    Public Sub SavedSettingsReadBackAndMissingOnesTakeTheirDefaults()
        start()
        ' A setting set to Nothing is expected to take its default on reload, 250 for TOUCH_WIDTH.
        ' An empty HIDEKEY is expected to come back as the HOTKEY_MOD value.
        ConfigManager.AppConf("PREF/TSUNDERE") = "8"
        ConfigManager.AppConf("PREF/TOUCH_WIDTH") = Nothing
        ConfigManager.AppConf("PREF/HIDEKEY") = ""
        ConfigManager.AppConf("PREF/HOTKEY_MOD") = "CTRL"
        ConfigManager.saveAppConfig()

        ConfigManager.initAppConfig()

        Assert.Equal("8", ConfigManager.AppConf("PREF/TSUNDERE"))
        Assert.Equal("250", ConfigManager.AppConf("PREF/TOUCH_WIDTH"))
        Assert.Equal("CTRL", ConfigManager.AppConf("PREF/HIDEKEY"))
        Assert.Equal("2013040401", ConfigManager.AppConf("PREF/CONFIG_VER"))
        ' The reload also rereads the command list, which goes back to the shipped eight entries.
        ' A setting that was never written stays Nothing.
        Assert.Equal(8, ConfigManager.CommandList.Count)
        Assert.Null(ConfigManager.AppConf("PREF/SKIRTPATH"))
    End Sub

    <Fact>
    Public Sub RegionPointsSkipFieldsWithoutACommaAndFailOnABadNumber()
        Dim f As frmMain = start()
        ' getPointsFromConfig is private, so it is reached by reflection and given one already
        ' split config row.
        Dim points As MethodInfo = GetType(frmMain).GetMethod("getPointsFromConfig", BindingFlags.Instance Or BindingFlags.NonPublic)

        ' Worked case: AREA/x, cmd and note have no comma and give no point, 1.7,2 gives 1,2, and
        ' 5,6 gives 5,6. In the second row the x in 3,x makes the whole result Nothing.
        Dim good As Point() = points.Invoke(f, {New String() {"AREA/x", "cmd", "1.7,2", "note", "5,6"}})
        Dim bad As Point() = points.Invoke(f, {New String() {"AREA/x", "cmd", "1,2", "3,x"}})

        Assert.Equal({New Point(1, 2), New Point(5, 6)}, good)
        Assert.Null(bad)
    End Sub
End Class
