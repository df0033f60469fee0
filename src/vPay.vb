' Reads a text file of fixed-position race payout records and exposes each field through accessor
' functions. Jv_Open loads every non-blank line into strData from slot 1 upward and records the
' count in kz. Jv_READ(n) makes record n current in JraText and cuts out the eight bet-type
' sections into their own strings. Header accessors read JraText directly, while the bet accessors
' read those section strings with a fixed stride per entry. The expected order is Jv_Open, then
' Jv_READ for an index from 1 to Count, then the accessors, then Jv_Close; Excel_ListView is a
' separate path that reads a file line by line into JraText and fills a list view.
Imports System.IO
Imports System.Text

Public Class vPay

    Dim i As Integer = 0
    Dim j As Integer = 0
    Dim k As Integer = 0
    Dim t As Integer = 0
    ''' <summary>
    ''' Number of records loaded by the last Jv_Open; it is also the highest filled slot of strData,
    ''' because slot 0 is never written.
    ''' </summary>
    Dim kz As Integer = 0

    Dim JraFile As Boolean          'Raファイルが有る時にTrue
    Dim JraText As String           'RAレコードデータ
    Dim strReturn As String         '戻り値複数編集用

    Dim strTan As String            '馬券種別ー単勝
    Dim strFuk As String            '馬券種別ー複勝
    Dim strWak As String            '馬券種別ー枠連
    Dim strUma As String            '馬券種別ー馬連
    Dim strWide As String           '馬券種別ーワイド
    Dim strUmaTan As String         '馬券種別ー馬単
    Dim strSanFuk As String         '馬券種別ー三連複
    Dim strSanTan As String         '馬券種別ー三連単
    Dim strData() As String         'データレコード

    Sub New()

    End Sub

    ''' <summary>
    ''' Reloads the class from the file Yomi, clearing the flag and every bet section first so that
    ''' stale values from an earlier record cannot leak through. If the file is missing, JraFile
    ''' stays False and Count returns 0.
    ''' </summary>
    Public Sub Jv_Open(ByVal Yomi As String)

        kz = 0

        JraFile = False
        strTan = ""
        strFuk = ""
        strWak = ""
        strUma = ""
        strWide = ""
        strUmaTan = ""
        strSanFuk = ""
        strSanTan = ""

        If System.IO.File.Exists(Yomi) Then
            Dim fs As StreamReader
            Dim buf As String

            ' Lines are decoded with Encoding.Default, which must match the encoding the record
            ' file was written in for the byte positions used by the accessors to line up.
            fs = New StreamReader(Yomi, System.Text.Encoding.Default)

            ''新しいデータをオープンする
            Do Until fs.EndOfStream
                buf = fs.ReadLine()

                ' Blank or whitespace-only lines are skipped and do not use up an index, so a file
                ' with three records and one empty line still gives Count = 3.
                If buf.Trim <> "" Then
                    kz = kz + 1

                    ' The array grows by one slot per record with its contents kept, so records
                    ' land at 1..kz and strData(0) stays Nothing.
                    ReDim Preserve strData(kz)

                    strData(kz) = buf
                End If

            Loop


            fs.Close()

            ' JraFile is set only after the whole file has been read, and Jv_READ and Jv_Close do
            ' nothing while it is False.
            JraFile = True

        End If

    End Sub


    ''' <summary>
    ''' Makes record Index current; Index is 1-based and must be within 1..Count. The eight slices
    ''' that follow feed every bet accessor, so those accessors return data for whichever record was
    ''' read last.
    ''' </summary>
    Public Sub Jv_READ(ByVal Index As Integer)

        If JraFile = True Then
            JraText = strData(Index)


            ' The sections follow one another without gaps up to 405, e.g. 103 + 39 = 142 and 142
            ' + 65 = 207. The ワイド section then ends at 294 + 112 − 1 = 405, and 馬単 starts at 454,
            ' so positions 406 to 453 are not read.
            strTan = MidB(JraText, 103, 39)         '!単勝情報
            strFuk = MidB(JraText, 142, 65)         '!複勝情報
            strWak = MidB(JraText, 207, 39)         '!枠連情報
            strUma = MidB(JraText, 246, 48)         '!馬連情報
            strWide = MidB(JraText, 294, 112)       '!ワイド情報
            strUmaTan = MidB(JraText, 454, 96)      '!馬単情報
            strSanFuk = MidB(JraText, 550, 54)      '!３連複情報
            strSanTan = MidB(JraText, 604, 114)     '!３連単情報

        End If

    End Sub



    ''' <summary>
    ''' Drops the loaded records and clears the flag; kz is not reset, so Count still returns the
    ''' previous total until the next Jv_Open.
    ''' </summary>
    Public Sub Jv_Close()

        If JraFile = True Then
            strData = Nothing
            strData = Nothing
            JraFile = False

        End If

    End Sub


    ''' <summary>
    ''' Highest valid index for Jv_READ, as set by the last Jv_Open.
    ''' </summary>
    Public Function Count() As Integer

        Return kz

    End Function


    Public Function FileExists() As Boolean
        Return JraFile
    End Function


    '一覧表取込
    Public Sub Excel_ListView(ByVal Yomi As String)

        ' Reads Yomi directly rather than through strData, assigning each line to JraText so the
        ' header accessors below read that line. After the call, JraText holds the last line read.
        If System.IO.File.Exists(Yomi) = False Then
            Exit Sub
        End If

        Dim fs As StreamReader

        fs = New StreamReader(Yomi, System.Text.Encoding.Default)

        Dim kaz As Integer

        kaz = 0

        JraFile = True

        ' Rows are rebuilt from scratch, and kaz tracks the index of the row just added so its
        ' subitems can be appended.
        With frmMain.ListView2

            .Items.Clear()

            Do Until fs.EndOfStream

                'データを読み込む
                JraText = fs.ReadLine

                ' Blank lines add no row, which keeps kaz equal to the number of rows in the list.
                If Not JraText.Trim = "" Then
                    t = intVal(Tosu())

                    .Items.Add(Baba())
                    .Items(kaz).SubItems.Add(RaceNo())
                    ' The third column joins Kaiji and Nichi with the 回 and 日 labels. The empty
                    ' strings are placeholders that keep later columns such as Tosu and Date8 at
                    ' fixed column positions.
                    .Items(kaz).SubItems.Add(Kaiji() & "回" & Nichi() & "日")
                    .Items(kaz).SubItems.Add("")
                    .Items(kaz).SubItems.Add(Tosu())
                    .Items(kaz).SubItems.Add("")
                    .Items(kaz).SubItems.Add("")
                    .Items(kaz).SubItems.Add(Date8)

                    .Items(kaz).Checked = True

                    kaz = kaz + 1
                End If

            Loop

        End With

        fs.Close()

    End Sub

    ''' <summary>
    ''' Builds a yyyy/mm/dd string from the second date group and returns the abbreviated weekday
    ''' name in parentheses. CDate throws if those fields do not form a valid date.
    ''' </summary>
    Public Function Week() As String

        Dim str As String

        str = Year() & "/" & Month() & "/" & Day()
        str = "(" & WeekdayName(Weekday(CDate(str), FirstDayOfWeek.Sunday), True, FirstDayOfWeek.Sunday) & ")"

        Return str

    End Function

    Public Function JvDate() As String
        Return Year() & "/" & Month() & "/" & Day()
    End Function


    ''' <summary>
    ''' Concatenates the 4-, 2- and 2-character fields into an 8-character key with no separators.
    ''' </summary>
    Public Function Date8() As String
        Return Year() & Month() & Day()
    End Function

    ''' <summary>
    ''' A 12-character key made of the 8-character date followed by the 2-character course code and
    ''' the 2-character race number.
    ''' </summary>
    Public Function DateBabaRace() As String
        Return Year() & Month() & Day() & BabaNo() & RaceNo()
    End Function

    Public Function LuckeyNumber() As String
        Return ""
    End Function

    ''' <summary>
    ''' Builds a file name from "KS-", the course code in hex, the last digit of the year, and
    ''' Kaiji, Nichi and Race in uppercase hex. For example, Kaiji "03", Nichi "10" and Race 12
    ''' contribute "3", "A" and "C"; each part is one character only while its value is below 16.
    ''' </summary>
    Public Function PatFile() As String
        Return "KS-" & Hex(BabaNo()) & Right(Year(), 1) & UCase(Hex(Val(Kaiji()))) & UCase(Hex(Val(Nichi()))) & UCase(Hex(Race())) & ".JRA"
    End Function

    Public Function Spec() As String
        Return MidB(JraText, 1, 2)
    End Function

    Public Function DataKubun() As String
        Return MidB(JraText, 3, 1)
    End Function

    ''' <summary>
    ''' True for the three data-division codes "7", "A" and "B", and False for any other character,
    ''' including a blank.
    ''' </summary>
    Public Function DataKubunKakutei() As Boolean

        Select Case DataKubun()
            Case "7"  '      !    確定成績
                Return True
            Case "A"  '      !    速報成績（単複拡大のみ）
                Return True
            Case "B"  '      !    速報成績（速報前日系）
                Return True
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Select Case in VB does not fall through, so the empty cases simply leave the block and reach
    ''' Return False. Only "5", "6" and "7" return True.
    ''' </summary>
    Public Function DataKubunSei() As Boolean

        Select Case MidB(JraText, 3, 1)
            Case "1"  '    !    初期値
            Case "2"  '    !    中間発表（第１図日）
            Case "3"  '    !    中間発表（第２図日）
            Case "4"  '    !    中間発表（第３図日以降）
            Case "5"  '    !    確定（第１図日）
                Return True
            Case "6"  '    !    確定発表（第２図日）
                Return True
            Case "7"  '    !    確定発表（第３図日以降）
                Return True
            Case "8"  '    !    発表延期
            Case "A"  '    !    確定発表（単複拡大）
            Case "B"  '    !    中間発表（払戻情報）
            Case "9"  '    !   「0」
            Case "0"  '   ・レース中止による返還
        End Select

        Return False
    End Function

    ''' <summary>
    ''' Same layout as DataKubunSei but wider: codes "2" through "7" return True, and every other
    ''' code falls to Return False.
    ''' </summary>
    Public Function DataKubunFlag() As Boolean

        Select Case MidB(JraText, 3, 1)
            Case "1"  '    !    初期値
            Case "2"  '    !    中間発表（第１図日）
                Return True
            Case "3"  '    !    中間発表（第２図日）
                Return True
            Case "4"  '    !    中間発表（第３図日以降）
                Return True
            Case "5"  '    !    確定（第１図日）
                Return True
            Case "6"  '    !    確定発表（第２図日）
                Return True
            Case "7"  '    !    確定発表（第３図日以降）
                Return True
            Case "8"  '    !    発表延期
            Case "A"  '    !    確定発表（単複拡大）
            Case "B"  '    !    中間発表（払戻情報）
            Case "9"  '    !   「0」
            Case "0"  '   ・レース中止による返還
        End Select

        Return False

    End Function

    ''' <summary>
    ''' Formats positions 4 to 11 as yyyy/mm/dd. This is a different date group from Year, Month and
    ''' Day, which read positions 12 to 19.
    ''' </summary>
    Public Function MakeDate() As String

        Return MidB(JraText, 4, 4) & "/" & MidB(JraText, 8, 2) & "/" & MidB(JraText, 10, 2)

    End Function


    Public Function MakeDate8() As String

        Return MidB(JraText, 4, 8)

    End Function

    Public Function Year() As String
        Return MidB(JraText, 12, 4)
    End Function


    Public Function Month() As String
        Return MidB(JraText, 16, 2)
    End Function


    Public Function Day() As String
        Return MidB(JraText, 18, 2)
    End Function


    Public Function JyoCD() As String
        Return MidB(JraText, 20, 2)
    End Function
    ''' <summary>
    ''' Passes the 2-character code at positions 20 to 21 to Conv_Baba for the display name. BabaNo
    ''' returns the raw code unchanged.
    ''' </summary>
    Public Function Baba() As String
        Return Conv_Baba(JyoCD)
    End Function

    Public Function BabaNo() As String
        Return JyoCD()
    End Function

    Public Function Kaiji() As String
        Return MidB(JraText, 22, 2)
    End Function


    Public Function Nichi() As String
        Return MidB(JraText, 24, 2)
    End Function


    Public Function RaceNo() As String
        Return MidB(JraText, 26, 2)
    End Function

    ''' <summary>
    ''' A blank race number gives 0 instead of an error; any other non-numeric text makes CInt
    ''' throw.
    ''' </summary>
    Public Function Race() As Integer

        strReturn = "0"

        If Trim(RaceNo()) <> "" Then
            strReturn = RaceNo()
        End If

        ' CInt turns a zero-padded "07" into 7, and this integer form is what PatFile passes to
        ' Hex.
        Return CInt(strReturn)

    End Function

    Public Function Tosu() As String
        Return MidB(JraText, 28, 2)

    End Function


    Public Function SyussoTosu() As String
        Return MidB(JraText, 30, 2)
    End Function


    Public Function FuseirituTan() As String
        '  不成立フラグ
        ' The void flags sit at 32–36 and 38–40, and the special-payout flags at 41–45 and 47–49;
        ' positions 37 and 46 are read by no member.
        Return MidB(JraText, 32, 1)

    End Function


    Public Function FuseirituFuk() As String
        '  不成立フラグ

        Return MidB(JraText, 33, 1)
    End Function


    Public Function FuseirituWak() As String
        '  不成立フラグ
        Return MidB(JraText, 34, 1)
    End Function


    Public Function FuseirituUma() As String
        '  不成立フラグ

        Return MidB(JraText, 35, 1)
    End Function


    Public Function FuseirituWide() As String
        '  不成立フラグ
        Return MidB(JraText, 36, 1)
    End Function


    Public Function FuseirituTan2() As String
        '  不成立フラグ
        Return MidB(JraText, 38, 1)
    End Function

    Public Function FuseirituFuk3() As String
        '  不成立フラグ
        Return MidB(JraText, 39, 1)
    End Function


    Public Function FuseirituTan3() As String
        '  不成立フラグ

        Return MidB(JraText, 40, 1)
    End Function

    Public Function TokubaraiTan() As String
        '   特払いフラグ
        Return MidB(JraText, 41, 1)
    End Function

    Public Function TokubaraiFuk() As String
        '   特払いフラグ
        Return MidB(JraText, 42, 1)
    End Function

    Public Function TokubaraiWak() As String
        '   特払いフラグ
        Return MidB(JraText, 43, 1)
    End Function

    Public Function TokubaraiUma() As String
        '   特払いフラグ
        Return MidB(JraText, 44, 1)
    End Function


    Public Function TokubaraiWide() As String
        '   特払いフラグ
        Return MidB(JraText, 45, 1)
    End Function


    Public Function TokubaraiTan2() As String
        '   特払いフラグ
        Return MidB(JraText, 47, 1)
    End Function

    Public Function TokubaraiFuk3() As String
        '   特払いフラグ
        Return MidB(JraText, 48, 1)
    End Function


    Public Function TokubaraiTan3() As String
        '   特払いフラグ
        Return MidB(JraText, 49, 1)
    End Function

    ''' <summary>
    ''' Index9 is 1-based within the 9-character block at 50 to 58, so Henkan(1) reads position 50
    ''' and Henkan(9) reads position 58.
    ''' </summary>
    Public Function Henkan(ByVal Index9 As Integer) As String
        '   返還フラグ
        Dim str As String

        str = MidB(JraText, 50, 9)
        Return MidB(str, Index9, 1)
    End Function


    ''' <summary>
    ''' One flag character per horse in the 28-character block at 59 to 86; HenkanUma(5) reads
    ''' position 59 + 4 = 63.
    ''' </summary>
    Public Function HenkanUma(ByVal Index28 As Integer) As String

        '   返還フラグ
        Dim str As String

        str = MidB(JraText, 59, 28)
        Return MidB(str, Index28, 1)

    End Function

    ''' <summary>
    ''' Eight 1-character flags at 87 to 94, indexed 1 to 8.
    ''' </summary>
    Public Function HenkanWak(ByVal Index8 As Integer) As String

        Dim str As String

        '文字列取得
        str = MidB(JraText, 87, 8)
        Return MidB(str, Index8, 1)

    End Function


    ''' <summary>
    ''' Eight 1-character flags at 95 to 102. This block ends just before the 単勝 section starts at
    ''' 103.
    ''' </summary>
    Public Function HenkanDoWak(ByVal Index8 As Integer) As String
        Dim str As String

        '文字列取得
        str = MidB(JraText, 95, 8)
        Return MidB(str, Index8, 1)

    End Function

    ''' <summary>
    ''' Each 単勝 entry is 13 wide, made of a 2-character number, a 9-character payout and a
    ''' 2-character popularity rank. For Index3 = 2, the number is at 14 to 15, the payout at 16 to
    ''' 24 and the rank at 25 to 26. Three entries × 13 = 39, which matches the slice length.
    ''' </summary>
    Public Function Tan(ByVal Index3 As Integer) As String
        Dim no As String
        ' 単勝（各3レコード）
        no = MidB(strTan, Index3 * 13 - 12, 2)

        ' Both "00" and blanks mark an unused entry, so callers get an empty string instead of a
        ' padded number.
        Select Case no
            Case "00", "  "
                Return ""
            Case Else
                Return StrNumber(no, 2)
        End Select

    End Function


    ''' <summary>
    ''' Unlike Tan, no empty check is made here, so an unused entry's payout is still passed to
    ''' StrNumber as is.
    ''' </summary>
    Public Function TanPay(ByVal Index3 As Integer) As String
        Return StrNumber(MidB(strTan, Index3 * 13 - 10, 9), 9)
    End Function

    Public Function TanNinki(ByVal Index3 As Integer) As String
        Dim ninki As String

        ninki = MidB(strTan, Index3 * 13 - 1, 2)

        Select Case ninki
            Case "00", "  "
                Return ""
            Case Else
                ' Val strips leading zeros ("05" becomes 5), and the numeric result is converted
                ' back to String on return.
                Return Val(ninki)
        End Select

    End Function
    ''' <summary>
    ''' 複勝 uses the same 13-wide layout as 単勝 but with five entries (5 × 13 = 65), so Index5 ranges
    ''' over 1 to 5.
    ''' </summary>
    Public Function Fuk(ByVal Index5 As Integer) As String
        Dim no As String
        ' 複勝（各5レコード）
        no = MidB(strFuk, Index5 * 13 - 12, 2)

        Select Case no
            Case "00", "  "
                Return ""
            Case Else
                Return StrNumber(no, 2)
        End Select

    End Function


    Public Function FukPay(ByVal Index5 As Integer) As String
        Return StrNumber(MidB(strFuk, Index5 * 13 - 10, 9), 9)
    End Function
    Public Function FukNinki(ByVal Index5 As Integer) As String
        Dim no As String
        ' ninki（各5レコード）
        no = MidB(strFuk, Index5 * 13 - 1, 2)

        Select Case no
            Case "00", "  "
                Return ""
            Case Else
                Return Val(no)
        End Select

    End Function

    ''' <summary>
    ''' Only the first frame is tested for emptiness; when it is present, the pair is joined with
    ''' "-", for example "3-5".
    ''' </summary>
    Public Function Wak(ByVal Index3 As Integer) As String
        If Wak1(Index3) = "" Then
            Return ""
        End If

        Return Wak1(Index3) & "-" & Wak2(Index3)
    End Function

    ''' <summary>
    ''' Frame numbers are one character wide, at 13 × Index3 − 12, and Wak2's frame follows
    ''' immediately at 13 × Index3 − 11. The payout and rank keep the same 13-wide positions as 単勝.
    ''' </summary>
    Public Function Wak1(ByVal Index3 As Integer) As String
        Dim no As String
        ' 枠連（各3レコード）
        no = MidB(strWak, Index3 * 13 - 12, 1)

        Select Case no
            Case "0", " "
                Return ""
            Case Else
                Return StrNumber(no, 2)
        End Select

    End Function

    Public Function Wak2(ByVal Index3 As Integer) As String
        Dim no As String

        ' 枠連（各3レコード）
        no = MidB(strWak, Index3 * 13 - 11, 1)

        Select Case no
            Case "0", " "
                Return ""
            Case Else
                Return StrNumber(no, 2)
        End Select

    End Function

    ''' <summary>
    ''' For Index3 = 1 the payout is at 3 to 11; the 2-character rank then sits at 12 to 13.
    ''' </summary>
    Public Function WakPay(ByVal Index3 As Integer) As String
        Return StrNumber(MidB(strWak, Index3 * 13 - 10, 9), 9)

    End Function

    Public Function WakNinki(ByVal Index3 As Integer) As String

        Dim no As String
        ' ninki（各3レコード）
        no = MidB(strWak, Index3 * 13 - 1, 2)

        Select Case no
            Case "00", "  "
                Return ""
            Case Else
                Return Val(no)
        End Select

    End Function

    ''' <summary>
    ''' A quinella pair is joined with "-" because the order of the two horses does not matter;
    ''' compare UmaTan, which uses "&gt;".
    ''' </summary>
    Public Function Uma(ByVal Index3 As Integer) As String
        If Uma1(Index3) = "" Then
            Return ""
        End If
        Return Uma1(Index3) & "-" & Uma2(Index3)
    End Function

    ''' <summary>
    ''' Entries here are 16 wide: two 2-character horse numbers, a 9-character payout and a
    ''' 3-character rank. For Index3 = 1, these sit at 1 to 2, 3 to 4, 5 to 13 and 14 to 16. Three
    ''' entries × 16 = 48.
    ''' </summary>
    Public Function Uma1(ByVal Index3 As Integer) As String
        Dim no As String

        ' 馬連（各3レコード）
        no = MidB(strUma, Index3 * 16 - 15, 2)

        Select Case no
            Case "00", "  "
                Return ""
            Case Else
                Return StrNumber(no, 2)
        End Select

    End Function

    Public Function Uma2(ByVal Index3 As Integer) As String
        Dim no As String
        ' 馬連（各3レコード）
        no = MidB(strUma, Index3 * 16 - 13, 2)

        Select Case no
            Case "00", "  "
                Return ""
            Case Else
                Return StrNumber(no, 2)
        End Select

    End Function


    Public Function UmaPay(ByVal Index3 As Integer) As String
        Return StrNumber(MidB(strUma, Index3 * 16 - 11, 9), 9)

    End Function

    ''' <summary>
    ''' The rank is 3 characters wide here, so the empty markers are "000" and three spaces rather
    ''' than the 2-character forms.
    ''' </summary>
    Public Function UmaNinki(ByVal Index3 As Integer) As String
        Dim no As String
        ' ninki（各3レコード）
        no = MidB(strUma, Index3 * 16 - 2, 3)

        Select Case no
            Case "000", "   "
                Return ""
            Case Else
                Return Val(no)
        End Select

    End Function


    ''' <summary>
    ''' ワイド reuses the 16-wide layout with seven entries (7 × 16 = 112), so Index7 ranges over 1 to
    ''' 7.
    ''' </summary>
    Public Function Wide(ByVal Index7 As Integer) As String
        If Wide1(Index7) = "" Then
            Return ""
        End If
        Return Wide1(Index7) & "-" & Wide2(Index7)
    End Function

    Public Function Wide1(ByVal Index7 As Integer) As String
        Dim no As String

        ' ワイド（各7レコード）
        no = MidB(strWide, Index7 * 16 - 15, 2)

        Select Case no
            Case "00", "  "
                Return ""
            Case Else
                Return StrNumber(no, 2)
        End Select

    End Function

    Public Function Wide2(ByVal Index7 As Integer) As String
        Dim no As String

        ' ワイド（各7レコード）
        no = MidB(strWide, Index7 * 16 - 13, 2)

        Select Case no
            Case "00", "  "
                Return ""
            Case Else
                Return StrNumber(no, 2)
        End Select

    End Function

    Public Function WidePay(ByVal Index7 As Integer) As String

        Return StrNumber(MidB(strWide, Index7 * 16 - 11, 9), 9)

    End Function

    Public Function WideNinki(ByVal Index7 As Integer) As String

        Dim no As String
        ' ninki（各7レコード）
        no = MidB(strWide, Index7 * 16 - 2, 3)

        Select Case no
            Case "000", "   "
                Return ""
            Case Else
                Return Val(no)
        End Select

    End Function


    ''' <summary>
    ''' The "&gt;" separator marks finishing order, for example "4&gt;11"; the result is empty when
    ''' the first horse is missing.
    ''' </summary>
    Public Function UmaTan(ByVal Index6 As Integer) As String

        If UmaTan1(Index6) = "" Then
            Return ""
        End If

        Return UmaTan1(Index6) & ">" & UmaTan2(Index6)

    End Function
    ''' <summary>
    ''' Same 16-wide layout as 馬連 with six entries (6 × 16 = 96).
    ''' </summary>
    Public Function UmaTan1(ByVal Index6 As Integer) As String
        Dim no As String

        ' 馬単（各6レコード）
        no = MidB(strUmaTan, Index6 * 16 - 15, 2)

        Select Case no
            Case "00", "  "
                Return ""
            Case Else
                Return StrNumber(no, 2)
        End Select

    End Function

    Public Function UmaTan2(ByVal Index6 As Integer) As String
        Dim no As String

        ' 馬単（各6レコード）
        no = MidB(strUmaTan, Index6 * 16 - 13, 2)

        Select Case no
            Case "00", "  "
                Return ""
            Case Else
                Return StrNumber(no, 2)
        End Select

    End Function

    Public Function UmaTanPay(ByVal Index6 As Integer) As String

        Return StrNumber(MidB(strUmaTan, Index6 * 16 - 11, 9), 9)

    End Function

    Public Function UmaTanNinki(ByVal Index6 As Integer) As String
        Dim no As String
        ' ninki（各6レコード）
        no = MidB(strUmaTan, Index6 * 16 - 2, 3)

        Select Case no
            Case "000", "   "
                Return ""
            Case Else
                Return Val(no)
        End Select

    End Function


    ''' <summary>
    ''' Joins three horse numbers with "-"; only the first is checked, so a missing second or third
    ''' number leaves an empty part, such as "2--".
    ''' </summary>
    Public Function SanFuk(ByVal Index3 As Integer) As String
        If SanFuk1(Index3) = "" Then
            Return ""
        End If
        Return SanFuk1(Index3) & "-" & SanFuk2(Index3) & "-" & SanFuk3(Index3)

    End Function
    ''' <summary>
    ''' Entries are 18 wide: three 2-character horse numbers, a 9-character payout and a 3-character
    ''' rank. For Index3 = 2, these sit at 19, 21, 23, 25 to 33 and 34 to 36. Three entries × 18 =
    ''' 54.
    ''' </summary>
    Public Function SanFuk1(ByVal Index3 As Integer) As String
        Dim no As String

        ' 三連複（各3レコード）
        no = MidB(strSanFuk, Index3 * 18 - 17, 2)

        Select Case no
            Case "00", "  "
                Return ""
            Case Else
                Return StrNumber(no, 2)
        End Select

    End Function

    Public Function SanFuk2(ByVal Index3 As Integer) As String
        Dim no As String
        ' 三連複（各3レコード）
        no = MidB(strSanFuk, Index3 * 18 - 15, 2)

        Select Case no
            Case "00", "  "
                Return ""
            Case Else
                Return StrNumber(no, 2)
        End Select

    End Function

    Public Function SanFuk3(ByVal Index3 As Integer) As String
        Dim no As String
        ' 三連複（各3レコード）
        no = MidB(strSanFuk, Index3 * 18 - 13, 2)

        Select Case no
            Case "00", "  "
                Return ""
            Case Else
                Return StrNumber(no, 2)
        End Select

    End Function


    Public Function SanFukPay(ByVal Index3 As Integer) As String
        Return StrNumber(MidB(strSanFuk, Index3 * 18 - 11, 9), 9)

    End Function

    Public Function SanFukNinki(ByVal Index3 As Integer) As String
        Dim no As String
        ' ninki（各3レコード）
        no = MidB(strSanFuk, Index3 * 18 - 2, 3)

        Select Case no
            Case "000", "   "
                Return ""
            Case Else
                Return Val(no)
        End Select

    End Function


    ''' <summary>
    ''' Joins three horses with "&gt;" in finishing order, for example "1&gt;5&gt;9", and returns
    ''' empty when the first horse is missing.
    ''' </summary>
    Public Function SanTan(ByVal Index6 As Integer) As String

        If SanTan1(Index6) = "" Then
            Return ""
        End If

        Return SanTan1(Index6) & ">" & SanTan2(Index6) & ">" & SanTan3(Index6)

    End Function

    ''' <summary>
    ''' Entries are 19 wide because the rank takes 4 characters: the horses sit at 1, 3 and 5, the
    ''' payout at 7 to 15 and the rank at 16 to 19 for Index6 = 1. Six entries × 19 = 114.
    ''' </summary>
    Public Function SanTan1(ByVal Index6 As Integer) As String
        Dim no As String

        ' 三連単（各6レコード）
        no = MidB(strSanTan, Index6 * 19 - 18, 2)

        Select Case no
            Case "00", "  "
                Return ""
            Case Else
                Return StrNumber(no, 2)
        End Select

    End Function


    Public Function SanTan2(ByVal Index6 As Integer) As String
        Dim no As String

        ' 三連単（各6レコード）
        no = MidB(strSanTan, Index6 * 19 - 16, 2)

        Select Case no
            Case "00", "  "
                Return ""
            Case Else
                Return StrNumber(no, 2)
        End Select

    End Function

    Public Function SanTan3(ByVal Index6 As Integer) As String
        Dim no As String

        ' 三連単（各6レコード）
        no = MidB(strSanTan, Index6 * 19 - 14, 2)

        Select Case no
            Case "00", "  "
                Return ""
            Case Else
                Return StrNumber(no, 2)
        End Select

    End Function

    Public Function SanTanPay(ByVal Index6 As Integer) As String

        Return StrNumber(MidB(strSanTan, Index6 * 19 - 12, 9), 9)

    End Function

    ''' <summary>
    ''' The 4-character rank means the empty markers are "0000" and four spaces, and Val turns, for
    ''' example, "0123" into 123.
    ''' </summary>
    Public Function SanTanNinki(ByVal Index6 As Integer) As String
        Dim no As String
        ' ninki（各6レコード）
        no = MidB(strSanTan, Index6 * 19 - 3, 4)

        Select Case no
            Case "0000", "    "
                Return ""
            Case Else
                Return Val(no)
        End Select

    End Function

End Class
