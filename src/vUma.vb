''' <summary>
''' Holds one fixed-layout text record in JraText and exposes its fields through accessor functions
''' that slice it by position with MidB, some passing the slice through Conv_ helpers. A record
''' arrives either whole from a file (Jv_Open_AUTO) or line by line: Jv_Open loads every non-blank
''' line of a file into strData, and Jv_READ copies one chosen line into JraText, so Jv_Open must
''' run first and Count gives the highest index. The Chaku accessors cut placing counts out of
''' 18-wide rows of six 3-wide columns; the Sei_ functions sum those columns and format them through
''' StrNumber as four dash-joined figures. String-keyed selectors choose among the Sei_ functions,
''' Seiseki_Chaku stacks several of them into a six-line block, and KyakusituText and LuckeyNumber
''' derive a label and a single digit from the same record.
''' </summary>
Public Class vUma
    ''' <summary>
    ''' True only after an open found its file; it gates Jv_READ and Jv_Close and is what FileExists
    ''' reports.
    ''' </summary>
    Private JraFile As Boolean
    ''' <summary>
    ''' The record every accessor reads; it starts as "" and changes only through Jv_Open_AUTO or
    ''' Jv_READ.
    ''' </summary>
    Private JraText As String = ""
    ''' <summary>
    ''' Lines kept by Jv_Open, stored from index 1 so the top index equals kz; element 0 is never
    ''' filled.
    ''' </summary>
    Private strData() As String
    ''' <summary>
    ''' Number of kept lines, set only by Jv_Open; Jv_Open_AUTO and Jv_Close leave it as it was.
    ''' </summary>
    Private kz As Integer

    ''' <summary>
    ''' Reads a whole file straight into JraText without touching strData or kz. The path is
    ''' オープン.DenPath, then strYomi, then ".txt", read with the platform default encoding. When the
    ''' file is missing, JraFile ends False and JraText keeps the record it held before.
    ''' </summary>
    Sub Jv_Open_AUTO(ByVal strYomi As String)
        Dim sn As String = オープン.DenPath & strYomi & ".txt"
        JraFile = False
        If IO.File.Exists(sn) = True Then
            Dim sr As New IO.StreamReader(sn, System.Text.Encoding.Default)
            ' The whole file becomes the current record.
            JraText = sr.ReadToEnd()
            sr.Close()
            JraFile = True
        End If
    End Sub

    '（入力）データファイル名
    Sub Jv_Open(ByVal Yomi As String)
        Dim ts As String
        kz = 0
        JraFile = False
        '--------------------------------------------------
        If IO.File.Exists(Yomi) = True Then
            Dim sr As New IO.StreamReader(Yomi, System.Text.Encoding.Default)
            ' Peek returns -1 at end of stream, so the loop stops after the last line, including a
            ' last line with no line break.
            Do While sr.Peek <> -1
                ts = sr.ReadLine
                ' Lines that are empty after trimming are skipped, so they neither count toward
                ' Count nor take an index; the indices of later lines shift down past them.
                If ts.Trim <> "" Then
                    kz = kz + 1
                    ' Grows the array by one slot per kept line; three kept lines end with
                    ' strData(1) to strData(3) and an upper bound of 3.
                    ReDim Preserve strData(kz)
                    strData(kz) = ts
                End If
            Loop
            sr.Close()
            ' Set only after the whole file has been read, so an exception while reading leaves
            ' the flag False even though kz may already have grown.
            JraFile = True
        End If
        '----------------------------------
    End Sub

    '（入力）読み込み行
    Sub Jv_READ(ByVal Index As Integer)
        If JraFile = True Then JraText = strData(Index)
    End Sub
    ''' <summary>
    ''' Releases the kept lines and clears the flag, after which Jv_READ does nothing; JraText and
    ''' Count keep their last values.
    ''' </summary>
    Sub Jv_Close()
        If JraFile = True Then
            Erase strData
            strData = Nothing
            JraFile = False
        End If
    End Sub
    '（出力）レコード件数
    Function Count() As Integer
        Count = kz
    End Function
    '（出力）Ｔｒｕｅ＝Ｊｒａファイル有り
    Function FileExists() As Boolean
        FileExists = JraFile
    End Function
    '（出力）Ｊｒａファイル更新年月日８ｹﾀ(YYYYMMDD)
    Function Date8() As String
        Date8 = ""
    End Function
    ''' <summary>
    ''' Reduces the three birth-date fields to one digit through Sureki and returns that digit as
    ''' text.
    ''' </summary>
    Function LuckeyNumber() As String
        Return Sureki(BirthDateYear, BirthDateMonth, BirthDateDay).ToString
    End Function
    ''' <summary>
    ''' Adds the four year characters and the first and last characters of month and day through
    ''' intVal. It then keeps replacing the total by the sum of its decimal digits until one digit
    ''' is left. For 2015, 03, 27, if intVal gives each digit's value: 2+0+1+5+0+3+2+7 = 20, and 2+0
    ''' = 2.
    ''' </summary>
    Private Function Sureki(ByVal Nendo As String, ByVal Tuki As String, ByVal Nichi As String) As Integer
        Dim Tmp As Integer
        Dim hyousuu As Integer = intVal(Left(Nendo, 1)) + intVal(Mid(Nendo, 2, 1)) + intVal(Mid(Nendo, 3, 1)) + intVal(Right(Nendo, 1)) + intVal(Left(Tuki, 1)) + intVal(Right(Tuki, 1)) + intVal(Left(Nichi, 1)) + intVal(Right(Nichi, 1))
        Do
            Select Case hyousuu
                ' A total of 0 exits at once; Tmp was never assigned, so the result is 0.
                Case 0
                    Exit Do
                Case 1, 2, 3, 4, 5, 6, 7, 8, 9
                    Tmp = hyousuu : Exit Do
                ' Two or more digits: Tmp becomes their digit sum, and the loop tests it again as
                ' the new total, so 99 goes to 18 and then to 9.
                Case Else
                    Tmp = 0
                    For i As Integer = 1 To Len(CStr(hyousuu))
                        Tmp = Tmp + intVal(Mid(CStr(hyousuu), i, 1))
                    Next
            End Select
            hyousuu = Tmp
        Loop
        Return Tmp
    End Function
    ''' <summary>
    ''' The first two positions of the record, as cut by MidB from position 1.
    ''' </summary>
    Function head() As String
        head = MidB(Me.JraText, 1, 2)
    End Function
    ''' <summary>
    ''' Maps the single character at position 3 to one of six labels; any other character returns an
    ''' empty string.
    ''' </summary>
    Function DataKubun() As String
        Dim ts As String = MidB(Me.JraText, 3, 1)
        DataKubun = ""
        If ts = "1" Then DataKubun = "新規馬名登録"
        If ts = "2" Then DataKubun = "馬名変更"
        If ts = "3" Then DataKubun = "再登録"
        If ts = "4" Then DataKubun = "その他更新"
        If ts = "9" Then DataKubun = "抹消"
        If ts = "0" Then DataKubun = "該当レコード削除"

    End Function
    ''' <summary>
    ''' MakeYear, MakeMonth and MakeDay return positions 4–7, 8–9 and 10–11 as raw text, without any
    ''' check.
    ''' </summary>
    Function MakeYear() As String
        MakeYear = MidB(Me.JraText, 4, 4)
    End Function
    Function MakeMonth() As String
        MakeMonth = MidB(Me.JraText, 8, 2)
    End Function
    Function MakeDay() As String
        MakeDay = MidB(Me.JraText, 10, 2)
    End Function
    Function KettoNo() As String
        KettoNo = MidB(Me.JraText, 12, 10)
    End Function
    ''' <summary>
    ''' Only "0" and "1" at position 22 map to labels; any other character returns an empty string.
    ''' </summary>
    Function DelKubun() As String
        Dim ts As String = MidB(Me.JraText, 22, 1)
        DelKubun = ""
        If ts = "0" Then DelKubun = "現役"
        If ts = "1" Then DelKubun = "抹消"
    End Function
    Function RegDate() As String
        RegDate = MidB(Me.JraText, 23, 8)
    End Function
    Function RegDateYear() As String
        RegDateYear = ""
    End Function
    Function RegDateMonth() As String
        RegDateMonth = ""
    End Function
    Function RegDateDay() As String
        RegDateDay = ""
    End Function
    Function DelDate() As String
        DelDate = MidB(Me.JraText, 31, 8)
    End Function
    Function DelDateYear() As String
        DelDateYear = ""
    End Function
    Function DelDateMonth() As String
        DelDateMonth = ""
    End Function
    Function DelDateDay() As String
        DelDateDay = ""
    End Function
    ''' <summary>
    ''' The birth year, month and day come from positions 39–42, 43–44 and 45–46. LuckeyNumber and
    ''' BirthDay both build on these three.
    ''' </summary>
    Function BirthDateYear() As String
        BirthDateYear = MidB(Me.JraText, 39, 4)
    End Function
    Function BirthDateMonth() As String
        BirthDateMonth = MidB(Me.JraText, 43, 2)
    End Function
    Function BirthDateDay() As String
        BirthDateDay = MidB(Me.JraText, 45, 2)
    End Function
    ''' <summary>
    ''' Joins the raw parts with slashes, so 2015, 03 and 27 give 2015/03/27; nothing is reordered
    ''' or checked.
    ''' </summary>
    Function BirthDay() As String
        Return BirthDateYear() & "/" & BirthDateMonth() & "/" & BirthDateDay()
    End Function
    ''' <summary>
    ''' The three name fields are trimmed. Breeder, Sanchi and Banusi return their slices with the
    ''' padding kept.
    ''' </summary>
    Function Bamei() As String
        Bamei = MidB(Me.JraText, 47, 36).Trim
    End Function
    Function BameiKana() As String
        BameiKana = MidB(Me.JraText, 83, 36).Trim
    End Function
    Function BameiEng() As String
        BameiEng = MidB(Me.JraText, 119, 60).Trim
    End Function
    Function KyusyaFlag() As String
        KyusyaFlag = MidB(Me.JraText, 179, 1)
    End Function
    Function YobiSpace() As String
        YobiSpace = MidB(Me.JraText, 180, 19)
    End Function
    ''' <summary>
    ''' UmaKigo, Sex, Hinsyu, Keiro and Tozai pass their raw code to Conv_ helpers, so the text they
    ''' return depends on those helpers.
    ''' </summary>
    Function UmaKigo() As String
        UmaKigo = Conv_Uma_Kigo(MidB(Me.JraText, 199, 2))
    End Function
    Function Sex() As String
        Sex = Conv_Sex(MidB(Me.JraText, 201, 1))
    End Function
    Function Hinsyu() As String
        Hinsyu = Conv_Hinsyu(MidB(Me.JraText, 202, 1))
    End Function
    Function Keiro() As String
        Keiro = Conv_Keiro(MidB(Me.JraText, 203, 2))
    End Function
    ''' <summary>
    ''' The block at 205 holds 14 entries of 44 positions (14 × 44 = 616), and this returns the
    ''' first 8 positions of one entry. Index14 runs from 1 to 14: entry 1 starts at 1 within the
    ''' block, entry 14 at 14 × 44 − 43 = 573.
    ''' </summary>
    Function KettoHansyokuNo(ByVal Index14 As Integer) As String
        Dim ts As String = MidB(Me.JraText, 205, 616)
        KettoHansyokuNo = MidB(ts, Index14 * 44 - 43, 8)
    End Function
    ''' <summary>
    ''' Returns the other 36 positions of the same entry, starting 8 after its number: Index14 = 2
    ''' starts at 2 × 44 − 35 = 53, just after that entry's number at 45–52.
    ''' </summary>
    Function KettoBamei(ByVal Index14 As Integer) As String
        Dim ts As String = MidB(Me.JraText, 205, 616)
        KettoBamei = MidB(ts, Index14 * 44 - 35, 36).Trim
    End Function
    Function Tozai() As String
        Tozai = Conv_Tozai(MidB(Me.JraText, 821, 1))
    End Function
    Function ChokCode() As String
        ChokCode = MidB(Me.JraText, 822, 5)
    End Function
    Function Chok() As String
        Chok = MidB(Me.JraText, 827, 8).Trim
    End Function
    Function Syotai() As String
        Syotai = MidB(Me.JraText, 835, 20).Trim
    End Function
    Function BreederCode() As String
        BreederCode = MidB(Me.JraText, 855, 6)
    End Function
    Function Breeder() As String
        Breeder = MidB(Me.JraText, 861, 70)
    End Function
    Function Sanchi() As String
        Sanchi = MidB(Me.JraText, 931, 20)
    End Function
    Function BanusiCode() As String
        BanusiCode = MidB(Me.JraText, 951, 6)
    End Function
    Function Banusi() As String
        Banusi = MidB(Me.JraText, 957, 64)
    End Function
    Function RuikeiHonsyoHeiti() As String
        RuikeiHonsyoHeiti = MidB(Me.JraText, 1021, 9)
    End Function
    Function RuikeiHonsyoSyogai() As String
        RuikeiHonsyoSyogai = MidB(Me.JraText, 1030, 9)
    End Function
    Function RuikeiFukaHeichi() As String
        RuikeiFukaHeichi = MidB(Me.JraText, 1039, 9)
    End Function
    Function RuikeiFukaSyogai() As String
        RuikeiFukaSyogai = MidB(Me.JraText, 1048, 9)
    End Function
    Function RuikeiSyutokuHeichi() As String
        RuikeiSyutokuHeichi = MidB(Me.JraText, 1057, 9)
    End Function
    Function RuikeiSyutokuSyogai() As String
        RuikeiSyutokuSyogai = MidB(Me.JraText, 1066, 9)
    End Function
    ''' <summary>
    ''' Six 3-wide counts sit in an 18-wide slice. Mid is 1-based, so Index6 = 1 reads characters
    ''' 1–3 and Index6 = 6 reads 16–18; an Index6 outside 1–6 reads no count.
    ''' </summary>
    Function ChakuSogo(ByVal Index6 As Integer) As String
        Dim ts As String = MidB(Me.JraText, 1075, 18)
        ChakuSogo = Mid(ts, Index6 * 3 - 2, 3)
    End Function
    ''' <summary>
    ''' Same layout as ChakuSogo, read from the next 18 positions.
    ''' </summary>
    Function ChakuChuo(ByVal Index6 As Integer) As String
        Dim ts As String = MidB(Me.JraText, 1093, 18)
        ChakuChuo = Mid(ts, Index6 * 3 - 2, 3)
    End Function
    ''' <summary>
    ''' Seven consecutive 18-wide rows start at 1111 and step by 18; Turf7 (1–7) picks a row and
    ''' Chaku6 picks a 3-wide column as in ChakuSogo. The Sei_ functions treat rows 1–3 as 芝, rows
    ''' 4–6 as ダ and row 7 as 障. Within 芝 and ダ they read the first, second and third rows as 直, 右
    ''' and 左.
    ''' </summary>
    Function ChakuBaba(ByVal Turf7 As Integer, ByVal Chaku6 As Integer) As String
        ' All seven rows are cut on every call. Slot 0 stays Nothing, and a Turf7 above 7 raises
        ' IndexOutOfRangeException.
        Dim ts(7) As String
        ts(1) = MidB(Me.JraText, 1111, 18)
        ts(2) = MidB(Me.JraText, 1129, 18)
        ts(3) = MidB(Me.JraText, 1147, 18)
        ts(4) = MidB(Me.JraText, 1165, 18)
        ts(5) = MidB(Me.JraText, 1183, 18)
        ts(6) = MidB(Me.JraText, 1201, 18)
        ts(7) = MidB(Me.JraText, 1219, 18)
        ChakuBaba = Mid(ts(Turf7), Chaku6 * 3 - 2, 3)
    End Function
    ''' <summary>
    ''' Twelve 18-wide rows start at 1237 and are picked by Jotai12 (1–12). The Sei_ functions read
    ''' rows 2–4 for 芝, 6–8 for ダ and 10–12 for 障, taking the three rows of each group as 稍, 重 and
    ''' 不.
    ''' </summary>
    Function ChakuJotai(ByVal Jotai12 As Integer, ByVal Chaku6 As Integer) As String
        Dim ts(12) As String
        ts(1) = MidB(Me.JraText, 1237, 18)
        ts(2) = MidB(Me.JraText, 1255, 18)
        ts(3) = MidB(Me.JraText, 1273, 18)
        ts(4) = MidB(Me.JraText, 1291, 18)
        ts(5) = MidB(Me.JraText, 1309, 18)
        ts(6) = MidB(Me.JraText, 1327, 18)
        ts(7) = MidB(Me.JraText, 1345, 18)
        ts(8) = MidB(Me.JraText, 1363, 18)
        ts(9) = MidB(Me.JraText, 1381, 18)
        ts(10) = MidB(Me.JraText, 1399, 18)
        ts(11) = MidB(Me.JraText, 1417, 18)
        ts(12) = MidB(Me.JraText, 1435, 18)
        ChakuJotai = Mid(ts(Jotai12), Chaku6 * 3 - 2, 3)
    End Function
    ''' <summary>
    ''' Six rows start at 1453. Rows 1–3 feed the 芝 distance summaries and rows 4–6 the ダ ones,
    ''' paired 1/4, 2/5 and 3/6 under the keys 短, 中 and 長.
    ''' </summary>
    Function ChakuKyori(ByVal Kyori6 As Integer, ByVal Chaku6 As Integer) As String
        Dim ts(6) As String
        ts(1) = MidB(Me.JraText, 1453, 18)
        ts(2) = MidB(Me.JraText, 1471, 18)
        ts(3) = MidB(Me.JraText, 1489, 18)
        ts(4) = MidB(Me.JraText, 1507, 18)
        ts(5) = MidB(Me.JraText, 1525, 18)
        ts(6) = MidB(Me.JraText, 1543, 18)
        ChakuKyori = Mid(ts(Kyori6), Chaku6 * 3 - 2, 3)
    End Function
    ''' <summary>
    ''' Four 3-wide values from the 12-wide slice at 1561, picked by Index4 (1–4); KyakusituText
    ''' compares all four.
    ''' </summary>
    Function Kyakusitu(ByVal Index4 As Integer) As String
        Dim ts As String = MidB(Me.JraText, 1561, 12)
        Kyakusitu = Mid(ts, Index4 * 3 - 2, 3)
    End Function
    Function RaceCount() As String
        Return ""
    End Function
    ''' <summary>
    ''' Ranks the four Kyakusitu values: each gets 1 plus the number of others strictly greater, so
    ''' tied values share a rank and the next rank is skipped (5, 5, 2, 1 rank as 1, 1, 3, 4).
    ''' Returns a two-character label, or four spaces when no rule picks one.
    ''' </summary>
    Function KyakusituText() As String
        Dim ts As String
        ' This local kz hides the field, so calling this never changes the record count; the local
        ' Count likewise hides the Count function.
        Dim kz As Integer : Dim tmp() As Integer
        Dim Count As Integer : Dim CountAll As Integer
        Dim Gyaku() As Integer
        Dim ll As Integer
        Dim gt As Integer = 0
        Dim ht As String : Dim Options As Integer = 0
        '------------------------------------------------------------------------------------
        ReDim tmp(4) : ReDim Gyaku(4)
        kz = 1
        Do
            '------------------------------------------------
            Count = 1 : ll = 1
            Do
                ' Compares with Val, so a blank or non-numeric slice counts as 0; the kz <> ll
                ' test keeps an entry from being compared with itself.
                If Val(Kyakusitu(kz)) < Val(Kyakusitu(ll)) And kz <> ll Then
                    Count = Count + 1
                End If
                ll = ll + 1
            Loop Until ll = 5
            '------------------------------------------------
            tmp(kz) = Count
            ' CountAll and Gyaku use intVal, while the ranking above uses Val.
            CountAll = CountAll + intVal(Kyakusitu(kz))
            Gyaku(kz) = intVal(Kyakusitu(kz))
            ' gt counts the entries at rank 1, so it is above 1 only when two or more values tie
            ' for the largest.
            If tmp(kz) = 1 Then gt = gt + 1
            kz = kz + 1
        Loop Until kz = 5
        '---------------------------------------------------
        '                  先行馬又は逃げ馬が複数いる場合
        ht = Space(4)
        ' Tie branch, taken only when the four values total at least 10. With a tie at the top no
        ' entry can hold rank 2, so each pair test below passes only when both entries rank 1,
        ' which makes hs 0. Later pairs overwrite earlier ones, so the last tied pair in the order
        ' 1-2, 1-3, 1-4, 2-3, 2-4, 3-4 sets the label: 5, 5, 2, 1 total 13 and give 先行.
        If gt > 1 And CountAll >= 10 Then
            Dim hs As Integer
            ' And binds tighter than Or, so this reads as tmp(1) = 1 And (tmp(2) = 2 Or tmp(2) =
            ' 1); the other five tests follow the same shape.
            If tmp(1) = 1 And tmp(2) = 2 Or tmp(2) = 2 And tmp(1) = 1 Or tmp(1) = 1 And tmp(2) = 1 Then
                hs = Gyaku(1) - Gyaku(2)
                If hs > -3 And hs < 3 Then ht = "先行" : Options = 1
            End If
            If tmp(1) = 1 And tmp(3) = 2 Or tmp(3) = 2 And tmp(1) = 1 Or tmp(1) = 1 And tmp(3) = 1 Then
                hs = Gyaku(1) - Gyaku(3)
                If hs > -3 And hs < 3 Then ht = "好位" : Options = 1
            End If
            If tmp(1) = 1 And tmp(4) = 2 Or tmp(4) = 2 And tmp(1) = 1 Or tmp(1) = 1 And tmp(4) = 1 Then
                hs = Gyaku(1) - Gyaku(4)
                If hs > -3 And hs < 3 Then ht = "自在" : Options = 1
            End If
            If tmp(2) = 1 And tmp(3) = 2 Or tmp(3) = 2 And tmp(2) = 1 Or tmp(2) = 1 And tmp(3) = 1 Then
                hs = Gyaku(2) - Gyaku(3)
                If hs > -3 And hs < 3 Then ht = "好位" : Options = 1
            End If
            If tmp(2) = 1 And tmp(4) = 2 Or tmp(4) = 2 And tmp(2) = 1 Or tmp(2) = 1 And tmp(4) = 1 Then
                hs = Gyaku(2) - Gyaku(4)
                If hs > -3 And hs < 3 Then ht = "自在" : Options = 1
            End If
            If tmp(3) = 1 And tmp(4) = 2 Or tmp(4) = 2 And tmp(3) = 1 Or tmp(3) = 1 And tmp(4) = 1 Then
                hs = Gyaku(3) - Gyaku(4)
                If hs > -3 And hs < 3 Then ht = "差し" : Options = 1
            End If
        End If
        '------------------------------------------------------------------------------------
        If Options = 0 Then
            kz = 1
            Do
                If Val(Kyakusitu(kz)) <> 0.0# And tmp(kz) = 1 Then
                    Select Case kz
                        Case 1 : ht = "逃げ"
                        Case 2 : ht = "先行"
                        Case 3 : ht = "差し"
                        Case 4 : ht = "追込"
                        Case Else
                    End Select
                    Exit Do
                End If
                kz = kz + 1
            Loop Until kz = 5
        End If
        Return ht
        '------------------------------------------------------------------------------------
    End Function
    '（連対率）
    '------------- 　　　	全体	芝　	平地馬場	直線 右回り 左回り 
    ' 500  ｔｏｔａｌ１   	勝-連-着	勝-連-着	勝-連-着	勝-連-着 勝-連-着 勝-連-着	
    Function Total_ALL() As Integer
        Total_ALL = intVal(ChakuSogo(1)) + intVal(ChakuSogo(2)) + intVal(ChakuSogo(3)) + intVal(ChakuSogo(4)) + intVal(ChakuSogo(5)) + intVal(ChakuSogo(6))
    End Function
    ''' <summary>
    ''' Adds every column of ChakuBaba rows 1–6; row 7 is left out here and summed on its own by
    ''' Total_Jump.
    ''' </summary>
    Function Total_Heichi() As Integer
        Total_Heichi = intVal(ChakuBaba(1, 1)) + intVal(ChakuBaba(3, 1)) + intVal(ChakuBaba(5, 1)) + intVal(ChakuBaba(1, 2)) + intVal(ChakuBaba(3, 2)) + intVal(ChakuBaba(5, 2)) + intVal(ChakuBaba(1, 3)) + intVal(ChakuBaba(3, 3)) + intVal(ChakuBaba(5, 3)) + intVal(ChakuBaba(1, 4)) + intVal(ChakuBaba(3, 4)) + intVal(ChakuBaba(5, 4)) + intVal(ChakuBaba(1, 5)) + intVal(ChakuBaba(3, 5)) + intVal(ChakuBaba(5, 5)) + intVal(ChakuBaba(1, 6)) + intVal(ChakuBaba(3, 6)) + intVal(ChakuBaba(5, 6)) + intVal(ChakuBaba(2, 1)) + intVal(ChakuBaba(4, 1)) + intVal(ChakuBaba(6, 1)) + intVal(ChakuBaba(2, 2)) + intVal(ChakuBaba(4, 2)) + intVal(ChakuBaba(6, 2)) + intVal(ChakuBaba(2, 3)) + intVal(ChakuBaba(4, 3)) + intVal(ChakuBaba(6, 3)) + intVal(ChakuBaba(2, 4)) + intVal(ChakuBaba(4, 4)) + intVal(ChakuBaba(6, 4)) + intVal(ChakuBaba(2, 5)) + intVal(ChakuBaba(4, 5)) + intVal(ChakuBaba(6, 5)) + intVal(ChakuBaba(2, 6)) + intVal(ChakuBaba(4, 6)) + intVal(ChakuBaba(6, 6))
    End Function
    Function Total_Jump() As Integer
        Total_Jump = intVal(ChakuBaba(7, 1)) + intVal(ChakuBaba(7, 2)) + intVal(ChakuBaba(7, 3)) + intVal(ChakuBaba(7, 4)) + intVal(ChakuBaba(7, 5)) + intVal(ChakuBaba(7, 6))
    End Function
    '（出場回数）
    Function ChakuSogo_Total() As Integer
        ChakuSogo_Total = intVal(ChakuSogo(1)) + intVal(ChakuSogo(2)) + intVal(ChakuSogo(3)) + intVal(ChakuSogo(4)) + intVal(ChakuSogo(5)) + intVal(ChakuSogo(6))
    End Function
    ' 全体連対率 '------------- 　　　	全体
    Function Sei_Total() As String
        Sei_Total = Me.StrNumber(ChakuSogo(1), 3) & "-" & Me.StrNumber(ChakuSogo(2), 3) & "-" & Me.StrNumber(ChakuSogo(3), 3) & "-" & Me.StrNumber(intVal(ChakuSogo(4)) + intVal(ChakuSogo(5)) + intVal(ChakuSogo(6)), 3)
    End Function
    ''' <summary>
    ''' Same shape as Sei_Total, built from ChakuChuo.
    ''' </summary>
    Function Sei_Chuo() As String
        Sei_Chuo = Me.StrNumber(ChakuChuo(1), 3) & "-" & Me.StrNumber(ChakuChuo(2), 3) & "-" & Me.StrNumber(ChakuChuo(3), 3) & "-" & Me.StrNumber(Val(ChakuChuo(4)) + Val(ChakuChuo(5)) + Val(ChakuChuo(6)), 3)
    End Function
    ' 芝戦績
    Function Sei_Siba() As String
        ' Each figure adds ChakuBaba rows 1–3, so it covers 直, 右 and 左 together.
        Sei_Siba = Me.StrNumber(Val(ChakuBaba(1, 1)) + Val(ChakuBaba(2, 1)) + Val(ChakuBaba(3, 1)), 3) _
                                   & "-" & Me.StrNumber(Val(ChakuBaba(1, 2)) + Val(ChakuBaba(2, 2)) + Val(ChakuBaba(3, 2)), 3) _
                                   & "-" & Me.StrNumber(Val(ChakuBaba(1, 3)) + Val(ChakuBaba(2, 3)) + Val(ChakuBaba(3, 3)), 3) _
                                   & "-" & Me.StrNumber(Val(ChakuBaba(1, 4)) + Val(ChakuBaba(2, 4)) + Val(ChakuBaba(3, 4)) + _
                                   Val(ChakuBaba(1, 5)) + Val(ChakuBaba(2, 5)) + Val(ChakuBaba(3, 5)) + _
                                   Val(ChakuBaba(1, 6)) + Val(ChakuBaba(2, 6)) + Val(ChakuBaba(3, 6)), 3)
    End Function
    Function Sei_Dirt() As String
        ' Same as Sei_Siba over rows 4–6.
        Sei_Dirt = Me.StrNumber(Val(ChakuBaba(4, 1)) + Val(ChakuBaba(5, 1)) + Val(ChakuBaba(6, 1)), 3) _
                                   & "-" & Me.StrNumber(Val(ChakuBaba(4, 2)) + Val(ChakuBaba(5, 2)) + Val(ChakuBaba(6, 2)), 3) _
                                   & "-" & Me.StrNumber(Val(ChakuBaba(4, 3)) + Val(ChakuBaba(5, 3)) + Val(ChakuBaba(6, 3)), 3) _
                                   & "-" & Me.StrNumber(Val(ChakuBaba(4, 4)) + Val(ChakuBaba(5, 4)) + Val(ChakuBaba(6, 4)) + _
                                   Val(ChakuBaba(4, 5)) + Val(ChakuBaba(5, 5)) + Val(ChakuBaba(6, 5)) + _
                                   Val(ChakuBaba(4, 6)) + Val(ChakuBaba(5, 6)) + Val(ChakuBaba(6, 6)), 3)
    End Function
    Function Sei_Jump() As String
        ' Reads only row 7, with no rows to add.
        Sei_Jump = Me.StrNumber(ChakuBaba(7, 1), 3) _
                                   & "-" & Me.StrNumber(ChakuBaba(7, 2), 3) _
                                   & "-" & Me.StrNumber(ChakuBaba(7, 3), 3) _
                                   & "-" & Me.StrNumber(Val(ChakuBaba(7, 4)) + Val(ChakuBaba(7, 5)) + Val(ChakuBaba(7, 6)), 3)
    End Function

    ''' <summary>
    ''' Picks by a one-character key; an unknown key returns an empty string, while the other
    ''' selectors return 12 spaces.
    ''' </summary>
    Public Function Sei_Baba(ByVal Yomi As String) As String
        Select Case Yomi
            Case "芝" : Return Me.Sei_Siba
            Case "ダ" : Return Me.Sei_Dirt
            Case "障" : Return Me.Sei_Jump
        End Select
        Return ""
    End Function

    '（重、不良）　状態を見る
    Private Function Sei_Siba_OmoFuryo() As String
        ' Adds ChakuJotai rows 3 and 4 column by column; the ダ and 障 versions below add rows 7 + 8
        ' and 11 + 12.
        Sei_Siba_OmoFuryo = Me.StrNumber(Val(ChakuJotai(3, 1)) + Val(ChakuJotai(4, 1)), 3) _
                                      & "-" & Me.StrNumber(Val(ChakuJotai(3, 2)) + Val(ChakuJotai(4, 2)), 3) _
                                      & "-" & Me.StrNumber(Val(ChakuJotai(3, 3)) + Val(ChakuJotai(4, 3)), 3) _
                                      & "-" & Me.StrNumber(Val(ChakuJotai(3, 4)) + Val(ChakuJotai(4, 4)) + _
                                      Val(ChakuJotai(3, 5)) + Val(ChakuJotai(4, 5)) + _
                                      Val(ChakuJotai(3, 6)) + Val(ChakuJotai(4, 6)), 3)
    End Function
    Private Function Sei_Dirt_OmoFuryo() As String
        Sei_Dirt_OmoFuryo = Me.StrNumber(Val(ChakuJotai(7, 1)) + Val(ChakuJotai(8, 1)), 3) _
                                      & "-" & Me.StrNumber(Val(ChakuJotai(7, 2)) + Val(ChakuJotai(8, 2)), 3) _
                                      & "-" & Me.StrNumber(Val(ChakuJotai(7, 3)) + Val(ChakuJotai(8, 3)), 3) _
                                      & "-" & Me.StrNumber(Val(ChakuJotai(7, 4)) + Val(ChakuJotai(8, 4)) + _
                                      Val(ChakuJotai(7, 5)) + Val(ChakuJotai(8, 5)) + _
                                      Val(ChakuJotai(7, 6)) + Val(ChakuJotai(8, 6)), 3)
    End Function
    Private Function Sei_Jump_OmoFuryo() As String
        Sei_Jump_OmoFuryo = Me.StrNumber(Val(ChakuJotai(11, 1)) + Val(ChakuJotai(12, 1)), 3) _
                                      & "-" & Me.StrNumber(Val(ChakuJotai(11, 2)) + Val(ChakuJotai(12, 2)), 3) _
                                      & "-" & Me.StrNumber(Val(ChakuJotai(11, 3)) + Val(ChakuJotai(12, 3)), 3) _
                                      & "-" & Me.StrNumber(Val(ChakuJotai(11, 4)) + Val(ChakuJotai(12, 4)) + _
                                      Val(ChakuJotai(11, 5)) + Val(ChakuJotai(12, 5)) + _
                                      Val(ChakuJotai(11, 6)) + Val(ChakuJotai(12, 6)), 3)
    End Function
    '##################################################################################
    Public Function Sei_Baba_OmoFuryo(ByVal Yomi As String) As String
        Select Case Yomi
            Case "芝" : Return Me.Sei_Siba_OmoFuryo
            Case "ダ" : Return Me.Sei_Dirt_OmoFuryo
            Case "障" : Return Me.Sei_Jump_OmoFuryo
        End Select
        Return Space(12)
    End Function
    '##################################################################################
    Public Function Sei_Baba_Yaya_OmoFuryo(ByVal Turf As String, ByVal Jotai As String) As String
        ' Matches the two arguments joined into one string, so "ダ" and "重" select Sei_Dirt_Omo,
        ' which reads ChakuJotai row 7; any other pair returns 12 spaces.
        Select Case Turf & Jotai
            Case "芝" & "稍" : Return Sei_Siba_Yaya()
            Case "芝" & "重" : Return Sei_Siba_Omo()
            Case "芝" & "不" : Return Sei_Siba_Furyo()
            Case "ダ" & "稍" : Return Sei_Dirt_Yaya()
            Case "ダ" & "重" : Return Sei_Dirt_Omo()
            Case "ダ" & "不" : Return Sei_Dirt_Furyo()
            Case "障" & "稍" : Return Sei_Jump_Yaya()
            Case "障" & "重" : Return Sei_Jump_Omo()
            Case "障" & "不" : Return Sei_Jump_Furyo()
        End Select
        Return Space(12)
    End Function
    '（稍重）
    Private Function Sei_Siba_Yaya() As String
        ' Each 稍, 重 and 不 function reads a single ChakuJotai row without adding rows; for 芝 these
        ' are rows 2, 3 and 4.
        Sei_Siba_Yaya = Me.StrNumber(Val(ChakuJotai(2, 1)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(2, 2)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(2, 3)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(2, 4)) + Val(ChakuJotai(2, 5)) + Val(ChakuJotai(2, 6)), 3)
    End Function
    Private Function Sei_Siba_Omo() As String
        Sei_Siba_Omo = Me.StrNumber(Val(ChakuJotai(3, 1)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(3, 2)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(3, 3)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(3, 4)) + Val(ChakuJotai(3, 5)) + Val(ChakuJotai(3, 6)), 3)
    End Function
    Private Function Sei_Siba_Furyo() As String
        Sei_Siba_Furyo = Me.StrNumber(Val(ChakuJotai(4, 1)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(4, 2)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(4, 3)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(4, 4)) + Val(ChakuJotai(4, 5)) + Val(ChakuJotai(4, 6)), 3)
    End Function
    Private Function Sei_Dirt_Yaya() As String
        Sei_Dirt_Yaya = Me.StrNumber(Val(ChakuJotai(6, 1)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(6, 2)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(6, 3)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(6, 4)) + Val(ChakuJotai(6, 5)) + Val(ChakuJotai(6, 6)), 3)
    End Function
    Private Function Sei_Dirt_Omo() As String
        Sei_Dirt_Omo = Me.StrNumber(Val(ChakuJotai(7, 1)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(7, 2)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(7, 3)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(7, 4)) + Val(ChakuJotai(7, 5)) + Val(ChakuJotai(7, 6)), 3)
    End Function
    Private Function Sei_Dirt_Furyo() As String
        Sei_Dirt_Furyo = Me.StrNumber(Val(ChakuJotai(8, 1)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(8, 2)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(8, 3)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(8, 4)) + Val(ChakuJotai(8, 5)) + Val(ChakuJotai(8, 6)), 3)
    End Function
    Private Function Sei_Jump_Yaya() As String
        Sei_Jump_Yaya = Me.StrNumber(Val(ChakuJotai(10, 1)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(10, 2)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(10, 3)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(10, 4)) + Val(ChakuJotai(10, 5)) + Val(ChakuJotai(10, 6)), 3)
    End Function
    Private Function Sei_Jump_Omo() As String
        Sei_Jump_Omo = Me.StrNumber(Val(ChakuJotai(11, 1)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(11, 2)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(11, 3)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(11, 4)) + Val(ChakuJotai(11, 5)) + Val(ChakuJotai(11, 6)), 3)
    End Function
    Private Function Sei_Jump_Furyo() As String
        Sei_Jump_Furyo = Me.StrNumber(Val(ChakuJotai(12, 1)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(12, 2)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(12, 3)), 3) _
                                 & "-" & Me.StrNumber(Val(ChakuJotai(12, 4)) + Val(ChakuJotai(12, 5)) + Val(ChakuJotai(12, 6)), 3)
    End Function

    '(距離毎に見る)
    Private Function Sei_S1600() As String
        ' The S and D variants each read one ChakuKyori row (芝 rows 1–3, ダ rows 4–6); the public T
        ' variants add the matching 芝 and ダ rows column by column.
        Sei_S1600 = Me.StrNumber(ChakuKyori(1, 1), 3) _
                           & "-" & Me.StrNumber(ChakuKyori(1, 2), 3) _
                           & "-" & Me.StrNumber(ChakuKyori(1, 3), 3) _
                           & "-" & Me.StrNumber(Val(ChakuKyori(1, 4)) + Val(ChakuKyori(1, 5)) + Val(ChakuKyori(1, 6)), 3)
    End Function
    Private Function Sei_D1600() As String
        Sei_D1600 = Me.StrNumber(ChakuKyori(4, 1), 3) _
                           & "-" & Me.StrNumber(ChakuKyori(4, 2), 3) _
                           & "-" & Me.StrNumber(ChakuKyori(4, 3), 3) _
                           & "-" & Me.StrNumber(Val(ChakuKyori(4, 4)) + Val(ChakuKyori(4, 5)) + Val(ChakuKyori(4, 6)), 3)
    End Function
    Public Function Sei_T1600() As String
        ' Adds rows 1 and 4 column by column: 1 win in one and 2 in the other give a first figure
        ' of "  3".
        Sei_T1600 = Me.StrNumber(Val(ChakuKyori(1, 1)) + Val(ChakuKyori(4, 1)), 3) _
                    & "-" & Me.StrNumber(Val(ChakuKyori(1, 2)) + Val(ChakuKyori(4, 2)), 3) _
                    & "-" & Me.StrNumber(Val(ChakuKyori(1, 3)) + Val(ChakuKyori(4, 3)), 3) _
                    & "-" & Me.StrNumber(Val(ChakuKyori(1, 4)) + Val(ChakuKyori(4, 4)) + _
                    Val(ChakuKyori(1, 5)) + Val(ChakuKyori(4, 5)) + _
                    Val(ChakuKyori(1, 6)) + Val(ChakuKyori(4, 6)), 3)
    End Function
    Private Function Sei_S2200() As String
        Sei_S2200 = Me.StrNumber(ChakuKyori(2, 1), 3) _
                           & "-" & Me.StrNumber(ChakuKyori(2, 2), 3) _
                           & "-" & Me.StrNumber(ChakuKyori(2, 3), 3) _
                           & "-" & Me.StrNumber(Val(ChakuKyori(2, 4)) + Val(ChakuKyori(2, 5)) + Val(ChakuKyori(2, 6)), 3)
    End Function
    Private Function Sei_D2200() As String
        Sei_D2200 = Me.StrNumber(ChakuKyori(5, 1), 3) _
                           & "-" & Me.StrNumber(ChakuKyori(5, 2), 3) _
                           & "-" & Me.StrNumber(ChakuKyori(5, 3), 3) _
                           & "-" & Me.StrNumber(Val(ChakuKyori(5, 4)) + Val(ChakuKyori(5, 5)) + Val(ChakuKyori(5, 6)), 3)
    End Function
    Public Function Sei_T2200() As String
        Sei_T2200 = Me.StrNumber(Val(ChakuKyori(2, 1)) + Val(ChakuKyori(5, 1)), 3) _
                      & "-" & Me.StrNumber(Val(ChakuKyori(2, 2)) + Val(ChakuKyori(5, 2)), 3) _
                      & "-" & Me.StrNumber(Val(ChakuKyori(2, 3)) + Val(ChakuKyori(5, 3)), 3) _
                      & "-" & Me.StrNumber(Val(ChakuKyori(2, 4)) + Val(ChakuKyori(5, 4)) + _
                      Val(ChakuKyori(2, 5)) + Val(ChakuKyori(5, 5)) + _
                      Val(ChakuKyori(2, 6)) + Val(ChakuKyori(5, 6)), 3)
    End Function
    Private Function Sei_S2201() As String
        Sei_S2201 = Me.StrNumber(ChakuKyori(3, 1), 3) _
                           & "-" & Me.StrNumber(ChakuKyori(3, 2), 3) _
                           & "-" & Me.StrNumber(ChakuKyori(3, 3), 3) _
                           & "-" & Me.StrNumber(Val(ChakuKyori(3, 4)) + Val(ChakuKyori(3, 5)) + Val(ChakuKyori(3, 6)), 3)
    End Function
    Private Function Sei_D2201() As String
        Sei_D2201 = Me.StrNumber(ChakuKyori(6, 1), 3) _
                           & "-" & Me.StrNumber(ChakuKyori(6, 2), 3) _
                           & "-" & Me.StrNumber(ChakuKyori(6, 3), 3) _
                           & "-" & Me.StrNumber(Val(ChakuKyori(6, 4)) + Val(ChakuKyori(6, 5)) + Val(ChakuKyori(6, 6)), 3)
    End Function
    Public Function Sei_T2201() As String
        Sei_T2201 = Me.StrNumber(Val(ChakuKyori(3, 1)) + Val(ChakuKyori(6, 1)), 3) _
                      & "-" & Me.StrNumber(Val(ChakuKyori(3, 2)) + Val(ChakuKyori(6, 2)), 3) _
                      & "-" & Me.StrNumber(Val(ChakuKyori(3, 3)) + Val(ChakuKyori(6, 3)), 3) _
                      & "-" & Me.StrNumber(Val(ChakuKyori(3, 4)) + Val(ChakuKyori(6, 4)) + _
                      Val(ChakuKyori(3, 5)) + Val(ChakuKyori(6, 5)) + _
                      Val(ChakuKyori(3, 6)) + Val(ChakuKyori(6, 6)), 3)
    End Function

    ''' <summary>
    ''' Maps 短, 中 and 長 to the combined distance summaries; the _Siba and _Dirt selectors below use
    ''' the same keys for a single surface.
    ''' </summary>
    Public Function Sei_Kyori(ByVal Yomi As String) As String
        Select Case Yomi
            Case "短" : Return Me.Sei_T1600
            Case "中" : Return Me.Sei_T2200
            Case "長" : Return Me.Sei_T2201
        End Select
        Return Space(12)
    End Function
    Public Function Sei_Kyori_Siba(ByVal Yomi As String) As String
        Select Case Yomi
            Case "短" : Return Me.Sei_S1600
            Case "中" : Return Me.Sei_S2200
            Case "長" : Return Me.Sei_S2201
        End Select
        Return Space(12)
    End Function
    Public Function Sei_Kyori_Dirt(ByVal Yomi As String) As String
        Select Case Yomi
            Case "短" : Return Me.Sei_D1600
            Case "中" : Return Me.Sei_D2200
            Case "長" : Return Me.Sei_D2201
        End Select
        Return Space(12)
    End Function

    '　((直線、右回り、左回り)
    Private Function Sei_Choku_Siba() As String
        ' Each direction summary reads one ChakuBaba row: 直, 右 and 左 are rows 1, 2 and 3 for 芝 and
        ' rows 4, 5 and 6 for ダ.
        Sei_Choku_Siba = Me.StrNumber(ChakuBaba(1, 1), 3) _
                               & "-" & Me.StrNumber(ChakuBaba(1, 2), 3) _
                               & "-" & Me.StrNumber(ChakuBaba(1, 3), 3) _
                               & "-" & Me.StrNumber(Val(ChakuBaba(1, 4)) + Val(ChakuBaba(1, 5)) + Val(ChakuBaba(1, 6)), 3)
    End Function
    Private Function Sei_Choku_Dirt() As String
        Sei_Choku_Dirt = Me.StrNumber(ChakuBaba(4, 1), 3) _
                               & "-" & Me.StrNumber(ChakuBaba(4, 2), 3) _
                               & "-" & Me.StrNumber(ChakuBaba(4, 3), 3) _
                               & "-" & Me.StrNumber(Val(ChakuBaba(4, 4)) + Val(ChakuBaba(4, 5)) + Val(ChakuBaba(4, 6)), 3)
    End Function
    Private Function Sei_Right_Siba() As String
        Sei_Right_Siba = Me.StrNumber(ChakuBaba(2, 1), 3) _
                               & "-" & Me.StrNumber(ChakuBaba(2, 2), 3) _
                               & "-" & Me.StrNumber(ChakuBaba(2, 3), 3) _
                               & "-" & Me.StrNumber(Val(ChakuBaba(2, 4)) + Val(ChakuBaba(2, 5)) + Val(ChakuBaba(2, 6)), 3)
    End Function
    Private Function Sei_Right_Dirt() As String
        Sei_Right_Dirt = Me.StrNumber(ChakuBaba(5, 1), 3) _
                               & "-" & Me.StrNumber(ChakuBaba(5, 2), 3) _
                               & "-" & Me.StrNumber(ChakuBaba(5, 3), 3) _
                               & "-" & Me.StrNumber(Val(ChakuBaba(5, 4)) + Val(ChakuBaba(5, 5)) + Val(ChakuBaba(5, 6)), 3)
    End Function
    Private Function Sei_Left_Siba() As String
        Sei_Left_Siba = Me.StrNumber(ChakuBaba(3, 1), 3) _
                              & "-" & Me.StrNumber(ChakuBaba(3, 2), 3) _
                              & "-" & Me.StrNumber(ChakuBaba(3, 3), 3) _
                              & "-" & Me.StrNumber(Val(ChakuBaba(3, 4)) + Val(ChakuBaba(3, 5)) + Val(ChakuBaba(3, 6)), 3)
    End Function
    Private Function Sei_Left_Dirt() As String
        Sei_Left_Dirt = Me.StrNumber(ChakuBaba(6, 1), 3) _
                              & "-" & Me.StrNumber(ChakuBaba(6, 2), 3) _
                              & "-" & Me.StrNumber(ChakuBaba(6, 3), 3) _
                              & "-" & Me.StrNumber(Val(ChakuBaba(6, 4)) + Val(ChakuBaba(6, 5)) + Val(ChakuBaba(6, 6)), 3)
    End Function

    '　（直線、右回り、左回り)　通算
    Private Function Sei_Choku() As String
        ' The combined direction summaries add the 芝 row and the matching ダ row: 1 + 4 for 直, 2 +
        ' 5 for 右 and 3 + 6 for 左.
        Sei_Choku = Me.StrNumber(Val(ChakuBaba(1, 1)) + Val(ChakuBaba(4, 1)), 3) _
                      & "-" & Me.StrNumber(Val(ChakuBaba(1, 2)) + Val(ChakuBaba(4, 2)), 3) _
                      & "-" & Me.StrNumber(Val(ChakuBaba(1, 3)) + Val(ChakuBaba(4, 3)), 3) _
                      & "-" & Me.StrNumber(Val(ChakuBaba(1, 4)) + Val(ChakuBaba(4, 4)) + _
                      Val(ChakuBaba(1, 5)) + Val(ChakuBaba(4, 5)) + _
                      Val(ChakuBaba(1, 6)) + Val(ChakuBaba(4, 6)), 3)
    End Function
    Private Function Sei_Right() As String
        Sei_Right = Me.StrNumber(Val(ChakuBaba(2, 1)) + Val(ChakuBaba(5, 1)), 3) _
                      & "-" & Me.StrNumber(Val(ChakuBaba(2, 2)) + Val(ChakuBaba(5, 2)), 3) _
                      & "-" & Me.StrNumber(Val(ChakuBaba(2, 3)) + Val(ChakuBaba(5, 3)), 3) _
                      & "-" & Me.StrNumber(Val(ChakuBaba(2, 4)) + Val(ChakuBaba(5, 4)) + _
                      Val(ChakuBaba(2, 5)) + Val(ChakuBaba(5, 5)) + _
                      Val(ChakuBaba(2, 6)) + Val(ChakuBaba(5, 6)), 3)
    End Function
    Private Function Sei_Left() As String
        Sei_Left = Me.StrNumber(Val(ChakuBaba(3, 1)) + Val(ChakuBaba(6, 1)), 3) _
                      & "-" & Me.StrNumber(Val(ChakuBaba(3, 2)) + Val(ChakuBaba(6, 2)), 3) _
                      & "-" & Me.StrNumber(Val(ChakuBaba(3, 3)) + Val(ChakuBaba(6, 3)), 3) _
                      & "-" & Me.StrNumber(Val(ChakuBaba(3, 4)) + Val(ChakuBaba(6, 4)) + _
                      Val(ChakuBaba(3, 5)) + Val(ChakuBaba(6, 5)) + _
                      Val(ChakuBaba(3, 6)) + Val(ChakuBaba(6, 6)), 3)
    End Function
    '###################
    Public Function Sei_Chok_Right_Left(ByVal Yomi As String) As String
        Select Case Yomi
            Case "直" : Return Me.Sei_Choku
            Case "右" : Return Me.Sei_Right
            Case "左" : Return Me.Sei_Left
        End Select
        Return Space(12)
    End Function
    '###############################################
    Public Function Sei_Chok_RL_TURF(ByVal Turf As String, ByVal RL As String) As String
        ' Only "芝" takes the 芝 rows; every other Turf value, 障 included, falls through to the ダ
        ' rows.
        If Turf = "芝" Then
            Select Case RL
                Case "直" : Return Sei_Choku_Siba()
                Case "右" : Return Sei_Right_Siba()
                Case "左" : Return Sei_Left_Siba()
            End Select
            Return Space(12)
        Else
            Select Case RL
                Case "直" : Return Sei_Choku_Dirt()
                Case "右" : Return Sei_Right_Dirt()
                Case "左" : Return Sei_Left_Dirt()
            End Select
            Return Space(12)
        End If
    End Function

    ''' <summary>
    ''' Builds six lines joined by CR LF, each starting with a label and a space. For 障 every line
    ''' carries only a label and 12 spaces. For any other Turf, the first two lines stay blank, the
    ''' third and fourth hold the 芝 and ダ summaries for Kyori, and the fifth and sixth hold the 芝
    ''' and ダ summaries for TrackRL.
    ''' </summary>
    Function Seiseki_Chaku(ByVal Turf As String, ByVal TrackRL As String, ByVal Kyori As String) As String
        Dim Return_Value As String = ""
        If Turf = "障" Then
            Return_Value = Return_Value & "平 " & Space(12) & vbCrLf
            Return_Value = Return_Value & "障 " & Space(12) & vbCrLf
            Return_Value = Return_Value & "　 " & Space(12) & vbCrLf
            Return_Value = Return_Value & "　 " & Space(12) & vbCrLf
            Return_Value = Return_Value & "　 " & Space(12) & vbCrLf
            Return_Value = Return_Value & "　 " & Space(12)
        Else
            Return_Value = Return_Value & "芝 " & Space(12) & vbCrLf
            Return_Value = Return_Value & "ダ " & Space(12) & vbCrLf
            Return_Value = Return_Value & "芝 " & Sei_Kyori_Siba(Kyori) & vbCrLf
            Return_Value = Return_Value & "ダ " & Sei_Kyori_Dirt(Kyori) & vbCrLf
            ' TrackRL itself is the label of the fifth line, so its width shifts the text that
            ' follows it.
            Return_Value = Return_Value & TrackRL & " " & Sei_Chok_RL_TURF("芝", TrackRL) & vbCrLf
            ' The sixth line is labelled 線 when TrackRL is 直 and 回 for any other value, including
            ' unknown keys that give 12 spaces.
            Select Case TrackRL
                Case "直" : Return_Value = Return_Value & "線 " & Sei_Chok_RL_TURF("ダ", TrackRL)
                Case Else : Return_Value = Return_Value & "回 " & Sei_Chok_RL_TURF("ダ", TrackRL)
            End Select
        End If
        Select Case Turf
            Case "芝"
            Case "ダ"
            Case "障"
        End Select
        Return Return_Value
    End Function


    '（出力）表示方法
    '(Unit)   表示桁数
    Private Function StrNumber(ByVal Target As Object, ByVal Unit As Integer) As String
        Dim Tmp As String = Val(Target)
        Select Case Tmp
            Case ""
                StrNumber = Space(Unit)
            Case Else
                If Unit < LenB(Tmp) Then
                    StrNumber = MidB(Tmp, 1, Unit)
                Else
                    StrNumber = Space(Unit - LenB(Tmp)) & Tmp
                End If
        End Select
    End Function

End Class
