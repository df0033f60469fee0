Imports JVDTLabLib
Imports PrizeWinner

''' <summary>
''' The four download jobs through the JV-Link stand-in, served from record files in a temp folder.
''' </summary>
Public Class DownloadTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own empty folder of JV-Link
    ''' data.
    ''' </summary>
    Private ReadOnly jv As String = Path.Combine(Path.GetTempPath(), "jv-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly root As String = NewFolders()

    Sub New()
        ' JVLink.DataPath reads JVLINK_DATA on each JVInit and open, so the folder takes effect
        ' before the jobs run.
        Environment.SetEnvironmentVariable("JVLINK_DATA", jv)
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        ' Paid is shared, so it is reset here and the next test starts unpaid. Clearing the
        ' variable makes DataPath fall back to JVData.
        JVLink.Paid = False
        Environment.SetEnvironmentVariable("JVLINK_DATA", Nothing)
    End Sub

    ''' <summary>A record: type, kind, made on, race day, course 05, meeting, race 11, rest; n long.</summary>
    Private Shared Function Rec(id As String, n As Integer, Optional day As String = "20150104", Optional rest As String = "") As String
        ' The fields before rest take 2 + 9 + 8 + 6 + 2 = 27 characters. For example, Rec("RA",
        ' 30) ends in three spaces, and PadRight never shortens a longer record.
        Return (id & "720150101" & day & "050101" & "11" & rest).PadRight(n)
    End Function

    ''' <summary>Asserts that the file under the data folder holds exactly these lines.</summary>
    Private Sub Has(file As String, ParamArray lines As String())
        ' The file is read in Encoding.Default, the encoding WriteLines writes and JVRead reads.
        Assert.Equal(lines, IO.File.ReadAllLines(Path.Combine(root, "data", file), Text.Encoding.Default))
    End Sub

    <Fact>
    Sub WeeklyDownloadWritesMeetingAndRcovFiles()
        Dim f As frmMain = MainForm()
        ' Without Paid, every JVOpen answers -301 and nothing would be downloaded.
        JVLink.Paid = True
        Dim ids As String() = {"RA", "SE", "HR", "H1", "H6", "O1", "O2", "O3", "O4", "O5", "O6"}
        ' RA, SE and UM as long as the conversion reads them.
        Dim race As String() = ids.Select(Function(id) Rec(id, If(id = "RA", 1270, If(id = "SE", 553, 40)), rest:="   2012100001")).ToArray()
        WriteLines(Path.Combine(jv, "RACE", "a.jvd"), race)
        ' 11 + 1564 = 1575 characters, the UM length the conversion reads.
        Dim um As String = "UM720150101" & "2012100001".PadRight(1564)
        Dim bn As String = "BN720150101012345".PadRight(295) & "silks".PadRight(60)
        Dim rcov As String() = {race(0), race(1), um, Rec("KS", 40), Rec("CH", 40), bn}
        WriteLines(Path.Combine(jv, "RCOV", "a.jvd"), rcov)
        f.ComboBox1.SelectedIndex = 0
        f.NumericUpDown1.Value = 2015

        Raise(f, "Button5_Click")

        For i As Integer = 0 To ids.Length - 1
            ' Each record type of the RACE file is expected in its own card file. The file is
            ' named after day 20150104, Rec's default race day.
            Has("Den/2015/20150104" & ids(i) & ".txt", race(i))
        Next
        Has("RCOV/20150104.jra", "20150104")
        Dim names As String() = {"RA", "SE", "UM", "Kisi", "Chok", "Banusi"}
        For i As Integer = 0 To names.Length - 1
            ' The RCOV records are expected one to a file, in the order of names.
            Has("RCOV/" & names(i) & ".txt", rcov(i))
        Next
        Assert.True(IO.File.Exists(Path.Combine(root, "data/Den/BN/012345.bmp")))
        Assert.Equal("20150104", f.ListView1.Items(0).Text)
    End Sub

    <Fact>
    Sub WeeklyDownloadWithoutRcovDoesNothingWhenTheUserWillNotCreateIt()
        Dim f As frmMain = MainForm()
        JVLink.Paid = True
        WriteLines(Path.Combine(jv, "RACE", "a.jvd"), Rec("RA", 30))
        ' Without RCOV, Button5 asks whether to create it.
        Directory.Delete(Path.Combine(root, "data", "RCOV"))
        ' Answers No to the question whether to create RCOV.
        Using answer As New Timer With {.Interval = 200, .Enabled = True}
            AddHandler answer.Tick, Sub()
                                        For Each w As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                            If w.GetType().Name = "MessageBoxForm" Then w.DialogResult = DialogResult.No
                                        Next
                                    End Sub
            Raise(f, "Button5_Click")
        End Using
        Assert.False(Directory.Exists(Path.Combine(root, "data", "RCOV")))
        ' Answering No is expected to stop the job before any card folder for 2015 is made.
        Assert.False(Directory.Exists(Path.Combine(root, "data", "Den", "2015")))
    End Sub

    <Fact>
    Sub ResultsDownloadWritesEachMeetingOfEachFile()
        Dim f As frmMain = MainForm()
        JVLink.Paid = True
        ' Two records of one day in a.jvd and one of another day in b.jvd check that records are
        ' grouped by day across files.
        WriteLines(Path.Combine(jv, "RACE", "a.jvd"), Rec("RA", 30), Rec("RA", 30, rest:="2"))
        WriteLines(Path.Combine(jv, "RACE", "b.jvd"), Rec("RA", 30, "20150105"))

        Raise(f, "Button6_Click")

        ' Records of the same day are expected in one file, in read order.
        Has("Den/2015/20150104RA.txt", Rec("RA", 30), Rec("RA", 30, rest:="2"))
        Has("Den/2015/20150105RA.txt", Rec("RA", 30, "20150105"))
        Assert.StartsWith("データ変換終了", f.ToolStripStatusLabel4.Text)
    End Sub

    <Fact>
    Sub SpecialDownloadWritesTokuAndTcovFiles()
        Dim f As frmMain = MainForm()
        JVLink.Paid = True
        ' TK as long as the special-race list reads it (no horses).
        Dim tk As String() = {Rec("TK", 21655), Rec("TK", 21655, "20150111")}
        WriteLines(Path.Combine(jv, "TOKU", "a.jvd"), tk)
        WriteLines(Path.Combine(jv, "TCOV", "a.jvd"), Rec("RA", 30), Rec("SE", 40), Rec("KS", 30))

        Raise(f, "Button7_Click")

        Has("TCOV/TK.txt", tk)
        Has("TCOV/RA.txt", Rec("RA", 30))
        Has("TCOV/SE.txt", Rec("SE", 40))
        Has("TCOV/Kisi.txt", Rec("KS", 30))
    End Sub

    <Fact>
    Sub SpecialDownloadThatCannotWriteTkTxtEndsWithTheError()
        JVLink.Paid = True
        WriteLines(Path.Combine(jv, "TOKU", "a.jvd"), Rec("TK", 30))
        ' A folder named TK.txt makes writing that file fail.
        Directory.CreateDirectory(Path.Combine(root, "data", "TCOV", "TK.txt"))
        ' Off the test's thread, so that a download that never ends fails the test.
        Dim run As Threading.Tasks.Task(Of String) = Threading.Tasks.Task.Run(Function()
                                                  Call New JvLinkDL().JvOpen("20150101000000", "TOKU", 2)
                                                  Return PrizeWinner.My.MyProject.Forms.frmMain.ToolStripStatusLabel4.Text
                                              End Function)
        ' Wait returns False after ten seconds, so a hung download fails here.
        Assert.True(run.Wait(10000))
        Assert.StartsWith("書込エラー:", run.Result)
    End Sub

    <Fact>
    Sub ScheduleDownloadWritesTheYearsFile()
        Dim f As frmMain = MainForm()
        JVLink.Paid = True
        Dim file As String = Path.Combine(jv, "YSCH", "a.jvd")
        WriteLines(file, Rec("YS", 30), Rec("YS", 30, "20150111"))
        ' Button8 asks from the first day of its Friday's year, next year's at the turn of a year.
        IO.File.SetLastWriteTime(file, Today.AddDays(7))

        Raise(f, "Button8_Click")

        Has("YS2015.txt", Rec("YS", 30), Rec("YS", 30, "20150111"))
    End Sub

    <Fact>
    Sub UnpaidDownloadWritesNothingAndShowsTheError()
        Dim f As frmMain = MainForm()
        WriteLines(Path.Combine(jv, "RACE", "a.jvd"), Rec("RA", 30))
        WriteLines(Path.Combine(jv, "RCOV", "a.jvd"), Rec("RA", 30))

        Raise(f, "Button5_Click")
        ' Only files are counted; the folders made by NewFolders do not count.
        Assert.Empty(Directory.GetFiles(Path.Combine(root, "data"), "*", SearchOption.AllDirectories))

        Dim dl As New JvLinkDL
        dl.JvOpen("20150101000000", "RACE", 2)
        Assert.Equal("JvOpenエラー:-301", f.ToolStripStatusLabel4.Text)
        ' -301 is the code SelectFiles returns when Paid is False.
        Assert.Equal(-301, dl.ErrCodeNo())
    End Sub
End Class
