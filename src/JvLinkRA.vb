' Scans the RCOV folder for .jra files, loads the SE, RA and optional UM text dumps there into
' 1-based tables, and for each found name writes that card's matching SE, RA and UM rows into
' three .jra files in its Den subfolder. The card's own SE.txt supplies the keys and their order.
' Each key is matched against SE and UM by KettoNo, and each matched SE row pulls the RA rows that
' share its DateNo. Scans resume where the previous key stopped while keys rise, so the tables are
' relied on to be sorted ascending by those fields. On request, a second pass splits SE and RA
' into one file pair per KettoNo under Master\UM.
Option Strict Off
Option Explicit On
''' <summary>
''' Rebuilds per-card entry, race and horse files from the full SE, RA and UM dumps under RCOV. It
''' matches rows by key with a forward-only scan over each table.
''' </summary>
Public Class JvLinkRA
    ''' <summary>
    ''' One row of a loaded table. Data is the text to write out, and KettoNo and DateNo are match
    ''' keys cut from fixed positions.
    ''' </summary>
    Private Structure Sei_Info
        Dim Data As String
        Dim Count As Integer
        Dim Bamei As String
        Dim DateNo As String
        Dim KettoNo As String
    End Structure
    ''' <summary>
    ''' Cancel flag read by the loops after DoEvents lets UI events run. It is not cleared by
    ''' Jv_RACE_Uma, so a leftover True makes each checked loop exit at its first check until
    ''' StopJv(0) is called.
    ''' </summary>
    Private StopJvFile As Boolean = False
    ''' <summary>
    ''' 0 clears the flag and any other value sets it. For example, StopJv(2) returns True. The
    ''' result is always the flag's new state.
    ''' </summary>
    Public Function StopJv(ByVal Target As Integer) As Boolean
        Select Case Target
            Case 0
                StopJvFile = False
            Case Else
                StopJvFile = True
        End Select
        Return StopJvFile
    End Function
    ''' <summary>
    ''' UmaBetsu = True adds the per-KettoNo split into Master\UM after all card files are written.
    ''' </summary>
    Public Sub Jv_RACE_Uma(ByVal UmaBetsu As Boolean)
        Dim FileCount As Integer = 0
        Dim UmaFlag As Boolean = False
        Dim Path As String = オープン.DenPath + "RCOV\"
        Dim Filter As String = "*.jra"
        ' Names are stored from index 1 and element 0 stays unused, so FileCount is also the last
        ' index.
        Dim filesArray(0) As String
        For Each SearchedFile As String In System.IO.Directory.GetFiles(Path, Filter)
            Dim FileName As String = System.IO.Path.GetFileName(SearchedFile)

            If 受渡.LenB(FileName) >= 8 Then
                UmaFlag = True
                FileCount += 1
                ReDim Preserve filesArray(FileCount)
                ' Keeps the name before ".jra", and its first four characters later pick the Den
                ' subfolder. For example, ABCD1234.jra gives ABCD1234 and Den\ABCD\.
                filesArray(FileCount) = Microsoft.VisualBasic.Left(FileName, InStr(FileName, ".jra", CompareMethod.Text) - 1)
                Continue For
            End If
        Next
        ' With no qualifying .jra name, nothing is loaded or written, not even the UmaBetsu split.
        If UmaFlag = False Then
            Exit Sub
        End If

        ' SE holds the whole RCOV dump, while FileSE is rebuilt for each card from that card's own
        ' SE.txt.
        Dim SE() As Sei_Info
        Dim FileSE() As Sei_Info
        Dim Row As Integer
        Dim Data, InFile, OutFile As String

        Row = 0

        ReDim SE(0)
        If System.IO.File.Exists(オープン.DenPath + "\RCOV\SE.txt") And System.IO.File.Exists(オープン.DenPath + "\RCOV\RA.txt") Then
            frmMain.ToolStripStatusLabel3.Text = "SE.txt 読込中"
            frmMain.ToolStripStatusLabel4.Text = "データ変換中"
            Dim Sr As New IO.StreamReader(オープン.DenPath + "\RCOV\SE.txt", System.Text.Encoding.Default)
            Dim Str As String = ""
            Do Until Sr.EndOfStream = True
                Str = Sr.ReadLine
                ' Lines with a LenB under 553 are skipped. Longer ones are cut to their first 553
                ' units through MidB.
                If 受渡.LenB(Str) >= 553 Then
                    Row += 1
                    ReDim Preserve SE(Row)
                    ' Each table is 1-based and its row count lives only in element 1, not element
                    ' 0. A table with no row has no element 1, so the match loops run to UBound.
                    SE(1).Count = Row
                    SE(Row).Data = 受渡.MidB(Str, 1, 553)
                    SE(Row).KettoNo = 受渡.MidB(Str, 31, 10)
                    ' DateNo joins positions 12–21 and 26–27 into one 12-unit key. RA rows are
                    ' keyed the same way, so an SE row finds its RA rows by plain string equality.
                    SE(Row).DateNo = 受渡.MidB(Str, 12, 10) & 受渡.MidB(Str, 26, 2)
                End If

                受渡.DoEvents()
                If StopJvFile = True Then Exit Do
            Loop
            Sr.Close()
            frmMain.ToolStripStatusLabel3.Text = "RA.txt 読込中"
            Dim RA(0) As Sei_Info
            Sr = New IO.StreamReader(オープン.DenPath + "\RCOV\RA.txt", System.Text.Encoding.Default)
            Str = ""
            Row = 0
            Do Until Sr.EndOfStream = True
                Str = Sr.ReadLine
                If 受渡.LenB(Str) >= 1270 Then
                    Row += 1
                    ReDim Preserve RA(Row)
                    RA(1).Count = Row
                    RA(Row).Data = 受渡.MidB(Str, 1, 1270)
                    RA(Row).DateNo = 受渡.MidB(Str, 12, 10) & 受渡.MidB(Str, 26, 2)
                End If

                受渡.DoEvents()
                If StopJvFile = True Then Exit Do
            Loop
            Sr.Close()
            ' UM keeps only element 0 when UM.txt is missing or has no long enough line, and the
            ' check before the UM scan depends on that.
            Dim UM(0) As Sei_Info
            If System.IO.File.Exists(オープン.DenPath + "\RCOV\UM.txt") Then
                frmMain.ToolStripStatusLabel3.Text = "UM.txt 読込中"
                Sr = New IO.StreamReader(オープン.DenPath + "\RCOV\UM.txt", System.Text.Encoding.Default)
                Str = ""
                Row = 0
                Do Until Sr.EndOfStream = True
                    Str = Sr.ReadLine
                    If 受渡.LenB(Str) >= 1575 Then
                        Row += 1
                        ReDim Preserve UM(Row)
                        UM(1).Count = Row
                        UM(Row).Data = 受渡.MidB(Str, 1, 1575)
                        ' UM rows take KettoNo from positions 12–21, while SE rows take it from
                        ' 31–40.
                        UM(Row).KettoNo = 受渡.MidB(Str, 12, 10)
                    End If

                    受渡.DoEvents()
                    If StopJvFile = True Then Exit Do
                Loop
                Sr.Close()
            End If
            For Cnt As Integer = 1 To FileCount
                受渡.DoEvents()
                If StopJvFile = True Then Exit For
                InFile = filesArray(Cnt)
                OutFile = オープン.DenPath + "Den\" & Microsoft.VisualBasic.Left(InFile, 4) + "\"
                ' When the card's folder exists, the shared RCOV files are copied in under the
                ' card name with suffixes KS, CH, RC, BR and BN. Each copy overwrites the last
                ' one, and a missing source is skipped.
                If System.IO.Directory.Exists(OutFile) Then
                    Dim PathW As String = オープン.DenPath + "RCOV\Kisi.txt"
                    Dim PathW2 As String = オープン.DenPath + "Den\" & Microsoft.VisualBasic.Left(InFile, 4) & "\" & InFile & "KS.txt"
                    If System.IO.File.Exists(PathW) = True Then
                        System.IO.File.Copy(PathW, PathW2, True)
                    End If

                    PathW = オープン.DenPath + "RCOV\Chok.txt"
                    PathW2 = オープン.DenPath + "Den\" & Microsoft.VisualBasic.Left(InFile, 4) & "\" & InFile & "CH.txt"
                    If System.IO.File.Exists(PathW) = True Then
                        System.IO.File.Copy(PathW, PathW2, True)
                    End If

                    PathW = オープン.DenPath + "RCOV\Record.txt"
                    PathW2 = オープン.DenPath + "Den\" & Microsoft.VisualBasic.Left(InFile, 4) & "\" & InFile & "RC.txt"
                    If System.IO.File.Exists(PathW) = True Then
                        System.IO.File.Copy(PathW, PathW2, True)
                    End If

                    PathW = オープン.DenPath + "RCOV\Breeder.txt"
                    PathW2 = オープン.DenPath + "Den\" & Microsoft.VisualBasic.Left(InFile, 4) & "\" & InFile & "BR.txt"
                    If System.IO.File.Exists(PathW) = True Then
                        System.IO.File.Copy(PathW, PathW2, True)
                    End If

                    PathW = オープン.DenPath + "RCOV\Banusi.txt"
                    PathW2 = オープン.DenPath + "Den\" & Microsoft.VisualBasic.Left(InFile, 4) & "\" & InFile & "BN.txt"
                    If System.IO.File.Exists(PathW) = True Then
                        System.IO.File.Copy(PathW, PathW2, True)
                    End If
                End If

                ' FileSE is reset per card, so a card without its own SE.txt gets no .jra files.
                ReDim FileSE(0)
                Row = 0
                Str = OutFile + InFile + "SE.txt"

                If System.IO.File.Exists(Str) Then
                    Sr = New IO.StreamReader(Str, System.Text.Encoding.Default)

                    Do Until Sr.EndOfStream = True
                        Str = Sr.ReadLine
                        If 受渡.LenB(Str) >= 553 Then
                            Row += 1
                            ReDim Preserve FileSE(Row)
                            FileSE(1).Count = Row
                            ' The card rows only supply KettoNo values and their order. The rows
                            ' written out come from SE, RA and UM.
                            FileSE(Row).Data = 受渡.MidB(Str, 41, 36)
                            FileSE(Row).KettoNo = 受渡.MidB(Str, 31, 10)
                            FileSE(Row).DateNo = 受渡.MidB(Str, 12, 10) & 受渡.MidB(Str, 26, 2)
                        End If

                        受渡.DoEvents()
                        If StopJvFile = True Then Exit Do
                    Loop
                    Sr.Close()

                    Row = 0
                    ' Resume positions: SeCntEndFlag and UmCntEndFlag hold the first SE and UM
                    ' index whose KettoNo was above the last key, and RaCntEndFlag does the same
                    ' for RA by DateNo.
                    Dim SeCntEndFlag As Integer
                    Dim SeCntStartFlag, RaCntEndFlag, UmCntEndFlag, UmCntStartFlag As Integer
                    SeCntStartFlag = 0
                    UmCntStartFlag = 0
                    RaCntEndFlag = 0
                    SeCntEndFlag = 0
                    UmCntEndFlag = 0
                    Dim BackKetto As String = ""
                    Dim BackDate As String = ""
                    Dim SW_RA, SW_SE, SW_UM As IO.StreamWriter

                    ' The three outputs are recreated for each card (append False) and receive
                    ' rows in lookup order.
                    SW_RA = New IO.StreamWriter(OutFile + InFile + "RA.jra", False, System.Text.Encoding.Default)
                    SW_SE = New IO.StreamWriter(OutFile + InFile + "SE.jra", False, System.Text.Encoding.Default)
                    SW_UM = New IO.StreamWriter(OutFile + InFile + "UM.jra", False, System.Text.Encoding.Default)
                    For i As Integer = 1 To UBound(FileSE)
                        If StopJvFile = True Then Exit For
                        ' A key above the previous one resumes at the stored positions, and the
                        ' first key or any equal or smaller key restarts at 1. For example,
                        ' 2001100005 then 2001100009 resumes, but a repeated 2001100005 rescans
                        ' from 1 and writes its rows again.
                        If BackKetto = "" Or FileSE(i).KettoNo <= BackKetto Then
                            SeCntStartFlag = 1
                            UmCntStartFlag = 1
                        Else
                            SeCntStartFlag = SeCntEndFlag
                            UmCntStartFlag = UmCntEndFlag
                        End If
                        BackKetto = FileSE(i).KettoNo

                        受渡.DoEvents()

                        frmMain.ToolStripStatusLabel3.Text = ("SE  " & FileSE(i).Bamei & " " & i & " / " & FileSE(1).Count)

                        For k As Integer = SeCntStartFlag To UBound(SE)

                            ' SE is read in ascending KettoNo order, so the first larger key ends
                            ' the search and becomes the next start.
                            If BackKetto < SE(k).KettoNo Then
                                SeCntEndFlag = k
                                Exit For
                            End If

                            If BackKetto = SE(k).KettoNo Then
                                Dim SwNA As Integer = 0
                                SW_SE.WriteLine(SE(k).Data)

                                ' RA uses the same resume rule on DateNo. BackDate and
                                ' RaCntEndFlag persist across all keys of the card, not just one
                                ' KettoNo.
                                If BackDate = "" Or SE(k).DateNo <= BackDate Then
                                    SwNA = 1
                                Else
                                    SwNA = RaCntEndFlag
                                End If
                                BackDate = SE(k).DateNo

                                For RaRow As Integer = SwNA To UBound(RA)
                                    受渡.DoEvents()
                                    If StopJvFile = True Then Exit For

                                    If BackDate < RA(RaRow).DateNo Then
                                        RaCntEndFlag = RaRow
                                        Exit For
                                    End If

                                    ' Every RA row with an equal DateNo is written, not only the
                                    ' first.
                                    If BackDate = RA(RaRow).DateNo Then
                                        SW_RA.WriteLine(RA(RaRow).Data)
                                    End If
                                Next


                            End If
                        Next

                        ' The UBound test keeps UM(1) from being read when UM holds only element
                        ' 0, and UM.jra then stays empty.
                        If UBound(UM) > 0 AndAlso UM(1).Count > 0 Then
                            For j As Integer = UmCntStartFlag To UM(1).Count
                                受渡.DoEvents()
                                If StopJvFile = True Then Exit For
                                If BackKetto < UM(j).KettoNo Then
                                    UmCntEndFlag = j
                                    Exit For
                                End If
                                If BackKetto = UM(j).KettoNo Then
                                    SW_UM.WriteLine(UM(j).Data)
                                End If
                            Next
                        End If

                    Next
                    ' An Exit For on cancel inside the card's key loop still reaches these Close
                    ' calls, so the partial files are flushed.
                    SW_RA.Close()
                    SW_SE.Close()
                    SW_UM.Close()

                End If
            Next

            If UmaBetsu = True Then
                If SE(1).Count > 0 Then
                    Dim Swtxt, SWjra As IO.StreamWriter
                    Dim BackKetto, KettoTemp As String
                    ' These placeholder writers exist so that the first key change has open
                    ' writers to close.
                    Swtxt = New IO.StreamWriter(受渡.AppPath() & "\dammy.txt", False, System.Text.Encoding.Default)
                    SWjra = New IO.StreamWriter(受渡.AppPath() & "\dammy.jra", False, System.Text.Encoding.Default)
                    ' SE(0) is never filled, so the first non-blank KettoNo always opens its own
                    ' file pair.
                    BackKetto = SE(0).KettoNo
                    For i As Integer = 1 To SE(1).Count
                        受渡.DoEvents()
                        If Trim(SE(i).KettoNo) <> "" Then
                            frmMain.ToolStripStatusLabel3.Text = ("SE  " & SE(i).Bamei & " " & i & " / " & SE(1).Count)
                            ' Output switches on every key change, and new files replace old ones,
                            ' so SE must keep each KettoNo's rows together. A key that reappears
                            ' later overwrites its earlier file.
                            If BackKetto <> SE(i).KettoNo Then
                                BackKetto = SE(i).KettoNo
                                ' For example, key 2001100005 writes
                                ' Master\UM\2001\2001100005SE.txt and 2001100005RA.txt, and the
                                ' folder is created when it is missing.
                                KettoTemp = オープン.DenPath & "Master\UM\" + Microsoft.VisualBasic.Left(BackKetto, 4) & "\"
                                If System.IO.Directory.Exists(KettoTemp) = False Then
                                    受渡.MakePathAux(KettoTemp)
                                End If
                                frmMain.ToolStripStatusLabel4.Text = (KettoTemp + BackKetto + "SE.txt")
                                Swtxt.Close()
                                SWjra.Close()
                                Swtxt = New IO.StreamWriter(KettoTemp + BackKetto + "SE.txt", False, System.Text.Encoding.Default)
                                SWjra = New IO.StreamWriter(KettoTemp + BackKetto + "RA.txt", False, System.Text.Encoding.Default)
                            End If

                            If BackKetto = SE(i).KettoNo Then
                                Data = SE(i).Data
                                Swtxt.WriteLine(Data)
                                ' This is a linear search from 1 for each SE row. Only the first
                                ' RA row with the same DateNo is written, unlike the card pass,
                                ' which writes every match.
                                For r As Integer = 1 To RA(1).Count
                                    If 受渡.MidB(Data, 12, 10) & 受渡.MidB(Data, 26, 2) = RA(r).DateNo Then
                                        SWjra.WriteLine(RA(r).Data)
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    Next
                    ' Closes the last key's pair, or the placeholders if no KettoNo was non-blank.
                    Swtxt.Close()
                    SWjra.Close()
                End If
            End If
        End If
    End Sub
End Class
