''' <summary>
''' ログ出力とパス・乱数などの共通処理
''' </summary>
Module Util
    Private Const LOG_FILE As String = "debug.log"
    ''' <summary>
    ''' Logging is off until initLogger(True) is called, so log writes nothing before then.
    ''' </summary>
    Private logEnabled As Boolean = False
    Private rnd As New Random()

    ''' <summary>トレースログの出力を切り替える</summary>
    Public Sub initLogger(ByVal enabled As Boolean)
        logEnabled = enabled
    End Sub

    Public Sub log(ByVal message As String, Optional ByVal source As String = "")
        If Not logEnabled Then Return
        ' Each line is a millisecond timestamp, a tab and the message; a non-empty source is added
        ' after another tab in parentheses.
        Dim line As String = Format(Now, "yyyy/MM/dd HH:mm:ss.fff") & vbTab & message
        If source <> "" Then line &= vbTab & "(" & source & ")"
        Try
            ' The file is reopened and appended to on every call, in the system default encoding,
            ' beside the executable.
            IO.File.AppendAllText(AppPath() & LOG_FILE, line & vbCrLf, System.Text.Encoding.Default)
        Catch ex As Exception
            ' ログが書けなくても本処理は止めない
        End Try
    End Sub

    Public Sub startOf(ByVal name As String)
        log("開始：" & name)
    End Sub

    Public Sub endOf(ByVal name As String)
        log("終了：" & name)
    End Sub

    ''' <summary>実行ファイルのあるフォルダ（末尾に\）</summary>
    Public Function AppPath() As String
        Dim buf As String = Application.StartupPath
        ' The trailing backslash lets callers join a file name straight on, as log does with
        ' LOG_FILE.
        If Not buf.EndsWith("\") Then buf &= "\"
        Return buf
    End Function

    ''' <summary>
    ''' 画像ファイルを読み込む。Mono の Bitmap はファイルを自分で開くため \ 区切りのパスを解けず、
    ''' 中身を IO.File で読んでから渡す
    ''' </summary>
    Public Function loadBitmap(ByVal path As String) As Bitmap
        Return New Bitmap(New IO.MemoryStream(IO.File.ReadAllBytes(path)))
    End Function

    ''' <summary>0 から n-1 までの乱数</summary>
    Public Function getRandom(ByVal n As Integer) As Integer
        ' Random.Next(n) gives 0 to n-1, so getRandom(3) gives 0, 1 or 2; n = 0 gives 0 and a
        ' negative n throws.
        Return rnd.Next(n)
    End Function

    Public Function boolToStr(ByVal b As Boolean) As String
        If b Then Return "1"
        Return "0"
    End Function

    ''' <summary>
    ''' フォルダの指定があればその中のパス、なければ PATH の各フォルダから見つかったファイル、
    ''' どちらでもなければ渡されたパスのまま
    ''' </summary>
    Public Function getFullPath(ByVal path As String, Optional ByVal folder As String = "") As String
        ' The folder is joined with no separator, so it must already end with one, as AppPath()
        ' does.
        If folder <> "" Then Return folder & path
        ' PATH folders are tried in order and the first one holding the file wins; empty entries
        ' are skipped.
        For Each dir As String In Environment.GetEnvironmentVariable("PATH").Split(IO.Path.PathSeparator)
            If dir <> "" AndAlso IO.File.Exists(IO.Path.Combine(dir, path)) Then
                Return IO.Path.Combine(dir, path)
            End If
        Next
        Return path
    End Function

    ''' <summary>ウィンドウメッセージを処理しながら待つ</summary>
    Public Sub wait(ByVal seconds As Integer)
        Dim limit As Date = Now.AddSeconds(seconds)
        ' This polls every 10 ms and pumps messages, so the windows keep responding; a seconds
        ' value of 0 or less returns at once.
        Do While Now < limit
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub
End Module
