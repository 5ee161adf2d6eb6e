''' <summary>
''' Loads the launcher's settings and the current model's data from tab-separated text files into
''' shared module-level tables, and writes the settings back. init runs initAppConfig first, then
''' decides SimpleMode, then runs initModelData, which reads SimpleMode to choose which fixed images
''' to load. getModelData and getCommandInfo are lookups over the lists filled by these loaders, so
''' they need init to have run first. Failing to read either config file or the required images
''' shows a message, logs the exception and ends the program.
''' </summary>
Module ConfigManager
	Private Const THIS As String = "ConfigManager."
	Public Const CONFIG_VER As String = "2012122001"
	''' <summary>
	''' One CommandInfo per config.txt line whose first field does not start with "PREF/", kept in
	''' file order.
	''' </summary>
	Public CommandList As ArrayList
	''' <summary>
	''' PREF/ keys from config.txt mapped to their second field as text.
	''' </summary>
	Public AppConf As Hashtable
	Public ModelResponse As ArrayList
	''' <summary>
	''' CONF/ keys from model.conf, such as the CONF/YOBINA name used by getModelData.
	''' </summary>
	Public ModelConf As Hashtable
	Public AreaConf As ArrayList
	''' <summary>
	''' Bitmaps keyed by file name, rebuilt on every initModelData call.
	''' </summary>
	Public Images As Hashtable
	''' <summary>
	''' MP3 file name mapped to its full path; the audio is not loaded here.
	''' </summary>
	Public Voices As Hashtable
	''' <summary>
	''' Starts False, so the first toggle from init turns simple mode on.
	''' </summary>
	Public SimpleMode As Boolean = False
	
	' 設定を読み込み
	Public Sub init(Optional ByVal changeSimpleMode As Boolean = False)
		' With changeSimpleMode the current mode is flipped and PREF/STYLE is ignored; otherwise
		' PREF/STYLE "1" selects simple mode.
		Call Util.startOf(THIS & "init")
		' 初期読み込み時に簡略モードかどうか(起動時はAppConfが定義されてない)
		Dim isPrevSimpleMode As Boolean = SimpleMode
		' コンフィグから設定を読み込み
		Call initAppConfig
		If changeSimpleMode Then
			' 簡略モードが切り替わる場合
			If isPrevSimpleMode = True Then
				' 簡略モードを無効に
				SimpleMode = False
			Else
				' 簡略モードに切り替え
				SimpleMode = True
			End If
		Else
			' 簡略モードが切り替わらない場合
			If AppConf("PREF/STYLE") = "1" Then
				SimpleMode = True
			Else
				SimpleMode = False
			End If
		End If
		' Must come after SimpleMode is set, because initModelData reads it to decide which images
		' are required.
		Call initModelData
		Call Util.endOf(THIS & "init")
	End Sub
	
	' App設定を初期化
	Public Sub initAppConfig()
		Call Util.startOf(THIS & "initAppConfig")
		' Both tables are replaced, not cleared, so a reload drops entries that were removed from
		' the file.
		CommandList = new ArrayList
		AppConf = new Hashtable
		' アプリケーション情報コンフィグを読み込み
		Dim sr As System.IO.StreamReader
		Try
			sr = new System.IO.StreamReader(Util.AppPath() & "config.txt", System.Text.Encoding.Default)
		Catch ex As Exception
			Call System.Windows.Forms.MessageBox.Show("設定ファイルの読み込みができません。プログラムを終了します", "いもうとメーカー 設定読み込み失敗")
			Call Util.initLogger(true)
			Call Util.log("設定ファイル読み込みでエラーが発生しました", "")
			Call Util.log(ex.ToString(), "")
			End
		End Try
		Dim line As String
		Dim data As String()
		Dim ci As CommandInfo
		While sr.Peek() >= 0
			line = Trim(sr.ReadLine())
			' Lines without a tab, including blank lines, are skipped, which guarantees data has
			' at least two fields below.
			If InStr(line, vbTab) > 0 Then
				data = Split(line, vbTab)
				If data(0).StartsWith("PREF/") Then
					' Only the second field is kept; a repeated key keeps the value from its last
					' line.
					AppConf(data(0)) = data(1)
				Else
					' コマンドデータの保存
					ci = New CommandInfo()
					' Fields past the third are ignored; missing ones stay Nothing, so
					' "cmd<TAB>path" gives a command with no work directory.
					For i As Integer = 0 To UBound(data)
						If i = 0 Then
							ci.Command = data(0)
						ElseIf i = 1 Then
							ci.ExecutionPath = data(1)
						ElseIf i = 2 Then
							ci.WorkDirectory = data(2)
						End If
					Next
					CommandList.Add(ci)
				End If
			End If
		End While
		sr.Close()
		Call Util.endOf(THIS & "initAppConfig")
	End Sub
	
	' モデルから設定を初期化
	Public Sub initModelData()
		Call Util.startOf(THIS & "initModelData")
		ModelResponse = New ArrayList
		ModelConf = New Hashtable
		' Old bitmaps are disposed before the table is replaced, releasing their image files on
		' reload.
		If Images IsNot Nothing Then
			For Each img As System.Drawing.Bitmap In Images.Values
				img.Dispose()
			Next
		End If
		Images = New Hashtable
		AreaConf = New ArrayList
		' モデル情報コンフィグを読み込み
		Dim sr As System.IO.StreamReader
		Dim modelPath As String = Util.getModelPath()
		Try
			sr = New System.IO.StreamReader(modelPath & "model.conf", System.Text.Encoding.Default)
		Catch ex As Exception
			Call System.Windows.Forms.MessageBox.Show("モデル情報設定ファイルの読み込みができません。プログラムを終了します。いもうとメーカーはいもうとランチャーと同じ場所またはモデルデータフォルダで起動してください", "いもうとメーカー 設定読み込み失敗")
			Call Util.initLogger(true)
			Call Util.log("モデル情報設定ファイル読み込みでエラーが発生しました", "")
			Call Util.log(ex.ToString(), "")
			End
		End Try
		Dim line As String
		Dim data() As String
		' 設定ファイルを読み込み
		Do While sr.Peek() >= 0
			line = Trim(sr.ReadLine())
			If InStr(line, vbTab) > 0 Then
				data = Split(line, vbTab)
				' CONF/ lines keep only their second field, AREA/ lines are stored whole, and
				' every other line is a response.
				If data(0).StartsWith("CONF/") Then
					ModelConf(data(0)) = data(1)
				ElseIf data(0).StartsWith("AREA/") Then
					AreaConf.Add(line)
				Else
					' Two to four fields give default Dere 1 and Tsun 9, e.g. "greet<TAB>a.png"
					' yields an empty message. With five or more fields, fields four and five are
					' converted implicitly to Integer, so they must be numeric text.
					If data.Length < 5 Then
						' 初期呼応デフォルト
						ModelResponse.Add(New ModelData() With {.Action = data(0), .Image = data(1), .Message = If(data.Length > 2, data(2), ""), .Dere = 1, .Tsun = 9, .VoiceFile = ""})
					ElseIf data.Length = 5
						' 感度・ツンクラあり
						ModelResponse.Add(New ModelData() With {.Action = data(0), .Image = data(1), .Message = data(2), .Dere = data(3), .Tsun = data(4), .VoiceFile = ""})
					Else
						' 感度・ツンクラ・音声あり
						ModelResponse.Add(New ModelData() With {.Action = data(0), .Image = data(1), .Message = data(2), .Dere = data(3), .Tsun = data(4), .VoiceFile = data(5)})
					End If
					' 応答に定義された画像を読み込み
					Try
						' A response image that fails to load is only reported and the loop
						' continues; the key is the trimmed file name.
						Images(Trim(data(1))) = New System.Drawing.Bitmap(modelPath & Trim(data(1)))
					Catch ex As Exception
						Call System.Windows.Forms.MessageBox.Show("画像ファイル""" & Trim(data(1)) & """が読み込めません", "いもうとメーカー 画像データ読み込み失敗")
						Call Util.initLogger(true)
						Call Util.log("ユーザー定義画像読み込みでエラーが発生しました", "")
						Call Util.log(ex.ToString(), "")
					End Try
				End If
			End If
		Loop
		sr.Close()
		' 画像を読み込み
		Try
			' main.png is always required; the other fixed images are required only outside simple
			' mode, and a .gif balloon is stored under the .png key so callers use one name.
			Images("main.png") = New System.Drawing.Bitmap(modelPath & "main.png")
			If SimpleMode = false Then
				Images("eyes_closed.png") = New System.Drawing.Bitmap(modelPath & "eyes_closed.png")
				If System.IO.File.Exists(modelPath & "balloon_user.png") Then
					Images("balloon_user.png") = New System.Drawing.Bitmap(modelPath & "balloon_user.png")
				Else
					Images("balloon_user.png") = New System.Drawing.Bitmap(modelPath & "balloon_user.gif")
				End If
				If System.IO.File.Exists(modelPath & "balloon_model.png") Then
					Images("balloon_model.png") = New System.Drawing.Bitmap(modelPath & "balloon_model.png")
				Else
					Images("balloon_model.png") = New System.Drawing.Bitmap(modelPath & "balloon_model.gif")
				End If
			End If
		Catch ex As Exception
			Call System.Windows.Forms.MessageBox.Show("画像ファイル""main.pmg"", ""eyes_closed.png"", ""balloon_user.png"", ""balloon_model.png""は必須ですが読み込めません。プログラムを終了します", "いもうとランチャー モデル読み込み失敗")
			Call Util.initLogger(true)
			Call Util.log("固定画像読み込みでエラーが発生しました", "")
			Call Util.log(ex.ToString(), "")
			End
		End Try
		'未定義画像読み込み
		Dim exist As Boolean
		' Any remaining .png in the model folder is loaded under its file name; names already
		' loaded as response or fixed images are skipped.
		Dim pngFiles = System.IO.Directory.GetFiles(modelPath, "*.png")
		For Each pngPath As String In pngFiles
			exist = False
			For Each key As Object In Images.Keys
				If key = System.IO.Path.GetFileName(pngPath) Then
					Call Util.log(System.IO.Path.GetFileName(pngPath) & "は登録済みです", "")
					exist = True
					Exit For
				End If
			Next key
			If exist = False Then
				Call Util.log(System.IO.Path.GetFileName(pngPath) & "を読み込みます", "")
				Images(System.IO.Path.GetFileName(pngPath)) = New System.Drawing.Bitmap(pngPath)
			End If
		Next pngPath
		'音声データ登録
		Voices = New Hashtable
		' Voices is rebuilt each time and holds paths only, keyed by file name.
		Dim mp3Files = System.IO.Directory.GetFiles(modelPath, "*.mp3")
		For Each mp3Path As String In mp3Files
			exist = False
			For Each key As Object In Voices.Keys
				If key = System.IO.Path.GetFileName(mp3Path) Then
					Call Util.log(System.IO.Path.GetFileName(key) & "は登録済みです", "")
					exist = True
					Exit For
				End If
			Next key
			If exist = False Then
				Call Util.log(System.IO.Path.GetFileName(mp3Path) & "を登録します", "")
				Voices(System.IO.Path.GetFileName(mp3Path)) = mp3Path
			End If
		Next mp3Path
		Call Util.endOf(THIS & "initModelData")
	End Sub
	
	' 対応するModelDataを返す
	Public Function getModelData(ByVal key As String, Optional ByVal cmd As String = "", Optional ByVal cmdArg As String = "") As ModelData
		Call Util.startOf(THIS & "getModelData")
		Dim resultData As ModelData
		Dim models As New ArrayList
		Dim md As ModelData
		For Each md In ModelResponse
			If md.Action = key Then
				models.Add(md)
			End If
		Next
		If models.Count = 0 Then
			' No match gives a default ModelData with all fields empty or zero.
			resultData = New ModelData()
		ElseIf models.Count = 1 Then
			resultData = models(0)
		Else
			resultData = models(Util.getRandom(models.Count))
		End If
		' ModelData is a Structure, so resultData is a copy and these replacements never alter the
		' entries in ModelResponse.
		resultData.Message = Replace(resultData.Message, "[呼び名]", ModelConf("CONF/YOBINA"))
		resultData.Message = Replace(resultData.Message, "[コマンド]", cmd)
		resultData.Message = Replace(resultData.Message, "[引数]", cmdArg)
		resultData.Message = Replace(resultData.Message, "[改行]", vbCrLf)
		getModelData = resultData
		Call Util.endOf(THIS & "getModelData")
	End Function
	
	' 対応するCommandInfoを返す
	Public Function getCommandInfo(ByVal cmd As String) As CommandInfo
		Call Util.startOf(THIS & "getCommandInfo")
		Dim ci As CommandInfo
		For Each ci In CommandList
			If ci.Command = cmd Then
				getCommandInfo = ci
				Exit Function
			End If
		Next
		' Because CommandInfo is a Structure, Nothing yields an instance with every field Nothing
		' rather than a null reference.
		getCommandInfo = Nothing
		Call Util.endOf(THIS & "getCommandInfo")
	End Function
	
	' 現在のコンフィグ内容を書き込み
	Public Sub saveAppConfig()
		Dim content As String = ""
		content &= "PREF/CONFIG_VER" & vbTab & "2012122001" & vbCrLf
		content &= "PREF/HIDDEN_MODE" & vbTab & AppConf("PREF/HIDDEN_MODE") & vbCrLf
		content &= "PREF/HIDDEN_DELAY" & vbTab & AppConf("PREF/HIDDEN_DELAY") & vbCrLf
		content &= "PREF/HOTKEY_MOD" & vbTab & AppConf("PREF/HOTKEY_MOD") & vbCrLf
		content &= "PREF/HOTKEY_VALUE" & vbTab & AppConf("PREF/HOTKEY_VALUE") & vbCrLf
		content &= "PREF/DEBUG_MODE" & vbTab & AppConf("PREF/DEBUG_MODE") & vbCrLf
		content &= "PREF/NEWIE" & vbTab & AppConf("PREF/NEWIE") & vbCrLf
		content &= "PREF/STYLE" & vbTab & AppConf("PREF/STYLE") & vbCrLf
		content &= "PREF/TOP" & vbTab & AppConf("PREF/TOP") & vbCrLf
		content &= "PREF/LEFT" & vbTab & AppConf("PREF/LEFT") & vbCrLf
		content &= "PREF/GOOGLE_URL" & vbTab & AppConf("PREF/GOOGLE_URL") & vbCrLf
		content &= "PREF/GOOGLE_ENCODING" & vbTab & AppConf("PREF/GOOGLE_ENCODING") & vbCrLf
		Dim ci As CommandInfo
		For Each ci In CommandList
			content &= ci.Command & vbTab & ci.ExecutionPath & vbTab & ci.WorkDirectory & vbCrLf
		Next
		' False overwrites the file instead of appending.
		Dim sw As New System.IO.StreamWriter(Util.AppPath() & "config.txt", False, System.Text.Encoding.GetEncoding("shift_jis"))
		sw.Write(content)
		sw.Close()
	End Sub
	
	' コマンドマップに保管するコマンドラインの型
	Public Structure CommandInfo
		Dim Command As String
		Dim ExecutionPath As String
		Dim WorkDirectory As String
	End Structure
	
	' モデル応答に保管する応答コメント、画像などの型
	Public Structure ModelData
		Dim Action As String
		Dim Message As String
		Dim Image As String
		Dim Tsun As Integer
		Dim Dere As Integer
		Dim VoiceFile As String
	End Structure
End Module
