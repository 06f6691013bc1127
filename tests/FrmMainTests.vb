Imports System.IO
Imports PcEvMailEnv

''' <summary>
''' Each test opens its own window through OpenForm, which first deletes the settings and
''' service-state files, and Dispose closes the window afterwards.
''' </summary>
Public Class FrmMainTests
    Implements IDisposable
    ''' <summary>
    ''' This is the key string passed to CryptDesStrs to make and read the values stored with a
    ''' "***" prefix.
    ''' </summary>
    Private Const Key = "20050530"
    Private frm As frmMain

    ' Settings that pass every check of the Set button
    Private Shared Function Good() As clsEnv.EnvFields
        ' MailPass and VersionDate2 are stored as "***" followed by CryptDesStrs output, and the
        ' window is expected to show the password decrypted.
        Return New clsEnv.EnvFields With {
            .StartWaitTime = 30, .PcEvCheckTime = 60, .LoginMail = True, .ExemptUser = {"guest", "", ""},
            .MailAuth = "SMTP AUTH LOGIN", .MailSmtpSvr = "smtp.example.com", .MailSmtpPrt = "587",
            .MailUser = "user", .MailPass = "***" & clsCriptDes3.CryptDesStrs("secret", True, Key),
            .MailTo = "to@example.com", .MailFrom = "from@example.com",
            .VersionDate2 = "***" & clsCriptDes3.CryptDesStrs("2026/12/01 10:00:00", True, Key)}
    End Function

    Private Function Box(name As String) As TextBox
        Return Ctl(Of TextBox)(frm, name)
    End Function

    ' Clicks Set, answering its message boxes in turn, and returns their texts.
    Private Function ClickSet(ParamArray answers() As DialogResult) As List(Of String)
        ' While PerformClick waits on a modal box, the MessageBoxes timer answers it; disposing
        ' stops the answering.
        Using boxes As New MessageBoxes(answers)
            Ctl(Of Button)(frm, "btnSet").PerformClick()
            Return boxes.Texts
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        frm?.Dispose()
    End Sub

    <Fact>
    Public Sub Start_ShowsTheSavedSettings()
        frm = OpenForm(Good())
        ' The license box starts empty even with saved settings.
        Assert.Equal({"30", "60", "guest", "smtp.example.com", "587", "user", "secret", ""},
                     {"txtStartWaitTime", "txtPcEvCheckTime", "txtExemptUser0", "txtMailSmtpSvr", "txtMailSmtpPrt",
                      "txtMailUser", "txtMailPass", "txtLicense"}.Select(Function(n) Box(n).Text))
        Assert.True(Ctl(Of CheckBox)(frm, "chkLoginMail").Checked)
        Assert.Equal("SMTP AUTH LOGIN", Ctl(Of ComboBox)(frm, "cmbMailAuth").Text)
        ' The POP server box stays disabled because the method is not "POP before SMTP".
        Assert.False(Box("txtMailPopSvr").Enabled)
    End Sub

    <Fact>
    Public Sub Start_FirstTime_RecordsTheStartDate()
        ' Go one second back because the recorded date keeps whole seconds only. A start at
        ' 10:00:00.7 is recorded as 10:00:00, which is still after before.
        Dim before = Now.AddSeconds(-1)
        ' Nothing leaves no settings file, so the window treats this as its first start and saves
        ' one.
        frm = OpenForm(Nothing)
        Dim rec = Saved().VersionDate2
        Assert.StartsWith("***", rec)
        Assert.InRange(Date.Parse(clsCriptDes3.CryptDesStrs(rec.Substring(3), False, Key)), before, Now)
    End Sub

    <Fact>
    Public Sub Set_SavesEveryField()
        Dim watched = Path.GetTempFileName()
        ' This write time should come back as UpdFileDate "20240102030405".
        File.SetLastWriteTime(watched, New Date(2024, 1, 2, 3, 4, 5))
        frm = OpenForm(Good())
        Box("txtMailPass").Text = "新しいpass"
        Box("txtMailTo").Text = "other@example.com"
        Box("txtExemptUser2").Text = "admin"
        Box("txtUpdFilePath").Text = watched
        Ctl(Of CheckBox)(frm, "chkUpdFileMail").Checked = True
        Ctl(Of ComboBox)(frm, "cmbMailAuth").Text = "SMTP AUTH PLAIN"
        ' The service is started before Set, and after saving its state file still reads Running.
        Ctl(Of Button)(frm, "btnStart").PerformClick()
        ' Set asks first, answered Yes, then reports success, answered OK.
        Assert.Equal({"設定しますが宜しいですか？　", "設定しました。　"}, ClickSet(DialogResult.Yes, DialogResult.OK))
        Assert.Equal("Running", File.ReadAllText(ServiceFile))
        Dim env = Saved()
        Assert.Equal({"30", "60", "guest,,admin", "True", watched, "20240102030405", "SMTP AUTH PLAIN", "587", "other@example.com"},
                     {env.StartWaitTime.ToString(), env.PcEvCheckTime.ToString(), String.Join(",", env.ExemptUser),
                      env.UpdFileMail.ToString(), env.UpdFilePath, env.UpdFileDate, env.MailAuth, env.MailSmtpPrt, env.MailTo})
        Assert.StartsWith("***", env.MailPass)
        Assert.Equal("新しいpass", clsCriptDes3.CryptDesStrs(env.MailPass.Substring(3), False, Key))
    End Sub

    <Fact>
    Public Sub Set_Mistakes_ShowTheirErrorAndSaveNothing()
        frm = OpenForm(Good())
        ' The bytes are kept to prove that neither a rejected nor a declined Set rewrites the
        ' file.
        Dim file = IO.File.ReadAllBytes(EnvFile)
        Box("txtMailSmtpSvr").Text = ""
        ' Each failed check shows a single box, answered OK, and stops the save.
        Assert.Equal({"メールＳＭＴＰサーバが入力されていません。　"}, ClickSet())
        Box("txtMailSmtpSvr").Text = "smtp.example.com"
        Box("txtLicense").Text = "not-a-key"
        Assert.Equal({"ライセンスキーが誤っています。　"}, ClickSet())
        Box("txtLicense").Text = ""
        Box("txtMailUser").Text = "changed"
        ' Answering No to the confirmation saves nothing; the empty license passed the checks.
        Assert.Equal({"設定しますが宜しいですか？　"}, ClickSet(DialogResult.No))
        Assert.Equal(file, IO.File.ReadAllBytes(EnvFile))
    End Sub

    <Fact>
    Public Sub Close_WithAnUnsavedChange_NoKeepsTheWindow()
        frm = OpenForm(Good())
        Box("txtMailFrom").Text = "changed@example.com"
        ' Answering No cancels the close, so the window stays visible.
        Using boxes As New MessageBoxes(DialogResult.No)
            frm.Close()
            Assert.Equal({"変更をキャンセルし終了しますか？　　"}, boxes.Texts)
        End Using
        Assert.True(frm.Visible)
    End Sub

    <Fact>
    Public Sub AuthMethod_PopBeforeSmtpAloneEnablesThePopFields()
        frm = OpenForm(Good())
        Dim auth = Ctl(Of ComboBox)(frm, "cmbMailAuth")
        auth.Text = "POP before SMTP"
        Assert.True(Box("txtMailPopSvr").Enabled And Box("txtMailPopPrt").Enabled)
        auth.Text = "SMTP AUTH CRAM-MD5"
        Assert.False(Box("txtMailPopSvr").Enabled Or Box("txtMailPopPrt").Enabled)
    End Sub

    <Fact>
    Public Sub FilePath_DropOfAnExistingFileSetsIt()
        frm = OpenForm(Good())
        Dim txt = Box("txtUpdFilePath")
        Dim drop = Sub(f As String)
                       ' OnDragDrop is protected, so reflection calls it to raise DragDrop with a
                       ' one-path FileDrop list.
                       Dim data As New DataObject(DataFormats.FileDrop, New String() {f})
                       GetType(Control).GetMethod("OnDragDrop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                           Invoke(txt, {New DragEventArgs(data, 0, 0, 0, DragDropEffects.All, DragDropEffects.Move)})
                   End Sub
        Dim existing = Path.GetTempFileName()
        drop(existing)
        Assert.Equal(existing, txt.Text)
        ' A path with no file behind it leaves the box unchanged.
        drop(existing & ".missing")
        Assert.Equal(existing, txt.Text)
    End Sub

    <Fact>
    Public Sub Service_StartAndStopSwitchTheButtonsAtTheNextTick()
        frm = OpenForm(Good())
        Dim start = Ctl(Of Button)(frm, "btnStart"), [stop] = Ctl(Of Button)(frm, "btnStop")
        ' OpenForm deleted the state file, which reads as Stopped, so only Start is enabled.
        Assert.True(start.Enabled And Not [stop].Enabled)
        start.PerformClick()
        ' The buttons follow the service state only at the form's next timer tick. NextTick pumps
        ' events until the button changes and returns the state file's text.
        Assert.Equal("Running", NextTick(Function() [stop].Enabled))
        Assert.False(start.Enabled)
        [stop].PerformClick()
        Assert.Equal("Stopped", NextTick(Function() start.Enabled))
        Assert.False([stop].Enabled)
    End Sub
End Class
