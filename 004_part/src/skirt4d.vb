''' <summary>
''' Copies or moves files and folders, given as a quoted path list, into a configured destination
''' folder. When registration is enabled, it first lets the user pick one matching file from them to
''' register as a launcher command. doSkirtAction parses the arguments into the shared pathList
''' field, then either copies at once through doCopyAction and copyFile, or fills the list view and
''' shows this form so the copy waits until executeButtonAction runs from the execute button or the
''' Enter key. Selecting a list item fills the tag text boxes that executeButtonAction uses to work
''' out where the chosen file lands. Paths in the destination can be written in a short form: "///"
''' for the configured folder and "@" for the extension folder.
''' </summary>
Public Class skirt4d

#Region "危険な4次元スカート"
    ''' <summary>
    ''' Holds the parsed source paths between doSkirtAction and executeButtonAction, so the deferred
    ''' copy works on the same list the dialog was built from.
    ''' </summary>
    Private pathList As New List(Of String)
    Public Function doSkirtAction(ByVal argString As String) As KeyValuePair(Of String, String)

        pathList.Clear()

        ' Paths are split only on quote-space-quote, so a single quoted path with spaces inside
        ' stays whole; for example `"C:\a b" "D:\c"` splits into `"C:\a b` and `D:\c"`, and the
        ' loop strips the leftover quotes to give C:\a b and D:\c.
        If argString.Contains("""" & " " & """") = True Then
            pathList = Split(argString, """" & " " & """").ToList
            Dim idx As Integer
            For idx = 0 To pathList.Count - 1
                pathList(idx) = pathList(idx).Replace("""", "")
                pathList(idx) = pathList(idx).Trim()
            Next
        Else
            pathList = New List(Of String)
            pathList.Add(argString.Replace("""", "").Trim)
        End If

        Dim targetPath As String = AppConf("PREF/SKIRTPATH")
        Dim isMove As Boolean = False

        If AppConf("PREF/SKIRTMOVEFILE") = "1" Then
            isMove = True
        End If

        If AppConf("PREF/SKIRTREG") = "1" Then
            'ディレクトリを突合しながら移動、対象ファイルはランチャに登録する

            'カンマ区切りでExtentionsに入っており、それらをListにする
            '先頭にピリオドが付いて無ければ付ける
            Dim extentions As String = CStr(AppConf("PREF/SKIRTREGEXT"))
            Dim targetExtentions As New List(Of String)
            ' Each comma-separated entry is trimmed and given a leading period, so "exe, .lnk"
            ' becomes ".exe" and ".lnk".
            For Each ext In extentions.Split(","c)
                Dim current As String = ext
                current = current.Trim
                If current.StartsWith(".") = False Then
                    current = "." & current
                End If
                targetExtentions.Add(current)
            Next
            If targetExtentions.Count = 0 Then Return doCopyAction(pathList, targetPath, isMove)

            'サブディレクトリ配下のファイルを列挙し、マッチした拡張子のファイルをリスト化する
            Dim fileList As New Dictionary(Of String, String)
            ' The dictionary maps each matching file to the source path it was found under; a file
            ' reached from two source paths keeps the first one.
            For Each aPath In pathList
                For Each item In getFileList(aPath, targetExtentions)
                    If fileList.ContainsKey(item.Key) = False Then
                        fileList.Add(item.Key, item.Value)
                    End If
                Next
            Next

            If fileList.Count > 0 Then
                ListView1.FullRowSelect = True
                ListView1.GridLines = True
                ListView1.View = View.Details
                ListView1.HeaderStyle = ColumnHeaderStyle.None
                ListView1.SmallImageList = ImageList1

                Dim c1 As New ColumnHeader
                c1.Text = "ファイル"
                c1.Width = 200

                ListView1.Columns.AddRange(New ColumnHeader() {c1})

                ' Each row shows only the file name; the sub-item tag keeps the full file path and
                ' the item tag keeps its source path, which the selection handler and
                ' executeButtonAction read back.
                For Each item In fileList
                    Dim lvi As New ListViewItem

                    lvi.SubItems(0).Text = IO.Path.GetFileName(item.Key)
                    lvi.SubItems(0).Tag = item.Key
                    lvi.Tag = item.Value

                    Try
                        '同じキーの追加は1度だけ
                        Using ico As Icon = Icon.ExtractAssociatedIcon(item.Key)
                            ImageList1.Images.Add(item.Key, ico.ToBitmap)
                        End Using
                        lvi.ImageKey = item.Key
                    Catch ex As Exception
                        log("アイコンの設定に失敗しました：" & item.Key)
                    End Try

                    ListView1.Items.Add(lvi)
                Next

                ' The option buttons and checkbox are set before the first item is selected,
                ' because the selection handler picks the "@" or "///" prefix from optExtention.
                If AppConf("PREF/USESKIRTPATH") = "1" Then
                    optSkirt.Checked = True
                Else
                    '通常ディレクトリでは無いため、ちぐはぐ感を減らすため！
                    optExtention.Checked = True
                End If
                If AppConf("PREF/SKIRTMOVEFILE") = "1" Then
                    chkMove.Checked = True
                Else
                    chkMove.Checked = False
                End If


                ' Selecting the item raises SelectedIndexChanged, which fills the tag boxes and
                ' txtPath before the form is shown.
                ListView1.Items(0).Selected = True

                Show()
                Me.TopMost = True
                ' An empty pair means no error yet; the copy happens later when the user confirms
                ' the dialog.
                Return New KeyValuePair(Of String, String)("", "")
            Else
                Return doCopyAction(pathList, targetPath, isMove)
            End If


        Else
            'ひたすら移動
            Return doCopyAction(pathList, targetPath, isMove)
        End If

    End Function
    ''' <summary>
    ''' Copies each path in order and returns at the first failure with an error pair, so paths
    ''' copied before it stay copied. On success it ends without a Return and gives back the default
    ''' pair; VB string comparison treats its Nothing key as equal to "", so callers read it as no
    ''' error.
    ''' </summary>
    Private Function doCopyAction(ByVal pathList As List(Of String), ByVal targetPath As String, ByVal MoveFile As Boolean) As KeyValuePair(Of String, String)

        Try
            ' copyFile compares the source folder, which always ends in a backslash, with this
            ' string, so the backslash must be present for the same-folder check to match.
            If targetPath.EndsWith("\") = False Then targetPath &= "\"
            For Each aPath In pathList
                Dim res As CopyResult = copyFile(aPath, targetPath, MoveFile)
                ' Only these four results map to messages; any other value lets the loop continue
                ' with the next path.
                Select Case res
                    Case CopyResult.SAME_SRC_DEST
                        Return New KeyValuePair(Of String, String)("CMD/スカートエラー", "コピー元と同じ場所です")
                    Case CopyResult.DEST_NOT_EXIST
                        Return New KeyValuePair(Of String, String)("CMD/スカートエラー", "コピー先が見つかりません")
                    Case CopyResult.SRC_NOT_EXIST
                        Return New KeyValuePair(Of String, String)("CMD/スカートエラー", "コピー元が見つかりません")
                    Case CopyResult.UNKNOWN_ERROR
                        Return New KeyValuePair(Of String, String)("CMD/スカートエラー", "コピー中にエラーが発生しました")
                End Select
            Next
        Catch ex As Exception
            Return New KeyValuePair(Of String, String)("CMD/スカートエラー", "コピー中にエラーが発生しました")
        End Try

    End Function
    Private Sub executeButtonAction()
        Dim error_msg As KeyValuePair(Of String, String)

        Me.Hide()
        Dim targetPath As String = ""
        Dim use_skirt_folder As Boolean = True
        ' The target here must be the same folder the registration prefixes below refer to: the
        ' extension folder for "@" and the configured folder for "///".
        If optExtention.Checked = True Then
            ' 拡張機能フォルダ
            targetPath = AppPath() & "extention\"
            use_skirt_folder = False
        Else
            ' スカート
            targetPath = AppConf("PREF/SKIRTPATH")
            If targetPath.EndsWith("\") = False Then targetPath &= "\"
        End If


        error_msg = doCopyAction(pathList, targetPath, chkMove.Checked)
        ' A non-empty key marks a copy error, and nothing is registered in that case.
        If error_msg.Key <> "" Then
            log("コピー処理でエラーが発生したため後続のコマンド登録処理は行いません")
            Exit Sub
        End If

        If txtCommand.Text <> "" Then
            Dim d As New ConfigManager.CommandInfo
            ' The copied file's new path is made by replacing its source path's parent folder with
            ' the target. For example, source C:\src\tools and file C:\src\tools\a\b.exe with
            ' target D:\skirt\ give D:\skirt\tools\a\b.exe, which is where copyFile placed the
            ' tools folder.
            Dim shortcut_path As String = IO.Path.GetDirectoryName(txtItemTag.Text)
            If shortcut_path.EndsWith("\") = False Then shortcut_path &= "\"
            shortcut_path = txtSubTag.Text.Replace(shortcut_path, targetPath)


            ' With short paths enabled, the target prefix becomes "///" or "@", so
            ' D:\skirt\tools\a\b.exe is stored as ///tools\a\b.exe.
            If AppConf("PREF/SKIRTREGSHORTCUT") = "1" Then
                If use_skirt_folder = True Then
                    shortcut_path = shortcut_path.Replace(targetPath, "///")
                Else
                    shortcut_path = shortcut_path.Replace(targetPath, "@")
                End If
            End If


            d.Command = txtCommand.Text
            d.ExecutionPath = shortcut_path
            d.DontShow = ""
            d.WorkDirectory = ""
            CommandList.Add(d)
            saveAppConfig()


            ' The autocomplete source is rebuilt from the whole command list so it includes the
            ' new command and leaves out separator entries.
            frmInput.txtCommand.AutoCompleteCustomSource.Clear()
            For Each a As ConfigManager.CommandInfo In CommandList
                If a.Command <> "[区切り線]" Then
                    frmInput.txtCommand.AutoCompleteCustomSource.Add(a.Command)
                End If
            Next

            ' メニューに追加
            AppInitializer.f.addMenuItem(d.Command, d.ExecutionPath)


        End If

    End Sub
    Private Sub cmdExecute_Click(sender As Object, e As EventArgs) Handles cmdExecute.Click
        executeButtonAction()
        Dispose()
    End Sub
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.Dispose()

    End Sub
    ''' <summary>
    ''' Returns a map of matching file to the given path. A file argument maps to itself, and every
    ''' matching file under a folder maps to that folder. Extensions are normalised in place, so the
    ''' caller's list is changed too.
    ''' </summary>
    Private Function getFileList(path As String, extentions As List(Of String)) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)

        For idx = 0 To extentions.Count - 1
            extentions(idx) = extentions(idx).Trim
            If extentions(idx).StartsWith(".") = False Then extentions(idx) = "." & extentions(idx)
        Next

        Try
            If IO.File.Exists(path) Then
                ' パスがファイルの場合
                For Each ext In extentions
                    ' Matching is a case-insensitive suffix test, so ".exe" matches "Tool.EXE".
                    If path.EndsWith(ext, StringComparison.OrdinalIgnoreCase) Then
                        result.Add(path, path)
                        Exit For
                    End If
                Next
            Else
                ' ディレクトリの場合
                ' If listing fails, the catch logs it and returns what was collected, usually
                ' nothing.
                Dim files() As String = IO.Directory.GetFiles(path, "*", IO.SearchOption.AllDirectories)
                For Each aFile In files

                    For Each ext In extentions
                        If aFile.EndsWith(ext, StringComparison.OrdinalIgnoreCase) Then
                            result.Add(aFile, path)
                            Exit For
                        End If
                    Next

                    ' Pumps UI messages between files so a large recursive scan keeps the window
                    ' responsive.
                    Application.DoEvents()
                Next
            End If
        Catch ex As Exception
            log("ディレクトリ内のファイル一覧またはファイル名の取得に失敗しました：" & ex.Message)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Turns an absolute path into the short form by stripping the folder prefix. For example, with
    ''' the configured folder D:\skirt, D:\skirt\tools\a.exe becomes ///tools\a.exe; otherwise the
    ''' extension folder is stripped and "@" is added.
    ''' </summary>
    Private Function ToShortCutPath(path As String, Optional useSkirt As Boolean = True) As String
        Dim res As String = path

        If useSkirt Then
            res = AppConf("PREF/SKIRTPATH")
            If res.EndsWith("\") = False Then res &= "\"
            res = "///" & path.Replace(res, "")
        Else
            res = "@" & path.Replace(AppPath() & "extention\", "")
        End If
        Return res

    End Function

    ''' <summary>
    ''' Reverses the short form: "///" is three characters, so the rest starts at position 4; any
    ''' other path is treated as having a one-character "@" prefix, so it resolves against the
    ''' extension folder.
    ''' </summary>
    Private Function FromShortCutPath(path As String) As String
        Dim res As String = path
        If path.StartsWith("///") Then
            res = AppConf("PREF/SKIRTPATH")
            If res.EndsWith("\") = False Then res &= "\"
            On Error Resume Next
            res &= Mid(path, 4)
        Else
            On Error Resume Next
            res = AppPath() & "extention\" & Mid(path, 2)
        End If
        Return res
    End Function

    ''' <summary>
    ''' destDirectory is expected to end in a backslash, because the same-folder check is an exact
    ''' string comparison with the source's parent folder plus a backslash.
    ''' </summary>
    Private Function copyFile(ByVal src As String, ByVal destDirectory As String, Optional removeOriginal As Boolean = False, Optional makeBackUp As Boolean = False) As CopyResult

        Dim src_path As String = IO.Path.GetDirectoryName(src)
        If src_path.EndsWith("\") = False Then src_path &= "\"

        If src_path = destDirectory Then
            Return CopyResult.SAME_SRC_DEST
        End If

        Dim srcInfo As PathInfo
        srcInfo = getPathInfo(src)
        If srcInfo.Exists = False Then
            Return CopyResult.SRC_NOT_EXIST
        End If

        Dim destInfo As PathInfo
        destInfo = getPathInfo(destDirectory)
        If destInfo.Exists = False Then
            Return CopyResult.DEST_NOT_EXIST
        End If

        Dim dest As String
        ' For a folder source, the destination is the target plus the folder's own name, so the
        ' whole folder is copied under the target.
        dest = addBS(destDirectory, True) & srcInfo.FileName

        If makeBackUp Then

            Dim destChkInfo As PathInfo
            ' With backups on, an existing destination is renamed with a timestamp before the
            ' copy, for example a.txt to a_yyyyMMddHHmmss.txt.
            destChkInfo = getPathInfo(dest, "_" & Format(Now(), "yyyyMMddHHmmss"))
            If destChkInfo.Exists Then
                If destChkInfo.IsFile Then
                    My.Computer.FileSystem.MoveFile(dest, destChkInfo.FullPathWithPostfix, FileIO.UIOption.AllDialogs, FileIO.UICancelOption.DoNothing)
                Else
                    My.Computer.FileSystem.MoveDirectory(dest, destChkInfo.FullPathWithPostfix, FileIO.UIOption.AllDialogs, FileIO.UICancelOption.DoNothing)
                End If
            End If
        End If

        ' The file system calls show the standard progress and error dialogs. With
        ' UICancelOption.DoNothing a user cancel raises no exception, so it still ends in
        ' SUCCEEDED.
        Try
            If srcInfo.IsFile Then
                If removeOriginal Then
                    My.Computer.FileSystem.MoveFile(src, dest, FileIO.UIOption.AllDialogs, FileIO.UICancelOption.DoNothing)
                Else
                    My.Computer.FileSystem.CopyFile(src, dest, FileIO.UIOption.AllDialogs, FileIO.UICancelOption.DoNothing)
                End If
            Else
                If removeOriginal Then
                    My.Computer.FileSystem.MoveDirectory(src, dest, FileIO.UIOption.AllDialogs, FileIO.UICancelOption.DoNothing)
                Else
                    My.Computer.FileSystem.CopyDirectory(src, dest, FileIO.UIOption.AllDialogs, FileIO.UICancelOption.DoNothing)
                End If
            End If

        Catch ex As Exception
            Return CopyResult.UNKNOWN_ERROR
        End Try

        Return CopyResult.SUCCEEDED
    End Function

    ''' <summary>
    ''' Exists stays False and the other fields keep their defaults when the path is neither a file
    ''' nor a folder.
    ''' </summary>
    Private Function getPathInfo(ByVal Path As String, Optional ByVal Postfix As String = "") As PathInfo

        Dim result As New PathInfo
        result.Exists = False

        If IO.File.Exists(Path) Then
            result.Exists = True
            result.IsFile = True
            result.FileName = IO.Path.GetFileName(Path)
            result.FileNameWithoutExtention = IO.Path.GetFileNameWithoutExtension(Path)
            result.Extention = IO.Path.GetExtension(Path)
            result.ParentDirectory = IO.Path.GetDirectoryName(Path)
            ' For a file, the postfix goes before the extension: C:\d\a.txt with "_X" gives
            ' C:\d\a_X.txt.
            result.FullPathWithPostfix = addBS(result.ParentDirectory, True) & result.FileNameWithoutExtention & Postfix & result.Extention
        ElseIf IO.Directory.Exists(Path) Then
            result.Exists = True
            result.IsFile = False
            ' The trailing backslash is removed first so GetFileName returns the folder's own name
            ' rather than an empty string.
            result.FileName = IO.Path.GetFileName(addBS(Path, False))
            result.FileNameWithoutExtention = result.FileName
            result.Extention = ""
            result.ParentDirectory = IO.Path.GetDirectoryName(Path)
            result.FullPathWithPostfix = addBS(Path, False) & Postfix
        End If
        Return result
    End Function
    Private Structure PathInfo
        Dim IsFile As Boolean
        Dim FileName As String
        Dim FileNameWithoutExtention
        Dim Extention As String
        Dim ParentDirectory As String
        Dim FullPathWithPostfix As String
        Dim Exists As Boolean
    End Structure

    ''' <summary>
    ''' Add=True ensures exactly one trailing backslash is appended if missing; Add=False removes
    ''' one, so "C:\a\" becomes "C:\a".
    ''' </summary>
    Private Function addBS(ByVal Path As String, ByVal Add As Boolean) As String
        If Add = True And Path.EndsWith("\") = False Then
            addBS = Path & "\"
        ElseIf Add = False And Path.EndsWith("\") = True Then
            addBS = Mid(Path, 1, Len(Path) - 1)
        Else
            addBS = Path
        End If
    End Function

    Private Sub loadIcon(ByVal path As String)
        ' Only the part before the first "|" is used as the path, but the icon is stored under the
        ' full original string, so later lookups must use that same string.
        Dim real_path As String = Trim(Split(path, "|")(0))
        If real_path.StartsWith("@") Then
            real_path = getFullPath(Mid(real_path, 2), AppPath() & "extention\")
        End If

        Dim folder As Boolean = True
        If IO.Directory.Exists(real_path) = False Then
            folder = False
        End If

        If folder = False Then
            ' A missing path without a drive colon is treated as relative and resolved by
            ' getFullPath.
            If IO.File.Exists(real_path) = False And real_path.Contains(":") = False Then
                real_path = getFullPath(real_path)
            End If

            If IO.File.Exists(real_path) Then
                Try
                    ImageList1.Images.Add(path, Icon.ExtractAssociatedIcon(real_path).ToBitmap)
                Catch ex As Exception
                    log("アイコンの設定に失敗しました：" & real_path)
                End Try
            End If
        Else
            ImageList1.Images.Add(path, AppInitializer.f.FolderIcon)
        End If
    End Sub
    ''' <summary>
    ''' Enter behaves like the execute button and Escape like cancel; both close the form.
    ''' </summary>
    Private Sub txtCommand_KeyDown(sender As Object, e As KeyEventArgs) Handles txtCommand.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                executeButtonAction()
                Dispose()
            Case Keys.Escape
                Dispose()
        End Select
    End Sub
    Private Enum CopyResult
        SUCCEEDED = 0
        SAME_SRC_DEST = 1
        SRC_NOT_EXIST = 2
        DEST_NOT_EXIST = 3
        REMOVE_FAILED = 4
        CANCELED = 8
        UNKNOWN_ERROR = 9
    End Enum
#End Region

    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged
        If ListView1.SelectedItems.Count > 0 Then
            ' The item tag holds the source path and the sub-item tag holds the full file path.
            ' Removing the source path's parent folder leaves the relative path, so C:\src\tools
            ' and C:\src\tools\a\b.exe give ///tools\a\b.exe or @tools\a\b.exe.
            Dim subTag As String = ListView1.SelectedItems(0).SubItems(0).Tag
            txtItemTag.Text = ListView1.SelectedItems(0).Tag
            txtSubTag.Text = ListView1.SelectedItems(0).SubItems(0).Tag
            Dim trimPath = IO.Path.GetDirectoryName(ListView1.SelectedItems(0).Tag)
            subTag = subTag.Replace(trimPath, "")
            If subTag.StartsWith("\") Then subTag = Mid(subTag, 2)
            If optExtention.Checked Then
                subTag = "@" + subTag
            Else
                subTag = "///" + subTag
            End If
            txtPath.Text = subTag
        End If
    End Sub

    ''' <summary>
    ''' Swaps only the prefix of the shown path, dropping the one-character "@" and keeping the
    ''' relative rest.
    ''' </summary>
    Private Sub optSkirt_CheckedChanged(sender As Object, e As EventArgs) Handles optSkirt.CheckedChanged
        If optSkirt.Checked = True Then
            If txtPath.Text.StartsWith("@") = True Then
                txtPath.Text = "///" + Mid(txtPath.Text, 2)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drops the three-character "///" prefix and puts "@" in its place.
    ''' </summary>
    Private Sub optExtention_CheckedChanged(sender As Object, e As EventArgs) Handles optExtention.CheckedChanged
        If optExtention.Checked = True Then
            If txtPath.Text.StartsWith("///") = True Then
                txtPath.Text = "@" + Mid(txtPath.Text, 4)
            End If
        End If
    End Sub
End Class
