' Loads and saves application settings as an XML file beside the program and normalizes folder
' paths. Confing_Open must run before anything reads appSettings; it deserializes the file and
' then derives DenPath and xlsPath from the stored folders through chkPath. Confing_Close
' serializes appSettings back to the same file.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Module App設定
	Public appSettings As SetConfing

	Public Sub Confing_Open()
		Dim SetFile As String
		Dim sr As System.IO.FileStream = Nothing

		' Creating defaults first leaves appSettings non-null when the file is absent or
		' unreadable.
		appSettings = New SetConfing
		' エラートラップの設定
		On Error GoTo L1
		'---------------------------------------------------------------------------------------
		SetFile = AppPath() & SoftName & ".ini.config"
		If System.IO.File.Exists(SetFile) Then
			sr = New System.IO.FileStream(SetFile, System.IO.FileMode.Open)
			Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(SetConfing))
			appSettings = CType(serializer.Deserialize(sr), SetConfing)
			sr.Close()
			' For example, "C:\data" becomes "C:\data\", while "" or "\" becomes AppPath().
			DenPath = chkPath(appSettings.dirJra)
			xlsPath = chkPath(appSettings.dirXLS)
		End If
L0:     Exit Sub
' Any load error is swallowed here, with the file closed; DenPath and xlsPath then keep their
' earlier values.
L1:     If Not sr Is Nothing Then sr.Close()
		Resume L0
	End Sub

	Public Sub Confing_Close()
		Dim OUTFILE As String
		OUTFILE = AppPath() & SoftName & ".ini.config"

		Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(SetConfing))
		' FileMode.Create overwrites any existing file, and with no error trap here, failures
		' reach the caller.
		Dim sw As New System.IO.FileStream(OUTFILE, System.IO.FileMode.Create)
		serializer.Serialize(sw, appSettings)
		sw.Close()
	End Sub

	Public Function chkPath(ByVal Yomi As String) As String
		If Yomi = "\" Or Yomi = "" Then
			chkPath = AppPath()
		Else
			If Right(Yomi, 1) <> "\" Then
				chkPath = Yomi & "\"
			Else
				chkPath = Yomi
			End If
		End If
	End Function
	''' <summary>
	''' Unlike chkPath, an empty or "\" value maps to a subfolder, e.g. Entry "jra" gives AppPath()
	''' &amp; "jra\".
	''' </summary>
	Private Function dirJrah(ByVal Yomi As String, ByVal Entry As String) As String
		dirJrah = Yomi
		If Yomi = "\" Or Yomi = "" Then
			dirJrah = AppPath() & Entry & "\"
		Else
			If Right(Yomi, 1) <> "\" Then
				dirJrah = Yomi & "\"
			End If
		End If
	End Function

	Public inf As SETEI_INFO     '設定データ格納場所
	Public Structure SETEI_INFO
		Public LoginNo As String        ' ログインユーザーコード
		Public PatNum() As String
		''' <summary>確率変動のパターン設定() </summary>
		Public Sub Initialize()
			' Upper bound 3 gives four elements, indices 0 to 3.
			ReDim PatNum(3)
		End Sub
	End Structure
End Module
