' Provides in-place selection sorts over 1-based arrays and a comparer that orders ListView rows
' by one column's text. Each Sort method walks positions 1 to Sum, finds the smallest or largest
' remaining key and swaps it into the current position, so index 0 is never read or moved. The
' two-dimensional variants move whole records. The plain ones keep records in the first dimension,
' the Preserve ones keep them in the second, and only fields 1 to Sortkz are swapped. Arrays are
' reference types, so the caller's own array is reordered.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

''' <summary>
''' The loop counters and the Min, Max and Dat scratch values are instance fields shared by every
''' method. Any call on an instance overwrites them for another call still running on that same
''' instance.
''' </summary>
Public Class Sort
    Dim i, j, k As Integer
    Dim Dat, Min, Max As String
    Private Sub Sort_Clear()

    End Sub
    ''' <summary>
    ''' Sorts Srt(1..Sum) ascending using the &lt; operator, whose order follows the project's
    ''' Option Compare setting. Trace for c, a, b with Sum 3: pass 1 finds a at 2, giving a, c, b;
    ''' pass 2 finds b at 3, giving a, b, c; pass 3 swaps b with itself. A Sum of 0 or less leaves
    ''' the array unchanged, and a Sum past the upper bound raises IndexOutOfRangeException.
    ''' </summary>
    Public Sub Sort_Min_Text(ByVal Srt() As String, ByVal Sum As Integer)
        For i = 1 To Sum
            Min = Srt(i)
            k = i
            For j = i + 1 To Sum
                ' Strict < keeps the first of equal keys as the minimum. Numbers held as text sort
                ' by character, so 10, 9, 2 ascending becomes 10, 2, 9.
                If Srt(j) < Min Then
                    Min = Srt(j)
                    k = j
                End If
            Next
            Dat = Srt(i)
            Srt(i) = Srt(k)
            Srt(k) = Dat
        Next
    End Sub
    ''' <summary>
    ''' Same scan as Sort_Min_Text but using &gt;, so the largest remaining string moves forward and
    ''' the result is in descending order.
    ''' </summary>
    Public Sub Sort_Max_Text(ByVal Srt() As String, ByVal Sum As Integer)
        For i = 1 To Sum
            Max = Srt(i)
            k = i
            For j = i + 1 To Sum
                If Srt(j) > Max Then
                    Max = Srt(j)
                    k = j
                End If
            Next
            Dat = Srt(i)
            Srt(i) = Srt(k)
            Srt(k) = Dat
        Next
    End Sub
    ''' <summary>
    ''' Records lie along the second dimension: Srt(f, r) is field f of record r, and SortNo picks
    ''' the key field. Fields 1 to Sortkz are swapped, so field 0 and any field past Sortkz stay at
    ''' their position instead of moving with their record. With records on the last dimension, the
    ''' record count can grow with ReDim Preserve, which resizes only that dimension.
    ''' </summary>
    Public Sub Sort_Min_Preserve_Text(ByVal Srt(,) As String, _
    ByVal Sum As Integer, ByVal SortNo As Integer, ByVal Sortkz As Integer)
        For i = 1 To Sum
            Min = Srt(SortNo, i)
            k = i
            For j = i + 1 To Sum
                If Srt(SortNo, j) < Min Then
                    Min = Srt(SortNo, j)
                    k = j
                End If
            Next
            For j = 1 To Sortkz
                Dat = Srt(j, i)
                Srt(j, i) = Srt(j, k)
                Srt(j, k) = Dat
            Next j
        Next i
    End Sub
    ''' <summary>
    ''' Descending form of Sort_Min_Preserve_Text, picking the largest remaining key with &gt;.
    ''' </summary>
    Public Sub Sort_Max_Preserve_Text(ByVal Srt(,) As String, _
    ByVal Sum As Integer, ByVal SortNo As Integer, ByVal Sortkz As Integer)
        For i = 1 To Sum
            Max = Srt(SortNo, i)
            k = i
            For j = i + 1 To Sum
                If Srt(SortNo, j) > Max Then
                    Max = Srt(SortNo, j)
                    k = j
                End If
            Next
            For j = 1 To Sortkz
                Dat = Srt(j, i)
                Srt(j, i) = Srt(j, k)
                Srt(j, k) = Dat
            Next j
        Next i
    End Sub
    ''' <summary>
    ''' Records lie along the first dimension: Srt(r, f), with key column SortNo and columns 1 to
    ''' Sortkz swapped. 受渡.DoEvents is called on every outer and inner pass, Sum + Sum*(Sum-1)/2
    ''' times in total; 100 records make 100 + 4950 = 5050 calls.
    ''' </summary>
    Public Sub Sort_Min(ByVal Srt(,) As String, _
    ByVal Sum As Integer, ByVal SortNo As Integer, ByVal Sortkz As Integer)
        For i = 1 To Sum
            受渡.DoEvents()
            Min = Srt(i, SortNo)
            k = i
            For j = i + 1 To Sum
                受渡.DoEvents()
                If Srt(j, SortNo) < Min Then
                    Min = Srt(j, SortNo)
                    k = j
                End If
            Next
            For j = 1 To Sortkz
                Dat = Srt(i, j)
                Srt(i, j) = Srt(k, j)
                Srt(k, j) = Dat
            Next j
        Next i
    End Sub
    ''' <summary>
    ''' Descending counterpart of Sort_Min, choosing the largest remaining key with &gt;.
    ''' </summary>
    Public Sub Sort_Max(ByVal Srt(,) As String, _
    ByVal Sum As Integer, ByVal SortNo As Integer, ByVal Sortkz As Integer)
        For i = 1 To Sum
            受渡.DoEvents()
            Max = Srt(i, SortNo)
            k = i
            For j = i + 1 To Sum
                受渡.DoEvents()
                If Srt(j, SortNo) > Max Then
                    Max = Srt(j, SortNo)
                    k = j
                End If
            Next
            For j = 1 To Sortkz
                Dat = Srt(i, j)
                Srt(i, j) = Srt(k, j)
                Srt(k, j) = Dat
            Next j
        Next i
    End Sub
    Public Sub Sort_Min_Single(ByVal Srt(,) As Single, _
    ByVal Sum As Integer, ByVal SortNo As Integer, ByVal Sortkz As Integer)
        ' Local Min and Dat shadow the String fields, so Single keys compare as numbers. Keys 10,
        ' 9, 2 sort to 2, 9, 10 here, unlike the text order.
        Dim Min, Dat As Single
        For i = 1 To Sum
            受渡.DoEvents()
            Min = Srt(i, SortNo)
            k = i
            For j = i + 1 To Sum
                受渡.DoEvents()
                If Srt(j, SortNo) < Min Then
                    Min = Srt(j, SortNo)
                    k = j
                End If
            Next
            For j = 1 To Sortkz
                Dat = Srt(i, j)
                Srt(i, j) = Srt(k, j)
                Srt(k, j) = Dat
            Next j
        Next i
    End Sub
    Public Sub Sort_Max_Single(ByVal Srt(,) As Single, _
    ByVal Sum As Integer, ByVal SortNo As Integer, ByVal Sortkz As Integer)
        Dim Max, Dat As Single
        For i = 1 To Sum
            受渡.DoEvents()
            Max = Srt(i, SortNo)
            k = i
            For j = i + 1 To Sum
                受渡.DoEvents()
                If Srt(j, SortNo) > Max Then
                    Max = Srt(j, SortNo)
                    k = j
                End If
            Next
            For j = 1 To Sortkz
                Dat = Srt(i, j)
                Srt(i, j) = Srt(k, j)
                Srt(k, j) = Dat
            Next j
        Next i
    End Sub
    Public Sub Sort_Min_Integer(ByVal Srt(,) As Integer, _
    ByVal Sum As Integer, ByVal SortNo As Integer, ByVal Sortkz As Integer)
        ' Local Integer Min and Dat give numeric comparison and swaps, as in Sort_Min_Single.
        Dim Min, Dat As Integer
        For i = 1 To Sum
            受渡.DoEvents()
            Min = Srt(i, SortNo)
            k = i
            For j = i + 1 To Sum
                受渡.DoEvents()
                If Srt(j, SortNo) < Min Then
                    Min = Srt(j, SortNo)
                    k = j
                End If
            Next
            For j = 1 To Sortkz
                Dat = Srt(i, j)
                Srt(i, j) = Srt(k, j)
                Srt(k, j) = Dat
            Next j
        Next i
    End Sub
    Public Sub Sort_Max_Integer(ByVal Srt(,) As Integer, _
    ByVal Sum As Integer, ByVal SortNo As Integer, ByVal Sortkz As Integer)
        Dim Max, Dat As Integer
        For i = 1 To Sum
            受渡.DoEvents()
            Max = Srt(i, SortNo)
            k = i
            For j = i + 1 To Sum
                受渡.DoEvents()
                If Srt(j, SortNo) > Max Then
                    Max = Srt(j, SortNo)
                    k = j
                End If
            Next
            For j = 1 To Sortkz
                Dat = Srt(i, j)
                Srt(i, j) = Srt(k, j)
                Srt(k, j) = Dat
            Next j
        Next i
    End Sub
    ''' <summary>
    ''' Keys are Strings here, so the result matches Sort_Min, including the text order of numbers.
    ''' </summary>
    Public Sub Sort_Min_Lng(ByVal Srt(,) As String, _
    ByVal Sum As Integer, ByVal SortNo As Integer, ByVal Sortkz As Integer)
        For i = 1 To Sum
            受渡.DoEvents()
            Min = Srt(i, SortNo)
            k = i
            For j = i + 1 To Sum
                受渡.DoEvents()
                If Srt(j, SortNo) < Min Then
                    Min = Srt(j, SortNo)
                    k = j
                End If
            Next
            For j = 1 To Sortkz
                Dat = Srt(i, j)
                Srt(i, j) = Srt(k, j)
                Srt(k, j) = Dat
            Next j
        Next i
    End Sub
    Public Sub Sort_Max_Lng(ByVal Srt(,) As String, _
    ByVal Sum As Integer, ByVal SortNo As Integer, ByVal Sortkz As Integer)
        For i = 1 To Sum
            受渡.DoEvents()
            Max = Srt(i, SortNo)
            k = i
            For j = i + 1 To Sum
                受渡.DoEvents()
                If Srt(j, SortNo) > Max Then
                    Max = Srt(j, SortNo)
                    k = j
                End If
            Next
            For j = 1 To Sortkz
                Dat = Srt(i, j)
                Srt(i, j) = Srt(k, j)
                Srt(k, j) = Dat
            Next j
        Next i
    End Sub
    ''' <summary>
    ''' One-dimensional ascending text sort like Sort_Min_Text, with 受渡.DoEvents calls added; this
    ''' overload is chosen when a String() is passed.
    ''' </summary>
    Public Sub Sort_Min_Single(ByVal Srt() As String, ByVal Sum As Integer)
        For i = 1 To Sum
            受渡.DoEvents()
            Min = Srt(i)
            k = i
            For j = i + 1 To Sum
                受渡.DoEvents()
                If Srt(j) < Min Then
                    Min = Srt(j)
                    k = j
                End If
            Next
            Dat = Srt(i)
            Srt(i) = Srt(k)
            Srt(k) = Dat
        Next
    End Sub
    Public Sub Sort_Max_Single(ByVal Srt() As String, ByVal Sum As Integer)
        ' Local i, j and k shadow the class fields, so only this method leaves the shared counters
        ' untouched.
        Dim i, j, k As Integer
        For i = 1 To Sum
            受渡.DoEvents()
            Max = Srt(i)
            k = i
            For j = i + 1 To Sum
                受渡.DoEvents()
                If Srt(j) > Max Then
                    Max = Srt(j)
                    k = j
                End If
            Next
            Dat = Srt(i)
            Srt(i) = Srt(k)
            Srt(k) = Dat
        Next
    End Sub
    ''' <summary>
    ''' Same layout as Sort_Min_Preserve_Text, with 受渡.DoEvents also called for each swapped field.
    ''' </summary>
    Public Sub Sort_Min_Preserve(ByVal Srt(,) As String, _
    ByVal Sum As Integer, ByVal SortNo As Integer, ByVal Sortkz As Integer)
        For i = 1 To Sum
            受渡.DoEvents()
            Min = Srt(SortNo, i)
            k = i
            For j = i + 1 To Sum
                受渡.DoEvents()
                If Srt(SortNo, j) < Min Then
                    Min = Srt(SortNo, j)
                    k = j
                End If
            Next
            For j = 1 To Sortkz
                受渡.DoEvents()
                Dat = Srt(j, i)
                Srt(j, i) = Srt(j, k)
                Srt(j, k) = Dat
            Next j
        Next i
    End Sub
    ''' <summary>
    ''' Descending form of Sort_Min_Preserve.
    ''' </summary>
    Public Sub Sort_Max_Preserve(ByVal Srt(,) As String, _
    ByVal Sum As Integer, ByVal SortNo As Integer, ByVal Sortkz As Integer)
        For i = 1 To Sum
            受渡.DoEvents()
            Max = Srt(SortNo, i)
            k = i
            For j = i + 1 To Sum
                受渡.DoEvents()
                If Srt(SortNo, j) > Max Then
                    Max = Srt(SortNo, j)
                    k = j
                End If
            Next
            For j = 1 To Sortkz
                受渡.DoEvents()
                Dat = Srt(j, i)
                Srt(j, i) = Srt(j, k)
                Srt(j, k) = Dat
            Next j
        Next i
    End Sub
End Class
''' <summary>
''' Orders ListViewItem objects by the text of one subitem column, so it can serve as a ListView's
''' ListViewItemSorter.
''' </summary>
Public Class ListViewItemComparer
    Implements IComparer
    Private col As Integer
    ''' <summary>
    ''' 0 means ascending; any other value reverses the order by negating the comparison result.
    ''' </summary>
    Private sort As Integer
    ''' <summary>
    ''' Defaults to column 0, which is the item's own Text, in ascending order.
    ''' </summary>
    Public Sub New()
        col = 0
        sort = 0
    End Sub

    Public Sub New(ByVal column As Integer, ByVal sortflg As Integer)
        col = column
        sort = sortflg
    End Sub

    ''' <summary>
    ''' String.Compare here is culture-sensitive and case-sensitive. A column index past an item's
    ''' subitems raises ArgumentOutOfRangeException, and an argument that is not a ListViewItem
    ''' raises InvalidCastException.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        If sort = 0 Then
            Return [String].Compare(DirectCast(x, ListViewItem).SubItems(col).Text, DirectCast(y, ListViewItem).SubItems(col).Text)
        Else
            ' With sort 1, comparing a with b gives a negative result that becomes positive, so b
            ' is placed before a.
            Return -[String].Compare(DirectCast(x, ListViewItem).SubItems(col).Text, DirectCast(y, ListViewItem).SubItems(col).Text)
        End If
    End Function
End Class
