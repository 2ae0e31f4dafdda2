<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.lblFolderCheck = New System.Windows.Forms.Label()
        Me.txtFolderCheck = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtFileNm = New System.Windows.Forms.TextBox()
        Me.txtFolderFrom = New System.Windows.Forms.TextBox()
        Me.txtFolderTo = New System.Windows.Forms.TextBox()
        Me.lblFolderFrom = New System.Windows.Forms.Label()
        Me.lblFolderTo = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lstLog = New System.Windows.Forms.ListBox()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdStart = New System.Windows.Forms.Button()
        Me.chkMail = New System.Windows.Forms.CheckBox()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.cmdMailSetting = New System.Windows.Forms.Button()
        Me.objToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdClear = New System.Windows.Forms.Button()
        Me.cmdMailTest = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblFolderCheck
        '
        Me.lblFolderCheck.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblFolderCheck.Location = New System.Drawing.Point(9, 10)
        Me.lblFolderCheck.Name = "lblFolderCheck"
        Me.lblFolderCheck.Size = New System.Drawing.Size(78, 21)
        Me.lblFolderCheck.TabIndex = 0
        Me.lblFolderCheck.Text = "監視フォルダ"
        Me.lblFolderCheck.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.objToolTip.SetToolTip(Me.lblFolderCheck, "ダブルクリックで、フォルダを開く")
        '
        'txtFolderCheck
        '
        Me.txtFolderCheck.BackColor = System.Drawing.Color.Navy
        Me.txtFolderCheck.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtFolderCheck.ForeColor = System.Drawing.Color.White
        Me.txtFolderCheck.Location = New System.Drawing.Point(89, 8)
        Me.txtFolderCheck.Multiline = True
        Me.txtFolderCheck.Name = "txtFolderCheck"
        Me.txtFolderCheck.Size = New System.Drawing.Size(273, 44)
        Me.txtFolderCheck.TabIndex = 1
        Me.objToolTip.SetToolTip(Me.txtFolderCheck, "ドラッグ&ドロップしてください")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(196, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "ファイル名 (*を含めるとワイルドカード)"
        '
        'txtFileNm
        '
        Me.txtFileNm.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtFileNm.Location = New System.Drawing.Point(89, 72)
        Me.txtFileNm.Name = "txtFileNm"
        Me.txtFileNm.Size = New System.Drawing.Size(187, 20)
        Me.txtFileNm.TabIndex = 3
        '
        'txtFolderFrom
        '
        Me.txtFolderFrom.BackColor = System.Drawing.Color.Green
        Me.txtFolderFrom.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtFolderFrom.ForeColor = System.Drawing.Color.White
        Me.txtFolderFrom.Location = New System.Drawing.Point(111, 100)
        Me.txtFolderFrom.Name = "txtFolderFrom"
        Me.txtFolderFrom.Size = New System.Drawing.Size(334, 20)
        Me.txtFolderFrom.TabIndex = 4
        Me.txtFolderFrom.Text = " Folder From"
        Me.objToolTip.SetToolTip(Me.txtFolderFrom, "ドラッグ&ドロップしてください")
        '
        'txtFolderTo
        '
        Me.txtFolderTo.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtFolderTo.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtFolderTo.ForeColor = System.Drawing.Color.White
        Me.txtFolderTo.Location = New System.Drawing.Point(111, 137)
        Me.txtFolderTo.Name = "txtFolderTo"
        Me.txtFolderTo.Size = New System.Drawing.Size(334, 20)
        Me.txtFolderTo.TabIndex = 5
        Me.txtFolderTo.Text = " Folder To"
        Me.objToolTip.SetToolTip(Me.txtFolderTo, "ドラッグ&ドロップしてください")
        '
        'lblFolderFrom
        '
        Me.lblFolderFrom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblFolderFrom.Location = New System.Drawing.Point(61, 101)
        Me.lblFolderFrom.Name = "lblFolderFrom"
        Me.lblFolderFrom.Size = New System.Drawing.Size(49, 19)
        Me.lblFolderFrom.TabIndex = 6
        Me.lblFolderFrom.Text = "複写元"
        Me.lblFolderFrom.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.objToolTip.SetToolTip(Me.lblFolderFrom, "ダブルクリックで、フォルダを開く")
        '
        'lblFolderTo
        '
        Me.lblFolderTo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblFolderTo.Location = New System.Drawing.Point(61, 138)
        Me.lblFolderTo.Name = "lblFolderTo"
        Me.lblFolderTo.Size = New System.Drawing.Size(49, 19)
        Me.lblFolderTo.TabIndex = 7
        Me.lblFolderTo.Text = "複写先"
        Me.lblFolderTo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.objToolTip.SetToolTip(Me.lblFolderTo, "ダブルクリックで、フォルダを開く")
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(9, 103)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(45, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "フォルダ"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(123, 123)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(20, 13)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "↓"
        '
        'lstLog
        '
        Me.lstLog.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lstLog.FormattingEnabled = True
        Me.lstLog.Location = New System.Drawing.Point(23, 160)
        Me.lstLog.Name = "lstLog"
        Me.lstLog.Size = New System.Drawing.Size(422, 95)
        Me.lstLog.TabIndex = 10
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.Color.Silver
        Me.cmdClose.Location = New System.Drawing.Point(400, 51)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(45, 23)
        Me.cmdClose.TabIndex = 11
        Me.cmdClose.TabStop = False
        Me.cmdClose.Text = "End"
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'cmdStart
        '
        Me.cmdStart.BackColor = System.Drawing.SystemColors.Control
        Me.cmdStart.Image = My.Resources.Resources.dsuiext_32
        Me.cmdStart.Location = New System.Drawing.Point(368, 7)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Size = New System.Drawing.Size(77, 44)
        Me.cmdStart.TabIndex = 12
        Me.cmdStart.TabStop = False
        Me.objToolTip.SetToolTip(Me.cmdStart, "[処理開始]")
        Me.cmdStart.UseVisualStyleBackColor = False
        '
        'chkMail
        '
        Me.chkMail.AutoSize = True
        Me.chkMail.Location = New System.Drawing.Point(284, 74)
        Me.chkMail.Name = "chkMail"
        Me.chkMail.Size = New System.Drawing.Size(48, 17)
        Me.chkMail.TabIndex = 13
        Me.chkMail.TabStop = False
        Me.chkMail.Text = "Mail"
        Me.chkMail.UseVisualStyleBackColor = True
        '
        'lblMessage
        '
        Me.lblMessage.BackColor = System.Drawing.Color.Yellow
        Me.lblMessage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMessage.Location = New System.Drawing.Point(70, 182)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(328, 24)
        Me.lblMessage.TabIndex = 14
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdMailSetting
        '
        Me.cmdMailSetting.BackColor = System.Drawing.Color.White
        Me.cmdMailSetting.Location = New System.Drawing.Point(338, 70)
        Me.cmdMailSetting.Name = "cmdMailSetting"
        Me.cmdMailSetting.Size = New System.Drawing.Size(26, 23)
        Me.cmdMailSetting.TabIndex = 15
        Me.cmdMailSetting.TabStop = False
        Me.cmdMailSetting.Text = "!"
        Me.objToolTip.SetToolTip(Me.cmdMailSetting, "メール設定ファイルを開く")
        Me.cmdMailSetting.UseVisualStyleBackColor = False
        '
        'cmdClear
        '
        Me.cmdClear.BackColor = System.Drawing.Color.White
        Me.cmdClear.Location = New System.Drawing.Point(12, 69)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(26, 23)
        Me.cmdClear.TabIndex = 16
        Me.cmdClear.TabStop = False
        Me.cmdClear.Text = "!!"
        Me.objToolTip.SetToolTip(Me.cmdClear, "入力値のクリア")
        Me.cmdClear.UseVisualStyleBackColor = False
        '
        'cmdMailTest
        '
        Me.cmdMailTest.BackColor = System.Drawing.Color.White
        Me.cmdMailTest.Location = New System.Drawing.Point(368, 70)
        Me.cmdMailTest.Name = "cmdMailTest"
        Me.cmdMailTest.Size = New System.Drawing.Size(26, 23)
        Me.cmdMailTest.TabIndex = 17
        Me.cmdMailTest.TabStop = False
        Me.cmdMailTest.Text = "t"
        Me.objToolTip.SetToolTip(Me.cmdMailTest, "メール送信のテスト")
        Me.cmdMailTest.UseVisualStyleBackColor = False
        '
        'frmMain
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(451, 260)
        Me.Controls.Add(Me.cmdMailTest)
        Me.Controls.Add(Me.cmdClear)
        Me.Controls.Add(Me.cmdMailSetting)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.chkMail)
        Me.Controls.Add(Me.cmdStart)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.lstLog)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lblFolderTo)
        Me.Controls.Add(Me.lblFolderFrom)
        Me.Controls.Add(Me.txtFolderTo)
        Me.Controls.Add(Me.txtFolderFrom)
        Me.Controls.Add(Me.txtFileNm)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtFolderCheck)
        Me.Controls.Add(Me.lblFolderCheck)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.Text = "garmeRenFolder"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblFolderCheck As System.Windows.Forms.Label
    Friend WithEvents txtFolderCheck As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtFileNm As System.Windows.Forms.TextBox
    Friend WithEvents txtFolderFrom As System.Windows.Forms.TextBox
    Friend WithEvents txtFolderTo As System.Windows.Forms.TextBox
    Friend WithEvents lblFolderFrom As System.Windows.Forms.Label
    Friend WithEvents lblFolderTo As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lstLog As System.Windows.Forms.ListBox
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdStart As System.Windows.Forms.Button
    Friend WithEvents chkMail As System.Windows.Forms.CheckBox
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents cmdMailSetting As System.Windows.Forms.Button
    Friend WithEvents objToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents cmdClear As System.Windows.Forms.Button
    Friend WithEvents cmdMailTest As System.Windows.Forms.Button
End Class
