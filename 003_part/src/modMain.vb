''' <summary>
''' Copies or moves every path given on the command line into one configured folder, or opens that
''' folder when the first argument is -V. Main calls loadConfig first, so TargetPath and MoveFile
''' hold either their defaults or the values from the tab-separated file next to the executable.
''' loadConfig sets these two shared fields, the form edits them, and saveConfig writes them back.
''' With no arguments, or when the folder does not exist, the settings form is shown instead.
''' </summary>
Module modMain
    Public f As frmMain

    ''' <summary>
    ''' Kept only when the config file cannot be read; a readable file without a TargetPath line
    ''' sets this to "", which fails the Directory.Exists checks in Main.
    ''' </summary>
    Public TargetPath As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
    Public MoveFile As Boolean = False

    Public Sub Main(ByVal CmdArgs() As String)
        loadConfig()

        ' The -V test ignores case and surrounding spaces, so " -v" also matches; any other first
        ' argument counts as a path, and the whole array, including that argument, goes to
        ' copyToTarget.
        If CmdArgs.Length >= 1 Then
            If Trim(UCase(CmdArgs(0))) = "-V" Then
                If IO.Directory.Exists(TargetPath) Then
                    System.Diagnostics.Process.Start(TargetPath)
                Else
                    MsgBox("パスが存在しません。設定画面を開きます", MsgBoxStyle.Information)
                    showUI()
                End If
            Else
                If IO.Directory.Exists(TargetPath) Then
                    copyToTarget(CmdArgs)
                Else
                    MsgBox("パスが存在しません。設定画面を開きます", MsgBoxStyle.Information)
                    showUI()
                End If
            End If
        Else
            showUI()
        End If
    End Sub

    Private Sub copyToTarget(ByVal files() As String)
        ' Needed for the join below: "C:\Store" and "a.txt" give "C:\Store\a.txt" (with the host's
        ' separator, so that the same-place check below also holds for "/tmp/store/a.txt").
        If Not TargetPath.EndsWith(IO.Path.DirectorySeparatorChar) Then
            TargetPath = TargetPath & IO.Path.DirectorySeparatorChar
        End If

        Dim fileName As String
        Dim target As String
        Dim copyTo As String

        ' Each item keeps only its last name segment, so "C:\a\b.txt" becomes TargetPath & "b.txt"
        ' and a folder "C:\a\dir" becomes TargetPath & "dir".
        For Each target In files
            fileName = IO.Path.GetFileName(target)

            copyTo = TargetPath & fileName

            ' Exact, case-sensitive match of the source's full path, as given relative or full;
            ' End stops the run, skipping later items while earlier ones stay done.
            If IO.Path.GetFullPath(target) = copyTo Then
                MsgBox("同じ場所にはコピーできません。処理を終了します", MsgBoxStyle.Information)
                End
            Else
                ' AllDialogs shows the shell's progress and overwrite prompts, and
                ' UICancelOption.DoNothing means a user cancel raises no exception, so the loop
                ' goes on to the next item.
                If MoveFile Then
                    ' A path that exists neither as a folder nor as a file still takes the file
                    ' branch.
                    If IO.Directory.Exists(target) Then
                        My.Computer.FileSystem.MoveDirectory(target, copyTo, Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                    Else
                        My.Computer.FileSystem.MoveFile(target, copyTo, Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                    End If
                Else
                    If IO.Directory.Exists(target) Then
                        My.Computer.FileSystem.CopyDirectory(target, copyTo, Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                    Else
                        My.Computer.FileSystem.CopyFile(target, copyTo, Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                    End If
                End If
            End If

        Next


    End Sub

    Private Sub showUI()
        'ウインドウを表示
        Application.EnableVisualStyles()
        ' This has to run before any window is created, which is why it comes before New frmMain.
        Application.SetCompatibleTextRenderingDefault(False)
        f = New frmMain
        f.Show()

        'フォームの表示内容を設定
        f.txtTargetPath.Text = TargetPath
        f.chkMove.Checked = MoveFile

        Application.Run()
    End Sub

    Private Sub loadConfig()
        Dim configFilePath As String = getAppPath() & "4d.txt"
        Dim sr As IO.StreamReader

        Dim v() As String

        Dim line As String

        Dim tmpPath As String = ""
        Dim tmpMove As Boolean

        Try
            'ファイル読み込み
            sr = New IO.StreamReader(configFilePath, System.Text.Encoding.Default)

            Do While sr.Peek() >= 0
                line = Trim(sr.ReadLine())

                ' Only "key<TAB>value" lines count, and keys match by substring; when a key
                ' appears twice, the later line wins.
                If InStr(line, vbTab) > 0 Then
                    v = Split(line, vbTab)
                    If v(0).Contains("TargetPath") Then
                        tmpPath = v(1)

                    ElseIf v(0).Contains("MoveFile") Then
                        ' A value of "true" in any case gives True; saveConfig writes the Boolean
                        ' as "True", e.g. "MoveFile<TAB>True" → "TRUE" → True.
                        If UCase(v(1)) = "TRUE" Then
                            tmpMove = True
                        End If
                    End If

                End If
            Loop
            sr.Close()
        Catch ex As Exception
            ' Because the fields are assigned after the Try, a missing file or a failure partway
            ' through leaves both defaults unchanged.
            Return
        End Try

        TargetPath = tmpPath
        MoveFile = tmpMove

    End Sub

    Public Sub saveConfig()
        Dim configPath As String = getAppPath() & "4d.txt"

        Dim buffer As String = ""

        buffer = buffer & "TargetPath" & vbTab & TargetPath & vbCrLf
        buffer = buffer & "MoveFile" & vbTab & MoveFile & vbCrLf

        ' False overwrites the whole file each time instead of appending.
        Dim tw As New IO.StreamWriter(configPath, False, System.Text.Encoding.GetEncoding("shift_jis"))

        tw.Write(buffer)
        tw.Close()

    End Sub

    Private Function getAppPath() As String
        Dim buf As String
        buf = Application.StartupPath
        ' Needed so the file name joins onto the folder, e.g. "C:\App" becomes "C:\App\4d.txt".
        If buf.EndsWith("\") = False Then
            buf = buf & "\"
        End If

        Return buf

    End Function
End Module
