'----------------------------------------------------------------------------------------------------*/
'   テスト共通 (フォームの起動, ダイアログへの応答, 外部プログラムの記録, SMTP サーバー, 自動実行)
'----------------------------------------------------------------------------------------------------*/
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module TestHelper
    ''' <summary>
    ''' Paths follow the program's own layout under the test's application folder, where the form
    ''' keeps Setting and Log.
    ''' </summary>
    Friend ReadOnly pstrAppPath As String = basFile.pGetAppPath()
    Friend ReadOnly pstrSetting As String = Path.Combine(pstrAppPath, "Setting")
    Friend ReadOnly pstrLog As String = Path.Combine(pstrAppPath, "Log")
    Friend ReadOnly pencShiftJis As Text.Encoding = Text.Encoding.GetEncoding("Shift-JIS")

    ' Setting/ と Log/ を消し、ini の内容があれば Setting/frmMain_Control.ini に書く
    Friend Sub ResetFolders(Optional ByVal strIni As String = Nothing)
        For Each strFolder As String In {pstrSetting, pstrLog}
            ' A recursive delete, so each test starts without saved fields, mail settings or old
            ' logs.
            If Directory.Exists(strFolder) Then Directory.Delete(strFolder, True)
        Next
        ' Nothing writes no ini at all, while an empty string still creates an empty file.
        If strIni Is Nothing Then Exit Sub
        Directory.CreateDirectory(pstrSetting)
        File.WriteAllText(Path.Combine(pstrSetting, "frmMain_Control.ini"), strIni)
    End Sub

    ' 監視・複写元・複写先のフォルダを一時フォルダに作る
    Friend Function NewFolders() As String
        ' The "N" GUID format gives 32 hex digits without hyphens, so every call gets a fresh
        ' root.
        Dim strRoot As String = Path.Combine(Path.GetTempPath(), "garmeRen" & Guid.NewGuid().ToString("N"))
        For Each strName As String In {"chk", "from", "to"}
            Directory.CreateDirectory(Path.Combine(strRoot, strName))
        Next
        Return strRoot
    End Function

    ' プログラムと同じく、フォームを開いて Shown まで進める
    Friend Function OpenForm() As frmMain
        Dim frm As New frmMain
        frm.Show()
        ' Pumps messages for 300 ms so that start-up work queued behind Show, such as Shown
        ' handlers, runs before any assertion.
        Call Pump(300)
        Return frm
    End Function

    Friend Sub Pump(ByVal intMSec As Integer)
        Dim dtEnd As DateTime = Now.AddMilliseconds(intMSec)
        ' A wall-clock loop of DoEvents then a 10 ms sleep, so queued UI events and timer ticks
        ' such as DialogAnswer's are processed.
        Do While Now < dtEnd
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Friend Sub Fill(ByVal frm As frmMain, ByVal strRoot As String, ByVal strFileNm As String)
        frm.txtFolderCheck.Text = Path.Combine(strRoot, "chk")
        frm.txtFileNm.Text = strFileNm
        frm.txtFolderFrom.Text = Path.Combine(strRoot, "from")
        frm.txtFolderTo.Text = Path.Combine(strRoot, "to")
    End Sub

    ' コントロールの Protected な OnXxx を呼んで、イベントを起こす
    Friend Sub RaiseOn(ByVal ctl As Control, ByVal strMethod As String, ByVal e As EventArgs)
        ' GetMethod also finds protected methods inherited from base control types; an unknown
        ' name returns Nothing, and Invoke then throws NullReferenceException.
        ctl.GetType().GetMethod(strMethod, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(ctl, {e})
    End Sub

    Friend Function ListText(ByVal frm As frmMain) As String
        ' Cast(Of String) throws if any list item is not a String.
        Return String.Join(vbLf, frm.lstLog.Items.Cast(Of String))
    End Function

    ' Log/ のただ一つのログファイル
    Friend Function ReadLog(ByVal strAppPath As String) As String
        Dim aryFile() As String = Directory.GetFiles(Path.Combine(strAppPath, "Log"), "loCheckFile*.txt")
        ' Fails the test unless exactly one loCheckFile*.txt exists, which is why callers reset
        ' Log before each run.
        Assert.Single(aryFile)
        Return File.ReadAllText(aryFile(0), pencShiftJis)
    End Function

    Friend Function MailSetting(ByVal intPort As Integer, ByVal intSendMode As Integer) As String
        ' The port line keeps a space after the colon, matching the template form "MAIL_PORT:
        ' 587".
        Return "MAIL_HOST:127.0.0.1" & vbLf & "MAIL_USER_ID:user" & vbLf & "MAIL_PASSWORD:pass" & vbLf &
               "MAIL_PORT: " & intPort & vbLf & "MAIL_FROM:from@example.com" & vbLf &
               "MAIL_TO:to@example.com" & vbLf & "SEND_MODE:" & intSendMode & vbLf
    End Function

    Friend Function FreePort() As Integer
        ' Port 0 lets the OS choose an unused loopback port; stopping the listener releases it for
        ' the caller.
        Dim objListener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        objListener.Start()
        FreePort = CType(objListener.LocalEndpoint, IPEndPoint).Port
        objListener.Stop()
    End Function

    ' notepad.exe と explorer.exe を、渡された引数を記録するスクリプトにして PATH の先頭に置く
    Friend Function RecordHosts() As String
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "garmeRenHosts")
        Dim strRecord As String = Path.Combine(strDir, "record.txt")
        Directory.CreateDirectory(strDir)
        ' File.Delete does not throw for a missing file, so each call starts with an empty record.
        File.Delete(strRecord)
        For Each strName As String In {"notepad.exe", "explorer.exe"}
            ' Each script appends its own name and its first argument as one line to the record
            ' file.
            File.WriteAllText(Path.Combine(strDir, strName),
                              "#!/bin/sh" & vbLf & "echo """ & strName & " $1"" >> """ & strRecord & """" & vbLf)
            ' chmod +x makes the scripts runnable, and waiting ensures they are executable before
            ' any launch.
            Process.Start("chmod", "+x """ & Path.Combine(strDir, strName) & """").WaitForExit()
        Next
        Dim strPath As String = Environment.GetEnvironmentVariable("PATH")
        ' Prepending only when absent keeps repeated calls from growing PATH; ":" is the Unix
        ' separator.
        If Not strPath.StartsWith(strDir & ":") Then
            Environment.SetEnvironmentVariable("PATH", strDir & ":" & strPath)
        End If
        Return strRecord
    End Function

    Friend Function ReadRecord(ByVal strRecord As String, ByVal intWaitMSec As Integer) As String
        Call Pump(intWaitMSec)
        If File.Exists(strRecord) = False Then Return ""
        Return File.ReadAllText(strRecord)
    End Function

    ' 組み込みの garmeRen.exe を一時フォルダに複写し、設定を書いて /s:auto で起動する
    Friend Function RunAuto(ByVal strIni As String, ByVal strMailSetting As String) As String
        Dim strApp As String = Path.Combine(Path.GetTempPath(), "garmeRenApp" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(strApp, "Setting"))
        ' Copies only the top-level files of the test folder, including the built program, and no
        ' subfolders such as Setting or Log.
        For Each strFile As String In Directory.GetFiles(pstrAppPath)
            File.Copy(strFile, Path.Combine(strApp, Path.GetFileName(strFile)))
        Next
        File.WriteAllText(Path.Combine(strApp, "Setting", "frmMain_Control.ini"), strIni)
        File.WriteAllText(Path.Combine(strApp, "Setting", "mailSetting.txt"), strMailSetting)
        ' Runs under mono with the copy as working folder; the program finds the ini and mail
        ' setting written above under its own folder.
        Dim objProc As Process = Process.Start(New ProcessStartInfo("mono", "garmeRen.exe /S:Auto") With {
                                                   .UseShellExecute = False, .WorkingDirectory = strApp})
        ' Fails after 60 s if the program has not exited by itself.
        Assert.True(objProc.WaitForExit(60000), "garmeRen.exe /s:auto did not exit")
        Return strApp
    End Function
End Module

' 次に開くダイアログ (MessageBox) に答える
Friend Class DialogAnswer
    Implements IDisposable
    ''' <summary>
    ''' Ticks every 50 ms on the UI thread, including while a modal dialog's message loop runs.
    ''' </summary>
    Private WithEvents mTimer As New Timer With {.Interval = 50}
    Private ReadOnly mAnswer As DialogResult
    ''' <summary>
    ''' Forms already answered, so each dialog is counted and answered once.
    ''' </summary>
    Private ReadOnly mSeen As New List(Of Form)
    Public OnOpen As Action                 'ダイアログが開いているときに呼ぶ

    Public ReadOnly Property Count As Integer
        Get
            Return mSeen.Count
        End Get
    End Property

    Public Sub New(ByVal answer As DialogResult)
        mAnswer = answer
        mTimer.Start()
    End Sub

    Private Sub mTimer_Tick(sender As Object, e As EventArgs) Handles mTimer.Tick
        ' ToList copies the open-form list, because setting DialogResult closes the dialog and
        ' changes OpenForms during the loop.
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
            ' Any open form other than frmMain is treated as the dialog to answer.
            If TypeOf frm Is frmMain OrElse mSeen.Contains(frm) Then Continue For
            mSeen.Add(frm)
            If OnOpen IsNot Nothing Then OnOpen()
            ' Setting DialogResult on a modal form closes it and makes ShowDialog return this
            ' answer.
            frm.DialogResult = mAnswer
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Dispose()
    End Sub
End Class

' Debian の python3-aiosmtpd による SMTP サーバー (127.0.0.1)
Friend Class SmtpServer
    Implements IDisposable
    ''' <summary>
    ''' Field initialisers run before the constructor body, so Port is chosen before the server
    ''' starts on it.
    ''' </summary>
    Public ReadOnly Port As Integer = FreePort()
    Private ReadOnly mProc As Process
    Private ReadOnly mText As New Text.StringBuilder

    Public Sub New()
        ' -u unbuffers Python output so lines arrive as soon as a message is printed, -n skips
        ' setuid, and -l sets the listen address.
        mProc = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-u -m aiosmtpd -n -l 127.0.0.1:" & Port) With {
                              .UseShellExecute = False, .RedirectStandardOutput = True})
        AddHandler mProc.OutputDataReceived, Sub(s, e)
                                                 ' Output events arrive on another thread, so appends
                                                 ' and reads share the lock on mText.
                                                 SyncLock mText
                                                     mText.AppendLine(e.Data)
                                                 End SyncLock
                                             End Sub
        mProc.BeginOutputReadLine()
        ' Polls up to 100 times at 100 ms, about 10 s, until a TCP connect succeeds; if none
        ' succeeds, the constructor still returns.
        For intTry As Integer = 1 To 100
            Try
                Using objClient As New Sockets.TcpClient("127.0.0.1", Port)
                End Using
                Exit Sub
            Catch ex As Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    ' 受け取ったメール (ヘッダーと、base64 を戻した本文)
    Public Function Messages(ByVal intWaitMSec As Integer) As List(Of String)
        Dim lstMail As New List(Of String)
        ' Sleeps first, so mail sent just before the call has time to be printed.
        Threading.Thread.Sleep(intWaitMSec)
        SyncLock mText
            For Each strMail As String In mText.ToString().Split({"---------- MESSAGE FOLLOWS ----------"}, StringSplitOptions.RemoveEmptyEntries)
                ' Carriage returns are dropped, and the first blank line splits headers from the
                ' base64 body; a part without a blank line is skipped.
                Dim aryPart() As String = strMail.Replace(vbCr, "").Split({vbLf & vbLf}, 2, StringSplitOptions.None)
                If aryPart.Length < 2 Then Continue For
                Dim strBody As String = aryPart(1).Split({"------------ END MESSAGE"}, StringSplitOptions.None)(0)
                ' The body lines are joined before base64 decoding, read as UTF-8, and appended
                ' after the headers.
                lstMail.Add(aryPart(0) & vbLf & Text.Encoding.UTF8.GetString(Convert.FromBase64String(strBody.Replace(vbLf, ""))))
            Next
        End SyncLock
        Return lstMail
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mProc.Kill()
    End Sub
End Class
