''' <summary>
''' One jockey record per line. Positions given to MidB: KisiCode 12-16, DelKubun 17, license dates
''' 18-25 and 26-33, BirthDay8 34-41, Kisi 42-75, KisiKana 110-139, KisiRyaku 140-147, KisiEng
''' 148-227, one-character codes 228-231, Syotai 232-251, ChokCode 252-256, Chok 257-264. The
''' repeated sections follow back to back: Hatu at 265, Hatu_Kachi at 399, Jusyo at 527, and the
''' statistics blocks from 1016.
''' </summary>
Public Class vKisi

    ''' <summary>
    ''' Number of non-blank lines kept by the last Jv_Open, which is also the highest filled index
    ''' of strData, because lines are stored from index 1 upward.
    ''' </summary>
    Dim kz As Integer
    ''' <summary>
    ''' Set True only after the whole file has been read. Jv_READ and Jv_Close do nothing while it
    ''' is False, and FileExists reports it.
    ''' </summary>
    Dim JraFile As Boolean
    ''' <summary>
    ''' Shared scratch for the block accessors. Each Hatu, Jusyo and ChakuKaisu call overwrites it
    ''' with its own sub-block before slicing, so its value carries no meaning between calls.
    ''' </summary>
    Dim strReturn As String = ""
    ''' <summary>
    ''' The record picked by the last Jv_READ. Every field accessor slices this string, so all of
    ''' them describe the same record until Jv_READ is called again.
    ''' </summary>
    Dim JraText As String = ""
    Dim SeiText(3) As String
    ''' <summary>
    ''' Grows by one element for each kept line. Element 0 is left empty, so valid indexes run from
    ''' 1 to kz.
    ''' </summary>
    Dim strData() As String

    ''' <summary>
    ''' Loads the whole file into memory in one pass. kz and JraFile are reset first, so a missing
    ''' path leaves Count at 0 and FileExists False, and reads stay blocked until a later open
    ''' succeeds.
    ''' </summary>
    Public Sub Jv_Open(ByVal Yomi As String)

        kz = 0
        JraFile = False

        If System.IO.File.Exists(Yomi) Then
            ' Lines are decoded with Encoding.Default, and the MidB positions used by every
            ' accessor are counted in the text this decoding produces.
            Dim SR As New System.IO.StreamReader(Yomi, System.Text.Encoding.Default)

            While SR.EndOfStream = False

                Dim sBuf As String = SR.ReadLine

                ' Blank and whitespace-only lines are skipped and never get an index. A record's
                ' index is therefore its position among the non-blank lines only, not its line
                ' number in the file.
                If sBuf.Trim = "" Then
                Else
                    kz = kz + 1
                    ' ReDim Preserve reallocates and copies the array once per kept line. For
                    ' example, three non-blank lines leave kz = 3 and an array of four elements,
                    ' with 0 unused.
                    ReDim Preserve strData(kz)
                    strData(kz) = sBuf
                End If

            End While

            SR.Close()
            ' Reached only after the loop has read to the end of the stream.
            JraFile = True
        End If

    End Sub

    ''' <summary>
    ''' Selects the current record. The caller must pass 1 to Count, since any other index is
    ''' outside strData. While no file is loaded, the call changes nothing and the accessors keep
    ''' reading the previous record.
    ''' </summary>
    Public Sub Jv_READ(ByVal Index As Integer)

        If JraFile Then

            ' Index runs from 1 to Count, because strData(0) is never filled.
            JraText = strData(Index)
            ' There are three statistics blocks of 1052 each, laid end to end: 1016, 2068 (1016 +
            ' 1052) and 3120 (2068 + 1052). SeiText(1), (2) and (3) feed the _Honnen, _Zennen and
            ' _Ruikei accessors, and element 0 is not filled. They are refreshed only here, so
            ' they always describe the record last passed to Jv_READ.
            SeiText(1) = MidB(JraText, 1016, 1052)
            SeiText(2) = MidB(JraText, 2068, 1052)
            SeiText(3) = MidB(JraText, 3120, 1052)

        End If

    End Sub

    ''' <summary>
    ''' Drops the loaded lines and blocks further Jv_READ calls until the next Jv_Open. JraText and
    ''' SeiText are left as they are, so the accessors still return the last record read.
    ''' </summary>
    Public Sub Jv_Close()
        If JraFile Then
            strData = Nothing
            strData = Nothing
            JraFile = False
        End If
    End Sub

    ''' <summary>
    ''' Number of records available to Jv_READ, and 0 after an open of a missing file.
    ''' </summary>
    Public Function Count() As Integer
        Return kz
    End Function

    Public Function FileExists() As Boolean
        Return JraFile
    End Function

    ''' <summary>
    ''' Returns the constant "(" whatever record is loaded.
    ''' </summary>
    Public Function Week() As String
        Week = "("
    End Function

    Public Function JvDate() As String
        ' JvDate, Date8 and MakeDate all return the same eight positions, 4 to 11.
        JvDate = MidB(JraText, 4, 8)
    End Function

    Public Function Date8() As String
        Date8 = MidB(JraText, 4, 8)
    End Function

    Public Function RecordSpec() As String
        'RecordSpecification
        RecordSpec = MidB(JraText, 1, 2)
    End Function

    Public Function DataKubun() As String
        'データ区分
        DataKubun = MidB(JraText, 3, 1)
    End Function

    Public Function MakeDate() As String
        '情報のデータ作成年月日
        MakeDate = MidB(JraText, 4, 8)
    End Function

    Public Function Year() As String
        ' Year, Month and Day do not read the record and always return an empty string.
        Year = ""
    End Function

    Public Function Month() As String
        Month = ""
    End Function

    Public Function Day() As String
        Day = ""
    End Function

    Public Function KisiCode() As String
        '騎手コード
        KisiCode = MidB(JraText, 12, 5)
    End Function

    Public Function DelKubun() As String
        '状態区分
        DelKubun = MidB(JraText, 17, 1)
    End Function

    ''' <summary>
    ''' Turns the DelKubun code into a label, so the raw code and its label always come from the
    ''' same position, 17.
    ''' </summary>
    Public Function DelKisi() As String
        '状態区分
        DelKisi = ""
        ' Any code other than 0 or 1 gives an empty string.
        Select Case DelKubun()
            Case "0"
                DelKisi = "現役"
            Case "1"
                DelKisi = "抹消"
        End Select
    End Function

    Public Function LisenceDate() As String
        '騎手免許交付年月日(上の８に合わせて改造)
        LisenceDate = MidB(JraText, 18, 8)
    End Function

    Public Function Lisence() As String
        '騎手免許交付年月日(上位互換の為、残し）
        Lisence = MidB(JraText, 18, 8)
    End Function

    Public Function LisenceDel() As String
        '騎手免許抹消年月日
        LisenceDel = MidB(JraText, 26, 8)
    End Function

    Public Function BirthDay8() As String
        '生年月日
        BirthDay8 = MidB(JraText, 34, 8)
    End Function

    Public Function BirthDay() As String
        '生年月日(上の８に合わせて改造)
        BirthDay = MidB(BirthDay8(), 1, 4) & "/" & MidB(BirthDay8(), 5, 2) & "/" & MidB(BirthDay8(), 7, 2)
    End Function

    Public Function Kisi() As String
        '騎手名
        Kisi = MidB(JraText, 42, 34).Trim
    End Function

    Public Function KisiKana() As String
        '騎手名カナ
        KisiKana = MidB(JraText, 110, 30)
    End Function

    Public Function KisiKanaMyoji() As String
        ' The 30-long kana field splits into 1-15 and 16-30. KisiKana itself is returned
        ' untrimmed.
        KisiKanaMyoji = MidB(KisiKana(), 1, 15).Trim
    End Function

    Public Function KisiKanaName() As String
        ' Second half of the kana field, positions 16 to 30 of it, trimmed the same way as
        ' KisiKanaMyoji.
        KisiKanaName = MidB(KisiKana(), 16, 15).Trim
    End Function

    Public Function KisiRyaku() As String
        '騎手名略称
        KisiRyaku = MidB(JraText, 140, 8).Trim
    End Function

    Public Function KisiEng() As String
        '騎手名欧字
        KisiEng = MidB(JraText, 148, 80)
    End Function

    Public Function Sex() As String
        'Sex 
        Sex = Conv_Sex(MidB(JraText, 228, 1))
    End Function

    Public Function Sikaku() As String
        '免許区分(資格）
        Select Case MidB(JraText, 229, 1)
            ' Position 229 is mapped directly here. Any code outside 0 to 3, blank included, falls
            ' to Case Else and gives an empty string.
            Case    "0" : Sikaku = "地外"
            Case    "1" : Sikaku = "平障"
            Case    "2" : Sikaku = "平地"
            Case    "3" : Sikaku = "障害"
            Case Else : Sikaku = ""
        End Select
    End Function

    Public Function Minarai() As String
        '見習区分
        Minarai = Conv_Minarai(MidB(JraText, 230, 1))
    End Function

    Public Function Tozai() As String
        '東西所属 
        Tozai = Conv_Tozai(MidB(JraText, 231, 1))
    End Function

    Public Function Syotai() As String
        '招待地所属 
        Syotai = MidB(JraText, 232, 20).Trim
    End Function

    Public Function ChokCode() As String
        '調教者コード
        ChokCode = MidB(JraText, 252, 5).Trim
    End Function

    Public Function Chok() As String
        '調教者名  
        Chok = MidB(JraText, 257, 8).Trim
    End Function

    '-------------------------------------------------------

    Public Function Hatu_Year(ByVal Index2 As Integer) As String
        ' Two Hatu entries of 67 each (134 = 2 * 67). Entry layout: year 1-4, month 5-6, day 7-8,
        ' venue 9-10, Kaiji 11-12, Nichi 13-14, Race 15-16, Tosu 17-18, KettoNo 19-28, Bamei
        ' 29-64, Kakutei 65-66, Ijo 67. With Index2 = 2, the entry starts at 68.
        strReturn = MidB(JraText, 265, 134)
        ' Each Hatu accessor re-slices the 134-long block, then offsets by Index2 * 67, which is
        ' meant to be 1 or 2. The year starts at 1 for the first entry and at 68 for the second.
        Hatu_Year = MidB(strReturn, Index2 * 67 - 66, 4)
    End Function

    Public Function Hatu_Month(ByVal Index2 As Integer) As String
        strReturn = MidB(JraText, 265, 134)
        ' Index2 * 67 - 62 gives entry position 5, that is 5 for the first entry and 72 for the
        ' second.
        Hatu_Month = MidB(strReturn, Index2 * 67 - 62, 2)
    End Function

    Public Function Hatu_Day(ByVal Index2 As Integer) As String
        strReturn = MidB(JraText, 265, 134)
        Hatu_Day = MidB(strReturn, Index2 * 67 - 60, 2)
    End Function

    Public Function Hatu_Baba(ByVal Index2 As Integer) As String
        strReturn = MidB(JraText, 265, 134)
        ' Returns the raw two-character venue code, whereas Jusyo_Baba passes its code through
        ' Conv_Baba.
        Hatu_Baba = MidB(strReturn, Index2 * 67 - 58, 2)
    End Function

    Public Function Hatu_Kaiji(ByVal Index2 As Integer) As String
        strReturn = MidB(JraText, 265, 134)
        Hatu_Kaiji = MidB(strReturn, Index2 * 67 - 56, 2)
    End Function

    Public Function Hatu_Nichi(ByVal Index2 As Integer) As String
        strReturn = MidB(JraText, 265, 134)
        Hatu_Nichi = MidB(strReturn, Index2 * 67 - 54, 2)
    End Function

    Public Function Hatu_Race(ByVal Index2 As Integer) As String
        strReturn = MidB(JraText, 265, 134)
        Hatu_Race = MidB(strReturn, Index2 * 67 - 52, 2)
    End Function

    Public Function Hatu_Tosu(ByVal Index2 As Integer) As String
        strReturn = MidB(JraText, 265, 134)
        Hatu_Tosu = MidB(strReturn, Index2 * 67 - 50, 2)
    End Function

    Public Function Hatu_KettoNo(ByVal Index2 As Integer) As String
        strReturn = MidB(JraText, 265, 134)
        Hatu_KettoNo = MidB(strReturn, Index2 * 67 - 48, 10)
    End Function

    Public Function Hatu_Bamei(ByVal Index2 As Integer) As String
        strReturn = MidB(JraText, 265, 134)
        ' Index2 * 67 - 38 gives 29 or 96. The 36 characters run to the entry's position 64, just
        ' before Kakutei.
        Hatu_Bamei = MidB(strReturn, Index2 * 67 - 38, 36).Trim
    End Function

    Public Function Hatu_Kakutei(ByVal Index2 As Integer) As String
        strReturn = MidB(JraText, 265, 134)
        ' Index2 * 67 - 2 gives 65 or 132, the last two-character field of each entry.
        Hatu_Kakutei = MidB(strReturn, Index2 * 67 - 2, 2)
    End Function

    Public Function Hatu_Ijo(ByVal Index2 As Integer) As String
        strReturn = MidB(JraText, 265, 134)
        ' Index2 * 67 is the final position of the entry, 67 or 134. The one-character code there
        ' is passed through Conv_Ijo.
        Hatu_Ijo = Conv_Ijo(MidB(strReturn, Index2 * 67, 1))
    End Function

    '-------------------------------------------------------

    Public Function Hatu_Kachi_Year(ByVal Index2 As Integer) As String
        ' Two Hatu_Kachi entries of 64 each, starting right after the Hatu block (265 + 134 =
        ' 399). The layout matches a Hatu entry up to Bamei at 29-64; only Kakutei and Ijo are
        ' absent.
        strReturn = MidB(JraText, 399, 128)
        ' Same pattern as Hatu_Year, with a step of 64. Index2 * 64 - 63 gives 1 or 65 within the
        ' 128-long block.
        Hatu_Kachi_Year = MidB(strReturn, Index2 * 64 - 63, 4)
    End Function
    Public Function Hatu_Kachi_Month(ByVal Index2 As Integer) As String
        strReturn = MidB(JraText, 399, 128)
        Hatu_Kachi_Month = MidB(strReturn, Index2 * 64 - 59, 2)
    End Function
    Public Function Hatu_Kachi_Day(ByVal Index2 As Integer) As String
        strReturn = MidB(JraText, 399, 128)
        Hatu_Kachi_Day = MidB(strReturn, Index2 * 64 - 57, 2)
    End Function
    Public Function Hatu_Kachi_Baba(ByVal Index2 As Integer) As String
        strReturn = MidB(JraText, 399, 128)
        Hatu_Kachi_Baba = MidB(strReturn, Index2 * 64 - 55, 2)
    End Function
    Public Function Hatu_Kachi_Kaiji(ByVal Index2 As Integer) As String
        strReturn = MidB(JraText, 399, 128)
        Hatu_Kachi_Kaiji = MidB(strReturn, Index2 * 64 - 53, 2)
    End Function
    Public Function Hatu_Kachi_Nichi(ByVal Index2 As Integer) As String
        strReturn = MidB(JraText, 399, 128)
        Hatu_Kachi_Nichi = MidB(strReturn, Index2 * 64 - 51, 2)
    End Function
    Public Function Hatu_Kachi_Race(ByVal Index2 As Integer) As String
        strReturn = MidB(JraText, 399, 128)
        Hatu_Kachi_Race = MidB(strReturn, Index2 * 64 - 49, 2)
    End Function
    Public Function Hatu_Kachi_Tosu(ByVal Index2 As Integer) As String
        strReturn = MidB(JraText, 399, 128)
        Hatu_Kachi_Tosu = MidB(strReturn, Index2 * 64 - 47, 2)
    End Function
    Public Function Hatu_Kachi_KettoNo(ByVal Index2 As Integer) As String
        strReturn = MidB(JraText, 399, 128)
        Hatu_Kachi_KettoNo = MidB(strReturn, Index2 * 64 - 45, 10)
    End Function
    Public Function Hatu_Kachi_Bamei(ByVal Index2 As Integer) As String
        strReturn = MidB(JraText, 399, 128)
        ' Index2 * 64 - 35 gives 29 or 93, and the 36 characters end at the last position of the
        ' entry, 64 or 128.
        Hatu_Kachi_Bamei = MidB(strReturn, Index2 * 64 - 35, 36).Trim
    End Function

    '-------------------------------------------------------

    Public Function Jusyo_Date(ByVal Index3 As Integer) As String
        ' Builds the date from three separate reads of the same entry. For example, "20200105" in
        ' entry 1 gives "2020/01/05".
        Jusyo_Date = Jusyo_Year(Index3) & "/" & Jusyo_Month(Index3) & "/" & Jusyo_Day(Index3)
    End Function

    Public Function Jusyo_Year(ByVal Index3 As Integer) As String
        ' Three Jusyo entries of 163 each (489 = 3 * 163) start at 527 = 399 + 128 and end at
        ' 1015, just before the first statistics block. Entry layout: date 1-8, venue 9-10, Kaiji
        ' 11-12, Nichi 13-14, Race 15-16, Hondai 17-76, Ryaku10, Ryaku6 and Ryaku3 at 77, 97 and
        ' 109 (20, 12 and 6 long), Grade 115, Tosu 116-117, Ketto 118-127, Bamei 128-163.
        strReturn = MidB(JraText, 527, 489)
        ' Index3 * 163 - 162 gives 1, 164 or 327, the start of entry 1, 2 or 3. Index3 is meant to
        ' be 1 to 3.
        Jusyo_Year = MidB(strReturn, Index3 * 163 - 162, 4)
    End Function

    Public Function Jusyo_Month(ByVal Index3 As Integer) As String
        strReturn = MidB(JraText, 527, 489)
        Jusyo_Month = MidB(strReturn, Index3 * 163 - 158, 2)
    End Function

    Public Function Jusyo_Day(ByVal Index3 As Integer) As String
        strReturn = MidB(JraText, 527, 489)
        Jusyo_Day = MidB(strReturn, Index3 * 163 - 156, 2)
    End Function

    Public Function Jusyo_Baba(ByVal Index3 As Integer) As String
        strReturn = MidB(JraText, 527, 489)
        ' Unlike Hatu_Baba, the venue code here is converted by Conv_Baba before it is returned.
        Jusyo_Baba = Conv_Baba(MidB(strReturn, Index3 * 163 - 154, 2))
    End Function

    Public Function Jusyo_Kaiji(ByVal Index3 As Integer) As String
        strReturn = MidB(JraText, 527, 489)
        Jusyo_Kaiji = MidB(strReturn, Index3 * 163 - 152, 2)
    End Function

    Public Function Jusyo_Nichi(ByVal Index3 As Integer) As String
        strReturn = MidB(JraText, 527, 489)
        Jusyo_Nichi = MidB(strReturn, Index3 * 163 - 150, 2)
    End Function

    Public Function Jusyo_Race(ByVal Index3 As Integer) As String
        strReturn = MidB(JraText, 527, 489)
        Jusyo_Race = MidB(strReturn, Index3 * 163 - 148, 2)
    End Function

    Public Function Jusyo_Hondai(ByVal Index3 As Integer) As String
        strReturn = MidB(JraText, 527, 489)
        Jusyo_Hondai = MidB(strReturn, Index3 * 163 - 146, 60).Trim
    End Function

    Public Function Jusyo_Ryaku10(ByVal Index3 As Integer) As String
        strReturn = MidB(JraText, 527, 489)
        ' Index3 * 163 - 86 gives 77 for entry 1. The Ryaku6 and Ryaku3 formulas land at 97 and
        ' 109 the same way, and all three are trimmed.
        Jusyo_Ryaku10 = MidB(strReturn, Index3 * 163 - 86, 20).Trim
    End Function

    Public Function Jusyo_Ryaku6(ByVal Index3 As Integer) As String
        strReturn = MidB(JraText, 527, 489)
        Jusyo_Ryaku6 = MidB(strReturn, Index3 * 163 - 66, 12).Trim
    End Function

    Public Function Jusyo_Ryaku3(ByVal Index3 As Integer) As String
        strReturn = MidB(JraText, 527, 489)
        Jusyo_Ryaku3 = MidB(strReturn, Index3 * 163 - 54, 6).Trim
    End Function

    Public Function Jusyo_Grade(ByVal Index3 As Integer) As String
        strReturn = MidB(JraText, 527, 489)
        ' The one-character grade at entry position 115 goes through Conv_Grade. Tosu follows
        ' immediately, at 116.
        Jusyo_Grade = Conv_Grade(MidB(strReturn, Index3 * 163 - 48, 1))
    End Function

    Public Function Jusyo_Tosu(ByVal Index3 As Integer) As String
        strReturn = MidB(JraText, 527, 489)
        Jusyo_Tosu = MidB(strReturn, Index3 * 163 - 47, 2)
    End Function

    Public Function Jusyo_Ketto(ByVal Index3 As Integer) As String
        strReturn = MidB(JraText, 527, 489)
        ' Index3 * 163 - 45 gives 118 for entry 1. The ten characters end at 127, just before
        ' Bamei.
        Jusyo_Ketto = MidB(strReturn, Index3 * 163 - 45, 10)
    End Function

    Public Function Jusyo_Bamei(ByVal Index3 As Integer) As String
        strReturn = MidB(JraText, 527, 489)
        Jusyo_Bamei = MidB(strReturn, Index3 * 163 - 35, 36).Trim
    End Function

    '-------------------------------------------------------

    Public Function HonZenRuikei_SetYear(ByVal Index3 As Integer) As String
        ' Statistics block layout: setting year 1-4, four Syokin fields of 10 from 5 to 44, flat
        ' counts 45-80, jump counts 81-116, counts by venue 117-836 (20 * 36), counts by distance
        ' 837-1052 (6 * 36). Index3 and Nendo3 must be 1 to 3, because SeiText has no element
        ' above 3.
        HonZenRuikei_SetYear = MidB(SeiText(Index3), 1, 4)
    End Function
    Public Function SyokinHeichiHon(ByVal Index3 As Integer) As String
        ' The four prize fields sit back to back at 5, 15, 25 and 35, each 10 long, and are
        ' returned as untrimmed strings. Index3 picks SeiText 1 to 3.
        SyokinHeichiHon = MidB(SeiText(Index3), 5, 10)
    End Function
    Public Function SyokinSyogaiHon(ByVal Index3 As Integer) As String
        SyokinSyogaiHon = MidB(SeiText(Index3), 15, 10)
    End Function
    Public Function SyokinHeichiFuka(ByVal Index3 As Integer) As String
        SyokinHeichiFuka = MidB(SeiText(Index3), 25, 10)
    End Function
    Public Function SyokinSyogaiFuka(ByVal Index3 As Integer) As String
        SyokinSyogaiFuka = MidB(SeiText(Index3), 35, 10)
    End Function

    '-------------------------------------------------------
    '通算着回数（平地）
    Public Function ChakuKaisuHeichi(ByVal Nendo3 As Integer, ByVal Index6 As Integer) As String
        ' Nendo3 picks the statistics block, and 45 to 80 holds the six flat counts of that block.
        strReturn = MidB(SeiText(Nendo3), 45, 36)
        ' Six counts of 6 each, so Index6 from 1 to 6 starts at 1, 7, 13, 19, 25 and 31.
        ChakuKaisuHeichi = MidB(strReturn, Index6 * 6 - 5, 6)
    End Function

    '通算着回数（障害）
    Public Function ChakuKaisuSyogai(ByVal Nendo3 As Integer, ByVal Index6 As Integer) As String
        ' Same layout as ChakuKaisuHeichi, but for the jump counts at 81 to 116.
        strReturn = MidB(SeiText(Nendo3), 81, 36)
        ChakuKaisuSyogai = MidB(strReturn, Index6 * 6 - 5, 6)
    End Function

    '-------------------------------------------------------
    '通算着回数（平地）
    Public Function ChakuKaisuHeichi_Honnen(ByVal Index6 As Integer) As String
        ' The _Honnen, _Zennen and _Ruikei variants fix Nendo3 at 1, 2 and 3. For example,
        ' ChakuKaisuHeichi_Zennen(4) equals ChakuKaisuHeichi(2, 4), which reads positions 19 to 24
        ' of the 36.
        strReturn = MidB(SeiText(1), 45, 36)
        ChakuKaisuHeichi_Honnen = MidB(strReturn, Index6 * 6 - 5, 6)
    End Function
    Public Function ChakuKaisuHeichi_Zennen(ByVal Index6 As Integer) As String
        strReturn = MidB(SeiText(2), 45, 36)
        ChakuKaisuHeichi_Zennen = MidB(strReturn, Index6 * 6 - 5, 6)
    End Function
    Public Function ChakuKaisuHeichi_Ruikei(ByVal Index6 As Integer) As String
        strReturn = MidB(SeiText(3), 45, 36)
        ChakuKaisuHeichi_Ruikei = MidB(strReturn, Index6 * 6 - 5, 6)
    End Function

    '通算着回数（障害）
    Public Function ChakuKaisuSyogai_Honnen(ByVal Index6 As Integer) As String
        ' Fixed-block counterparts of ChakuKaisuSyogai. ChakuKaisuSyogai_Ruikei(1), for example,
        ' reads block 3 at 81 to 86.
        strReturn = MidB(SeiText(1), 81, 36)
        ChakuKaisuSyogai_Honnen = MidB(strReturn, Index6 * 6 - 5, 6)
    End Function
    Public Function ChakuKaisuSyogai_Zennen(ByVal Index6 As Integer) As String
        strReturn = MidB(SeiText(2), 81, 36)
        ChakuKaisuSyogai_Zennen = MidB(strReturn, Index6 * 6 - 5, 6)
    End Function
    Public Function ChakuKaisuSyogai_Ruikei(ByVal Index6 As Integer) As String
        strReturn = MidB(SeiText(3), 81, 36)
        ChakuKaisuSyogai_Ruikei = MidB(strReturn, Index6 * 6 - 5, 6)
    End Function

    '-------------------------------------------------------
    '競馬場別通算着回数（平地）
    Public Function ChakuKaisuJyo(ByVal Nendo3 As Integer, ByVal Jyo20 As Integer, ByVal Index6 As Integer) As String

        ' 720 = 20 * 36 venue groups, running from 117 to 836 of the block.
        strReturn = MidB(SeiText(Nendo3), 117, 720)
        ' Jyo20 picks one of 20 venue groups of 36, and each group holds six counts of 6. Example:
        ' Jyo20 = 3 and Index6 = 2 read at 117 + 72 + 6 = 195 within the block.
        strReturn = MidB(strReturn, Jyo20 * 36 - 35, 36)
        ChakuKaisuJyo = MidB(strReturn, Index6 * 6 - 5, 6)

    End Function

    '-------------------------------------------------------
    '距離別通算着回数（平地）
    Public Function ChakuKaisuKyori(ByVal Nendo3 As Integer, ByVal Kyori6 As Integer, ByVal Index6 As Integer) As String

        ' 216 = 6 * 36, so the slice runs from 837 to 1052 and ends exactly at the last position
        ' of the statistics block.
        strReturn = MidB(SeiText(Nendo3), 837, 216)
        ' Kyori6 picks one of 6 distance groups of 36, laid out the same way.
        strReturn = MidB(strReturn, Kyori6 * 36 - 35, 36)
        ' Example: Kyori6 = 6 and Index6 = 6 give group start 181 and count offset 31. That is
        ' position 211 of the slice, or 1047 to 1052 in the block.
        ChakuKaisuKyori = MidB(strReturn, Index6 * 6 - 5, 6)

    End Function

End Class
