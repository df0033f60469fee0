' Builds Excel race sheets for the checked rows of frmMain.ListView2. For each row it fills that
' race's sheet with the race header, the column titles and the course record. When the SE file
' exists it also writes each runner's last five races, the per-condition results from UM, the
' pedigree and a prize-rate rank. Excel_TOKU drives the run: it opens the five record files into
' the module-level Tok, Sei, Uma, Rec and Den, opens one workbook per distinct SubItems(7)&Text
' key through GetExcel, and calls Sheet_Den and then Sheet_SE_INFO for each checked row.
' Afterwards it saves the workbooks, restores Excel's screen and calculation settings and closes
' the readers. The column layout is fixed: 33 race columns, five 25-column past-race blocks from
' 34 to 158, intervals and dates in 159–166, 28 four-column result groups up to 278, and horse
' data in 279–289.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Module シート特別

    '                       "1234567890123456789012345"

    Dim Tok As New vTOK
    ''' <summary>
    ''' The readers are module fields so that Sheet_Den and Sheet_SE_INFO see the records Excel_TOKU
    ''' opened and positioned. Excel_TOKU replaces them with new instances before opening and sets
    ''' them to Nothing after closing, so after a run the builders can only work when called again
    ''' from inside Excel_TOKU.
    ''' </summary>
    Dim Sei As New vSei
    Dim Uma As New vUma
    Dim Rec As New vRec
    Dim Den As New vDen

    '******************************************************
    Private Sub ProgressBar(ByVal ReadCount As Integer)
    '******************************************************

        frmMain.ToolStripProgressBar1.Value = ReadCount

    End Sub


    '*****************************************
    Private Sub StatusBarText(ByVal Text As String)
    '*****************************************

        frmMain.ToolStripStatusLabel3.Text = Space(4) & Text
    End Sub


    '****************************************
    Public Sub Excel_TOKU()
    '****************************************
        Dim i As Integer = 0
        ' The list rows supply all the inputs as text: SubItems(1) is the sheet index, SubItems(4)
        ' is the count summed for the go/no-go test, SubItems(7) plus Text is the workbook key,
        ' and SubItems(8) and SubItems(9) are the start and end positions passed to Sheet_SE_INFO
        ' and used for progress.
        Dim lvList As ListView = frmMain.ListView2
        Dim ReadCount As Integer = 0
        Dim Tosu As Integer = 0
        Dim ListCount As Integer = 0
        ' The start time is captured before any work so the elapsed time shown at the end covers
        ' file opening, sheet building and saving.
        Dim Time As System.DateTime = Now
        Dim TotalTime As TimeSpan
        Dim ProgBar As ToolStripProgressBar = frmMain.ToolStripProgressBar1
        Dim OldChok As String
        Dim BookName, DenPath, xlsPath As String
        Dim oldBook As String()
        Dim OldBookCount As Integer
        Dim Finish, Start, row As Integer

        frmMain.ToolStripStatusLabel4.Text = ""

        'レースにチェックのつけてある頭数を数える
        With lvList.Items
            ' An empty list returns before any file or Excel instance is touched.
            If .Count = 0 Then Exit Sub
            For i = 0 To .Count - 1
                ' ListCount first holds the total SubItems(4) of checked rows. Nothing runs if no
                ' row is checked or the checked rows total zero.
                If (.Item(i).Checked = True) Then ListCount = ListCount + intVal(.Item(i).SubItems(4).Text)
            Next
            If ListCount = 0 Then Exit Sub

            OldChok = ""
            ' Only row 0's SubItems(7) is used for the folder, so its first four characters pick
            ' the one subfolder under オープン.xlsPath that every workbook of this run is opened from.
            BookName = .Item(0).SubItems(7).Text
            xlsPath = オープン.xlsPath & Left(BookName, 4) & "\"
            ' All five record files are read from the TCOV folder under オープン.DenPath.
            DenPath = オープン.DenPath & "TCOV\"

            ' New instances are needed on every run because the previous run left all five fields
            ' set to Nothing.
            Tok = New vTOK
            Sei = New vSei
            Uma = New vUma
            Rec = New vRec
            Den = New vDen
            ' The readers are opened in a fixed order, and they must all be open before the loop,
            ' because both sheet builders read from them.
            Tok.Jv_Open(DenPath & "TK" & ".txt")
            Den.Jv_Open(DenPath & "RA" & ".jra")
            Sei.Jv_Open(DenPath & "SE" & ".jra")
            Uma.Jv_Open(DenPath & "UM" & ".jra")
            Rec.Jv_Open(DenPath & "RC" & ".txt")
            ' ListCount is reused here as the last row index.
            ListCount = .Count - 1
            ' Clearing BookName makes sure the first checked row always opens a workbook, even if
            ' its key matches row 0's SubItems(7).
            BookName = ""
            ProgBar.Value = 0
            ' The bar's Maximum is the last row's SubItems(9), and each row sets the bar to its
            ' own SubItems(9) below, so those values are expected to grow row by row.
            ProgBar.Maximum = intVal(.Item(ListCount).SubItems(9).Text)
            OldBookCount = 0
            ' Erase leaves oldBook as Nothing. The first ReDim Preserve then creates indexes 0 and
            ' 1, and index 0 is never filled.
            Erase oldBook
            For i = 0 To ListCount
                DoEvents()
                If (.Item(i).Checked = True) Then
                    'レースを読み込んでエクセル捕捉
                    If BookName <> .Item(i).SubItems(7).Text & .Item(i).Text Then
                        BookName = .Item(i).SubItems(7).Text & .Item(i).Text
                        StatusBarText("エクセル捕捉。。。")
                        OldBookCount = OldBookCount + 1
                        ReDim Preserve oldBook(OldBookCount)
                        oldBook(OldBookCount) = BookName & "RA" & ".xlsx"
                        ' The file opened is BookName & "RA.xlsx" in xlsPath; the same name is
                        ' stored in oldBook so that it can be saved by name at the end.
                        GetExcel(xlsPath, BookName & "RA.xlsx", 0)
                        ' With an Excel version below 12 the whole row loop stops, but the
                        ' workbooks already recorded in oldBook, including this one, are still
                        ' saved afterwards.
                        If xlApp.Application.Version < 12 Then Exit For
                        xlApp.Application.ScreenUpdating = False
                        ' Screen updates and recalculation are switched off while cells are
                        ' written and are restored only after all workbooks are saved.
                        xlApp.Application.Calculation = Excel.XlCalculation.xlCalculationManual
                    End If

                    ' The sheets are built only while a process named Excel exists; either way the
                    ' row is still unchecked below.
                    If Process.GetProcessesByName("Excel").Length > 0 Then
                        Start = intVal(.Item(i).SubItems(8).Text)
                        Finish = intVal(.Item(i).SubItems(9).Text)
                        frmMain.Text = .Item(i).Text & " " & .Item(i).SubItems(1).Text & " " & Trim(.Item(i).SubItems(3).Text & " " & .Item(i).SubItems(2).Text)
                        ' Tok is read at i + 1, so its records are numbered from 1 with one record
                        ' per list row, and Tok must be read before Rec because Tok.RecKEY chooses
                        ' the Rec record.
                        Tok.Jv_READ(i + 1)
                        Rec.Jv_READ(Tok.RecKEY)
                        Tosu = intVal(Den.Tosu)
                        ' SubItems(1) becomes the sheet index used by both builders in the active
                        ' workbook.
                        ReadCount = intVal(.Item(i).SubItems(1).Text)
                        'レースシートの作成
                        Sheet_Den(ReadCount)
                        '競争成績シートの作成
                        If Sei.FileExists = True Then
                            ' The runner data is written only when the SE file exists; without it
                            ' the sheet keeps just the layout from Sheet_Den.
                            Sheet_SE_INFO(ReadCount, Start, Finish)
                        End If

                    End If

                    ' Unchecking a processed row means a second run skips races already built.
                    .Item(i).Checked = False
                End If
                ' The bar is set for unchecked rows as well, so it advances through skipped races
                ' too.
                ProgBar.Value = intVal(.Item(i).SubItems(9).Text)
            Next

            ' The loop starts at 1 because index 0 of oldBook is never filled.
            For row = 1 To oldBook.Length - 1
                BookName = oldBook(row)
                ' Each workbook is saved by the file name it was opened with; a name listed twice
                ' is simply saved twice.
                xlApp.Workbooks(BookName).Save()
            Next

            ' These settings are applied to the application as a whole, so they also undo the
            ' changes made for every workbook opened in the loop.
            xlApp.Application.ScreenUpdating = True
            xlApp.Application.Visible = True
            xlApp.Application.Calculation = Excel.XlCalculation.xlCalculationAutomatic

            ' Each reader is closed before its reference is dropped, so a later run starts from a
            ' closed, new set.
            Tok.Jv_Close()
            Sei.Jv_Close()
            Uma.Jv_Close()
            Rec.Jv_Close()
            Den.Jv_Close()
            Den = Nothing
            Sei = Nothing
            Uma = Nothing
            Rec = Nothing
            Tok = Nothing

            Err_Check()

        End With
        'Bookを開いて選択したレースをシートにインフォを作成しセルを区切る

        frmMain.Text = SoftText & SoftVersion
        ' The "hh" format shows only the hours part of the TimeSpan, so a run lasting a day or
        ' more would lose the days.
        TotalTime = Now.Subtract(Time)
        StatusBarText(TotalTime.ToString("hh\:mm\:ss"))
        GC.Collect()

    End Sub

    '*****************************************
    Private Sub Sheet_Den(ByVal RaceNo As Integer)
    '*****************************************

        StatusBarText("特別レースシート。。。")
        ' The method lays out one race sheet: the race header in A1:Q5, 33 race column titles in
        ' row 6, the titles of five past-race blocks, and the titles for intervals, dates,
        ' condition groups and horse data out to column 289.
        Dim RaceTitle() As String
        Dim RowTitle() As String
        Dim Tosu As Integer = intVal(Tok.Tosu)
        Dim DATE_BABA_RACE As String 'ファイルの識別月日馬場レースＮＯ
        Dim Bamei_Kai As String 'ファイルの識別月日馬場レースＮＯ

        ' Index 0 is left empty so that index j maps directly to column j in the loop below.
        ReDim RaceTitle(33)
        RaceTitle(0) = ""
        RaceTitle(1) = "枠　　"
        RaceTitle(2) = "馬　　"
        RaceTitle(3) = "馬名　"
        RaceTitle(4) = "騎手　"
        RaceTitle(5) = "斤量　"
        RaceTitle(6) = "性年　"
        RaceTitle(7) = "間隔"
        RaceTitle(8) = "馬体重"
        RaceTitle(9) = "増減　"
        RaceTitle(10) = "人気　"
        RaceTitle(11) = "単勝　"
        RaceTitle(12) = "Prize "
        RaceTitle(13) = "Winner"
        RaceTitle(14) = "B 　　"
        RaceTitle(15) = "見習　"
        RaceTitle(16) = "毛色　"
        RaceTitle(17) = "調教師"
        RaceTitle(18) = "コード"
        RaceTitle(19) = "コード"
        RaceTitle(20) = "着順　"
        RaceTitle(21) = "入線　"
        RaceTitle(22) = "タイム"
        RaceTitle(23) = "着差　"
        RaceTitle(24) = "上り　"
        RaceTitle(25) = "脚質　"
        RaceTitle(26) = "１角　"
        RaceTitle(27) = "２角　"
        RaceTitle(28) = "３角　"
        RaceTitle(29) = "４角　"
        RaceTitle(30) = "馬身差"
        RaceTitle(31) = "異常　"
        RaceTitle(32) = "順位　"
        RaceTitle(33) = "ﾏｲﾆﾝｸﾞ"

        ' The widths are stored as zero-padded text and read with Val, so "015" becomes a width of
        ' 15.
        ReDim RowTitle(33)
        RowTitle(0) = ""
        RowTitle(1) = "004"
        RowTitle(2) = "004"
        RowTitle(3) = "015"
        RowTitle(4) = "008"
        RowTitle(5) = "005"
        RowTitle(6) = "004"
        RowTitle(7) = "006"
        RowTitle(8) = "006"
        RowTitle(9) = "005"
        RowTitle(10) = "004"
        RowTitle(11) = "006"
        RowTitle(12) = "005"
        RowTitle(13) = "008"
        RowTitle(14) = "004"
        RowTitle(15) = "004"
        RowTitle(16) = "005"
        RowTitle(17) = "008"
        RowTitle(18) = "006"
        RowTitle(19) = "006"
        RowTitle(20) = "004"
        RowTitle(21) = "004"
        RowTitle(22) = "006"
        RowTitle(23) = "005"
        RowTitle(24) = "005"
        RowTitle(25) = "004"
        RowTitle(26) = "004"
        RowTitle(27) = "004"
        RowTitle(28) = "004"
        RowTitle(29) = "004"
        RowTitle(30) = "010"
        RowTitle(31) = "006"
        RowTitle(32) = "004"
        RowTitle(33) = "007"

        ' The sheet is taken by index from the ActiveWorkbook, so the workbook for this row must
        ' be the active one when Sheet_Den is called.
        With xlApp.ActiveWorkbook.Sheets(RaceNo)

            .select()
            'シートタイトル割り振り
            .Cells.Clear()
            .cells.interior.colorIndex = 2
            .Rows("6:6").HorizontalAlignment = Excel.Constants.xlCenter

            For j = 1 To 33
                DoEvents()
                .Cells(6, j).Value = RaceTitle(j).Trim
                .Cells(6, j).ColumnWidth = Val(RowTitle(j))
            Next

            ' The date format is set before the value so that Tok.JvDate is shown as yy年MM月dd日.
            .Range("C1").NumberFormatLocal = "yy年MM月dd日"
            .Range("A1").Value = Tok.Baba
            .Range("B1").Value = Tok.Race
            .Range("C1").Value = Tok.JvDate
            .Range("A2").Value = Tok.Kaiji & "回"
            .Range("B2").Value = Tok.Nichi & "日"
            .Range("A3").Value = "発走"
            .Range("B3").Clear()
            '=条件の表示
            .Range("C2").Value = Tok.Sara.Trim
            .Range("C3").Value = Trim(Tok.Hondai)
            .Range("C4").Value = Trim(Tok.Fukudai)
            '=記号の表示
            .Range("D2").Value = Trim(Tok.Kigo)
            '=条件１・２・３
            .Range("G1").Value = "条件"
            .Range("G2").Value = "距離"
            .Range("G3").Value = "馬場"
            .Range("G4").Value = "廻り"
            .Range("H1").Value = Tok.ClassRA
            .Range("H2").Value = Tok.Kyori
            .Range("H3").Value = Tok.TrackRyaku
            .Range("H4").Value = Tok.TrackRL
            .Range("I1").Value = Tok.Juryo
            .Range("I2").Value = Trim(Tok.Course)
            ' The ｺｰｽ label appears only when Tok.Course holds a non-blank course.
            If Trim(Tok.Course) <> "" Then .Range("J2").Value = "ｺｰｽ"
            .Range("J1").Value = "頭数"
            .Range("K1").Value = Tok.Tosu
            '=着順の表示
            For i = 1 To 5
                ' Rows 1 to 5 of column L get full-width place labels; for example, i = 3 gives
                ' "３着". Column M next to them is labelled for prize money.
                .Range("L" & i.ToString).Value = StrConv(i.ToString, VbStrConv.Wide, 0) & "着"
                .Range("M" & i.ToString).Value = "賞金"
            Next
            '=ＰＡＴＴＥＲＮの表示
            .Range("N1").Value = "前3F"
            .Range("N2").Value = "前4F"
            .Range("N3").Value = "後3F"
            .Range("N4").Value = "後4F"
            .Range("R5").Value = "調教師"
            .Range("S5").Value = "騎手"
            .Range("A1:B5,C1:C2,H1:I5,K1").HorizontalAlignment = Excel.Constants.xlCenter
            .Range("A6:AD6").HorizontalAlignment = Excel.Constants.xlCenter
            .Range("L1:L5").font.size = 10
            .Range("L1:L5").HorizontalAlignment = Excel.Constants.xlCenter
            .Range("M1:M5").numberformatlocal = ("#,##0")
            ' The header row is two-toned: A6:S6 gets white text on colour 39, and T6:AG6 (columns
            ' 20 to 33) gets fill 36.
            .Range("A6", "S6").font.colorindex = 2
            .Range("A6", "S6").Interior.colorindex = 39
            .Range("T6", "AG6").Interior.ColorIndex = 36

            If Rec.FileExists Then
                StatusBarText("レコード読込中。。。")
                ' The lookup key is the course number, the distance and the track code of the
                ' current race.
                DATE_BABA_RACE = Tok.BabaNo & Tok.Kyori & Tok.TrackCD
                ' The first match needs Rec's special-race number to equal Tok.TokuNum, which
                ' gives the record for this particular race.
                If DATE_BABA_RACE & Tok.TokuNum = Rec.BabaNo & Rec.Kyori & Rec.TrackCD & Rec.TokuNum Then
                    .Range("Q1").Value = Rec.JvDate
                    .Range("Q2").Value = Rec.RecKubun
                    .Range("Q3").Value = Rec.Time
                    .Range("Q4").Value = Rec.Kisi(1)
                    .Range("Q5").Value = Rec.Futan(1)
                End If
                '=レコード表示
                If DATE_BABA_RACE & "0000" = Rec.BabaNo & Rec.Kyori & Rec.TrackCD & Rec.TokuNum Then
                    .Range("Q1").NumberFormatLocal = "yy/mm/dd"
                    .Range("Q1").Value = Rec.JvDate
                    .Range("Q2").Value = Rec.RecKubun
                    .Range("Q3").Value = Rec.Time
                    .Range("Q4").Value = Rec.Kisi(1)
                    .Range("Q5").Value = Rec.Futan(1)
                End If

            End If







            '***       前５走の表示                                     ***
            '******************************************************************
            StatusBarText("過去５走シート。。。")
            '=過去戦績の枠の表示

            ReDim RaceTitle(25)
            RaceTitle(0) = ""
            RaceTitle(1) = "前走"
            RaceTitle(2) = "外回"
            RaceTitle(3) = "状態"
            RaceTitle(4) = "条件"
            RaceTitle(5) = "距離"
            RaceTitle(6) = "頭数"
            RaceTitle(7) = "人気"
            RaceTitle(8) = "着順"
            RaceTitle(9) = "入線"
            RaceTitle(10) = "タイム"
            RaceTitle(11) = "着差"
            RaceTitle(12) = "上り"
            RaceTitle(13) = "１角"
            RaceTitle(14) = "２角"
            RaceTitle(15) = "３角"
            RaceTitle(16) = "４角"
            RaceTitle(17) = "脚質"
            RaceTitle(18) = "異常"
            RaceTitle(19) = "馬体"
            RaceTitle(20) = "増減"
            RaceTitle(21) = "騎手"
            RaceTitle(22) = "斤量"
            RaceTitle(23) = "枠順"
            RaceTitle(24) = "馬番"
            RaceTitle(25) = "ＤＭ"

            ReDim RowTitle(25)
            RowTitle(0) = ""
            RowTitle(1) = "006"
            RowTitle(2) = "004"
            RowTitle(3) = "004"
            RowTitle(4) = "006"
            RowTitle(5) = "006"
            RowTitle(6) = "004"
            RowTitle(7) = "004"
            RowTitle(8) = "004"
            RowTitle(9) = "004"
            RowTitle(10) = "006"
            RowTitle(11) = "005"
            RowTitle(12) = "005"
            RowTitle(13) = "004"
            RowTitle(14) = "004"
            RowTitle(15) = "004"
            RowTitle(16) = "004"
            RowTitle(17) = "004"
            RowTitle(18) = "006"
            RowTitle(19) = "006"
            RowTitle(20) = "005"
            RowTitle(21) = "010"
            RowTitle(22) = "004"
            RowTitle(23) = "004"
            RowTitle(24) = "004"
            RowTitle(25) = "004"

            With xlApp.ActiveWorkbook.Sheets(RaceNo)
                'シートタイトル割り振り
                For rct = 1 To 5
                    For i = 1 To 25
                        DoEvents()
                        ' Block 1's first title reads 前走, and the first title of blocks 2 to 5 is
                        ' replaced by "２走" to "５走".
                        If (rct = 1 And i = 1) Or i <> 1 Then
                            .Cells(6, rct * 25 + i + 8).Value = RaceTitle(i)
                        Else
                            .Cells(6, rct * 25 + i + 8).Value = StrConv(rct.ToString, VbStrConv.Wide, 0) & "走"
                        End If
                        ' The widths repeat for each block, so the columns of every past race have
                        ' the same widths.
                        .Cells(6, rct * 25 + i + 8).ColumnWidth = intVal(RowTitle(i))
                    Next
                    ' Blocks 2 and 4 get fill 36 and blocks 1, 3 and 5 get fill 34, so
                    ' neighbouring blocks differ.
                    If rct = 2 Or rct = 4 Then
                        .Range(.Cells(6, rct * 25 + 9), .Cells(6, rct * 25 + 33)).Interior.colorindex = 36
                    Else
                        .Range(.Cells(6, rct * 25 + 9), .Cells(6, rct * 25 + 33)).Interior.colorindex = 34
                    End If


                    ' For a 障 race, row 5 above each block's third column (the 状態 title) gets a 芝ダ
                    ' label.
                    If Tok.TrackRyaku = ("障") Then
                        .Cells(5, rct * 25 + 11).value = "芝ダ"
                    End If

                    .Cells(5, rct * 25 + 33).value = "Ｄマイニング"

                    ' Offsets 19 and 20 are the 着差 and 上り columns of each block; for block 1 they
                    ' are columns 44 and 45, the columns where Sei.TimeDiff and Sei.HaronTimeL3
                    ' are written.
                    .Range(.Cells(6, rct * 25 + 19), .Cells(6 + Tosu, rct * 25 + 20)).NumberFormatLocal = "0.0"
                    ' Offsets 9 to 18 and 21 to 33 are centred, which leaves the two one-decimal
                    ' columns with their default alignment.
                    .Range(.Cells(6, rct * 25 + 9), .Cells(6 + Tosu, rct * 25 + 18)).HorizontalAlignment = Excel.Constants.xlCenter
                    .Range(.Cells(6, rct * 25 + 21), .Cells(6 + Tosu, rct * 25 + 33)).HorizontalAlignment = Excel.Constants.xlCenter

                Next
            End With

            '***       馬毎の表示
            '******************************************************************
            StatusBarText("馬毎シート。。。")
            ReDim RaceTitle(4)
            RaceTitle(0) = ""
            ' The four suffixes 1, 2, 3 and 外 go over the four columns of each result group.
            RaceTitle(1) = "１"
            RaceTitle(2) = "２"
            RaceTitle(3) = "３"
            RaceTitle(4) = "外"

            .Cells(5, 162).value = "ローテション"
            ' Each group starts at column 166 + 4*g, and n picks the column inside it. For
            ' example, n = 2 puts 芝右２ in column 180.
            For n = 1 To 4
                ' Columns 159–162 (intervals) and 163–166 (dates) both get the "n走前" titles.
                Bamei_Kai = StrConv(n.ToString, VbStrConv.Wide, 0) & "走前"
                .Cells(6, n + 158).value = Bamei_Kai
                .Cells(6, n + 162).value = Bamei_Kai
                .Cells(6, n + 166).value = "Total" & RaceTitle(n)
                .Cells(6, n + 170).value = "中央" & RaceTitle(n)
                .Cells(6, n + 174).value = "芝直" & RaceTitle(n)
                .Cells(6, n + 178).value = "芝右" & RaceTitle(n)
                .Cells(6, n + 182).value = "芝左" & RaceTitle(n)
                .Cells(6, n + 186).value = "ダ直" & RaceTitle(n)
                .Cells(6, n + 190).value = "ダ右" & RaceTitle(n)
                .Cells(6, n + 194).value = "ダ左" & RaceTitle(n)
                .Cells(6, n + 198).value = "障害" & RaceTitle(n)
                .Cells(6, n + 202).value = "芝良" & RaceTitle(n)
                .Cells(6, n + 206).value = "芝稍" & RaceTitle(n)
                .Cells(6, n + 210).value = "芝重" & RaceTitle(n)
                .Cells(6, n + 214).value = "芝不" & RaceTitle(n)
                .Cells(6, n + 218).value = "ダ良" & RaceTitle(n)
                .Cells(6, n + 222).value = "ダ稍" & RaceTitle(n)
                .Cells(6, n + 226).value = "ダ重" & RaceTitle(n)
                .Cells(6, n + 230).value = "ダ不" & RaceTitle(n)
                .Cells(6, n + 234).value = "障良" & RaceTitle(n)
                .Cells(6, n + 238).value = "障稍" & RaceTitle(n)
                .Cells(6, n + 242).value = "障重" & RaceTitle(n)
                .Cells(6, n + 246).value = "障不" & RaceTitle(n)
                .Cells(6, n + 250).value = "芝短" & RaceTitle(n)
                .Cells(6, n + 254).value = "芝中" & RaceTitle(n)
                .Cells(6, n + 258).value = "芝長" & RaceTitle(n)
                .Cells(6, n + 262).value = "ダ短" & RaceTitle(n)
                .Cells(6, n + 266).value = "ダ中" & RaceTitle(n)
                .Cells(6, n + 270).value = "ダ長" & RaceTitle(n)
                ' This takes the n-th character, one style per column from 275 to 278.
                .Cells(6, n + 274).value = Mid("逃先差追", n, 1)
            Next n
            Bamei_Kai = "総賞金"
            .Cells(6, 279).value = "総賞金"
            .Cells(6, 280).value = "本賞金"
            .Cells(6, 281).value = "BirthDay"
            .Cells(5, 282).value = "LuckeyNumber"
            .Cells(6, 282).value = Tok.LuckeyNumber
            .Cells(6, 283).value = "父"
            .Cells(6, 284).value = "母"
            .Cells(6, 285).value = "母の父"
            .Cells(6, 286).value = "母の母"
            .Cells(6, 287).value = "馬主"
            .Cells(6, 288).value = "生産者"
            .Cells(6, 289).value = "産地"

            For GroupNo = 1 To 28
                ' GroupNo / 2 is a Double turned into text, and odd values give "x.5". Even groups
                ' get colour 34 and odd ones 36. Under a culture with a comma as decimal separator
                ' no "." appears, so every group gets 34. Groups run from 167–170 (GroupNo 1) to
                ' 275–278 (GroupNo 28).
                If InStr(GroupNo / 2, ".") = 0 Then
                    .Range(.Cells(6, (GroupNo * 4) + 163), .Cells(6, (GroupNo * 4) + 166)).Interior.colorIndex = 34
                Else
                    .Range(.Cells(6, (GroupNo * 4) + 163), .Cells(6, (GroupNo * 4) + 166)).Interior.colorIndex = 36
                End If
            Next

            ' Columns 166 to 278 all get a width of 5.5, which covers the result groups and column
            ' 166.
            .Range(.Cells(1, 166), .Cells(1, 278)).ColumnWidth = 5.5
            .Range(.Cells(1, 283), .Cells(1, 286)).ColumnWidth = 4
            ' JW to KC are columns 283 to 289, so this call also sets the four columns just above,
            ' and for them the width of 18 is the one that stays.
            .Range(.Range("JW1"), .Range("KC1")).ColumnWidth = 18
            '初期シート(Tok)
            .Range("FC1:FF1").columnwidth = 6
            ' FG to FJ are columns 163–166, which hold the race dates; this also overrides the 5.5
            ' width set on column 166.
            .Range("FG1:FJ1").columnwidth = 12
            '馬情報
            .Range("JS1:JT1").columnwidth = 12
            .Range("JU1").columnwidth = 12
            .Range("JV1").columnwidth = 4
            ' These ranges start at the title row 6 and run to row Tosu + 6, the last runner row.
            .Range("FC6:FJ" & Tosu + 6).HorizontalAlignment = Excel.Constants.xlCenter
            .Range(.Range("JU6"), .Range("JV" & Tosu + 6)).HorizontalAlignment = Excel.Constants.xlCenter
            .Range("KC6:KC" & Tosu + 6).HorizontalAlignment = Excel.Constants.xlCenter
            ' The thousands format is applied from row 7, the first runner row, to row Tosu + 7.
            .Range(.Range("JS7"), .Range("JT" & Tosu + 7)).NumberFormatLocal = ("#,##0")
        End With

    End Sub


    '*****************************************
    Private Sub Sheet_SE_INFO(ByVal RaceNo As Integer, ByVal Start As Integer, ByVal Finish As Integer)
    '*****************************************

        Dim UmaNum As Integer
        ' The method fills the runner rows 7 to Tosu + 6 of the sheet Sheet_Den prepared. For each
        ' runner it takes up to five SE records, reading RA at the same index; then it reads the
        ' UM record at Start + i - 1 for condition results and horse data. Last, it ranks the
        ' runners by a prize rate it computed along the way.
        Dim Start1_Count, ChokC_Count, iCount, StartC_or_D As Integer
        Dim MYOS_Past, MYOSD_Past As Integer
        Dim Start3_Count, Start1, Start2, Start3A As Integer
        Dim Tosu As Integer = intVal(Tok.Tosu)
        ' Start_Count carries over from one runner to the next, so the SE scan for each horse
        ' begins where the previous horse's last taken record was.
        Dim Start_Count As Integer = 1
        Dim Bamei_Kai As String
        Dim LastDate As String
        Dim KettoNo As String = ""
        Dim Sheet_VItem As Integer = 46
        Dim S_Day, S_Baba, S_Status As String
        ' DATA and Data_str are indexed by runner number from 1 to Tosu. Index 0 is unused, and
        ' column 2 holds the prize rate used for ranking.
        Dim DATA(Tosu, 3) As Double
        Dim Data_str(Tosu, 3) As String
        Dim Rank_No As Integer
        Dim V1, V2 As Double

        ReDim DATA(Tosu, 3)
        ReDim Data_str(Tosu, 3)

        'レース表示の範囲を選択しシート間で切替
        xlSheet = xlApp.ActiveWorkbook.Sheets(RaceNo)

        '*****************************************************************
        '***                   主シートの処理
        '***         馬の名前シートへのリンクとKYOSO_SEの読込
        '***         KYOSO_SEから競争データをMEMORYへの読込(5レース)
        '***         MEMORYから競争データの選択シートへの書込(5レース)
        '***         馬の名前シートへのリンクとKYOSO_SEの終了

        With xlApp.ActiveWorkbook.Sheets(RaceNo)
            With xlApp.ActiveWorkbook.Sheets(RaceNo)

                '========================================================================================
                '=********* Startは過去データの有無を確認して馬毎の５個のSTARTポイント(A2)を検索する *****
                '========================================================================================

                S_Day = Tok.JvDate
                S_Baba = Tok.Baba
                S_Status = Tok.JotaiSiba & Tok.JotaiDirt

                '******************************************************************
                '==                        JV馬毎レース検索
                '==   枠順と馬番の表示と競争成績データの存在するREC_START(A2)the検索
                '==  KYOSO_SEを読んでフラグをセットShnにシートと外を区分している
                '******************************************************************

                For i = 1 To Tosu
                    DoEvents()
                    UmaNum = i
                    If UmaNum > 0 Then

                        ' ToolStripProgressBar.Value throws once it passes Maximum, so Start +
                        ' Tosu - 1 must not exceed the last list row's SubItems(9).
                        ProgressBar(Start + i - 1)
                        ' The status shows the runner number against the field size, for example
                        ' runner 3 of 12 gives " 03 / 12 " followed by the name.
                        StatusBarText(UmaNum.ToString(" 00 /") & Tosu.ToString(" 00 ") & Tok.UmaBamei(i))
                        ' KettoNo is the key that must match both the SE records and the UM record
                        ' before either is written for this runner.
                        KettoNo = Tok.UmaKetto(i)
                        .Range("B" & (UmaNum + 6).ToString).Value = Tok.UmaNo(i)
                        .Range("C" & (UmaNum + 6).ToString).Value = Tok.UmaBamei(i)
                        .Range("F" & (UmaNum + 6).ToString).Value = Tok.UmaSex(i)
                        ' The trainer code gets a "C" prefix before it is written.
                        .Range("R" & (UmaNum + 6).ToString).Value = "C" & Tok.UmaChokCode(i)
                        .Range("Q" & (UmaNum + 6).ToString).Value = Tok.UmaChok(i)

                        '===============================================================================
                        '***          主シートの選択シートの捕捉と過去５レースの捕捉 ***
                        '===============================================================================

                        ChokC_Count = 0
                        Bamei_Kai = ""
                        LastDate = ""
                        ' The scan runs until five races are taken, a newer date is found, or the
                        ' SE file ends. SE rows are therefore expected grouped per horse in Tok's
                        ' runner order, and a horse whose rows lie before the previous horse's
                        ' last taken row is not found.
                        For BabaCount = Start_Count To Sei.Count
                            DoEvents()
                            Sei.Jv_READ(BabaCount)
                            If KettoNo = Sei.KettoNo Then
                                ' RA is read at the same index as SE. Columns 35–39 are filled
                                ' only when both records carry the same DateBabaRace; otherwise
                                ' they stay blank.
                                Den.Jv_READ(BabaCount)
                                If Bamei_Kai = "" Then
                                    Bamei_Kai = Sei.JvDate
                                End If
                                '同じ状態のレースが過去５レース進むまでリピートする。
                                If LastDate <> "" Then
                                    If LastDate < Sei.JvDate Then
                                        Exit For
                                    End If
                                End If
                                ' Only a row that is taken becomes the next runner's start, so a
                                ' horse listed again later (entered for two races) does not skip
                                ' the runners between.
                                Start_Count = BabaCount
                                '前日との日数をセルに書き込む
                                If ChokC_Count = 0 Then
                                    .Range("G" & (UmaNum + 6).ToString).Value = Lotetion(Sei.JvDate, Tok.JvDate)
                                Else
                                    .Cells(UmaNum + 6, 158 + ChokC_Count).value = Lotetion(Sei.JvDate, LastDate)
                                End If

                                ' Only the dates of the first four races are written, into columns
                                ' 163–166.
                                If ChokC_Count < 4 Then
                                    .Cells(UmaNum + 6, 163 + ChokC_Count).Value = Sei.JvDate
                                End If
                                LastDate = Sei.JvDate
                                ' Race number ChokC_Count (0 to 4) uses columns 34 +
                                ' 25*ChokC_Count onward. For example, the third race (ChokC_Count
                                ' 2) starts at column 84.
                                .Cells(UmaNum + 6, 34 + (ChokC_Count * 25)).Value = Sei.Baba
                                '=外表示
                                If Den.TrackUchiSoto = ("外") And Sei.DateBabaRace = Den.DateBabaRace Then
                                    .Cells(UmaNum + 6, 35 + (ChokC_Count * 25)).Value = "外"
                                End If
                                If Sei.DateBabaRace = Den.DateBabaRace Then
                                    .Cells(UmaNum + 6, 36 + (ChokC_Count * 25)).Value = Den.JotaiSiba & Den.JotaiDirt
                                    .Cells(UmaNum + 6, 37 + (ChokC_Count * 25)).Value = Den.ClassRA
                                    .Cells(UmaNum + 6, 38 + (ChokC_Count * 25)).Value = Den.TrackRyaku & Den.Kyori
                                    .Cells(UmaNum + 6, 39 + (ChokC_Count * 25)).Value = Den.Tosu
                                End If
                                ' Columns 40 to 58 of each block come only from SE, so they are
                                ' filled even when the RA record does not match.
                                .Cells(UmaNum + 6, 40 + (ChokC_Count * 25)).Value = Sei.Ninki
                                .Cells(UmaNum + 6, 41 + (ChokC_Count * 25)).Value = Sei.ChakuKakutei
                                .Cells(UmaNum + 6, 42 + (ChokC_Count * 25)).Value = Sei.ChakuNyusen
                                .Cells(UmaNum + 6, 43 + (ChokC_Count * 25)).Value = Sei.Time4
                                .Cells(UmaNum + 6, 44 + (ChokC_Count * 25)).Value = Sei.TimeDiff
                                .Cells(UmaNum + 6, 45 + (ChokC_Count * 25)).Value = Sei.HaronTimeL3

                                '通過順位を表示
                                .Cells(UmaNum + 6, 46 + (ChokC_Count * 25)).Value = Sei.Corner(1)
                                .Cells(UmaNum + 6, 47 + (ChokC_Count * 25)).Value = Sei.Corner(2)
                                .Cells(UmaNum + 6, 48 + (ChokC_Count * 25)).Value = Sei.Corner(3)
                                .Cells(UmaNum + 6, 49 + (ChokC_Count * 25)).Value = Sei.Corner(4)
                                .Cells(UmaNum + 6, 50 + (ChokC_Count * 25)).Value = Sei.Kyakusitu
                                .Cells(UmaNum + 6, 51 + (ChokC_Count * 25)).Value = Sei.IjoRyaku
                                .Cells(UmaNum + 6, 52 + (ChokC_Count * 25)).Value = Sei.Batai
                                .Cells(UmaNum + 6, 53 + (ChokC_Count * 25)).Value = Sei.Zogen
                                .Cells(UmaNum + 6, 54 + (ChokC_Count * 25)).Value = Sei.Kisi
                                .Cells(UmaNum + 6, 55 + (ChokC_Count * 25)).Value = Sei.Futan
                                .Cells(UmaNum + 6, 56 + (ChokC_Count * 25)).Value = Sei.Wak
                                .Cells(UmaNum + 6, 57 + (ChokC_Count * 25)).Value = Sei.Uma
                                .Cells(UmaNum + 6, 58 + (ChokC_Count * 25)).Value = Sei.DataMiningRank

                                ' The counter moves only when a race was written, so unmatched
                                ' rows take no block.
                                ChokC_Count = ChokC_Count + 1
                            End If
                            ' This check runs after every row, matched or not, and ends the scan
                            ' once five races are in.
                            If ChokC_Count >= 5 Then
                                Exit For
                            End If
                        Next BabaCount

                        ''***************************************************************************
                        ''***          主シートのタイトル表示と選択シートの捕捉            ***
                        ''***************************************************************************

                        Uma.Jv_READ(Start + i - 1)
                        If KettoNo = Uma.KettoNo Then
                            For u_Count = 1 To 4
                                ' The fourth column of each group (外) holds the sum of UM indexes
                                ' 4, 5 and 6. For example, 2 + 1 + 3 gives 6.
                                If u_Count = 4 Then
                                    .Cells(UmaNum + 6, u_Count + 166).Value = intVal(Uma.ChakuSogo(4)) + intVal(Uma.ChakuSogo(5)) + intVal(Uma.ChakuSogo(6))
                                    .Cells(UmaNum + 6, u_Count + 170).Value = Val(Uma.ChakuChuo(4)) + Val(Uma.ChakuChuo(5)) + Val(Uma.ChakuChuo(6))
                                    ' The seven track groups land in columns 175–202 (芝直 to 障害).
                                    ' For example, group 3 with u_Count 2 gives 3*4 + 2 + 170 =
                                    ' 184, the 芝左２ column.
                                    For ChokC_Count = 1 To 7
                                        .Cells(UmaNum + 6, ChokC_Count * 4 + u_Count + 170).Value = Val(Uma.ChakuBaba(ChokC_Count, 4)) + Val(Uma.ChakuBaba(ChokC_Count, 5)) + Val(Uma.ChakuBaba(ChokC_Count, 6))
                                    Next ChokC_Count
                                    ' The twelve going groups land in columns 203–250 (芝良 to 障不).
                                    For ChokC_Count = 1 To 12
                                        .Cells(UmaNum + 6, ChokC_Count * 4 + u_Count + 198).Value = Val(Uma.ChakuJotai(ChokC_Count, 4)) + Val(Uma.ChakuJotai(ChokC_Count, 5)) + Val(Uma.ChakuJotai(ChokC_Count, 6))
                                    Next ChokC_Count
                                    ' The six distance groups land in columns 251–274 (芝短 to ダ長).
                                    For ChokC_Count = 1 To 6
                                        .Cells(UmaNum + 6, ChokC_Count * 4 + u_Count + 246).Value = Val(Uma.ChakuKyori(ChokC_Count, 4)) + Val(Uma.ChakuKyori(ChokC_Count, 5)) + Val(Uma.ChakuKyori(ChokC_Count, 6))
                                    Next ChokC_Count
                                Else
                                    .Cells(UmaNum + 6, u_Count + 166).Value = Uma.ChakuSogo(u_Count)
                                    .Cells(UmaNum + 6, u_Count + 170).Value = Uma.ChakuChuo(u_Count)
                                    For ChokC_Count = 1 To 7
                                        .Cells(UmaNum + 6, ChokC_Count * 4 + u_Count + 170).Value = Uma.ChakuBaba(ChokC_Count, u_Count)
                                    Next ChokC_Count
                                    For ChokC_Count = 1 To 12
                                        .Cells(UmaNum + 6, ChokC_Count * 4 + u_Count + 198).Value = Uma.ChakuJotai(ChokC_Count, u_Count)
                                    Next ChokC_Count
                                    For ChokC_Count = 1 To 6
                                        .Cells(UmaNum + 6, ChokC_Count * 4 + u_Count + 246).Value = Uma.ChakuKyori(ChokC_Count, u_Count)
                                    Next ChokC_Count
                                End If
                                ' Kyakusitu 1 to 4 fill columns 275–278 under 逃, 先, 差 and 追.
                                .Cells(UmaNum + 6, u_Count + 274).Value = Uma.Kyakusitu(u_Count)
                            Next u_Count
                            ' DATA(n, 2) is earned prize per start per year of age. Example: 30000
                            ' earned in 10 starts by a horse aged 4 gives 30000 / 10 / 4 = 750.
                            ' When Tok.TrackRyaku is 障, jump earnings and starts (Total_ALL -
                            ' Total_Heichi) are used, otherwise flat ones.
                            If Tok.TrackRyaku = ("障") Then
                                ' In both branches column 279 gets the Honsyo total and column 280
                                ' gets the Syutoku total, and the rate is computed from the
                                ' Syutoku value.
                                .Cells(UmaNum + 6, 279).Value = Uma.RuikeiHonsyoSyogai
                                .Cells(UmaNum + 6, 280).Value = Uma.RuikeiSyutokuSyogai
                                DATA(UmaNum, 2) = intVal(Uma.RuikeiSyutokuSyogai) / (Uma.Total_ALL - Uma.Total_Heichi) / (Val(Tok.Year) - Val(Uma.BirthDateYear))
                                DATA(UmaNum, 1) = UmaNum
                            Else
                                .Cells(UmaNum + 6, 279).Value = Uma.RuikeiHonsyoHeiti
                                .Cells(UmaNum + 6, 280).Value = Uma.RuikeiSyutokuHeichi
                                DATA(UmaNum, 2) = intVal(Uma.RuikeiSyutokuHeichi) / (Uma.Total_ALL - Uma.Total_Jump) / (Val(Tok.Year) - Val(Uma.BirthDateYear))
                                DATA(UmaNum, 1) = UmaNum
                            End If
                            .Cells(UmaNum + 6, 281).Value = Uma.BirthDay
                            .Cells(UmaNum + 6, 282).Value = Uma.LuckeyNumber
                            ' KettoBamei indexes 1, 2, 5 and 6 fill the 父, 母, 母の父 and 母の母 columns
                            ' in that order.
                            .Cells(UmaNum + 6, 283).Value = Uma.KettoBamei(1).Trim
                            .Cells(UmaNum + 6, 284).Value = Uma.KettoBamei(2).Trim
                            .Cells(UmaNum + 6, 285).Value = Uma.KettoBamei(5).Trim
                            .Cells(UmaNum + 6, 286).Value = Uma.KettoBamei(6).Trim
                            .Cells(UmaNum + 6, 287).Value = Trim(Uma.Banusi)
                            .Cells(UmaNum + 6, 288).Value = Trim(Uma.Breeder)
                            .Cells(UmaNum + 6, 289).Value = Trim(Uma.Sanchi)
                        End If
                    End If
                Next
            End With
            '******* 捕捉状態から表示状態に移行
            .Range(.Range("C7"), .Range("D" & Tosu + 7)).font.size = 10
            .Range(.Range("P7"), .Range("Q" & Tosu + 7)).font.size = 10
            .Range(.Range("A7"), .Range("B" & Tosu + 7)).HorizontalAlignment = Excel.Constants.xlCenter
            .Range(.Range("D7"), .Range("J" & Tosu + 7)).HorizontalAlignment = Excel.Constants.xlCenter
            .Range(.Range("L7"), .Range("L" & Tosu + 7)).HorizontalAlignment = Excel.Constants.xlCenter
            .Range(.Range("N7"), .Range("Q" & Tosu + 7)).HorizontalAlignment = Excel.Constants.xlCenter
            .Range(.Range("T7"), .Range("AC" & Tosu + 7)).HorizontalAlignment = Excel.Constants.xlCenter
            .Range(.Range("AD7"), .Range("AD" & Tosu + 7)).HorizontalAlignment = Excel.Constants.xlRight
            .Range(.Range("AE7"), .Range("AF" & Tosu + 7)).HorizontalAlignment = Excel.Constants.xlCenter
            ' W and X (columns 23 and 24) are the タイム and 着差 columns of the race area and get one
            ' decimal place.
            .Range(.Range("W7"), .Range("X" & Tosu + 7)).NumberFormatLocal = "0.0"

            ' BorderIn and BorderOut are called right after SelectCell is set, using style 1 for
            ' the header row and style 2 for the runner rows.
            SelectCell = .Range("A6:KC6")
            Call BorderIn(1)
            Call BorderOut(1)
            ' UmaNum equals Tosu after the loop, so borders cover runner rows 7 to Tosu
            ' + 6 from A to KC (column 289).
            SelectCell = .Range("A7:KC" & UmaNum + 6)
            Call BorderIn(2)
            Call BorderOut(2)

            '************************  Rankの表示　***************************
            If Tosu > 8 Then
                Rank_No = 8
            Else
                Rank_No = Tosu
            End If
            ' Each runner's rank is 1 plus the number of other runners with a strictly higher
            ' positive rate, so ties share a rank. For example, the rates 750, 500, 750 and 0 give
            ' ranks 1, 3 and 1, and the runner with 0 gets no rank.
            For jj = 1 To Tosu
                Rank_No = 1
                V1 = DATA(jj, 2)
                If DATA(jj, 2) > 0 Then
                    For AAA = 1 To Tosu
                        V2 = DATA(AAA, 2)
                        If V1 < V2 And V2 > 0 And jj <> AAA Then
                            Rank_No = Rank_No + 1
                        End If
                    Next AAA
                End If
                Select Case V1
                    ' A rate of 0 gets Tosu as its rank text, but that text is never written,
                    ' because the cells are filled only for positive rates.
                    Case Is = 0
                        Data_str(jj, 1) = Tosu.ToString
                    Case Else
                        Data_str(jj, 1) = Rank_No.ToString
                End Select
                ' The rate is shown rounded with thousands separators; for example, 1234.5 becomes
                ' "1,235".
                Data_str(jj, 3) = V1.ToString("#,###")
                ' Column L gets the rank and column M gets the formatted rate, in the runner's row
                ' under the place and prize labels of rows 1 to 5.
                If DATA(jj, 2) > 0 Then
                    .Range("L" & (jj + 6).ToString).Value = Data_str(jj, 1)
                    .Range("M" & (jj + 6).ToString).Value = Data_str(jj, 3)
                End If
            Next

        End With

End Sub


End Module
