Imports System.Reflection
Imports PrizeWinner

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts each test behind the expiry check in Main: the main window's default instance, set up
''' as Main sets it up (Main itself and the window's Load are never run), on new data folders.
''' </summary>
Friend Module Harness
    Private ready As Boolean

    ''' <summary>The main window, as Main leaves it; its lists emptied.</summary>
    Function MainForm() As frmMain
        Dim f As frmMain = PrizeWinner.My.MyProject.Forms.frmMain
        If Not ready Then
            ready = True
            App設定.appSettings = New SetConfing
            f.CheckedListBox1.Items.AddRange({"馬連", "ワイド", "馬単", "３連複", "３連単"})
            f.NumericUpDown1.Minimum = 1986
            f.NumericUpDown1.Maximum = Year(Today) + 1
            f.ComboBox1.Items.Add("全月")
            For m As Integer = 1 To 12
                f.ComboBox1.Items.Add(Format(m, "00月"))
            Next
            f.ListBox1.Items.AddRange({"特別レース", "特別馬毎成績", "開催レース(過去５走)", "票数", "払戻",
                                       "馬毎成績(過去すべて)", "HoseNews仔馬", "確定オッズ", "調教師", "騎手",
                                       "スケジュール", "賞金予想"})
            f.ListView1.View = View.Details
            f.ListView1.Columns.Add("開催日", 120)
            f.ListView2.View = View.Details
            f.ListView2.CheckBoxes = True
            For Each title As String In {"馬場", "Ｒ", "条件", "特別", "頭数", "距離", "発走", "開催日", "Start", "Fin"}
                f.ListView2.Columns.Add(title, 60)
            Next
        End If
        f.ListView1.Items.Clear()
        f.ListView2.Items.Clear()
        Return f
    End Function

    ''' <summary>New empty data and workbook folders, set as the settings dialog sets them.</summary>
    Function NewFolders() As String
        ' Books left open by an earlier test would be taken again under their old paths.
        If Process.GetProcessesByName("Excel").Length > 0 Then
            For Each b As Microsoft.Office.Interop.Excel.Workbook In New Microsoft.Office.Interop.Excel.Application().Workbooks
                b.Close()
            Next
        End If
        Dim root As String = Path.Combine(Path.GetTempPath(), "pw-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(root)
        オープン.DenPath = root & "/data\"
        オープン.xlsPath = root & "/xls\"
        For Each d As String In {"data/Den", "data/RCOV", "data/TCOV", "xls"}
            Directory.CreateDirectory(Path.Combine(root, d))
        Next
        Return root
    End Function

    ''' <summary>Runs a private event handler of a window as its control would.</summary>
    Sub Raise(target As Object, handler As String)
        target.GetType().GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public) _
            .Invoke(target, {target, EventArgs.Empty})
    End Sub

    ''' <summary>A record of size spaces with each (1-based position, text) pair put in place.</summary>
    Function Rec(size As Integer, ParamArray at As Object()) As String
        Dim s As String = Space(size)
        For i As Integer = 0 To at.Length - 1 Step 2
            Mid(s, at(i)) = at(i + 1)
        Next
        Return s
    End Function

    ''' <summary>Writes an executable shell script.</summary>
    Sub Script(file As String, body As String)
        IO.File.WriteAllText(file, "#!/bin/sh" & vbLf & body & vbLf)
        Process.Start("chmod", "+x " & file).WaitForExit()
    End Sub

    ''' <summary>Waits up to ten seconds for done.</summary>
    Sub WaitUntil(done As Func(Of Boolean))
        Dim until As Date = Now.AddSeconds(10)
        Do Until done() OrElse Now > until
            Threading.Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>Writes a text file in the program's encoding, one line per record.</summary>
    Sub WriteLines(file As String, ParamArray lines As String())
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.WriteAllLines(file, lines, Text.Encoding.Default)
    End Sub
End Module
