Imports PrizeWinner

''' <summary>Jobs 2, 3, 4, 27, 32, 34: 初期設定, the settings file, the options, the help files, the size rule.</summary>
Public Class SettingsTests
    ''' <summary>
    ''' The settings file sits beside the program under the program's name with ".ini.config". Each
    ''' test deletes it in Finally, so a file left by one test never feeds another.
    ''' </summary>
    Private ReadOnly SetFile As String = AppPath() & SoftName & ".ini.config"

    <Fact>
    Sub SettingsFileKeepsFoldersAndOptionsBetweenRuns()
        ' The controls are set, Confing_Close writes them, every value is blanked, and
        ' Confing_Open must bring each one back. The assertions expect CheckBox1 to give JraTosu,
        ' RadioButton7 to give ExcelView 1, checked item 3 to give sikiFuk3 but not sikiTan3, and
        ' ListBox1's index to give ExcelSheet.
        Dim f As frmMain = MainForm()
        Dim root As String = NewFolders()
        appSettings = New SetConfing With {.dirJra = DenPath, .dirXLS = xlsPath, .Location = New Drawing.Point(30, 40), .Height = 600}
        ' The list's starting selection is kept so that Finally can put it back for the tests that
        ' follow.
        Dim sheet As Integer = f.ListBox1.SelectedIndex
        Try
            f.CheckBox1.Checked = True
            f.RadioButton7.Checked = True
            f.CheckedListBox1.SetItemChecked(3, True)
            f.CheckedListBox1.SelectedIndex = 3
            f.ListBox1.SelectedIndex = 8 : f.ListBox1.SelectedIndex = 7 ' a change, whatever an earlier test chose
            Confing_Close()
            ' With the settings object and both folder paths cleared, every asserted value can
            ' only have come from the file.
            appSettings = New SetConfing : DenPath = Nothing : xlsPath = Nothing
            Confing_Open()
            ' The folder read back is the stored one with a "\" added at its end.
            Assert.Equal(root & "/data\", DenPath)
            Assert.Equal(root & "/xls\", xlsPath)
            Assert.Equal(New Drawing.Point(30, 40), appSettings.Location)
            Assert.Equal(600, appSettings.Height)
            Assert.True(appSettings.JraTosu)
            Assert.Equal(1, appSettings.ExcelView)
            Assert.True(appSettings.sikiFuk3)
            Assert.False(appSettings.sikiTan3)
            Assert.Equal(7, appSettings.ExcelSheet)
        Finally
            File.Delete(SetFile)
            f.CheckBox1.Checked = False : f.RadioButton7.Checked = False
            f.CheckedListBox1.SetItemChecked(3, False) : f.CheckedListBox1.SelectedIndex = -1
            Try ' back to no choice, where the list's handler has no item to show
                f.ListBox1.SelectedIndex = sheet
            Catch ex As NullReferenceException
            End Try
            appSettings = New SetConfing
        End Try
    End Sub

    <Fact>
    Sub UnreadableOrMissingSettingsFileLeavesTheDefaultsAndCloseWritesItAnew()
        MainForm()
        NewFolders()
        Dim kept As String = DenPath
        Try
            ' The XML breaks off after its first value. Open must then keep the defaults, with
            ' JraTosu false, and keep the data folder already set.
            File.WriteAllText(SetFile, "<SetConfing><JraTosu>true")
            appSettings.JraTosu = True
            Confing_Open()
            Assert.False(appSettings.JraTosu)
            Assert.Equal(kept, DenPath)
            ' What is set then is written at close and read back.
            appSettings.JraTosu = True : appSettings.dirJra = kept
            ' Close writes a new file over the broken one, and Open reads the JraTosu just set
            ' back from it.
            Confing_Close()
            Confing_Open()
            Assert.True(appSettings.JraTosu)
            File.Delete(SetFile)
            appSettings.JraTosu = True
            ' With no file at all, Open again leaves the defaults and the data folder as they
            ' were.
            Confing_Open()
            Assert.False(appSettings.JraTosu)
            Assert.Equal(kept, DenPath)
        Finally
            File.Delete(SetFile)
            appSettings = New SetConfing
        End Try
    End Sub

    <Fact>
    Sub SaveAndCloseCreatesTheFoldersAndCloseKeepsOnlyTheOldExcelBox()
        MainForm()
        Dim root As String = NewFolders()
        Dim before As String = DenPath
        Try
            Using d As New frmSET
                Raise(d, "frmSET_Load")
                Assert.Equal(before, d.TextBox1.Text)
                d.TextBox1.Text = root & "/new"
                d.CheckBox2.Checked = True
                Raise(d, "Button5_Click")
            End Using
            ' Button5 leaves the data folder as it was, but ExcelStart follows CheckBox2.
            Assert.Equal(before, DenPath)
            Assert.True(appSettings.ExcelStart)
            Using d As New frmSET
                Raise(d, "frmSET_Load")
                d.TextBox1.Text = root & "/new"
                d.TextBox2.Text = root & "/books"
                Raise(d, "Button4_Click")
            End Using
            ' Button4 takes both folders, adds a trailing "\", and creates Den, RCOV and TCOV
            ' under the data folder as well as the workbook folder.
            Assert.Equal(root & "/new\", DenPath)
            Assert.Equal(root & "/books\", appSettings.dirXLS)
            For Each sub_ As String In {"new/Den", "new/RCOV", "new/TCOV", "books"}
                Assert.True(Directory.Exists(Path.Combine(root, sub_)), sub_)
            Next
        Finally
            appSettings = New SetConfing
        End Try
    End Sub

    <Fact>
    Sub SettingsFileMenuHandsTheFileToNotepad()
        Dim f As frmMain = MainForm()
        Dim bin As String = NewFolders()
        Dim seen As String = Path.Combine(bin, "seen")
        Dim was As String = Environment.GetEnvironmentVariable("PATH")
        Script(Path.Combine(bin, "Notepad"), "printf %s ""$*"" > " & seen & ".t && mv " & seen & ".t " & seen)
        Try
            ' The folder goes first in PATH, using ":" as the separator, so that this Notepad is
            ' found before any other.
            Environment.SetEnvironmentVariable("PATH", bin & ":" & was)
            ' Close writes the settings file first, so the menu has a file to hand over.
            Confing_Close()
            Raise(f, "設定ファイルToolStripMenuItem_Click")
            WaitUntil(Function() File.Exists(seen))
            Assert.Equal(SetFile, File.ReadAllText(seen))
        Finally
            Environment.SetEnvironmentVariable("PATH", was)
            File.Delete(SetFile)
        End Try
    End Sub

    <Fact>
    Sub HelpFilesLieBesideTheProgram()
        ' Tests run from a shadow copy; the build puts the files beside the exe.
        Dim exe As String = New Uri(GetType(frmMain).Assembly.CodeBase).LocalPath
        ' Both help files share the program's base name and differ only in extension.
        Assert.Contains("初期設定", File.ReadAllText(Path.ChangeExtension(exe, ".htm")))
        Assert.Contains("初期設定", File.ReadAllText(Path.ChangeExtension(exe, ".txt")))
    End Sub

    <Fact>
    Sub ShownWindowKeepsAWidthAndAMinimumHeightThatHoldEveryControl()
        ' A window of its own, shown as the program shows it, without Load (which runs Main).
        Dim f As New frmMain
        ' The delegate is built from the same handler by name. This lets RemoveEventHandler find
        ' it and detach it before Show raises Load.
        GetType(Form).GetEvent("Load").RemoveEventHandler(f, [Delegate].CreateDelegate(GetType(EventHandler), f, "frmMain_Load"))
        f.Show()
        Try
            f.Size = New Drawing.Size(300, 300)
            Dim width As Integer = f.Width
            For Each c As Control In f.Controls
                ' Asking for 300 by 300 must still leave every control inside the client area, so
                ' the form holds a minimum size.
                Assert.True(f.ClientRectangle.Contains(c.Bounds), c.Name & " " & c.Bounds.ToString())
            Next
            ' A width of 2000 is refused and the earlier width stays, while a height of 700 is
            ' taken as given.
            f.Size = New Drawing.Size(2000, 700)
            Assert.Equal(New Drawing.Size(width, 700), f.Size)
        Finally
            f.Dispose()
        End Try
    End Sub
End Class
