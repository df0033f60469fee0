' Reads fixed-width three-horse combination odds records from text files and exposes their header
' fields and per-combination odds. KS_Open, Jv_Open_AUTO or Jv_Open_Time choose one record into
' DenText and cut its odds block into OdzText. Jv_Open instead loads every line, and Jv_READ then
' selects one by its date, course and race key. Header accessors read DenText and combination
' accessors read OdzText, so an open or read call must come first. Yods turns three horse numbers
' into an entry position using the offsets in UmaFuk3, and Odds_Ninki and Odds_Ninki_Sort build
' ranked tables that Rank, RankUma and the Srt accessors read.
Option Explicit On

Public Class vSanFuk

    ''' <summary>
    ''' Set True once an open call has found and read a file; Odds_Ninki, Odds_Ninki_Sort and
    ''' Jv_READ return at once while it is False.
    ''' </summary>
    Dim OdzFile As Boolean
    ''' <summary>
    ''' True only when the last Jv_READ found a line whose key matched.
    ''' </summary>
    Dim JraFile As Boolean

    Dim chkData As Boolean
    ''' <summary>
    ''' The current record line; every header accessor slices it by fixed character positions.
    ''' </summary>
    Dim DenText As String
    ''' <summary>
    ''' Characters 41 to 12280 of the record: 816 entries of 15 characters, each three 2-digit horse
    ''' numbers, 6-digit odds and 3-digit popularity.
    ''' </summary>
    Dim OdzText As String
    ''' <summary>
    ''' Loop counters i, j and k live at class level and are reused by several methods.
    ''' </summary>
    Dim i As Integer
    Dim j As Integer
    Dim k As Integer
    Dim p As Integer
    ''' <summary>
    ''' Horse count of the current record, taken from Tosu by each open and by Jv_READ; Odds_Ninki
    ''' loops over it.
    ''' </summary>
    Dim t As Integer
    Dim kz As Integer
    Dim UmaSum As Integer
    ''' <summary>
    ''' UmaFuk3(n) counts the entries placed before those whose first horse is n: 0 for 1, 136 for
    ''' 2, 256 for 3.
    ''' </summary>
    Dim UmaFuk3(18) As Integer

    ''' <summary>
    ''' OdzNinki is indexed by horse and gives its rank; UmaNinki is indexed by rank and gives the
    ''' horse. Both are filled by Odds_Ninki.
    ''' </summary>
    Dim OdzNinki() As String
    Dim UmaNinki() As String
    ''' <summary>
    ''' One sorted combination as stored by Odds_Ninki_Sort.
    ''' </summary>
    Private Structure Odz_Srt_Info
        Dim Odds As String
        Dim Uma1 As Integer
        Dim Uma2 As Integer
        Dim Uma3 As Integer
    End Structure
    Dim Odz(816) As Odz_Srt_Info
    Dim Srt As Sort
    ''' <summary>
    ''' Scratch table handed to Sort.Sort_Min; each ranking method redimensions it for its own
    ''' columns.
    ''' </summary>
    Dim SrtOdz(999, 9) As String
    ''' <summary>
    ''' Every nonblank line from Jv_Open, stored from index 1; index 0 is never filled.
    ''' </summary>
    Dim strOdds() As String

    Public Sub KS_Open(ByVal strYomi As String)

        ' The .txt under DenPath is preferred; the .odz under OdzPath is tried only when it is
        ' absent.
        Dim Yomi As String = オープン.DenPath & strYomi & ".txt"

        If IO.File.Exists(Yomi) = False Then
            Yomi = オープン.OdzPath & strYomi & ".odz"
        End If

        OdzFile = False

        If IO.File.Exists(Yomi) Then

            '20170528 UTF8->SJIS
            Dim sr As New System.IO.StreamReader(Yomi, System.Text.Encoding.Default)
            Dim strText As String = sr.ReadToEnd
            sr.Close()

            ' The text is split on CR-LF and the last element becomes the record; a file ending in
            ' a newline leaves that element empty, so the line before it is used instead. A
            ' one-line file keeps its only line.
            Dim strBuff() As String = Split(strText, vbNewLine)
            Dim UpperNo As Integer = strBuff.GetUpperBound(0)
            Me.DenText = strBuff(UpperNo)
            If UpperNo > 0 Then
                If strBuff(UpperNo).Trim = "" Then
                    Me.DenText = strBuff(UpperNo - 1)
                End If
            End If


            ' Skips the 40-character header; 816 entries of 15 characters give the 12240
            ' characters that cover every combination of 18 horses.
            OdzText = Mid(DenText, 41, 12240)

            t = Tosu()

            OdzFile = True

            ReDim UmaFuk3(18)

            ' For first horse k there are (18-k)(17-k)/2 entries whose other two horses are
            ' higher, so each step adds that count: i=2 adds 136 and i=3 adds 120, giving 256. The
            ' product is always even, so the halving stays whole.
            For i = 1 To t

                If i = 1 Then
                    UmaFuk3(1) = 0
                    UmaSum = 0
                Else
                    k = i - 1
                    UmaSum = UmaSum + (18 - k) * (17 - k) / 2
                    UmaFuk3(i) = UmaSum
                End If
            Next i

        End If


    End Sub

    ''' <summary>
    ''' Does the same as KS_Open: same path choice, same last-nonblank-line record and same offsets.
    ''' </summary>
    Public Sub Jv_Open_AUTO(ByVal strYomi As String)

        Dim Yomi As String = オープン.DenPath & strYomi & ".txt"

        If IO.File.Exists(Yomi) = False Then
            Yomi = オープン.OdzPath & strYomi & ".odz"
        End If

        OdzFile = False

        If IO.File.Exists(Yomi) Then

            '20170528 UTF8->SJIS
            Dim sr As New System.IO.StreamReader(Yomi, System.Text.Encoding.Default)
            Dim strText As String = sr.ReadToEnd
            sr.Close()


            Dim strBuff() As String = Split(strText, vbNewLine)
            Dim UpperNo As Integer = strBuff.GetUpperBound(0)
            Me.DenText = strBuff(UpperNo)
            If UpperNo > 0 Then
                If strBuff(UpperNo).Trim = "" Then
                    Me.DenText = strBuff(UpperNo - 1)
                End If
            End If

            OdzText = Mid(DenText, 41, 12240)

            t = Tosu()

            OdzFile = True

            ReDim UmaFuk3(18)

            ' Offsets are filled only for first horses up to t, the record's horse count.
            For i = 1 To t

                If i = 1 Then
                    UmaFuk3(1) = 0
                    UmaSum = 0
                Else
                    k = i - 1
                    UmaSum = UmaSum + (18 - k) * (17 - k) / 2
                    UmaFuk3(i) = UmaSum
                End If
            Next i


        End If

    End Sub

    ''' <summary>
    ''' Manual is compared as a twelve-digit year-month-day-hour-minute string against each line's
    ''' announcement time.
    ''' </summary>
    Public Sub Jv_Open_Time(ByVal strYomi As String, ByVal Manual As String)

        If Manual = "" Then
            Jv_Open_AUTO(strYomi)
            Exit Sub
        End If

        Dim Yomi As String = オープン.DenPath & strYomi & ".txt"

        ' Dir returns an empty string when the file is not found.
        If Dir(Yomi) = "" Then
            Yomi = オープン.OdzPath & strYomi & ".odz"
        End If

        OdzFile = False

        If IO.File.Exists(Yomi) Then

            Dim sr As New System.IO.StreamReader(Yomi, System.Text.Encoding.Default)

            Do While sr.EndOfStream = False

                Me.DenText = sr.ReadLine
                ' GetOddsDate is the year plus MMDDhhmm, a fixed twelve digits, so comparing
                ' strings follows time order. The first record announced after Manual is kept, else
                ' the last one.
                If GetOddsDate() > Manual Then Exit Do

            Loop

            OdzText = Mid(DenText, 41, 12240)

            t = Tosu()

            OdzFile = True
            sr.Close()

            ReDim UmaFuk3(18)

            ' Offsets are filled for first horses 1 to 16 whatever the record's count; among 18
            ' horses the lowest of three is at most 16.
            For i = 1 To 16

                If i = 1 Then
                    UmaFuk3(1) = 0
                    UmaSum = 0
                Else
                    k = i - 1
                    UmaSum = UmaSum + (18 - k) * (17 - k) / 2
                    UmaFuk3(i) = UmaSum
                End If
            Next i


        End If

    End Sub

    ''' <summary>
    ''' Loads lines without choosing a record; Jv_READ picks one afterwards. kz and strOdds are
    ''' cleared first, so a missing file leaves Count at 0 and OdzFile False.
    ''' </summary>
    Public Sub Jv_Open(ByVal Yomi As String)


        kz = 0
        Erase strOdds
        OdzFile = False

        If IO.File.Exists(Yomi) Then

            Dim sr As New System.IO.StreamReader(Yomi, System.Text.Encoding.Default)

            Do While sr.EndOfStream = False
                Dim str = sr.ReadLine
                If str.Trim <> "" Then
                    kz = kz + 1
                    ReDim Preserve strOdds(kz)
                    strOdds(kz) = str
                End If
            Loop

            sr.Close()

            OdzFile = True

            ' All eighteen offsets are written in place without a ReDim; a first horse of 18 never
            ' reaches Yods.
            For i = 1 To 18

                If i = 1 Then
                    UmaFuk3(1) = 0
                    UmaSum = 0
                Else
                    k = i - 1
                    UmaSum = UmaSum + (18 - k) * (17 - k) / 2
                    UmaFuk3(i) = UmaSum
                End If
            Next i


        End If




    End Sub

    ''' <summary>
    ''' Yomi must have the DateBabaRace form: four-digit year, two-digit month and day, two-digit
    ''' course code and two-digit race number, twelve characters.
    ''' </summary>
    Public Sub Jv_READ(ByVal Yomi As String)

        If OdzFile = False Then
            Exit Sub
        End If

        JraFile = False

        For i = 1 To kz

            DenText = strOdds(i)
            ' When no line matches, DenText is left at the last line scanned while t and OdzText
            ' keep their earlier values, so header accessors then read that last line.
            If DateBabaRace() = Yomi Then
                t = Tosu()
                JraFile = True
                OdzText = Mid(DenText, 41, 12240)
                Exit For
            End If

        Next i


    End Sub

    Public Sub Jv_Close()

        Erase strOdds


    End Sub


    ''' <summary>
    ''' Number of nonblank lines loaded by Jv_Open.
    ''' </summary>
    Public Function Count() As Integer

        Count = kz

    End Function

    ''' <summary>
    ''' Builds the twelve-character key that Jv_READ matches against.
    ''' </summary>
    Public Function DateBabaRace() As String

        DateBabaRace = Year() & Month() & Day() & BabaNo() & RaceNo()

    End Function


    Function FileExists() As Boolean

        FileExists = OdzFile

    End Function
    Public Function JraDataFile() As Boolean

        JraDataFile = JraFile

    End Function


    ''' <summary>
    ''' Ranks every horse by the sum of odds over all combinations that contain both Axis and that
    ''' horse. Each pair i, j is visited in both orders, so every combination is added twice.
    ''' </summary>
    Public Sub Odds_Ninki(ByVal Axis As Integer)

        If OdzFile = False Then
            Exit Sub
        End If

        Dim TotalOdds As Double
        Dim OdzOdds As Double


        Erase SrtOdz
        ReDim SrtOdz(t, 2)
        Srt = New Sort

        For i = 1 To t
            For j = 1 To t
                If i <> j And Axis <> i And Axis <> j Then
                    ' Blank odds are skipped; a marker or other value whose Val is 0 counts as
                    ' 99999.9.
                    If Trim(Odds(Axis, i, j)) <> "" Then
                        Dim cnv = Val(Odds(Axis, i, j))
                        If cnv = 0 Then
                            OdzOdds = 99999.9
                        Else
                            OdzOdds = Val(Odds(Axis, i, j))
                        End If
                        TotalOdds = TotalOdds + OdzOdds
                    End If
                End If
            Next j
            ' The Axis row itself sums nothing and is stored with a total of 0.
            SrtOdz(i, 1) = TotalOdds
            SrtOdz(i, 2) = i
            TotalOdds = 0
        Next i

        ' After Sort_Min reorders the rows, row i holds the horse placed i-th.
        Srt.Sort_Min(SrtOdz, t, 1, 2)

        ReDim OdzNinki(t), UmaNinki(t)

        ' Example: if row 1 holds horse 5, OdzNinki(5) is 1 and UmaNinki(1) is 5.
        For i = 1 To t
            OdzNinki(SrtOdz(i, 2)) = i
            UmaNinki(i) = SrtOdz(i, 2)
        Next i

        Srt = Nothing

    End Sub

    ''' <summary>
    ''' Lists all combinations whose odds parse as non-zero into Odz in the order Sort_Min gives.
    ''' </summary>
    Public Sub Odds_Ninki_Sort()

        If OdzFile = False Then

            Exit Sub

        End If

        ReDim Odz(816)
        Erase SrtOdz
        ReDim SrtOdz(816, 4)

        Srt = New Sort

        k = 0
        For i = 1 To 816
            ' Entries that are blank, zero or show a marker have Val 0 and are left out, so k
            ' counts only priced combinations.
            If Val(zOdds(i)) <> 0 Then
                k = k + 1
                Dim cnv = Val(zOdds(i))
                If cnv = 0 Then
                    SrtOdz(k, 1) = "99999.9"
                Else
                    ' Zero-padding keeps the text width fixed, so 12.3 becomes 000012.3 and 123.4
                    ' becomes 000123.4.
                    SrtOdz(k, 1) = Format(Val(zOdds(i)), "000000.0")
                End If
                SrtOdz(k, 2) = zUma1(i)
                SrtOdz(k, 3) = zUma2(i)
                SrtOdz(k, 4) = zUma3(i)
            End If
        Next i

        Srt.Sort_Min(SrtOdz, k, 1, 4)

        ' Odz was reset by the ReDim, so entries past k keep empty default values.
        For i = 1 To k
            Odz(i).Odds = SrtOdz(i, 1)
            Odz(i).Uma1 = SrtOdz(i, 2)
            Odz(i).Uma2 = SrtOdz(i, 3)
            Odz(i).Uma3 = SrtOdz(i, 4)
        Next i

        Srt = Nothing

    End Sub
    ''' <summary>
    ''' Course code and race number are written in hex: course 10 gives A and race 11 gives b.
    ''' </summary>
    Function PatFile() As String

        PatFile = "Yo-" & Hex(BabaNo()) & Format(Nichi(), "0") & LCase(Hex(Race())) & ".jra"

    End Function
    ''' <summary>
    ''' The race date is rebuilt as yyyy/MM/dd and parsed by Weekday; the result is the abbreviated
    ''' weekday name in parentheses.
    ''' </summary>
    Public Function Week() As String

        Week = Year() & "/" & Month() & "/" & Day()
        Week = "(" & WeekdayName(Weekday(Week), True, FirstDayOfWeek.Sunday) & ")"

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

        GetOdds = Right(HappyoTime(), 4)

    End Function
    Public Function GetOddsDate() As String

        GetOddsDate = Year() & HappyoTime()

    End Function
    ''' <summary>
    ''' A month of 00 in the announcement time makes the race date the result; otherwise it is
    ''' year/MM/dd hh:mm.
    ''' </summary>
    Public Function GetOddsDatejv() As String

        If Left(HappyoTime(), 2) = "00" Then
            GetOddsDatejv = JvDate()
        Else
            GetOddsDatejv = Year() & "/" & OddsDate() & " " & OddsTime()
        End If

    End Function
    Public Function Spec() As String

        Spec = Mid(DenText, 1, 2)

    End Function
    Public Function DataKubun() As String

        DataKubun = Mid(DenText, 3, 1)

    End Function

    ''' <summary>
    ''' True for kubun 2, 4, 5 and 9; every other value gives False.
    ''' </summary>
    Public Function OddsLast() As Boolean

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

        OddsLast = chkData

    End Function

    ''' <summary>
    ''' Kubun 1 gives the announcement time as hh:mm; the other known kubun give fixed labels, and
    ''' unknown ones an empty string.
    ''' </summary>
    Public Function Kakutei() As String

        Select Case DataKubun()
            Case "1"
                Kakutei = OddsTime()
            Case "2"
                Kakutei = "前日売最終"
            Case "3"
                Kakutei = "最終"
            Case "4"
                Kakutei = "確定"
            Case "5"
                Kakutei = "確定(月曜)"
            Case "9"
                Kakutei = "レース中止"
            Case "0"
                Kakutei = "レコード削除"
            Case Else
                Kakutei = ""
        End Select

    End Function
    ''' <summary>
    ''' Creation date at characters 4 to 11, separate from the race date at 12 to 19.
    ''' </summary>
    Public Function MakeDate() As String

        MakeDate = Mid(DenText, 4, 4) & "/" & Mid(DenText, 8, 2) & "/" & Mid(DenText, 10, 2)

    End Function
    Public Function MakeDate8() As String

        MakeDate8 = Mid(DenText, 4, 8)

    End Function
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

        ' 競馬場コード
        JyoCD = Mid(DenText, 20, 2)

    End Function

    Public Function Baba() As String
        Baba = Conv_Baba(JyoCD)
    End Function

    Public Function BabaNo() As String

        BabaNo = JyoCD()

    End Function
    Public Function Kaiji() As String

        ' 回次
        Kaiji = Mid(DenText, 22, 2)

    End Function

    Public Function Nichi() As String

        ' 日次
        Nichi = Mid(DenText, 24, 2)

    End Function

    Public Function RaceNo() As String

        ' レース番号
        RaceNo = Mid(DenText, 26, 2)

    End Function

    Public Function Race() As Integer

        ' レース番号
        Race = RaceNo()

    End Function

    ''' <summary>
    ''' Month, day, hour and minute of the announcement as eight digits at characters 28 to 35.
    ''' </summary>
    Public Function HappyoTime() As String


        ' 発表月日時分
        HappyoTime = Mid(DenText, 28, 8)

    End Function

    Public Function OddsDate() As String

        OddsDate = Mid(HappyoTime, 1, 2) & "/" & Mid(HappyoTime, 3, 2)

    End Function

    Public Function OddsTime() As String

        OddsTime = Mid(HappyoTime, 5, 2) & ":" & Mid(HappyoTime, 7, 2)

    End Function
    ''' <summary>
    ''' Returns the registered count as text; callers storing it in an Integer rely on the implicit
    ''' conversion.
    ''' </summary>
    Public Function Tosu() As String

        Tosu = TorokuTosu()

    End Function
    Public Function TorokuTosu() As String

        ' 登録頭数
        TorokuTosu = Mid(DenText, 36, 2)

    End Function
    Public Function SyussoTosu() As String

        ' 出走頭数
        SyussoTosu = Mid(DenText, 38, 2)

    End Function
    ''' <summary>
    ''' Sale state flag at character 40, just before the odds block.
    ''' </summary>
    Public Function UmarenFlag() As String

        Select Case Mid(DenText, 40, 1)
            Case "0"
                UmarenFlag = "発売なし"
            Case "1"
                UmarenFlag = "発売前取消"
            Case "3"
                UmarenFlag = "発売後取消"
            Case "7"
                UmarenFlag = "発売あり"
            Case Else
                UmarenFlag = ""
        End Select

    End Function

    ''' <summary>
    ''' Entry n starts at (n-1)*15+1 in OdzText; for n=2 Num1 is characters 16-17, Num2 18-19, Num3
    ''' 20-21, odds 22-27 and popularity 28-30.
    ''' </summary>
    Public Function Num1(ByVal Index As Integer) As String

        Num1 = Mid(OdzText, Index * 15 - 14, 2)

    End Function

    Public Function Num2(ByVal Index As Integer) As String

        Num2 = Mid(OdzText, Index * 15 - 12, 2)

    End Function

    Public Function Num3(ByVal Index As Integer) As String

        Num3 = Mid(OdzText, Index * 15 - 10, 2)

    End Function
    Public Function UmarenOdds(ByVal Index As Integer) As String

        UmarenOdds = Mid(OdzText, Index * 15 - 8, 6)

    End Function

    Public Function UmarenNinki(ByVal Index As Integer) As String

        UmarenNinki = Mid(OdzText, Index * 15 - 2, 3)

    End Function
    ''' <summary>
    ''' Finds the entry with Yods, then reads its first horse number.
    ''' </summary>
    Public Function Uma1(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As String

        Uma1 = StrNumber(Num1(Yods(No1, No2, No3)), 2)

    End Function
    Public Function Uma2(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As String

        Uma2 = StrNumber(Num2(Yods(No1, No2, No3)), 2)

    End Function
    Public Function Uma3(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As String

        Uma3 = StrNumber(Num3(Yods(No1, No2, No3)), 2)

    End Function
    Public Function Uma(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As String

        Uma = Uma1(No1, No2, No3) & "-" & Uma2(No1, No2, No3) & "-" & Uma3(No1, No2, No3)

    End Function

    ''' <summary>
    ''' Raw 001234 becomes StrNumber of 00123, a dot and 4, that is 123.4; blanks or zeros become
    ''' seven spaces, the width of a formatted value, and dashes or stars a marker.
    ''' </summary>
    Public Function Odds(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As String

        Odds = UmarenOdds(Yods(No1, No2, No3))
        Select Case Odds
            Case "      "
                Odds = Space(7)
            Case "000000"
                Odds = Space(7)
            Case "------"
                Odds = Space(3) & "ﾄﾘｹｼ"
            Case "******"
                Odds = Space(3) & "ﾄﾘｹｼ"
            Case Else
                Odds = StrNumber(Left(Odds, 5), 5) & "." & Right(Odds, 1)
        End Select

    End Function

    Public Function Ninki(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As String

        Ninki = UmarenNinki(Yods(No1, No2, No3))

    End Function

    ''' <summary>
    ''' Eleven characters that start right after the odds block.
    ''' </summary>
    Public Function TotalHyosu() As String

        TotalHyosu = Mid(DenText, 12281, 11)

    End Function
    ''' <summary>
    ''' Uses a raw entry index, not horse numbers, and shows only the first two horses.
    ''' </summary>
    Public Function zUma(ByVal Index As Integer) As String

        zUma = zUma1(Index) & "-" & zUma2(Index)

    End Function
    Public Function zUma1(ByVal Index As Integer) As String

        zUma1 = StrNumber(Num1(Index), 2)

    End Function

    Public Function zUma2(ByVal Index As Integer) As String

        zUma2 = StrNumber(Num2(Index), 2)

    End Function

    Public Function zUma3(ByVal Index As Integer) As String

        zUma3 = StrNumber(Num3(Index), 2)

    End Function
    ''' <summary>
    ''' Same formatting as Odds, but the entry index is given directly.
    ''' </summary>
    Public Function zOdds(ByVal Index As Integer) As String

        zOdds = UmarenOdds(Index)
        Select Case zOdds
            Case "      "
                zOdds = Space(7)
            Case "000000"
                zOdds = Space(7)
            Case "------"
                zOdds = Space(3) & "ﾄﾘｹｼ"
            Case "******"
                zOdds = Space(3) & "ﾄﾘｹｼ"
            Case Else
                zOdds = StrNumber(Left(zOdds, 5), 5) & "." & Right(zOdds, 1)
        End Select

    End Function

    ''' <summary>
    ''' Val drops leading zeros, so 005 gives 5.
    ''' </summary>
    Public Function zNinki(ByVal Index As Integer) As String

        zNinki = Val(UmarenNinki(Index))

    End Function
    ''' <summary>
    ''' Valid only after Odds_Ninki has filled OdzNinki.
    ''' </summary>
    Function Rank(ByVal Index As Integer) As Integer

        Rank = OdzNinki(Index)

    End Function
    Function RankUma(ByVal Index As Integer) As Integer

        RankUma = UmaNinki(Index)

    End Function
    ''' <summary>
    ''' Valid only after Odds_Ninki_Sort; index 1 is the first row Sort_Min produced.
    ''' </summary>
    Function SrtOdds(ByVal Index As Integer) As String

        SrtOdds = Odz(Index).Odds

    End Function

    Function SrtUma1(ByVal Index As Integer) As Integer

        SrtUma1 = Odz(Index).Uma1

    End Function

    Function SrtUma2(ByVal Index As Integer) As Integer

        SrtUma2 = Odz(Index).Uma2

    End Function

    Function SrtUma3(ByVal Index As Integer) As Integer

        SrtUma3 = Odz(Index).Uma3


    End Function

    ''' <summary>
    ''' Gives the 1-based entry position of a three-horse combination. With d1 and d2 the gaps from
    ''' the first horse to the other two and B = 18 - first, the smaller gap chooses the sub-block,
    ''' so the order of the last two horses makes no difference.
    ''' </summary>
    Private Function Yods(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As Integer

        Dim No As Integer
        Dim S As String
        Dim B As Integer
        Dim Yd As Integer
        Dim Yd1 As Integer
        Dim Yd2 As Integer


        S = RenStr3(No1, No2, No3)
        ' S is read as three 2-digit horse numbers; any other length gives 0.
        If Len(S) <> 6 Then
            Yods = 0
            Exit Function
        End If
        No = Left(S, 2)
        Yd1 = Mid(S, 3, 2) - No
        Yd2 = Right(S, 2) - No
        B = 18 - No
        If Yd2 < Yd1 Then
            ' Example 1-3-4: B=17, d1=2, d2=3, so 16*2 - 1 - 15 + 1 = 17, right after the sixteen
            ' 1-2-x entries. Equal gaps leave Yd at 0.
            Yd = (B - 1) * Yd2 - Yd2 * (Yd2 - 1) / 2 - (B - Yd2) + Math.Abs(Yd1 - Yd2)
        ElseIf Yd2 > Yd1 Then
            Yd = (B - 1) * Yd1 - Yd1 * (Yd1 - 1) / 2 - (B - Yd1) + Math.Abs(Yd1 - Yd2)
        End If

        ' Example 2-3-4: Yd = 15 - 0 - 15 + 1 = 1, plus UmaFuk3(2) = 136 gives entry 137.
        If No = 1 Then
            Yods = Yd
        Else
            Yods = UmaFuk3(No) + Yd
        End If

    End Function


End Class
