' Builds race prediction workbooks from the races checked in the main form's second list. For each
' one it fills a worksheet with race details, the course record, one row per runner and a block of
' betting combinations. Excel_Yosou opens the four data readers over one folder and walks the
' list, opening a workbook whenever the folder-plus-first-column key changes. It positions the
' race and record readers, then passes a range of runner record numbers to Sheet_Den. Sheet_Den
' reads those records, ranks horses by earnings per relevant start per year of age, and writes the
' top picks as combinations. The readers are module fields that both methods use, valid only
' between their creation and release in Excel_Yosou.
Imports Microsoft.Office.Interop

Module シート予想
    ''' <summary>
    ''' These four reader fields are shared by both methods; Excel_Yosou replaces them with fresh
    ''' objects before opening files and sets them to Nothing at the end, so Sheet_Den only works
    ''' while Excel_Yosou is running.
    ''' </summary>
    Dim Sei As vSei = New vSei
    Dim Uma As vUma = New vUma
    Dim Rec As vRec = New vRec
    Dim Den As vDen = New vDen

    ''' <summary>
    ''' The value must lie between the bar's Minimum and Maximum; Excel_Yosou sets Maximum from
    ''' column 9 of the last list row, and Sheet_Den passes runner record numbers.
    ''' </summary>
    Private Sub ProgressBar(ByVal ReadCount As Integer)
        frmMain.ToolStripProgressBar1.Value = ReadCount
    End Sub
    Private Sub StatusBarText(ByVal Text As String)
        ' Four leading spaces indent every status message.
        frmMain.ToolStripStatusLabel3.Text = Space(4) & Text
    End Sub

    ''/// 予想表作成 ///''
    Sub Excel_Yosou()
        Dim xlsPath, BarTitle, DenFolder, DenPath As String
        Dim i, Start, Finish, Read_Point As Integer
        Dim TimeCount As DateTime
        Dim ts As TimeSpan
        Dim lvItems As ListView
        Dim ProgBar As ToolStripProgressBar

        ''/// 初期設定 ///''
        Start = 0                                               ' 開始レースポイント
        Finish = 0                                              ' 終了レースポイント
        Read_Point = 0                                          ' 読込レースポイント
        TimeCount = Now                                         ' 開始時間測定
        lvItems = frmMain.ListView2                             ' ユーザー選択リスト名称
        ProgBar = frmMain.ToolStripProgressBar1                 ' ユーザープログレスバー名称
        With lvItems.Items                                      ' リスト名称
            If .Count = 0 Then Exit Sub
            For i = 0 To .Count - 1
                If .Item(i).Checked = True Then                 ' ユーザー選択
                    ' Start is first used only as a total of the checked rows' column 4 values, so
                    ' that nothing is done when no row is checked or every checked count is zero;
                    ' it is reused later for another purpose.
                    Start += intVal(.Item(i).SubItems(4).Text)  ' 頭数加算
                End If
            Next i
            If Start = 0 Then Exit Sub

            ''/// データー検索 ///''
            BarTitle = ""                                       ' タイトルバー初期化
            ' The folder comes from row 0 even if that row is unchecked, so all four data files
            ' and the workbook folder are taken from the first row for the whole run.
            DenFolder = .Item(0).SubItems(7).Text               ' 経過フォルダーを抽出
            ' The first four characters of the folder name choose the subfolder under both base
            ' paths.
            xlsPath = オープン.xlsPath & Left(DenFolder, 4) & "\"        ' エクセルファイルパス設定
            DenPath = オープン.DenPath & "Den\" & Left(DenFolder, 4) & "\" & DenFolder   ' データーファイルパス設定

            Sei = New vSei : Uma = New vUma : Den = New vDen : Rec = New vRec
            Den.Jv_Open(DenPath & "RA.txt")                     ' レースデーターオープン
            Sei.Jv_Open(DenPath & "SE.txt")                     ' 出走馬データオープン
            Uma.Jv_Open(DenPath & "UM.jra")                     ' 生産者マスターオープン
            Rec.Jv_Open(DenPath & "RC.txt")                     ' レコードオープン

            ' From here Finish is the last list index rather than a race point.
            Finish = .Count - 1                                 ' オープンファイル数
            DenFolder = ""                                      ' 経過フォルダー初期化
            ProgBar.Value = 0
            ' Column 9 of the last row is taken as the highest record number, which lets Sheet_Den
            ' report record numbers directly as progress.
            ProgBar.Maximum = intVal(.Item(Finish).SubItems(9).Text)  ' 通し番号最大値
            Dim Sheets As Integer = 0                           ' シート番号初期化
            ' SheetName is filled from index 1 with ReDim Preserve, so index 0 stays empty and the
            ' save loop starts at 1.
            Dim SheetName() As String = Nothing                 ' エクセルシート名初期化

            For i = 0 To Finish                                 ' データーから出力
                DoEvents()
                If .Item(i).Checked = True Then                 ' ユーザー選択
                    ' A new workbook is opened only when column 7 plus the row text differs from
                    ' the previous checked row. Consecutive rows with the same key share one
                    ' workbook, and a key seen again after a different one is opened and listed a
                    ' second time.
                    If (DenFolder <> .Item(i).SubItems(7).Text & .Item(i).Text) Then
                        DenFolder = .Item(i).SubItems(7).Text & .Item(i).Text       ' 経過フォルダー再設定
                        StatusBarText("エクセル捕捉。。。")
                        Sheets += 1                             ' シート番号カウントアップ
                        ReDim Preserve SheetName(Sheets)        ' シート数を変動変更
                        SheetName(Sheets) = DenFolder & "PW.xlsx"   ' エクセル名変更
                        Call GetExcel(xlsPath, DenFolder & "PW.xlsx", 0)    ' エクセルオープン
                        ' Below version 12 the loop stops before any sheet is written, but the
                        ' restore and save steps after the loop still run.
                        If xlApp.Application.Version < 12 Then Exit For         ' エクセルバージョン確認
                        ' Screen updating and automatic calculation stay off across all workbooks
                        ' until they are restored after saving.
                        xlApp.Application.ScreenUpdating = False                ' 更新停止発令
                        xlApp.Application.Calculation = Excel.XlCalculation.xlCalculationManual     ' 自動計算停止
                    End If
                    ' If no process named Excel is running, the row is only unchecked and no sheet
                    ' is written.
                    If (Process.GetProcessesByName("Excel").Length > 0) Then    ' プロセスを検索
                        ' Column 8 is stored in Finish and column 9 in Start, but Sheet_Den's
                        ' parameters are Start then Finish. As a result, the runner records read
                        ' run from the column 8 value up to the column 9 value.
                        Finish = intVal(.Item(i).SubItems(8).Text)              ' 最初の順位
                        Start = intVal(.Item(i).SubItems(9).Text)               ' 最後の順位
                        frmMain.Text = .Item(i).Text & " " & .Item(i).SubItems(1).Text & " " & Trim(.Item(i).SubItems(3).Text & " " & .Item(i).SubItems(2).Text)
                        ' List rows are zero-based and race records one-based, so list row i reads
                        ' race record i+1. The race must be read before the record lookup, because
                        ' RecKEY comes from it.
                        Den.Jv_READ(i + 1)                      ' データー読込
                        Rec.Jv_READ(Den.RecKEY)                 ' レコード検索
                        Dim Tousu As Integer
                        Tousu = intVal(Den.Tosu)                ' 頭数
                        Read_Point = intVal(.Item(i).SubItems(1).Text)      ' レース番号
                        ' The race number also selects the worksheet by position, so race 3 is
                        ' written to the third sheet of the active workbook.
                        Sheet_Den(Read_Point, Finish, Start)    ' シート出力開始
                    End If
                    ' Unchecking each processed row means a second run skips races already
                    ' written.
                    .Item(i).Checked = False                    ' ユーザー選択解除
                End If
                ' The bar advances on every row, checked or not, using the row's last record
                ' number.
                ProgBar.Value = intVal(.Item(i).SubItems(9).Text)   ' プログレスバー
            Next i

            ''/// エクセル診断 ///''
            For i = 1 To SheetName.Length - 1
                DenFolder = SheetName(i)                        ' シート名
                xlApp.Workbooks(DenFolder).Save()               ' シート保存
            Next

            ' These steps undo the settings turned off when each workbook was opened.
            xlApp.Application.ScreenUpdating = True                                     ' 更新再開発令
            xlApp.Application.Visible = True                                            ' 作業順位表示
            xlApp.Application.Calculation = Excel.XlCalculation.xlCalculationAutomatic  ' 自動計算再会

            ''/// データーを閉じる ///''
            Sei.Jv_Close() : Uma.Jv_Close() : Den.Jv_Close() : Rec.Jv_Close()
            ' Releasing the readers ends the window in which Sheet_Den can be called.
            Den = Nothing : Sei = Nothing : Uma = Nothing : Rec = Nothing
            Call Err_Check()
        End With
        frmMain.Text = SoftText & SoftVersion                   ' タイトル
        ts = Now.Subtract(TimeCount)                            ' 終了時間測定

        ' Only the Minutes and Seconds parts are shown, so any whole hours of elapsed time are
        ' dropped.
        StatusBarText(ts.Minutes & "分 " & ts.Seconds & "秒")   ' 経過時分表示
        GC.Collect()                                            ' メモリー再利用
    End Sub

    ''/// エクセルシート作成 ///''
    Private Sub Sheet_Den(ByVal RaceNo As Integer, ByVal Start As Integer, ByVal Finish As Integer)
        Dim i, h, k, l, n, Ch As Integer
        Dim HeadDen, HeadWide, Win5Count As Integer
        ' Tousu comes from the race record, so Den must already be positioned on this race.
        Dim Tousu As Integer = intVal(Den.Tosu), Flag As Boolean
        Dim InfoTrack As String
        Dim Upper As String
        Dim WakStart() As Integer
        Dim Win5Read(,) As Double
        Dim Win5Info(,) As String
        Dim PrizeN, PrizeK As Double
        Dim BlackheadNo As String
        ' Index 0 of Heading and Wd is blank and skipped; entries 1 to 18 fill row 6 from column A
        ' to R. Trim also strips the full-width padding, and Val turns a width such as "018" into
        ' 18.
        Dim Heading() As String = {"", "枠　　", "馬　　", "馬名　", "人気", "単勝", "脚質　", "数歴", "Prize ", "Winner", "騎手　", "斤量　", "B 　　", "見習　", "性年　", "毛色　", "調教師", "着順", "入線"}
        Dim Wd() As String = {"", "004", "004", "018", "004", "006", "005", "004", "004", "008", "009", "004", "004", "004", "005", "005", "009", "004", "004"}
        Dim xlSheet As Excel.Worksheet

        ''/// Worksheet 設定 ///''
        StatusBarText("レースシート。。。")                     ' ステータスバー表示
        BlackheadNo = Den.LuckeyNumber                          ' 黒点標

        xlSheet = xlApp.ActiveWorkbook.Sheets(RaceNo)           ' エクセルシート指定
        xlSheet.Select()                                        ' シート選択
        ' Clearing the whole sheet first lets a race be rewritten without leftovers from a longer
        ' field.
        xlSheet.Cells.Clear()                                   ' セル削除
        xlSheet.Cells.Interior.ColorIndex = 2                   ' 背景白
        xlSheet.Rows("6:6").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter     ' 見出し横中央線
        For i = 1 To Heading.Length - 1                         ' ヘッダーセルサイズ
            DoEvents()
            xlSheet.Cells(6, i).Value = Heading(i).Trim         ' ヘッダー設定
            xlSheet.Cells(6, i).ColumnWidth = Val(Wd(i))        ' セル幅設定
        Next i

        ''/// Sheet 出力 ///''
        With xlSheet
            .Range("C1:D1").MergeCells = True                       ' C〜D行マージ
            .Range("C1").NumberFormatLocal = "yy年mm月dd日"         ' 日付書式設定
            .Range("A1").Value = Den.Baba                           ' 場名
            .Range("B1").Value = Den.Race                           ' レース番号
            .Range("C1").Value = Den.JvDate                         ' 開催年月日
            .Range("A2").Value = Den.Kaiji & "回"                   ' 開催回数
            .Range("B2").Value = Den.Nichi & "日"                   ' 開催日数
            .Range("A3").Value = "発走"                             ' 発走見出し
            .Range("B3").Value = Den.HassoTime                      ' 発走時刻
            .Range("C2").Value = Den.Sara.Trim                      ' レース種別
            .Range("C3").Value = Trim(Den.Hondai)                   ' 本題
            .Range("C4").Value = Trim(Den.Fukudai)                  ' 副題
            .Range("D2").Value = Trim(Den.Kigo)                     ' 記号
            .Range("G1").Value = "条件"                             ' エリアの条件表記
            .Range("G2").Value = "距離"                             ' エリアの距離表記
            .Range("G3").Value = "馬場"                             ' エリアの馬場表記
            .Range("G4").Value = "廻り"                             ' エリアの廻り表記
            .Range("H1").Value = Den.ClassRA                        ' クラス名称
            .Range("H2").Value = Den.Kyori                          ' 距離
            .Range("H3").Value = Den.TrackRyaku                     ' 競馬場名（略名）
            .Range("H4").Value = Den.TrackRL                        ' 回廻表記
            .Range("I1").Value = Den.Juryo                          ' フリガンクラス表示
            .Range("I2").Value = Trim(Den.Course)                   ' コース
            .Range("G5").Value = BlackheadNo
            If Trim(Den.Course) <> "" Then .Range("J2").Value = "ｺｰｽ"
            .Range("I3").Value = Trim(Den.JotaiSiba & Den.JotaiDirt)                ' 馬場状態（芝・ダート）
            .Range("I4").Value = Den.Tenki                          ' 天気
            .Range("J1").Value = Den.Tosu & " 頭"                   ' 頭数表示
            For i = 1 To 5
                ' StrConv turns 1 into the full-width digit, giving labels such as "１着" for places
                ' 1 to 5, with the matching prize beside each in column P.
                .Range("O" & i).Value = StrConv(i.ToString, VbStrConv.Wide) & "着"  ' 順位表示
                .Range("P" & i).Value = Den.Honsyokin(i)            ' 本賞金
            Next

            .Range("A1:B5,C1:C2,H1:I5,K1,G5").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter                       ' 横中央線
            .Range("A6:AD6").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter                        ' 横中央線
            With .Range("O1:O5")
                .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter                    ' 横中央線
                .Font.Size = 10
            End With
            .Range("P1:P5").NumberFormatLocal = "#,##0"
            ' The font goes white as far as column S, but the coloured fill stops at R.
            .Range(.Range("A6"), .Range("S6")).Font.ColorIndex = 2                      ' フォントカラー白
            .Range(.Range("A6"), .Range("R6")).Interior.ColorIndex = 39                 ' 見出し背景

            ''/// タイム出力 ///''
            If Rec.FileExists = True Then                                               ' オープンファイルの有無判別
                .Range("L1:N1").MergeCells = True                                       ' L列〜N列をマージする
                .Range("L2:N2").MergeCells = True
                .Range("L3:N3").MergeCells = True
                .Range("L4:N4").MergeCells = True
                .Range("L5:N5").MergeCells = True
                .Range("L1:N5").HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter     ' 頭部横中央
                StatusBarText("レコード読込中。。。")                                   ' ステータスバー表示
                ' The course key joins track number, distance and track code; the record only
                ' matches when its key with the special number is equal.
                InfoTrack = Den.BabaNo & Den.Kyori & Den.TrackCD
                If InfoTrack & Den.TokuNum = Rec.BabaNo & Rec.Kyori & Rec.TrackCD & Rec.TokuNum Then
                    .Range("L1").Value = Rec.JvDate
                    .Range("L2").Value = Rec.RecKubun
                    .Range("L3").Value = Rec.Time
                    .Range("L4").Value = Rec.Kisi(1)
                    .Range("L5").Value = Rec.Futan(1)
                End If
                ' The course record (special number 0000) of the same BabaNo, Kyori and TrackCD
                ' fills L1:L5 as well.
                If InfoTrack & "0000" = Rec.BabaNo & Rec.Kyori & Rec.TrackCD & Rec.TokuNum Then
                    .Range("Q1").NumberFormatLocal = "yy/mm/dd"
                    .Range("L1").Value = Rec.JvDate
                    .Range("L2").Value = Rec.RecKubun
                    .Range("L3").Value = Rec.Time
                    .Range("L4").Value = Rec.Kisi(1)
                    .Range("L5").Value = Rec.Futan(1)
                End If
            End If

            ''/// Sheet 出力 ///''
            ReDim WakStart(18)                                                          ' BoxArray
            Ch = 0 : Win5Count = 1 : h = 0 : l = 0 : k = 0 : i = 0
            Erase Win5Read, Win5Info
            ' Rows 0 to Tousu and columns 0 to 3 are allocated, and the horse number is the row
            ' index, so a horse number above Tousu falls outside the arrays.
            ReDim Win5Read(Tousu, 3), Win5Info(Tousu, 3)
            For n = Start To Finish
                DoEvents()
                Sei.Jv_READ(n)
                ' Records whose horse number is not positive are skipped. Each horse is written at
                ' row number + 6, so horse 1 sits on row 7 under the header row 6.
                i = intVal(Sei.Uma)
                If i > 0 Then
                    Call ProgressBar(n)
                    StatusBarText(i.ToString(" 00 /") & Tousu.ToString(" 00 ") & Sei.Bamei)  ' ステータスバー表示
                    ' A frame change is detected by comparing with the last frame seen, so runners
                    ' must arrive grouped by frame for WakStart to hold one start per frame.
                    If Ch <> Val(Sei.Wak) Then
                        k += 1
                        Ch = intVal(Sei.Wak)
                        WakStart(k) = i
                    End If
                    .Range("A" & i + 6).Interior.ColorIndex = Sheet_Color(intVal(Sei.Wak)) ' セル背景色
                    .Range("A" & i + 6).Font.ColorIndex = Sheet_Font(intVal(Sei.Wak))
                    .Range("A" & i + 6).Value = Sei.Wak
                    .Range("B" & i + 6).Value = Sei.Uma
                    .Range("C" & i + 6).Value = Sei.Bamei
                    .Range("J" & i + 6).Value = Sei.Kisi
                    .Range("K" & i + 6).Value = Sei.Futan
                    .Range("L" & i + 6).Value = Sei.Blinker
                    .Range("M" & i + 6).Value = Sei.Minarai
                    .Range("N" & i + 6).Value = Sei.Sex & Sei.Age
                    .Range("O" & i + 6).Value = Sei.Keiro
                    .Range("P" & i + 6).Value = Sei.Chok
                    If Den.DataKubun = "7" Then                                             ' データー区分が7のとき
                        ' For a scratched horse the weight cell is overwritten with the cancel
                        ' mark. Popularity, odds and finishing places are written only when the
                        ' data category is 7 and the horse is not scratched.
                        If Sei.Batai = "000" Then                                           ' 取り消し
                            .Range("K" & i + 6).Value = "  ﾄﾘｹｼ"                            ' 取り消しの意味
                        Else
                            .Range("D" & i + 6).Value = Sei.Ninki                           ' 人気正式表示
                            .Range("E" & i + 6).Value = Sei.Odds                            ' 単勝オッズ
                            .Range("Q" & i + 6).Value = Sei.ChakuKakutei                    ' 着順
                            .Range("R" & i + 6).Value = Sei.ChakuNyusen                     ' 入線順位
                        End If
                    End If
                    ' The breeder master is read at the same index n as the runner, and values are
                    ' filled only when the pedigree numbers agree. Otherwise the horse's Win5Read
                    ' row stays 0 and it is left unranked.
                    Uma.Jv_READ(n)                                                          ' 生産者マスターデーター読込
                    If Sei.KettoNo = Uma.KettoNo() Then                                     ' 血統登録番号が一致するとき
                        If Den.TrackRyaku = "障" Then                                       ' 障害レースの場合
                            ' For a jump race the value is jump earnings divided by jump starts
                            ' divided by age. For example, earnings of 3000 with 10 starts in all,
                            ' 4 of them flat, at age 5 give 3000 / 6 / 5 = 100.
                            Win5Read(i, 2) = intVal(Uma.RuikeiSyutokuSyogai) / (Uma.Total_ALL - Uma.Total_Heichi) / Val(Sei.Age)
                            Win5Read(i, 1) = i
                        Else
                            Win5Read(i, 2) = intVal(Uma.RuikeiSyutokuHeichi) / (Uma.Total_ALL - Uma.Total_Jump) / Val(Sei.Age)
                            Win5Read(i, 1) = i
                        End If
                        .Range("F" & i + 6).Value = Uma.KyakusituText
                        .Range("G" & i + 6).Value = Uma.LuckeyNumber
                        ' A horse whose number matches the race's number shown in G5 is
                        ' highlighted.
                        If BlackheadNo = Uma.LuckeyNumber Then                           ' 黒点まーく
                            .Range("G" & i + 6).Interior.ColorIndex = 36
                        End If
                    End If
                End If
            Next n
            ' SelectCell is set before each BorderIn/BorderOut pair, which then draw the grid and
            ' outline for that range with the given number.
            SelectCell = .Range("A6:R6")                                                ' 塗りつぶし範囲
            Call BorderIn(1)                                                            ' 格子
            Call BorderOut(1)                                                           ' 枠
            Upper = Wak_Line(Tousu)                                                     ' 枠毎に罫線色を分ける
            .Range("A7:B" & Tousu + 6).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Range("D7:D" & Tousu + 6).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Range("F7:H" & Tousu + 6).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            .Range("J7:R" & Tousu + 6).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            ' At most eight frames get their own borders.
            If Tousu > 8 Then k = 8 Else k = Tousu
            For n = 1 To k                                                             ' 脚質別の格子置き換え
                ' Each character of Upper is read as a digit giving the rows drawn for frame n.
                ' For example, a digit of 2 for a frame starting at horse 7 selects A13:R14, and
                ' the same digit is passed to the border calls.
                i = intVal(Mid(Upper, n, 1))
                SelectCell = xlSheet.Range(.Cells(WakStart(n) + 6, 1), .Range("R" & WakStart(n) + i + 5))
                Call BorderIn(i)
                Call BorderOut(i)
            Next n

            Flag = False
            For n = 1 To Tousu
                i = 1
                ' A horse's rank is 1 plus the number of other horses with a larger positive
                ' value, so equal values share a rank. With values 100, 250 and 0, horse 1 ranks
                ' 02, horse 2 ranks 01 and horse 3 is unranked.
                PrizeN = Win5Read(n, 2)
                If Win5Read(n, 2) > 0 Then
                    For k = 1 To Tousu
                        PrizeK = Win5Read(k, 2)
                        If PrizeN < PrizeK And PrizeK > 0 And n <> k Then
                            i += 1
                        End If
                    Next k
                End If

                ' A horse without a value (0, or no starts: 0 / 0) gets the runner count as rank,
                ' unpadded, and no horse number in column 3.
                If Not (PrizeN > 0) Then
                    Win5Info(n, 1) = Tousu.ToString
                Else
                    ' Flag records that at least one horse has a positive value, which is the only
                    ' case in which the combinations are written.
                    Flag = True
                    Win5Info(n, 3) = n.ToString("00")
                    Win5Info(n, 1) = i.ToString("00")
                End If
                ' With the "#,###" format a value of 0 gives an empty string.
                Win5Info(n, 2) = PrizeN.ToString("#,###")

                ' Only ranked horses get a rank and value in columns H and I; the others keep
                ' these cells blank.
                If Win5Read(n, 2) > 0 Then
                    .Range("H" & n + 6).Value = Win5Info(n, 1)
                    .Range("I" & n + 6).Value = Win5Info(n, 2)
                End If
            Next n
            If Flag = True Then
                Dim SortSyoki As Sort = New Sort
                ' The loops below take rows 1 to 5 of Win5Info after this call as the picks, or
                ' as many rows as there are runners.
                SortSyoki.Sort_Min(Win5Info, Tousu, 1, 3) : SortSyoki = Nothing
                ' The combination block starts two rows below the last runner row (Tousu + 6). The
                ' exacta and trifecta counters both start on the label row and advance separately.
                HeadWide = 8 + Tousu
                HeadDen = HeadWide
                .Range("A" & HeadDen).Value = Den.Baba
                .Range("B" & HeadDen).Value = Den.RaceNo & "R"
                .Range("C" & HeadDen).Value = "３連単"
                .Range("D" & HeadDen).Value = "馬単"
                .Range("F" & HeadDen).Value = "３連複"
                .Range("I" & HeadDen).Value = "馬連"
                .Range("J" & HeadDen).Value = "ワイド"
                ' With at least five runners this gives 9 ordered pairs in column D (first pick 1
                ' to 3, second 1 to 4) and 27 ordered triples in column C (third 1 to 5, all three
                ' different).
                For n = 1 To Math.Min(3, Tousu)                                            ' 今回は単複ボックス
                    For k = 1 To Math.Min(4, Tousu)
                        If n <> k Then
                            HeadWide += 1
                            .Range("D" & HeadWide).Value = "  " & Win5Info(n, 3) & "-" & Win5Info(k, 3)
                        End If
                        For l = 1 To Math.Min(5, Tousu)
                            If n <> k And n <> l And k <> l Then                   ' 着順指定
                                HeadDen += 1
                                .Range("C" & HeadDen).Value = "  " & Win5Info(n, 3) & "-" & Win5Info(k, 3) & "-" & Win5Info(l, 3)
                            End If
                        Next l
                    Next k
                Next n
                ' ワイド・馬連
                HeadDen = 8 + Tousu : HeadWide = HeadDen
                ' Pairs with n below k give 6 rows in column I, and the same pairs under ワイド in
                ' column J. Triples in rising order give the 10 sets of three among picks 1 to 5 in
                ' column F.
                For n = 1 To Math.Min(3, Tousu)                                            ' 今回は９ワイド
                    For k = 1 To Math.Min(4, Tousu)
                        If n < k Then
                            HeadWide += 1
                            .Range("I" & HeadWide).Value = "  " & Win5Info(n, 3) & "-" & Win5Info(k, 3)
                            .Range("J" & HeadWide).Value = "  " & Win5Info(n, 3) & "-" & Win5Info(k, 3)
                        End If
                        For l = 1 To Math.Min(5, Tousu)
                            If n < k And n < l And k < l Then                   ' 着順指定
                                HeadDen += 1
                                .Range("F" & HeadDen).Value = "  " & Win5Info(n, 3) & "-" & Win5Info(k, 3) & "-" & Win5Info(l, 3)
                            End If
                        Next l
                    Next k
                Next n
            End If
            ' Dropping the reference to the worksheet object before leaving lets the runtime
            ' release it.
            xlSheet = Nothing
        End With
    End Sub
End Module
