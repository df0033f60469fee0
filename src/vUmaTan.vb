''' <summary>
''' Reads fixed-width quinella odds records from text files and exposes their fields. Each record is
''' one line: the first 40 characters hold the record type, dates, venue, meeting, race number,
''' announcement time, runner counts and a sales flag, followed by 306 thirteen-character pair
''' entries and then a total vote count. KS_Open, Jv_Open_AUTO and Jv_Open_Time each pick one record
''' from a per-race file. Jv_Open instead caches every line of a file, and Jv_READ then selects a
''' race from that cache. All of these set DenText and OdzText, which every accessor reads.
''' Odds_Ninki must run before Rank or RankUma, and Odds_Ninki_Sort must run before SrtOdds, SrtUma1
''' or SrtUma2.
''' </summary>
Public Class vUmaTan
    Dim OdzFile, JraFile, chkData As Boolean
    ''' <summary>
    ''' DenText holds the whole current record. OdzText holds its pair block, characters 41 through
    ''' 4018, which splits into 306 entries of 13 characters each (3978 = 306 × 13).
    ''' </summary>
    Dim DenText, OdzText As String
    ''' <summary>
    ''' t holds the registered-runner count of the current record and bounds the loops in
    ''' Odds_Ninki. kz counts the lines cached by Jv_Open. i, j and k are class-level loop counters
    ''' shared by the ranking methods.
    ''' </summary>
    Dim i, j, k, p, t, kz As Integer
    ''' <summary>
    ''' Filled by Odds_Ninki, both indexed from 1: OdzNinki maps a horse number to its rank, and
    ''' UmaNinki maps a rank to a horse number.
    ''' </summary>
    Dim OdzNinki(), UmaNinki() As String


    Private Structure Odz_Srt_Info

        Dim Odds As String

        Dim Uma1 As Integer

        Dim Uma2 As Integer

    End Structure

    ''' <summary>
    ''' Pair entries ordered by Odds_Ninki_Sort, filled from index 1 up to the count of entries with
    ''' nonzero odds.
    ''' </summary>
    Private Odz(306) As Odz_Srt_Info

    Private Srt As Sort

    ''' <summary>
    ''' Scratch table passed to Sort.Sort_Min. Rows and columns are used from 1, and each ranking
    ''' method re-dimensions it to its own shape.
    ''' </summary>
    Private SrtOdz(999, 9) As String

    ''' <summary>
    ''' Lines cached by Jv_Open, stored from index 1 to kz with index 0 unused.
    ''' </summary>
    Private strOdds() As String

    Public Sub Jv_Open_OLD(ByVal strYomi As String)
        Dim s As New IO.StreamReader(オープン.DenPath & strYomi & ".txt", System.Text.Encoding.Default)
        Dim strBuf As String
        strBuf = s.ReadToEnd
        If strBuf.EndsWith(vbCrLf) Then
            strBuf = strBuf.Trim(ChrW(13), ChrW(10))
        End If
        s.Close()
    End Sub

    ''' <summary>
    ''' Looks for the race's .txt file under DenPath, falling back to the .odz file under OdzPath,
    ''' and keeps only the file's last record. OdzFile stays False when neither file exists, and
    ''' DenText is then left untouched.
    ''' </summary>
    Public Sub KS_Open(ByVal strYomi As String)
        Dim s As String
        s = オープン.DenPath & strYomi & ".txt"
        If System.IO.File.Exists(s) = False Then
            s = オープン.OdzPath & strYomi & ".odz"
        End If
        OdzFile = False
        If System.IO.File.Exists(s) Then
            Dim ks As New IO.StreamReader(s, System.Text.Encoding.Default)
            Dim strBuf As String
            Dim strSplit() As String
            Dim i As Integer
            strBuf = ks.ReadToEnd
            ks.Close()
            strSplit = Split(strBuf, vbCrLf)
            i = strSplit.GetUpperBound(0)
            DenText = strSplit(i)
            ' Splitting text that ends with CRLF leaves an empty last element, so the line before
            ' it is taken instead.
            If i > 0 Then
                If strSplit(i).Trim = "" Then
                    DenText = strSplit(i - 1)
                End If
            End If
            OdzText = Mid(DenText, 41, 3978)
            ' Tosu returns text, so t receives its numeric value; for example, "16" gives 16.
            t = Tosu()
            OdzFile = True
        End If
    End Sub
    ''' <summary>
    ''' Same selection as KS_Open, except that the .txt file is checked with Dir, which returns an
    ''' empty string when the file is missing.
    ''' </summary>
    Public Sub Jv_Open_AUTO(ByVal strYomi As String)
        Dim Odzfpath As String = オープン.DenPath & strYomi & ".txt"
        If Dir(Odzfpath) = "" Then
            Odzfpath = オープン.OdzPath & strYomi & ".odz"
        End If
        OdzFile = False
        If System.IO.File.Exists(Odzfpath) Then
            Dim odz As New IO.StreamReader(Odzfpath, System.Text.Encoding.Default)
            Dim strBuf As String
            Dim strSplit() As String
            Dim j As Integer
            strBuf = odz.ReadToEnd
            odz.Close()
            strSplit = Split(strBuf, vbCrLf)
            j = strSplit.GetUpperBound(0)
            DenText = strSplit(j)
            If j > 0 Then
                If strSplit(j).Trim = "" Then
                    DenText = strSplit(j - 1)
                End If
            End If
            OdzText = Mid(DenText, 41, 3978)
            t = Tosu()
            OdzFile = True
        End If
    End Sub
    ''' <summary>
    ''' Manual is a cutoff in the same 12-character form as GetOddsDate. An empty cutoff falls back
    ''' to the file's last record.
    ''' </summary>
    Public Sub Jv_Open_Time(ByVal strYomi As String, ByVal Manual As String)

        If Manual = "" Then
            Jv_Open_AUTO(strYomi)
            Exit Sub
        End If

        Dim Odzfpath As String = オープン.DenPath & strYomi & ".txt"
        If Dir(Odzfpath) = "" Then
            Odzfpath = オープン.OdzPath & strYomi & ".odz"
        End If
        OdzFile = False

        If System.IO.File.Exists(Odzfpath) Then
            Dim odz As New IO.StreamReader(Odzfpath, System.Text.Encoding.Default)

            While Not odz.EndOfStream
                DenText = odz.ReadLine
                ' The cutoff is a plain string comparison on the 12 characters of year plus
                ' MMDDhhmm. The first record announced after it is kept, else the last one.
                If GetOddsDate() > Manual Then Exit While
            End While

            OdzText = Mid(DenText, 41, 3978)
            t = Tosu()

            OdzFile = True
            odz.Close()
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' Here Yomi is a full file path. Every non-blank line is cached for Jv_READ, and OdzFile
    ''' reports whether the file was read; DenText is not set until Jv_READ picks a race.
    ''' </summary>
    Public Sub Jv_Open(ByVal Yomi As String)
        kz = 0
        strOdds = Nothing
        OdzFile = False
        If System.IO.File.Exists(Yomi) Then
            Dim odz As New IO.StreamReader(Yomi, System.Text.Encoding.Default)
            While Not odz.EndOfStream
                Dim strBuf As String = odz.ReadLine
                If strBuf.Trim <> "" Then
                    kz = kz + 1
                    ' ReDim Preserve grows the array by one slot per kept line, so index 0 stays
                    ' empty and the last index equals kz.
                    ReDim Preserve strOdds(kz)
                    strOdds(kz) = strBuf
                End If
            End While
            odz.Close()
            OdzFile = True
        End If
    End Sub
    ''' <summary>
    ''' Yomi is a race key in the DateBabaRace form. The first cached line with that key becomes the
    ''' current record and sets JraFile. When no line matches, JraFile stays False.
    ''' </summary>
    Public Sub Jv_READ(ByVal Yomi As String)
        If OdzFile Then

            JraFile = False

            For i As Integer = 1 To kz
                DenText = strOdds(i)
                If DateBabaRace() = Yomi Then
                    t = Tosu()
                    JraFile = True
                    OdzText = Mid(DenText, 41, 3978)
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Drops the cached lines, so FileExists reports False until the next load.
    ''' </summary>
    Public Sub Jv_Close()
        strOdds = Nothing
        OdzFile = False
    End Sub
    Public Function Count() As Integer
        Return kz
    End Function

    ''' <summary>
    ''' Twelve-character key made of eight date digits, two venue digits and two race digits;
    ''' Jv_READ matches against it.
    ''' </summary>
    Public Function DateBabaRace() As String
        Return Year() & Month() & Day() & BabaNo() & RaceNo()
    End Function

    Public Function JraDataFile() As Boolean
        Return JraFile
    End Function
    ''' <summary>
    ''' Ranks horses by the sum of the odds of every pair each horse belongs to. Blank pairs are
    ''' skipped. Pairs showing ﾄﾘｹｼ have a Val of 0 and count as 99999.9, which pushes that horse's
    ''' total far above the others. For example, a horse whose pairs stand at 5.0 and 12.5 scores
    ''' 17.5. After Sort_Min reorders the rows on column 1, the horse in row r gets rank r.
    ''' </summary>
    Public Sub Odds_Ninki()
        Dim OddsSum, siyo As Double
        If OdzFile = False Then
            Exit Sub
        End If
        SrtOdz = Nothing
        ' Rows 1 to t: column 1 holds the sum and column 2 the horse number.
        ReDim SrtOdz(t, 2)
        Srt = New Sort
        For i = 1 To t
            For j = 1 To t
                If i <> j Then
                    If Trim(Odds(i, j)) <> "" Then
                        If Val(Odds(i, j)) = 0 Then
                            siyo = 99999.9
                        Else
                            siyo = Val(Odds(i, j))
                        End If
                        OddsSum = OddsSum + siyo
                    End If
                End If
            Next
            SrtOdz(i, 1) = OddsSum
            SrtOdz(i, 2) = i
            OddsSum = 0
        Next
        Srt.Sort_Min(SrtOdz, t, 1, 2)
        ReDim OdzNinki(t)
        ReDim UmaNinki(t)
        ' OdzNinki is indexed by horse and UmaNinki by rank, so Rank and RankUma are inverse
        ' lookups.
        For i = 1 To t
            OdzNinki(SrtOdz(i, 2)) = i
            UmaNinki(i) = SrtOdz(i, 2)
        Next
        Srt = Nothing
    End Sub
    ''' <summary>
    ''' Collects every pair entry whose odds are nonzero, in the row order Sort_Min produces on the
    ''' odds column, into Odz(1..k). Blank, all-zero and ﾄﾘｹｼ entries evaluate to 0 through Val and
    ''' are left out.
    ''' </summary>
    Public Sub Odds_Ninki_Sort()
        If OdzFile = False Then
            Exit Sub
        End If
        ReDim Odz(306)
        SrtOdz = Nothing
        ReDim SrtOdz(306, 3)
        Srt = New Sort

        Dim z As Double
        k = 0
        For i = 1 To 306
            If Val(zOdds(i)) Then
                k = k + 1
                z = Val(zOdds(i))
                If z = 0 Then
                    SrtOdz(k, 1) = "99999.9"
                Else
                    ' Padding to a fixed width makes the text order of the stored odds match their
                    ' numeric order; for example, 12.5 becomes 000012.5.
                    SrtOdz(k, 1) = Format(Val(zOdds(i)), "000000.0")
                End If
                SrtOdz(k, 2) = zUma1(i)
                SrtOdz(k, 3) = zUma2(i)
            End If
        Next
        ' k is the number of kept entries, so only rows 1 to k are passed for sorting.
        Srt.Sort_Min(SrtOdz, k, 1, 3)
        For i = 1 To k
            Odz(i).Odds = SrtOdz(i, 1)
            Odz(i).Uma1 = SrtOdz(i, 2)
            Odz(i).Uma2 = SrtOdz(i, 3)
        Next
        Srt = Nothing
    End Sub
    ''' <summary>
    ''' Writes the venue and race numbers in hexadecimal, with the race in lower case; for example,
    ''' venue 10 and race 11 give A and b.
    ''' </summary>
    Public Function PatFile() As String
        Return "So-" & Hex(BabaNo()) & Format(Nichi(), "0") & LCase(Hex(Race())) & ".jra"
    End Function
    Public Function FileExists() As Boolean
        Return OdzFile
    End Function
    ''' <summary>
    ''' Parses the race date as year/month/day and returns the abbreviated weekday name in
    ''' parentheses, in the current culture's language.
    ''' </summary>
    Public Function Week() As String
        Dim strBuf1 As String = Year() & "/" & Month() & "/" & Day()
        strBuf1 = "(" & WeekdayName(Weekday(strBuf1), True, FirstDayOfWeek.Sunday) & ")"
        Return strBuf1
    End Function
    Public Function JvDate() As String
        Return Year() & "/" & Month() & "/" & Day()
    End Function
    Public Function xDate() As String
        Return Year() & Month() & Day()
    End Function
    Public Function LuckeyNumber() As String
        Return ""
    End Function
    ''' <summary>
    ''' The hhmm part of the announcement time.
    ''' </summary>
    Public Function GetOdds() As String
        Return Right(HappyoTime(), 4)
    End Function
    ''' <summary>
    ''' The year followed by MMDDhhmm gives a fixed-width digit string, so plain string comparison
    ''' orders it by time, as Jv_Open_Time relies on.
    ''' </summary>
    Public Function GetOddsDate() As String
        Return Year() & HappyoTime()
    End Function
    Public Function GetOddsDatejv() As String
        Dim strBuf As String
        ' A month of "00" in the announcement time means no time is set, so the race date is
        ' returned instead of the date and time.
        If Left(HappyoTime(), 2) = "00" Then : Return JvDate()
        Else : strBuf = Year() & "/" & OddsDate() & " " & OddsTime()
        End If
        Return strBuf
    End Function
    Public Function Spec() As String
        Return Mid(DenText, 1, 2)
    End Function
    Public Function DataKubun() As String
        Return Mid(DenText, 3, 1)
    End Function
    ''' <summary>
    ''' True for pre-day final (2), confirmed (4), Monday confirmed (5) and race cancelled (9).
    ''' False for interim totals (1), final (3), record deletion (0) and any other code.
    ''' </summary>
    Public Function OddsLast() As Boolean
        Select Case DataKubun()
            Case "1"        'ﾄｰﾀﾙﾃﾞｰﾀ
                chkData = False
            Case "2"        '前日売最終
                chkData = True
            Case "3"        '最終
                chkData = False
            Case "4"        '確定
                chkData = True
            Case "5"        '月曜確定
                chkData = True
            Case "9"        'ﾚｰｽ中止
                chkData = True
            Case "0"        'ﾚｺｰﾄﾞ削除
                chkData = False
            Case Else
                chkData = False
        End Select
        Return chkData
    End Function
    ''' <summary>
    ''' Interim totals show their announcement time as hh:mm. The other codes map to fixed labels,
    ''' and unknown codes map to an empty string.
    ''' </summary>
    Public Function Kakutei() As String
        Dim strBuf As String
        Select Case DataKubun()
            Case "1"        'ﾄｰﾀﾙﾃﾞｰﾀ
                strBuf = OddsTime()
            Case "2"        '前日売最終
                strBuf = "前日売最終"
            Case "3"        '最終
                strBuf = "最終"
            Case "4"        '確定
                strBuf = "確定"
            Case "5"        '月曜確定
                strBuf = "確定(月曜)"
            Case "9"        'ﾚｰｽ中止
                strBuf = "レース中止"
            Case "0"        'ﾚｺｰﾄﾞ削除
                strBuf = "レコード削除"
            Case Else
                strBuf = ""
        End Select
        Return strBuf
    End Function
    ''' <summary>
    ''' Record-creation date at characters 4 to 11, separate from the race date at characters 12 to
    ''' 19.
    ''' </summary>
    Public Function MakeDate() As String
        Return Mid(DenText, 4, 4) & "/" & Mid(DenText, 8, 2) & "/" & Mid(DenText, 10, 2)
    End Function
    Public Function MakeDate8() As String
        Return Mid(DenText, 4, 8)
    End Function
    Public Function Year() As String
        Return Mid(DenText, 12, 4)
    End Function
    Public Function Month() As String
        Return Mid(DenText, 16, 2)
    End Function
    Public Function Day() As String
        Return Mid(DenText, 18, 2)
    End Function
    Public Function JyoCD() As String
        Return Mid(DenText, 20, 2)
    End Function
    Public Function Baba() As String
        Return Conv_Baba(JyoCD())
    End Function
    Public Function BabaNo() As String
        Return JyoCD()
    End Function
    Public Function Kaiji() As String
        Return Mid(DenText, 22, 2)
    End Function
    Public Function Nichi() As String
        Return Mid(DenText, 24, 2)
    End Function
    Public Function RaceNo() As String
        Return Mid(DenText, 26, 2)
    End Function
    Public Function Race() As Integer
        Return RaceNo()
    End Function
    ''' <summary>
    ''' Eight characters in the form MMDDhhmm at positions 28 to 35.
    ''' </summary>
    Public Function HappyoTime() As String
        Return Mid(DenText, 28, 8)
    End Function
    Public Function OddsDate() As String
        Return Mid(HappyoTime(), 1, 2) & "/" & Mid(HappyoTime(), 3, 2)
    End Function
    Public Function OddsTime() As String
        Return Mid(HappyoTime(), 5, 2) & ":" & Mid(HappyoTime(), 7, 2)
    End Function
    ''' <summary>
    ''' Gives the registered count; SyussoTosu gives the starter count.
    ''' </summary>
    Public Function Tosu() As String
        Return TorokuTosu()
    End Function
    Public Function TorokuTosu() As String
        Return Mid(DenText, 36, 2)
    End Function
    Public Function SyussoTosu() As String
        Return Mid(DenText, 38, 2)
    End Function
    ''' <summary>
    ''' Sales status flag at character 40. Codes other than 0, 1, 3 and 7 give an empty string.
    ''' </summary>
    Public Function UmarenFlag() As String
        Select Case Mid(DenText, 40, 1)
            Case "0" : Return "発売なし"
            Case "1" : Return "発売前取消"
            Case "3" : Return "発売後取消"
            Case "7" : Return "発売あり"
        End Select
        Return ""
    End Function
    ''' <summary>
    ''' Entry Index, from 1 to 306, starts at character 13 × Index − 12 of OdzText. It holds the
    ''' first horse in 2 characters, the second horse in 2, the odds in 6 and the popularity in 3.
    ''' Entry 2, for example, spans characters 14 to 26.
    ''' </summary>
    Public Function Num1(ByVal Index As Integer) As String
        Return Mid(OdzText, (Index * 13) - 12, 2)
    End Function
    Public Function Num2(ByVal Index As Integer) As String
        Return Mid(OdzText, (Index * 13) - 10, 2)
    End Function
    Public Function UmarenOdds(ByVal Index As Integer) As String
        Return Mid(OdzText, (Index * 13) - 8, 6)
    End Function
    Public Function UmarenNinki(ByVal Index As Integer) As String
        Return Mid(OdzText, (Index * 13) - 2, 3)
    End Function
    '馬連ｵｯｽﾞ取得関数
    Public Function Uma1(ByVal No1 As Integer, ByVal No2 As Integer) As String
        ' Translates the horse pair to its entry with Sods and returns the first horse number
        ' stored there.
        Return StrNumber(Num1(Sods(No1, No2)), 2)
    End Function
    Public Function Uma2(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Return StrNumber(Num2(Sods(No1, No2)), 2)
    End Function
    Public Function Uma(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Return Uma1(No1, No2) & "-" & Uma2(No1, No2)
    End Function
    ''' <summary>
    ''' The six-digit field has one implied decimal place: the first five digits pass through
    ''' StrNumber at width 5, and the sixth follows the point. Blank and all-zero fields give seven
    ''' spaces. Dashed or starred fields give ﾄﾘｹｼ after three spaces.
    ''' </summary>
    Public Function Odds(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Dim strBuf As String = UmarenOdds(Sods(No1, No2))
        Select Case strBuf
            Case "      " : strBuf = Space(7)
            Case "000000" : strBuf = Space(7)
            Case "------" : strBuf = Space(3) & "ﾄﾘｹｼ"
            Case "******" : strBuf = Space(3) & "ﾄﾘｹｼ"
            Case Else
                strBuf = StrNumber(Left(strBuf, 5), 5) & "." & Right(strBuf, 1)
        End Select
        Return strBuf
    End Function
    Public Function Ninki(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Return UmarenNinki(Sods(No1, No2))
    End Function
    ''' <summary>
    ''' Eleven characters starting right after the pair block, since 41 + 3978 = 4019.
    ''' </summary>
    Public Function TotalHyosu() As String
        Return Mid(DenText, 4019, 11)
    End Function
    Public Function zUma(ByVal Index As Integer) As String
        Return zUma1(Index) & "-" & zUma2(Index)
    End Function
    Public Function zUma1(ByVal Index As Integer) As String
        Return StrNumber(Num1(Index), 2)
    End Function
    Public Function zUma2(ByVal Index As Integer) As String
        Return StrNumber(Num2(Index), 2)
    End Function
    ''' <summary>
    ''' Same formatting as Odds, but addressed by entry index rather than by horse pair.
    ''' </summary>
    Public Function zOdds(ByVal Index As Integer) As String
        Dim strBuf As String = UmarenOdds(Index)
        Select Case strBuf
            Case "      " : strBuf = Space(7)
            Case "000000" : strBuf = Space(7)
            Case "------" : strBuf = Space(3) & "ﾄﾘｹｼ"
            Case "******" : strBuf = Space(3) & "ﾄﾘｹｼ"
            Case Else
                strBuf = StrNumber(Left(strBuf, 5), 5) & "." & Right(strBuf, 1)
        End Select
        Return strBuf
    End Function
    Public Function zNinki(ByVal Index As Integer) As String
        ' Val drops leading spaces and zeros; for example, "007" becomes 7.
        Return Val(UmarenNinki(Index))
    End Function
    ''' <summary>
    ''' Meaningful only after Odds_Ninki. Index is a horse number, and the result is its rank.
    ''' </summary>
    Public Function Rank(ByVal Index As Integer) As Integer
        Return OdzNinki(Index)
    End Function
    Public Function RankUma(ByVal Index As Integer) As Integer
        Return UmaNinki(Index)
    End Function
    Public Function SrtOdds(ByVal Index As Integer) As String
        ' Meaningful only after Odds_Ninki_Sort. Index is a position from 1 in the order Sort_Min
        ' produced.
        Return Odz(Index).Odds
    End Function
    Public Function SrtUma1(ByVal Index As Integer) As Integer
        Return Odz(Index).Uma1
    End Function
    Public Function SrtUma2(ByVal Index As Integer) As Integer
        Return Odz(Index).Uma2
    End Function

    ''' <summary>
    ''' Each first horse owns a block of 17 entries, one for each other horse, with its own number
    ''' skipped. For example, Uma1 = 2 and Uma2 = 1 gives 34 − 17 + 1 = 18. Uma1 = 2 and Uma2 = 3
    ''' gives 34 − 18 + 3 = 19. Uma1 = 18 and Uma2 = 17 gives 306. Equal numbers return 0, which
    ''' lies outside the 1 to 306 range.
    ''' </summary>
    Private Function Sods(ByVal Uma1 As Integer, ByVal Uma2 As Integer) As Integer
        If Uma2 < Uma1 Then
            Return Uma1 * 17 - 17 + Uma2
        ElseIf Uma2 > Uma1 Then
            Return Uma1 * 17 - 18 + Uma2
        Else : Return 0
        End If
    End Function
End Class
