' Builds one set of RA, SE and UM .jra files under TCOV from the SE, RA and optional UM dumps
' there, ordered by the records of TK.txt. The tables load the same way as in JvLinkRA, with the
' row count kept in element 1. Each TK record read through vTOK lists horses by UmaKetto. Every
' key is matched against SE and UM by KettoNo, and each matched SE row pulls the RA rows with the
' same DateNo. Scans resume from the previous stop while keys rise and restart at 1 otherwise, so
' the tables are relied on to be sorted ascending.
Option Strict Off
Option Explicit On
Public Class JvLinkTK
    Private Structure Sei_Info
        Dim Data As String
        Dim Count As Integer
        Dim Bamei As String
        Dim DateNo As String
        Dim KettoNo As String
    End Structure

    ''' <summary>
    ''' Cancel flag read by the loops. It is not cleared at the start of Jv_RACE_Uma, so StopJv(0)
    ''' is needed before a new run, or the checked loops exit at their first check.
    ''' </summary>
    Private StopJvFile As Boolean = False
    Public Function StopJv(ByVal Target As Integer) As Boolean
        Select Case Target
            Case 0
                StopJvFile = False
            Case Else
                StopJvFile = True
        End Select
        Return StopJvFile
    End Function
    Public Sub Jv_RACE_Uma()
        Dim SE(0) As Sei_Info
        Dim Row, I As Integer
        Dim RA(), UM() As Sei_Info

        Row = 0

        ' Both SE.txt and RA.txt must exist under TCOV, while UM.txt is optional.
        If System.IO.File.Exists(オープン.DenPath + "\TCOV\SE.txt") And System.IO.File.Exists(オープン.DenPath + "\TCOV\RA.txt") Then
            frmMain.ToolStripStatusLabel3.Text = "SE.txt 読込中"
            frmMain.ToolStripStatusLabel4.Text = "データ変換中"
            Dim Sr As New System.IO.StreamReader(オープン.DenPath + "\TCOV\SE.txt", System.Text.Encoding.Default)
            Dim Str As String = ""
            Do Until Sr.EndOfStream = True
                Str = Sr.ReadLine
                ' Row lengths and key positions match the RCOV loader: 553 for SE, 1270 for RA,
                ' 1575 for UM.
                If 受渡.LenB(Str) >= 553 Then
                    Row += 1
                    ReDim Preserve SE(Row)
                    SE(1).Count = Row
                    SE(Row).Data = 受渡.MidB(Str, 1, 553)
                    SE(Row).KettoNo = 受渡.MidB(Str, 31, 10)
                    SE(Row).DateNo = 受渡.MidB(Str, 12, 10) & 受渡.MidB(Str, 26, 2)
                End If

                受渡.DoEvents()
                If StopJvFile = True Then Exit Do
            Loop
            Sr.Close()
            frmMain.ToolStripStatusLabel3.Text = "RA.txt 読込中"
            ReDim RA(0)
            Sr = New System.IO.StreamReader(オープン.DenPath + "\TCOV\RA.txt", System.Text.Encoding.Default)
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

            ' UM stays at element 0 when UM.txt is missing, which the check before the UM scan
            ' detects.
            ReDim UM(0)
            If System.IO.File.Exists(オープン.DenPath + "\TCOV\UM.txt") Then
                frmMain.ToolStripStatusLabel3.Text = "UM.txt 読込中"
                Sr = New System.IO.StreamReader(オープン.DenPath + "\TCOV\UM.txt", System.Text.Encoding.Default)
                Str = ""
                Row = 0
                Do Until Sr.EndOfStream = True
                    Str = Sr.ReadLine
                    If 受渡.LenB(Str) >= 1575 Then
                        Row += 1
                        ReDim Preserve UM(Row)
                        UM(1).Count = Row
                        UM(Row).Data = 受渡.MidB(Str, 1, 1575)
                        UM(Row).KettoNo = 受渡.MidB(Str, 12, 10)
                    End If

                    受渡.DoEvents()
                    If StopJvFile = True Then Exit Do
                Loop
                Sr.Close()

            End If
            Dim Tok As New vTOK
            ' Output is written only when Tok reports FileExists; otherwise the loaded tables go
            ' unused.
            Tok.Jv_Open(オープン.DenPath & "TCOV\TK.txt")
            If Tok.FileExists Then
                Dim SW_RA, SW_SE, SW_UM As IO.StreamWriter
                ' One output set for the whole run: all records write into the same three files,
                ' which are recreated at the start.
                SW_RA = New IO.StreamWriter(オープン.DenPath & "TCOV\RA.jra", False, System.Text.Encoding.Default)
                SW_SE = New IO.StreamWriter(オープン.DenPath & "TCOV\SE.jra", False, System.Text.Encoding.Default)
                SW_UM = New IO.StreamWriter(オープン.DenPath & "TCOV\UM.jra", False, System.Text.Encoding.Default)

                For ii As Integer = 1 To Tok.Count

                    受渡.DoEvents()
                    If StopJvFile = True Then Exit For
                    frmMain.ToolStripStatusLabel3.Text = "SE  " & ii.ToString("### / ") & Tok.Count.ToString("### ") & Tok.Hondai
                    Dim SwNB, SwNA As Integer
                    ' Resume positions are reset for each TK record. CntEndFlag is the next SE
                    ' start, SECntEndFlag the next UM start (copied into UmaCntEndFlag), and SwNB
                    ' the next RA start.
                    Dim CntEndFlag, SECntEndFlag, SECntStartFlag, UmaCntEndFlag As Integer
                    SECntStartFlag = 0
                    UmaCntEndFlag = 0
                    SwNB = 0
                    CntEndFlag = 0
                    SECntEndFlag = 0
                    Dim BackKetto As String = ""
                    Dim BackDate As String = ""
                    Tok.Jv_READ(ii)
                    ' Jv_READ loads record ii, after which Tosu gives its horse count and
                    ' UmaKetto(1..Tosu) the keys.
                    For I = 1 To 受渡.intVal(Tok.Tosu)
                        If StopJvFile Then Exit For
                        ' A key above the previous one resumes at the stored positions, and a
                        ' smaller or equal one restarts at 1. For example, 2001100009 then
                        ' 2001100005 restarts, and a repeated key writes its rows again.
                        If BackKetto = "" Or Tok.UmaKetto(I) <= BackKetto Then
                            SECntStartFlag = 1
                            UmaCntEndFlag = 1
                        Else
                            SECntStartFlag = CntEndFlag
                            UmaCntEndFlag = SECntEndFlag
                        End If

                        BackKetto = Tok.UmaKetto(I)
                        受渡.DoEvents()
                        For j As Integer = SECntStartFlag To UBound(SE)
                            ' The first SE row with a larger KettoNo ends the scan and becomes the
                            ' next start. This loop does not check the cancel flag itself.
                            If BackKetto < SE(j).KettoNo Then
                                CntEndFlag = j
                                Exit For
                            End If
                            If BackKetto = SE(j).KettoNo Then
                                SW_SE.WriteLine(SE(j).Data)

                                SwNA = 0

                                ' RA follows the same rule on DateNo, and BackDate and SwNB carry
                                ' over between horses of one record.
                                If BackDate = "" Or SE(j).DateNo <= BackDate Then
                                    SwNA = 1
                                Else
                                    SwNA = SwNB
                                End If
                                BackDate = SE(j).DateNo

                                For k As Integer = SwNA To UBound(RA)
                                    受渡.DoEvents()
                                    If StopJvFile = True Then Exit For
                                    If BackDate < RA(k).DateNo Then
                                        SwNB = k
                                        Exit For
                                    End If
                                    ' Every RA row with the same DateNo is written.
                                    If BackDate = RA(k).DateNo Then
                                        SW_RA.WriteLine(RA(k).Data)
                                    End If
                                Next k

                            End If
                        Next j
                        ' Keeps UM(1) from being read when UM has only element 0; UM.jra then
                        ' stays empty.
                        If UBound(UM) > 0 AndAlso UM(1).Count > 0 Then
                            For j As Integer = UmaCntEndFlag To UM(1).Count
                                受渡.DoEvents()
                                If StopJvFile = True Then Exit For
                                If BackKetto < UM(j).KettoNo Then
                                    SECntEndFlag = j
                                    Exit For
                                End If
                                If BackKetto = UM(j).KettoNo Then
                                    SW_UM.WriteLine(UM(j).Data)
                                End If
                            Next
                        End If


                    Next I

                Next ii
                SW_RA.Close()
                SW_SE.Close()
                SW_UM.Close()
            End If
            ' Jv_Close runs whether or not TK.txt was found.
            Tok.Jv_Close()
            Tok = Nothing
        End If


    End Sub

End Class
