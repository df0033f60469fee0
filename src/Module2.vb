' Drives Excel through COM interop. GetExcel attaches to a running Excel or starts one, opens or
' creates the target workbook, and then Sheet_Add pads and renames its sheets for the requested
' book type. The module fields xlApp, xlSheet and SelectCell hold the current objects, so GetExcel
' must succeed before Sheet_Add or xls_Check run. The border helpers need SelectCell to be
' assigned first. Excel_Nothing releases the held COM objects and restores Excel's calculation,
' screen updating and visibility, and Err_Check brings Excel back into view before calling it.
' Lookup functions give color numbers and per-frame runner counts by frame number or field size.
Option Strict On
Imports Microsoft.Office.Interop

Module シートエクセル
    Public xlApp As Excel.Application
    Public xlBook As Excel.Workbook
    Public xlBooks As Excel.Workbooks
    Public xlSheet As Excel.Worksheet
    Public xlSheets As Excel.Worksheets
    Public SelectCell As Excel.Range
    ''' <summary>
    ''' Holds the bare book name in one step and then the full path, and Excel_Save reuses it for
    ''' the name with its extension.
    ''' </summary>
    Dim xlsFile As String = ""
    Dim i, j, k As Integer
    Dim t, Sum As Integer

    WithEvents Hlp As Process

    ''' <summary>
    ''' The handler ends the whole application as soon as the Hlp process exits.
    ''' </summary>
    Private Sub Process1_Exited(ByVal sender As Object, ByVal e As System.EventArgs) Handles Hlp.Exited
        End
        Hlp = New Process
        AddHandler Hlp.Exited, AddressOf Process1_Exited
        Hlp.EnableRaisingEvents = True

        Hlp.StartInfo.FileName = AppPath() & "JvPadock.chm"
        Hlp.Start()

        Hlp.CloseMainWindow()
    End Sub

    ''' <summary>
    ''' xlsFolder is concatenated directly with xlsBook, so it must end with a path separator.
    ''' xlsBook must include the extension because it is compared to Workbook.Name.
    ''' </summary>
    Public Sub GetExcel(xlsFolder As String, xlsBook As String, BookType As Integer)

        Dim CreateBook As Boolean

        ' When ExcelStart is set, Excel_Start_Check returns False at once if no Excel process
        ' exists, so Process.Start launches Excel. The code then waits before attaching with
        ' GetObject.
        If App設定.appSettings.ExcelStart = True Then
            If Excel_Start_Check() = True Then
            Else
                Process.Start("Excel")
            End If
            ' The Boolean result is not used, so attaching proceeds even after the 30 second wait
            ' runs out.
            Excel_Start_Loop()
            xlApp = CType(GetObject(, "Excel.Application"), Excel.Application)
        Else
            ' Without the ExcelStart setting, a new instance is created only when no Excel process
            ' exists; otherwise the running instance is attached.
            If Process.GetProcessesByName("Excel").Length = 0 Then
                xlApp = New Excel.Application
                xlApp.Application.Visible = True
            Else
                xlApp = CType(GetObject(, "Excel.Application"), Excel.Application)
            End If
            DoEvents()
            With xlApp
                ' Restores a minimized or maximized Excel window to normal size.
                If .Application.WindowState <> Excel.XlWindowState.xlNormal Then .Application.WindowState = Excel.XlWindowState.xlNormal
            End With
        End If

        ' The version string is converted to a number, so "16.0" gives 16. Anything below 12 is
        ' released and the method returns without opening a book.
        If CDbl(xlApp.Application.Version) < 12 Then
            DoEvents()
            xlApp.Application.Visible = True
            MessageBox.Show("Excel 2007 以上が必要です")

            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            Exit Sub
        End If
        DoEvents()

        xlsFile = xlsBook
        ' A book that is already open is matched by name and activated. In that case CreateBook is
        ' True, so nothing is opened or created below.
        For Each xlBook As Excel.Workbook In xlApp.Workbooks
            DoEvents()
            If xlBook.Name = xlsFile Then
                CreateBook = True
                xlBook.Activate()
                Exit For
            End If
        Next

        xlsFile = xlsFolder & xlsBook
        ' A missing folder is passed to MakePathAux before any save into it.
        If Not System.IO.Directory.Exists(xlsFolder) = True Then
            MakePathAux(xlsFolder)
        End If

        If CreateBook = True Then
        Else
            ' Whether Add plus SaveAs or Open runs, the resulting book becomes the active
            ' workbook, and Sheet_Add depends on that.
            If Not System.IO.File.Exists(xlsFile) = True Then
                xlApp.Workbooks.Add()

                xlApp.ActiveWorkbook.SaveAs(xlsFile)
            Else
                xlApp.Workbooks.Open(xlsFile)
            End If
        End If

        If CreateBook = True Then CreateBook = False

        Sheet_Add(BookType)

        DoEvents()
        ' Returns focus to the main form after Excel has been brought up.
        frmMain.Select()
    End Sub

    ''' <summary>
    ''' BookType 0 needs 13 sheets (1R to 12R, then 成績), 1 needs 8 named from xlSheetY, and 2 needs
    ''' 12 (1R to 12R). For example, a book with 3 sheets and BookType 1 gets k = 5 new sheets. Any
    ''' other BookType leaves k at 0, so nothing is added or renamed and only sheet 1 is selected.
    ''' </summary>
    Private Sub Sheet_Add(BookType As Integer)

        Dim i As Integer
        Dim k As Integer
        ' Index 0 is empty so that sheet i takes xlSheetY(i) directly for i from 1 to 8.
        Dim xlSheetY() As String = {"", "単複", "枠連", "馬連", "ワイドL", "ワイドH", "馬単", "３連複", "３連単"}

        k = 0
        i = 0

        With xlApp.ActiveWorkbook
            Select Case BookType
                Case 0
                    If 13 > .Worksheets.Count Then k = 13 - .Worksheets.Count
                Case 1
                    If 8 > .Worksheets.Count Then k = 8 - .Worksheets.Count
                Case 2
                    If 12 > .Worksheets.Count Then k = 12 - .Worksheets.Count
            End Select
            If k > 0 Then
                For i = 1 To k
                    xlSheet = CType(.Worksheets.Add, Excel.Worksheet)
                    ' Worksheets.Add inserts before the active sheet, so each new sheet is moved
                    ' after the last one to keep the existing sheets at the front.
                    xlSheet.Move(, .Worksheets(.Worksheets.Count))
                Next
            End If

            Select Case BookType
                Case 0
                    k = 13
                Case 1
                    k = 8
                Case 2
                    k = 12
            End Select

            ' Only the first k sheets are renamed, and any extra sheets beyond k are left as they
            ' are.
            For i = 1 To k
                xlSheet = CType(.Worksheets(i), Excel.Worksheet)
                Select Case k
                    Case 8
                        xlSheet.Name = xlSheetY(i)
                    Case 12
                        xlSheet.Name = CStr(i) & "R"
                    Case 13
                        Select Case i
                            Case 13
                                xlSheet.Name = "成績"
                            Case Else
                                xlSheet.Name = CStr(i) & "R"
                        End Select
                End Select
            Next
            CType(.Worksheets(1), Excel.Worksheet).Select()
        End With

    End Sub
    ''' <summary>
    ''' Does nothing when no Excel process runs. Otherwise it attaches, turns screen updating on,
    ''' shows Excel, restores only a minimized window, and releases everything through
    ''' Excel_Nothing.
    ''' </summary>
    Public Sub Err_Check()
        If Process.GetProcessesByName("Excel").Length = 0 Then
            Exit Sub
        End If

        xlApp = CType(GetObject(, "Excel.Application"), Excel.Application)

        With xlApp
            .ScreenUpdating = True
            .Application.Visible = True
            Select Case .Application.WindowState
                Case Microsoft.Office.Interop.Excel.XlWindowState.xlNormal
                Case Microsoft.Office.Interop.Excel.XlWindowState.xlMaximized
                Case Microsoft.Office.Interop.Excel.XlWindowState.xlMinimized
                    .Application.WindowState = Microsoft.Office.Interop.Excel.XlWindowState.xlNormal
            End Select
        End With
        Excel_Nothing()
        xlApp = Nothing
        SelectCell = Nothing
        On Error Resume Next
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' On Error Resume Next lets every release step run even if one fails. Before xlApp is
    ''' released, Excel waits one second and then gets automatic calculation, screen updating and
    ''' visibility back.
    ''' </summary>
    Public Sub Excel_Nothing()
        On Error Resume Next
        If Process.GetProcessesByName("Excel").Length = 0 Then
            Exit Sub
        End If
        If SelectCell Is Nothing Then
        Else
            System.Runtime.InteropServices.Marshal.ReleaseComObject(SelectCell)
        End If
        If xlSheet Is Nothing Then
        Else
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlSheet)
        End If
        If xlSheets Is Nothing Then
        Else
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlSheets)
        End If
        If xlBook Is Nothing Then
        Else
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlBook)
        End If
        If xlBooks Is Nothing Then
        Else
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlBooks)
        End If
        If xlApp Is Nothing Then
        Else
            Wait_Sleep(1000)
            xlApp.Application.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationAutomatic
            xlApp.Application.ScreenUpdating = True
            xlApp.Application.Visible = True
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
        End If
        xlApp = Nothing
        SelectCell = Nothing
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' xlsBook is given without an extension. OldXLS = 1 forces ".xls"; otherwise the Excel version
    ''' picks the extension, so "Data" with version "16.0" becomes "Data.xlsx". Only the first open
    ''' book with that name is saved.
    ''' </summary>
    Public Sub Excel_Save(xlsBook As String, OldXLS As Integer)

        If Process.GetProcessesByName("Excel").Length = 0 Then
        Else
            ' This local xlApp shadows the module field, so releasing it leaves the module's xlApp
            ' untouched.
            Dim xlApp As Excel.Application = CType(GetObject(, "Excel.Application"), Excel.Application)
            If OldXLS = 1 Then
                xlsFile = xlsBook & ".xls"
            Else
                If CDbl(xlApp.Application.Version) > 11 Then
                    xlsFile = xlsBook & ".xlsx"
                Else
                    xlsFile = xlsBook & ".xls"
                End If
            End If
            For Each xlBook As Excel.Workbook In xlApp.Workbooks
                If xlBook.Name = xlsFile Then
                    xlBook.Save()
                    Exit For
                End If
            Next
            System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
        End If

    End Sub
    ''' <summary>
    ''' Returns False at once when no Excel process exists. Otherwise it polls within a one-minute
    ''' limit and returns True on the first check after a two-second sleep, unless the process has
    ''' gone by then.
    ''' </summary>
    Public Function Excel_Start_Check() As Boolean
        'エクセルを作ってプロセスが検知されるまで最大１分待つ
        '15秒かかるときもあるか。
        Dim Result As Boolean = False
        ' TimeSpan.Parse reads "00:01" as hours and minutes, which is one minute.
        Dim WaitTime As Date = Now + TimeSpan.Parse("00:01")

        If Process.GetProcessesByName("Excel").Length = 0 Then
            Exit Function
        End If
        Do While Now < WaitTime
            Wait_Sleep(2000)
            If Process.GetProcessesByName("Excel").Length = 0 Then
            Else
                Result = True
                Exit Do
            End If
            Wait_Sleep(1000)
        Loop
        Excel_Start_Check = Result
    End Function

    ''' <summary>
    ''' The 30 second deadline is fixed before the first 3 second sleep. Each poll then takes about
    ''' 3 seconds, and the function returns True as soon as any Excel process is seen.
    ''' </summary>
    Public Function Excel_Start_Loop() As Boolean
        Dim Result As Boolean = False
        'エクセルを作ってプロセスが検知されるまで最大３０秒待つ
        '15秒かかるときもあるか。
        Dim WaitTime As Date = Now + TimeSpan.Parse("00:00:30")
        Wait_Sleep(3000)
        Do While Now < WaitTime
            Wait_Sleep(2000)
            If Process.GetProcessesByName("Excel").Length = 0 Then
            Else
                Result = True
                Exit Do
            End If
            Wait_Sleep(1000)
        Loop
        Excel_Start_Loop = Result
    End Function

    ''' <summary>
    ''' Scans every sheet of the active workbook for an exact name match. It leaves xlSheet pointing
    ''' at the last sheet scanned rather than at the match.
    ''' </summary>
    Public Function xls_Check(Yomi As String) As Boolean
        Dim i As Integer
        Dim Result As Boolean = False

        With xlApp.ActiveWorkbook
            For i = 1 To .Worksheets.Count
                xlSheet = CType(.Worksheets(i), Excel.Worksheet)
                If xlSheet.Name = Yomi Then

                    Result = True
                End If
            Next
        End With

        xls_Check = Result
    End Function

    ''' <summary>
    ''' Frames 1 to 8 map to fixed color numbers and any other value gives 1. Sheet_Color holds the
    ''' same table, so a change to one needs the same change in the other.
    ''' </summary>
    Public Function Wakjun_Color(Wakjun As Integer) As Integer
        Select Case Wakjun
            Case 1
                Wakjun_Color = 2
            Case 2
                Wakjun_Color = 1
            Case 3
                Wakjun_Color = 3
            Case 4
                Wakjun_Color = 5
            Case 5
                Wakjun_Color = 6
            Case 6
                Wakjun_Color = 4
            Case 7
                Wakjun_Color = 45
            Case 8
                Wakjun_Color = 38
            Case Else
                Wakjun_Color = 1
        End Select
    End Function

    ''' <summary>
    ''' Returns one digit per frame, and for 9 to 18 runners the digits add up to the runner count.
    ''' For example, 12 gives "11112222": frames 1 to 4 hold one runner and frames 5 to 8 hold two.
    ''' Any other count, including fewer than 9, gives "11111111".
    ''' </summary>
    Public Function Wak_Line(Tosu As Integer) As String
        Select Case Tosu

            Case 9
                Wak_Line = "11111112"
            Case 10
                Wak_Line = "11111122"
            Case 11
                Wak_Line = "11111222"
            Case 12
                Wak_Line = "11112222"
            Case 13
                Wak_Line = "11122222"
            Case 14
                Wak_Line = "11222222"
            Case 15
                Wak_Line = "12222222"
            Case 16
                Wak_Line = "22222222"
            Case 17
                Wak_Line = "22222223"
            Case 18
                Wak_Line = "22222233"
            Case Else
                Wak_Line = "11111111"
        End Select
    End Function

    Public Function Sheet_Color(WakNo As Integer) As Integer
        Select Case WakNo
            Case 1
                Sheet_Color = 2
            Case 2
                Sheet_Color = 1
            Case 3
                Sheet_Color = 3
            Case 4
                Sheet_Color = 5
            Case 5
                Sheet_Color = 6
            Case 6
                Sheet_Color = 4
            Case 7
                Sheet_Color = 45
            Case 8
                Sheet_Color = 38
            Case Else
                Sheet_Color = 1
        End Select
    End Function

    ''' <summary>
    ''' Frames 2, 3 and 4 get 2 and every other value gets 1.
    ''' </summary>
    Public Function Sheet_Font(WakNo As Integer) As Integer
        Select Case WakNo
            Case 2, 3, 4
                Sheet_Font = 2
            Case Else
                Sheet_Font = 1
        End Select
    End Function

    ''' <summary>
    ''' Acts on SelectCell, which must already be set. Inside vertical lines are always hairline; 0
    ''' adds top and bottom edges, 2 or more adds inside horizontal lines, and 1 or a negative value
    ''' gets only the vertical lines.
    ''' </summary>
    Public Sub BorderIn(Cell_Line As Integer)

        With SelectCell
            .Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlHairline
            If Cell_Line = 0 Then
                .Borders(Excel.XlBordersIndex.xlEdgeTop).Weight = Excel.XlBorderWeight.xlHairline
                .Borders(Excel.XlBordersIndex.xlEdgeBottom).Weight = Excel.XlBorderWeight.xlHairline
            End If
            If Cell_Line >= 2 Then
                .Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlHairline
            End If
        End With
    End Sub

    ''' <summary>
    ''' The argument is ignored, and all four outer edges of SelectCell become hairline.
    ''' </summary>
    Public Sub BorderLight(dammy As Integer)
        With SelectCell
            .Borders(Excel.XlBordersIndex.xlEdgeTop).Weight = Excel.XlBorderWeight.xlHairline
            .Borders(Excel.XlBordersIndex.xlEdgeLeft).Weight = Excel.XlBorderWeight.xlHairline
            .Borders(Excel.XlBordersIndex.xlEdgeBottom).Weight = Excel.XlBorderWeight.xlHairline
            .Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = Excel.XlBorderWeight.xlHairline
        End With
    End Sub

    ''' <summary>
    ''' The argument is ignored, and all four outer edges of SelectCell become thin lines.
    ''' </summary>
    Public Sub BorderOut(dammy As Integer)
        With SelectCell
            .Borders(Excel.XlBordersIndex.xlEdgeTop).Weight = Excel.XlBorderWeight.xlThin
            .Borders(Excel.XlBordersIndex.xlEdgeLeft).Weight = Excel.XlBorderWeight.xlThin
            .Borders(Excel.XlBordersIndex.xlEdgeBottom).Weight = Excel.XlBorderWeight.xlThin
            .Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = Excel.XlBorderWeight.xlThin
        End With
    End Sub

    ''' <summary>
    ''' Left and right edges are thin and inside lines are hairline. The top and bottom edges keep
    ''' whatever border they had.
    ''' </summary>
    Public Sub BorderInOut(dammy As Integer)
        With SelectCell
            .Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlHairline
            .Borders(Excel.XlBordersIndex.xlEdgeLeft).Weight = Excel.XlBorderWeight.xlThin
            .Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = Excel.XlBorderWeight.xlThin
            .Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlHairline
        End With
    End Sub
End Module
