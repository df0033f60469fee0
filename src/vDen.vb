' Parses fixed-position race records from text files read with the system default encoding and
' exposes each field through getter functions. Jv_Open loads the non-blank lines of a file into a
' 1-based array. Jv_READ then picks one line as the current record, cuts out its grouped blocks
' (condition codes, the four prize lists, laps and corner data) and caches the runner count in t.
' Jv_Open_AUTO and JV_KAISAI_INFO instead make the whole file the current record. The field
' getters all read DenText or the cached blocks, so their results belong to whichever record was
' selected last, and Wakjun and the color functions rely on t from that same selection.
Imports System.IO

Public Class vDen

    ''' <summary>
    ''' Set to True only after a file was found and read; Jv_READ and Jv_Close do nothing while it
    ''' is False, and FileExists reports it.
    ''' </summary>
    Private JraFile As Boolean
    Private chkData As Boolean

    Private strReturn As String
    Private DenText As String
    Private LapText As String
    Private ClsText As String

    Private strHonsyokin As String
    Private strHonsyokinBefore As String
    Private strFukasyokin As String
    Private strFukasyokinBefore As String
    Private strCornerInfo As String

    ''' <summary>
    ''' Lines stored by Jv_Open, from index 1 upward; index 0 is never filled.
    ''' </summary>
    Private strData() As String
    ''' <summary>
    ''' Runner count of the current record, taken from Tosu by Jv_READ and by each row of
    ''' Excel_ListView; Wakjun, UmaTan, SanFuk and SanTan depend on it.
    ''' </summary>
    Private t As Integer
    ''' <summary>
    ''' Number of lines Jv_Open stored, which is also the top index of strData and the value Count
    ''' returns.
    ''' </summary>
    Private kz As Integer

    Public Sub Jv_Open_AUTO(ByVal strYomi As String)

        Dim tStreamReader As StreamReader
        Dim fileName As String


        ' The file name is built from the folder in オープン.DenPath plus the given name and ".txt";
        ' if no such file exists, JraFile stays False and DenText keeps its previous content.
        fileName = オープン.DenPath & strYomi & ".txt"
        JraFile = False
        If File.Exists(fileName) Then

            tStreamReader = New StreamReader(fileName, System.Text.Encoding.Default)
            ' The whole file becomes the current record, as in JV_KAISAI_INFO.
            DenText = tStreamReader.ReadToEnd
            tStreamReader.Close()
            JraFile = True

        End If

    End Sub

    ''' <summary>
    ''' Takes a full path, unlike Jv_Open_AUTO, and resets the line count before reading, so a
    ''' missing file leaves Count at 0.
    ''' </summary>
    Public Sub Jv_Open(ByVal Yomi As String)

        Dim tStreamReader As StreamReader
        Dim fileName As String
        Dim Data As String

        kz = 0

        fileName = Yomi
        JraFile = False
        If File.Exists(fileName) Then

            tStreamReader = New StreamReader(fileName, System.Text.Encoding.Default)

            Do While tStreamReader.Peek <> -1

                Data = tStreamReader.ReadLine
                ' Blank or whitespace-only lines are skipped before counting, so indexes run over
                ' non-blank lines only; for example, lines "A", "", "B" give strData(1) = "A",
                ' strData(2) = "B" and kz = 2.
                If Data.Trim = "" Then Continue Do

                kz += 1
                ' The array grows by one slot per kept line, and Preserve keeps the lines already
                ' stored.
                ReDim Preserve strData(kz)
                strData(kz) = Data

            Loop

            tStreamReader.Close()

            JraFile = True

        End If

    End Sub

    ''' <summary>
    ''' Index must lie between 1 and Count, because strData holds lines from slot 1 up to kz.
    ''' </summary>
    Public Sub Jv_READ(ByVal Index As Integer)

        If JraFile Then

            DenText = strData(Index)

            ' The cached blocks are cut once per record here, so the indexed getters (JyokenCD,
            ' LapTime, the prize functions and the corner functions) do not slice DenText again.
            ClsText = MidB(DenText, 623, 15)
            LapText = MidB(DenText, 891, 75)

            strHonsyokin = MidB(DenText, 714, 56)
            strHonsyokinBefore = MidB(DenText, 770, 40)
            strFukasyokin = MidB(DenText, 810, 40)
            strFukasyokinBefore = MidB(DenText, 850, 24)
            strCornerInfo = MidB(DenText, 982, 288)

            ' Caching the runner count here means Jv_READ must run before Wakjun or the bet checks
            ' are used for this record.
            t = CInt(Tosu)

        End If

    End Sub

    ''' <summary>
    ''' Drops the stored lines and clears JraFile; kz is not reset, so Count still returns the old
    ''' line count afterwards.
    ''' </summary>
    Public Sub Jv_Close()

        If JraFile Then

            strData = Nothing
            Erase strData
            JraFile = False

        End If

    End Sub

    Public Function Count() As Integer

        Return kz

    End Function

    ''' <summary>
    ''' Loads the whole file as one record in DenText; kz is set to 0 afterwards, so Count returns 0
    ''' whatever the file holds.
    ''' </summary>
    Public Sub JV_KAISAI_INFO(ByVal Yomi As String)

        Dim tStreamReader As StreamReader
        Dim fileName As String


        fileName = Yomi
        JraFile = False
        If File.Exists(fileName) Then

            tStreamReader = New StreamReader(fileName, System.Text.Encoding.Default)
            DenText = tStreamReader.ReadToEnd
            kz = DenText.Split(CChar(vbCr)).Length
            If DenText.EndsWith(vbCrLf) Then kz -= 1
            tStreamReader.Close()

            kz = 0

            tStreamReader.Close()
            JraFile = True

        End If

    End Sub

    Public Function FileExists() As Boolean

        Return JraFile

    End Function

    ''' <summary>
    ''' Unlike Jv_Open, it reads and shows each line directly and stores nothing in strData; a
    ''' missing file leaves the list untouched.
    ''' </summary>
    Public Sub Excel_ListView(ByVal Yomi As String)

        Dim tStreamReader As StreamReader
        Dim rowsCount As Integer
        Dim fileName As String
        Dim i As Integer

        ' This local kz hides the field, so Count and Jv_Open's line count are not changed by
        ' filling the list.
        Dim kz As Integer


        fileName = Yomi
        If Not File.Exists(fileName) Then Exit Sub

        JraFile = True


        tStreamReader = New StreamReader(fileName, System.Text.Encoding.Default)

        rowsCount = 0
        ' kz holds the running number of the first runner in each row and i the running number of
        ' the last; with rows of 16 and 12 runners, the first row shows 1 and 16 and the second
        ' shows 17 and 28.
        kz = 1
        i = 0

        With frmMain.ListView2

            .Items.Clear()
            ' ファイルを終端まで読み込む
            Do Until tStreamReader.EndOfStream

                DenText = tStreamReader.ReadLine

                ClsText = MidB(DenText, 623, 15)
                LapText = MidB(DenText, 891, 75)

                strHonsyokin = MidB(DenText, 714, 56)
                strHonsyokinBefore = MidB(DenText, 770, 40)
                strFukasyokin = MidB(DenText, 810, 40)
                strFukasyokinBefore = MidB(DenText, 850, 24)
                strCornerInfo = MidB(DenText, 982, 288)

                ' Blank lines add no row, so rowsCount keeps matching the index of the item just
                ' added.
                If DenText.Trim = "" Then Continue Do

                ' t changes on every row, so after the loop it holds the runner count of the last
                ' non-blank line.
                t = CInt(Tosu)
                i += t
                ' ListViewに行を追加する
                .Items.Add(Baba)
                .Items(rowsCount).SubItems.Add(RaceNo)
                .Items(rowsCount).SubItems.Add(ClassRA)
                .Items(rowsCount).SubItems.Add(Ryakusyo6)
                .Items(rowsCount).SubItems.Add(Tosu)
                .Items(rowsCount).SubItems.Add(TrackRyaku() & Kyori)
                .Items(rowsCount).SubItems.Add(StartTime())
                .Items(rowsCount).SubItems.Add(Date8())
                .Items(rowsCount).SubItems.Add(kz.ToString)
                .Items(rowsCount).SubItems.Add(i.ToString)
                .Items(rowsCount).Checked = True

                rowsCount += 1
                kz += t


            Loop
        End With

        tStreamReader.Close()

    End Sub

    ''' <summary>
    ''' The key joins the two-character venue code, the four-character distance and the
    ''' two-character track code, eight characters in all.
    ''' </summary>
    Public Function RecKEY() As String

        RecKEY = BabaNo() & Kyori() & TrackCD()

    End Function

    ''' <summary>
    ''' The race number is written in lowercase hexadecimal, so race 12 appears as "c" in the name.
    ''' </summary>
    Public Function PatFile() As String

        PatFile = "De-" & Hex(BabaNo) & Format(Nichi(), "0") & LCase(Hex(Race())) & ".jra"

    End Function

    ''' <summary>
    ''' The fields are concatenated in a fixed order, with StrFont given widths 2, 2, 28, 14 and 14;
    ''' Tosu comes last unpadded, so 8 runners add "8" and 12 add "12".
    ''' </summary>
    Public Function PAT_Data() As String

        PAT_Data = Date8() _
                            & Baba() _
                            & Year() _
                            & Kaiji() _
                            & Nichi() _
                            & Race() _
                            & HassoTime() _
                            & StrFont(TrackCD(), 2) _
                            & StrFont(TrackRL(), 2) _
                            & Kyori() _
                            & StrFont(Nkai() & " " & Ryakusyo10, 28) _
                            & StrFont(Sara, 14) _
                            & StrFont(StrConv(ClassRA, VbStrConv.Wide), 14) _
                            & Tosu()

    End Function

    ''' <summary>
    ''' If the date text does not parse, jyoho keeps its default DateTime value and that date's day
    ''' name is returned instead.
    ''' </summary>
    Public Function Week() As String

        Dim jyoho As DateTime
        If DateTime.TryParse(JvDate(), jyoho) Then
            jyoho = Date.Parse(JvDate())
        End If
        Return jyoho.ToString("ddd")

    End Function

    Public Function JvDate() As String

        JvDate = Year() & "/" & Month() & "/" & Day()

    End Function

    Public Function Date8() As String

        Date8 = Year() & Month() & Day()

    End Function

    Public Function DateBabaRace() As String

        DateBabaRace = Year() & Month() & Day() & BabaNo() & RaceNo()

    End Function

    Public Function LuckeyNumber() As String

        LuckeyNumber = Sureki(Year, Month, Day).ToString

    End Function

    ''' <summary>
    ''' The registered count in t must exceed 2, and a starter count other than "00" is compared as
    ''' a number, so "02" starters also give False.
    ''' </summary>
    Public Function UmaTan() As Boolean

        UmaTan = True
        If t <= 2 Or (SyussoTosu() <> "00" And SyussoTosu() <= 2) Then UmaTan = False

    End Function

    Public Function SanFuk() As Boolean

        SanFuk = True
        ' Uses the same threshold of 3 as SanTan, checked against both t and the starter count.
        If t <= 3 Or (SyussoTosu() <> "00" And SyussoTosu() <= 3) Then SanFuk = False

    End Function

    Public Function SanTan() As Boolean

        SanTan = True
        If t <= 3 Or (SyussoTosu() <> "00" And SyussoTosu() <= 3) Then SanTan = False

    End Function

    Public Function Spec() As String

        Return MidB(DenText, 1, 2)

    End Function

    Public Function DataKubun() As String

        Return MidB(DenText, 3, 1)

    End Function

    ''' <summary>
    ''' True only for the codes "7", "A" and "B"; every other code gives False.
    ''' </summary>
    Public Function DataKubunKakutei() As Boolean

        Select Case DataKubun()

            Case "7"
                Return True

            Case "A"
                Return True

            Case "B"
                Return True

            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' VB Case branches do not fall through, so the empty branches for "1" to "4" return the
    ''' initial False, and only "5", "6" and "7" give True.
    ''' </summary>
    Public Function DataKubunSei() As Boolean

        DataKubunSei = False

        Select Case DataKubun()

            Case "1"
            Case "2"
            Case "3"
            Case "4"
            Case "5"
                Return True

            Case "6"
                Return True

            Case "7"
                Return True

            Case "8"
            Case "A"
            Case "B"

            Case "9"
            Case "0"

        End Select


    End Function

    ''' <summary>
    ''' True for codes "2" to "7"; "1", "9", "8", "A", "B", "0" and unlisted codes all keep False.
    ''' </summary>
    Public Function DataKubunFlag() As Boolean

        DataKubunFlag = False

        Select Case DataKubun()

            Case "1"
                DataKubunFlag = False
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
                DataKubunFlag = False
            Case "0"

        End Select


    End Function

    Public Function MakeDate() As String

        MakeDate = MidB(DenText, 4, 4) & "/" & MidB(DenText, 8, 2) & "/" & MidB(DenText, 10, 2)

    End Function

    Public Function MakeDate8() As String

        MakeDate8 = MidB(DenText, 4, 8)

    End Function

    Public Function Year() As String

        Year = MidB(DenText, 12, 4)

    End Function

    Public Function Month() As String

        Month = MidB(DenText, 16, 2)

    End Function

    Public Function Day() As String

        Day = MidB(DenText, 18, 2)

    End Function

    Public Function JyoCD() As String

        JyoCD = MidB(DenText, 20, 2)

    End Function

    Public Function Baba() As String

        Baba = Conv_Baba(JyoCD)

    End Function

    Public Function BabaNo() As String

        BabaNo = JyoCD()

    End Function

    Public Function Kaiji() As String

        Kaiji = MidB(DenText, 22, 2)

    End Function

    Public Function Nichi() As String

        Nichi = MidB(DenText, 24, 2)

    End Function

    Public Function RaceNo() As String

        RaceNo = MidB(DenText, 26, 2)

    End Function

    ''' <summary>
    ''' A blank race number gives 0 instead of a conversion error; otherwise "05" becomes 5.
    ''' </summary>
    Public Function Race() As Integer

        strReturn = "0"

        If Trim(RaceNo()) <> "" Then

            strReturn = RaceNo()

        End If

        Race = CInt(strReturn)

    End Function

    Public Function YoubiCD() As String

        YoubiCD = MidB(DenText, 28, 1)

    End Function

    Public Function Youbi() As String

        Youbi = Conv_Week(YoubiCD)

    End Function

    Public Function TokuNum() As String

        TokuNum = MidB(DenText, 29, 4)

    End Function

    Public Function Hondai() As String

        Hondai = MidB(DenText, 33, 60).Trim

    End Function

    Public Function Fukudai() As String

        Fukudai = MidB(DenText, 93, 60).Trim

    End Function

    Public Function Kakko() As String

        Kakko = MidB(DenText, 153, 60).Trim

    End Function

    Public Function HondaiEng() As String

        HondaiEng = MidB(DenText, 213, 120).Trim

    End Function

    Public Function FukudaiEng() As String

        FukudaiEng = MidB(DenText, 333, 120).Trim

    End Function

    Public Function KakkoEng() As String

        KakkoEng = MidB(DenText, 453, 120).Trim

    End Function

    Public Function Ryakusyo10() As String

        Ryakusyo10 = MidB(DenText, 573, 20).Trim

    End Function

    Public Function Ryakusyo6() As String

        Ryakusyo6 = MidB(DenText, 593, 12).Trim

    End Function

    Public Function Ryakusyo3() As String

        Ryakusyo3 = MidB(DenText, 605, 6).Trim

    End Function

    Public Function Kubun() As String

        Kubun = MidB(DenText, 611, 1)

    End Function

    Public Function Nkai() As String

        Nkai = StrNumber(MidB(DenText, 612, 3), 3)

    End Function

    Public Function Kai() As String

        Kai = MidB(DenText, 612, 3)

    End Function

    Public Function GradeCD() As String

        GradeCD = MidB(DenText, 615, 1)

    End Function

    Public Function Grade() As String

        Grade = Conv_Grade(GradeCD)

    End Function

    Public Function GradeCDBefore() As String

        GradeCDBefore = MidB(DenText, 616, 1)

    End Function

    Public Function GradeBefore() As String

        GradeBefore = Conv_Grade(GradeCDBefore)

    End Function

    Public Function SyubetuCD() As String

        SyubetuCD = MidB(DenText, 617, 2)

    End Function

    Public Function Sara() As String

        Sara = Conv_Sara(SyubetuCD)

    End Function

    Public Function KigoCD() As String

        KigoCD = MidB(DenText, 619, 3)

    End Function

    Public Function Kigo() As String

        Kigo = Conv_Kigo(KigoCD)

    End Function

    Public Function JyuryoCD() As String

        JyuryoCD = MidB(DenText, 622, 1)

    End Function

    Public Function Juryo() As String

        Juryo = Conv_Juryo(JyuryoCD)

    End Function

    ''' <summary>
    ''' Index5 selects one of the five three-character codes in ClsText: 1 starts at 1, 5 starts at
    ''' 13; so JyokenCD(1) matches Jyoken2 and JyokenCD(5) matches JyokenMinimo.
    ''' </summary>
    Public Function JyokenCD(ByVal Index5 As Integer) As String

        JyokenCD = MidB(ClsText, Index5 * 3 - 2, 3)

    End Function

    Public Function Joken(ByVal Index5 As Integer) As String

        Joken = Conv_Joken(JyokenCD(Index5))

    End Function

    Public Function Jyoken2() As String

        Jyoken2 = MidB(DenText, 623, 3)

    End Function

    Public Function Jyoken3() As String

        Jyoken3 = MidB(DenText, 626, 3)

    End Function

    Public Function Jyoken4() As String

        Jyoken4 = MidB(DenText, 629, 3)

    End Function

    Public Function Jyoken5() As String

        Jyoken5 = MidB(DenText, 632, 3)

    End Function

    Public Function JyokenMinimo() As String

        JyokenMinimo = MidB(DenText, 635, 3)

    End Function

    ''' <summary>
    ''' Only when Grade is empty or "特別" is the code looked up; a code of "005" becomes Val 5, times
    ''' 100, giving "500", while other grades return Grade unchanged.
    ''' </summary>
    Public Function ClassRA() As String

        Select Case Grade()
            Case "", "特別"
                Select Case Val(JyokenMinimo)
                    Case 1 To 99
                        ClassRA = Format(Val(JyokenMinimo) * 100, "#")
                    Case 100
                        ClassRA = "１億"
                    Case 701
                        ClassRA = "新馬"
                    Case 702
                        ClassRA = "未出走"
                    Case 703
                        ClassRA = "未勝利"
                    Case 999
                        ClassRA = "OP"
                    Case Else
                        ClassRA = ""
                End Select
            Case Else
                ClassRA = Grade()
        End Select

    End Function


    ''' <summary>
    ''' Uses the same lookup as ClassRA, but a code from 1 to 99 gets the suffix from the format, so
    ''' "005" gives "500万".
    ''' </summary>
    Public Function JokenRyaku() As String

        Select Case Grade()
            Case "", "特別"
                Select Case Val(JyokenMinimo)
                    Case 1 To 99
                        JokenRyaku = Format(Val(JyokenMinimo) * 100, "#万")
                    Case 100
                        JokenRyaku = "１億"
                    Case 701
                        JokenRyaku = "新馬"
                    Case 702
                        JokenRyaku = "未出走"
                    Case 703
                        JokenRyaku = "未勝利"
                    Case 999
                        JokenRyaku = "OP"
                    Case Else
                        JokenRyaku = ""
                End Select
            Case Else
                JokenRyaku = Grade()
        End Select

    End Function

    Public Function JyokenName() As String

        JyokenName = MidB(DenText, 638, 60).Trim

    End Function

    Public Function Kyori() As String

        Kyori = MidB(DenText, 698, 4)

    End Function

    Public Function KyoriBefore() As String

        KyoriBefore = MidB(DenText, 702, 4)

    End Function

    Public Function TrackCD() As String

        TrackCD = MidB(DenText, 706, 2)

    End Function

    Public Function Track() As String

        Track = Conv_Track(TrackCD)

    End Function

    Public Function TrackRyaku() As String

        TrackRyaku = Conv_Track_Ryaku(TrackCD)

    End Function

    Public Function TrackRL() As String

        TrackRL = Conv_Track_RL(TrackCD)

    End Function

    Public Function TrackUchiSoto() As String

        TrackUchiSoto = Conv_UchiSoto(TrackCD)

    End Function

    Public Function TrackCDBefore() As String

        TrackCDBefore = MidB(DenText, 708, 2)

    End Function

    Public Function TrackBefore() As String

        TrackBefore = Conv_Track(TrackCDBefore)

    End Function

    Public Function CourseKubunCD() As String

        CourseKubunCD = MidB(DenText, 710, 2)

    End Function

    Public Function Course() As String

        Course = CourseKubunCD()

    End Function

    Public Function CourseKubunCDBefore() As String

        CourseKubunCDBefore = MidB(DenText, 712, 2)

    End Function

    Public Function CourseBefore() As String

        CourseBefore = CourseKubunCDBefore()

    End Function

    ''' <summary>
    ''' Each prize list is made of eight-character slots of which the first six are read; the
    ''' 56-character block holds seven slots, so Index7 runs from 1 to 7.
    ''' </summary>
    Public Function Honsyokin(ByVal Index7 As Integer) As String

        Honsyokin = MidB(strHonsyokin, Index7 * 8 - 7, 6)

    End Function

    Public Function HonsyokinBefore(ByVal Index5 As Integer) As String

        HonsyokinBefore = MidB(strHonsyokinBefore, Index5 * 8 - 7, 6)

    End Function

    Public Function Fukasyokin(ByVal Index5 As Integer) As String

        Fukasyokin = MidB(strFukasyokin, Index5 * 8 - 7, 6)

    End Function

    ''' <summary>
    ''' This block has 24 characters, so three slots; Index3 = 3 starts at 17 and reads characters
    ''' 17 to 22.
    ''' </summary>
    Public Function FukasyokinBefore(ByVal Index3 As Integer) As String

        FukasyokinBefore = MidB(strFukasyokinBefore, Index3 * 8 - 7, 6)

    End Function

    Public Function HassoTime() As String

        HassoTime = MidB(DenText, 874, 4)

    End Function

    ''' <summary>
    ''' A four-digit time such as "1545" becomes "15:45".
    ''' </summary>
    Public Function StartTime() As String

        StartTime = Left(HassoTime, 2) & ":" & Right(HassoTime, 2)

    End Function

    Public Function HassoTimeBefore() As String

        HassoTimeBefore = MidB(DenText, 878, 4)

    End Function

    ''' <summary>
    ''' A registered count of "00" falls back to the starter count; the Val result is returned as
    ''' text without leading zeros, so "08" becomes "8".
    ''' </summary>
    Public Function Tosu() As String

        Select Case TorokuTosu()
            Case "00"
                Tosu = Val(SyussoTosu)
            Case Else
                Tosu = Val(TorokuTosu)
        End Select

    End Function

    Public Function TorokuTosu() As String

        TorokuTosu = MidB(DenText, 882, 2)

    End Function

    Public Function SyussoTosu() As String

        SyussoTosu = MidB(DenText, 884, 2)

    End Function

    Public Function NyusenTosu() As String

        NyusenTosu = MidB(DenText, 886, 2)

    End Function

    Public Function TenkoCD() As String

        TenkoCD = MidB(DenText, 888, 1)

    End Function

    Public Function Tenki() As String

        Tenki = Conv_Tenki(TenkoCD)

    End Function

    Public Function SibaBabaCD() As String

        SibaBabaCD = MidB(DenText, 889, 1)

    End Function

    Public Function JotaiSiba() As String

        JotaiSiba = Conv_Jotai(SibaBabaCD)

    End Function

    Public Function DirtBabaCD() As String

        DirtBabaCD = MidB(DenText, 890, 1)

    End Function

    Public Function JotaiDirt() As String

        JotaiDirt = Conv_Jotai(DirtBabaCD)

    End Function

    ''' <summary>
    ''' LapText has 75 characters, so 25 three-character laps; Index25 = 25 starts at 73.
    ''' </summary>
    Public Function LapTime(ByVal Index25 As Integer) As String

        LapTime = MidB(LapText, Index25 * 3 - 2, 3)

    End Function

    Public Function SyogaiMileTime() As String

        SyogaiMileTime = MidB(DenText, 966, 4)

    End Function

    Public Function HaronTimeS3() As String

        HaronTimeS3 = MidB(DenText, 970, 3)

    End Function

    Public Function HaronTimeS4() As String

        HaronTimeS4 = MidB(DenText, 973, 3)

    End Function

    Public Function HaronTimeL3() As String

        HaronTimeL3 = MidB(DenText, 976, 3)

    End Function

    Public Function HaronTimeL4() As String

        HaronTimeL4 = MidB(DenText, 979, 3)

    End Function

    ''' <summary>
    ''' strCornerInfo holds four 72-character blocks; in block Index4 the first character is read
    ''' here, the second by CornerSyukai and the remaining 70 by CornerTuka, so block 2 starts at
    ''' 73.
    ''' </summary>
    Public Function CornerInfo(ByVal Index4 As Integer) As String

        CornerInfo = MidB(strCornerInfo, Index4 * 72 - 71, 1)

    End Function

    Public Function CornerSyukai(ByVal Index4 As Integer) As String

        CornerSyukai = MidB(strCornerInfo, Index4 * 72 - 70, 1)

    End Function

    Public Function CornerTuka(ByVal Index4 As Integer) As String

        CornerTuka = MidB(strCornerInfo, Index4 * 72 - 69, 70)

    End Function

    Public Function RecordUpKubun() As String

        RecordUpKubun = MidB(DenText, 1270, 2)

    End Function

    Public Function RecordUp() As String

        Select Case RecordUpKubun()
            Case "0"
                RecordUp = ""
            Case "1"
                RecordUp = "基準タイム"
            Case "2"
                RecordUp = "コースレコード"
            Case Else
                RecordUp = ""
        End Select

    End Function

    ''' <summary>
    ''' With 8 frames or fewer all runners get their own number; otherwise the first frames get t1 =
    ''' Int(t / 8) runners and the rest one more, for example t = 10 gives t1 = 1, numbers 1 to 6
    ''' stay in frames 1 to 6, 7 and 8 go to frame 7, 9 and 10 to frame 8.
    ''' </summary>
    Public Function Wakjun(ByVal No1 As Integer) As Integer

        Dim t1 As Integer

        Const n As Integer = 8

        If t <= n Then

            Wakjun = No1

        Else

            t1 = Int(t / n)

            If No1 <= (n - t Mod n) * t1 Then

                Wakjun = Int((No1 - 1) / t1) + 1

            Else

                Wakjun = n - Int((t - No1) / (t1 + 1))

            End If

        End If

    End Function

    ''' <summary>
    ''' The table is indexed by the frame from Wakjun, so it shares Wakjun's dependence on t; slot 0
    ''' is used when No1 is 0 and t is 8 or fewer.
    ''' </summary>
    Public Function WakColor(ByVal No1 As Integer) As System.Drawing.Color

        Dim WakBanColor(8) As System.Drawing.Color
        WakBanColor(1) = Drawing.Color.White
        WakBanColor(2) = System.Drawing.ColorTranslator.FromWin32(&H404040)
        WakBanColor(3) = Drawing.Color.Red
        WakBanColor(4) = Drawing.Color.Blue
        WakBanColor(5) = Drawing.Color.Yellow
        WakBanColor(6) = Drawing.Color.Green
        WakBanColor(7) = System.Drawing.ColorTranslator.FromWin32(&H80FF)
        WakBanColor(8) = System.Drawing.ColorTranslator.FromWin32(&HC0C0FF)
        WakBanColor(0) = System.Drawing.ColorTranslator.FromWin32(&HC0C0FF)

        Return WakBanColor(Wakjun(No1))

    End Function

    ''' <summary>
    ''' Takes a frame number directly instead of a horse number; its table matches WakColor's except
    ''' for entry 8.
    ''' </summary>
    Public Function WkRenColor(ByVal WakBanColor As Integer) As System.Drawing.Color

        Dim WakRenColor(8) As System.Drawing.Color
        WakRenColor(1) = Drawing.Color.White
        WakRenColor(2) = System.Drawing.ColorTranslator.FromWin32(&H404040)
        WakRenColor(3) = Drawing.Color.Red
        WakRenColor(4) = Drawing.Color.Blue
        WakRenColor(5) = Drawing.Color.Yellow
        WakRenColor(6) = Drawing.Color.Green
        WakRenColor(7) = System.Drawing.ColorTranslator.FromWin32(&H80FF)
        WakRenColor(8) = System.Drawing.ColorTranslator.FromWin32(&HFF80FF)
        WakRenColor(0) = System.Drawing.ColorTranslator.FromWin32(&HC0C0FF)

        Return WakRenColor(WakBanColor)

    End Function

    ''' <summary>
    ''' Frames 2, 3 and 4 get white text and all others black, again through Wakjun and so through
    ''' t.
    ''' </summary>
    Public Function Wkcfont(ByVal No1 As Integer) As System.Drawing.Color

        Select Case Wakjun(No1)
            Case 2, 3, 4
                Return Drawing.Color.White
            Case Else
                Return Drawing.Color.Black
        End Select

    End Function

    Public Function WkRenfont(ByVal WakBanColor As Integer) As System.Drawing.Color

        Select Case WakBanColor
            Case 2, 3, 4
                Return Drawing.Color.White
            Case Else
                Return Drawing.Color.Black
        End Select

    End Function

End Class
