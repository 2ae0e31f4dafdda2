'----------------------------------------------------------------------------------------------------*/
'   フォーム共通処理 (ログ一覧, メッセージラベル, コマンドボタン)
'----------------------------------------------------------------------------------------------------*/
Module basCommForm

    '-------------------------------------------------------------------------------
    '   リストボックスに1行追加
    '   Args    :   strMsg          (R  )   追加する文字列 (そのまま1行で追加)
    '           :   lst             (R  )   リストボックス
    '           :   bolReserve1,2   (R  )   予約 (呼び出し元はすべて False)
    '           :   bolShowLast     (R  )   True    : 追加した行が見えるように送る
    '           :   bolReserve3〜5  (R  )   予約 (呼び出し元はすべて False)
    '           :   bolRefresh      (R  )   True    : すぐに再描画する
    '-------------------------------------------------------------------------------
    Public Sub pAddListBoxItem(ByVal strMsg As String,
                               ByVal lst As ListBox,
                               ByVal bolReserve1 As Boolean,
                               ByVal bolReserve2 As Boolean,
                               ByVal bolShowLast As Boolean,
                               ByVal bolReserve3 As Boolean,
                               ByVal bolReserve4 As Boolean,
                               ByVal bolReserve5 As Boolean,
                               ByVal bolRefresh As Boolean)
        Call lst.Items.Add(strMsg)
        If bolShowLast = True Then
            lst.TopIndex = lst.Items.Count - 1
        End If
        If bolRefresh = True Then
            Call lst.Refresh()
        End If
    End Sub

    '-------------------------------------------------------------------------------
    '   メッセージラベルの表示
    '   Args    :   bolVisible      (R  )   True    : 表示  False : 非表示
    '           :   strMsg          (R  )   表示する文字列
    '           :   intDoEvents     (R  )   表示後に DoEvents する回数 (フォームが見えているとき)
    '-------------------------------------------------------------------------------
    Public Sub pShowMessageLabel(ByVal frm As Form,
                                 ByVal lbl As Label,
                                 ByVal bolVisible As Boolean,
                                 ByVal strMsg As String,
                                 ByVal intDoEvents As Integer)
        Dim intCnt As Integer = 0

        lbl.Text = strMsg
        lbl.Visible = bolVisible
        Call frm.Refresh()
        '非表示のフォーム (自動実行) は DoEvents しない
        If frm.Visible = False Then
            Exit Sub
        End If
        For intCnt = 1 To intDoEvents
            Application.DoEvents()
        Next
    End Sub

    '-------------------------------------------------------------------------------
    '   フォームのコマンドボタンの使用可否
    '   Args    :   bolEnabled      (R  )   True    : 使用可  False : 使用不可
    '           :   bolReserve      (R  )   予約 (呼び出し元はすべて False)
    '           :   bolRefresh      (R  )   True    : すぐに再描画する
    '-------------------------------------------------------------------------------
    Public Sub pEnabledCommandBoutton(ByVal frm As Form,
                                      ByVal bolEnabled As Boolean,
                                      ByVal bolReserve As Boolean,
                                      ByVal bolRefresh As Boolean)
        Dim objCtrl As Control = Nothing

        For Each objCtrl In frm.Controls
            If TypeOf objCtrl Is Button Then
                objCtrl.Enabled = bolEnabled
            End If
        Next
        If bolRefresh = True Then
            Call frm.Refresh()
        End If
    End Sub

End Module
