' Reads wide odds records from fixed-width text lines and exposes their fields and a block of 153
' pair-odds slots. An open method first puts one record into DenText and its odds block into
' OdzText, and sets t from the record's horse-count field. KS_Open and Jv_Open_AUTO take a file's
' last line, Jv_Open_Time stops at a timestamp, and Jv_Open followed by Jv_READ loads every line
' and then selects one race. Each accessor slices DenText or OdzText at fixed positions, and Uods
' maps a horse pair to its slot. Odds_Ninki and Odds_Ninki_Sort build ranking tables that Rank,
' RankUma and the Srt accessors read afterwards.
Option Explicit On
Imports System.IO

Public Class vWide

    ''' <summary>
    ''' Set only when an open method found and read a file; Odds_Ninki, Odds_Ninki_Sort and Jv_READ
    ''' do nothing while it is False.
    ''' </summary>
    Private OdzFile As Boolean
    ''' <summary>
    ''' Set by Jv_READ when one of the loaded lines matched the requested race key.
    ''' </summary>
    Private JraFile As Boolean
    Private chkData As Boolean
    ''' <summary>
    ''' The current record line; every field accessor reads it with 1-based Mid at fixed offsets.
    ''' </summary>
    Private DenText As String
    ''' <summary>
    ''' Characters 41 to 2641 of DenText: 153 slots of 17 characters, one slot per horse pair.
    ''' </summary>
    Private OdzText As String
    ''' <summary>
    ''' Shared counters: t holds the horse count taken from Tosu, and kz the number of lines held in
    ''' strOdds.
    ''' </summary>
    Private i As Integer, j As Integer, k As Integer, p As Integer, t As Integer, kz As Integer
    Private OdzNinki() As String
    Private UmaNinki() As String

    Private Structure Odz_Srt_Info
        Public Odds As String
        Public Uma1 As Integer
        Public Uma2 As Integer
    End Structure

    ''' <summary>
    ''' Filled from index 1 by Odds_Ninki_Sort; index 0 stays unused.
    ''' </summary>
    Private Odz(153) As Odz_Srt_Info
    Private Srt As Sort
    ''' <summary>
    ''' Scratch table that each ranking method resizes before passing it to Sort_Min.
    ''' </summary>
    Private SrtOdz(999, 9) As String
    ''' <summary>
    ''' Non-blank lines loaded by Jv_Open at indices 1 to kz; index 0 is unused.
    ''' </summary>
    Private strOdds() As String

    Public Sub KS_Open(ByVal strYomi As String)

        Dim FilePath As String, sr As StreamReader
        Dim s As String, strAry() As String, UpperNo As Integer

        ' A .txt file under DenPath takes precedence, and the .odz file under OdzPath is used only
        ' when it is absent.
        FilePath = オープン.DenPath & strYomi & ".txt"
        If Not System.IO.File.Exists(FilePath) Then
            FilePath = オープン.OdzPath & strYomi & ".odz"
        End If

        OdzFile = False
        If System.IO.File.Exists(FilePath) Then
            sr = New StreamReader(FilePath, System.Text.Encoding.Default)
            s = sr.ReadToEnd()
            sr.Close()
            ' A file that ends with CRLF splits into a trailing empty element, so "A" CRLF "B"
            ' CRLF gives {"A","B",""} and the blank check below selects "B".
            strAry = Split(s, vbCrLf)
            UpperNo = strAry.GetUpperBound(0)
            DenText = strAry(UpperNo)
            If UpperNo > 0 Then
                If strAry(UpperNo).Trim = "" Then
                    DenText = strAry(UpperNo - 1)
                End If
            End If
            OdzText = Mid(DenText, 41, 2601)
            ' The horse-count text is converted implicitly to Integer, so "18" becomes 18.
            t = Tosu()
            OdzFile = True
        End If
    End Sub

    ''' <summary>
    ''' Same path choice and last-record selection as KS_Open, except that Dir tests for the .txt
    ''' file.
    ''' </summary>
    Public Sub Jv_Open_AUTO(ByVal strYomi As String)

        Dim FilePath As String, sr As StreamReader
        Dim s As String, strAry() As String, UpperNo As Integer

        FilePath = オープン.DenPath & strYomi & ".txt"
        If Dir(FilePath) = "" Then
            FilePath = オープン.OdzPath & strYomi & ".odz"
        End If

        OdzFile = False
        If System.IO.File.Exists(FilePath) Then
            sr = New StreamReader(FilePath, System.Text.Encoding.Default)
            s = sr.ReadToEnd()
            sr.Close()
            strAry = Split(s, vbCrLf)
            UpperNo = strAry.GetUpperBound(0)
            DenText = strAry(UpperNo)
            If UpperNo > 0 Then
                If strAry(UpperNo).Trim = "" Then
                    DenText = strAry(UpperNo - 1)
                End If
            End If
            OdzText = Mid(DenText, 41, 2601)
            t = Tosu()
            OdzFile = True
        End If
    End Sub

    Public Sub Jv_Open_Time(ByVal strYomi As String, ByVal Manual As String)
        Dim FilePath As String, sr As StreamReader
        ' An empty Manual falls back to taking the file's last record.
        If Manual = "" Then
            Jv_Open_AUTO(strYomi)
            Exit Sub
        End If
        FilePath = オープン.DenPath & strYomi & ".txt"
        If Dir(FilePath) = "" Then
            FilePath = オープン.OdzPath & strYomi & ".odz"
        End If

        OdzFile = False
        If System.IO.File.Exists(FilePath) Then
            sr = New StreamReader(FilePath, System.Text.Encoding.Default)
            Do While sr.EndOfStream <> True
                DenText = sr.ReadLine()
                ' The first record announced after Manual is kept, else the last one.
                If GetOddsDate() > Manual Then Exit Do
            Loop
            OdzText = Mid(DenText, 41, 2601)
            t = Tosu()
            OdzFile = True
            sr.Close()
        End If

    End Sub

    ''' <summary>
    ''' Yomi is the full file path here. Each non-blank line is appended, so the count kz equals the
    ''' number of lines stored; OdzFile becomes True even when no line was stored.
    ''' </summary>
    Public Sub Jv_Open(ByVal Yomi As String)

        Dim FilePath As String, sr As StreamReader
        Dim s As String
        kz = 0
        Erase strOdds

        OdzFile = False
        FilePath = Yomi
        If Not FilePath = "" Then
            If System.IO.File.Exists(FilePath) Then
                sr = New StreamReader(FilePath, System.Text.Encoding.Default)
                Do Until sr.EndOfStream
                    s = sr.ReadLine()
                    If Not s.Trim = "" Then
                        kz = kz + 1
                        ReDim Preserve strOdds(kz)
                        strOdds(kz) = s
                    End If
                Loop
                sr.Close()
                OdzFile = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Yomi is a race key in DateBabaRace form, year, month, day, course code and race number (12
    ''' characters). The first matching line becomes the current record, and when nothing matches,
    ''' DenText is left on the last line tried.
    ''' </summary>
    Public Sub Jv_READ(ByVal Yomi As String)

        Dim i As Integer

        If OdzFile Then
            JraFile = False
            For i = 1 To kz
                DenText = strOdds(i)
                If DateBabaRace() = Yomi Then
                    t = Tosu()
                    JraFile = True
                    OdzText = Mid(DenText, 41, 2601)
                    Exit For
                End If
            Next
        End If

    End Sub


    Public Sub Jv_Close()
        Erase strOdds
    End Sub
    ''' <summary>
    ''' Reports only what Jv_Open loaded; the single-record open methods leave kz unchanged.
    ''' </summary>
    Public Function Count() As Integer
        Count = kz
    End Function
    Public Function DateBabaRace() As String
        ' Built purely from the current record, for example year 2020, month 05, day 03, course 05
        ' and race 11 give "202005030511".
        Return Year() & Month() & Day() & BabaNo() & RaceNo()
    End Function
    Public Function JraDataFile() As Boolean
        Return JraFile
    End Function
    ''' <summary>
    ''' Requires t from a prior open. The table built here maps each horse to its rank (OdzNinki)
    ''' and each rank to its horse (UmaNinki), and Rank and RankUma read those arrays afterwards.
    ''' </summary>
    Public Sub Odds_Ninki()

        Dim AddOdds As Double, OddsSum As Double, OddsVal As Double


        If OdzFile Then
            Erase SrtOdz
            ReDim SrtOdz(t, 2)
            Srt = New Sort
            For i = 1 To t
                For j = 1 To t
                    If i <> j Then
                        ' Blank and zero slots come back from Odds as spaces and are skipped,
                        ' while a cancelled slot comes back as text whose Val is 0, so it adds
                        ' 9999.9 and pushes that horse's sum up.
                        If Trim(Odds(i, j)) <> "" Then
                            OddsVal = Val(Odds(i, j))
                            If OddsVal = 0 Then
                                AddOdds = 9999.9
                            Else
                                AddOdds = Val(Odds(i, j))
                            End If
                            OddsSum = OddsSum + AddOdds
                        End If
                    End If
                Next
                ' The row for each horse holds the sum of its low odds against every other horse.
                ' OddsSum is reset below so the next horse starts from 0.
                SrtOdz(i, 1) = OddsSum
                SrtOdz(i, 2) = i
                OddsSum = 0
            Next
            Srt.Sort_Min(SrtOdz, t, 1, 2)
            ReDim OdzNinki(t)
            ReDim UmaNinki(t)
            For i = 1 To t
                ' After Sort_Min, row i holds the i-th entry and column 2 its horse, so the two
                ' arrays are inverse lookups of each other.
                OdzNinki(SrtOdz(i, 2)) = i
                UmaNinki(i) = SrtOdz(i, 2)
            Next
            Srt = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Collects every pair slot whose odds parse to a nonzero number, so k ends as the count of
    ''' priced pairs, and copies the rows after Sort_Min into Odz(1..k). ReDim first resets all Odz
    ''' entries.
    ''' </summary>
    Public Sub Odds_Ninki_Sort()

        Dim OddsVal As Double
        If OdzFile Then
            ReDim Odz(153)
            Erase SrtOdz
            ReDim SrtOdz(153, 3)
            Srt = New Sort
            k = 0
            For i = 1 To 153
                If Val(zOdds(i)) <> 0 Then
                    k = k + 1
                    OddsVal = Val(zOdds(i))
                    If OddsVal = 0 Then
                        SrtOdz(k, 1) = "9999.9"      'ODDSÇ™0ÇÃï˚Ç‡Ç”ÇÈÇ∑ÇÈ2006.5.24
                    Else
                        ' Zero-padding to a fixed width keeps text order in step with numeric
                        ' order, for example 000012.3 and 000105.0.
                        SrtOdz(k, 1) = Format(Val(zOdds(i)), "000000.0")
                    End If
                    SrtOdz(k, 2) = zUma1(i)
                    SrtOdz(k, 3) = zUma2(i)
                End If
            Next
            Srt.Sort_Min(SrtOdz, k, 1, 3)
            For i = 1 To k
                Odz(i).Odds = SrtOdz(i, 1)
                Odz(i).Uma1 = SrtOdz(i, 2)
                Odz(i).Uma2 = SrtOdz(i, 3)
            Next
            Srt = Nothing
        End If

    End Sub

    Public Function PatFile() As String
        ' Race number 11 becomes "b" through Hex and LCase.
        Return "Uo-" & Hex(BabaNo()) & Format(Nichi(), "0") & LCase(Hex(Race())) & ".jra"
    End Function

    '''''Ç±Ç±Ç©ÇÁè„ÇÕí«â¡
    Public Function FileExists() As Boolean
        Return OdzFile
    End Function

    '''''Ç±Ç±Ç‹Ç≈

    Public Function Week() As String
        Dim a As String
        a = Year() + "/" + Month() + "/" + Day()
        ' The date text is parsed by CDate, so the weekday name and the parsing both follow the
        ' current culture.
        a = "(" + WeekdayName(Weekday(CDate(a)), True, FirstDayOfWeek.Sunday) + ")"
        Return a
    End Function
    Public Function JvDate() As String
        Return Year() + "/" + Month() + "/" + Day()
    End Function
    Public Function xDate() As String
        Return (Year() + Month() + Day())
    End Function
    Public Function LuckeyNumber() As String
        Return ""
    End Function

    Public Function GetOdds() As String
        Return Right(HappyoTime(), 4)
    End Function
    Public Function GetOddsDate() As String
        Return (Year() + HappyoTime())
    End Function

    Public Function GetOddsDatejv() As String

        ' A month of "00" in the announce time means that no announce date is present, so the race
        ' date is shown instead.
        If Left(HappyoTime(), 2) = "00" Then
            Return JvDate()
        Else
            Return Year() & "/" & OddsDate() & " " & OddsTime()
        End If

    End Function


    Public Function Spec() As String
        Return Mid(DenText, 1, 2)
    End Function
    Public Function DataKubun() As String
        Return Mid(DenText, 3, 1)
    End Function
    Public Function OddsLast() As Boolean
        ' Kinds 2, 4, 5 and 9 count as final odds, and any other kind, including unknown ones,
        ' does not.
        Select Case DataKubun()
            Case "1"
                chkData = False
            Case "2"
                chkData = True
            Case "3"
                chkData = False
            Case "4"
                chkData = True
            Case "5"
                chkData = True
            Case "9"
                chkData = True
            Case "0"
                chkData = False
            Case Else
                chkData = False
        End Select
        Return chkData
    End Function
    Public Function Kakutei() As String
        ' Kind 1 returns the announce time as hh:mm, while the other kinds return a fixed label.
        Select Case DataKubun()
            Case "1"
                Return OddsTime()
            Case "2"
                Return "前日売最終"
            Case "3"
                Return "最終"
            Case "4"
                Return "確定"
            Case "5"
                Return "確定(月曜)"
            Case "9"
                Return "レース中止"
            Case "0"
                Return "レコード削除"
            Case Else
                Return ""
        End Select
    End Function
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
        Return Conv_Baba(JyoCD)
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
    Public Function HappyoTime() As String
        ' Eight digits: month, day, hour and minute, as OddsDate and OddsTime split them.
        Return Mid(DenText, 28, 8)
    End Function
    Public Function OddsDate() As String
        Return Mid(HappyoTime(), 1, 2) & "/" & Mid(HappyoTime(), 3, 2)
    End Function
    Public Function OddsTime() As String
        Return Mid(HappyoTime(), 5, 2) & ":" & Mid(HappyoTime(), 7, 2)
    End Function
    Public Function Tosu() As String
        Return TorokuTosu()
    End Function
    Public Function TorokuTosu() As String
        Return Mid(DenText, 36, 2)
    End Function
    Public Function SyussoTosu() As String
        Return Mid(DenText, 38, 2)
    End Function
    Public Function UmarenFlag() As String
        ' Maps the single sale-status character at position 40 to a label; unknown characters give
        ' an empty string.
        Select Case Mid(DenText, 40, 1)
            Case "0"
                Return "発売なし"
            Case "1"
                Return "発売前取消"
            Case "3"
                Return "発売後取消"
            Case "7"
                Return "発売あり"
            Case Else
                Return ""
        End Select
    End Function

    Public Function Num1(ByVal Index As Integer) As String
        ' Slot n starts at 17n-16, so for slot 2 the fields are 18-19, 20-21, 22-26, 27-31 and
        ' 32-34.
        Return Mid(OdzText, Index * 17 - 16, 2)
    End Function
    Public Function Num2(ByVal Index As Integer) As String
        Return Mid(OdzText, Index * 17 - 14, 2)
    End Function
    Public Function WideLow(ByVal Index As Integer) As String
        Return Mid(OdzText, Index * 17 - 12, 5)
    End Function
    Public Function WideHight(ByVal Index As Integer) As String
        Return Mid(OdzText, Index * 17 - 7, 5)
    End Function
    Public Function UmarenNinki(ByVal Index As Integer) As String
        Return Mid(OdzText, Index * 17 - 2, 3)
    End Function
    Public Function Uma1(ByVal No1 As Integer, ByVal No2 As Integer) As String
        ' The number comes from the record's slot, not from the arguments, so Uma1(5,3) and
        ' Uma1(3,5) return the same text.
        Return StrNumber(Num1(Uods(No1, No2)), 2)
    End Function
    Public Function Uma2(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Return StrNumber(Num2(Uods(No1, No2)), 2)
    End Function
    Public Function Uma(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Return Uma1(No1, No2) & "-" & Uma2(No1, No2)
    End Function
    Public Function Odds(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Dim Dmy As String
        Dmy = WideLow(Uods(No1, No2))     ' Ç±Ç±ÇÃè‡Ç‡Ç¶ÇÃîªíËÇæÇ»
        ' Blank or zero odds become padding, dash or star markers become a cancelled label, and
        ' otherwise the last digit becomes the single decimal, so 00123 gives StrNumber("0012", 4)
        ' followed by ".3".
        Select Case Dmy
            Case "     "
                Dmy = Space(6)
            Case "00000"
                Dmy = Space(6)
            Case "-----"
                Dmy = Space(2) & "ﾄﾘｹｼ"
            Case "*****"
                Dmy = Space(2) & "ﾄﾘｹｼ"
            Case Else
                Dmy = StrNumber(Left(Dmy, 4), 4) & "." & Right(Dmy, 1)
        End Select
        Return Dmy
    End Function
    ''èâì˙ÉEÉFÉCÉhèà óù i·ÇµÇªÇ§Ç‚
    Public Function WideL(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Dim Dmy As String
        Dmy = WideLow(Uods(No1, No2))     ' Ç±Ç±ÇÃè‡Ç‡Ç¶ÇÃîªíËÇæÇ»
        Select Case Dmy
            Case "     "
                Dmy = Space(6)
            Case "00000"
                Dmy = Space(6)
            Case "-----"
                Dmy = Space(2) & "ﾄﾘｹｼ"
            Case "*****"
                Dmy = Space(2) & "ﾄﾘｹｼ"
            Case Else
                Dmy = StrNumber(Left(Dmy, 4), 4) & "." & Right(Dmy, 1)
        End Select
        Return Dmy
    End Function
    Public Function WideH(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Dim Dmy As String
        Dmy = WideHight(Uods(No1, No2))     ' Ç±Ç±ÇÃè‡Ç‡Ç¶ÇÃîªíËÇæÇ»
        Select Case Dmy
            Case "     "
                Dmy = Space(6)
            Case "00000"
                Dmy = Space(6)
            Case "-----"
                Dmy = Space(2) & "ﾄﾘｹｼ"
            Case "*****"
                Dmy = Space(2) & "ﾄﾘｹｼ"
            Case Else
                Dmy = StrNumber(Left(Dmy, 4), 4) & "." & Right(Dmy, 1)
        End Select
        Return Dmy
    End Function
    Public Function Ninki(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Return UmarenNinki(Uods(No1, No2))
    End Function
    Public Function TotalHyosu() As String
        ' The 11 characters that directly follow the odds block, which ends at 2641.
        Return Mid(DenText, 2642, 11)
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
    ''' Same decoding as Odds but one character wider, and it takes a slot index directly instead of
    ''' a horse pair.
    ''' </summary>
    Public Function zOdds(ByVal Index As Integer) As String
        Dim Dmy As String
        Dmy = WideLow(Index)
        Select Case Dmy
            Case "     "
                Dmy = Space(7)
            Case "00000"
                Dmy = Space(7)
            Case "-----"
                Dmy = Space(3) & "ﾄﾘｹｼ"
            Case "*****"
                Dmy = Space(3) & "ﾄﾘｹｼ"
            Case Else
                Dmy = StrNumber(Left(Dmy, 4), 5) & "." & Right(Dmy, 1)
        End Select
        Return Dmy
    End Function
    Public Function zWideL(ByVal Index As Integer) As String
        Dim Dmy As String
        Dmy = WideLow(Index)
        Select Case Dmy
            Case "     "
                Dmy = Space(7)
            Case "00000"
                Dmy = Space(7)
            Case "-----"
                Dmy = Space(3) & "ﾄﾘｹｼ"
            Case "*****"
                Dmy = Space(3) & "ﾄﾘｹｼ"
            Case Else
                Dmy = StrNumber(Left(Dmy, 4), 5) & "." & Right(Dmy, 1)
        End Select
        Return Dmy
    End Function
    Public Function zWideH(ByVal Index As Integer) As String
        Dim Dmy As String
        Dmy = WideHight(Index)
        Select Case Dmy
            Case "     "
                Dmy = Space(7)
            Case "00000"
                Dmy = Space(7)
            Case "-----"
                Dmy = Space(3) & "ﾄﾘｹｼ"
            Case "*****"
                Dmy = Space(3) & "ﾄﾘｹｼ"
            Case Else
                Dmy = StrNumber(Left(Dmy, 4), 5) & "." & Right(Dmy, 1)
        End Select
        Return Dmy
    End Function
    Public Function zNinki(ByVal Index As Integer) As String
        ' Val drops the leading zeros, so "007" comes back as "7".
        Return Val(UmarenNinki(Index))
    End Function
    Public Function Rank(ByVal Index As Integer) As Integer
        ' Only valid after Odds_Ninki; Index is a horse number.
        Return OdzNinki(Index)
    End Function
    Public Function RankUma(ByVal Index As Integer) As Integer
        ' Only valid after Odds_Ninki; Index is a rank.
        Return UmaNinki(Index)
    End Function
    Public Function SrtOdds(ByVal Index As Integer) As String
        ' Only valid after Odds_Ninki_Sort, for indices 1 to the number of priced pairs.
        Return Odz(Index).Odds
    End Function
    Public Function SrtUma1(ByVal Index As Integer) As Integer
        Return Odz(Index).Uma1
    End Function
    Public Function SrtUma2(ByVal Index As Integer) As Integer
        Return Odz(Index).Uma2
    End Function


    ''' <summary>
    ''' Numbers pairs in the order (1,2)..(1,18), (2,3).. up to (17,18). For a smaller number a and
    ''' a larger number b, the slot is 17a - a(a-1)/2 - (18-a) + (b-a), so (1,2) gives 1, (2,3)
    ''' gives 18 and (17,18) gives 153. The order of the arguments does not matter, and equal
    ''' numbers give 0; Odds_Ninki avoids that case by skipping i = j.
    ''' </summary>
    Private Function Uods(ByVal Uma1 As Integer, ByVal Uma2 As Integer) As Integer
        If Uma2 < Uma1 Then
            Return (17 * Uma2 - Uma2 * (Uma2 - 1) / 2 - (18 - Uma2)) + Math.Abs(Uma1 - Uma2)
        ElseIf Uma2 > Uma1 Then
            Return (17 * Uma1 - Uma1 * (Uma1 - 1) / 2 - (18 - Uma1)) + Math.Abs(Uma1 - Uma2)
        Else
            Return 0
        End If
    End Function


End Class
