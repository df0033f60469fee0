''' <summary>
''' Pads, truncates and slices strings by Shift_JIS byte count rather than character count, so
''' fixed-width fields line up when full-width characters take two bytes each. The four padding
''' functions trim or normalise their input, measure it with LenB, and either cut it with MidB or
''' pad it with spaces to exactly Unit bytes. The module also has small helpers for the program
''' folder, directory creation, message pumping, duplicate-process detection and numeric parsing.
''' </summary>
Module 受渡

    ''' <summary>
    ''' Left-justifies the trimmed text in a field of Unit bytes, padding on the right. For example,
    ''' "あ" with Unit 4 has LenB 2 and becomes "あ" followed by two spaces. Blank input gives Unit
    ''' spaces.
    ''' </summary>
    Function StrFont(ByVal Target As String, ByVal Unit As Integer) As String
        Dim Wk As String
        Dim MyStr As String
        MyStr = Trim(Target)
        Select Case MyStr
            Case ""
                Wk = Space(Unit)
            Case Else
                If Unit < LenB(MyStr) Then
                    Wk = MidB(MyStr, 1, Unit)
                Else
                    Wk = MyStr & Space(Unit - LenB(MyStr))
                End If
        End Select
        StrFont = Wk
    End Function
    ''' <summary>
    ''' Same as StrFont but right-justifies, so the padding goes before the text: "ab" with Unit 5
    ''' gives three spaces then "ab".
    ''' </summary>
    Function StrMoji(ByVal Target As String, ByVal Unit As Integer) As String
        Dim Wk As String
        Dim MyStr As String
        MyStr = Trim(Target)
        Select Case MyStr
            Case ""
                Wk = Space(Unit)
            Case Else
                If Unit < LenB(MyStr) Then
                    Wk = MidB(MyStr, 1, Unit)
                Else
                    Wk = Space(Unit - LenB(MyStr)) & MyStr
                End If
        End Select
        StrMoji = Wk
    End Function
    ''' <summary>
    ''' Normalises the input through Val first, so "007x" becomes "7", and right-justifies the
    ''' result in Unit bytes.
    ''' </summary>
    Function StrNumber(ByVal Target As String, ByVal Unit As Integer) As String
        Dim Wk As String
        Dim MyStr As String
        MyStr = CStr(Val(Target))
        Select Case MyStr
            Case ""
                Wk = Space(Unit)
            Case Else
                If Unit < LenB(MyStr) Then
                    Wk = MidB(MyStr, 1, Unit)
                Else
                    Wk = Space(Unit - LenB(MyStr)) & MyStr
                End If
        End Select
        StrNumber = Wk
    End Function
    ''' <summary>
    ''' Normalises the input through Val like StrNumber, but left-justifies the number with trailing
    ''' spaces.
    ''' </summary>
    Function StrKazu(ByVal Target As String, ByVal Unit As Integer) As String
        Dim Wk As String
        Dim MyStr As String
        MyStr = CStr(Val(Target))
        Select Case MyStr
            Case ""
                Wk = Space(Unit)
            Case Else
                If Unit < LenB(MyStr) Then
                    Wk = MidB(MyStr, 1, Unit)
                Else
                    Wk = MyStr & Space(Unit - LenB(MyStr))
                End If
        End Select
        StrKazu = Wk
    End Function
    ''' <summary>
    ''' Reads Index as hexadecimal and formats it as at least two decimal digits, so "1F" gives "31"
    ''' and "5" gives "05".
    ''' </summary>
    Function Dec(ByVal Index As String) As String
        Dec = Format(Val("&H" & Trim(Index) & "&"), "00")
    End Function
    ''' <summary>
    ''' Always ends the returned folder path with a backslash, so callers can append a file name
    ''' directly.
    ''' </summary>
    Public Function AppPath() As String
        Dim strPath As String

        strPath = My.Application.Info.DirectoryPath
        If Right(strPath, 1) <> "\" Then strPath = strPath & "\"
        Return strPath

    End Function
    ''' <summary>
    ''' Ignores an empty string or a lone root backslash. CreateDirectory also builds any missing
    ''' parent folders and does nothing if the folder exists.
    ''' </summary>
    Public Sub MakePathAux(ByVal strFolder As String)
        If strFolder = "\" Or strFolder = "" Then
            Exit Sub
        End If

        If Not Right(strFolder, 1) = "\" Then
            IO.Directory.CreateDirectory(strFolder & "\")
        Else
            IO.Directory.CreateDirectory(strFolder)
        End If
    End Sub

    Public Sub DoEvents()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Pumps pending window messages before and after blocking for Wait milliseconds, so the UI can
    ''' repaint around the pause.
    ''' </summary>
    Public Sub Wait_Sleep(ByVal Wait As Short)

        System.Windows.Forms.Application.DoEvents()

        System.Threading.Thread.Sleep(Wait)
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Counts every running process with this executable's name, including the current one, so any
    ''' count above one means another copy is running.
    ''' </summary>
    Public Function PrevInstance() As Boolean
        Dim pMax As System.Diagnostics.Process()

        pMax = System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName)
        If pMax.Length > 1 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' UBound of a zero-based array is Length minus one, so this test gives the same result as
    ''' PrevInstance.
    ''' </summary>
    Public Function PrevInstance_MSDN() As Boolean
        Dim pMax As System.Diagnostics.Process()
        pMax = System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName)

        If UBound(pMax) > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Val reads only the leading numeric part of the text, and CInt then rounds half to even, so
    ''' "2.5" gives 2.
    ''' </summary>
    Public Function intVal(ByVal Moji As String) As Integer
        intVal = CInt(Val(Moji))
        Exit Function
    End Function
    Public Function lngVal(ByVal Moji As String) As Long
        lngVal = CLng(Val(Moji))
        Exit Function
    End Function
    Public Function dblVal(ByVal Moji As String) As Double
        dblVal = Val(Moji)
        Exit Function
    End Function
    Public Function cVal(ByVal Moji As String) As Double
        cVal = Val(Moji)
        Exit Function
    End Function
    Public Function cLeft(ByVal Moji As String, ByVal Length As Integer) As String
        cLeft = Left(Moji, Length)
        Exit Function
    End Function
    Public Function cRight(ByVal Moji As String, ByVal Length As Integer) As String
        cRight = Right(Moji, Length)
        Exit Function
    End Function
    Public Function cMid(ByVal Moji As String, ByVal Start As Integer, ByVal Length As Integer) As String
        cMid = Mid(Moji, Start, Length)
        Exit Function
    End Function

    ''' <summary>
    ''' bSt is one-based like MidB, and one is subtracted to get the zero-based byte offset into
    ''' myByte.
    ''' </summary>
    Public Function MidB2S(ByRef myByte() As Byte, ByVal bSt As Integer, ByVal bLen As Integer) As String
        MidB2S = System.Text.Encoding.GetEncoding(932).GetString(myByte, bSt - 1, bLen)
    End Function




    ''' <summary>
    ''' Encodes the whole string to Shift_JIS and decodes iByteSize bytes starting at the one-based
    ''' byte position iStart.
    ''' </summary>
    Function MidB(ByVal stTarget As String, ByVal iStart As Integer, ByVal iByteSize As Integer) As String

        If stTarget = vbNullString Then Return ""

        Dim stEnc As System.Text.Encoding
        Dim SJISByte() As Byte

        '文字列をShift JISに変換
        stEnc = System.Text.Encoding.GetEncoding("Shift_JIS")
        SJISByte = stEnc.GetBytes(stTarget)

        'iStartはバイト単位で指定
        MidB = stEnc.GetString(SJISByte, iStart - 1, iByteSize)

    End Function

    Function LeftB(ByVal stTarget As String, ByVal iByteSize As Integer) As String

        Dim stEnc As System.Text.Encoding
        Dim SJISByte() As Byte

        stEnc = System.Text.Encoding.GetEncoding("Shift_JIS")
        SJISByte = stEnc.GetBytes(stTarget)

        LeftB = stEnc.GetString(SJISByte, 0, iByteSize)

    End Function


    Function RightB(ByVal stTarget As String, ByVal iByteSize As Integer) As String
        Dim stEnc As System.Text.Encoding
        Dim SJISByte() As Byte

        stEnc = System.Text.Encoding.GetEncoding("Shift_JIS")
        SJISByte = stEnc.GetBytes(stTarget)

        ' Starts the slice iByteSize bytes before the end of the encoded array, so it returns the
        ' last iByteSize bytes.
        RightB = stEnc.GetString(SJISByte, SJISByte.Length - iByteSize, iByteSize)

    End Function

    Public Function LenB(ByVal stTarget As String) As Integer

        ' An empty or Nothing string returns 0 without creating an encoder.
        If Len(stTarget) = 0 Then Return 0

        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)

    End Function

End Module
