''' <summary>
''' Reads a text file of fixed-layout race records, one per non-blank line, and returns each field
''' of the current record through a function that slices it by position with 受渡.MidB. Jv_Open loads
''' the lines into strData. Jv_READ copies one line into JraText and copies the horse block that
''' starts at position 656 into UmaText. Every field function reads those two shared strings, so a
''' record must be selected before any field is read. Code fields are turned into display text
''' through jv変換. Excel_ListView reads a file directly, loading each line into the same shared
''' strings to build one list row per race.
''' </summary>
Public Class vTOK

    ''' <summary>
    ''' True once a file has been loaded. Jv_READ and Jv_Close do nothing while it is False.
    ''' </summary>
    Private JraFile As Boolean
    Private strReturn, JraText, UmaText As String
    Private strData() As String

    ''' <summary>
    ''' kz is the number of stored lines and the highest valid index into strData. t holds the horse
    ''' count of the row being built in Excel_ListView.
    ''' </summary>
    Private t, kz As Integer

    Public Sub Jv_Open(ByVal Yomi As String)
        ' Counting starts at zero and is incremented before each store, so records sit at indices
        ' 1 to kz and element 0 is never filled. Blank or whitespace-only lines are skipped and
        ' not counted.
        kz = 0
        JraFile = False
        If System.IO.File.Exists(Yomi) Then
            Dim TxtFile As New System.IO.StreamReader(Yomi, System.Text.Encoding.Default)
            Do While TxtFile.Peek <> -1
                Dim _Text = TxtFile.ReadLine
                If _Text.Trim <> "" Then
                    kz += 1
                    ReDim Preserve strData(kz)
                    strData(kz) = _Text
                End If
            Loop
            TxtFile.Close()
            JraFile = True
        End If
    End Sub

    ''' <summary>
    ''' Index runs from 1 to Count(). When no file is loaded, the previously selected JraText and
    ''' UmaText stay in place.
    ''' </summary>
    Public Sub Jv_READ(ByVal Index As Integer)
        If JraFile Then
            JraText = strData(Index)
            ' 21000 characters give room for 300 horse slots of 70 characters each, which the Uma
            ' functions below address.
            UmaText = 受渡.MidB(JraText, 656, 21000)
        End If
    End Sub

    ''' <summary>
    ''' Only the stored lines are released. kz is not reset, so Count keeps its last value until the
    ''' next Jv_Open.
    ''' </summary>
    Public Sub Jv_Close()
        If JraFile Then
            strData = Nothing
            strData = Nothing
            JraFile = False
        End If
    End Sub

    Function Count() As Integer
        Count = kz
    End Function


    Function FileExists() As Boolean
        FileExists = JraFile
    End Function

    ''' <summary>
    ''' Adds one checked row per non-blank line. Aix is the running number of the first horse in
    ''' that race, and Cnt is the total number of horses so far. For example, races of 12 and 16
    ''' horses give rows with Aix=1, Cnt=12 and then Aix=13, Cnt=28.
    ''' </summary>
    Public Sub Excel_ListView(ByVal Yomi As String)
        If Not System.IO.File.Exists(Yomi) Then Exit Sub
        Dim TxtFile As New System.IO.StreamReader(Yomi, System.Text.Encoding.Default)

        Dim Cnt, Ix, Aix As Integer
        Ix = 0 : Aix = 1 : Cnt = 0
        JraFile = True

        With frmMain.ListView2
            .Items.Clear()
            ' JraText and UmaText are overwritten for every line, because the field functions used
            ' for the columns read them.
            Do Until TxtFile.EndOfStream
                JraText = TxtFile.ReadLine
                UmaText = 受渡.MidB(JraText, 656, 21000)

                If JraText.Trim <> "" Then
                    ' Tosu already returns a number string, so CInt receives a plain integer such
                    ' as "16".
                    t = CInt(Tosu())
                    Cnt += t
                    .Items.Add(Baba)
                    .Items(Ix).SubItems.Add(RaceNo)
                    .Items(Ix).SubItems.Add(ClassRA)
                    .Items(Ix).SubItems.Add(Ryakusyo6)
                    .Items(Ix).SubItems.Add(Tosu)
                    .Items(Ix).SubItems.Add(TrackRyaku() & Kyori)
                    .Items(Ix).SubItems.Add(Juryo)
                    .Items(Ix).SubItems.Add(Date8)
                    .Items(Ix).SubItems.Add(Aix.ToString)
                    .Items(Ix).SubItems.Add(Cnt.ToString)
                    .Items(Ix).Checked = True
                    ' Ix advances only when a row was added, so it stays equal to the index of the
                    ' item just created.
                    Ix += 1 : Aix += t
                End If
            Loop
        End With
        TxtFile.Close()
    End Sub

    ''' <summary>
    ''' Joins the venue code, distance and track code as raw fixed-width text. It does not join
    ''' display names.
    ''' </summary>
    Function RecKEY() As String
        RecKEY = BabaNo() & Kyori() & TrackCD()
    End Function

    ''' <summary>
    ''' JvDate is built from the Year, Month and Day fields. If it cannot be parsed, temp keeps the
    ''' default DateTime value, and the weekday of that value is returned. "ddd" gives the
    ''' abbreviated day name of the current culture.
    ''' </summary>
    Function Week() As String
        Dim temp As DateTime
        If DateTime.TryParse(JvDate, temp) Then
            temp = DateTime.Parse(JvDate)
        End If
        Week = temp.ToString("ddd")
    End Function

    Function JvDate() As String
        JvDate = Year() & "/" & Month() & "/" & Day()
    End Function


    ''' <summary>
    ''' Produces the eight-character yyyymmdd form of the Year, Month and Day fields.
    ''' </summary>
    Function Date8() As String
        Date8 = Year() & Month() & Day()
    End Function

    Function DateBabaRace() As String
        ' Adds the two-character venue code and the two-character race number to the yyyymmdd
        ' date.
        DateBabaRace = Year() & Month() & Day() & BabaNo() & RaceNo()
    End Function

    Function LuckeyNumber() As String
        LuckeyNumber = 計算.Sureki(Year(), Month(), Day()).ToString()
    End Function


    ''' <summary>
    ''' Record positions are 1-based start offsets with lengths, matching the layout of the whole
    ''' record.
    ''' </summary>
    Function Spec() As String
        Spec = 受渡.MidB(JraText, 1, 2) 'データスペック
    End Function

    Function DataKubun() As String
        DataKubun = 受渡.MidB(JraText, 3, 1) 'データ区分
    End Function

    ''' <summary>
    ''' True only for the kubun values "7", "A" and "B".
    ''' </summary>
    Function DataKubunKakutei() As Boolean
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

    ''' <summary>
    ''' VB Select Case does not fall through, so the cases with empty bodies leave the result False.
    ''' Only "5", "6" and "7" return True.
    ''' </summary>
    Function DataKubunSei() As Boolean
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
    ''' True for "2" through "7". Every other value, including any value that is not listed, returns
    ''' False.
    ''' </summary>
    Function DataKubunFlag() As Boolean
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
    ''' Reads positions 4 to 11, which are separate from the Year, Month and Day fields at positions
    ''' 12 to 19.
    ''' </summary>
    Function MakeDate() As String
        MakeDate = 受渡.MidB(JraText, 4, 4) & "/" & 受渡.MidB(JraText, 8, 2) & "/" & 受渡.MidB(JraText, 10, 2) 'レース情報作成年月日
    End Function

    Function MakeDate8() As String
        MakeDate8 = 受渡.MidB(JraText, 4, 8) 'レース情報作成年月日
    End Function

    Function Year() As String
        Year = 受渡.MidB(JraText, 12, 4) 'データ作成年月日(yyyy)
    End Function

    Function Month() As String
        Month = 受渡.MidB(JraText, 16, 2) 'データ作成年月日(mm)
    End Function

    Function Day() As String
        Day = 受渡.MidB(JraText, 18, 2) 'データ作成年月日(dd)
    End Function

    Function JyoCD() As String
        JyoCD = 受渡.MidB(JraText, 20, 2)  '競馬場コード
    End Function

    Function Baba() As String
        Baba = jv変換.Conv_Baba(JyoCD())
    End Function

    Function BabaNo() As String
        BabaNo = JyoCD()
    End Function

    ' A special-race (TK) record is registered before the race and holds no track condition.
    Function JotaiSiba() As String
        JotaiSiba = ""
    End Function

    Function JotaiDirt() As String
        JotaiDirt = ""
    End Function

    Function Kaiji() As String
        Kaiji = 受渡.MidB(JraText, 22, 2) '開催回次[第N回]
    End Function

    Function Nichi() As String
        Nichi = 受渡.MidB(JraText, 24, 2) '開催日次[N日目]
    End Function

    Function RaceNo() As String
        RaceNo = 受渡.MidB(JraText, 26, 2) 'レース番号
    End Function

    ''' <summary>
    ''' A blank race number gives 0, and "05" gives 5. A value that is not blank and not numeric
    ''' makes CInt throw.
    ''' </summary>
    Function Race() As Integer
        strReturn = "0"
        If Trim(RaceNo) <> "" Then strReturn = RaceNo()
        Race = CInt(strReturn)
    End Function

    Function YoubiCD() As String
        YoubiCD = 受渡.MidB(JraText, 28, 1) '曜日コード
    End Function

    Function Youbi() As String
        Youbi = jv変換.Conv_Week(YoubiCD)
    End Function

    Function TokuNum() As String
        TokuNum = 受渡.MidB(JraText, 29, 4) '特別競走番号
    End Function

    Function Hondai() As String
        Hondai = 受渡.MidB(JraText, 33, 60).Trim '競走名本題
    End Function

    Function Fukudai() As String
        Fukudai = 受渡.MidB(JraText, 93, 60).Trim '競走名副題
    End Function

    Function Kakko() As String
        Kakko = 受渡.MidB(JraText, 153, 60).Trim '競走名カッコ内
    End Function


    Function HondaiEng() As String
        HondaiEng = 受渡.MidB(JraText, 213, 120).Trim '競走名本題欧字 
    End Function

    Function FukudaiEng() As String
        FukudaiEng = 受渡.MidB(JraText, 333, 120).Trim '競走名副題欧字 
    End Function

    Function KakkoEng() As String
        KakkoEng = 受渡.MidB(JraText, 453, 120).Trim '競走名カッコ内欧字 
    End Function

    Function Ryakusyo10() As String
        Ryakusyo10 = 受渡.MidB(JraText, 573, 20).Trim '競走名略称10 
    End Function

    Function Ryakusyo6() As String
        Ryakusyo6 = 受渡.MidB(JraText, 593, 12).Trim '競走名略称6 
    End Function

    Function Ryakusyo3() As String
        Ryakusyo3 = 受渡.MidB(JraText, 605, 6).Trim '競走名略称3 
    End Function

    Function Kubun() As String
        Kubun = 受渡.MidB(JraText, 611, 1) '(グレード)競走名区分
    End Function

    Function Nkai() As String
        ' Reads the same three characters as Kai, passed through 受渡.StrNumber with width 3.
        Nkai = 受渡.StrNumber(受渡.MidB(JraText, 612, 3), 3) '(交流（重賞）のみ)重賞回次[第N回]
    End Function


    Function Kai() As String
        Kai = 受渡.MidB(JraText, 612, 3) '(交流（重賞）のみ)重賞回次[第N回]
    End Function

    Function GradeCD() As String
        GradeCD = 受渡.MidB(JraText, 615, 1) 'グレードコード
    End Function

    Function Grade() As String
        Grade = jv変換.Conv_Grade(GradeCD)
    End Function

    Function SyubetuCD() As String
        SyubetuCD = 受渡.MidB(JraText, 616, 2) '競走種別コード
    End Function

    Function Sara() As String
        Sara = jv変換.Conv_Sara(SyubetuCD)
    End Function

    Function KigoCD() As String
        KigoCD = 受渡.MidB(JraText, 618, 3) '競走記号コード
    End Function

    Function Kigo() As String
        Kigo = jv変換.Conv_Kigo(KigoCD)
    End Function

    Function JyuryoCD() As String
        JyuryoCD = 受渡.MidB(JraText, 621, 1) '重量種別コード
    End Function

    Function Juryo() As String
        Juryo = jv変換.Conv_Juryo(JyuryoCD)
    End Function

    Function JyokenCD(ByVal Index5 As Integer) As String
        ' Reads three characters at 622 + 3*(Index5-1). Index5 = 1 reads position 622, the same
        ' field as Jyoken2, and Index5 = 5 reads position 634, the same field as JyokenMinimo.
        JyokenCD = 受渡.MidB(JraText, 622 + (Index5 * 3) - 3, 3) '競走条件
    End Function

    Function Joken(ByVal Index5 As Integer) As String
        Joken = jv変換.Conv_Joken(JyokenCD(Index5))
    End Function

    Function Jyoken2() As String
        Jyoken2 = 受渡.MidB(JraText, 622, 3) '競走条件２
    End Function

    Function Jyoken3() As String
        Jyoken3 = 受渡.MidB(JraText, 625, 3) '競走条件３
    End Function

    Function Jyoken4() As String
        Jyoken4 = 受渡.MidB(JraText, 628, 3) '競走条件４
    End Function

    Function Jyoken5() As String
        Jyoken5 = 受渡.MidB(JraText, 631, 3) '競走条件５
    End Function

    Function JyokenMinimo() As String
        JyokenMinimo = 受渡.MidB(JraText, 634, 3) '　条件：最若年/馬齢限定/リステッド者数
    End Function

    ''' <summary>
    ''' When Grade gives "" or "特別", the class comes from the numeric JyokenMinimo. A value of 1 to
    ''' 99 is multiplied by 100, so "010" gives "1000" and "005" gives "500", while 100, 701, 702,
    ''' 703 and 999 map to fixed labels. A blank field makes Val return 0, which falls to "". Any
    ''' other grade is returned as it stands.
    ''' </summary>
    Function ClassRA() As String
        Select Case Grade()
            Case "", "特別"
                Select Case Val(JyokenMinimo())
                    Case 1 To 99
                        ClassRA = Format((Val(JyokenMinimo()) * 100), "#")
                    Case 100 : ClassRA = "１億"
                    Case 701 : ClassRA = "新馬"
                    Case 702 : ClassRA = "未出走"
                    Case 703 : ClassRA = "未勝利"
                    Case 999 : ClassRA = "OP"
                    Case Else : ClassRA = ""
                End Select
            Case Else
                ClassRA = Grade()
        End Select
    End Function

    ''' <summary>
    ''' Follows the same rules as ClassRA, except that the 1 to 99 case adds 万, so "010" gives
    ''' "1000万".
    ''' </summary>
    Function JokenRyaku() As String
        Select Case Grade()
            Case "", "特別"
                Select Case Val(JyokenMinimo())
                    Case 1 To 99
                        JokenRyaku = Format((Val(JyokenMinimo()) * 100), "#万")
                    Case 100 : JokenRyaku = "１億"
                    Case 701 : JokenRyaku = "新馬"
                    Case 702 : JokenRyaku = "未出走"
                    Case 703 : JokenRyaku = "未勝利"
                    Case 999 : JokenRyaku = "OP"
                    Case Else : JokenRyaku = ""
                End Select
            Case Else
                JokenRyaku = Grade()
        End Select
    End Function

    Function Kyori() As String
        Kyori = 受渡.MidB(JraText, 637, 4) 'レース距離
    End Function

    Function TrackCD() As String
        TrackCD = 受渡.MidB(JraText, 641, 2) 'トラックコード
    End Function

    Function Track() As String
        Track = Jv変換.Conv_Track(TrackCD)
    End Function

    Function TrackRyaku() As String
        TrackRyaku = Jv変換.Conv_Track_Ryaku(TrackCD)
    End Function

    Function TrackRL() As String
        TrackRL = Jv変換.Conv_Track_RL(TrackCD)
    End Function

    Function CourseKubunCD() As String
        CourseKubunCD = 受渡.MidB(JraText, 643, 2) '(トラックコード)トラック情報[内][外]CD
    End Function

    Function Course() As String
        Course = CourseKubunCD()
    End Function

    Function HandiDate() As String
        HandiDate = 受渡.MidB(JraText, 645, 8) '重量発表月日
    End Function

    ''' <summary>
    ''' Val drops leading zeros and padding, so "016" gives "16" and a blank field gives "0".
    ''' </summary>
    Function Tosu() As String
        Tosu = Val(TorokuTosu()).ToString
    End Function

    Function TorokuTosu() As String
        TorokuTosu = 受渡.MidB(JraText, 653, 3) '登録頭数
    End Function

    ''' <summary>
    ''' Horse n occupies characters 70n-69 to 70n of UmaText, and n starts at 1. Within a slot, the
    ''' number is at 1-3, the pedigree number at 4-13, the name at 14-49, the mark at 50-51, sex at
    ''' 52, affiliation at 53, the trainer code at 54-58, the trainer name at 59-66, the weight at
    ''' 67-69 and the exchange flag at 70.
    ''' </summary>
    Function UmaNo(ByVal Index300 As Integer) As String
        UmaNo = 受渡.MidB(UmaText, (Index300 * 70) - 69, 3) '進入順(馬番)
    End Function

    Function UmaKetto(ByVal Index300 As Integer) As String
        UmaKetto = 受渡.MidB(UmaText, (Index300 * 70) - 66, 10) '血統登録番号
    End Function

    Function UmaBamei(ByVal Index300 As Integer) As String
        UmaBamei = 受渡.MidB(UmaText, (Index300 * 70) - 56, 36).Trim() '馬名
    End Function

    Function UmaKigo(ByVal Index300 As Integer) As String
        UmaKigo = Jv変換.Conv_Uma_Kigo(受渡.MidB(UmaText, (Index300 * 70) - 20, 2)) '馬記号コード
    End Function

    Function UmaSex(ByVal Index300 As Integer) As String
        UmaSex = Jv変換.Conv_Sex(受渡.MidB(UmaText, (Index300 * 70) - 18, 1)) '性別コード
    End Function

    Function UmaTozai(ByVal Index300 As Integer) As String
        UmaTozai = Jv変換.Conv_Tozai(受渡.MidB(UmaText, (Index300 * 70) - 17, 1)) '東西所属コード
    End Function

    Function UmaChokCode(ByVal Index300 As Integer) As String
        UmaChokCode = 受渡.MidB(UmaText, (Index300 * 70) - 16, 5) '調教師コード
    End Function

    Function UmaChok(ByVal Index300 As Integer) As String
        UmaChok = 受渡.MidB(UmaText, (Index300 * 70) - 11, 8).Trim() '調教師名
    End Function

    Function UmaFutan(ByVal Index300 As Integer) As String
        UmaFutan = 受渡.MidB(UmaText, (Index300 * 70) - 3, 3) '負担重量
        ' Inserts a decimal point before the last digit, so "550" gives "55.0".
        UmaFutan = Left(UmaFutan, 2) & "." & Right(UmaFutan, 1)
    End Function

    Function UmaKoryu(ByVal Index300 As Integer) As String
        ' Reads the last character of the horse's 70-character slot. Only "1" and "2" produce a
        ' mark, and every other value gives "".
        Select Case 受渡.MidB(UmaText, (Index300 * 70), 1) '交流区分
            Case "0" : UmaKoryu = ""
            Case "1" : UmaKoryu = "地"
            Case "2" : UmaKoryu = "外"
            Case Else : UmaKoryu = ""
        End Select
    End Function
End Class
