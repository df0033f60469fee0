''' <summary>
''' Parses fixed-width ３連単 odds records held as text lines and returns their fields by position.
''' KS_Open and Jv_Open_AUTO keep the last record of one file, and Jv_Open_Time keeps the record
''' chosen by announcement time. Jv_Open followed by Jv_READ caches every line and then picks one by
''' its date, place and race key. Each path sets DenText, the odds block OdzText and the runner
''' count t, and the accessors then slice these. Odds_Ninki and Odds_Ninki_Sort build tables for
''' Rank, RankUma and the Srt accessors. The loop counters i, j and k are fields shared between
''' methods.
''' </summary>
Public Class vSanTan

    ''' <summary>
    ''' Set True by a successful open; Odds_Ninki, Odds_Ninki_Sort and Jv_READ return without work
    ''' while it is False.
    ''' </summary>
    Private OdzFile As Boolean
    ''' <summary>
    ''' True only after Jv_READ found a record matching its key; exposed through JraDataFile.
    ''' </summary>
    Private JraFile As Boolean
    Private chkData As Boolean
    Private DenText As String                               '３連単確定データー文字列
    ''' <summary>
    ''' 83232 = 4896 entries × 17 characters, one per ordered triple of 18 horses (18 × 17 × 16);
    ''' each entry is first horse 2, second 2, third 2, odds 7, popularity 4.
    ''' </summary>
    Private OdzText As String                               '３連単オッズ 83232文字
    Private i As Integer
    Private j As Integer
    Private k As Integer
    Private p As Integer
    ''' <summary>
    ''' Comes from the two-character Tosu field through implicit conversion and bounds the loops in
    ''' Odds_Ninki.
    ''' </summary>
    Private t As Integer                                    'とうろくとすう
    ''' <summary>
    ''' Number of non-blank lines cached by Jv_Open; strOdds uses slots 1 to kz and slot 0 stays
    ''' empty.
    ''' </summary>
    Private kz As Integer
    ''' <summary>
    ''' Filled by Odds_Ninki: OdzNinki is indexed by horse and holds its rank, UmaNinki is indexed
    ''' by rank and holds the horse.
    ''' </summary>
    Private OdzNinki(), UmaNinki() As String
    ''' <summary>
    ''' Sorted triples from Odds_Ninki_Sort, 1-based, filled only up to the number of entries that
    ''' carried odds.
    ''' </summary>
    Private Odz(4896) As Odz_Srt_Info

    Private Srt As Sort
    ''' <summary>
    ''' Scratch table handed to Sort; each builder redimensions it, so its shape follows whichever
    ''' builder ran last.
    ''' </summary>
    Private SrtOdz(4896, 9) As String                        '人気
    Private strOdds() As String

    Private Structure Odz_Srt_Info
        Dim Odds As String
        Dim Uma1 As Integer
        Dim Uma2 As Integer
        Dim Uma3 As Integer
    End Structure

    Private Structure Odz_Info
        Dim Uma1 As String
        Dim Uma2 As String
        Dim Uma3 As String
        Dim Odds As String
        Dim Ninki As String
    End Structure

    Public Sub KS_Open(ByVal strYomi As String)             '開催スケジュールで３連単の確定・最終を開く
        Dim FName As String
        Dim ss() As String
        Dim sr As System.IO.StreamReader
        Dim DataText As String
        Dim Count As Integer

        ' Prefers the DenPath text file and falls back to the .odz file; if neither exists OdzFile
        ' stays False and the earlier DenText is kept.
        FName = DenPath & strYomi & ".txt"
        If Not System.IO.File.Exists(FName) Then FName = OdzPath & strYomi & ".odz"

        OdzFile = False
        If System.IO.File.Exists(FName) Then
            sr = New System.IO.StreamReader(FName, System.Text.Encoding.Default)
            DataText = sr.ReadToEnd
            sr.Close()
            ss = Split(DataText, vbCrLf)             'vbCrLfで分割
            Count = ss.GetUpperBound(0)
            DenText = ss(Count)
            ' Splitting a file that ends in CrLf leaves an empty last element, so step back one
            ' line; the Count > 0 guard avoids index -1 on a one-line file.
            If Count > 0 AndAlso ss(Count).Trim = "" Then DenText = ss(Count - 1)
            ' The record header takes positions 1 to 40, so the odds block starts at 41.
            OdzText = Mid(DenText, 41, 83232)         'オッズだけ抜き取る
            t = Tosu()
            OdzFile = True
        End If
    End Sub

    ''' <summary>
    ''' Same selection as KS_Open, but existence is tested with Dir and trailing line breaks are
    ''' trimmed before splitting.
    ''' </summary>
    Public Sub Jv_Open_AUTO(ByVal strYomi As String)   'オッズ確定ファイルオープン
        Dim FName As String
        Dim ss() As String
        Dim sr As System.IO.StreamReader
        Dim DataText As String
        Dim Count As Integer

        FName = DenPath & strYomi & ".txt"
        If Dir(FName) = "" Then
            FName = OdzPath & strYomi & ".odz"
        End If
        OdzFile = False
        If System.IO.File.Exists(FName) Then
            sr = New System.IO.StreamReader(FName, System.Text.Encoding.Default)

            DataText = sr.ReadToEnd
            ' Trim(vbCr, vbLf) strips every CR and LF from both ends, so the last split element is
            ' normally the last record; the blank check below still catches a final line of
            ' spaces.
            If DataText.EndsWith(vbCrLf) Then DataText = DataText.Trim(vbCr, vbLf)
            sr.Close()
            ss = Split(DataText, vbCrLf)
            Count = ss.GetUpperBound(0)
            DenText = ss(Count)
            If Count > 0 Then
                If ss(Count).Trim = "" Then DenText = ss(Count - 1)
            End If
            OdzText = Mid(DenText, 41, 83232)         'オッズだけ抜き取る
            t = Tosu()
            OdzFile = True
        End If
    End Sub

    Public Sub Jv_Open_Time(ByVal strYomi As String, ByVal Manual As String)         'オッズ時間指定
        Dim FName As String
        Dim sr As System.IO.StreamReader

        ' A blank Manual falls back to the last-record behaviour of Jv_Open_AUTO.
        If Manual = "" Then
            Jv_Open_AUTO(strYomi)
            Exit Sub
        End If

        FName = DenPath & strYomi & ".txt"
        If Dir(FName) = "" Then
            FName = OdzPath & strYomi & ".odz"
        End If
        OdzFile = False
        If System.IO.File.Exists(FName) Then
            sr = New System.IO.StreamReader(FName, System.Text.Encoding.Default)
            Do Until sr.EndOfStream = True
                DenText = sr.ReadLine
                ' GetOddsDate is the year plus MMddHHmm, 12 characters, compared as a string.
                ' Manual must use the same fixed-width form for the ordering to hold. The first
                ' record announced after Manual is kept, else the last one.
                If GetOddsDate() > Manual Then Exit Do
            Loop
            OdzText = Mid(DenText, 41, 83232)         'オッズだけ抜き取る
            t = Tosu()
            OdzFile = True
            sr.Close()
        End If
    End Sub

    ''' <summary>
    ''' Grows strOdds by one slot per kept line with ReDim Preserve; lines that are only whitespace
    ''' are skipped, so kz counts records.
    ''' </summary>
    Public Sub Jv_Open(ByVal Yomi As String)        '読み込み
        kz = 0
        strOdds = Nothing
        OdzFile = False
        If System.IO.File.Exists(Yomi) Then
            Dim sr As System.IO.StreamReader
            sr = New System.IO.StreamReader(Yomi, System.Text.Encoding.Default)
            While sr.EndOfStream = False
                Dim DataText As String = sr.ReadLine
                If DataText.Trim = "" Then Continue While
                kz = kz + 1
                ReDim Preserve strOdds(kz)
                strOdds(kz) = DataText
            End While
            sr.Close()
            OdzFile = True
        End If
    End Sub

    ''' <summary>
    ''' Linear search on the 12-character DateBabaRace key (yyyyMMdd, two-character place,
    ''' two-character race). With no match, JraFile is False, DenText is left on the last cached
    ''' line, and OdzText and t keep their earlier values.
    ''' </summary>
    Public Sub Jv_READ(ByVal Yomi As String)        '検索
        If OdzFile = True Then
            JraFile = False
            For i = 1 To kz
                DenText = strOdds(i)
                If DateBabaRace() = Yomi Then
                    t = Tosu()
                    JraFile = True
                    OdzText = Mid(DenText, 41, 83232)         'オッズだけ抜き取る
                    Exit For
                End If
            Next
        End If
    End Sub

    Public Sub Jv_Close()
        ' kz is not reset here, so Count keeps reporting the last load until the next Jv_Open.
        strOdds = Nothing
        OdzFile = False
    End Sub

    Public Function Count() As Integer           'データ件数
        Return kz                              'データ件数返し
    End Function

    Public Function DateBabaRace() As String
        Return Year() & Month() & Day() & BabaNo() & RaceNo()
    End Function

    Public Function JraDataFile() As Boolean
        Return JraFile
    End Function

    ''' <summary>
    ''' For the fixed first horse Axis, totals the odds of Axis-i-j over every third horse j for
    ''' each second horse i. Blank entries are skipped, and entries Val reads as 0 (zeros or the
    ''' ﾄﾘｹｼ text) count as 999999.9. Row Axis itself stays 0. Example with t = 3 and Axis 1: row 2
    ''' sums only Odds(1,2,3) and row 3 only Odds(1,3,2).
    ''' </summary>
    Public Sub Odds_Ninki(ByVal Axis As Integer)       '人気ソートへのデーター作成
        Dim nk As Double
        Dim ks As Double
        If OdzFile = False Then Exit Sub
        SrtOdz = Nothing
        ReDim SrtOdz(t, 2)
        Srt = New Sort
        For i = 1 To t
            For j = 1 To t
                ' Skips any repeated horse; Tods returns 0 when second and third are equal.
                If Axis <> i And Axis <> j And i <> j Then
                    If Trim(Odds(Axis, i, j)) <> "" Then
                        Dim vOdz As Double
                        vOdz = Val(Odds(Axis, i, j))
                        If vOdz = 0 Then
                            nk = 999999.9
                        Else
                            nk = Val(Odds(Axis, i, j))
                        End If
                        ks = ks + nk
                    End If
                End If
            Next
            SrtOdz(i, 1) = ks
            SrtOdz(i, 2) = i
            ks = 0
        Next
        ' The loop below takes the row position after Sort_Min as the rank, then records it both
        ' ways.
        Srt.Sort_Min(SrtOdz, t, 1, 2)
        ReDim OdzNinki(t)
        ReDim UmaNinki(t)
        For i = 1 To t
            OdzNinki(SrtOdz(i, 2)) = i
            UmaNinki(i) = SrtOdz(i, 2)
        Next
        Srt = Nothing
    End Sub

    ''' <summary>
    ''' Collects every entry with numeric odds, sorts it with its three horses and copies the result
    ''' into Odz.
    ''' </summary>
    Public Sub Odds_Ninki_Sort()       '人気ソートへのデーター作成
        Dim vOdz As Double
        If OdzFile = False Then Exit Sub
        ReDim Odz(4896)
        SrtOdz = Nothing
        ReDim SrtOdz(4896, 4)
        Srt = New Sort
        k = 0
        For i = 1 To 4896
            ' Val gives 0 for blanks, zeros and ﾄﾘｹｼ, so those entries are dropped; k counts the
            ' rest.
            If Val(zOdds(i)) = 0 Then Continue For
            k = k + 1
            vOdz = Val(zOdds(i))
            If vOdz = 0 Then
                SrtOdz(k, 1) = "999999.9"
            Else
                ' Zero padding makes string order match numeric order: 12.3 becomes "000012.3" and
                ' sorts before 123.4 as "000123.4".
                SrtOdz(k, 1) = Format(Val(zOdds(i)), "000000.0")
            End If
            SrtOdz(k, 2) = zUma1(i)
            SrtOdz(k, 3) = zUma2(i)
            SrtOdz(k, 4) = zUma3(i)
        Next
        Srt.Sort_Min(SrtOdz, k, 1, 4)
        ' Only slots 1 to k are filled; the ReDim at the start reset the rest to Nothing and 0.
        For i = 1 To k
            Odz(i).Odds = SrtOdz(i, 1)
            Odz(i).Uma1 = SrtOdz(i, 2)
            Odz(i).Uma2 = SrtOdz(i, 3)
            Odz(i).Uma3 = SrtOdz(i, 4)
        Next
        Srt = Nothing
    End Sub

    Public Function PatFile() As String          'ダウンロードファイル名パス名
        ' Hex turns the place code and race number into single characters; for example, place "10"
        ' gives "A" and race 12 gives "c".
        Return "To-" + Hex(BabaNo) + Format(Nichi(), "0") + LCase(Hex(Race)) + ".jra"
    End Function

    Public Function FileExists() As Boolean
        Return OdzFile
    End Function

    Public Function Week() As String
        Dim sDow As String
        sDow = Year() & "/" & Month() & "/" & Day()
        ' Weekday and WeekdayName parse and name the day with the current culture's rules, so the
        ' abbreviation follows that culture.
        sDow = "(" & WeekdayName(Weekday(sDow, vbSunday), True, FirstDayOfWeek.Sunday) & ")"
        Return sDow
    End Function

    Public Function JvDate() As String          'JVDATA日付表示
        Return Year() & "/" & Month() & "/" & Day()
    End Function

    Public Function xDate() As String          'yyyyMMdd
        Return Year() & Month() & Day()
    End Function

    Public Function LuckeyNumber() As String
        Return ""
    End Function

    Public Function GetOdds() As String          '発表時刻（日時分）
        ' HappyoTime is MMddHHmm, so the last four characters are HHmm.
        Return Right(HappyoTime, 4)
    End Function

    Public Function GetOddsDate() As String          '発表時刻（年日時分）
        ' Four-digit year plus MMddHHmm, 12 characters; Jv_Open_Time compares this against Manual.
        Return Year() & HappyoTime()
    End Function

    Public Function GetOddsDatejv() As String
        Dim ss As String
        ' A month of "00" means there is no announcement time, so the race date is shown instead.
        If Left(HappyoTime, 2) = "00" Then
            ss = JvDate()
        Else
            ss = Year() & "/" & OddsDate() & " " & OddsTime()
        End If
        Return ss
    End Function

    ''' <summary>
    ''' Header layout by 1-based position: 1-2 type, 3 data kind, 4-11 creation date, 12-19 race
    ''' date, 20-21 place, 22-23 Kaiji, 24-25 Nichi, 26-27 race, 28-35 announcement MMddHHmm, 36-39
    ''' counts, 40 sale flag.
    ''' </summary>
    Public Function Spec() As String
        Return Mid(DenText, 1, 2)            'レコード種別ＩＤ
    End Function

    Public Function DataKubun() As String
        Return Mid(DenText, 3, 1)            'データ区分
    End Function

    Public Function OddsLast() As Boolean
        ' Returns True for kinds 2, 4, 5 and 9, and False for every other value.
        Select Case DataKubun
            Case "1" : chkData = False      'ダミー
            Case "2" : chkData = True       '前日売最終
            Case "3" : chkData = False      '最終
            Case "4" : chkData = True       '確定
            Case "5" : chkData = True       '確定(月曜日)
            Case "9" : chkData = True       'レース中止
            Case "0" : chkData = False      '取得なし
            Case Else : chkData = False
        End Select
        Return chkData
    End Function

    Public Function Kakutei() As String
        Dim sData As String
        Select Case DataKubun
            ' Kind 1 shows the announcement time as HH:mm rather than a label.
            Case "1" : sData = OddsTime()
            Case "2" : sData = "前日売最終"
            Case "3" : sData = "最終"
            Case "4" : sData = "確定"
            Case "5" : sData = "確定(月曜)"
            Case "9" : sData = "レース中止"
            Case "0" : sData = "レコード削除"
            Case Else : sData = ""
        End Select
        Return sData
    End Function

    Public Function MakeDate() As String
        Dim s(4) As String
        s(0) = Mid(DenText, 4, 4)          '年
        s(1) = "/"
        s(2) = Mid(DenText, 8, 2)          '月
        s(3) = "/"
        s(4) = Mid(DenText, 10, 2)          '日
        Return String.Concat(s)
    End Function

    Public Function MakeDate8() As String
        Return Mid(DenText, 4, 8)          '作成データー
    End Function

    Public Function Year() As String
        Return Mid(DenText, 12, 4)          '年
    End Function

    Public Function Month() As String
        Return Mid(DenText, 16, 2)          '月
    End Function

    Public Function Day() As String
        Return Mid(DenText, 18, 2)          '日
    End Function

    Public Function JyoCD() As String
        Return Mid(DenText, 20, 2)          '場所ＣＤ
    End Function

    Public Function Baba() As String
        Return Conv_Baba(JyoCD())           '場所コード
    End Function

    Public Function BabaNo() As String
        Return JyoCD()           '場所　　数字返し
    End Function

    Public Function Kaiji() As String
        Return Mid(DenText, 22, 2)          '回次
    End Function

    Public Function Nichi() As String
        Return Mid(DenText, 24, 2)          '何日目
    End Function

    Public Function RaceNo() As String
        Return Mid(DenText, 26, 2)          'レース番号
    End Function

    Public Function Race() As Integer
        Return RaceNo()         'Ｒ　　   　数字返し
    End Function

    Public Function HappyoTime() As String
        Return Mid(DenText, 28, 8)          '発表時刻（日時分）
    End Function

    Public Function OddsDate() As String
        Return Mid(HappyoTime, 1, 2) & "/" & Mid(HappyoTime, 3, 2)
    End Function

    Public Function OddsTime() As String
        Return Mid(HappyoTime, 5, 2) & ":" & Mid(HappyoTime, 7, 2)
    End Function

    ''' <summary>
    ''' Returns the registered count rather than SyussoTosu; the open paths use it as t.
    ''' </summary>
    Public Function Tosu() As String
        '出走頭数
        Return TorokuTosu()
    End Function

    Public Function TorokuTosu() As String          '登録頭数
        Return Mid(DenText, 36, 2)
    End Function

    Public Function SyussoTosu() As String          '出走頭数
        Return Mid(DenText, 38, 2)
    End Function

    Public Function UmarenFlag() As String          '馬連発売フラグ
        Dim s As String
        Select Case Mid(DenText, 40, 1)
            Case "0" : s = "発売なし"
            Case "1" : s = "発売前取消"
            Case "3" : s = "発売後取消"
            Case "7" : s = "発売あり"
            Case Else : s = ""
        End Select
        Return s
    End Function

    ''' <summary>
    ''' Entry Index starts at Index * 17 - 16 (1 for entry 1, 18 for entry 2); Num2, Num3,
    ''' UmarenOdds and UmarenNinki read offsets 3, 5, 7 and 14 within it.
    ''' </summary>
    Public Function Num1(ByVal Index As Integer) As String          '１着馬番１～
        Return Mid(OdzText, Index * 17 - 16, 2)
    End Function

    Public Function Num2(ByVal Index As Integer) As String          '2着馬番１～
        Return Mid(OdzText, Index * 17 - 14, 2)
    End Function

    Public Function Num3(ByVal Index As Integer) As String          '3着馬番１～
        Return Mid(OdzText, Index * 17 - 12, 2)
    End Function

    Public Function UmarenOdds(ByVal Index As Integer) As String          '３連単オッズ
        Return Mid(OdzText, Index * 17 - 10, 7)
    End Function

    Public Function UmarenNinki(ByVal Index As Integer) As String          '人気
        Return Mid(OdzText, Index * 17 - 3, 4)
    End Function

    ''' <summary>
    ''' Tods finds the entry for the triple, and the horse number stored there is returned.
    ''' </summary>
    Public Function Uma1(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As String          '１着馬番１～
        Return StrNumber(Num1(Tods(No1, No2, No3)), 2)
    End Function

    Public Function Uma2(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As String          '2着馬番１～
        Return StrNumber(Num2(Tods(No1, No2, No3)), 2)
    End Function

    Public Function Uma3(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As String          '3着馬番１～
        Return StrNumber(Num3(Tods(No1, No2, No3)), 2)
    End Function

    Public Function Uma(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As String          '馬番
        Return Uma1(No1, No2, No3) & "-" & Uma2(No1, No2, No3) & "-" & Uma3(No1, No2, No3)
    End Function

    ''' <summary>
    ''' The 7-digit field carries one implied decimal: "0001234" gives StrNumber of "000123" plus
    ''' ".4". Blank or zero fields become 8 spaces, and dashes or asterisks become ﾄﾘｹｼ
    ''' right-aligned in 8.
    ''' </summary>
    Public Function Odds(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As String          '３連単オッズ
        Dim ss As String
        Dim sp As String
        sp = UmarenOdds(Tods(No1, No2, No3))
        Select Case sp
            Case "       " : ss = Space(8)
            Case "0000000" : ss = Space(8)
            Case "-------" : ss = Space(4) + "ﾄﾘｹｼ"
            Case "*******" : ss = Space(4) + "ﾄﾘｹｼ"
            Case Else : ss = StrNumber(Left(sp, 6), 6) + "." & Right(sp, 1)
        End Select
        Return ss
    End Function

    Public Function Ninki(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As String          '人気
        Return UmarenNinki(Tods(No1, No2, No3))
    End Function

    Public Function TotalHyosu() As String         '総票数
        ' Follows the odds block: 41 + 83232 = 83273.
        Return Mid(DenText, 83273, 11)
    End Function

    ''' <summary>
    ''' Takes a raw entry index from 1 to 4896, unlike Uma, and joins only the first two horses.
    ''' </summary>
    Public Function zUma(ByVal Index As Integer) As String          '単勝馬番
        Return zUma1(Index) & "-" & zUma2(Index)
    End Function

    Public Function zUma1(ByVal Index As Integer) As String          '単勝馬番
        Return StrNumber(Num1(Index), 2)
    End Function

    Public Function zUma2(ByVal Index As Integer) As String          '単勝馬番
        Return StrNumber(Num2(Index), 2)
    End Function

    Public Function zUma3(ByVal Index As Integer) As String          '単勝馬番
        Return StrNumber(Num3(Index), 2)
    End Function

    ''' <summary>
    ''' Same formatting as Odds but by raw entry index; Odds_Ninki_Sort relies on it.
    ''' </summary>
    Public Function zOdds(ByVal Index As Integer) As String          '３連単オッズ
        Dim ss As String
        Dim sp As String
        sp = UmarenOdds(Index)
        Select Case sp
            Case "       " : ss = Space(8)
            Case "0000000" : ss = Space(8)
            Case "-------" : ss = Space(4) + "ﾄﾘｹｼ"
            Case "*******" : ss = Space(4) + "ﾄﾘｹｼ"
            Case Else : ss = StrNumber(Left(sp, 6), 6) + "." & Right(sp, 1)
        End Select
        Return ss
    End Function

    Public Function zNinki(ByVal Index As Integer) As String          '人気
        ' Val drops the padding, so "0012" gives "12" and a blank field gives "0".
        Return CStr(Val(UmarenNinki(Index)))
    End Function

    Public Function Rank(ByVal Index As Integer) As Integer          '人気順の時のオッズの順位
        ' Meaningful only after Odds_Ninki; Index is a horse number from 1 to t.
        Return CInt(OdzNinki(Index))
    End Function

    Public Function RankUma(ByVal Index As Integer) As Integer          '人気順の時のオッズの順位
        Return CInt(UmaNinki(Index))
    End Function

    Public Function SrtOdds(ByVal Index As Integer) As String          '単勝オッズへの構造体
        ' Meaningful only after Odds_Ninki_Sort; holds the zero-padded odds string.
        Return Odz(Index).Odds
    End Function

    Public Function SrtUma1(ByVal Index As Integer) As Integer          '単勝オッズへの構造体
        Return Odz(Index).Uma1
    End Function

    Public Function SrtUma2(ByVal Index As Integer) As Integer          '単勝オッズへの構造体
        Return Odz(Index).Uma2
    End Function

    Public Function SrtUma3(ByVal Index As Integer) As Integer          '単勝オッズへの構造体
        Return Odz(Index).Uma3
    End Function

    ''' <summary>
    ''' Maps a first, second and third horse to the 1-based entry in OdzText. Each first horse owns
    ''' 272 entries (17 seconds × 16 thirds), and m2 and m3 renumber the second and third so that
    ''' the first horse is skipped.
    ''' </summary>
    Private Function Tods(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As Integer
        Dim m1 As Integer
        Dim m2 As Integer
        Dim m3 As Integer
        Dim Tod As Integer

        Select Case No1
            Case 1 : m1 = 0
            Case Else : m1 = 272 * (No1 - 1)
        End Select

        If No1 < No2 Then
            m2 = No2 - 1
        Else
            m2 = No2
        End If

        If No1 < No3 Then
            m3 = No3 - 1
        Else
            m3 = No3
        End If

        ' Examples: (1,2,3) gives m2 1, m3 2, so 16 - 17 + 2 = 1; (1,3,2) gives 32 - 16 + 1 = 17;
        ' (2,1,3) gives 272 + 1 = 273. Equal second and third return 0.
        If m3 < m2 Then
            Tod = (m2 * 16) - 16 + m3 + m1
        ElseIf m3 > m2 Then
            Tod = (m2 * 16) - 17 + m2 + m3 - m2 + m1
        Else
            Tod = 0
        End If

        Return Tod
    End Function
End Class
