''' <summary>
''' Builds a per-race "News" sheet in Excel workbooks for the races checked in the main form's list.
''' Excel_News opens the meeting's race, entry, horse, past-race and record files into the
''' module-level readers, opens one workbook per meeting and list text, and calls Sheet_SE_INFO for
''' each checked race. Sheet_SE_INFO lays out a header row and one row per runner, fills the last
''' five races from the past-race files, draws frame borders and ranks runners by earnings per start
''' per year of age. Sheet_SE_INFO depends on Excel_News having opened the readers and positioned
''' Den and Rec on the current race first.
''' </summary>
Module シート仔馬
    Structure PW_INFO
        ''' <summary>
        ''' Horse number; the array is indexed by it too.
        ''' </summary>
        Dim Uma As Integer
        ''' <summary>
        ''' Earnings divided by counted starts and by age; zero when no matching horse record was
        ''' found.
        ''' </summary>
        Dim Syoukin As Double
        ''' <summary>
        ''' Odds, popularity, mining rank and weight text that is written back into column D with
        ''' the rank.
        ''' </summary>
        Dim Text As String
    End Structure
    ''' <summary>
    ''' The readers are module-level so Sheet_SE_INFO uses the files and record positions Excel_News
    ''' set up; Den holds this meeting's races (RA.txt) and Denj holds past races (RA.jra).
    ''' </summary>
    Private Den As vDen
    Private Denj As vDen
    ''' <summary>
    ''' Sei reads this meeting's entries (SE.txt); Seij reads past-race entries (SE.jra) read in
    ''' step with Denj.
    ''' </summary>
    Private Sei As vSei
    Private Seij As vSei
    Private Uma As vUma
    Private Rec As vRec
    ''' <summary>
    ''' ReadCount is an SE record position, matching the Maximum set from the list in Excel_News.
    ''' </summary>
    Private Sub ProgressBar(ByVal ReadCount As Integer)
        frmMain.ToolStripProgressBar1.Value = ReadCount
    End Sub
    Private Sub StatusBarText(ByVal Text As String)
        frmMain.ToolStripStatusLabel3.Text = Space(4) & Text
    End Sub
    ''' <summary>
    ''' Nothing is written unless the checked rows' values in sub-item 4 add up to a non-zero total.
    ''' </summary>
    Public Sub Excel_News()
        Dim SS As Integer = 0, NN, CC As Integer
        Dim RaceBango As Integer = 0
        Dim Start As Integer
        Dim Ichi, Finish As Integer
        Dim NowDate As Date = Now
        Dim Elapsed As TimeSpan
        Dim MyListView As ListView = frmMain.ListView2
        Dim MyProBar As ToolStripProgressBar = frmMain.ToolStripProgressBar1
        frmMain.ToolStripStatusLabel4.Text = ""

        With MyListView
            If .Items.Count = 0 Then Exit Sub
            For SS = 0 To .Items.Count - 1
                If .Items(SS).Checked = True Then
                    NN = NN + intVal(.Items(SS).SubItems(12 - 8).Text)
                End If
            Next SS

            If NN = 0 Then Exit Sub

            Dim MyChangeDate As String = ""
            ' The meeting code comes from the first row only, so every checked row is read from
            ' that meeting's files.
            Dim KaisaiCode As String = .Items(0).SubItems(15 - 8).Text
            Dim OpenPath As String = xlsPath & Left(KaisaiCode, 4) & "\"
            Dim DenPath As String = オープン.DenPath & "Den\" & Left(KaisaiCode, 4) & "\" & KaisaiCode
            Dim FileName, Excel_Name, Excel() As String
            Den = New vDen
            Sei = New vSei
            Uma = New vUma
            Rec = New vRec
            Denj = New vDen
            Seij = New vSei
            Den.Jv_Open(DenPath & "RA.txt")
            Sei.Jv_Open(DenPath & "SE.txt")
            Uma.Jv_Open(DenPath & "UM.jra")
            Denj.Jv_Open(DenPath & "RA.jra")
            Seij.Jv_Open(DenPath & "SE.jra")
            Rec.Jv_Open(DenPath & "RC.txt")

            ' NN now holds the last row index instead of the total.
            NN = .Items.Count - 1
            Excel_Name = ""
            MyProBar.Value = 0
            ' The bar's maximum is the last row's end position, so it fills as rows are passed.
            MyProBar.Maximum = intVal(.Items(NN).SubItems(17 - 8).Text)

            Dim MyExcel As Integer = 0
            For SS = 0 To NN
                DoEvents()

                If .Items(SS).Checked = True Then
                    ' A workbook is opened only when meeting code plus row text changes, so
                    ' neighbouring rows for the same file share one workbook.
                    If Excel_Name <> .Items(SS).SubItems(15 - 8).Text & .Items(SS).Text Then
                        Excel_Name = .Items(SS).SubItems(15 - 8).Text & .Items(SS).Text
                        StatusBarText("エクセル捕捉。。。")

                        MyExcel = MyExcel + 1
                        ' Slot 0 stays empty; the save loop starts at 1.
                        ReDim Preserve Excel(MyExcel)
                        Excel(MyExcel) = Excel_Name & "News.xlsx"
                        Call シートエクセル.GetExcel(OpenPath, Excel_Name & "News.xlsx", 0)
                        ' A version below 12 ends the loop, but the saves and restore steps below
                        ' still run.
                        If xlApp.Application.Version < 12 Then Exit For
                        ' Screen updates and recalculation are switched off while sheets are built
                        ' and switched back on after saving.
                        xlApp.Application.ScreenUpdating = False
                        xlApp.Application.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual
                    End If
                    ' A race is written only while an Excel process exists; its row is unchecked
                    ' either way.
                    If System.Diagnostics.Process.GetProcessesByName("Excel").Length > 0 Then
                        Finish = intVal(.Items(SS).SubItems(17 - 8).Text)
                        Start = intVal(.Items(SS).SubItems(16 - 8).Text)
                        frmMain.Text = .Items(SS).Text & " " & .Items(SS).SubItems(9 - 8).Text & " " & Trim(.Items(SS).SubItems(11 - 8).Text & " " & .Items(SS).SubItems(10 - 8).Text)
                        ' The RA record is read at the 1-based row position, and the record file
                        ' is positioned by that race's key.
                        Den.Jv_READ(SS + 1)
                        Rec.Jv_READ(Den.RecKEY)
                        Ichi = intVal(Den.Tosu)
                        RaceBango = intVal(.Items(SS).SubItems(9 - 8).Text)
                        If Sei.FileExists = True Then Sheet_SE_INFO(RaceBango, Start, Finish)
                    End If
                    .Items(SS).Checked = False
                End If
                ' Progress is set to this row's end position, checked or not.
                MyProBar.Value = intVal(.Items(SS).SubItems(17 - 8).Text)
            Next SS

            For CC = 1 To Excel.Length - 1
                Excel_Name = Excel(CC)
                ' Workbooks are found by file name, so each name must still be open.
                xlApp.Workbooks.Item(Excel_Name).Save()
            Next CC


            xlApp.Application.ScreenUpdating = True
            xlApp.Application.Visible = True
            xlApp.Application.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationAutomatic

            Den.Jv_Close()
            Sei.Jv_Close()
            Uma.Jv_Close()
            Rec.Jv_Close()
            Denj.Jv_Close()
            Seij.Jv_Close()
            ' Releasing the readers after closing keeps a later run from reusing closed files.
            Den = Nothing
            Sei = Nothing
            Uma = Nothing
            Rec = Nothing
            Denj = Nothing
            Seij = Nothing

            シートエクセル.Err_Check()
        End With
        frmMain.Text = SoftText & SoftVersion
        ' Run time is shown as hh:mm:ss, e.g. 75 seconds gives 00:01:15.
        Elapsed = Now.Subtract(NowDate)
        StatusBarText(Elapsed.ToString("hh\:mm\:ss"))
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Fills sheet RaceNo of the active workbook from Den and entries Start to Finish; horse n goes
    ''' to row n+3 under the header in row 3.
    ''' </summary>
    Private Sub Sheet_SE_INFO(ByVal RaceNo As Integer, ByVal Start As Integer, ByVal Finish As Integer)
        StatusBarText("シートフォーマット中。。。")
        Dim NN As Integer = intVal(Den.Tosu)
        Dim s1, b1, d As Integer
        Dim EndX, SSk, BBk, AAk, PPk As Integer
        Dim IsGendo As String
        Dim MyTrack_Ryaku, myTrack_RL As String
        Dim Excel_Name As String
        Dim WakLine As String
        Dim JUN As Integer = 1
        Dim CountWak As Integer = 0
        Dim NumWak(18) As Integer

        Dim KettoNo As String
        Dim MyUma As Integer
        ' Sized by runner count and indexed by horse number, so slot 0 is unused.
        Dim PW_infos(NN) As PW_INFO
        Dim PWWork As Double
        Dim Zero As Integer

        ' Clearing first means a rerun rebuilds the sheet.
        With xlApp.ActiveWorkbook.Sheets(RaceNo)
            .Select()
            .Cells.Clear()
            .Cells.Interior.ColorIndex = 2
            .Cells.RowHeight = 15
            .Cells.ColumnWidth = 5
            ' Rows 3 to NN+3 hold the header and one row per runner.
            .Rows("3:" & NN + 3).RowHeight = 49
            .Range("A:B").ColumnWidth = 2.5
            .Range("C:C").ColumnWidth = 20
            .Range("D:D").ColumnWidth = 10
            .Range("E:E").ColumnWidth = 12
            .Range("F:F").ColumnWidth = 11
            .Range("G:K").ColumnWidth = 24
            .Range("A1:B1").MergeCells = True
            .Range("A2:B2").MergeCells = True
            .Range("A1").Cells.Font.Size = 14
            .Range("A1,A2,A3:B3,D3:F3,G2:K2,E2").HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
            .Range("A3:K3,A4:B" & NN + 3).VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignCenter
            .Range("C4:C" & NN + 3).VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignTop
            .Range("A4:B" & NN + 3).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
            .Range("D4:F" & NN + 3).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
            .Range("G3:H3").HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignRight
            .Range("A3,B3").Orientation = Microsoft.Office.Interop.Excel.XlOrientation.xlVertical
            .Range("J3:K3").Font.Name = "ＭＳ ゴシック"
            .Range("A1").Value = Den.Race & "R"
            .Range("A2").Value = Den.Baba
            .Range("C1").Value = Den.Sara & " " & Den.ClassRA & " " & Den.Juryo
            .Range("C2").Value = Den.Hondai
            .Range("E1").Value = Den.Track & " " & Den.Kyori
            .Range("G1").Value = Right(Den.Year, 2) & "年 " & Den.Month & "月 " & Den.Day & "日 " & Den.Kaiji & "回 " & Den.Nichi & "日"
            .Range("E2").Value = " " & Den.StartTime
            .Range("F1").HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
            .Range("G" & 3 & ":K" & NN + 3).WrapText = True
            .Range("C" & 4 & ":K" & NN + 3).Cells.Font.Size = 10
            .Range("A3").Value = "枠番"
            .Range("B3").Value = "馬番"
            .Range("C3").Value = "　父" & Chr(10) & "　馬　名" & Chr(10) & "　母" & Chr(10) & "　母の父  馬主"
            .Range("D3").Value = "単勝" & Chr(10) & "人気(ＤＭ)" & Chr(10) & "馬体重増減" & Chr(10) & "賞金予想"
            MyTrack_Ryaku = Den.TrackRyaku
            myTrack_RL = Den.TrackRL
            ' IsGendo first flags a jump race ("障") for the header text, then is reused for the
            ' distance class below.
            Select Case MyTrack_Ryaku
                Case Is = "障"
                    IsGendo = "障"
                Case Else
                    IsGendo = ""
            End Select

            If IsGendo = "" Then
                .Range("E3").Value = "毛色 調教師" & Chr(10) & "騎手 斤量" & Chr(10) & MyTrack_Ryaku & "成績" & Chr(10) & "重成績"
            Else
                .Range("E3").Value = "毛色 調教師" & Chr(10) & "騎手 斤量" & Chr(10) & "障害成績" & Chr(10) & "重成績"
            End If


            ' The class picks the distance result passed to Uma.Sei_Kyori, e.g. 1800 gives "中" and
            ' 2400 gives "長".
            Select Case Val(Den.Kyori)
                Case Is < 1601
                    IsGendo = "短"
                Case 1601 To 2200
                    IsGendo = "中"
                Case Is > 2200
                    IsGendo = "長"
                Case Else
                    IsGendo = ""
            End Select

            .Range("F3").Value = "全成績" & Chr(10) & "中央成績" & Chr(10) & IsGendo & "距離" & Chr(10) & myTrack_RL & "成績"
            .Range("A3:B3,G3:H3").Cells.Font.Size = 10
            .Range("C3:F3,I3:K3").Cells.Font.Size = 9

            ' Excel_Name is reused here as header text for the five past-race columns G to K.
            Excel_Name = "馬場 月日 ﾚｰｽ ｸﾗｽ 頭数 着順" & Chr(10) & "距離 ﾀｲﾑ 騎手 斤量 人気" & Chr(10) & _
                      "1(2)着馬 着差 馬体重 増減" & Chr(10) & "天候 馬場状態 上り ｺｰﾅｰ位置"
            .Range("G2").Value = "前走"
            .Range("H2").Value = "前々走"
            .Range("I2").Value = "３走"
            .Range("J2").Value = "４走"
            .Range("K2").Value = "５走"
            .Range("G3").Value = Excel_Name
            .Range("H3").Value = Excel_Name
            .Range("I3").Value = Excel_Name
            .Range("J3").Value = Excel_Name
            .Range("G3").Value = Excel_Name
            .Range("K3").Value = Excel_Name

            'レコード読込
            If Rec.FileExists = True Then
                StatusBarText("レコード読込中。。。")
                ' Excel_Name is reused again as the course, distance and track part of the record
                ' key.
                Excel_Name = Den.BabaNo & Den.Kyori & Den.TrackCD
                ' The second test takes the course record (special-race number 0000) of the same
                ' course, distance and track code.
                If Excel_Name & Den.TokuNum = Rec.BabaNo & Rec.Kyori & Rec.TrackCD & Rec.TokuNum Or _
                           Excel_Name & "0000" = Rec.BabaNo & Rec.Kyori & Rec.TrackCD & Rec.TokuNum Then
                    ' When a record matches, the G3 header is replaced by record type, time,
                    ' horse, jockey, weight and date.
                    .Range("G3").Value = " " & Rec.RecKubun & " " & Rec.Time & _
                      Chr(10) & " " & Rec.Bamei(1) & Chr(10) & Rec.Kisi(1) & "  " & Rec.Futan(1) & Chr(10) & Rec.JvDate
                End If
            End If

            '賞金
            .Range("H3").Value = "賞" & Space(4) & "金" & Chr(10) & "①" & Space(12) & StrNumber(Den.Honsyokin(1), 6) & "万" & Chr(10) & _
                                                                    "②" & Space(12) & StrNumber(Den.Honsyokin(2), 6) & "万" & Chr(10) & _
                                                                    "③" & Space(12) & StrNumber(Den.Honsyokin(3), 6) & "万"

            ' The header row gets its own fill and font colour before borders are drawn.
            .Range(.Range("A3"), .Range("K" & 3)).Interior.ColorIndex = 39
            .Range(.Range("A3"), .Range("K" & 3)).Font.ColorIndex = 2
            シートエクセル.SelectCell = .Range("A3:K3")
            シートエクセル.BorderIn(1)
            シートエクセル.BorderOut(1)
        End With
        '枠して
        SSk = 0
        ' EndX counts frames found; CountWak holds the frame of the previous entry.
        b1 = 0
        EndX = 0


        '馬
        For PPk = Start To Finish
            DoEvents()

            ' Entries for this race sit at SE positions Start to Finish, and the UM file is read
            ' at the same position.
            Sei.Jv_READ(PPk)
            KettoNo = Sei.KettoNo
            MyUma = intVal(Sei.Uma)
            ' An entry without a horse number (0) writes nothing, as row 3 is the header.
            If MyUma > 0 Then
                xlApp.ActiveSheet.Range("A" & MyUma + 3).Value = Sei.Wak
                xlApp.ActiveSheet.Range("B" & MyUma + 3).Value = Sei.Uma

                ProgressBar(PPk)
                StatusBarText(MyUma.ToString("00 / ") & NN.ToString("00 ") & Sei.Bamei)
                Uma.Jv_READ(PPk)

                ' A change of frame records the horse number that opens it, e.g. frame 3 starting
                ' at horse 5 gives NumWak(3)=5, assuming entries come in horse-number order.
                If CountWak <> Val(Sei.Wak) Then
                    EndX = EndX + 1
                    CountWak = intVal(Sei.Wak)
                    NumWak(EndX) = MyUma
                End If

                If Uma.FileExists = True Then
                    If KettoNo = Uma.KettoNo Then
                        ' Columns C to F and the earnings figure are filled only when the UM
                        ' record's pedigree number matches; otherwise Syoukin stays 0 and the
                        ' horse is left out of the ranking.
                        xlApp.ActiveSheet.Range("C" & MyUma + 3).Value = StrConv(Uma.KettoBamei(1), VbStrConv.Narrow) & Chr(10) & Sei.Bamei & Chr(10) & StrFont(StrConv(Uma.KettoBamei(2), VbStrConv.Narrow), 16) & Sei.Sex & Sei.Age & Chr(10) & StrFont(StrConv(Uma.KettoBamei(5), VbStrConv.Narrow), 16) & Trim(Sei.Banusi)
                        xlApp.ActiveSheet.Range("D" & MyUma + 3).Value = Sei.Odds & Chr(10) & Sei.Ninki & "  (" & StrNumber(Sei.DataMiningRank, 2) & ")  " & Sei.Batai & Chr(10) & Sei.Zogen


                        PW_infos(MyUma).Text = Sei.Odds & Chr(10) & Sei.Ninki & "  (" & StrNumber(Sei.DataMiningRank, 2) & ")" & Chr(10) & Sei.Batai & "  " & Sei.Zogen

                        xlApp.ActiveSheet.Range("E" & MyUma + 3).Value = Sei.Keiro & "(" & Sei.Chok & ")" & Chr(10) & Sei.Minarai & Sei.Kisi & " " & Sei.Futan & Chr(10) & Uma.Sei_Baba(MyTrack_Ryaku) & Chr(10) & Uma.Sei_Baba_OmoFuryo(MyTrack_Ryaku)
                        xlApp.ActiveSheet.Range("F" & MyUma + 3).Value = Uma.Sei_Total & Chr(10) & Uma.Sei_Chuo & Chr(10) & Uma.Sei_Kyori(IsGendo) & Chr(10) & Uma.Sei_Chok_Right_Left(myTrack_RL)

                        If Den.TrackRyaku = "障" Then
                            ' Jump races count jump earnings over starts minus flat starts; e.g.
                            ' 3000 over 10 jump starts at age 5 gives 60.
                            PW_infos(MyUma).Syoukin = intVal(Uma.RuikeiSyutokuSyogai) / (Uma.Total_ALL - Uma.Total_Heichi) / Val(Sei.Age)
                            PW_infos(MyUma).Uma = MyUma
                        Else
                            PW_infos(MyUma).Syoukin = intVal(Uma.RuikeiSyutokuHeichi) / (Uma.Total_ALL - Uma.Total_Jump) / Val(Sei.Age)
                            PW_infos(MyUma).Uma = MyUma
                        End If
                    End If
                End If

                ' AAk counts past races found for this horse, one column each from G (column 7).
                AAk = 0

                ' The search starts at the last match position JUN, so records before it are never
                ' checked for later horses in this race.
                For SSk = JUN To Seij.Count()
                    DoEvents()

                    Seij.Jv_READ(SSk)
                    If KettoNo = Seij.KettoNo Then
                        JUN = SSk
                        Denj.Jv_READ(SSk)
                        ' The past race is written only when the entry and race records at the
                        ' same position share date, course and race.
                        If Seij.DateBabaRace = Denj.DateBabaRace Then
                            xlApp.ActiveSheet.Cells(MyUma + 3, 7 + AAk).Value = Seij.Baba & Seij.Month & "/" & Seij.Day & Denj.Ryakusyo3 & " " & Denj.ClassRA & " " & Denj.Tosu & "ﾄ " & StrConv(Seij.ChakuKakutei, VbStrConv.Wide) & Chr(10) & Denj.Kyori & Denj.TrackRyaku & Seij.Time & " " & Seij.Kisi & Seij.Futan & "  " & Seij.Ninki & "人" & Chr(10) & StrConv(Left(Seij.ChakuWinName(1), 12), VbStrConv.Narrow) & "  " & Seij.TimeDiff & "  " & Seij.Batai & " (" & Seij.Zogen & ") " & Chr(10) & Denj.Tenki & Denj.JotaiSiba & Denj.JotaiDirt & " 3F" & Seij.HaronTimeL3 & " " & Seij.Corner(2) & "-" & Seij.Corner(3) & "-" & Seij.Corner(4) & " DM" & Seij.DataMiningRank
                        End If
                        ' A match counts even if not written, so a column may stay empty and fewer
                        ' than five are shown.
                        AAk = AAk + 1
                    End If

                    If AAk >= 5 Then Exit For
                Next SSk

                d = intVal(Sei.Wak)

                ' Frame cell colours come from the frame number.
                xlApp.ActiveSheet.Range("A" & MyUma + 3).Interior.ColorIndex = Sheet_Color(d)
                xlApp.ActiveSheet.Range("A" & MyUma + 3).Font.ColorIndex = Sheet_Font(d)
            End If
        Next PPk


        'マトリックス
        WakLine = Wak_Line(NN)

        ' At most eight frames; with eight or fewer runners each runner has its own frame.
        If NN > 8 Then
            EndX = 8
        Else
            EndX = NN
        End If

        For BBk = 1 To EndX
            ' The frame's horse count is its digit in WakLine; e.g. frame starting at horse 5 with
            ' 2 horses spans rows 8 to 9.
            CountWak = intVal(Mid(WakLine, BBk, 1))
            SelectCell = xlApp.ActiveSheet.Range(xlApp.ActiveSheet.Cells(NumWak(BBk) + 3, 1), xlApp.ActiveSheet.Range("K" & NumWak(BBk) + CountWak + 2))
            BorderIn(CountWak)
            BorderOut(CountWak)
        Next BBk

        '賞金ソート
        For BBk = 1 To NN
            ' Rank is one plus the number of other positive earnings strictly greater, so ties
            ' share a rank: 120, 80, 120 give 1, 3, 1.
            EndX = 1
            PWWork = PW_infos(BBk).Syoukin
            If PW_infos(BBk).Syoukin > 0 Then
                For SSk = 1 To NN
                    If PWWork < PW_infos(SSk).Syoukin And PW_infos(SSk).Syoukin > 0 And BBk <> SSk Then
                        EndX = EndX + 1
                    End If
                Next SSk
            End If


            If PW_infos(BBk).Syoukin > 0 Then
                ' Column D is rewritten with the stored text, the rank and the figure with
                ' thousands separators; zero figures keep the earlier text.
                xlApp.ActiveSheet.Range("D" & BBk + 3).Value = PW_infos(BBk).Text & Chr(13) & Chr(10) & "( " & StrNumber(EndX.ToString, 2) & ") " & PWWork.ToString("#,###")
            End If
        Next BBk

    End Sub

End Module
