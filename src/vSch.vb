''' <summary>
''' Holds schedule records, one per non-blank line, and reads fields from the selected record by
''' fixed position. Jv_Open caches the lines in strData from index 1. Jv_READ picks a record by
''' index, while Jv_DATA lets a caller set a record string directly; either way JraText is what the
''' field accessors slice. Positions 27 onward hold three special-race slots of 118 each, read
''' through MidB by the Index3 accessors.
''' </summary>
Public Class vSch

    Dim kz As Integer
    Private JraFile As Boolean
    Private strReturn As String = ""
    Private JraText As String = ""
    Private SeiText(3) As String
    Private strData() As String

    ''' <summary>
    ''' Lines that are only whitespace are skipped, so kz counts records and slot 0 stays empty.
    ''' </summary>
    Public Sub Jv_Open(ByVal Yomi As String)                     '読み込み
        kz = 0
        JraFile = False
        If System.IO.File.Exists(Yomi) Then
            Dim sr As System.IO.StreamReader
            sr = New System.IO.StreamReader(Yomi, System.Text.Encoding.Default)
            While sr.EndOfStream = False
                Dim DataText As String = sr.ReadLine
                If DataText.Trim = "" Then Continue While
                kz = kz + 1
                ReDim Preserve strData(kz)
                strData(kz) = DataText
            End While
            sr.Close()
            JraFile = True
        End If
    End Sub

    ''' <summary>
    ''' Index must lie from 1 to kz; with no file loaded, JraText keeps its previous value.
    ''' </summary>
    Public Sub Jv_READ(ByVal Index As Integer)                     '検索
        If JraFile = True Then
            JraText = strData(Index)
        End If
    End Sub

    Public Sub Jv_Close()
        If JraFile = True Then
            strData = Nothing
            strData = Nothing
            JraFile = False
        End If
    End Sub

    Public Function Count() As Integer           'データ件数
        Return kz                                'データ件数返し
    End Function

    Public Function FileExists() As Boolean
        Return JraFile
    End Function

    Public Sub Jv_DATA(ByVal Yomi As String)
        JraText = Yomi
    End Sub

    Public Function Week() As String
        Dim dt As DateTime
        ' If JvDate does not parse, for example on a blank record, dt keeps its default value and
        ' that value's day is returned; "ddd" follows the current culture.
        If DateTime.TryParse(JvDate, dt) = True Then
            dt = DateTime.Parse(JvDate)
        End If
        Return dt.ToString("ddd")
    End Function

    Public Function JvDate() As String          'yyyy/MM/dd
        Return Year() & "/" & Month() & "/" & Day()
    End Function

    Public Function Date8() As String                  'yyyyMMdd
        Return Year() & Month() & Day()
    End Function

    Public Function DateBabaRace() As String           'yyyyMMddss
        ' Ten characters: yyyyMMdd followed by the two-character place code.
        Return Year() & Month() & Day() & BabaNo()
    End Function

    Public Function ID() As String          'LA
        Return Mid(JraText, 1, 2)             'LA
    End Function

    Public Function DataKubun() As String          'LA
        Return MidB(JraText, 3, 1)             'LA
    End Function

    Public Function MakeDate() As String
        Return Mid(JraText, 4, 4) & "/" & Mid(JraText, 8, 2) & "/" & MidB(JraText, 10, 2)          '作成データー
    End Function

    Public Function Year() As String
        Return Mid(JraText, 12, 4)          '年
    End Function

    Public Function Month() As String
        Return Mid(JraText, 16, 2)          '月
    End Function

    Public Function Day() As String
        Return Mid(JraText, 18, 2)          '日
    End Function

    Public Function BabaNo() As String
        Return Mid(JraText, 20, 2)          '場所ＣＤ
    End Function

    Public Function Baba() As String
        Return Conv_Baba(BabaNo)               '場所コード
    End Function

    Public Function Kaiji() As String
        Return Mid(JraText, 22, 2)          '回次
    End Function

    Public Function Nichi() As String
        Return Mid(JraText, 24, 2)          '何日目
    End Function

    Public Function Youbi() As String
        Return Conv_Week(Mid(JraText, 26, 1))  '曜日
    End Function

    ''' <summary>
    ''' Slot Index3 starts at Index3 * 118 - 117 (1, 119, 237). Within a slot: 1-4 number, 5-64
    ''' Hondai, 65-84, 85-96 and 97-102 the short names, 103-105 Kai, 106 Grade, 107-108 Sara,
    ''' 109-111 Kigo, 112 Juryo, 113-116 Kyori, 117-118 Track.
    ''' </summary>
    Public Function TokuNo(ByVal Index3 As Integer) As String          '特別登録番号
        ' Each accessor recomputes strReturn from JraText, so it carries no state between calls.
        strReturn = MidB(JraText, 27, 354)          '編集データー
        Return MidB(strReturn, Index3 * 118 - 117, 4)
    End Function

    Public Function Hondai(ByVal Index3 As Integer) As String          '特別競走名本題
        strReturn = MidB(JraText, 27, 354)          '編集データー
        Return MidB(strReturn, Index3 * 118 - 113, 60).Trim
    End Function

    Public Function Ryakusyo10(ByVal Index3 As Integer) As String          '特別競走名略称１０文字
        strReturn = MidB(JraText, 27, 354)          '編集データー
        Return MidB(strReturn, Index3 * 118 - 53, 20).Trim
    End Function

    Public Function Ryakusyo6(ByVal Index3 As Integer) As String          '特別競走名略称６文字
        strReturn = MidB(JraText, 27, 354)          '編集データー
        Return MidB(strReturn, Index3 * 118 - 33, 12).Trim
    End Function

    Public Function Ryakusyo3(ByVal Index3 As Integer) As String          '特別競走名略称３文字
        strReturn = MidB(JraText, 27, 354)          '編集データー
        Return MidB(strReturn, Index3 * 118 - 21, 6).Trim
    End Function

    Public Function Kai(ByVal Index3 As Integer) As String          '回数
        strReturn = MidB(JraText, 27, 354)          '編集データー
        Return MidB(strReturn, Index3 * 118 - 15, 3)
    End Function

    Public Function Grade(ByVal Index3 As Integer) As String          'グレートコード
        strReturn = MidB(JraText, 27, 354)          '編集データー
        ' The one-character grade code is passed to Conv_Grade, which gives the returned text.
        Return Conv_Grade(MidB(strReturn, Index3 * 118 - 12, 1))
    End Function

    Public Function Sara(ByVal Index3 As Integer) As String          'レース別条件
        strReturn = MidB(JraText, 27, 354)          '編集データー
        Return Conv_Sara(MidB(strReturn, Index3 * 118 - 11, 2))
    End Function

    Public Function Kigo(ByVal Index3 As Integer) As String          '記号
        strReturn = MidB(JraText, 27, 354)          '編集データー
        Return Conv_Kigo(MidB(strReturn, Index3 * 118 - 9, 3))
    End Function

    Public Function Juryo(ByVal Index3 As Integer) As String          '重量種別
        strReturn = MidB(JraText, 27, 354)          '編集データー
        Return Conv_Juryo(MidB(strReturn, Index3 * 118 - 6, 1))
    End Function

    Public Function Kyori(ByVal Index3 As Integer) As String          '距離
        strReturn = MidB(JraText, 27, 354)          '編集データー
        ' Returned as the raw four-character field without trimming or conversion.
        Return MidB(strReturn, Index3 * 118 - 5, 4)
    End Function

    Public Function Track(ByVal Index3 As Integer) As String          'トラックコード
        strReturn = MidB(JraText, 27, 354)          '編集データー
        Return MidB(strReturn, Index3 * 118 - 1, 2)
    End Function
End Class
