' Stand-in for Microsoft Excel's COM object model (Microsoft.Office.Interop.Excel), a host
' program that cannot run here. It keeps in memory what the program writes (workbooks, sheets,
' cell values, fill colours), accepts other formatting without keeping it, and saves and opens
' real workbook files through ClosedXML. Every Application object is a view of the one running
' Excel; while it runs, a process named Excel exists (started through the Excel script in
' stubs/programs, found on PATH).
Imports System.IO
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlHAlign
        xlHAlignCenter = -4108
        xlHAlignLeft = -4131
        xlHAlignRight = -4152
    End Enum

    Public Enum XlVAlign
        xlVAlignCenter = -4108
        xlVAlignTop = -4160
    End Enum

    Public Enum XlOrientation
        xlVertical = -4166
    End Enum

    Public Enum Constants
        xlCenter = -4108
        xlRight = -4152
    End Enum

    Public Enum XlCalculation
        xlCalculationAutomatic = -4105
        xlCalculationManual = -4135
    End Enum

    Public Enum XlBordersIndex
        xlEdgeLeft = 7
        xlEdgeTop = 8
        xlEdgeBottom = 9
        xlEdgeRight = 10
        xlInsideVertical = 11
        xlInsideHorizontal = 12
    End Enum

    Public Enum XlBorderWeight
        xlHairline = 1
        xlThin = 2
    End Enum

    Public Enum XlWindowState
        xlMaximized = -4137
        xlMinimized = -4140
        xlNormal = -4143
    End Enum

    ''' <summary>The one running Excel: its workbooks and window state, shared by every view.</summary>
    Friend Class Host
        Friend Shared Books As New List(Of Workbook)
        Friend Shared Active As Workbook
        Friend Shared Visible As Boolean
        Friend Shared ScreenUpdating As Boolean = True
        Friend Shared Calculation As XlCalculation = XlCalculation.xlCalculationAutomatic
        Friend Shared WindowState As XlWindowState = XlWindowState.xlNormal
        Friend Shared NewBooks As Integer

        ''' <summary>An Excel that still runs: one killed stays listed until it is reaped, in state Z.</summary>
        Friend Shared Function Running() As Boolean
            For Each p As Process In Process.GetProcessesByName("Excel")
                Try
                    If Not File.ReadAllText("/proc/" & p.Id & "/stat").Contains(") Z ") Then Return True
                Catch ex As IOException ' reaped since it was listed
                End Try
            Next
            Return False
        End Function

        ''' <summary>Starts Excel's process and waits until it shows under its name.</summary>
        Friend Shared Sub Start()
            Books.Clear()
            Active = Nothing
            NewBooks = 0
            Visible = False
            ScreenUpdating = True
            Calculation = XlCalculation.xlCalculationAutomatic
            WindowState = XlWindowState.xlNormal
            Process.Start("Excel")
            Dim until As Date = Now.AddSeconds(10)
            Do Until Running() OrElse Now > until
                Threading.Thread.Sleep(50)
            Loop
        End Sub
    End Class

    Public Class Application
        ''' <summary>A new Excel object: a fresh Excel when none runs, else the running one.</summary>
        Public Sub New()
            If Not Host.Running() Then Host.Start()
        End Sub

        Friend Sub New(attach As Boolean)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Version As String
            Get
                ' Always "16.0" in this stub, whatever Excel it stands for; Excel reports the
                ' version that is installed.
                Return "16.0"
            End Get
        End Property

        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return New Workbooks()
            End Get
        End Property

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return Host.Active
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object
            Get
                If Host.Active Is Nothing Then Return Nothing
                Return Host.Active.ActiveSheet
            End Get
        End Property

        Public Property Visible As Boolean
            Get
                Return Host.Visible
            End Get
            Set(value As Boolean)
                Host.Visible = value
            End Set
        End Property

        Public Property ScreenUpdating As Boolean
            Get
                Return Host.ScreenUpdating
            End Get
            Set(value As Boolean)
                Host.ScreenUpdating = value
            End Set
        End Property

        Public Property Calculation As XlCalculation
            Get
                Return Host.Calculation
            End Get
            Set(value As XlCalculation)
                Host.Calculation = value
            End Set
        End Property

        Public Property WindowState As XlWindowState
            Get
                Return Host.WindowState
            End Get
            Set(value As XlWindowState)
                Host.WindowState = value
            End Set
        End Property
    End Class

    Public Class Workbooks
        Implements IEnumerable

        Public ReadOnly Property Count As Integer
            Get
                Return Host.Books.Count
            End Get
        End Property

        ''' <summary>By position from 1, or by the book's name.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Workbook
            Get
                If TypeOf Index Is String Then
                    Dim book = Host.Books.Find(Function(b) String.Equals(b.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If book Is Nothing Then Throw New ArgumentException("Workbook not open: " & CStr(Index))
                    Return book
                End If
                Return Host.Books(CInt(Index) - 1)
            End Get
        End Property

        Public Function Add() As Workbook
            Host.NewBooks += 1
            Dim book As New Workbook("Book" & Host.NewBooks)
            book.Sheets.AddNamed("Sheet1")
            Host.Books.Add(book)
            Host.Active = book
            Return book
        End Function

        ''' <summary>
        ''' Only cell values are read in here, so the file's formatting, fill colours and formulas
        ''' are dropped, whereas Excel keeps them on the opened workbook.
        ''' </summary>
        Public Function Open(Filename As String) As Workbook
            Dim book As New Workbook(Path.GetFileName(Filename))
            book.FullName = Filename
            Using file As New XLWorkbook(Filename)
                For Each ws As IXLWorksheet In file.Worksheets
                    Dim sheet As Worksheet = book.Sheets.AddNamed(ws.Name)
                    For Each c As IXLCell In ws.CellsUsed()
                        sheet.SetCell(c.Address.RowNumber, c.Address.ColumnNumber, c.Value)
                    Next
                Next
            End Using
            Host.Books.Add(book)
            Host.Active = book
            Return book
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Host.Books.ToList().GetEnumerator()
        End Function
    End Class

    Public Class Workbook
        Public Property Name As String
        Public Property FullName As String
        Public ReadOnly Sheets As Worksheets
        Friend ActiveIndex As Integer = 1

        Friend Sub New(bookName As String)
            Name = bookName
            Sheets = New Worksheets(Me)
        End Sub

        Public ReadOnly Property Worksheets As Worksheets
            Get
                Return Sheets
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                Return Sheets.List(Math.Min(ActiveIndex, Sheets.Count) - 1)
            End Get
        End Property

        Public Sub Activate()
            Host.Active = Me
        End Sub

        Public Sub Save()
            If FullName Is Nothing Then FullName = Path.Combine(Environment.CurrentDirectory, Name & ".xlsx")
            SaveAs(FullName)
        End Sub

        ''' <summary>Writes the values of every sheet to a real workbook file.</summary>
        Public Sub SaveAs(Filename As String)
            Using file As New XLWorkbook()
                For Each sheet As Worksheet In Sheets.List
                    Dim ws As IXLWorksheet = file.Worksheets.Add(sheet.Name)
                    For Each kv In sheet.Values
                        Dim cell As IXLCell = ws.Cell(CInt(kv.Key >> 14), CInt(kv.Key And &H3FFF))
                        Dim v As Object = kv.Value
                        If TypeOf v Is String OrElse TypeOf v Is Boolean OrElse TypeOf v Is Date Then
                            cell.SetValue(v)
                        ElseIf IsNumeric(v) Then
                            cell.SetValue(CDbl(v))
                        Else
                            cell.SetValue(CStr(v))
                        End If
                    Next
                    ' ColorIndex n is the file's indexed colour n + 7 (indexes 0 to 7 repeat the basics).
                    For Each kv In sheet.Fills
                        ws.Cell(CInt(kv.Key >> 14), CInt(kv.Key And &H3FFF)).Style.Fill.BackgroundColor = XLColor.FromIndex(kv.Value + 7)
                    Next
                Next
                file.SaveAs(Filename)
            End Using
            FullName = Filename
            Name = Path.GetFileName(Filename)
        End Sub

        ''' <summary>
        ''' With SaveChanges omitted, this stub closes without saving and without asking; Excel asks
        ''' the user about unsaved changes while its alerts are on.
        ''' </summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
            If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) Then Save()
            Host.Books.Remove(Me)
            If Host.Active Is Me Then Host.Active = Host.Books.LastOrDefault()
        End Sub
    End Class

    Public Class Sheets
        Implements IEnumerable

        Friend ReadOnly List As New List(Of Worksheet)
        Friend ReadOnly Book As Workbook

        Friend Sub New(owner As Workbook)
            Book = owner
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>By position from 1, or by the sheet's name.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                If TypeOf Index Is String Then
                    Dim sheet = List.Find(Function(s) String.Equals(s.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If sheet Is Nothing Then Throw New ArgumentException("No sheet named " & CStr(Index))
                    Return sheet
                End If
                Return List(CInt(Index) - 1)
            End Get
        End Property

        Friend Function AddNamed(sheetName As String) As Worksheet
            Dim sheet As New Worksheet(Me, sheetName)
            List.Add(sheet)
            Return sheet
        End Function

        ''' <summary>A new sheet, before the active one unless Before or After names another; it becomes active.</summary>
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing, Optional Count As Object = Nothing, Optional Type As Object = Nothing) As Object
            Dim n As Integer = 1
            Do While List.Exists(Function(s) s.Name = "Sheet" & n)
                n += 1
            Loop
            Dim sheet As New Worksheet(Me, "Sheet" & n)
            Dim at As Integer
            If After IsNot Nothing Then
                at = List.IndexOf(CType(After, Worksheet)) + 1
            ElseIf Before IsNot Nothing Then
                at = List.IndexOf(CType(Before, Worksheet))
            Else
                at = Math.Min(Book.ActiveIndex, List.Count + 1) - 1
                If at < 0 Then at = 0
            End If
            List.Insert(at, sheet)
            Book.ActiveIndex = at + 1
            Return sheet
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToList().GetEnumerator()
        End Function
    End Class

    Public Class Worksheets
        Inherits Sheets

        Friend Sub New(owner As Workbook)
            MyBase.New(owner)
        End Sub
    End Class

    Public Class Worksheet
        Public Property Name As String
        Friend ReadOnly Owner As Sheets
        ''' <summary>Cell values keyed by row * 16384 + column.</summary>
        Friend ReadOnly Values As New Dictionary(Of Long, Object)
        ''' <summary>Cell fill colours (Excel's ColorIndex), keyed as Values.</summary>
        Friend ReadOnly Fills As New Dictionary(Of Long, Integer)

        Friend Sub New(parent As Sheets, sheetName As String)
            Owner = parent
            Name = sheetName
        End Sub

        Friend Sub SetCell(row As Integer, col As Integer, value As Object)
            Dim key As Long = (CLng(row) << 14) Or col
            If value Is Nothing OrElse (TypeOf value Is String AndAlso CStr(value) = "") Then
                Values.Remove(key)
            Else
                Values(key) = value
            End If
        End Sub

        Friend Function GetCell(row As Integer, col As Integer) As Object
            Dim value As Object = Nothing
            Values.TryGetValue((CLng(row) << 14) Or col, value)
            Return value
        End Function

        Public ReadOnly Property Index As Integer
            Get
                Return Owner.List.IndexOf(Me) + 1
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, Excel.Range.MaxRow, Excel.Range.MaxCol)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Me, 1, 1, Excel.Range.MaxRow, Excel.Range.MaxCol, "R")
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Me, 1, 1, Excel.Range.MaxRow, Excel.Range.MaxCol, "C")
            End Get
        End Property

        ''' <summary>An address such as "A1", "A1:B2", "A:B,E:G" or "5:5", or the span of two ranges.</summary>
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                Dim first As Range = If(TypeOf Cell1 Is Range, CType(Cell1, Range), Excel.Range.Parse(Me, CStr(Cell1)))
                If Cell2 Is Nothing Then Return first
                Dim last As Range = If(TypeOf Cell2 Is Range, CType(Cell2, Range), Excel.Range.Parse(Me, CStr(Cell2)))
                Return New Range(Me, Math.Min(first.Row, last.Row), Math.Min(first.Column, last.Column),
                                 Math.Max(first.LastRow, last.LastRow), Math.Max(first.LastCol, last.LastCol))
            End Get
        End Property

        Public Sub [Select]()
            Activate()
        End Sub

        Public Sub Activate()
            Owner.Book.ActiveIndex = Index
            Host.Active = Owner.Book
        End Sub

        ''' <summary>
        ''' With neither Before nor After, this stub moves the sheet to the end of its own workbook;
        ''' Excel moves it into a new workbook instead.
        ''' </summary>
        Public Sub Move(Optional Before As Object = Nothing, Optional After As Object = Nothing)
            Owner.List.Remove(Me)
            If After IsNot Nothing Then
                Owner.List.Insert(Owner.List.IndexOf(CType(After, Worksheet)) + 1, Me)
            ElseIf Before IsNot Nothing Then
                Owner.List.Insert(Owner.List.IndexOf(CType(Before, Worksheet)), Me)
            Else
                Owner.List.Add(Me)
            End If
        End Sub
    End Class

    ''' <summary>A range's fill colour, kept for each cell of an area of up to 100,000 cells (not for whole sheets).</summary>
    Public Class Interior
        Private ReadOnly Owner As Range

        Friend Sub New(cells As Range)
            Owner = cells
        End Sub

        ''' <summary>
        ''' In this stub ColorIndex can only be set; Excel also lets it be read back.
        ''' </summary>
        Public WriteOnly Property ColorIndex As Object
            Set(value As Object)
                For Each a As Integer() In Owner.Areas
                    If CLng(a(2) - a(0) + 1) * (a(3) - a(1) + 1) > 100000 Then Continue For
                    For r As Integer = a(0) To a(2)
                        For c As Integer = a(1) To a(3)
                            Owner.Sheet.Fills((CLng(r) << 14) Or c) = CInt(value)
                        Next
                    Next
                Next
            End Set
        End Property
    End Class

    ''' <summary>Formatting that is accepted and not kept.</summary>
    Public Class Format
        Public Property ColorIndex As Object
        Public Property Size As Object
        Public Property Name As Object
        Public Property Weight As Object
    End Class

    Public Class Range
        Friend Const MaxRow As Integer = 1048576
        Friend Const MaxCol As Integer = 16384
        Friend ReadOnly Sheet As Worksheet
        Friend ReadOnly Areas As New List(Of Integer())
        ''' <summary>"R" for a Rows collection, "C" for Columns, "" for cells: how Item counts.</summary>
        Friend ReadOnly Kind As String

        Friend Sub New(ws As Worksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer, Optional rangeKind As String = "")
            Sheet = ws
            Kind = rangeKind
            Areas.Add({r1, c1, r2, c2})
        End Sub

        ''' <summary>Reads an A1-style address with one or more comma-separated areas.</summary>
        Friend Shared Function Parse(ws As Worksheet, address As String) As Range
            Dim result As Range = Nothing
            For Each part As String In address.Replace("$", "").Split(","c)
                Dim ends As String() = part.Trim().Split(":"c)
                Dim a As Integer() = Corner(ends(0))
                Dim b As Integer() = Corner(ends(ends.Length - 1))
                Dim r1 = If(a(0) = 0, 1, a(0)), c1 = If(a(1) = 0, 1, a(1))
                Dim r2 = If(b(0) = 0, MaxRow, b(0)), c2 = If(b(1) = 0, MaxCol, b(1))
                If result Is Nothing Then
                    result = New Range(ws, r1, c1, r2, c2)
                Else
                    result.Areas.Add({r1, c1, r2, c2})
                End If
            Next
            Return result
        End Function

        ''' <summary>"B3" gives {3, 2}; "B" gives {0, 2}; "3" gives {3, 0}.</summary>
        Private Shared Function Corner(text As String) As Integer()
            Dim col As Integer = 0, row As Integer = 0
            For Each ch As Char In text.ToUpperInvariant()
                If ch >= "A"c AndAlso ch <= "Z"c Then
                    col = col * 26 + (AscW(ch) - AscW("A"c) + 1)
                Else
                    row = row * 10 + (AscW(ch) - AscW("0"c))
                End If
            Next
            Return {row, col}
        End Function

        Public ReadOnly Property Row As Integer
            Get
                Return Areas(0)(0)
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return Areas(0)(1)
            End Get
        End Property

        Friend ReadOnly Property LastRow As Integer
            Get
                Return Areas(0)(2)
            End Get
        End Property

        Friend ReadOnly Property LastCol As Integer
            Get
                Return Areas(0)(3)
            End Get
        End Property

        ''' <summary>Cells(row, column) counts from this range's corner; Rows(n) / Columns(n) or "5:5" / "A:A" pick whole lines.</summary>
        Default Public ReadOnly Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Range
            Get
                If TypeOf ColumnIndex Is System.Reflection.Missing Then ColumnIndex = Nothing
                If TypeOf RowIndex Is String AndAlso ColumnIndex Is Nothing Then Return Parse(Sheet, CStr(RowIndex))
                Dim n As Integer = CInt(RowIndex)
                If ColumnIndex Is Nothing Then
                    Select Case Kind
                        Case "R"
                            Return New Range(Sheet, Row + n - 1, Column, Row + n - 1, LastCol)
                        Case "C"
                            Return New Range(Sheet, Row, Column + n - 1, LastRow, Column + n - 1)
                    End Select
                    Dim width As Integer = LastCol - Column + 1
                    Dim r As Integer = Row + (n - 1) \ width, c As Integer = Column + (n - 1) Mod width
                    Return New Range(Sheet, r, c, r, c)
                End If
                Dim cr As Integer = Row + n - 1
                Dim cc As Integer = Column + CInt(ColumnIndex) - 1
                Return New Range(Sheet, cr, cc, cr, cc)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Sheet, Row, Column, LastRow, LastCol, "R")
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Sheet, Row, Column, LastRow, LastCol, "C")
            End Get
        End Property

        ''' <summary>The value of the first cell; setting it fills every cell of the range.</summary>
        Public Property Value As Object
            Get
                ' For a range of more than one cell this stub gives only the first cell's value,
                ' whereas Excel gives a two-dimensional array of all the values.
                Return Sheet.GetCell(Row, Column)
            End Get
            Set(v As Object)
                For Each a As Integer() In Areas
                    ' Areas over 100,000 cells can only be emptied here, and any non-empty value
                    ' throws; Excel fills a range of any size.
                    If CLng(a(2) - a(0) + 1) * (a(3) - a(1) + 1) > 100000 Then
                        ClearArea(a)
                        If v IsNot Nothing AndAlso CStr(v) <> "" Then Throw New NotSupportedException("Value on too large a range")
                        Continue For
                    End If
                    For r As Integer = a(0) To a(2)
                        For c As Integer = a(1) To a(3)
                            Sheet.SetCell(r, c, v)
                        Next
                    Next
                Next
            End Set
        End Property

        Private Sub ClearArea(a As Integer())
            For Each key As Long In Sheet.Values.Keys.ToList()
                Dim r As Integer = CInt(key >> 14), c As Integer = CInt(key And &H3FFF)
                If r >= a(0) AndAlso r <= a(2) AndAlso c >= a(1) AndAlso c <= a(3) Then Sheet.Values.Remove(key)
            Next
        End Sub

        ''' <summary>
        ''' Only values are removed here and fill colours set through Interior stay, whereas Excel's
        ''' Clear also removes formatting.
        ''' </summary>
        Public Sub Clear()
            For Each a As Integer() In Areas
                ClearArea(a)
            Next
        End Sub

        Public Sub ClearContents()
            Clear()
        End Sub

        ''' <summary>
        ''' Only the sheet is activated here and no cell selection is kept; Excel also selects the
        ''' cells of the range.
        ''' </summary>
        Public Sub [Select]()
            Sheet.Activate()
        End Sub

        Public ReadOnly Property Borders(Optional Index As Object = Nothing) As Format
            Get
                Return New Format()
            End Get
        End Property

        Public ReadOnly Property Font As New Format()
        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Me)
            End Get
        End Property
        Public Property HorizontalAlignment As Object
        Public Property VerticalAlignment As Object
        Public Property Orientation As Object
        Public Property ColumnWidth As Object
        Public Property RowHeight As Object
        Public Property NumberFormatLocal As Object
        Public Property MergeCells As Object
        Public Property WrapText As Object
    End Class
End Namespace

Namespace Microsoft.Office.Interop
    Public Module RunningExcel
        ''' <summary>The running Excel, as COM's GetObject(, "Excel.Application") gives it; fails when none runs.</summary>
        Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
            If Not Excel.Host.Running() Then Throw New Exception("Cannot create ActiveX component.")
            Return New Excel.Application(True)
        End Function
    End Module
End Namespace
