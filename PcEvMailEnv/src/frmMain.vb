Imports System.Threading
Imports System.IO
Imports System.ServiceProcess
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Security.Permissions
Imports System.Security.Principal
Imports Microsoft.Win32

''' <summary>
''' Settings window for the PcEvMail service. It loads the environment settings held by clsEnv into
''' the controls, checks them and writes them back when the set button is used, and warns about
''' unsaved edits on close. It also starts, stops and polls the service named "PcEvMail" through
''' ServiceController. The mail password and the license value are stored either as plain text or as
''' "***" followed by the clsCriptDes3 form. Every reader here strips that prefix and reverses the
''' encoding before comparing or showing the value.
''' </summary>
Public Class frmMain

    ''' <summary>
    ''' Shared caption used as the title of every message box. During load it is also combined with
    ''' the file's product version to form the window text.
    ''' </summary>
    Private Shared ProgTitle As String = "ＰＣ状況メール通知(PcEvMail)"

    '/*==========================================================================*/
    '/* 機能：メインフォームロード処理                                           */
    '/*--------------------------------------------------------------------------*/
    '/* 機能                                                                     */
    '/*     メインフォームロード処理                                             */
    '/* 処理                                                                     */
    '/*                                                                          */
    '/* 備考                                                                     */
    '/*                                                                          */
    '/*==========================================================================*/
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '関数名取得
        Dim st As New StackTrace(False)
        ' Frame 0 of a fresh stack trace is this method itself, so FuncName gets the declaring
        ' class's full name and MethodName gets the handler name. The two are joined as
        ' "Class.Method" for the error log and dialog, and the same pair is built at the top of
        ' most handlers below.
        Dim FuncName As String = st.GetFrame(0).GetMethod.ReflectedType.FullName
        Dim MethodName As String = st.GetFrame(0).GetMethod.Name
        '変数宣言
        Dim fileVersionInfo As System.Diagnostics.FileVersionInfo
        Dim principal As WindowsPrincipal
        ' Working copy of the stored password, replaced by its decoded form only when the stored
        ' text carries the three-asterisk prefix.
        Dim vpass As String
        ' Working copy of the stored license value, handled with the same prefix rule as the
        ' password.
        Dim vdate As String
        ' Any exception in the steps below is logged and shown by SystemError. The form then opens
        ' with only the controls that were filled before the failure.
        Try
            'バージョン取得
            fileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo( _
                    System.Reflection.Assembly.GetExecutingAssembly.Location)
            ' The product version is read from the version resource of the running assembly file.
            Me.Text = frmMain.ProgTitle & " (Ver." & fileVersionInfo.ProductVersion & ")"

            '**********************************************
            '*実行権限チェック
            '**********************************************
            With AppDomain.CurrentDomain
                'WindowsPrincipal設定
                .SetPrincipalPolicy(PrincipalPolicy.WindowsPrincipal)
            End With
            ' The cast to WindowsPrincipal works because the principal policy was switched just
            ' before; under the default policy the thread principal is not a WindowsPrincipal. If
            ' the user is not in the built-in Administrators role, a warning is shown and End
            ' terminates the application at once, so no setting is read or shown.
            principal = CType(System.Threading.Thread.CurrentPrincipal, WindowsPrincipal)

            ' Windowsビルドインロールとして管理者ロールの情報を持っているか？
            If principal.IsInRole(WindowsBuiltInRole.Administrator) = False Then

                ' 管理者ロールを持っていない場合（管理者権限を持っていない）
                System.Windows.Forms.MessageBox.Show("管理者権限で実行してください。", _
                            frmMain.ProgTitle, _
                            System.Windows.Forms.MessageBoxButtons.OK, _
                            System.Windows.Forms.MessageBoxIcon.Exclamation)
                'アプリケーションを終了
                End

            End If

            '環境設定ファイル読込
            clsEnv.initialize()

            'ＰＣ起動安定時間(秒)
            txtStartWaitTime.Text = clsEnv.Fields.StartWaitTime
            'ＰＣ状況確認間隔(秒)
            txtPcEvCheckTime.Text = clsEnv.Fields.PcEvCheckTime
            'ＰＣ起動通知
            chkPcStartMail.Checked = clsEnv.Fields.PcStartMail
            'ＰＣ終了通知
            chkPcShutdownMail.Checked = clsEnv.Fields.PcShutdownMail
            'ログイン通知
            chkLoginMail.Checked = clsEnv.Fields.LoginMail
            'ログアウト通知
            chkLogoutMail.Checked = clsEnv.Fields.LogoutMail
            '通知対象外ログインユーザ
            If UBound(clsEnv.Fields.ExemptUser) >= 0 Then txtExemptUser0.Text = clsEnv.Fields.ExemptUser(0)
            ' ExemptUser may hold fewer than three entries, so each textbox is filled only when
            ' its index is within the array's upper bound. An array of two entries leaves the
            ' third box empty, and an empty array (upper bound -1) fills none.
            If UBound(clsEnv.Fields.ExemptUser) >= 1 Then txtExemptUser1.Text = clsEnv.Fields.ExemptUser(1)
            If UBound(clsEnv.Fields.ExemptUser) >= 2 Then txtExemptUser2.Text = clsEnv.Fields.ExemptUser(2)
            'ファイル更新通知
            chkUpdFileMail.Checked = clsEnv.Fields.UpdFileMail
            'ファイル通知用ファイルＰＡＴＨ
            txtUpdFilePath.Text = clsEnv.Fields.UpdFilePath
            'メール添付有無
            chkUpdFileSend.Checked = clsEnv.Fields.UpdFileSend
            'メール認証方法
            cmbMailAuth.Text = ""
            ' Only these four exact strings restore the combo text. Any other stored value,
            ' including one that differs in case or has extra text, leaves the combo blank.
            If clsEnv.Fields.MailAuth = "POP before SMTP" Then
                cmbMailAuth.Text = "POP before SMTP"
            ElseIf clsEnv.Fields.MailAuth = "SMTP AUTH LOGIN" Then
                cmbMailAuth.Text = "SMTP AUTH LOGIN"
            ElseIf clsEnv.Fields.MailAuth = "SMTP AUTH CRAM-MD5" Then
                cmbMailAuth.Text = "SMTP AUTH CRAM-MD5"
            ElseIf clsEnv.Fields.MailAuth = "SMTP AUTH PLAIN" Then
                cmbMailAuth.Text = "SMTP AUTH PLAIN"
            End If
            'メールＰＯＰ　サーバ
            txtMailPopSvr.Text = clsEnv.Fields.MailPopSvr
            'メールＰＯＰ　ポート番号
            txtMailPopPrt.Text = clsEnv.Fields.MailPopPrt
            'メールＳＭＴＰサーバ
            txtMailSmtpSvr.Text = clsEnv.Fields.MailSmtpSvr
            'メールＳＭＴＰ　ポート番号
            txtMailSmtpPrt.Text = clsEnv.Fields.MailSmtpPrt
            'ＳＭＴＰＳＳＬ
            chkMailSmtpSSL.Checked = clsEnv.Fields.MailSmtpSSL
            'メール認証　ユーザ名
            txtMailUser.Text = clsEnv.Fields.MailUser
            '送信先メールアドレス
            txtMailTo.Text = clsEnv.Fields.MailTo
            '送信元メールアドレス
            txtMailFrom.Text = clsEnv.Fields.MailFrom
            'メール認証パスワード
            vpass = clsEnv.Fields.MailPass
            ' The password is decoded only when it starts with "***" and has something after it.
            ' For "***xyz" the prefix is dropped and "xyz" is passed to CryptDesStrs with False,
            ' the direction that reverses the stored form. A value without the prefix, or exactly
            ' "***", is shown as stored.
            If vpass.IndexOf("***") = 0 And vpass.Length > 3 Then
                vpass = vpass.Substring(3)
                ' The same key string is passed to every encode and decode call in this class.
                ' Values written by one call are only readable by another that uses the same key.
                vpass = clsCriptDes3.CryptDesStrs(vpass, False, "20050530")
            End If
            ' The textbox holds the decoded password, so the close handler and the set button both
            ' compare and save the plain value.
            txtMailPass.Text = vpass

            'ライセンスキー
            vdate = clsEnv.Fields.VersionDate2
            ' The license value follows the same prefix-and-decode rule as the password.
            If vdate.IndexOf("***") = 0 And vdate.Length > 3 Then
                vdate = vdate.Substring(3)
                vdate = clsCriptDes3.CryptDesStrs(vdate, False, "20050530")
            End If
            ' There are three outcomes. If the decoded value equals the accepted license text, it
            ' is shown in the license box. If it equals the digit string of the numeric literal on
            ' the ElseIf, it is replaced by the current time, encoded and written back. Any other
            ' value leaves the license box empty, which the close and set handlers treat as no
            ' license entry.
            If vdate = "PcEvMail@RalroLin" Then
                txtLicense.Text = vdate
            ElseIf vdate = "" & 20090701010203 Then
                ' The replacement timestamp uses the pattern year/month/day hour:minute:second
                ' with a 24-hour clock and slashes, so it can never again equal the all-digit
                ' string tested above.
                vdate = Now.ToString("yyyy/MM/dd HH:mm:ss")
                ' The stored form gets the "***" prefix so the next load decodes it. serialize
                ' writes the settings file at once, so a later load no longer takes this branch.
                clsEnv.Fields.VersionDate2 = "***" & clsCriptDes3.CryptDesStrs(vdate, True, "20050530")
                clsEnv.serialize()
            End If

            'サービス状態表示
            Call Timer1_Tick(Nothing, Nothing)

        Catch ex As Exception
            '例外発生時
            Call SystemError(FuncName & "." & MethodName, ex)
        End Try
    End Sub

    '/*==========================================================================*/
    '/* 機能：メインフォームクロウズイング処理                                   */
    '/*--------------------------------------------------------------------------*/
    '/* 機能                                                                     */
    '/*     メインフォームクロウズイング処理                                     */
    '/* 処理                                                                     */
    '/*                                                                          */
    '/* 備考                                                                     */
    '/*                                                                          */
    '/*==========================================================================*/
    Private Sub frmMain_FormClosing(ByVal sender As System.Object, _
                ByVal e As System.Windows.Forms.FormClosingEventArgs) _
                Handles Me.FormClosing

        ' Set to True as soon as any control differs from the settings clsEnv holds; a single
        ' difference is enough to ask for confirmation.
        Dim vchg As Boolean
        Dim t_pass As String
        Dim t_date As String

        ' If any comparison throws, the error is logged without a dialog and the form closes,
        ' because Cancel is never set on that path.
        Try
            ' Each control is compared with the values clsEnv holds now, which is the last loaded
            ' or saved state, so edits already saved by the set button no longer count as changes.
            ' The auth method is compared by substring. Text such as "SMTP AUTH LOGIN(x)" still
            ' contains a saved "SMTP AUTH LOGIN" and is not flagged, and an empty saved method
            ' matches any text.
            vchg = False
            'ＰＣ起動安定時間(秒)
            If Val(txtStartWaitTime.Text) <> clsEnv.Fields.StartWaitTime Then vchg = True
            'ＰＣ状況確認間隔(秒)
            If Val(txtPcEvCheckTime.Text) <> clsEnv.Fields.PcEvCheckTime Then vchg = True
            'ＰＣ起動
            If chkPcStartMail.Checked <> clsEnv.Fields.PcStartMail Then vchg = True
            'ＰＣ終了
            If chkPcShutdownMail.Checked <> clsEnv.Fields.PcShutdownMail Then vchg = True
            'ログイン
            If chkLoginMail.Checked <> clsEnv.Fields.LoginMail Then vchg = True
            'ログアウト
            If chkLogoutMail.Checked <> clsEnv.Fields.LogoutMail Then vchg = True
            '通知対象外ログインユーザ
            If UBound(clsEnv.Fields.ExemptUser) >= 0 Then
                ' Only slots present in the stored array are compared; a box whose slot does not
                ' exist in the array is not checked.
                If txtExemptUser0.Text <> clsEnv.Fields.ExemptUser(0) Then vchg = True
            End If
            If UBound(clsEnv.Fields.ExemptUser) >= 1 Then
                If txtExemptUser1.Text <> clsEnv.Fields.ExemptUser(1) Then vchg = True
            End If
            If UBound(clsEnv.Fields.ExemptUser) >= 2 Then
                If txtExemptUser2.Text <> clsEnv.Fields.ExemptUser(2) Then vchg = True
            End If
            'ファイル更新通知
            If chkUpdFileMail.Checked <> clsEnv.Fields.UpdFileMail Then vchg = True
            'ファイル通知
            If txtUpdFilePath.Text <> clsEnv.Fields.UpdFilePath Then vchg = True
            'メール添付有無
            If chkUpdFileSend.Checked <> clsEnv.Fields.UpdFileSend Then vchg = True
            'メール認証方法
            If (cmbMailAuth.Text.IndexOf(clsEnv.Fields.MailAuth) < 0) Then vchg = True
            'メールＰＯＰ　サーバ
            If txtMailPopSvr.Text <> clsEnv.Fields.MailPopSvr Then vchg = True
            'メールＰＯＰ　ポート番号
            If txtMailPopPrt.Text <> clsEnv.Fields.MailPopPrt Then vchg = True
            'メールＳＭＴＰサーバ
            If txtMailSmtpSvr.Text <> clsEnv.Fields.MailSmtpSvr Then vchg = True
            'メールＳＭＴＰ　ポート番号
            If txtMailSmtpPrt.Text <> clsEnv.Fields.MailSmtpPrt Then vchg = True
            'ＳＭＴＰＳＳＬ
            If chkMailSmtpSSL.Checked <> clsEnv.Fields.MailSmtpSSL Then vchg = True
            'メール認証　ユーザ名
            If txtMailUser.Text <> clsEnv.Fields.MailUser Then vchg = True
            '送信先メールアドレス
            If txtMailTo.Text <> clsEnv.Fields.MailTo Then vchg = True
            '送信元メールアドレス
            If txtMailFrom.Text <> clsEnv.Fields.MailFrom Then vchg = True
            'メール認証パスワード
            t_pass = clsEnv.Fields.MailPass
            ' The stored password is decoded with the same prefix rule as at load, so the
            ' comparison is between plain texts.
            If t_pass.IndexOf("***") = 0 And t_pass.Length > 3 Then
                t_pass = t_pass.Substring(3)
                t_pass = clsCriptDes3.CryptDesStrs(t_pass, False, "20050530")
            End If
            If txtMailPass.Text <> t_pass Then vchg = True
            'ライセンスキー
            t_date = clsEnv.Fields.VersionDate2
            ' The stored license is decoded the same way before it is compared with the license
            ' box.
            If t_date.IndexOf("***") = 0 And t_date.Length > 3 Then
                t_date = t_date.Substring(3)
                t_date = clsCriptDes3.CryptDesStrs(t_date, False, "20050530")
            End If
            ' The license counts as changed only when the box is non-empty and differs from the
            ' decoded stored value. Clearing the box never triggers the prompt, which matches the
            ' set button: it leaves the stored license untouched when the box is empty.
            If Not (txtLicense.Text = t_date) _
                And Not (txtLicense.Text = "") Then vchg = True
            ' The prompt defaults to No (the second button). No cancels the close and keeps the
            ' form open with its edits; Yes lets it close and drops them, since nothing is saved
            ' here.
            If vchg = True Then
                If MessageBox.Show("変更をキャンセルし終了しますか？　　", _
                            frmMain.ProgTitle, _
                            MessageBoxButtons.YesNo, _
                            MessageBoxIcon.Question, _
                            MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then

                    '「いいえ」の時は、フォームを閉じない
                    e.Cancel = True
                    Exit Sub
                End If
            End If

        Catch ex As Exception
            '例外発生時
            Call SystemError(System.Reflection.MethodBase.GetCurrentMethod().Name, ex, False)
        End Try
    End Sub

    '/*==========================================================================*/
    '/* 機能：メインフォームクロウズド処理                                       */
    '/*--------------------------------------------------------------------------*/
    '/* 機能                                                                     */
    '/*     メインフォームクロウズド処理                                         */
    '/* 処理                                                                     */
    '/*                                                                          */
    '/* 備考                                                                     */
    '/*                                                                          */
    '/*==========================================================================*/
    Private Sub frmMain_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        '関数名取得
        Dim st As New StackTrace(False)
        Dim FuncName As String = st.GetFrame(0).GetMethod.ReflectedType.FullName
        Dim MethodName As String = st.GetFrame(0).GetMethod.Name
        Try

        Catch ex As Exception
            '例外発生時
            Call SystemError(FuncName & "." & MethodName, ex)
        End Try
    End Sub

    '/*==========================================================================*/
    '/* 機能：設定ボタンクリック処理                                             */
    '/*--------------------------------------------------------------------------*/
    '/* 機能                                                                     */
    '/*     設定ボタンクリック処理                                               */
    '/* 処理                                                                     */
    '/*                                                                          */
    '/* 備考                                                                     */
    '/*                                                                          */
    '/*==========================================================================*/
    Private Sub btnSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSet.Click
        '関数名取得
        Dim st As New StackTrace(False)
        Dim FuncName As String = st.GetFrame(0).GetMethod.ReflectedType.FullName
        Dim MethodName As String = st.GetFrame(0).GetMethod.Name
        ' Encoded password as returned by CryptDesStrs, held until the round-trip check passes.
        Dim vparam As String
        '変数宣言
        Dim vpos As Integer
        ' Starts as Nothing so the Finally block can tell whether a controller was created before
        ' any exception.
        Dim sc As ServiceController = Nothing
        ' Encoded license value, held until its round-trip check passes.
        Dim outval As String
        ' Decoded result of a round-trip check, reused for the password and then the license.
        Dim cryptval As String
        ' Validation runs field by field in the order below. The first failure shows its message,
        ' moves focus to that control and returns before anything is confirmed or written, so a
        ' save needs every check to pass.
        Try
            'ＰＣ起動安定時間(秒)
            If Val(txtStartWaitTime.Text) <= 0 Then
                ' Val reads the leading number of the text and gives 0 for blank or non-numeric
                ' input. So "", "abc", "0" and "-5" are all rejected here, while "12abc" passes as
                ' 12.
                MessageBox.Show("ＰＣ起動安定時間(秒)が小さすぎます。　", _
                            frmMain.ProgTitle, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
                txtStartWaitTime.Focus()
                Exit Sub
            End If
            'ＰＣ状況確認間隔(秒)
            If Val(txtPcEvCheckTime.Text) <= 0 Then
                ' The check interval follows the same rule: it must parse to a positive number.
                MessageBox.Show("ＰＣ状況確認間隔(秒)が小さすぎます。　", _
                            frmMain.ProgTitle, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
                txtPcEvCheckTime.Focus()
                Exit Sub
            End If
            'ファイル更新通知
            If chkUpdFileMail.Checked = True Then
                ' The file path is required only when file update mail is enabled. Its existence
                ' is not checked here.
                If txtUpdFilePath.Text = "" Then
                    MessageBox.Show("ファイル更新通知用ファイルＰＡＴＨが入力されていません。　", _
                                frmMain.ProgTitle, _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error)
                    txtUpdFilePath.Focus()
                    Exit Sub
                End If
            End If
            'メールＰＯＰ　サーバ
            If cmbMailAuth.Text = "POP before SMTP" Then
                ' The POP server and port are required only for the exact method "POP before
                ' SMTP", which is also the only method that enables those boxes.
                If txtMailPopSvr.Text = "" Then
                    MessageBox.Show("メールＰＯＰサーバが入力されていません。　", _
                                frmMain.ProgTitle, _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error)
                    txtMailPopSvr.Focus()
                    Exit Sub
                End If
            End If
            'メールＰＯＰ　ポート番号
            If cmbMailAuth.Text = "POP before SMTP" Then
                If txtMailPopPrt.Text = "" Then
                    MessageBox.Show("メールＰＯＰポート番号が入力されていません。　", _
                                frmMain.ProgTitle, _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error)
                    txtMailPopPrt.Focus()
                    Exit Sub
                End If
            End If
            'メールＳＭＴＰサーバ
            If txtMailSmtpSvr.Text = "" Then
                ' The SMTP server, SMTP port, user name, password and both addresses are required
                ' for every auth method. Each is checked only for being non-empty, so a
                ' non-numeric port text passes.
                MessageBox.Show("メールＳＭＴＰサーバが入力されていません。　", _
                            frmMain.ProgTitle, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
                txtMailSmtpSvr.Focus()
                Exit Sub
            End If
            'メールＳＭＴＰ　ポート番号
            If txtMailSmtpPrt.Text = "" Then
                MessageBox.Show("メールＳＭＴＰポート番号が入力されていません。　", _
                            frmMain.ProgTitle, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
                txtMailSmtpPrt.Focus()
                Exit Sub
            End If
            'メール認証　ユーザ名
            If txtMailUser.Text = "" Then
                MessageBox.Show("メール認証ユーザ名が入力されていません。　", _
                            frmMain.ProgTitle, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
                txtMailUser.Focus()
                Exit Sub
            End If
            'メール認証パスワード
            If txtMailPass.Text = "" Then
                MessageBox.Show("メール認証パスワードが入力されていません。　", _
                            frmMain.ProgTitle, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
                txtMailPass.Focus()
                Exit Sub
            End If
            '送信元メールアドレス
            If txtMailFrom.Text = "" Then
                MessageBox.Show("送信元メールアドレスが入力されていません。　", _
                            frmMain.ProgTitle, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
                txtMailFrom.Focus()
                Exit Sub
            End If
            '送信先メールアドレス
            If txtMailTo.Text = "" Then
                MessageBox.Show("送信先メールアドレスが入力されていません。　", _
                            frmMain.ProgTitle, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
                txtMailTo.Focus()
                Exit Sub
            End If
            'ライセンスキー
            If txtLicense.Text <> "" Then
                ' A license entry is optional, but a non-empty one must equal the accepted text
                ' exactly, including case.
                If txtLicense.Text <> "PcEvMail@RalroLin" Then
                    MessageBox.Show("ライセンスキーが誤っています。　", _
                                frmMain.ProgTitle, _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error)
                    txtLicense.Focus()
                    Exit Sub
                End If
            End If

            '設定確認
            If MessageBox.Show("設定しますが宜しいですか？　", _
                        frmMain.ProgTitle, _
                        MessageBoxButtons.YesNo, _
                        MessageBoxIcon.Question, _
                        MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                '「いいえ」の時は、処理終了
                Exit Sub
            End If
            ' DoEvents handles pending window messages so the area under the closed confirmation
            ' dialog repaints before the save work begins. The numeric fields are then stored as
            ' CInt(Val(text)), which rounds halves to even: "2.5" becomes 2 and "3.5" becomes 4.
            Application.DoEvents()

            'ＰＣ起動安定時間(秒)
            clsEnv.Fields.StartWaitTime = CInt(Val(txtStartWaitTime.Text))
            'ＰＣ状況確認間隔(秒)
            clsEnv.Fields.PcEvCheckTime = CInt(Val(txtPcEvCheckTime.Text))
            'ＰＣ起動通知
            clsEnv.Fields.PcStartMail = chkPcStartMail.Checked
            'ＰＣ終了通知
            clsEnv.Fields.PcShutdownMail = chkPcShutdownMail.Checked
            'ログイン通知
            clsEnv.Fields.LoginMail = chkLoginMail.Checked
            'ログアウト通知
            clsEnv.Fields.LogoutMail = chkLogoutMail.Checked
            '通知対象外ログインユーザ
            If UBound(clsEnv.Fields.ExemptUser) < 2 Then
                ' The stored list is grown to three slots (upper bound 2) with Preserve before the
                ' three boxes are written, so existing entries survive. A longer array keeps its
                ' entries beyond index 2 unchanged.
                ReDim Preserve clsEnv.Fields.ExemptUser(2)
            End If
            ' An empty box is stored as an empty string rather than removing its slot, so after a
            ' save the array has at least three entries.
            clsEnv.Fields.ExemptUser(0) = txtExemptUser0.Text
            clsEnv.Fields.ExemptUser(1) = txtExemptUser1.Text
            clsEnv.Fields.ExemptUser(2) = txtExemptUser2.Text
            'ファイル更新通知
            clsEnv.Fields.UpdFileMail = chkUpdFileMail.Checked
            'メール添付有無
            clsEnv.Fields.UpdFileSend = chkUpdFileSend.Checked
            'メール認証方法
            vpos = cmbMailAuth.Text.IndexOf("(")
            ' Text from the first opening parenthesis onward is dropped from the saved method:
            ' "SMTP AUTH PLAIN(note)" has "(" at index 15 and saves "SMTP AUTH PLAIN". When "(" is
            ' absent (IndexOf gives -1) or is the first character (index 0), the whole text is
            ' saved.
            If vpos > 0 Then
                clsEnv.Fields.MailAuth = cmbMailAuth.Text.Substring(0, vpos)
            Else
                clsEnv.Fields.MailAuth = cmbMailAuth.Text
            End If
            ' Re-runs the enable rule for the POP boxes after the method is stored, passing
            ' Nothing arguments that the handler ignores.
            cmbMailAuth_SelectedIndexChanged(Nothing, Nothing)
            'メールＰＯＰ　サーバ
            clsEnv.Fields.MailPopSvr = txtMailPopSvr.Text
            'メールＰＯＰ　ポート番号
            clsEnv.Fields.MailPopPrt = txtMailPopPrt.Text
            'メールＳＭＴＰサーバ
            clsEnv.Fields.MailSmtpSvr = txtMailSmtpSvr.Text
            'メールＳＭＴＰ　ポート番号
            clsEnv.Fields.MailSmtpPrt = txtMailSmtpPrt.Text
            'ＳＭＴＰＳＳＬ
            clsEnv.Fields.MailSmtpSSL = chkMailSmtpSSL.Checked
            'メール認証　ユーザ名
            clsEnv.Fields.MailUser = txtMailUser.Text
            'メール認証パスワード
            clsEnv.Fields.MailPass = txtMailPass.Text
            '送信先メールアドレス
            clsEnv.Fields.MailTo = txtMailTo.Text
            '送信元メールアドレス
            clsEnv.Fields.MailFrom = txtMailFrom.Text

            ' The watched file's baseline is reset only when the path actually changed.
            ' UpdFileDate is cleared, then set to the file's last write time as a 14-digit
            ' "yyyyMMddHHmmss" string if the file exists; a missing file leaves it empty. Saving
            ' the same path again keeps the earlier baseline.
            If clsEnv.Fields.UpdFilePath <> txtUpdFilePath.Text Then
                'ファイル更新通知用ファイルＰＡＴＨ取得
                clsEnv.Fields.UpdFilePath = txtUpdFilePath.Text
                'ファイル更新日時クリア
                clsEnv.Fields.UpdFileDate = ""
                '存在チェック
                If clsEnv.Fields.UpdFilePath <> "" Then
                    If File.Exists(clsEnv.Fields.UpdFilePath) Then
                        'ファイル更新日時を取得
                        clsEnv.Fields.UpdFileDate = _
                            File.GetLastWriteTime(clsEnv.Fields.UpdFilePath).ToString("yyyyMMddHHmmss")
                    End If
                End If
            End If

            'パスワード暗号化
            If clsEnv.Fields.MailPass <> "" Then
                ' The password, already stored as typed, is replaced by "***" plus the encoded
                ' form only if encoding returns text and decoding that text gives back the exact
                ' password. Otherwise the plain value stays in the settings, and the load and
                ' close handlers still read it, since they decode only prefixed values.
                vparam = clsCriptDes3.CryptDesStrs(clsEnv.Fields.MailPass, True, "20050530")
                '暗号化判定
                If vparam <> "" Then
                    cryptval = clsCriptDes3.CryptDesStrs(vparam, False, "20050530")
                    If cryptval = clsEnv.Fields.MailPass Then
                        clsEnv.Fields.MailPass = "***" & vparam
                    End If
                End If
            End If

            'バージョン日付キー暗号化
            If txtLicense.Text <> "" Then
                ' The license follows the same pattern: it is stored as typed first and swapped
                ' for the prefixed encoded form only after a matching round trip. An empty box
                ' skips this block, so the previously stored value is kept, including a timestamp
                ' written at load.
                clsEnv.Fields.VersionDate2 = txtLicense.Text
                outval = clsCriptDes3.CryptDesStrs(txtLicense.Text, True, "20050530")
                '暗号化判定
                If outval <> "" Then
                    cryptval = clsCriptDes3.CryptDesStrs(outval, False, "20050530")
                    If cryptval = txtLicense.Text Then
                        clsEnv.Fields.VersionDate2 = "***" & outval
                    End If
                End If
            End If

            '環境設定ファイル書込
            clsEnv.serialize()

            'サービスコントロールオブジェクト生成
            sc = New ServiceController("PcEvMail")
            ' Settings are serialized before the service is touched. A running service gets a
            ' pause request, one second of waiting and a continue request; a service in any other
            ' state gets no request. If pause or continue throws, SystemError reports it after the
            ' file is already written, and the success message is skipped.
            If sc.Status = ServiceControllerStatus.Running Then
                sc.Pause()
                ' Sleep blocks the UI thread for 1000 ms between the two control requests, so the
                ' form does not respond during that time.
                System.Threading.Thread.Sleep(1000)
                sc.Continue()
            End If
            ' Reached only after the settings were written and any service requests returned
            ' without an exception.
            MessageBox.Show("設定しました。　", _
                        frmMain.ProgTitle, _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Information)

        Catch ex As Exception
            '例外発生時
            Call SystemError(FuncName & "." & MethodName, ex)
        Finally
            'サービスコントロールオブジェクト解放
            If sc IsNot Nothing Then sc.Close()
        End Try
    End Sub

    '/*==========================================================================*/
    '/* 機能：ファイル更新通知用ファイルＰＡＴＨ参照ボタンクリック処理           */
    '/*--------------------------------------------------------------------------*/
    '/* 機能                                                                     */
    '/*     ファイル更新通知用ファイルＰＡＴＨ参照ボタンクリック処理             */
    '/* 処理                                                                     */
    '/*                                                                          */
    '/* 備考                                                                     */
    '/*                                                                          */
    '/*==========================================================================*/
    Private Sub btnUpdFilePath_Click(ByVal sender As System.Object, _
                ByVal e As System.EventArgs) Handles btnUpdFilePath.Click
        '関数名取得
        Dim st As New StackTrace(False)
        Dim FuncName As String = st.GetFrame(0).GetMethod.ReflectedType.FullName
        Dim MethodName As String = st.GetFrame(0).GetMethod.Name
        '例外キャッチ
        Try
            ' An empty or malformed path in the box can make GetDirectoryName or GetFileName
            ' throw. The inner Try discards that so the dialog still opens, just without a preset
            ' folder or name.
            Try
                dlgReadFile.InitialDirectory = System.IO.Path.GetDirectoryName(txtUpdFilePath.Text)
                dlgReadFile.FileName = System.IO.Path.GetFileName(txtUpdFilePath.Text)
            Catch ex As Exception
            End Try

            '検索ファイルの指定
            dlgReadFile.Filter = _
                        "すべてのファイル(*.*)|*.*"

            'ダイアログを表示する
            If dlgReadFile.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                '実行中のメッセージを表示するため
                Application.DoEvents()
                ' Only an OK result changes the path box; cancelling leaves it as it was. The new
                ' path is not saved until the set button is used.
                txtUpdFilePath.Text = dlgReadFile.FileName
            End If
        Catch ex As Exception
            '例外発生時
            Call SystemError(FuncName & "." & MethodName, ex)
        End Try
    End Sub

    '/*==========================================================================*/
    '/* 機能：ファイル更新通知用ファイルＰＡＴＨドラッグエンター処理             */
    '/*--------------------------------------------------------------------------*/
    '/* 機能                                                                     */
    '/*     ファイル更新通知用ファイルＰＡＴＨドラッグエンター処理               */
    '/* 処理                                                                     */
    '/*                                                                          */
    '/* 備考                                                                     */
    '/*                                                                          */
    '/*==========================================================================*/
    Private Sub txtUpdFilePath_DragEnter(ByVal sender As System.Object, _
                ByVal e As System.Windows.Forms.DragEventArgs) _
                Handles txtUpdFilePath.DragEnter
        '関数名取得
        Dim st As New StackTrace(False)
        Dim FuncName As String = st.GetFrame(0).GetMethod.ReflectedType.FullName
        Dim MethodName As String = st.GetFrame(0).GetMethod.Name
        '変数宣言
        Dim files As String()
        '例外キャッチ
        Try
            ' GetData returns Nothing when the drag carries no file list, so the Nothing and
            ' length checks come before indexing. This handler sets Move only when the first
            ' dropped item is an existing file; directories fail File.Exists, and for them no
            ' effect is set here.
            files = e.Data.GetData(DataFormats.FileDrop, False)
            'ファイル存在チェック
            If files IsNot Nothing AndAlso files.Length > 0 AndAlso File.Exists(files(0)) Then
                '絶対パスを含め全てのパスを文字列で返す
                e.Effect = DragDropEffects.Move
            End If

        Catch ex As Exception
            '例外発生時
            Call SystemError(FuncName & "." & MethodName, ex)
        End Try
    End Sub

    '/*==========================================================================*/
    '/* 機能：ファイル更新通知用ファイルＰＡＴＨドラッグドロップ処理             */
    '/*--------------------------------------------------------------------------*/
    '/* 機能                                                                     */
    '/*     ファイル更新通知用ファイルＰＡＴＨドラッグドロップ処理               */
    '/* 処理                                                                     */
    '/*                                                                          */
    '/* 備考                                                                     */
    '/*                                                                          */
    '/*==========================================================================*/
    Private Sub txtUpdFilePath_DragDrop(ByVal sender As System.Object, _
                ByVal e As System.Windows.Forms.DragEventArgs) _
                Handles txtUpdFilePath.DragDrop
        '関数名取得
        Dim st As New StackTrace(False)
        Dim FuncName As String = st.GetFrame(0).GetMethod.ReflectedType.FullName
        Dim MethodName As String = st.GetFrame(0).GetMethod.Name
        '変数宣言
        Dim files As String()
        '例外キャッチ
        Try
            ' Only the first dropped path is used, and only if it still exists; any other files in
            ' the same drop are ignored.
            files = e.Data.GetData(DataFormats.FileDrop, False)

            'ファイル存在チェック
            If files.Length > 0 Then
                'ファイルの絶対パスを表示する
                If File.Exists(files(0)) Then
                    txtUpdFilePath.Text = files(0)
                End If
                '自分のウィンドウを最前面にする
                Me.TopMost = True
                ' Turning TopMost on and immediately off brings this window to the front after a
                ' drop from another window, without leaving it permanently on top. This runs
                ' whenever the list is non-empty, even if the first path was not taken.
                Me.TopMost = False
            End If
        Catch ex As Exception
            '例外発生時
            Call SystemError(FuncName & "." & MethodName, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Enables the POP server and port boxes only for the exact text "POP before SMTP". Any other
    ''' method, including a blank one, disables them without clearing their contents; the set button
    ''' then skips them in validation but still saves their text.
    ''' </summary>
    Private Sub cmbMailAuth_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbMailAuth.SelectedIndexChanged
        '関数名取得
        Dim st As New StackTrace(False)
        Dim FuncName As String = st.GetFrame(0).GetMethod.ReflectedType.FullName
        Dim MethodName As String = st.GetFrame(0).GetMethod.Name
        Try
            If cmbMailAuth.Text = "POP before SMTP" Then
                txtMailPopSvr.Enabled = True
                txtMailPopPrt.Enabled = True
            Else
                txtMailPopSvr.Enabled = False
                txtMailPopPrt.Enabled = False
            End If

        Catch ex As Exception
            '例外発生時
            Call SystemError(FuncName & "." & MethodName, ex, False)
        End Try
    End Sub

    '/*==========================================================================*/
    '/* 機能：サービス開始ボタンクリック処理                                     */
    '/*--------------------------------------------------------------------------*/
    '/* 機能                                                                     */
    '/*     サービス開始ボタンクリック処理                                       */
    '/* 処理                                                                     */
    '/*                                                                          */
    '/* 備考                                                                     */
    '/*                                                                          */
    '/*==========================================================================*/
    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        '関数名取得
        Dim st As New StackTrace(False)
        Dim FuncName As String = st.GetFrame(0).GetMethod.ReflectedType.FullName
        Dim MethodName As String = st.GetFrame(0).GetMethod.Name
        Try
            ' The button is disabled before the request so repeated clicks cannot send another
            ' start. The timer handler later re-enables the buttons from the service's real state,
            ' and if Start throws, the button stays disabled until that next tick.
            btnStart.Enabled = False
            'サービスコントロールオブジェクト生成
            Dim sc As New ServiceController("PcEvMail")
            ' Start sends the request and returns without waiting for the service to reach
            ' Running.
            sc.Start()
        Catch ex As Exception
            '例外発生時
            Call SystemError(FuncName & "." & MethodName, ex)
        End Try
    End Sub

    '/*==========================================================================*/
    '/* 機能：サービス停止ボタンクリック処理                                     */
    '/*--------------------------------------------------------------------------*/
    '/* 機能                                                                     */
    '/*     サービス停止ボタンクリック処理                                       */
    '/* 処理                                                                     */
    '/*                                                                          */
    '/* 備考                                                                     */
    '/*                                                                          */
    '/*==========================================================================*/
    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        '関数名取得
        Dim st As New StackTrace(False)
        Dim FuncName As String = st.GetFrame(0).GetMethod.ReflectedType.FullName
        Dim MethodName As String = st.GetFrame(0).GetMethod.Name
        Try
            ' Disabled for the same reason as the start button; the timer handler restores it from
            ' the actual service state.
            btnStop.Enabled = False
            'サービスコントロールオブジェクト生成
            Dim sc As New ServiceController("PcEvMail")
            ' Stop likewise returns before the service has stopped, and the buttons catch up on a
            ' later tick.
            sc.Stop()
        Catch ex As Exception
            '例外発生時
            Call SystemError(FuncName & "." & MethodName, ex)
        End Try
    End Sub

    '/*==========================================================================*/
    '/* 機能：ＰＣ状況ログフォルダボタンクリック処理                             */
    '/*--------------------------------------------------------------------------*/
    '/* 機能                                                                     */
    '/*     ＰＣ状況ログフォルダボタンクリック処理                               */
    '/* 処理                                                                     */
    '/*                                                                          */
    '/* 備考                                                                     */
    '/*                                                                          */
    '/*==========================================================================*/
    Private Sub btnPcEvFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPcEvFolder.Click
        '関数名取得
        Dim st As New StackTrace(False)
        Dim FuncName As String = st.GetFrame(0).GetMethod.ReflectedType.FullName
        Dim MethodName As String = st.GetFrame(0).GetMethod.Name
        '変数宣言
        Dim logfldr As String
        Try
            ' BaseDirectory is the application folder with a trailing separator, so appending
            ' "Dat" names a subfolder of it. The folder is created if missing so the shell is
            ' never given a nonexistent path.
            logfldr = AppDomain.CurrentDomain.BaseDirectory & "Dat"

            'フォルダ存在チェック
            If Directory.Exists(logfldr) = False Then
                '存在しない場合は作成する
                Directory.CreateDirectory(logfldr)
            End If
            ' Process.Start with a folder path opens that folder in the shell's file browser.
            System.Diagnostics.Process.Start(logfldr)
        Catch ex As Exception
            '例外発生時
            Call SystemError(FuncName & "." & MethodName, ex)
        End Try
    End Sub

    '/*==========================================================================*/
    '/* 機能：エラーログフォルダボタンクリック処理                               */
    '/*--------------------------------------------------------------------------*/
    '/* 機能                                                                     */
    '/*     エラーログフォルダボタンクリック処理                                 */
    '/* 処理                                                                     */
    '/*                                                                          */
    '/* 備考                                                                     */
    '/*                                                                          */
    '/*==========================================================================*/
    Private Sub btnTraceFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTraceFolder.Click
        '関数名取得
        Dim st As New StackTrace(False)
        Dim FuncName As String = st.GetFrame(0).GetMethod.ReflectedType.FullName
        Dim MethodName As String = st.GetFrame(0).GetMethod.Name
        '変数宣言
        Dim logfldr As String
        Try
            ' Works the same as the data folder button, but for the "Log" subfolder of the
            ' application folder.
            logfldr = AppDomain.CurrentDomain.BaseDirectory & "Log"

            'フォルダ存在チェック
            If Directory.Exists(logfldr) = False Then
                '存在しない場合は作成する
                Directory.CreateDirectory(logfldr)
            End If
            System.Diagnostics.Process.Start(logfldr)
        Catch ex As Exception
            '例外発生時
            Call SystemError(FuncName & "." & MethodName, ex)
        End Try
    End Sub

    '/*==========================================================================*/
    '/* 機能：マニュアルボタンクリック処理                                       */
    '/*--------------------------------------------------------------------------*/
    '/* 機能                                                                     */
    '/*     ＰＣ状況メール通知マニュアル（HTML)を起動する。                      */
    '/* 処理                                                                     */
    '/*                                                                          */
    '/* 備考                                                                     */
    '/*                                                                          */
    '/*==========================================================================*/
    Private Sub btnMan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMan.Click
        '関数名取得
        Dim st As New StackTrace(False)
        Dim FuncName As String = st.GetFrame(0).GetMethod.ReflectedType.FullName
        Dim MethodName As String = st.GetFrame(0).GetMethod.Name
        Try
            ' The relative path is resolved against the process's current directory rather than
            ' BaseDirectory. The file opens with whatever program the shell associates with .html,
            ' and a failure such as a missing file is logged and shown.
            System.Diagnostics.Process.Start("Man\Manual.html")
        Catch ex As Exception

            '例外発生時
            Call SystemError(FuncName & "." & MethodName, ex)
        End Try
    End Sub

    '/*==========================================================================*/
    '/* 機能：タイマーティック処理                                               */
    '/*--------------------------------------------------------------------------*/
    '/* 機能                                                                     */
    '/*     タイマーティック処理                                                 */
    '/* 処理                                                                     */
    '/*                                                                          */
    '/* 備考                                                                     */
    '/*                                                                          */
    '/*==========================================================================*/
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        '関数名取得
        Dim st As New StackTrace(False)
        Dim FuncName As String = st.GetFrame(0).GetMethod.ReflectedType.FullName
        Dim MethodName As String = st.GetFrame(0).GetMethod.Name
        '変数宣言
        Dim sc As ServiceController = Nothing
        '定周期処理
        Try
            'サービスコントロールオブジェクト生成
            sc = New ServiceController("PcEvMail")
            ' Each tick creates its own controller and closes it in Finally, whether or not the
            ' status read succeeds. Any status other than Stopped, including the pending states
            ' and Paused, enables Stop and disables Start.
            If sc.Status = ServiceControllerStatus.Stopped Then
                btnStart.Enabled = True
                btnStop.Enabled = False
            Else
                btnStart.Enabled = False
                btnStop.Enabled = True
            End If
        Catch ex As Exception
            '例外発生時
            Call SystemError(FuncName & "." & MethodName, ex, False)
            ' When the status cannot be read, for example because no service named "PcEvMail" is
            ' installed, both buttons are disabled. The error is logged without a dialog, so
            ' repeated ticks do not pop up a message box each time.
            btnStart.Enabled = False
            btnStop.Enabled = False
        Finally
            'サービスコントロールオブジェクト解放
            If sc IsNot Nothing Then sc.Close()
        End Try
    End Sub

    '/*==========================================================================*/
    '/* 機能：システムエラー処理関数                                             */
    '/*--------------------------------------------------------------------------*/
    '/* 機能                                                                     */
    '/*     システムエラー処理関数                                               */
    '/* 処理                                                                     */
    '/*                                                                          */
    '/* 備考                                                                     */
    '/*                                                                          */
    '/*==========================================================================*/
    Private Sub SystemError(ByVal funcnm As String, ByVal ex As Exception)
        ' The two-argument form always shows the dialog. The timer and close handlers, which must
        ' stay quiet, call the three-argument form with False instead.
        Call SystemError(funcnm, ex, True)
    End Sub
    '/*==========================================================================*/
    '/* 機能：システムエラー処理関数                                             */
    '/*--------------------------------------------------------------------------*/
    '/* 機能                                                                     */
    '/*     システムエラー処理関数                                               */
    '/* 処理                                                                     */
    '/*                                                                          */
    '/* 備考                                                                     */
    '/*                                                                          */
    '/*==========================================================================*/
    Private Sub SystemError(ByVal funcnm As String, ByVal ex As Exception, ByVal dsp As Boolean)
        ' Logging always happens first, and the dialog follows only when dsp is True. The catch
        ' discards any failure of logging or display, so this routine does not raise an exception
        ' back into the Catch block that called it.
        Try
            modLog.WriteTraceLog(funcnm, ex)
            If dsp = True Then
                ' The dialog shows a system error heading, the "Class.Method" name and the
                ' exception message on separate lines.
                System.Windows.Forms.MessageBox.Show( _
                "＜システムエラー＞" & vbCrLf & funcnm & "  " & vbCrLf & vbCrLf & ex.Message, _
                            frmMain.ProgTitle, _
                            System.Windows.Forms.MessageBoxButtons.OK, _
                            System.Windows.Forms.MessageBoxIcon.Error)
            End If
        Catch exp As Exception
        End Try
    End Sub

End Class
