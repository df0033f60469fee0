Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
''' <summary>
''' 確定オッズ: one workbook per ticked race with the sheets 単複, 枠連, 馬連, ワイドL, ワイドH, 馬単,
''' ３連複 and ３連単 (GetExcel's BookType 1). The readers stay open for the whole run.
''' </summary>
Module シートオッズ
    ''' <summary>
    ''' The six readers are opened in Excel_Odds and closed at its end, so every Sheet_ sub here
    ''' runs only while they are open. Wak also supplies every sheet's race header through
    ''' Sheet_Head, whatever the bet type.
    ''' </summary>
    Private Wak As vWak
    Private UmaFuk As vUmaFuk
    Private Wide As vWide
    Private UmaTan As vUmaTan
    Private SanFuk As vSanFuk
    Private SanTan As vSanTan
    ''' <summary>
    ''' Runner count of the race being written, from its O1 record; only horse numbers up to it get
    ''' odds.
    ''' </summary>
    Private Tosu As Integer
    ' Horse numbers shown on the axes: 18 for 表 with 頭数固定出力 on, else the runner count.
    Private Jiku As Integer

    Private Sub StatusBarText(ByVal Text As String)
        frmMain.ToolStripStatusLabel3.Text = Space(4) & Text
    End Sub

    ''' <summary>
    ''' ExcelView 0 writes 表 grids and any other value writes 一覧 lists. Column 4 of the ticked rows
    ''' serves only as a gate: when its sum is 0 the sub leaves before any reader or workbook is
    ''' opened.
    ''' </summary>
    Public Sub Excel_Odds(ByVal ExcelView As Integer)
        Dim Excel案内 As ListView = frmMain.ListView2
        Dim ProgresBar As ToolStripProgressBar = frmMain.ToolStripProgressBar1
        Dim StartTime As Date = Now
        Dim SoutaiCount As Integer = 0
        Dim Y As Integer
        Dim KEY17 As String
        Dim fileXLS As String
        Dim fileDen As String
        With Excel案内.Items
            If .Count = 0 Then Exit Sub
            For Y = 0 To .Count - 1
                If .Item(Y).Checked Then SoutaiCount += intVal(.Item(Y).SubItems(4).Text)
            Next
            If SoutaiCount = 0 Then Exit Sub

            ' As in 票数, the six files of the first row's date serve every ticked row.
            KEY17 = .Item(0).SubItems(7).Text
            ' fileXLS is the workbook folder named by the first four characters of the date, e.g.
            ' 2016 for 20161225, and fileDen is the shared prefix of O1 to O6.
            fileXLS = xlsPath & Left(KEY17, 4) & "\"
            fileDen = DenPath & "Den\" & Left(KEY17, 4) & "\" & KEY17
            Wak = New vWak : UmaFuk = New vUmaFuk : Wide = New vWide
            UmaTan = New vUmaTan : SanFuk = New vSanFuk : SanTan = New vSanTan
            Wak.Jv_Open(fileDen & "O1.txt")
            UmaFuk.Jv_Open(fileDen & "O2.txt")
            Wide.Jv_Open(fileDen & "O3.txt")
            UmaTan.Jv_Open(fileDen & "O4.txt")
            SanFuk.Jv_Open(fileDen & "O5.txt")
            SanTan.Jv_Open(fileDen & "O6.txt")
            ProgresBar.Value = 0
            ProgresBar.Maximum = .Count

            For Y = 0 To .Count - 1
                DoEvents()
                If .Item(Y).Checked Then
                    ' Date, course and race number, e.g. 20161225中山11OD.xlsx.
                    KEY17 = .Item(Y).SubItems(7).Text & .Item(Y).Text & .Item(Y).SubItems(1).Text & "OD.xlsx"
                    StatusBarText("エクセル捕捉。。。")
                    GetExcel(fileXLS, KEY17, 1)
                    ' A version below 12 ends the loop: this row stays ticked and later rows are
                    ' not visited, yet the code after the loop still restores Excel and closes the
                    ' readers.
                    If xlApp.Application.Version < 12 Then Exit For
                    xlApp.Application.ScreenUpdating = False
                    xlApp.Application.Calculation = XlCalculation.xlCalculationManual
                    ' Without a running Excel process nothing is read or written for the row, but
                    ' it is still unticked below.
                    If Process.GetProcessesByName("Excel").Length > 0 Then
                        frmMain.Text = .Item(Y).Text & " " & .Item(Y).SubItems(1).Text & " " & Trim(.Item(Y).SubItems(3).Text & " " & .Item(Y).SubItems(2).Text)
                        ' The list rows are the O1 records in order; the other five files are
                        ' searched by that record's race key.
                        Wak.Jv_READ(Y + 1)
                        ' DateBabaRace is the key of the O1 record just read, so Wak.Jv_READ must
                        ' come before these five reads.
                        UmaFuk.Jv_READ(Wak.DateBabaRace())
                        Wide.Jv_READ(Wak.DateBabaRace())
                        UmaTan.Jv_READ(Wak.DateBabaRace())
                        SanFuk.Jv_READ(Wak.DateBabaRace())
                        SanTan.Jv_READ(Wak.DateBabaRace())
                        Tosu = intVal(Wak.Tosu())
                        Jiku = Tosu
                        ' Example: a 14-runner race in 表 view with 頭数固定出力 on gives Jiku 18, so
                        ' numbers 15 to 18 appear on the axes with no odds.
                        If ExcelView = 0 And appSettings.JraTosu And Tosu < 18 Then Jiku = 18
                        ' Without the O1 file no sheet is written, yet the workbook is saved
                        ' anyway.
                        If Wak.FileExists Then Sheet_Odds(ExcelView)
                        xlApp.Workbooks(KEY17).Save()
                    End If
                    .Item(Y).Checked = False
                End If
                ProgresBar.Value = Y + 1
            Next
            xlApp.Application.ScreenUpdating = True
            xlApp.Application.Visible = True
            xlApp.Application.Calculation = XlCalculation.xlCalculationAutomatic
            Wak.Jv_Close() : UmaFuk.Jv_Close() : Wide.Jv_Close()
            UmaTan.Jv_Close() : SanFuk.Jv_Close() : SanTan.Jv_Close()
            Wak = Nothing : UmaFuk = Nothing : Wide = Nothing
            UmaTan = Nothing : SanFuk = Nothing : SanTan = Nothing
            Err_Check()
        End With
        frmMain.Text = SoftText & SoftVersion
        Dim ProcessTime As TimeSpan = Now.Subtract(StartTime)
        StatusBarText(ProcessTime.Minutes & "分 " & ProcessTime.Seconds & "秒")
        GC.Collect()
    End Sub

    ''' <summary>
    ''' 単複 and 枠連 always; each other bet type when it is ticked and its file has the race.
    ''' </summary>
    Private Sub Sheet_Odds(ByVal ExcelView As Integer)
        Sheet_TanFuk()
        If ExcelView = 0 Then
            ' 枠連 always gets an 8-by-8 grid, one row and column per bracket, whatever the runner
            ' count.
            Sheet_Hyo(Wak, 2, 2, 8, False)
        Else
            Sheet_WakList()
        End If
        ' The fourth argument caps list rows at the combination count for 18 horses: 153 = 18×17/2
        ' pairs, 306 = 18×17 ordered pairs, 816 = 18×17×16/6 and 4896 = 18×17×16.
        If appSettings.sikiUma And UmaFuk.JraDataFile Then Sheet_Kumi(UmaFuk, 3, 2, 153, False, ExcelView)
        If appSettings.sikiWide And Wide.JraDataFile Then
            Sheet_Kumi(Wide, 4, 2, 153, False, ExcelView)
            ' The same Wide reader fills two sheets: sheet 4 from Odds, and sheet 5, with High,
            ' from WideH.
            Sheet_Kumi(Wide, 5, 2, 153, True, ExcelView)
        End If
        If appSettings.sikiTan2 And UmaTan.JraDataFile Then Sheet_Kumi(UmaTan, 6, 2, 306, False, ExcelView)
        If appSettings.sikiFuk3 And SanFuk.JraDataFile Then Sheet_Kumi(SanFuk, 7, 3, 816, False, ExcelView)
        If appSettings.sikiTan3 And SanTan.JraDataFile Then Sheet_Kumi(SanTan, 8, 3, 4896, False, ExcelView)
    End Sub

    ''' <summary>
    ''' Selects and clears sheet Index and writes the race header and the vote total in rows 1 to 3.
    ''' </summary>
    Private Function Sheet_Head(ByVal Index As Integer, ByVal Total As String) As Excel.Worksheet
        Sheet_Head = CType(xlApp.ActiveWorkbook.Sheets(Index), Excel.Worksheet)
        With Sheet_Head
            .Select()
            ' Every cell is cleared first, so a rerun for a smaller race leaves no values from
            ' before.
            .Cells.Clear()
            .Cells.Interior.ColorIndex = 2
            .Columns.ColumnWidth = 7
            .Range("A1").Value = Wak.Baba()
            .Range("B1").Value = Wak.Race()
            .Range("C1").Value = Wak.JvDate()
            .Range("D1").Value = Wak.Kakutei()
            .Range("A2").Value = Wak.Kaiji() & "回"
            .Range("B2").Value = Wak.Nichi() & "日"
            .Range("A1:B2").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Range("A3").Value = "票数合計"
            .Range("C3").Value = Total
        End With
    End Function

    Private Sub Sheet_TanFuk()
        Dim X As Integer
        ' Entry 0 is blank so header n lands in column n of row 5; horse X goes to row 5 + X.
        Dim hyoHD() As String = {"", "馬番", "枠番", "単勝", "人気", "複勝下", "複勝上", "人気"}
        With Sheet_Head(1, Wak.TotalHyosuTansyo())
            .Range("E3").Value = Wak.TotalHyosuFukusyo()
            For X = 1 To hyoHD.Length - 1
                .Cells(5, X).Value = hyoHD(X)
            Next
            For X = 1 To Jiku
                .Cells(5 + X, 1).Value = X
                If X <= Tosu Then
                    .Cells(5 + X, 2).Value = Wak.Wakjun(X)
                    .Cells(5 + X, 3).Value = Trim(Wak.Tan(X))
                    .Cells(5 + X, 4).Value = Wak.NinkiTan(X)
                    .Cells(5 + X, 5).Value = Trim(Wak.FukL(X))
                    .Cells(5 + X, 6).Value = Trim(Wak.FukH(X))
                    .Cells(5 + X, 7).Value = Wak.NinkiFuk(X)
                End If
            Next
            .Range("A5:G5").Interior.ColorIndex = 39
            SelectCell = .Range(.Cells(5, 1), .Cells(5 + Jiku, 7))
            BorderIn(2)
            BorderOut(2)
        End With
    End Sub

    ''' <summary>
    ''' 表 ignores Kazu and uses Jiku as the axis length; 一覧 ignores Jiku and writes at most Kazu
    ''' rows.
    ''' </summary>
    Private Sub Sheet_Kumi(ByVal Odz As Object, ByVal Index As Integer, ByVal Kumi As Integer, ByVal Kazu As Integer, ByVal High As Boolean, ByVal ExcelView As Integer)
        If ExcelView = 0 Then
            Sheet_Hyo(Odz, Index, Kumi, Jiku, High)
        Else
            Sheet_List(Odz, Index, Kumi, Kazu, High)
        End If
    End Sub

    ''' <summary>
    ''' 表: odds by first (rows) and second (columns) number, from A5. With Kumi 3 there is one such
    ''' block per first horse, whose rows are the second and columns the third horse. Brackets may
    ''' pair with themselves, horses may not; numbers past the runner count get axes only.
    ''' </summary>
    Private Sub Sheet_Hyo(ByVal Odz As Object, ByVal Index As Integer, ByVal Kumi As Integer, ByVal Axis As Integer, ByVal High As Boolean)
        Dim A, X1, X2, R As Integer
        ' Kazu is 8 for 枠連 and the runner count otherwise; Axis can exceed it, e.g. 18 against 14,
        ' leaving the extra cells blank.
        Dim Kazu As Integer = IIf(Index = 2, 8, Tosu)
        Dim Odds As String
        With Sheet_Head(Index, If(Index = 2, Wak.TotalHyosuWakuren(), Odz.TotalHyosu()))
            For A = 1 To IIf(Kumi = 3, Axis, 1)
                DoEvents()
                ' Each block has a header row, Axis number rows and one blank row, so with Axis 18
                ' blocks start at rows 5, 25, 45 and so on up to 345.
                R = 5 + (A - 1) * (Axis + 2)
                .Cells(R, 1).Value = IIf(Kumi = 3, A & "-", .Name)
                For X1 = 1 To Axis
                    .Cells(R, 1 + X1).Value = X1
                    .Cells(R + X1, 1).Value = X1
                    For X2 = 1 To Axis
                        ' Example with Tosu 14 and Kumi 3: block 3 leaves row 3, column 3 and the
                        ' diagonal empty, and blocks 15 to 18 get axes only because A exceeds
                        ' Tosu.
                        If X1 <= Kazu And X2 <= Kazu And (X1 <> X2 Or Index = 2) And (Kumi = 2 Or (A <= Tosu And A <> X1 And A <> X2)) Then
                            If Kumi = 3 Then
                                Odds = Odz.Odds(A, X1, X2)
                            ElseIf High Then
                                Odds = Odz.WideH(X1, X2)
                            Else
                                Odds = Odz.Odds(X1, X2)
                            End If
                            .Cells(R + X1, 1 + X2).Value = Trim(Odds)
                        End If
                    Next
                Next
                .Range(.Cells(R, 1), .Cells(R, 1 + Axis)).Interior.ColorIndex = 35
                SelectCell = .Range(.Cells(R, 1), .Cells(R + Axis, 1 + Axis))
                BorderIn(2)
                BorderOut(2)
            Next
        End With
    End Sub

    ''' <summary>
    ''' 一覧: one row per combination in popularity order, with the record's popularity, the
    ''' horse numbers and the odds. Combinations without odds are left out.
    ''' </summary>
    Private Sub Sheet_List(ByVal Odz As Object, ByVal Index As Integer, ByVal Kumi As Integer, ByVal Kazu As Integer, ByVal High As Boolean)
        Dim X As Integer
        Dim U1, U2, U3 As Integer
        ' The sort must run first, since every Srt value below is read from its result.
        Odz.Odds_Ninki_Sort()
        With Sheet_Head(Index, Odz.TotalHyosu())
            .Range("A5").Value = "人気"
            .Range(.Cells(5, 2), .Cells(5, 1 + Kumi)).Value = "馬番"
            .Cells(5, 2 + Kumi).Value = .Name
            For X = 1 To Kazu
                DoEvents()
                ' The loop stops at the first odds whose Val is 0, dropping everything after it in
                ' the sorted order; X is then that row, or Kazu + 1 when all Kazu rows were
                ' written.
                If Val(Odz.SrtOdds(X)) = 0 Then Exit For
                U1 = Odz.SrtUma1(X)
                U2 = Odz.SrtUma2(X)
                .Cells(5 + X, 2).Value = U1
                .Cells(5 + X, 3).Value = U2
                If Kumi = 3 Then
                    U3 = Odz.SrtUma3(X)
                    .Cells(5 + X, 4).Value = U3
                    .Cells(5 + X, 1).Value = Val(Odz.Ninki(U1, U2, U3))
                Else
                    .Cells(5 + X, 1).Value = Val(Odz.Ninki(U1, U2))
                End If
                If High Then
                    ' For ワイドH the order still follows SrtOdds and only the shown value is the
                    ' pair's high odds, as trimmed text; other types write the sorted odds as a
                    ' Double.
                    .Cells(5 + X, 2 + Kumi).Value = Trim(Odz.WideH(U1, U2))
                Else
                    .Cells(5 + X, 2 + Kumi).Value = CDbl(Odz.SrtOdds(X))
                End If
            Next
            .Range(.Cells(5, 1), .Cells(5, 2 + Kumi)).Interior.ColorIndex = 35
            ' Rows 6 to 4 + X are the written ones, so X - 1 is their count; with none, X is 1,
            ' only the header is framed and BorderIn gets 0.
            SelectCell = .Range(.Cells(5, 1), .Cells(4 + X, 2 + Kumi))
            BorderIn(Math.Min(X - 1, 2))
            BorderOut(2)
        End With
    End Sub

    ''' <summary>
    ''' 枠連 一覧: vWak ranks no bracket pairs, so the 36 pairs are listed in the record's order.
    ''' </summary>
    Private Sub Sheet_WakList()
        Dim X As Integer
        Dim Y As Integer = 0
        With Sheet_Head(2, Wak.TotalHyosuWakuren())
            .Range("A5").Value = "人気"
            .Range("B5:C5").Value = "枠番"
            .Range("D5").Value = "枠連"
            ' 36 is 8×9/2, the bracket pairs including a bracket with itself. Unlike Sheet_List, a
            ' pair with zero odds is skipped and the scan goes on.
            For X = 1 To 36
                If Val(Wak.zOdds(X)) <> 0 Then
                    Y += 1
                    ' Y counts written rows, so the list has no gaps and the framed range ends at
                    ' row 5 + Y.
                    .Cells(5 + Y, 1).Value = Val(Wak.zNinki(X))
                    .Cells(5 + Y, 2).Value = Wak.zWak1(X)
                    .Cells(5 + Y, 3).Value = Wak.zWak2(X)
                    .Cells(5 + Y, 4).Value = Trim(Wak.zOdds(X))
                End If
            Next
            .Range("A5:D5").Interior.ColorIndex = 35
            SelectCell = .Range(.Cells(5, 1), .Cells(5 + Y, 4))
            BorderIn(Math.Min(Y, 2))
            BorderOut(2)
        End With
    End Sub

End Module
