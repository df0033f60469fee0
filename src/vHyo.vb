' Reads fixed-width text records, one per non-blank line of a file, and returns each field by
' character position. Jv_Open loads the lines into strData. Jv_READ makes one line the current
' record in JraText and cuts the pool sections out of it. The accessors then read JraText or those
' sections with Mid, so Jv_READ, or the loop in Excel_ListView, must run before any accessor. The
' pair and triple accessors turn entry numbers into a slot index through Wods, Uods, Sods or Yods,
' then read the same slot offsets as the indexed accessors. Wakjun derives a bracket number from
' the runner count t captured during the read.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System.IO
Public Class vHyo
    ''' <summary>
    ''' Jv_Open sets this True only when the file exists, and Excel_ListView also sets it; Jv_READ
    ''' and Jv_Close do nothing while it is False.
    ''' </summary>
    Private JraFile As Boolean      'CSVﾌｧｲﾙ Flag
    ''' <summary>
    ''' The current record; every position accessor reads it, so its value changes each time Jv_READ
    ''' runs or Excel_ListView reaches the next line.
    ''' </summary>
    Private JraText As String       'CSVﾌｧｲﾙ
    Private strReturn As String     '戻り値
    ''' <summary>
    ''' Each strHyo field is one contiguous section of JraText cut by Jv_READ, made of fixed slots:
    ''' 28 slots of 15 characters for 単勝 and 複勝, 36 of 15 for 枠連, 153 of 18 for 馬連 and ワイド, 306 of
    ''' 18 for 馬単 and 816 of 20 for ３複.
    ''' </summary>
    Private strHyoTan As String     'データ業務用 40:単勝     改行なし
    Private strHyoFuk As String     'データ業務用 41:複勝     改行なし
    Private strHyoWak As String     'データ業務用 42:枠連     改行なし
    Private strHyoUma As String     'データ業務用 43:馬連     改行なし
    Private strHyoWide As String    'データ業務用 44:ワイド   改行なし
    Private strHyoTan2 As String    'データ業務用 45:馬単     改行なし
    Private strHyoFuk3 As String    'データ業務用 46:３複     改行なし
    Private strHyoTan3 As String    'データ業務用 47:３単     改行なし
    ''' <summary>
    ''' One element per loaded line; element 0 is never filled because kz is incremented before each
    ''' ReDim, so valid indices run from 1 to kz.
    ''' </summary>
    Private strData() As String
    ''' <summary>
    ''' Runner count parsed from Tosu for the current record; Wakjun depends on it.
    ''' </summary>
    Private t As Integer
    ''' <summary>
    ''' Number of non-blank lines loaded by Jv_Open, which is also the highest index Jv_READ
    ''' accepts.
    ''' </summary>
    Private kz As Integer
    Private UmaSum As Integer
    ''' <summary>
    ''' Indices 0 to 18; Yods adds UmaFuk3(k) to the offset within the group whenever the first
    ''' two-digit number k is not 1.
    ''' </summary>
    Private UmaFuk3(18) As Integer

    ''' <summary>
    ''' Whitespace-only lines are skipped, so Count and the Jv_READ indices refer only to lines with
    ''' content. A missing file leaves kz at 0 and JraFile False, and strData keeps whatever it held
    ''' before.
    ''' </summary>
    Public Sub Jv_Open(ByVal Yomi As String)
        kz = 0
        JraFile = False
        If System.IO.File.Exists(Yomi) = True Then
            ' Encoding.Default decodes with the system ANSI code page, so the fixed positions used
            ' below count characters as decoded there.
            Dim sR As New StreamReader(Yomi, System.Text.Encoding.Default)
            Dim line As String
            Do While sR.Peek() <> -1
                line = sR.ReadLine()
                If line.Trim <> "" Then
                    kz = kz + 1
                    ' Grows the array by one per kept line and keeps the earlier elements.
                    ReDim Preserve strData(kz)
                    strData(kz) = line
                End If
            Loop
            sR.Close()
            JraFile = True
        End If


    End Sub

    ''' <summary>
    ''' Index must lie between 1 and kz after a Jv_Open. The sections are consecutive: 84+420=504,
    ''' 504+420=924, 924+540=1464, and so on up to 12480+16320=28800, where the totals read by
    ''' HyoTotal begin.
    ''' </summary>
    Public Sub Jv_READ(ByVal Index As Integer)

        If JraFile = True Then
            JraText = strData(Index)
            t = intVal(Tosu())

            ' Mid returns an empty string when its start lies past the end of the line, so a short
            ' record yields empty sections, and their accessors return "" instead of failing.
            strHyoTan = Mid(JraText, 84, 420)
            strHyoFuk = Mid(JraText, 504, 420)
            strHyoWak = Mid(JraText, 924, 540)
            strHyoUma = Mid(JraText, 1464, 2754)
            strHyoWide = Mid(JraText, 4218, 2754)
            strHyoTan2 = Mid(JraText, 6972, 5508)
            strHyoFuk3 = Mid(JraText, 12480, 16320)
        End If
    End Sub
    Public Sub Jv_Close()
        If JraFile = True Then
            ' kz is left as it is, so Count still reports the number of lines from the last
            ' Jv_Open.
            strData = Nothing

            strData = Nothing
            JraFile = False
        End If
    End Sub
    Public Function Count() As Integer
        Count = kz
    End Function

    Public Function FileExists() As Boolean
        FileExists = JraFile
    End Function
    ''' <summary>
    ''' Reads the file on its own, apart from strData: each non-blank line in turn becomes the
    ''' current record and is summarized as one checked row. On return, JraText holds the last
    ''' non-blank line.
    ''' </summary>
    Public Sub Excel_ListView(ByVal Yomi As String)

        If System.IO.File.Exists(Yomi) = False Then
            Exit Sub
        End If
        Dim strOpen As New StreamReader(Yomi, System.Text.Encoding.Default)
        ' CSVファイルの内容をリストビューに追加する
        Dim ix As Integer = 0
        JraFile = True
        With frmMain.ListView2
            ' Clearing first keeps ix equal to the index of the item just added, which the
            ' SubItems calls depend on.
            .Items.Clear()
            Do Until strOpen.EndOfStream
                JraText = strOpen.ReadLine
                If JraText.Trim <> "" Then
                    ' Each line becomes JraText before the accessors run, so Baba, RaceNo, Date8
                    ' and the rest read that line. t is set here and in Jv_READ for Wakjun.
                    t = intVal(Tosu())
                    .Items.Add(Baba)
                    .Items(ix).SubItems.Add(RaceNo)
                    ' Kaiji and Nichi are raw substrings, so leading zeros stay, for example
                    ' "03回08日".
                    .Items(ix).SubItems.Add(Kaiji() & "回" & Nichi() & "日")
                    ' The empty subitems keep the columns aligned: counting the item itself as
                    ' column 1, Tosu lands in column 5 and Date8 in column 8.
                    .Items(ix).SubItems.Add("")
                    .Items(ix).SubItems.Add(Tosu())
                    .Items(ix).SubItems.Add("")
                    .Items(ix).SubItems.Add("")
                    .Items(ix).SubItems.Add(Date8)
                    .Items(ix).Checked = True
                    ix = ix + 1
                End If
            Loop
        End With
        strOpen.Close()

    End Sub

    ''' <summary>
    ''' Weekday converts the yyyy/MM/dd text to a date under the current culture, and WeekdayName
    ''' with True gives the abbreviated day name, which is then wrapped in parentheses.
    ''' </summary>
    Public Function Week() As String
        Dim strDay As String
        strDay = Year() & "/" & Month() & "/" & Day()
        Week = "(" & WeekdayName(Weekday(strDay, FirstDayOfWeek.Sunday), True, FirstDayOfWeek.Sunday) & ")"
    End Function
    Public Function JvDate() As String
        JvDate = Year() & "/" & Month() & "/" & Day()
    End Function

    ''' <summary>
    ''' Year, Month and Day are fixed substrings of four, two and two characters, so the result has
    ''' eight characters and keeps its leading zeros.
    ''' </summary>
    Public Function Date8() As String
        Date8 = Year() & Month() & Day()
    End Function

    ''' <summary>
    ''' Twelve characters: eight for the date, two from JyoCD and two from RaceNo.
    ''' </summary>
    Public Function DateBabaRace() As String
        DateBabaRace = Year() & Month() & Day() & BabaNo() & RaceNo()
    End Function

    Public Function LuckeyNumber() As String
        LuckeyNumber = ""

    End Function


    ''' <summary>
    ''' Kaiji and Nichi pass through Val and Hex and Race through Hex, so Kaiji "10", Nichi "12" and
    ''' RaceNo "11" give "ACB". Year adds only its last character.
    ''' </summary>
    Public Function PatFile() As String
        PatFile = "KS" & "-" & Hex(BabaNo()) & Right(Year(), 1) & _
            UCase(Hex(Val(Kaiji))) & UCase(Hex(Val(Nichi))) & _
            UCase(Hex(Race)) & ".JRA"

    End Function

    ''' <summary>
    ''' Record layout: 1-2 Spec, 3 DataKubun, 4-11 MakeDate, 12-19 year, month and day, 20-21 JyoCD,
    ''' 22-23 Kaiji, 24-25 Nichi, 26-27 RaceNo, 28-29 Tosu, 30-31 SyussoTosu.
    ''' </summary>
    Public Function Spec() As String
        Spec = Mid(JraText, 1, 2)
    End Function

    Public Function DataKubun() As String
        DataKubun = Mid(JraText, 3, 1)
    End Function

    ''' <summary>
    ''' True only for "7", "A" or "B"; any other character, including the empty string from a short
    ''' record, gives False.
    ''' </summary>
    Public Function DataKubunKakutei() As Boolean
        DataKubunKakutei = False
        Select Case DataKubun()
            Case "7"
                DataKubunKakutei = True
            Case "A"
                DataKubunKakutei = True
            Case "B"
                DataKubunKakutei = True
        End Select
    End Function

    ''' <summary>
    ''' True only for "5", "6" and "7". The other Case arms have no body, and Select Case never
    ''' falls through, so those values keep False.
    ''' </summary>
    Public Function DataKubunSei() As Boolean
        DataKubunSei = False
        Select Case DataKubun()
            Case "1"

            Case "2"
            Case "3"
            Case "4"
            Case "5"
                DataKubunSei = True
            Case "6"
                DataKubunSei = True
            Case "7"
                DataKubunSei = True
            Case "8"
            Case "A"
            Case "B"
            Case "9"
            Case "0"

        End Select

    End Function

    ''' <summary>
    ''' True for "2" through "7"; every other value, including the empty arms, leaves False.
    ''' </summary>
    Public Function DataKubunFlag() As Boolean
        DataKubunFlag = False
        Select Case DataKubun()
            Case "1"

            Case "2"
                DataKubunFlag = True
            Case "3"
                DataKubunFlag = True
            Case "4"
                DataKubunFlag = True
            Case "5"
                DataKubunFlag = True
            Case "6"
                DataKubunFlag = True
            Case "7"
                DataKubunFlag = True
            Case "8"
            Case "A"
            Case "B"
            Case "9"
            Case "0"

        End Select

    End Function

    ''' <summary>
    ''' Reads positions 4-11, which are separate from the Year, Month and Day fields at 12-19.
    ''' </summary>
    Public Function MakeDate() As String
        MakeDate = Mid(JraText, 4, 4) & "/" & Mid(JraText, 8, 2) & "/" & Mid(JraText, 10, 2)

    End Function
    Public Function MakeDate8() As String
        MakeDate8 = Mid(JraText, 4, 8)
    End Function

    Public Function Year() As String

        Year = Mid(JraText, 12, 4)
    End Function
    Public Function Month() As String
        Month = Mid(JraText, 16, 2)
    End Function
    Public Function Day() As String
        Day = Mid(JraText, 18, 2)
    End Function

    Public Function JyoCD() As String
        JyoCD = Mid(JraText, 20, 2)
    End Function

    Public Function Baba() As String

        Baba = Conv_Baba(JyoCD)
    End Function

    Public Function BabaNo() As String
        BabaNo = JyoCD()

    End Function
    Public Function Kaiji() As String
        Kaiji = Mid(JraText, 22, 2)
    End Function

    Public Function Nichi() As String
        Nichi = Mid(JraText, 24, 2)
    End Function

    Public Function RaceNo() As String
        RaceNo = Mid(JraText, 26, 2)


    End Function
    ''' <summary>
    ''' Returns 0 when RaceNo is blank. Otherwise Option Strict Off converts the two-digit text to
    ''' Integer, so "09" becomes 9.
    ''' </summary>
    Public Function Race() As Integer
        strReturn = "0"
        If Trim(RaceNo) <> "" Then
            strReturn = RaceNo()
        End If

        Race = strReturn
    End Function

    Public Function Tosu() As String
        Tosu = Mid(JraText, 28, 2)
    End Function

    Public Function SyussoTosu() As String
        SyussoTosu = Mid(JraText, 30, 2)
    End Function

    ''' <summary>
    ''' Index7 from 1 to 7 maps to positions 32-38, just after SyussoTosu and before FukCount at 39.
    ''' </summary>
    Public Function Hatubai(ByVal Index7 As Integer) As String
        Hatubai = Mid(JraText, 31 + Index7, 1)
    End Function
    Public Function FukCount() As String
        FukCount = Mid(JraText, 39, 1)
    End Function
    ''' <summary>
    ''' Index28 from 1 to 28 maps to 40-67; HenkanWak then covers 68-75 and HenkanDoWak 76-83, which
    ''' ends right before the first section at 84.
    ''' </summary>
    Public Function HenkanUma(ByVal Index28 As Integer) As String
        HenkanUma = Mid(JraText, 39 + Index28, 1)
    End Function
    Public Function HenkanWak(ByVal Index8 As Integer) As String
        HenkanWak = Mid(JraText, 67 + Index8, 1)
    End Function
    Public Function HenkanDoWak(ByVal Index8 As Integer) As String
        HenkanDoWak = Mid(JraText, 75 + Index8, 1)
    End Function

    ''' <summary>
    ''' A 15-character slot holds a two-character number at 1-2, the 11-character value at 3-13 and
    ''' a two-character rank at 14-15. For Index28=2 the slot starts at 16, the value is at 18-28
    ''' and the rank at 29-30.
    ''' </summary>
    Public Function HyoTan_Uma(ByVal Index28 As Integer) As String
        HyoTan_Uma = Mid(strHyoTan, Index28 * 15 - 14, 2)
    End Function
    Public Function HyoTan(ByVal Index28 As Integer) As String
        HyoTan = Mid(strHyoTan, Index28 * 15 - 12, 11)
    End Function
    Public Function HyoTan_Ninki(ByVal Index28 As Integer) As String
        HyoTan_Ninki = Mid(strHyoTan, Index28 * 15 - 1, 2)
    End Function

    Public Function HyoFuk_Uma(ByVal Index28 As Integer) As String
        HyoFuk_Uma = Mid(strHyoFuk, Index28 * 15 - 14, 2)
    End Function
    Public Function HyoFuk(ByVal Index28 As Integer) As String
        HyoFuk = Mid(strHyoFuk, Index28 * 15 - 12, 11)
    End Function
    Public Function HyoFuk_Ninki(ByVal Index28 As Integer) As String
        HyoFuk_Ninki = Mid(strHyoFuk, Index28 * 15 - 1, 2)
    End Function

    ''' <summary>
    ''' 枠連 slots are also 15 characters, but they begin with two one-character numbers at 1 and 2
    ''' instead of one two-character number.
    ''' </summary>
    Public Function HyoWak_Uma1(ByVal Index36 As Integer) As String
        HyoWak_Uma1 = Mid(strHyoWak, Index36 * 15 - 14, 1)
    End Function
    Public Function HyoWak_Uma2(ByVal Index36 As Integer) As String
        HyoWak_Uma2 = Mid(strHyoWak, Index36 * 15 - 13, 1)
    End Function
    Public Function HyoWak(ByVal Index36 As Integer) As String
        HyoWak = Mid(strHyoWak, Index36 * 15 - 12, 11)
    End Function
    Public Function HyoWak_Ninki(ByVal Index36 As Integer) As String
        HyoWak_Ninki = Mid(strHyoWak, Index36 * 15 - 1, 2)
    End Function

    ''' <summary>
    ''' An 18-character slot holds two numbers at 1-2 and 3-4, the value at 5-15 and a
    ''' three-character rank at 16-18. For Index153=3 the slot starts at 37, the numbers are at
    ''' 37-40, the value at 41-51 and the rank at 52-54.
    ''' </summary>
    Public Function HyoUma_Uma1(ByVal Index153 As Integer) As String
        HyoUma_Uma1 = Mid(strHyoUma, Index153 * 18 - 17, 2)

    End Function
    Public Function HyoUma_Uma2(ByVal Index153 As Integer) As String
        HyoUma_Uma2 = Mid(strHyoUma, Index153 * 18 - 15, 2)
    End Function
    Public Function HyoUma(ByVal Index153 As Integer) As String
        HyoUma = Mid(strHyoUma, Index153 * 18 - 13, 11)
    End Function
    Public Function HyoUma_Ninki(ByVal Index153 As Integer) As String
        HyoUma_Ninki = Mid(strHyoUma, Index153 * 18 - 2, 3)
    End Function

    Public Function HyoWide_Uma1(ByVal Index153 As Integer) As String
        HyoWide_Uma1 = Mid(strHyoWide, Index153 * 18 - 17, 2)
    End Function
    Public Function HyoWide_Uma2(ByVal Index153 As Integer) As String
        HyoWide_Uma2 = Mid(strHyoWide, Index153 * 18 - 15, 2)
    End Function
    Public Function HyoWide(ByVal Index153 As Integer) As String
        HyoWide = Mid(strHyoWide, Index153 * 18 - 13, 11)
    End Function
    Public Function HyoWide_Ninki(ByVal Index153 As Integer) As String
        HyoWide_Ninki = Mid(strHyoWide, Index153 * 18 - 2, 3)
    End Function

    Public Function HyoTan2_Uma1(ByVal Index306 As Integer) As String
        HyoTan2_Uma1 = Mid(strHyoTan2, Index306 * 18 - 17, 2)
    End Function
    Public Function HyoTan2_Uma2(ByVal Index306 As Integer) As String
        HyoTan2_Uma2 = Mid(strHyoTan2, Index306 * 18 - 15, 2)
    End Function
    Public Function HyoTan2(ByVal Index306 As Integer) As String
        HyoTan2 = Mid(strHyoTan2, Index306 * 18 - 13, 11)
    End Function
    Public Function HyoTan2_Ninki(ByVal Index306 As Integer) As String
        HyoTan2_Ninki = Mid(strHyoTan2, Index306 * 18 - 2, 3)
    End Function

    ''' <summary>
    ''' A 20-character slot holds three numbers at 1-6, the value at 7-17 and the rank at 18-20.
    ''' </summary>
    Public Function HyoFuk3_Uma1(ByVal Index816 As Integer) As String
        HyoFuk3_Uma1 = Mid(strHyoFuk3, Index816 * 20 - 19, 2)
    End Function
    Public Function HyoFuk3_Uma2(ByVal Index816 As Integer) As String
        HyoFuk3_Uma2 = Mid(strHyoFuk3, Index816 * 20 - 17, 2)
    End Function
    Public Function HyoFuk3_Uma3(ByVal Index816 As Integer) As String
        HyoFuk3_Uma3 = Mid(strHyoFuk3, Index816 * 20 - 15, 2)
    End Function
    Public Function HyoFuk3(ByVal Index816 As Integer) As String
        HyoFuk3 = Mid(strHyoFuk3, Index816 * 20 - 13, 11)
    End Function
    Public Function HyoFuk3_Ninki(ByVal Index816 As Integer) As String
        HyoFuk3_Ninki = Mid(strHyoFuk3, Index816 * 20 - 2, 3)
    End Function

    Public Function HyoTan3(ByVal Index4896 As Integer) As String
        HyoTan3 = ""
    End Function

    ''' <summary>
    ''' The block at 28800-28876 directly follows the ３複 section and holds seven 11-character
    ''' totals; Index7=3 reads characters 23-33 of it.
    ''' </summary>
    Public Function HyoTotal(ByVal Index7 As Integer) As String
        Dim str As String
        str = Mid(JraText, 28800, 77)
        HyoTotal = Mid(str, Index7 * 11 - 10, 11)
    End Function

    ''' <summary>
    ''' Same layout as HyoTotal, in the next 77 characters, 28877-28953.
    ''' </summary>
    Public Function HyoTotalHenkan(ByVal Index7 As Integer) As String
        Dim str As String
        str = Mid(JraText, 28877, 77)
        HyoTotalHenkan = Mid(str, Index7 * 11 - 10, 11)
    End Function

    ''' <summary>
    ''' Concatenates the two one-character numbers of the slot that Wods picks for the pair.
    ''' </summary>
    Public Function Wak_Ren(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Wak_Ren = Wak_Uma1(No1, No2) & Wak_Uma2(No1, No2)
    End Function

    ''' <summary>
    ''' The Wods result is used as a 1-based slot index with the same offsets as the HyoWak
    ''' accessors; Mid raises ArgumentException for a start below 1, so the pair must map to slot 1
    ''' or higher.
    ''' </summary>
    Public Function Wak_Uma1(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Dim Index36 As Integer
        Index36 = Wods(No1, No2)
        Wak_Uma1 = Mid(strHyoWak, Index36 * 15 - 14, 1)
    End Function
    Public Function Wak_Uma2(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Dim Index36 As Integer
        Index36 = Wods(No1, No2)

        Wak_Uma2 = Mid(strHyoWak, Index36 * 15 - 13, 1)
    End Function
    Public Function Wak(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Dim Index36 As Integer
        Index36 = Wods(No1, No2)
        Wak = Mid(strHyoWak, Index36 * 15 - 12, 11)
    End Function
    Public Function Wak_Ninki(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Dim Index36 As Integer
        Index36 = Wods(No1, No2)

        Wak_Ninki = Mid(strHyoWak, Index36 * 15 - 1, 2)
    End Function

    ''' <summary>
    ''' Concatenates the two-character numbers from the slot that Uods picks.
    ''' </summary>
    Public Function Uma_Ren(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Uma_Ren = Uma_Uma1(No1, No2) & Uma_Uma2(No1, No2)
    End Function
    ''' <summary>
    ''' The same pattern as Wak_Uma1, with Uods and 18-character slots; the Wide accessors below use
    ''' the same index on strHyoWide.
    ''' </summary>
    Public Function Uma_Uma1(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Dim Index153 As Integer
        Index153 = Uods(No1, No2)
        Uma_Uma1 = Mid(strHyoUma, Index153 * 18 - 17, 2)

    End Function
    Public Function Uma_Uma2(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Dim Index153 As Integer
        Index153 = Uods(No1, No2)
        Uma_Uma2 = Mid(strHyoUma, Index153 * 18 - 15, 2)
    End Function
    Public Function Uma(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Dim Index153 As Integer
        Index153 = Uods(No1, No2)
        Uma = Mid(strHyoUma, Index153 * 18 - 13, 11)
    End Function
    Public Function Uma_Ninki(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Dim Index153 As Integer
        Index153 = Uods(No1, No2)
        Uma_Ninki = Mid(strHyoUma, Index153 * 18 - 2, 3)
    End Function

    Public Function Wide_Uma1(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Dim Index153 As Integer
        Index153 = Uods(No1, No2)
        Wide_Uma1 = Mid(strHyoWide, Index153 * 18 - 17, 2)
    End Function
    Public Function Wide_Uma2(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Dim Index153 As Integer
        Index153 = Uods(No1, No2)
        Wide_Uma2 = Mid(strHyoWide, Index153 * 18 - 15, 2)
    End Function
    Public Function Wide(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Dim Index153 As Integer
        Index153 = Uods(No1, No2)
        Wide = Mid(strHyoWide, Index153 * 18 - 13, 11)
    End Function
    Public Function Wide_Ninki(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Dim Index153 As Integer
        Index153 = Uods(No1, No2)
        Wide_Ninki = Mid(strHyoWide, Index153 * 18 - 2, 3)
    End Function

    ''' <summary>
    ''' Sods gives an index into the 306 slots of strHyoTan2, read with the same 18-character
    ''' offsets as the HyoTan2 accessors.
    ''' </summary>
    Public Function Tan2_Uma1(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Dim Index306 As Integer
        Index306 = Sods(No1, No2)
        Tan2_Uma1 = Mid(strHyoTan2, Index306 * 18 - 17, 2)
    End Function
    Public Function Tan2_Uma2(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Dim Index306 As Integer
        Index306 = Sods(No1, No2)
        Tan2_Uma2 = Mid(strHyoTan2, Index306 * 18 - 15, 2)
    End Function
    Public Function Tan2(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Dim Index306 As Integer
        Index306 = Sods(No1, No2)
        Tan2 = Mid(strHyoTan2, Index306 * 18 - 13, 11)
    End Function
    Public Function Tan2_Ninki(ByVal No1 As Integer, ByVal No2 As Integer) As String
        Dim Index306 As Integer
        Index306 = Sods(No1, No2)
        Tan2_Ninki = Mid(strHyoTan2, Index306 * 18 - 2, 3)
    End Function


    ''' <summary>
    ''' Yods returns 0 when RenStr3 does not give six characters, which makes the start 0*20-19, and
    ''' Mid then raises an exception.
    ''' </summary>
    Public Function Fuk3_Uma1(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As String
        Dim Index816 As Integer
        Index816 = Yods(No1, No2, No3)
        Fuk3_Uma1 = Mid(strHyoFuk3, Index816 * 20 - 19, 2)
    End Function
    Public Function Fuk3_Uma2(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As String
        Dim Index816 As Integer
        Index816 = Yods(No1, No2, No3)
        Fuk3_Uma2 = Mid(strHyoFuk3, Index816 * 20 - 17, 2)
    End Function
    Public Function Fuk3_Uma3(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As String
        Dim Index816 As Integer
        Index816 = Yods(No1, No2, No3)
        Fuk3_Uma3 = Mid(strHyoFuk3, Index816 * 20 - 15, 2)
    End Function
    Public Function Fuk3(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As String
        Dim Index816 As Integer
        Index816 = Yods(No1, No2, No3)
        Fuk3 = Mid(strHyoFuk3, Index816 * 20 - 13, 11)
    End Function
    Public Function Fuk3_Ninki(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As String
        Dim Index816 As Integer
        Index816 = Yods(No1, No2, No3)

        Fuk3_Ninki = Mid(strHyoFuk3, Index816 * 20 - 2, 3)
    End Function
    Public Function Wakjun(ByVal No1 As Integer) As Integer
        Dim a As Integer
        Dim n As Integer
        Dim WakSu As Integer = 8
        ' t is the runner count taken from Tosu in Jv_READ or Excel_ListView, and WakSu is the
        ' fixed bracket count 8. With up to 8 runners, the bracket number equals the horse number.
        If t <= WakSu Then
            Wakjun = No1
        Else
            ' a is the smallest bracket size. The first 8 - t Mod 8 brackets hold a runners each,
            ' and the remaining brackets hold a+1, counted back from the last runner.
            a = Int(t / WakSu)
            ' Example with t=10: a=1, so runners 1-6 get brackets 1-6; runners 7 and 8 give 8 -
            ' Int(3/2) and 8 - Int(2/2), both 7, and runners 9 and 10 give bracket 8.
            If No1 <= (WakSu - (t Mod WakSu)) * a Then
                Wakjun = Int((No1 - 1) / a) + 1
            Else
                Wakjun = WakSu - Int((t - No1) / (a + 1))
            End If
        End If
    End Function

    Private Function Yods(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As Integer
        Dim x As String
        Dim k As Integer
        Dim I As Integer
        Dim M As Integer
        Dim Q As Integer
        Dim L As Integer
        x = RenStr3(No1, No2, No3)
        If Len(x) <> 6 Then
            Yods = 0
            Exit Function
        End If

        k = CInt(Left(x, 2))
        ' CDbl results are narrowed to Integer implicitly; in the formulas below, I*(I-1) and
        ' M*(M-1) are always even, so the "/" division stays exact.
        I = CDbl(Mid(x, 3, 2)) - k
        M = CDbl(Right(x, 2)) - k
        L = 18 - k
        If M < I Then
            Q = (L - 1) * M - M * (M - 1) / 2 - (L - M) + Math.Abs(I - M)
        ElseIf M > I Then
            Q = (L - 1) * I - I * (I - 1) / 2 - (L - I) + Math.Abs(I - M)
        End If

        If k = 1 Then
            Yods = Q
        Else
            Yods = UmaFuk3(k) + Q
        End If
    End Function

End Class
