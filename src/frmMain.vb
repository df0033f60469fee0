' Main window that runs JvLinkDL requests, converts the results with JvLinkRA and JvLinkTK into
' text files under DenPath, lists them, and passes the chosen item to the Excel_ output routines.
' On load the settings are opened and copied into the controls, each control handler writes its
' change straight back to appSettings, and closing copies the window geometry back before
' Confing_Close. ListBox1 picks the output kind. RACE_FILE fills ListView1 with the venue files
' for the year in NumericUpDown1. RACE_INFO fills ListView2 from the venue selected there. The
' index-based exports in Button9 run only after ListView2 has rows, so a venue or special-data
' list must be loaded first.
Imports System.IO
Imports JVDTLabLib

Public Class frmMain

    ' ウインドウサイズ変更
    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Minimized and maximized windows are sized by the system, so the fixed width and minimum
        ' height are applied only to a normal window.
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub
        If Me.WindowState = FormWindowState.Maximized Or Me.WindowState = FormWindowState.Minimized Then Exit Sub

        ' Width is fixed and height has a floor, in design units (6 x 12) scaled by the form's font.
        ' Setting them raises Resize again, but the second pass finds nothing to change.
        Dim scale As SizeF = CurrentAutoScaleDimensions
        Me.Width = CInt(755 * scale.Width / 6)
        If Me.Height < CInt(512 * scale.Height / 12) Then Me.Height = CInt(512 * scale.Height / 12)

    End Sub

    ''' <summary>
    ''' Location and height are copied into appSettings before Confing_Close runs, so that call sees
    ''' the final window geometry. End then stops the whole program, not just this form.
    ''' </summary>
    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        appSettings.Location = Me.Location
        appSettings.Height = Me.Height
        If Err.Number = 0 Then
            Confing_Close()
        End If
        End
    End Sub

    ''' <summary>
    ''' Confing_Open must run first because every later step reads appSettings. Main runs before the
    ''' folder check, and the location is restored only after any frmSET dialog has closed.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Confing_Open()
        Main()
        ' If either the DenPath folder or the xlsPath folder is missing, the settings dialog opens
        ' modally before the window is shown.
        If Directory.Exists(DenPath) = False Or Directory.Exists(xlsPath) = False Then
            frmSET.ShowDialog()
        End If
        Me.Location = appSettings.Location

        ' Assigning Height raises Resize, which raises a stored height below the minimum back up
        ' to it.
        Me.Height = appSettings.Height

        CheckBox1.Checked = appSettings.JraTosu
        ' Item positions 0 to 4 map to sikiUma, sikiWide, sikiTan2, sikiFuk3 and sikiTan3.
        ' CheckedListBox1_SelectedIndexChanged uses the same mapping, so the item order in the
        ' list must not change.
        If appSettings.sikiUma Then CheckedListBox1.SetItemChecked(0, True)
        If appSettings.sikiWide Then CheckedListBox1.SetItemChecked(1, True)
        If appSettings.sikiTan2 Then CheckedListBox1.SetItemChecked(2, True)
        If appSettings.sikiFuk3 Then CheckedListBox1.SetItemChecked(3, True)
        If appSettings.sikiTan3 Then CheckedListBox1.SetItemChecked(4, True)
        ' Only 0 and 1 are handled, so any other stored value leaves both radio buttons unchecked.
        ' Setting Checked raises CheckedChanged, which writes the same value back.
        Select Case appSettings.ExcelView
            Case 0
                RadioButton6.Checked = True
            Case 1
                RadioButton7.Checked = True
        End Select
        Me.Select()
    End Sub

    ''' <summary>
    ''' Unchecks every row of ListView2. Button2 does the reverse.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        For Each lvi As ListViewItem In ListView2.Items
            lvi.Checked = False
        Next
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        For Each lvi As ListViewItem In ListView2.Items
            lvi.Checked = True
        Next
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Err_Check()
    End Sub

    ' エクセル起動
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' Excel is launched only when no process named Excel is found, so a second click does not
        ' open another instance.
        Dim pArray() As Process = Process.GetProcessesByName("Excel")
        If pArray.Length = 0 = True Then
            System.Diagnostics.Process.Start("Excel")
        End If
    End Sub

    ' Excel 出力ボタン
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        ToolStripStatusLabel3.Text = ""
        ToolStripStatusLabel4.Text = ""

        ' These three outputs are chosen by the item text, not its index, and they read their own
        ' files, so they run even when ListView2 is empty.
        Select Case ListBox1.SelectedItem.ToString
            Case "騎手"
                Excel_Kisi(DenPath & "RCOV\Kisi.txt")
            Case "調教師"
                Excel_Chok(DenPath & "RCOV\Chok.txt")
            Case "スケジュール"
                ' The schedule file name is YS followed by the NumericUpDown1 value, in the
                ' DenPath root where Button8 places its results.
                Excel_SCH(DenPath & "YS" & NumericUpDown1.Value & ".txt")
        End Select

        ' From here on every output works from the rows in ListView2, so with no rows nothing more
        ' happens.
        If ListView2.Items.Count = 0 Then Exit Sub
        If SoftErr = True Then
            MessageBox.Show("JRA-VAN DataLab ユーザー専用です" & vbCrLf & vbCrLf & "インターネットエラー", SoftText, _
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' Only indices 0 to 7 and 11 have an export here. Any other index falls through with no
        ' action.
        Select Case ListBox1.SelectedIndex
            Case 0
                Excel_TOKU()
            Case 1
                Excel_TOKU_UMA()
            Case 2
                Excel_RACE()
            Case 3
                Excel_HYO()
            Case 4
                Excel_PAY()
            Case 5
                Excel_UMA_SEI()
            Case 6
                Excel_News()
            Case 7
                ' Odds output is the only export that receives the ExcelView choice made with
                ' RadioButton6 and RadioButton7.
                Excel_Odds(appSettings.ExcelView)
            Case 11
                Excel_Yosou()
        End Select
        Dim sheetStr As String() = {"特別レース", _
                                    "特別馬毎成績", _
                                    "開催レース(過去５走)", _
                                    "票数", _
                                    "払戻", _
                                    "馬毎成績(過去すべて)", _
                                    "HoseNews仔馬", _
                                    "速報オッズ", _
                                    "時系列ME", _
                                    "時系列JV", _
                                    "", _
                                    "調教師", _
                                    "騎手", _
                                    "スケジュール"}
    End Sub

    'データを変換してdataディレクトリに置いてください
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ' The user may create the missing RCOV folder. If they decline, the recheck below skips
        ' the whole download and conversion.
        If Directory.Exists(DenPath & "RCOV\") = False Then
            If MessageBox.Show(DenPath & "RCOV " & vbLf & _
                    "が見つかりません", SoftText, _
                            MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                MakePathAux(DenPath & "RCOV\")
            End If
        End If

        ToolStripStatusLabel3.Text = ""
        ToolStripStatusLabel4.Text = ""
        If Directory.Exists(DenPath & "RCOV\") <> False Then
            Dim mDir As String = DenPath & "RCOV\"

            Dim mFIL As String = "*.jra"

            ' 旧ファイル削除
            ToolStripStatusLabel3.Text = "旧データ削除。。。"
            ' Every .jra file in RCOV is deleted before the new requests, so only this run's files
            ' are left there.
            For Each FileGet As String In Directory.GetFiles(mDir, mFIL)
                File.Delete(FileGet)
            Next
            ToolStripStatusLabel3.Text = ""

            ' ＤＬ
            Dim tTime As DateTime = Now()
            ' Only the year comes from today; the rest of the key is the fixed text 0101000000, so
            ' every request starts from the first key of the current year.
            Dim KeyDate As String = Format(Today(), "yyyy0101000000")

            ' A new JvLinkDL is created for each data kind: RACE first, then RCOV.
            Dim jRCOV As JvLinkDL = New JvLinkDL
            jRCOV.JvOpen(KeyDate, "RACE", 2)
            jRCOV = Nothing
            jRCOV = New JvLinkDL
            jRCOV.JvOpen(KeyDate, "RCOV", 2)
            jRCOV = Nothing

            ' 変換
            DoEvents()

            Dim jvRA As JvLinkRA = New JvLinkRA
            ' Conversion runs after both requests and before RACE_FILE, so the refreshed ListView1
            ' shows the newly converted venue files.
            jvRA.Jv_RACE_Uma(False)
            jvRA = Nothing

            RACE_FILE()

            Dim TimeTaken As TimeSpan = Now() - tTime
            ToolStripStatusLabel3.Text = ""
            ' Elapsed time uses escaped colons in a TimeSpan format, so a run of 75 seconds shows
            ' as 00:01:15.
            ToolStripStatusLabel4.Text = "データ変換終了 " & TimeTaken.ToString("hh\:mm\:ss")
            System.GC.Collect()

        End If

    End Sub

    ''' <summary>
    ''' Requests only the RACE data with the same year-start key. It does no conversion and does not
    ''' refresh ListView1.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Dim tTime As DateTime = Now()
        ' ＤＬ
        Dim KeyDate As String = Format(Today(), "yyyy0101000000")

        Dim jRCOV As JvLinkDL = New JvLinkDL
        jRCOV.JvOpen(KeyDate, "RACE", 2)
        jRCOV = Nothing

        Dim TimeTaken As TimeSpan = Now() - tTime
        ToolStripStatusLabel3.Text = ""
        ToolStripStatusLabel4.Text = "データ変換終了 " & TimeTaken.ToString("hh\:mm\:ss")
    End Sub

    Private Sub RadioButton6_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton6.CheckedChanged
        If RadioButton6.Checked = True Then
            appSettings.ExcelView = 0
        End If
    End Sub

    Private Sub RadioButton7_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton7.CheckedChanged
        If RadioButton7.Checked = True Then
            appSettings.ExcelView = 1
        End If
    End Sub


    ' オッズ式別
    Private Sub CheckedListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckedListBox1.SelectedIndexChanged
        ' The selected index decides which flag is updated, and that flag takes the check state
        ' the item has at that moment.
        Dim i As Integer = CheckedListBox1.SelectedIndex
        Dim siki As String() = {"馬連", "ワイド", "馬単", "３連複", "３連単"}
        Select Case i
            Case 0
                appSettings.sikiUma = CheckedListBox1.GetItemChecked(i)
            Case 1
                appSettings.sikiWide = CheckedListBox1.GetItemChecked(i)
            Case 2
                appSettings.sikiTan2 = CheckedListBox1.GetItemChecked(i)
            Case 3
                appSettings.sikiFuk3 = CheckedListBox1.GetItemChecked(i)
            Case 4
                appSettings.sikiTan3 = CheckedListBox1.GetItemChecked(i)
        End Select

    End Sub

    ''' <summary>
    ''' Stored at once, so closing the form needs no extra step to keep it.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        appSettings.JraTosu = CheckBox1.Checked
    End Sub

    ''' <summary>
    ''' Changing the year rebuilds ListView1 from that year's folder.
    ''' </summary>
    Private Sub NumericUpDown1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDown1.ValueChanged
        RACE_FILE()
    End Sub

    ''' <summary>
    ''' Changing ComboBox1 narrows or widens the ListView1 file filter.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        RACE_FILE()
    End Sub


    ' 開催場所
    Private Sub RACE_FILE()
        ' Lists the RA.txt files in DenPath\Den\<year>\. If that folder does not exist, the method
        ' exits and leaves ListView1 as it was.
        Dim mYY As String = NumericUpDown1.Value.ToString
        Dim mDen As String = DenPath & "Den\" & mYY & "\"
        If Directory.Exists(mDen) = False Then Exit Sub
        ' The filter prefix is the year followed by the ComboBox1 index as two digits. For
        ' example, index 3 gives the year then 03, and only file names whose first six characters
        ' match are kept.
        Dim mMD As String = mYY & ComboBox1.SelectedIndex.ToString("00")

        Dim mFIL As String = "*RA.txt"

        With ListView1
            ' ListView1 is cleared only after the folder check passes, so a missing year keeps the
            ' previous list on screen.
            .Items.Clear()
            For Each FileGet As String In Directory.GetFiles(mDen, mFIL)
                ' Index 0 disables the prefix filter, and every RA.txt file in the folder is
                ' listed.
                If ComboBox1.SelectedIndex > 0 Then
                    mYY = Path.GetFileName(FileGet)
                    If cLeft(mYY, 6) = mMD Then
                        ' InStr is 1-based, so its position minus one is the length of the name
                        ' before RA.txt. The row text is that bare prefix, which RACE_INFO later
                        ' extends with other suffixes.
                        mYY = cLeft(mYY, InStr(mYY, "RA.txt") - 1)
                        .Items.Add(mYY)
                    End If
                Else
                    mYY = Path.GetFileName(FileGet)
                    mYY = cLeft(mYY, InStr(mYY, "RA.txt") - 1)
                    .Items.Add(mYY)
                End If
            Next
            'ListView1の列のクリックされた所でソート
            .ListViewItemSorter = New ListViewItemComparer(0, 1)
            '列ソート解除
            .ListViewItemSorter = Nothing
        End With
    End Sub


    Private Sub ListView1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged

    End Sub

    ' 開催場所
    Private Sub ListView1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView1.Click
        ' Clicking a venue reloads ListView2 for whatever output kind ListBox1 currently shows.
        RACE_INFO()
    End Sub

    ''' <summary>
    ''' Double-clicking exports the current venue data directly for indices 2 and 5. It skips the
    ''' empty-list and SoftErr checks that Button9 makes.
    ''' </summary>
    Private Sub ListBox1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.DoubleClick
        Select Case ListBox1.SelectedIndex
            Case 2
                Excel_RACE()
            Case 5
                Excel_UMA_SEI()
        End Select

    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        ' The button caption shows the chosen output name, and the index is saved as ExcelSheet.
        Button9.Text = " " & ListBox1.SelectedItem.ToString & vbCrLf & "出  力"
        appSettings.ExcelSheet = ListBox1.SelectedIndex
        ' Indices 0 and 1 take their rows from TCOV\TK.txt and need no venue. Every other index
        ' clears ListView2 and reloads it from the selected venue.
        If ListBox1.SelectedIndex <= 1 Then
            Dim tok As New vTOK
            tok.Excel_ListView(DenPath & "TCOV\TK.txt")
            tok = Nothing
        Else
            ListView2.Items.Clear()
            RACE_INFO()
        End If
    End Sub

    ''' <summary>
    ''' Builds the path of the selected venue's files and lets the viewer class for the current
    ''' ListBox1 index fill ListView2.
    ''' </summary>
    Private Sub RACE_INFO()
        Dim Indx As Integer = 0
        Dim selText As String = ""
        With ListView1
            For i As Integer = 0 To .Items.Count - 1
                ' Only the first selected row is used, even if several are selected.
                If .Items(i).Selected = True Then
                    Indx = i
                    selText = .Items(i).Text
                    Exit For
                End If
            Next
        End With
        ' With no venue selected, ListView2 is left unchanged and the status label is not updated.
        If selText = "" Then Exit Sub

        ' The base path is DenPath\Den\<year>\<venue name>, and each branch appends its own suffix
        ' such as RA.txt or H1.txt.
        Dim path As String = DenPath & "Den\" & NumericUpDown1.Value.ToString & "\" & selText

        ' The ElseIf order matters. Indices 3, 4 and 7 pick their own file suffix, and the final
        ' branch takes every other index above 1. Indices 0 and 1 load nothing here; they are
        ' filled from TK.txt when selected in ListBox1.
        If ListBox1.SelectedIndex = 3 Then
            Dim hyo As New vHyo
            hyo.Excel_ListView(path & "H1.txt")
            hyo = Nothing
        ElseIf ListBox1.SelectedIndex = 4 Then
            Dim pay As New vPay
            pay.Excel_ListView(path & "HR.txt")
            pay = Nothing
        ElseIf ListBox1.SelectedIndex = 7 Then
            Dim odd As New vWak
            odd.Excel_ListView(path & "O1.txt")
            odd = Nothing
        ElseIf ListBox1.SelectedIndex > 1 Then
            Dim ra As New vDen
            ra.Excel_ListView(path & "RA.txt")
            ra = Nothing

        End If

        ' The status bar shows which venue the current ListView2 rows came from.
        ToolStripStatusLabel3.Text = selText

        Dim mFILE As String() = {"特別レース", _
                                 "特別馬毎成績", _
                                 "開催レース(過去５走)", _
                                 "票数", _
                                 "払戻", _
                                 "馬毎成績(過去すべて)", _
                                 "HoseNews仔馬", _
                                 "確定オッズ", _
                                 "速報オッズ", _
                                 "時系列ME", _
                                 "時系列JV", _
                                 "調教師", _
                                 "騎手", _
                                 "スケジュール"}

    End Sub

    ''' <summary>
    ''' The file dialog is offered only if the year folder holds at least one KS.txt file. Otherwise
    ''' the menu item does nothing.
    ''' </summary>
    Private Sub 騎手過去ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 騎手過去ToolStripMenuItem.Click
        Dim mFIL As String = ""
        Dim mDen As String = DenPath & "Den\" & NumericUpDown1.Value & "\"
        For Each FileGet As String In Directory.GetFiles(mDen, "*KS.txt")
            mFIL = Path.GetFileName(FileGet) : Exit For
        Next

        If mFIL = "" Then Exit Sub
        Dim mFILO As New OpenFileDialog()
        With mFILO
            ' The wildcard file name and the initial folder make the dialog open on the KS.txt
            ' files of the current year.
            .FileName = "*KS.txt"
            .InitialDirectory = mDen
            .Filter = "JRA-VANファイル(*KS.txt;*.txt)|*KS.txt;*.txt|すべてのファイル(*.*)|*.*"
            If .ShowDialog() = DialogResult.OK Then
                Excel_Kisi(.FileName)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Works the same way as the jockey menu, but for CH.txt files, and passes the chosen file to
    ''' Excel_Chok.
    ''' </summary>
    Private Sub 調教師過去ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 調教師過去ToolStripMenuItem.Click
        Dim mFIL As String = ""
        Dim mDen As String = DenPath & "Den\" & NumericUpDown1.Value & "\"
        For Each FileGet As String In Directory.GetFiles(mDen, "*CH.txt")
            mFIL = Path.GetFileName(FileGet) : Exit For
        Next

        If mFIL = "" Then Exit Sub
        Dim mFILO As New OpenFileDialog()
        With mFILO
            .FileName = "*CH.txt"
            .InitialDirectory = mDen
            .Filter = "JRA-VANファイル(*CH.txt;*.txt)|*CH.txt;*.txt|すべてのファイル(*.*)|*.*"
            If .ShowDialog() = DialogResult.OK Then
                Excel_Chok(.FileName)
            End If
        End With
    End Sub

    Private Sub エクセルマクロファイルToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles エクセルマクロファイルToolStripMenuItem.Click
        ' Opens the macro workbook named after SoftName in the application folder with its
        ' associated program.
        System.Diagnostics.Process.Start(AppPath() & SoftName & ".xlsm")
    End Sub

    Private Sub 閉じるXToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 閉じるXToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub 初期設定ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 初期設定ToolStripMenuItem.Click
        frmSET.ShowDialog()
    End Sub

    Private Sub 設定ファイルToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 設定ファイルToolStripMenuItem.Click
        If File.Exists(AppPath() & SoftName & ".ini.config") = True Then
            ' The path is wrapped in quotes so that a folder name with spaces reaches Notepad as
            ' one argument.
            System.Diagnostics.Process.Start("Notepad", """" & AppPath() & SoftName & ".ini.config" & """")
        End If
    End Sub

    ' スケジュールＤＬ
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        If Directory.Exists(DenPath) = False Then
            If MessageBox.Show(DenPath & vbLf & _
                    "が見つかりません", SoftText, _
                            MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                MakePathAux(DenPath)
            End If
        End If
        ToolStripStatusLabel3.Text = ""
        ToolStripStatusLabel4.Text = ""
        If Directory.Exists(DenPath) <> False Then
            ' DayOfWeek counts from Sunday as 0, so the offset moves to the Friday of the current
            ' week. For example, Wednesday gives 2 and Saturday gives -1.
            Dim dayOffset As Integer = 5 - Today.DayOfWeek

            Dim tTime As DateTime = Now()
            ' Only the year of that Friday reaches the key. The offset therefore changes the
            ' result only when that Friday falls in another year than today.
            Dim KeyDate As String = Today.AddDays(dayOffset).ToString("yyyy0101000000")
            Dim jYSCH As JvLinkDL = New JvLinkDL
            jYSCH.JvOpen(KeyDate, "YSCH", 1)
            jYSCH = Nothing

            Dim TimeTaken As TimeSpan = Now() - tTime
            ToolStripStatusLabel3.Text = ""
            ToolStripStatusLabel4.Text = "データ変換終了 " & TimeTaken.ToString("hh\:mm\:ss")

        End If
    End Sub

    ''' <summary>
    ''' Requests TOKU and then TCOV with the year-start key, converts them with JvLinkTK, and
    ''' reloads ListView2 from TCOV\TK.txt.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        If Directory.Exists(DenPath & "TCOV\") = False Then
            If MessageBox.Show(DenPath & "TCOV " & vbLf & _
                    "が見つかりません", SoftText, _
                            MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                MakePathAux(DenPath & "TCOV\")
            End If
        End If
        ToolStripStatusLabel3.Text = ""
        ToolStripStatusLabel4.Text = ""
        If Directory.Exists(DenPath & "TCOV\") <> False Then
            Dim tTime As DateTime = Now()
            Dim KeyDate As String = Format(Today(), "yyyy0101000000")

            ' 特別データページング('14/01/04Sat 新特別データ追加登録)
            Dim jTOKU As JvLinkDL = New JvLinkDL
            jTOKU.JvOpen(KeyDate, "TOKU", 2)
            jTOKU = Nothing
            ' 特別データ過去分ページング
            Dim jTCOV As JvLinkDL = New JvLinkDL
            jTCOV.JvOpen(KeyDate, "TCOV", 2)
            jTCOV = Nothing

            '変換
            DoEvents()
            ' Conversion must follow both requests, and TK.txt is read only after conversion so
            ' the list reflects the new data.
            Dim jvTK As JvLinkTK = New JvLinkTK
            jvTK.Jv_RACE_Uma()
            jvTK = Nothing

            Dim tok As New vTOK
            tok.Excel_ListView(DenPath & "TCOV\TK.txt")
            tok = Nothing

            Dim TimeTaken As TimeSpan = Now() - tTime
            ToolStripStatusLabel3.Text = ""
            ToolStripStatusLabel4.Text = "データ変換終了 " & TimeTaken.ToString("hh\:mm\:ss")
            System.GC.Collect()

        End If


    End Sub

    Private Sub ホームページToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ホームページToolStripMenuItem.Click
        System.Diagnostics.Process.Start("http://homepage.example/")
    End Sub

    Private Sub 説明ファイルToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 説明ファイルToolStripMenuItem.Click
        System.Diagnostics.Process.Start(AppPath() & SoftName & ".txt")
    End Sub

    Private Sub 開くToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 開くToolStripMenuItem.Click
        System.Diagnostics.Process.Start(AppPath() & SoftName & ".htm")
    End Sub

    Private Sub JVLINK設定内容ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles JVLINK設定内容ToolStripMenuItem.Click
        ' Opens the JVLink settings dialog, then releases the COM reference explicitly instead of
        ' leaving it to garbage collection.
        Dim objJVLink As JVLink = New JVLink
        objJVLink.JVSetUIProperties()
        If System.Runtime.InteropServices.Marshal.IsComObject(objJVLink) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objJVLink)
        objJVLink = Nothing
    End Sub

    Private Sub データ更新スケジュールToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles データ更新スケジュールToolStripMenuItem.Click
        System.Diagnostics.Process.Start("http://jra-van.jp/dlb/sft/jv.html")
    End Sub

    Private Sub JVLINKインストールサイトToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles JVLINKインストールサイトToolStripMenuItem.Click
        System.Diagnostics.Process.Start("http://jra-van.jp/dlb/ddata.html")
    End Sub

    ''' <summary>
    ''' Reruns only the JvLinkTK conversion and the TK.txt reload on data already in place, without
    ''' any new request.
    ''' </summary>
    Private Sub 特別データ変換ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles 特別データ変換ToolStripMenuItem.Click
        ToolStripStatusLabel3.Text = ""
        ToolStripStatusLabel4.Text = ""
        If Directory.Exists(DenPath & "TCOV\") <> False Then
            Dim tTime As DateTime = Now()

            Dim jvTK As JvLinkTK = New JvLinkTK
            jvTK.Jv_RACE_Uma()
            jvTK = Nothing
            Dim tok As New vTOK
            tok.Excel_ListView(DenPath & "TCOV\TK.txt")
            tok = Nothing

            Dim TimeTaken As TimeSpan = Now() - tTime
            ToolStripStatusLabel3.Text = ""
            ToolStripStatusLabel4.Text = "データ変換終了 " & TimeTaken.ToString("hh\:mm\:ss")
            System.GC.Collect()

        End If
    End Sub

    ''' <summary>
    ''' Reruns only the JvLinkRA conversion and the ListView1 refresh, without deleting old files or
    ''' making new requests.
    ''' </summary>
    Private Sub 今週データ変換ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles 今週データ変換ToolStripMenuItem.Click
        ToolStripStatusLabel3.Text = ""
        ToolStripStatusLabel4.Text = ""
        If Directory.Exists(DenPath & "RCOV\") <> False Then
            Dim tTime As DateTime = Now()

            Dim jvRA As JvLinkRA = New JvLinkRA
            jvRA.Jv_RACE_Uma(False)
            jvRA = Nothing

            ' 変換
            DoEvents()
            RACE_FILE()
            Dim TimeTaken As TimeSpan = Now() - tTime
            ToolStripStatusLabel3.Text = ""
            ToolStripStatusLabel4.Text = "データ変換終了 " & TimeTaken.ToString("hh\:mm\:ss")

        End If

    End Sub

End Class
