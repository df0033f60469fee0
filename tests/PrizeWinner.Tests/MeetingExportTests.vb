Imports ClosedXML.Excel
Imports PrizeWinner

''' <summary>
''' The Excel exports of one meeting, run through Button9 on the ticked races: 中山 on 2015/01/05,
''' race 1 with results (five runners, horse n finishing 6 - n) and race 2 a card of five.
''' </summary>
Public Class MeetingExportTests
    ''' <summary>
    ''' Set by Meeting and read by Export to find the saved workbook.
    ''' </summary>
    Private root As String

    ''' <summary>Race key: date, course, 回, 日 and race number, as at position 12.</summary>
    Private Shared Function Key(day8 As String, course As String, race As Integer) As String
        ' For example, Key("20150105", "06", 1) is "2015010506010101": 8 + 2 + 4 + 2 = 16
        ' characters.
        Return day8 & course & "0101" & race.ToString("00")
    End Function

    ''' <summary>
    ''' runners goes in twice as two digits at 882, so 5 gives "0505". Race 1 may be built with four
    ''' runners.
    ''' </summary>
    Private Shared Function RA(kubun As String, k As String, Optional runners As Integer = 5) As String
        Return Rec(1272, 1, "RA" & kubun, 12, k, 29, "0000TEST STAKES", 593, "TESTST", 617, "13000", 635, "005",
                 698, "1600    10", 714, "000500000002000000013000", 874, "1005", 882, runners.ToString("00") & runners.ToString("00"),
                 888, "111", 970, "355471345470")
    End Function

    ''' <summary>A runner; place 0 is a card without results. The third has no weight change.</summary>
    Private Shared Function SE(k As String, uma As Integer, horse As Integer, place As Integer) As String
        ' "SE7" marks a runner with results and "SE2" a card entry. At 28 the number is written
        ' plainly and then padded, so 1 gives "101" and 10 gives "1010".
        Dim s As String = Rec(555, 1, "SE" & If(place > 0, "7", "2"), 12, k, 28, uma & uma.ToString("00"), 31, Ketto(horse),
                            41, "HORSE" & horse.ToString("00"), 79, "1101031" & "01001TRAINER", 289, "560   0", 297, "01001     JOCKEY", 323, "0")
        ' A card entry keeps only the fields above.
        If place = 0 Then Return s
        Dim p As String = place.ToString("00")
        ' Place 3 gets four spaces where the others get "+004". At 551 place 3 gives "03" and 3
        ' Mod 4 + 1, which is "034".
        Return Rec(555, 1, s, 325, "480" & If(place = 3, "    ", "+004") & "0" & p & p & "  134" & place, 352, "01020304", 360, "00" & p & p & p, 391, "345", 532, "-002", 551, p & (place Mod 4 + 1))
    End Function

    Private Shared Function Ketto(horse As Integer) As String
        Return "20121000" & horse.ToString("00")
    End Function

    ''' <summary>Two runs, flat prize 6000 * horse: a value of 1000 * horse at age 3.</summary>
    Private Shared Function UM(horse As Integer) As String
        ' The prize goes in as nine digits at 1057, so horse 2 gives "000012000".
        Return Rec(1575, 1, "UM1", 12, Ketto(horse), 39, "20120301HORSE" & horse.ToString("00"), 213, "SIRE", 257, "DAM", 389, "DAMSIRE",
                 1057, (6000 * horse).ToString("000000000"), 1075, "001001000000000000", 1561, "001001000000")
    End Function

    ''' <summary>Votes of ten runners: win for five horses, pairs 1-2 and 1-10, one entry of each other kind, and the totals.</summary>
    Private Shared Function H1(k As String) As String
        ' The fixed strings are exactly what the votes test reads back, for example "00000000700"
        ' with "010203" at 12480.
        Dim s As String = Rec(28954, 1, "H17", 12, k, 28, "1010", 32, "7777777", 924, "12" & "00000000300" & "01",
                            1464, "0102" & "00000000400" & "001" & "0110" & "00000000900" & "002", 4218, "0102" & "00000000500" & "001", 6972, "0201" & "00000000600" & "001",
                            12480, "010203" & "00000000700" & "001", 28800, "00000012345", 28866, "00000000088")
        For n As Integer = 1 To 5
            ' Block n starts at 69 + n * 15 and is 15 characters long (2 + 11 + 2). For n = 1 it
            ' starts at 84 and holds "01", "00000000100" and "01".
            s = Rec(28954, 1, s, 69 + n * 15, n.ToString("00") & (100 * n).ToString("00000000000") & n.ToString("00"))
        Next
        Return s
    End Function

    Private Shared Function H6(k As String) As String
        ' The H6 record holds one entry with "010203" at 51, and its totals at 102867.
        Return Rec(102890, 1, "H67", 12, k, 28, "0505", 32, "7", 51, "010203" & "00000000777" & "0001", 102867, "00000099999" & "00000000012")
    End Function

    ''' <summary>
    ''' Writes the meeting, lists it as the program does and picks the export. With fewer than five
    ''' runners in race 1 (horses finishing in reverse order), its first is a scratched debut horse.
    ''' </summary>
    Private Function Meeting(item As Integer, Optional count As Integer = 5) As frmMain
        Dim f As frmMain = MainForm()
        root = NewFolders()
        Dim den As String = Path.Combine(root, "data", "Den", "2015", "20150105")
        ' Two past races at course 05, fifteen and thirty-six days before the meeting.
        Dim past1 As String = Key("20141220", "05", 11), past2 As String = Key("20141130", "05", 11)
        WriteLines(den & "RA.txt", RA("7", Key("20150105", "06", 1), count), RA("2", Key("20150105", "06", 2)))
        Dim runners As New List(Of String), runs As New List(Of String), races As New List(Of String), horses As New List(Of String)
        For n As Integer = 1 To 10
            ' With count 4, horse 5 is skipped, so race 1 has horses 1 to 4.
            If n > count AndAlso n <= 5 Then Continue For
            ' Horse 1 becomes an entry whose result fields are zeros, with a UM that has no runs.
            ' It also gets no past runs, because of the Continue For.
            If n = 1 AndAlso count < 5 Then
                runners.Add(Rec(555, 1, SE(Key("20150105", "06", 1), n, n, 0), 1, "SE7", 325, "000 0001" & "0000" & "  " & "0000"))
                horses.Add(Rec(1575, 1, "UM1", 12, Ketto(n), 39, "20120301HORSE" & n.ToString("00")))
                Continue For
            End If
            ' Race 1 horse n finishes count + 1 - n. With count 5, horse 1 is 5th and horse 5
            ' wins; with count 4, horses 2, 3 and 4 finish 3rd, 2nd and 1st. Horses 6 to 10 are
            ' race 2's numbers 1 to 5 with no results.
            runners.Add(If(n <= 5, SE(Key("20150105", "06", 1), n, n, count + 1 - n), SE(Key("20150105", "06", 2), n - 5, n, 0)))
            horses.Add(UM(n))
            ' Horses 1 to 6 each ran the first past race, finishing in place n. Horse 1 also ran
            ' the second past race, where it was second.
            If n <= 6 Then runs.Add(SE(past1, n, n, n)) : races.Add(RA("7", past1))
            If n = 1 Then runs.Add(SE(past2, 3, n, 2)) : races.Add(RA("7", past2))
        Next
        ' The meeting's own cards go in .txt files and the past runs in the .jra dumps, as the
        ' conversion writes them.
        WriteLines(den & "SE.txt", runners.ToArray())
        WriteLines(den & "SE.jra", runs.ToArray())
        WriteLines(den & "RA.jra", races.ToArray())
        WriteLines(den & "UM.jra", horses.ToArray())
        WriteLines(den & "RC.txt", Rec(500, 1, "RC1", 12, "120131222", 21, "06", 29, "0000", 96, "1600102" & "1321", 120, "RECORD", 198, "570", 206, "ACE"))
        WriteLines(den & "H1.txt", H1(Key("20150105", "06", 1)), H1(Key("20150105", "06", 2)))
        WriteLines(den & "H6.txt", H6(Key("20150105", "06", 1)), H6(Key("20150105", "06", 2)))

        f.NumericUpDown1.Value = 2015
        ' The handler is raised directly, as the value change lists the meetings of 2015.
        Raise(f, "NumericUpDown1_ValueChanged")
        f.ListView1.Items(0).Selected = True
        f.ListBox1.SelectedIndex = item
        Raise(f, "ListView1_Click")
        ' Both races of the card are expected as rows, so an export covers two sheets.
        Assert.Equal(2, f.ListView2.Items.Count)
        Return f
    End Function

    ''' <summary>Runs Button9 and opens the saved workbook; every ticked row is unticked.</summary>
    Private Function Export(f As frmMain, book As String) As XLWorkbook
        ' Listing leaves every row ticked, as Button9 needs.
        Assert.True(f.ListView2.Items(0).Checked And f.ListView2.Items(1).Checked)
        Raise(f, "Button9_Click")
        Assert.False(f.ListView2.Items(0).Checked Or f.ListView2.Items(1).Checked)
        ' The book is expected under xls/2015, named by the date, the course name and the suffix
        ' of the export.
        Return New XLWorkbook(Path.Combine(root, "xls", "2015", "20150105中山" & book & ".xlsx"))
    End Function

    Private Shared Function V(book As XLWorkbook, sheet As String, address As String) As String
        ' The cell's value as text, so numbers compare as the strings shown.
        Return book.Worksheet(sheet).Cell(address).Value.ToString()
    End Function

    <Fact>
    Sub RaceExportWritesEachRaceItsPastRunsAndTheResultsRow()
        ' Index 2 (開催レース(過去５走)) exports the book with the suffix RA.
        Using book As XLWorkbook = Export(Meeting(2), "RA")
            Assert.Equal({"中山", "1", "1600", "2013/12/22", "57.0"}, {V(book, "1R", "A1"), V(book, "1R", "B1"), V(book, "1R", "H2"), V(book, "1R", "Q1"), V(book, "1R", "Q5")})
            ' Horse 1: 5th, two past runs at 東京 (the latest two weeks before), value 1000 ranked 5th.
            Assert.Equal({"HORSE01", "5", "2週", "東京", "東京", "5", "1,000"}, {V(book, "1R", "C7"), V(book, "1R", "T7"), V(book, "1R", "G7"),
                         V(book, "1R", "AH7"), V(book, "1R", "BG7"), V(book, "1R", "L7"), V(book, "1R", "M7")})
            ' Horse 3 came from behind (code 4) and has no weight change.
            Assert.Equal({"追", "", " +4", "HORSE06", "", "東京"}, {V(book, "1R", "Y9"), V(book, "1R", "I9"), V(book, "1R", "I7"), V(book, "2R", "C7"), V(book, "2R", "T7"), V(book, "2R", "AH7")})
            ' The results row of race 1 lists the first five horses in finishing order.
            Assert.Equal({"2015/01/05", "5", "4", "1"}, {V(book, "成績", "A2"), V(book, "成績", "AA2"), V(book, "成績", "AB2"), V(book, "成績", "AE2")})
            Assert.Equal("", V(book, "成績", "A3"))
        End Using
    End Sub

    <Fact>
    Sub RaceExportOfFourRunnersListsTheFinishersFromTheWinnerAndTheScratchedHorseLast()
        ' With four runners, horse 1 is the scratched entry and horse 4 is the winner.
        Using book As XLWorkbook = Export(Meeting(2, 4), "RA")
            Assert.Equal({"ﾄﾘｹｼ", "HORSE04", "1"}, {V(book, "1R", "T7"), V(book, "1R", "C10"), V(book, "1R", "T10")})
            ' The winner's time, popularity and block, then four rows in finishing order.
            Assert.Equal({"1341", "1", "HORSE04", "4", "3", "2", "1", ""}, {V(book, "成績", "W2"), V(book, "成績", "Z2"), V(book, "成績", "AH2"),
                         V(book, "成績", "AA2"), V(book, "成績", "AB2"), V(book, "成績", "AC2"), V(book, "成績", "AD2"), V(book, "成績", "AE2")})
        End Using
    End Sub

    <Fact>
    Sub HorseRecordExportListsEveryPastRunOfEachRunner()
        ' Index 5 (馬毎成績(過去すべて)) exports the UM book.
        Using book As XLWorkbook = Export(Meeting(5), "UM")
            Assert.Equal({"中山", "15年01月05日", "HORSE01", "1,000", "5", "5"}, {V(book, "1R", "C1"), V(book, "1R", "E1"), V(book, "1R", "E7"),
                         V(book, "1R", "A7"), V(book, "1R", "B7"), V(book, "1R", "M7")})
            ' Horse 1's block: name row 14, headings 15, its two runs from row 16.
            Assert.Equal({"HORSE01", "2", "2014/12/20", "2週", "TESTST", "2014/11/30", "2週"}, {V(book, "1R", "A14"), V(book, "1R", "N14"),
                         V(book, "1R", "A16"), V(book, "1R", "B16"), V(book, "1R", "E16"), V(book, "1R", "A17"), V(book, "1R", "B17")})
            Assert.Equal({"HORSE06", "2014/12/20"}, {V(book, "2R", "E7"), V(book, "2R", "A16")})
        End Using
    End Sub

    <Fact>
    Sub NewsExportWritesPedigreeFormAndPastRuns()
        ' Index 6 (HoseNews仔馬) exports the News book.
        Using book As XLWorkbook = Export(Meeting(6), "News")
            Assert.Equal({"1R", "中山"}, {V(book, "1R", "A1"), V(book, "1R", "A2")})
            Assert.StartsWith("SIRE" & vbLf & "HORSE01" & vbLf & "DAM", V(book, "1R", "C4"))
            Assert.EndsWith("5) 1,000", V(book, "1R", "D4"))
            Assert.StartsWith("東京12/20 500 5ﾄ ", V(book, "1R", "G4"))
            Assert.StartsWith("東京11/30", V(book, "1R", "H4"))
            Assert.StartsWith("SIRE" & vbLf & "HORSE06", V(book, "2R", "C4"))
        End Using
    End Sub

    <Fact>
    Sub PrizeForecastRanksRunnersAndListsTheirCombinations()
        ' Index 11 (賞金予想) exports the PW book.
        Using book As XLWorkbook = Export(Meeting(11), "PW")
            Assert.Equal({"HORSE01", "05", "1,000", "01", "5,000", "5"}, {V(book, "1R", "C7"), V(book, "1R", "H7"), V(book, "1R", "I7"),
                         V(book, "1R", "H11"), V(book, "1R", "I11"), V(book, "1R", "Q7")})
            ' Each combination list under its own heading: ordered triples and pairs, then unordered ones.
            Assert.Equal({"01R", "３連単", "  05-04-03", "馬単", "  05-04", "３連複", "  05-04-03", "馬連", "  05-04", "ワイド", "  05-04"},
                         {V(book, "1R", "B13"), V(book, "1R", "C13"), V(book, "1R", "C14"), V(book, "1R", "D13"), V(book, "1R", "D14"),
                          V(book, "1R", "F13"), V(book, "1R", "F14"), V(book, "1R", "I13"), V(book, "1R", "I14"), V(book, "1R", "J13"), V(book, "1R", "J14")})
            Assert.Equal({"HORSE06", "", "  05-04"}, {V(book, "2R", "C7"), V(book, "2R", "Q7"), V(book, "2R", "D14")})
        End Using
    End Sub

    <Fact>
    Sub PrizeForecastOfFourRunnersLeavesTheScratchedDebutHorseOutOfThePicks()
        Using book As XLWorkbook = Export(Meeting(11, 4), "PW")
            Assert.Equal({"ﾄﾘｹｼ", ""}, {V(book, "1R", "Q7"), V(book, "1R", "H7")})
            Assert.Equal({"  04-03-02", "  04-03", "  04-03-02", "  04-03"},
                         {V(book, "1R", "C13"), V(book, "1R", "D13"), V(book, "1R", "F13"), V(book, "1R", "I13")})
        End Using
    End Sub

    <Fact>
    Sub CourseRecordFileOpensWholeAndGivesEachHorsesSymbolAndTrainer()
        ' This RC.txt sits in the data folder itself, not in a card folder. Jv_Open_AUTO("RC") is
        ' expected to read it from there whole.
        WriteLines(Path.Combine(NewFolders(), "data", "RC.txt"), Rec(501, 1, "RC1", 110, "2012100001HORSE01", 156, "031" & "01001TRAINER ONE"))
        Dim rc As New vRec
        rc.Jv_Open_AUTO("RC")
        Assert.Equal({"HORSE01", "03", "TRAINER ONE"}, {rc.Bamei(1), rc.UmaKigo(1), rc.Chok(1)})
    End Sub

    <Fact>
    Sub TrioVotesByHorseNumbersNameNoOtherTrioForANumberOfThreeDigits()
        Dim file As String = Path.Combine(NewFolders(), "H1.txt")
        WriteLines(file, H1(Key("20150105", "06", 1)))
        Dim hyo As New vHyo
        hyo.Jv_Open(file)
        hyo.Jv_READ(1)
        ' The 1-2-3 entry is expected whatever the order of the numbers given.
        Assert.Equal("00000000700", hyo.Fuk3(3, 2, 1))
        Assert.Throws(Of ArgumentException)(Function() hyo.Fuk3(1, 2, 150))
    End Sub

    ''' <summary>Ticks or clears ３連複 and ３連単 in the オッズ式別 list, as a click does.</summary>
    Private Shared Sub Trios(f As frmMain, tick As Boolean)
        ' Going through -1 first makes each later index a real change, so the selection-changed
        ' event is raised for both 3 and 4.
        f.CheckedListBox1.SelectedIndex = -1
        For Each i As Integer In {3, 4}
            f.CheckedListBox1.SetItemChecked(i, tick)
            f.CheckedListBox1.SelectedIndex = i
        Next
    End Sub

    <Fact>
    Sub VotesExportWritesEveryKindWithTheChosenTrioAndTrifectaBlocks()
        ' Index 3 (票数) exports the HY book.
        Dim f As frmMain = Meeting(3)
        Try
            Trios(f, True)
            Using book As XLWorkbook = Export(f, "HY")
                For Each sheet As String In {"1R", "2R"}
                    Assert.Equal({"00000012345", "00000000088", "01", "00000000100", "05", "00000000500"},
                                 {V(book, sheet, "C3"), V(book, sheet, "V3"), V(book, sheet, "A6"), V(book, sheet, "C6"), V(book, sheet, "A10"), V(book, sheet, "C10")})
                    Assert.Equal({"1", "2", "00000000300", "00000000400", "00000000500", "02", "00000000600", "00000000700"},
                                 {V(book, sheet, "F6"), V(book, sheet, "G6"), V(book, sheet, "H6"), V(book, sheet, "L6"), V(book, sheet, "M6"),
                                  V(book, sheet, "O6"), V(book, sheet, "Q6"), V(book, sheet, "V6")})
                    ' Pair 1-10 of ten runners: horse 10 is in bracket 8, coloured as such (the file's index is ColorIndex + 7).
                    Assert.Equal({"1", "10", "00000000900"}, {V(book, sheet, "J7"), V(book, sheet, "K7"), V(book, sheet, "L7")})
                    ' Sheet_Color maps a bracket to its colour index, which is compared with the
                    ' stored index less 7.
                    Assert.Equal({Sheet_Color(1), Sheet_Color(8)}, {"J7", "K7"}.Select(Function(c) book.Worksheet(sheet).Cell(c).Style.Fill.BackgroundColor.Indexed - 7))
                    ' ３連単 from H6, with its 11-digit totals.
                    Assert.Equal({"01", "02", "03", "00000000777", "00000099999", "00000000012"},
                                 {V(book, sheet, "X6"), V(book, sheet, "Y6"), V(book, sheet, "Z6"), V(book, sheet, "AA6"), V(book, sheet, "AA3"), V(book, sheet, "AA4")})
                Next
            End Using
        Finally
            ' The default form is shared by later tests, so its trio boxes are cleared even when
            ' an assert fails.
            Trios(f, False)
        End Try
    End Sub
End Class
