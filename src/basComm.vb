'----------------------------------------------------------------------------------------------------*/
'   共通処理 (戻り値, バージョン, 数値変換, ユーザー名, テキストファイルを開く)
'----------------------------------------------------------------------------------------------------*/
Module basComm

    '戻り値
    Public Enum eRetCode
        ''' <summary>
        ''' ok is 0 and failed is 1; the existence checks in basFile start from failed and switch to
        ''' ok only on success.
        ''' </summary>
        ok = 0                                      '正常
        failed = 1                                  '失敗
    End Enum

    '設定の読み込み / 保存
    Public Enum eGetSave
        eGet = 0                                    '読み込み
        eSave = 1                                   '保存
    End Enum

    Public pRetVal As eRetCode = eRetCode.ok        '共通の戻り値

    '-------------------------------------------------------------------------------
    '   バージョン
    '   Args    :   bolFull     (R  )   True    : 1.2.3.4
    '           :                       False   : 1.2
    '-------------------------------------------------------------------------------
    Public Function pGetAppVersion(ByVal bolFull As Boolean) As String
        Dim intField As Integer = 2

        If bolFull = True Then
            intField = 4
        End If
        pGetAppVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString(intField)
    End Function

    '-------------------------------------------------------------------------------
    '   文字列を数値に変換 数値でなければ 0
    '-------------------------------------------------------------------------------
    Public Function pIn2Number(ByVal strIn As String) As Double
        pIn2Number = 0
        ' IsNumeric screens the text first, so CDbl is reached only for convertible input; "abc",
        ' "" or Nothing all return 0, while "1.5" returns 1.5.
        If IsNumeric(strIn) = False Then
            Exit Function
        End If
        pIn2Number = CDbl(strIn)
    End Function

    '-------------------------------------------------------------------------------
    '   ユーザー名
    '-------------------------------------------------------------------------------
    Public Function pGetUserName() As String
        pGetUserName = Environment.UserName
    End Function

    '-------------------------------------------------------------------------------
    '   テキストファイルをメモ帳で開く
    '-------------------------------------------------------------------------------
    Public Sub pOpenTextFile(ByVal strPathFile As String)
        ' The path is wrapped in double quotes so a path containing spaces reaches the editor as
        ' one argument.
        Call Process.Start("notepad.exe", """" & strPathFile & """")
    End Sub

End Module
