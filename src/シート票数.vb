' Writes vote counts for the checked races into Excel workbooks, one sheet per race. Excel_HYO
' walks the checked rows of frmMain.ListView2 and opens the H1 and H6 text files once, through the
' module-level readers Hyo and Hyo3. It opens one workbook for each run of rows that share a key,
' and calls Sheet_HYO for each race whose record exists. Sheet_HYO uses those readers as Excel_HYO
' left them and rebuilds the sheet whose index is the race number. Workbooks are saved, and screen
' updating and calculation restored, only after the row loop ends.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports PrizeWinner.App設定
Imports PrizeWinner.シートエクセル
Imports PrizeWinner.共通
Imports PrizeWinner.オープン
Imports PrizeWinner.受渡
Imports PrizeWinner.定数
Module シート票数
    ''' <summary>
    ''' Reader over the H1 file; Excel_HYO opens it before its row loop and sets it to Nothing
    ''' afterwards, so Sheet_HYO can only run inside that loop.
    ''' </summary>
    Private Hyo As vHyo
    ''' <summary>
    ''' Reader over the H6 file, with the same lifetime as Hyo; it is positioned by the key that Hyo
    ''' returns, not by row number.
    ''' </summary>
    Private Hyo3 As vHyo3
    ''' <summary>
    ''' Excel_HYO sets Maximum to the row count and passes Y + 1, so the value stays within
    ''' 1..Maximum.
    ''' </summary>
    Private Sub ProgressBar(ByVal ReadCount As Integer)
        frmMain.ToolStripProgressBar1.Value = ReadCount
    End Sub
    Private Sub StatusBarText(ByVal Text As String)
        frmMain.ToolStripStatusLabel3.Text = Space(4) & Text
    End Sub

    Public Sub Excel_HYO()
        Dim Excel案内 As ListView = frmMain.ListView2
        Dim ProgresBar As ToolStripProgressBar = frmMain.ToolStripProgressBar1
        Dim StartTime As Date = Now
        Dim RaceNo As Integer = 0
        Dim SoutaiCount As Integer = 0
        Dim Y As Integer
        Dim fileXLS As String
        Dim fileDen As String
        With Excel案内.Items
            ' SubItems(4) of the checked rows is summed; a total of zero, from no checked rows or
            ' all-zero values, ends the run before any file or workbook is opened.
            If .Count = 0 Then Exit Sub
            For Y = 0 To .Count - 1
                If .Item(Y).Checked Then SoutaiCount += intVal(.Item(Y).SubItems(4).Text)
            Next
            If SoutaiCount = 0 Then Exit Sub

            Dim RACEBAK As String = ""
            ' The first row's SubItems(7) picks the folders, whether or not that row is checked.
            ' Its first four characters name the subfolder under xlsPath and DenPath\Den, and the
            ' whole key prefixes the H1/H6 file names, so every row is read from these same two
            ' files.
            Dim KEY17 = .Item(0).SubItems(7).Text
            fileXLS = xlsPath & Left(KEY17, 4) & "\"
            fileDen = DenPath & "Den\" & Left(KEY17, 4) & "\" & KEY17
            Hyo = New vHyo
            Hyo3 = New vHyo3
            Hyo.Jv_Open(fileDen & "H1.txt")
            Hyo3.Jv_Open(fileDen & "H6.txt")
            Dim SoutaiMax As Integer = .Count - 1
            ' Cleared so that the first checked row always counts as a new key and opens its
            ' workbook.
            KEY17 = ""

            With ProgresBar
                .Value = 0
                .Maximum = Excel案内.Items.Count
            End With

            Dim xlWorkBooks As Integer = 0
            ' Names are stored from index 1 and index 0 stays empty, which is why the save loop
            ' starts at 1; two new keys give a length of 3 with indexes 1 and 2 saved.
            Dim xlBooks() As String = Nothing
            For Y = 0 To SoutaiMax
                DoEvents()
                If .Item(Y).Checked Then
                    ' A workbook is opened only when SubItems(7) plus the row text differs from
                    ' the previous checked row's, so consecutive rows with one key share a
                    ' workbook; a key that comes back after another one is opened and listed
                    ' again.
                    If KEY17 <> .Item(Y).SubItems(7).Text & .Item(Y).Text Then
                        KEY17 = .Item(Y).SubItems(7).Text & .Item(Y).Text
                        StatusBarText("エクセル捕捉。。。")
                        xlWorkBooks += 1
                        ReDim Preserve xlBooks(xlWorkBooks)
                        xlBooks(xlWorkBooks) = KEY17 & "HY.xlsx"
                        GetExcel(fileXLS, KEY17 & "HY.xlsx", 2)
                        ' A version below 12 stops the whole loop and leaves later rows checked;
                        ' the name was already added, so that workbook is still saved below.
                        If xlApp.Application.Version < 12 Then Exit For
                        ' Screen updating and automatic calculation stay off for the bulk cell
                        ' writes and are restored only after the loop.
                        xlApp.Application.ScreenUpdating = False    'False
                        xlApp.Application.Calculation = XlCalculation.xlCalculationManual
                    End If

                    ' Rows are written only while an Excel process exists; otherwise the row is
                    ' just unchecked.
                    If Process.GetProcessesByName("Excel").Length > 0 Then
                        frmMain.Text = .Item(Y).Text & " " & .Item(Y).SubItems(1).Text & " " & Trim(.Item(Y).SubItems(3).Text & " " & .Item(Y).SubItems(2).Text)
                        ' The H1 record is fetched by position Y + 1, so list order must match
                        ' record order; Hyo3 is then found by the value of Hyo.DateBabaRace rather
                        ' than by position.
                        Hyo.Jv_READ(Y + 1)
                        Hyo3.Jv_READ(Hyo.DateBabaRace())
                        SoutaiCount = intVal(Hyo.Tosu())
                        RaceNo = intVal(.Item(Y).SubItems(1).Text)
                        ' The sheet index is the row's SubItems(1): for example, race 11 writes to
                        ' Sheets(11) of the active workbook.
                        If Hyo.FileExists Then Sheet_HYO(RaceNo)
                    End If
                    ' Processed rows are unchecked so that a second run skips them.
                    .Item(Y).Checked = False
                End If
                ProgressBar(Y + 1)
            Next
            ' Runs after an early exit from the loop too, so every workbook that was opened is
            ' saved.
            For Y = 1 To xlBooks.Length - 1
                KEY17 = xlBooks(Y)
                xlApp.Workbooks(KEY17).Save()
            Next
            xlApp.Application.ScreenUpdating = True
            xlApp.Application.Visible = True
            xlApp.Application.Calculation = XlCalculation.xlCalculationAutomatic
            ' The readers are closed and released here; the next run reopens them.
            Hyo.Jv_Close()
            Hyo3.Jv_Close()
            Hyo = Nothing
            Hyo3 = Nothing
            Err_Check()
        End With
        frmMain.Text = SoftText & SoftVersion
        ' Only minutes and seconds are shown, so hours are dropped from the status text.
        Dim ProcessTime As TimeSpan = Now.Subtract(StartTime)
        StatusBarText(ProcessTime.Minutes & "分 " & ProcessTime.Seconds & "秒")
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Rebuilds one sheet: titles and totals in rows 1–4, headers in row 5, then side-by-side
    ''' tables from row 6.
    ''' </summary>
    Private Sub Sheet_HYO(ByVal RaceNo As Integer)
        Dim I As Integer = 0
        Dim J As Integer
        Dim K As Integer
        Dim hyoHD() As String
        Dim X1 As Integer = 0
        Dim X2 As Integer = 0
        Dim X3 As Integer = 0
        Dim Uma_All As Integer
        Dim Hyo_All As Integer
        Dim SoutaiCount As Integer = 0
        Dim waku1 As Integer
        Dim waku2 As Integer

        Uma_All = 0
        Hyo_All = 0
        With frmMain
            frmMain.Text = Hyo.Baba & " " & Hyo.Race & "R " & Hyo.Year & "年 " & Hyo.Month & "月 " & Hyo.Day & "日 " & Hyo.Kaiji & "回 " & Hyo.Nichi & "日"
        End With

        hyoHD = {"", "馬番", "人気", "単勝", "複勝", "No", "枠番", "枠番", "枠連", "No", "馬番", "馬番", "馬連", "ワイド", "No", "馬番", "馬番", "馬単"}
        ' Sheets are addressed by index, so the workbook needs at least RaceNo sheets, in race
        ' order.
        With CType(xlApp.ActiveWorkbook.Sheets(RaceNo), Excel.Worksheet)
            .Select()
            ' Clearing first means rows left from a longer earlier table never remain.
            .Cells.Clear()
            .Cells.Interior.ColorIndex = 2
            .Columns.ColumnWidth = 10
            .Range("A:B,E:G,J:K").ColumnWidth = 4
            .Range("I:I").ColumnWidth = 5
            .Rows("5:5").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

            For I = 1 To hyoHD.Length - 1
                .Cells(5, I).Value = hyoHD(I)
            Next

            .Range("A1").Value = Hyo.Baba()
            .Range("B1").Value = Hyo.Race()
            .Range("C1").Value = Hyo.JvDate()
            .Range("A2").Value = Hyo.Kaiji() & "回"
            .Range("B2").Value = Hyo.Nichi() & "日"

            .Range("A1:B2").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Range("A3").Value = "票数合計"
            ' Each of the six totals sits above the first value column of its table (C, D, H, L,
            ' M, Q); index 7 and Hyo3's totals are written later to V and AA.
            .Range("C3").Value = Hyo.HyoTotal(1)
            .Range("D3").Value = Hyo.HyoTotal(2)
            .Range("H3").Value = Hyo.HyoTotal(3)
            .Range("L3").Value = Hyo.HyoTotal(4)
            .Range("M3").Value = Hyo.HyoTotal(5)
            .Range("Q3").Value = Hyo.HyoTotal(6)
            .Range("A4").Value = "返還合計"
            .Range("C4").Value = Hyo.HyoTotalHenkan(1)
            .Range("D4").Value = Hyo.HyoTotalHenkan(2)
            .Range("H4").Value = Hyo.HyoTotalHenkan(3)
            .Range("L4").Value = Hyo.HyoTotalHenkan(4)
            .Range("M4").Value = Hyo.HyoTotalHenkan(5)
            .Range("Q4").Value = Hyo.HyoTotalHenkan(6)

            Uma_All = intVal(Hyo.Tosu())
            ' Uma_All and Hyo_All are overwritten with frame numbers in the pair loop, so the
            ' runner count is read again only through Hyo.Tosu.
            Hyo_All = Uma_All * (Uma_All - 1) / 2
            ' With Tosu below 2, e.g. "1", only titles, totals and row-5 headers are written, with
            ' no tables or borders.
            If Uma_All < 2 Then Exit Sub
            For X1 = 1 To Uma_All
                DoEvents()
                ' Horse X1 goes to row 5 + X1, so 16 runners fill rows 6..21.
                .Cells(5 + X1, 1).Value = Hyo.HyoTan_Uma(X1)
                .Cells(5 + X1, 2).Value = Hyo.HyoTan_Ninki(X1)
                .Cells(5 + X1, 3).Value = Hyo.HyoTan(X1)
                .Cells(5 + X1, 4).Value = Hyo.HyoFuk(X1)
            Next
            .Range("A5:D5").Interior.ColorIndex = 39
            .Range("A5:D5").Font.ColorIndex = 2
            ' SelectCell is assigned before each BorderIn/BorderOut pair; the border calls take no
            ' range, so this order must be kept.
            SelectCell = .Range(.Cells(5, 1), .Cells(5 + Uma_All, 4))
            BorderIn(2)
            BorderOut(2)

            X3 = 0
            ' When Hatubai(4) is "7", the I..M table lists horse pairs with both vote columns;
            ' otherwise it lists only frame pairs, with no values in L and M.
            If Hyo.Hatubai(4) = "7" Then
                ' 153 equals 18*17/2. Blank slots are skipped and X3 packs the rest into
                ' consecutive rows from row 6.
                For X1 = 1 To 153
                    DoEvents()
                    If Trim(Hyo.HyoUma(X1)) <> "" Then
                        X3 = X3 + 1
                        waku1 = intVal(Hyo.HyoUma_Uma1(X1))
                        waku2 = intVal(Hyo.HyoUma_Uma2(X1))
                        ' Horse numbers are mapped through Wakjun, so the J/K cells are coloured
                        ' by frame, not by horse number.
                        Uma_All = Hyo.Wakjun(waku1)
                        Hyo_All = Hyo.Wakjun(waku2)
                        .Range("I" & X3 + 5).Value = X3
                        .Range("J" & X3 + 5).Value = waku1
                        .Range("K" & X3 + 5).Value = waku2
                        .Range("L" & X3 + 5).Value = Hyo.HyoUma(X1)
                        .Range("M" & X3 + 5).Value = Hyo.HyoWide(X1)
                        .Range("J" & X3 + 5).Interior.ColorIndex = Sheet_Color(Uma_All)
                        .Range("K" & X3 + 5).Interior.ColorIndex = Sheet_Color(Hyo_All)
                        .Range("J" & X3 + 5).Font.ColorIndex = Sheet_Font(Uma_All)
                        .Range("K" & X3 + 5).Font.ColorIndex = Sheet_Font(Hyo_All)
                    End If
                Next
            Else
                For X1 = 1 To 36
                    DoEvents()
                    If Trim(Hyo.HyoWak_Uma1(X1)) <> "" Then
                        X3 = X3 + 1
                        waku1 = intVal(Hyo.HyoWak_Uma1(X1))
                        waku2 = intVal(Hyo.HyoWak_Uma2(X1))
                        .Range("I" & X3 + 5).Value = X3
                        .Range("J" & X3 + 5).Value = waku1
                        .Range("K" & X3 + 5).Value = waku2
                        .Range("J" & X3 + 5).Interior.ColorIndex = Sheet_Color(waku1)
                        .Range("K" & X3 + 5).Interior.ColorIndex = Sheet_Color(waku2)
                        .Range("J" & X3 + 5).Font.ColorIndex = Sheet_Font(waku1)
                        .Range("K" & X3 + 5).Font.ColorIndex = Sheet_Font(waku2)
                    End If
                Next
            End If

            .Range("E5:M5").Interior.ColorIndex = 35
            .Range("I6:K" & X3 + 5).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            SelectCell = .Range(.Range("I5"), .Range("M" & X3 + 5))

            ' X3 = 0 leaves only the header row and draws no borders; one data row uses the
            ' argument 1, and more rows use 2.
            Select Case X3
                Case 0
                Case 1
                    BorderIn(1)
                    BorderOut(1)
                Case Else
                    BorderIn(2)
                    BorderOut(2)
            End Select


            X3 = 0
            ' 33*9+9 is 306, which equals 18*17; the status bar shows progress on every slot,
            ' blank or not.
            For X1 = 1 To 33 * 9 + 9
                DoEvents()
                StatusBarText("馬単 票数 " & X1 & " / " & (33 * 9 + 9) & "  " & Hyo.Baba() & " " & Hyo.RaceNo() & "R")
                If Trim(Hyo.HyoTan2(X1)) <> "" Then
                    X3 = X3 + 1
                    .Range("N" & X3 + 5).Value = X3
                    .Range("O" & X3 + 5).Value = Hyo.HyoTan2_Uma1(X1)
                    .Range("P" & X3 + 5).Value = Hyo.HyoTan2_Uma2(X1)
                    .Range("Q" & X3 + 5).Value = Hyo.HyoTan2(X1)
                End If
            Next
            .Range("N5:Q5").Interior.ColorIndex = 36
            .Range("N:P").ColumnWidth = 6
            .Range("N6:P" & X3 + 5).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            SelectCell = .Range(.Range("N5"), .Range("Q" & X3 + 5))
            Select Case X3
                Case 0
                Case 1
                    BorderIn(1)
                    BorderOut(1)
                Case Else
                    BorderIn(2)
                    BorderOut(2)
            End Select
            ' This table is written only when sikiFuk3 is on; its headers are set here because
            ' hyoHD stops at column Q.
            If App設定.appSettings.sikiFuk3 Then
                X3 = 0
                ' 816 equals 18*17*16/6.
                For X1 = 1 To 816
                    DoEvents()
                    StatusBarText("３連複 票数 " & X1 & " / " & (816) & "  " & Hyo.Baba() & " " & Hyo.RaceNo() & "R")
                    If Trim(Hyo.HyoFuk3(X1)) <> "" Then
                        X3 = X3 + 1
                        .Range("R" & X3 + 5).Value = X3
                        .Range("S" & X3 + 5).Value = Hyo.HyoFuk3_Uma1(X1)
                        .Range("T" & X3 + 5).Value = Hyo.HyoFuk3_Uma2(X1)
                        .Range("U" & X3 + 5).Value = Hyo.HyoFuk3_Uma3(X1)
                        .Range("V" & X3 + 5).Value = Hyo.HyoFuk3(X1)
                    End If
                Next
                .Range("V3").Value = Hyo.HyoTotal(7)
                .Range("V4").Value = Hyo.HyoTotalHenkan(7)

                .Range("R5").Value = "No"
                .Range("S5").Value = "馬番"
                .Range("T5").Value = "馬番"
                .Range("U5").Value = "馬番"
                .Range("V5").Value = "３連複"
                .Range("R5:V5").Interior.ColorIndex = 35
                .Range("R:U").ColumnWidth = 6
                .Range("R6:U" & X3 + 5).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                SelectCell = .Range(.Range("R5"), .Range("V" & X3 + 5))
                Select Case X3
                    Case 0
                    Case 1
                        BorderIn(1)
                        BorderOut(1)
                    Case Else
                        BorderIn(2)
                        BorderOut(2)
                End Select
            End If

            ' Needs both an existing H6 record and the sikiTan3 setting; its totals come from
            ' Hyo3, with no index.
            If Hyo3.FileExists And App設定.appSettings.sikiTan3 Then
                X3 = 0
                ' 4896 equals 18*17*16.
                For X1 = 1 To 4896
                    DoEvents()
                    StatusBarText("３連単 票数 " & X1 & " / " & (4896) & "  " & Hyo.Baba() & " " & Hyo.RaceNo() & "R")
                    If Trim(Hyo3.HyoTan3(X1)) <> "" Then
                        X3 = X3 + 1
                        .Range("W" & X3 + 5).Value = X3
                        .Range("X" & X3 + 5).Value = Hyo3.HyoTan3_Uma1(X1)
                        .Range("Y" & X3 + 5).Value = Hyo3.HyoTan3_Uma2(X1)
                        .Range("Z" & X3 + 5).Value = Hyo3.HyoTan3_Uma3(X1)
                        .Range("AA" & X3 + 5).Value = Hyo3.HyoTan3(X1)
                    End If
                Next
                .Range("AA3").Value = Hyo3.HyoTotal
                .Range("AA4").Value = Hyo3.HyoTotalHenkan

                .Range("W5").Value = "No"
                .Range("X5").Value = "馬番"
                .Range("Y5").Value = "馬番"
                .Range("Z5").Value = "馬番"
                .Range("AA5").Value = "３連単"
                .Range("W5:AA5").Interior.ColorIndex = 36
                .Range("W:Z").ColumnWidth = 6
                .Range("W6:Z" & X3 + 5).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                SelectCell = .Range(.Range("W5"), .Range("AA" & X3 + 5))
                Select Case X3
                    Case 0
                    Case 1
                        BorderIn(1)
                        BorderOut(1)
                    Case Else
                        BorderIn(2)
                        BorderOut(2)
                End Select
            End If
            ' Unlike the packed tables, slot X1 always goes to row X1 + 5, and E numbers all 36
            ' rows even when a slot is blank, so E5:H41 is a fixed block.
            For X1 = 1 To 36
                .Range("E" & X1 + 5).Value = X1
                If Trim(Hyo.HyoWak_Uma1(X1)) <> "" Then
                    waku1 = intVal(Hyo.HyoWak_Uma1(X1))
                    waku2 = intVal(Hyo.HyoWak_Uma2(X1))
                    .Range("F" & X1 + 5).Value = Hyo.HyoWak_Uma1(X1)
                    .Range("G" & X1 + 5).Value = Hyo.HyoWak_Uma2(X1)
                    .Range("H" & X1 + 5).Value = Hyo.HyoWak(X1)
                    .Range("F" & X1 + 5).Interior.ColorIndex = Sheet_Color(waku1)
                    .Range("F" & X1 + 5).Font.ColorIndex = Sheet_Font(waku1)
                    .Range("G" & X1 + 5).Interior.ColorIndex = Sheet_Color(waku2)
                    .Range("G" & X1 + 5).Font.ColorIndex = Sheet_Font(waku2)
                End If
            Next
            ' 6 + 35 is row 41, the row of the last of the 36 slots.
            .Range("E6:G" & 6 + 35).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            SelectCell = .Range("E5:H41")
            BorderIn(2)
            BorderOut(2)
        End With
    End Sub

End Module
