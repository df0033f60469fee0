''' <summary>
''' Downloads records through the JVDTLabLib.JVLink COM object and splits them into text files under
''' オープン.DenPath by data spec and record type. JvOpen creates and initialises the object, opens the
''' requested spec, and polls JVStatus until the download count is reached. It then hands control to
''' JvRead, which pulls records one by one and routes each to a StreamWriter chosen from the
''' record's leading id and key fields. The two share the Jv instance, CancelFlag and the counts
''' that JVOpen returns, and Jv exists only while JvOpen runs. StopMode can end the read loop early,
''' and ErrCodeNo reports the last JVOpen result.
''' </summary>
Public Class JvLinkDL

    Dim i As Integer, j As Integer, k As Integer
    ''' <summary>
    ''' Checked once per pass of the JvRead loop; JvOpen clears it, and StopMode or a failed JVOpen
    ''' sets it.
    ''' </summary>
    Dim CancelFlag As Boolean
    ''' <summary>
    ''' Passed to JVOpen, which fills them; DownloadCount drives the progress bar while waiting in
    ''' JvOpen, and ReadCount drives it while reading in JvRead.
    ''' </summary>
    Dim DownloadCount As Integer, ReadCount As Integer
    Dim LastFileTimeStamp As String

    ''' <summary>
    ''' Set only inside JvOpen and released at its end, so JvRead works only when called from
    ''' JvOpen.
    ''' </summary>
    Dim Jv As JVDTLabLib.JVLink
    ''' <summary>
    ''' Holds the result of the latest JVOpen; a JVInit failure returns before this is updated, so
    ''' the previous value remains.
    ''' </summary>
    Dim ErrCode As Integer

    'キャンセル要求────────────────────────────────────────────
    Public Sub StopMode()
        ' Takes effect at the next JvRead loop pass, which DoEvents lets other UI code reach while
        ' the read runs.
        CancelFlag = True
    End Sub

    'ErrCode取得──────────────────────────────────────────────
    Public Function ErrCodeNo() As Integer
        Return ErrCode
    End Function
    'Download─────────────────────────────────────────────────

    Public Sub JvOpen(ByVal FromDate As String, ByVal DataSpec As String, ByVal DataOption As Integer)

        Dim ret As Integer

        ' Reset first so a cancel from an earlier run does not stop this one.
        CancelFlag = False

        Jv = New JVDTLabLib.JVLink
        ' Any non-zero JVInit result releases the COM object, shows the code in the status bar and
        ' returns without opening or reading.
        ret = Jv.JVInit(オープン.SoftID)

        If ret <> 0 Then
            If System.Runtime.InteropServices.Marshal.IsComObject(Jv) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(Jv)
            Jv = Nothing
            frmMain.ToolStripStatusLabel4.Text = CStr(ret)
            Exit Sub
        End If

        'JvOpen──────────────────────────────────────────────────
        ret = Jv.JVOpen(DataSpec, FromDate, DataOption, ReadCount, DownloadCount, LastFileTimeStamp)
        ' Kept for ErrCodeNo; a zero result leads to the download and read below, and any other
        ' result leads to close and cancel.
        ErrCode = ret
        With frmMain
            .ToolStripStatusLabel3.Text = "ダウンロード"
            If ret = 0 Then
                ' No downloads pending means there is nothing to poll, so the bar is shown full
                ' and the read starts at once.
                If DownloadCount = 0 Then
                    .ToolStripProgressBar1.Maximum = 100
                    .ToolStripProgressBar1.Value = 100
                    JvRead(DataSpec, DataOption)    '★最新が存在しないとき
                    Jv.JVClose()
                Else
                    ' Polls JVStatus with the bar scaled to DownloadCount; for example, with 5
                    ' downloads a status of 2 sets the bar to 2 and loops, and a status of 5 reads
                    ' and exits.
                    .ToolStripProgressBar1.Maximum = DownloadCount
                    Do
                        DoEvents()
                        ret = Jv.JVStatus()
                        frmMain.ToolStripStatusLabel4.Text = "DL " & CStr(ReadCount) & " " & CStr(DownloadCount)
                        ' A negative status closes the link and leaves without reading anything.
                        If ret < 0 Then
                            Jv.JVClose()
                            Exit Do
                        ElseIf ret < DownloadCount Then
                            .ToolStripProgressBar1.Value = ret
                        ElseIf ret = DownloadCount Then
                            .ToolStripProgressBar1.Value = ret
                            JvRead(DataSpec, DataOption)
                            Jv.JVClose()
                            Exit Do
                        End If
                    Loop
                    ' The bar is forced full after the loop whichever branch ended it.
                    .ToolStripProgressBar1.Value = .ToolStripProgressBar1.Maximum
                End If

            Else
                Jv.JVClose()
                ' Leaves the flag set as StopMode would; JvOpen clears it again on its next call.
                CancelFlag = True
                frmMain.ToolStripStatusLabel4.Text = "JvOpenエラー:" & ret
            End If
        End With
        ' Reached on every path past a successful JVInit, so the COM object is released once per
        ' call.
        If System.Runtime.InteropServices.Marshal.IsComObject(Jv) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(Jv)
        Jv = Nothing
    End Sub

    ''' <summary>
    ''' Reads records until JVRead reports the end, an error or a cancel, and writes them to files
    ''' chosen per data spec. idf holds the current group key and jj the writer for that group; a
    ''' new writer is opened only when the key changes, so consecutive records with the same key
    ''' append to one file. Files are opened with append off, so a key that recurs after a different
    ''' key overwrites its earlier file.
    ''' </summary>
    Private Sub JvRead(ByVal DataSpec As String, ByVal DataOption As Integer)

        Dim buff As String
        Dim filename As String
        Dim buffsize As Integer

        ' The same 120000-character buffer and size are passed to every JVRead call.
        buffsize = 120000
        filename = ""

        Dim buff2 As String, buff4 As String
        Dim FilePath As String, LocalDir As String, M As Integer, BABANN As String
        Dim BabaCode As String, idf As String, ret As Integer, MAXNUM As Integer, FileNameFUKU As String, SubId As String
        M = 0
        ret = 0
        buff = New String(vbNullChar, buffsize)
        FilePath = ""
        LocalDir = ""
        BABANN = ""
        BabaCode = ""
        idf = ""
        SubId = ""
        buff4 = ""
        MAXNUM = 0
        Dim jj As System.IO.StreamWriter
        Dim AppPath As String
        ' This folder must exist before the RCOV branch hands bitmap paths under Den\BN to
        ' JVFukuFile.
        AppPath = オープン.DenPath & "Den\BN\"
        If System.IO.Directory.Exists(AppPath) = False Then
            MakePathAux(AppPath)
        End If
        ' A placeholder writer is opened up front so the first key change in any branch has a
        ' writer to close.
        jj = New System.IO.StreamWriter(受渡.AppPath() & "\dammy.txt", False, System.Text.Encoding.Default)

        With frmMain
            ' M counts file switches (-1 results) against ReadCount to drive the bar.
            .ToolStripProgressBar1.Maximum = ReadCount
            .ToolStripProgressBar1.Value = 0
            Do
                DoEvents()
                .ToolStripStatusLabel3.Text = "データ読込"
                ' Checked before each read, so a cancel stops between records and still runs the
                ' closing writes after the loop.
                If CancelFlag Then Exit Do
                ret = Jv.JVRead(buff, buffsize, filename)

                Select Case ret
                    Case Is > 0         'レコード読み込み完了
                        buff2 = buff
                        ' Trim with the CR and LF characters strips them from both ends, so
                        ' WriteLine adds exactly one line break per record.
                        If buff.EndsWith(vbCrLf) Then buff2 = buff2.Trim(vbCrLf.ToCharArray)

                        ' The first two characters are the record type that every branch below
                        ' routes on.
                        SubId = Microsoft.VisualBasic.Left(buff, 2)
                        .ToolStripStatusLabel4.Text = DataSpec & " " & SubId

                        If DataSpec = "RACE" Then
                            If SubId = "RA" Then
                                ' RA lines for RACE are also gathered in buff4 and written to
                                ' Jvinfo.txt after the loop.
                                buff4 = buff4 & buff2 & vbCrLf
                            End If
                        End If

                        If DataSpec = "TOKU" Then
                            If Microsoft.VisualBasic.Left(buff, 2) = "TK" Then
                                buff4 = buff4 & buff2 & vbCrLf
                            End If
                        End If

                        If DataSpec = "RACE" Then
                            ' The single-letter tests let any record starting with H or O through;
                            ' ones not listed in the Select below get an empty FilePath and are
                            ' not written.
                            If Microsoft.VisualBasic.Left(buff, 2) = "RA" Or Microsoft.VisualBasic.Left(buff, 2) = "SE" _
                            Or Microsoft.VisualBasic.Left(buff, 1) = "H" Or Microsoft.VisualBasic.Left(buff, 1) = "O" _
                            Then
                                ' The group key is the eight-unit field MidB takes from position
                                ' 12 plus the record type, so a file is named by that key; for a
                                ' key K and type SE the file is K & "SE.txt".
                                If idf <> MidB(buff, 12, 8) & Microsoft.VisualBasic.Left(buff, 2) Then
                                    idf = MidB(buff, 12, 8) & Microsoft.VisualBasic.Left(buff, 2)
                                    ' For option 2, each new RA key also gets a one-line .jra file
                                    ' under RCOV that holds the key.
                                    If DataOption = 2 Then
                                        If SubId = "RA" Then
                                            AppPath = オープン.DenPath & "RCOV\" & MidB(buff, 12, 8) & ".jra"
                                            Dim cc As System.IO.StreamWriter
                                            cc = New System.IO.StreamWriter(AppPath, False, System.Text.Encoding.Default)
                                            cc.WriteLine(MidB(buff, 12, 8))
                                            cc.Close()
                                        End If
                                    End If

                                    Select Case SubId
                                        Case "RA"
                                            FilePath = idf & ".txt"
                                        Case "SE"
                                            FilePath = idf & ".txt"
                                        Case "HR"
                                            FilePath = idf & ".txt"
                                        Case "H1"
                                            FilePath = idf & ".txt"
                                        Case "H6"
                                            FilePath = idf & ".txt"
                                        Case "O1"
                                            FilePath = idf & ".txt"
                                        Case "O2"
                                            FilePath = idf & ".txt"
                                        Case "O3"
                                            FilePath = idf & ".txt"
                                        Case "O4"
                                            FilePath = idf & ".txt"
                                        Case "O5"
                                            FilePath = idf & ".txt"
                                        Case "O6"
                                            FilePath = idf & ".txt"
                                        Case "WF"
                                            FilePath = idf & ".txt"
                                        Case "JG"
                                            FilePath = idf & ".txt"
                                        Case Else
                                            FilePath = ""
                                    End Select

                                    If FilePath <> "" Then
                                        ' The previous group's writer is closed before a new one
                                        ' is opened; if no new one is opened, this group's lines
                                        ' are skipped because FilePath is cleared.
                                        jj.Close()
                                        ' Local_Baba reads the two units at position 20; a result
                                        ' of L or W gets only RA and SE files, named key & code &
                                        ' R or S, for example K & "LR.txt".
                                        BabaCode = Me.Local_Baba(MidB(buff, 20, 2))
                                        ' Files go into a Den subfolder named by the first four
                                        ' units of the key, which is created on demand.
                                        LocalDir = オープン.DenPath & "Den\" & MidB(buff, 12, 4) & "\"
                                        If System.IO.Directory.Exists(LocalDir) = False Then
                                            MakePathAux(LocalDir)
                                        End If
                                        If BabaCode = "L" Or BabaCode = "W" Then
                                            Select Case SubId
                                                Case "RA"
                                                    jj = New System.IO.StreamWriter(LocalDir & MidB(buff, 12, 8) & BabaCode & "R.txt", False, System.Text.Encoding.Default)
                                                Case "SE"
                                                    jj = New System.IO.StreamWriter(LocalDir & MidB(buff, 12, 8) & BabaCode & "S.txt", False, System.Text.Encoding.Default)
                                                Case Else
                                                    FilePath = ""
                                            End Select
                                        Else
                                            jj = New System.IO.StreamWriter(LocalDir & FilePath, False, System.Text.Encoding.Default)
                                        End If
                                    End If
                                End If
                                ' idf was just set to this record's key, so this always holds here
                                ' and FilePath alone decides whether the line is written.
                                If idf = MidB(buff, 12, 8) & SubId Then
                                    If FilePath <> "" Then
                                        jj.WriteLine(buff2)
                                    End If
                                End If
                            End If
                        End If

                        ' RCOV groups by record type only; each type maps to one fixed file under
                        ' RCOV, for example KS to Kisi.txt and BN to Banusi.txt.
                        If DataSpec = "RCOV" Then
                            If idf <> Microsoft.VisualBasic.Left(buff, 2) Then
                                idf = Microsoft.VisualBasic.Left(buff, 2)
                                jj.Close()
                                Select Case SubId
                                    Case "RA"
                                        FilePath = オープン.DenPath & "RCOV\RA.txt"
                                    Case "SE"
                                        FilePath = オープン.DenPath & "RCOV\SE.txt"
                                    Case "UM"
                                        FilePath = オープン.DenPath & "RCOV\UM.txt"
                                    Case "KS"
                                        FilePath = オープン.DenPath & "RCOV\Kisi.txt"
                                    Case "CH"
                                        FilePath = オープン.DenPath & "RCOV\Chok.txt"
                                    Case "BR"
                                        FilePath = オープン.DenPath & "RCOV\Breeder.txt"
                                    Case "BN"
                                        FilePath = オープン.DenPath & "RCOV\Banusi.txt"
                                    Case "RC"
                                        FilePath = オープン.DenPath & "RCOV\Record.txt"
                                    Case "CK"
                                        FilePath = オープン.DenPath & "RCOV\CK.txt"
                                    Case Else
                                        FilePath = ""
                                End Select
                                If FilePath <> "" Then
                                    jj = New System.IO.StreamWriter(FilePath, False, System.Text.Encoding.Default)
                                End If
                            End If
                            If idf = Microsoft.VisualBasic.Left(buff, 2) Then
                                If FilePath <> "" Then
                                    jj.WriteLine(buff2)
                                    ' BN records also carry a file name at position 296 and an id
                                    ' at position 12, which JVFukuFile uses to write
                                    ' Den\BN\id.bmp; a blank name or id skips this via L0.
                                    If SubId = "BN" Then
                                        FileNameFUKU = MidB(buff, 296, 60)
                                        AppPath = MidB(buff, 12, 6)
                                        If Trim(FileNameFUKU) = "" Or Trim(AppPath) = "" Then GoTo L0       'L0=ダミーラベル
                                        AppPath = オープン.DenPath & "Den\BN\" & AppPath & ".bmp"
                                        Jv.JVFukuFile(FileNameFUKU, AppPath)
                                    End If

                                End If
                            End If
                        End If
L0:
                        ' For BLOD the HN and BT test is reached, but its body is empty, so
                        ' nothing is written.
                        If DataSpec = "BLOD" Then
                            If SubId = "HN" Or SubId = "BT" Then
                            End If
                        End If

                        If DataSpec = "YSCH" Then
                            ' YSCH groups by type plus the four units at position 12, and writes
                            ' each group to DenPath & idf & ".txt".
                            If idf <> Microsoft.VisualBasic.Left(buff, 2) & MidB(buff, 12, 4) Then
                                idf = Microsoft.VisualBasic.Left(buff, 2) & MidB(buff, 12, 4)
                                jj.Close()
                                FilePath = オープン.DenPath & idf & ".txt"
                                If FilePath <> "" Then
                                    jj = New System.IO.StreamWriter(FilePath, False, System.Text.Encoding.Default)
                                End If
                            End If
                            If idf = Microsoft.VisualBasic.Left(buff, 2) & MidB(buff, 12, 4) Then
                                jj.WriteLine(buff2)
                            End If
                        End If

                        ' Every SNAP type goes to the one Den\SNAP.txt, reopened with append off
                        ' on each change of type, so it keeps only the records since the latest
                        ' change.
                        If DataSpec = "SNAP" Then
                            If idf <> Microsoft.VisualBasic.Left(buff, 2) Then
                                idf = Microsoft.VisualBasic.Left(buff, 2)
                                jj.Close()
                                FilePath = オープン.DenPath & "Den\SNAP.txt"
                                If FilePath <> "" Then jj = New System.IO.StreamWriter(FilePath, False, System.Text.Encoding.Default)
                            End If
                            If idf = Microsoft.VisualBasic.Left(buff, 2) Then
                                jj.WriteLine(buff2)
                            End If
                        End If

                        If DataSpec = "SNAP" Or DataSpec = "HOSE" Or DataSpec = "HOYU" Then
                        End If

                        If DataSpec = "MING" Or DataSpec = "COMM" Then
                        End If

                        ' Same scheme as RCOV under TCOV, except that RC maps to RC.txt and there
                        ' is no CK or BN bitmap step.
                        If DataSpec = "TCOV" Then
                            If idf <> Microsoft.VisualBasic.Left(buff, 2) Then
                                idf = Microsoft.VisualBasic.Left(buff, 2)
                                jj.Close()
                                Select Case SubId
                                    Case "RA"
                                        FilePath = オープン.DenPath & "TCOV\RA.txt"
                                    Case "SE"
                                        FilePath = オープン.DenPath & "TCOV\SE.txt"
                                    Case "UM"
                                        FilePath = オープン.DenPath & "TCOV\UM.txt"
                                    Case "KS"
                                        FilePath = オープン.DenPath & "TCOV\Kisi.txt"
                                    Case "CH"
                                        FilePath = オープン.DenPath & "TCOV\Chok.txt"
                                    Case "BR"
                                        FilePath = オープン.DenPath & "TCOV\Breeder.txt"
                                    Case "BN"
                                        FilePath = オープン.DenPath & "TCOV\Banusi.txt"
                                    Case "RC"
                                        FilePath = オープン.DenPath & "TCOV\RC.txt"
                                    Case Else
                                        FilePath = ""
                                End Select
                                If FilePath <> "" Then
                                    jj = New System.IO.StreamWriter(FilePath, False, System.Text.Encoding.Default)
                                End If
                            End If
                            If idf = Microsoft.VisualBasic.Left(buff, 2) Then
                                If FilePath <> "" Then
                                    jj.WriteLine(buff2)
                                End If
                            End If
                        End If

                    Case -402, -403
                        ' The file JVRead reported in filename is deleted, and the read ends.
                        Jv.JVFiledelete(filename)
                        Exit Do

                    Case -3             'ダウンロード中
                        ' Retries the same read after the pause while the data is still arriving.
                        Wait_Sleep(1000)

                    Case -1        'ファイル切り替わり
                        M = M + 1
                        ' For example, with ReadCount 4 the third switch sets the bar to 3 of 4.
                        .ToolStripProgressBar1.Value = M
                        .ToolStripStatusLabel4.Text = "ファイル切り替わり"
                        .ToolStripStatusLabel3.Text = "データ読込み中．．．(" & M & "/" & ReadCount & ")"

                    Case 0         'すべて読込終了
                        ' The bar is set to ReadCount even if fewer switches were counted.
                        .ToolStripProgressBar1.Value = ReadCount
                        .ToolStripStatusLabel3.Text = "データ読込み終了．．．(" & M & "/" & ReadCount & ")"
                        .ToolStripStatusLabel4.Text = "JvRead EndOfFile :" & CStr(ret)
                        Exit Do

                    Case Else
                        ' JvErrNumber turns any other code into the status text before the loop
                        ' ends.
                        .ToolStripStatusLabel3.Text = "JvReadエラー:" & JvErrNumber(ret)
                        Exit Do
                End Select

                ' Runs after each record, switch or wait, so it replaces the status text set in
                ' those cases; it is skipped when the loop exits.
                .ToolStripStatusLabel3.Text = " " & M & "/" & ReadCount
            Loop
        End With
        ' Set only after the loop, so just the final close and the summary writes below are routed
        ' to L2.
        On Error GoTo L2
L1:
        ' Closes whichever writer is current: the placeholder if nothing opened, or the last
        ' group's file.
        jj.Close()

        ' The collected RA lines lose their final CR/LF so WriteLine ends the file with one break;
        ' the file is written even when buff4 is empty.
        If DataSpec = "RACE" Then
            If buff4.EndsWith(vbCrLf) Then
                buff4 = buff4.TrimEnd(vbCrLf.ToCharArray)
            End If
            jj = New System.IO.StreamWriter(受渡.AppPath() & "\Jvinfo.txt", False, System.Text.Encoding.Default)
            jj.WriteLine(buff4)
            jj.Close()
        End If

        ' Unlike RACE, TK.txt is written only when TK lines were collected.
        If DataSpec = "TOKU" Then
            If buff4 <> "" Then
                If buff4.EndsWith(vbCrLf) Then
                    buff4 = buff4.TrimEnd(vbCrLf.ToCharArray)
                End If
                jj = New System.IO.StreamWriter(オープン.DenPath & "TCOV\TK.txt", False, System.Text.Encoding.Default)
                jj.WriteLine(buff4)
                jj.Close()
            End If
        End If

        Exit Sub

L2:
        ' A failed write ends the read, with the error in the status bar.
        frmMain.ToolStripStatusLabel4.Text = "書込エラー:" & Err.Description

    End Sub
    ''' <summary>
    ''' Maps a two-letter record id to a name by a fixed table; for example H1 gives HY, O3 gives
    ''' WO, KS gives Kisi.txt, and any unlisted id gives an empty string.
    ''' </summary>
    Private Function List_Text(ByVal id As String) As String
        Select Case id
            Case "TK"
                List_Text = "TK"
            Case "RA"
                List_Text = "RA"
            Case "SE"
                List_Text = "SE"
            Case "HR"
                List_Text = "HR"
            Case "H1"
                List_Text = "HY"
            Case "O1"
                List_Text = "ZO"
            Case "O2"
                List_Text = "UO"
            Case "O3"
                List_Text = "WO"
            Case "O4"
                List_Text = "SO"
            Case "O5"
                List_Text = "YO"
            Case "O6"
                List_Text = "TO"
            Case "UM"
                List_Text = "Uma"
            Case "HN"
                List_Text = "Hansyoku"
            Case "SK"
                List_Text = "Sanko"
            Case "HC"
                List_Text = "HanroChyokyo"
            Case "KS"
                List_Text = "Kisi.txt"
            Case "CH"
                List_Text = "Chok.txt"
            Case "BR"
                List_Text = "Breeder.txt"
            Case "BN"
                List_Text = "Banusi.txt"
            Case "RC"
                List_Text = "Record.txt"

            Case Else
                List_Text = ""
        End Select
    End Function
    ''' <summary>
    ''' Classifies by the first character only, case-sensitively: 3 to 6 give L, A to M give W, and
    ''' anything else, including empty or lower-case input, gives an empty string; for example, 4x
    ''' gives L and B0 gives W.
    ''' </summary>
    Private Function Local_Baba(ByVal Code As String) As String
        Select Case Microsoft.VisualBasic.Left(Code, 1)
            Case "3"
                Local_Baba = "L"
            Case "4"
                Local_Baba = "L"
            Case "5"
                Local_Baba = "L"
            Case "6"
                Local_Baba = "L"
            Case "A"
                Local_Baba = "W"
            Case "B"
                Local_Baba = "W"
            Case "C"
                Local_Baba = "W"
            Case "D"
                Local_Baba = "W"
            Case "E"
                Local_Baba = "W"
            Case "F"
                Local_Baba = "W"
            Case "G"
                Local_Baba = "W"
            Case "H"
                Local_Baba = "W"
            Case "I"
                Local_Baba = "W"
            Case "J"
                Local_Baba = "W"
            Case "K"
                Local_Baba = "W"
            Case "L"
                Local_Baba = "W"
            Case "M"
                Local_Baba = "W"
            Case Else
                Local_Baba = ""
        End Select
    End Function

End Class
