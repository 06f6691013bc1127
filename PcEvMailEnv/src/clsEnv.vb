Imports System.IO
Imports System.Xml.Serialization

'/*==========================================================================*/
'/* 機能：環境設定ファイル(PcEvMail.xml)の読込・書込                         */
'/*==========================================================================*/
Public Class clsEnv

    '環境設定項目
    Public Class EnvFields
        ''' <summary>
        ''' These public fields are what XmlSerializer writes and reads, and the initial values here
        ''' are the settings used when no file exists.
        ''' </summary>
        Public StartWaitTime As Integer
        Public PcEvCheckTime As Integer
        Public PcStartMail As Boolean
        Public PcShutdownMail As Boolean
        Public LoginMail As Boolean
        Public LogoutMail As Boolean
        ''' <summary>
        ''' There are three exemption slots and empty ones are kept, so the tests see "guest,,admin"
        ''' when the middle slot is blank.
        ''' </summary>
        Public ExemptUser() As String = New String() {"", "", ""}
        Public UpdFileMail As Boolean
        Public UpdFilePath As String = ""
        Public UpdFileDate As String = ""
        Public UpdFileSend As Boolean
        Public MailAuth As String = ""
        Public MailPopSvr As String = ""
        Public MailPopPrt As String = ""
        Public MailSmtpSvr As String = ""
        Public MailSmtpPrt As String = ""
        Public MailSmtpSSL As Boolean
        Public MailUser As String = ""
        Public MailPass As String = ""
        Public MailTo As String = ""
        Public MailFrom As String = ""
        '日付未記録
        Public VersionDate2 As String = "20090701010203"
    End Class

    ''' <summary>
    ''' This is the single settings object for the process: initialize replaces it and serialize
    ''' writes it, so callers edit Fields and then call serialize.
    ''' </summary>
    Public Shared Fields As New EnvFields

    '環境設定ファイルＰＡＴＨ
    Private Shared Function EnvPath() As String
        ' The file sits beside the executable, so the program and the tests share one file.
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PcEvMail.xml")
    End Function

    '/*==========================================================================*/
    '/* 機能：環境設定ファイル読込（ファイルが無い場合は初期値）                 */
    '/*==========================================================================*/
    Public Shared Sub initialize()
        ' Reset first so that, with no file, nothing from an earlier read survives; if Deserialize
        ' throws, Fields is left at these defaults.
        Fields = New EnvFields
        If File.Exists(EnvPath()) Then
            Using fs As New FileStream(EnvPath(), FileMode.Open, FileAccess.Read)
                Fields = CType(New XmlSerializer(GetType(EnvFields)).Deserialize(fs), EnvFields)
            End Using
        End If
    End Sub

    '/*==========================================================================*/
    '/* 機能：環境設定ファイル書込                                               */
    '/*==========================================================================*/
    Public Shared Sub serialize()
        ' FileMode.Create truncates an existing file, so the whole file is rewritten from Fields.
        Using fs As New FileStream(EnvPath(), FileMode.Create, FileAccess.Write)
            Call New XmlSerializer(GetType(EnvFields)).Serialize(fs, Fields)
        End Using
    End Sub

End Class
