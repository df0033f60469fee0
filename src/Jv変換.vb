''' <summary>
''' Turns raw code fields from race, horse and odds records into display text through independent
''' lookup functions that share no state. Most take the code string as it stands, match it exactly
''' in a Select Case, and return an empty string both for a zero code and for any code not listed,
''' so a caller cannot tell "none" from "unknown". A few instead read the code as a number with Val
''' or CLng, so padding and leading zeros are handled differently from one function to the next. The
''' only call between functions is Conv_Joken_Class using Conv_Grade. Some groups describe the same
''' codes from different sides, such as the four track functions and the class variants, so a new
''' code has to be added to each member of its group.
''' </summary>
Module Jv変換
    'DataSpecの中で変換する必要があるものはすべて変換します。

    Public Function Conv_Baba(ByVal Code As String) As String
        ' Maps a two-character code to a short place label. The digit pairs 01–10 and 30–61 give
        ' place names, and 58–61 repeat the names for 01, 02, 04 and 07 with a ※ prefix so the two
        ' sets stay distinct in output. The codes that begin with a letter, from A0 onward, give
        ' labels of at most three characters. The match is on the exact string, so a code with
        ' surrounding spaces or without its leading zero ("1" instead of "01") is treated as
        ' unknown.
        Dim TmpName As String
        ' Because the result starts out empty, the empty Case Else at the end returns "" for any
        ' unlisted code, for example "99" or "Z0".
        TmpName = ""
        Select Case Code
            Case "00"
                TmpName = ""
            Case "01"
                TmpName = "札幌"
            Case "02"
                TmpName = "函館"
            Case "03"
                TmpName = "福島"
            Case "04"
                TmpName = "新潟"
            Case "05"
                TmpName = "東京"
            Case "06"
                TmpName = "中山"
            Case "07"
                TmpName = "中京"
            Case "08"
                TmpName = "京都"
            Case "09"
                TmpName = "阪神"
            Case "10"
                TmpName = "小倉"
            Case "30"
                TmpName = "門別"
            Case "31"
                TmpName = "北見"
            Case "32"
                TmpName = "岩見沢"
            Case "33"
                TmpName = "帯広"
            Case "34"
                TmpName = "旭川"
            Case "35"
                TmpName = "盛岡"
            Case "36"
                TmpName = "水沢"
            Case "37"
                TmpName = "上山"
            Case "38"
                TmpName = "三条"
            Case "39"
                TmpName = "足利"
            Case "40"
                TmpName = "宇都宮"
            Case "41"
                TmpName = "高崎"
            Case "42"
                TmpName = "浦和"
            Case "43"
                TmpName = "船橋"
            Case "44"
                TmpName = "大井"
            Case "45"
                TmpName = "川崎"
            Case "46"
                TmpName = "金沢"
            Case "47"
                TmpName = "笠松"
            Case "48"
                TmpName = "名古屋"
            Case "49"
                TmpName = "紀三寺"
            Case "50"
                TmpName = "園田"
            Case "51"
                TmpName = "姫路"
            Case "52"
                TmpName = "益田"
            Case "53"
                TmpName = "福山"
            Case "54"
                TmpName = "高知"
            Case "55"
                TmpName = "佐賀"
            Case "56"
                TmpName = "荒尾"
            Case "57"
                TmpName = "中津"
            Case "58"
                TmpName = "※札幌"
            Case "59"
                TmpName = "※函館"
            Case "60"
                TmpName = "※新潟"
            Case "61"
                TmpName = "※中京"
            Case "A0"
                TmpName = "他外国"
            Case "A2"
                TmpName = "日本"
            Case "A4"
                TmpName = "アメリ"
            Case "A6"
                TmpName = "イギリ"
            Case "A8"
                TmpName = "フラン"
            Case "B0"
                TmpName = "インド"
            Case "B2"
                TmpName = "アイル"
            Case "B4"
                TmpName = "ニュー"
            Case "B6"
                TmpName = "オース"
            Case "B8"
                TmpName = "カナダ"
            Case "C0"
                TmpName = "イタリ"
            Case "C2"
                TmpName = "ドイツ"
            ' C4 here and F4, F6, G4, G6 and G8 below are listed but give an empty label, so their
            ' output cannot be told apart from code 00 or from an unknown code.
            Case "C4"
                TmpName = ""
            Case "C5"
                TmpName = "オマー"
            Case "C6"
                TmpName = "イラク"
            Case "C7"
                TmpName = "アラブ"
            Case "C8"
                TmpName = "シリア"
            Case "D0"
                TmpName = "スウェ"
            Case "D2"
                TmpName = "ハンガ"
            Case "D4"
                TmpName = "ポルト"
            Case "D6"
                TmpName = "ロシア"
            Case "D8"
                TmpName = "ウルグ"
            Case "E0"
                TmpName = "ペルー"
            Case "E2"
                TmpName = "アルゼ"
            Case "E4"
                TmpName = "ブラジ"
            Case "E6"
                TmpName = "ベルギ"
            Case "E8"
                TmpName = "トルコ"
            Case "F0"
                TmpName = "韓国"
            Case "F1"
                TmpName = "中国"
            Case "F2"
                TmpName = "チリ"
            Case "F4"
                TmpName = ""
            Case "F6"
                TmpName = ""
            Case "F8"
                TmpName = "パナマ"
            Case "G0"
                TmpName = "香港"
            Case "G2"
                TmpName = "スペイ"
            Case "G4"
                TmpName = ""
            Case "G6"
                TmpName = ""
            Case "G8"
                TmpName = ""
            Case "H0"
                TmpName = "西独"
            Case "H2"
                TmpName = "南アフ"
            Case "H4"
                TmpName = "スイス"
            Case "H6"
                TmpName = "モナコ"
            Case "H8"
                TmpName = "フィリ"
            Case "I0"
                TmpName = "プエル"
            Case "I2"
                TmpName = "コロン"
            Case "I4"
                TmpName = "チェス"
            Case "I6"
                TmpName = "チェコ"
            Case "I8"
                TmpName = "スロバ"
            Case "J0"
                TmpName = "エクア"
            Case "J2"
                TmpName = "ギリシ"
            Case "J4"
                TmpName = "マレー"
            Case "J6"
                TmpName = "メキシ"
            Case "J8"
                TmpName = "モロッ"
            Case "K0"
                TmpName = "パキス"
            Case "K2"
                TmpName = "ポーラ"
            Case "K4"
                TmpName = "パラグ"
            Case "K6"
                TmpName = "サウジ"
            Case "K8"
                TmpName = "キプロ"
            Case "L0"
                TmpName = "タイ"
            Case "L2"
                TmpName = "ウクラ"
            Case "L4"
                TmpName = "ベネゼ"
            Case "L6"
                TmpName = "ユーゴ"
            Case "L8"
                TmpName = "デンマ"
            Case "M0"
                TmpName = "シンガ"
            Case "M2"
                TmpName = "マカオ"
            Case "M4"
                TmpName = "墺太利"
            Case Else

        End Select
        Conv_Baba = TmpName
    End Function
    ''' <summary>
    ''' Maps a one-character code to a one-kanji day label. Code "3" gives the holiday label, placed
    ''' in sequence between Sunday ("2") and Monday ("4"). "0" and any unlisted code return "".
    ''' </summary>
    Public Function Conv_Week(ByVal Code As String) As String
        Dim TmpName As String
        TmpName = ""
        Select Case Code
            Case "0"
                TmpName = ""
            Case "1"
                TmpName = "土"
            Case "2"
                TmpName = "日"
            Case "3"
                TmpName = "祝"
            Case "4"
                TmpName = "月"
            Case "5"
                TmpName = "火"
            Case "6"
                TmpName = "水"
            Case "7"
                TmpName = "木"
            Case "8"
                TmpName = "金"
            Case Else

        End Select
        Conv_Week = TmpName
    End Function

    ''' <summary>
    ''' Maps a two-digit code to a breed-and-age label. The 1x codes hold the サラ系 age groups plus
    ''' the 障害 entries 18 and 19, and 21–24 repeat the same four age groups for アラ系. "00" and any
    ''' unlisted code, including 15–17 and 20, return "".
    ''' </summary>
    Public Function Conv_Sara(ByVal Code As String) As String
        Dim TmpName As String = ""
        Select Case Code
            Case "00"
                TmpName = ""
            Case "11"
                TmpName = "サラ系２歳"
            Case "12"
                TmpName = "サラ系３歳"
            Case "13"
                TmpName = "サラ系３歳上"
            Case "14"
                TmpName = "サラ系４歳上"
            Case "18"
                TmpName = "障害３歳上"
            Case "19"
                TmpName = "障害４歳上"
            Case "21"
                TmpName = "アラ系２歳"
            Case "22"
                TmpName = "アラ系３歳"
            Case "23"
                TmpName = "アラ系３歳上"
            Case "24"
                TmpName = "アラ系４歳上"
            Case Else

        End Select
        Conv_Sara = TmpName
    End Function
    ''' <summary>
    ''' Builds a composite label from three independent characters of the code. The first character
    ''' gives a prefix, the second adds a sex part, and the last adds a suffix, and the three pieces
    ''' are joined in that order. For example, "N14" gives "(国際)" then "牡" then "(特指)", which is
    ''' "(国際)牡(特指)". A character that is not listed adds nothing, and the other pieces are still
    ''' built.
    ''' </summary>
    Public Function Conv_Kigo(ByVal Code As String) As String
        Dim TmpName As String
        Dim k1 As String
        Dim k2 As String
        Dim k5 As String

        TmpName = ""
        ' On an empty code, Left returns "", which matches no case, and the prefix stays empty.
        k1 = Left(Code, 1)
        Select Case k1
            Case "0"
                TmpName = ""
            Case "A"
                TmpName = "(混合)"
            Case "B"
                TmpName = "(父)"
            Case "C"
                TmpName = "(市)"
            Case "D"
                TmpName = "(抽)"
            Case "E"
                TmpName = "[抽]"
            Case "F"
                TmpName = "(市)(抽)"
            Case "G"
                TmpName = "(抽) 関西配付馬"
            Case "H"
                TmpName = "(抽) 関東配付馬"
            Case "I"
                TmpName = "[抽] 関西配付馬"
            Case "J"
                TmpName = "[抽] 関東配付馬"
            Case "K"
                TmpName = "(市)(抽) 関西配付馬"
            Case "L"
                TmpName = "(市)(抽) 関東配付馬"
            Case "M"
                TmpName = "九州産馬"
            Case "N"
                TmpName = "(国際)"
            Case Else

        End Select

        ' Mid reads only the second character. On a one-character code it returns "", so no sex
        ' part is added.
        k2 = Mid(Code, 2, 1)
        Select Case k2
            Case "0"
                TmpName = TmpName & ""
            Case "1"
                TmpName = TmpName & "牡"
            Case "2"
                TmpName = TmpName & "牝"
            Case "3"
                TmpName = TmpName & "牡・ｾﾝ"
            Case "4"
                TmpName = TmpName & "牡・牝"
            Case Else

        End Select

        ' Right takes the last character whatever the length. On a one-character code it re-reads
        ' the first character, so "1" gives an empty prefix and then the suffix "(指定)". On codes
        ' longer than three characters, the characters between the second and the last are never
        ' read.
        k5 = Right(Code, 1)
        Select Case k5
            Case "0"
                TmpName = TmpName
            Case "1"
                TmpName = TmpName & "(指定)"
            Case "2"
                TmpName = TmpName & "見習騎手"
            Case "3"
                TmpName = TmpName & "[指定]"
            Case "4"
                TmpName = TmpName & "(特指)"
            Case Else

        End Select

        Conv_Kigo = TmpName
    End Function
    ''' <summary>
    ''' Maps a one-letter grade code to its label. A–C and F–H give the two graded series, D and E
    ''' give the 重賞 and 特別 labels, and a blank or any other value returns "". Conv_Joken_Class
    ''' relies on the "" and "特別" results to decide when to show the class text instead.
    ''' </summary>
    Public Function Conv_Grade(ByVal Code As String) As String
        Dim TmpName As String
        Select Case Code
            Case "A"
                TmpName = "G1"
            Case "B"
                TmpName = "G2"
            Case "C"
                TmpName = "G3"
            Case "D"
                TmpName = "重賞"
            Case "E"
                TmpName = "特別"
            Case "F"
                TmpName = "J1"
            Case "G"
                TmpName = "J2"
            Case "H"
                TmpName = "J3"
            Case " "
                TmpName = ""
            Case Else
                TmpName = ""
        End Select
        Conv_Grade = TmpName

    End Function
    ''' <summary>
    ''' Gives the condition label from a numeric code, with digits in full width plus a fixed
    ''' suffix. A blank or spaces-only code returns "" before CLng is reached. Non-numeric text that
    ''' is not blank makes CLng raise an exception, which this function does not catch. Unlike most
    ''' functions in the module, an unlisted number returns "不明" rather than "", so callers can tell
    ''' unknown numeric codes apart here.
    ''' </summary>
    Public Function Conv_Joken(ByVal Code As String) As String
        Dim TmpName As String
        Dim Num As Long
        If Trim(Code) = "" Then
            TmpName = ""
        Else
            Num = CLng(Code)
            ' The cases are tested in order, so 0 is taken before the "< 100" range. The range
            ' then covers 1 to 99, each a multiple of 100 in the 万 unit.
            Select Case Num
                Case 0
                    TmpName = ""
                Case Is < 100
                    ' Format adds the Japanese suffix as literal text, and StrConv with VbStrConv.Wide
                    ' turns the digits full width to match "１億円以下". For example, "05" gives 500,
                    ' then "５００万円以下".
                    TmpName = StrConv(Format(Num * 100, "#万円以下"), VbStrConv.Wide)
                Case 100
                    TmpName = "１億円以下"
                Case 701
                    TmpName = "新馬"
                Case 702
                    TmpName = "未出走"
                Case 703
                    TmpName = "未勝利"
                Case 999
                    TmpName = "オープン"
                Case Else
                    TmpName = "不明"
            End Select
        End If
        Conv_Joken = TmpName
    End Function
    ''' <summary>
    ''' Returns the grade label when the grade is a real grade and falls back to a compact class
    ''' label otherwise. For example, Grade "A" gives "G1" whatever the class is, while Grade "E"
    ''' (特別) or an unlisted grade with class "010" gives Val 10, and 10 × 100 is "1000". Val reads a
    ''' blank or non-numeric class as 0, which reaches Case Else and returns "", so no exception is
    ''' thrown here.
    ''' </summary>
    Public Function Conv_Joken_Class(ByVal ClassJV As String, ByVal Grade As String) As String
        Dim Tmp As String
        Tmp = Conv_Grade(Grade)
        If (Tmp = "") Or (Tmp = "特別") Then
            Select Case Val(ClassJV)
                Case 1 To 99
                    ' The "#" format gives plain half-width digits with no unit, unlike Conv_Joken
                    ' and Conv_Class, so "005" becomes "500".
                    Conv_Joken_Class = Format(Val(ClassJV) * 100, "#")
                Case 100
                    Conv_Joken_Class = "１億"
                Case 701
                    Conv_Joken_Class = "新馬"
                Case 702
                    Conv_Joken_Class = "未出走"
                Case 703
                    Conv_Joken_Class = "未勝利"
                Case 999
                    Conv_Joken_Class = "OP"
                Case Else
                    Conv_Joken_Class = ""
            End Select
        Else
            Conv_Joken_Class = Conv_Grade(Grade)
        End If
    End Function
    ''' <summary>
    ''' Maps a one-character code to a weight-rule label. "0" and any unlisted code return "".
    ''' </summary>
    Public Function Conv_Juryo(ByVal Code As String) As String
        Dim TmpName As String
        TmpName = ""
        Select Case Code
            Case "0"
                TmpName = ""
            Case "1"
                TmpName = "ハンデ"
            Case "2"
                TmpName = "別定"
            Case "3"
                TmpName = "馬齢"
            Case "4"
                TmpName = "定量"
            Case Else

        End Select
        Conv_Juryo = TmpName
    End Function
    ''' <summary>
    ''' Maps a two-digit track code to its full surface, direction and course text.
    ''' Conv_Track_Ryaku, Conv_Track_RL and Conv_UchiSoto split the same codes into surface,
    ''' direction and inner/outer parts, so a new track code needs a case in each of the four. An
    ''' unlisted code returns "".
    ''' </summary>
    Public Function Conv_Track(ByVal Code As String) As String
        Select Case Code
            Case "10"
                Conv_Track = "芝 直線"
            Case "11"
                Conv_Track = "芝 左"
            Case "12"
                Conv_Track = "芝 左外"
            Case "13"
                Conv_Track = "芝 左内 -> 外"
            Case "14"
                Conv_Track = "芝 左外 -> 内"
            Case "15"
                Conv_Track = "芝 左内２周"
            Case "16"
                Conv_Track = "芝 左外２周"
            Case "17"
                Conv_Track = "芝 右"
            Case "18"
                Conv_Track = "芝 右外回り"
            Case "19"
                Conv_Track = "芝 右内 -> 外"
            Case "20"
                Conv_Track = "芝 右外 -> 内"
            Case "21"
                Conv_Track = "芝 右内２周"
            Case "22"
                Conv_Track = "芝 右外２周"
            Case "23"
                Conv_Track = "ダート 左"
            Case "24"
                Conv_Track = "ダート 右"
            Case "25"
                Conv_Track = "ダート 左内"
            Case "26"
                Conv_Track = "ダート 右外"
            Case "27"
                Conv_Track = "サンド 左"
            Case "28"
                Conv_Track = "サンド 右"
            Case "29"
                Conv_Track = "ダート 直線"
            Case "51"
                Conv_Track = "障害 芝 襷"
            Case "52"
                Conv_Track = "障害 芝 -> ダート"
            Case "53"
                Conv_Track = "障害 芝 左"
            Case "54"
                Conv_Track = "障害 芝"
            Case "55"
                Conv_Track = "障害 芝 外回り"
            Case "56"
                Conv_Track = "障害 芝 外 -> 内"
            Case "57"
                Conv_Track = "障害 芝 内 -> 外"
            Case "58"
                Conv_Track = "障害 芝 内２周"
            Case "59"
                Conv_Track = "障害 芝 外２周"
            Case Else
                Conv_Track = ""
        End Select
    End Function

    ''' <summary>
    ''' Maps a one-character code to a one-kanji condition label. There is no Case Else, but the
    ''' empty starting value covers "0" and unlisted codes alike.
    ''' </summary>
    Public Function Conv_Jotai(ByVal Code As String) As String
        Dim TmpName As String
        TmpName = ""
        Select Case Code
            Case "0"
                TmpName = ""
            Case "1"
                TmpName = "良"
            Case "2"
                TmpName = "稍"
            Case "3"
                TmpName = "重"
            Case "4"
                TmpName = "不"
        End Select
        Conv_Jotai = TmpName
    End Function
    ''' <summary>
    ''' Maps a one-character code to a weather label of one or two kanji. Unlisted codes return the
    ''' starting empty string.
    ''' </summary>
    Public Function Conv_Tenki(ByVal Code As String) As String
        Dim TmpName As String

        TmpName = ""
        Select Case Code
            Case "0"
                TmpName = ""
            Case "1"
                TmpName = "晴"
            Case "2"
                TmpName = "曇"
            Case "3"
                TmpName = "雨"
            Case "4"
                TmpName = "小雨"
            Case "5"
                TmpName = "雪"
            Case "6"
                TmpName = "小雪"
        End Select
        Conv_Tenki = TmpName
    End Function
    ''' <summary>
    ''' Gives the full label for an abnormal-result code. Conv_Ijo_Ryaku covers the same codes 1–7
    ''' with short labels, so the two must be changed together. "0" and unlisted codes return "".
    ''' </summary>
    Public Function Conv_Ijo(ByVal Code As String) As String
        Dim TmpName As String
        TmpName = ""
        Select Case Code
            Case "0"
                TmpName = ""
            Case "1"
                TmpName = "出走取消"
            Case "2"
                TmpName = "発走除外"
            Case "3"
                TmpName = "競走除外"
            Case "4"
                TmpName = "競走中止"
            Case "5"
                TmpName = "失格"
            Case "6"
                TmpName = "落馬再騎乗"
            Case "7"
                TmpName = "降着"
        End Select
        Conv_Ijo = TmpName
    End Function
    ''' <summary>
    ''' Gives the short form of Conv_Ijo's labels for the same codes. Most labels are two
    ''' characters, and 5 and 7 repeat the full text because it is already that short.
    ''' </summary>
    Public Function Conv_Ijo_Ryaku(ByVal Code As String) As String
        Dim TmpName As String
        TmpName = ""
        Select Case Code
            Case "0"
                TmpName = ""
            Case "1"
                TmpName = "取消"
            Case "2"
                TmpName = "発除"
            Case "3"
                TmpName = "競除"
            Case "4"
                TmpName = "中止"
            Case "5"
                TmpName = "失格"
            Case "6"
                TmpName = "再騎"
            Case "7"
                TmpName = "降着"
        End Select
        Conv_Ijo_Ryaku = TmpName
    End Function
    ''' <summary>
    ''' Maps a three-character margin code to text, and the code must keep its padding. The first
    ''' character is the whole number of lengths, and the last two are a fraction or spaces, so "
    ''' 12" is 1/2 and "112" is 1 1/2. Letter codes such as "H  " name the short margins, and "Z  "
    ''' stands for ten lengths. A trimmed code such as "1" matches nothing and returns "".
    ''' </summary>
    Public Function Conv_Chakusa(ByVal Code As String) As String
        Dim TmpName As String
        TmpName = ""
        Select Case Code
            Case " 12"
                TmpName = "1/2馬身"
            Case " 34"
                TmpName = "3/4馬身"
            Case "1  "
                TmpName = "1馬身"
            Case "112"
                TmpName = "1 1/2馬身"
            Case "114"
                TmpName = "1 1/4馬身"
            Case "134"
                TmpName = "1 3/4馬身"
            Case "2  "
                TmpName = "2馬身"
            Case "212"
                TmpName = "2 1/2馬身"
            Case "3  "
                TmpName = "3馬身"
            Case "312"
                TmpName = "3 1/2馬身"
            Case "4  "
                TmpName = "4馬身"
            Case "5  "
                TmpName = "5馬身"
            Case "6  "
                TmpName = "6馬身"
            Case "7  "
                TmpName = "7馬身"
            Case "8  "
                TmpName = "8馬身"
            Case "9  "
                TmpName = "9馬身"
            Case "A  "
                TmpName = "アタマ"
            Case "D  "
                TmpName = "同着"
            Case "H  "
                TmpName = "ハナ"
            Case "K  "
                TmpName = "クビ"
            Case "T  "
                TmpName = "大差"
            Case "Z  "
                TmpName = "10馬身"
        End Select
        Conv_Chakusa = TmpName
    End Function
    ''' <summary>
    ''' Maps a one-digit breed code to its name. "0" and any unlisted code return "".
    ''' </summary>
    Public Function Conv_Hinsyu(ByVal Code As String) As String
        Dim TmpName As String
        TmpName = ""
        Select Case Code
            Case "1"
                TmpName = "サラブレッド"
            Case "2"
                TmpName = "サラブレッド系種"
            Case "3"
                TmpName = "準サラブレッド"
            Case "4"
                TmpName = "軽半血種"
            Case "5"
                TmpName = "アングロアラブ"
            Case "6"
                TmpName = "アラブ系種"
            Case "7"
                TmpName = "アラブ"
            Case "8"
                TmpName = "中半血種"
        End Select
        Conv_Hinsyu = TmpName
    End Function
    ''' <summary>
    ''' Maps a one-digit sex code to a single label. Code 3 returns half-width katakana, the same
    ''' form Conv_Kigo uses in "牡・ｾﾝ". Any other code returns "".
    ''' </summary>
    Public Function Conv_Sex(ByVal Code As String) As String
        Dim TmpName As String
        TmpName = ""
        Select Case Code
            Case "1"
                TmpName = "牡"
            Case "2"
                TmpName = "牝"
            Case "3"
                TmpName = "ｾﾝ"
        End Select
        Conv_Sex = TmpName
    End Function
    ''' <summary>
    ''' Maps a two-digit, zero-padded colour code to a two-kanji label. "1" will not match "01", and
    ''' "00" or any unlisted code returns "".
    ''' </summary>
    Public Function Conv_Keiro(ByVal Code As String) As String
        Dim TmpName As String
        TmpName = ""
        Select Case Code
            Case "01"
                TmpName = "栗毛"
            Case "02"
                TmpName = "栃栗"
            Case "03"
                TmpName = "鹿毛"
            Case "04"
                TmpName = "黒鹿"
            Case "05"
                TmpName = "青鹿"
            Case "06"
                TmpName = "青毛"
            Case "07"
                TmpName = "芦毛"
            Case "08"
                TmpName = "栗粕"
            Case "09"
                TmpName = "鹿粕"
            Case "10"
                TmpName = "青粕"
            Case "11"
                TmpName = "白毛"
        End Select
        Conv_Keiro = TmpName
    End Function
    ''' <summary>
    ''' Maps a two-digit code to a fixed combination of bracketed markers, where square brackets are
    ''' a different marker from round ones with the same kanji. Codes missing from the list, such as
    ''' 13, 14, 28–30 and 32–39, return the same "" as "00".
    ''' </summary>
    Public Function Conv_Uma_Kigo(ByVal Code As String) As String
        Dim TmpName As String
        TmpName = ""
        Select Case Code
            Case "00"
                TmpName = ""
            Case "01"
                TmpName = "(抽)"
            Case "02"
                TmpName = "[抽]"
            Case "03"
                TmpName = "(父)"
            Case "04"
                TmpName = "(市)"
            Case "05"
                TmpName = "(地)"
            Case "06"
                TmpName = "(外)"
            Case "07"
                TmpName = "(父)(抽)"
            Case "08"
                TmpName = "(父)(市)"
            Case "09"
                TmpName = "(父)(地)"
            Case "10"
                TmpName = "(市)(地)"
            Case "11"
                TmpName = "(外)(地)"
            Case "12"
                TmpName = "(父)(市)(地)"
            Case "15"
                TmpName = "(招)"
            Case "16"
                TmpName = "(招)(外)"
            Case "17"
                TmpName = "(招)(父)"
            Case "18"
                TmpName = "(招)(市)"
            Case "19"
                TmpName = "(招)(父)(市)"
            Case "20"
                TmpName = "(父)(外)"
            Case "21"
                TmpName = "[地]"
            Case "22"
                TmpName = "(外)[地]"
            Case "23"
                TmpName = "(父)[地]"
            Case "24"
                TmpName = "(市)[地]"
            Case "25"
                TmpName = "(父)(市)[地]"
            Case "26"
                TmpName = "[外]"
            Case "27"
                TmpName = "(父)[外]"
            Case "31"
                TmpName = "(持)"
            Case "40"
                TmpName = "(父)(外)(地)"
            Case "41"
                TmpName = "(父)(外)[地]"
        End Select
        Conv_Uma_Kigo = TmpName
    End Function
    ''' <summary>
    ''' Here "0" is a real value and maps to a name, unlike most functions in the module where "0"
    ''' means empty. Only a blank or any other code returns "".
    ''' </summary>
    Public Function Conv_Toresen(ByVal Code As String) As String
        Dim TmpName As String
        Select Case Code
            Case "0"
                TmpName = "美浦"
            Case "1"
                TmpName = "栗東"
            Case Else
                TmpName = ""
        End Select
        Conv_Toresen = TmpName
    End Function
    ''' <summary>
    ''' Maps a one-character code to a one-kanji affiliation mark. "0" and any unlisted code return
    ''' "".
    ''' </summary>
    Public Function Conv_Tozai(ByVal Code As String) As String
        Dim TmpName As String
        TmpName = ""
        Select Case Code
            Case "0"
                TmpName = ""
            Case "1"
                TmpName = "東"
            Case "2"
                TmpName = "西"
            Case "3"
                TmpName = "招"
            Case "4"
                TmpName = "外"
        End Select
        Conv_Tozai = TmpName
    End Function
    ''' <summary>
    ''' Maps a one-character code to a licence category label. "0" and any unlisted code return "".
    ''' </summary>
    Public Function Conv_Kisi(ByVal Code As String) As String
        Dim TmpName As String
        TmpName = ""
        Select Case Code
            Case "0"
                TmpName = ""
            Case "1"
                TmpName = "平障"
            Case "2"
                TmpName = "平地"
            Case "3"
                TmpName = "障害"
        End Select
        Conv_Kisi = TmpName
    End Function
    ''' <summary>
    ''' Maps a one-character code to a marker symbol for display beside a name. "0" and any unlisted
    ''' code return "".
    ''' </summary>
    Public Function Conv_Minarai(ByVal Code As String) As String
        Dim TmpName As String
        TmpName = ""
        Select Case Code
            Case "0"
                TmpName = ""
            Case "1"
                TmpName = "☆"
            Case "2"
                TmpName = "△"
            Case "3"
                TmpName = "▲"
        End Select
        Conv_Minarai = TmpName
    End Function
    ''' <summary>
    ''' Only "000" and "999" are replaced with text. Every other code, including a blank one, is
    ''' returned unchanged with its leading zeros, so "480" stays "480" and "098" stays "098".
    ''' </summary>
    Public Function Conv_Batai(ByVal Code As String) As String
        Dim TmpName As String
        Select Case Code
            Case "000"
                TmpName = "ﾄﾘｹｼ"
            Case "999"
                TmpName = "計量不能"
            Case Else
                TmpName = Code
        End Select
        Conv_Batai = TmpName
    End Function
    ''' <summary>
    ''' Only exactly three spaces turns into ""; any other string, including a shorter blank, is
    ''' passed through unchanged. This pairs with Conv_ZogenSa, which reads the same kind of blank
    ''' field.
    ''' </summary>
    Public Function Conv_ZogenFugo(ByVal Code As String) As String
        Dim TmpName As String
        Select Case Code
            Case "   "
                TmpName = ""
            Case Else
                TmpName = Code
        End Select

        Conv_ZogenFugo = TmpName
    End Function

    ''' <summary>
    ''' After the blank and "999" cases, Val turns the code into a number and the assignment turns
    ''' that back into a string. This drops leading zeros: "012" becomes "12" and "000" becomes "0".
    ''' </summary>
    Public Function Conv_ZogenSa(ByVal Code As String) As String
        Dim TmpName As String
        Select Case Code
            Case "   "
                TmpName = ""
            Case "999"
                TmpName = "計量不能"
            Case Else
                TmpName = Val(Code)
        End Select
        Conv_ZogenSa = TmpName
    End Function

    ''' <summary>
    ''' Uses Val, so padding and leading zeros do not matter. Codes 1–99 give half-width digits with
    ''' the literal 万, so "05" gives "500万". Code 100 uses full-width text and 999 uses half-width
    ''' katakana. The other class functions give different text for the same codes: Conv_Joken gives
    ''' full-width "以下" forms, and Conv_Class_RTD gives "１億" and "OP".
    ''' </summary>
    Public Function Conv_Class(ByVal Code As String) As String
        Dim TmpName As String
        Select Case Val(Code)
            Case 1 To 99
                TmpName = Format(Val(Code) * 100, "#万")
            Case 100
                TmpName = "１億円"
            Case 701
                TmpName = "新馬"
            Case 702
                TmpName = "未出走"
            Case 703
                TmpName = "未勝利"
            Case 999
                TmpName = "ｵｰﾌﾟﾝ"
            Case Else
                TmpName = ""
        End Select
        Conv_Class = TmpName
    End Function
    ''' <summary>
    ''' Same as Conv_Class except for 100 and 999. Its results match Conv_Joken_Class's class branch
    ''' except that this function adds 万 to the 1–99 range.
    ''' </summary>
    Public Function Conv_Class_RTD(ByVal Code As String) As String
        Dim TmpName As String
        Select Case Val(Code)
            Case 1 To 99
                TmpName = Format(Val(Code) * 100, "#万")
            Case 100
                TmpName = "１億"
            Case 701
                TmpName = "新馬"
            Case 702
                TmpName = "未出走"
            Case 703
                TmpName = "未勝利"
            Case 999
                TmpName = "OP"
            Case Else
                TmpName = ""
        End Select
        Conv_Class_RTD = TmpName
    End Function

    ''' <summary>
    ''' Reduces each track code to one character for its surface. 10–22 are 芝, 23–26 and 29 are ダ,
    ''' 27–28 are サ, and 51–59 are 障, following the surface words in Conv_Track's text.
    ''' </summary>
    Public Function Conv_Track_Ryaku(ByVal Code As String) As String
        Dim TmpName As String
        Select Case Code
            Case "10"
                TmpName = "芝"
            Case "11"
                TmpName = "芝"
            Case "12"
                TmpName = "芝"
            Case "13"
                TmpName = "芝"
            Case "14"
                TmpName = "芝"
            Case "15"
                TmpName = "芝"
            Case "16"
                TmpName = "芝"
            Case "17"
                TmpName = "芝"
            Case "18"
                TmpName = "芝"
            Case "19"
                TmpName = "芝"
            Case "20"
                TmpName = "芝"
            Case "21"
                TmpName = "芝"
            Case "22"
                TmpName = "芝"
            Case "23"
                TmpName = "ダ"
            Case "24"
                TmpName = "ダ"
            Case "25"
                TmpName = "ダ"
            Case "26"
                TmpName = "ダ"
            Case "27"
                TmpName = "サ"
            Case "28"
                TmpName = "サ"
            Case "29"
                TmpName = "ダ"
            Case "51"
                TmpName = "障"
            Case "52"
                TmpName = "障"
            Case "53"
                TmpName = "障"
            Case "54"
                TmpName = "障"
            Case "55"
                TmpName = "障"
            Case "56"
                TmpName = "障"
            Case "57"
                TmpName = "障"
            Case "58"
                TmpName = "障"
            Case "59"
                TmpName = "障"
            Case Else
                TmpName = ""
        End Select
        Conv_Track_Ryaku = TmpName
    End Function

    ''' <summary>
    ''' Gives only the direction character. Straight courses 10 and 29 give 直. Among the 50s, only
    ''' 53 gives a direction (左), matching Conv_Track's text, and the other codes there return "".
    ''' </summary>
    Public Function Conv_Track_RL(ByVal Code As String) As String
        Dim TmpName As String
        Select Case Code
            Case "10"
                TmpName = "直"
            Case "11"
                TmpName = "左"
            Case "12"
                TmpName = "左"
            Case "13"
                TmpName = "左"
            Case "14"
                TmpName = "左"
            Case "15"
                TmpName = "左"
            Case "16"
                TmpName = "左"
            Case "17"
                TmpName = "右"
            Case "18"
                TmpName = "右"
            Case "19"
                TmpName = "右"
            Case "20"
                TmpName = "右"
            Case "21"
                TmpName = "右"
            Case "22"
                TmpName = "右"
            Case "23"
                TmpName = "左"
            Case "24"
                TmpName = "右"
            Case "25"
                TmpName = "左"
            Case "26"
                TmpName = "右"
            Case "27"
                TmpName = "左"
            Case "28"
                TmpName = "右"
            Case "29"
                TmpName = "直"
            Case "53"
                TmpName = "左"
            Case Else
                TmpName = ""
        End Select
        Conv_Track_RL = TmpName
    End Function
    ''' <summary>
    ''' Returns an inner/outer marker only for codes whose Conv_Track text names one. For example,
    ''' 18 ("芝 右外回り") gives 外 and 13 gives 内外 for an inner-to-outer course. Codes such as 11, 17, 23
    ''' and 51–54 return "".
    ''' </summary>
    Public Function Conv_UchiSoto(ByVal Code As String) As String
        Dim TmpName As String
        Select Case Code
            Case "12"
                TmpName = "外"
            Case "13"
                TmpName = "内外"
            Case "14"
                TmpName = "外内"
            Case "15"
                TmpName = "内"
            Case "16"
                TmpName = "外"
            Case "18"
                TmpName = "外"
            Case "19"
                TmpName = "内外"
            Case "20"
                TmpName = "外内"
            Case "21"
                TmpName = "内"
            Case "22"
                TmpName = "外"
            Case "25"
                TmpName = "内"
            Case "26"
                TmpName = "外"
            Case "55"
                TmpName = "外"
            Case "56"
                TmpName = "外内"
            Case "57"
                TmpName = "内外"
            Case "58"
                TmpName = "内"
            Case "59"
                TmpName = "外"
            Case Else
                TmpName = ""
        End Select
        Conv_UchiSoto = TmpName
    End Function
    ''' <summary>
    ''' Code "1" returns the OddsTime argument as given, so the caller decides that text; every
    ''' other listed code gives a fixed status label. Unlisted codes return "".
    ''' </summary>
    Public Function Odds_Kakutei(ByVal Code As String, ByVal OddsTime As String) As String
        Dim TmpName As String
        TmpName = ""
        Select Case Code
            Case "1"
                TmpName = OddsTime
            Case "2"
                TmpName = "前日売最終"
            Case "3"
                TmpName = "最終"
            Case "4"
                TmpName = "確定"
            Case "5"
                TmpName = "確定(月曜)"
            Case "9"
                TmpName = "レース中止"
            Case "0"
                TmpName = "レコード削除"
        End Select
        Odds_Kakutei = TmpName
    End Function

    ''' <summary>
    ''' Only 0, 1, 3 and 7 are listed. Any other value, such as 2, returns "" and cannot be told
    ''' apart from a missing flag.
    ''' </summary>
    Public Function Odds_Flag(ByVal Code As String) As String
        Dim TmpName As String
        TmpName = ""
        Select Case Code
            Case "0"
                TmpName = "発売なし"
            Case "1"
                TmpName = "発売前取消"
            Case "3"
                TmpName = "発売後取消"
            Case "7"
                TmpName = "発売あり"
        End Select
        Odds_Flag = TmpName
    End Function
    ''' <summary>
    ''' Maps a one-digit code to a place-payout label. Unlisted codes return "".
    ''' </summary>
    Public Function Odds_Flag_Fuk(ByVal Code As String) As String
        Dim TmpName As String
        TmpName = ""
        Select Case Code
            Case "0"
                TmpName = "複勝発売なし"
            Case "1"
                TmpName = "2着まで払い"
            Case "2"
                TmpName = "3着まで払い"
        End Select
        Odds_Flag_Fuk = TmpName
    End Function
    ''' <summary>
    ''' All-zero strings of two to eight characters become "". Anything else goes through Val, so
    ''' "03" gives "3". A single "0" or a blank field is not in the list, so Val turns it into "0"
    ''' rather than "".
    ''' </summary>
    Public Function Odds_Ninki(ByVal Ninki As String) As String
        Dim TmpName As String
        Select Case Ninki
            Case "00"
                TmpName = ""
            Case "000"
                TmpName = ""
            Case "0000"
                TmpName = ""
            Case "00000"
                TmpName = ""
            Case "000000"
                TmpName = ""
            Case "0000000"
                TmpName = ""
            Case "00000000"
                TmpName = ""
            Case Else
                TmpName = Val(Ninki)
        End Select
        Odds_Ninki = TmpName
    End Function
    ''' <summary>
    ''' Treats the last digit as tenths and puts a decimal point before it. For example, "0025" has
    ''' a Val of 25, which is nonzero, so the result is "002" &amp; "." &amp; "5", or "002.5",
    ''' keeping the leading zeros. Val skips leading spaces, so " 12" also takes this path and gives
    ''' " 1.2".
    ''' </summary>
    Public Function Conv_Odds(ByVal Odds As String) As String
        Dim TmpName As String
        Conv_Odds = ""
        TmpName = ""
        ' A zero value is sorted by its first character: a space or "0" gives an empty result, and
        ' "-" or "*" (Val reads both as 0) give the half-width katakana mark. Any other first
        ' character falls to the empty Case Else.
        If Val(Odds) = 0 Then
            Select Case Left(Odds, 1)
                Case " "
                    TmpName = ""
                Case "0"
                    TmpName = ""
                Case "-"
                    TmpName = "ﾄﾘｹｼ"
                Case "*"
                    TmpName = "ﾄﾘｹｼ"
                Case Else

            End Select
        Else
            ' Len(Odds) - 1 is never negative here, because a nonzero Val means the string holds
            ' at least one digit.
            TmpName = Left(Odds, Len(Odds) - 1)
            TmpName = TmpName & "." & Right(Odds, 1)
        End If
        Conv_Odds = TmpName
    End Function

End Module
