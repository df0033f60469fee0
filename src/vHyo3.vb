''' <summary>
''' Loads a text file of fixed-width race records, one per non-blank line, and answers questions
''' about one record at a time. All the Mid-based accessors read the shared JraText field. Jv_Open
''' fills the 1-based strData array. Jv_READ then picks the record whose date, course and race key
''' matches, and keeps its trifecta vote block in strHyoTan3. The HyoTan3 and Tan3 accessors slice
''' that block, the Tan3 ones after Tods turns three horse numbers into an entry index.
''' Excel_ListView instead reads a file straight into a list view on the main form, one row per
''' record.
''' </summary>
Public Class vHyo3

    ''' <summary>
    ''' True once Jv_Open has loaded a file or Excel_ListView has read one; Jv_READ does nothing
    ''' while it is False.
    ''' </summary>
    Dim JraFile As Boolean
    Dim JraText As String
    Dim strReturn As String
    ''' <summary>
    ''' Non-blank lines in file order, stored at indexes 1 to kz; index 0 stays unused.
    ''' </summary>
    Dim strData() As String
    Dim strHyoTan3 As String

    Dim t As Integer
    Dim kz As Integer

    Public Sub Jv_Open(ByVal Yomi As String)

        kz = 0
        JraFile = False

        If System.IO.File.Exists(Yomi) Then
            Dim SR As New System.IO.StreamReader(Yomi, System.Text.Encoding.Default)

            While SR.Peek <> -1

                Dim sbuf As String = SR.ReadLine

                ' Blank or whitespace-only lines are skipped, so kz counts only records and ReDim
                ' Preserve grows the array by one slot per record.
                If sbuf.Trim = "" Then
                Else
                    kz = kz + 1
                    ReDim Preserve strData(kz)
                    strData(kz) = sbuf
                End If

            End While

            SR.Close()
            JraFile = True
        End If

    End Sub

    Public Sub Jv_READ(ByVal Yomi As String)
        If JraFile Then

            strHyoTan3 = ""
            ' The first record whose DateBabaRace equals Yomi wins, so Yomi must be the
            ' 14-character key year(4), month(2), day(2), course code(2), race number(2); a key
            ' ending in "0511" names course 05, race 11.
            For i As Integer = 1 To kz
                ' JraText must be set before the comparison, since DateBabaRace and every other
                ' accessor read it.
                JraText = strData(i)
                If DateBabaRace() = Yomi Then
                    ' The vote block holds 4896 entries of 21 characters (4896 * 21 = 102816), one
                    ' for each ordered trifecta of 18 horses (18 * 17 * 16). JraText stays on the
                    ' matched record, so the other accessors describe it. With no match,
                    ' strHyoTan3 and JraText are left empty.
                    strHyoTan3 = Mid(JraText, 51, 102816)
                    Exit For
                End If
                JraText = ""
            Next i

        End If

    End Sub

    Public Sub Jv_Close()

        If JraFile Then
            kz = 0
            strData = Nothing
            strData = Nothing
            JraFile = False
        End If

    End Sub

    Public Function Count() As Integer
        Return kz
    End Function

    Public Function FileExists() As Boolean
        Return JraFile
    End Function

    Public Sub Excel_ListView(ByVal Yomi As String)

        If System.IO.File.Exists(Yomi) = False Then
            Exit Sub
        End If

        ' Records read here bypass strData, so Count keeps whatever Jv_Open left, and JraText ends
        ' holding the last line read.
        Dim SR As New System.IO.StreamReader(Yomi, System.Text.Encoding.Default)

        Dim n As Integer = 0
        JraFile = True

        With frmMain.ListView2
            .Items.Clear()

            While SR.EndOfStream = False

                JraText = SR.ReadLine

                ' n advances only for non-blank lines, so it always indexes the row just added;
                ' sub-items follow column order: race number, two empty, head count, two empty,
                ' date.
                If JraText.Trim = "" Then
                Else
                    t = Tosu()
                    .Items.Add(Baba)
                    .Items(n).SubItems.Add(RaceNo)       'レースNo
                    .Items(n).SubItems.Add("")           '1着馬番＆人気
                    .Items(n).SubItems.Add("")
                    .Items(n).SubItems.Add(Tosu)         '頭数
                    .Items(n).SubItems.Add("")           '2着馬番
                    .Items(n).SubItems.Add("")           '3着馬番
                    .Items(n).SubItems.Add(Date8)        '年月日
                    .Items(n).Checked = True
                    n = n + 1

                End If
            End While

        End With
        SR.Close()
    End Sub

    Public Function Week() As String

        Dim strDate As String

        strDate = Year() & "/" & Month() & "/" & Day()
        ' CDate parses the slash-separated date, and WeekdayName returns the abbreviated day name
        ' with Sunday as first day, which is then wrapped in parentheses.
        strDate = "(" & WeekdayName(Weekday(CDate(strDate)), True, FirstDayOfWeek.Sunday) & ")"

        Return strDate

    End Function

    Public Function JvDate() As String

        Return Year() & "/" & Month() & "/" & Day()

    End Function

    Public Function Date8() As String

        Return Year() & Month() & Day()

    End Function

    Public Function DateBabaRace() As String
        ' Concatenates a 14-character key that Jv_READ compares against its argument.
        DateBabaRace = Year() & Month() & Day() & BabaNo() & RaceNo()
    End Function


    Public Function LuckeyNumber() As String
        LuckeyNumber = ""

        Return LuckeyNumber

    End Function

    Public Function PatFile() As String

        ' Parts are written in hex: with course "10", kaiji "11", nichi "12" and race 12 this
        ' gives "KS-A", the last year digit, then "BCC.JRA"; Val turns a blank kaiji or nichi into
        ' 0.
        PatFile = "KS-" & Hex(BabaNo) & Right(Year, 1) & UCase(Hex(Val(Kaiji))) & UCase(Hex(Val(Nichi))) & UCase(Hex(Race)) & ".JRA"

        Return PatFile

    End Function

    Public Function Spec() As String
        Spec = Mid(JraText, 1, 2)
    End Function

    Public Function DataKubun() As String
        DataKubun = Mid(JraText, 3, 1)
    End Function

    Public Function DataKubunKakutei() As Boolean

        ' Only 7, A and B give True.
        Select Case DataKubun()
            Case "7"
                DataKubunKakutei = True
            Case "A"
                DataKubunKakutei = True
            Case "B"
                DataKubunKakutei = True
            Case Else
                DataKubunKakutei = False
        End Select

    End Function

    '----------------------------------------------------------------------

    Public Function DataKubunSei() As Boolean

        DataKubunSei = False

        ' Select Case does not fall through, so the empty cases leave False; only 5, 6 and 7 give
        ' True.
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

    Public Function DataKubunFlag() As Boolean

        DataKubunFlag = False

        ' Only 2 through 7 give True; the empty cases leave the initial False.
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

    '----------------------------------------------------------------------

    Public Function MakeDate() As String
        '更新情報
        MakeDate = Mid(JraText, 4, 4) & "/" & Mid(JraText, 8, 2) & "/" & Mid(JraText, 10, 2)
    End Function

    ''' <summary>
    ''' Characters 4 to 11 undivided, the same span MakeDate splits with slashes.
    ''' </summary>
    Public Function MakeDate8() As String
        MakeDate8 = Mid(JraText, 4, 8)
    End Function

    '---------------------------------------------------
    Public Function Year() As String

        '開催年
        Year = Mid(JraText, 12, 4)

        Return Year

    End Function

    Public Function Month() As String
        '開催月
        Month = Mid(JraText, 16, 2)
    End Function

    Public Function Day() As String
        '開催日
        Day = Mid(JraText, 18, 2)
    End Function

    ''' <summary>
    ''' JyoCD and BabaNo read the same characters 20-21; Baba passes them through Conv_Baba.
    ''' </summary>
    Public Function JyoCD() As String
        '場コード
        JyoCD = Mid(JraText, 20, 2)
    End Function

    Public Function Baba() As String
        '場コード
        Baba = Conv_Baba(JyoCD())
    End Function

    Public Function BabaNo() As String
        '場コード
        BabaNo = Mid(JraText, 20, 2)
    End Function

    Public Function Kaiji() As String
        '開催回
        Kaiji = Mid(JraText, 22, 2)
    End Function

    Public Function Nichi() As String
        '開催日
        Nichi = Mid(JraText, 24, 2)
    End Function

    Public Function RaceNo() As String
        'レース№
        RaceNo = Mid(JraText, 26, 2)
    End Function

    Public Function Race() As Integer
        'レースNoを数値で取得する
        strReturn = 0
        ' strReturn is a String, so 0 is stored as "0" and the return converts it back to Integer:
        ' "07" gives 7, a blank race number gives 0.
        If Trim(RaceNo) <> "" Then
            strReturn = RaceNo
        End If

        Return strReturn

    End Function

    Public Function Tosu() As String
        '頭数
        Tosu = Mid(JraText, 28, 2)
    End Function

    Public Function SyussoTosu() As String
        '出走すると思われる頭数(未使用）
        SyussoTosu = Mid(JraText, 30, 2)
    End Function

    Public Function Hatubai() As String
        '発売フラグ(未使用）
        Hatubai = Mid(JraText, 32, 1)
    End Function

    ''' <summary>
    ''' Index18 runs 1 to 18, reading characters 33 to 50, one per horse number.
    ''' </summary>
    Public Function HenkanUma(ByVal Index18 As Integer) As String
        '投票時取消タイプ(未使用）
        HenkanUma = Mid(JraText, 32 + Index18, 1)
    End Function

    '----------------------------------------------------------------------

    Public Function HyoTan3_Uma1(ByVal Index4896 As Integer) As String
        ' Each 21-character entry holds first horse (chars 1-2), second (3-4), third (5-6), votes
        ' (7-17) and popularity (18-21); Index4896 * 21 - 20 is the entry's first character, so
        ' index 1 starts at 1 and index 4896 at 102796.
        HyoTan3_Uma1 = Mid(strHyoTan3, Index4896 * 21 - 20, 2)
    End Function

    Public Function HyoTan3_Uma2(ByVal Index4896 As Integer) As String
        HyoTan3_Uma2 = Mid(strHyoTan3, Index4896 * 21 - 18, 2)
    End Function

    Public Function HyoTan3_Uma3(ByVal Index4896 As Integer) As String
        HyoTan3_Uma3 = Mid(strHyoTan3, Index4896 * 21 - 16, 2)
    End Function

    Public Function HyoTan3(ByVal Index4896 As Integer) As String
        HyoTan3 = Mid(strHyoTan3, Index4896 * 21 - 14, 11)
    End Function

    Public Function HyoTan3_Ninki(ByVal Index4896 As Integer) As String
        HyoTan3_Ninki = Mid(strHyoTan3, Index4896 * 21 - 3, 4)
    End Function

    Public Function HyoTotal() As String
        ' The vote block ends at character 50 + 102816 = 102866, so this total follows at 102867
        ' and the next 11-character field at 102878.
        HyoTotal = Mid(JraText, 102867, 11)
    End Function

    Public Function HyoTotalHenkan() As String
        '投票時取消タイプ(未使用）
        HyoTotalHenkan = Mid(JraText, 102878, 11)
    End Function

    Public Function Tan3_Uma1(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As String
        Dim n As Integer
        ' Tods returns 0 when No2 equals No3, and Mid then rejects the negative start with an
        ' exception.
        n = Tods(No1, No2, No3)
        Tan3_Uma1 = Mid(strHyoTan3, n * 21 - 20, 2)
    End Function

    Public Function Tan3_Uma2(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As String
        Dim n As Integer
        n = Tods(No1, No2, No3)
        Tan3_Uma2 = Mid(strHyoTan3, n * 21 - 18, 2)
    End Function

    Public Function Tan3_Uma3(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As String
        Dim n As Integer
        n = Tods(No1, No2, No3)
        Tan3_Uma3 = Mid(strHyoTan3, n * 21 - 16, 2)
    End Function

    Public Function Tan3(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As String
        Dim n As Integer
        n = Tods(No1, No2, No3)
        Tan3 = Mid(strHyoTan3, n * 21 - 14, 11)
    End Function

    Public Function Tan3_Ninki(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As String
        Dim n As Integer
        n = Tods(No1, No2, No3)
        Tan3_Ninki = Mid(strHyoTan3, n * 21 - 3, 4)
    End Function

    Private Function Tods(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer) As Integer

        Dim Ret34, Ret12, Ret5 As Integer

        ' 272 = 17 * 16 entries per first horse, so entries for first horse 2 start after index
        ' 272.
        Select Case No1
            Case    1 : Ret12 = 0
            Case Else : Ret12 = 272 * (No1 - 1)
        End Select

        ' Ret34 is No2's rank among the 17 horses other than No1, and Ret5 is the same rank for
        ' No3, both 1 to 17.
        If No1 < No2 Then
            Ret34 = No2 - 1
        Else
            Ret34 = No2
        End If

        If No1 < No3 Then
            Ret5 = No3 - 1
        Else
            Ret5 = No3
        End If

        ' The third horse's rank among the remaining 16 is Ret5 if it ranks below the second, else
        ' Ret5 - 1; the entry is (Ret34 - 1) * 16 + that rank + Ret12. Example (1,3,2): Ret34 2,
        ' Ret5 1 gives 16 + 1 = 17; (18,17,16) gives 256 + 16 + 4624 = 4896.
        If Ret5 < Ret34 Then
            Tods = Ret34 * 16 - 16 + Ret5 + Ret12

        ElseIf Ret5 > Ret34 Then
            ' Simplifies to (Ret34 - 1) * 16 + Ret5 - 1 + Ret12; (1,2,3) gives Ret34 1, Ret5 2, so
            ' 0 + 1 = 1.
            Tods = Ret34 * 16 - 17 + Ret34 + Ret5 - Ret34 + Ret12

        Else
            ' Equal ranks mean No2 equals No3, which names no trifecta.
            Tods = 0
        End If

    End Function

End Class
