Imports ClosedXML.Excel
Imports PrizeWinner

''' <summary>
''' 特別レース, 特別馬毎成績, 払戻, 調教師, 騎手, スケジュール and the past jockey and trainer menus,
''' each on small files the test makes, read back from the saved workbook.
''' </summary>
Public Class SpecialAndStaffExportTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each one gets its own form reference and its
    ''' own folder tree.
    ''' </summary>
    Private f As frmMain
    Private root As String

    Public Sub New()
        f = MainForm()
        root = NewFolders()
        ' AppPath() is xunit's shadow-copy folder: the workbook shipped beside the exe goes there anew.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PrizeWinner.xlsm"), AppPath() & "PrizeWinner.xlsm", True)
    End Sub

    ''' <summary>
    ''' Joins the given parts under the test's data folder, e.g. Data("TCOV", "TK.txt") gives
    ''' root\data\TCOV\TK.txt.
    ''' </summary>
    Private Function Data(ParamArray parts As String()) As String
        Return Path.Combine({root, "data"}.Concat(parts).ToArray())
    End Function

    ''' <summary>
    ''' Trims the cell text, so the assertions compare values without padding.
    ''' </summary>
    Private Shared Function Cell(book As XLWorkbook, sheet As String, address As String) As String
        Return book.Worksheet(sheet).Cell(address).GetString().Trim()
    End Function

    ''' <summary>
    ''' One special race at 中山 (芝 2000) whose runners' past runs, each "horse digit, date", were
    ''' jump races, with their RA, SE, UM and course record, listed in ListView2 from TK.txt as the
    ''' special-race list does.
    ''' </summary>
    Private Sub SpecialRace(item As Integer, ParamArray runs As String())
        Dim names As String() = {"HORSE ONE", "HORSE TWO", "HORSE THREE"}
        ' The runner count is the highest horse digit among the runs. For "120131222", "320131222"
        ' it is 3, and it can be at most 3 because names has three entries.
        Dim runners As Integer = runs.Max(Function(r) CInt(Left(r, 1)))
        Dim tk As String = Rec(21655, 1, "TK7", 12, "20140105060101115", 29, "0123",
                               33, "NAKAYAMA KINEN", 637, "200017", 653, runners.ToString("000"))
        Dim horses As New List(Of String)
        For n As Integer = 1 To runners
            ' Each runner's block starts 70 columns after the previous one. For n = 1 the number
            ' and name go at 656 and the trainer part at 707, and the horse id ends in n so that
            ' SE and UM match.
            tk = Rec(21655, 1, tk, 586 + 70 * n, n.ToString("000") & "201010000" & n & names(n - 1), 637 + 70 * n, "1101001TRAINER 550")
            horses.Add(Rec(1572, 1, "UM", 12, "201010000" & n, 39, "20100401", 1021, "000060000000020000",
                           1057, "000600000000200000", 1075, "002000000008000000",
                           1111, "002000000004000000", 1219, "000000000004000000"))
        Next
        WriteLines(Data("TCOV", "TK.txt"), tk)
        ' Each run string splits into its horse digit (Left) and its race date (Mid from 2). One
        ' SE record and one RA record are written per run, so runs repeated in the arguments
        ' produce repeated records.
        WriteLines(Data("TCOV", "SE.jra"), runs.Select(Function(r) Rec(553, 1, "SE7", 12, Mid(r, 2) & "06050811101" & "201010000" & Left(r, 1),
                   335, "01", 364, "01")).ToArray())
        WriteLines(Data("TCOV", "RA.jra"), runs.Select(Function(r) Rec(1270, 1, "RA7", 12, Mid(r, 2) & "060508", 26, "11",
                   698, "3000", 706, "51", 882, "01")).ToArray())
        WriteLines(Data("TCOV", "UM.jra"), horses.ToArray())
        ' The course record supplies the time shown in Q3 and the date shown in A1 of the runners
        ' sheet.
        WriteLines(Data("TCOV", "RC.txt"), Rec(499, 1, "RC", 13, "20091227", 21, "06", 29, "0000", 96, "2000172", 103, "2002"))
        f.ListBox1.SelectedIndex = item
        ' ListView2 is filled from TK.txt the same way the special-race list fills it, which is
        ' what Button9 then exports.
        Call New vTOK().Excel_ListView(DenPath & "TCOV\TK.txt")
    End Sub

    <Fact>
    Sub SpecialRaceSheetRatesPrizeByTheRaceTrackNotThePastRun()
        SpecialRace(0, "120131222")
        Raise(f, "Button9_Click")
        ' The export unticks each race it has written.
        Assert.False(f.ListView2.Items(0).Checked)
        Using book As New XLWorkbook(Path.Combine(root, "xls", "2014", "20140105中山RA.xlsx"))
            Assert.Equal("中山", Cell(book, "11R", "A1"))
            Assert.Equal("NAKAYAMA KINEN", Cell(book, "11R", "C3"))
            Assert.Equal("2002", Cell(book, "11R", "Q3"))
            Assert.Equal("HORSE ONE", Cell(book, "11R", "C7"))
            ' The past run: its course from SE, its track and distance from RA.
            Assert.Equal("中山", Cell(book, "11R", "AH7"))
            Assert.Equal("障3000", Cell(book, "11R", "AL7"))
            ' A flat race: flat prize 600000 over 10 - 4 jump starts over age 4, flat 本賞金.
            Assert.Equal("25,000", Cell(book, "11R", "M7"))
            Assert.Equal("1", Cell(book, "11R", "L7"))
            Assert.Equal("000060000", Cell(book, "11R", "JS7"))
        End Using
    End Sub

    <Fact>
    Sub SpecialRaceSheetFindsThePastRunsOfEachRunnerAfterOneEnteredInTwoRaces()
        ' Horse 2's two runs, newest first, stand again after horse 3's (its entry in another race).
        SpecialRace(0, "120131222", "220131222", "220131124", "320131222", "220131222", "220131124")
        Raise(f, "Button9_Click")
        Using book As New XLWorkbook(Path.Combine(root, "xls", "2014", "20140105中山RA.xlsx"))
            ' Horse 2 has two past runs, so its third past-run column stays empty.
            Assert.Equal({"HORSE TWO", "中山", "中山", ""}, {"C8", "AH8", "BG8", "CF8"}.Select(Function(c) Cell(book, "11R", c)))
            ' The past run on 2013/12/22 lies 14 days before the race on 2014/01/05, which gives
            ' "2週".
            Assert.Equal({"HORSE THREE", "中山", "2週"}, {"C9", "AH9", "G9"}.Select(Function(c) Cell(book, "11R", c)))
        End Using
    End Sub

    <Fact>
    Sub SpecialRunnersSheetListsEachRunnersPastRuns()
        SpecialRace(1, "120131222")
        Raise(f, "Button9_Click")
        Using book As New XLWorkbook(Path.Combine(root, "xls", "2014", "20140105中山UM.xlsx"))
            Assert.Equal("中山", Cell(book, "11R", "C1"))
            ' The date comes from the course record, not from the race.
            Assert.Equal("2009/12/27", Cell(book, "11R", "A1"))
            Assert.Equal("HORSE ONE", Cell(book, "11R", "E7"))
            Assert.Equal("25,000", Cell(book, "11R", "A7"))
            Assert.Equal("HORSE ONE", Cell(book, "11R", "A10"))
            Assert.Equal("2013/12/22", Cell(book, "11R", "A12"))
            Assert.Equal("障3000", Cell(book, "11R", "I12"))
        End Using
    End Sub

    <Fact>
    Sub PayoutsOfTheChosenMeetingGoToTheirSheet()
        WriteLines(Data("Den", "2014", "20140105HR.txt"), Rec(717, 1, "HR2", 12, "2014010506010111", 28, "16",
                   63, "1", 103, "0300000045002", 142, "0300000015001", 246, "0307000001230005"))
        f.NumericUpDown1.Value = 2014
        f.ListView1.Items.Add("20140105").Selected = True
        f.ListBox1.SelectedIndex = 4
        Raise(f, "ListView1_Click")
        Raise(f, "Button9_Click")
        ' The payouts go into the copy of PrizeWinner.xlsm made by the constructor, not into a new
        ' workbook per meeting.
        Using book As New XLWorkbook(AppPath() & "PrizeWinner.xlsm")
            Assert.Equal("2014/01/05", Cell(book, "払戻", "A2"))
            Assert.Equal("中山", Cell(book, "払戻", "B2"))
            Assert.Equal("3", Cell(book, "払戻", "F2"))
            Assert.Equal("450", Cell(book, "払戻", "K2"))
            Assert.Equal("150", Cell(book, "払戻", "Q2"))
            Assert.Equal("1230", Cell(book, "払戻", "AO2"))
            Assert.Equal("5", Cell(book, "払戻", "ER2"))
        End Using
    End Sub

    Private Shared Function Trainer() As String
        Return Rec(3860, 1, "CH", 12, "01001", 34, "19600501TRAINER ONE", 216, "2013122206", 230, "11",
                   749, "000012", 767, "000005000003000001")
    End Function

    Private Shared Function Jockey() As String
        Return Rec(4171, 1, "KS", 12, "01126", 34, "19690329JOCKEY ONE", 527, "2013122206", 541, "11",
                   1060, "000012", 1078, "000005000003000001")
    End Function

    ''' <summary>
    ''' Only one record is written, so row 4 must stay empty. The code column carries a C prefix for
    ''' trainers and a K prefix for jockeys.
    ''' </summary>
    Private Shared Sub AssertStaffRow(sheet As String, name As String, code As String, birth As String)
        Using book As New XLWorkbook(AppPath() & "PrizeWinner.xlsm")
            Assert.Equal(name, Cell(book, sheet, "B3"))
            Assert.Equal(code, Cell(book, sheet, "E3"))
            Assert.Equal(birth, Cell(book, sheet, "F3"))
            Assert.Equal("000012", Cell(book, sheet, "M3"))
            Assert.Equal("9", Cell(book, sheet, "P3"))
            Assert.Equal("2013/12/22", Cell(book, sheet, "IK3"))
            Assert.Equal("中山", Cell(book, sheet, "IL3"))
            Assert.Equal("", Cell(book, sheet, "B4"))
        End Using
    End Sub

    <Fact>
    Sub TrainersFromThisWeeksDownloadGoToTheirSheet()
        ' Trainers are read from this week's download folder, RCOV, not from the year folder.
        WriteLines(Data("RCOV", "Chok.txt"), Trainer())
        f.ListBox1.SelectedIndex = 8
        Raise(f, "Button9_Click")
        AssertStaffRow("調教師", "TRAINER ONE", "C01001", "1960/05/01")
    End Sub

    <Fact>
    Sub JockeysFromThisWeeksDownloadGoToTheirSheet()
        WriteLines(Data("RCOV", "Kisi.txt"), Jockey())
        f.ListBox1.SelectedIndex = 9
        Raise(f, "Button9_Click")
        AssertStaffRow("騎手", "JOCKEY ONE", "K01126", "1969/03/29")
    End Sub

    <Fact>
    Sub PastMenusLookInTheYearsFolderAndExportTheChosenFile()
        f.NumericUpDown1.Value = 2014
        Directory.CreateDirectory(Data("Den", "2014"))
        ' With no *KS.txt / *CH.txt in Den\2014\ each menu ends before its file dialog.
        Raise(f, "騎手過去ToolStripMenuItem_Click")
        Raise(f, "調教師過去ToolStripMenuItem_Click")
        WriteLines(Data("Den", "2014", "20140105KS.txt"), Jockey())
        ' With the dialog skipped, the export routine is called with the file the dialog would
        ' have chosen.
        Excel_Kisi(DenPath & "Den\2014\20140105KS.txt")
        AssertStaffRow("騎手", "JOCKEY ONE", "K01126", "1969/03/29")
        WriteLines(Data("Den", "2014", "20140105CH.txt"), Trainer())
        Excel_Chok(DenPath & "Den\2014\20140105CH.txt")
        AssertStaffRow("調教師", "TRAINER ONE", "C01001", "1960/05/01")
    End Sub

    <Fact>
    Sub ScheduleOfTheYearGoesToItsSheet()
        WriteLines(Path.Combine(root, "data", "YS2014.txt"),
                   Rec(380, 1, "YS", 12, "20140105060101", 26, "1", 27, "0123NAKAYAMA KINPAI", 129, "063C", 139, "200017"),
                   Rec(380, 1, "YS", 12, "20140111060102", 26, "6"))
        f.NumericUpDown1.Value = 2014
        f.ListBox1.SelectedIndex = 10
        Raise(f, "Button9_Click")
        Using book As New XLWorkbook(AppPath() & "PrizeWinner.xlsm")
            Assert.Equal("2014/01/05", Cell(book, "ｽｹｼﾞｭｰﾙ", "A2"))
            Assert.Equal("中山", Cell(book, "ｽｹｼﾞｭｰﾙ", "C2"))
            Assert.Equal("NAKAYAMA KINPAI", Cell(book, "ｽｹｼﾞｭｰﾙ", "I2"))
            Assert.Equal("G3", Cell(book, "ｽｹｼﾞｭｰﾙ", "H2"))
            Assert.Equal("2000", Cell(book, "ｽｹｼﾞｭｰﾙ", "K2"))
            Assert.Equal("2014/01/11", Cell(book, "ｽｹｼﾞｭｰﾙ", "A3"))
            Assert.Equal("平場", Cell(book, "ｽｹｼﾞｭｰﾙ", "F3"))
        End Using
    End Sub

    <Fact>
    Sub ScheduleRecordGivesItsCreationDate()
        Dim sch As New vSch
        ' MakeDate takes the date at column 4, the creation date, rather than the race day at
        ' column 12.
        sch.Jv_DATA(Rec(380, 1, "YS1", 4, "20131220", 12, "20140105"))
        Assert.Equal("2013/12/20", sch.MakeDate())
    End Sub
End Class
