' Writes a race schedule into the "ｽｹｼﾞｭｰﾙ" sheet of PrizeWinner.xlsm through Excel interop.
' Excel_SCH checks that the workbook exists, opens it, checks the Excel version and the sheet,
' opens the module-level vSch reader and passes its record count to Sheet_SCH. Sheet_SCH clears
' the sheet, writes a header row and then one row per record. Afterwards the reader is closed, the
' workbook saved and the elapsed time shown.
Imports Microsoft.Office.Interop

Module シート重賞

    ''' <summary>
    ''' Shared by both methods and replaced on each run: Jv_Open must run before Sheet_SCH reads
    ''' records, and the instance is closed and released afterwards.
    ''' </summary>
    Dim Sch As vSch = New vSch
    ''' <summary>
    ''' Set by Excel_SCH before Sheet_SCH advances it once per record.
    ''' </summary>
    Dim Pb As ToolStripProgressBar

    Private Sub ProgressBar(ByVal ReadCount As Integer)
        frmMain.ToolStripProgressBar1.Value = ReadCount
    End Sub

    Private Sub StatusBarText(ByVal Text As String)
        frmMain.ToolStripStatusLabel3.Text = Space(4) & Text
    End Sub

    Public Sub Excel_SCH(Yomi As String)

        StatusBarText("")

        '時間計測開始
        Dim stTime As DateTime = Now()

        ' The workbook must be in the application folder, otherwise nothing is opened and the run
        ' ends here.
        If Not IO.File.Exists(AppPath() & "\PrizeWinner.xlsm") Then
            MsgBox("ファイルが見つかりません", vbCritical)
            MessageBox.Show("ファイルが見つかりません", SoftText, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        frmMain.ToolStripStatusLabel4.Text = ""

        Pb = frmMain.ToolStripProgressBar1
        Pb.Value = 0

        StatusBarText("エクセル準備中")

        GetExcel(AppPath, "PrizeWinner.xlsm", 9)

        ' Excelのバージョンチェック
        If xlApp.Application.Version < 12 Or Not xls_Check("ｽｹｼﾞｭｰﾙ") Then
            Call Err_Check()
            Exit Sub
        End If

        ' Keeps the per-cell writes in the loop from redrawing the screen and recalculating the
        ' workbook.
        xlApp.Application.ScreenUpdating = False
        xlApp.Application.Calculation = Excel.XlCalculation.xlCalculationManual


        '-------------------------------------------------------------------------------
        Sch = New vSch
        Call Sch.Jv_Open(Yomi)
        ' The maximum equals the record count, so Pb.Value = i fills the bar exactly at the last
        ' record.
        Pb.Maximum = Sch.Count

        ' The sheet is rewritten only when the source exists, but the workbook is saved either
        ' way.
        If Sch.FileExists = True Then
            Call Sheet_SCH(Sch.Count)
        End If

        Call Sch.Jv_Close()
        Sch = Nothing

        xlApp.ActiveWorkbook.Save()
        Err_Check()

        '-------------------------------------------------------------------------------
        frmMain.Text = SoftText & SoftVersion

        ' 時間計測終了
        '完了と計測した時間を表示
        Dim Time As TimeSpan = Now().Subtract(stTime)

        ' Uses only the minute and second components, so a run of 1 h 2 min 5 s shows "2分 5秒".
        StatusBarText(Time.Minutes & "分 " & Time.Seconds & "秒")

        Call GC.Collect()

    End Sub
    '----------------------------------------------------------------------------
    Private Sub Sheet_SCH(ByVal Count As Integer)

        StatusBarText("シート準備中。。。")

        Dim i As Integer
        Dim j As Integer

        ' Header captions with index 0 unused, so C(i) lands in column i.
        Dim C(13) As String
        C(0) = ""
        C(1) = "開催日"
        C(2) = "曜日"
        C(3) = "馬場"
        C(4) = "回次"
        C(5) = "日次"
        C(6) = "条件"
        C(7) = "回"
        C(8) = "重賞"
        C(9) = "本題"
        C(10) = "トラック"
        C(11) = "距離"
        C(12) = "負担"
        C(13) = "記号"

        ' Column widths as strings, applied to ColumnWidth alongside each caption.
        Dim W(13) As String
        W(0) = ""
        W(1) = "012"
        W(2) = "004"
        W(3) = "006"
        W(4) = "004"
        W(5) = "004"
        W(6) = "012"
        W(7) = "004"
        W(8) = "004"
        W(9) = "015"
        W(10) = "005"
        W(11) = "005"
        W(12) = "008"
        W(13) = "015"
        i = 0
        j = 0

        With xlApp.ActiveWorkbook.Sheets("ｽｹｼﾞｭｰﾙ")

            .Select()

            ' Clearing first means a shorter schedule leaves no stale rows from an earlier run.
            .Cells.Clear()
            .Range("A:E,G:H,J:L").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Range("A1:L1").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

            For i = 1 To 13
                .Cells(1, i).Value = C(i)
                .Cells(1, i).ColumnWidth = W(i)
            Next

            StatusBarText("スケジュール読込中。。。")


            ' Record i goes to row 1 + i, below the header; record 1 lands in row 2.
            For i = 1 To Count
                'キャンセル検知
                Call DoEvents()

                Sch.Jv_READ(i)
                Pb.Value = i

                If Sch.Hondai(1) <> "" Then
                    StatusBarText(Sch.Hondai(1) & i & " / " & Count)
                End If

                .Cells(1 + i, 1).Value = Sch.JvDate         '開催日
                .Cells(1 + i, 2).Value = Sch.Youbi          '曜日
                .Cells(1 + i, 3).Value = Sch.Baba           '馬場
                .Cells(1 + i, 4).Value = Sch.Kaiji          '回次
                .Cells(1 + i, 5).Value = Sch.Nichi          '日次

                ' An empty Hondai(1) marks a day without a graded race: column F gets "平場" and
                ' columns G to M stay empty.
                If Sch.Hondai(1) = "" Then
                    .Cells(1 + i, 6).Value = "平場"
                Else
                    .Cells(1 + i, 6).Value = Sch.Sara(1)        '条件
                    .Cells(1 + i, 7).Value = Sch.Kai(1)         '回
                    .Cells(1 + i, 8).Value = Sch.Grade(1)       '重賞
                    .Cells(1 + i, 9).Value = Sch.Hondai(1)      '本題
                    .Cells(1 + i, 10).Value = Sch.Track(1)      'トラック
                    .Cells(1 + i, 11).Value = Sch.Kyori(1)      '距離
                    .Cells(1 + i, 12).Value = Sch.Juryo(1)      '負担
                    .Cells(1 + i, 13).Value = Sch.Kigo(1)       '記号
                End If

            Next
        End With


    End Sub

End Module
