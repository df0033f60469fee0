''' <summary>
''' Turns JV-Link numeric return codes and two-character record type IDs into values the rest of the
''' program can use. JvErrNumber gives a Japanese message for a code. JvErrCheck gives a Boolean
''' that the caller reads to decide whether to leave its read loop or only log the code. JvDataID
''' rewrites a record type ID and changes only the payout and odds IDs. The three functions share no
''' state and can be called in any order.
''' </summary>
Module Jv受渡

    ''' <summary>
    ''' JRA-VAN用エラーコード取得
    ''' </summary>
    ''' <param name="ErrNumber">エラーコード</param>
    Function JvErrNumber(ByVal ErrNumber As Long) As String
        ' Starts as an empty string, so any code without a Case, such as 0 or an unlisted value
        ' like -999, returns "" rather than Nothing.
        JvErrNumber = ""
        ' Each Case matches one exact value, and none are positive, so any positive code also
        ' gives an empty string.
        Select Case ErrNumber
            Case Is = 0
                JvErrNumber = ""
            ' The codes from -1 to -3 report reading or setup status (file switch, setup
            ' cancelled, downloading), while codes of -100 and below report parameter, registry,
            ' key, server or download faults.
            Case Is = -1
                JvErrNumber = "ファイル切り替わり"
            Case Is = -2
                JvErrNumber = "セットアップダイアログでキャンセルが押された"
            Case Is = -3
                JvErrNumber = "ダウンロード中"
            Case Is = -100
                JvErrNumber = "パラメータが不正あるいはレジストリへの保存"
            Case Is = -101
                JvErrNumber = "sidが設定されていない"
            Case Is = -102
                JvErrNumber = "sidが64byteを超えている"
            Case Is = -103
                JvErrNumber = "sidが不正（ sidの１桁目がスペース）"
            Case Is = -111
                JvErrNumber = "dataspecパラメータが不正"
            Case Is = -112
                JvErrNumber = "fromtimeパラメータが不正"
            Case Is = -114
                JvErrNumber = "keyパラメータが不正"
            Case Is = -115
                JvErrNumber = "optionパラメータが不正"
            Case Is = -116
                JvErrNumber = "dataspecとoptionの組み合わせが不正"
            Case Is = -201
                JvErrNumber = "ＪＶＩｎｉｔが行なわれていない"
            Case Is = -202
                JvErrNumber = "前回のJVOpen/JVRTOpenに対してJVCloseが呼ばれていない (オープン中)"
            Case Is = -203
                JvErrNumber = "ＪＶＯｐｅｎが行なわれていない"
            Case Is = -211
                JvErrNumber = "レジストリ内容が不正（レジストリ内容が不正に変更された）"
            Case Is = -301
                JvErrNumber = "認証エラーサービスキー"
            Case Is = -302
                JvErrNumber = "サービスキーの有効期限切れ"
            Case Is = -303
                JvErrNumber = "サービスキーが設定されていない（サービスキーが空値）"
            Case Is = -401
                JvErrNumber = "JV-Link内部エラー"
            Case Is = -402
                JvErrNumber = "ダウンロードしたファイルが異常 JVFileDelete 削除"
            Case Is = -403
                JvErrNumber = "ダウンロードしたファイルが異常（データ内容） 同上"
            Case Is = -411
                JvErrNumber = "サーバーエラー（ HTTP ステータス404 レジストリが直接変更されたか、Data Lab.用サーバNotFount）"
            Case Is = -412
                JvErrNumber = "サーバーエラー（ HTTP ステータス403 Data Lab.用サーバーに問題が発生したと思われまForbidden）"
            Case Is = -413
                JvErrNumber = "サーバーエラー（HTTPステータス200,403,404以外）"
            Case Is = -421
                JvErrNumber = "サーバーエラー（サーバーの応答が不正）"
            Case Is = -431
                JvErrNumber = "サーバーエラー（サーバーアプリケーション内部エラー）"
            Case Is = -501
                JvErrNumber = "セットアップ処理においてＣＤ－ＲＯＭが無効"
            Case Is = -502
                JvErrNumber = "ダウンロード失敗（通信エラーやディスクエラーなど）"
            Case Is = -503
                JvErrNumber = "ファイルが見つからない"
            Case Is = -504
                JvErrNumber = "サーバーがメンテナンス中です。"
        End Select
    End Function

    ''' <summary>
    ''' JRA-VANエラーコードチェック
    ''' True:ループ終了
    ''' False:ログ表示のみ
    ''' </summary>
    Function JvErrCheck(ByVal ErrNumber As Integer) As Boolean
        ' Nothing assigned to a Boolean is False. So every code without a Case here (0, -2, -100,
        ' -402, -403 and -504) returns False, the same result as the service-key codes.
        JvErrCheck = Nothing
        'ファイル切り替わり
        'ダウンロード中
        'パラメータが不正あるいはレジストリへ保存
        'JVLink内エラー
        Select Case ErrNumber
            ' Both -1 and -3 return True, but -2 has no Case. A cancelled setup dialog therefore
            ' yields False.
            Case Is = -1
                JvErrCheck = True
            Case Is = -3
                JvErrCheck = True
            Case Is = -101
                JvErrCheck = True
            Case Is = -102
                JvErrCheck = True
            Case Is = -103
                JvErrCheck = True
            Case Is = -111
                JvErrCheck = True
            Case Is = -112
                JvErrCheck = True
            Case Is = -114
                JvErrCheck = True
            Case Is = -115
                JvErrCheck = True
            Case Is = -116
                JvErrCheck = True
            Case Is = -201
                JvErrCheck = True
            Case Is = -202
                JvErrCheck = True
            Case Is = -203
                JvErrCheck = True
            Case Is = -211
                JvErrCheck = True
            ' The service-key codes from -301 to -303 are the only ones set to False explicitly.
            ' Their result matches the default, so they are logged without ending the loop.
            Case Is = -301
                JvErrCheck = False
            Case Is = -302
                JvErrCheck = False
            Case Is = -303
                JvErrCheck = False
            Case Is = -401
                JvErrCheck = True
            Case Is = -411
                JvErrCheck = True
            Case Is = -412
                JvErrCheck = True
            Case Is = -413
                JvErrCheck = True
            Case Is = -421
                JvErrCheck = True
            Case Is = -431
                JvErrCheck = True
            Case Is = -501
                JvErrCheck = True
            Case Is = -502
                JvErrCheck = True
            Case Is = -503
                JvErrCheck = True
        End Select
    End Function

    ''' <summary>
    ''' Maps a record type ID to another two-character ID. Only H1, H6 and O1 to O6 change; for
    ''' example, "O3" gives "WO" and "H6" gives "HQ". Every other input comes back unchanged.
    ''' </summary>
    Function JvDataID(ByVal ID As String) As String
        Select Case ID
            ' The identity cases return exactly what Case Else would, so each listed ID that maps
            ' to itself behaves the same as an unlisted one.
            Case Is = "TK"
                Return "TK"
            Case Is = "RA"
                Return "RA"
            Case Is = "SE"
                Return "SE"
            Case Is = "HR"
                Return "HR"
            Case Is = "H1"
                Return "HY"
            Case Is = "H6"
                Return "HQ"
            Case Is = "O1"
                Return "ZO"
            Case Is = "O2"
                Return "UO"
            Case Is = "O3"
                Return "WO"
            Case Is = "O4"
                Return "SO"
            Case Is = "O5"
                Return "YO"
            Case Is = "O6"
                Return "QO"
            Case Is = "UM"
                Return "UM"
            Case Is = "HN"
                Return "HN"
            Case Is = "SK"
                Return "SK"
            Case Is = "HC"
                Return "HC"
            Case Is = "KS"
                Return "KS"
            Case Is = "CH"
                Return "CH"
            Case Is = "BR"
                Return "BR"
            Case Is = "BN"
                Return "BN"
            Case Is = "RC"
                Return "RC"
            Case Is = "YS"
                Return "YS"
            Case Is = "WH"
                Return "WH"
            Case Is = "WE"
                Return "WE"
            Case Is = "AV"
                Return "AV"
            Case Is = "JC"
                Return "JC"
            Case Is = "TC"
                Return "TC"
            Case Is = "CC"
                Return "CC"
            Case Is = "DM"
                Return "DM"
            ' In Visual Basic, Nothing compares equal to an empty string, so a null ID also
            ' returns an empty string here instead of reaching Case Else.
            Case Is = ""
                Return ""
            ' Any unlisted ID, for example "XX", is returned as given.
            Case Else
                Return ID
        End Select
    End Function
End Module
