' Reads fixed-width records from text files and exposes their fields as substrings taken by
' position through 受渡.MidB. Jv_Open loads every non-blank line of a file, and Jv_READ then makes
' one of those lines the current record by matching its key; Jv_Open_AUTO instead makes a whole
' file the current record. The current record is held in JraText for header fields, and in
' RecText, which is the 390-wide block starting at position 110 and is split into three 130-wide
' horse slots. FileExists reports whether the last open or read succeeded.
Imports System.IO

Public Class vRec
	''' <summary>
	''' JraText is the current record; RecText is its horse block.
	''' </summary>
	Dim JraFile As Boolean = False, JraText As String = ""
	Dim RecText As String = ""
	Dim strData() As String = Nothing
	''' <summary>
	''' kz is the number of lines loaded by Jv_Open and the highest valid index into strData.
	''' </summary>
	Dim kz As Integer = 0
	Sub Jv_Open_AUTO(ByVal strYomi As String)
		Dim YomiFile As String = オープン.DenPath & strYomi & ".txt"
		Dim objSR As System.IO.StreamReader
		JraFile = False
		If System.IO.File.Exists(YomiFile) = True Then
			' Count and strData are left unchanged here, so Jv_READ still works on lines from an
			' earlier Jv_Open.
			objSR = New System.IO.StreamReader(YomiFile, System.Text.Encoding.Default)
			' The whole file becomes the current record.
			JraText = objSR.ReadToEnd()
			RecText = 受渡.MidB(JraText, 110, 390)
			objSR.Close()
			JraFile = True
		End If
	End Sub
	Sub Jv_Open(ByVal Yomi As String)
		kz = 0
		JraFile = False
		Dim objSR As System.IO.StreamReader
		Dim strLineBuffer As String
		If System.IO.File.Exists(Yomi) = True Then
			objSR = New System.IO.StreamReader(Yomi, System.Text.Encoding.Default)
			' Slot 0 is never filled: kz is incremented before storing, so records sit at indices
			' 1 to kz.
			While (objSR.Peek <> -1)
				strLineBuffer = objSR.ReadLine()
				If strLineBuffer.Trim() <> "" Then
					kz += 1
					ReDim Preserve strData(kz)
					strData(kz) = strLineBuffer
				End If
			End While
			objSR.Close()
			JraFile = True
		End If
	End Sub
	Sub Jv_READ(ByVal recYomi As String)
		Dim i As Integer
		If JraFile = True Then
			' If no lines are loaded, the loop never runs and FileExists turns False. If no key
			' matches, the last line stays current with FileExists True.
			JraFile = False
			For i = 1 To Count()
				JraText = strData(i)
				RecText = 受渡.MidB(strData(i), 110, 390)
				JraFile = True
				If (recYomi) = (RecKEY()) Then Exit For
			Next i
		End If
	End Sub
	Sub Jv_Close()
		If JraFile = True Then
			strData = Nothing
			JraFile = False
		End If
	End Sub
	Public Function Count() As Integer
		Return kz
	End Function
	Public Function FileExists() As Boolean
		Return JraFile
	End Function
	Public Function RecKEY() As String
		' The key is 8 characters: 2 from position 21, 4 from 96 and 2 from 100, for example "05"
		' & "2400" & "11" gives "05240011".
		RecKEY = BabaNo() & Kyori() & TrackCD()
	End Function
	Public Function ID() As String
		ID = 受渡.MidB(JraText, 1, 2)
	End Function
	Public Function DataKubun() As String
		DataKubun = 受渡.MidB(JraText, 3, 1)
	End Function
	Public Function MakeDate() As String
		MakeDate = 受渡.MidB(JraText, 4, 8)
	End Function
	Public Function RecInfoKubun() As String
		RecInfoKubun = 受渡.MidB(JraText, 12, 1)
	End Function
	Public Function JvDate() As String
		' Gives yyyy/mm/dd built from positions 13, 17 and 19.
		JvDate = Year() & "/" & Month() & "/" & Day()
	End Function
	Public Function Date8() As String
		Date8 = Year() & Month() & Day()
	End Function
	Public Function Year() As String
		Year = 受渡.MidB(JraText, 13, 4)
	End Function
	Public Function Month() As String
		Month = 受渡.MidB(JraText, 17, 2)
	End Function
	Public Function Day() As String
		Day = 受渡.MidB(JraText, 19, 2)
	End Function
	Public Function Baba() As String
		Baba = Jv変換.Conv_Baba(BabaNo())
	End Function
	Public Function BabaNo() As String
		BabaNo = 受渡.MidB(JraText, 21, 2)
	End Function
	Public Function Index3() As String
		Index3 = 受渡.MidB(JraText, 21, 2)
	End Function
	Public Function Kaiji() As String
		Kaiji = 受渡.MidB(JraText, 23, 2)
	End Function
	Public Function Nichi() As String
		Nichi = 受渡.MidB(JraText, 25, 2)
	End Function
	Public Function Race() As String
		Race = 受渡.MidB(JraText, 27, 2)
	End Function
	Public Function TokuNum() As String
		TokuNum = 受渡.MidB(JraText, 29, 4)
	End Function
	Public Function Hondai() As String
		Hondai = 受渡.MidB(JraText, 33, 60)
	End Function
	Public Function Grade() As String
		Grade = 受渡.MidB(JraText, 93, 1)
	End Function
	Public Function Sara() As String
		Sara = 受渡.MidB(JraText, 94, 2)
	End Function
	Public Function Kyori() As String
		Kyori = 受渡.MidB(JraText, 96, 4)
	End Function
	Public Function TrackCD() As String
		TrackCD = 受渡.MidB(JraText, 100, 2)
	End Function
	Public Function RecKubun() As String
		Dim strRet = 受渡.MidB(JraText, 102, 1)
		' Codes other than 1 to 4 are returned unchanged.
		Select Case strRet
			Case "1"
				strRet = "基準タイム"
			Case "2"
				strRet = "レコードタイム"
			Case "3"
				strRet = "参考タイム"
			Case "4"
				strRet = "備考タイム"
		End Select
		RecKubun = strRet
	End Function
	Public Function Time() As String
		Time = 受渡.MidB(JraText, 103, 4)
	End Function
	Public Function RecTime() As String
		' A 4-character time such as "1345" becomes "1.34.5".
		RecTime = Strings.Left(Time(), 1) & "." & Strings.Mid(Time(), 2, 2) & "." & Strings.Right(Time(), 1)
	End Function
	Public Function Tenki() As String
		Tenki = 受渡.MidB(JraText, 107, 1)
	End Function
	Public Function SibaBaba() As String
		SibaBaba = 受渡.MidB(JraText, 108, 1)
	End Function
	Public Function DirtBaba() As String
		DirtBaba = 受渡.MidB(JraText, 109, 1)
	End Function
	Public Function Ketto(ByVal Index3 As Integer) As String
		' Index3 is the horse slot from 1 to 3 within RecText, so slots start at 1, 131 and 261.
		' Within a slot, Ketto uses positions 1-10, Bamei 11-46, UmaKigo 47-48, Sex 49, ChokCode
		' 50-54, Chok 55-88, Futan 89-91, KisiCode 92-96 and Kisi 97-130.
		Ketto = 受渡.MidB(RecText, (Index3 * 130 - 129), 10)
	End Function
	Public Function Bamei(ByVal Index3 As Integer) As String
		Bamei = 受渡.MidB(RecText, (Index3 * 130 - 119), 36).Trim
	End Function
	Public Function UmaKigo(ByVal Index3 As Integer) As String
		UmaKigo = 受渡.MidB(RecText, (Index3 * 130 - 83), 2)
	End Function
	Public Function Sex(ByVal Index3 As Integer) As String
		Sex = 受渡.MidB(RecText, (Index3 * 130 - 81), 1)
	End Function
	Public Function ChokCode(ByVal Index3 As Integer) As String
		ChokCode = 受渡.MidB(RecText, (Index3 * 130 - 80), 5)
	End Function
	Public Function Chok(ByVal Index3 As Integer) As String
		Chok = 受渡.MidB(RecText, (Index3 * 130 - 75), 34).Trim
	End Function
	Public Function Futan(ByVal Index3 As Integer) As String
		Dim strRet As String = 受渡.MidB(RecText, Index3 * 130 - 41, 3)
		' Three digits such as "570" become "57.0".
		Futan = Left(strRet, 2) & "." & Right(strRet, 1)
	End Function
	Public Function KisiCode(ByVal Index3 As Integer) As String
		KisiCode = 受渡.MidB(RecText, Index3 * 130 - 38, 5)
	End Function
	Public Function Kisi(ByVal Index3 As Integer) As String
		Kisi = 受渡.MidB(RecText, Index3 * 130 - 33, 34).Trim
	End Function
End Class
