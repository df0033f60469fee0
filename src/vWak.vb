' Parses fixed-width odds records, one record per text line, and returns each field as a formatted
' string. Each record has a header, then per-horse Tan blocks, per-horse FukL/FukH blocks and 36
' bracket-pair blocks. A record is loaded in one of two ways: Jv_Open_AUTO or Jv_Open_Time read
' the last line of a race file, or Jv_Open keeps every line and Jv_READ then picks one. Every load
' cuts DenText into TanText, FukText and WakText and sets the horse count t, which the field
' readers, Wakjun and both sorts rely on. Odds_Ninki and Odds_Ninki_Sort must run after a load and
' before WakNinki or the Srt accessors, which only read the tables those two fill.
Option Explicit On
Imports System.Text
Imports System.IO
Public Class vWak

    ''' <summary>
    ''' True once a file has been read. Jv_READ, Odds, Odds_Ninki, Odds_Ninki_Sort and UmaOdds check
    ''' it before using the record.
    ''' </summary>
    Private OdzFile As Boolean
    ''' <summary>
    ''' Result holder shared by UmaOdds and OddsLast; each call overwrites it.
    ''' </summary>
    Private chkData As Boolean
    ''' <summary>
    ''' The current record line. Every field reader slices it by 1-based character position.
    ''' </summary>
    Private DenText As String
    ''' <summary>
    ''' TanText holds 28 blocks of 8 characters, FukText 28 blocks of 12 and WakText 36 blocks of 9.
    ''' These match the lengths 224, 336 and 324 cut by every load.
    ''' </summary>
    Private TanText As String
    Private FukText As String
    Private WakText As String

    ''' <summary>
    ''' Class-level loop counters used by Odds_Ninki and Odds_Ninki_Sort, so nothing called inside
    ''' those loops may loop on them.
    ''' </summary>
    Private i As Integer
    Private j As Integer
    Private k As Integer
    Private p As Integer
    ''' <summary>
    ''' Horse count taken from TorokuTosu on every load. It bounds the per-horse sort and decides
    ''' how Wakjun assigns brackets.
    ''' </summary>
    Private t As Integer
    ''' <summary>
    ''' Number of lines Jv_Open kept, and so the highest index Jv_READ accepts.
    ''' </summary>
    Private kz As Integer

    ''' <summary>
    ''' Per-horse tables filled by Odds_Ninki_Sort, each ordered on a different odds column and
    ''' indexed 1 to t.
    ''' </summary>
    Private TanOdz() As Odz_Srt_Info
    Private FkLodz() As Odz_Srt_Info
    Private FkHodz() As Odz_Srt_Info
    Private WakOdz(36) As Odz_Srt_Info

    ''' <summary>
    ''' WakNinkiSort(w) holds the rank Odds_Ninki gave bracket w; slot 0 is unused.
    ''' </summary>
    Private WakNinkiSort(8) As Integer
    Private Srt As Sort
    ''' <summary>
    ''' Scratch table passed to Sort.Sort_Min. Both sort routines erase and resize it, and they use
    ''' rows and columns from 1.
    ''' </summary>
    Private SrtOdz(999, 9) As String

    ''' <summary>
    ''' Lines kept by Jv_Open at indexes 1 to kz; slot 0 stays Nothing.
    ''' </summary>
    Private strOdds() As String

    ''' <summary>
    ''' Tries the .txt under DenPath first, then the .odz under OdzPath. OdzFile is cleared before
    ''' the check, so a missing file marks the object unloaded but leaves the earlier DenText and t
    ''' in place.
    ''' </summary>
    Public Sub Jv_Open_AUTO(ByVal strYomi As String)
        Dim Path As String
        Path = オープン.DenPath & strYomi & ".txt"
        If File.Exists(Path) = False Then Path = オープン.OdzPath & strYomi & ".odz"
        OdzFile = False
        If File.Exists(Path) = True Then
            Dim line As Integer
            Dim sr As New StreamReader(Path, Encoding.Default)
            Dim DenLine() As String
            Dim Text As String
            Text = sr.ReadToEnd()
            sr.Close()
            ' When the file ends with CRLF, Split leaves an empty last element, and the line
            ' before it is used instead. For "A<CRLF>B<CRLF>" the record is B.
            DenLine = Split(Text, vbCrLf)
            line = DenLine.GetUpperBound(0)
            DenText = DenLine(line)
            If line > 0 Then
                If DenLine(line).Trim = "" Then DenText = DenLine(line - 1)
            End If
            ' The header fills positions 1 to 43, and 44+224=268 and 268+336=604, so the three
            ' blocks sit back to back.
            TanText = Mid(DenText, 44, 224)
            FukText = Mid(DenText, 268, 336)
            WakText = Mid(DenText, 604, 324)
            ' Must follow the cut because Tosu reads positions 36-37 of DenText; CInt throws if
            ' those two characters are not numeric.
            t = CInt(Tosu)
            OdzFile = True
        End If
    End Sub

    ''' <summary>
    ''' An empty Manual hands off to Jv_Open_AUTO. Any other value runs the same read, last-line
    ''' choice and cut here.
    ''' </summary>
    Public Sub Jv_Open_Time(ByVal strYomi As String, ByVal Manual As String)
        If Manual = "" Then
            Jv_Open_AUTO(strYomi)
            Exit Sub
        End If
        Dim Path As String
        Path = オープン.DenPath & strYomi & ".txt"
        If File.Exists(Path) = False Then Path = オープン.OdzPath & strYomi & ".odz"
        OdzFile = False
        If File.Exists(Path) = True Then
            Dim line As Integer
            Dim sr As New StreamReader(Path, Encoding.Default)
            Dim DenLine() As String
            Dim Text As String
            Text = sr.ReadToEnd()
            sr.Close()
            DenLine = Split(Text, vbCrLf)
            line = DenLine.GetUpperBound(0)
            DenText = DenLine(line)
            If line > 0 Then
                If DenLine(line).Trim = "" Then DenText = DenLine(line - 1)
            End If

            TanText = Mid(DenText, 44, 224)
            FukText = Mid(DenText, 268, 336)
            WakText = Mid(DenText, 604, 324)
            t = CInt(Tosu)
            OdzFile = True
        End If
    End Sub


    ''' <summary>
    ''' Keeps every non-blank line of the given path without parsing any of them; Jv_READ parses one
    ''' on demand. kz and strOdds are reset first, so a missing file leaves Jv_Count at 0.
    ''' </summary>
    Public Sub Jv_Open(ByVal Yomi As String)
        kz = 0
        strOdds = Nothing
        OdzFile = False
        If File.Exists(Yomi) Then
            Dim sr As New StreamReader(Yomi, Encoding.Default)
            Do While sr.EndOfStream = False
                Dim s_line As String = sr.ReadLine()
                If s_line.Trim = "" Then Continue Do
                kz += 1
                ' Grows the array by one slot per line, keeping the last index equal to the count.
                ReDim Preserve strOdds(kz)
                strOdds(kz) = s_line
            Loop
            sr.Close()
            OdzFile = True
        End If
    End Sub

    Public Sub Jv_READ(ByVal Index As Integer)
        If OdzFile = False Then Exit Sub
        ' Index must lie in 1 to kz, because slot 0 is Nothing.
        DenText = strOdds(Index)
        ' Same cut as in Jv_Open_AUTO, Jv_Open_Time and Excel_ListView, so keep the offsets in
        ' step.
        TanText = Mid(DenText, 44, 224)
        FukText = Mid(DenText, 268, 336)
        WakText = Mid(DenText, 604, 324)
        t = CInt(Tosu)
    End Sub

    ''' <summary>
    ''' Drops the kept lines and marks the object unloaded. kz is not reset, so Jv_Count still
    ''' returns the earlier count.
    ''' </summary>
    Public Sub Jv_Close()
        strOdds = Nothing
        OdzFile = False
    End Sub

    Public Function Jv_Count() As Integer
        Return kz
    End Function

    ''' <summary>
    ''' Year 2005, month 03, day 12, course 05 and race 11 give "200503120511".
    ''' </summary>
    Public Function DateBabaRace() As String
        DateBabaRace = Year() & Month() & Day() & BabaNo() & RaceNo()
    End Function

    ''' <summary>
    ''' Parses every non-blank line in turn and adds one checked row per record to
    ''' frmMain.ListView2, after clearing it. Afterwards DenText, the three cuts and t hold the
    ''' file's last record.
    ''' </summary>
    Public Sub Excel_ListView(ByVal Yomi As String)
        If File.Exists(Yomi) Then
            Dim Total As Integer
            Dim MyLine As Integer
            Dim Index As Integer
            Dim sr As New StreamReader(Yomi, Encoding.Default)
            MyLine = 0
            Index = 1
            Total = 0
            With frmMain.ListView2
                .Items.Clear()
                Do While sr.EndOfStream = False
                    DenText = sr.ReadLine()
                    If DenText.Trim <> "" Then
                        TanText = Mid(DenText, 44, 224)
                        FukText = Mid(DenText, 268, 336)
                        WakText = Mid(DenText, 604, 324)
                        t = CInt(Tosu)
                        Total += t
                        .Items.Add(Baba)
                        ' MyLine is the index of the row just added, so its sub-items attach to
                        ' that row; the two empty sub-items leave those columns blank.
                        .Items(MyLine).SubItems.Add(RaceNo)
                        .Items(MyLine).SubItems.Add("")
                        .Items(MyLine).SubItems.Add(Kaiji() & "回" & Nichi() & "日")
                        .Items(MyLine).SubItems.Add(Tosu)
                        .Items(MyLine).SubItems.Add("")
                        .Items(MyLine).SubItems.Add(OddsTime)
                        .Items(MyLine).SubItems.Add(Date8)
                        .Items(MyLine).Checked = True
                        MyLine += 1
                        Index += t
                    End If
                Loop
            End With
            sr.Close()
        End If
    End Sub

#Region "  "

    ''' <summary>
    ''' Ranks brackets 1 to 8 by the sum of their pair odds against the other seven brackets,
    ''' skipping same-bracket pairs. Blank, zero or scratched odds count as 999.9 because Val
    ''' returns 0 for them. For example, a bracket with 5.0 against every other bracket sums to 35.
    ''' </summary>
    Public Sub Odds_Ninki()
        Dim fVar As Double
        Dim fJyuni As Double
        If OdzFile = False Then Exit Sub
        Erase SrtOdz
        ' Row = bracket; column 1 holds the odds sum and column 2 the bracket number.
        ReDim SrtOdz(8, 2)
        Srt = New Sort()
        For i = 1 To 8
            For j = 1 To 8
                If i <> j Then
                    If Val(Odds(i, j)) = 0 Then
                        fVar = 999.9
                    Else
                        fVar = Val(Odds(i, j))
                    End If
                    fJyuni = fJyuni + fVar
                End If
            Next
            SrtOdz(i, 1) = CStr(fJyuni)
            SrtOdz(i, 2) = CStr(i)
            ' Reset for the next bracket. The first bracket starts from 0 because a local Double
            ' defaults to zero.
            fJyuni = 0
        Next
        ' Sort_Min reorders rows 1 to 8 on column 1 across 2 columns. Each row's position
        ' afterwards is used as that bracket's rank.
        Srt.Sort_Min(SrtOdz, 8, 1, 2)
        For i = 1 To 8
            ' Inverts the sorted order: if bracket 3 ends up in row 1, then WakNinkiSort(3) = 1.
            WakNinkiSort(CInt(SrtOdz(i, 2))) = i
        Next
        Srt = Nothing
    End Sub


    ''' <summary>
    ''' Builds three orderings of horses 1 to t: by Tan into TanOdz, by FukL into FkLodz and by FukH
    ''' into FkHodz. Missing or scratched odds become 9999, above the 999.9 that a four-digit field
    ''' can show.
    ''' </summary>
    Public Sub Odds_Ninki_Sort()
        If OdzFile = False Then Exit Sub
        Erase SrtOdz
        ReDim SrtOdz(t, 5)
        For i = 1 To t
            If Val(Tan(i)) = 0 Then
                SrtOdz(i, 1) = "9999"
            Else
                SrtOdz(i, 1) = Val(Tan(i))
            End If
            If Val(FukL(i)) = 0 Then
                SrtOdz(i, 2) = "9999"
            Else
                SrtOdz(i, 2) = Val(FukL(i))
            End If
            If Val(FukH(i)) = 0 Then
                SrtOdz(i, 3) = "9999"
            Else
                SrtOdz(i, 3) = Val(FukH(i))
            End If
            ' Horse number and bracket are read back from the same row as the odds, so they must
            ' move with it through each sort.
            SrtOdz(i, 4) = i
            SrtOdz(i, 5) = Wakjun(i)
        Next
        ReDim TanOdz(t)
        ReDim FkLodz(t)
        ReDim FkHodz(t)
        For i = 1 To 3
            Srt = New Sort()
            ' Each pass sorts the table as the previous pass left it, keyed on column i.
            Srt.Sort_Min(SrtOdz, t, i, 5)
            For j = 1 To t
                Select Case i
                    Case 1
                        TanOdz(j).Odds = SrtOdz(j, 1)
                        TanOdz(j).Uma1 = SrtOdz(j, 4)
                        TanOdz(j).Wak1 = SrtOdz(j, 5)
                    Case 2
                        FkLodz(j).Odds = SrtOdz(j, 2)
                        FkLodz(j).Uma1 = SrtOdz(j, 4)
                        FkLodz(j).Wak1 = SrtOdz(j, 5)
                    Case 3
                        FkHodz(j).Odds = SrtOdz(j, 3)
                        FkHodz(j).Uma1 = SrtOdz(j, 4)
                        FkHodz(j).Wak1 = SrtOdz(j, 5)
                End Select

            Next
            Srt = Nothing
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Hex turns BabaNo "10" into "A", and LCase(Hex(11)) gives "b" for race 11, so the course
    ''' letter is upper case and the race letter lower case.
    ''' </summary>
    Public Function PatFile() As String
        PatFile = "Zo-" & Hex(BabaNo) & Format(Nichi, "0") & LCase(Hex(Race())) & ".jra"
    End Function

    Public Function FileExists() As Boolean
        FileExists = OdzFile
    End Function

#Region " TEXT NO make "

    ''' <summary>
    ''' One sorted entry. Odds_Ninki_Sort fills Odds, Uma1 and Wak1; Uma2 and Wak2 are read only
    ''' through WakOdz.
    ''' </summary>
    Private Structure Odz_Srt_Info
        Public Odds As String
        Public Uma1 As Integer
        Public Uma2 As Integer
        Public Wak1 As Integer
        Public Wak2 As Integer
    End Structure

    ''' <summary>
    ''' Returns the abbreviated weekday name of JvDate in the current culture. If JvDate does not
    ''' parse, the name comes from the default date that TryParse leaves.
    ''' </summary>
    Public Function Week() As String
        Dim dDate As Date
        If Date.TryParse(JvDate(), dDate) Then dDate = CDate(JvDate())
        Week = dDate.ToString("ddd")
    End Function

    Public Function JvDate() As String
        JvDate = Year() & "/" & Month() & "/" & Day()
    End Function

    Public Function DateJP() As String
        ' Year "2005", month "03" and day "12" give "05年03月12日".
        DateJP = Microsoft.VisualBasic.Right(Year(), 2) & "年" & Month() & "月" & Day() & "日"
    End Function

    Public Function Date8() As String
        Date8 = Year() & Month() & Day()
    End Function

    Public Function LuckeyNumber() As String
        LuckeyNumber = ""
    End Function

    Public Function GetOdds() As String
        ' HappyoTime is MMDDhhmm, so "03121530" gives "1530".
        GetOdds = Right(HappyoTime, 4)
    End Function

    Public Function GetOddsDate() As String
        GetOddsDate = Year() & HappyoTime()
    End Function

    Public Function GetOddsDatejv() As String
        ' When HappyoTime starts with "00", the race date from JvDate is returned. Otherwise the
        ' result is like "2005/03/12 15:30".
        If Left(HappyoTime, 2) = "00" Then
            GetOddsDatejv = JvDate()
        Else
            GetOddsDatejv = Year() & "/" & OddsDate() & " " & OddsTime()
        End If
    End Function


    ''' <summary>
    ''' For records before 2005 (the Year string is converted to a number here), returns False for 8
    ''' or fewer horses, or for 9 horses with horse 8 or 9 showing ﾄﾘｹｼ. With no file loaded,
    ''' chkData is not set here, so the previous UmaOdds or OddsLast result comes back.
    ''' </summary>
    Public Function UmaOdds() As Boolean
        If OdzFile = True Then
            chkData = True
            If (Year() < 2005) Then
                If (t <= 8) Or _
                    (t = 9 And Trim(Tan(8)) = "ﾄﾘｹｼ") Or _
                    (t = 9 And Trim(Tan(9)) = "ﾄﾘｹｼ") Then chkData = False
            End If
        End If
        Return chkData
    End Function

    ''' <summary>
    ''' Returns False for 2 or fewer registered horses, or when SyussoTosu is not "00" and converts
    ''' to 2 or less.
    ''' </summary>
    Public Function UmaTan() As Boolean
        UmaTan = True
        If (t <= 2) Or _
           (SyussoTosu() <> "00" And SyussoTosu() <= 2) Then UmaTan = False
    End Function


    ''' <summary>
    ''' Same test as UmaTan with a limit of 3.
    ''' </summary>
    Public Function SanFuk() As Boolean
        SanFuk = True
        If (t <= 3) Or _
           (SyussoTosu() <> "00" And SyussoTosu() <= 3) Then SanFuk = False
    End Function


    ''' <summary>
    ''' Same test and limit as SanFuk.
    ''' </summary>
    Public Function SanTan() As Boolean
        SanTan = True
        If (t <= 3) Or _
           (SyussoTosu() <> "00" And SyussoTosu() <= 3) Then SanTan = False
    End Function

    Public Function Spec() As String
        Spec = Mid(DenText, 1, 2)
    End Function

    Public Function DataKubun() As String
        DataKubun = Mid(DenText, 3, 1)
    End Function

    ''' <summary>
    ''' True for data kinds 2, 4, 5 and 9; False for 1, 3, 0 and any other code.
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
        Return chkData
    End Function

    ''' <summary>
    ''' Uses the same data-kind codes as OddsLast. Kind 1 shows the announce time, such as 15:30,
    ''' instead of a label.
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
    ''' Positions 4 to 11 as yyyyMMdd, so "20050312" becomes "2005/03/12".
    ''' </summary>
    Public Function MakeDate() As String
        MakeDate = Mid(DenText, 4, 4) & "/" & Mid(DenText, 8, 2) & "/" & Mid(DenText, 10, 2)
    End Function

    Public Function MakeDate8() As String
        MakeDate8 = Mid(DenText, 4, 8)
    End Function

    ''' <summary>
    ''' The race year, at positions 12-15; it is separate from the date at 4-11 that MakeDate reads.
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
        Baba = Jv変換.Conv_Baba(JyoCD)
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

    ''' <summary>
    ''' CInt throws if RaceNo is not numeric.
    ''' </summary>
    Public Function Race() As Integer
        Race = CInt(RaceNo())
    End Function

    Public Function HappyoTime() As String
        HappyoTime = Mid(DenText, 28, 8)
    End Function

    ''' <summary>
    ''' HappyoTime "03121530" gives "03/12" here and "15:30" from OddsTime.
    ''' </summary>
    Public Function OddsDate() As String
        OddsDate = Mid(HappyoTime(), 1, 2) & "/" & Mid(HappyoTime(), 3, 2)
    End Function

    Public Function OddsTime() As String
        OddsTime = Mid(HappyoTime(), 5, 2) & ":" & Mid(HappyoTime(), 7, 2)
    End Function

    ''' <summary>
    ''' Registered count, not the starter count in SyussoTosu; t is taken from here.
    ''' </summary>
    Public Function Tosu() As String
        Tosu = TorokuTosu()
    End Function

    Public Function TorokuTosu() As String
        TorokuTosu = Mid(DenText, 36, 2)
    End Function

    Public Function SyussoTosu() As String
        SyussoTosu = Mid(DenText, 38, 2)
    End Function

    ''' <summary>
    ''' Position 40 holds the flag; 41 and 42 hold the same code set for FukusyoFlag and
    ''' WakurenFlag. Codes other than 0, 1, 3 and 7 give "".
    ''' </summary>
    Public Function TansyoFlag() As String
        Select Case Mid(DenText, 40, 1)
            Case "0"
                TansyoFlag = "発売なし"
            Case "1"
                TansyoFlag = "発売前取消"
            Case "3"
                TansyoFlag = "発売後取消"
            Case "7"
                TansyoFlag = "発売あり"
            Case Else
                TansyoFlag = ""
        End Select
    End Function

    Public Function FukusyoFlag() As String
        Select Case Mid(DenText, 41, 1)
            Case "0"
                FukusyoFlag = "発売なし"
            Case "1"
                FukusyoFlag = "発売前取消"
            Case "3"
                FukusyoFlag = "発売後取消"
            Case "7"
                FukusyoFlag = "発売あり"
            Case Else
                FukusyoFlag = ""
        End Select
    End Function

    Public Function WakurenFlag() As String
        Select Case Mid(DenText, 42, 1)
            Case "0"
                WakurenFlag = "発売なし"
            Case "1"
                WakurenFlag = "発売前取消"
            Case "3"
                WakurenFlag = "発売後取消"
            Case "7"
                WakurenFlag = "発売あり"
            Case Else
                WakurenFlag = ""
        End Select
    End Function

    Public Function FukuChakuBaraiKey() As String
        Select Case Mid(DenText, 43, 1)
            Case "0"
                FukuChakuBaraiKey = "複勝発売なし"
            Case "1"
                FukuChakuBaraiKey = "2着まで払い"
            Case "2"
                FukuChakuBaraiKey = "3着まで払い"
            Case Else
                FukuChakuBaraiKey = ""
        End Select
    End Function

    ''' <summary>
    ''' Each horse has 8 characters in TanText: number (2), odds (4) and rank (2). Horse 3 starts at
    ''' 3*8-7 = 17. Index28 runs from 1 to 28.
    ''' </summary>
    Public Function Uma(ByVal Index28 As Integer) As String
        Uma = Mid(TanText, Index28 * 8 - 7, 2)
        Uma = StrNumber(Uma, 2)
    End Function

    ''' <summary>
    ''' Blank or 0000 gives five spaces, and ---- or **** gives the ﾄﾘｹｼ marker. Otherwise the first
    ''' three digits go through StrNumber and the last digit follows the point, so 0123 becomes
    ''' StrNumber("012",3) &amp; ".3".
    ''' </summary>
    Public Function Tan(ByVal Index28 As Integer) As String
        Tan = Mid(TanText, Index28 * 8 - 5, 4)
        Select Case Tan
            Case "    " : Tan = Space(5)
            Case "0000" : Tan = Space(5)
            Case "----" : Tan = " ﾄﾘｹｼ"
            Case "****" : Tan = " ﾄﾘｹｼ"
            Case Else
                Tan = StrNumber(Left(Tan, 3), 3) & "." & Right(Tan, 1)
        End Select
    End Function

    Public Function TanNinki(ByVal Index28 As Integer) As String
        TanNinki = Mid(TanText, Index28 * 8 - 1, 2)
    End Function

    ''' <summary>
    ''' Each horse has 12 characters in FukText: number (2) at i*12-11, low odds (4) at i*12-9, high
    ''' odds (4) at i*12-5 and rank (2) at i*12-1. Horse 2 starts at 13.
    ''' </summary>
    Public Function Fuk(ByVal Index28 As Integer) As String
        Fuk = Mid(FukText, Index28 * 12 - 11, 2)
    End Function

    Public Function FukL(ByVal Index28 As Integer) As String
        FukL = Mid(FukText, Index28 * 12 - 9, 4)
        Select Case FukL
            Case "    " : FukL = Space(5)
            Case "0000" : FukL = Space(5)
            Case "----" : FukL = " ﾄﾘｹｼ"
            Case "****" : FukL = " ﾄﾘｹｼ"
            Case Else
                FukL = StrNumber(Left(FukL, 3), 3) & "." & Right(FukL, 1)
        End Select
    End Function

    Public Function FukH(ByVal Index28 As Integer) As String
        FukH = Mid(FukText, Index28 * 12 - 5, 4)
        Select Case FukH
            Case "    " : FukH = Space(5)
            Case "0000" : FukH = Space(5)
            Case "----" : FukH = " ﾄﾘｹｼ"
            Case "****" : FukH = " ﾄﾘｹｼ"
            Case Else
                FukH = StrNumber(Left(FukH, 3), 3) & "." & Right(FukH, 1)
        End Select
    End Function

    Public Function FukNinki(ByVal Index28 As Integer) As String
        FukNinki = Mid(FukText, Index28 * 12 - 1, 2)
    End Function

    ''' <summary>
    ''' Each of the 36 pairs has 9 characters in WakText: first bracket (1), second bracket (1),
    ''' odds (5) and rank (2). Pair 18 starts at 18*9-8 = 154.
    ''' </summary>
    Public Function Num1(ByVal Index As Integer) As String
        Num1 = Mid(WakText, Index * 9 - 8, 1)
    End Function

    Public Function Num2(ByVal Index As Integer) As String
        Num2 = Mid(WakText, Index * 9 - 7, 1)
    End Function

    Public Function WakRenOdds(ByVal Index As Integer) As String
        WakRenOdds = Mid(WakText, Index * 9 - 6, 5)
    End Function

    Public Function WakRenNinki(ByVal Index As Integer) As String
        WakRenNinki = Mid(WakText, Index * 9 - 1, 2)
    End Function
#End Region

#Region "  View Combine Warkban "

    ''' <summary>
    ''' Accepts a bracket pair in either order and finds its slot through Wods. Numbers above 8
    ''' return "0".
    ''' </summary>
    Public Function Wak1(ByVal No1 As Integer, ByVal No2 As Integer) As String
        If No1 > 8 Or No2 > 8 Then
            Wak1 = "0"
        Else
            Wak1 = StrNumber(Num1(Wods(No1, No2)), 1)
        End If
    End Function

    Public Function Wak2(ByVal No1 As Integer, ByVal No2 As Integer) As String
        If No1 > 8 Or No2 > 8 Then
            Wak2 = "0"
        Else
            Wak2 = StrNumber(Num2(Wods(No1, No2)), 1)
        End If
    End Function

    Public Function Wak(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Wak = Wak1(No1, No2) & "-" & Wak2(No1, No2)
    End Function


    ''' <summary>
    ''' A blank field, 00000 or no loaded file gives six spaces, and dashes or stars give the ﾄﾘｹｼ
    ''' marker. Otherwise four digits go through StrNumber with the fifth after the point, so 00123
    ''' becomes StrNumber("0012",4) &amp; ".3".
    ''' </summary>
    Public Function Odds(ByVal No1 As Integer, ByVal No2 As Integer) As String
        If OdzFile = False Or No1 > 8 Or No2 > 8 Then
            Odds = Space(6)
        Else
            Odds = WakRenOdds(Wods(No1, No2))
            Select Case Odds
                Case "     " : Odds = Space(6)
                Case "00000" : Odds = Space(6)
                Case "-----" : Odds = Space(2) & "ﾄﾘｹｼ"
                Case "*****" : Odds = Space(2) & "ﾄﾘｹｼ"
                Case Else
                    Odds = StrNumber(Left(Odds, 4), 4) & "." & Right(Odds, 1)
            End Select
        End If

    End Function


    Public Function Ninki(ByVal No1 As Integer, ByVal No2 As Integer) As String
        If No1 > 8 Or No2 > 8 Then
            Ninki = ""
        Else
            Ninki = WakRenNinki(Wods(No1, No2))
        End If
    End Function

    ''' <summary>
    ''' The totals sit at 928, 939 and 950, 11 characters each, right after WakText, which ends at
    ''' 927.
    ''' </summary>
    Public Function TotalHyosuTansyo() As String
        TotalHyosuTansyo = Mid(DenText, 928, 11)
    End Function

    Public Function TotalHyosuFukusyo() As String
        TotalHyosuFukusyo = Mid(DenText, 939, 11)
    End Function

    Public Function TotalHyosuWakuren() As String
        TotalHyosuWakuren = Mid(DenText, 950, 11)
    End Function
#End Region

#Region "  Ninki Sort Warkban "

    ''' <summary>
    ''' The z readers take a slot from 1 to 36 in record order directly, without the Wods pair
    ''' lookup.
    ''' </summary>
    Public Function zWak(ByVal Index As Integer) As String
        zWak = Num1(Index) & "-" & Num2(Index)
    End Function

    Public Function zWak1(ByVal Index As Integer) As String
        zWak1 = StrNumber(Num1(Index), 1)
    End Function

    Public Function zWak2(ByVal Index As Integer) As String
        zWak2 = StrNumber(Num2(Index), 1)
    End Function

    Public Function zOdds(ByVal Index As Integer) As String
        zOdds = WakRenOdds(Index)
        Select Case zOdds
            Case "     " : zOdds = Space(6)
            Case "00000" : zOdds = Space(6)
            Case "-----" : zOdds = Space(2) & "ﾄﾘｹｼ"
            Case "*****" : zOdds = Space(2) & "ﾄﾘｹｼ"
            Case Else
                zOdds = StrNumber(Left(zOdds, 4), 4) & "." & Right(zOdds, 1)
        End Select
    End Function

    Public Function zNinki(ByVal Index As Integer) As String
        zNinki = WakRenNinki(Index)
    End Function

#End Region

    ''' <summary>
    ''' Reads the table filled by Odds_Ninki_Sort, so it is valid only after that call, with Index
    ''' from 1 to t.
    ''' </summary>
    Public Function SrtTan(ByVal Index As Integer) As String
        SrtTan = TanOdz(Index).Odds
    End Function

    Public Function SrtTanUma(ByVal Index As Integer) As String
        SrtTanUma = TanOdz(Index).Uma1
    End Function

    Public Function SrtTanWak(ByVal Index As Integer) As String
        SrtTanWak = TanOdz(Index).Wak1
    End Function


    Public Function SrtFukL(ByVal Index As Integer) As String
        SrtFukL = FkLodz(Index).Odds
    End Function

    Public Function SrtFukLUma(ByVal Index As Integer) As String
        SrtFukLUma = FkLodz(Index).Uma1
    End Function

    Public Function SrtFukLWak(ByVal Index As Integer) As String
        SrtFukLWak = FkLodz(Index).Wak1
    End Function


    Public Function SrtFukH(ByVal Index As Integer) As String
        SrtFukH = FkHodz(Index).Odds
    End Function

    Public Function SrtFukHUma(ByVal Index As Integer) As String
        SrtFukHUma = FkHodz(Index).Uma1
    End Function

    Public Function SrtFukHWak(ByVal Index As Integer) As String
        SrtFukHWak = FkHodz(Index).Wak1
    End Function


    Public Function SrtOdds(ByVal Index As Integer) As String
        SrtOdds = WakOdz(Index).Odds
    End Function

    Public Function SrtWak1(ByVal Index As Integer) As Integer
        SrtWak1 = WakOdz(Index).Wak1
    End Function

    Public Function SrtWak2(ByVal Index As Integer) As Integer
        SrtWak2 = WakOdz(Index).Wak2
    End Function

    ''' <summary>
    ''' Rank set by Odds_Ninki for brackets 1 to 8; it is 0 until Odds_Ninki has run.
    ''' </summary>
    Public Function WakNinki(ByVal Index As Integer) As String
        WakNinki = WakNinkiSort(Index)
    End Function

#Region "  Ninki Sort by Warkban "

    ''' <summary>
    ''' "00" gives an empty string, and a scratched "--" or "**" returns the horse count from Tosu
    ''' as the rank.
    ''' </summary>
    Public Function NinkiTan(ByVal Index As Integer) As String
        Select Case TanNinki(Index)
            Case "00" : NinkiTan = ""
            Case "--" : NinkiTan = Tosu()
            Case "**" : NinkiTan = Tosu()
            Case Else
                NinkiTan = TanNinki(Index)
        End Select
    End Function

    Public Function NinkiFuk(ByVal Index As Integer) As String
        Select Case FukNinki(Index)
            Case "00" : NinkiFuk = ""
            Case "--" : NinkiFuk = Tosu()
            Case "**" : NinkiFuk = Tosu()
            Case Else
                NinkiFuk = FukNinki(Index)
        End Select
    End Function

    ''' <summary>
    ''' Maps an unordered pair to a slot from 1 to 36 in the order 1-1..1-8, 2-2..2-8, and so on to
    ''' 8-8. With a the smaller number, 8a - a(a-1)/2 - (8-a) is the slot of a-a, and the difference
    ''' is added to it. For (5,3): 24-3-5+2 = 18, and (8,8) gives 36.
    ''' </summary>
    Private Function Wods(ByVal Uma1 As Integer, ByVal Uma2 As Integer) As Integer
        If Uma2 < Uma1 Then
            Wods = 8 * Uma2 - Uma2 * (Uma2 - 1) / 2 - (8 - Uma2) + Math.Abs(Uma1 - Uma2)
        Else
            Wods = 8 * Uma1 - Uma1 * (Uma1 - 1) / 2 - (8 - Uma1) + Math.Abs(Uma1 - Uma2)
        End If
    End Function

    ''' <summary>
    ''' Maps horse No1 to a bracket from 1 to 8 for t horses, giving the first brackets ldan horses
    ''' each and the last t Mod 8 brackets one more.
    ''' </summary>
    Public Function Wakjun(ByVal No1 As Integer) As Integer
        Dim lv As Integer
        Dim ldan As Integer
        lv = 8
        If t <= lv Then
            Wakjun = No1
        Else
            ' With t=10, ldan=1 and the threshold is (8-2)*1 = 6, so horses 1-6 get brackets 1-6.
            ldan = Int(t / lv)
            If No1 <= (lv - (t Mod lv)) * ldan Then
                Wakjun = Int((No1 - 1) / ldan) + 1
            Else
                ' For t=10, horses 7-8 give 8-Int(3/2)=7 and 8-Int(2/2)=7, and horses 9-10 give 8.
                ' For t=18, horses 13-15 land in bracket 7 and 16-18 in bracket 8.
                Wakjun = lv - Int((t - No1) / (ldan + 1))
            End If
        End If
    End Function
#End Region

    Public Function WakColor(ByVal No1 As Integer) As System.Drawing.Color
        ' Nine entries indexed by the bracket from Wakjun; entry 0 is reached only when Wakjun
        ' returns 0, as it does for No1=0 with t of 8 or fewer.
        Dim jun() As System.Drawing.Color = {ColorTranslator.FromWin32(12632319), Color.White, _
                             ColorTranslator.FromWin32(4210752), Color.Red, Color.Blue, _
                             Color.Yellow, Color.Green, ColorTranslator.FromWin32(33023), _
                             ColorTranslator.FromWin32(12632319)}
        Return jun(Wakjun(No1))
    End Function

    Public Function WkRenColor(ByVal WakBanColor As Integer) As System.Drawing.Color
        ' Same layout as WakColor's table, but it is indexed by a bracket number passed in
        ' directly, and entry 8 holds a different value.
        Dim tmp() As System.Drawing.Color = {ColorTranslator.FromWin32(12632319), Color.White, _
                         ColorTranslator.FromWin32(4210752), Color.Red, Color.Blue, _
                         Color.Yellow, Color.Green, ColorTranslator.FromWin32(33023), _
                         ColorTranslator.FromWin32(16744703)}
        Return tmp(WakBanColor)
    End Function

    Public Function Wkcfont(ByVal No1 As Integer) As System.Drawing.Color
        ' White text for brackets 2 to 4 and black for the rest; WkRenfont uses the same split for
        ' a bracket passed in directly.
        Select Case Wakjun(No1)
            Case 2, 3, 4
                Wkcfont = Color.White
            Case Else
                Wkcfont = Color.Black
        End Select
    End Function

    Public Function WkRenfont(ByVal WakBanColor As Integer) As System.Drawing.Color
        Select Case WakBanColor
            Case 2, 3, 4
                WkRenfont = Color.White
            Case Else
                WkRenfont = Color.Black
        End Select
    End Function

End Class
