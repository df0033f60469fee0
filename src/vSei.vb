''' <summary>
''' Loads text records from a file and exposes fields of the current record as strings read at fixed
''' 1-based start positions and lengths through MidB, so callers open a file, then select a record,
''' then call accessors. Jv_Open splits a file into non-blank lines kept in a 1-based array, with
''' Count as the last index, while Jv_Open_AUTO takes the whole file as the current record. Jv_READ
''' copies one stored line into JraText, the shared state every accessor reads. Several accessors
''' build on others, such as DateBabaRace joining the date with JyoCD and RaceNo, or BataiZogen
''' combining weight with Zogen, ZogenFugo and ZogenSa.
''' </summary>
Public Class vSei

    ''' <summary>
    ''' Current record text that every accessor slices; it stays the same until the next
    ''' Jv_Open_AUTO or Jv_READ replaces it.
    ''' </summary>
    Dim JraText As String

    ''' <summary>
    ''' Non-blank lines from Jv_Open, stored at indexes 1 to kz; ReDim also creates index 0, but
    ''' nothing is ever written there.
    ''' </summary>
    Dim strData() As String
    ''' <summary>
    ''' Number of stored lines and the highest index Jv_READ accepts; only Jv_Open resets it.
    ''' </summary>
    Dim kz As Integer
    ''' <summary>
    ''' Set True by a successful open; it guards Jv_READ and Jv_Close and is the value FileExists
    ''' reports.
    ''' </summary>
    Dim JraFile As Boolean
    Dim strReturn As String

    ''' <summary>
    ''' Reads the entire file in one piece into JraText, so the whole content becomes the current
    ''' record and strData and kz are left untouched. If the path does not exist, JraText keeps its
    ''' previous value and JraFile stays False.
    ''' </summary>
    Public Sub Jv_Open_AUTO(ByVal Yomi As String)
        JraFile = False
        If System.IO.File.Exists(Yomi) = True Then

            ' Decodes with the system default encoding, the same one Jv_Open uses.
            Dim fileReader1 As New System.IO.StreamReader(Yomi, System.Text.Encoding.Default)
            JraText = fileReader1.ReadToEnd()
            fileReader1.Close()

            JraFile = True
        End If
    End Sub

    ''' <summary>
    ''' Stores each non-blank line as a separate record; lines that are empty after Trim are
    ''' skipped. For example, a three-line file with one blank line gives Count 2, with records at
    ''' indexes 1 and 2. A missing file leaves kz at 0 and JraFile False.
    ''' </summary>
    Public Sub Jv_Open(ByVal Yomi As String)
        kz = 0
        JraFile = False
        If System.IO.File.Exists(Yomi) = True Then

            Dim fileReader As New System.IO.StreamReader(Yomi, System.Text.Encoding.Default)

            ' Peek returns -1 at the end of the stream, which ends the loop after the last line.
            Do While fileReader.Peek() <> -1
                Dim sr As String = fileReader.ReadLine()
                If sr.Trim <> "" Then
                    kz = kz + 1
                    ' Grows the array by one slot for each kept line while keeping the earlier
                    ' entries, so index kz always holds the newest line.
                    ReDim Preserve strData(kz)
                    strData(kz) = sr
                End If
            Loop
            fileReader.Close()

            JraFile = True
        End If
    End Sub

    ''' <summary>
    ''' Makes stored line Index the current record; valid indexes run from 1 to Count, and an index
    ''' past Count raises an out-of-range error. Does nothing when no file was opened.
    ''' </summary>
    Public Sub Jv_READ(ByVal Index As Integer)
        If JraFile = False Then Exit Sub
        JraText = strData(Index)
    End Sub

    ''' <summary>
    ''' Releases the stored lines and clears JraFile, so Jv_READ does nothing until the next open.
    ''' </summary>
    Public Sub Jv_Close()
        If JraFile = False Then Exit Sub
        Erase strData
        strData = Nothing
        JraFile = False
    End Sub

    Public Function Count() As Integer
        Return kz
    End Function

    Public Function FileExists() As Boolean
        FileExists = JraFile
    End Function


    ''' <summary>
    ''' Joins Year, Month and Day with no separators into an eight-character year-month-day string;
    ''' JvDate uses the same fields with slashes.
    ''' </summary>
    Public Function Date8() As String
        Date8 = Year() & Month() & Day()
    End Function

    Public Function JvDate() As String
        JvDate = Year() & "/" & Month() & "/" & Day()
    End Function


    ''' <summary>
    ''' Key made of the date, then the two-character JyoCD and RaceNo, giving twelve characters when
    ''' every field is filled.
    ''' </summary>
    Public Function DateBabaRace() As String
        DateBabaRace = Year() & Month() & Day() & BabaNo() & RaceNo()
    End Function

    Public Function Spec() As String
        Spec = MidB(JraText, 1, 2)
    End Function

    Public Function DataKubun() As String
        DataKubun = MidB(JraText, 3, 1)
    End Function

    ''' <summary>
    ''' True only for codes 7, A and B; every other code, unlisted ones included, gives False.
    ''' </summary>
    Public Function DataKubunKakutei() As Boolean
        Select Case DataKubun()
            Case "7" 'レースの確定時
                DataKubunKakutei = True
            Case "A" '最終確定後の重賞成績
                DataKubunKakutei = True
            Case "B" '出走馬名表削除
                DataKubunKakutei = True
            Case Else
                DataKubunKakutei = False
        End Select
    End Function

    ''' <summary>
    ''' In VB an empty Case branch does nothing, so only codes 5, 6 and 7 return True and every
    ''' other code keeps the initial False.
    ''' </summary>
    Public Function DataKubunSei() As Boolean
        DataKubunSei = False
        Select Case DataKubun()
            Case "1" '出走馬名表
            Case "2" '前日最終オッズ
            Case "3" '当日時系列オッズ
            Case "4" 'ＤＭ
            Case "5" '結果
                DataKubunSei = True
            Case "6" '加工データ
                DataKubunSei = True
            Case "7" 'レースの確定時
                DataKubunSei = True
            Case "8" '出走馬名表（Ｈ６以前）
            Case "A" '最終確定後の重賞成績
            Case "B" '出走馬名表削除
            Case "9" '未使用
            Case "0" '未使用
        End Select
    End Function

    ''' <summary>
    ''' True for codes 2 through 7; codes 1, 8, 9, 0, A, B and any unlisted code keep False.
    ''' </summary>
    Public Function DataKubunFlag() As Boolean
        DataKubunFlag = False
        Select Case DataKubun()
            Case "1" '出走馬名表
            Case "2" '前日最終オッズ
                DataKubunFlag = True
            Case "3" '当日時系列オッズ
                DataKubunFlag = True
            Case "4" 'ＤＭ
                DataKubunFlag = True
            Case "5" '結果
                DataKubunFlag = True
            Case "6" '加工データ
                DataKubunFlag = True
            Case "7" 'レースの確定時
                DataKubunFlag = True
            Case "8" '出走馬名表（Ｈ６以前）
            Case "A" '最終確定後の重賞成績
            Case "B" '出走馬名表削除
            Case "9" '未使用
            Case "0" '未使用
        End Select
    End Function


    ''' <summary>
    ''' Reads a date at positions 4 to 11 and puts slashes after the first four and the next two
    ''' characters. This is separate from the date that Year, Month and Day read at positions 12 to
    ''' 19.
    ''' </summary>
    Public Function MakeDate() As String
        MakeDate = MidB(JraText, 4, 4) & "/" & MidB(JraText, 8, 2) & "/" & _
                   MidB(JraText, 10, 2)
    End Function

    Public Function MakeDate8() As String
        MakeDate8 = MidB(JraText, 4, 8)
    End Function

    Public Function Year() As String
        Return MidB(JraText, 12, 4)
    End Function

    Public Function Month() As String
        Month = MidB(JraText, 16, 2)
    End Function

    Public Function Day() As String
        Day = MidB(JraText, 18, 2)
    End Function

    Public Function JyoCD() As String
        JyoCD = MidB(JraText, 20, 2)
    End Function

    Public Function Baba() As String
        Baba = Conv_Baba(JyoCD)
    End Function

    Public Function BabaNo() As String
        BabaNo = JyoCD()
    End Function

    Public Function Kaiji() As String
        Kaiji = MidB(JraText, 22, 2)
    End Function

    Public Function Nichi() As String
        Nichi = MidB(JraText, 24, 2)
    End Function

    Public Function RaceNo() As String
        RaceNo = MidB(JraText, 26, 2)
    End Function

    ''' <summary>
    ''' A blank RaceNo becomes 0, so CInt never receives empty text; other non-numeric text would
    ''' still fail in CInt.
    ''' </summary>
    Public Function Race() As Integer
        strReturn = "0"
        If Trim(RaceNo) <> "" Then
            strReturn = RaceNo()
        End If
        Race = CInt(strReturn)
    End Function

    Public Function Wak() As String
        Wak = MidB(JraText, 28, 1)
    End Function

    ''' <summary>
    ''' Val drops leading zeros, so UmaNo "05" becomes "5".
    ''' </summary>
    Public Function Uma() As String
        Uma = CStr(Val(UmaNo()))
    End Function

    Public Function UmaNo() As String
        UmaNo = MidB(JraText, 29, 2)
    End Function

    Public Function KettoNo() As String
        KettoNo = MidB(JraText, 31, 10)
    End Function

    Public Function Bamei() As String
        Bamei = MidB(JraText, 41, 36).Trim
    End Function

    Public Function UmaKigo() As String
        UmaKigo = Conv_Uma_Kigo(MidB(JraText, 77, 2))
    End Function

    Public Function Sex() As String
        Sex = Conv_Sex(MidB(JraText, 79, 1))
    End Function

    Public Function Hinsyu() As String
        Hinsyu = Conv_Hinsyu(MidB(JraText, 80, 1))
    End Function

    Public Function Keiro() As String
        Keiro = Conv_Keiro(MidB(JraText, 81, 2))
    End Function

    Public Function Age() As String
        Age = StrNumber(MidB(JraText, 83, 2), 2)
    End Function

    Public Function Tozai() As String
        Tozai = Conv_Tozai(MidB(JraText, 85, 1))
    End Function

    ''' <summary>
    ''' Reads the same character as Tozai but maps it straight to a place name; 0 and unknown codes
    ''' give empty text.
    ''' </summary>
    Public Function Syozoku() As String
        Select Case MidB(JraText, 85, 1)
            Case "0" : Return ""
            Case "1" : Return "美浦"
            Case "2" : Return "栗東"
            Case "3" : Return "地方"
            Case "4" : Return "外国"
            Case Else : Return ""
        End Select
    End Function

    Public Function ChokCode() As String
        ChokCode = MidB(JraText, 86, 5)
    End Function

    Public Function Chok() As String
        Chok = MidB(JraText, 91, 8).Trim
    End Function

    Public Function BanusiCode() As String
        BanusiCode = MidB(JraText, 99, 6)
    End Function

    Public Function Banusi() As String
        Banusi = MidB(JraText, 105, 64).Trim
    End Function

    Public Function Fukusyoku() As String
        Fukusyoku = MidB(JraText, 169, 60)
    End Function

    ''' <summary>
    ''' Inserts a decimal point before the last digit of the three-character field, so "550" becomes
    ''' "55.0".
    ''' </summary>
    Public Function Futan() As String
        Futan = MidB(JraText, 289, 3)
        Futan = Left(Futan, 2) & "." & Right(Futan, 1)
    End Function

    ''' <summary>
    ''' Works on Futan's formatted text, whose last character is the tenths digit. "55.0" gives only
    ''' "55" in full-width digits through StrConv, while "54.5" is rebuilt as "54.5".
    ''' </summary>
    Public Function FutanW() As String
        Select Case Right(Futan, 1)

            Case "0" : Return StrConv(Left(Futan, 2), vbWide)
            Case Else : Return Left(Futan, 2) & "." & Right(Futan, 1)
        End Select
    End Function

    Public Function FutanBefore() As String
        FutanBefore = MidB(JraText, 292, 3)
    End Function

    ''' <summary>
    ''' Code 0 gives a single space rather than empty text, code 1 gives B, and any other code gives
    ''' empty text.
    ''' </summary>
    Public Function Blinker() As String
        Select Case MidB(JraText, 295, 1)
            Case "0" : Return Space(1)
            Case "1" : Return "B"
            Case Else : Return ""
        End Select
    End Function


    Public Function KisiCode() As String
        KisiCode = MidB(JraText, 297, 5)
    End Function

    Public Function KisiCodeBefore() As String
        KisiCodeBefore = MidB(JraText, 302, 5)
    End Function

    Public Function Kisi() As String
        Kisi = MidB(JraText, 307, 8).Trim
    End Function

    Public Function KisiBefore() As String
        KisiBefore = MidB(JraText, 315, 8).Trim
    End Function

    ''' <summary>
    ''' Code 0 gives two spaces, codes 1 to 3 give a mark, and unknown codes give empty text.
    ''' </summary>
    Public Function Minarai() As String
        Select Case MidB(JraText, 323, 1)
            Case "0" : Return Space(2)
            Case "1" : Return "☆"
            Case "2" : Return "△"
            Case "3" : Return "▲"
            Case Else : Return ""
        End Select
    End Function

    Public Function MinaraiBefore() As String
        MinaraiBefore = Conv_Minarai(MidB(JraText, 324, 1))
    End Function

    ''' <summary>
    ''' A blank field gives empty text, 000 gives three spaces and 999 gives a fixed marker; any
    ''' other value comes back as the raw three characters already assigned to the function name.
    ''' </summary>
    Public Function Batai() As String
        Batai = MidB(JraText, 325, 3)
        Select Case Batai
            Case "   " : Return ""
            Case "000" : Return Space(3)
            Case "999" : Return "不 "
        End Select
    End Function

    ''' <summary>
    ''' Any character other than "-", a blank included, counts as "+".
    ''' </summary>
    Public Function ZogenFugo() As String
        Select Case MidB(JraText, 328, 1)
            Case "-" : ZogenFugo = "-"
            Case Else : ZogenFugo = "+"
        End Select
    End Function

    ''' <summary>
    ''' Blank and 999 both give empty text; other values come back raw, with their leading zeros.
    ''' </summary>
    Public Function ZogenSa() As String
        ZogenSa = MidB(JraText, 329, 3)
        Select Case ZogenSa
            Case "   " : Return ""
            Case "999" : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Builds a signed change: sign "-" with field "008" gives "-" &amp; Val("008") = "-8", which
    ''' is then passed to StrMoji with width 3.
    ''' </summary>
    Public Function Zogen() As String
        Select Case MidB(JraText, 329, 3)
            Case "   " : Return ""
            Case "999" : Return ""
            Case Else : Return StrMoji(ZogenFugo() & Val(ZogenSa()), 3)
        End Select
    End Function

    ''' <summary>
    ''' Gives the raw weight, then the unit sign, then Zogen's result. Unlike Batai, 000 gives empty
    ''' text here.
    ''' </summary>
    Public Function BataiZogen() As String
        Select Case MidB(JraText, 325, 3)
            Case "   " : Return ""
            Case "000" : Return ""
            Case "999" : Return "計量不能"
            Case Else : Return MidB(JraText, 325, 3) & "㌔" & Zogen()
        End Select
    End Function

    Public Function IjoCD() As String
        IjoCD = MidB(JraText, 332, 1)
    End Function

    Public Function Ijo() As String
        Ijo = Conv_Ijo(IjoCD())
    End Function

    ''' <summary>
    ''' Short form of the IjoCD code that Ijo4 spells out in full; codes outside 0 to 7 keep the
    ''' initial empty string.
    ''' </summary>
    Public Function IjoRyaku() As String
        IjoRyaku = ""
        Select Case IjoCD()
            Case "0" : Return ""
            Case "1" : Return "取消"
            Case "2" : Return "発除"
            Case "3" : Return "競除"
            Case "4" : Return "中止"
            Case "5" : Return "失格"
            Case "6" : Return "再騎"
            Case "7" : Return "降着"
        End Select
    End Function

    Public Function Ijo4() As String
        Ijo4 = ""
        Select Case IjoCD()
            Case "0" : Return ""
            Case "1" : Return "出走取消"
            Case "2" : Return "発走除外"
            Case "3" : Return "競走除外"
            Case "4" : Return "競走中止"
            Case "5" : Return "失格"
            Case "6" : Return "落馬再騎乗"
            Case "7" : Return "降着"
        End Select
    End Function

    ''' <summary>
    ''' Val turns "03" into 3, which is returned as the text "3"; blank and 00 give empty text.
    ''' </summary>
    Public Function ChakuNyusen() As String
        Select Case MidB(JraText, 333, 2)
            Case "  " : Return ""   'パラメーター02時
            Case "00" : Return ""   'パラメータ04～06時
            Case Else : Return Val(MidB(JraText, 333, 2))
        End Select
    End Function

    ''' <summary>
    ''' 00 returns a fixed label instead of a number.
    ''' </summary>
    Public Function ChakuKakutei() As String
        Select Case MidB(JraText, 335, 2)
            Case "  " : Return ""   'パラメータ０２時
            Case "00" : Return "ﾄﾘｹｼ"   'パラメータ３時
            Case Else : Return Val(MidB(JraText, 335, 2))
        End Select
    End Function

    ''' <summary>
    ''' For 00 the text comes from IjoRyaku, so it depends on IjoCD.
    ''' </summary>
    Public Function ChakuKakuteiRyaku() As String
        Select Case MidB(JraText, 335, 2)
            Case "  " : Return ""   'パラメータ０２時
            Case "00" : Return IjoRyaku()   'パラメータ３時
            Case Else : Return Val(MidB(JraText, 335, 2))
        End Select
    End Function

    Public Function Dochaku() As String
        Dochaku = MidB(JraText, 337, 1)
    End Function

    Public Function DochakuTosu() As String
        DochakuTosu = MidB(JraText, 338, 1)
    End Function

    ''' <summary>
    ''' Reads four digits as minutes, two seconds digits and a tenth, so "1345" becomes "1:34.5".
    ''' "0000" gives six spaces, the same width as a formatted time.
    ''' </summary>
    Public Function Time() As String
        Dim Ti As String = MidB(JraText, 339, 4)
        Select Case Ti
            Case "0000" : Time = Space(6)
            Case Else : Time = Left(Ti, 1) & ":" & Mid(Ti, 2, 2) & "." & Right(Ti, 1)
        End Select
    End Function

    Public Function Time4() As String
        Time4 = MidB(JraText, 339, 4)
    End Function

    Public Function Chakusa() As String
        Chakusa = Conv_Chakusa(MidB(JraText, 343, 3))
    End Function
    Public Function Chakusa1() As String
        Chakusa1 = Conv_Chakusa(MidB(JraText, 346, 3))
    End Function
    Public Function Chakusa2() As String
        Chakusa2 = Conv_Chakusa(MidB(JraText, 349, 3))
    End Function

    ''' <summary>
    ''' Four two-character slots start at position 352, and Index4 from 1 to 4 picks the slot
    ''' starting at Index4*2-1. For example, Index4 3 reads characters 5 and 6; "00" gives empty
    ''' text.
    ''' </summary>
    Public Function Corner(ByVal Index4 As Integer) As String
        Dim K As String
        K = MidB(JraText, 352, 8)
        Corner = MidB(K, Index4 * 2 - 1, 2)
        If Corner = "00" Then Corner = ""
    End Function

    ''' <summary>
    ''' Four digits with one implied decimal: the first three go through StrNumber with width 3 and
    ''' the last becomes the tenth. "0000" gives five spaces.
    ''' </summary>
    Public Function Odds() As String
        Dim O As String
        O = MidB(JraText, 360, 4)
        Select Case O
            Case "0000" : Return Space(5)   'パラメータ０２時
            Case Else : Return StrNumber(Left(O, 3), 3) & "." & Right(O, 1)   'パラメータ２時
        End Select
    End Function

    ''' <summary>
    ''' Val strips leading zeros; 00 gives empty text.
    ''' </summary>
    Public Function Ninki() As String
        Dim N As String
        N = MidB(JraText, 364, 2)
        Select Case N
            Case "00" : Return ""   'パラメータ０２時
            Case Else : Return Val(N)
        End Select
    End Function

    ''' <summary>
    ''' Keeps only the first six of the eight characters at position 366; Fukasyokin does the same
    ''' at position 374.
    ''' </summary>
    Public Function Honsyokin() As String
        Honsyokin = Left(MidB(JraText, 366, 8), 6)
    End Function

    Public Function Fukasyokin() As String
        Fukasyokin = Left(MidB(JraText, 374, 8), 6)
    End Function

    ''' <summary>
    ''' Three digits with one implied decimal, so "365" becomes "36.5"; 000 and 999 give four
    ''' spaces. HaronTimeL3 follows the same rule at position 391.
    ''' </summary>
    Public Function HaronTimeL4() As String
        Dim T As String
        T = MidB(JraText, 388, 3)
        Select Case T
            Case "", "000", "999" : Return Space(4)   'パラメータ０２時
            Case Else : Return Left(T, 2) & "." & Right(T, 1)   'パラメータ２時
        End Select
    End Function
    Public Function HaronTimeL3() As String
        Dim T As String
        T = MidB(JraText, 391, 3)
        Select Case T
            Case "", "000", "999" : Return Space(4)   'パラメータ０２時
            Case Else : Return Left(T, 2) & "." & Right(T, 1)   'パラメータ２時
        End Select
    End Function

    ''' <summary>
    ''' The 138-character block at position 394 holds three 46-character entries. Entry Index3
    ''' starts at Index3*46-45, so entries 1, 2 and 3 begin at 1, 47 and 93, each with a
    ''' 10-character code first.
    ''' </summary>
    Public Function ChakuWinKettoNo(ByVal Index3 As Integer) As String
        Dim K As String
        K = MidB(JraText, 394, 138)
        ChakuWinKettoNo = MidB(K, Index3 * 46 - 45, 10)
    End Function

    ''' <summary>
    ''' The name follows the code in each entry: it starts at Index3*46-35 (11, 57 or 103) and runs
    ''' 36 characters.
    ''' </summary>
    Public Function ChakuWinName(ByVal Index3 As Integer) As String
        Dim K As String
        K = MidB(JraText, 394, 138)
        ChakuWinName = MidB(K, Index3 * 46 - 35, 36).Trim
    End Function

    ''' <summary>
    ''' Reads a sign, two digits and a tenth. "+012" gives "+" &amp; Val("01") = "+1", passed
    ''' through StrMoji with width 3, then ".2". A field without a leading sign gives five spaces.
    ''' </summary>
    Public Function TimeDiff() As String
        TimeDiff = MidB(JraText, 532, 4)
        Select Case Left(TimeDiff, 1)
            Case "-", "+" : TimeDiff = StrMoji(Left(TimeDiff, 1) & Val(Mid(TimeDiff, 2, 2)), 3) & "." & Right(TimeDiff, 1)   'パラメータ０２時
            Case Else : TimeDiff = Space(5)   'パラメータ２時
        End Select
    End Function

    Public Function Record() As String
        Select Case MidB(JraText, 536, 1)
            Case "0" : Return ""
            Case "1" : Return "基準タイム"
            Case "2" : Return "コースレコード"
            Case Else : Return ""
        End Select
    End Function

    Public Function DataMining() As String
        Select Case MidB(JraText, 537, 1)
            Case "1" : Return "前日"
            Case "2" : Return "当日"
            Case "3" : Return "直前"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Splits five digits into groups of 1, 2 and 2 with dots between, so "13452" becomes
    ''' "1.34.52"; 00000 and 99999 give empty text.
    ''' </summary>
    Public Function DataMiningTime() As String
        Dim D As String
        D = MidB(JraText, 538, 5)
        Select Case D
            Case "", "00000", "99999" : Return ""
            Case Else : Return Left(D, 1) & "." & Mid(D, 2, 2) & "." & Right(D, 2)
        End Select
    End Function

    ''' <summary>
    ''' Splits four digits into two whole and two decimal digits, so "0125" becomes "01.25" with the
    ''' leading zero kept. DataMiningGosaM does the same at position 547.
    ''' </summary>
    Public Function DataMiningGosaP() As String
        Dim D As String
        D = MidB(JraText, 543, 4)
        Select Case D
            Case "", "0000", "9999" : Return ""
            Case Else : Return Left(D, 2) & "." & Right(D, 2)
        End Select
    End Function
    Public Function DataMiningGosaM() As String
        Dim D As String
        D = MidB(JraText, 547, 4)
        Select Case D
            Case "", "0000", "9999" : Return ""
            Case Else : Return Left(D, 2) & "." & Right(D, 2)
        End Select
    End Function

    ''' <summary>
    ''' Returns the raw two characters, except 00, which gives empty text.
    ''' </summary>
    Public Function DataMiningRank() As String
        DataMiningRank = MidB(JraText, 551, 2)
        Select Case DataMiningRank
            Case "00" : Return ""
            Case Else : Return DataMiningRank
        End Select
    End Function

    ''' <summary>
    ''' Code 0 and unknown codes give two spaces.
    ''' </summary>
    Public Function Kyakusitu() As String
        Select Case MidB(JraText, 553, 1)
            Case "0" : Return "  "
            Case "1" : Return "逃"
            Case "2" : Return "先"
            Case "3" : Return "差"
            Case "4" : Return "追"
            Case Else : Return "  "
        End Select
    End Function

    ''' <summary>
    ''' Maps a number from 0 to 8 to a colour, with 0 sharing the colour of 8; values outside 0 to 8
    ''' raise an index error. The table is rebuilt on every call.
    ''' </summary>
    Public Function WakColor(ByVal No1 As Integer) As Color
        Dim AC(8) As Color
        AC(1) = Color.White
        AC(2) = Color.FromArgb(64, 64, 64)
        AC(3) = Color.Red
        AC(4) = Color.Blue
        AC(5) = Color.Yellow
        AC(6) = Color.Green
        AC(7) = Color.FromArgb(255, 128, 0)
        AC(8) = Color.FromArgb(255, 192, 192)
        AC(0) = Color.FromArgb(255, 192, 192)
        Return AC(No1)
    End Function

    ''' <summary>
    ''' Text colour for a WakColor background: white for entries 2 to 4, which are dark grey, red
    ''' and blue, and black for every other number.
    ''' </summary>
    Public Function Wkcfont(ByVal No1 As Integer) As Color
        Select Case No1
            Case 2, 3, 4 : Return Color.White
            Case Else : Return Color.Black
        End Select
    End Function

End Class
