''' <summary>
''' Builds the 騎手 sheet of PrizeWinner.xlsm from the records of a vKisi reader. Excel_Kisi checks
''' that the workbook exists, opens Excel through シートエクセル, opens the reader with Yomi and sizes the
''' progress bar to its count. It then hands control to Sheet_Kisi, which clears the sheet and
''' writes two header rows. After that it writes one row per jockey: base fields, finish-count
''' blocks and up to two graded-race entries. The module field Kisi carries the open reader between
''' the two methods, so Sheet_Kisi only works while Excel_Kisi has it open.
''' </summary>
Module シート騎手
    ''' <summary>
    ''' Shared reader; Excel_Kisi creates and opens it before calling Sheet_Kisi, which reads record
    ''' i through it, and it is closed and cleared afterwards.
    ''' </summary>
    Private Kisi As vKisi

    ''' <summary>
    ''' ReadCount must lie within the bar's Minimum..Maximum or WinForms throws, which is why
    ''' Excel_Kisi sets Maximum to the record count first.
    ''' </summary>
    Private Sub ProgressBar(ReadCount As Integer)
        frmMain.ToolStripProgressBar1.Value = ReadCount
    End Sub

    ''' <summary>
    ''' Prefixes four spaces so the status text sits indented in the label.
    ''' </summary>
    Private Sub StatusBarText(Text As String)
        '-----------------------------------------------------------------------------
        frmMain.ToolStripStatusLabel3.Text = Space(4) & Text
    End Sub

    ''' <summary>
    ''' Entry point: clears the status labels and checks the workbook file. It prepares Excel
    ''' (screen updating off, manual calculation so thousands of cell writes don't each redraw or
    ''' recalc), fills the sheet, saves the workbook and reports the elapsed time.
    ''' </summary>
    Public Sub Excel_Kisi(Yomi As String)
        '-----------------------------------------------------------------------------
        Call StatusBarText("")
        frmMain.ToolStripStatusLabel4.Text = ""

        ' Start time for the minutes/seconds report written to the status bar at the end.
        Dim dstart = Now

        ' Without the workbook nothing is opened and the method returns before Excel or the reader
        ' is touched.
        If IO.File.Exists(受渡.AppPath & "\PrizeWinner.xlsm") = False Then
            MsgBox("ファイルが見つかりません", vbCritical)
            System.Windows.Forms.MessageBox.Show("ファイルが見つかりません", オープン.SoftText, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        With frmMain.ToolStripProgressBar1

            ' Reset so a previous run's bar position doesn't show while Excel starts.
            .Value = 0
            '-----------------------------------------------------------------------------
            Call StatusBarText("エクセル準備中")
            '-----------------------------------------------------------------------------
            Call シートエクセル.GetExcel(受渡.AppPath, "PrizeWinner.xlsm", 9)
            '-----------------------------------------------------------------------------
            If シートエクセル.xlApp.Application.Version < 12 Or シートエクセル.xls_Check("騎手") = False Then
                ' Reached when Excel's version is below 12 or the 騎手 sheet check fails; the same
                ' Err_Check call also ends the successful path after saving.
                Call シートエクセル.Err_Check()
                Exit Sub
            End If
            '-----------------------------------------------------------------------------
            シートエクセル.xlApp.Application.ScreenUpdating = False
            シートエクセル.xlApp.Application.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual

            ' The reader must be opened before Count is read, and Maximum must be set before
            ' Sheet_Kisi starts calling ProgressBar(i) for i up to Count.
            Kisi = New vKisi
            Kisi.Jv_Open(Yomi)
            .Maximum = Kisi.Count
            Call Sheet_Kisi(Kisi.Count)
            Kisi.Jv_Close()
            ' Released before saving; Sheet_Kisi has already used every record by this point.
            Kisi = Nothing
            シートエクセル.xlApp.ActiveWorkbook.Save()
            Call シートエクセル.Err_Check()
        End With
        frmMain.Text = オープン.SoftText & オープン.SoftVersion
        '----------------------------------------------------------------------------
        Dim durTime As TimeSpan = Now.Subtract(dstart)
        ' Only the Minutes and Seconds parts of the span are shown, e.g. 125 seconds becomes "2分
        ' 5秒".
        Call StatusBarText(durTime.Minutes & "分 " & durTime.Seconds & "秒")
        GC.Collect()
    End Sub
    ''' <summary>
    ''' Writes the whole sheet for Count records; Count also bounds the formatting ranges of the
    ''' graded-race columns and the row loop, so it must equal the reader's count.
    ''' </summary>
    Private Sub Sheet_Kisi(Count As Integer)
        '-----------------------------------------------------------------------------
        Dim i As Integer, j As Integer, k As Integer

        ' Element 0 is padding so that index i matches column i in the loop below; columns 1 to 12
        ' get these titles.
        Dim Titol() As String = {"", "No", "騎手", "カナM", "カナN", "コード", "誕生日", "見習", "性別", "資格", "招待", "所属", "取得日"}
        ' Widths are given as numeric text and assigned straight to ColumnWidth, one per title
        ' column.
        Dim Haba() As String = {"", "004", "013", "006", "006", "008", "010", "004", "005", "004", "004", "004", "010"}

        With CType(シートエクセル.xlApp.ActiveWorkbook.Sheets("騎手"), Microsoft.Office.Interop.Excel.Worksheet)
            .Select()
            ' Clears both values and formats, so merges and widths from a previous run are removed
            ' before the headers are rebuilt.
            .Cells.Clear()
            '-----------------------------------------------------------------------------
            .Range("A1").Value = "出力"
            ' Output date as eight digits, year first, next to the 出力 label.
            .Range("B1").Value = Today.ToString("yyyyMMdd")
            '-----------------------------------------------------------------------------
            Call StatusBarText("シート準備中。。。")
            ' Row 2, columns 1 to 12 (A to L): base field titles and their widths.
            i = 1
            Do Until i > 12
                .Cells(2, i).Value = Titol(i)
                .Cells(2, i).ColumnWidth = Haba(i)
                i = i + 1
            Loop
            '-----------------------------------------------------------------------------
            .Rows("1:2").HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
            ' Column A and columns E to L are centred for all rows; B to D (name and kana) keep
            ' default alignment.
            .Range("A:A,E:L").HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
            '-----------------------------------------------------------------------------
            Call StatusBarText("平地　障害。。。")
            ' Titol is reused for the six flat/jump group headers (this year, last year,
            ' cumulative).
            Titol = {"", "平地本年", "平地前年", "平地累計", "障害本年", "障害前年", "障害累計"}
            i = 1
            Do Until i > 6
                ' Each group spans four columns starting at i*4+9: i=1 gives columns 13 to 16 (M
                ' to P), i=6 gives 33 to 36. The header is merged across the four.
                .Cells(1, i * 4 + 9).Value = Titol(i)
                .Range(.Cells(1, i * 4 + 9), .Cells(1, i * 4 + 12)).MergeCells = True
                i = i + 1
            Loop
            ' Row 2 under each group: 1, 2, 3 and then 外. Column i*4+j+8 lines up with the merged
            ' header, e.g. i=2, j=4 gives column 20.
            i = 1
            Do Until i > 6
                j = 1
                Do Until j > 4
                    Select Case j
                        Case 1, 2, 3
                            .Cells(2, i * 4 + j + 8).Value = j
                        Case Else
                            .Cells(2, i * 4 + j + 8).Value = "外"
                    End Select
                    j = j + 1
                Loop
                i = i + 1
            Loop
            '-----------------------------------------------------------------------------
            Call StatusBarText("距離別　本年。。。")
            Call StatusBarText("平地　障害。。。")
            ' Distance groups for this year start at column 37: i*4+33 gives 37 to 40 for i=1 and
            ' 57 to 60 for i=6.
            Titol = {"", "芝1600下　本年", "芝2200下　本年", "芝2200超　本年", _
                        "ダ1600下　本年", "ダ2200下　本年", "ダ2200超　本年"}
            i = 1
            Do Until i > 6
                .Cells(1, i * 4 + 33).Value = Titol(i)
                .Range(.Cells(1, i * 4 + 33), .Cells(1, i * 4 + 36)).MergeCells = True
                i = i + 1
            Loop
            ' Same 1/2/3/外 pattern under the distance headers; the offset 32 keeps j=1 on the
            ' header's first column.
            i = 1
            Do Until i > 6
                j = 1
                Do Until j > 4
                    Select Case j
                        Case 1, 2, 3
                            .Cells(2, i * 4 + j + 32).Value = j
                        Case Else
                            .Cells(2, i * 4 + j + 32).Value = "外"
                    End Select
                    j = j + 1
                Loop
                i = i + 1
            Loop
            '-----------------------------------------------------------------------------
            Call StatusBarText("距離別　前年。。。")
            ' Last-year distance groups follow at columns 61 to 84 (i*4+57).
            Titol = {"", "芝1600下　前年", "芝2200下　前年", "芝2200超　前年", _
                        "ダ1600下　前年", "ダ2200下　前年", "ダ2200超　前年"}
            i = 1
            Do Until i > 6
                .Cells(1, i * 4 + 57).Value = Titol(i)
                .Range(.Cells(1, i * 4 + 57), .Cells(1, i * 4 + 60)).MergeCells = True
                i = i + 1
            Loop
            i = 1
            Do Until i > 6
                j = 1
                Do Until j > 4
                    Select Case j
                        Case 1, 2, 3
                            .Cells(2, i * 4 + j + 56).Value = j
                        Case Else
                            .Cells(2, i * 4 + j + 56).Value = "外"
                    End Select
                    j = j + 1
                Loop
                i = i + 1
            Loop
            '-----------------------------------------------------------------------------
            Call StatusBarText("馬場別　本年。。。")
            ' Twenty venue headers for this year: ten 平地 then ten 障害, from column 85 (i=1) to 164
            ' (i=20).
            Titol = {"", "札幌平地　本年", "函館平地　本年", "福島平地　本年", "新潟平地　本年", _
                     "東京平地　本年", "中山平地　本年", "中京平地　本年", "京都平地　本年", _
                     "阪神平地　本年", "小倉平地　本年", _
                     "札幌障害　本年", "函館障害　本年", "福島障害　本年", "新潟障害　本年", _
                     "東京障害　本年", "中山障害　本年", "中京障害　本年", "京都障害　本年", _
                     "阪神障害　本年", "小倉障害　本年" _
                     }
            i = 1
            Do Until i > 20
                ' Header for venue i covers columns i*4+81 to i*4+84, e.g. i=11 (札幌障害) starts at
                ' column 125.
                .Cells(1, i * 4 + 81).Value = Titol(i)
                .Range(.Cells(1, i * 4 + 81), .Cells(1, i * 4 + 84)).MergeCells = True
                i = i + 1
            Loop
            i = 1
            Do Until i > 20
                j = 1
                Do Until j > 4
                    Select Case j
                        Case 1, 2, 3
                            .Cells(2, i * 4 + j + 80).Value = j
                        Case Else
                            .Cells(2, i * 4 + j + 80).Value = "外"
                    End Select
                    j = j + 1
                Loop
                i = i + 1
            Loop
            '-----------------------------------------------------------------------------
            Call StatusBarText("馬場別　前年。。。")
            ' Last-year venue headers repeat the same order from column 165 (i*4+161) to 244.
            Titol = {"", "札幌平地　前年", "函館平地　前年", "福島平地　前年", "新潟平地　前年", _
                     "東京平地　前年", "中山平地　前年", "中京平地　前年", "京都平地　前年", _
                     "阪神平地　前年", "小倉平地　前年", _
                     "札幌障害　前年", "函館障害　前年", "福島障害　前年", "新潟障害　前年", _
                     "東京障害　前年", "中山障害　前年", "中京障害　前年", "京都障害　前年", _
                     "阪神障害　前年", "小倉障害　前年" _
                     }
            i = 1
            Do Until i > 20
                .Cells(1, i * 4 + 161).Value = Titol(i)
                .Range(.Cells(1, i * 4 + 161), .Cells(1, i * 4 + 164)).MergeCells = True
                i = i + 1
            Loop
            i = 1
            ' After this loop the width-5 setting covers M (13) through IJ (244), exactly the
            ' count blocks; graded-race columns start at 245.
            Do Until i > 20
                j = 1
                Do Until j > 4
                    Select Case j
                        Case 1, 2, 3
                            .Cells(2, i * 4 + j + 160).Value = j
                        Case Else
                            .Cells(2, i * 4 + j + 160).Value = "外"
                    End Select
                    j = j + 1
                Loop
                i = i + 1
            Loop
            '----------------------
            .Range("M:IJ").ColumnWidth = 5
            '-----------------------------------------------------------------------------
            Call StatusBarText("重賞成績。。。")
            ' Graded-race titles for two entries of six columns each: i*6+j+238 gives columns 245
            ' to 250 for the first and 251 to 256 for the second.
            Titol = {"", "開催日", "馬場", "発走", "重賞", "本題", "馬名"}
            Haba = {"", "010", "006", "004", "004", "015", "015"}
            i = 1
            Do Until i > 2
                j = 1
                Do Until j > 6
                    .Cells(2, i * 6 + j + 238).Value = Titol(j)
                    .Cells(2, i * 6 + j + 238).ColumnWidth = Haba(j)
                    j = j + 1
                Loop
                ' Date, venue, start and grade (the first four of each entry) are centred for data
                ' rows 3 to 2+Count. With Count = 0 the corners are rows 3 and 2, so Excel formats
                ' rows 2 to 3.
                .Range(.Cells(3, i * 6 + 239), .Cells(2 + Count, i * 6 + 242)).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
                ' Title and horse name, the last two columns of each entry, get a smaller font
                ' over the same rows.
                .Range(.Cells(3, i * 6 + 243), .Cells(2 + Count, i * 6 + 244)).Font.Size = 10
                i = i + 1
            Loop
            '-----------------------------------------------------------------------------
            For i = 1 To Count Step 1
                '-----------------------------------------------------------------------------
                受渡.DoEvents()
                ' The bar advances to i before the record is read, so it reaches Maximum on the
                ' last record.
                Call ProgressBar(i)
                Call Kisi.Jv_READ(i)
                ' Count is formatted with " 000  ", so for i=7 and Count=45 the label reads "7 /
                ' 045  " followed by the jockey name.
                Call StatusBarText(i & " / " & Count.ToString(" 000  ") & Kisi.Kisi())
                '-----------------------------------------------------------------------------
                .Cells(2 + i, 1).Value = i
                .Cells(2 + i, 2).Value = Kisi.Kisi()
                .Cells(2 + i, 3).Value = Kisi.KisiKanaMyoji()
                .Cells(2 + i, 4).Value = Kisi.KisiKanaName()
                ' The K prefix makes the cell text, so the code keeps any leading zeros instead of
                ' being read as a number.
                .Cells(2 + i, 5).Value = "K" & Kisi.KisiCode()
                .Cells(2 + i, 6).Value = Kisi.BirthDay()
                .Cells(2 + i, 7).Value = Kisi.Minarai()
                .Cells(2 + i, 8).Value = Kisi.Sex()
                .Cells(2 + i, 9).Value = Kisi.Sikaku()
                .Cells(2 + i, 10).Value = Kisi.Syotai()
                .Cells(2 + i, 11).Value = Kisi.Tozai()
                .Cells(2 + i, 12).Value = Kisi.LisenceDate()
                '-----------------------------------------------------------------------------
                For j = 1 To 4 Step 1
                    ' Columns 1 to 3 of each four-column block copy entries 1 to 3 directly.
                    ' Column 4 (外) sums entries 4, 5 and 6 through Val, so non-numeric text counts
                    ' as 0. For example, entries "2", "0" and "5" give 7.
                    If j = 4 Then
                        .Cells(2 + i, j + 12).Value = Val(Kisi.ChakuKaisuHeichi_Honnen(4)) + Val(Kisi.ChakuKaisuHeichi_Honnen(5)) + Val(Kisi.ChakuKaisuHeichi_Honnen(6))
                        .Cells(2 + i, j + 16).Value = Val(Kisi.ChakuKaisuHeichi_Zennen(4)) + Val(Kisi.ChakuKaisuHeichi_Zennen(5)) + Val(Kisi.ChakuKaisuHeichi_Zennen(6))
                        .Cells(2 + i, j + 20).Value = Val(Kisi.ChakuKaisuHeichi_Ruikei(4)) + Val(Kisi.ChakuKaisuHeichi_Ruikei(5)) + Val(Kisi.ChakuKaisuHeichi_Ruikei(6))

                        .Cells(2 + i, j + 24).Value = Val(Kisi.ChakuKaisuSyogai_Honnen(4)) + Val(Kisi.ChakuKaisuSyogai_Honnen(5)) + Val(Kisi.ChakuKaisuSyogai_Honnen(6))
                        .Cells(2 + i, j + 28).Value = Val(Kisi.ChakuKaisuSyogai_Zennen(4)) + Val(Kisi.ChakuKaisuSyogai_Zennen(5)) + Val(Kisi.ChakuKaisuSyogai_Zennen(6))
                        .Cells(2 + i, j + 32).Value = Val(Kisi.ChakuKaisuSyogai_Ruikei(4)) + Val(Kisi.ChakuKaisuSyogai_Ruikei(5)) + Val(Kisi.ChakuKaisuSyogai_Ruikei(6))
                    Else
                        ' Offsets 12, 16, 20, 24, 28 and 32 match the six headers placed at i*4+9,
                        ' e.g. 障害本年 (i=4) starts at column 25.
                        .Cells(2 + i, j + 12).Value = Kisi.ChakuKaisuHeichi_Honnen(j)
                        .Cells(2 + i, j + 16).Value = Kisi.ChakuKaisuHeichi_Zennen(j)
                        .Cells(2 + i, j + 20).Value = Kisi.ChakuKaisuHeichi_Ruikei(j)

                        .Cells(2 + i, j + 24).Value = Kisi.ChakuKaisuSyogai_Honnen(j)
                        .Cells(2 + i, j + 28).Value = Kisi.ChakuKaisuSyogai_Zennen(j)
                        .Cells(2 + i, j + 32).Value = Kisi.ChakuKaisuSyogai_Ruikei(j)
                    End If
                Next
                '-----------------------------------------------------------------------------
                For j = 1 To 6 Step 1
                    For k = 1 To 4 Step 1
                        If k = 4 Then
                            ' ChakuKaisuKyori's first index picks the year block: 1 writes at
                            ' j*4+k+32 (columns 37 to 60), 2 at j*4+k+56 (columns 61 to 84). Here
                            ' k=4 is the 外 sum of entries 4 to 6.
                            .Cells(2 + i, j * 4 + k + 32).Value = Val(Kisi.ChakuKaisuKyori(1, j, 4)) + Val(Kisi.ChakuKaisuKyori(1, j, 5)) + Val(Kisi.ChakuKaisuKyori(1, j, 6))
                            .Cells(2 + i, j * 4 + k + 56).Value = Val(Kisi.ChakuKaisuKyori(2, j, 4)) + Val(Kisi.ChakuKaisuKyori(2, j, 5)) + Val(Kisi.ChakuKaisuKyori(2, j, 6))
                        Else
                            .Cells(2 + i, j * 4 + k + 32).Value = Kisi.ChakuKaisuKyori(1, j, k)
                            .Cells(2 + i, j * 4 + k + 56).Value = Kisi.ChakuKaisuKyori(2, j, k)
                        End If
                    Next
                Next
                For j = 1 To 4 Step 1
                    If j = 4 Then
                        ' Odd venue indexes 1, 3, ..., 19 land under the ten 平地 headers in order.
                        ' For example, ChakuKaisuJyo(1,3,·) fills columns 89 to 92 under 函館平地 本年,
                        ' and year index 2 fills the matching columns from 165.
                        .Cells(2 + i, j + 84).Value = Val(Kisi.ChakuKaisuJyo(1, 1, 4)) + Val(Kisi.ChakuKaisuJyo(1, 1, 5)) + Val(Kisi.ChakuKaisuJyo(1, 1, 6))
                        .Cells(2 + i, j + 88).Value = Val(Kisi.ChakuKaisuJyo(1, 3, 4)) + Val(Kisi.ChakuKaisuJyo(1, 3, 5)) + Val(Kisi.ChakuKaisuJyo(1, 3, 6))
                        .Cells(2 + i, j + 92).Value = Val(Kisi.ChakuKaisuJyo(1, 5, 4)) + Val(Kisi.ChakuKaisuJyo(1, 5, 5)) + Val(Kisi.ChakuKaisuJyo(1, 5, 6))
                        .Cells(2 + i, j + 96).Value = Val(Kisi.ChakuKaisuJyo(1, 7, 4)) + Val(Kisi.ChakuKaisuJyo(1, 7, 5)) + Val(Kisi.ChakuKaisuJyo(1, 7, 6))
                        .Cells(2 + i, j + 100).Value = Val(Kisi.ChakuKaisuJyo(1, 9, 4)) + Val(Kisi.ChakuKaisuJyo(1, 9, 5)) + Val(Kisi.ChakuKaisuJyo(1, 9, 6))
                        .Cells(2 + i, j + 104).Value = Val(Kisi.ChakuKaisuJyo(1, 11, 4)) + Val(Kisi.ChakuKaisuJyo(1, 11, 5)) + Val(Kisi.ChakuKaisuJyo(1, 11, 6))
                        .Cells(2 + i, j + 108).Value = Val(Kisi.ChakuKaisuJyo(1, 13, 4)) + Val(Kisi.ChakuKaisuJyo(1, 13, 5)) + Val(Kisi.ChakuKaisuJyo(1, 13, 6))
                        .Cells(2 + i, j + 112).Value = Val(Kisi.ChakuKaisuJyo(1, 15, 4)) + Val(Kisi.ChakuKaisuJyo(1, 15, 5)) + Val(Kisi.ChakuKaisuJyo(1, 15, 6))
                        .Cells(2 + i, j + 116).Value = Val(Kisi.ChakuKaisuJyo(1, 17, 4)) + Val(Kisi.ChakuKaisuJyo(1, 17, 5)) + Val(Kisi.ChakuKaisuJyo(1, 17, 6))
                        .Cells(2 + i, j + 120).Value = Val(Kisi.ChakuKaisuJyo(1, 19, 4)) + Val(Kisi.ChakuKaisuJyo(1, 19, 5)) + Val(Kisi.ChakuKaisuJyo(1, 19, 6))

                        .Cells(2 + i, j + 164).Value = Val(Kisi.ChakuKaisuJyo(2, 1, 4)) + Val(Kisi.ChakuKaisuJyo(2, 1, 5)) + Val(Kisi.ChakuKaisuJyo(2, 1, 6))
                        .Cells(2 + i, j + 168).Value = Val(Kisi.ChakuKaisuJyo(2, 3, 4)) + Val(Kisi.ChakuKaisuJyo(2, 3, 5)) + Val(Kisi.ChakuKaisuJyo(2, 3, 6))
                        .Cells(2 + i, j + 172).Value = Val(Kisi.ChakuKaisuJyo(2, 5, 4)) + Val(Kisi.ChakuKaisuJyo(2, 5, 5)) + Val(Kisi.ChakuKaisuJyo(2, 5, 6))
                        .Cells(2 + i, j + 176).Value = Val(Kisi.ChakuKaisuJyo(2, 7, 4)) + Val(Kisi.ChakuKaisuJyo(2, 7, 5)) + Val(Kisi.ChakuKaisuJyo(2, 7, 6))
                        .Cells(2 + i, j + 180).Value = Val(Kisi.ChakuKaisuJyo(2, 9, 4)) + Val(Kisi.ChakuKaisuJyo(2, 9, 5)) + Val(Kisi.ChakuKaisuJyo(2, 9, 6))
                        .Cells(2 + i, j + 184).Value = Val(Kisi.ChakuKaisuJyo(2, 11, 4)) + Val(Kisi.ChakuKaisuJyo(2, 11, 5)) + Val(Kisi.ChakuKaisuJyo(2, 11, 6))
                        .Cells(2 + i, j + 188).Value = Val(Kisi.ChakuKaisuJyo(2, 13, 4)) + Val(Kisi.ChakuKaisuJyo(2, 13, 5)) + Val(Kisi.ChakuKaisuJyo(2, 13, 6))
                        .Cells(2 + i, j + 192).Value = Val(Kisi.ChakuKaisuJyo(2, 15, 4)) + Val(Kisi.ChakuKaisuJyo(2, 15, 5)) + Val(Kisi.ChakuKaisuJyo(2, 15, 6))
                        .Cells(2 + i, j + 196).Value = Val(Kisi.ChakuKaisuJyo(2, 17, 4)) + Val(Kisi.ChakuKaisuJyo(2, 17, 5)) + Val(Kisi.ChakuKaisuJyo(2, 17, 6))
                        .Cells(2 + i, j + 200).Value = Val(Kisi.ChakuKaisuJyo(2, 19, 4)) + Val(Kisi.ChakuKaisuJyo(2, 19, 5)) + Val(Kisi.ChakuKaisuJyo(2, 19, 6))
                    Else
                        ' Same columns as the sum branch, taking entries 1 to 3 directly for j
                        ' below 4.
                        .Cells(2 + i, j + 84).Value = Kisi.ChakuKaisuJyo(1, 1, j)
                        .Cells(2 + i, j + 88).Value = Kisi.ChakuKaisuJyo(1, 3, j)
                        .Cells(2 + i, j + 92).Value = Kisi.ChakuKaisuJyo(1, 5, j)
                        .Cells(2 + i, j + 96).Value = Kisi.ChakuKaisuJyo(1, 7, j)
                        .Cells(2 + i, j + 100).Value = Kisi.ChakuKaisuJyo(1, 9, j)
                        .Cells(2 + i, j + 104).Value = Kisi.ChakuKaisuJyo(1, 11, j)
                        .Cells(2 + i, j + 108).Value = Kisi.ChakuKaisuJyo(1, 13, j)
                        .Cells(2 + i, j + 112).Value = Kisi.ChakuKaisuJyo(1, 15, j)
                        .Cells(2 + i, j + 116).Value = Kisi.ChakuKaisuJyo(1, 17, j)
                        .Cells(2 + i, j + 120).Value = Kisi.ChakuKaisuJyo(1, 19, j)

                        .Cells(2 + i, j + 164).Value = Kisi.ChakuKaisuJyo(2, 1, j)
                        .Cells(2 + i, j + 168).Value = Kisi.ChakuKaisuJyo(2, 3, j)
                        .Cells(2 + i, j + 172).Value = Kisi.ChakuKaisuJyo(2, 5, j)
                        .Cells(2 + i, j + 176).Value = Kisi.ChakuKaisuJyo(2, 7, j)
                        .Cells(2 + i, j + 180).Value = Kisi.ChakuKaisuJyo(2, 9, j)
                        .Cells(2 + i, j + 184).Value = Kisi.ChakuKaisuJyo(2, 11, j)
                        .Cells(2 + i, j + 188).Value = Kisi.ChakuKaisuJyo(2, 13, j)
                        .Cells(2 + i, j + 192).Value = Kisi.ChakuKaisuJyo(2, 15, j)
                        .Cells(2 + i, j + 196).Value = Kisi.ChakuKaisuJyo(2, 17, j)
                        .Cells(2 + i, j + 200).Value = Kisi.ChakuKaisuJyo(2, 19, j)
                    End If
                Next
                For j = 1 To 4 Step 1
                    If j = 4 Then
                        ' Even venue indexes 2, 4, ..., 20 fill the 障害 headers: columns 125 to 164
                        ' for year index 1 and 205 to 244 for year index 2. For example, index 2
                        ' goes to 125 to 128 under 札幌障害 本年.
                        .Cells(2 + i, j + 124).Value = Val(Kisi.ChakuKaisuJyo(1, 2, 4)) + Val(Kisi.ChakuKaisuJyo(1, 2, 5)) + Val(Kisi.ChakuKaisuJyo(1, 2, 6))
                        .Cells(2 + i, j + 128).Value = Val(Kisi.ChakuKaisuJyo(1, 4, 4)) + Val(Kisi.ChakuKaisuJyo(1, 4, 5)) + Val(Kisi.ChakuKaisuJyo(1, 4, 6))
                        .Cells(2 + i, j + 132).Value = Val(Kisi.ChakuKaisuJyo(1, 6, 4)) + Val(Kisi.ChakuKaisuJyo(1, 6, 5)) + Val(Kisi.ChakuKaisuJyo(1, 6, 6))
                        .Cells(2 + i, j + 136).Value = Val(Kisi.ChakuKaisuJyo(1, 8, 4)) + Val(Kisi.ChakuKaisuJyo(1, 8, 5)) + Val(Kisi.ChakuKaisuJyo(1, 8, 6))
                        .Cells(2 + i, j + 140).Value = Val(Kisi.ChakuKaisuJyo(1, 10, 4)) + Val(Kisi.ChakuKaisuJyo(1, 10, 5)) + Val(Kisi.ChakuKaisuJyo(1, 10, 6))
                        .Cells(2 + i, j + 144).Value = Val(Kisi.ChakuKaisuJyo(1, 12, 4)) + Val(Kisi.ChakuKaisuJyo(1, 12, 5)) + Val(Kisi.ChakuKaisuJyo(1, 12, 6))
                        .Cells(2 + i, j + 148).Value = Val(Kisi.ChakuKaisuJyo(1, 14, 4)) + Val(Kisi.ChakuKaisuJyo(1, 14, 5)) + Val(Kisi.ChakuKaisuJyo(1, 14, 6))
                        .Cells(2 + i, j + 152).Value = Val(Kisi.ChakuKaisuJyo(1, 16, 4)) + Val(Kisi.ChakuKaisuJyo(1, 16, 5)) + Val(Kisi.ChakuKaisuJyo(1, 16, 6))
                        .Cells(2 + i, j + 156).Value = Val(Kisi.ChakuKaisuJyo(1, 18, 4)) + Val(Kisi.ChakuKaisuJyo(1, 18, 5)) + Val(Kisi.ChakuKaisuJyo(1, 18, 6))
                        .Cells(2 + i, j + 160).Value = Val(Kisi.ChakuKaisuJyo(1, 20, 4)) + Val(Kisi.ChakuKaisuJyo(1, 20, 5)) + Val(Kisi.ChakuKaisuJyo(1, 20, 6))
                        .Cells(2 + i, j + 204).Value = Val(Kisi.ChakuKaisuJyo(2, 2, 4)) + Val(Kisi.ChakuKaisuJyo(2, 2, 5)) + Val(Kisi.ChakuKaisuJyo(2, 2, 6))
                        .Cells(2 + i, j + 208).Value = Val(Kisi.ChakuKaisuJyo(2, 4, 4)) + Val(Kisi.ChakuKaisuJyo(2, 4, 5)) + Val(Kisi.ChakuKaisuJyo(2, 4, 6))
                        .Cells(2 + i, j + 212).Value = Val(Kisi.ChakuKaisuJyo(2, 6, 4)) + Val(Kisi.ChakuKaisuJyo(2, 6, 5)) + Val(Kisi.ChakuKaisuJyo(2, 6, 6))
                        .Cells(2 + i, j + 216).Value = Val(Kisi.ChakuKaisuJyo(2, 8, 4)) + Val(Kisi.ChakuKaisuJyo(2, 8, 5)) + Val(Kisi.ChakuKaisuJyo(2, 8, 6))
                        .Cells(2 + i, j + 220).Value = Val(Kisi.ChakuKaisuJyo(2, 10, 4)) + Val(Kisi.ChakuKaisuJyo(2, 10, 5)) + Val(Kisi.ChakuKaisuJyo(2, 10, 6))
                        .Cells(2 + i, j + 224).Value = Val(Kisi.ChakuKaisuJyo(2, 12, 4)) + Val(Kisi.ChakuKaisuJyo(2, 12, 5)) + Val(Kisi.ChakuKaisuJyo(2, 12, 6))
                        .Cells(2 + i, j + 228).Value = Val(Kisi.ChakuKaisuJyo(2, 14, 4)) + Val(Kisi.ChakuKaisuJyo(2, 14, 5)) + Val(Kisi.ChakuKaisuJyo(2, 14, 6))
                        .Cells(2 + i, j + 232).Value = Val(Kisi.ChakuKaisuJyo(2, 16, 4)) + Val(Kisi.ChakuKaisuJyo(2, 16, 5)) + Val(Kisi.ChakuKaisuJyo(2, 16, 6))
                        .Cells(2 + i, j + 236).Value = Val(Kisi.ChakuKaisuJyo(2, 18, 4)) + Val(Kisi.ChakuKaisuJyo(2, 18, 5)) + Val(Kisi.ChakuKaisuJyo(2, 18, 6))
                        .Cells(2 + i, j + 240).Value = Val(Kisi.ChakuKaisuJyo(2, 20, 4)) + Val(Kisi.ChakuKaisuJyo(2, 20, 5)) + Val(Kisi.ChakuKaisuJyo(2, 20, 6))
                    Else
                        ' Direct entries 1 to 3 for the 障害 venue columns, mirroring the sum branch
                        ' above.
                        .Cells(2 + i, j + 124).Value = Kisi.ChakuKaisuJyo(1, 2, j)
                        .Cells(2 + i, j + 128).Value = Kisi.ChakuKaisuJyo(1, 4, j)
                        .Cells(2 + i, j + 132).Value = Kisi.ChakuKaisuJyo(1, 6, j)
                        .Cells(2 + i, j + 136).Value = Kisi.ChakuKaisuJyo(1, 8, j)
                        .Cells(2 + i, j + 140).Value = Kisi.ChakuKaisuJyo(1, 10, j)
                        .Cells(2 + i, j + 144).Value = Kisi.ChakuKaisuJyo(1, 12, j)
                        .Cells(2 + i, j + 148).Value = Kisi.ChakuKaisuJyo(1, 14, j)
                        .Cells(2 + i, j + 152).Value = Kisi.ChakuKaisuJyo(1, 16, j)
                        .Cells(2 + i, j + 156).Value = Kisi.ChakuKaisuJyo(1, 18, j)
                        .Cells(2 + i, j + 160).Value = Kisi.ChakuKaisuJyo(1, 20, j)
                        .Cells(2 + i, j + 204).Value = Kisi.ChakuKaisuJyo(2, 2, j)
                        .Cells(2 + i, j + 208).Value = Kisi.ChakuKaisuJyo(2, 4, j)
                        .Cells(2 + i, j + 212).Value = Kisi.ChakuKaisuJyo(2, 6, j)
                        .Cells(2 + i, j + 216).Value = Kisi.ChakuKaisuJyo(2, 8, j)
                        .Cells(2 + i, j + 220).Value = Kisi.ChakuKaisuJyo(2, 10, j)
                        .Cells(2 + i, j + 224).Value = Kisi.ChakuKaisuJyo(2, 12, j)
                        .Cells(2 + i, j + 228).Value = Kisi.ChakuKaisuJyo(2, 14, j)
                        .Cells(2 + i, j + 232).Value = Kisi.ChakuKaisuJyo(2, 16, j)
                        .Cells(2 + i, j + 236).Value = Kisi.ChakuKaisuJyo(2, 18, j)
                        .Cells(2 + i, j + 240).Value = Kisi.ChakuKaisuJyo(2, 20, j)
                    End If
                Next
                '-----------------------------------------------------------------------------
                For j = 1 To 2 Step 1
                    ' An entry is written only when its venue field isn't blank after trimming;
                    ' otherwise its six cells stay empty from the earlier Clear.
                    If Trim(Kisi.Jusyo_Baba(j)) <> "" Then
                        ' Entry j fills columns j*6+239 to j*6+244, matching the titles written at
                        ' i*6+j+238 (245 to 250 for j=1, 251 to 256 for j=2).
                        .Cells(2 + i, j * 6 + 239).Value = Kisi.Jusyo_Date(j)
                        .Cells(2 + i, j * 6 + 240).Value = Kisi.Jusyo_Baba(j)
                        .Cells(2 + i, j * 6 + 241).Value = Kisi.Jusyo_Race(j)
                        .Cells(2 + i, j * 6 + 242).Value = Kisi.Jusyo_Grade(j)
                        .Cells(2 + i, j * 6 + 243).Value = Kisi.Jusyo_Hondai(j)

                        .Cells(2 + i, j * 6 + 244).Value = Kisi.Jusyo_Bamei(j)
                    End If
                Next
            Next
        End With
    End Sub
End Module
