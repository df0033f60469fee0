' Builds one Excel worksheet per checked race in frmMain.ListView2. It opens the five data files
' in the TCOV folder, calls GetExcel once per distinct date/venue key, and for each race writes a
' header, a runner table and a past-results block for each runner. Excel_TOKU_UMA drives the loop
' and the saving, and calls Sheet_Uma for each race; Sheet_Uma calls Sheet_Den for the heading row
' and the record lines. The module-level readers are shared state: Excel_TOKU_UMA must open them
' before the sheet routines read through them, and it closes and releases them at the end.
Imports Microsoft.Office.Interop
Imports VB = Microsoft.VisualBasic
Module シート特馬

	''' <summary>
	''' Readers shared by all three routines; Excel_TOKU_UMA replaces them with fresh instances and
	''' opens their files, so Sheet_Uma and Sheet_Den read whatever record was last positioned here.
	''' </summary>
	Private Tok As New vTOK
	Private Denj As New vDen
	Private Seij As New vSei
	Private Uma As New vUma
	Private Rec As New vRec
	''' <summary>
	''' The value must lie between the bar's Minimum and Maximum, which Excel_TOKU_UMA sets from the
	''' last list row; a value outside that range makes the ToolStripProgressBar throw.
	''' </summary>
	Private Sub ProgressBar(ReadCount As Integer)
		frmMain.ToolStripProgressBar1.Value = ReadCount
	End Sub
	Private Sub StatusBarText(Text As String)
		frmMain.ToolStripStatusLabel3.Text = Space(4) & Text
	End Sub
	Public Sub Excel_TOKU_UMA()
		Dim ii As Integer = 0 : Dim Tosu As Integer = 0
		Dim RaceNo As Integer = 0 : Dim StartTime As Date = Now
		Dim ListCount As Integer = 0
		Dim lv As ListView : Dim pb As ToolStripProgressBar : pb = frmMain.ToolStripProgressBar1
		Dim Start As Integer = 0 : Dim Finish As Integer = 0
		lv = frmMain.ListView2
		frmMain.ToolStripStatusLabel4.Text = ""
		With lv.Items
			If .Count = 0 Then Exit Sub
			For ii = 0 To .Count - 1
				If .Item(ii).Checked = True Then
					ListCount += intVal(.Item(ii).SubItems(4).Text)
				End If
			Next
			If ListCount = 0 Then Exit Sub
			Dim AutoLoad As String = ""
			Dim Nen As String = .Item(0).SubItems(7).Text
			' The year folder comes from the first row's column 7 only, so every workbook opened
			' below is looked up in that one folder.
			Dim xlPath As String = xlsPath & Left(Nen, 4) & "\"
			Dim TcovPath As String = DenPath & "TCOV\"
			Tok = New vTOK : Uma = New vUma : Rec = New vRec : Denj = New vDen : Seij = New vSei
			Call Tok.Jv_Open(TcovPath & "TK.txt")
			Call Denj.Jv_Open(TcovPath & "RA.jra")
			Call Seij.Jv_Open(TcovPath & "SE.jra")
			Call Uma.Jv_Open(TcovPath & "UM.jra")
			Call Rec.Jv_Open(TcovPath & "RC.txt")
			ListCount = .Count - 1
			Nen = ""
			' Columns 8 and 9 hold a running start/finish count per row, so the last row's column
			' 9 is the overall total. For example, a row with Start 19 and Finish 34 moves the bar
			' from 19 up to 34.
			pb.Value = 0 : pb.Maximum = intVal(.Item(ListCount).SubItems(9).Text)
			Dim UpDay As Integer = 0 : Dim XlsName() As String = Nothing
			For ii = 0 To ListCount
				DoEvents()
				If .Item(ii).Checked = True Then
					' The key is column 7 joined with the row text. Consecutive rows with the same
					' key share one workbook, and each new key adds "<key>UM.xlsx" at XlsName(1),
					' (2) and so on; index 0 stays unused, which is why the save loop starts at 1.
					If Nen <> .Item(ii).SubItems(7).Text & .Item(ii).Text Then
						Nen = .Item(ii).SubItems(7).Text & .Item(ii).Text
						Call StatusBarText("エクセル捕捉。。。")
						UpDay += 1 : ReDim Preserve XlsName(UpDay)
						XlsName(UpDay) = Nen & "UM.xlsx"
						Call GetExcel(xlPath, Nen & "UM.xlsx", 2)
						' When the reported Excel version is below 12, the row loop stops and the
						' workbooks opened so far go on to saving.
						If xlApp.Application.Version < 12 Then
							Exit For
						End If
						xlApp.Application.ScreenUpdating = False
						xlApp.Application.Calculation = Excel.XlCalculation.xlCalculationManual
					End If
					If Process.GetProcessesByName("Excel").Length > 0 Then
						Start = intVal(.Item(ii).SubItems(8).Text) : Finish = intVal(.Item(ii).SubItems(9).Text)
						frmMain.Text = .Item(ii).Text & " " & .Item(ii).SubItems(1).Text & " " & Trim(.Item(ii).SubItems(3).Text + " " + .Item(ii).SubItems(2).Text)
						' The TK record number is the row index plus one, so TK.txt lines must
						' follow the list order. The record line is then located by the key that
						' TK record carries.
						Call Tok.Jv_READ(ii + 1) : Call Rec.Jv_READ(Tok.RecKEY)
						Tosu = intVal(Tok.Tosu())
						RaceNo = intVal(.Item(ii).SubItems(1).Text)
						If Tok.FileExists Then
							Call Sheet_Uma(RaceNo, Start, Finish)
						End If
					End If
					' Unchecking finished rows means a second run skips them.
					.Item(ii).Checked = False 'チェックを消す
				End If
				pb.Value = intVal(.Item(ii).SubItems(9).Text)
			Next
			' At least one name exists here, because ListCount > 0 required a checked row.
			For ii = 1 To XlsName.Length - 1
				Nen = XlsName(ii)
				xlApp.Workbooks(Nen).Save()
			Next
			xlApp.Application.ScreenUpdating = True : xlApp.Application.Visible = True : xlApp.Application.Calculation = Excel.XlCalculation.xlCalculationAutomatic
			Call Tok.Jv_Close() : Call Uma.Jv_Close() : Call Rec.Jv_Close() : Call Denj.Jv_Close() : Call Seij.Jv_Close()
			Uma = Nothing : Rec = Nothing : Tok = Nothing : Denj = Nothing : Seij = Nothing
			Call Err_Check()
		End With
		frmMain.Text = SoftText & SoftVersion
		' Shows the elapsed time as hh:mm:ss.
		StatusBarText(Now.Subtract(StartTime).ToString("hh\:mm\:ss"))
		System.GC.Collect()

	End Sub
	''' <summary>
	''' Rebuilds sheet RaceNo of the active workbook. It writes the race header in rows 1 to 4, the
	''' runner table from row 7, and one history block per runner below it. At the end it ranks
	''' runners by a prize-per-start-per-year score.
	''' </summary>
	Private Sub Sheet_Uma(RaceNo As Integer, Start As Integer, Finish As Integer)
		Dim ii As Integer = 0
		Dim ColNo As Integer = 0 : Dim RowNo As Integer = 0 : Dim HeadLine() As String
		Dim Tosu As Integer = 0 : Dim T2 As Integer = 0 : Dim T3 As Integer = 0
		Dim ShutsudoRace As Integer = 0
		Dim UmaScore(,) As Double : Dim BabaWidth() As String
		Dim iTmp As Integer = 0
		Dim Chaku1 As Integer : Dim Chaku2 As Integer : Dim Chaku3 As Integer
		Dim BirthDate As String
		Dim KekkaDate As String
		Dim LoopCount As Integer
		Dim KettoNo As String
		Dim JvLine As Integer
		Dim ReadCount As Integer
		Dim Rank As Double
		Dim Rank2 As Double
		With CType(xlApp.ActiveWorkbook.Sheets(RaceNo), Excel.Worksheet)
			' Wipes the sheet so a rerun starts clean. ColorIndex 2 is white in the default
			' palette.
			.Cells.Clear()
			.Cells.Interior.ColorIndex = 2 : .Select()
			.Range("B1:D4,H1:K4").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
			.Range("C1").Value = Tok.Baba
			.Range("D1").Value = Tok.Race
			.Range("E1").Value = CDate(Tok.JvDate()).ToString("yy年MM月dd日")
			.Range("C2").Value = Tok.Kaiji & "回"
			.Range("D2").Value = Tok.Nichi & "日"
			.Range("C3").Value = "発走"
			.Range("E2").Value = Trim(Tok.Sara)
			.Range("E3").Value = Trim(Tok.Hondai)
			.Range("H1").Value = "条件"
			.Range("H2").Value = "距離"
			.Range("H3").Value = "馬場"
			.Range("H4").Value = "廻り"
			.Range("I1").Value = Tok.ClassRA
			.Range("I2").Value = Tok.Kyori
			.Range("I3").Value = Tok.TrackRyaku
			.Range("I4").Value = Tok.TrackRL
			.Range("J1").Value = Tok.Juryo
			.Range("J2").Value = Trim(Tok.Course)
			If Trim(Tok.Course) <> "" Then
				.Range("K2").Value = "ｺｰｽ"
			End If
			.Range("J4").Value = "頭数"
			.Range("K4").Value = Tok.Tosu
			' Widths for columns 1 to 34. Entry 0 is a placeholder, and setting a width on a row-6
			' cell sizes the whole column.
			BabaWidth = New String() {"", "012", "006", "006", "004", "015", "008", _
													  "004", "004", "006", "005", "004", "004", "004", _
													  "007", "005", "005", "004", "004", "004", "004", _
													  "004", "004", "004", "010", "005", "004", "004", _
													  "012", "004", "007", "005", "005", "015", "015"}
			For ColNo = 1 To BabaWidth.Length - 1
				.Cells(6, ColNo).ColumnWidth = Val(BabaWidth(ColNo))
			Next
		End With
		ColNo = 0
		' T2 is the heading row of the current runner's history block. With 16 runners the table
		' fills rows 7 to 22 and T2 starts at 26; the name line is T2-1 and the tally labels are
		' T2-2.
		RowNo = 0 : Tosu = intVal(Tok.Tosu) : T2 = 8 + Tosu + 2
		HeadLine = New String() {"", "出走日", "間隔", "馬場", "発走", "特別", _
				"条件", "外回", "状態", "距離", "頭数", "着順", _
				"人気", "入線", "タイム", "着差", "上り", "１角", _
				"２角", "３角", "４角", "脚質", "枠", "馬", _
				"騎手", "斤量", "見習", "Ｂ", "異常", "DM", _
				"ﾏｲﾆﾝｸﾞ", "誤差+", "誤差-", "１(２)着馬", "１(２)着馬"}
		' Row i is for runner i: column 1 holds its index and column 2 its score. Runners with no
		' matching UM record keep 0.
		ReDim UmaScore(Tosu, 3)
		' Called after the header cells and before the runner rows; it writes the row-6 headings
		' and the borders of the runner area.
		Call Sheet_Den(RaceNo)
		With CType(xlApp.ActiveWorkbook.Sheets(RaceNo), Excel.Worksheet)
			For ShutsudoRace = 1 To Tosu
				DoEvents()
				iTmp = ShutsudoRace
				If iTmp > 0 Then
					Call ProgressBar(Start + ShutsudoRace - 1)
					Call StatusBarText(iTmp.ToString("00 / ") & Tosu.ToString("00 ") & Tok.UmaBamei(ShutsudoRace))
					.Range("D" & iTmp + 6).Value = Tok.UmaNo(ShutsudoRace)
					.Range("E" & iTmp + 6).Value = Tok.UmaBamei(ShutsudoRace)
					.Range("G" & iTmp + 6).Value = Tok.UmaFutan(ShutsudoRace)
					.Range("H" & iTmp + 6).Value = Tok.UmaSex(ShutsudoRace)
					For ColNo = 1 To HeadLine.Length - 1
						.Cells(T2, ColNo).Value = HeadLine(ColNo)
					Next
					.Cells(T2 - 1, 1).Value = Tok.UmaBamei(ShutsudoRace)
					.Cells(T2 - 1, 3).Value = Tok.UmaNo(ShutsudoRace) & "番"
					.Cells(T2 - 1, 6).Value = Tok.UmaFutan(ShutsudoRace)
					.Cells(T2 - 1, 7).Value = Tok.UmaSex(ShutsudoRace)
					.Cells(T2 - 1, 9).Value = Tok.UmaChok(ShutsudoRace)
					.Cells(T2 - 1, 11).Value = Tok.UmaTozai(ShutsudoRace)
					.Cells(T2 - 2, 14).Value = "戦"
					.Cells(T2 - 2, 15).Value = "１着"
					.Cells(T2 - 2, 16).Value = "２着"
					.Cells(T2 - 2, 17).Value = "３着"
					.Cells(T2 - 2, 18).Value = "着外"
					.Range(.Cells(T2 - 1, 2), .Cells(T2 - 1, 8)).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
					.Range(.Cells(T2 - 1, 11), .Cells(T2 - 1, 13)).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
					.Range(.Cells(T2 - 2, 14), .Cells(T2 - 2, 18)).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
					T3 = 0 : Chaku1 = 0 : Chaku2 = 0 : Chaku3 = 0
					' KekkaDate starts as the race date and then follows the last matched result,
					' so each gap is measured against the next newer entry.
					KekkaDate = Tok.JvDate
					BirthDate = ""
					JvLine = 1

					KettoNo = Tok.UmaKetto(ShutsudoRace)
					' Each runner scans SE.jra from record 1 and keeps only lines with its
					' KettoNo.
					For LoopCount = JvLine To Seij.Count()
						DoEvents()
						Seij.Jv_READ(LoopCount)
						If KettoNo = Seij.KettoNo Then
							If BirthDate = "" Then
								BirthDate = Seij.JvDate
							End If
							If KekkaDate <> "" Then 'レース当日で無い
								' Stops at the first matching record whose date sorts after
								' KekkaDate, so the history relies on a horse's records coming
								' newest first.
								If KekkaDate < Seij.JvDate() Then
									Exit For
								End If
								If T3 = 0 Then
									' The gap to the latest run also goes into the runner table,
									' column I.
									.Range("I" & iTmp + 6).Value = Lotetion(Seij.JvDate, KekkaDate)
								End If
								' Written before T3 is incremented, so the gap lands in the row
								' that is filled just below.
								.Cells(T2 + T3 + 1, 2).Value = Lotetion(Seij.JvDate, KekkaDate)
							End If

							T3 += 1 : JvLine = LoopCount
							KekkaDate = Seij.JvDate

							.Cells(T2 + T3, 1).Value = Seij.JvDate
							.Cells(T2 + T3, 3).Value = Seij.Baba()
							.Cells(T2 + T3, 4).Value = Seij.Race()
							.Cells(T2 + T3, 11).Value = Seij.ChakuKakutei()
							.Cells(T2 + T3, 12).Value = Seij.Ninki
							.Cells(T2 + T3, 13).Value = Seij.ChakuNyusen
							.Cells(T2 + T3, 14).Value = Seij.Time
							.Cells(T2 + T3, 15).Value = Seij.TimeDiff
							.Cells(T2 + T3, 16).Value = Seij.HaronTimeL3
							.Cells(T2 + T3, 17).Value = Seij.Corner(1)
							.Cells(T2 + T3, 18).Value = Seij.Corner(2)
							.Cells(T2 + T3, 19).Value = Seij.Corner(3)
							.Cells(T2 + T3, 20).Value = Seij.Corner(4)
							.Cells(T2 + T3, 21).Value = Seij.Kyakusitu
							If Seij.Wak() <> "0" Then
								.Cells(T2 + T3, 22).Value = Seij.Wak
							End If
							.Cells(T2 + T3, 23).Value = Seij.UmaNo
							.Cells(T2 + T3, 24).Value = Seij.Kisi
							.Cells(T2 + T3, 25).Value = Seij.Futan
							.Cells(T2 + T3, 26).Value = Seij.Minarai
							.Cells(T2 + T3, 27).Value = Seij.Blinker
							.Cells(T2 + T3, 28).Value = Seij.Ijo
							.Cells(T2 + T3, 29).Value = Seij.DataMiningRank
							.Cells(T2 + T3, 30).Value = Seij.DataMiningTime
							.Cells(T2 + T3, 31).Value = Seij.DataMiningGosaP
							.Cells(T2 + T3, 32).Value = Seij.DataMiningGosaM
							.Cells(T2 + T3, 33).Value = Seij.ChakuWinName(1)
							.Cells(T2 + T3, 34).Value = Seij.ChakuWinName(2)
							Rank = Val(Seij.ChakuKakutei)
							' Colors 1st, 2nd and 3rd places and counts them for the tally line.
							If Rank = 1 Then
								Chaku1 += 1 : .Cells(T2 + T3, 11).Interior.ColorIndex = 38
							ElseIf Rank = 2 Then
								Chaku2 += 1 : .Cells(T2 + T3, 11).Interior.ColorIndex = 34
							ElseIf Rank = 3 Then
								Chaku3 += 1 : .Cells(T2 + T3, 11).Interior.ColorIndex = 36
							Else
							End If
							Rank = Val(Seij.Ninki)
							If Rank = 1 Then
								.Cells(T2 + T3, 12).Interior.ColorIndex = 40
							ElseIf Rank = 2 Then
							ElseIf Rank = 3 Then
							Else
							End If
							' RA.jra is read at the same record number as SE.jra. The DateBabaRace
							' check leaves columns 5 to 10 blank when the two files do not line
							' up.
							Denj.Jv_READ(LoopCount)
							If Seij.DateBabaRace = Denj.DateBabaRace Then
								.Cells(T2 + T3, 5).Value = Denj.Ryakusyo6
								.Cells(T2 + T3, 6).Value = Denj.ClassRA
								.Cells(T2 + T3, 7).Value = Denj.TrackUchiSoto
								.Cells(T2 + T3, 8).Value = Trim(Denj.JotaiSiba & Denj.JotaiDirt)
								.Cells(T2 + T3, 9).Value = Denj.TrackRyaku & Denj.Kyori
								.Cells(T2 + T3, 10).Value = Denj.Tosu
							End If
						End If
					Next
					.Range(.Cells(T2, 1), .Cells(T2, 34)).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
					.Range(.Cells(T2, 1), .Cells(T2, 34)).Interior.ColorIndex = 39
					.Range(.Cells(T2, 1), .Cells(T2, 34)).Font.ColorIndex = 2
					' SelectCell is set before each BorderIn/BorderOut call, since those calls
					' take no range argument.
					SelectCell = .Range(.Cells(T2, 1), .Cells(T2, 34))
					Call BorderIn(1) : Call BorderOut(1)
					If T3 > 0 Then
						' The tally gives starts, then 1st, 2nd and 3rd places, then the rest. For
						' example, 10 starts with 2/1/1 leaves 6.
						.Cells(T2 - 1, 14).Value = T3
						.Cells(T2 - 1, 15).Value = Chaku1
						.Cells(T2 - 1, 16).Value = Chaku2
						.Cells(T2 - 1, 17).Value = Chaku3
						.Cells(T2 - 1, 18).Value = (T3 - (Chaku1 + Chaku2 + Chaku3))
						.Range(.Cells(T2 + 1, 15), .Cells(T2 + T3, 16)).NumberFormatLocal = "0.0"
						.Range(.Cells(T2 + 1, 1), .Cells(T2 + T3, 4)).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
						.Range(.Cells(T2 + 1, 6), .Cells(T2 + T3, 14)).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
						.Range(.Cells(T2 + 1, 17), .Cells(T2 + T3, 30)).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
						SelectCell = .Range(.Cells(T2 + 1, 1), .Cells(T2 + T3, 34))
						Call BorderIn(2)
						SelectCell = .Range("A" & T2 + 1 & ":" & "AH" & T2 + T3)
						Call BorderOut(2)
						SelectCell = .Range(.Cells(T2 + 1, 35), .Cells(T2 + T3, 36))
					End If
					' The next block starts T3+4 rows lower. For example, T2=26 and T3=10 give 40,
					' so rows 39 and 38 take its name and labels and row 37 stays blank.
					T2 = T2 + T3 + 4
					' UM.jra uses the same running numbering as the list's Start column; the
					' KettoNo test skips the score when the record belongs to another horse.
					Call Uma.Jv_READ(Start + ShutsudoRace - 1)
					If KettoNo = Uma.KettoNo Then
						If Tok.TrackRyaku = "障" Then '障害レース　総数に障害で取った数のみ
							' The score is prize total divided by starts of that kind divided by
							' age in years. Jump races use jump prize and jump starts, flat races
							' use flat ones. For example, 3000 over 10 starts at 5 years gives 60.
							UmaScore(iTmp, 2) = intVal(Uma.RuikeiSyutokuSyogai()) / (Uma.Total_ALL() - Uma.Total_Heichi()) / (Val(Tok.Year()) - Val(Uma.BirthDateYear))
							UmaScore(iTmp, 1) = iTmp
						Else
							UmaScore(iTmp, 2) = intVal(Uma.RuikeiSyutokuHeichi()) / (Uma.Total_ALL() - Uma.Total_Jump()) / (Val(Tok.Year()) - Val(Uma.BirthDateYear))
							UmaScore(iTmp, 1) = iTmp
						End If
					End If
				End If
			Next
			' The rank is 1 plus the number of other runners with a higher positive score, so ties
			' share a rank. For example, scores 60, 80 and 60 give ranks 2, 1 and 2; a score of 0
			' gets no rank and no cells.
			For ShutsudoRace = 1 To Tosu
				ReadCount = 1
				Rank = UmaScore(ShutsudoRace, 2)
				If UmaScore(ShutsudoRace, 2) > 0 Then
					For ii = 1 To Tosu
						Rank2 = UmaScore(ii, 2)
						If Rank < Rank2 And Rank2 > 0 And ShutsudoRace <> ii Then
							ReadCount += 1
						End If
					Next
				End If
				If UmaScore(ShutsudoRace, 2) > 0 Then
					.Range("A" & ShutsudoRace + 6).Value = Rank.ToString("#,###")
					.Range("B" & ShutsudoRace + 6).Value = ReadCount
				End If
			Next
		End With
    End Sub
    ''' <summary>
    ''' Writes the 20 headings of row 6 (A to T) with borders and alignment on runner rows 7 to
    ''' Tosu+6. When RC.txt exists and the record read earlier matches this race, it fills A1:B4.
    ''' </summary>
    Private Sub Sheet_Den(RaceNo As Integer)
        Call StatusBarText("レースシート。。。")
        Dim ShutsudoRace As Integer
        Dim Tosu As Integer = intVal(Tok.Tosu)
        Dim TokuRec As String
        Dim HeadLine() As String = New String() {"", "Prize ", "Winner", "枠　　", "馬　　", "馬名　", _
                                                 "騎手　", "斤量　", "性年　", "間隔", "馬体重", "増減　", _
                                                 "人気　", "着順　", "タイム", "単勝　", "入線　", "上り　", _
                                                 "着差　", "脚質　", "異常　"}

        xlSheet = xlApp.ActiveWorkbook.Sheets(RaceNo)
        With xlSheet
            ' ShutsudoRace is reused here as a column counter; Trim strips the padding spaces from
            ' the headings.
            For ShutsudoRace = 1 To HeadLine.Length - 1
                DoEvents()
                .Cells(6, ShutsudoRace).Value = HeadLine(ShutsudoRace).Trim
            Next
            .Range("A6:T6").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Range(.Range("A6"), .Range("T6")).Font.ColorIndex = 2
            .Range(.Range("A6"), .Range("T6")).Interior.ColorIndex = 39
            SelectCell = .Range("A6:T6") : Call BorderIn(1) : Call BorderOut(1)
            ' The runner area covers one row per starter, from row 7 down to row Tosu+6.
            SelectCell = .Range("A7:T" & Tosu + 6) : Call BorderIn(2) : Call BorderOut(1)
            .Range("A1:B4").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Range("B7:D" & Tosu + 6).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Range("F7:N" & Tosu + 6).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Range("P7:S" & Tosu + 6).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Range("Q7:Q" & Tosu + 6).NumberFormatLocal = "0.0"
        End With
        If Rec.FileExists() Then
            Call StatusBarText("レコード読込中。。。")
            ' The key is venue number, distance and track code. The record read in Excel_TOKU_UMA
            ' must carry either this race's special number or 0000.
            TokuRec = Tok.BabaNo & Tok.Kyori & Tok.TrackCD
            ' The second test takes the course record (special race number 0000) of the same
            ' course, distance and track code.
            If TokuRec & Tok.TokuNum() = Rec.BabaNo & Rec.Kyori & Rec.TrackCD & Rec.TokuNum Or TokuRec & "0000" = Rec.BabaNo & Rec.Kyori & Rec.TrackCD & Rec.TokuNum Then
                With xlSheet
                    .Range("A1").Value = Rec.JvDate
                    .Range("A2").Value = Rec.RecKubun
                    .Range("A3").Value = Rec.Time
                    .Range("A4").Value = Rec.Kisi(1)
                    .Range("B4").Value = Rec.Futan(1)
                End With
            End If
        End If
    End Sub
End Module
