'----------------------------------------------------------------------------------------------------*/
'   ジョブごとのテスト (../shared/JOBS.md の 1〜13)
'----------------------------------------------------------------------------------------------------*/
Public Class JobTests

    <Fact>
    Public Sub Job01_StartShowsVersionAndSavedFieldsAndWritesMailTemplate()
        ' Seeds a saved settings file whose values must appear in the form fields at start-up; its
        ' lines are separated by bare line feeds.
        Call ResetFolders("FOLDER_CHECK:C:\in" & vbLf & "FILE_NAME:go.trg" & vbLf & "FOLDER_FROM:/from" & vbLf &
                          "FOLDER_TO:/to" & vbLf & "SEND_MAIL:True" & vbLf)
        Using frm As frmMain = OpenForm()
            ' The title carries the full four-part version.
            Assert.EndsWith(" ver : 1.0.0.0", frm.Text)
            Assert.Equal("C:\in", frm.txtFolderCheck.Text)
            Assert.Equal("go.trg", frm.txtFileNm.Text)
            Assert.Equal("/from", frm.txtFolderFrom.Text)
            Assert.Equal("/to", frm.txtFolderTo.Text)
            Assert.True(frm.chkMail.Checked)
            Assert.True(frm.cmdStart.Enabled)
        End Using
        ' Opening the form also writes a mail setting template, read back as Shift-JIS, with port
        ' 587 and send mode 0 as its defaults.
        Dim strMail As String = File.ReadAllText(Path.Combine(pstrSetting, "mailSetting.txt"), pencShiftJis)
        Assert.Contains("# Version     : 1.0.0.0", strMail)
        Assert.Contains("MAIL_PORT: 587", strMail)
        Assert.Contains("SEND_MODE:0", strMail)
    End Sub

    <Fact>
    Public Sub Job02_StartButtonCopiesNewFilesAndSkipsExistingOnes()
        Dim strRoot As String = NewFolders()
        Dim bolBusy As Boolean = False
        ' A trigger file in the check folder lets the copy run; b.txt already exists in the target
        ' with different content, to prove it is not overwritten.
        File.WriteAllText(Path.Combine(strRoot, "chk", "go.trg"), "")
        File.WriteAllText(Path.Combine(strRoot, "from", "a.txt"), "a")
        File.WriteAllText(Path.Combine(strRoot, "from", "b.txt"), "b")
        File.WriteAllText(Path.Combine(strRoot, "to", "b.txt"), "old")
        ' Called without an ini, so the form starts with no saved fields and no old log.
        Call ResetFolders()
        Using frm As frmMain = OpenForm()
            Call Fill(frm, strRoot, "go.trg")
            ' Answers Yes; exactly one dialog must appear for the whole run.
            Using dlg As New DialogAnswer(DialogResult.Yes)
                ' Captured while the dialog is open, proving that the message label is shown and
                ' the close button is disabled during processing.
                dlg.OnOpen = Sub() bolBusy = frm.lblMessage.Visible AndAlso Not frm.cmdClose.Enabled
                frm.cmdStart.PerformClick()
                Assert.Equal(1, dlg.Count)
            End Using
            Assert.True(bolBusy)
            ' Once the run ends, the label is hidden again and the close button is usable.
            Assert.False(frm.lblMessage.Visible)
            Assert.True(frm.cmdClose.Enabled)
        End Using
        ' a.txt is copied with its 1-byte content, which the log reports as "Size : 1", while
        ' b.txt keeps "old" and is counted once as already existing.
        Assert.Equal("a", File.ReadAllText(Path.Combine(strRoot, "to", "a.txt")))
        Assert.Equal("old", File.ReadAllText(Path.Combine(strRoot, "to", "b.txt")))
        Dim strLog As String = ReadLog(pstrAppPath)
        Assert.Contains(" ⇒ 指定ファイルが存在しました.", strLog)
        Assert.Contains("複写開始:a.txt Size : 1", strLog)
        Assert.Contains("　すべて.正常終了しました.", strLog)
        Assert.Contains("　1 はすでに存在していました.", strLog)
    End Sub

    <Fact>
    Public Sub Job03_AutoRunCopiesWritesLogMailsAndExits()
        ' Auto mode runs in a separate process on its own copy of the program folder, so
        ' pstrAppPath is left untouched.
        Dim strRoot As String = NewFolders()
        File.WriteAllText(Path.Combine(strRoot, "chk", "x.trg"), "")
        File.WriteAllText(Path.Combine(strRoot, "from", "a.txt"), "a")
        ' The wildcard *.trg matches x.trg, so the trigger is found and a.txt is copied.
        Dim strIni As String = "FOLDER_CHECK:" & Path.Combine(strRoot, "chk") & vbLf & "FILE_NAME:*.trg" & vbLf &
                               "FOLDER_FROM:" & Path.Combine(strRoot, "from") & vbLf &
                               "FOLDER_TO:" & Path.Combine(strRoot, "to") & vbLf & "SEND_MAIL:True" & vbLf
        Using objSmtp As New SmtpServer()
            Dim strApp As String = RunAuto(strIni, MailSetting(objSmtp.Port, 0))
            Assert.True(File.Exists(Path.Combine(strRoot, "to", "a.txt")))
            Assert.Contains("　すべて.正常終了しました.", ReadLog(strApp))
            ' The ini must read exactly as written before the run, so auto mode leaves the saved
            ' fields as they were.
            Assert.Equal(strIni, File.ReadAllText(Path.Combine(strApp, "Setting", "frmMain_Control.ini")))
            ' With send mode 0, exactly one mail arrives within the 500 ms wait; it is addressed
            ' to MAIL_TO and reports the pattern as found.
            Dim strMail As String = Assert.Single(objSmtp.Messages(500))
            Assert.Contains("To: to@example.com", strMail)
            Assert.Contains("Check File : *.trg Find", strMail)
        End Using
    End Sub

    <Fact>
    Public Sub Job04_MailTestButtonSendsMailToTheServerInMailSetting()
        Call ResetFolders()
        ' The mail setting is written after the form opens, so the button must read the file at
        ' click time and not at start-up.
        Using objSmtp As New SmtpServer(), frm As frmMain = OpenForm()
            File.WriteAllText(Path.Combine(pstrSetting, "mailSetting.txt"), MailSetting(objSmtp.Port, 1))
            frm.cmdMailTest.PerformClick()
            Dim strMail As String = Assert.Single(objSmtp.Messages(500))
            ' The subject ends with today's date in yyyy/MM/dd form.
            Assert.Contains("Subject: Mail Test." & Now.ToString("yyyy/MM/dd"), strMail)
            Assert.Contains("Version          : 1.0.0.0", strMail)
            ' A successful test mail adds nothing to the log list.
            Assert.Empty(frm.lstLog.Items)
        End Using
    End Sub

    <Fact>
    Public Sub Job05_MailSettingButtonOpensMailSettingInTheTextEditor()
        ' Replaces notepad.exe on PATH with a recording script before the click.
        Dim strRecord As String = RecordHosts()
        Call ResetFolders()
        Using frm As frmMain = OpenForm()
            frm.cmdMailSetting.PerformClick()
            ' The script records only its first argument, so the quoted path must arrive as one
            ' argument, and it is recorded without quotes.
            Assert.Equal("notepad.exe " & Path.Combine(pstrSetting, "mailSetting.txt"), ReadRecord(strRecord, 1000).Trim())
        End Using
    End Sub

    <Fact>
    Public Sub Job06_DoubleClickOnFolderLabelOpensExistingFolderOnly()
        Dim strRoot As String = NewFolders()
        Dim strRecord As String = RecordHosts()
        Call ResetFolders()
        Using frm As frmMain = OpenForm()
            ' An empty field and a missing folder must open nothing; only the existing target
            ' folder is launched, so the record holds exactly one line.
            frm.txtFolderCheck.Text = ""
            Call RaiseOn(frm.lblFolderCheck, "OnDoubleClick", EventArgs.Empty)
            frm.txtFolderFrom.Text = Path.Combine(strRoot, "missing")
            Call RaiseOn(frm.lblFolderFrom, "OnDoubleClick", EventArgs.Empty)
            frm.txtFolderTo.Text = Path.Combine(strRoot, "to")
            Call RaiseOn(frm.lblFolderTo, "OnDoubleClick", EventArgs.Empty)
            Assert.Equal("explorer.exe " & Path.Combine(strRoot, "to"), ReadRecord(strRecord, 1000).Trim())
        End Using
    End Sub

    <Fact>
    Public Sub Job07_DroppedFolderFillsTheFieldAndFileOrSeveralItemsAreRefused()
        Dim strRoot As String = NewFolders()
        Dim strFile As String = Path.Combine(strRoot, "from", "a.txt")
        File.WriteAllText(strFile, "a")
        Call ResetFolders()
        Using frm As frmMain = OpenForm()
            ' Each of the three folder fields gets the same drop checks.
            For Each txt As TextBox In {frm.txtFolderCheck, frm.txtFolderFrom, frm.txtFolderTo}
                txt.Text = "before"
                Using dlg As New DialogAnswer(DialogResult.OK)
                    ' Dropping a file and dropping two folders are both refused with a dialog,
                    ' answered OK, leaving "before" unchanged; only a single folder drop replaces
                    ' the text with its path.
                    Call RaiseOn(txt, "OnDragDrop", Drop(strFile))
                    Call RaiseOn(txt, "OnDragDrop", Drop(Path.Combine(strRoot, "chk"), Path.Combine(strRoot, "to")))
                    Assert.Equal(2, dlg.Count)
                End Using
                Assert.Equal("before", txt.Text)
                Call RaiseOn(txt, "OnDragDrop", Drop(Path.Combine(strRoot, "chk")))
                Assert.Equal(Path.Combine(strRoot, "chk"), txt.Text)
            Next
        End Using
    End Sub

    Private Function Drop(ByVal ParamArray aryPath() As String) As DragEventArgs
        ' Builds drop data in FileDrop format carrying the given paths, with Copy as both the
        ' allowed and the current effect.
        Return New DragEventArgs(New DataObject(DataFormats.FileDrop, aryPath), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
    End Function

    <Fact>
    Public Sub Job08_ClearEmptiesTheFieldsOnYesAndKeepsThemOnNo()
        Call ResetFolders()
        Using frm As frmMain = OpenForm()
            Call Fill(frm, "/root", "go.trg")
            Using dlg As New DialogAnswer(DialogResult.No)
                ' Answering No must leave every field intact; only Yes clears all four.
                frm.cmdClear.PerformClick()
            End Using
            Assert.Equal("go.trg", frm.txtFileNm.Text)
            Using dlg As New DialogAnswer(DialogResult.Yes)
                frm.cmdClear.PerformClick()
            End Using
            Assert.Equal("", frm.txtFolderCheck.Text & frm.txtFileNm.Text & frm.txtFolderFrom.Text & frm.txtFolderTo.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Job09_MailCheckBoxIsLightGreenWhenChecked()
        Call ResetFolders()
        Using frm As frmMain = OpenForm()
            frm.chkMail.Checked = True
            ' Checked paints LightGreen; unchecked returns to the form's own back colour.
            Assert.Equal(Color.LightGreen, frm.chkMail.BackColor)
            frm.chkMail.Checked = False
            Assert.Equal(frm.BackColor, frm.chkMail.BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub Job10_ClosingSavesTheFieldsForTheNextStart()
        Call ResetFolders()
        Using frm As frmMain = OpenForm()
            Call Fill(frm, "/data", "*.trg")
            frm.chkMail.Checked = True
            ' Closing with the button writes the ini; on Unix Path.Combine("/data", "chk") gives
            ' "/data/chk".
            frm.cmdClose.PerformClick()
        End Using
        Dim strIni As String = File.ReadAllText(Path.Combine(pstrSetting, "frmMain_Control.ini"))
        Assert.Contains("FOLDER_CHECK:/data/chk" & vbLf & "FILE_NAME:*.trg" & vbLf & "FOLDER_FROM:/data/from" & vbLf &
                        "FOLDER_TO:/data/to" & vbLf & "SEND_MAIL:True", strIni)
        ' A second form reads the saved ini back into the fields and the check box.
        Using frm As frmMain = OpenForm()
            Assert.Equal("/data/from", frm.txtFolderFrom.Text)
            Assert.True(frm.chkMail.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub Job11_ErrorLinesAreDrawnRedOnLightGray()
        Call ResetFolders()
        ' Draws onto a 400x40 bitmap, as two 20-pixel rows, by calling OnDrawItem directly instead
        ' of showing the list.
        Using frm As frmMain = OpenForm(), bmp As New Bitmap(400, 40), g As Graphics = Graphics.FromImage(bmp)
            frm.lstLog.Items.Add("ok line")
            frm.lstLog.Items.Add("ERROR : bad line")
            For intIndex As Integer = 0 To 1
                Call RaiseOn(frm.lstLog, "OnDrawItem",
                             New DrawItemEventArgs(g, frm.lstLog.Font, New Rectangle(0, intIndex * 20, 400, 20), intIndex, DrawItemState.None))
            Next
            ' Pixel x=390 lies right of any text, so it samples the row background: the plain row
            ' at y=10 must not be LightGray, and the "ERROR" row at y=30 must be.
            Assert.NotEqual(Color.LightGray.ToArgb(), bmp.GetPixel(390, 10).ToArgb())
            Assert.Equal(Color.LightGray.ToArgb(), bmp.GetPixel(390, 30).ToArgb())
            Dim bolRed As Boolean = False
            ' Scans the left part of the second row for at least one pure red pixel from the error
            ' text.
            For x As Integer = 0 To 200
                For y As Integer = 20 To 39
                    If bmp.GetPixel(x, y).ToArgb() = Color.Red.ToArgb() Then bolRed = True
                Next
            Next
            Assert.True(bolRed)
        End Using
    End Sub

    <Fact>
    Public Sub Job12_StartDeletesLogsOlderThanAMonth()
        Call ResetFolders()
        ' Creates Log before the form opens, so the start-up cleanup finds two dated logs.
        Directory.CreateDirectory(pstrLog)
        Dim strOld As String = Path.Combine(pstrLog, "loCheckFileOld.txt")
        Dim strNew As String = Path.Combine(pstrLog, "loCheckFileNew.txt")
        File.WriteAllText(strOld, "")
        File.WriteAllText(strNew, "")
        ' Mono の作成日時は、最終更新日時と変更日時の古い方
        File.SetLastWriteTime(strOld, Now.AddDays(-40))
        ' 40 days back is beyond a month and must be deleted; 5 days back must survive.
        File.SetLastWriteTime(strNew, Now.AddDays(-5))
        Using frm As frmMain = OpenForm()
        End Using
        Assert.False(File.Exists(strOld))
        Assert.True(File.Exists(strNew))
    End Sub

    <Fact>
    Public Sub Job13_CommonHelpersSleepAndDecode()
        Dim objWatch As Stopwatch = Stopwatch.StartNew()
        Call basCommNet4.pSleepDoEvents(25)
        Assert.InRange(objWatch.ElapsedMilliseconds, 30, 1000)
        ' "+" decodes to a space, and the three percent-escaped UTF-8 bytes decode to one
        ' character.
        Assert.Equal("a bあ", basCommNet4.pURLDecode("a+b%E3%81%82"))
    End Sub

End Class
