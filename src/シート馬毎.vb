''' <summary>
''' Builds one Excel sheet per checked race from the rows of frmMain.ListView2. Excel_UMA_SEI opens
''' the data files named by the first row's key and opens a workbook through GetExcel each time a
''' row's key changes. For each checked row it reads the race into Den and Rec, then calls Sheet_Uma
''' on the sheet whose index is the race number. Sheet_Uma first calls Sheet_Den for the runner
''' header and record block, then writes each runner's row, that runner's past-run table and a rank
''' column. The module-level readers are opened at the start of Excel_UMA_SEI and closed at its end,
''' so the two sheet routines work only in between.
''' </summary>
Module シート馬毎
    ''' <summary>
    ''' Den reads RA.txt and Denj reads RA.jra; Sei reads SE.txt and Seij reads SE.jra. All are
    ''' shared with Sheet_Uma and Sheet_Den and are set back to Nothing once Excel_UMA_SEI finishes.
    ''' </summary>
    Dim Den, Denj As vDen
    Dim Sei, Seij As vSei
    ''' <summary>
    ''' Uma reads UM.jra and Rec reads RC.txt. Both are read at the same indexes as Sei and Den.
    ''' </summary>
    Dim Uma As vUma
    Dim Rec As vRec


    ''' <summary>
    ''' Sets the value directly, so ReadCount must stay between the bar's Minimum and the Maximum
    ''' set in Excel_UMA_SEI, or the control throws.
    ''' </summary>
    Sub ProgressBar(ByVal ReadCount As Integer)
        frmMain.ToolStripProgressBar1.Value = ReadCount
    End Sub
    Sub StatusBarText(ByVal Text As String)
        ' The four leading spaces pad the text away from the label's left edge.
        frmMain.ToolStripStatusLabel3.Text = Space(4) & Text
    End Sub
    ''' <summary>
    ''' Walks the list twice. The first pass only decides whether any checked row has a nonzero
    ''' count; the second pass writes the sheets and unchecks each row. It ends by saving every
    ''' workbook it opened and putting Excel back into its normal mode.
    ''' </summary>
    Public Sub Excel_UMA_SEI()
        Dim T As Integer = 0
        Dim wDATE As Date = Now
        Dim lvList As ListView = frmMain.ListView2
        Dim ToolProgressBar As ToolStripProgressBar = frmMain.ToolStripProgressBar1

        Dim CkCount As Integer = 0
        Dim RaceNo As Integer = 0
        Dim T1 As Integer = 0
        Dim Start As Integer
        Dim Finish As Integer

        frmMain.ToolStripStatusLabel4.Text = ""

        'ラジオボタンレース毎のカウント
        With lvList.Items
            ' An empty list returns before any file or workbook is opened.
            If .Count = 0 Then Exit Sub
            ' Sums SubItems(4) over the checked rows. For example, two checked rows holding 12 and
            ' 0 give 12, so the work goes on; all zeros, or nothing checked, returns here.
            For T = 0 To .Count - 1
                If .Item(T).Checked = True Then
                    CkCount += intVal(.Item(T).SubItems(4).Text)
                End If
            Next

            If CkCount = 0 Then
                Exit Sub
            End If
            Den = New vDen
            Sei = New vSei
            Uma = New vUma
            Rec = New vRec

            Denj = New vDen
            Seij = New vSei


            Dim XlFileName As String = ""

            ' Every data file is picked by the first row's SubItems(7). Its first four characters
            ' choose the subfolder under both xlsPath and DenPath, so checked rows with a
            ' different key still read these same files.
            Dim wKey As String = .Item(0).SubItems(7).Text

            Dim xlsDir As String = xlsPath & Left(wKey, 4) & "\"

            Dim vPath As String = DenPath & "Den\" & Left(wKey, 4) & "\" & wKey

            Den.Jv_Open(vPath & "RA.txt")
            Sei.Jv_Open(vPath & "SE.txt")
            Uma.Jv_Open(vPath & "UM.jra")

            Denj.Jv_Open(vPath & "RA.jra")
            Seij.Jv_Open(vPath & "SE.jra")

            Rec.Jv_Open(vPath & "RC.txt")

            ' CkCount is reused here as the last row index.
            CkCount = .Count - 1
            wKey = ""
            ToolProgressBar.Value = 0
            ' The bar's Maximum comes from the last row's SubItems(9). SubItems(9) values written
            ' at the end of each pass must not exceed it.
            ToolProgressBar.Maximum = intVal(.Item(CkCount).SubItems(9).Text)

            Dim T2 As Integer = 0
            Dim XlFileNames() As String = Nothing
            For T = 0 To CkCount
                ' Lets the form repaint and handle input during the long loop.
                DoEvents()
                If .Item(T).Checked = True Then
                    ' A new workbook is opened only when SubItems(7) joined with the row text
                    ' differs from the previous checked row. For example, row texts A, A, B under
                    ' one key give two workbooks, named from the key plus A and the key plus B,
                    ' each ending in UM.xlsx.
                    If wKey <> .Item(T).SubItems(7).Text & .Item(T).Text Then
                        wKey = .Item(T).SubItems(7).Text & .Item(T).Text
                        StatusBarText("エクセル捕捉。。。")

                        ' Slot 0 of XlFileNames stays empty and names start at index 1, which is
                        ' why the save loop starts at 1.
                        T2 += 1
                        ReDim Preserve XlFileNames(0 To T2)
                        XlFileNames(T2) = wKey & "UM.xlsx"
                        GetExcel(xlsDir, wKey & "UM.xlsx", 2)
                        ' A reported Excel version below 12 ends the row loop early. Any workbooks
                        ' already listed are still saved below.
                        If xlApp.Application.Version < 12 Then
                            Exit For
                        End If

                        ' Screen redraw and automatic calculation stay off while cells are
                        ' written. Both are turned back on after the save loop.
                        xlApp.Application.ScreenUpdating = False
                        xlApp.Application.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual
                    End If
                    ' Rows are written only while an Excel process is running. Otherwise the row
                    ' is just unchecked.
                    If System.Diagnostics.Process.GetProcessesByName("Excel").Length > 0 Then
                        ' Start and Finish are the first and last Sei/Uma record indexes for this
                        ' race. Sheet_Uma loops over exactly that range.
                        Start = intVal(.Item(T).SubItems(8).Text)
                        Finish = intVal(.Item(T).SubItems(9).Text)
                        frmMain.Text = .Item(T).Text & " " & .Item(T).SubItems(1).Text & " " & Trim(.Item(T).SubItems(3).Text & " " & .Item(T).SubItems(2).Text)
                        ' The Den record index is the list index plus one, so list rows and RA.txt
                        ' records must line up one to one. Rec is then positioned by the key that
                        ' Den supplies.
                        Den.Jv_READ(T + 1)
                        Rec.Jv_READ(Den.RecKEY)
                        T1 = intVal(Den.Tosu)
                        RaceNo = intVal(.Item(T).SubItems(1).Text)
                        If Sei.FileExists = True Then
                            ' RaceNo is the race number and is used as the sheet index, so the
                            ' workbook needs at least that many sheets.
                            Sheet_Uma(RaceNo, Start, Finish)
                        End If
                    End If
                    ' Unchecking the row means running this again skips races already written.
                    .Item(T).Checked = False
                End If
                ' Progress advances for unchecked rows too, using each row's SubItems(9).
                ProgressBar(intVal(.Item(T).SubItems(9).Text))
            Next

            ' Each workbook is saved by the file name it was opened under.
            For T = 1 To XlFileNames.Length - 1
                wKey = XlFileNames(T)
                xlApp.Workbooks(wKey).Save()
            Next

            xlApp.Application.ScreenUpdating = True
            xlApp.Application.Visible = True
            xlApp.Application.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationAutomatic
            ' Every reader is closed before the references are dropped, for both the .txt and the
            ' .jra files.
            Den.Jv_Close()
            Sei.Jv_Close()
            Uma.Jv_Close()
            Rec.Jv_Close()

            Denj.Jv_Close()
            Seij.Jv_Close()

            Den = Nothing
            Sei = Nothing
            Uma = Nothing
            Rec = Nothing

            Denj = Nothing
            Seij = Nothing

            Err_Check()
        End With

        frmMain.Text = SoftText & SoftVersion
        ' Elapsed time since the start. For example, 75 seconds shows as 00:01:15.
        Dim wDiff As TimeSpan = Now.Subtract(wDATE)
        StatusBarText(wDiff.ToString("hh\:mm\:ss"))
        System.GC.Collect()
    End Sub

    ''' <summary>
    ''' Clears sheet RaceNo and writes the race header in rows 1 to 4. Sheet_Den then adds the row-6
    ''' header, and each runner gets row horse number + 6. Below the runner table, each runner gets
    ''' a block: a count-label row, a summary row, a column-header row and one row per past run. The
    ''' past runs are found by scanning all of Seij for that runner's KettoNo. Last, a score per
    ''' runner is computed from Uma and ranked into columns A and B.
    ''' </summary>
    Private Sub Sheet_Uma(ByVal RaceNo As Integer, ByVal Start As Integer, ByVal Finish As Integer)
        Dim T As Integer = 0
        Dim T2 As Integer, T3 As Integer
        Dim ColumnW() As String
        Dim TosuMax As Integer
        Dim UmaRanking(,) As Double
        Dim LastWak As Integer
        Dim WakStart() As Integer
        With xlApp.ActiveWorkbook.Sheets(RaceNo)
            ' Wipes earlier contents and fills every cell with colour index 2, so a rerun on the
            ' same sheet starts clean.
            .Cells.Clear()
            .Cells.Interior.ColorIndex = 2

            .Select()
            .Range("B1:D4,H1:K4").HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
            .Range("C1").Value = Den.Baba
            .Range("D1").Value = Den.Race
            .Range("E1").Value = CDate(Den.JvDate).ToString("yy年MM月dd日")
            .Range("C2").Value = Den.Kaiji & "回"
            .Range("D2").Value = Den.Nichi & "日"
            .Range("C3").Value = "発走"
            .Range("D3").Value = Den.HassoTime
            .Range("E2").Value = Trim(Den.Sara)
            .Range("E3").Value = Trim(Den.Hondai)
            .Range("H1").Value = "条件"
            .Range("H2").Value = "距離"
            .Range("H3").Value = "馬場"
            .Range("H4").Value = "廻り"
            .Range("I1").Value = Den.ClassRA
            .Range("I2").Value = Den.Kyori
            .Range("I3").Value = Den.TrackRyaku
            .Range("I4").Value = Den.TrackRL
            .Range("J1").Value = Den.Juryo
            .Range("J2").Value = Trim(Den.Course)
            ' The K2 caption appears only when a course value exists.
            If Trim(Den.Course) <> "" Then
                .Range("K2").Value = "ｺｰｽ"
            End If
            .Range("J3").Value = Den.Tenki
            .Range("K3").Value = Trim(Den.JotaiSiba & Den.JotaiDirt)
            .Range("J4").Value = "頭数"
            .Range("K4").Value = Den.Tosu

            '我らの青い空////////Width
            ReDim ColumnW(0 To 34)
            ColumnW(0) = ""
            ColumnW(1) = "012"
            ColumnW(2) = "006"
            ColumnW(3) = "004"
            ColumnW(4) = "004"
            ColumnW(5) = "015"

            ColumnW(6) = "008"
            ColumnW(7) = "004"
            ColumnW(8) = "004"
            ColumnW(9) = "006"
            ColumnW(10) = "005"

            ColumnW(11) = "004"
            ColumnW(12) = "004"
            ColumnW(13) = "004"
            ColumnW(14) = "007"
            ColumnW(15) = "005"

            ColumnW(16) = "005"
            ColumnW(17) = "004"
            ColumnW(18) = "004"
            ColumnW(19) = "004"
            ColumnW(20) = "004"

            ColumnW(21) = "004"
            ColumnW(22) = "004"
            ColumnW(23) = "004"
            ColumnW(24) = "010"
            ColumnW(25) = "005"

            ColumnW(26) = "004"
            ColumnW(27) = "004"
            ColumnW(28) = "012"
            ColumnW(29) = "004"
            ColumnW(30) = "007"

            ColumnW(31) = "005"
            ColumnW(32) = "005"
            ColumnW(33) = "015"
            ColumnW(34) = "015"



            ' Setting ColumnWidth on a row-6 cell widens that whole column, covering columns 1 to
            ' 34.
            For T = 1 To ColumnW.Length - 1
                .Cells(6, T).ColumnWidth = Val(ColumnW(T))
            Next
        End With

        Dim Row, RowEnd, Column As Integer
        Row = 0
        Column = 0
        TosuMax = intVal(Den.Tosu)
        ' The first runner block's header row sits two rows below the runner table. For example,
        ' 16 runners fill rows 7 to 22, so RowEnd is 26; the count labels go on row 24 and the
        ' summary on row 25.
        RowEnd = 8 + TosuMax + 2

        ' ColumnW is reused for the past-run captions, with index n written to column n of each
        ' block's header row.
        ReDim ColumnW(0 To 34)
        ColumnW(0) = ""
        ColumnW(1) = "出走日" '3
        ColumnW(2) = "間隔"
        ColumnW(3) = "馬場"
        ColumnW(4) = "発走"
        ColumnW(5) = "特別"

        ColumnW(6) = "条件" '8
        ColumnW(7) = "外回"
        ColumnW(8) = "状態"
        ColumnW(9) = "距離"
        ColumnW(10) = "頭数"

        ColumnW(11) = "着順" '13
        ColumnW(12) = "人気"
        ColumnW(13) = "入線"
        ColumnW(14) = "タイム"
        ColumnW(15) = "着差"
        ColumnW(16) = "上り"

        ColumnW(17) = "１角" '19
        ColumnW(18) = "２角"
        ColumnW(19) = "３角"
        ColumnW(20) = "４角"
        ColumnW(21) = "脚質"

        ColumnW(22) = "枠" '24
        ColumnW(23) = "馬"
        ColumnW(24) = "騎手"
        ColumnW(25) = "斤量"
        ColumnW(26) = "見習"
        ColumnW(27) = "Ｂ"

        ColumnW(28) = "異常" '31
        ColumnW(29) = "DM"
        ColumnW(30) = "ﾏｲﾆﾝｸﾞ"
        ColumnW(31) = "誤差+"
        ColumnW(32) = "誤差-"

        ColumnW(33) = "１(２)着馬"
        ColumnW(34) = "１(２)着馬"

        ' UmaRanking is indexed by horse number. Column 1 gets the number and column 2 the score;
        ' runners never scored keep 0.
        ReDim UmaRanking(TosuMax, 3)

        ReDim WakStart(18)
        LastWak = 0
        T2 = 0

        ' Sheet_Den writes the row-6 header, borders and the record block before the runner rows
        ' are filled.
        Sheet_Den(RaceNo)
        With xlApp.ActiveWorkbook.Sheets(RaceNo)
            For T = Start To Finish
                DoEvents()
                Sei.Jv_READ(T)
                ' Records whose horse number is not positive are skipped entirely, with no row,
                ' block or score.
                T3 = intVal(Sei.Uma)
                If T3 > 0 Then

                    ProgressBar(T)
                    StatusBarText(T3.ToString("00 / ") & TosuMax.ToString("00 ") & Sei.Bamei)

                    ' Each time the Wak value changes from the previous runner, T2 counts up and
                    ' WakStart records the horse number. For example, Wak 1, 1, 2 gives
                    ' WakStart(1) = 1 and WakStart(2) = 3.
                    If LastWak <> Val(Sei.Wak) Then
                        T2 += 1
                        LastWak = intVal(Sei.Wak)
                        WakStart(T2) = T3
                    End If

                    ' Horse number + 6 puts horse 1 on row 7, just under the row-6 header. The
                    ' fill and font colours come from Sheet_Color and Sheet_Font for the Wak
                    ' value.
                    .Range("C" & CStr(T3 + 6)).Interior.ColorIndex = シートエクセル.Sheet_Color(intVal(Sei.Wak))
                    .Range("C" & CStr(T3 + 6)).Font.ColorIndex = シートエクセル.Sheet_Font(intVal(Sei.Wak))
                    .Range("C" & CStr(T3 + 6)).Value = Sei.Wak
                    .Range("D" & CStr(T3 + 6)).Value = Sei.Uma
                    .Range("E" & CStr(T3 + 6)).Value = Sei.Bamei
                    .Range("F" & CStr(T3 + 6)).Value = Sei.Kisi
                    .Range("G" & CStr(T3 + 6)).Value = Sei.Futan
                    .Range("H" & CStr(T3 + 6)).Value = Sei.Sex & Sei.Age


                    ' Result columns are filled only when DataKubun is "7". A weight of "000"
                    ' writes the ﾄﾘｹｼ text in column M instead of the results.
                    If Den.DataKubun = "7" Then
                        If Sei.Batai = "000" Then
                            .Range("M" & CStr(T3 + 6)).Value = "  ﾄﾘｹｼ"
                        Else
                            .Range("J" & CStr(T3 + 6)).Value = Sei.Batai
                            .Range("K" & CStr(T3 + 6)).Value = Sei.Zogen
                            .Range("L" & CStr(T3 + 6)).Value = Sei.Ninki
                            .Range("M" & CStr(T3 + 6)).Value = Sei.ChakuKakutei
                            .Range("N" & CStr(T3 + 6)).Value = Sei.Time
                            .Range("O" & CStr(T3 + 6)).Value = Sei.Odds
                            .Range("P" & CStr(T3 + 6)).Value = Sei.ChakuNyusen
                            .Range("Q" & CStr(T3 + 6)).Value = Sei.HaronTimeL3
                            .Range("R" & CStr(T3 + 6)).Value = Sei.TimeDiff
                            .Range("S" & CStr(T3 + 6)).Value = Sei.Kyakusitu
                            .Range("T" & CStr(T3 + 6)).Value = Sei.Ijo
                        End If
                    End If

                    ' The caption row is written again at the top of every runner's block.
                    For Column = 1 To ColumnW.Length - 1
                        .Cells(RowEnd, Column).Value = ColumnW(Column)
                    Next

                    ' The row above the captions holds the runner's own details. The row above
                    ' that holds the count labels whose values are filled in after the scan.
                    .Cells(RowEnd - 1, 1).Value = Sei.Bamei
                    .Cells(RowEnd - 1, 2).Value = Sei.Wak & "枠"
                    .Cells(RowEnd - 1, 3).Value = Sei.Uma & "番"
                    .Cells(RowEnd - 1, 4).Value = Sei.Minarai
                    .Cells(RowEnd - 1, 5).Value = Sei.Kisi
                    .Cells(RowEnd - 1, 6).Value = Sei.Futan
                    .Cells(RowEnd - 1, 7).Value = Sei.Sex
                    .Cells(RowEnd - 1, 8).Value = Sei.Age
                    .Cells(RowEnd - 1, 9).Value = Sei.Chok
                    .Cells(RowEnd - 1, 11).Value = Sei.Tozai
                    .Cells(RowEnd - 1, 12).Value = Sei.Keiro
                    .Cells(RowEnd - 1, 13).Value = Sei.Blinker
                    .Cells(RowEnd - 2, 14).Value = "戦"
                    .Cells(RowEnd - 2, 15).Value = "１着"
                    .Cells(RowEnd - 2, 16).Value = "２着"
                    .Cells(RowEnd - 2, 17).Value = "３着"
                    .Cells(RowEnd - 2, 18).Value = "着外"

                    .Range(.Cells(RowEnd - 1, 2), .Cells(RowEnd - 1, 8)).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
                    .Range(.Cells(RowEnd - 1, 11), .Cells(RowEnd - 1, 13)).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
                    .Range(.Cells(RowEnd - 2, 14), .Cells(RowEnd - 2, 18)).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter


                    Row = 0
                    Dim Chaku1 As Integer = 0
                    Dim Chaku2 As Integer = 0
                    Dim Chaku3 As Integer = 0
                    ' JvLine is reset to 1 for each runner, so every runner's scan covers Seij
                    ' from its first record.
                    Dim JvLine As Integer = 1
                    Dim wKyousokuKey As String

                    wKyousokuKey = Den.JvDate
                    For t9 As Integer = JvLine To Seij.Count
                        DoEvents()
                        Seij.Jv_READ(t9)
                        ' Only Seij records with the same KettoNo as the current runner become
                        ' rows, in Seij record order.
                        If Sei.KettoNo = Seij.KettoNo Then

                            JvLine = t9
                            Row += 1

                            If wKyousokuKey <> "" Then
                                If Row = 1 Then
                                    .Range("I" & CStr(T3 + 6)).Value = 計算.Lotetion(Seij.JvDate, wKyousokuKey)
                                End If
                                .Cells(RowEnd + Row, 2).Value = 計算.Lotetion(Seij.JvDate, wKyousokuKey)
                            End If

                            wKyousokuKey = Seij.JvDate
                            .Cells(RowEnd + Row, 1).Value = Seij.JvDate
                            .Cells(RowEnd + Row, 3).Value = Seij.Baba
                            .Cells(RowEnd + Row, 4).Value = Seij.Race

                            .Cells(RowEnd + Row, 11).Value = Seij.ChakuKakutei
                            .Cells(RowEnd + Row, 12).Value = Seij.Ninki
                            .Cells(RowEnd + Row, 13).Value = Seij.ChakuNyusen

                            .Cells(RowEnd + Row, 14).Value = Seij.Time
                            .Cells(RowEnd + Row, 15).Value = Seij.TimeDiff
                            .Cells(RowEnd + Row, 16).Value = Seij.HaronTimeL3

                            .Cells(RowEnd + Row, 17).Value = Seij.Corner(1)
                            .Cells(RowEnd + Row, 18).Value = Seij.Corner(2)
                            .Cells(RowEnd + Row, 19).Value = Seij.Corner(3)
                            .Cells(RowEnd + Row, 20).Value = Seij.Corner(4)
                            .Cells(RowEnd + Row, 21).Value = Seij.Kyakusitu

                            ' A Wak of "0" leaves the cell empty.
                            If Seij.Wak <> "0" Then
                                .Cells(RowEnd + Row, 22).Value = Seij.Wak
                            End If
                            .Cells(RowEnd + Row, 23).Value = Seij.UmaNo()
                            .Cells(RowEnd + Row, 24).Value = Seij.Kisi
                            .Cells(RowEnd + Row, 25).Value = Seij.Futan
                            .Cells(RowEnd + Row, 26).Value = Seij.Minarai
                            .Cells(RowEnd + Row, 27).Value = Seij.Blinker
                            .Cells(RowEnd + Row, 28).Value = Seij.Ijo
                            .Cells(RowEnd + Row, 29).Value = Seij.DataMiningRank
                            .Cells(RowEnd + Row, 30).Value = Seij.DataMiningTime
                            .Cells(RowEnd + Row, 31).Value = Seij.DataMiningGosaP
                            .Cells(RowEnd + Row, 32).Value = Seij.DataMiningGosaM
                            .Cells(RowEnd + Row, 33).Value = Seij.ChakuWinName(1)
                            .Cells(RowEnd + Row, 34).Value = Seij.ChakuWinName(2)

                            ' Val of a blank or non-numeric finish gives 0. That run counts as
                            ' neither 1st, 2nd nor 3rd, so it lands in the 着外 total. Chaku1,
                            ' Chaku2 and Chaku3 hold the 1st, 2nd and 3rd counts.
                            Dim Chak As Double = Val(Seij.ChakuKakutei)
                            If Chak = 1 Then
                                Chaku1 += 1
                                ' Finishes of 1st, 2nd and 3rd get fills 38, 34 and 36. Only first
                                ' favourite (人気 1) gets a fill, colour 40.
                                .Cells(RowEnd + Row, 11).Interior.ColorIndex = 38
                            ElseIf Chak = 2 Then
                                Chaku2 += 1
                                .Cells(RowEnd + Row, 11).Interior.ColorIndex = 34
                            ElseIf Chak = 3 Then
                                Chaku3 += 1
                                .Cells(RowEnd + Row, 11).Interior.ColorIndex = 36
                            End If

                            Dim Ninki1 As Double = Val(Seij.Ninki)
                            If Ninki1 = 1 Then
                                .Cells(RowEnd + Row, 12).Interior.ColorIndex = 40
                            ElseIf Ninki1 = 2 Then
                            ElseIf Ninki1 = 3 Then
                            End If

                            ' Denj is read at the same index as Seij. Race details are written
                            ' only when both records carry the same DateBabaRace, so the two .jra
                            ' files must line up by record index.
                            Denj.Jv_READ(t9)
                            If Seij.DateBabaRace = Denj.DateBabaRace Then

                                .Cells(RowEnd + Row, 5).Value = Denj.Ryakusyo6
                                .Cells(RowEnd + Row, 6).Value = Denj.ClassRA
                                .Cells(RowEnd + Row, 7).Value = Denj.TrackUchiSoto
                                .Cells(RowEnd + Row, 8).Value = Trim(Denj.JotaiSiba & Denj.JotaiDirt)
                                .Cells(RowEnd + Row, 9).Value = Denj.TrackRyaku & Denj.Kyori
                                .Cells(RowEnd + Row, 10).Value = Denj.Tosu

                            End If

                        End If
                    Next


                    ' The caption row gets centred white text on fill 39, matching the row-6
                    ' header from Sheet_Den.
                    .Range(.Cells(RowEnd, 1), .Cells(RowEnd, 34)).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
                    .Range(.Cells(RowEnd, 1), .Cells(RowEnd, 34)).Interior.ColorIndex = 39
                    .Range(.Cells(RowEnd, 1), .Cells(RowEnd, 34)).Font.ColorIndex = 2
                    ' SelectCell is the range that the シートエクセル border routines draw on, so it is
                    ' set before each BorderIn/BorderOut call.
                    SelectCell = .Range(.Cells(RowEnd, 1), .Cells(RowEnd, 34))
                    シートエクセル.BorderIn(1)
                    シートエクセル.BorderOut(1)

                    '罫線
                    If Row > 0 Then
                        .Cells(RowEnd - 1, 14).Value = Row
                        .Cells(RowEnd - 1, 15).Value = Chaku1
                        .Cells(RowEnd - 1, 16).Value = Chaku2
                        .Cells(RowEnd - 1, 17).Value = Chaku3
                        .Cells(RowEnd - 1, 18).Value = Row - (Chaku1 + Chaku2 + Chaku3)

                        ' The 着差 and 上り columns show one decimal place.
                        .Range(.Cells(RowEnd + 1, 15), .Cells(RowEnd + Row, 16)).NumberFormatLocal = "0.0"

                        .Range(.Cells(RowEnd + 1, 1), .Cells(RowEnd + Row, 4)).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
                        .Range(.Cells(RowEnd + 1, 6), .Cells(RowEnd + Row, 14)).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
                        .Range(.Cells(RowEnd + 1, 17), .Cells(RowEnd + Row, 30)).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
                        SelectCell = .Range(.Cells(RowEnd + 1, 1), .Cells(RowEnd + Row, 34))
                        ' A single past-run row gets inside borders of style 1; two or more get
                        ' style 2.
                        If Row = 1 Then
                            シートエクセル.BorderIn(1)
                        Else
                            シートエクセル.BorderIn(2)
                        End If
                        SelectCell = .Range("A" & CStr(RowEnd + 1) & ":AH" & CStr(RowEnd + Row))
                        シートエクセル.BorderOut(1)
                        SelectCell = .Range(.Cells(RowEnd + 1, 35), .Cells(RowEnd + Row, 36))
                        '罫線
                    End If

                    ' The next block starts four rows below the last past-run row. For example,
                    ' RowEnd 26 with 5 runs gives 35: runs on rows 27 to 31, a blank row 32,
                    ' labels on 33, summary on 34, captions on 35.
                    RowEnd += Row + 4
                    ' Uma is read at the same index as Sei, and the score is set only when the
                    ' KettoNo values match. For example, earnings of 3000 over a count difference
                    ' of 10 at age 3 give 100.
                    Uma.Jv_READ(T)
                    If Sei.KettoNo = Uma.KettoNo Then
                        ' For a 障 race the score uses jump earnings over Total_ALL minus
                        ' Total_Heichi. Otherwise it uses flat earnings over Total_ALL minus
                        ' Total_Jump.
                        If Den.TrackRyaku = "障" Then
                            UmaRanking(T3, 2) = intVal(Uma.RuikeiSyutokuSyogai) / (Uma.Total_ALL() - Uma.Total_Heichi) / Val(Sei.Age)
                            UmaRanking(T3, 1) = T3
                        Else
                            UmaRanking(T3, 2) = intVal(Uma.RuikeiSyutokuHeichi) / (Uma.Total_ALL - Uma.Total_Jump) / Val(Sei.Age)
                            UmaRanking(T3, 1) = T3
                        End If
                    End If
                End If
            Next

            ' Rank is 1 plus the number of other runners with a larger positive score, so ties
            ' share a rank. For example, scores 100, 250 and 100 give ranks 2, 1 and 2. Runners
            ' with no positive score get nothing in columns A and B.
            For T = 1 To TosuMax
                T2 = 1
                Dim bAllResut As Double = UmaRanking(T, 2)
                If UmaRanking(T, 2) > 0 Then
                    For T3 = 1 To TosuMax
                        Dim bResult As Double = UmaRanking(T3, 2)
                        If bAllResut < bResult And bResult > 0 And T <> T3 Then
                            T2 += 1
                        End If
                    Next
                End If

                If UmaRanking(T, 2) > 0 Then
                    ' The score is written as grouped text with no decimals; for example, 2500
                    ' shows as 2,500.
                    .Range("A" & CStr(T + 6)).Value = bAllResut.ToString("#,###")
                    .Range("B" & CStr(T + 6)).Value = T2
                End If
            Next

        End With
    End Sub

    ''' <summary>
    ''' Writes the 20 captions across row 6 and draws borders over the runner rows 7 to Tosu+6. When
    ''' the record file exists, it fills the record block in A1:B4 from the Rec record chosen in
    ''' Excel_UMA_SEI.
    ''' </summary>
    Private Sub Sheet_Den(ByVal RaceNo As Integer)
        StatusBarText("レースシート。。。")
        Dim T As Integer
        Dim ColumnW() As String
        Dim TosuMax As Integer
        Dim Rec_Keys As String

        TosuMax = intVal(Den.Tosu)

        ' The captions carry trailing padding, which is trimmed when each one is written.
        ReDim ColumnW(0 To 20)
        ColumnW(0) = ""
        ColumnW(1) = "Prize "
        ColumnW(2) = "Winner"

        ColumnW(3) = "枠　　"
        ColumnW(4) = "馬　　"
        ColumnW(5) = "馬名　"
        ColumnW(6) = "騎手　"
        ColumnW(7) = "斤量　"
        ColumnW(8) = "性年　"


        ColumnW(9) = "間隔"
        ColumnW(10) = "馬体重"
        ColumnW(11) = "増減　"
        ColumnW(12) = "人気　"
        ColumnW(13) = "着順　"
        ColumnW(14) = "タイム"
        ColumnW(15) = "単勝　"
        ColumnW(16) = "入線　"
        ColumnW(17) = "上り　"
        ColumnW(18) = "着差　"

        ColumnW(19) = "脚質　"
        ColumnW(20) = "異常　"

        ' The sheet is also kept in the shared xlSheet, not only used in this With block.
        xlSheet = xlApp.ActiveWorkbook.Sheets(RaceNo)
        With xlSheet
            For T = 1 To ColumnW.Length - 1
                DoEvents()
                .Cells(6, T).Value = ColumnW(T).Trim
            Next
            .Range("A6:T6").HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
            ' White text on fill 39 matches the past-run caption rows written by Sheet_Uma.
            .Range(.Range("A6"), .Range("T6")).Font.ColorIndex = 2
            .Range(.Range("A6"), .Range("T6")).Interior.ColorIndex = 39
            シートエクセル.SelectCell = .Range("A6:T6")
            シートエクセル.BorderIn(1)
            シートエクセル.BorderOut(1)

            シートエクセル.SelectCell = .Range("A7:T" & CStr(TosuMax + 6))
            シートエクセル.BorderIn(2)
            シートエクセル.BorderOut(1)

            .Range("A1:B4").HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
            .Range("B7:D" & CStr(TosuMax + 6)).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
            .Range("F7:N" & CStr(TosuMax + 6)).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
            .Range("P7:S" & CStr(TosuMax + 6)).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
            ' Column Q holds 上り and shows one decimal place.
            .Range("Q7:Q" & CStr(TosuMax + 6)).NumberFormatLocal = "0.0"

            If Rec.FileExists Then
                StatusBarText("レコード読込中。。。")
                ' The first comparison needs the record to carry this race's TokuNum as well as
                ' the same BabaNo, Kyori and TrackCD.
                Rec_Keys = Den.BabaNo & Den.Kyori & Den.TrackCD
                ' The second comparison takes the course record (TokuNum 0000) of the same BabaNo,
                ' Kyori and TrackCD.
                If Rec_Keys & Den.TokuNum = Rec.BabaNo & Rec.Kyori & Rec.TrackCD & Rec.TokuNum Or
                Rec_Keys & "0000" = Rec.BabaNo & Rec.Kyori & Rec.TrackCD & Rec.TokuNum Then
                    ' The record block holds the date, kind and time down column A, with the first
                    ' Kisi in A4 and the first Futan beside it in B4.
                    .Range("A1").Value = Rec.JvDate
                    .Range("A2").Value = Rec.RecKubun
                    .Range("A3").Value = Rec.Time
                    .Range("A4").Value = Rec.Kisi(1)
                    .Range("B4").Value = Rec.Futan(1)
                End If
            End If
        End With
    End Sub

End Module
