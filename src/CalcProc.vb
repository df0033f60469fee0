''' <summary>
''' Provides betting and display helpers for horse numbers. Sureki reduces the digits of a year,
''' month and day to a single digit, and Lotetion turns the gap between two dates into a layoff
''' label. Wakjun maps a horse number and field size to a gate, and WakColor and Wkcfont pass
''' through it to pick colours, while WkRenColor and WkRenfont take a gate number directly. Wods,
''' Uods, Sods and Yods turn pairs and triples of numbers into sequential index positions, and Yods
''' sorts its triple through RenStr3. No state is shared, and every function works only from its
''' arguments.
''' </summary>
Module 計算
    '===========================================================================================
    Public Function Sureki(ByVal Nendo As String, ByVal Tuki As String, ByVal Nichi As String) As Integer
        Dim MyTemp As Integer
        Dim MyKotae As Integer
        Dim I As Integer
        ' Left and Right of a one-character month or day read the same digit, so "6" is counted
        ' twice.
        MyKotae = intVal(Left(Nendo, 1)) + intVal(Mid(Nendo, 2, 1)) + intVal(Mid(Nendo, 3, 1)) + intVal(Right(Nendo, 1)) + intVal(Left(Tuki, 1)) + intVal(Right(Tuki, 1)) + intVal(Left(Nichi, 1)) + intVal(Right(Nichi, 1))
        ' Each pass replaces the total by the sum of its digits until a single digit remains. For
        ' "2002", "06", "15" the first sum is 2+0+0+2+0+6+1+5 = 16, and the next pass gives 1+6 =
        ' 7.
        Do
            ' A zero total returns 0, the only result outside 1 to 9.
            If MyKotae = 0 Then
                Exit Do
            Else
                If MyKotae > 0 And MyKotae < 10 Then
                    MyTemp = MyKotae
                    Exit Do
                Else
                    MyTemp = 0
                    For I = 1 To Len(CStr(MyKotae))
                        MyTemp = MyTemp + intVal(Mid(CStr(MyKotae), I, 1))
                    Next
                    MyKotae = MyTemp
                End If
            End If
        Loop
        Sureki = MyTemp
        Return Sureki
    End Function

    '===========================================================================================
    Public Function Lotetion(ByVal StartDay As String, ByVal NextDay As String) As String
        Dim Wk As Integer
        ' "w" counts whole seven-day spans, so dates less than a week apart give 0.
        Wk = DateDiff("w", StartDay, NextDay)
        Select Case Wk
            Case 0
                Lotetion = "連闘"
            Case 1
                Lotetion = "1週"
            Case 2 To 5
                Lotetion = CStr(Wk) & "週"
            Case Else
                ' Past five weeks the count becomes months at 4.35 weeks each, rounded: 6 weeks
                ' gives 1 and 13 gives 3. A NextDay before StartDay gives a negative count and
                ' lands here.
                Wk = CInt(Wk / 4.35)
                Lotetion = CStr(Wk) & "ヶ月"
        End Select
    End Function
    '===========================================================================================
    Public Function WakColor(ByVal No1 As Integer, ByVal Tosu As Integer) As Color
        ' Slot 0 serves a gate of 0. A gate above 8 is outside the array and throws.
        Dim COLORS(8) As Color
        COLORS(1) = Color.White
        COLORS(2) = Color.FromArgb(64, 64, 64)
        COLORS(3) = Color.Red
        COLORS(4) = Color.Blue
        COLORS(5) = Color.Yellow
        COLORS(6) = Color.Green
        COLORS(7) = Color.FromArgb(255, 128, 0)
        COLORS(8) = Color.FromArgb(255, 192, 192)
        COLORS(0) = Color.FromArgb(255, 192, 192)

        ' The gate comes from Wakjun, so with more than eight runners several horse numbers share
        ' one colour. Horse 14 of 18 maps to gate 7 and takes slot 7.
        WakColor = COLORS(Wakjun(No1, Tosu))
    End Function
    '===========================================================================================
    Public Function WkRenColor(ByVal WakBanColor As Integer) As Color
        ' Indexed by the gate number itself, with no Wakjun step. Slot 8 holds a different colour
        ' from WakColor's slot 8, while slot 0 matches.
        Dim COLORS(8) As Color
        COLORS(1) = Color.White
        COLORS(2) = Color.FromArgb(64, 64, 64)
        COLORS(3) = Color.Red
        COLORS(4) = Color.Blue
        COLORS(5) = Color.Yellow
        COLORS(6) = Color.Green
        COLORS(7) = Color.FromArgb(255, 128, 0)
        COLORS(8) = Color.FromArgb(255, 128, 255)
        COLORS(0) = Color.FromArgb(255, 192, 192)

        WkRenColor = COLORS(WakBanColor)
    End Function
    '===========================================================================================
    Public Function Wkcfont(ByVal No1 As Integer, ByVal Tosu As Integer) As Color

        ' Gates 2, 3 and 4 have dark fills, so their text is white.
        Select Case Wakjun(No1, Tosu)
            Case 2, 3, 4
                Wkcfont = Color.White
            Case Else
                Wkcfont = Color.Black
        End Select
    End Function
    '===========================================================================================
    Public Function WkRenfont(ByVal WakBanColor As Integer) As Color

        ' Applies the same dark-fill rule as Wkcfont to a gate number given directly.
        Select Case WakBanColor
            Case 2, 3, 4
                WkRenfont = Color.White
            Case Else
                WkRenfont = Color.Black
        End Select
    End Function
    '===========================================================================================
    Public Function Wakjun(ByVal No1 As Integer, ByVal Tosu As Integer) As Integer
        Dim ThisTosu As Integer
        Dim HabanTosu As Integer
        Dim Kai As Integer
        ThisTosu = 8
        ' With eight or fewer runners every horse has its own gate, so the number passes through
        ' unchanged.
        If Tosu <= ThisTosu Then
            Wakjun = No1
            Exit Function
        End If

        ' The lower gates hold Kai horses each, and the last Tosu Mod 8 gates hold one more. With
        ' 18 runners, gates 1 to 6 hold two each, gate 7 holds 13 to 15 and gate 8 holds 16 to 18.
        Kai = Int(Tosu / ThisTosu)
        ' HabanTosu counts the gates holding only Kai horses. When Tosu is a multiple of 8 it
        ' equals 8, and every horse takes the first branch.
        HabanTosu = ThisTosu - (Tosu Mod ThisTosu)
        ' Horse 14 of 18 exceeds 6 × 2 = 12, so the else branch gives 8 − Int(4 / 3) = 7.
        If No1 <= HabanTosu * Kai Then
            ' Horse 5 of 18 gives Int(4 / 2) + 1 = 3.
            Wakjun = Int((No1 - 1) / Kai) + 1
        Else
            ' Counts back from the last horse in groups of Kai + 1.
            Wakjun = ThisTosu - Int((Tosu - No1) / (Kai + 1))
        End If

    End Function
    '===========================================================================================
    Public Function Wods(ByVal Uma1 As Integer, ByVal Uma2 As Integer) As Integer
        ' The smaller gate leads, and pairs are numbered 1 to 36 with same-gate pairs included:
        ' (1,1) is 1, (1,8) is 8, (2,2) is 9 and (8,8) is 36. The product n(n−1) is always even,
        ' so halving it is exact.
        If Uma2 < Uma1 Then
            Wods = 8 * Uma2 - Uma2 * (Uma2 - 1) / 2 - (8 - Uma2) + System.Math.Abs(Uma1 - Uma2)
        Else
            Wods = 8 * Uma1 - Uma1 * (Uma1 - 1) / 2 - (8 - Uma1) + System.Math.Abs(Uma1 - Uma2)

        End If
    End Function
    '===========================================================================================
    Public Function Uods(ByVal Uma1 As Integer, ByVal Uma2 As Integer) As Integer
        ' Numbers unordered pairs of distinct horses 1 to 153, smaller number first: (1,2) is 1,
        ' (1,18) is 17 and (17,18) is 153. Equal numbers give 0.
        If Uma2 < Uma1 Then
            Uods = 17 * Uma2 - Uma2 * (Uma2 - 1) / 2 - (18 - Uma2) + System.Math.Abs(Uma1 - Uma2)
        ElseIf Uma2 > Uma1 Then
            Uods = 17 * Uma1 - Uma1 * (Uma1 - 1) / 2 - (18 - Uma1) + System.Math.Abs(Uma1 - Uma2)
        Else
            Uods = 0
        End If
    End Function
    '2002.06.15.(SAT)追加===========================================================================================
    Public Function Sods(ByVal No1 As Integer, ByVal No2 As Integer) As Integer
        ' Numbers ordered pairs of distinct horses 1 to 306. Each first horse owns a block of 17,
        ' and the second number drops by one once it passes the first: (1,2) is 1, (2,1) is 18 and
        ' (18,17) is 306.
        If No2 < No1 Then
            Sods = No1 * 17 - 17 + No2
        ElseIf No2 > No1 Then
            Sods = No1 * 17 - 18 + No2
        Else
            Sods = 0
        End If
    End Function
    '2002.06.29.(SAT)追加===========================================================================================
    Private Function Yods(ByVal No1 As Integer, ByVal No2 As Integer, ByVal No3 As Integer, ByVal UmaFuk3() As Integer) As Integer
        Dim RenUma As String
        Dim WkUma1 As Integer
        Dim WkUma2 As Integer
        Dim WkUma3 As Integer
        Dim WkUma As Integer
        Dim nMax As Integer

        ' RenStr3 returns the three numbers in ascending order as two-digit fields.
        RenUma = RenStr3(No1, No2, No3)

        ' A number that does not format to two characters changes the string length, and the
        ' result is 0.
        If Len(RenUma) <> 6 Then Yods = 0 : Exit Function
        WkUma1 = CInt(Left(RenUma, 2))
        ' The second and third numbers become offsets above the smallest, so 1,2,3 gives offsets 1
        ' and 2.
        WkUma2 = CDbl(Mid(RenUma, 3, 2)) - WkUma1
        WkUma3 = CDbl(Right(RenUma, 2)) - WkUma1

        ' nMax is how many horses stand above the smallest, so the pair formula is Uods with 18
        ' replaced by nMax.
        nMax = 18 - WkUma1
        ' Equal offsets match neither branch, which leaves WkUma at 0. For 1,2,3 the result is
        ' 16·1 − 0 − 16 + 1 = 1, and for 1,17,18 it is 16·16 − 120 − 1 + 1 = 136.
        If WkUma3 < WkUma2 Then
            WkUma = (nMax - 1) * WkUma3 - WkUma3 * (WkUma3 - 1) / 2 - (nMax - WkUma3) + System.Math.Abs(WkUma2 - WkUma3)
        ElseIf WkUma3 > WkUma2 Then
            WkUma = (nMax - 1) * WkUma2 - WkUma2 * (WkUma2 - 1) / 2 - (nMax - WkUma2) + System.Math.Abs(WkUma2 - WkUma3)
        End If

        If WkUma1 = 1 Then
            Yods = WkUma
        Else
            ' For a smallest number above 1, the within-group index is added to UmaFuk3's entry at
            ' that number. The caller's array must reach index WkUma1.
            Yods = UmaFuk3(WkUma1) + WkUma
        End If

    End Function
    '2002.06.29.(SAT)追加===========================================================================================
    Public Function RenStr3(ByVal Uma1 As Integer, ByVal Uma2 As Integer, ByVal Uma3 As Integer) As String
        Dim MyKotae As String
        MyKotae = Format(Uma1, "00") & Format(Uma2, "00") & Format(Uma3, "00")
        ' Each of the five checks covers one strict ordering of the inputs and rewrites them in
        ' ascending order. When two numbers are equal, no check matches and the given order is
        ' kept.
        If Uma1 > Uma2 And Uma2 > Uma3 Then MyKotae = Format(Uma3, "00") & Format(Uma2, "00") & Format(Uma1, "00")
        If Uma1 < Uma2 And Uma1 < Uma3 And Uma2 > Uma3 Then MyKotae = Format(Uma1, "00") & Format(Uma3, "00") & Format(Uma2, "00")
        If Uma1 < Uma2 And Uma1 > Uma3 And Uma2 > Uma3 Then MyKotae = Format(Uma3, "00") & Format(Uma1, "00") & Format(Uma2, "00")
        If Uma1 > Uma2 And Uma1 < Uma3 And Uma2 < Uma3 Then MyKotae = Format(Uma2, "00") & Format(Uma1, "00") & Format(Uma3, "00")
        If Uma1 > Uma2 And Uma1 > Uma3 And Uma2 < Uma3 Then MyKotae = Format(Uma2, "00") & Format(Uma3, "00") & Format(Uma1, "00")
        RenStr3 = MyKotae
    End Function

End Module
