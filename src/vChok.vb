''' <summary>
''' Loads a text file of fixed-width trainer records into memory and returns each field of one
''' chosen record through accessor functions that cut the field out by position with MidB. Jv_Open
''' must run first: it reads every line into strData and sets JraFile. Jv_READ then copies one line
''' into JraText and splits its three 1052-position performance blocks into SeiText. Every later
''' accessor reads only JraText and SeiText, so it describes whatever record Jv_READ loaded last.
''' The previous-race and performance functions turn 1-based entry, venue, distance and placing
''' numbers into offsets, and Jv_Close releases the lines and clears JraFile.
''' </summary>
Public Class vChok

    ''' <summary>
    ''' Number of lines read by the last Jv_Open, which is also the highest valid index into
    ''' strData; it is 0 when the file was missing.
    ''' </summary>
    Dim kz As Integer
    Dim JraFile As Boolean
    ''' <summary>
    ''' Scratch buffer that each previous-race and performance accessor overwrites before slicing
    ''' it, so it holds no state between calls.
    ''' </summary>
    Dim strReturn As String = ""
    Dim JraText As String = ""
    ''' <summary>
    ''' Jv_READ fills slots 1 to 3 with the current-year, previous-year and cumulative blocks; slot
    ''' 0 is never assigned, so the year arguments must be 1 to 3.
    ''' </summary>
    Dim SeiText(3) As String

    Dim strData() As String
    Sub Jv_Open(ByVal Yomi As String)
        kz = 0
        JraFile = False
        ' A missing file raises nothing: JraFile stays False, Count returns 0 and strData is left
        ' untouched.
        If System.IO.File.Exists(Yomi) = True Then
            Dim oReader As New System.IO.StreamReader(Yomi, System.Text.Encoding.Default)
            Do While oReader.EndOfStream = False
                kz += 1
                ' Slot 0 stays empty, so line n of the file lands at strData(n) and the valid
                ' indexes run from 1 to kz.
                ReDim Preserve strData(kz)
                strData(kz) = oReader.ReadLine
            Loop
            oReader.Close()
            JraFile = True
        End If
    End Sub
    Sub Jv_READ(ByVal Index As Integer)
        ' Index must be 1 to Count; when no file is open nothing changes and the accessors keep
        ' returning the previously loaded record.
        If JraFile = True Then
            JraText = strData(Index)
            ' The three blocks sit back to back (705 + 1052 = 1757 and 1757 + 1052 = 2809), so the
            ' cumulative block ends at position 3860.
            SeiText(1) = MidB(JraText, 705, 1052)  '本年成績
            SeiText(2) = MidB(JraText, 1757, 1052)  '前年成績
            SeiText(3) = MidB(JraText, 2809, 1052)  '累計成績
        End If
    End Sub
    Sub Jv_Close()
        If JraFile = True Then
            ' Only the line array is released; JraText and SeiText keep the last record until the
            ' next Jv_READ.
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

    Public Function Week() As String
        Return "("
    End Function
    Public Function JvDate() As String   'Jraの年月日
        Return MidB(JraText, 4, 8)
    End Function
    Public Function Date8() As String
        Return MidB(JraText, 4, 8)
    End Function
    Public Function RecordSpec() As String  'レコード種別ID "UM"
        ' The header fields are contiguous 1-based positions: record type 1-2, data kind 3,
        ' creation date 4-11, trainer code 12-16 and status 17.
        Return MidB(JraText, 1, 2)
    End Function
    Public Function DataKubun() As String   'データ区分 1:初期 0:更新 2:削除 "3 0"
        Return MidB(JraText, 3, 1)
    End Function
    Public Function MakeDate() As String    '作成年月日 "YYYYMMDD"
        Return MidB(JraText, 4, 8)
    End Function
    Public Function Year() As String
        Return ""
    End Function
    Public Function Month() As String
        Return ""
    End Function
    Public Function Day() As String
        Return ""
    End Function

    Public Function ChokCode() As String    '調教師コード "5"
        Return MidB(JraText, 12, 5)
    End Function
    Public Function DelKubun() As String    '0:現役 1:抹消   "1"
        Return MidB(JraText, 17, 1)
    End Function
    Public Function DelChok() As String
        Dim strReturn As String = ""
        ' Any status code other than "0" or "1" falls through and returns an empty string.
        Select Case DelKubun()
            Case "0" : strReturn = "現役"
            Case "1" : strReturn = "抹消"
        End Select
        Return strReturn
    End Function
    Public Function LisenceDate() As String '免許交付年月日 "YYYYMMDD"
        Return MidB(JraText, 18, 8)
    End Function
    Public Function Lisence() As String
        Return MidB(JraText, 18, 8)
    End Function
    Public Function LisenceDel() As String  '免許取り消し年月日 "YYYYMMDD"
        Return MidB(JraText, 26, 8)
    End Function
    Public Function BirthDay8() As String   '生年月日 "YYYYMMDD"
        Return MidB(JraText, 34, 8)
    End Function
    Public Function BirthDay() As String
        ' Reuses the 8-position date: characters 1-4, 5-6 and 7-8 are joined with slashes to give
        ' YYYY/MM/DD.
        Return MidB(BirthDay8, 1, 4) & "/" & MidB(BirthDay8, 5, 2) & "/" & MidB(BirthDay8, 7, 2)
    End Function

    Public Function Chok() As String    '調教師名 "34"
        Return MidB(JraText, 42, 34).Trim
    End Function
    Public Function ChokKana() As String    '調教師名半角カナ "30"
        Return MidB(JraText, 76, 30)
    End Function
    Public Function ChokKanaMyoji() As String
        ' The 30-position kana name is split evenly, with the first 15 positions as the family
        ' name and the last 15 as the given name, each trimmed of padding.
        Return MidB(ChokKana, 1, 15).Trim
    End Function
    Public Function ChokKanaName() As String
        Return MidB(ChokKana, 16, 15).Trim
    End Function
    Public Function ChokRyaku() As String   '調教師名略称 "8"
        Return MidB(JraText, 106, 8).Trim
    End Function
    Public Function ChokEng() As String     '調教師名欧字 "80"
        Return MidB(JraText, 114, 80)
    End Function
    Public Function Sex() As String    '性別区分 0:未査定 1:牡 2:牝 3:騙 "1"
        ' The raw one-position code is passed to Jv変換, and its converted text is returned instead
        ' of the code itself.
        Return Jv変換.Conv_Sex(MidB(JraText, 194, 1))
    End Function
    Public Function Tozai() As String   '東西所属コード 0:未定 1:美浦 2:栗東 3:地方競馬 4:海外 "1"
        Return Jv変換.Conv_Tozai(MidB(JraText, 195, 1))
    End Function

    Public Function Syotai() As String  '招待地域名
        Return MidB(JraText, 196, 20).Trim
    End Function

    '前開催日時 n:001～006                         順序 Length
    Public Function Jusyo_Date(ByVal Index3 As Integer) As String  'YYYYMMDD        1 8
        ' Joins the three date parts of the same entry, so Index3 has the same 1 to 3 range as
        ' those functions.
        Return Jusyo_Year(Index3) & "/" & Jusyo_Month(Index3) & "/" & Jusyo_Day(Index3)
    End Function
    Public Function Jusyo_Year(ByVal Index3 As Integer) As String   'YYYY          1 4
        ' The previous-race area starts at 216 and holds three 163-position entries (3 * 163 =
        ' 489); Index3 * 163 - 162 gives the first position of each entry: 1, 164 or 327 for
        ' Index3 1, 2 or 3.
        strReturn = MidB(JraText, 216, 489)
        Return MidB(strReturn, Index3 * 163 - 162, 4)
    End Function
    Public Function Jusyo_Month(ByVal Index3 As Integer) As String    'MM            5 2
        strReturn = MidB(JraText, 216, 489)
        ' Each later field subtracts a smaller constant to land at its offset inside the entry;
        ' for example, Index3 = 2 gives 326 - 158 = 168, which is position 5 of the second entry.
        Return MidB(strReturn, Index3 * 163 - 158, 2)
    End Function
    Public Function Jusyo_Day(ByVal Index3 As Integer) As String   'DD               7 2
        strReturn = MidB(JraText, 216, 489)
        Return MidB(strReturn, Index3 * 163 - 156, 2)
    End Function
    Public Function Jusyo_Baba(ByVal Index3 As Integer) As String    '場コード      9 2
        strReturn = MidB(JraText, 216, 489)
        Return Jv変換.Conv_Baba(MidB(strReturn, Index3 * 163 - 154, 2))
    End Function
    Public Function Jusyo_Kaiji(ByVal Index3 As Integer) As String    '開催回         11 2
        strReturn = MidB(JraText, 216, 489)
        Return MidB(strReturn, Index3 * 163 - 152, 2)
    End Function
    Public Function Jusyo_Nichi(ByVal Index3 As Integer) As String    '開催日目      13 2
        strReturn = MidB(JraText, 216, 489)
        Return MidB(strReturn, Index3 * 163 - 150, 2)
    End Function
    Public Function Jusyo_Race(ByVal Index3 As Integer) As String   'レース番号      15 2
        strReturn = MidB(JraText, 216, 489)
        Return MidB(strReturn, Index3 * 163 - 148, 2)
    End Function
    Public Function Jusyo_Hondai(ByVal Index3 As Integer) As String   '本題名      17 60
        strReturn = MidB(JraText, 216, 489)
        ' Example: Index3 = 2 starts at 326 - 146 = 180, which is position 17 of the second entry,
        ' and reads the 60-position title there.
        Return MidB(strReturn, Index3 * 163 - 146, 60).Trim
    End Function
    Public Function Jusyo_Ryaku10(ByVal Index3 As Integer) As String '重賞略称10 77 20
        strReturn = MidB(JraText, 216, 489)
        Return MidB(strReturn, Index3 * 163 - 86, 20).Trim
    End Function
    Public Function Jusyo_Ryaku6(ByVal Index3 As Integer) As String   '重賞略称6  97 12
        strReturn = MidB(JraText, 216, 489)
        Return MidB(strReturn, Index3 * 163 - 66, 12).Trim
    End Function
    Public Function Jusyo_Ryaku3(ByVal Index3 As Integer) As String   '重賞略称3 109 6
        strReturn = MidB(JraText, 216, 489)
        Return MidB(strReturn, Index3 * 163 - 54, 6).Trim
    End Function
    Public Function Jusyo_Grade(ByVal Index3 As Integer) As String    'グレードコード 115 1
        strReturn = MidB(JraText, 216, 489)
        Return Jv変換.Conv_Grade(MidB(strReturn, Index3 * 163 - 48, 1))
    End Function
    Public Function Jusyo_Tosu(ByVal Index3 As Integer) As String   '使用頭数      116 2
        strReturn = MidB(JraText, 216, 489)
        Return MidB(strReturn, Index3 * 163 - 47, 2)
    End Function
    Public Function Jusyo_Ketto(ByVal Index3 As Integer) As String  '血統登録番号 118 10
        strReturn = MidB(JraText, 216, 489)
        Return MidB(strReturn, Index3 * 163 - 45, 10)
    End Function
    Public Function Jusyo_Bamei(ByVal Index3 As Integer) As String  '馬名       128 36
        strReturn = MidB(JraText, 216, 489)
        Return MidB(strReturn, Index3 * 163 - 35, 36).Trim
    End Function


    'Jra前年成績                             順序 Length
    Public Function HonZenRuikei_SetYear(ByVal Index3 As Integer) As String ' データ設定年 YYYY 1-1  4
        ' Index3 picks the SeiText block (1 current year, 2 previous year, 3 cumulative); every
        ' field sits at the same position inside each block.
        Return MidB(SeiText(Index3), 1, 4)
    End Function
    Public Function SyokinHeichiHon(ByVal Index3 As Integer) As String  '平地賞金(本賞) 1-5  10
        Return MidB(SeiText(Index3), 5, 10)
    End Function
    Public Function SyokinSyogaiHon(ByVal Index3 As Integer) As String  '障害賞金(本賞) 1-15 10
        Return MidB(SeiText(Index3), 15, 10)
    End Function
    Public Function SyokinHeichiFuka(ByVal Index3 As Integer) As String '平地賞金(付加賞) 1-25 10
        Return MidB(SeiText(Index3), 25, 10)
    End Function
    Public Function SyokinSyogaiFuka(ByVal Index3 As Integer) As String '障害賞金(付加賞) 1-35 10
        Return MidB(SeiText(Index3), 35, 10)
    End Function
    Public Function ChakuKaisuHeichi(ByVal Nendo3 As Integer, ByVal Index6 As Integer) As String '平地着回数    本年:1-45 前年:1-1097 前二年:2149
        ' Positions 45-80 of a block hold six 6-position counts, and Index6 * 6 - 5 gives 1, 7,
        ' 13, 19, 25 or 31 for Index6 1 to 6. Nendo3 = 1, 2 or 3 returns the same value as the
        ' _Honnen, _Zennen or _Ruikei variant.
        strReturn = MidB(SeiText(Nendo3), 45, 36)
        Return MidB(strReturn, Index6 * 6 - 5, 6)
    End Function
    Public Function ChakuKaisuSyogai(ByVal Nendo3 As Integer, ByVal Index6 As Integer) As String '障害着回数    本年:1-81 前年:1-1133 前二年:2185
        ' The hurdle counts take positions 81-116, right after the flat counts, and are sliced the
        ' same way.
        strReturn = MidB(SeiText(Nendo3), 81, 36)
        Return MidB(strReturn, Index6 * 6 - 5, 6)
    End Function

    'JRA本年成績 平地・障害(Jyo20はJyo)
    Public Function ChakuKaisuHeichi_Honnen(ByVal Index6 As Integer) As String '平地着回数    (1-45)
        strReturn = MidB(SeiText(1), 45, 36)
        Return MidB(strReturn, Index6 * 6 - 5, 6)
    End Function
    Public Function ChakuKaisuHeichi_Zennen(ByVal Index6 As Integer) As String 'JRA前年成績 平地着回数    (1-1097)
        strReturn = MidB(SeiText(2), 45, 36)
        Return MidB(strReturn, Index6 * 6 - 5, 6)
    End Function
    Public Function ChakuKaisuHeichi_Ruikei(ByVal Index6 As Integer) As String 'JRA前二年成績 平地着回数   (2149)
        strReturn = MidB(SeiText(3), 45, 36)
        Return MidB(strReturn, Index6 * 6 - 5, 6)
    End Function
    Public Function ChakuKaisuSyogai_Honnen(ByVal Index6 As Integer) As String '障害着回数    (1-81)
        strReturn = MidB(SeiText(1), 81, 36)
        Return MidB(strReturn, Index6 * 6 - 5, 6)
    End Function
    Public Function ChakuKaisuSyogai_Zennen(ByVal Index6 As Integer) As String 'JRA前年成績 障害着回数    (1-1133)
        strReturn = MidB(SeiText(2), 81, 36)
        Return MidB(strReturn, Index6 * 6 - 5, 6)
    End Function
    Public Function ChakuKaisuSyogai_Ruikei(ByVal Index6 As Integer) As String 'JRA前二年成績 障害着回数   (2185)
        strReturn = MidB(SeiText(3), 81, 36)
        Return MidB(strReturn, Index6 * 6 - 5, 6)
    End Function

    'JRA本年成績 平地・障害(Jyo20はJyo)
    Public Function ChakuKaisuJyo(ByVal Nendo3 As Integer, ByVal Jyo20 As Integer, ByVal Index6 As Integer) As String
        ' 年       1-117 (本年) 1-1169 (前年) 2221 (前-2年)
        ' 場所  36*20計720
        strReturn = MidB(SeiText(Nendo3), 117, 720)
        ' The venue area at 117-836 holds twenty 36-position groups. For example, Jyo20 = 3 starts
        ' at 3 * 36 - 35 = 73, and Index6 = 2 then starts at 7 inside that group, so the value
        ' read is at block positions 117 + 72 + 6 = 195 to 200.
        strReturn = MidB(strReturn, Jyo20 * 36 - 35, 36)
        Return MidB(strReturn, Index6 * 6 - 5, 6)
    End Function
    Public Function ChakuKaisuKyori(ByVal Nendo3 As Integer, ByVal Kyori6 As Integer, ByVal Index6 As Integer) As String
        ' 年       1-837 (本年) 1-1889 (前年) 2941 (前-2年)
        ' 距離 36*6=216
        strReturn = MidB(SeiText(Nendo3), 837, 216)
        ' The distance area at 837-1052 holds six 36-position groups (6 * 36 = 216), ending
        ' exactly at the 1052-position block length; Kyori6 and Index6 each range from 1 to 6.
        strReturn = MidB(strReturn, Kyori6 * 36 - 35, 36)
        Return MidB(strReturn, Index6 * 6 - 5, 6)
    End Function

End Class
