Imports PrizeWinner

''' <summary>Jobs 9-13: 今週データ変換, 特別データ変換, the meetings list, the races list, オン / オフ.</summary>
Public Class ConversionListTests
    ' Race keys (date, course, race number) and horse keys; the dumps are in key order, as JV-Link gives them.
    Const D1 As String = "2014120105", D2 As String = "2014122806", D3 As String = "2015010106"
    ''' <summary>
    ''' Horse keys of ten characters. SE puts a key at position 31 and UM puts it at position 12, so
    ''' the records of one horse can be matched across the dumps.
    ''' </summary>
    Const H1 As String = "2012100001", H2 As String = "2012100002", H3 As String = "2012100003"


    ''' <summary>
    ''' A 553-character SE record with the first ten characters of the race key at 12 and the horse
    ''' key at 31. For example, SE(D1, H1) has "2014120105" in columns 12 to 21, "11" at 26 and
    ''' "2012100001" from 31.
    ''' </summary>
    Private Function SE(race As String, horse As String) As String
        Return Rec(553, 1, "SE", 12, Left(race, 10), 26, "11", 31, horse)
    End Function

    ''' <summary>
    ''' A 1270-character RA record holding the whole race key. It names no horse, so a card's RA.jra
    ''' can only be matched to the horses through the SE records of the same race.
    ''' </summary>
    Private Function RA(race As String) As String
        Return Rec(1270, 1, "RA", 12, race, 26, "11")
    End Function

    ''' <summary>
    ''' A 1575-character UM record that holds just the horse key at 12.
    ''' </summary>
    Private Function UM(horse As String) As String
        Return Rec(1575, 1, "UM", 12, horse)
    End Function

    ''' <summary>The full SE, RA and UM dumps of a cover download into folder: races of H1, H2 and H3.</summary>
    Private Sub Dumps(folder As String)
        ' SE.txt holds four runs: H1 in D1 and D2, H2 in D1, and H3 in D3. RA.txt and UM.txt hold
        ' one record per race and one per horse.
        WriteLines(folder & "SE.txt", SE(D1, H1), SE(D2, H1), SE(D1, H2), SE(D3, H3))
        WriteLines(folder & "RA.txt", RA(D1), RA(D2), RA(D3))
        WriteLines(folder & "UM.txt", UM(H1), UM(H2), UM(H3))
    End Sub

    ''' <summary>A special-race (TK) record: header of 655 bytes, then 300 horse blocks of 70.</summary>
    Private Function TK(race As String, name As String, ParamArray horses As String()) As String
        ' The length is 655 + 300 * 70 = 21655. The entrant count goes in as three digits at 653,
        ' so two horses give "002".
        Dim s As String = Rec(655 + 21000, 1, "TK", 12, Left(race, 10), 22, "0108", 26, "11", 593, name,
                              615, "C", 621, "3", 637, "1600", 641, "11", 653, horses.Length.ToString("000"))
        For i As Integer = 0 To horses.Length - 1
            ' Block i starts at 656 + i * 70 with its number and then the horse key. For i = 1
            ' that is column 726, holding "002" and then the second horse.
            Mid(s, 656 + i * 70) = (i + 1).ToString("000") & horses(i)
        Next
        Return s
    End Function

    ''' <summary>
    ''' Each row of ListView2 is joined from its subitems with "|". The whole list must equal rows
    ''' in count and order, and every row must be ticked.
    ''' </summary>
    Private Sub AssertRows(f As frmMain, ParamArray rows As String())
        Assert.Equal(rows, f.ListView2.Items.Cast(Of ListViewItem).Select(
            Function(r) String.Join("|", r.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(c) c.Text))).ToArray())
        Assert.True(f.ListView2.Items.Cast(Of ListViewItem).All(Function(r) r.Checked))
    End Sub

    <Fact>
    Sub ThisWeeksConversionWritesEachCardsFilesAndListsTheMeetings()
        Dim f As frmMain = MainForm()
        Dim data As String = NewFolders() & "/data/"
        ' Index 0 is 全月, as MainForm fills the box, so the meetings list covers all of 2015.
        f.NumericUpDown1.Value = 2015
        f.ComboBox1.SelectedIndex = 0
        Dumps(data & "RCOV/")
        ' The .jra file named by its date marks 20150105 as the meeting whose card gets converted.
        WriteLines(data & "RCOV/20150105.jra", "20150105")
        WriteLines(data & "RCOV/Kisi.txt", "KS")
        WriteLines(data & "RCOV/Chok.txt", "CH")
        WriteLines(data & "RCOV/Record.txt", "RC")
        ' den is a path prefix, not a folder: den & "SE.txt" gives Den/2015/20150105SE.txt.
        Dim den As String = data & "Den/2015/20150105"
        ' The card lists H1 and H2, so only their past runs are expected from the dumps.
        WriteLines(den & "SE.txt", SE("2015010505", H1), SE("2015010505", H2))
        WriteLines(den & "RA.txt", RA("2015010505"))

        Raise(f, "今週データ変換ToolStripMenuItem_Click")

        ' H3 is not on the card, so its run in D3 is expected to be left out, while the dump order
        ' is kept.
        Assert.Equal({SE(D1, H1), SE(D2, H1), SE(D1, H2)}, File.ReadAllLines(den & "SE.jra"))
        ' One RA line is expected for each SE line, by its race: D1, D2 and D1 again. RA(D3) is
        ' absent because no kept run is in D3.
        Assert.Equal({RA(D1), RA(D2), RA(D1)}, File.ReadAllLines(den & "RA.jra"))
        Assert.Equal({UM(H1), UM(H2)}, File.ReadAllLines(den & "UM.jra"))
        ' WriteLines ends the line with CR LF, and Trim removes it before the compare.
        Assert.Equal("KS", File.ReadAllText(den & "KS.txt").Trim())
        Assert.Equal("CH", File.ReadAllText(den & "CH.txt").Trim())
        Assert.Equal("RC", File.ReadAllText(den & "RC.txt").Trim())
        Assert.Equal("20150105", f.ListView1.Items(0).Text)
    End Sub

    <Fact>
    Sub SpecialConversionWritesTheEntrantsFilesAndListsTheRaces()
        Dim f As frmMain = MainForm()
        Dim data As String = NewFolders() & "/data/TCOV/"
        Dumps(data)
        ' TOKU1 has two entrants (H1, H2) and TOKU2 has one (H3), so all three horses' records are
        ' expected.
        WriteLines(data & "TK.txt", TK("2015020105", "TOKU1", H1, H2), TK("2015020806", "TOKU2", H3))

        Raise(f, "特別データ変換ToolStripMenuItem_Click")

        ' Here every horse of the dump is an entrant, so all four runs are expected in dump order.
        Assert.Equal({SE(D1, H1), SE(D2, H1), SE(D1, H2), SE(D3, H3)}, File.ReadAllLines(data & "SE.jra"))
        Assert.Equal({RA(D1), RA(D2), RA(D1), RA(D3)}, File.ReadAllLines(data & "RA.jra"))
        Assert.Equal({UM(H1), UM(H2), UM(H3)}, File.ReadAllLines(data & "UM.jra"))
        ' The last two columns number the entrants across the races: TOKU1 holds the first and
        ' second, and TOKU2 the third.
        AssertRows(f, "東京|11|G3|TOKU1|2|芝1600|馬齢|20150201|1|2",
                      "中山|11|G3|TOKU2|1|芝1600|馬齢|20150208|3|3")
    End Sub

    <Fact>
    Sub BothConversionsWithAnEmptyDumpOrCardWriteWhatMatches()
        Dim f As frmMain = MainForm()
        Dim data As String = NewFolders() & "/data/"
        Dumps(data & "RCOV/")
        ' WriteLines with no lines leaves an empty RA dump in RCOV.
        WriteLines(data & "RCOV/RA.txt")
        Dumps(data & "TCOV/")
        ' The SE dump of TCOV is emptied the same way.
        WriteLines(data & "TCOV/SE.txt")
        WriteLines(data & "RCOV/20150105.jra", "20150105")
        WriteLines(data & "RCOV/20150111.jra", "20150111")
        ' This prefix plus "05SE.txt" or "11SE.txt" names the cards of 20150105 and 20150111.
        Dim den As String = data & "Den/2015/201501"
        WriteLines(den & "05SE.txt", SE("2015010505", H1))
        ' The card of 20150111 has no runners.
        WriteLines(den & "11SE.txt")
        WriteLines(data & "TCOV/TK.txt", TK("2015020105", "TOKU1", H1))

        Raise(f, "今週データ変換ToolStripMenuItem_Click")
        Raise(f, "特別データ変換ToolStripMenuItem_Click")

        Assert.Equal({SE(D1, H1), SE(D2, H1)}, File.ReadAllLines(den & "05SE.jra"))
        ' RA.jra is expected to exist but be empty, because the RA dump is empty.
        Assert.Empty(File.ReadAllLines(den & "05RA.jra"))
        Assert.Empty(File.ReadAllLines(den & "11SE.jra"))
        ' The TCOV SE.jra is expected to be empty even though H1 is entered, because the SE dump
        ' is empty. Its UM.jra still gets H1, as the next line expects.
        Assert.Empty(File.ReadAllLines(data & "TCOV/SE.jra"))
        Assert.Equal({UM(H1)}, File.ReadAllLines(data & "TCOV/UM.jra"))
    End Sub

    <Fact>
    Sub BothConversionsWithoutUmTxtWriteTheCardsWithNoHorseRecords()
        Dim f As frmMain = MainForm()
        Dim data As String = NewFolders() & "/data/"
        For Each cover As String In {"RCOV/", "TCOV/"}
            Dumps(data & cover)
            ' Without UM.txt, each conversion is still expected to write its UM.jra, but empty.
            File.Delete(data & cover & "UM.txt")
        Next
        WriteLines(data & "RCOV/20150105.jra", "20150105")
        Dim den As String = data & "Den/2015/20150105"
        WriteLines(den & "SE.txt", SE("2015010505", H1))
        WriteLines(data & "TCOV/TK.txt", TK("2015020105", "TOKU1", H1))

        Raise(f, "今週データ変換ToolStripMenuItem_Click")
        Raise(f, "特別データ変換ToolStripMenuItem_Click")

        For Each card As String In {den, data & "TCOV/"}
            Assert.Equal({SE(D1, H1), SE(D2, H1)}, File.ReadAllLines(card & "SE.jra"))
            Assert.Equal({RA(D1), RA(D2)}, File.ReadAllLines(card & "RA.jra"))
            Assert.Empty(File.ReadAllLines(card & "UM.jra"))
        Next
    End Sub

    <Fact>
    Sub YearAndMonthBoxesListTheMeetingsOfThatMonthOrAll()
        Dim f As frmMain = MainForm()
        Dim den As String = NewFolders() & "/data/Den/2015/"
        ' The files give three meeting dates, and 20150105 has two files. The lists below expect
        ' each date once.
        For Each name As String In {"20150105RA.txt", "20150111RA.txt", "20150201RA.txt", "20150105SE.txt"}
            WriteLines(den & name, "")
        Next
        f.NumericUpDown1.Value = 2015
        f.ComboBox1.SelectedIndex = 0
        ' Index 1 is 01月, so the February meeting is expected to drop out.
        f.ComboBox1.SelectedIndex = 1
        ' The order of ListView1 is not checked, only its set of dates.
        Assert.Equal({"20150105", "20150111"}, f.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).OrderBy(Function(t) t))
        f.ComboBox1.SelectedIndex = 0
        Assert.Equal({"20150105", "20150111", "20150201"}, f.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).OrderBy(Function(t) t))
    End Sub

    <Fact>
    Sub ClickingAMeetingListsItsRacesForEachChosenItem()
        Dim f As frmMain = MainForm()
        Dim data As String = NewFolders() & "/data/"
        Dim den As String = data & "Den/2015/20150105"
        ' There are two races of one meeting, 11 and 12. The expected rows show 16 and then 12
        ' runners, so Start and Fin run 1 to 16 and then 17 to 28.
        WriteLines(den & "RA.txt", Rec(1270, 1, "RA", 12, "2015010506", 22, "0101", 26, "11", 593, "KIMPAI", 615, "C",
                                     698, "2000", 706, "11", 874, "1540", 882, "16"),
                                 Rec(1270, 1, "RA", 12, "2015010506", 22, "0101", 26, "12", 593, "JOKEN", 635, "005",
                                     698, "1200", 706, "23", 874, "1610", 882, "12"))
        WriteLines(den & "H1.txt", Rec(40, 1, "H1", 12, "2015010506", 22, "0101", 26, "1116"))
        ' A blank line, as files from earlier downloads have after each record, lists nothing.
        WriteLines(den & "HR.txt", Rec(40, 1, "HR", 12, "2015010506", 22, "0101", 26, "1216"), "")
        WriteLines(den & "O1.txt", Rec(40, 1, "O1", 12, "2015010506", 22, "0101", 26, "1101051525", 36, "16"))
        WriteLines(data & "TCOV/TK.txt", TK("2015020105", "TOKU1", H1, H2))
        f.NumericUpDown1.Value = 2015
        ' The handler is raised directly so that the meetings of 2015 are listed without changing
        ' the month index.
        Raise(f, "ComboBox1_SelectedIndexChanged")
        ' Index 2 is 開催レース(過去５走) in MainForm's list.
        f.ListBox1.SelectedIndex = 2
        f.ListView1.Items(0).Selected = True
        Raise(f, "ListView1_Click")
        AssertRows(f, "中山|11|G3|KIMPAI|16|芝2000|15:40|20150105|1|16",
                      "中山|12|500|JOKEN|12|ダ1200|16:10|20150105|17|28")
        ' Index 3 (票数) is expected to list only the race that has an H1 record, which is race 11.
        f.ListBox1.SelectedIndex = 3
        AssertRows(f, "中山|11|01回01日||16|||20150105")
        ' Index 4 (払戻) is expected to list the HR race, which is race 12. The blank line after it
        ' adds no row.
        f.ListBox1.SelectedIndex = 4
        AssertRows(f, "中山|12|01回01日||16|||20150105")
        ' Index 7 (確定オッズ) is expected to list the O1 race.
        f.ListBox1.SelectedIndex = 7
        AssertRows(f, "中山|11||01回01日|16||15:25|20150105")
        ' Index 0 (特別レース) is expected to list the TK race, which is not part of the clicked
        ' meeting.
        f.ListBox1.SelectedIndex = 0
        AssertRows(f, "東京|11|G3|TOKU1|2|芝1600|馬齢|20150201|1|2")
    End Sub

    <Fact>
    Sub OnTicksAndOffUnticksEveryRace()
        Dim f As frmMain = MainForm()
        ' One row starts ticked and one unticked, so each button has to change a row.
        f.ListView2.Items.AddRange({New ListViewItem("1") With {.Checked = True}, New ListViewItem("2")})
        Raise(f, "Button2_Click")
        Assert.True(f.ListView2.Items.Cast(Of ListViewItem).All(Function(r) r.Checked))
        Raise(f, "Button1_Click")
        Assert.True(f.ListView2.Items.Cast(Of ListViewItem).All(Function(r) Not r.Checked))
    End Sub
End Class
