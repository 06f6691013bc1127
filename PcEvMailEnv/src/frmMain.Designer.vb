<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.chkPcStartMail = New System.Windows.Forms.CheckBox()
        Me.chkPcShutdownMail = New System.Windows.Forms.CheckBox()
        Me.chkLoginMail = New System.Windows.Forms.CheckBox()
        Me.chkLogoutMail = New System.Windows.Forms.CheckBox()
        Me.chkUpdFileMail = New System.Windows.Forms.CheckBox()
        Me.txtUpdFilePath = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnUpdFilePath = New System.Windows.Forms.Button()
        Me.chkUpdFileSend = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbMailAuth = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtMailPopSvr = New System.Windows.Forms.TextBox()
        Me.txtMailPopPrt = New System.Windows.Forms.TextBox()
        Me.txtMailSmtpSvr = New System.Windows.Forms.TextBox()
        Me.txtMailUser = New System.Windows.Forms.TextBox()
        Me.txtMailPass = New System.Windows.Forms.TextBox()
        Me.txtMailFrom = New System.Windows.Forms.TextBox()
        Me.txtMailTo = New System.Windows.Forms.TextBox()
        Me.txtMailSmtpPrt = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.chkMailSmtpSSL = New System.Windows.Forms.CheckBox()
        Me.btnSet = New System.Windows.Forms.Button()
        Me.txtLicense = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtPcEvCheckTime = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.btnStop = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.dlgReadFile = New System.Windows.Forms.OpenFileDialog()
        Me.btnTraceFolder = New System.Windows.Forms.Button()
        Me.btnPcEvFolder = New System.Windows.Forms.Button()
        Me.btnMan = New System.Windows.Forms.Button()
        Me.txtStartWaitTime = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.txtExemptUser2 = New System.Windows.Forms.TextBox()
        Me.txtExemptUser1 = New System.Windows.Forms.TextBox()
        Me.txtExemptUser0 = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkPcStartMail
        '
        Me.chkPcStartMail.AutoSize = True
        Me.chkPcStartMail.Location = New System.Drawing.Point(21, 12)
        Me.chkPcStartMail.Name = "chkPcStartMail"
        Me.chkPcStartMail.Size = New System.Drawing.Size(444, 16)
        Me.chkPcStartMail.TabIndex = 0
        Me.chkPcStartMail.Text = "ＰＣ起動通知　　　(パソコンを起動した事をお知らせするメールの送信有無)"
        Me.chkPcStartMail.UseVisualStyleBackColor = True
        '
        'chkPcShutdownMail
        '
        Me.chkPcShutdownMail.AutoSize = True
        Me.chkPcShutdownMail.Location = New System.Drawing.Point(21, 34)
        Me.chkPcShutdownMail.Name = "chkPcShutdownMail"
        Me.chkPcShutdownMail.Size = New System.Drawing.Size(504, 16)
        Me.chkPcShutdownMail.TabIndex = 1
        Me.chkPcShutdownMail.Text = "ＰＣ終了通知　　　(パソコンをシャットダウンした事をお知らせするメールの送信有無)"
        Me.chkPcShutdownMail.UseVisualStyleBackColor = True
        '
        'chkLoginMail
        '
        Me.chkLoginMail.AutoSize = True
        Me.chkLoginMail.Location = New System.Drawing.Point(21, 56)
        Me.chkLoginMail.Name = "chkLoginMail"
        Me.chkLoginMail.Size = New System.Drawing.Size(516, 16)
        Me.chkLoginMail.TabIndex = 2
        Me.chkLoginMail.Text = "ログイン通知　　　(ユーザがパソコンにログオンした事をお知らせするメールの送信有無)"
        Me.chkLoginMail.UseVisualStyleBackColor = True
        '
        'chkLogoutMail
        '
        Me.chkLogoutMail.AutoSize = True
        Me.chkLogoutMail.Location = New System.Drawing.Point(21, 78)
        Me.chkLogoutMail.Name = "chkLogoutMail"
        Me.chkLogoutMail.Size = New System.Drawing.Size(540, 16)
        Me.chkLogoutMail.TabIndex = 3
        Me.chkLogoutMail.Text = "ログアウト通知　　(ユーザがパソコンからログアウトした事をお知らせするメールの送信有無" & _
            ")" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.chkLogoutMail.UseVisualStyleBackColor = True
        '
        'chkUpdFileMail
        '
        Me.chkUpdFileMail.AutoSize = True
        Me.chkUpdFileMail.Location = New System.Drawing.Point(21, 100)
        Me.chkUpdFileMail.Name = "chkUpdFileMail"
        Me.chkUpdFileMail.Size = New System.Drawing.Size(528, 16)
        Me.chkUpdFileMail.TabIndex = 4
        Me.chkUpdFileMail.Text = "ファイル更新通知　(指定のファイルが作成／更新された事をお知らせするメールの送信有無" & _
            ")" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.chkUpdFileMail.UseVisualStyleBackColor = True
        '
        'txtUpdFilePath
        '
        Me.txtUpdFilePath.AllowDrop = True
        Me.txtUpdFilePath.Location = New System.Drawing.Point(159, 120)
        Me.txtUpdFilePath.Name = "txtUpdFilePath"
        Me.txtUpdFilePath.Size = New System.Drawing.Size(559, 19)
        Me.txtUpdFilePath.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(52, 124)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(101, 12)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "ファイルＰＡＴＨ"
        '
        'btnUpdFilePath
        '
        Me.btnUpdFilePath.Location = New System.Drawing.Point(655, 141)
        Me.btnUpdFilePath.Name = "btnUpdFilePath"
        Me.btnUpdFilePath.Size = New System.Drawing.Size(63, 23)
        Me.btnUpdFilePath.TabIndex = 7
        Me.btnUpdFilePath.Text = "参照..."
        Me.btnUpdFilePath.UseVisualStyleBackColor = True
        '
        'chkUpdFileSend
        '
        Me.chkUpdFileSend.AutoSize = True
        Me.chkUpdFileSend.Location = New System.Drawing.Point(159, 145)
        Me.chkUpdFileSend.Name = "chkUpdFileSend"
        Me.chkUpdFileSend.Size = New System.Drawing.Size(108, 16)
        Me.chkUpdFileSend.TabIndex = 8
        Me.chkUpdFileSend.Text = "メール添付有無"
        Me.chkUpdFileSend.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(48, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(89, 12)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "メール認証方法"
        '
        'cmbMailAuth
        '
        Me.cmbMailAuth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMailAuth.FormattingEnabled = True
        Me.cmbMailAuth.Items.AddRange(New Object() {"POP before SMTP", "SMTP AUTH LOGIN", "SMTP AUTH CRAM-MD5", "SMTP AUTH PLAIN"})
        Me.cmbMailAuth.Location = New System.Drawing.Point(143, 17)
        Me.cmbMailAuth.Name = "cmbMailAuth"
        Me.cmbMailAuth.Size = New System.Drawing.Size(542, 20)
        Me.cmbMailAuth.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(14, 46)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(125, 12)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "メールＰＯＰ　サーバ"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(578, 46)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(65, 12)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "ポート番号"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(14, 71)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(125, 12)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "メールＳＭＴＰサーバ"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(578, 71)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(65, 12)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "ポート番号"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(14, 121)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(125, 12)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "メール認証　ユーザ名"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(14, 146)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(125, 12)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "メール認証パスワード"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 171)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(125, 12)
        Me.Label9.TabIndex = 17
        Me.Label9.Text = "送信元メールアドレス"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(12, 196)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(125, 12)
        Me.Label10.TabIndex = 18
        Me.Label10.Text = "送信先メールアドレス"
        '
        'txtMailPopSvr
        '
        Me.txtMailPopSvr.Location = New System.Drawing.Point(143, 43)
        Me.txtMailPopSvr.Name = "txtMailPopSvr"
        Me.txtMailPopSvr.Size = New System.Drawing.Size(430, 19)
        Me.txtMailPopSvr.TabIndex = 1
        '
        'txtMailPopPrt
        '
        Me.txtMailPopPrt.Location = New System.Drawing.Point(645, 43)
        Me.txtMailPopPrt.Name = "txtMailPopPrt"
        Me.txtMailPopPrt.Size = New System.Drawing.Size(40, 19)
        Me.txtMailPopPrt.TabIndex = 2
        '
        'txtMailSmtpSvr
        '
        Me.txtMailSmtpSvr.Location = New System.Drawing.Point(143, 68)
        Me.txtMailSmtpSvr.Name = "txtMailSmtpSvr"
        Me.txtMailSmtpSvr.Size = New System.Drawing.Size(430, 19)
        Me.txtMailSmtpSvr.TabIndex = 3
        '
        'txtMailUser
        '
        Me.txtMailUser.Location = New System.Drawing.Point(143, 118)
        Me.txtMailUser.Name = "txtMailUser"
        Me.txtMailUser.Size = New System.Drawing.Size(542, 19)
        Me.txtMailUser.TabIndex = 6
        '
        'txtMailPass
        '
        Me.txtMailPass.Location = New System.Drawing.Point(143, 143)
        Me.txtMailPass.Name = "txtMailPass"
        Me.txtMailPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtMailPass.Size = New System.Drawing.Size(542, 19)
        Me.txtMailPass.TabIndex = 7
        '
        'txtMailFrom
        '
        Me.txtMailFrom.Location = New System.Drawing.Point(143, 168)
        Me.txtMailFrom.Name = "txtMailFrom"
        Me.txtMailFrom.Size = New System.Drawing.Size(542, 19)
        Me.txtMailFrom.TabIndex = 8
        '
        'txtMailTo
        '
        Me.txtMailTo.Location = New System.Drawing.Point(143, 193)
        Me.txtMailTo.Name = "txtMailTo"
        Me.txtMailTo.Size = New System.Drawing.Size(542, 19)
        Me.txtMailTo.TabIndex = 9
        '
        'txtMailSmtpPrt
        '
        Me.txtMailSmtpPrt.Location = New System.Drawing.Point(645, 68)
        Me.txtMailSmtpPrt.Name = "txtMailSmtpPrt"
        Me.txtMailSmtpPrt.Size = New System.Drawing.Size(40, 19)
        Me.txtMailSmtpPrt.TabIndex = 4
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.chkMailSmtpSSL)
        Me.Panel1.Controls.Add(Me.txtMailTo)
        Me.Panel1.Controls.Add(Me.cmbMailAuth)
        Me.Panel1.Controls.Add(Me.txtMailFrom)
        Me.Panel1.Controls.Add(Me.txtMailPass)
        Me.Panel1.Controls.Add(Me.txtMailUser)
        Me.Panel1.Controls.Add(Me.txtMailSmtpSvr)
        Me.Panel1.Controls.Add(Me.txtMailPopSvr)
        Me.Panel1.Controls.Add(Me.txtMailSmtpPrt)
        Me.Panel1.Controls.Add(Me.txtMailPopPrt)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Location = New System.Drawing.Point(15, 200)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(703, 229)
        Me.Panel1.TabIndex = 11
        '
        'chkMailSmtpSSL
        '
        Me.chkMailSmtpSSL.AutoSize = True
        Me.chkMailSmtpSSL.Location = New System.Drawing.Point(143, 93)
        Me.chkMailSmtpSSL.Name = "chkMailSmtpSSL"
        Me.chkMailSmtpSSL.Size = New System.Drawing.Size(252, 16)
        Me.chkMailSmtpSSL.TabIndex = 5
        Me.chkMailSmtpSSL.Text = "SMTP SSL(セキュリティで保護された接続)"
        Me.chkMailSmtpSSL.UseVisualStyleBackColor = True
        '
        'btnSet
        '
        Me.btnSet.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnSet.Location = New System.Drawing.Point(15, 462)
        Me.btnSet.Name = "btnSet"
        Me.btnSet.Size = New System.Drawing.Size(224, 23)
        Me.btnSet.TabIndex = 13
        Me.btnSet.Text = "設定"
        Me.btnSet.UseVisualStyleBackColor = True
        '
        'txtLicense
        '
        Me.txtLicense.Location = New System.Drawing.Point(159, 437)
        Me.txtLicense.Name = "txtLicense"
        Me.txtLicense.Size = New System.Drawing.Size(559, 19)
        Me.txtLicense.TabIndex = 12
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(64, 440)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(89, 12)
        Me.Label11.TabIndex = 30
        Me.Label11.Text = "ライセンスキー"
        '
        'txtPcEvCheckTime
        '
        Me.txtPcEvCheckTime.Location = New System.Drawing.Point(518, 171)
        Me.txtPcEvCheckTime.Name = "txtPcEvCheckTime"
        Me.txtPcEvCheckTime.Size = New System.Drawing.Size(200, 19)
        Me.txtPcEvCheckTime.TabIndex = 10
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(387, 174)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(125, 12)
        Me.Label12.TabIndex = 32
        Me.Label12.Text = "ＰＣ状況確認間隔(秒)"
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(255, 462)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(224, 23)
        Me.btnStart.TabIndex = 14
        Me.btnStart.Text = "サービス開始"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'btnStop
        '
        Me.btnStop.Location = New System.Drawing.Point(494, 462)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(224, 23)
        Me.btnStop.TabIndex = 15
        Me.btnStop.Text = "サービス停止"
        Me.btnStop.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 1000
        '
        'btnTraceFolder
        '
        Me.btnTraceFolder.Location = New System.Drawing.Point(494, 491)
        Me.btnTraceFolder.Name = "btnTraceFolder"
        Me.btnTraceFolder.Size = New System.Drawing.Size(224, 23)
        Me.btnTraceFolder.TabIndex = 18
        Me.btnTraceFolder.Text = "エラーログフォルダ"
        Me.btnTraceFolder.UseVisualStyleBackColor = True
        '
        'btnPcEvFolder
        '
        Me.btnPcEvFolder.Location = New System.Drawing.Point(255, 491)
        Me.btnPcEvFolder.Name = "btnPcEvFolder"
        Me.btnPcEvFolder.Size = New System.Drawing.Size(224, 23)
        Me.btnPcEvFolder.TabIndex = 17
        Me.btnPcEvFolder.Text = "ＰＣ状況ログフォルダ"
        Me.btnPcEvFolder.UseVisualStyleBackColor = True
        '
        'btnMan
        '
        Me.btnMan.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnMan.Location = New System.Drawing.Point(15, 491)
        Me.btnMan.Name = "btnMan"
        Me.btnMan.Size = New System.Drawing.Size(224, 23)
        Me.btnMan.TabIndex = 16
        Me.btnMan.Text = "マニュアル表示"
        Me.btnMan.UseVisualStyleBackColor = True
        '
        'txtStartWaitTime
        '
        Me.txtStartWaitTime.Location = New System.Drawing.Point(159, 171)
        Me.txtStartWaitTime.Name = "txtStartWaitTime"
        Me.txtStartWaitTime.Size = New System.Drawing.Size(200, 19)
        Me.txtStartWaitTime.TabIndex = 9
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(28, 174)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(125, 12)
        Me.Label13.TabIndex = 34
        Me.Label13.Text = "ＰＣ起動安定時間(秒)"
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.txtExemptUser2)
        Me.Panel2.Controls.Add(Me.txtExemptUser1)
        Me.Panel2.Controls.Add(Me.txtExemptUser0)
        Me.Panel2.Controls.Add(Me.Label14)
        Me.Panel2.Location = New System.Drawing.Point(562, 12)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(156, 101)
        Me.Panel2.TabIndex = 5
        '
        'txtExemptUser2
        '
        Me.txtExemptUser2.Location = New System.Drawing.Point(5, 70)
        Me.txtExemptUser2.Name = "txtExemptUser2"
        Me.txtExemptUser2.Size = New System.Drawing.Size(144, 19)
        Me.txtExemptUser2.TabIndex = 3
        '
        'txtExemptUser1
        '
        Me.txtExemptUser1.Location = New System.Drawing.Point(5, 48)
        Me.txtExemptUser1.Name = "txtExemptUser1"
        Me.txtExemptUser1.Size = New System.Drawing.Size(144, 19)
        Me.txtExemptUser1.TabIndex = 2
        '
        'txtExemptUser0
        '
        Me.txtExemptUser0.Location = New System.Drawing.Point(5, 27)
        Me.txtExemptUser0.Name = "txtExemptUser0"
        Me.txtExemptUser0.Size = New System.Drawing.Size(144, 19)
        Me.txtExemptUser0.TabIndex = 1
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(3, 11)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(149, 12)
        Me.Label14.TabIndex = 0
        Me.Label14.Text = "通知対象外ログインユーザ"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(736, 527)
        Me.Controls.Add(Me.txtStartWaitTime)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.btnMan)
        Me.Controls.Add(Me.btnTraceFolder)
        Me.Controls.Add(Me.btnPcEvFolder)
        Me.Controls.Add(Me.btnStop)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.txtPcEvCheckTime)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.txtLicense)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.chkUpdFileSend)
        Me.Controls.Add(Me.btnUpdFilePath)
        Me.Controls.Add(Me.txtUpdFilePath)
        Me.Controls.Add(Me.btnSet)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chkUpdFileMail)
        Me.Controls.Add(Me.chkLogoutMail)
        Me.Controls.Add(Me.chkLoginMail)
        Me.Controls.Add(Me.chkPcShutdownMail)
        Me.Controls.Add(Me.chkPcStartMail)
        Me.Controls.Add(Me.Panel2)
        Me.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ＰＣ状況メール通知(PcEvMail)"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkPcStartMail As System.Windows.Forms.CheckBox
    Friend WithEvents chkPcShutdownMail As System.Windows.Forms.CheckBox
    Friend WithEvents chkLoginMail As System.Windows.Forms.CheckBox
    Friend WithEvents chkLogoutMail As System.Windows.Forms.CheckBox
    Friend WithEvents chkUpdFileMail As System.Windows.Forms.CheckBox
    Friend WithEvents txtUpdFilePath As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnUpdFilePath As System.Windows.Forms.Button
    Friend WithEvents chkUpdFileSend As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbMailAuth As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtMailPopSvr As System.Windows.Forms.TextBox
    Friend WithEvents txtMailPopPrt As System.Windows.Forms.TextBox
    Friend WithEvents txtMailSmtpSvr As System.Windows.Forms.TextBox
    Friend WithEvents txtMailUser As System.Windows.Forms.TextBox
    Friend WithEvents txtMailPass As System.Windows.Forms.TextBox
    Friend WithEvents txtMailFrom As System.Windows.Forms.TextBox
    Friend WithEvents txtMailTo As System.Windows.Forms.TextBox
    Friend WithEvents txtMailSmtpPrt As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnSet As System.Windows.Forms.Button
    Friend WithEvents txtLicense As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtPcEvCheckTime As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents btnStop As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents dlgReadFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnTraceFolder As System.Windows.Forms.Button
    Friend WithEvents btnPcEvFolder As System.Windows.Forms.Button
    Friend WithEvents btnMan As System.Windows.Forms.Button
    Friend WithEvents txtStartWaitTime As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents txtExemptUser2 As System.Windows.Forms.TextBox
    Friend WithEvents txtExemptUser1 As System.Windows.Forms.TextBox
    Friend WithEvents txtExemptUser0 As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents chkMailSmtpSSL As System.Windows.Forms.CheckBox

End Class
