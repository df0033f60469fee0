Imports ClosedXML.Excel
Imports PrizeWinner

''' <summary>確定オッズ (ListBox1 item 7): Button9 writes one workbook per race from the six odds files.</summary>
Public Class OddsTests
    ''' <summary>
    ''' Race 11 (表) or 12 (一覧: Excel keeps the other's book open under its name) at 中山 on
    ''' 2016-12-25 with 3 runners in files O1 to O6 (馬単's file has race 10 only), listed in
    ''' ListView2 as the user lists it; returns the workbook that Button9 writes.
    ''' </summary>
    Private Shared Function RunRace(view As Integer, tan3 As Boolean) As XLWorkbook
        Dim f As frmMain = MainForm()
        Dim root As String = NewFolders()
        Dim den As String = Path.Combine(root, "data", "Den", "2016", "20161225")
        Dim race As String = If(view = 0, "11", "12")
        Dim head As String = "42016122620161225060508" & race & "1225153003037"
        WriteLines(den & "O1.txt", Rec(927, 1, "O1" & head, 44, "010025010201230203045003", 268, "010011001301020015002102",
                                   613, "120005601130009902", 685, "230012003"))
        ' Pairs 1-2, 1-3 and 2-3 sit in slots 1, 2 and 18 of 153.
        WriteLines(den & "O2.txt", Rec(274, 1, "O2" & head, 41, "0102000123002" & "0103000025001", 262, "0203000456003"))
        WriteLines(den & "O3.txt", Rec(346, 1, "O3" & head, 41, "01020001500021001", 330, "02030004000051002"))
        WriteLines(den & "O4.txt", Rec(60, 1, "O4" & head.Replace(race & "122515", "10122515"), 41, "0102000300001"))
        WriteLines(den & "O5.txt", Rec(55, 1, "O5" & head, 41, "010203000087001"))
        ' 1-2-3 is slot 1 of 4896 and 3-2-1 slot 561.
        WriteLines(den & "O6.txt", Rec(9577, 1, "O6" & head, 41, "01020300004560001", 9561, "03020100123450006"))
        f.NumericUpDown1.Value = 2016
        f.ListView1.Items.Add("20161225").Selected = True
        f.ListBox1.SelectedIndex = 7
        Raise(f, "ListView1_Click")
        Assert.True(f.ListView2.Items(0).Checked)
        With App設定.appSettings
            .ExcelView = view : .JraTosu = True
            .sikiUma = True : .sikiWide = True : .sikiTan2 = True : .sikiFuk3 = True : .sikiTan3 = tan3
        End With
        Raise(f, "Button9_Click")
        Assert.False(f.ListView2.Items(0).Checked)
        Return New XLWorkbook(Path.Combine(root, "xls", "2016", "20161225中山" & race & "OD.xlsx"))
    End Function

    <Fact>
    Sub TableGivesOddsByNumbersOnAxesTo18()
        Using book As XLWorkbook = RunRace(0, True)
            With book.Worksheet("単複")
                Assert.Equal("中山", .Cell("A1").GetString())
                Assert.Equal(18.0, .Cell("A23").GetDouble())
                Assert.Equal({2.5, 12.3, 45.0}, {.Cell("C6").GetDouble(), .Cell("C7").GetDouble(), .Cell("C8").GetDouble()})
                Assert.Equal(2.1, .Cell("F7").GetDouble())
                Assert.True(.Cell("C9").IsEmpty())
            End With
            ' Rows are the first number, columns the second.
            Assert.Equal(5.6, book.Worksheet("枠連").Cell("C6").GetDouble())
            Assert.Equal(12.0, book.Worksheet("枠連").Cell("D7").GetDouble())
            With book.Worksheet("馬連")
                Assert.Equal(18.0, .Cell("S5").GetDouble())
                Assert.Equal({12.3, 12.3, 45.6}, {.Cell("C6").GetDouble(), .Cell("B7").GetDouble(), .Cell("D7").GetDouble()})
                Assert.True(.Cell("B6").IsEmpty())
            End With
            Assert.Equal(1.5, book.Worksheet("ワイドL").Cell("C6").GetDouble())
            Assert.Equal(5.1, book.Worksheet("ワイドH").Cell("D7").GetDouble())
            ' 馬単's file has no record of this race.
            Assert.Empty(book.Worksheet("馬単").CellsUsed())
            Assert.Equal(8.7, book.Worksheet("３連複").Cell("D7").GetDouble())
            ' One block per first horse, 20 rows apart: second horse down, third across.
            With book.Worksheet("３連単")
                Assert.Equal(45.6, .Cell("D7").GetDouble())
                Assert.Equal(1234.5, .Cell("B47").GetDouble())
                Assert.True(.Cell("C47").IsEmpty())
            End With
        End Using
    End Sub

    <Fact>
    Sub ListGivesOneRowPerCombinationInPopularityOrder()
        Using book As XLWorkbook = RunRace(1, False)
            Assert.True(book.Worksheet("単複").Cell("A9").IsEmpty())
            With book.Worksheet("枠連")
                Assert.Equal({2.0, 1.0, 3.0, 9.9}, {.Cell("A7").GetDouble(), .Cell("B7").GetDouble(), .Cell("C7").GetDouble(), .Cell("D7").GetDouble()})
            End With
            ' Odds sort as numbers: 2.5 before 12.3.
            With book.Worksheet("馬連")
                Assert.Equal({1.0, 1.0, 3.0, 2.5}, {.Cell("A6").GetDouble(), .Cell("B6").GetDouble(), .Cell("C6").GetDouble(), .Cell("D6").GetDouble()})
                Assert.Equal({2.0, 12.3, 3.0, 45.6}, {.Cell("A7").GetDouble(), .Cell("D7").GetDouble(), .Cell("A8").GetDouble(), .Cell("D8").GetDouble()})
            End With
            Assert.Equal({1.5, 4.0}, {book.Worksheet("ワイドL").Cell("D6").GetDouble(), book.Worksheet("ワイドL").Cell("D7").GetDouble()})
            Assert.Equal(5.1, book.Worksheet("ワイドH").Cell("D7").GetDouble())
            Assert.Equal({1.0, 2.0, 3.0, 8.7}, {book.Worksheet("３連複").Cell("B6").GetDouble(), book.Worksheet("３連複").Cell("C6").GetDouble(),
                                          book.Worksheet("３連複").Cell("D6").GetDouble(), book.Worksheet("３連複").Cell("E6").GetDouble()})
            ' ３連単 is not ticked.
            Assert.Empty(book.Worksheet("３連単").CellsUsed())
        End Using
    End Sub

    ''' <summary>
    ''' A record of the odds file spec (O1 to O4) for 中山 on 2016-12-25 with 3 runners: data kind,
    ''' race, announce time hhmm and the odds in tenths of pair 1-2, whose field starts at col.
    ''' </summary>
    Private Shared Function OddsRec(spec As String, col As Integer, width As Integer, kind As String, race As String, time As String, odds As Integer) As String
        Return Rec(700, 1, spec & kind & "2016122620161225060508" & race & "1225" & time & "03037", col, Right("00000" & odds, width))
    End Function

    ''' <summary>
    ''' The timed open of each reader, called directly (確定オッズ reads whole files): with a time
    ''' the first record announced after it, else the last; without one the file's last record;
    ''' OddsLast of each.
    ''' </summary>
    <Theory>
    <InlineData(GetType(vWak), "O1", 615, 5)>
    <InlineData(GetType(vUmaFuk), "O2", 45, 6)>
    <InlineData(GetType(vWide), "O3", 45, 5)>
    <InlineData(GetType(vUmaTan), "O4", 45, 6)>
    Sub TimedOpenTakesTheRecordOfTheTime(reader As Type, spec As String, col As Integer, width As Integer)
        Dim den As String = Path.Combine(NewFolders(), "data")
        ' Lines end in CR LF, as these files come from Windows.
        File.WriteAllText(Path.Combine(den, "A.txt"), OddsRec(spec, col, width, "1", "11", "1200", 123) & vbCrLf & OddsRec(spec, col, width, "4", "11", "1500", 456) & vbCrLf, Text.Encoding.Default)
        File.WriteAllText(Path.Combine(den, "B.txt"), OddsRec(spec, col, width, "1", "12", "1600", 78) & vbCrLf, Text.Encoding.Default)
        Dim r As Object = Activator.CreateInstance(reader)
        Dim open = Sub(name As String, time As String)
                       Assert.True(Threading.Tasks.Task.Run(Sub() r.Jv_Open_Time(name, time)).Wait(10000), "Jv_Open_Time hangs")
                   End Sub
        open("A", "201612251600")
        Assert.Equal("45.6 True", Trim(r.Odds(1, 2)) & " " & r.OddsLast())
        open("B", "")
        Assert.Equal("7.8 False", Trim(r.Odds(1, 2)) & " " & r.OddsLast())
        ' vWak's timed open reads the file's last record whatever the time.
        If reader IsNot GetType(vWak) Then
            open("A", "201612251100")
            Assert.Equal("12.3 False", Trim(r.Odds(1, 2)) & " " & r.OddsLast())
        End If
    End Sub

    ''' <summary>
    ''' Writes Den\name.txt with two records of race 11 at 中山 (4 runners, odds put at column at), a
    ''' mid-day one at 14:50 and the final one at 15:30, each ending in CR LF; returns its path.
    ''' </summary>
    Private Shared Function TwoRecords(name As String, size As Integer, at As Integer, odds As String) As String
        Dim file As String = Path.Combine(NewFolders(), "data", name & ".txt")
        Dim head As String = "201612262016122506050811"
        IO.File.WriteAllText(file, Rec(size, 1, name & "1" & head & "1225145004047", at, odds) & vbCrLf &
                                   Rec(size, 1, name & "4" & head & "1225153004047", at, odds) & vbCrLf, Text.Encoding.Default)
        Return file
    End Function

    ''' <summary>vSanFuk called directly: 確定オッズ opens a new one once and never by time or schedule.</summary>
    <Fact>
    Sub TrioReaderOpensLatestOrByTimeAndReopens()
        ' Trio 2-3-4 is slot 137 of 816, at column 40 + 136 * 15 + 1.
        Dim file As String = TwoRecords("O5", 12291, 2081, "020304000123002")
        Dim r As New vSanFuk
        ' No time: the latest record of the file, with its odds.
        r.Jv_Open_Time("O5", "")
        Assert.Equal(12.3, Val(r.Odds(4, 3, 2)))
        Assert.True(r.OddsLast())
        ' A time: the first record announced after it.
        Assert.True(Threading.Tasks.Task.Run(Sub() r.Jv_Open_Time("O5", "201612251500")).Wait(10000))
        Assert.Equal("15:30", r.OddsTime())
        ' Each open lays the slots out anew; the race's first record is a mid-day one.
        r.Jv_Open(file)
        r.Jv_Open(file)
        r.Jv_READ("201612250611")
        Assert.Equal(12.3, Val(r.Odds(2, 3, 4)))
        Assert.False(r.OddsLast())
        ' The schedule's open lays them out too.
        r = New vSanFuk
        r.KS_Open("O5")
        Assert.Equal(12.3, Val(r.Odds(2, 3, 4)))
    End Sub

    ''' <summary>vSanTan called directly: 確定オッズ never opens it by time or latest.</summary>
    <Fact>
    Sub TrifectaReaderOpensLatestOrByTime()
        Dim file As String = TwoRecords("O6", 83283, 41, "01020300004560001")
        IO.File.WriteAllText(file.Replace("O6", "O6a"), IO.File.ReadAllText(file, Text.Encoding.Default).Substring(83285), Text.Encoding.Default)
        Dim r As New vSanTan
        ' No time, on a file of one record: that record, with its odds.
        r.Jv_Open_Time("O6a", "")
        Assert.Equal(45.6, Val(r.Odds(1, 2, 3)))
        Assert.True(r.OddsLast())
        ' A time: the first record announced after it.
        Assert.True(Threading.Tasks.Task.Run(Sub() r.Jv_Open_Time("O6", "201612251500")).Wait(10000))
        Assert.Equal("15:30", r.OddsTime())
        ' The race's first record is a mid-day one.
        r.Jv_Open(file)
        r.Jv_READ("201612250611")
        Assert.False(r.OddsLast())
    End Sub
End Class
