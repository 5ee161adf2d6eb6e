' Loads and saves the launcher's settings and the selected model's resources, and answers lookups
' against them. init runs initAppConfig first, because the style setting it reads decides
' SimpleMode. initModelData then uses SimpleMode to choose between the model_simple folder and the
' folder named by PREF/MODEL. initAppConfig fills AppConf and CommandList from the tab-separated
' config.txt, and initModelData fills ModelConf, AreaConf, ModelResponse, Images and MediaList
' from that folder's model.conf and images. getModelData, getCommandInfo and playMedia read this
' shared state, and saveAppConfig writes AppConf, CommandList and ImoutoFont back to config.txt.
Imports WMPLib
Module ConfigManager
    Private Const THIS As String = "ConfigManager."
    ''' <summary>
    ''' Written as PREF/CONFIG_VER on every save; nothing in this module compares it when reading.
    ''' </summary>
    Public Const CONFIG_VER = "2013040401"
    ''' <summary>
    ''' Makes initModelData use the model_simple folder and skip the eyes and balloon images; init
    ''' sets it.
    ''' </summary>
    Public SimpleMode As Boolean = False

    Public CommandList As ArrayList
    Public AppConf As Hashtable
    Public ModelResponse As ArrayList
    Public ModelConf As Hashtable
    Public AreaConf As Hashtable
    Public Images As Hashtable
    ''' <summary>
    ''' One shared player both builds the media objects stored in MediaList and plays them, so
    ''' starting a clip replaces whatever it was playing.
    ''' </summary>
    Private wmp As New WindowsMediaPlayer()
    ''' <summary>
    ''' Keyed by the sixth model.conf column exactly as written, which is the same key playMedia
    ''' receives.
    ''' </summary>
    Public MediaList As New Dictionary(Of String, IWMPMedia)

    ' 位置を保持する変数
    Public frmMainLeft As Integer
    Public frmMainTop As Integer

    ''' <summary>
    ''' Starts as the output form's message box font; initAppConfig replaces it with the saved font,
    ''' or falls back to this same font.
    ''' </summary>
    Public ImoutoFont As Font = frmOutput.txtMessage.Font

    ''' <summary>
    ''' One non-PREF row of config.txt: a name, a program path, a working directory, and a hidden
    ''' flag that is either "Yes" or left Nothing.
    ''' </summary>
    Structure CommandInfo
        Dim Command As String
        Dim ExecutionPath As String
        Dim WorkDirectory As String
        Dim DontShow As String
    End Structure

    ''' <summary>
    ''' One response row of model.conf; DereMin and TsunMax bound the PREF/TSUNDERE values it
    ''' applies to, and a zero in either makes it apply to any value.
    ''' </summary>
    Structure ModelData
        Dim Action As String
        Dim Message As String
        Dim Image As String
        Dim DereMin As Integer
        Dim TsunMax As Integer
        Dim VoiceFile As String
    End Structure

    ''' <summary>
    ''' 全量初期化
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub init(Optional ByVal changeSimpleMode As Boolean = False)
        startOf(THIS & "init")

        ' Captured before the reload so a toggle flips the mode actually in use, not the stored
        ' style.
        Dim bufSimpleMode As Boolean = SimpleMode

        initAppConfig()

        ' With changeSimpleMode the current mode is flipped, e.g. True becomes False, whatever
        ' PREF/STYLE says; otherwise STYLE "1" selects simple mode and anything else, including a
        ' missing key, selects the full model.
        If changeSimpleMode Then
            If bufSimpleMode Then
                SimpleMode = False
            Else
                SimpleMode = True
            End If
        ElseIf AppConf("PREF/STYLE") = "1" Then
            SimpleMode = True
        Else
            SimpleMode = False
        End If

        ' Must come after SimpleMode is decided, because it picks the resource folder from it.
        initModelData()

        endOf(THIS & "init")
    End Sub

    ''' <summary>
    ''' アプリケーション設定初期化
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub initAppConfig()
        startOf(THIS & "initAppConfig")

        ' Both collections are rebuilt, so a reload drops commands and keys that are no longer in
        ' the file.
        CommandList = New ArrayList()
        AppConf = New Hashtable()

        Dim oSR As System.IO.StreamReader
        Try
            ' Read in the system default encoding; if the file cannot be opened, the error is
            ' logged and the process ends.
            oSR = New System.IO.StreamReader(AppPath() & "config.txt", System.Text.Encoding.Default)
        Catch e As Exception
            MessageBox.Show("設定ファイルの読み込みができません。プログラムを終了します", "いもうとランチャー 設定読み込み失敗")
            initLogger(True)
            log("設定ファイル読み込みでエラーが発生しました", "")
            log(e.ToString(), "")
            End
        End Try

        Dim wk As String
        Dim wkArr As String()
        Dim cmd As New CommandInfo
        Dim fontStr As String
        Dim style As FontStyle
        Dim fontSize As Single
        While oSR.Peek() >= 0
            ' Each line is trimmed of surrounding spaces, and blank or tab-less lines are ignored.
            wk = Trim(oSR.ReadLine())

            If InStr(wk, vbTab) > 0 Then
                wkArr = Split(wk, vbTab)

                ' PREF/ lines keep only their second column, and a repeated key keeps its last
                ' value.
                If wkArr(0).StartsWith("PREF/") Then
                    AppConf(wkArr(0)) = wkArr(1)
                Else
                    Dim i As Integer
                    ' Resets every field so a short row does not inherit values from the row
                    ' before; e.g. a two-column row leaves WorkDirectory and DontShow Nothing.
                    cmd = Nothing

                    For i = 0 To UBound(wkArr)
                        Select Case i
                        Case 0
                            cmd.Command = wkArr(0)
                        Case 1
                            cmd.ExecutionPath = wkArr(1)
                        Case 2
                            cmd.WorkDirectory = wkArr(2)
                        Case 3
                            ' Only the exact text "Yes" sets the flag; any other fourth column
                            ' leaves it Nothing.
                            If wkArr(3) = "Yes" Then
                                cmd.DontShow = "Yes"
                            End If
                        End Select
                    Next

                    CommandList.Add(cmd)
                End If
            End If
        End While

        ' 旧バージョンからのアップグレード適用
        If Trim(AppConf("PREF/TSUNDERE")) = "" Then
            AppConf("PREF/TSUNDERE") = "5"
        End If

        If Trim(AppConf("PREF/MODEL")) = "" Then
            AppConf("PREF/MODEL") = "model"
        End If

        If Trim(AppConf("PREF/IME")) = "" Then
            AppConf("PREF/IME") = "2"
        End If

        ' Any failure converting the three font keys or building the font, including when the keys
        ' are missing, falls back to the output form's font. FONTSTYLE passes through Int so that
        ' a stored number becomes the FontStyle flags value.
        Try
            fontStr = AppConf("PREF/FONTNAME")
            style = CInt(Int(AppConf("PREF/FONTSTYLE")))
            fontSize = AppConf("PREF/FONTSIZE")

            ImoutoFont = New Font(fontStr, fontSize, style)
        Catch ex As Exception
            log("フォント情報の復元に失敗しました。デフォルトフォントを採用します", "")
            log(ex.ToString(), "")
            ImoutoFont = frmOutput.txtMessage.Font
        End Try

        If Trim(AppConf("PREF/ANCHOR")) = "" Then
            AppConf("PREF/ANCHOR") = "0"
        End If

        If Trim(AppConf("PREF/STARTBUTTON")) = "" Then
            AppConf("PREF/STARTBUTTON") = "1"
        End If

        If Trim(AppConf("PREF/TOUCH_WIDTH")) = "" Then
            AppConf("PREF/TOUCH_WIDTH") = "250"
        End If

        If Trim(AppConf("PREF/TOUCH_HEIGHT")) = "" Then
            AppConf("PREF/TOUCH_HEIGHT") = "400"
        End If

        If Trim(AppConf("PREF/TOUCH_LEFT")) = "" Then
            AppConf("PREF/TOUCH_LEFT") = "0"
        End If

        If Trim(AppConf("PREF/TOUCH_TOP")) = "" Then
            AppConf("PREF/TOUCH_TOP") = "20"
        End If

        If Trim(AppConf("PREF/TOUCH_ONLAUNCH")) = "" Then
            AppConf("PREF/TOUCH_ONLAUNCH") = "0"
        End If

        If Trim(AppConf("PREF/TOUCH_HIDEWITH")) = "" Then
            AppConf("PREF/TOUCH_HIDEWITH") = "0"
        End If

        If Trim(AppConf("PREF/ALPHASTEP")) = "" Then
            AppConf("PREF/ALPHASTEP") = "0"
        End If

        If Trim(AppConf("PREF/ALPHAMIN")) = "" Then
            AppConf("PREF/ALPHAMIN") = "0"
        End If

        If Trim(AppConf("PREF/SHOWWAIT")) = "" Then
            AppConf("PREF/SHOWWAIT") = "0"
        End If

        If Trim(AppConf("PREF/HIDEKEY")) = "" Then
            ' The hide key defaults to whatever HOTKEY_MOD holds, which may itself be absent.
            AppConf("PREF/HIDEKEY") = AppConf("PREF/HOTKEY_MOD")
        End If

        If Trim(AppConf("PREF/CLICK_BACKGROUND")) = "" Then
            AppConf("PREF/CLICK_BACKGROUND") = "0"
        End If

        If Trim(AppConf("PREF/PLAYSOUND")) = "" Then
            AppConf("PREF/PLAYSOUND") = "0"
        End If

        oSR.Close()

        endOf(THIS & "initAppConfig")
    End Sub

    ''' <summary>
    ''' Rebuilds every model-derived collection from the selected folder; it reads SimpleMode and
    ''' AppConf, so initAppConfig must have run first.
    ''' </summary>
    Public Sub initModelData()
        startOf(THIS & "initModelData")

        ModelResponse = New ArrayList()
        ModelConf = New Hashtable()
        ' Bitmaps from a previous load are disposed before the table is replaced, so their image
        ' resources are released.
        If Images IsNot Nothing Then
            For Each img As Bitmap In Images.Values
                img.Dispose()
            Next
        End If
        Images = New Hashtable()
        MediaList.Clear()
        AreaConf = New Hashtable()
        Dim resPath As String = AppPath()

        If SimpleMode Then
            resPath &= "model_simple\"
        Else
            ' getModelNames returns Nothing when no folder qualifies, and in that case the process
            ' ends just below.
            Dim resNamesArr As String() = ConfigManager.getModelNames()
            Dim f As Boolean = False
            Dim i As Integer

            If resNamesArr Is Nothing Then
                MessageBox.Show("モデルが見つかりません。プログラムを終了します", "いもうとランチャー モデル読み込み失敗")
                initLogger(True)
                log("モデルフォルダが見つかりませんでした", "")
                End
            End If

            For i = 0 To UBound(resNamesArr)
                If resNamesArr(i) = AppConf("PREF/MODEL") Then
                    f = True
                    Exit For
                End If
            Next

            ' An unknown PREF/MODEL falls back to the first qualifying folder and is written back
            ' to AppConf, so the next saveAppConfig stores the substitute.
            If Not f Then
                MessageBox.Show("指定のモデル：" & AppConf("PREF/MODEL") & "が見つかりません。代わりにモデル：" & resNamesArr(0) & "で起動します", "いもうとランチャー 代替モデル起動")
                AppConf("PREF/MODEL") = resNamesArr(0)
            End If

            resPath &= AppConf("PREF/MODEL") & "\"
        End If

        Dim oSR As System.IO.StreamReader
        Try
            oSR = New System.IO.StreamReader(resPath & "model.conf", System.Text.Encoding.Default)
        Catch e As Exception
            MessageBox.Show("モデル情報設定ファイルの読み込みができません。プログラムを終了します", "いもうとランチャー 設定読み込み失敗")
            initLogger(True)
            log("モデル情報設定ファイル読み込みでエラーが発生しました", "")
            log(e.ToString(), "")
            End
        End Try

        Dim wk As String
        Dim wkArr As String()

        While oSR.Peek() >= 0
            wk = Trim(oSR.ReadLine())

            If InStr(wk, vbTab) > 0 Then
                wkArr = Split(wk, vbTab)

                ' CONF/ keys keep their second column, while AREA/ rows keep the whole trimmed
                ' line, so readers of AreaConf split the columns themselves.
                If wkArr(0).StartsWith("CONF/") Then
                    ModelConf(wkArr(0)) = wkArr(1)
                ElseIf wkArr(0).StartsWith("AREA/") Then
                    AreaConf(wkArr(0)) = wk
                Else
                    Dim data As ModelData
                    ' Rows with fewer than five columns get the range 1..9 and no voice, and a row
                    ' of two columns no message. Five columns add the range, and six add the clip
                    ' file. Columns past the sixth are ignored.
                    If wkArr.Length < 5 Then
                        data.Action = wkArr(0)
                        data.Image = wkArr(1)
                        data.Message = If(wkArr.Length > 2, wkArr(2), "")
                        data.DereMin = 1
                        data.TsunMax = 9
                        data.VoiceFile = ""

                        ModelResponse.Add(data)
                    ElseIf wkArr.Length = 5 Then
                        data.Action = wkArr(0)
                        data.Image = wkArr(1)
                        data.Message = wkArr(2)
                        ' DereMin and TsunMax convert implicitly from text, so a non-numeric
                        ' column raises a conversion error here.
                        data.DereMin = wkArr(3)
                        data.TsunMax = wkArr(4)
                        data.VoiceFile = ""

                        ModelResponse.Add(data)
                    Else
                        data.Action = wkArr(0)
                        data.Image = wkArr(1)
                        data.Message = wkArr(2)
                        data.DereMin = wkArr(3)
                        data.TsunMax = wkArr(4)
                        data.VoiceFile = wkArr(5)

                        ModelResponse.Add(data)
                    End If

                    Try
                        ' Every response row loads its image keyed by the trimmed file name; rows
                        ' sharing an image load it again under the same key. Any failure closes
                        ' the file and ends the process.
                        Images(Trim(wkArr(1))) = Util.loadBitmap(resPath & Trim(wkArr(1)))
                    Catch e As Exception
                        oSR.Close()
                        MessageBox.Show("画像ファイル""" & Trim(wkArr(1)) & """が読み込めません。プログラムを終了します", "いもうとランチャー モデル読み込み失敗")
                        initLogger(True)
                        log("ユーザー定義画像読み込みでエラーが発生しました", "")
                        log(e.ToString(), "")
                        End
                    End Try

                    ' Clips are optional. A failed load is only logged, and so is a second row
                    ' naming the same file, whose Add is rejected as a duplicate key; the first
                    ' entry stays.
                    If wkArr.Length <= 5 Then
                        log("音声ファイルの指定がないため読み込みは行いません", "")
                    Else
                        Try
                            MediaList.Add(wkArr(5), wmp.newMedia(resPath & wkArr(5)))
                        Catch e As Exception
                            log("音声ファイル " & wkArr(5) & " の読み込みに失敗しました", "")
                        End Try

                    End If
                End If
            End If
        End While

        ' A model without CONF/APPNAME gets the launcher's default title.
        If Trim(ModelConf("CONF/APPNAME")) = "" Then
            ModelConf("CONF/APPNAME") = "いもうとランチャー"
        End If

        oSR.Close()

        Try
            ' main.png is required in both modes, but the eyes and balloon images are loaded only
            ' outside simple mode.
            Images("main.png") = Util.loadBitmap(resPath & "main.png")
            If Not SimpleMode Then
                Images("eyes_closed.png") = Util.loadBitmap(resPath & "eyes_closed.png")
                ' The .png balloon is preferred and the .gif is used otherwise, but both are
                ' stored under the .png key so callers need only one name.
                If System.IO.File.Exists(resPath & "balloon_user.png") Then
                    Images("balloon_user.png") = Util.loadBitmap(resPath & "balloon_user.png")
                Else
                    Images("balloon_user.png") = Util.loadBitmap(resPath & "balloon_user.gif")
                End If
                If System.IO.File.Exists(resPath & "balloon_model.png") Then
                    Images("balloon_model.png") = Util.loadBitmap(resPath & "balloon_model.png")
                Else
                    Images("balloon_model.png") = Util.loadBitmap(resPath & "balloon_model.gif")
                End If
            End If
        Catch e As Exception
            MessageBox.Show("画像ファイル""main.png"", ""eyes_closed.png"", ""balloon_user.png"", ""balloon_model.png""は必須ですが読み込めません。プログラムを終了します", "いもうとランチャー モデル読み込み失敗")
            initLogger(True)
            log("固定画像読み込みでエラーが発生しました", "")
            log(e.ToString(), "")
            End
        End Try

        endOf(THIS & "initModelData")
    End Sub

    ''' <summary>
    ''' Picks a response for an action: it gathers every row with that action, narrows them by
    ''' tsundere level when there are several, chooses one through getRandom and fills in its
    ''' placeholders.
    ''' </summary>
    Public Function getModelData(ByVal key As String, Optional ByVal cmd As String = "", Optional ByVal cmdArg As String = "") As ModelData
        startOf(THIS & "getModelData")

        Dim ret As ModelData
        Dim work As New ArrayList
        Dim workTsun As New ArrayList
        Dim data As ModelData
        Dim dataTsun As ModelData

        For Each data In ModelResponse
            If data.Action = key Then
                work.Add(data)
            End If
        Next

        ' ツンデレ度によるモデル取得
        If work.Count > 1 Then
            For Each dataTsun In work
                If (dataTsun.DereMin <= AppConf("PREF/TSUNDERE") And _
                   AppConf("PREF/TSUNDERE") <= dataTsun.TsunMax) Or dataTsun.DereMin = 0 Or dataTsun.TsunMax = 0 Then
                    workTsun.Add(dataTsun)
                End If
            Next
        End If

        If workTsun.Count > 0 Then work = workTsun

        If work.Count() = 0 Then
            ret = Nothing
        ElseIf work.Count() = 1 Then
            ret = work(0)
        Else
            ret = work(getRandom(work.Count()))
        End If

        ' The command and argument are substituted before the line-break marker, so a "[改行]"
        ' inside either of them also becomes a line break.
        ret.Message = Replace(ret.Message, "[呼び名]", CStr(ModelConf("CONF/YOBINA")))
        ret.Message = Replace(ret.Message, "[コマンド]", cmd)
        ret.Message = Replace(ret.Message, "[引数]", cmdArg)
        ret.Message = Replace(ret.Message, "[改行]", vbCrLf)

        getModelData = ret

        endOf(THIS & "getModelData")
    End Function

    ''' <summary>
    ''' Returns the first CommandList entry whose name equals cmd; with no match the result is the
    ''' empty structure, whose Command is Nothing.
    ''' </summary>
    Public Function getCommandInfo(ByVal cmd As String) As ConfigManager.CommandInfo
        startOf(THIS & "getCommandInfo")

        For Each ch As CommandInfo In CommandList
            If ch.Command = cmd Then
                getCommandInfo = ch
                Exit Function
            End If
        Next

        getCommandInfo = Nothing

        endOf(THIS & "getCommandInfo")
    End Function

    ''' <summary>
    ''' Rebuilds config.txt from scratch: a fixed list of PREF keys in a fixed order, then one line
    ''' per command. Any PREF key read from the file but not listed here is dropped on save.
    ''' </summary>
    Public Sub saveAppConfig()
        Dim wk As String = ""

        Dim ch As CommandInfo

        wk &= "PREF/CONFIG_VER" & vbTab & CONFIG_VER & vbCrLf
        wk &= "PREF/HIDDEN_MODE" & vbTab & AppConf("PREF/HIDDEN_MODE") & vbCrLf
        wk &= "PREF/HIDDEN_DELAY" & vbTab & AppConf("PREF/HIDDEN_DELAY") & vbCrLf
        wk &= "PREF/DCLICK_ACTION" & vbTab & AppConf("PREF/DCLICK_ACTION") & vbCrLf
        wk &= "PREF/ESCAPE_ACTION" & vbTab & AppConf("PREF/ESCAPE_ACTION") & vbCrLf
        wk &= "PREF/HOTKEY_MOD" & vbTab & AppConf("PREF/HOTKEY_MOD") & vbCrLf
        wk &= "PREF/HOTKEY_VALUE" & vbTab & AppConf("PREF/HOTKEY_VALUE") & vbCrLf
        wk &= "PREF/TOGGLE" & vbTab & AppConf("PREF/TOGGLE") & vbCrLf
        wk &= "PREF/DEBUG_MODE" & vbTab & AppConf("PREF/DEBUG_MODE") & vbCrLf
        wk &= "PREF/NEWIE" & vbTab & AppConf("PREF/NEWIE") & vbCrLf
        wk &= "PREF/STYLE" & vbTab & AppConf("PREF/STYLE") & vbCrLf
        wk &= "PREF/MODEL" & vbTab & AppConf("PREF/MODEL") & vbCrLf
        wk &= "PREF/TOP" & vbTab & AppConf("PREF/TOP") & vbCrLf
        wk &= "PREF/LEFT" & vbTab & AppConf("PREF/LEFT") & vbCrLf
        wk &= "PREF/ANCHOR" & vbTab & AppConf("PREF/ANCHOR") & vbCrLf
        wk &= "PREF/GOOGLE_URL" & vbTab & AppConf("PREF/GOOGLE_URL") & vbCrLf
        wk &= "PREF/GOOGLE_ENCODING" & vbTab & AppConf("PREF/GOOGLE_ENCODING") & vbCrLf
        wk &= "PREF/TSUNDERE" & vbTab & AppConf("PREF/TSUNDERE") & vbCrLf
        wk &= "PREF/IME" & vbTab & AppConf("PREF/IME") & vbCrLf
        ' Font values come from ImoutoFont, not AppConf. The style is written as its numeric
        ' value, and the size goes through Str, whose leading space for positive numbers Trim
        ' removes, e.g. " 9" becomes "9".
        wk &= "PREF/FONTNAME" & vbTab & ImoutoFont.Name & vbCrLf
        wk &= "PREF/FONTSTYLE" & vbTab & ImoutoFont.Style & vbCrLf
        wk &= "PREF/FONTSIZE" & vbTab & Trim(Str(ImoutoFont.Size)) & vbCrLf
        wk &= "PREF/FONTANTIALIAS" & vbTab & AppConf("PREF/FONTANTIALIAS") & vbCrLf
        wk &= "PREF/STARTBUTTON" & vbTab & AppConf("PREF/STARTBUTTON") & vbCrLf
        wk &= "PREF/TOUCH_WIDTH" & vbTab & AppConf("PREF/TOUCH_WIDTH") & vbCrLf
        wk &= "PREF/TOUCH_HEIGHT" & vbTab & AppConf("PREF/TOUCH_HEIGHT") & vbCrLf
        wk &= "PREF/TOUCH_LEFT" & vbTab & AppConf("PREF/TOUCH_LEFT") & vbCrLf
        wk &= "PREF/TOUCH_TOP" & vbTab & AppConf("PREF/TOUCH_TOP") & vbCrLf
        wk &= "PREF/TOUCH_ONLAUNCH" & vbTab & AppConf("PREF/TOUCH_ONLAUNCH") & vbCrLf
        wk &= "PREF/TOUCH_HIDEWITH" & vbTab & AppConf("PREF/TOUCH_HIDEWITH") & vbCrLf
        wk &= "PREF/ALPHASTEP" & vbTab & AppConf("PREF/ALPHASTEP") & vbCrLf
        wk &= "PREF/ALPHAMIN" & vbTab & AppConf("PREF/ALPHAMIN") & vbCrLf
        wk &= "PREF/HIDEKEY" & vbTab & AppConf("PREF/HIDEKEY") & vbCrLf
        wk &= "PREF/SHOWWAIT" & vbTab & AppConf("PREF/SHOWWAIT") & vbCrLf
        wk &= "PREF/CLICK_BACKGROUND" & vbTab & AppConf("PREF/CLICK_BACKGROUND") & vbCrLf
        wk &= "PREF/PLAYSOUND" & vbTab & AppConf("PREF/PLAYSOUND") & vbCrLf

        For Each ch In CommandList
            ' A command whose DontShow is Nothing writes an empty fourth column, which reads back
            ' as not hidden.
            wk &= ch.Command & vbTab & ch.ExecutionPath & vbTab & ch.WorkDirectory & vbTab & ch.DontShow & vbCrLf
        Next

        ' Overwrites the whole file, encoded as Shift_JIS.
        Dim oSW As New System.IO.StreamWriter(AppPath() & "config.txt", False, System.Text.Encoding.GetEncoding("shift_jis"))
        oSW.Write(wk)
        oSW.Close()
    End Sub

    ''' <summary>
    ''' Lists the top-level folders of the application path that hold both main.png and model.conf,
    ''' skipping model_simple, in the order GetDirectories returns them. The array is allocated only
    ''' on the first match, so the result is Nothing when none qualify.
    ''' </summary>
    Public Function getModelNames() As String()
        Dim sDirs As String()
        Dim i As Integer
        Dim model As String()
        Dim c As Integer

        sDirs = System.IO.Directory.GetDirectories(AppPath(), "*", System.IO.SearchOption.TopDirectoryOnly)

        c = 0
        For i = 0 To UBound(sDirs)
            ' Dir returns an empty string for a missing file, so each test checks that the file
            ' exists.
            If Not (Dir(sDirs(i) & "\main.png") = "") And Not (Dir(sDirs(i) & "\model.conf") = "") AndAlso System.IO.Path.GetFileName(sDirs(i)) <> "model_simple" Then
                ReDim Preserve model(c)
                model(c) = System.IO.Path.GetFileName(sDirs(i))
                c = c + 1
            End If
        Next

        getModelNames = model
    End Function

    ''' <summary>
    ''' Reads CONF/APPNAME straight from the model.conf of PREF/MODEL, independent of ModelConf and
    ''' SimpleMode. The last such line wins, and the launcher's default name is kept when there is
    ''' none.
    ''' </summary>
    Public Function getAppName() As String
        startOf(THIS & "getAppName")

        Dim configName As String = AppPath() & AppConf("PREF/MODEL") & "\model.conf"
        Dim appName As String = "いもうとランチャー"

        Dim oSR As System.IO.StreamReader

        Try
            oSR = New System.IO.StreamReader(configName, System.Text.Encoding.Default)
        Catch e As Exception
            MessageBox.Show("モデル情報設定ファイルの読み込みができません。プログラムを終了します", "いもうとランチャー 設定読み込み失敗")
            initLogger(True)
            log("モデル情報設定ファイル読み込みでエラーが発生しました", "")
            log(e.ToString(), "")
            End
        End Try

        Dim wk As String
        Dim wkArr As String()

        While oSR.Peek() >= 0
            wk = Trim(oSR.ReadLine())

            If InStr(wk, vbTab) > 0 Then
                wkArr = Split(wk, vbTab)

                If wkArr(0) = "CONF/APPNAME" Then
                    appName = wkArr(1)
                End If
            End If
        End While

        oSR.Close()

        getAppName = appName

        endOf(THIS & "getAppName")
    End Function

    ''' <summary>
    ''' Plays the clip loaded under key only when PREF/PLAYSOUND is "1" and the key ends in .mp3 in
    ''' any letter case.
    ''' </summary>
    Public Sub playMedia(ByVal key As String)
        If Not AppConf("PREF/PLAYSOUND") = "1" Then
            log("音声再生がオフのため再生を行いません", "")
            Return
        End If

        If Not UCase(key).EndsWith(".MP3") Then
            log("キー " & key & " に相当するメディアがMP3形式でないため再生を行いません", "")
            Return
        End If

        Try
            log("キー " & key & " に相当するメディアを再生します", "")

            ' A key missing from MediaList, for example a clip that failed to load, throws here
            ' and is only logged.
            wmp.currentMedia = MediaList(key)
            wmp.controls.play()
        Catch e As Exception
            log("キー " & key & " に相当するメディアの取得または再生に失敗しました：" & e.Message, "")
        End Try
    End Sub

End Module
