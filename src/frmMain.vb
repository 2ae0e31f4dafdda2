' Watches one folder for a named file or a wildcard pattern. When a match is there, it copies
' every top-level file from a source folder into a destination folder, skips any name that already
' exists at the destination, and logs each step to lstLog. The three folders, the file name and
' the mail checkbox are read from an ini file in the hidden Setting folder at Load and written
' back at Close. The SMTP settings come from a Shift-JIS text file that Shown creates there the
' first time. A run starts from the Start button, or runs unattended when the only command-line
' argument is /S:AUTO; then Shown validates, copies, writes a log file, optionally mails a summary
' and exits. mbolEvents blocks overlapping runs, mbolAutoRun suppresses dialogs and the save at
' close, and helper results pass through the shared pRetVal.
Imports System.IO

Public Class frmMain
    ''' <summary>
    ''' Set on the first Shown event so the startup work in frmMain_Shown runs only once for the
    ''' life of the form.
    ''' </summary>
    Private mbolShown As Boolean = False
    ''' <summary>
    ''' True while a run is in progress; cmdStart_Click returns at once when it is set, so a click
    ''' processed during Application.DoEvents cannot start a second run.
    ''' </summary>
    Private mbolEvents As Boolean = False
    ''' <summary>
    ''' True only when the program was started with /S:AUTO; ChkForm and StartFileExistCopy then
    ''' skip their message boxes, FormClosing skips the save, and StartFileExistCopy mails its
    ''' result only in this mode.
    ''' </summary>
    Private mbolAutoRun As Boolean = False

    ''' <summary>
    ''' LogPutFile appends a 14-digit yyyyMMddHHmmss stamp and ".txt" to this prefix, so each log
    ''' file is named by the second it was written.
    ''' </summary>
    Private Const mFILE_LOG_HEADER As String = "loCheckFile"

    '----------------------------------------------------------------------------------------------------*/
    'メール設定 Folder
    '----------------------------------------------------------------------------------------------------*/
    Private Const mFILE_MAIL_SETTING As String = "mailSetting.txt"

    ''' <summary>
    ''' Besides labelling messages, this prefix drives colouring: lstLog_DrawItem paints any
    ''' unselected line containing this text red on light gray, so a message must include it to
    ''' stand out.
    ''' </summary>
    Private Const mMSG_ERROR As String = "ERROR : "                   'エラー文字
    Private Const mYMDHMS_VB As String = "yyyy/MM/dd HH:mm:ss"
    ''' <summary>
    ''' Filled by GetMialSetting from mailSetting.txt and consumed only inside SendMail.
    ''' </summary>
    Private Structure minfMailSetting             'メール設定用の構造体
        Public strHost As String                        'ホストPC
        Public strUserId As String                      'ユーザーID
        Public strPassWord As String                    'パスワード
        Public bolSSL As Boolean                        'SSL
        Public intPort As Integer                       'ポート番号
        Public strMailFrom As String                    'メールFrom
        Public strMailTo As String                      'メールTo
        Public intSendMode As Integer                   '0:常に送信 1:処理成功,エラー時のみ.
    End Structure
    'メール設定-----------------------------------------------------------------------------------------------
    Private Const mMSG_MAIL_HOST As String = "MAIL_HOST:"             'ホストPC．英数字のみ
    Private Const mMSG_USER_ID As String = "MAIL_USER_ID:"            'ユーザーID．英数字と記号
    Private Const mMSG_PASSWORD As String = "MAIL_PASSWORD:"          'パスワード．英数字の大文字小文字と記号
    Private Const mMSG_SSL As String = "MAIL_SSL:"                    'SSL   ON = 1 or True or TRUE 
    Private Const mMSG_PORT As String = "MAIL_PORT:"                  'ポート番号
    Private Const mMSG_MAIL_FROM As String = "MAIL_FROM:"             'メールFrom
    Private Const mMSG_MAIL_TO As String = "MAIL_TO:"                 'メールTo
    Private Const mMSG_SEND_MODE As String = "SEND_MODE:"             '送信モード
    '0:常に送信 1:処理成功,エラー時のみ.
    Private Const mINT_MODE_ALL As Integer = 0
    Private Const mINT_MODE_EVENT As Integer = 1
    Private Const mINT_MODE_NOT_FIND As Integer = 9
    '-------------------------------------------------------------------------------
    '   フォームの終了前
    '-------------------------------------------------------------------------------
    Private Sub frmMain_FormClosing(ByVal sender As Object, 
                                    ByVal e As System.Windows.Forms.FormClosingEventArgs) _
               Handles Me.FormClosing
        ' Unattended runs never write the ini, so a scheduled run cannot overwrite the settings
        ' saved by an interactive session.
        If Me.mbolAutoRun Then
            Exit Sub
        End If
        Call Me.GetSaveFormControlSetting(basComm.eGetSave.eSave)
    End Sub
    '-------------------------------------------------------------------------------
    '   フォームのロード時
    '-------------------------------------------------------------------------------
    Private Sub frmMain_Load(ByVal sender As Object, 
                             ByVal e As System.EventArgs) _
            Handles Me.Load
        Me.Text &= " ver : " & basComm.pGetAppVersion(True)

        '起動条件セット
        Call Me.GetSaveFormControlSetting(basComm.eGetSave.eGet)

        Me.lstLog.Items.Clear()

        Me.lblMessage.Visible = False
        ' OwnerDrawVariable hands every item to lstLog_DrawItem, which is what makes error lines
        ' red.
        Me.lstLog.DrawMode = DrawMode.OwnerDrawVariable

        ' AllowDrop is needed for the DragEnter and DragDrop handlers below to receive folder
        ' drops.
        Me.txtFolderCheck.AllowDrop = True
        Me.txtFolderFrom.AllowDrop = True
        Me.txtFolderTo.AllowDrop = True

    End Sub

    '-------------------------------------------------------------------------------
    '   フォームのロード時後
    '-------------------------------------------------------------------------------
    Private Sub frmMain_Shown(ByVal sender As Object, 
                              ByVal e As System.EventArgs) _
            Handles Me.Shown
        Dim aryCmd() As String = Nothing
        ' A repeated Shown jumps to EndRoutine, which only hides the label and re-enables the
        ' buttons.
        If Me.mbolShown = False Then
            Me.mbolShown = True
        Else
            GoTo EndRoutine
        End If

        Call basCommForm.pShowMessageLabel(Me, Me.lblMessage, True, "準備中です...", 3)
        Call basCommForm.pEnabledCommandBoutton(Me, False, False, True)

        ' Creating the mail template here guarantees the file exists before cmdMailSetting opens
        ' it or an unattended run reads it.
        Call Me.CreateFileMailSetting()
        ' Old log files are pruned once per start, before any new log is written.
        Call Me.LogDelete()

        Me.mbolAutoRun = False
        'パラメータ配列の取得
        aryCmd = Environment.GetCommandLineArgs()
        ' GetCommandLineArgs puts the exe path at index 0, so Length 2 means exactly one argument;
        ' ToUpper makes "/s:auto" match as well, and any other count or text leaves the form
        ' interactive.
        If aryCmd.Length = 2 Then
            Select Case aryCmd(1).ToUpper
                Case "/S:AUTO"
                    Me.mbolAutoRun = True
                Case Else
                    Me.mbolAutoRun = False
            End Select
        End If

        ' The empty branch is the interactive case: nothing runs until the user clicks Start.
        If Me.mbolAutoRun = False Then

        Else
            ' The form is minimised and hidden before the work starts so an unattended run shows
            ' no window; the DoEvents calls let the hide and the label update take effect.
            Me.WindowState = FormWindowState.Minimized
            Me.Visible = False
            Application.DoEvents()
            ' Raising mbolEvents here blocks cmdStart_Click while the DoEvents calls below pump
            ' messages.
            Me.mbolEvents = True
            Me.mbolAutoRun = True

            Application.DoEvents()
            Call basCommForm.pEnabledCommandBoutton(Me, False, False, True)
            Call basCommForm.pShowMessageLabel(Me, Me.lblMessage, True, "実行中です...", 3)
            Application.DoEvents()

            pRetVal = Me.ChkForm()
            ' On a validation failure the log is written and a mail is sent with mode 0, which
            ' SEND_MODE cannot suppress and which ignores chkMail; on success StartFileExistCopy
            ' writes the log and decides on mail itself.
            If pRetVal = basComm.eRetCode.failed Then
                Call Me.LogPutFile()
                Call Me.SendMail("[Exist File]エラーがありました." & Now.ToString("yyyy/MM/dd (ddd)"),
                                 "ChkForm Error",
                                 mINT_MODE_ALL)
            Else
                Call Me.StartFileExistCopy()
            End If
            Me.mbolEvents = False
            ' Ends the process; any FormClosing raised on the way returns early because
            ' mbolAutoRun is still True, so the ini is left untouched.
            Application.Exit()
        End If
' Reached after the once-only guard and after an interactive start; restores the buttons that were
' disabled above.
EndRoutine:
        Call basCommForm.pShowMessageLabel(Me, Me.lblMessage, False, "準備中です...", 3)
        Call basCommForm.pEnabledCommandBoutton(Me, True, False, True)
    End Sub
    '-------------------------------------------------------------------------------
    '   開始クリック
    '-------------------------------------------------------------------------------
    Private Sub cmdStart_Click(ByVal sender As System.Object,
                               ByVal e As System.EventArgs) Handles cmdStart.Click
        Dim strTitle As String = ""
        Dim imgMode As MsgBoxResult = MsgBoxResult.No
        ' Reentrancy guard shared with the unattended path in frmMain_Shown.
        If Me.mbolEvents = True Then
            Exit Sub
        End If
        Me.mbolEvents = True

        strTitle = "処理を開始します."
        Call basCommForm.pShowMessageLabel(Me, Me.lblMessage, True, "処理中です...", 3)
        Call basCommForm.pEnabledCommandBoutton(Me, False, False, True)
        Me.lstLog.Items.Clear()

        ' ChkForm has already logged the reason and shown its own dialog, so a failure only needs
        ' to skip to the cleanup.
        pRetVal = Me.ChkForm()
        If pRetVal = basComm.eRetCode.failed Then
            GoTo EndRoutine
        End If
        If Me.mbolAutoRun = True Then
            imgMode = MsgBoxResult.Yes
        Else
            ' MessageBox.Show returns a DialogResult, which is compared with MsgBoxResult below;
            ' both enums give Yes the value 6 and No the value 7.
            imgMode = MessageBox.Show(Me,
                                      strTitle,
                                      "確認",
                                      MessageBoxButtons.YesNo,
                                      MessageBoxIcon.Question)
        End If
        If imgMode = MsgBoxResult.No Then
            ' The mMSG_ERROR prefix makes the cancel line show in red.
            strTitle = mMSG_ERROR & "処理はキャンセルされました."
            Call basCommForm.pAddListBoxItem(strTitle, Me.lstLog, False, False, True, False, False, False, True)
            GoTo EndRoutine
        End If

        'メイン処理
        Call StartFileExistCopy()
EndRoutine:
        Call basCommForm.pShowMessageLabel(Me, Me.lblMessage, False, "準備中です...", 3)
        Call basCommForm.pEnabledCommandBoutton(Me, True, False, True)

        ' The flag is cleared last, after the buttons are re-enabled, so no new run can begin
        ' mid-cleanup.
        Me.mbolEvents = False
    End Sub

    '-------------------------------------------------------------------------------
    '   クローズクリック
    '-------------------------------------------------------------------------------
    Private Sub cmdClose_Click(ByVal sender As System.Object,
                               ByVal e As System.EventArgs) Handles cmdClose.Click

        ' Close raises FormClosing, which saves the current folder settings in interactive mode.
        Me.Close()
    End Sub

    '-------------------------------------------------------------------------------
    '   メール設定クリック
    '-------------------------------------------------------------------------------
    Private Sub cmdMailSetting_Click(sender As Object, e As EventArgs) Handles cmdMailSetting.Click
        Call Me.OpenMailSetting()
    End Sub

    '-------------------------------------------------------------------------------
    '   監視先フォルダ指定 ダブルクリック
    '-------------------------------------------------------------------------------
    Private Sub lblFolderCheck_DoubleClick(sender As Object, e As EventArgs) Handles lblFolderCheck.DoubleClick

        Dim strFolder As String = ""

        ' A blank box does nothing; otherwise the folder is handed to pOpenExplorer only when
        ' pChk_Folder does not report failed, and the same pattern is repeated for the copy-source
        ' and copy-destination labels.
        If Me.txtFolderCheck.Text.Trim.Length = 0 Then
            Exit Sub
        End If
        strFolder = ""
        pRetVal = basFile.pChk_Folder(Me.txtFolderCheck.Text.Trim)
        If pRetVal = basComm.eRetCode.failed Then
            GoTo EndRoutine
        End If
        Call basFile.pOpenExplorer(Me.txtFolderCheck.Text.Trim)

EndRoutine:

    End Sub
    '-------------------------------------------------------------------------------
    '   メール送信テストクリック
    '-------------------------------------------------------------------------------
    Private Sub cmdMailTest_Click(sender As Object, e As EventArgs) Handles cmdMailTest.Click
        ' Mode 0 ensures a test mail is attempted even when SEND_MODE is 1; missing settings or a
        ' send failure appear in lstLog rather than in a dialog.
        Call Me.SendMail("Mail Test." & Now.ToString("yyyy/MM/dd (ddd)"),
                         "Mail Test",
                         mINT_MODE_ALL)
    End Sub

    '-------------------------------------------------------------------------------
    '   複写元フォルダ指定 ダブルクリック
    '-------------------------------------------------------------------------------
    Private Sub lblFolderFrom_DoubleClick(sender As Object, e As EventArgs) Handles lblFolderFrom.DoubleClick
        Dim strFolder As String = ""
        If Me.txtFolderFrom.Text.Trim.Length = 0 Then
            Exit Sub
        End If

        strFolder = ""
        pRetVal = basFile.pChk_Folder(Me.txtFolderFrom.Text.Trim)
        If pRetVal = basComm.eRetCode.failed Then
            GoTo EndRoutine
        End If
        Call basFile.pOpenExplorer(Me.txtFolderFrom.Text.Trim)

EndRoutine:


    End Sub

    '-------------------------------------------------------------------------------
    '   複写先フォルダ指定 ダブルクリック
    '-------------------------------------------------------------------------------
    Private Sub lblFolderTo_DoubleClick(sender As Object, e As EventArgs) Handles lblFolderTo.DoubleClick
        Dim strFolder As String = ""

        If Me.txtFolderTo.Text.Trim.Length = 0 Then
            Exit Sub
        End If

        strFolder = ""
        pRetVal = basFile.pChk_Folder(Me.txtFolderTo.Text.Trim)
        If pRetVal = basComm.eRetCode.failed Then
            GoTo EndRoutine
        End If
        Call basFile.pOpenExplorer(Me.txtFolderTo.Text.Trim)

EndRoutine:
    End Sub
    ''' <summary>
    ''' Clears the three folder boxes and the file name after a Yes; chkMail is left as it is, and
    ''' focus moves to the file name on either answer. The blanks reach the ini only when the form
    ''' is closed.
    ''' </summary>
    Private Sub cmdClear_Click(sender As Object, e As EventArgs) Handles cmdClear.Click
        Dim strTitle As String = ""
        Dim imgMode As MsgBoxResult = MsgBoxResult.No
        strTitle = "設定をクリアします."
        imgMode = MessageBox.Show(Me,
                                  strTitle,
                                  "確認",
                                  MessageBoxButtons.YesNo,
                                  MessageBoxIcon.Question)
        If imgMode = MsgBoxResult.No Then
            GoTo EndRoutine
        End If
        Me.txtFolderCheck.Text = ""
        Me.txtFileNm.Text = ""
        Me.txtFolderFrom.Text = ""
        Me.txtFolderTo.Text = ""
EndRoutine:
        Me.txtFileNm.Focus()

    End Sub
    '-------------------------------------------------------------------------------
    '   メール送信チェックマーク
    '-------------------------------------------------------------------------------
    Private Sub chkMail_CheckedChanged(sender As Object, e As EventArgs) Handles chkMail.CheckedChanged
        ' Green marks mail as switched on; unchecking restores the form colour.
        If Me.chkMail.Checked = True Then
            Me.chkMail.BackColor = Color.LightGreen
        Else
            Me.chkMail.BackColor = Me.BackColor
        End If
    End Sub
    '-------------------------------------------------------------------------------
    '   描写
    '-------------------------------------------------------------------------------
    Private Sub lstLog_DrawItem(sender As Object, e As DrawItemEventArgs) Handles lstLog.DrawItem
        Dim objTextBrush As Brush = Nothing
        Dim strMsg As String = ""

        ' Index is -1 when the list is empty but still painted, and there is nothing to draw.
        If e.Index = -1 Then
            Exit Sub
        End If

        Try
            ' A new brush per item lets its colour change to red without affecting other items;
            ' Finally disposes it.
            objTextBrush = New SolidBrush(Me.lstLog.ForeColor)

            '背景
            e.DrawBackground()

            'テキストの描写
            strMsg = CStr(Me.lstLog.Items(e.Index))

            ' The empty Then branch keeps the default ForeColor on the normal background for
            ' ordinary lines and for any selected line; only an unselected line containing
            ' mMSG_ERROR gets red text on light gray.
            If strMsg.IndexOf(mMSG_ERROR) = -1 Or (e.State And DrawItemState.Selected) <> 0 Then

            Else
                'エラーは赤色
                CType(objTextBrush, SolidBrush).Color = Color.Red
                e.Graphics.FillRectangle(Brushes.LightGray,
                                         New RectangleF(e.Bounds.X,
                                                        e.Bounds.Y,
                                                        e.Bounds.Width,
                                                        e.Bounds.Height))
            End If
            e.Graphics.DrawString(CStr(Me.lstLog.Items(e.Index)),
                                  e.Font,
                                  objTextBrush,
                                  New RectangleF(e.Bounds.X,
                                                 e.Bounds.Y,
                                                 e.Bounds.Width,
                                                 e.Bounds.Height))

            'フォーカスの外枠表示
            e.DrawFocusRectangle()


        Catch ex As Exception
            'Catchの中身は未記入
        Finally
            ' Runs even when drawing throws, so no brush is left undisposed.
            If Not objTextBrush Is Nothing Then
                objTextBrush.Dispose()
            End If
        End Try

    End Sub

    '-------------------------------------------------------------------------------
    '   ドロップ ドロップ「し」変え面に「されたとき
    '-------------------------------------------------------------------------------
    Private Sub txtFolderCheck_DragDrop(
            ByVal sender As Object,
            ByVal e As System.Windows.Forms.DragEventArgs) _
            Handles txtFolderCheck.DragDrop
        'PreProcess
        Dim att As FileAttributes = FileAttributes.Normal
        ' FileDrop data is a String array of the dropped paths; DragEnter only accepts drags
        ' carrying FileDrop, so this cast has data to work with.
        Dim aryPath() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())
        Dim strMsg As String = ""
        Dim lngMode As Long = 0
        Call Application.DoEvents()
        ' The default message covers a single dropped file; it is replaced only when several items
        ' are dropped.
        strMsg = "ファイルは追加できません."

        ' Several items at once are refused, whether they are files or folders.
        If aryPath.Length > 1 Then
            strMsg = "複数のフォルダは追加できません."
            Call MessageBox.Show(Me, strMsg,
                                 "確認",
                                 MessageBoxButtons.OK,
                                 MessageBoxIcon.Exclamation)
            GoTo EndRoutine
        End If
        ' Only a single path whose attributes include Directory is accepted; for example, dropping
        ' one .txt file leaves lngMode at 0 and shows the "files cannot be added" warning.
        att = File.GetAttributes(aryPath(0))
        If (att And FileAttributes.Directory) = FileAttributes.Directory Then
            Me.txtFolderCheck.Text = aryPath(0)
            lngMode = 1
        End If
        If lngMode = 0 Then
            Call MessageBox.Show(Me, strMsg,
                                 "確認",
                                 MessageBoxButtons.OK,
                                 MessageBoxIcon.Exclamation)
        End If

EndRoutine:
        Call Application.DoEvents()
    End Sub

    '-------------------------------------------------------------------------------
    '   エンター
    '-------------------------------------------------------------------------------
    Private Sub txtFolderCheck_DragEnter(
            ByVal sender As Object,
            ByVal e As System.Windows.Forms.DragEventArgs) _
            Handles txtFolderCheck.DragEnter
        ' Leaving Effect at its default refuses anything that is not a file or folder drop, so
        ' DragDrop never sees other data.
        If Not e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Exit Sub
        End If
        e.Effect = DragDropEffects.Copy
    End Sub
    '-------------------------------------------------------------------------------
    '   ドロップ ドロップ「し」変え面に「されたとき
    '-------------------------------------------------------------------------------
    Private Sub txtFolderFrom_DragDrop(
            ByVal sender As Object,
            ByVal e As System.Windows.Forms.DragEventArgs) _
            Handles txtFolderFrom.DragDrop
        'PreProcess
        Dim att As FileAttributes = FileAttributes.Normal
        ' Same single-folder rule as the watch-folder drop, filling the copy-source box.
        Dim aryPath() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())
        Dim strMsg As String = ""
        Dim lngMode As Long = 0
        Call Application.DoEvents()
        strMsg = "ファイルは追加できません."

        If aryPath.Length > 1 Then
            strMsg = "複数のフォルダは追加できません."
            Call MessageBox.Show(Me, strMsg,
                                 "確認",
                                 MessageBoxButtons.OK,
                                 MessageBoxIcon.Exclamation)
            GoTo EndRoutine
        End If
        att = File.GetAttributes(aryPath(0))
        If (att And FileAttributes.Directory) = FileAttributes.Directory Then
            Me.txtFolderFrom.Text = aryPath(0)
            lngMode = 1
        End If
        If lngMode = 0 Then
            Call MessageBox.Show(Me, strMsg,
                                 "確認",
                                 MessageBoxButtons.OK,
                                 MessageBoxIcon.Exclamation)
        End If

EndRoutine:
        Call Application.DoEvents()
    End Sub

    '-------------------------------------------------------------------------------
    '   エンター
    '-------------------------------------------------------------------------------
    Private Sub txtFolderFrom_DragEnter(
            ByVal sender As Object,
            ByVal e As System.Windows.Forms.DragEventArgs) _
            Handles txtFolderFrom.DragEnter
        ' Accepts only file or folder drags, as for the watch folder.
        If Not e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Exit Sub
        End If
        e.Effect = DragDropEffects.Copy
    End Sub
    '-------------------------------------------------------------------------------
    '   ドロップ ドロップ「し」変え面に「されたとき
    '-------------------------------------------------------------------------------
    Private Sub txtFolderTo_DragDrop(
            ByVal sender As Object,
            ByVal e As System.Windows.Forms.DragEventArgs) _
            Handles txtFolderTo.DragDrop
        'PreProcess
        Dim att As FileAttributes = FileAttributes.Normal
        ' Same single-folder rule as the watch-folder drop, filling the copy-destination box.
        Dim aryPath() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())
        Dim strMsg As String = ""
        Dim lngMode As Long = 0
        Call Application.DoEvents()
        strMsg = "ファイルは追加できません."

        If aryPath.Length > 1 Then
            strMsg = "複数のフォルダは追加できません."
            Call MessageBox.Show(Me, strMsg,
                                 "確認",
                                 MessageBoxButtons.OK,
                                 MessageBoxIcon.Exclamation)
            GoTo EndRoutine
        End If
        att = File.GetAttributes(aryPath(0))
        If (att And FileAttributes.Directory) = FileAttributes.Directory Then
            Me.txtFolderTo.Text = aryPath(0)
            lngMode = 1
        End If
        If lngMode = 0 Then
            Call MessageBox.Show(Me, strMsg,
                                 "確認",
                                 MessageBoxButtons.OK,
                                 MessageBoxIcon.Exclamation)
        End If

EndRoutine:
        Call Application.DoEvents()
    End Sub

    '-------------------------------------------------------------------------------
    '   エンター
    '-------------------------------------------------------------------------------
    Private Sub txtFolderTo_DragEnter(
            ByVal sender As Object,
            ByVal e As System.Windows.Forms.DragEventArgs) _
            Handles txtFolderTo.DragEnter
        ' Accepts only file or folder drags, as for the watch folder.
        If Not e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Exit Sub
        End If
        e.Effect = DragDropEffects.Copy
    End Sub
    ''' <summary>
    ''' Validates the form in a fixed order and stops at the first problem, moving focus to the box
    ''' concerned; it returns ok or failed and logs either "Check Ok" or the error. Folder equality
    ''' trims and upper-cases both sides, so " c:\data" and "C:\DATA" count as the same folder,
    ''' while "C:\DATA\" and "C:\DATA" do not.
    ''' </summary>
    Private Function ChkForm() As basComm.eRetCode
        ChkForm = basComm.eRetCode.ok

        Dim strErr As String = ""
        Dim strMsg As String = ""

        strMsg = "ChkForm.Start Check..."
        Call basCommForm.pAddListBoxItem(strMsg, Me.lstLog, False, False, True, False, False, False, True)

        Try
            '未入力チェック
            If Me.txtFolderCheck.Text.Length = 0 Then
                strErr = "監視フォルダが未設定です."
                Me.txtFolderCheck.Focus()
                ' Leaving the Try with GoTo is allowed in VB; SetErrMsg reports whichever message
                ' was set.
                GoTo SetErrMsg
            End If
            If Me.txtFileNm.Text.Length = 0 Then
                strErr = "監視ファイルが未設定です."
                Me.txtFileNm.Focus()
                GoTo SetErrMsg
            End If
            If Me.txtFolderFrom.Text.Length = 0 Then
                strErr = "複写元フォルダが未設定です."
                Me.txtFolderFrom.Focus()
                GoTo SetErrMsg
            End If
            If Me.txtFolderTo.Text.Length = 0 Then
                strErr = "複写先フォルダが未設定です."
                Me.txtFolderTo.Focus()
                GoTo SetErrMsg
            End If
            If Me.txtFolderCheck.Text.Trim.ToUpper =
                               Me.txtFolderFrom.Text.Trim.ToUpper Then
                strErr = "監視先と複写元が同じです."
                Me.txtFolderFrom.Focus()
                GoTo SetErrMsg
            End If
            If Me.txtFolderCheck.Text.Trim.ToUpper =
                               Me.txtFolderTo.Text.Trim.ToUpper Then
                strErr = "監視先と複写先が同じです."
                Me.txtFolderTo.Focus()
                GoTo SetErrMsg
            End If
            If Me.txtFolderFrom.Text.Trim.ToUpper =
                               Me.txtFolderTo.Text.Trim.ToUpper Then
                strErr = "複写先と複写元が同じです."
                Me.txtFolderFrom.Focus()
                GoTo SetErrMsg
            End If
        Catch ex As Exception
            ' An exception during validation falls through to SetErrMsg with its message, so it is
            ' reported as a failed check.
            strErr = "ChkForm.でエラーがありました."
            strErr &= vbCrLf & " " & ex.Message
            strErr &= vbCrLf & "のエラーがありました."

        End Try
SetErrMsg:
        If strErr.Length = 0 Then
            strMsg = "..⇒ Check Ok."
            Call basCommForm.pAddListBoxItem(strMsg, Me.lstLog, False, False, True, False, False, False, True)
        Else
            ' Line breaks become dots so the whole error fits on one list line.
            strMsg = mMSG_ERROR & "..⇒ " & strErr.Replace(vbCrLf, ".")
            Call basCommForm.pAddListBoxItem(strMsg, Me.lstLog, False, False, True, False, False, False, True)
            ChkForm = basComm.eRetCode.failed
            If Me.mbolAutoRun = True Then

            Else
                ' The Yes/No answer is not read; ChkForm returns failed either way.
                MessageBox.Show(Me, strErr, "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            End If
        End If
    End Function

    '-------------------------------------------------------------------------------
    '   Setting Path
    '-------------------------------------------------------------------------------
    Private Function GetPathSetting() As String
        ' Resolves to a Setting folder beside the application and creates and hides it on every
        ' call, so each caller can assume the folder exists.
        GetPathSetting = basFile.pAdd_PathFileNet(basFile.pGetAppPath(), "Setting")
        Call basFile.pCreateFolder(GetPathSetting)
        Call basFile.pFolderHidden(GetPathSetting, True)
    End Function


    '-------------------------------------------------------------------------------
    '   Log Path
    '-------------------------------------------------------------------------------
    Private Function GetPathLog() As String
        ' Same pattern as GetPathSetting for the Log folder used by LogPutFile and LogDelete.
        GetPathLog = basFile.pAdd_PathFileNet(basFile.pGetAppPath(), "Log")
        Call basFile.pCreateFolder(GetPathLog)
        Call basFile.pFolderHidden(GetPathLog, True)
    End Function


    '-------------------------------------------------------------------------------
    '   フォームセーブ
    '   Args    :   bolGet      (R  )   True    : Get
    '           :                       しない  : Save
    '-------------------------------------------------------------------------------
    Private Sub GetSaveFormControlSetting(ByVal bolGet As basComm.eGetSave)
        Dim strRegFile As String = GetPathSetting()
        Dim strRegString As String = ""
        Dim strReadValue As String = ""
        Dim intPos As Integer = 0
        Dim dblValue As Double = 0
        Dim strKey As String
        Dim strVal As String = ""
        Dim bolVal As Boolean = False

        'レジストリファイル名
        strRegString = basFile.pAdd_PathFile(strRegFile, Me.Name & "_Control.ini")

        If bolGet = basComm.eGetSave.eGet Then
            'Controlにkeyをセットする
            Me.txtFolderCheck.Text = ""
            Me.txtFileNm.Text = ""
            Me.txtFolderFrom.Text = ""
            Me.txtFolderTo.Text = ""
            Me.chkMail.Checked = False

            'INIファイルがあることが前提

            If System.IO.File.Exists(strRegString) = False Then
                GoTo SkipRegRoutine
            End If

            '設定ファイルの読み込み
            Dim objReader As New System.IO.StreamReader(strRegString)
            ' At end of file ReadLine returns Nothing, and VB treats Nothing = "" as True, so
            ' Continue Do jumps to the Loop While test, which then ends the loop; blank lines are
            ' skipped the same way.
            Do
                strReadValue = objReader.ReadLine()
                If strReadValue = "" Then
                    Continue Do
                End If
                ' InStr is 1-based and the key keeps its colon: "FOLDER_CHECK:C:\work" gives
                ' intPos 13, key "FOLDER_CHECK:" and value "C:\work"; the drive colon stays in the
                ' value because only the first colon splits.
                intPos = InStr(strReadValue, ":")
                If intPos > 0 Then
                    strKey = Mid(strReadValue, 1, intPos)
                    strVal = Mid(strReadValue, intPos + 1)
                    dblValue = basComm.pIn2Number(strVal)
                    bolVal = False
                    ' Boolean.ToString writes "True", and the UCase comparison reads it back; any
                    ' other text leaves the checkbox off.
                    If UCase(strVal) = "TRUE" Then
                        bolVal = True
                    End If
                    ' Header lines either contain no colon or produce a key that matches no case,
                    ' so they are ignored.
                    Select Case strKey
                        Case "FOLDER_CHECK:"
                            Me.txtFolderCheck.Text = strVal
                        Case "FILE_NAME:"
                            Me.txtFileNm.Text = strVal
                        Case "FOLDER_FROM:"
                            Me.txtFolderFrom.Text = strVal
                        Case "FOLDER_TO:"
                            Me.txtFolderTo.Text = strVal
                        Case "SEND_MAIL:"
                            Me.chkMail.Checked = bolVal
                        Case Else

                    End Select
                End If

            Loop While Not strReadValue Is Nothing
            objReader.Close()

        Else
            'Controlのkeyを保存
            If System.IO.File.Exists(strRegString) = True Then
                Try
                    System.IO.File.Delete(strRegString)
                Catch ex As Exception
                End Try
                If System.IO.File.Exists(strRegString) = True Then
                    'Can't Delete
                    GoTo ExitSub
                End If
            End If

            'レジストリファイルを作成
            Dim objWriter As New System.IO.StreamWriter(strRegString)
            Try
                objWriter.WriteLine("------------------------------------------------------")
                objWriter.WriteLine("# File Make Date:" & Format(Now(), mYMDHMS_VB))
                objWriter.WriteLine("------------------------------------------------------")
                objWriter.WriteLine("FOLDER_CHECK:" & Me.txtFolderCheck.Text)
                objWriter.WriteLine("FILE_NAME:" & Me.txtFileNm.Text)
                objWriter.WriteLine("FOLDER_FROM:" & Me.txtFolderFrom.Text)
                objWriter.WriteLine("FOLDER_TO:" & Me.txtFolderTo.Text)
                objWriter.WriteLine("SEND_MAIL:" & Me.chkMail.Checked.ToString)

                objWriter.Close()
            Catch ex As Exception
            End Try
        End If
SkipRegRoutine:

ExitSub:

    End Sub
    '-------------------------------------------------------------------------------
    '   メール設定ファイルがなければ作成
    '-------------------------------------------------------------------------------
    Private Sub CreateFileMailSetting()
        ' Writes the mail template only when pChk_File does not report ok, so an existing, edited
        ' mailSetting.txt is never overwritten.
        Dim strFolder As String = Me.GetPathSetting
        Dim strFile As String = mFILE_MAIL_SETTING
        Dim strPathFileNm As String = basFile.pAdd_PathFileNet(strFolder, strFile)
        Dim strErr As String = ""

        pRetVal = basFile.pChk_File(strPathFileNm)
        If pRetVal = basComm.eRetCode.ok Then
            Exit Sub
        End If


        ' Shift-JIS is used because the template holds Japanese comment lines, and GetMialSetting
        ' reads the file with the same encoding.
        Dim objWriter As New System.IO.StreamWriter(strPathFileNm,
                                                    False,
                                                    System.Text.Encoding.GetEncoding("Shift-JIS"))
        Try
            ' Lines beginning with # either have no colon or produce keys that GetMialSetting does
            ' not match, so they serve only as instructions.
            objWriter.WriteLine("#---+----|----+----|----+----|----+----|----+----|")
            objWriter.WriteLine("# Application : " & basFile.pGetAppExeName())
            objWriter.WriteLine("# Version     : " & basComm.pGetAppVersion(True))
            objWriter.WriteLine("# Date        : " & Now.ToString(mYMDHMS_VB))
            objWriter.WriteLine("#---+----|----+----|----+----|----+----|----+----|")
            objWriter.WriteLine("")
            objWriter.WriteLine("# : のあとを記入してください.")

            objWriter.WriteLine("# SMTPメールサーバー ")
            ' Keys are written with empty values; until the user fills them, SendMail reports each
            ' one as not set and sends nothing.
            objWriter.WriteLine(mMSG_MAIL_HOST) 'ホストPC．英数字のみ
            objWriter.WriteLine(mMSG_USER_ID)   'ユーザーID．英数字と記号
            objWriter.WriteLine(mMSG_PASSWORD)  'パスワード．英数字の大文字小文字と記号
            objWriter.WriteLine("# SSL ON = 1 or True or TRUE ")
            objWriter.WriteLine(mMSG_SSL)       'SSL   ON = 1 or True or TRUE 
            ' The value after the colon is " 587" with a leading space; the reader passes it to
            ' pIn2Number unchanged.
            objWriter.WriteLine("MAIL_PORT: 587")
            objWriter.WriteLine("")
            objWriter.WriteLine(mMSG_MAIL_FROM)
            objWriter.WriteLine("")
            objWriter.WriteLine("# 複数メールは ,(カンマ)区切りで")
            objWriter.WriteLine(mMSG_MAIL_TO)
            objWriter.WriteLine("")
            objWriter.WriteLine("# 送信モード ")
            objWriter.WriteLine("# " & mINT_MODE_ALL.ToString & ":自動実行時.すべて送信")
            objWriter.WriteLine("# " & mINT_MODE_EVENT.ToString & ":成功 or エラー時のみ(対象ファイルが存在しないときは送信しない)")
            ' New files start in mode 0, where every result mail is sent.
            objWriter.WriteLine(mMSG_SEND_MODE & mINT_MODE_ALL.ToString)
            objWriter.WriteLine("")

            objWriter.Close()

        Catch ex As MissingMethodException
            ' Write errors are caught and not shown; the run continues without the template.
            strErr = ex.Message

        Catch ex As Exception
            strErr = ex.Message
        End Try

    End Sub
    '-------------------------------------------------------------------------------
    '   メール設定取得
    '-------------------------------------------------------------------------------
    Private Sub GetMialSetting(ByRef rinf As minfMailSetting)

        Dim strFolder As String = Me.GetPathSetting
        Dim strFile As String = mFILE_MAIL_SETTING
        Dim strPathFileNm As String = basFile.pAdd_PathFileNet(strFolder, strFile)
        Dim strReadValue As String = ""
        Dim intPos As Integer = 0
        Dim dblVal As Double = 0
        Dim strValName As String
        Dim strValue As String = ""
        Dim bolVal As Boolean = False

        '初期化
        rinf.strHost = ""
        rinf.strUserId = ""
        rinf.strPassWord = ""
        rinf.bolSSL = False
        rinf.intPort = 587
        rinf.strMailFrom = ""
        rinf.strMailTo = ""

        If System.IO.File.Exists(strPathFileNm) = False Then
            Exit Sub
        End If
        '設定ファイルの読み込み
        Dim objReader As New System.IO.StreamReader(strPathFileNm,
                                                   System.Text.Encoding.GetEncoding("Shift-JIS"))
        ' Same end-of-file handling as the ini reader: the Nothing returned at end compares equal
        ' to "" and the Loop While test then exits.
        Do
            strReadValue = objReader.ReadLine()
            If strReadValue = "" Then
                Continue Do
            End If
            intPos = InStr(strReadValue, ":")
            If intPos > 0 Then
                ' Only the first colon splits, so a password such as "a:b" is kept whole in the
                ' value.
                strValName = Mid(strReadValue, 1, intPos)
                strValue = Mid(strReadValue, intPos + 1)
                dblVal = basComm.pIn2Number(strValue)
                bolVal = False
                If UCase(strValue) = "TRUE" Then
                    bolVal = True
                Else
                End If

                Select Case strValName
                    Case mMSG_MAIL_HOST
                        rinf.strHost = strValue
                    Case mMSG_USER_ID
                        rinf.strUserId = strValue
                    Case mMSG_PASSWORD
                        rinf.strPassWord = strValue
                    Case mMSG_SSL
                        ' SSL is on when the value converts to 1 or reads TRUE in any case;
                        ' "MAIL_SSL:yes" leaves it off.
                        bolVal = False
                        If dblVal = 1 Then
                            bolVal = True
                        ElseIf strValue.ToUpper = "TRUE" Then
                            bolVal = True
                        End If
                        rinf.bolSSL = bolVal
                    Case mMSG_PORT
                        ' The port comes from the numeric conversion; a MAIL_PORT line overrides
                        ' the 587 default even when its value converts to 0.
                        rinf.intPort = CInt(dblVal)
                    Case mMSG_MAIL_FROM
                        rinf.strMailFrom = strValue
                    Case mMSG_MAIL_TO
                        rinf.strMailTo = strValue
                    Case mMSG_SEND_MODE
                        ' Only 1 is kept; any other value, such as "SEND_MODE:2", becomes 0, which
                        ' always sends.
                        If dblVal <> mINT_MODE_EVENT Then
                            dblVal = mINT_MODE_ALL
                        End If
                        rinf.intSendMode = CInt(dblVal)
                    Case Else

                End Select
            End If

        Loop While Not strReadValue Is Nothing
        objReader.Close()

    End Sub
    '-------------------------------------------------------------------------------
    '   メール設定ファイルを開く
    '-------------------------------------------------------------------------------
    Private Sub OpenMailSetting()
        Dim strFolder As String = Me.GetPathSetting
        Dim strFile As String = mFILE_MAIL_SETTING
        Dim strPathFileNm As String = basFile.pAdd_PathFileNet(strFolder, strFile)

        ' pOpenTextFile is given the mail file so the user can edit it; Shown has already created
        ' it.
        Call basComm.pOpenTextFile(strPathFileNm)
    End Sub

    'ログをファイルに書きだし
    Private Sub LogPutFile()
        ' Writes the current list contents to a new Shift-JIS file in the Log folder and then
        ' empties the list; the name has one-second resolution, and the file is opened with
        ' overwrite.
        Dim strFolder As String = GetPathLog()
        Dim strFile As String

        strFile = mFILE_LOG_HEADER &
                      Now.ToString("yyyyMMddHHmmss") & ".txt"
        Dim strPathFileNm As String = basFile.pAdd_PathFileNet(strFolder, strFile)

        Dim lngCount As Integer = 0
        Dim strErr As String = ""
        Dim objWriter As New System.IO.StreamWriter(strPathFileNm, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
        Try
            objWriter.WriteLine("#---+----|----+----|----+----|----+----|----+----|")
            objWriter.WriteLine("# Application : " & basFile.pGetAppExeName())
            objWriter.WriteLine("# Version     : " & basComm.pGetAppVersion(True))
            objWriter.WriteLine("# Date        : " & Now.ToString(mYMDHMS_VB))
            objWriter.WriteLine("#---+----|----+----|----+----|----+----|----+----|")
            objWriter.WriteLine("")

            ' Each list item is written on its own line, in display order.
            For lngCount = 0 To Me.lstLog.Items.Count - 1
                objWriter.WriteLine(Me.lstLog.Items(lngCount))
            Next
            objWriter.WriteLine("")
            objWriter.Close()
        Catch ex As MissingMethodException
            strErr = ex.Message

        Catch ex As Exception
            strErr = ex.Message
        End Try

        ' The list is cleared whether or not the write succeeded, so lines added afterwards, such
        ' as mail errors, start a fresh list.
        Me.lstLog.Items.Clear()

    End Sub

    '-------------------------------------------------------------------------------
    '   一ヶ月より古いログは削除
    '-------------------------------------------------------------------------------
    Private Sub LogDelete()
        Dim strFolder As String = GetPathLog()
        Dim aryFileName() As String = Nothing
        Dim lngCnt As Integer = 0
        ' The cutoff is today minus 31 days as an eight-digit yyyyMMdd number, so later days
        ' compare larger; a file created on the cutoff day or earlier is deleted.
        Dim lngDateSet As Long = basComm.pIn2Number(DateAdd(DateInterval.Day, -31, Now).ToString("yyyyMMdd"))
        Dim lngDateFile As Long = 0
        Dim infFile As basFile.pinfFile = Nothing


        Try
            '削除対象ファイル一覧を取得
            aryFileName = System.IO.Directory.GetFiles(strFolder, "*.txt", System.IO.SearchOption.AllDirectories)
            If aryFileName.Length = 0 Then
                Exit Sub
            End If
            For lngCnt = 0 To aryFileName.Length - 1
                ' The age is based on the file's creation date, not its last write.
                infFile = basFile.pGetFileInfo(aryFileName(lngCnt), False, True)
                lngDateFile = basComm.pIn2Number(infFile.DateCreate.ToString("yyyyMMdd"))
                '30日より新しいときは、次
                If lngDateFile > lngDateSet Then
                    Continue For
                End If
                basFile.pFileDelete(aryFileName(lngCnt), "")

            Next

        Catch ex As Exception
        End Try
ExitSub:
    End Sub

    '-------------------------------------------------------------------------------
    '   メール送信
    '   Args    :   strSubject      (R  )   件名
    '           :   strBody         (R  )   本文
    '           :   intSendMode     (R  )   0:常に送信 1:処理成功,エラー時のみ.
    '   Return  :   0           送信する
    '           :   9           送信しない
    '           :   <>0:送信失敗
    '               
    '-------------------------------------------------------------------------------
    Private Function SendMail(ByVal strSubject As String,
                           ByVal strBody As String,
                           ByVal intSendMode As Integer) As Integer
        '戻り値
        SendMail = basComm.eRetCode.ok
        Const mMAIL_TIME_OUT As Integer = 120000 'タイムアウト 2分
        Dim intCnt As Integer = 0        'カウンタ
        Dim strFunction As String = "SendMail"
        Dim objSmtp As New Net.Mail.SmtpClient
        ' The machine name goes into the mail body so the recipient can see which computer ran the
        ' job.
        Dim strHost As String = System.Environment.MachineName  'ホスト名
        Dim strMsgErr As String = ""
        Dim strBodyAdd As String = ""
        Dim inf As minfMailSetting
        Dim aryErr() As String = Nothing    'エラーログ配列
        Dim strErrLine As String = ""       'エラー行


        '-------------------------------------------------------------------------------
        '   メール設定の読み込み
        '-------------------------------------------------------------------------------
        Call Me.GetMialSetting(inf)
        ' Every missing setting is collected before any is reported, so one run lists all gaps.
        If inf.strHost.Length = 0 Then
            strMsgErr &= vbCrLf & "MAIL_HOST: が未設定です."
        End If
        If inf.strUserId.Length = 0 Then
            strMsgErr &= vbCrLf & "MAIL_USER_ID: が未設定です."
        End If
        If inf.strPassWord.Length = 0 Then
            strMsgErr &= vbCrLf & "MAIL_PASSWORD: が未設定です."
        End If
        ' Nothing compares as 0 for an Integer; since the reader defaults the port to 587, this
        ' fires only when a MAIL_PORT line converts to 0.
        If inf.intPort = Nothing Then
            strMsgErr &= vbCrLf & "MAIL_PORT: が未設定です."
        End If
        If inf.strMailFrom.Length = 0 Then
            strMsgErr &= vbCrLf & "MAIL_FROM: が未設定です."
        End If
        If inf.strMailTo.Length = 0 Then
            strMsgErr &= vbCrLf & "MAIL_TO: が未設定です."
        End If
        '送信モード チェック
        If inf.intSendMode = mINT_MODE_EVENT Then
            If intSendMode = mINT_MODE_NOT_FIND Then
                'エラーではないので送信しない
                Return basComm.eRetCode.ok
            End If
        End If
        If strMsgErr.Length > 0 Then
            ' CChar(vbCrLf) keeps only the carriage return, so the pieces start with a line feed
            ' and the first piece is empty; the Trim and empty-line skip below clean that up.
            aryErr = strMsgErr.Split(CChar(vbCrLf))
            strMsgErr = mMSG_ERROR & "..Mail Setting"
            Call basCommForm.pAddListBoxItem(strMsgErr, Me.lstLog, False, False, True, False, False, False, True)
            For intCnt = 0 To aryErr.Length - 1
                strErrLine = aryErr(intCnt).Trim
                If strErrLine.Length = 0 Then
                    Continue For
                End If
                strMsgErr = "   " & strErrLine
                Call basCommForm.pAddListBoxItem(strMsgErr, Me.lstLog, False, False, True, False, False, False, True)
            Next
            Exit Function
        End If

        ' An empty subject is replaced by a notice subject stamped with the current time.
        If strSubject.Length > 0 Then

        Else
            strSubject = "※確認案内※.(" & Now.ToString(mYMDHMS_VB) & ") : "
        End If

        '本文　追加　必要に応じて
        strBodyAdd = "[ システム管理者様 ] "
        strBodyAdd &= vbCrLf
        strBodyAdd &= vbCrLf & strBody
        strBodyAdd &= vbCrLf
        strBodyAdd &= vbCrLf & "--------------------------------------------------------"
        strBodyAdd &= vbCrLf & "送信コンピュータ : " & strHost
        strBodyAdd &= vbCrLf & "登録者           : " & basComm.pGetUserName()
        strBodyAdd &= vbCrLf & "送信日時         : " & Format(Now(), mYMDHMS_VB)
        strBodyAdd &= vbCrLf
        strBodyAdd &= vbCrLf & "Application      : " & Application.ProductName
        strBodyAdd &= vbCrLf & "Version          : " & basComm.pGetAppVersion(True)
        strBodyAdd &= vbCrLf & "--------------------------------------------------------"

        'メール送信設定
        Try
            objSmtp.Host = inf.strHost
            ' Credentials and SSL come straight from the mail file; the timeout is in
            ' milliseconds.
            objSmtp.Credentials = New System.Net.NetworkCredential(inf.strUserId, inf.strPassWord)
            objSmtp.Timeout = mMAIL_TIME_OUT
            objSmtp.EnableSsl = inf.bolSSL
            'Port
            objSmtp.Port = inf.intPort
            '送信
            objSmtp.Send(inf.strMailFrom, inf.strMailTo, strSubject, strBodyAdd)

        Catch ex As Exception
            strMsgErr = "メール送信に失敗しました." & vbCrLf & ex.Message & vbCrLf & "のエラーがありました."
            Call basCommForm.pAddListBoxItem(strMsgErr.Replace(vbCrLf, "."), Me.lstLog, False, False, True, False, False, False, True)
            ' Only this path returns failed; the error is written to lstLog and no dialog appears.
            SendMail = basComm.eRetCode.failed
        End Try

        objSmtp = Nothing
    End Function

    '-------------------------------------------------------------------------------
    '   ファイル存在チェックとコピー
    '   Args    :   
    '   Return  :   0:Success
    '               1:失敗
    '-------------------------------------------------------------------------------
    Private Function StartFileExistCopy() As basComm.eRetCode
        ' Starts as failed and becomes ok only at ResultRoutine when no error was counted; each
        ' exit path then reaches ExitSub, which writes the log and decides on mail.
        StartFileExistCopy = basComm.eRetCode.failed
        Dim strCheckFolder As String = Me.txtFolderCheck.Text.Trim
        Dim strCheckFileNm As String = Me.txtFileNm.Text.Trim
        Dim strCopyFolderFrom As String = Me.txtFolderFrom.Text.Trim
        Dim strCopyFolderTo As String = Me.txtFolderTo.Text.Trim

        Dim strFolder As String = ""
        Dim strFile As String = ""
        Dim bolExist As Boolean = False
        Dim strCheckFolderVal As String = ""
        Dim aryFrom() As String = Nothing
        Dim aryTo() As String = Nothing

        Dim strFileTo As String = ""
        Dim strFileNm As String = ""
        Dim intCheckFolder As Integer = 0
        Dim strLogTitle As String = ""
        Dim intCopy As Integer = 0
        Dim intError As Integer = 0
        Dim intCopyTarget As Integer = 0
        Dim intExistFile As Integer = 0
        Dim inf As basFile.pinfFile = Nothing
        Dim dtsta As DateTime = Now
        Dim dtEnd As DateTime = Now
        Dim lngTime As Integer = 0
        Dim dteStart As DateTime = Now
        Dim strSubject As String = ""
        Dim strBodyMail As String = ""
        ' The exe name is tagged onto every mail subject so a recipient can tell which job sent
        ' it.
        Dim strHeader As String = basFile.pGetAppExeName()
        ' Stays at mode 1 unless the watched file is missing, when it becomes 9 so that SEND_MODE
        ' 1 can suppress that mail.
        Dim intSendMode As Integer = mINT_MODE_EVENT

        ' One-element arrays keep aryFrom and aryTo non-Nothing on paths that jump to
        ' ResultRoutine before they are filled.
        ReDim aryFrom(0)
        ReDim aryTo(0)
        Try
            ' All three folders are checked and each missing one is logged with its role and path,
            ' so one run reports every problem before stopping.
            For intCheckFolder = 0 To 2
                Select Case intCheckFolder
                    Case 0
                        strCheckFolderVal = "チェックフォルダ"
                        strFolder = strCheckFolder
                    Case 1
                        strCheckFolderVal = "複写元"
                        strFolder = strCopyFolderFrom
                    Case Else
                        strCheckFolderVal = "複写先"
                        strFolder = strCopyFolderTo
                End Select
                pRetVal = basFile.pChk_Folder(strFolder)
                If pRetVal = basComm.eRetCode.ok Then
                    Continue For
                End If
                strLogTitle = mMSG_ERROR & "指定フォルダが存在しませんでした."
                Call basCommForm.pAddListBoxItem(strLogTitle, Me.lstLog, False, False, True, False, False, False, True)
                strLogTitle = " " & strCheckFolderVal
                Call basCommForm.pAddListBoxItem(strLogTitle, Me.lstLog, False, False, True, False, False, False, True)
                strLogTitle = " " & strFolder
                Call basCommForm.pAddListBoxItem(strLogTitle, Me.lstLog, False, False, True, False, False, False, True)
                intError += 1
            Next
            '---------------------------------------------------------------------------
            If intError > 0 Then
                strSubject = "※障害※:設定モレがあります. [" & strHeader & "]"
                strBodyMail = "ERROR : 指定フォルダが存在しない."
                GoTo ExitSub
            End If
            'チェックフォルダに指定ファイルが存在するか
            If strCheckFileNm.IndexOf("*") = -1 Then
                strFile = basFile.pAdd_PathFileNet(strCheckFolder, strCheckFileNm)
                pRetVal = basFile.pChk_File(strFile)
                If pRetVal = basComm.eRetCode.failed Then
                    bolExist = False
                Else
                    bolExist = True
                End If
            Else
                aryTo = System.IO.Directory.GetFiles(strCheckFolder,
                                                     strCheckFileNm,
                                                     System.IO.SearchOption.TopDirectoryOnly)
                If aryTo.Length = 0 Then
                    bolExist = False
                Else
                    bolExist = True
                End If
                ' The listing was only needed to test for a match, so the array is reset.
                ReDim aryTo(0)
            End If
            '---------------------------------------------------------------------------
            If bolExist = False Then
                strLogTitle = "【OK】.指定フォルダに、指定ファイルがないので処理しません."
                Call basCommForm.pAddListBoxItem(strLogTitle, Me.lstLog, False, False, True, False, False, False, True)
                strLogTitle = "    Folder : " & strCheckFolder
                Call basCommForm.pAddListBoxItem(strLogTitle, Me.lstLog, False, False, True, False, False, False, True)
                strLogTitle = "    File   : " & strCheckFileNm
                Call basCommForm.pAddListBoxItem(strLogTitle, Me.lstLog, False, False, True, False, False, False, True)
                intSendMode = mINT_MODE_NOT_FIND
                strSubject = "※案内※.【OK】条件に一致しない(処理しない). [" & strHeader & "]"
                strBodyMail = "【OK】.指定フォルダに、指定ファイルがないので処理しません"
                strBodyMail &= vbCrLf & "Check File : " & strCheckFileNm & " Not Find"
                strBodyMail &= vbCrLf & "-- Folder    : " & strCheckFolder
                strBodyMail &= vbCrLf
                strBodyMail &= vbCrLf & "    Folder : " & strCheckFolder
                strBodyMail &= vbCrLf & "    File   : " & strCheckFileNm
                GoTo ResultRoutine
            Else
                strLogTitle = " ⇒ 指定ファイルが存在しました."
                Call basCommForm.pAddListBoxItem(strLogTitle, Me.lstLog, False, False, True, False, False, False, True)
                strLogTitle = "    Folder : " & strCheckFolder
                Call basCommForm.pAddListBoxItem(strLogTitle, Me.lstLog, False, False, True, False, False, False, True)
                strLogTitle = "    File   : " & strCheckFileNm
                Call basCommForm.pAddListBoxItem(strLogTitle, Me.lstLog, False, False, True, False, False, False, True)
                strLogTitle = "----+----+----+----+----+----+----+----+"
                Call basCommForm.pAddListBoxItem(strLogTitle, Me.lstLog, False, False, True, False, False, False, True)

            End If

            '---------------------------------------------------------------------------
            '複写元フォルダにファイルがなければ、Logに記録
            aryFrom = System.IO.Directory.GetFiles(strCopyFolderFrom,
                                                   "*.*",
                                                   System.IO.SearchOption.TopDirectoryOnly)
            ' An empty source folder is not an error: ResultRoutine returns ok and keeps this
            ' notice subject.
            If aryFrom.Length = 0 Then
                strLogTitle = " 複写元フォルダにファイルが存在しませんでした."
                Call basCommForm.pAddListBoxItem(strLogTitle, Me.lstLog, False, False, True, False, False, False, True)
                strLogTitle = "    Folder : " & strCopyFolderFrom
                Call basCommForm.pAddListBoxItem(strLogTitle, Me.lstLog, False, False, True, False, False, False, True)
                strSubject = "※案内※.複写フォルダにファイルが存在しない. [" & strHeader & "]"
                strBodyMail = "Check File : " & strCheckFileNm & " Find"
                strBodyMail &= vbCrLf & "-- Folder    : " & strCheckFolder
                strBodyMail &= vbCrLf
                strBodyMail &= vbCrLf & "複写フォルダにファイルが存在しませんでした."
                strBodyMail &= vbCrLf & "    Folder : " & strCopyFolderFrom
                GoTo ResultRoutine
            End If
            ' Includes files later skipped as already existing; ResultRoutine compares intError
            ' with it to tell "all failed" from a partial failure.
            intCopyTarget = aryFrom.Length
            strLogTitle = " 複写元フォルダにファイルが. " & aryFrom.Length.ToString & " ありました."
            Call basCommForm.pAddListBoxItem(strLogTitle, Me.lstLog, False, False, True, False, False, False, True)
            '---------------------------------------------------------------------------
            '指定ファイルを複写先フォルダにコピーする
            For intCopy = 0 To aryFrom.Length - 1
                strFileNm = basFile.pGetFilePathName2FileNameNet(aryFrom(intCopy))
                strFileTo = basFile.pAdd_PathFileNet(strCopyFolderTo, strFileNm)
                'すでにファイルが存在する場合、その旨を出力するのみ.
                pRetVal = basFile.pChk_File(strFileTo)
                If pRetVal = basComm.eRetCode.ok Then
                    strLogTitle = " 複写先フォルダにファイルが存在しました."
                    Call basCommForm.pAddListBoxItem(strLogTitle, Me.lstLog, False, False, True, False, False, False, True)
                    strLogTitle = "     " & strFileNm
                    Call basCommForm.pAddListBoxItem(strLogTitle, Me.lstLog, False, False, True, False, False, False, True)
                    intExistFile += 1
                    Continue For
                End If
                inf = basFile.pGetFileInfo(aryFrom(intCopy), False, True)
                strLogTitle = Now.ToString("HH:mm:ss") & " 複写開始:" & strFileNm & " Size : " & inf.Size.ToString("#,0")
                Call basCommForm.pAddListBoxItem(strLogTitle, Me.lstLog, False, False, True, False, False, False, True)
                dtsta = Now
                ' The pFileCopy result is replaced at once; success is judged by checking that the
                ' destination file now exists.
                pRetVal = basFile.pFileCopy(aryFrom(intCopy),
                                            strFileTo,
                                            True)
                'Copyできたか 0以外は失敗
                pRetVal = basFile.pChk_File(strFileTo)
                If pRetVal = basComm.eRetCode.ok Then
                    strLogTitle = " ○ 複写が正常終了しました."
                Else
                    intError += 1
                    strLogTitle = mMSG_ERROR & " 複写が失敗しました."
                End If
                Call basCommForm.pAddListBoxItem(strLogTitle, Me.lstLog, False, False, True, False, False, False, True)
                dtEnd = Now
                ' DateDiff counts whole second boundaries crossed, so a copy lasting a fraction of
                ' a second can show 0 or 1.
                lngTime = DateDiff(DateInterval.Second, dtsta, dtEnd)
                strLogTitle = "　処理時間 : " & lngTime.ToString("#,0") & " 秒"
                Call basCommForm.pAddListBoxItem(strLogTitle, Me.lstLog, False, False, True, False, False, False, True)
            Next
' Reached by falling out of the copy loop, or by a jump from the not-found or empty-source
' branches.
ResultRoutine:
            If intError = 0 Then
                StartFileExistCopy = basComm.eRetCode.ok
                strLogTitle = "　すべて.正常終了しました."
                Call basCommForm.pAddListBoxItem(strLogTitle, Me.lstLog, False, False, True, False, False, False, True)
                If intExistFile = 0 Then
                Else
                    strLogTitle = "　" & intExistFile.ToString & " はすでに存在していました."
                    Call basCommForm.pAddListBoxItem(strLogTitle, Me.lstLog, False, False, True, False, False, False, True)
                End If
                ' An empty subject means the copy loop ran; the earlier branches already set their
                ' own subject and body.
                If strSubject.Length = 0 Then
                    strSubject = "※案内※.正常に終了しました. [" & strHeader & "]"
                    strBodyMail = "Check File : " & strCheckFileNm & " Find"
                    strBodyMail &= vbCrLf & "-- Folder    : " & strCheckFolder
                    strBodyMail &= vbCrLf
                    strBodyMail &= vbCrLf & "複写対象の件数 = " & aryFrom.Length.ToString
                    If intExistFile = 0 Then
                        strBodyMail &= vbCrLf & "すべてのファイルを複写しました."
                    Else
                        strBodyMail &= vbCrLf & intExistFile.ToString & " 件はすでに存在していました."
                    End If
                    strBodyMail &= vbCrLf & "    Folder From : " & strCopyFolderFrom
                    strBodyMail &= vbCrLf & "    Folder To   : " & strCopyFolderTo
                End If
            Else
                ' For example, with 3 source files where 1 already existed and 2 failed, intError
                ' 2 is not equal to intCopyTarget 3, so "2 件" is reported rather than "all".
                If intError = intCopyTarget Then
                    strLogTitle = "　すべて.エラーがありました."
                    strBodyMail &= vbCrLf & "すべて.複写エラーです."
                Else
                    strLogTitle = "　" & intError.ToString & " 件のエラーがありました."
                    strBodyMail &= vbCrLf & intError.ToString & " 件のエラーがありました."
                End If
                Call basCommForm.pAddListBoxItem(strLogTitle, Me.lstLog, False, False, True, False, False, False, True)
                If strSubject.Length = 0 Then
                    strSubject = "※異常※.ファイル複写に失敗しました. [" & strHeader & "]"
                    strBodyMail = "Check File : " & strCheckFileNm & " Find"
                    strBodyMail &= vbCrLf & "-- Folder    : " & strCheckFolder
                    strBodyMail &= vbCrLf
                    strBodyMail &= vbCrLf & "複写対象の件数 = " & aryFrom.Length.ToString
                    If intError = intCopyTarget Then
                        strBodyMail &= vbCrLf & "すべて.複写エラーです."
                    Else
                        strBodyMail &= vbCrLf & intError.ToString & " 件のエラーがありました."
                    End If
                End If
            End If
        Catch ex As Exception
            strLogTitle = "StartFileExistCopy.でエラーがありました"
            strLogTitle &= vbCrLf & " " & ex.Message
            strLogTitle &= vbCrLf & "のエラーがありました."
            If Me.mbolAutoRun = True Then

            Else
                ' The Yes/No answer is not read; a dialog appears only in interactive mode.
                MessageBox.Show(Me, strLogTitle, "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            End If
            Call basCommForm.pAddListBoxItem(strLogTitle.Replace(vbCrLf, "."), Me.lstLog, False, False, True, False, False, False, True)
        End Try

' Reached after folder errors, after ResultRoutine and after the Catch; the log is written in
' every case.
ExitSub:
        'ステータス更新
        Call Me.LogPutFile()

        ' Mail is sent only in unattended runs, and only when chkMail was saved as checked.
        If Me.mbolAutoRun = True Then

            '結果メール
            If Me.chkMail.Checked = False Then
                GoTo EndRoutine
            End If

            ' dteStart holds the time the function started, so Start and End span the whole run.
            dtEnd = Now
            strBodyMail &= vbCrLf & " Start : " & dteStart.ToString(mYMDHMS_VB)
            strBodyMail &= vbCrLf & " End   : " & dtEnd.ToString(mYMDHMS_VB)
            'Mailing
            Call Me.SendMail(strSubject,
                             strBodyMail,
                             intSendMode)

        Else

        End If
EndRoutine:
    End Function

End Class
