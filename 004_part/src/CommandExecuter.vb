''' <summary>
''' Interprets one line of launcher input and returns the ConfigManager.ModelData the caller should
''' show or act on. The text is split at its first "|" into a command and arguments, and the command
''' is looked up with ConfigManager.getCommandInfo. An unregistered command is handled as a search
''' term (leading "?"), a URL, configured conversation data, or a program to start. A registered
''' command either maps to a built-in "$TTPC_" action or is started through the shell with the
''' user's arguments inserted into its stored path. Every outcome, failures included, ends as a
''' ModelData picked from configuration by an action key.
''' </summary>
Module CommandExecuter
    ''' <summary>
    ''' Prefix for the names passed to startOf and endOf, which bracket execute in the log.
    ''' </summary>
    Private Const THIS = "CommandExecuter."
    ''' <summary>
    ''' コマンド実行メソッド
    ''' </summary>
    ''' <param name="inputcmd">入力コマンド</param>
    ''' <returns>メッセージ</returns>
    Public Function execute(ByVal inputcmd As String) As ConfigManager.ModelData
        startOf(THIS & "execute")

        Dim cmdinfo As ConfigManager.CommandInfo

        Dim cmd As String = ""
        Dim args As String = ""

        ' Only the first "|" splits the input, so "a|b|c" gives the command "a" and the arguments
        ' "b|c". Without a "|", the arguments stay "".
        If InStr(inputcmd, "|") > 0 Then
            Dim delem As Integer = InStr(inputcmd, "|")
            cmd = Left(inputcmd, delem - 1)
            args = Mid(inputcmd, delem + 1)
            log("コマンドと引数を分割しました（コマンド：" & cmd & "/引数：" & args & "）")
        Else
            cmd = inputcmd
            log("引数はありません")
        End If


        log("コマンドの登録有無を確認します")
        cmdinfo = ConfigManager.getCommandInfo(cmd)

        Dim result As ConfigManager.ModelData

        ' A Command of Nothing on the looked-up entry means the text is not a registered command.
        If IsNothing(cmdinfo.Command) = True Then
            '非登録コマンドの場合
            log("登録はありません。解釈処理を開始します")

            ' Both the half-width and full-width question marks count. Mid(cmd, 2) drops the mark,
            ' so "?weather" searches for the URL-encoded "weather". Text after a "|" went to args
            ' and is not part of the search.
            If Left(cmd, 1) = "?" Or Left(cmd, 1) = "？" Then
                'Googleマーク
                log("Google検索対象として処理します")
                ' With PREF/NEWIE set to "1", a visible Internet Explorer window is created by
                ' late-bound COM. Any other value passes the URL to Process.Start, which opens it
                ' through the shell.
                If ConfigManager.AppConf.Item("PREF/NEWIE") = "1" Then
                    log("IEウィンドウを新たに生成します")
                    Dim ieObj = CreateObject("InternetExplorer.Application")
                    ieObj.Visible = True
                    ieObj.Navigate2(Trim(ConfigManager.AppConf.Item("PREF/GOOGLE_URL")) & System.Web.HttpUtility.UrlEncode(Mid(cmd, 2)))
                Else
                    log("Shellで直接実行します")
                    Process.Start(Trim(ConfigManager.AppConf.Item("PREF/GOOGLE_URL")) & System.Web.HttpUtility.UrlEncode(Mid(cmd, 2)))
                End If

                log("Google検索実行時の返却UI設定を取得します")
                result = ConfigManager.getModelData("CMD/SEARCH", Mid(cmd, 2))

            ElseIf Left(cmd, 7) = "http://" Or Left(cmd, 8) = "https://" Then
                'URL
                log("URLとして処理します")
                ' The scheme check is case-sensitive, and the whole command is opened without
                ' encoding.
                If ConfigManager.AppConf.Item("PREF/NEWIE") = "1" Then
                    log("IEウィンドウを新たに生成します")
                    Dim ieObj = CreateObject("InternetExplorer.Application")
                    ieObj.Visible = True
                    ieObj.Navigate2(cmd)
                Else
                    log("Shellで直接実行します")
                    Process.Start(cmd)
                End If

                log("URLオープン時の返却UI設定を取得します")
                result = ConfigManager.getModelData("CMD/URL", cmd)

            Else
                Dim resultd As ConfigManager.ModelData
                log("会話データの登録有無を確認します")
                resultd = ConfigManager.getModelData(cmd)
                ' Conversation data counts as defined only when its Message is not empty.
                If resultd.Message <> "" Then

                    '会話データが定義されているものとして処理する
                    log("登録がありました。会話として処理します")
                    result = resultd

                Else

                    '未定義の場合、入力値をそのままShellで実行する
                    log("登録がありませんでした。入力値をそのままShellで実行します")
                    ' A leading "@" is replaced by the extention folder under AppPath(). For
                    ' example, "@tool.exe" becomes AppPath() & "extention\tool.exe".
                    If Left(cmd, 1) = "@" Then
                        log("@マークをextentionに展開します：" & AppPath() & "extention\")
                        cmd = AppPath() & "extention\" & Mid(cmd, 2)
                    End If
                    Try
                        ' If the start fails, the exception message is passed as the value for the
                        ' "CMD/エラー" response, so the caller gets a reply instead of an exception.
                        Process.Start(cmd, args)
                        log("実行しました。コマンド実行時のメッセージを返却します")
                        result = ConfigManager.getModelData("CMD/コマンド実行", cmd)
                    Catch ex As Exception
                        result = ConfigManager.getModelData("CMD/エラー", ex.Message)
                        log("実行しましたがエラーになりました。その旨返却します")
                    End Try

                End If

            End If


        Else
            '登録済みコマンドの場合
            Select Case cmdinfo.ExecutionPath

                ' These tokens match only when the stored execution path equals them exactly. Any
                ' other path is started as a program under Case Else.
                Case "$TTPC_EXIT"
                    log("いもうとランチャー終了コマンドとして処理します")
                    result = ConfigManager.getModelData("CMD/終了", cmd)

                Case "$TTPC_HIDE"
                    log("いもうとランチャー非表示コマンドとして処理します")
                    ' Hide and display-change read no configuration. They return a ModelData with
                    ' only Action set, and the caller acts on that key.
                    Dim rd As New ConfigManager.ModelData
                    With rd
                        .Action = "CMD/非表示"
                    End With
                    result = rd

                Case "$TTPC_EDIT"
                    log("いもうとランチャー設定画面表示コマンドとして処理します")
                    result = ConfigManager.getModelData("CMD/設定", cmd)

                Case "$TTPC_MODEL"
                    log("いもうとランチャーモデル編集コマンドとして処理します")
                    result = ConfigManager.getModelData("CMD/モデル", cmd)
                    ' An empty Action means no response is configured. Fixed defaults are filled
                    ' in so the caller still gets a displayable reply that names the missing key.
                    If result.Action = "" Then
                        result.Action = "CMD/モデル"
                        result.DereMin = "1"
                        result.TsunMax = "9"
                        result.Image = "main.png"
                        result.Message = "「CMD/モデル」に対応する応答メッセージが未登録です"
                    End If

                Case "$TTPC_CHANGE"
                    log("表示切替コマンドとして処理します")
                    Dim rd As New ConfigManager.ModelData
                    With rd
                        .Action = "CMD/表示変更"
                    End With
                    result = rd

                Case "$TTPC_TOUCH"
                    log("タッチメニューコマンドとして処理します")
                    result = ConfigManager.getModelData("CMD/タッチメニュー", cmd)
                    ' This is the same fallback as for the model command, keyed to the touch menu.
                    If result.Action = "" Then
                        result.Action = "CMD/タッチメニュー"
                        result.DereMin = "1"
                        result.TsunMax = "9"
                        result.Image = "main.png"
                        result.Message = "「CMD/タッチメニュー」に対応する応答メッセージが未登録です"
                    End If

                Case Else
                    'その他、実行コマンドがセットされているものとして処理する
                    log("登録コマンドとして処理します")

                    Dim psi As New ProcessStartInfo()

                    With psi

                        ' Shell execution lets the stored path be a document or URL as well as an
                        ' executable.
                        .UseShellExecute = True
                        .WorkingDirectory = cmdinfo.WorkDirectory
                        log("作業ディレクトリ：" & .WorkingDirectory)


                        ' The stored path may carry its own arguments after its first "|".
                        ' Otherwise Arguments keeps its default.
                        If InStr(cmdinfo.ExecutionPath, "|") > 0 Then
                            Dim delem As Integer = InStr(cmdinfo.ExecutionPath, "|")
                            .FileName = Left(cmdinfo.ExecutionPath, delem - 1)
                            .Arguments = Mid(cmdinfo.ExecutionPath, delem + 1)
                            log("パスに引数が含まれていたため分割しました（実行パス：" & .FileName & "/引数：" & .Arguments & "）")

                        Else
                            .FileName = cmdinfo.ExecutionPath
                            log("実行パス：" & .FileName)
                        End If

                        If Left(.FileName, 1) = "@" Then
                            log("@マークをextentionに展開します：" & AppPath() & "extention\")
                            .FileName = AppPath() & "extention\" & Mid(.FileName, 2)
                        End If


                        ' "<EXECARG>" takes the user's arguments as typed and "<EXECARG_ESC>" takes
                        ' them URL-encoded. For example, the path "notepad.exe|<EXECARG>" with the
                        ' input "memo|a.txt" gives the arguments "a.txt". Without a placeholder,
                        ' the user's arguments go at the end after one space.
                        If args <> "" Then
                            If InStr(.Arguments, "<EXECARG>") > 0 Or InStr(.Arguments, "<EXECARG_ESC>") > 0 Then

                                ' A start position of 1 keeps the whole string, and every
                                ' occurrence of each placeholder is replaced. When both
                                ' placeholders appear, each gets its own form of the same input.
                                .Arguments = Replace(.Arguments, "<EXECARG>", args, 1)
                                .Arguments = Replace(.Arguments, "<EXECARG_ESC>", System.Web.HttpUtility.UrlEncode(args), 1)
                                log("フォームで引数があったため指定位置に追加しました：" & .Arguments)

                            Else

                                ' When the stored path had no arguments, the result begins with a
                                ' space, as in " a.txt".
                                .Arguments &= " " & args
                                log("フォームで引数があったため末尾に追加しました：" & .Arguments)

                            End If

                        Else

                            ' With no user arguments, each placeholder is removed so
                            ' it is not passed on as literal text.
                            .Arguments = Replace(.Arguments, "<EXECARG>", "", 1)
                            .Arguments = Replace(.Arguments, "<EXECARG_ESC>", "", 1)

                        End If

                        Try
                            log("Shellで実行します")
                            Process.Start(psi)
                            log("実行しました。登録コマンドに応じたカスタムメッセージを取得します")
                            ' The custom reply is looked up under "CMD/" plus the typed command
                            ' name, not the resolved file name, and receives the final argument
                            ' string.
                            Dim rd As ConfigManager.ModelData = ConfigManager.getModelData("CMD/" & cmd, cmd, .Arguments)

                            ' A custom reply is used only when both its Message and its Image are
                            ' non-empty. Otherwise the generic command-run reply is used.
                            If rd.Message <> "" And rd.Image <> "" Then

                                log("カスタムメッセージが見つかりましたので返却します")
                                result = rd

                            Else

                                log("カスタムメッセージが見つかりませんでした。コマンド実行汎用メッセージを取得して返却します")
                                result = ConfigManager.getModelData("CMD/コマンド実行", cmd)
                            End If

                        Catch ex As Exception
                            log("登録コマンドとして実行しましたがエラーが発生しました。その旨返却します")
                            ' A failed start skips the custom lookup entirely.
                            result = ConfigManager.getModelData("CMD/エラー", ex.Message)
                        End Try

                    End With

            End Select

        End If

        endOf(THIS & "execute")

        ' Every branch above assigns result before this point.
        Return result
    End Function


End Module
