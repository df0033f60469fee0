' Exports trainer records from a vChok reader into the 調教師 sheet of PrizeWinner.xlsm, which sits
' in the application folder, and reports progress on frmMain's status strip. Excel_Chok is the
' entry point: it checks that the file exists, opens the workbook through GetExcel, rejects Excel
' older than version 12 or a workbook that fails xls_Check, and opens the reader with
' Jv_Open(Yomi). It then passes the record count to Sheet_Chok, closes the reader and saves the
' workbook. Sheet_Chok rebuilds the two header rows and writes one row per record, from column 1
' to column 256. Both procedures share the module-level Chok reader, which is usable only between
' Jv_Open and Jv_Close.
Imports Microsoft.Office.Interop

Module シート調教師

    ''' <summary>
    ''' Reader shared by Excel_Chok, which creates, opens, closes and releases it, and Sheet_Chok,
    ''' which only reads from it; it is Nothing outside a run, so Sheet_Chok must not be called on
    ''' its own.
    ''' </summary>
    Dim Chok As vChok

    ''' <summary>
    ''' Sets the progress bar to the number of records read so far; ProgressBar.Value throws if the
    ''' value falls outside Minimum..Maximum, so Maximum must be set to the record count before the
    ''' loop calls this.
    ''' </summary>
    Private Sub ProgressBar(ByVal ReadCount As Integer)
        frmMain.ToolStripProgressBar1.Value = ReadCount
    End Sub
    ''' <summary>
    ''' Every status message is indented by four spaces so it stands apart from the neighbouring
    ''' status label.
    ''' </summary>
    Private Sub StatusBarText(ByVal Text As String)
        frmMain.ToolStripStatusLabel3.Text = Space(4) & Text
    End Sub
    ''' <summary>
    ''' Runs one full export for the source selected by Yomi, times it, and puts the elapsed time in
    ''' the status bar; any early exit leaves the sheet as it was before the run.
    ''' </summary>
    Public Sub Excel_Chok(ByVal Yomi As String)
        StatusBarText("")

        Dim Time = Now
        ' The workbook name is fixed and resolved against AppPath(); if the file is missing, the
        ' user gets a critical box and an information box and nothing else happens.
        If System.IO.File.Exists(AppPath() & "\" & "PrizeWinner.xlsm") = False Then
            MsgBox("ファイルが見つかりません", MsgBoxStyle.Critical)
            MessageBox.Show("ファイルが見つかりません", SoftText, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' Clears the second status label and resets the bar to 0 so that a previous run's figures
        ' are not shown during this one.
        frmMain.ToolStripStatusLabel4.Text = ""
        With frmMain.ToolStripProgressBar1
            .Value = 0
            StatusBarText("エクセル準備中")
            ' GetExcel is expected to leave xlApp pointing at an Excel instance with
            ' PrizeWinner.xlsm as the active workbook; every later xlApp.ActiveWorkbook call
            ' depends on that.
            GetExcel(AppPath, "PrizeWinner.xlsm", 9)

            ' Version 12 is the first Excel version whose sheet grid goes past column 256, and the
            ' sheet layout uses the full 256 columns. VB Or evaluates both sides, so
            ' xls_Check("調教師") runs even when the version test has already failed.
            If CDbl(xlApp.Application.Version) < 12 Or xls_Check("調教師") = False Then
                Err_Check()
                Exit Sub
            End If

            ' Turning off screen updating and automatic recalculation keeps each of the many
            ' single-cell writes from redrawing or recalculating the workbook.
            xlApp.Application.ScreenUpdating = False
            xlApp.Application.Calculation = Excel.XlCalculation.xlCalculationManual
            ' A new reader is created and opened for each run, and its Count is read twice (here
            ' for the bar maximum and below for Sheet_Chok), so it must not change between those
            ' calls.
            Chok = New vChok()
            Chok.Jv_Open(Yomi)
            ' The bar maximum equals the record count, matching the 1..Count values that
            ' Sheet_Chok passes to ProgressBar.
            .Maximum = Chok.Count()
        End With

        ' Receives the count so it can size the formatting of the grade-race columns before any
        ' rows are written.
        Sheet_Chok(Chok.Count())

        ' The reader is closed and released before the save, so the workbook is saved even though
        ' the data source has already been let go.
        Chok.Jv_Close()
        Chok = Nothing
        ' Saves in place; the previous contents of the 調教師 sheet are overwritten with no copy
        ' kept.
        xlApp.ActiveWorkbook.Save()
        Err_Check()

        frmMain.Text = SoftText & SoftVersion
        ' TimeSpan.Minutes is only the minutes part, so a run of 1 h 2 min 5 s is shown as "2分
        ' 5秒"; GC.Collect afterwards gathers the COM wrappers left over from the many cell
        ' accesses.
        Dim T = Now.Subtract(Time)
        StatusBarText(T.Minutes & "分 " & T.Seconds & "秒")
        GC.Collect()
    End Sub
    ''' <summary>
    ''' Lays out the sheet in fixed blocks: A-L for identity columns, then 4-column blocks of
    ''' 1st/2nd/3rd/other counts in M-IJ, then two 6-column grade-race groups in columns 245-256.
    ''' Column formulas here and in the data loop must stay in step with the header formulas.
    ''' </summary>
    Private Sub Sheet_Chok(ByVal Count As Integer)
        Dim Index As Integer
        Dim Index2 As Integer
        Dim Index3 As Integer

        ' Element 0 is an empty placeholder, so the 1-based loop index equals the Excel column
        ' number (Columns(1) goes to column A).
        Dim Columns() As String = {"", "No", "調教師", "カナM", "カナN", "コード", "誕生日", "見習",
                                 "性別", "資格", "招待", "所属", "取得日"}
        ' Widths are kept as zero-padded strings, and COM converts them to numbers when they are
        ' assigned to ColumnWidth, so "013" becomes a width of 13.
        Dim Widths() As String = {"", "004", "013", "006", "006", "008", "010", "004", "005", "004", "004", "004", "010"}


        ' Looking up the sheet by name throws if 調教師 is missing; xls_Check("調教師") in Excel_Chok is
        ' run before this point.
        Dim Sheet As Excel.Worksheet = xlApp.ActiveWorkbook.Sheets("調教師")
        With Sheet
            .Select()
            ' Clears all values and formatting, so rows from a longer previous export do not
            ' remain under a shorter one.
            .Cells.Clear()
            ' Row 1 holds an output marker and today's date as yyyyMMdd, and the block headers
            ' further right share the same row.
            .Range("A1").Value = "出力"
            .Range("B1").Value = Today.ToString("yyyyMMdd")

            StatusBarText("シート準備中。。。")
            ' Row 2 gets the twelve identity headers; the data loop writes to the same column
            ' numbers.
            For Index = 1 To 12
                .Cells(2, Index).Value = Columns(Index)
                .Cells(2, Index).ColumnWidth = Widths(Index)
            Next
            ' Centres both header rows, plus column A and columns E-L; columns B-D (name and kana)
            ' keep the default alignment.
            .Rows("1:2").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            ' Column E holds the "C"-prefixed code, and the centring covers it together with F-L.
            .Range("A:A,E:L").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

            StatusBarText("平地　障害。。。")
            ' Reuses the Columns array for block titles, again with an empty element 0 so that
            ' Index runs from 1.
            Columns = {"", "平地本年", "平地前年", "平地累計", "障害本年", "障害前年", "障害累計"}
            For Index = 1 To 6
                ' Block n starts at column 4n+9: n=1 gives 13 (M) merged through 16, and n=6 gives
                ' 33 through 36, so the six flat/jump blocks fill columns 13-36.
                .Cells(1, Index * 4 + 9).Value = Columns(Index)
                .Range(.Cells(1, Index * 4 + 9), .Cells(1, Index * 4 + 12)).MergeCells = True
            Next
            ' Each block's sub-headers are 1, 2, 3 and 外 at columns 4n+k+8; for n=1 that is
            ' 13,14,15,16, which is the same start as the merged title above.
            For Index = 1 To 6
                For Index2 = 1 To 4
                    Select Case Index2
                        Case 1, 2, 3
                            .Cells(2, Index * 4 + Index2 + 8).Value = Index2
                        Case Else
                            .Cells(2, Index * 4 + Index2 + 8).Value = "外"
                    End Select
                Next
            Next

            StatusBarText("距離別　本年。。。")
            StatusBarText("平地　障害。。。")
            ' The distance blocks use the same 4-column pattern shifted by 24: starts are 4n+33,
            ' so n=1 gives 37 and n=6 gives 57, covering columns 37-60.
            Columns = {"", "芝1600下　本年", "芝2200下　本年", "芝2200超　本年",
                           "ダ1600下　本年", "ダ2200下　本年", "ダ2200超　本年"}
            For Index = 1 To 6
                ' Six distance/surface categories for the first set, in the same order as the
                ' second index of ChakuKaisuKyori in the data loop.
                .Cells(1, Index * 4 + 33).Value = Columns(Index)
                .Range(.Cells(1, Index * 4 + 33), .Cells(1, Index * 4 + 36)).MergeCells = True
            Next
            For Index = 1 To 6
                For Index2 = 1 To 4
                    Select Case Index2
                        Case 1, 2, 3
                            .Cells(2, Index * 4 + Index2 + 32).Value = Index2
                        Case Else
                            .Cells(2, Index * 4 + Index2 + 32).Value = "外"
                    End Select
                Next
            Next

            StatusBarText("距離別　前年。。。")
            ' The second distance set starts at 4n+57 (61 through 81), covering columns 61-84, and
            ' receives ChakuKaisuKyori with first index 2.
            Columns = {"", "芝1600下　前年", "芝2200下　前年", "芝2200超　前年",
                           "ダ1600下　前年", "ダ2200下　前年", "ダ2200超　前年"}
            For Index = 1 To 6
                ' Columns 61-84 hold the 前年 versions of the six distance titles.
                .Cells(1, Index * 4 + 57).Value = Columns(Index)
                .Range(.Cells(1, Index * 4 + 57), .Cells(1, Index * 4 + 60)).MergeCells = True
            Next
            For Index = 1 To 6
                For Index2 = 1 To 4
                    Select Case Index2
                        Case 1, 2, 3
                            .Cells(2, Index * 4 + Index2 + 56).Value = Index2
                        Case Else
                            .Cells(2, Index * 4 + Index2 + 56).Value = "外"
                    End Select
                Next
            Next

            StatusBarText("馬場別　本年。。。")
            ' Twenty venue blocks: the first ten titles are flat (平地) and the last ten are jump
            ' (障害), in the same venue order, and the data loop relies on this split.
            Columns = {"", "札幌平地　本年", "函館平地　本年", "福島平地　本年", "新潟平地　本年", "東京平地　本年",
                      "中山平地　本年", "中京平地　本年", "京都平地　本年", "阪神平地　本年", "小倉平地　本年",
                      "札幌障害　本年", "函館障害　本年", "福島障害　本年", "新潟障害　本年", "東京障害　本年",
                      "中山障害　本年", "中京障害　本年", "京都障害　本年", "阪神障害　本年", "小倉障害　本年"}
            For Index = 1 To 20
                ' Starts are 4n+81 for n=1..20, so the first set covers columns 85-164: flat
                ' venues in 85-124 and jump venues in 125-164.
                .Cells(1, Index * 4 + 81).Value = Columns(Index)
                .Range(.Cells(1, Index * 4 + 81), .Cells(1, Index * 4 + 84)).MergeCells = True
            Next
            For Index = 1 To 20
                For Index2 = 1 To 4
                    Select Case Index2
                        Case 1, 2, 3
                            .Cells(2, Index * 4 + Index2 + 80).Value = Index2
                        Case Else
                            .Cells(2, Index * 4 + Index2 + 80).Value = "外"
                    End Select
                Next
            Next

            StatusBarText("馬場別　前年。。。")
            ' The second venue set uses the same twenty titles marked 前年 and receives
            ' ChakuKaisuJyo with first index 2.
            Columns = {"", "札幌平地　前年", "函館平地　前年", "福島平地　前年", "新潟平地　前年", "東京平地　前年",
                          "中山平地　前年", "中京平地　前年", "京都平地　前年", "阪神平地　前年", "小倉平地　前年",
                          "札幌障害　前年", "函館障害　前年", "福島障害　前年", "新潟障害　前年", "東京障害　前年",
                          "中山障害　前年", "中京障害　前年", "京都障害　前年", "阪神障害　前年", "小倉障害　前年"}
            For Index = 1 To 20
                ' Starts are 4n+161, so the second venue set covers columns 165-244: flat in
                ' 165-204 and jump in 205-244.
                .Cells(1, Index * 4 + 161).Value = Columns(Index)
                .Range(.Cells(1, Index * 4 + 161), .Cells(1, Index * 4 + 164)).MergeCells = True
            Next
            For Index = 1 To 20
                For Index2 = 1 To 4
                    Select Case Index2
                        Case 1, 2, 3
                            .Cells(2, Index * 4 + Index2 + 160).Value = Index2
                        Case Else
                            .Cells(2, Index * 4 + Index2 + 160).Value = "外"
                    End Select
                Next
            Next
            ' M is column 13 and IJ is column 244, so this narrows exactly the span taken by every
            ' 4-column count block.
            .Range("M:IJ").ColumnWidth = 5

            StatusBarText("重賞成績。。。")
            ' Six headers for each grade-race group: date, venue, race number, grade, title and
            ' horse name.
            Columns = {"", "開催日", "馬場", "発走", "重賞", "本題", "馬名"}
            Widths = {"", "010", "006", "004", "004", "015", "015"}

            ' Group g takes columns 6g+239 to 6g+244, so group 1 is 245-250 and group 2 is
            ' 251-256; this group has no row-1 title.
            For Index = 1 To 2
                For Index2 = 1 To 6
                    .Cells(2, Index * 6 + Index2 + 238).Value = Columns(Index2)
                    .Cells(2, Index * 6 + Index2 + 238).ColumnWidth = Widths(Index2)
                Next
                ' Formatting is applied to rows 3..Count+2 before any data is written: the first
                ' four fields of each group are centred and the last two get 10-point type.
                .Range(.Cells(3, Index * 6 + 239), .Cells(2 + Count, Index * 6 + 242)).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                .Range(.Cells(3, Index * 6 + 243), .Cells(2 + Count, Index * 6 + 244)).Font.Size = 10
            Next

            ' One iteration per record. Row = Index + 2, so record 1 lands in row 3, directly
            ' under the two header rows.
            For Index = 1 To Count
                DoEvents()
                Call ProgressBar(Index)
                ' Jv_READ(Index) loads record Index into the reader's properties; every Chok
                ' property read below refers to this record until the next call.
                Chok.Jv_READ(Index)
                ' Count.ToString(" 000  ") pads the total to three digits between literal spaces,
                ' so record 7 of 45 reads "7 /  045  " followed by the trainer field.
                StatusBarText(Index & " / " & Count.ToString(" 000  ") & Chok.Chok)

                .Cells(2 + Index, 1).Value = Index
                .Cells(2 + Index, 2).Value = Chok.Chok
                .Cells(2 + Index, 3).Value = Chok.ChokKanaMyoji
                .Cells(2 + Index, 4).Value = Chok.ChokKanaName
                ' The "C" prefix makes the code a text value, so Excel does not turn it into a
                ' number and drop leading zeros.
                .Cells(2 + Index, 5).Value = "C" & Chok.ChokCode
                .Cells(2 + Index, 6).Value = Chok.BirthDay
                ' Columns 7 and 9 (見習 and 資格) are cleared rather than written, so those columns
                ' stay empty in data rows.
                .Cells(2 + Index, 7).Clear()
                .Cells(2 + Index, 8).Value = Chok.Sex
                .Cells(2 + Index, 9).Clear()
                .Cells(2 + Index, 10).Value = Chok.Syotai
                .Cells(2 + Index, 11).Value = Chok.Tozai
                .Cells(2 + Index, 12).Value = Chok.LisenceDate
                ' Columns 1-3 of each block copy counts 1-3 as returned; column 4 adds counts 4, 5
                ' and 6 into one 外 value.
                For Index2 = 1 To 4
                    If Index2 = 4 Then
                        ' Val turns each count into a number and yields 0 for blank or non-numeric
                        ' text; counts "002", "000" and "001" give 2 + 0 + 1 = 3.
                        .Cells(2 + Index, Index2 + 12).Value = Val(Chok.ChakuKaisuHeichi_Honnen(4)) +
                                                               Val(Chok.ChakuKaisuHeichi_Honnen(5)) +
                                                               Val(Chok.ChakuKaisuHeichi_Honnen(6))

                        .Cells(2 + Index, Index2 + 16).Value = Val(Chok.ChakuKaisuHeichi_Zennen(4)) +
                                                               Val(Chok.ChakuKaisuHeichi_Zennen(5)) +
                                                               Val(Chok.ChakuKaisuHeichi_Zennen(6))

                        .Cells(2 + Index, Index2 + 20).Value = Val(Chok.ChakuKaisuHeichi_Ruikei(4)) +
                                                               Val(Chok.ChakuKaisuHeichi_Ruikei(5)) +
                                                               Val(Chok.ChakuKaisuHeichi_Ruikei(6))

                        .Cells(2 + Index, Index2 + 24).Value = Val(Chok.ChakuKaisuSyogai_Honnen(4)) +
                                                               Val(Chok.ChakuKaisuSyogai_Honnen(5)) +
                                                               Val(Chok.ChakuKaisuSyogai_Honnen(6))

                        .Cells(2 + Index, Index2 + 28).Value = Val(Chok.ChakuKaisuSyogai_Zennen(4)) +
                                                               Val(Chok.ChakuKaisuSyogai_Zennen(5)) +
                                                               Val(Chok.ChakuKaisuSyogai_Zennen(6))

                        .Cells(2 + Index, Index2 + 32).Value = Val(Chok.ChakuKaisuSyogai_Ruikei(4)) +
                                                              Val(Chok.ChakuKaisuSyogai_Ruikei(5)) +
                                                              Val(Chok.ChakuKaisuSyogai_Ruikei(6))
                    Else
                        ' The offsets 12, 16, 20, 24, 28 and 32 put the six flat/jump series into
                        ' columns 13-36, in the same order as the row-1 titles 平地本年 through 障害累計.
                        .Cells(2 + Index, Index2 + 12).Value = Chok.ChakuKaisuHeichi_Honnen(Index2)
                        .Cells(2 + Index, Index2 + 16).Value = Chok.ChakuKaisuHeichi_Zennen(Index2)
                        .Cells(2 + Index, Index2 + 20).Value = Chok.ChakuKaisuHeichi_Ruikei(Index2)
                        .Cells(2 + Index, Index2 + 24).Value = Chok.ChakuKaisuSyogai_Honnen(Index2)
                        .Cells(2 + Index, Index2 + 28).Value = Chok.ChakuKaisuSyogai_Zennen(Index2)
                        .Cells(2 + Index, Index2 + 32).Value = Chok.ChakuKaisuSyogai_Ruikei(Index2)
                    End If
                Next

                ' The second index (1-6) picks the distance block and the third (1-4) its column,
                ' so Index2*4+Index3+32 runs from 37 to 60 for the first set and from 61 to 84
                ' with offset 56.
                For Index2 = 1 To 6
                    For Index3 = 1 To 4
                        If Index3 = 4 Then
                            ' In ChakuKaisuKyori the first index 1 feeds the 本年 columns and 2
                            ' feeds the 前年 columns; the 外 column adds counts 4-6 as before.
                            .Cells(2 + Index, Index2 * 4 + Index3 + 32).Value = Val(Chok.ChakuKaisuKyori(1, Index2, 4)) +
                                                                                 Val(Chok.ChakuKaisuKyori(1, Index2, 5)) +
                                                                                 Val(Chok.ChakuKaisuKyori(1, Index2, 6))

                            .Cells(2 + Index, Index2 * 4 + Index3 + 56).Value = Val(Chok.ChakuKaisuKyori(2, Index2, 4)) +
                                                                                 Val(Chok.ChakuKaisuKyori(2, Index2, 5)) +
                                                                                 Val(Chok.ChakuKaisuKyori(2, Index2, 6))
                        Else
                            .Cells(2 + Index, Index2 * 4 + Index3 + 32).Value = Chok.ChakuKaisuKyori(1, Index2, Index3)
                            .Cells(2 + Index, Index2 * 4 + Index3 + 56).Value = Chok.ChakuKaisuKyori(2, Index2, Index3)
                        End If
                    Next
                Next

                ' This loop handles the odd second indexes of ChakuKaisuJyo, which go to the flat
                ' venue columns; venue v (1-10) uses index 2v-1, so index 1 is the first venue and
                ' 19 the tenth.
                For Index2 = 1 To 4
                    If Index2 = 4 Then
                        ' Offsets rise by 4 for each odd index: index 1 goes to columns 85-88 and
                        ' index 19 to 121-124; for the 前年 set, index 1 goes to 165-168.
                        .Cells(2 + Index, Index2 + 84).Value = Val(Chok.ChakuKaisuJyo(1, 1, 4)) +
                                                               Val(Chok.ChakuKaisuJyo(1, 1, 5)) +
                                                               Val(Chok.ChakuKaisuJyo(1, 1, 6))

                        .Cells(2 + Index, Index2 + 88).Value = Val(Chok.ChakuKaisuJyo(1, 3, 4)) +
                                                               Val(Chok.ChakuKaisuJyo(1, 3, 5)) +
                                                               Val(Chok.ChakuKaisuJyo(1, 3, 6))

                        .Cells(2 + Index, Index2 + 92).Value = Val(Chok.ChakuKaisuJyo(1, 5, 4)) +
                                                               Val(Chok.ChakuKaisuJyo(1, 5, 5)) +
                                                               Val(Chok.ChakuKaisuJyo(1, 5, 6))

                        .Cells(2 + Index, Index2 + 96).Value = Val(Chok.ChakuKaisuJyo(1, 7, 4)) +
                                                               Val(Chok.ChakuKaisuJyo(1, 7, 5)) +
                                                               Val(Chok.ChakuKaisuJyo(1, 7, 6))

                        .Cells(2 + Index, Index2 + 100).Value = Val(Chok.ChakuKaisuJyo(1, 9, 4)) +
                                                              Val(Chok.ChakuKaisuJyo(1, 9, 5)) +
                                                              Val(Chok.ChakuKaisuJyo(1, 9, 6))

                        .Cells(2 + Index, Index2 + 104).Value = Val(Chok.ChakuKaisuJyo(1, 11, 4)) +
                                                              Val(Chok.ChakuKaisuJyo(1, 11, 5)) +
                                                              Val(Chok.ChakuKaisuJyo(1, 11, 6))

                        .Cells(2 + Index, Index2 + 108).Value = Val(Chok.ChakuKaisuJyo(1, 13, 4)) +
                                                             Val(Chok.ChakuKaisuJyo(1, 13, 5)) +
                                                             Val(Chok.ChakuKaisuJyo(1, 13, 6))

                        .Cells(2 + Index, Index2 + 112).Value = Val(Chok.ChakuKaisuJyo(1, 15, 4)) +
                                                             Val(Chok.ChakuKaisuJyo(1, 15, 5)) +
                                                             Val(Chok.ChakuKaisuJyo(1, 15, 6))

                        .Cells(2 + Index, Index2 + 116).Value = Val(Chok.ChakuKaisuJyo(1, 17, 4)) +
                                                             Val(Chok.ChakuKaisuJyo(1, 17, 5)) +
                                                             Val(Chok.ChakuKaisuJyo(1, 17, 6))

                        .Cells(2 + Index, Index2 + 120).Value = Val(Chok.ChakuKaisuJyo(1, 19, 4)) +
                                                             Val(Chok.ChakuKaisuJyo(1, 19, 5)) +
                                                             Val(Chok.ChakuKaisuJyo(1, 19, 6))

                        .Cells(2 + Index, Index2 + 164).Value = Val(Chok.ChakuKaisuJyo(2, 1, 4)) +
                                                                 Val(Chok.ChakuKaisuJyo(2, 1, 5)) +
                                                                 Val(Chok.ChakuKaisuJyo(2, 1, 6))

                        .Cells(2 + Index, Index2 + 168).Value = Val(Chok.ChakuKaisuJyo(2, 3, 4)) +
                                                                 Val(Chok.ChakuKaisuJyo(2, 3, 5)) +
                                                                 Val(Chok.ChakuKaisuJyo(2, 3, 6))

                        .Cells(2 + Index, Index2 + 172).Value = Val(Chok.ChakuKaisuJyo(2, 5, 4)) +
                                                                 Val(Chok.ChakuKaisuJyo(2, 5, 5)) +
                                                                 Val(Chok.ChakuKaisuJyo(2, 5, 6))

                        .Cells(2 + Index, Index2 + 176).Value = Val(Chok.ChakuKaisuJyo(2, 7, 4)) +
                                                                 Val(Chok.ChakuKaisuJyo(2, 7, 5)) +
                                                                 Val(Chok.ChakuKaisuJyo(2, 7, 6))

                        .Cells(2 + Index, Index2 + 180).Value = Val(Chok.ChakuKaisuJyo(2, 9, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 9, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 9, 6))

                        .Cells(2 + Index, Index2 + 184).Value = Val(Chok.ChakuKaisuJyo(2, 11, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 11, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 11, 6))

                        .Cells(2 + Index, Index2 + 188).Value = Val(Chok.ChakuKaisuJyo(2, 13, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 13, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 13, 6))

                        .Cells(2 + Index, Index2 + 192).Value = Val(Chok.ChakuKaisuJyo(2, 15, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 15, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 15, 6))

                        .Cells(2 + Index, Index2 + 196).Value = Val(Chok.ChakuKaisuJyo(2, 17, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 17, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 17, 6))

                        .Cells(2 + Index, Index2 + 200).Value = Val(Chok.ChakuKaisuJyo(2, 19, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 19, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 19, 6))
                    Else
                        ' Counts 1-3 are copied as returned, with no Val conversion, so the cell
                        ' receives whatever value the reader supplies.
                        .Cells(2 + Index, Index2 + 84).Value = Chok.ChakuKaisuJyo(1, 1, Index2)
                        .Cells(2 + Index, Index2 + 88).Value = Chok.ChakuKaisuJyo(1, 3, Index2)
                        .Cells(2 + Index, Index2 + 92).Value = Chok.ChakuKaisuJyo(1, 5, Index2)
                        .Cells(2 + Index, Index2 + 96).Value = Chok.ChakuKaisuJyo(1, 7, Index2)
                        .Cells(2 + Index, Index2 + 100).Value = Chok.ChakuKaisuJyo(1, 9, Index2)
                        .Cells(2 + Index, Index2 + 104).Value = Chok.ChakuKaisuJyo(1, 11, Index2)
                        .Cells(2 + Index, Index2 + 108).Value = Chok.ChakuKaisuJyo(1, 13, Index2)
                        .Cells(2 + Index, Index2 + 112).Value = Chok.ChakuKaisuJyo(1, 15, Index2)
                        .Cells(2 + Index, Index2 + 116).Value = Chok.ChakuKaisuJyo(1, 17, Index2)
                        .Cells(2 + Index, Index2 + 120).Value = Chok.ChakuKaisuJyo(1, 19, Index2)
                        ' First index 2 is the 前年 set, so the flat venues shift by 80 columns,
                        ' from 85-124 to 165-204.
                        .Cells(2 + Index, Index2 + 164).Value = Chok.ChakuKaisuJyo(2, 1, Index2)
                        .Cells(2 + Index, Index2 + 168).Value = Chok.ChakuKaisuJyo(2, 3, Index2)
                        .Cells(2 + Index, Index2 + 172).Value = Chok.ChakuKaisuJyo(2, 5, Index2)
                        .Cells(2 + Index, Index2 + 176).Value = Chok.ChakuKaisuJyo(2, 7, Index2)
                        .Cells(2 + Index, Index2 + 180).Value = Chok.ChakuKaisuJyo(2, 9, Index2)
                        .Cells(2 + Index, Index2 + 184).Value = Chok.ChakuKaisuJyo(2, 11, Index2)
                        .Cells(2 + Index, Index2 + 188).Value = Chok.ChakuKaisuJyo(2, 13, Index2)
                        .Cells(2 + Index, Index2 + 192).Value = Chok.ChakuKaisuJyo(2, 15, Index2)
                        .Cells(2 + Index, Index2 + 196).Value = Chok.ChakuKaisuJyo(2, 17, Index2)
                        .Cells(2 + Index, Index2 + 200).Value = Chok.ChakuKaisuJyo(2, 19, Index2)

                    End If
                Next

                ' Even second indexes are the jump venues: venue v uses index 2v, starting at
                ' columns 125-128 for the 本年 set and 205-208 for the 前年 set.
                For Index2 = 1 To 4
                    If Index2 = 4 Then
                        ' The 外 column for each jump venue is again the Val sum of counts 4, 5 and
                        ' 6.
                        .Cells(2 + Index, Index2 + 124).Value = Val(Chok.ChakuKaisuJyo(1, 2, 4)) +
                                                                Val(Chok.ChakuKaisuJyo(1, 2, 5)) +
                                                                Val(Chok.ChakuKaisuJyo(1, 2, 6))

                        .Cells(2 + Index, Index2 + 128).Value = Val(Chok.ChakuKaisuJyo(1, 4, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(1, 4, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(1, 4, 6))

                        .Cells(2 + Index, Index2 + 132).Value = Val(Chok.ChakuKaisuJyo(1, 6, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(1, 6, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(1, 6, 6))

                        .Cells(2 + Index, Index2 + 136).Value = Val(Chok.ChakuKaisuJyo(1, 8, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(1, 8, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(1, 8, 6))

                        .Cells(2 + Index, Index2 + 140).Value = Val(Chok.ChakuKaisuJyo(1, 10, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(1, 10, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(1, 10, 6))

                        .Cells(2 + Index, Index2 + 144).Value = Val(Chok.ChakuKaisuJyo(1, 12, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(1, 12, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(1, 12, 6))

                        .Cells(2 + Index, Index2 + 148).Value = Val(Chok.ChakuKaisuJyo(1, 14, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(1, 14, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(1, 14, 6))

                        .Cells(2 + Index, Index2 + 152).Value = Val(Chok.ChakuKaisuJyo(1, 16, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(1, 16, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(1, 16, 6))

                        .Cells(2 + Index, Index2 + 156).Value = Val(Chok.ChakuKaisuJyo(1, 18, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(1, 18, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(1, 18, 6))

                        .Cells(2 + Index, Index2 + 160).Value = Val(Chok.ChakuKaisuJyo(1, 20, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(1, 20, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(1, 20, 6))

                        .Cells(2 + Index, Index2 + 204).Value = Val(Chok.ChakuKaisuJyo(2, 2, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 2, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 2, 6))

                        .Cells(2 + Index, Index2 + 208).Value = Val(Chok.ChakuKaisuJyo(2, 4, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 4, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 4, 6))

                        .Cells(2 + Index, Index2 + 212).Value = Val(Chok.ChakuKaisuJyo(2, 6, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 6, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 6, 6))

                        .Cells(2 + Index, Index2 + 216).Value = Val(Chok.ChakuKaisuJyo(2, 8, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 8, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 8, 6))

                        .Cells(2 + Index, Index2 + 220).Value = Val(Chok.ChakuKaisuJyo(2, 10, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 10, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 10, 6))

                        .Cells(2 + Index, Index2 + 224).Value = Val(Chok.ChakuKaisuJyo(2, 12, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 12, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 12, 6))

                        .Cells(2 + Index, Index2 + 228).Value = Val(Chok.ChakuKaisuJyo(2, 14, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 14, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 14, 6))

                        .Cells(2 + Index, Index2 + 232).Value = Val(Chok.ChakuKaisuJyo(2, 16, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 16, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 16, 6))

                        .Cells(2 + Index, Index2 + 236).Value = Val(Chok.ChakuKaisuJyo(2, 18, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 18, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 18, 6))

                        .Cells(2 + Index, Index2 + 240).Value = Val(Chok.ChakuKaisuJyo(2, 20, 4)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 20, 5)) +
                                                                    Val(Chok.ChakuKaisuJyo(2, 20, 6))
                    Else
                        ' Index 20 (the last jump venue) goes to 161-164 and, in the 前年 set, to
                        ' 241-244, the last count column inside M:IJ.
                        .Cells(2 + Index, Index2 + 124).Value = Chok.ChakuKaisuJyo(1, 2, Index2)
                        .Cells(2 + Index, Index2 + 128).Value = Chok.ChakuKaisuJyo(1, 4, Index2)
                        .Cells(2 + Index, Index2 + 132).Value = Chok.ChakuKaisuJyo(1, 6, Index2)
                        .Cells(2 + Index, Index2 + 136).Value = Chok.ChakuKaisuJyo(1, 8, Index2)
                        .Cells(2 + Index, Index2 + 140).Value = Chok.ChakuKaisuJyo(1, 10, Index2)
                        .Cells(2 + Index, Index2 + 144).Value = Chok.ChakuKaisuJyo(1, 12, Index2)
                        .Cells(2 + Index, Index2 + 148).Value = Chok.ChakuKaisuJyo(1, 14, Index2)
                        .Cells(2 + Index, Index2 + 152).Value = Chok.ChakuKaisuJyo(1, 16, Index2)
                        .Cells(2 + Index, Index2 + 156).Value = Chok.ChakuKaisuJyo(1, 18, Index2)
                        .Cells(2 + Index, Index2 + 160).Value = Chok.ChakuKaisuJyo(1, 20, Index2)
                        .Cells(2 + Index, Index2 + 204).Value = Chok.ChakuKaisuJyo(2, 2, Index2)
                        .Cells(2 + Index, Index2 + 208).Value = Chok.ChakuKaisuJyo(2, 4, Index2)
                        .Cells(2 + Index, Index2 + 212).Value = Chok.ChakuKaisuJyo(2, 6, Index2)
                        .Cells(2 + Index, Index2 + 216).Value = Chok.ChakuKaisuJyo(2, 8, Index2)
                        .Cells(2 + Index, Index2 + 220).Value = Chok.ChakuKaisuJyo(2, 10, Index2)
                        .Cells(2 + Index, Index2 + 224).Value = Chok.ChakuKaisuJyo(2, 12, Index2)
                        .Cells(2 + Index, Index2 + 228).Value = Chok.ChakuKaisuJyo(2, 14, Index2)
                        .Cells(2 + Index, Index2 + 232).Value = Chok.ChakuKaisuJyo(2, 16, Index2)
                        .Cells(2 + Index, Index2 + 236).Value = Chok.ChakuKaisuJyo(2, 18, Index2)
                        .Cells(2 + Index, Index2 + 240).Value = Chok.ChakuKaisuJyo(2, 20, Index2)
                    End If
                Next

                ' Up to two grade-race results per trainer, written into the two 6-column groups
                ' set up in the header section.
                For Index2 = 1 To 2
                    ' An entry whose venue field is blank after trimming is skipped entirely, and
                    ' its six cells stay empty because the sheet was cleared at the start.
                    If Trim(Chok.Jusyo_Baba(Index2)) <> "" Then
                        .Cells(2 + Index, Index2 * 6 + 239).Value = Chok.Jusyo_Date(Index2)
                        .Cells(2 + Index, Index2 * 6 + 240).Value = Chok.Jusyo_Baba(Index2)
                        .Cells(2 + Index, Index2 * 6 + 241).Value = Chok.Jusyo_Race(Index2)
                        .Cells(2 + Index, Index2 * 6 + 242).Value = Chok.Jusyo_Grade(Index2)
                        .Cells(2 + Index, Index2 * 6 + 243).Value = Chok.Jusyo_Hondai(Index2)
                        .Cells(2 + Index, Index2 * 6 + 244).Value = Chok.Jusyo_Bamei(Index2)
                    End If
                Next
            Next
        End With

    End Sub
End Module
