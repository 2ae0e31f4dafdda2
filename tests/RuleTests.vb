'----------------------------------------------------------------------------------------------------*/
'   ジョブが拠って立つ規則, 分岐, エラーのテスト
'----------------------------------------------------------------------------------------------------*/
Public Class RuleTests

    <Fact>
    Public Sub EmptyOrSameFieldsOrAnsweringNoRunNothing()
        Dim strRoot As String = NewFolders()
        File.WriteAllText(Path.Combine(strRoot, "chk", "go.trg"), "")
        File.WriteAllText(Path.Combine(strRoot, "from", "a.txt"), "a")
        Call ResetFolders()
        Using frm As frmMain = OpenForm()
            Call Fill(frm, strRoot, "go.trg")
            ' With the target field empty, exactly one dialog opens and the list shows the
            ' missing-target error.
            frm.txtFolderTo.Text = ""
            Using dlg As New DialogAnswer(DialogResult.Yes)
                frm.cmdStart.PerformClick()
                Assert.Equal(1, dlg.Count)
            End Using
            Assert.Contains("ERROR : ..⇒ 複写先フォルダが未設定です.", ListText(frm))
            ' Upper case plus a trailing space still counts as the same folder as the check field,
            ' so the comparison ignores case and trailing blanks.
            frm.txtFolderTo.Text = frm.txtFolderCheck.Text.ToUpper() & " "
            Using dlg As New DialogAnswer(DialogResult.Yes)
                frm.cmdStart.PerformClick()
            End Using
            Assert.Contains("ERROR : ..⇒ 監視先と複写先が同じです.", ListText(frm))
            Call Fill(frm, strRoot, "go.trg")
            ' Answering No cancels the run and adds a cancellation line to the list.
            Using dlg As New DialogAnswer(DialogResult.No)
                frm.cmdStart.PerformClick()
            End Using
            Assert.Contains("ERROR : 処理はキャンセルされました.", ListText(frm))
        End Using
        ' None of the three refused runs writes a log file or copies anything.
        Assert.False(Directory.Exists(pstrLog) AndAlso Directory.GetFiles(pstrLog).Length > 0)
        Assert.Empty(Directory.GetFiles(Path.Combine(strRoot, "to")))
    End Sub

    <Fact>
    Public Sub NoTriggerOrMissingFolderCopiesNothingAndFailedCopyIsAnError()
        Dim strRoot As String = NewFolders()
        File.WriteAllText(Path.Combine(strRoot, "chk", "go.txt"), "")
        File.WriteAllText(Path.Combine(strRoot, "from", "a.txt"), "a")
        Using frm As frmMain = OpenForm()
            ' go.txt does not match *.trg, so the run ends with the OK "no file" message and not
            ' with an error.
            Call Fill(frm, strRoot, "*.trg")
            Assert.Contains("【OK】.指定フォルダに、指定ファイルがないので処理しません.", StartLog(frm))
            Call Fill(frm, strRoot, "go.txt")
            ' Both a missing check folder and a missing target folder are reported, each error
            ' followed by a new line naming which folder, and no copy starts.
            frm.txtFolderCheck.Text = Path.Combine(strRoot, "missing")
            frm.txtFolderTo.Text = Path.Combine(strRoot, "to", "missing")
            Dim strLog As String = StartLog(frm)
            Assert.Contains("ERROR : 指定フォルダが存在しませんでした." & Environment.NewLine & " チェックフォルダ", strLog)
            Assert.Contains("ERROR : 指定フォルダが存在しませんでした." & Environment.NewLine & " 複写先", strLog)
            Assert.DoesNotContain("複写開始", strLog)
            Assert.Empty(Directory.GetFiles(Path.Combine(strRoot, "to")))
            Call Fill(frm, strRoot, "go.txt")
            ' A directory named a.txt in the target makes copying a.txt fail, giving a copy error
            ' and the "errors" summary line.
            Directory.CreateDirectory(Path.Combine(strRoot, "to", "a.txt"))
            strLog = StartLog(frm)
            Assert.Contains("ERROR :  複写が失敗しました.", strLog)
            Assert.Contains("　すべて.エラーがありました.", strLog)
        End Using
    End Sub

    ' 開始ボタンで実行し、書かれたログを返す
    Private Function StartLog(ByVal frm As frmMain) As String
        ' Clearing Log first leaves exactly one log file for ReadLog after the run.
        Call ResetFolders()
        Using dlg As New DialogAnswer(DialogResult.Yes)
            frm.cmdStart.PerformClick()
        End Using
        Return ReadLog(pstrAppPath)
    End Function

    <Fact>
    Public Sub MissingMailSettingsAreListedAndARefusedSendIsReported()
        Call ResetFolders()
        Using frm As frmMain = OpenForm()
            ' With no mail settings, the list holds the header and then one line per missing key,
            ' in this order.
            frm.cmdMailTest.PerformClick()
            Assert.Equal("ERROR : ..Mail Setting" & vbLf & "   MAIL_HOST: が未設定です." & vbLf & "   MAIL_USER_ID: が未設定です." & vbLf &
                         "   MAIL_PASSWORD: が未設定です." & vbLf & "   MAIL_FROM: が未設定です." & vbLf & "   MAIL_TO: が未設定です.",
                         ListText(frm))
            frm.lstLog.Items.Clear()
            ' FreePort returns a port nothing listens on, so the send is refused and the list
            ' starts with the failure message.
            File.WriteAllText(Path.Combine(pstrSetting, "mailSetting.txt"), MailSetting(FreePort(), 0))
            frm.cmdMailTest.PerformClick()
            Assert.StartsWith("メール送信に失敗しました..", ListText(frm))
        End Using
    End Sub

    <Fact>
    Public Sub AutoRunMailsByModeAndMailsChkFormErrors()
        Dim strRoot As String = NewFolders()
        Dim strIni As String = "FOLDER_CHECK:" & Path.Combine(strRoot, "chk") & vbLf & "FOLDER_FROM:" & Path.Combine(strRoot, "from") & vbLf &
                               "FOLDER_TO:" & Path.Combine(strRoot, "to") & vbLf & "SEND_MAIL:True" & vbLf
        Using objSmtp As New SmtpServer()
            ' With send mode 1 and no trigger found, nothing is mailed; mode 0 in the same
            ' situation mails a "Not Find" report.
            Dim strApp As String = RunAuto(strIni & "FILE_NAME:go.trg" & vbLf, MailSetting(objSmtp.Port, 1))
            Assert.Contains("【OK】.指定フォルダに、指定ファイルがないので処理しません.", ReadLog(strApp))
            Assert.Empty(objSmtp.Messages(500))
            Call RunAuto(strIni & "FILE_NAME:go.trg" & vbLf, MailSetting(objSmtp.Port, 0))
            Assert.Contains("Check File : go.trg Not Find", Assert.Single(objSmtp.Messages(500)))
            ' The ini lacks FILE_NAME, so the form check fails; the server keeps earlier messages,
            ' so index 1 is this run's mail and the "Not Find" mail stays at index 0.
            strApp = RunAuto(strIni, MailSetting(objSmtp.Port, 1))
            Assert.Contains("ERROR : ..⇒ 監視ファイルが未設定です.", ReadLog(strApp))
            Assert.Contains("ChkForm Error", objSmtp.Messages(500)(1))
        End Using
    End Sub

End Class
