' Startup entry point: it stops the program after a fixed cutoff date, fills the main form's
' pickers, list boxes, status bar and two list views, and then opens a short JV-Link session. That
' session checks whether the user may use the data service. A JVInit result of -301, -302 or -303
' ends the program, as does the same result from the test JVRTOpen. A JVRTOpen result of -413 only
' warns and sets SoftErr. The last return code is shown in the status bar.
Option Explicit On
Imports JVDTLabLib

Module オープン
    ''' <summary>
    ''' AppPath() is joined to the file name with no separator added here.
    ''' </summary>
    Private strFILE As String = AppPath() & "PrizeWinner.ini.config"
    Public SoftVersion As String = " ver " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Revision
    Public SoftName As String = "PrizeWinner"
    Public SoftText As String = "PrizeWinner for JRA-VAN ( Excel xlsx )" & SoftVersion
    Public SoftID As String = "SOFTWARE_ID_PLACEHOLDER"
    ''' <summary>
    ''' Set to True only when JVRTOpen returns -413, in which case startup continues instead of
    ''' ending.
    ''' </summary>
    Public SoftErr As Boolean = False

    Public OdzPath As String
    Public DenPath As String
    Public xlsPath As String

    Sub Main()

        Dim intCnt As Integer = 0
        Dim intCnt2 As Integer = 0
        Dim jvLink As JVLink
        Dim rtn As Integer = 0

        ' The five bet types go into CheckedListBox1 in this order, so an item's index follows
        ' this array.
        Dim sWak() As String = {"馬連", "ワイド", "馬単", "３連複", "３連単"}

        Dim MyTip As New Windows.Forms.ToolTip()

        ' This runs before any form setup, so an expired copy shows nothing but the upgrade
        ' message before ending.
        If Today > #12/31/2016# Then
            MessageBox.Show("最新版へバージョンアップしてください", SoftText, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End
        End If

        DoEvents()

        ' ----------------------- frmMain --------------------------
        With frmMain
            .Text = SoftText
            .CheckedListBox1.Items.AddRange(sWak)
            .CheckBox1.Text = "(表)頭数固定出力" & vbCrLf & "１８頭未満有効"
            .GroupBox5.Text = "エクセル （リストダブルクリック）"

            '年コンボ
            .NumericUpDown1.ReadOnly = True
            ' The year picker spans 1986 to next year and starts on the current year; ReadOnly
            ' stops typed entry, but the arrows still work.
            .NumericUpDown1.Minimum = 1986
            .NumericUpDown1.Maximum = Year(Today) + 1
            .NumericUpDown1.Value = Year(Today)
            '月コンボ
            .ComboBox1.Items.Add("全月")
            For intCnt = 1 To 12
                .ComboBox1.Items.Add(Format(intCnt, "00月"))
            Next
            .ComboBox1.SelectedIndex = Month(Today)


            ' The twelve entries are addressed by index, and the saved ExcelSheet setting restores
            ' one of them, so reordering them changes what a saved index selects.
            Dim sYDat() As String = {"特別レース", "特別馬毎成績" _
                                            , "開催レース(過去５走)", "票数", "払戻" _
                                            , "馬毎成績(過去すべて)", "HoseNews仔馬" _
                                            , "確定オッズ", "調教師", "騎手" _
                                            , "スケジュール", "賞金予想"}
            .ListBox1.Items.AddRange(sYDat)
            ' The stored index must lie between 0 and 11, because any other value makes the
            ' assignment throw.
            .ListBox1.SelectedIndex = App設定.appSettings.ExcelSheet

            ' AutoSize is turned off so the fixed widths set below take effect.
            .ToolStripStatusLabel1.AutoSize = False
            .ToolStripStatusLabel2.AutoSize = False
            .ToolStripStatusLabel3.AutoSize = False
            .ToolStripStatusLabel4.AutoSize = False
            .ToolStripStatusLabel1.Width = 80
            .ToolStripStatusLabel2.Width = 180
            .ToolStripStatusLabel3.Width = 180
            .ToolStripStatusLabel4.Width = 180


            .ToolStripStatusLabel4.BorderSides = ToolStripStatusLabelBorderSides.All
            .ToolStripStatusLabel1.BorderSides = ToolStripStatusLabelBorderSides.All
            .ToolStripStatusLabel2.BorderSides = ToolStripStatusLabelBorderSides.All
            .ToolStripStatusLabel3.BorderSides = ToolStripStatusLabelBorderSides.All
            .ToolStripStatusLabel4.BorderSides = ToolStripStatusLabelBorderSides.All
            .ToolStripStatusLabel1.Text = String.Empty
            .ToolStripStatusLabel2.Text = String.Empty
            .ToolStripStatusLabel3.Text = String.Empty
            .ToolStripStatusLabel4.Text = String.Empty
            .ToolStripStatusLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            .ToolStripStatusLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            .ToolStripStatusLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            .ToolStripStatusLabel4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft

        End With

        ' ----------------------- frmMain ----------------------------
        With frmMain.ListView1
            .View = View.Details
            .FullRowSelect = True
            .HotTracking = True
            .HoverSelection = True
            .Columns.Clear()
            .Columns.Add("開催日", 120, HorizontalAlignment.Center)
        End With

        ' ----------------------- frmMain --------------------------
        With frmMain.ListView2
            .View = View.Details
            .FullRowSelect = True
            .HotTracking = True
            .HoverSelection = True
            ' Checkboxes let the user tick individual races in the race list.
            .CheckBoxes = True
            .Columns.Clear()
            .Columns.Add("馬場", 60, HorizontalAlignment.Center)
            .Columns.Add("Ｒ", 30, HorizontalAlignment.Center)
            .Columns.Add("条件", 70, HorizontalAlignment.Center)
            .Columns.Add("特別", 100, HorizontalAlignment.Left)
            .Columns.Add("頭数", 45, HorizontalAlignment.Center)
            .Columns.Add("距離", 65, HorizontalAlignment.Center)
            .Columns.Add("発走", 50, HorizontalAlignment.Center)
            .Columns.Add("開催日", 110, HorizontalAlignment.Center)
            .Columns.Add("Start", 60, HorizontalAlignment.Center)
            .Columns.Add("Fin", 60, HorizontalAlignment.Center)
        End With
        DoEvents()

        'jvlink 接続

        jvLink = New JVLink
        ' The return code from JVInit is checked first; the codes listed below end the program
        ' before any data request is made.
        rtn = jvLink.JVInit(SoftID)
        With frmMain
            .ToolStripStatusLabel1.Text = "Jv保存先 " & jvLink.m_savepath & "\"
            .ToolStripStatusLabel1.Text = " JV ver " & jvLink.m_JVLinkVersion
        End With
        Select Case rtn
            Case -301, -302, -303
                MessageBox.Show("JRA-VAN DataLab ユーザー専用です", SoftText, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End
        End Select

        ' The format yields the current year followed by a literal 0101. The stream is closed
        ' right away because only the return code is needed.
        rtn = jvLink.JVRTOpen("0B12", Today.ToString("yyyy0101"))
        jvLink.JVClose()

        Select Case rtn
            Case -301, -302, -303
                MessageBox.Show("JRA-VAN DataLab ユーザー専用です", SoftText, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End
            ' Unlike the codes above, -413 shows the same warning but leaves the program running,
            ' with SoftErr recording the state.
            Case -413
                MessageBox.Show("JRA-VAN DataLab ユーザー専用です", SoftText, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                SoftErr = True
        End Select

        ' Releasing the COM object here means the JV-Link instance is not held while the form is
        ' in use.
        If System.Runtime.InteropServices.Marshal.IsComObject(jvLink) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(jvLink)
        jvLink = Nothing

        ' The code shown is the final JVRTOpen result, which overwrote the JVInit result, and
        ' Jv受渡.JvErrNumber turns it into text.
        frmMain.ToolStripStatusLabel3.Text = Jv受渡.JvErrNumber(rtn)

    End Sub

End Module
