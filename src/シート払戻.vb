' Exports payout data for the races checked in frmMain.ListView2 into the 払戻 sheet of
' PrizeWinner.xlsm. Excel_PAY checks the workbook and the selection, opens Excel through GetExcel
' and opens a vPay reader on an HR.txt file. It then calls Sheet_PAY_Label once to rebuild the
' header row and calls Sheet_PAY once for each checked race. The module-level Pay object is shared
' by all three, so it must be opened before Sheet_PAY_Label, which calls Pay.Tosu, and advanced
' with Jv_READ before each Sheet_PAY call.
Option Explicit On

Imports System.Reflection

Module シート払戻

    ''' <summary>
    ''' Set only between Jv_Open and Jv_Close in Excel_PAY; Sheet_PAY_Label and Sheet_PAY read it
    ''' without opening it themselves.
    ''' </summary>
    Dim Pay As vPay

    Private Sub ProgressBar(ByVal ReadCount As Integer)
        frmMain.ToolStripProgressBar1.Value = ReadCount
    End Sub
    ''' <summary>
    ''' Adds four leading spaces to the message, so StatusBarText("") leaves the label holding only
    ''' that padding.
    ''' </summary>
    Private Sub StatusBarText(ByVal Text As String)
        frmMain.ToolStripStatusLabel3.Text = Space(4) & Text
    End Sub

    ''' <summary>
    ''' Returns without a message when the list is empty or when the checked rows' column 4 values
    ''' sum to zero; only a missing workbook is reported to the user.
    ''' </summary>
    Public Sub Excel_PAY()
        Dim SLine As Integer
        Dim Str As String, S As String, M As String
        Dim R As TimeSpan
        Dim stTime As Date
        StatusBarText("")
        stTime = Now
        If System.IO.File.Exists(AppPath() & "\PrizeWinner.xlsm") = False Then
            MsgBox("ファイルが見つかりません", MsgBoxStyle.Critical)
            MessageBox.Show("ファイルが見つかりません", SoftText, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        SLine = 0
        Dim MustPayHaito As Integer = 0
        With frmMain.ListView2.Items
            If .Count = 0 Then
                Exit Sub
            End If
            For SLine = 0 To .Count - 1
                ' Column 4 is parsed with intVal and summed only over checked rows, so a selection
                ' whose values are all zero counts as nothing to do.
                If .Item(SLine).Checked = True Then
                    MustPayHaito += intVal(.Item(SLine).SubItems(4).Text)
                End If
            Next
            If MustPayHaito = 0 Then
                Exit Sub
            End If
        End With
        Dim ProgressBar As ToolStripProgressBar = frmMain.ToolStripProgressBar1
        ProgressBar.Value = 0
        StatusBarText("エクセル準備中")
        GetExcel(AppPath(), "PrizeWinner.xlsm", 9)
        ' VB's Or does not short-circuit, so xls_Check("払戻") runs even when the version number is
        ' below 12.
        If xlApp.Application.Version < 12 Or xls_Check("払戻") = False Then
            Err_Check()
            Exit Sub
        End If
        ' Turning off repainting and recalculation keeps Excel from redrawing and recalculating
        ' after every single cell write in the loop below.
        xlApp.Application.ScreenUpdating = False
        xlApp.Application.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual
        With frmMain.ListView2.Items
            ' The path comes from the first list row even if that row is unchecked. For example, a
            ' value "ABCDxyz" gives DenPath & "Den\ABCD\ABCDxyzHR.txt".
            S = .Item(0).SubItems(7).Text
            M = xlsPath & Left(S, 4) & "\"
            Str = DenPath & "Den\" & Left(S, 4) & "\" & S
            Pay = New vPay
            Pay.Jv_Open(Str & "HR.txt")
            ProgressBar.Value = 0
            ProgressBar.Maximum = .Count
            Call Sheet_PAY_Label()
            For SLine = 0 To .Count - 1
                If .Item(SLine).Checked = True Then
                    ' The record number and the sheet row are both taken from the list position,
                    ' so skipped rows leave blank sheet rows in place.
                    Pay.Jv_READ(SLine + 1)
                    S = .Item(SLine).Text & " " & .Item(SLine).SubItems(6).Text & "R " & .Item(SLine).SubItems(1).Text
                    frmMain.Text = S
                    StatusBarText(S)
                    Call Sheet_PAY(SLine + 1)
                End If
                ProgressBar.Value = SLine + 1
            Next
        End With
        Pay.Jv_Close()
        Pay = Nothing
        xlApp.ActiveWorkbook.Save()
        Call Err_Check()
        frmMain.Text = SoftText & SoftVersion
        ' Only the Minutes and Seconds parts of the elapsed span are shown.
        R = Now.Subtract(stTime)
        StatusBarText(R.Minutes & "分 " & R.Seconds & "秒")
        ' Forces a collection after the Pay and worksheet references have been set to Nothing.
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Clears the 払戻 sheet and rebuilds row 1. Every column first gets width 4, then columns 1 to
    ''' 148 get the labels from h and the widths from w. Pay columns get the #,##0 format and the
    ''' other columns are centred.
    ''' </summary>
    Private Sub Sheet_PAY_Label()
        Dim w() As String, Col As Integer
        Dim Ws As Microsoft.Office.Interop.Excel.Worksheet
        Dim Haito As Integer

        StatusBarText("払戻シート初期化中。。。")
        Haito = intVal(Pay.Tosu())
        ' Index 0 is an empty entry so that h(Col) matches Excel's 1-based column number; the last
        ' label, 返還, falls on column 148.
        Dim h() As String = {"", "開催日", "馬場", "発走", "回", "日", _
        "馬番", _
        "馬番", _
        "馬番", _
        "馬番", _
        "馬番", _
        "単勝", "人気", _
        "単勝", "人気", _
        "単勝", "人気", _
        "複勝", "人気", _
        "複勝", "人気", _
        "複勝", "人気", _
        "複勝", "人気", _
        "複勝", "人気", _
        "枠１", "枠２", "枠連", "人気", _
        "枠１", "枠２", "枠連", "人気", _
        "枠１", "枠２", "枠連", "人気", _
        "馬１", "馬２", "馬連", "人気", _
        "馬１", "馬２", "馬連", "人気", _
        "馬１", "馬２", "馬連", "人気", _
        "ワ１", "ワ２", "ワイド", "人気", _
        "ワ１", "ワ２", "ワイド", "人気", _
        "ワ１", "ワ２", "ワイド", "人気", _
        "ワ１", "ワ２", "ワイド", "人気", _
        "ワ１", "ワ２", "ワイド", "人気", _
        "ワ１", "ワ２", "ワイド", "人気", _
        "ワ１", "ワ２", "ワイド", "人気", _
        "単１", "単２", "馬単", "人気", _
        "単１", "単２", "馬単", "人気", _
        "単１", "単２", "馬単", "人気", _
        "単１", "単２", "馬単", "人気", _
        "単１", "単２", "馬単", "人気", _
        "単１", "単２", "馬単", "人気", _
        "複１", "複２", "複３", "３連複", "人気", _
        "複１", "複２", "複３", "３連複", "人気", _
        "複１", "複２", "複３", "３連複", "人気", _
        "単１", "単２", "単３", "３連単", "人気", _
        "単１", "単２", "単３", "３連単", "人気", _
        "単１", "単２", "単３", "３連単", "人気", _
        "単１", "単２", "単３", "３連単", "人気", _
        "単１", "単２", "単３", "３連単", "人気", _
        "単１", "単２", "単３", "３連単", "人気", _
        "返還"}
        ' The loop reads w with the same index as h, so both arrays must stay the same length (149
        ' entries). Widths are stored as text, for example "012" for the date column.
        w = {"", "012", "005", "004", "004", "004", _
        "004", _
        "004", _
        "004", _
        "004", _
        "004", _
        "006", "004", _
        "006", "004", _
        "006", "004", _
        "006", "004", _
        "006", "004", _
        "006", "004", _
        "006", "004", _
        "006", "004", _
        "004", "004", "006", "004", _
        "004", "004", "006", "004", _
        "004", "004", "006", "004", _
        "004", "004", "008", "004", _
        "004", "004", "008", "004", _
        "004", "004", "008", "004", _
        "004", "004", "006", "004", _
        "004", "004", "006", "004", _
        "004", "004", "006", "004", _
        "004", "004", "006", "004", _
        "004", "004", "006", "004", _
        "004", "004", "006", "004", _
        "004", "004", "006", "004", _
        "004", "004", "010", "004", _
        "004", "004", "010", "004", _
        "004", "004", "010", "004", _
        "004", "004", "010", "004", _
        "004", "004", "010", "004", _
        "004", "004", "010", "004", _
        "004", "004", "004", "010", "005", _
        "004", "004", "004", "010", "005", _
        "004", "004", "004", "010", "005", _
        "004", "004", "004", "010", "005", _
        "004", "004", "004", "010", "005", _
        "004", "004", "004", "010", "005", _
        "004", "004", "004", "010", "005", _
        "004", "004", "004", "010", "005", _
        "004", "004", "004", "010", "005", _
        "004"}
        Ws = xlApp.ActiveWorkbook.Sheets("払戻")
        Ws.Select()
        Ws.Cells.Clear()
        Ws.Columns.ColumnWidth = 4
        Ws.Rows("1:1", Missing.Value).HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
        For Col = 1 To h.Length - 1
            Ws.Cells(1, Col).Value = h(Col)
            Ws.Cells(1, Col).ColumnWidth = w(Col)
        Next
        '   列の位置
        Ws.Range("A:J,L:L,N:N,P:P,R:R,T:T,V:V,X:X,Z:AB,AD:AF,AH:AJ,AL:AN,AP:AR,AT:AV,AX:AZ,BB:BD,BF:BH,BJ:BL,BN:BP,BR:BT,BV:BX,BZ:CB,CD:CF,CH:CJ,CL:CN,CP:CR,CT:CV,CX:DA,DC:DF,DH:DK,DM:DP,DR:DU,DW:DZ,EB:EE,EG:EJ,EL:EO,EQ:ER").HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter
        ' 列の書式設定
        Ws.Range("K:K,M:M,O:O,Q:Q,S:S,U:U,W:W,Y:Y,AC:AC,AG:AG,AK:AK,AO:AO,AS:AS,AW:AW,BA:BA,BE:BE,BW:BW,BI:BI,BM:BM,BQ:BQ,BU:BU,BY:BY,CC:CC,CG:CG,CK:CK,CO:CO,CS:CS,CW:CW,DB:DB,DG:DG,DL:DL,DQ:DQ,DV:DV,EA:EA,EF:EF,EK:EK,EP:EP").NumberFormatLocal = "#,##0"
        Ws = Nothing
    End Sub

    ''' <summary>
    ''' Writes one race to row No + 1, so the first list item (No = 1) goes to row 2, just under the
    ''' header. A bet slot is written only when its first field is non-empty; the remaining slots
    ''' stay blank.
    ''' </summary>
    Private Sub Sheet_PAY(ByVal No As Integer)
        Dim i As Integer, C As Integer
        Dim Ws As Microsoft.Office.Interop.Excel.Worksheet
        Ws = xlApp.ActiveWorkbook.Sheets("払戻")
        DoEvents()
        Ws.Cells(1 + No, 1).Value = Pay.JvDate()
        Ws.Cells(1 + No, 2).Value = Pay.Baba
        Ws.Cells(1 + No, 3).Value = Pay.Race
        Ws.Cells(1 + No, 4).Value = Pay.Kaiji
        Ws.Cells(1 + No, 5).Value = Pay.Nichi
        ' Place horse numbers go to columns 6 to 10 under the 馬番 headers. Their payouts and
        ' popularity go in pairs at i*2+15: i = 1 gives 17 and 18, and i = 5 gives 25 and 26.
        For i = 1 To 5
            If Pay.Fuk(i) <> "" Then
                Ws.Cells(1 + No, i + 5).Value = Pay.Fuk(i)
                Ws.Cells(1 + No, i * 2 + 15).Value = Pay.FukPay(i)
                Ws.Cells(1 + No, i * 2 + 16).Value = Pay.FukNinki(i)
            End If
        Next
        For i = 1 To 3
            ' Only payout and popularity are written for win bets: i = 1 gives columns 11 and 12,
            ' and i = 3 gives 15 and 16.
            If Pay.Tan(i) <> "" Then
                Ws.Cells(1 + No, i * 2 + 9).Value = Pay.TanPay(i)
                Ws.Cells(1 + No, i * 2 + 10).Value = Pay.TanNinki(i)
            End If
            ' Each bracket slot takes four columns starting at i*4+23: i = 1 gives 27 to 30 and i
            ' = 3 gives 35 to 38. Quinella slots follow at i*4+35, which covers columns 39 to 50.
            If Pay.Wak1(i) <> "" Then
                Ws.Cells(1 + No, i * 4 + 23).Value = Pay.Wak1(i)
                Ws.Cells(1 + No, i * 4 + 24).Value = Pay.Wak2(i)
                Ws.Cells(1 + No, i * 4 + 25).Value = Pay.WakPay(i)
                Ws.Cells(1 + No, i * 4 + 26).Value = Pay.WakNinki(i)
            End If
            If Pay.Uma1(i) <> "" Then
                Ws.Cells(1 + No, i * 4 + 35).Value = Pay.Uma1(i)
                Ws.Cells(1 + No, i * 4 + 36).Value = Pay.Uma2(i)
                Ws.Cells(1 + No, i * 4 + 37).Value = Pay.UmaPay(i)
                Ws.Cells(1 + No, i * 4 + 38).Value = Pay.UmaNinki(i)
            End If
            ' Trio slots take five columns each starting at i*5+98: i = 1 gives 103 to 107 and i =
            ' 3 gives 113 to 117.
            If Pay.SanFuk1(i) <> "" Then
                Ws.Cells(1 + No, i * 5 + 98).Value = Pay.SanFuk1(i)
                Ws.Cells(1 + No, i * 5 + 99).Value = Pay.SanFuk2(i)
                Ws.Cells(1 + No, i * 5 + 100).Value = Pay.SanFuk3(i)
                Ws.Cells(1 + No, i * 5 + 101).Value = Pay.SanFukPay(i)
                Ws.Cells(1 + No, i * 5 + 102).Value = Pay.SanFukNinki(i)
            End If
        Next
        For i = 1 To 7
            ' Seven wide slots of four columns each: i = 1 starts at column 51 and i = 7 ends at
            ' column 78.
            If Pay.Wide1(i) <> "" Then
                Ws.Cells(1 + No, i * 4 + 47).Value = Pay.Wide1(i)
                Ws.Cells(1 + No, i * 4 + 48).Value = Pay.Wide2(i)
                Ws.Cells(1 + No, i * 4 + 49).Value = Pay.WidePay(i)
                Ws.Cells(1 + No, i * 4 + 50).Value = Pay.WideNinki(i)
            End If
        Next
        For i = 1 To 6
            ' Exacta slots cover columns 79 to 102 (i = 6 gives 99 to 102). Trifecta slots at
            ' i*5+113 cover 118 to 147.
            If Pay.UmaTan1(i) <> "" Then
                Ws.Cells(1 + No, i * 4 + 75).Value = Pay.UmaTan1(i)
                Ws.Cells(1 + No, i * 4 + 76).Value = Pay.UmaTan2(i)
                Ws.Cells(1 + No, i * 4 + 77).Value = Pay.UmaTanPay(i)
                Ws.Cells(1 + No, i * 4 + 78).Value = Pay.UmaTanNinki(i)

            End If
            If Pay.SanTan1(i) <> "" Then
                Ws.Cells(1 + No, i * 5 + 113).Value = Pay.SanTan1(i)
                Ws.Cells(1 + No, i * 5 + 114).Value = Pay.SanTan2(i)
                Ws.Cells(1 + No, i * 5 + 115).Value = Pay.SanTan3(i)
                Ws.Cells(1 + No, i * 5 + 116).Value = Pay.SanTanPay(i)
                Ws.Cells(1 + No, i * 5 + 117).Value = Pay.SanTanNinki(i)

            End If
        Next
        C = 0
        ' Refunded horses are packed into consecutive columns starting at 148. For example, if
        ' horses 3 and 7 are refunded, 3 goes to column 148 and 7 to column 149, and only column
        ' 148 has a header.
        For i = 1 To 18
            ' 返還馬( 1ﾟ確定  0ﾟ未確定 で格納）
            If Pay.HenkanUma(i) = "1" Then
                C += 1
                Ws.Cells(1 + No, C + 147).Value = i
            End If
        Next
        Ws = Nothing

    End Sub

End Module
