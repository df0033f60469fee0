' Parses fixed-width records of horse-pair odds and exposes each field by its character position.
' A record is loaded into DenText in one of two ways. KS_Open, Jv_Open_AUTO and Jv_Open_Time read
' it straight from a file. Jv_Open buffers every non-blank line of a file, and Jv_READ then picks
' the line whose date, course and race key matches. Each load copies the 153-entry pair block into
' OdzText and the horse count into t, which the pair accessors and both ranking methods read.
' Odds_Ninki must run before Rank and RankUma, and Odds_Ninki_Sort must run before the Srt
' accessors, because those accessors only read arrays the ranking methods fill.
Imports System.Text
Imports System.IO

Public Class vUmaFuk
    ''' <summary>
    ''' Each loader sets this False at its start and True only after a file was read; Jv_READ,
    ''' Odds_Ninki and Odds_Ninki_Sort do nothing while it is False.
    ''' </summary>
    Private OdzFile As Boolean
    ''' <summary>
    ''' Set only by Jv_READ: True when a buffered line matched the requested key.
    ''' </summary>
    Private JraFile As Boolean
    Private chkData As Boolean
    ''' <summary>
    ''' All field accessors cut fixed character positions out of this string, so a short line yields
    ''' shorter or empty fields.
    ''' </summary>
    Private DenText As String           '電文のレコード読み込み
    ''' <summary>
    ''' Characters 41 to 2029 of the record hold 153 entries of 13 characters, one per pair of up to
    ''' 18 horses (18 × 17 / 2 = 153).
    ''' </summary>
    Private OdzText As String
    ''' <summary>
    ''' Class-level counters shared by Odds_Ninki and Odds_Ninki_Sort; after Odds_Ninki_Sort, k
    ''' holds the number of priced pairs.
    ''' </summary>
    Private i As Integer
    Private j As Integer
    Private k As Integer
    Private p As Integer
    ''' <summary>
    ''' Integer copy of characters 36-37, converted on assignment; Odds_Ninki loops up to it.
    ''' </summary>
    Private t As Integer       '頭数 
    ''' <summary>
    ''' Number of lines Jv_Open buffered; strOdds uses indexes 1 to kz and leaves index 0 empty.
    ''' </summary>
    Private kz As Integer
    ''' <summary>
    ''' Filled by Odds_Ninki: OdzNinki maps a horse number to its rank and UmaNinki maps a rank to
    ''' its horse number, so the two are inverses over 1 to t.
    ''' </summary>
    Private OdzNinki() As String
    Private UmaNinki() As String
    Private Structure Odz_Srt_Info
        Dim Odds As String
        Dim Uma1 As Integer
        Dim Uma2 As Integer
    End Structure
    ''' <summary>
    ''' Odds_Ninki_Sort fills slots 1 to k in sorted order and leaves the rest at default values.
    ''' </summary>
    Private Odz(153) As Odz_Srt_Info
    Private Srt As Sort
    ''' <summary>
    ''' Scratch table handed to Sort; each ranking method re-dimensions it before use.
    ''' </summary>
    Private SrtOdz(999, 9) As String

    Private strOdds() As String

#Region "手入力・ファイル・標準 メソッド"
    Public Sub KS_Open(ByVal strYomi As String)

        'KS入力ファイルを読み込む

        Dim Denbun As String
        Dim Den As String
        Dim n As Integer
        Dim objs As System.IO.StreamReader

        ' Looks for the .txt name under DenPath first, then the .odz name under OdzPath; OdzFile
        ' stays False when neither exists.
        Denbun = オープン.DenPath & strYomi + ".txt"
        If System.IO.File.Exists(Denbun) = False Then Denbun = オープン.OdzPath & strYomi + ".odz"

        'オッズファイルの有無
        OdzFile = False
        If System.IO.File.Exists(Denbun) = True Then

            objs = New System.IO.StreamReader(Denbun, System.Text.Encoding.Default)

            Den = objs.ReadToEnd
            objs.Close()

            Dim Denp() As String
            ' A file ending in CRLF leaves an empty last element, so the step below falls back one
            ' element; only one trailing blank line is skipped.
            Denp = Split(Den, vbCrLf)

            n = Denp.GetUpperBound(0)

            DenText = Denp(n)
            If n > 0 Then
                If Denp(n).Trim = "" Then DenText = Denp(n - 1)
            End If

            ' 1989 = 153 × 13, the whole pair block, which starts right after the 40-character
            ' header.
            OdzText = Mid(DenText, 41, 1989)

            ' Tosu returns a string and the assignment converts it to Integer, so non-digit
            ' characters at 36-37 raise a conversion error here.
            t = Tosu()

            'オッズファイルの有無
            OdzFile = True

        End If

    End Sub
    ''' <summary>
    ''' Loads the last record of the file, as KS_Open does.
    ''' </summary>
    Public Sub Jv_Open_AUTO(ByVal strYomi As String)

        'JRA電文 自動

        Dim Denbun As String
        Dim Den As String
        Dim n As Integer
        Dim objs As System.IO.StreamReader

        Denbun = オープン.DenPath & strYomi + ".txt"
        If System.IO.File.Exists(Denbun) = False Then Denbun = オープン.OdzPath & strYomi + ".odz"

        'オッズファイルの有無
        OdzFile = False
        If System.IO.File.Exists(Denbun) = True Then

            objs = New System.IO.StreamReader(Denbun, System.Text.Encoding.Default)

            Den = objs.ReadToEnd

            objs.Close()

            Dim Denp() As String
            Denp = Split(Den, vbCrLf)

            n = Denp.GetUpperBound(0)

            DenText = Denp(n)
            If n > 0 Then

                If Denp(n).Trim = "" Then DenText = Denp(n - 1)

            End If

            OdzText = Mid(DenText, 41, 1989)

            t = Tosu()

            'オッズファイルの有無
            OdzFile = True

        End If

    End Sub
    ''' <summary>
    ''' Loads the first record announced after Manual, else the last. Manual is compared as a
    ''' string with GetOddsDate, year plus MMDDhhmm. This works only because both are fixed-width
    ''' digits.
    ''' </summary>
    Public Sub Jv_Open_Time(ByVal strYomi As String, ByVal Manual As String)

        'JRA電文 手動

        Dim Denbun As String

        ' An empty Manual means no cut-off, so the last record is loaded instead.
        If Manual = "" Then

            Jv_Open_AUTO(strYomi)
            Exit Sub

        End If

        Denbun = オープン.DenPath & strYomi + ".txt"
        ' Dir returns an empty string for a missing file, the same test the other loaders make
        ' with File.Exists.
        If Dir(Denbun) = "" Then Denbun = オープン.OdzPath & strYomi + ".odz"

        'オッズファイルの有無
        OdzFile = False

        If System.IO.File.Exists(Denbun) = True Then

            Dim r As System.IO.StreamReader

            r = New System.IO.StreamReader(Denbun, System.Text.Encoding.Default)

            ' Each line becomes DenText before GetOddsDate runs, because GetOddsDate reads
            ' DenText; an empty file skips the loop and leaves DenText from the previous load.
            Do Until r.EndOfStream

                DenText = r.ReadLine
                ' The first record announced after Manual is kept, else the last one.
                If GetOddsDate() > Manual Then Exit Do

            Loop

            OdzText = Mid(DenText, 41, 1989)

            t = Tosu()

            'オッズファイルの有無
            OdzFile = True
            r.Close()

        End If

    End Sub
    Public Sub Jv_Open(ByVal Yomi As String)


        ' The buffer is reset first, so a missing file leaves Count at zero.
        kz = 0
        strOdds = Nothing

        OdzFile = False

        ' Yomi here is a full path, unlike the name the other loaders join to DenPath or OdzPath.
        If System.IO.File.Exists(Yomi) = True Then
            Dim Yomiをオープン As New System.IO.StreamReader(Yomi, System.Text.Encoding.Default)
            While Yomiをオープン.EndOfStream = False
                Dim strLine As String
                strLine = Yomiをオープン.ReadLine()
                If strLine.Trim = "" Then GoTo skip
                kz = kz + 1
                ' ReDim Preserve grows the array by one slot per kept line while keeping earlier
                ' lines.
                ReDim Preserve strOdds(kz)
                strOdds(kz) = strLine
skip:
            End While

            'オッズファイルの有無
            Yomiをオープン.Close()

            OdzFile = True
        End If

    End Sub
    ''' <summary>
    ''' Yomi is the 12-character key from DateBabaRace: year 4, month 2, day 2, course 2, race 2.
    ''' The first buffered line with that key becomes the current record.
    ''' </summary>
    Public Sub Jv_READ(ByVal Yomi As String)


        Dim i As Integer

        If OdzFile = False Then
            Exit Sub
        End If
        JraFile = False

        For i = 1 To Me.kz

            ' DenText is overwritten on every pass because DateBabaRace reads it. When no line
            ' matches, DenText is left at the last buffered line, OdzText and t keep their earlier
            ' values, and JraFile stays False.
            DenText = strOdds(i)

            If DateBabaRace() = Yomi Then

                t = Tosu()
                JraFile = True

                OdzText = Mid(DenText, 41, 1989)

                Exit For
            End If
        Next

    End Sub
    ''' <summary>
    ''' After this, Jv_READ does nothing until Jv_Open runs again.
    ''' </summary>
    Public Sub Jv_Close()

        strOdds = Nothing

        If OdzFile = True Then
            strOdds = Nothing
            OdzFile = False
            kz = 0
        End If

    End Sub
    Public Function Count() As Integer
        Count = Me.kz
    End Function
    Public Function DateBabaRace() As String

        DateBabaRace = Year() & Month() & Day() & BabaNo() & RaceNo()

    End Function
    Public Function JraDataFile() As Boolean

        JraDataFile = JraFile

    End Function
    ''' <summary>
    ''' Scores each horse 1 to t by the sum of its pair odds with every other horse, sorts the
    ''' scores with Sort_Min, and takes each row's position after the sort as that horse's rank.
    ''' </summary>
    Public Sub Odds_Ninki()

        Dim OdzOdds As Double
        Dim QSum As Double
        Dim QOdz As Double

        If OdzFile = False Then Exit Sub
        SrtOdz = Nothing
        ReDim SrtOdz(t, 2)

        Srt = New Sort

        For i = 1 To t

            QSum = 0
            For j = 1 To t

                ' Uods gives 0 for a horse paired with itself, and entry 0 would make Mid start
                ' below 1 and raise an error, so the diagonal is skipped; blank pairs add nothing.
                If i = j Then GoTo 受渡1
                If Trim(Odds(i, j)) = "" Then GoTo 受渡1

                QOdz = Val(Odds(i, j))

                ' Odds returns the cancel label for cancelled pairs, which Val reads as 0, so
                ' those pairs count as 9999.9.
                If QOdz = 0 Then
                    OdzOdds = 9999.9
                Else
                    OdzOdds = Val(Odds(i, j))
                End If

                QSum = QSum + OdzOdds

受渡1:
            Next j
            SrtOdz(i, 1) = QSum
            SrtOdz(i, 2) = i

        Next i

        Srt.Sort_Min(SrtOdz, t, 1, 2)

        ReDim OdzNinki(t)
        ReDim UmaNinki(t)

        For i = 1 To t

            ' Example: if horse 7 ends in row 1, then OdzNinki(7) = 1 and UmaNinki(1) = 7.
            OdzNinki(SrtOdz(i, 2)) = i
            UmaNinki(i) = SrtOdz(i, 2)

        Next

        Srt = Nothing

    End Sub
    Public Sub Odds_Ninki_Sort()

        'ソート可能な馬複オッズ配列にセットする

        If OdzFile = False Then Exit Sub
        ReDim Odz(153)
        SrtOdz = Nothing
        ReDim SrtOdz(153, 3)

        Srt = New Sort

        k = 0

        For i = 1 To 153

            ' Blank, zero and cancelled entries all give Val 0 and are left out, so k counts only
            ' pairs that have a price.
            If Val(zOdds(i)) <> 0 Then

                k = k + 1
                Dim QOdz As Double
                QOdz = Val(zOdds(i))

                If QOdz = 0 Then
                    SrtOdz(k, 1) = "9999.9"
                Else
                    ' Zero padding makes every key the same width, for example 12.3 becomes
                    ' "000012.3", so a string comparison follows numeric order.
                    SrtOdz(k, 1) = Format(Val(zOdds(i)), "000000.0")
                End If

                SrtOdz(k, 2) = zUma1(i)
                SrtOdz(k, 3) = zUma2(i)

            End If

        Next

        ' k is passed as the row count because rows past k are empty.
        Srt.Sort_Min(SrtOdz, k, 1, 3)

        'オッズレコードにデータセット
        For i = 1 To k

            Odz(i).Odds = SrtOdz(i, 1)
            Odz(i).Uma1 = SrtOdz(i, 2)
            Odz(i).Uma2 = SrtOdz(i, 3)

        Next

        'オブジェクトを開放
        Srt = Nothing

    End Sub
    Public Function PatFile() As String

        ' Course code and race number are written in hex; course "10" gives "A" and race 11 gives
        ' "b". Hex converts the BabaNo string to a number first.
        PatFile = "Uo-" & Hex(BabaNo()) & Format(Nichi(), "0") & LCase(Hex(Race())) & ".jra"

    End Function
    Public Function FileExists() As Boolean

        FileExists = OdzFile

    End Function
    Public Function Week() As String

        Dim strDATE As String
        strDATE = Year() & "/" & Month() & "/" & Day()
        ' Weekday converts the date string to a Date; the abbreviated weekday name follows the
        ' current culture and is wrapped in parentheses.
        Week = "(" & WeekdayName(Weekday(strDATE, FirstDayOfWeek.Sunday), True, FirstDayOfWeek.Sunday) & ")"

    End Function
    Public Function JvDate() As String

        JvDate = Year() & "/" & Month() & "/" & Day()

    End Function
    Public Function xDate() As String

        xDate = Year() & Month() & Day()

    End Function
    Public Function LuckeyNumber() As String

        LuckeyNumber = ""
    End Function
    Public Function GetOdds() As String

        ' The last four characters of HappyoTime are hhmm, so this returns the announcement time
        ' without a separator.
        GetOdds = Right(HappyoTime(), 4)

    End Function

#End Region

#Region "通年 Unique"
    Public Function GetOddsDate() As String

        ' Twelve characters: the year followed by MMDDhhmm.
        GetOddsDate = Year() & HappyoTime()

    End Function
    Public Function GetOddsDatejv() As String

        ' A month part of "00" is answered with the race date from JvDate; otherwise the
        ' announcement date and time are formatted as year/MM/DD hh:mm.
        If Left(HappyoTime(), 2) = "00" Then
            GetOddsDatejv = JvDate()
            Exit Function
        Else
            GetOddsDatejv = Year() & "/" & OddsDate() & " " & OddsTime()
        End If

    End Function
    Public Function Spec() As String

        Spec = Mid(DenText, 1, 2)

    End Function
    Public Function DataKubun() As String
        '[データ区分]
        DataKubun = Mid(DenText, 3, 1)

    End Function
    ''' <summary>
    ''' Returns True for data kinds 2, 4, 5 and 9, and False for every other value including blank;
    ''' the result is also kept in chkData.
    ''' </summary>
    Public Function OddsLast() As Boolean

        Select Case DataKubun()
            Case "1" : chkData = False
            Case "2" : chkData = True
            Case "3" : chkData = False
            Case "4" : chkData = True
            Case "5" : chkData = True
            Case "9" : chkData = True
            Case "0" : chkData = False
            Case Else : chkData = False
        End Select
        Return chkData
    End Function
    ''' <summary>
    ''' Kind 1 yields the announcement time. The other kinds give fixed labels: day-before final,
    ''' final, confirmed, confirmed on Monday, race cancelled and record deleted. Unknown kinds give
    ''' an empty string.
    ''' </summary>
    Public Function Kakutei() As String

        Select Case DataKubun()
            Case "1" : Kakutei = OddsTime()
            Case "2" : Kakutei = "前日売最終"
            Case "3" : Kakutei = "最終"
            Case "4" : Kakutei = "確定"
            Case "5" : Kakutei = "確定(月曜)"
            Case "9" : Kakutei = "レース中止"
            Case "0" : Kakutei = "レコード削除"
            Case Else : Kakutei = ""
        End Select

    End Function
    Public Function MakeDate() As String

        ' Characters 4-11 hold yyyyMMdd; MakeDate inserts slashes and MakeDate8 returns the
        ' characters as they are.
        MakeDate = Mid(DenText, 4, 4) & "/" & Mid(DenText, 8, 2) & "/" & Mid(DenText, 10, 2)

    End Function
    Public Function MakeDate8() As String

        MakeDate8 = Mid(DenText, 4, 8)

    End Function
    ''' <summary>
    ''' Header layout: Year 12-15, Month 16-17, Day 18-19, JyoCD 20-21, Kaiji 22-23, Nichi 24-25,
    ''' RaceNo 26-27.
    ''' </summary>
    Public Function Year() As String

        Year = Mid(DenText, 12, 4)

    End Function
    Public Function Month() As String

        Month = Mid(DenText, 16, 2)

    End Function
    Public Function Day() As String

        Day = Mid(DenText, 18, 2)

    End Function
    Public Function JyoCD() As String

        JyoCD = Mid(DenText, 20, 2)

    End Function
    Public Function Baba() As String

        Baba = Conv_Baba(JyoCD())

    End Function
    Public Function BabaNo() As String

        BabaNo = JyoCD()

    End Function
    Public Function Kaiji() As String

        Kaiji = Mid(DenText, 22, 2)

    End Function
    Public Function Nichi() As String

        Nichi = Mid(DenText, 24, 2)

    End Function
    Public Function RaceNo() As String

        RaceNo = Mid(DenText, 26, 2)

    End Function
    Public Function Race() As Integer

        ' The two-digit string converts on assignment, so "09" becomes 9.
        Race = RaceNo()

    End Function
    Public Function HappyoTime() As String
        'OddsTime()とOddsDate()を合体させたもの

        HappyoTime = Mid(DenText, 28, 8)
    End Function
    Public Function OddsDate() As String

        OddsDate = Mid(HappyoTime(), 1, 2) & "/" & Mid(HappyoTime(), 3, 2)

    End Function
    Public Function OddsTime() As String

        OddsTime = Mid(HappyoTime(), 5, 2) & ":" & Mid(HappyoTime(), 7, 2)

    End Function
    Public Function Tosu() As String

        Tosu = TorokuTosu()

    End Function
    Public Function TorokuTosu() As String

        TorokuTosu = Mid(DenText, 36, 2)

    End Function
    Public Function SyussoTosu() As String

        SyussoTosu = Mid(DenText, 38, 2)

    End Function
    Public Function UmarenFlag() As String

        ' Character 40 holds the sales state: 0 none, 1 cancelled before sales, 3 cancelled after
        ' sales, 7 on sale.
        Select Case Mid(DenText, 40, 1)
            Case "0" : UmarenFlag = "発売なし"
            Case "1" : UmarenFlag = "発売前取消"
            Case "3" : UmarenFlag = "発売後取消"
            Case "7" : UmarenFlag = "発売あり"
            Case Else : UmarenFlag = ""
        End Select

    End Function
    Public Function Num1(ByVal Index As Integer) As String

        ' Entry Index spans 13 characters starting at 13 × Index − 12: first horse (2), second
        ' horse (2), odds (6) and popularity (3). Entry 2 spans 14-26, with its odds at 18-23.
        ' Index 0 or below makes Mid start below 1, which raises an error.
        Num1 = Mid(OdzText, Index * 13 - 12, 2)

    End Function
    Public Function Num2(ByVal Index As Integer) As String

        Num2 = Mid(OdzText, Index * 13 - 10, 2)

    End Function
    Public Function UmarenOdds(ByVal Index As Integer) As String

        UmarenOdds = Mid(OdzText, Index * 13 - 8, 6)

    End Function
    Public Function UmarenNinki(ByVal Index As Integer) As String

        UmarenNinki = Mid(OdzText, Index * 13 - 2, 3)

    End Function
    Public Function Uma1(ByVal No1 As Integer, ByVal No2 As Integer) As String

        ' Uma1, Uma2, Uma, Odds and Ninki take two horse numbers in either order and find their
        ' entry through Uods.
        Uma1 = StrNumber(Num1(Uods(No1, No2)), 2)

    End Function
    Public Function Uma2(ByVal No1 As Integer, ByVal No2 As Integer) As String

        Uma2 = StrNumber(Num2(Uods(No1, No2)), 2)

    End Function
    Public Function Uma(ByVal No1 As Integer, ByVal No2 As Integer) As String

        Uma = Uma1(No1, No2) & "-" & Uma2(No1, No2)

    End Function
    Public Function Odds(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Dim OdzOdds As String
        OdzOdds = UmarenOdds(Uods(No1, No2))
        ' The six digits carry one implied decimal: "000123" becomes the first five digits, a
        ' point and 3, that is 12.3. Blank or all-zero odds become seven spaces, and dashes or
        ' asterisks become three spaces plus the cancel label.
        Select Case OdzOdds
            Case "      "
                OdzOdds = Space(7)
            Case "000000"
                OdzOdds = Space(7)
            Case "------"
                OdzOdds = Space(3) & "ﾄﾘｹｼ"
            Case "******"
                OdzOdds = Space(3) & "ﾄﾘｹｼ"
            Case Else
                OdzOdds = StrNumber(Left(OdzOdds, 5), 5) & "." & Right(OdzOdds, 1)

        End Select

        Odds = OdzOdds

    End Function
    Public Function Ninki(ByVal No1 As Integer, ByVal No2 As Integer) As String

        Ninki = UmarenNinki(Uods(No1, No2))

    End Function
    Public Function TotalHyosu() As String

        ' The 11-character total follows the pair block at 2030 = 41 + 1989.
        TotalHyosu = Mid(DenText, 2030, 11)

    End Function
    Public Function zUma(ByVal Index As Integer) As String

        ' The z accessors take an entry index from 1 to 153 directly instead of a horse pair.
        zUma = zUma1(Index) & "-" & zUma2(Index)

    End Function
    Public Function zUma1(ByVal Index As Integer) As String

        zUma1 = StrNumber(Num1(Index), 2)

    End Function
    Public Function zUma2(ByVal Index As Integer) As String

        zUma2 = StrNumber(Num2(Index), 2)

    End Function
    Public Function zOdds(ByVal Index As Integer) As String
        Dim OdzOdds As String
        OdzOdds = UmarenOdds(Index)
        Select Case OdzOdds
            Case "      "
                OdzOdds = Space(7)
            Case "000000"
                OdzOdds = Space(7)
            Case "------"
                OdzOdds = Space(3) & "ﾄﾘｹｼ"
            Case "******"
                OdzOdds = Space(3) & "ﾄﾘｹｼ"
            Case Else
                OdzOdds = StrNumber(Left(OdzOdds, 5), 5) & "." & Right(OdzOdds, 1)

        End Select


        zOdds = OdzOdds

    End Function
    Public Function zNinki(ByVal Index As Integer) As String

        ' Val drops leading zeros, so "005" becomes "5".
        zNinki = Val(UmarenNinki(Index))

    End Function
    Public Function Rank(ByVal Index As Integer) As Integer

        ' Only valid after Odds_Ninki; before it, the array is Nothing and indexing it raises an
        ' error.
        Rank = OdzNinki(Index)

    End Function
    Public Function RankUma(ByVal Index As Integer) As Integer

        RankUma = UmaNinki(Index)

    End Function
    Public Function SrtOdds(ByVal Index As Integer) As String

        ' Index runs from 1 to k after Odds_Ninki_Sort; slots past k hold default values.
        SrtOdds = Odz(Index).Odds

    End Function
    Public Function SrtUma1(ByVal Index As Integer) As Integer

        SrtUma1 = Odz(Index).Uma1

    End Function
    Public Function SrtUma2(ByVal Index As Integer) As Integer

        SrtUma2 = Odz(Index).Uma2

    End Function

#End Region

#Region "通年  Private"
    ''' <summary>
    ''' Maps horses 1-18 to an entry number 1-153, with a the smaller and b the larger: 17a − a(a −
    ''' 1)/2 − (18 − a) + (b − a). Pair 1-2 gives 1, 1-18 gives 17, 3-5 gives 51 − 3 − 15 + 2 = 35,
    ''' and 17-18 gives 153. Equal numbers give 0.
    ''' </summary>
    Private Function Uods(ByVal Uma1 As Integer, ByVal Uma2 As Integer) As Integer

        '勝馬投票券　処理
        '通し番号作成関数

        If Uma2 < Uma1 Then

            ' a(a − 1) is a product of consecutive integers and always even, so the division is
            ' exact before the result is stored as Integer.
            Uods = 17 * Uma2 - Uma2 * (Uma2 - 1) / 2 - (18 - Uma2) + Math.Abs(Uma1 - Uma2)

        ElseIf Uma2 > Uma1 Then


            Uods = 17 * Uma1 - Uma1 * (Uma1 - 1) / 2 - (18 - Uma1) + Math.Abs(Uma1 - Uma2)

        Else
            Uods = 0
        End If
        Return Uods
    End Function

#End Region

End Class
