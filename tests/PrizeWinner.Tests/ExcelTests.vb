Imports ClosedXML.Excel
Imports PrizeWinner
Imports Microsoft.Office.Interop

Public Class ExcelTests
    Private Shared Function Running() As Boolean
        ' Any process named Excel counts, whoever started it.
        Return Process.GetProcessesByName("Excel").Length > 0
    End Function

    Private Shared Sub KillExcel()
        For Each p As Process In Process.GetProcessesByName("Excel")
            ' The wait lets a later count no longer see the killed process.
            p.Kill()
            p.WaitForExit()
        Next
    End Sub

    <Fact>
    Sub GetExcelCreatesSavesAndOpensBooksWithTheirSheets()
        ' This sets up the default form instance and the settings that GetExcel uses.
        MainForm()
        Dim root As String = NewFolders()
        シートエクセル.GetExcel(オープン.xlsPath, "race.xlsx", 0)
        シートエクセル.xlApp.ActiveWorkbook.Save()
        ' ClosedXML reads the saved file without Excel, so the sheets checked are those on disk.
        Using book As New XLWorkbook(Path.Combine(root, "xls", "race.xlsx"))
            Assert.Equal({"1R", "2R", "3R", "4R", "5R", "6R", "7R", "8R", "9R", "10R", "11R", "12R", "成績"},
                         book.Worksheets.Select(Function(w) w.Name).ToArray())
        End Using

        ' An open book is taken again, not opened twice.
        Dim books As Integer = シートエクセル.xlApp.Workbooks.Count
        シートエクセル.GetExcel(オープン.xlsPath, "race.xlsx", 0)
        ' Calling again with race.xlsx open is expected to leave the number of open books
        ' unchanged.
        Assert.Equal(books, シートエクセル.xlApp.Workbooks.Count)

        ' A saved book is opened from its file and keeps what it holds.
        シートエクセル.GetExcel(オープン.xlsPath, "odds.xlsx", 1)
        CType(シートエクセル.xlApp.ActiveWorkbook.Sheets(2), Excel.Worksheet).Cells(3, 2).Value = 4.5
        シートエクセル.xlApp.ActiveWorkbook.Save()
        シートエクセル.xlApp.Workbooks("odds.xlsx").Close()
        シートエクセル.GetExcel(オープン.xlsPath, "odds.xlsx", 2)
        Dim opened As Excel.Workbook = シートエクセル.xlApp.ActiveWorkbook
        Assert.Equal("odds.xlsx", opened.Name)
        Assert.Equal(4.5, CDbl(CType(opened.Sheets("2R"), Excel.Worksheet).Cells(3, 2).Value))
        opened.Save()
        Using book As New XLWorkbook(Path.Combine(root, "xls", "odds.xlsx"))
            ' odds.xlsx, made with 1, is expected to have twelve sheets, where race.xlsx, made
            ' with 0, had thirteen.
            Assert.Equal(12, book.Worksheets.Count)
            Assert.Equal(4.5, book.Worksheet("2R").Cell(3, 2).GetDouble())
        End Using
    End Sub

    <Fact>
    Sub OldExcelSettingStartsExcelAndTakesTheRunningOne()
        MainForm()
        Dim root As String = NewFolders()
        KillExcel()
        App設定.appSettings.ExcelStart = True
        Try
            シートエクセル.GetExcel(オープン.xlsPath, "old.xlsx", 2)
        Finally
            ' appSettings is shared by all tests, so the setting is put back even when GetExcel
            ' throws.
            App設定.appSettings.ExcelStart = False
        End Try
        Assert.True(Running())
        Assert.Equal("old.xlsx", シートエクセル.xlApp.ActiveWorkbook.Name)
        Assert.Equal(12, シートエクセル.xlApp.ActiveWorkbook.Worksheets.Count)
        Assert.True(File.Exists(Path.Combine(root, "xls", "old.xlsx")))
    End Sub

    <Fact>
    Sub StartButtonStartsExcelOnlyWhenNoneRuns()
        Dim f As frmMain = MainForm()
        KillExcel()
        Raise(f, "Button4_Click")
        WaitUntil(AddressOf Running)
        Assert.Equal(1, Process.GetProcessesByName("Excel").Length)
        Raise(f, "Button4_Click")
        ' The second click gets time to start a second Excel before the recount.
        Threading.Thread.Sleep(1000)
        Assert.Equal(1, Process.GetProcessesByName("Excel").Length)
    End Sub

    <Fact>
    Sub ReleaseButtonGivesBackAVisibleRedrawingExcel()
        Dim f As frmMain = MainForm()
        Dim xls As New Excel.Application
        ' Hidden, not redrawing and minimised; Button3 is expected to undo each of these.
        xls.Visible = False
        xls.ScreenUpdating = False
        xls.WindowState = Excel.XlWindowState.xlMinimized
        Raise(f, "Button3_Click")
        Assert.True(xls.Visible)
        Assert.True(xls.ScreenUpdating)
        Assert.Equal(Excel.XlWindowState.xlNormal, xls.WindowState)
        Assert.Equal(Excel.XlCalculation.xlCalculationAutomatic, xls.Calculation)
    End Sub

    <Fact>
    Sub ExcelCheckClosesEveryExcelStartsOneAndReportsItUsable()
        MainForm()
        KillExcel()
        ' Two Excel whose parent never reaps them: once killed, they stay listed until it ends.
        Dim parent As Process = Process.Start("sh", "-c ""Excel & Excel & exec sleep 60""")
        WaitUntil(Function() Process.GetProcessesByName("Excel").Length = 2)
        ' From here on each start of Excel is counted, then handed to the stand-in.
        Dim bin As String = NewFolders()
        Dim was As String = Environment.GetEnvironmentVariable("PATH")
        File.WriteAllText(Path.Combine(bin, "starts"), "")
        Script(Path.Combine(bin, "Excel"), "echo >> " & bin & "/starts; PATH='" & was & "' exec Excel")
        Try
            Environment.SetEnvironmentVariable("PATH", bin & ":" & was)
            Using dialog As New frmSET
                Raise(dialog, "Button3_Click")
                Assert.Equal("自動起動で使用できます", dialog.Button3.Text)
                Assert.False(dialog.CheckBox2.Checked)
            End Using
        Finally
            Environment.SetEnvironmentVariable("PATH", was)
            ' Killing the parent lets the two killed Excel processes be reaped, so the final wait
            ' can end.
            parent.Kill()
        End Try
        ' Exactly one start is expected while the dialog checks, after closing the two that ran.
        Assert.Equal(1, File.ReadAllLines(Path.Combine(bin, "starts")).Length)
        WaitUntil(Function() Not Running())
        Assert.False(Running())
    End Sub
End Class
