' Builds Excel race sheets from the rows checked in frmMain.ListView2. Excel_RACE creates the
' module's record readers and opens them on one set of RA, SE, UM and RC files, chosen by the
' first list row's key. It then walks the checked rows. For each new key it gets a workbook and
' rebuilds the sheet-13 headers with Sheet_Seiseki. For each race it reads the race record and
' calls Sheet_Den for the layout, then Sheet_SE_INFO for the runner data. The readers are module
' state: the sheet routines only work between their creation and their release at the end of
' Excel_RACE.
Imports Microsoft.Office.Interop

Module シートレース
    ''' <summary>
    ''' Module-level readers shared by all routines here. Excel_RACE creates and opens them before
    ''' any sheet routine runs, and sets them back to Nothing afterwards.
    ''' </summary>
    Dim Den As vDen
    ''' <summary>
    ''' Denj and Seij are opened on the .jra RA and SE files. Sheet_SE_INFO reads both at the same
    ''' index k, pairing each past run with a race record.
    ''' </summary>
    Dim Denj As vDen
    Dim Sei As vSei
    Dim Seij As vSei
    ''' <summary>
    ''' Opened on UM.jra. Sheet_SE_INFO reads it at the same index as Sei and uses it only when the
    ''' two KettoNo values agree.
    ''' </summary>
    Dim Uma As vUma
    ''' <summary>
    ''' Opened on RC.txt. Excel_RACE positions it with Den.RecKEY for each race before Sheet_Den
    ''' compares its course fields.
    ''' </summary>
    Dim Rec As vRec

    ''' <summary>
    ''' Sets the bar value directly, so the value must lie between 0 and the Maximum that Excel_RACE
    ''' takes from column 9 of the last list row, or the control throws.
    ''' </summary>
    Private Sub ProgressBar(ReadCount As Integer)
        frmMain.ToolStripProgressBar1.Value = ReadCount
    End Sub

    ''' <summary>
    ''' Prefixes four spaces. Each stage calls this with its name, and Excel_RACE ends by writing
    ''' the elapsed time through it.
    ''' </summary>
    Private Sub StatusBarText(Text As String)
        frmMain.ToolStripStatusLabel3.Text = Space(4) & Text
    End Sub

    ''' <summary>
    ''' Entry point for a run. It returns without opening anything if the list is empty or the
    ''' checked rows sum to zero in column 4. Otherwise it processes each checked row in list order,
    ''' unchecks it, saves every workbook it touched, restores Excel's screen and calculation
    ''' settings, closes the readers and shows the elapsed time.
    ''' </summary>
    Public Sub Excel_RACE()
        Dim i As Integer = 0
        Dim TotalWak As Integer = 0
        Dim WakChk As Integer = 0

        Dim xlFiles As Integer = 0
        Dim TenkaiRace As Integer = 0
        Dim TargetRace As String = ""
        Dim KaisaiDate As String
        Dim KaisaiJV As String
        Dim CSV_Path1 As String

        Dim xlSheetName As Integer = 0

        Dim xlFileName() As String = Nothing

        Dim Elapsed As System.TimeSpan
        Dim dtBegin As Date
        Dim view As ListView = frmMain.ListView2
        Dim tlstProgress As ToolStripProgressBar = frmMain.ToolStripProgressBar1
        Dim tlstProgLabel As ToolStripStatusLabel = frmMain.ToolStripStatusLabel4

        dtBegin = Now
        tlstProgLabel.Text = ""

        'チェックが１つ（以上）あるか確認
        With view.Items
            ' An empty list ends the run before any reader is created.
            If .Count = 0 Then Exit Sub
            ' TotalWak is used here only as a gate. It is the sum of column 4 over the checked
            ' rows, so a run with nothing checked, or with only zeros there, stops at the next
            ' test. Later it is reused for the runner count.
            For i = 0 To .Count - 1
                If .Item(i).Checked = True Then
                    TotalWak = TotalWak + intVal(.Item(i).SubItems.Item(4).Text)
                End If
            Next
            If TotalWak = 0 Then Exit Sub

            ' The readers are created only after the gate, so an early exit opens no files.
            Den = New vDen
            Sei = New vSei
            Uma = New vUma
            Rec = New vRec

            Denj = New vDen
            Seij = New vSei

            KaisaiJV = ""

            'レース馬No取得
            TargetRace = .Item(0).SubItems.Item(7).Text
            '開催日付設定
            KaisaiDate = xlsPath & Left(TargetRace, 4) & "\"
            'ＪＶファイルオープン
            CSV_Path1 = DenPath & "Den\" & Left(TargetRace, 4) & "\" & TargetRace
            ' Every reader is opened from the first list row's key, even if that row is unchecked.
            ' For a key K the race file is DenPath & "Den\" & Left(K, 4) & "\" & K & "RA.txt", and
            ' the other files differ only in their suffix. All checked rows must therefore be
            ' served by these same files.
            Den.Jv_Open(CSV_Path1 & "RA.txt")
            Sei.Jv_Open(CSV_Path1 & "SE.txt")
            Uma.Jv_Open(CSV_Path1 & "UM.jra")
            Denj.Jv_Open(CSV_Path1 & "RA.jra")
            Seij.Jv_Open(CSV_Path1 & "SE.jra")

            Rec.Jv_Open(CSV_Path1 & "RC.txt")

            '進捗状況処理
            WakChk = .Count - 1
            ' Clearing the key makes the first checked row always open a workbook.
            TargetRace = ""
            tlstProgress.Value = 0
            ' The bar's maximum is column 9 of the last row. Every column-9 value passed to
            ' ProgressBar, and every index from column 8 to column 9 passed on by Sheet_SE_INFO,
            ' must stay within it.
            tlstProgress.Maximum = intVal(.Item(WakChk).SubItems.Item(9).Text)

            ' The For bound is evaluated once, so reassigning WakChk inside the loop does not
            ' change how many rows are visited.
            For i = 0 To WakChk
                'フォーム・コントロールのイベント発生待ち(Windows "Do Events" 処理)
                DoEvents()

                If .Item(i).Checked = True Then
                    ' Each key is compared only with the previous checked row's key, so rows
                    ' sharing a workbook must be adjacent. A key seen again after another key adds
                    ' its file name a second time.
                    If TargetRace <> .Item(i).SubItems.Item(7).Text & .Item(i).Text Then
                        TargetRace = .Item(i).SubItems.Item(7).Text & .Item(i).Text
                        StatusBarText("エクセル捕捉。。。")
                        xlFiles = xlFiles + 1
                        ' xlFileName is filled from index 1, and index 0 stays Nothing. For that
                        ' reason the save loop below starts at 1.
                        ReDim Preserve xlFileName(xlFiles)
                        xlFileName(xlFiles) = TargetRace & "RA.xlsx"
                        GetExcel(KaisaiDate, TargetRace & "RA.xlsx", 0)
                        ' The loop stops at once if the reported Excel version number is below 12.
                        ' The file name has already been recorded, so the save and cleanup after
                        ' the loop still run.
                        If CDbl(xlApp.Application.Version) < 12 Then Exit For
                        '--------------------------------------------------------------------------------------------------
                        '成績表
                        Sheet_Seiseki()
                        ' Sheet_Seiseki runs before screen updating and automatic calculation are
                        ' switched off. Both settings stay off for the rest of the rows and are
                        ' restored after the loop.
                        xlApp.Application.ScreenUpdating = False
                        xlApp.Application.Calculation = Excel.XlCalculation.xlCalculationManual
                    End If

                    ' Per-race work is done only while some process named Excel exists. Otherwise
                    ' the row is still unchecked and the bar advanced, but no sheet is written.
                    If System.Diagnostics.Process.GetProcessesByName("Excel").Length > 0 Then
                        ' Columns 8 and 9 give the first and last SE record index for this race,
                        ' and they become Start and Finish for Sheet_SE_INFO.
                        WakChk = intVal(.Item(i).SubItems.Item(8).Text)
                        '進捗状況処理
                        TenkaiRace = intVal(.Item(i).SubItems.Item(9).Text)
                        frmMain.Text = .Item(i).Text & " " & .Item(i).SubItems.Item(1).Text & " " & Trim(.Item(i).SubItems.Item(3).Text & " " & .Item(i).SubItems.Item(2).Text)

                        ''-----------------------------------------------------------------------------------------------------
                        'レース
                        Den.Jv_READ(i + 1)
                        '--------------------------------------------------------------------------------------------------
                        '記録取得
                        Rec.Jv_READ(Den.RecKEY)
                        '-------------------------------------------------- ---------------------------------------
                        '頭数取得
                        TotalWak = intVal(Den.Tosu)
                        ' Column 1 gives the worksheet index for this race. Sheet_SE_INFO also
                        ' writes race n to row n + 1 of sheet 13, and Sheet_Seiseki formats rows 1
                        ' to 13 there, which fits race numbers 1 to 12.
                        xlSheetName = intVal(.Item(i).SubItems.Item(1).Text)

                        ''-----------------------------------------------------------------------------------------------------
                        'レース表
                        Sheet_Den(xlSheetName)
                        ''-----------------------------------------------------------------------------------------------------
                        '馬毎シート
                        If Sei.FileExists = True Then
                            ' If the SE file is absent, the sheet keeps only the headers and race
                            ' information written by Sheet_Den.
                            Sheet_SE_INFO(xlSheetName, WakChk, TenkaiRace)
                        End If
                    End If
                    ' Unchecking marks the row as done, so a later run skips it.
                    .Item(i).Checked = False
                End If
                ProgressBar(intVal(.Item(i).SubItems.Item(9).Text))
            Next
            ' xlFileName cannot be Nothing here. The gate guarantees a checked row, and the first
            ' checked row always records a name before anything can end the loop. Each workbook is
            ' looked up by file name among the workbooks Excel has open.
            For i = 1 To xlFileName.Length - 1
                TargetRace = xlFileName(i)
                xlApp.Workbooks.Item(TargetRace).Save()
            Next
            ' Restores the settings switched off per workbook and makes Excel visible to the user.
            xlApp.Application.ScreenUpdating = True
            xlApp.Application.Visible = True
            xlApp.Application.Calculation = Excel.XlCalculation.xlCalculationAutomatic

            ' Each of the six readers opened above is closed and then released, so no sheet
            ' routine may be called after this point in the run.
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
            '-------------------------------------------------------------------------------------------
        End With
        ' Replaces the per-race title set inside the loop.
        frmMain.Text = SoftText & SoftVersion
        Elapsed = Now.Subtract(dtBegin)
        ' The custom format with escaped colons prints only the hours, minutes and seconds fields.
        ' A run of 1 day 2 hours would show as 02:…, because the days are dropped.
        StatusBarText(Elapsed.ToString("hh\:mm\:ss"))

        GC.Collect()
    End Sub

    ''' <summary>
    ''' Prepares one race worksheet. It clears the sheet and writes the row-6 result headers
    ''' (columns 1 to 33) and the race details in A1:O4. It fills Q1:Q5 when the record matches and
    ''' lays out five 25-column past-run blocks (columns 34 to 158). Finally it writes the headers
    ''' for the per-horse statistics (columns 159 to 289). Tos, taken from the race record, sizes
    ''' the runner rows 7 to Tos + 6 that are formatted here for Sheet_SE_INFO to fill.
    ''' </summary>
    Private Sub Sheet_Den(RaceNo As Integer)
        StatusBarText("レースシート。。。")

        Dim wksheet As Excel.Worksheet
        Dim Tos As Integer = intVal(Den.Tosu)
        Dim ColumnCount As Integer
        Dim RowCount1 As Integer
        Dim retLineX As String
        Dim retLineY As String
        Dim HedderName() As String
        Dim ColumnWidth() As String

        ' Index 0 is an empty placeholder so that ColumnCount 1 to 33 indexes directly. The
        ' full-width padding is removed by String.Trim at the write below, since it trims U+3000
        ' as white space.
        HedderName = {"", "枠　　", "馬　　", "馬名　", "騎手　", "斤量　", "性年　", "間隔", "馬体重", "増減　", "人気　", "単勝　", _
            "Prize ", "Winner", "B 　　", "見習　", "毛色　", "調教師", "コード", "コード", "着順　", "入線　", "タイム", "着差　", _
            "上り　", "脚質　", "１角　", "２角　", "３角　", "４角　", "馬身差", "異常　", "順位　", "ﾏｲﾆﾝｸﾞ"}

        ' Widths are stored as zero-padded text and converted with Val, e.g. "015" gives 15.
        ColumnWidth = {"", "004", "004", "015", "009", "005", "004", "006", "006", "005", "004", "006", _
            "005", "009", "004", "004", "005", "008", "006", "006", "004", "004", "006", "005", _
            "005", "004", "004", "004", "004", "004", "010", "006", "004", "007"}

        ' The sheet is chosen by index in the workbook that is active at this moment, so the right
        ' workbook must already be active when this runs.
        wksheet = xlApp.ActiveWorkbook.Sheets.Item(RaceNo)
        wksheet.Select()
        ' Clear removes both values and formats, so rerunning a race rebuilds its sheet from
        ' empty. The white fill that follows is applied to every cell.
        wksheet.Cells.Clear()

        wksheet.Cells.Interior.ColorIndex = 2
        wksheet.Rows("6:6").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

        '------------------------------------------------------------------------------------------------------------
        '見出しセット
        For ColumnCount = 1 To 33
            DoEvents()
            wksheet.Cells.Item(6, ColumnCount).Value = HedderName(ColumnCount).Trim
            wksheet.Cells.Item(6, ColumnCount).ColumnWidth = Val(ColumnWidth(ColumnCount))
        Next
        ' C1 is merged with D1 and given a date format. The format affects Den.JvDate only if
        ' Excel stores it as a date.
        wksheet.Range("C1:D1").MergeCells = True
        wksheet.Range("C1").NumberFormatLocal = "yy年mm月dd日"

        wksheet.Range("A1").Value = Den.Baba
        wksheet.Range("B1").Value = Den.Race
        wksheet.Range("C1").Value = Den.JvDate
        wksheet.Range("A2").Value = Den.Kaiji & "回"
        wksheet.Range("B2").Value = Den.Nichi & "日"
        wksheet.Range("A3").Value = "発走"
        wksheet.Range("B3").Value = Den.HassoTime
        wksheet.Range("C2").Value = Den.Sara.Trim
        wksheet.Range("C3").Value = Trim(Den.Hondai)
        wksheet.Range("C4").Value = Trim(Den.Fukudai)
        wksheet.Range("D2").Value = Trim(Den.Kigo)

        wksheet.Range("G1").Value = "条件"
        wksheet.Range("G2").Value = "距離"
        wksheet.Range("G3").Value = "馬場"
        wksheet.Range("G4").Value = "廻り"

        wksheet.Range("H1").Value = Den.ClassRA
        wksheet.Range("H2").Value = Den.Kyori
        wksheet.Range("H3").Value = Den.TrackRyaku
        wksheet.Range("H4").Value = Den.TrackRL

        wksheet.Range("I1").Value = Den.Juryo
        wksheet.Range("I2").Value = Trim(Den.Course)
        ' The course label is written only when the race has a course value.
        If Trim(Den.Course) <> "" Then wksheet.Range("J2").Value = "ｺｰｽ"
        wksheet.Range("I3").Value = Trim(Den.JotaiSiba & Den.JotaiDirt)
        wksheet.Range("I4").Value = Den.Tenki
        wksheet.Range("J1").Value = "頭数"
        wksheet.Range("K1").Value = Den.Tosu
        ' Rows 1 to 5 hold the prize for each place, e.g. RowCount1 = 3 writes "３着" to L3 and
        ' Den.Honsyokin(3) to M3.
        For RowCount1 = 1 To 5
            wksheet.Range("L" & CStr(RowCount1)).Value = StrConv(RowCount1.ToString, VbStrConv.Wide) & "着"
            wksheet.Range("M" & CStr(RowCount1)).Value = Den.Honsyokin(RowCount1)
        Next

        wksheet.Range("N1").Value = "前3F"
        wksheet.Range("N2").Value = "前4F"
        wksheet.Range("N3").Value = "後3F"
        wksheet.Range("N4").Value = "後4F"

        wksheet.Range("O1").Value = Den.HaronTimeS3
        wksheet.Range("O2").Value = Den.HaronTimeS4
        wksheet.Range("O3").Value = Den.HaronTimeL3
        wksheet.Range("O4").Value = Den.HaronTimeL4

        wksheet.Range("R5").Value = "調教師"
        wksheet.Range("S5").Value = "騎手"

        wksheet.Range("A1:B5,C1:C2,H1:I5,K1").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

        wksheet.Range("A6:AD6").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

        wksheet.Range("L1:L5").Font.Size = 10
        wksheet.Range("L1:L5").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
        wksheet.Range("M1:M5").NumberFormatLocal = "#,##0"

        ' Headers A6:S6 and T6:AG6 get different fills. Columns T to AG are the result columns
        ' that Sheet_SE_INFO fills only for DataKubun "7".
        wksheet.Range(wksheet.Range("A6"), wksheet.Range("S6")).Font.ColorIndex = 2
        wksheet.Range(wksheet.Range("A6"), wksheet.Range("S6")).Interior.ColorIndex = 39

        wksheet.Range(wksheet.Range("T6"), wksheet.Range("AG6")).Interior.ColorIndex = 36

        If Rec.FileExists = True Then
            StatusBarText("レコード読込中。。。")

            ' The record test compares concatenated strings, so it depends on each field having
            ' the same width in the race and record readers.
            retLineX = Den.BabaNo & Den.Kyori & Den.TrackCD
            ' This matches when Rec holds the record for the same place, distance, track code and
            ' the race's own TokuNum. Q1 keeps whatever format it had after the Clear.
            If retLineX & Den.TokuNum = Rec.BabaNo & Rec.Kyori & Rec.TrackCD & Rec.TokuNum Then
                wksheet.Range("Q1").Value = Rec.JvDate
                wksheet.Range("Q2").Value = Rec.RecKubun
                wksheet.Range("Q3").Value = Rec.Time
                wksheet.Range("Q4").Value = Rec.Kisi(1)
                wksheet.Range("Q5").Value = Rec.Futan(1)
            End If

            ' The course record (TokuNum 0000) of the same track, distance and track code; for an
            ' ordinary race (TokuNum 0000) this holds whenever the test above holds, and it then
            ' rewrites Q1:Q5 with the date format.
            If retLineX & "0000" = Rec.BabaNo & Rec.Kyori & Rec.TrackCD & Rec.TokuNum Then
                wksheet.Range("Q1").NumberFormatLocal = "yy/mm/dd"
                wksheet.Range("Q1").Value = Rec.JvDate
                wksheet.Range("Q2").Value = Rec.RecKubun
                wksheet.Range("Q3").Value = Rec.Time
                wksheet.Range("Q4").Value = Rec.Kisi(1)
                wksheet.Range("Q5").Value = Rec.Futan(1)
            End If
        End If

        ''-----------------------------------------------------------------------------------------------------
        '過去５頭シート Start
        ''-----------------------------------------------------------------------------------------------------
        StatusBarText("過去５走シート。。。")

        HedderName = {"", "前走", "外回", "状態", "条件", "距離", "頭数", "人気", "着順", "入線", "タイム", "着差", _
                     "上り", "１角", "２角", "３角", "４角", "脚質", "異常", "馬体", "増減", "騎手", "斤量", "枠順", "馬番", "ＤＭ"}
        ColumnWidth = {"", "005", "004", "004", "006", "006", "004", "004", "004", "004", "006", "005", _
                      "005", "004", "004", "004", "004", "004", "006", "006", "005", "010", "004", "004", "004", "004"}

        ' Block b (1 to 5) uses columns b * 25 + 9 to b * 25 + 33, so block 1 covers columns 34 to
        ' 58 and block 5 covers 134 to 158. These are the same columns Sheet_SE_INFO fills as 34 +
        ' Chuo * 25 onward for Chuo 0 to 4.
        For RowCount1 = 1 To 5
            For ColumnCount = 1 To 25
                DoEvents()
                ' And binds tighter than Or. Column 1 of block 1 therefore gets "前走", and column 1
                ' of every later block gets the run number instead, e.g. block 3 writes "３走" to
                ' column 84. All other columns get the shared header.
                If RowCount1 = 1 And ColumnCount = 1 Or ColumnCount <> 1 Then
                    wksheet.Cells.Item(6, RowCount1 * 25 + ColumnCount + 8).Value = HedderName.GetValue(ColumnCount)
                Else
                    wksheet.Cells.Item(6, RowCount1 * 25 + ColumnCount + 8).Value = StrConv(RowCount1.ToString, VbStrConv.Wide) & "走"
                End If
                wksheet.Cells.Item(6, RowCount1 * 25 + ColumnCount + 8).ColumnWidth = intVal(ColumnWidth.GetValue(ColumnCount))
            Next
            ' Blocks 2 and 4 take fill 36 and blocks 1, 3 and 5 take fill 34, alternating across
            ' the 25 columns of each block.
            If RowCount1 = 2 Or RowCount1 = 4 Then
                wksheet.Range(wksheet.Cells.Item(6, RowCount1 * 25 + 9),
                              wksheet.Cells.Item(6, RowCount1 * 25 + 33)).Interior.ColorIndex = 36
            Else
                wksheet.Range(wksheet.Cells.Item(6, RowCount1 * 25 + 9),
                              wksheet.Cells.Item(6, RowCount1 * 25 + 33)).Interior.ColorIndex = 34
            End If

            ' For a jump race, row 5 above each block's third column (状態) is labelled "芝ダ".
            If Den.TrackRyaku = "障" Then
                wksheet.Cells.Item(5, RowCount1 * 25 + 11).Value = "芝ダ"
            End If
            wksheet.Cells.Item(5, RowCount1 * 25 + 33).Value = "Ｄマイニング"

            ' Offsets +19 and +20 are block columns 11 and 12 (着差 and 上り). The format covers
            ' header row 6 down to the last runner row, 6 + Tos.
            wksheet.Range(wksheet.Cells.Item(6, RowCount1 * 25 + 19), wksheet.Cells.Item(6 + Tos, RowCount1 * 25 + 20)).NumberFormatLocal = "0.0"
            ' The centred ranges are block columns 1 to 10 and 13 to 25, which leaves 11 and 12
            ' with their number format.
            wksheet.Range(wksheet.Cells.Item(6, RowCount1 * 25 + 9), wksheet.Cells.Item(6 + Tos, RowCount1 * 25 + 18)).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            wksheet.Range(wksheet.Cells.Item(6, RowCount1 * 25 + 21), wksheet.Cells.Item(6 + Tos, RowCount1 * 25 + 33)).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
        Next
        ''-----------------------------------------------------------------------------------------------------
        '過去５頭シート End
        ''-----------------------------------------------------------------------------------------------------

        ''-----------------------------------------------------------------------------------------------------
        '馬毎データ Start
        ''-----------------------------------------------------------------------------------------------------
        StatusBarText("馬毎シート。。。")

        ' HedderName is reused for the suffixes of the four-column groups: places 1, 2 and 3, then
        ' "外", which Sheet_SE_INFO fills with the sum of counts 4 to 6.
        HedderName = {"", "１", "２", "３", "外"}
        wksheet.Cells.Item(5, 162).Value = "ローテション"
        ' Each pass writes one column of every group. It covers columns 159 to 162 (intervals),
        ' 163 to 166 (past dates), 167 to 170 (Total), 171 to 174 (中央), seven course groups from
        ' 175, twelve going groups from 203 and six distance groups from 251. The pass also writes
        ' 275 to 278, which take the four letters of "逃先差追".
        For ColumnCount = 1 To 4
            retLineY = StrConv(ColumnCount.ToString, VbStrConv.Wide) & "走前"
            wksheet.Cells.Item(6, ColumnCount + 158).Value = retLineY
            wksheet.Cells.Item(6, ColumnCount + 162).Value = retLineY
            wksheet.Cells.Item(6, ColumnCount + 166).Value = "Total" & HedderName.GetValue(ColumnCount)
            wksheet.Cells.Item(6, ColumnCount + 170).Value = "中央" & HedderName.GetValue(ColumnCount)
            wksheet.Cells.Item(6, ColumnCount + 174).Value = "芝直" & HedderName.GetValue(ColumnCount)
            wksheet.Cells.Item(6, ColumnCount + 178).Value = "芝右" & HedderName.GetValue(ColumnCount)
            wksheet.Cells.Item(6, ColumnCount + 182).Value = "芝左" & HedderName.GetValue(ColumnCount)
            wksheet.Cells.Item(6, ColumnCount + 186).Value = "ダ直" & HedderName.GetValue(ColumnCount)
            wksheet.Cells.Item(6, ColumnCount + 190).Value = "ダ右" & HedderName.GetValue(ColumnCount)
            wksheet.Cells.Item(6, ColumnCount + 194).Value = "ダ左" & HedderName.GetValue(ColumnCount)

            wksheet.Cells.Item(6, ColumnCount + 198).Value = "障害" & HedderName.GetValue(ColumnCount)

            wksheet.Cells.Item(6, ColumnCount + 202).Value = "芝良" & HedderName.GetValue(ColumnCount)
            wksheet.Cells.Item(6, ColumnCount + 206).Value = "芝稍" & HedderName.GetValue(ColumnCount)
            wksheet.Cells.Item(6, ColumnCount + 210).Value = "芝重" & HedderName.GetValue(ColumnCount)
            wksheet.Cells.Item(6, ColumnCount + 214).Value = "芝不" & HedderName.GetValue(ColumnCount)
            wksheet.Cells.Item(6, ColumnCount + 218).Value = "ダ良" & HedderName.GetValue(ColumnCount)
            wksheet.Cells.Item(6, ColumnCount + 222).Value = "ダ稍" & HedderName.GetValue(ColumnCount)
            wksheet.Cells.Item(6, ColumnCount + 226).Value = "ダ重" & HedderName.GetValue(ColumnCount)
            wksheet.Cells.Item(6, ColumnCount + 230).Value = "ダ不" & HedderName.GetValue(ColumnCount)

            wksheet.Cells.Item(6, ColumnCount + 234).Value = "障良" & HedderName.GetValue(ColumnCount)
            wksheet.Cells.Item(6, ColumnCount + 238).Value = "障稍" & HedderName.GetValue(ColumnCount)
            wksheet.Cells.Item(6, ColumnCount + 242).Value = "障重" & HedderName.GetValue(ColumnCount)
            wksheet.Cells.Item(6, ColumnCount + 246).Value = "障不" & HedderName.GetValue(ColumnCount)

            wksheet.Cells.Item(6, ColumnCount + 250).Value = "芝短" & HedderName.GetValue(ColumnCount)
            wksheet.Cells.Item(6, ColumnCount + 254).Value = "芝中" & HedderName.GetValue(ColumnCount)
            wksheet.Cells.Item(6, ColumnCount + 258).Value = "芝長" & HedderName.GetValue(ColumnCount)
            wksheet.Cells.Item(6, ColumnCount + 262).Value = "ダ短" & HedderName.GetValue(ColumnCount)
            wksheet.Cells.Item(6, ColumnCount + 266).Value = "ダ中" & HedderName.GetValue(ColumnCount)
            wksheet.Cells.Item(6, ColumnCount + 270).Value = "ダ長" & HedderName.GetValue(ColumnCount)
            wksheet.Cells.Item(6, ColumnCount + 274).Value = Mid("逃先差追", ColumnCount, 1)
        Next
        wksheet.Cells.Item(6, 279).Value = "総賞金"
        wksheet.Cells.Item(6, 280).Value = "本賞金"
        wksheet.Cells.Item(6, 281).Value = "BirthDay"
        wksheet.Cells.Item(5, 282).Value = "LuckeyNumber"
        ' Column 282 has its label in row 5, because row 6 carries the race's own value of
        ' Den.LuckeyNumber.
        wksheet.Cells.Item(6, 282).Value = Den.LuckeyNumber
        wksheet.Cells.Item(6, 283).Value = "父"
        wksheet.Cells.Item(6, 284).Value = "母"
        wksheet.Cells.Item(6, 285).Value = "母の父"
        wksheet.Cells.Item(6, 286).Value = "母の母"

        wksheet.Cells.Item(6, 287).Value = "馬主"
        wksheet.Cells.Item(6, 288).Value = "生産者"
        wksheet.Cells.Item(6, 289).Value = "産地"

        ' Groups n = 1 to 28 cover columns n * 4 + 163 to n * 4 + 166, i.e. 167 to 278. Parity is
        ' tested by looking for a "." in CStr(n / 2): 3 / 2 gives "1.5", so odd groups take 36 and
        ' even groups take 34. The test relies on the current culture writing "." as the decimal
        ' separator.
        For RowCount1 = 1 To 28
            If InStr(CStr(RowCount1 / 2), ".") = 0 Then
                wksheet.Range(wksheet.Cells.Item(6, RowCount1 * 4 + 163), _
                              wksheet.Cells.Item(6, RowCount1 * 4 + 166)).Interior.ColorIndex = 34
            Else
                wksheet.Range(wksheet.Cells.Item(6, RowCount1 * 4 + 163), _
                              wksheet.Cells.Item(6, RowCount1 * 4 + 166)).Interior.ColorIndex = 36
            End If
        Next

        wksheet.Range(wksheet.Cells.Item(1, 166), wksheet.Cells.Item(1, 278)).ColumnWidth = 5.5
        ' JW:KC are columns 283 to 289, so the width of 18 set below replaces this width of 4 for
        ' columns 283 to 286.
        wksheet.Range(wksheet.Cells.Item(1, 283), wksheet.Cells.Item(1, 286)).ColumnWidth = 4

        wksheet.Range(wksheet.Range("JW1"), wksheet.Range("KC1")).ColumnWidth = 18

        ' FC:FF are columns 159 to 162 (interval days) and FG:FJ are 163 to 166 (past run dates).
        wksheet.Range("FC1:FF1").ColumnWidth = 6
        wksheet.Range("FG1:FJ1").ColumnWidth = 12

        ' JS and JT are columns 279 and 280 (the two prize totals), JU is 281 (birthday) and JV is
        ' 282.
        wksheet.Range("JS1:JT1").ColumnWidth = 12
        wksheet.Range("JU1").ColumnWidth = 12
        wksheet.Range("JV1").ColumnWidth = 4

        wksheet.Range("FC6:FJ" & CStr(Tos + 6)).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

        wksheet.Range(wksheet.Range("JU6"), wksheet.Range("JV" & CStr(Tos + 6))).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
        wksheet.Range("KC6:KC" & CStr(Tos + 6)).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

        ' The number format covers data rows 7 to Tos + 7 of the two prize columns.
        wksheet.Range(wksheet.Range("JS7"), wksheet.Range("JT" & CStr(Tos + 7))).NumberFormatLocal = "#,##0"
        ''-----------------------------------------------------------------------------------------------------
        '馬毎データ End
        ''-----------------------------------------------------------------------------------------------------
        wksheet = Nothing
    End Sub

    ''' <summary>
    ''' Fills the rows of one race sheet from SE records Start to Finish, putting horse number h on
    ''' row h + 6. For each horse it adds up to five past runs from Seij and Denj and the aggregate
    ''' statistics from Uma. Then it draws the frame borders and ranks the horses by prize per start
    ''' per age. For DataKubun "7" it also writes a summary row on sheet 13. It needs Den to hold
    ''' the current race, read by Excel_RACE.
    ''' </summary>
    Private Sub Sheet_SE_INFO(RaceNo As Integer, Start As Integer, Finish As Integer)

        Dim i As Integer
        Dim k As Integer
        Dim n As Integer
        Dim rp As Double
        Dim rq As Double
        Dim rc As Integer
        Dim Wak As Integer
        Dim TenKaiJV As Integer
        Dim Chuo As Integer
        Dim retLine As String

        Dim Tos As Integer
        Dim rcX As Integer
        Dim Sort As PrizeWinner.Sort
        Dim xlSeiseki(,) As Double
        Dim xlListData(,) As String
        ' Indexed by frame number (from 1). Each entry holds the first horse number of that frame
        ' for the border loop.
        Dim WakStart() As Integer = New Integer(18) {}
        Dim DM_WakNo As Integer = 0

        Tos = intVal(Den.Tosu)
        ' rc is where the Seij scan starts, and it carries over between horses. Each horse resumes
        ' from the index of the previous horse's last match, so Seij records must come grouped by
        ' horse in the same order as the SE records.
        rc = 1
        rcX = 0
        i = 0
        Chuo = 0
        Wak = 0
        TenKaiJV = 0
        Erase xlSeiseki
        Erase xlListData
        ' ReDim with Tos gives indices 0 to Tos, and the horse number is used directly as the row
        ' index. A horse number above Tos would be out of range.
        ReDim xlSeiseki(Tos, 3)
        ReDim xlListData(Tos, 30)

        xlSheet = xlApp.ActiveWorkbook.Sheets.Item(RaceNo)
        With CType(xlApp.ActiveWorkbook.Sheets.Item(RaceNo), Excel.Worksheet)
            For TenKaiJV = Start To Finish
                DoEvents()
                Sei.Jv_READ(TenKaiJV)

                ' SE records whose horse number converts to 0 are skipped entirely, including
                ' their Uma statistics.
                Wak = intVal(Sei.Uma)
                If Wak > 0 Then
                    ProgressBar(TenKaiJV)
                    ' The format strings carry literal spaces and a slash, e.g. Wak = 3 and Tos =
                    ' 16 give " 03 / 16 " followed by the horse name.
                    StatusBarText(Wak.ToString(" 00 /") & Tos.ToString(" 00 ") & Sei.Bamei)

                    ' A new frame starts whenever the frame number differs from the previous
                    ' record's, so WakStart(n) holds the first horse number of the n-th frame.
                    ' This needs SE records in horse-number order. n starts at 0 as a VB local.
                    If DM_WakNo <> Val(Sei.Wak) Then
                        n = n + 1
                        DM_WakNo = intVal(Sei.Wak)
                        WakStart(n) = Wak
                    End If

                    '-----------------------------------------------------------------------------------------------------
                    '馬毎シート（枠色設定）
                    .Range("A" & CStr(Wak + 6)).Interior.ColorIndex = Sheet_Color(intVal(Sei.Wak))
                    .Range("A" & CStr(Wak + 6)).Font.ColorIndex = Sheet_Font(intVal(Sei.Wak))
                    .Range("A" & CStr(Wak + 6)).Value = Sei.Wak
                    .Range("B" & CStr(Wak + 6)).Value = Sei.Uma
                    .Range("C" & CStr(Wak + 6)).Value = Sei.Bamei
                    .Range("D" & CStr(Wak + 6)).Value = Sei.Kisi
                    .Range("E" & CStr(Wak + 6)).Value = Sei.Futan
                    .Range("F" & CStr(Wak + 6)).Value = Sei.Sex & Sei.Age
                    .Range("R" & CStr(Wak + 6)).Value = "C" & Sei.ChokCode
                    .Range("S" & CStr(Wak + 6)).Value = "K" & Sei.KisiCode

                    ' The result columns and the xlListData row are filled only when the race's
                    ' DataKubun is "7". A horse whose Batai is "000" gets only "ﾄﾘｹｼ" in K, and
                    ' its xlListData row stays empty in columns 1 to 25.
                    If Den.DataKubun = "7" Then
                        If Sei.Batai = "000" Then
                            .Range("K" & CStr(Wak + 6)).Value = "  ﾄﾘｹｼ"
                        Else
                            .Range("H" & CStr(Wak + 6)).Value = Sei.Batai
                            .Range("I" & CStr(Wak + 6)).Value = Sei.Zogen
                            .Range("J" & CStr(Wak + 6)).Value = Sei.Ninki
                            .Range("K" & CStr(Wak + 6)).Value = Sei.Odds
                            .Range("T" & CStr(Wak + 6)).Value = Sei.ChakuKakutei
                            .Range("U" & CStr(Wak + 6)).Value = Sei.ChakuNyusen
                            .Range("V" & CStr(Wak + 6)).Value = Sei.Time
                            .Range("W" & CStr(Wak + 6)).Value = Sei.TimeDiff
                            .Range("X" & CStr(Wak + 6)).Value = Sei.HaronTimeL3
                            .Range("Y" & CStr(Wak + 6)).Value = Sei.Kyakusitu
                            .Range("Z" & CStr(Wak + 6)).Value = Sei.Corner(1)
                            .Range("AA" & CStr(Wak + 6)).Value = Sei.Corner(2)
                            .Range("AB" & CStr(Wak + 6)).Value = Sei.Corner(3)
                            .Range("AC" & CStr(Wak + 6)).Value = Sei.Corner(4)

                            .Range("AD" & CStr(Wak + 6)).Value = Sei.Chakusa
                            .Range("AE" & CStr(Wak + 6)).Value = Sei.Ijo
                            .Range("AF" & CStr(Wak + 6)).Value = Sei.DataMiningRank
                            .Range("AG" & CStr(Wak + 6)).Value = " " & Sei.DataMiningTime

                            xlListData(Wak, 1) = Sei.Wak
                            xlListData(Wak, 2) = Sei.Uma
                            xlListData(Wak, 3) = StrConv(Sei.Bamei, VbStrConv.Narrow)
                            xlListData(Wak, 4) = Sei.Kisi
                            xlListData(Wak, 5) = Sei.Futan
                            xlListData(Wak, 6) = Sei.Sex
                            xlListData(Wak, 7) = Sei.Age
                            xlListData(Wak, 8) = Sei.Batai
                            xlListData(Wak, 9) = Sei.Zogen
                            xlListData(Wak, 10) = Sei.Ninki
                            xlListData(Wak, 11) = Sei.Odds
                            xlListData(Wak, 12) = Sei.ChakuKakutei
                            ' A positive finishing position is replaced by two-digit text, e.g. 3
                            ' becomes "03". A zero or non-numeric value keeps the raw field.
                            If Val(Sei.ChakuKakutei) > 0 Then xlListData(Wak, 12) = Val(Sei.ChakuKakutei).ToString("00")
                            xlListData(Wak, 13) = Sei.ChakuNyusen
                            ' Column 14 takes Time4, while the sheet's V column shows Time.
                            xlListData(Wak, 14) = Sei.Time4
                            xlListData(Wak, 15) = Sei.TimeDiff
                            xlListData(Wak, 16) = Sei.HaronTimeL3
                            xlListData(Wak, 17) = Sei.Kyakusitu
                            xlListData(Wak, 18) = Sei.Corner(1)
                            xlListData(Wak, 19) = Sei.Corner(2)
                            xlListData(Wak, 20) = Sei.Corner(3)
                            xlListData(Wak, 21) = Sei.Corner(4)
                            xlListData(Wak, 22) = Sei.Chakusa
                            xlListData(Wak, 23) = Sei.Ijo
                            xlListData(Wak, 24) = Sei.DataMiningRank
                            xlListData(Wak, 25) = " " & Sei.DataMiningTime
                        End If
                    End If
                    '-----------------------------------------------------------------------------------------------------
                    '馬毎シート（最新データ）
                    .Range("N" & CStr(Wak + 6)).Value = Sei.Blinker
                    .Range("O" & CStr(Wak + 6)).Value = Sei.Minarai
                    .Range("P" & CStr(Wak + 6)).Value = Sei.Keiro
                    .Range("Q" & CStr(Wak + 6)).Value = Trim(Sei.Chok)
                    '-----------------------------------------------------------------------------------------------------
                    'ロテーション
                    Chuo = 0
                    retLine = ""
                    For k = rc To Seij.Count
                        DoEvents()
                        Seij.Jv_READ(k)
                        If Sei.KettoNo = Seij.KettoNo Then
                            rc = k
                            ' Denj record k is taken as the race of Seij record k. The race
                            ' details below are written only when their DateBabaRace keys agree;
                            ' otherwise the 外 mark and those four cells stay empty.
                            Denj.Jv_READ(k)
                            ' The first match's interval is measured against the current race date
                            ' and goes to G. Each later interval is measured between consecutive
                            ' matches and goes to column 158 + Chuo, e.g. Chuo = 2 writes column
                            ' 160.
                            If Chuo = 0 Then
                                .Range("G" & CStr(Wak + 6)).Value = Lotetion(Seij.JvDate, Sei.JvDate)
                            Else
                                .Cells.Item(Wak + 6, 158 + Chuo).Value = Lotetion(Seij.JvDate, retLine)
                            End If

                            ' Dates are kept for the first four matches only, in columns 163 to
                            ' 166.
                            If Chuo < 4 Then
                                .Cells.Item(Wak + 6, 163 + Chuo).Value = Seij.JvDate
                            End If

                            .Cells.Item(Wak + 6, 34 + Chuo * 25).Value = Seij.Baba

                            If Denj.TrackUchiSoto = "外" And Seij.DateBabaRace = Denj.DateBabaRace Then
                                .Cells.Item(Wak + 6, 35 + Chuo * 25).Value = "外"
                            End If

                            If Seij.DateBabaRace = Denj.DateBabaRace Then
                                If Denj.BabaNo = "04" Or _
                                   Denj.BabaNo = "08" Then
                                    .Cells.Item(Wak + 6, 36 + Chuo * 25).Value = Denj.JotaiSiba & Denj.JotaiDirt
                                Else
                                    .Cells.Item(Wak + 6, 36 + Chuo * 25).Value = Denj.JotaiSiba & Denj.JotaiDirt
                                End If
                                .Cells.Item(Wak + 6, 37 + Chuo * 25).Value = Denj.ClassRA
                                .Cells.Item(Wak + 6, 38 + Chuo * 25).Value = Denj.TrackRyaku & Denj.Kyori
                                .Cells.Item(Wak + 6, 39 + Chuo * 25).Value = Denj.Tosu
                            End If
                            .Cells.Item(Wak + 6, 40 + Chuo * 25).Value = Seij.Ninki
                            .Cells.Item(Wak + 6, 41 + Chuo * 25).Value = Seij.ChakuKakutei
                            .Cells.Item(Wak + 6, 42 + Chuo * 25).Value = Seij.ChakuNyusen
                            .Cells.Item(Wak + 6, 43 + Chuo * 25).Value = Seij.Time4
                            .Cells.Item(Wak + 6, 44 + Chuo * 25).Value = Seij.TimeDiff
                            .Cells.Item(Wak + 6, 45 + Chuo * 25).Value = Seij.HaronTimeL3

                            .Cells.Item(Wak + 6, 46 + Chuo * 25).Value = Seij.Corner(1)
                            .Cells.Item(Wak + 6, 47 + Chuo * 25).Value = Seij.Corner(2)
                            .Cells.Item(Wak + 6, 48 + Chuo * 25).Value = Seij.Corner(3)
                            .Cells.Item(Wak + 6, 49 + Chuo * 25).Value = Seij.Corner(4)

                            .Cells.Item(Wak + 6, 50 + Chuo * 25).Value = Seij.Kyakusitu
                            .Cells.Item(Wak + 6, 51 + Chuo * 25).Value = Seij.IjoRyaku

                            .Cells.Item(Wak + 6, 52 + Chuo * 25).Value = Seij.Batai
                            .Cells.Item(Wak + 6, 53 + Chuo * 25).Value = Seij.Zogen

                            .Cells.Item(Wak + 6, 54 + Chuo * 25).Value = Seij.Kisi
                            .Cells.Item(Wak + 6, 55 + Chuo * 25).Value = Seij.Futan
                            .Cells.Item(Wak + 6, 56 + Chuo * 25).Value = Seij.Wak
                            .Cells.Item(Wak + 6, 57 + Chuo * 25).Value = Seij.Uma
                            .Cells.Item(Wak + 6, 58 + Chuo * 25).Value = Seij.DataMiningRank

                            retLine = Seij.JvDate
                            Chuo = Chuo + 1
                        End If
                        ' The scan stops after five matches. A horse with fewer runs makes the
                        ' loop read on to Seij.Count.
                        If Chuo >= 5 Then Exit For
                    Next

                    ' Uma is read at the same index as Sei. Its statistics are written only when
                    ' the KettoNo values agree, so a mismatch leaves columns 167 to 289 empty and
                    ' the prize value 0.
                    Uma.Jv_READ(TenKaiJV)
                    If Sei.KettoNo = Uma.KettoNo Then
                        ' Chuo is reused as the place index 1 to 4. Places 1 to 3 copy the counts
                        ' directly, while index 4 sums counts 4, 5 and 6, e.g. 2, 1 and 0 give 3
                        ' under the "外" header.
                        For Chuo = 1 To 4 '芝
                            If Chuo = 4 Then
                                .Cells.Item(Wak + 6, Chuo + 166).Value = intVal(Uma.ChakuSogo(4)) + intVal(Uma.ChakuSogo(5)) + intVal(Uma.ChakuSogo(6))
                                .Cells.Item(Wak + 6, Chuo + 170).Value = Val(Uma.ChakuChuo(4)) + Val(Uma.ChakuChuo(5)) + Val(Uma.ChakuChuo(6))
                                For i = 1 To 7
                                    .Cells.Item(Wak + 6, i * 4 + Chuo + 170).Value = Val(Uma.ChakuBaba(i, 4)) + Val(Uma.ChakuBaba(i, 5)) + Val(Uma.ChakuBaba(i, 6))
                                Next
                                For i = 1 To 12
                                    .Cells.Item(Wak + 6, i * 4 + Chuo + 198).Value = Val(Uma.ChakuJotai(i, 4)) + Val(Uma.ChakuJotai(i, 5)) + Val(Uma.ChakuJotai(i, 6))
                                Next
                                For i = 1 To 6
                                    .Cells.Item(Wak + 6, i * 4 + Chuo + 246).Value = Val(Uma.ChakuKyori(i, 4)) + Val(Uma.ChakuKyori(i, 5)) + Val(Uma.ChakuKyori(i, 6))
                                Next
                            Else
                                .Cells.Item(Wak + 6, Chuo + 166).Value = Uma.ChakuSogo(Chuo)
                                .Cells.Item(Wak + 6, Chuo + 170).Value = Uma.ChakuChuo(Chuo)
                                For i = 1 To 7
                                    .Cells.Item(Wak + 6, i * 4 + Chuo + 170).Value = Uma.ChakuBaba(i, Chuo)
                                Next
                                For i = 1 To 12
                                    .Cells.Item(Wak + 6, i * 4 + Chuo + 198).Value = Uma.ChakuJotai(i, Chuo)
                                Next
                                For i = 1 To 6
                                    .Cells.Item(Wak + 6, i * 4 + Chuo + 246).Value = Uma.ChakuKyori(i, Chuo)
                                Next
                            End If
                            .Cells.Item(Wak + 6, Chuo + 274).Value = Uma.Kyakusitu(Chuo)
                        Next
                        If Den.TrackRyaku = "障" Then
                            .Cells.Item(Wak + 6, 279).Value = Uma.RuikeiHonsyoSyogai
                            .Cells.Item(Wak + 6, 280).Value = Uma.RuikeiSyutokuSyogai
                            ' The value for ranking is the prize divided by the horse's starts of
                            ' the matching kind and then by age. For example, a prize of 1200 with
                            ' 10 starts in all, 2 of them jumps, at age 4 gives 1200 / 8 / 4 =
                            ' 37.5 for a flat race.
                            xlSeiseki(Wak, 2) = intVal(Uma.RuikeiSyutokuSyogai) / (Uma.Total_ALL - Uma.Total_Heichi) / Val(Sei.Age)
                            xlSeiseki(Wak, 1) = Wak
                        Else
                            .Cells.Item(Wak + 6, 279).Value = Uma.RuikeiHonsyoHeiti
                            .Cells.Item(Wak + 6, 280).Value = Uma.RuikeiSyutokuHeichi
                            xlSeiseki(Wak, 2) = intVal(Uma.RuikeiSyutokuHeichi) / (Uma.Total_ALL - Uma.Total_Jump) / Val(Sei.Age)
                            xlSeiseki(Wak, 1) = Wak
                        End If
                        .Cells.Item(Wak + 6, 281).Value = Uma.BirthDay
                        .Cells.Item(Wak + 6, 282).Value = Uma.LuckeyNumber
                        .Cells.Item(Wak + 6, 283).Value = Uma.KettoBamei(1).Trim
                        .Cells.Item(Wak + 6, 284).Value = Uma.KettoBamei(2).Trim
                        .Cells.Item(Wak + 6, 285).Value = Uma.KettoBamei(5).Trim
                        .Cells.Item(Wak + 6, 286).Value = Uma.KettoBamei(6).Trim

                        .Cells.Item(Wak + 6, 287).Value = Trim(Uma.Banusi)
                        .Cells.Item(Wak + 6, 288).Value = Trim(Uma.Breeder)
                        .Cells.Item(Wak + 6, 289).Value = Trim(Uma.Sanchi)

                    End If
                End If
            Next

            .Range(.Range("C7"), .Range("D" & CStr(Tos + 7))).Font.Size = 10
            .Range(.Range("P7"), .Range("Q" & CStr(Tos + 7))).Font.Size = 10

            .Range(.Range("A7"), .Range("B" & CStr(Tos + 7))).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

            .Range(.Range("D7"), .Range("J" & CStr(Tos + 7))).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

            .Range(.Range("L7"), .Range("L" & CStr(Tos + 7))).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Range(.Range("N7"), .Range("Q" & CStr(Tos + 7))).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

            .Range(.Range("T7"), .Range("AC" & CStr(Tos + 7))).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Range(.Range("AD7"), .Range("AD" & CStr(Tos + 7))).HorizontalAlignment = Excel.XlHAlign.xlHAlignRight
            .Range(.Range("AE7"), .Range("AF" & CStr(Tos + 7))).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

            SelectCell = .Range("A6:KC6")
            BorderIn(1)
            BorderOut(1)
            ' Each character i of the Wak_Line result is read as the row count of frame i. Frame i
            ' spans rows WakStart(i) + 6 to WakStart(i) + n + 5, e.g. a frame starting at horse 5
            ' with 2 horses spans rows 11 and 12.
            retLine = Wak_Line(Tos)

            ' At most eight frames are bordered. With fewer than eight runners the frame count
            ' equals the runner count.
            If Tos > 8 Then
                Wak = 8
            Else
                Wak = Tos
            End If
            For i = 1 To Wak
                n = intVal(Mid(retLine, i, 1))
                SelectCell = .Range(.Cells.Item(WakStart(i) + 6, 1), _
                                    .Range("KC" & CStr(WakStart(i) + n + 5)))
                BorderIn(n)
                BorderOut(n)
            Next

            ' Rank = 1 + the number of other horses with a larger positive value, so ties share a
            ' rank. Values 40, 25, 40 and 0 with Tos = 4 give ranks 1, 3, 1 and "4", because a
            ' horse with 0 gets Tos.
            For k = 1 To Tos
                Wak = 1
                rp = xlSeiseki(k, 2)
                If xlSeiseki(k, 2) > 0 Then
                    For i = 1 To Tos
                        rq = xlSeiseki(i, 2)
                        If rp < rq And rq > 0 And k <> i Then
                            Wak = Wak + 1
                        End If
                    Next
                End If

                Select Case rp
                    Case 0
                        xlListData(k, 29) = Tos.ToString
                    Case Else
                        xlListData(k, 29) = Wak.ToString
                End Select
                ' The "#,###" format turns 0 into an empty string and 1234.4 into "1,234". L and M
                ' are written only for horses with a positive value.
                xlListData(k, 30) = rp.ToString("#,###")

                If xlSeiseki(k, 2) > 0 Then
                    .Range("L" & CStr(k + 6)).Value = xlListData(k, 29)
                    .Range("M" & CStr(k + 6)).Value = xlListData(k, 30)
                End If
            Next
        End With

        If Den.DataKubun = "7" Then
            '成績表を希望の位置に設置
            Sort = New PrizeWinner.Sort
            ' After this call, xlListData rows 1 to 5 are read as the horses listed on the summary
            ' row.
            Sort.Sort_Min(xlListData, Tos, 12, 30)
            Sort = Nothing

            With CType(xlApp.ActiveWorkbook.Sheets.Item(13), Excel.Worksheet)
                ' Clears A to DL (columns 1 to 116) of this race's row before rewriting it. DM and
                ' the lap columns are overwritten below instead.
                .Range("A" & CStr(RaceNo + 1) & ":DL" & CStr(RaceNo + 1)).ClearContents()

                .Range("A" & CStr(RaceNo + 1)).Value = Den.JvDate
                .Range("B" & CStr(RaceNo + 1)).Value = Den.Baba
                .Range("C" & CStr(RaceNo + 1)).Value = Den.Race
                .Range("D" & CStr(RaceNo + 1)).Value = Den.Kaiji
                .Range("E" & CStr(RaceNo + 1)).Value = Den.Nichi
                .Range("F" & CStr(RaceNo + 1)).Value = Den.HassoTime
                .Range("G" & CStr(RaceNo + 1)).Value = Trim(Den.Sara)
                .Range("H" & CStr(RaceNo + 1)).Value = Trim(Den.Ryakusyo6)
                .Range("I" & CStr(RaceNo + 1)).Value = Trim(Den.Kigo)
                .Range("J" & CStr(RaceNo + 1)).Value = Den.ClassRA
                .Range("K" & CStr(RaceNo + 1)).Value = Den.TrackRyaku
                .Range("L" & CStr(RaceNo + 1)).Value = Den.Kyori
                .Range("M" & CStr(RaceNo + 1)).Value = Den.TrackRL
                .Range("N" & CStr(RaceNo + 1)).Value = Den.Juryo
                .Range("O" & CStr(RaceNo + 1)).Value = Trim(Den.Course)
                .Range("P" & CStr(RaceNo + 1)).Value = Trim(Den.JotaiSiba & Den.JotaiDirt)
                .Range("Q" & CStr(RaceNo + 1)).Value = Den.Tenki
                .Range("R" & CStr(RaceNo + 1)).Value = Den.Tosu

                .Range("S" & CStr(RaceNo + 1)).Value = Den.HaronTimeS3
                .Range("T" & CStr(RaceNo + 1)).Value = Den.HaronTimeS4
                .Range("U" & CStr(RaceNo + 1)).Value = Den.HaronTimeL3
                .Range("V" & CStr(RaceNo + 1)).Value = Den.HaronTimeL4

                ' W to Z take time, margin, odds and popularity from list row 1.
                .Range("W" & CStr(RaceNo + 1)).Value = xlListData(1, 14)
                .Range("X" & CStr(RaceNo + 1)).Value = xlListData(1, 15)
                .Range("Y" & CStr(RaceNo + 1)).Value = xlListData(1, 11)
                .Range("Z" & CStr(RaceNo + 1)).Value = xlListData(1, 10)
                ' List rows 1 to 5, or as many as there are runners.
                For DM_WakNo = 1 To Math.Min(5, Tos)
                    ' AA to AE (columns 27 to 31) get the horse numbers. Each list row r also
                    ' fills a 17-column block at r * 17 + 15 to r * 17 + 31, i.e. columns 32 to
                    ' 116, matching the headers from Sheet_Seiseki.
                    .Cells.Item(1 + RaceNo, DM_WakNo + 26).Value = xlListData(DM_WakNo, 2)
                    .Cells.Item(1 + RaceNo, DM_WakNo * 17 + 15).Value = xlListData(DM_WakNo, 1)
                    .Cells.Item(1 + RaceNo, DM_WakNo * 17 + 16).Value = xlListData(DM_WakNo, 2)
                    .Cells.Item(1 + RaceNo, DM_WakNo * 17 + 17).Value = xlListData(DM_WakNo, 3)
                    .Cells.Item(1 + RaceNo, DM_WakNo * 17 + 18).Value = xlListData(DM_WakNo, 4)
                    .Cells.Item(1 + RaceNo, DM_WakNo * 17 + 19).Value = xlListData(DM_WakNo, 5)
                    .Cells.Item(1 + RaceNo, DM_WakNo * 17 + 20).Value = xlListData(DM_WakNo, 6)
                    .Cells.Item(1 + RaceNo, DM_WakNo * 17 + 21).Value = xlListData(DM_WakNo, 7)
                    .Cells.Item(1 + RaceNo, DM_WakNo * 17 + 22).Value = xlListData(DM_WakNo, 14)
                    .Cells.Item(1 + RaceNo, DM_WakNo * 17 + 23).Value = xlListData(DM_WakNo, 22)
                    .Cells.Item(1 + RaceNo, DM_WakNo * 17 + 24).Value = xlListData(DM_WakNo, 16)
                    .Cells.Item(1 + RaceNo, DM_WakNo * 17 + 25).Value = xlListData(DM_WakNo, 17)
                    .Cells.Item(1 + RaceNo, DM_WakNo * 17 + 26).Value = xlListData(DM_WakNo, 12)
                    .Cells.Item(1 + RaceNo, DM_WakNo * 17 + 27).Value = xlListData(DM_WakNo, 13)
                    .Cells.Item(1 + RaceNo, DM_WakNo * 17 + 28).Value = xlListData(DM_WakNo, 20)
                    .Cells.Item(1 + RaceNo, DM_WakNo * 17 + 29).Value = xlListData(DM_WakNo, 21)
                    .Cells.Item(1 + RaceNo, DM_WakNo * 17 + 30).Value = xlListData(DM_WakNo, 24)
                    .Cells.Item(1 + RaceNo, DM_WakNo * 17 + 31).Value = xlListData(DM_WakNo, 25)
                Next
                .Range("DM" & CStr(RaceNo + 1)).Value = Den.SyogaiMileTime

                For DM_WakNo = 1 To 25
                    ' Lap values 1 to 25 go to columns 118 to 142, under the "1F" to "25F"
                    ' headers.
                    .Cells.Item(1 + RaceNo, DM_WakNo + 117).Value = Den.LapTime(DM_WakNo)
                Next
            End With
        End If

    End Sub

    ''' <summary>
    ''' Rewrites only the header row of worksheet 13 and sets the column widths and alignment,
    ''' leaving the rows written by Sheet_SE_INFO in place. The layout is columns A to Z for race
    ''' fields, then AA to AE, then five 17-column blocks (32 to 116), then DM and the lap columns
    ''' 118 to 142.
    ''' </summary>
    Private Sub Sheet_Seiseki()
        Dim colCount As Integer = 0
        Dim retArrayHedder As String()
        Dim retArrayWidth As String()
        Dim xlSheet As Excel.Worksheet

        xlSheet = xlApp.ActiveWorkbook.Sheets.Item(13)

        ' Index 0 is an empty placeholder, so colCount 1 to 26 covers A to Z. The two trailing
        ' entries are never read by the loop.
        retArrayHedder = {"", "開催日", "馬場", "発走", "回次", "日次", "出走", "サラ系", "本題", "記号", "条件", _
                          "馬場", "距離", "廻り", "斤量", "ｺｰｽ", "状態", "天候", "頭数", "前3F", "前4F", "後3F", "後4F", _
                          "時計", "着差", "単勝", "人気", "", ""}

        retArrayWidth = {"", "010", "006", "004", "004", "004", "005", "012", "010", "008", "006", "004", "004", _
                          "004", "006", "004", "006", "004", "004", "004", "004", "005", "005", "005", "005", "006", "004", "", ""}

        ' Only row 1 is cleared, so the summary rows for each race survive a rebuild of the
        ' headers.
        xlSheet.Rows("1:1").Clear()
        '見出しセット
        For colCount = 1 To 26
            xlSheet.Cells.Item(1, colCount).Value = retArrayHedder.GetValue(colCount)
            xlSheet.Cells.Item(1, colCount).ColumnWidth = intVal(CStr(retArrayWidth.GetValue(colCount)))
        Next
        xlSheet.Range("A:A").HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
        xlSheet.Range("B:F,J:R,W:W,Z:Z").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

        ' Block b (0 to 4) spans columns b * 17 + 32 to b * 17 + 48. Its alignment covers rows 1
        ' to 13, i.e. the header and race rows 2 to 13.
        For colCount = 0 To 4
            xlSheet.Cells.Item(1, colCount * 17 + 32).ColumnWidth = 4
            xlSheet.Cells.Item(1, colCount * 17 + 33).ColumnWidth = 4
            xlSheet.Cells.Item(1, colCount * 17 + 34).ColumnWidth = 12
            xlSheet.Cells.Item(1, colCount * 17 + 35).ColumnWidth = 8
            xlSheet.Cells.Item(1, colCount * 17 + 36).ColumnWidth = 5
            xlSheet.Cells.Item(1, colCount * 17 + 37).ColumnWidth = 4
            xlSheet.Cells.Item(1, colCount * 17 + 38).ColumnWidth = 4
            xlSheet.Cells.Item(1, colCount * 17 + 39).ColumnWidth = 5
            xlSheet.Cells.Item(1, colCount * 17 + 40).ColumnWidth = 7
            xlSheet.Cells.Item(1, colCount * 17 + 41).ColumnWidth = 5
            xlSheet.Cells.Item(1, colCount * 17 + 42).ColumnWidth = 4
            xlSheet.Cells.Item(1, colCount * 17 + 43).ColumnWidth = 4
            xlSheet.Cells.Item(1, colCount * 17 + 44).ColumnWidth = 4
            xlSheet.Cells.Item(1, colCount * 17 + 45).ColumnWidth = 4
            xlSheet.Cells.Item(1, colCount * 17 + 46).ColumnWidth = 4
            xlSheet.Cells.Item(1, colCount * 17 + 47).ColumnWidth = 4
            xlSheet.Cells.Item(1, colCount * 17 + 48).ColumnWidth = 8

            xlSheet.Range(xlSheet.Cells.Item(1, colCount * 17 + 32), xlSheet.Cells.Item(13, colCount * 17 + 32)).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            xlSheet.Range(xlSheet.Cells.Item(1, colCount * 17 + 33), xlSheet.Cells.Item(13, colCount * 17 + 33)).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            xlSheet.Range(xlSheet.Cells.Item(1, colCount * 17 + 35), xlSheet.Cells.Item(13, colCount * 17 + 39)).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            xlSheet.Range(xlSheet.Cells.Item(1, colCount * 17 + 41), xlSheet.Cells.Item(13, colCount * 17 + 48)).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

            ' Labels carry the block number, e.g. b = 2 writes "馬名3" to column 68.
            xlSheet.Cells.Item(1, colCount * 17 + 32).Value = "枠 " & colCount + 1
            xlSheet.Cells.Item(1, colCount * 17 + 33).Value = "馬 " & colCount + 1
            xlSheet.Cells.Item(1, colCount * 17 + 34).Value = "馬名" & colCount + 1
            xlSheet.Cells.Item(1, colCount * 17 + 35).Value = "騎手" & colCount + 1
            xlSheet.Cells.Item(1, colCount * 17 + 36).Value = "斤量" & colCount + 1
            xlSheet.Cells.Item(1, colCount * 17 + 37).Value = "性 " & colCount + 1
            xlSheet.Cells.Item(1, colCount * 17 + 38).Value = "年 " & colCount + 1
            xlSheet.Cells.Item(1, colCount * 17 + 39).Value = "タイム" & colCount + 1
            xlSheet.Cells.Item(1, colCount * 17 + 40).Value = "着差" & colCount + 1
            xlSheet.Cells.Item(1, colCount * 17 + 41).Value = "上り" & colCount + 1
            xlSheet.Cells.Item(1, colCount * 17 + 42).Value = "脚質" & colCount + 1
            xlSheet.Cells.Item(1, colCount * 17 + 43).Value = "着順" & colCount + 1
            xlSheet.Cells.Item(1, colCount * 17 + 44).Value = "入線" & colCount + 1
            xlSheet.Cells.Item(1, colCount * 17 + 45).Value = "3F " & colCount + 1
            xlSheet.Cells.Item(1, colCount * 17 + 46).Value = "4F " & colCount + 1
            xlSheet.Cells.Item(1, colCount * 17 + 47).Value = "DM " & colCount + 1
            xlSheet.Cells.Item(1, colCount * 17 + 48).Value = "DM-Time" & colCount + 1
        Next

        ' AA to AE are headed with the full-width place numbers 1 to 5.
        For colCount = 1 To 5
            xlSheet.Cells.Item(1, colCount + 26).Value = StrConv(colCount.ToString, VbStrConv.Wide) & "着"
        Next
        xlSheet.Range("AA:AE").ColumnWidth = 4
        xlSheet.Range("AA:AE").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

        xlSheet.Range("DM1").Value = "障害1600m"
        xlSheet.Range("DM1").ColumnWidth = 8
        ' Column n + 117 is headed "nF", e.g. column 118 is "1F" and column 142 is "25F".
        For colCount = 1 To 25
            xlSheet.Cells.Item(1, colCount + 117).Value = colCount & "F"
            xlSheet.Cells.Item(1, colCount + 117).ColumnWidth = 5
            xlSheet.Cells.Item(1, colCount + 117).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
        Next
        xlSheet = Nothing
    End Sub
End Module
