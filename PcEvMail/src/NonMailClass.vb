' Sends one message over SMTP and fetches one POP3 reply by speaking both protocols directly over
' a TcpClient, optionally wrapped in an SslStream. SmtpSend and PopRecv each open one connection
' and send commands through SMTP_WriteAndRead or POP_WriteAndRead, which return the complete
' reply. Each checks the reply code and closes everything in Finally, and both report failure by
' returning the exception message instead of throwing. Calls on one instance are spaced at least
' CONWSEC ms apart through the shared LASTTIC tick count. PopData splits a raw message fetched
' with RETR into sender, recipients, subject, text and attachments, using POP_GetValue for header
' fields and POP_Base64 for encoded words, and POP_WriteFile stores each attachment in the folder
' the constructor creates.
Imports System.Text
Imports System.Net.Mail
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports System.Net.Security
Imports System.IO

Public Class NonMailClass

    '**********************************************************************
    '* Send Mail
    '**********************************************************************
    Public TOTMSEC As Integer = 20000
    ''' <summary>
    ''' Timeout in milliseconds for the DATA phase and for the POP3 command after login, which carry
    ''' whole messages; TOTMSEC covers the earlier commands.
    ''' </summary>
    Public TOTMSE2 As Integer = 60000
    ''' <summary>
    ''' Minimum gap in milliseconds between the end of one connection and the start of the next on
    ''' this instance, measured from LASTTIC.
    ''' </summary>
    Public CONWSEC As Integer = 5000
    ''' <summary>
    ''' Encoding for outgoing commands, headers and body text. SmtpSend derives the transfer
    ''' encoding from it, and PopData uses it to turn non-base64 attachment text back into bytes.
    ''' </summary>
    Public CHARSET As String = "ISO-2022-JP" ' "UTF-8" "UTF-7" "US-ASCII" "SHIFT_JIS" 

    ''' <summary>
    ''' Set on each SmtpSend call before the body part header reads it: "7bit" for ISO-2022-JP,
    ''' UTF-7 and US-ASCII, and "8bit" for any other CHARSET.
    ''' </summary>
    Private CHARBIT As String
    ''' <summary>
    ''' Folder for received attachments, created once by the constructor; POP_WriteFile puts every
    ''' file here.
    ''' </summary>
    Private TEMPFLD As String

    '戻り値：エラーメッセージ
    Public Function SmtpSend( _
        ByVal serv As String, _
        ByVal port As Integer, _
        ByVal user As String, _
        ByVal pass As String, _
        ByVal fadr As String, _
        ByVal tadr As String, _
        ByVal subj As String, _
        ByVal body As String, _
        ByVal fils As String, _
        Optional ByVal auth As String = "AUTO", _
        Optional ByVal sslf As Boolean = False, _
        Optional ByVal sslt As String = "AUTO") As String

        ' Declared as Object rather than Stream so that the later Write, Read, Flush and
        ' AuthenticateAsClient calls bind late to whichever of NetworkStream or SslStream is
        ' current; after STARTTLS it is replaced by an SslStream over the same socket.
        Dim vstm As Object = Nothing
        Dim vtcp As TcpClient = Nothing

        Try
            'コネクション送信待機
            Dim octk As Long = CONWSEC - (Now.Ticks - LASTTIC) _
             / TimeSpan.TicksPerMillisecond
            ' Waits out the rest of CONWSEC since the last connection ended. With CONWSEC 5000 and
            ' the last call finished 2000 ms ago, octk is 3000 and the thread sleeps 3 s; on the
            ' first call LASTTIC is 0, so octk is hugely negative and there is no wait.
            If octk > 0 Then Threading.Thread.Sleep(octk)

            'コネクション
            vtcp = New TcpClient
            'エンコード
            If CHARSET.ToUpper = "ISO-2022-JP" _
                Or CHARSET.ToUpper = "UTF-7" Or CHARSET.ToUpper = "US-ASCII" _
                Then
                CHARBIT = "7bit"
            Else
                CHARBIT = "8bit"
            End If
            'セキュア
            sslt = sslt.ToUpper
            If sslf Then
                ' With sslf set and sslt empty or AUTO, port 465 gets implicit SSL from the first
                ' byte and every other port gets plain text upgraded by STARTTLS. An explicit
                ' value is kept as given, and without sslf sslt has no effect.
                If sslt = "" Or sslt = "AUTO" Then
                    If port = 465 Then
                        sslt = "SSL"
                    Else
                        sslt = "TLS"
                    End If
                End If
            End If
            '送信
            vtcp.Connect(serv, port)
            vtcp.ReceiveTimeout = TOTMSEC
            vtcp.SendTimeout = TOTMSEC
            ' Implicit SSL: the handshake happens before the greeting is read, with the
            ' certificate checked against the server name.
            If sslf AndAlso sslt = "SSL" Then
                vstm = New SslStream(vtcp.GetStream)
                vstm.AuthenticateAsClient(serv)
            Else
                vstm = vtcp.GetStream
            End If
            Dim vsnd As String, vrcv As String
            vrcv = SMTP_WriteAndRead( _
                vstm, _
                "", True)
            ' Every reply check tests only the first character: IndexOf("2") = 0 means the reply
            ' starts with a 2xx code, so "220 ready" passes and "554 ..." throws with the server
            ' text.
            If vrcv.IndexOf("2") <> 0 Then
                Throw New Exception("SMTPサーバー接続エラー:" & vrcv)
            End If
            ' Builds the EHLO name from the machine name. Underscores become hyphens, a name with
            ' any other character outside letters, digits and hyphens falls back to PcName, and
            ' the fixed domain suffix is added, so "MY_PC" is sent as "MY-PC.localclient.example".
            Dim vnam As String = System.Net.Dns.GetHostName
            If vnam = Nothing Then vnam = ""
            vnam = vnam.Replace("_", "-")
            If Text.RegularExpressions.Regex.IsMatch(vnam, "^[a-zA-Z0-9-]+$") = False Then vnam = ""
            If vnam = "" Then vnam = "PcName"
            vnam = vnam & ".localclient.example"
            vrcv = SMTP_WriteAndRead( _
                vstm, _
                "EHLO " & vnam & vbCrLf, True)
            If vrcv.IndexOf("2") <> 0 Then
                Throw New Exception("EHLOエラー:" & vrcv)
            End If
            ' The EHLO reply is kept so the offered AUTH mechanisms can be looked up later.
            Dim vhlo As String = vrcv
            'STARTTLS
            If sslf AndAlso sslt = "TLS" Then
                vrcv = SMTP_WriteAndRead( _
                    vstm, _
                    "STARTTLS" & vbCrLf, True)
                If vrcv.IndexOf("2") <> 0 Then
                    Throw New Exception("STARTTLSエラー:" & vrcv)
                End If
                ' The TLS handshake runs on the same socket after the 2xx reply to STARTTLS. EHLO
                ' is then sent again and its reply replaces vhlo, because the mechanisms offered
                ' can differ once the link is encrypted.
                vstm = New SslStream(vtcp.GetStream)
                vstm.AuthenticateAsClient(serv)
                vrcv = SMTP_WriteAndRead( _
                    vstm, _
                    "EHLO " & vnam & vbCrLf, True)
                If vrcv.IndexOf("2") <> 0 Then
                    Throw New Exception("EHLOエラー:" & vrcv)
                End If
                vhlo = vrcv
            End If
            'AUTH
            auth = auth.ToUpper
            ' Automatic choice happens only when a user name is given, trying LOGIN, then PLAIN,
            ' then CRAM-MD5 against the saved EHLO reply. If none matches, auth stays AUTO and no
            ' AUTH command is sent.
            If user <> "" AndAlso (auth = "" Or auth = "AUTO") Then
                If SMTP_EHLO_Check(vhlo, "LOGIN") Then
                    auth = "LOGIN"
                ElseIf SMTP_EHLO_Check(vhlo, "PLAIN") Then
                    auth = "PLAIN"
                ElseIf SMTP_EHLO_Check(vhlo, "CRAM-MD5") Then
                    auth = "CRAM-MD5"
                End If
            End If
            If auth = "" Or auth = "AUTO" Then
            ElseIf auth = "LOGIN" Then
                ' In each mechanism a 502 reply to the AUTH command skips login without error, a
                ' 2xx or 3xx reply continues, and anything else throws with the step number in the
                ' message.
                vrcv = SMTP_WriteAndRead( _
                    vstm, _
                    "AUTH LOGIN" & vbCrLf, True)
                '認証が無い場合
                If vrcv.IndexOf("502") = 0 Then
                ElseIf vrcv.IndexOf("2") = 0 Or vrcv.IndexOf("3") = 0 Then
                    ' LOGIN sends the user name and then the password, each base64-encoded in
                    ' CHARSET on its own line, and accepts a 2xx or 3xx reply after each.
                    vrcv = SMTP_WriteAndRead( _
                        vstm, _
                        SMTP_Base64(user, 0, True) & vbCrLf, True)
                    If vrcv.IndexOf("2") = 0 Or vrcv.IndexOf("3") = 0 Then
                        vrcv = SMTP_WriteAndRead( _
                            vstm, _
                            SMTP_Base64(pass, 0, True) & vbCrLf, True)
                        If vrcv.IndexOf("2") = 0 Or vrcv.IndexOf("3") = 0 Then
                        Else
                            Throw New Exception("AUTH LOGINエラー(3):" & vrcv)
                        End If
                    Else
                        Throw New Exception("AUTH LOGINエラー(2):" & vrcv)
                    End If
                Else
                    Throw New Exception("AUTH LOGINエラー(1):" & vrcv)
                End If
            ElseIf auth = "PLAIN" Then
                vrcv = SMTP_WriteAndRead( _
                    vstm, _
                    "AUTH PLAIN" & vbCrLf, True)
                '認証が無い場合
                If vrcv.IndexOf("502") = 0 Then
                ElseIf vrcv.IndexOf("2") = 0 Or vrcv.IndexOf("3") = 0 Then
                    ' PLAIN credentials are authorization id, login id and password joined by NUL
                    ' characters, with the user name used for both ids, then base64-encoded as one
                    ' line.
                    vsnd = user & ControlChars.NullChar & user & ControlChars.NullChar & pass
                    vrcv = SMTP_WriteAndRead( _
                        vstm, _
                        SMTP_Base64(vsnd, 0, True) & vbCrLf, True)
                    If vrcv.IndexOf("2") = 0 Or vrcv.IndexOf("3") = 0 Then
                    Else
                        Throw New Exception("AUTH PLAINエラー(2):" & vrcv)
                    End If
                Else
                    Throw New Exception("AUTH PLAINエラー(1):" & vrcv)
                End If
            ElseIf auth = "CRAM-MD5" Then
                vrcv = SMTP_WriteAndRead( _
                    vstm, _
                    "AUTH CRAM-MD5" & vbCrLf, True)
                '認証が無い場合
                If vrcv.IndexOf("502") = 0 Then
                ElseIf vrcv.IndexOf("2") = 0 Or vrcv.IndexOf("3") = 0 Then
                    vsnd = user & " "
                    ' The 334 reply carries the base64 challenge after its first space. The answer
                    ' is the user name, a space and the hex HMAC-MD5 of the decoded challenge,
                    ' base64-encoded as a whole; without a space in the reply, only the user name
                    ' and the space are sent.
                    Dim wi As Integer = vrcv.IndexOf(" ")
                    If wi >= 0 Then
                        Dim wdt() As Byte = _
                         Convert.FromBase64String(vrcv.Substring(wi + 1))
                        vsnd = vsnd & SMTP_CreateCRAM_MD5(wdt, pass)
                    End If
                    vrcv = SMTP_WriteAndRead( _
                        vstm, _
                        SMTP_Base64(vsnd, 0, True) & vbCrLf, True)
                    If vrcv.IndexOf("2") = 0 Or vrcv.IndexOf("3") = 0 Then
                    Else
                        Throw New Exception("AUTH CRAM-MD5エラー(2):" & vrcv)
                    End If
                Else
                    Throw New Exception("AUTH CRAM-MD5エラー(1):" & vrcv)
                End If
            End If
            'FROM
            fadr = fadr.Trim
            Dim vfad As New System.Net.Mail.MailAddress(fadr)
            Dim vfdr As String = vfad.Address
            vrcv = SMTP_WriteAndRead( _
                vstm, _
                "MAIL FROM:<" & vfdr & ">" & vbCrLf, True)
            If vrcv.IndexOf("2") <> 0 Then
                Throw New Exception("MAIL FROMエラー:" & vrcv)
            End If
            'To
            tadr = tadr.Replace(";", ",")
            ' Recipients may be separated by commas or semicolons; blank entries get no RCPT TO.
            Dim vadr() As String = Split(tadr, ",")
            ' Each non-blank recipient gets its own RCPT TO, and the first rejected one aborts the
            ' whole send.
            Dim wsa As Integer
            For wsa = 0 To vadr.Length - 1
                '宛先
                Dim vtdr As String
                If vadr(wsa).Trim <> "" Then
                    vadr(wsa) = vadr(wsa).Trim
                    Dim vtad As New System.Net.Mail.MailAddress(vadr(wsa))
                    vtdr = vtad.Address
                    vrcv = SMTP_WriteAndRead( _
                        vstm, _
                        "RCPT TO:<" & vtdr & ">" & vbCrLf, True)
                    If vrcv.IndexOf("2") <> 0 Then
                        Throw New Exception("RCPT TOエラー:" & vrcv)
                    End If
                End If
            Next
            '完了
            vtcp.ReceiveTimeout = TOTMSE2
            vtcp.SendTimeout = TOTMSE2
            ' DATA must be answered with a 3xx (354) or 2xx code; the longer TOTMSE2 timeouts set
            ' just before cover the message transfer.
            vrcv = SMTP_WriteAndRead( _
                vstm, _
                "DATA" & vbCrLf, True)
            If vrcv.IndexOf("2") <> 0 And vrcv.IndexOf("3") <> 0 Then
                Throw New Exception("DATAエラー(1):" & vrcv)
            End If
            Dim vbdy As String = ""
            ' The headers are collected into one string and sent without waiting for a reply,
            ' since the server answers only after the terminating dot.
            vbdy = vbdy & "X-Mail-Agent: NonMailNet by RalroLin" & vbCrLf
            Dim vfnam As String = vfad.DisplayName
            ' Display names go through SMTP_Base64 in header mode, so plain single-byte names stay
            ' as they are and others become encoded words; an empty name leaves just "<address>".
            vbdy = vbdy & _
             "From: " & SMTP_Base64(vfnam, 1, False) & _
             "<" & vfdr & ">" & vbCrLf
            ' All entries share one To header, separated by a comma and a folded line (CRLF plus
            ' tab). A blank entry adds no address but still gets a separator.
            For wsa = 0 To vadr.Length - 1
                Dim vtdr As String, vtnm As String
                If wsa = 0 Then
                    vbdy = vbdy & "To: "
                End If
                If vadr(wsa).Trim <> "" Then
                    vadr(wsa) = vadr(wsa).Trim
                    Dim vtad As New System.Net.Mail.MailAddress(vadr(wsa))
                    vtdr = vtad.Address
                    vtnm = vtad.DisplayName
                    vbdy = vbdy & _
                     SMTP_Base64(vtnm, 1, False) & _
                     "<" & vtdr & ">"
                End If
                If wsa < vadr.Length - 1 Then
                    vbdy = vbdy & "," & vbCrLf & vbTab
                End If
            Next
            vbdy = vbdy & vbCrLf
            vbdy = vbdy & _
             "Subject: " & SMTP_Base64(subj, 1, False) & vbCrLf
            vbdy = vbdy & "MIME-Version: 1.0" & vbCrLf
            'バウンダリ
            Dim vbdr As String = ""
            ' With attachments the message becomes multipart/mixed, and the boundary opens the
            ' first part right after the header, so the text part headers built next belong to
            ' that part. Without attachments those headers continue the top-level header instead.
            If fils <> "" Then
                Dim vrdm As New Random(Environment.TickCount)
                ' The boundary is a random 8-digit number padded to 10 digits plus the current
                ' tick count padded to 20, e.g. "----=_MultiPart_0012345678_" followed by 20
                ' digits.
                vbdr = "----=_MultiPart_" & _
                 vrdm.Next(10000000, 99999999).ToString("0000000000") & _
                 "_" & Now.Ticks.ToString("00000000000000000000")
                vbdy = vbdy & _
                 "Content-Type: multipart/mixed; boundary=" & _
                 ControlChars.Quote & vbdr & ControlChars.Quote & vbCrLf
                vbdy = vbdy & _
                 vbCrLf & "--" & vbdr & vbCrLf
            End If
            '本文送信
            vrcv = SMTP_WriteAndRead( _
                vstm, _
                vbdy, False)
            Dim vsdt As String = ""
            vsdt = vsdt & _
             "Content-Type: text/plain; charset=" & ControlChars.Quote & CHARSET & _
             ControlChars.Quote & vbCrLf
            vsdt = vsdt & _
             "Content-Transfer-Encoding: " & CHARBIT & vbCrLf
            ' This blank line ends the header block, either of the first part or of the whole
            ' message.
            vsdt = vsdt & vbCrLf
            '本文変換
            body = body.Replace(vbCrLf, vbLf)
            body = body.Replace(vbCr, vbLf)
            body = body.Replace(vbLf, vbCrLf)
            ' After the three replacements every line ending is CRLF; CRLF and lone CR become LF
            ' first so that existing pairs are not doubled. The final CRLF is added so the
            ' terminator starts on its own line.
            If body.EndsWith(vbCrLf) = False Then body = body & vbCrLf
            ' With a base64 transfer encoding, the body is encoded in CHARSET and cut into lines
            ' of 72 characters.
            If CHARBIT.ToLower = "base64" Then
                Dim vbs64 As String
                vbs64 = SMTP_Base64(body, 0, True)
                Do Until vbs64 = ""
                    If vbs64.Length >= 72 Then
                        vsdt = vsdt & vbs64.Substring(0, 72) & _
                         vbCrLf
                        vbs64 = vbs64.Substring(72)
                    Else
                        vsdt = vsdt & vbs64 & _
                         vbCrLf
                        vbs64 = ""
                    End If
                Loop
            Else
                vsdt = vsdt & body
                ' A line starting with a dot gets a second one, which the server takes off again,
                ' so that a lone dot does not end the data and no leading dot is lost.
                vsdt = vsdt.Replace( _
                 vbCrLf & ".", vbCrLf & "..")
            End If
            vrcv = SMTP_WriteAndRead( _
                vstm, _
                vsdt, False)
            '添付ファイル
            vsdt = ""
            ' fils lists attachment paths one per line, with any line ending; empty lines and
            ' paths with no existing file are skipped without error.
            If fils <> "" Then
                fils = fils.Replace(vbCrLf, vbLf)
                fils = fils.Replace(vbCr, vbLf)
                Dim vfls() As String = Split(fils, vbLf)
                Dim wsb As Integer
                For wsb = 0 To vfls.Length - 1
                    If vfls(wsb) <> "" Then
                        If File.Exists(vfls(wsb)) Then
                            SMTP_SendFile(vstm, vbdr, vfls(wsb))
                        End If
                    End If
                Next
            End If
            ' With attachments the closing boundary ends the multipart body.
            If vbdr <> "" Then SMTP_WriteAndRead(vstm, vbCrLf & "--" & vbdr & "--", False)
            '終了コード"\r\n.\r\n"
            vrcv = SMTP_WriteAndRead( _
                vstm, _
                vbCrLf & "." & vbCrLf, True)
            ' The dot line ends DATA, and only a 2xx reply means the server accepted the message.
            ' The reply to QUIT is read but not checked.
            If vrcv.IndexOf("2") <> 0 Then
                Throw New Exception("DATAエラー(2):" & vrcv)
            End If
            vrcv = SMTP_WriteAndRead( _
                vstm, _
                "QUIT" & vbCrLf, True)
            ' An empty string means success; any exception, including the protocol errors thrown
            ' above, is returned as its message.
            Return ""
        Catch ex As Exception
            Return ex.Message
        Finally
            If vstm IsNot Nothing Then
                vstm.Close()
                vstm.Dispose()
            End If
            If vtcp IsNot Nothing Then vtcp.Close()
            ' Recorded even after a failure, so the next call on this instance still waits
            ' CONWSEC.
            LASTTIC = Now.Ticks
        End Try

    End Function

    ''' <summary>
    ''' Returns True as soon as one CR-separated line of the EHLO reply contains key after "AUTH",
    ''' or contains key and no "AUTH" at all, both compared in upper case. A line with neither gives
    ''' -1 &lt; -1 and does not match. For example, "250-AUTH PLAIN LOGIN" matches both LOGIN and
    ''' PLAIN, so SmtpSend picks LOGIN.
    ''' </summary>
    Private Function SMTP_EHLO_Check( _
        ByVal rst As String, _
        ByVal key As String) As Boolean

        Dim vtmp() As String = rst.Split(ControlChars.Cr)
        Dim wsa As Integer
        For wsa = 0 To vtmp.Length - 1
            Dim vau = vtmp(wsa).ToUpper.IndexOf("AUTH")
            Dim vky = vtmp(wsa).ToUpper.IndexOf(key)
            If vau < vky Then
                Return True
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' Computes the CRAM-MD5 digest: HMAC-MD5 keyed with the ASCII bytes of the password over the
    ''' raw challenge bytes, returned as 32 lowercase hex characters.
    ''' </summary>
    Private Function SMTP_CreateCRAM_MD5( _
        ByVal dat() As Byte, _
        ByVal pas As String) As String

        Dim vdat() As Byte = _
         System.Text.Encoding.ASCII.GetBytes(pas)
        Dim vcry As New System.Security.Cryptography.HMACMD5(vdat)
        Dim vary() As Byte = vcry.ComputeHash(dat)
        Dim vsb As New Text.StringBuilder()
        Dim vtmp As Byte
        For Each vtmp In vary
            vsb.Append(vtmp.ToString("x2"))
        Next
        Return vsb.ToString()

    End Function

    ''' <summary>
    ''' Writes one attachment part to the open DATA stream: the boundary line, part headers with the
    ''' file name as an encoded word, a blank line, then the file content as base64 lines. Nothing
    ''' is read back from the server. Reader and file are closed in Finally, and errors propagate to
    ''' SmtpSend, which returns their message.
    ''' </summary>
    Private Function SMTP_SendFile( _
        ByVal stm As Object, _
        ByVal bod As String, _
        ByVal pth As String) As Byte()

        Dim vdt() As Byte = New Byte() {}
        Dim vstm As Stream = Nothing
        Dim vrdr As BinaryReader = Nothing

        Try
            'ファイルオープン
            vstm = System.IO.File.Open( _
             pth, _
             FileMode.Open, _
             FileAccess.Read)
            vrdr = New BinaryReader(vstm)
            'バナー
            Dim vfnm As String = System.IO.Path.GetFileName(pth)
            Dim vban As String = ""
            vban = vban & vbCrLf & "--" & bod & vbCrLf
            vban = vban & "Content-Type: application/octet-stream;" & vbCrLf
            vban = vban & vbTab & "name=" & ControlChars.Quote & _
             SMTP_Base64(vfnm, 1, False) & ControlChars.Quote & vbCrLf
            vban = vban & "Content-Transfer-Encoding: base64" & vbCrLf
            vban = vban & "Content-Disposition: attachment;" & vbCrLf
            vban = vban & vbTab & "filename=" & ControlChars.Quote & _
             SMTP_Base64(vfnm, 1, False) & ControlChars.Quote & vbCrLf
            vban = vban & vbCrLf
            SMTP_WriteAndRead( _
                stm, _
                vban, False)
            Dim viof As New FileInfo(pth)
            Dim vini As Long = 0
            ' Reads the file one byte at a time, growing vdt by one each step. Each full block of
            ' 54 bytes encodes to exactly 72 base64 characters without padding, so every line but
            ' the last is 72 characters long.
            Do Until vini >= viof.Length
                ReDim Preserve vdt(vdt.GetLength(0))
                vrdr.Read(vdt, vdt.GetLength(0) - 1, 1)
                vini = vini + 1
                If vdt.Length >= 54 Then
                    Dim vsdt As String = _
                     Convert.ToBase64String(vdt) & vbCrLf
                    SMTP_WriteAndRead( _
                        stm, _
                        vsdt, False)
                    ReDim vdt(-1)
                End If
            Loop
            ' The remaining 1 to 53 bytes form the last line, which may carry padding.
            If vdt.Length >= 1 Then
                Dim vsdt As String = _
                 Convert.ToBase64String(vdt) & vbCrLf
                SMTP_WriteAndRead( _
                    stm, _
                    vsdt, False)
                ReDim vdt(-1)
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If vrdr IsNot Nothing Then vrdr.Close()
            If vstm IsNot Nothing Then vstm.Close()
        End Try

        Return vdt

    End Function

    ''' <summary>
    ''' Encodes text for the wire in CHARSET, and an empty string stays empty. With hank False, text
    ''' whose Shift_JIS byte count equals its length, such as "Hello", is returned unchanged.
    ''' Otherwise mode 0 gives bare base64 (used for AUTH data), and any other mode gives an encoded
    ''' word "=?CHARSET?B?...?=" for headers.
    ''' </summary>
    Private Function SMTP_Base64(str As String, _
        ByVal mode As Integer, _
        ByVal hank As Boolean) As String
        '変換
        If str <> "" Then
            If hank = False Then
                If str.Length = _
                 System.Text.Encoding.GetEncoding( _
                  "Shift_JIS").GetByteCount(str) Then Return str
            End If
            Dim venc As Encoding
            venc = Encoding.GetEncoding(CHARSET)
            If mode = 0 Then
                Return Convert.ToBase64String(venc.GetBytes(str))
            Else
                Return "=?" & CHARSET & "?B?" & _
                 Convert.ToBase64String(venc.GetBytes(str)) & "?="
            End If
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Writes req in CHARSET unless it is empty (an empty req just reads the greeting). When res is
    ''' True it reads until a complete SMTP reply has arrived and returns it as ASCII text,
    ''' continuation lines included. A read of 0 bytes throws "Receive Error."
    ''' </summary>
    Private Function SMTP_WriteAndRead( _
        ByVal stm As Object, _
        ByVal req As String, _
        ByVal res As Boolean) As String

        Dim vrcv As String
        vrcv = ""

        If req <> "" Then
            'Send
            Dim vsdt() As Byte = Encoding.GetEncoding(CHARSET).GetBytes(req)
            stm.Write(vsdt, 0, vsdt.Length)
            stm.Flush()
        End If

        '返事なし
        If res = False Then
            Return vrcv
        End If

        'Response
        Dim vbuf() As Byte, vall() As Byte
        vbuf = New Byte() {}
        Dim vsiz As Integer
        Do
            ' Each read gets a fresh 1 MB buffer, which is trimmed to the bytes actually received
            ' and appended to vbuf; the whole reply so far is then decoded again.
            ReDim vall(1024 * 1024 - 1)
            vsiz = 0
            vsiz = stm.Read(vall, 0, vall.Length)
            If vsiz > 0 Then
                ReDim Preserve vall(vsiz - 1)
                ReDim Preserve vbuf(vbuf.Length + vall.Length - 1)
                vall.CopyTo(vbuf, vbuf.Length - vall.Length)
                vrcv = Encoding.ASCII.GetString(vbuf)
            Else
                Throw New Exception("Receive Error.")
            End If
            ' A reply is complete only when the text ends with CRLF and its last line has a space
            ' before any hyphen. "250-SIZE 1000\r\n" keeps reading, while "250-SIZE 1000\r\n250
            ' OK\r\n" stops.
            If vrcv.EndsWith(vbCrLf) Then
                Dim vwp As Integer = vrcv.Length
                Dim wrj As Integer
                For wrj = 1 To 2
                 ' The first pass finds the final CRLF and the second pass the one before it. When
                 ' there is none, vwp becomes -2, so vwp + 2 starts the last line at index 0.
                 vwp = vrcv.LastIndexOf(vbCrLf, vwp)
                 If wrj = 2 Then
                  If vwp < 0 Then
                   vwp = -2
                  End If
                  Dim vpw As String = vrcv.Substring(vwp + 2)
                  Dim vsp As Integer = vpw.IndexOf(" ")
                  Dim vmi As Integer = vpw.IndexOf("-")
                  If vsp < 0 Then vsp = vrcv.Length
                  If vmi < 0 Then vmi = vrcv.Length
                  If vsp < vmi Then
                   Exit Do
                  End If
                 End If
                 If vwp < 0 Then Exit For
                Next
            End If
        Loop

        Return vrcv

    End Function

    '**********************************************************************
    'Mail Receive
    '**********************************************************************

    Public Function PopRecv( _
        ByVal serv As String, _
        ByVal port As Integer, _
        ByVal user As String, _
        ByVal pass As String, _
        ByVal cmmd As String, _
        Optional ByVal apop As Boolean = False, _
        Optional ByVal sslf As Boolean = False, _
        Optional ByVal sslt As String = "AUTO")

        ' Connects, logs in, sends the single command cmmd and reads its reply; the greeting, the
        ' login and the command's reply must each start with "+OK". On success the result is a
        ' one-element String array holding the reply, and on any failure it is the exception
        ' message as a plain String, so callers tell the outcomes apart by type.
        Dim vstm As Object = Nothing
        Dim vtcp As TcpClient = Nothing

        Try
            'コネクション送信待機
            Dim octk As Long = CONWSEC - (Now.Ticks - LASTTIC) _
             / TimeSpan.TicksPerMillisecond
            ' Same spacing as in SmtpSend, shared through LASTTIC.
            If octk > 0 Then Threading.Thread.Sleep(octk)

            'コネクション
            vtcp = New TcpClient
            'セキュア
            sslt = sslt.ToUpper
            If sslf Then
                ' For POP3, sslf always means implicit SSL from connect time; the sslt passed in
                ' is overridden, and no STLS upgrade is done.
                sslt = "SSL"
            End If
            '送信
            vtcp.Connect(serv, port)
            vtcp.ReceiveTimeout = TOTMSEC
            vtcp.SendTimeout = TOTMSEC
            If sslf AndAlso sslt = "SSL" Then
                vstm = New SslStream(vtcp.GetStream)
                vstm.AuthenticateAsClient(serv)
            Else
                vstm = vtcp.GetStream
            End If
            Dim vrcv As String
            Dim vapk As String = ""
            vrcv = POP_WriteAndRead( _
                vstm, _
                "")
            If vrcv.IndexOf("+OK") <> 0 Then
                Throw New Exception("POPサーバー接続エラー:" & vrcv)
            End If
            Dim vwp, vwp2 As Integer
            ' Takes the APOP timestamp from the greeting, angle brackets included, so "+OK ready
            ' <1896.697@host>" gives "<1896.697@host>". With no brackets vapk stays empty, and
            ' APOP then hashes the password alone.
            vwp = vrcv.IndexOf("<")
            If vwp >= 0 Then
                vwp2 = vrcv.IndexOf(">", vwp)
                If vwp >= 0 And vwp2 >= 0 And vwp2 > vwp Then
                    vapk = vrcv.Substring(vwp, vwp2 + 1 - vwp)
                End If
            End If
            ' APOP sends an MD5 digest of timestamp plus password in place of the password;
            ' otherwise USER and PASS send the password as typed.
            If apop Then
                Dim vcmd As String = POP_CreateAPOP_MD5(vapk, pass)
                vrcv = POP_WriteAndRead( _
                    vstm, _
                    "APOP " & user & " " & vcmd & vbCrLf)
                If vrcv.IndexOf("+OK") <> 0 Then
                    Throw New Exception("APOPエラー:" & vrcv)
                End If
            Else
                vrcv = POP_WriteAndRead( _
                    vstm, _
                    "USER " & user & vbCrLf)
                If vrcv.IndexOf("+OK") <> 0 Then
                    Throw New Exception("USERエラー:" & vrcv)
                End If
                vrcv = POP_WriteAndRead( _
                    vstm, _
                    "PASS " & pass & vbCrLf)
                If vrcv.IndexOf("+OK") <> 0 Then
                    Throw New Exception("PASSエラー:" & vrcv)
                End If
            End If
            vtcp.ReceiveTimeout = TOTMSE2
            vtcp.SendTimeout = TOTMSE2
            ' POP_WriteAndRead finds the end of the reply from the command name, so cmmd must be a
            ' single POP3 command such as "RETR 1" or "STAT".
            Dim vdat As String = _
             POP_WriteAndRead( _
                vstm, _
                cmmd & vbCrLf)
            If vdat.IndexOf("+OK") <> 0 Then
                Throw New Exception(cmmd & "エラー:" & vdat)
            End If
            vrcv = POP_WriteAndRead( _
                vstm, _
                "QUIT" & vbCrLf)
            Return New String() {vdat}
        Catch ex As Exception
            Return ex.Message
        Finally
            If vstm IsNot Nothing Then
                vstm.Close()
                vstm.Dispose()
            End If
            If vtcp IsNot Nothing Then vtcp.Close()
            LASTTIC = Now.Ticks
        End Try

    End Function

    ''' <summary>
    ''' APOP digest: MD5 of the ASCII bytes of the timestamp followed by the password, as 32
    ''' lowercase hex characters.
    ''' </summary>
    Private Function POP_CreateAPOP_MD5( _
        ByVal dat As String, _
        ByVal pas As String) As String

        Dim vdat() As Byte = _
         System.Text.Encoding.ASCII.GetBytes(dat & pas)
        Dim vcry As New System.Security.Cryptography.MD5CryptoServiceProvider()
        Dim vary() As Byte = vcry.ComputeHash(vdat)
        Dim vsb As New Text.StringBuilder()
        Dim vtmp As Byte
        For Each vtmp In vary
            vsb.Append(vtmp.ToString("x2"))
        Next
        Return vsb.ToString()

    End Function

    ''' <summary>
    ''' Sends req in ASCII (nothing when it is empty, as for the greeting) and reads until the reply
    ''' is complete. RETR, TOP, CAPA, and LIST or UIDL without an argument end at CRLF.CRLF, and
    ''' every other command ends at the first CRLF. A reply that begins with "-" ends at CRLF
    ''' whatever the command.
    ''' </summary>
    Private Function POP_WriteAndRead( _
        ByVal stm As Object, _
        ByVal req As String) As String

        Dim vsnd As String, vhed() As Byte _
         , vend() As Byte
        Dim vdat As String, vrdt() As Byte

        If req <> "" Then
            'Send
            Dim vsdt() As Byte = Encoding.ASCII.GetBytes(req)
            stm.Write(vsdt, 0, vsdt.Length)
            stm.Flush()
        End If

        'Response
        vsnd = req.Trim.ToUpper
        vhed = System.Text.Encoding.ASCII.GetBytes(vbCrLf)
        vend = System.Text.Encoding.ASCII.GetBytes(vbCrLf)
        If vsnd.StartsWith("RETR") Or _
         vsnd.StartsWith("TOP") Or _
         vsnd.StartsWith("CAPA") Then
            vend = System.Text.Encoding.ASCII.GetBytes( _
             vbCrLf & "." & vbCrLf)
        ElseIf vsnd.StartsWith("LIST") And vsnd.Length <= 4 Then
            vend = System.Text.Encoding.ASCII.GetBytes( _
             vbCrLf & "." & vbCrLf)
        ElseIf vsnd.StartsWith("UIDL") And vsnd.Length <= 4 Then
            vend = System.Text.Encoding.ASCII.GetBytes( _
             vbCrLf & "." & vbCrLf)
        End If
        vdat = ""
        vrdt = New Byte() {}
        Dim vall() As Byte
        Dim vsiz As Integer
        Dim vsh As Integer, vse As Integer
        ' Only the first byte received decides the status, and a buffer that starts with neither
        ' "+" nor "-" keeps reading. For an error reply vdat is filled inside the loop, which
        ' skips the charset decoding below.
        Do
            ReDim vall(1024 * 1024 - 1)
            vsiz = 0
            vsiz = stm.Read(vall, 0, vall.Length)
            If vsiz > 0 Then
                ReDim Preserve vall(vsiz - 1)
                ReDim Preserve vrdt(vrdt.Length + vall.Length - 1)
                vall.CopyTo(vrdt, vrdt.Length - vall.Length)
            Else
                Throw New Exception("Receive Error.")
            End If
            '終わりの文字検査
            If vrdt(0) = Asc("-") Then
                For vsh = 0 To vhed.Length - 1
                    If vrdt(vrdt.Length - vhed.Length + vsh) <> vhed(vsh) Then
                        Exit For
                    End If
                    If vsh >= vhed.Length - 1 Then
                        vdat = Encoding.ASCII.GetString(vrdt)
                        Exit Do
                    End If
                Next
            ElseIf vrdt(0) = Asc("+") Then
                For vse = 0 To vend.Length - 1
                    If vrdt(vrdt.Length - vend.Length + vse) <> vend(vse) Then
                        Exit For
                    End If
                    If vse >= vend.Length - 1 Then
                        Exit Do
                    End If
                Next
            End If
        Loop

        ' A RETR reply is decoded in the charset named by a text/plain Content-Type found anywhere
        ' in the message. It falls back to ISO-2022-JP when there is none or the name is not a
        ' known encoding; all other replies are ASCII.
        If vdat = "" Then
            If vsnd.StartsWith("RETR") Then
                Dim vchs As String, vcdx As String
                Try
                    vcdx = Encoding.ASCII.GetString(vrdt)
                    vchs = POP_GetValue(vcdx, "content-type", _
                     "text", "plain", "charset")
                    If vchs = "" Then vchs = "ISO-2022-JP"
                    vdat = Encoding.GetEncoding(vchs).GetString(vrdt)
                Catch
                    vchs = "ISO-2022-JP"
                    vdat = Encoding.GetEncoding(vchs).GetString(vrdt)
                End Try
            Else
                vdat = Encoding.ASCII.GetString(vrdt)
            End If
        End If

        Return vdat

    End Function

    ''' <summary>
    ''' Splits a raw message from RETR into its pieces, clearing all ByRef outputs first. fadr, tadr
    ''' and subj get decoded header values, and body gets the text, joining every text/plain part of
    ''' a multipart message. fils and pths get attachment names and temporary file paths,
    ''' CRLF-separated and in the same order.
    ''' </summary>
    Public Sub PopData( _
        ByVal mail As String, _
        ByRef fadr As String, _
        ByRef tadr As String, _
        ByRef subj As String, _
        ByRef body As String, _
        ByRef fils As String, _
        ByRef pths As String)

        Dim vbdr As String, vtmp As String, vfdt As String
        Dim vsht As Integer, vend As Integer
        Dim vnct, venc As String, vtyp() As Byte

        fadr = "" : tadr = "" : subj = "" : body = ""
        fils = "" : pths = ""

        Dim vhed As String = ""
        ' The header block is everything before the first blank line; a message with none is
        ' treated as all header.
        Dim vhds() As String = Split(mail, vbCrLf & vbCrLf)
        If vhds.Length > 0 Then vhed = vhds(0)

        '"From:"ヘッダ
        fadr = POP_GetValue(vhed, "from", "", "", "")
        fadr = POP_Base64(fadr, "")
        '"To:"ヘッダ
        tadr = POP_GetValue(vhed, "to", "", "", "")
        tadr = POP_Base64(tadr, "")
        ' Recipients are joined again with "," after each is trimmed, so "a@x; b@y" becomes
        ' "a@x,b@y".
        tadr = tadr.Replace(";", ",")
        Dim vadr() As String = Split(tadr, ",")
        tadr = ""
        Dim wsa As Integer
        For wsa = 0 To vadr.Length - 1
            tadr = tadr & vadr(wsa).Trim
            If wsa < vadr.Length - 1 Then
                tadr = tadr & ","
            End If
        Next
        '"Subject:"ヘッダ
        subj = POP_GetValue(vhed, "subject", "", "", "")
        subj = POP_Base64(subj, "")
        'バウンダリーを取得
        vbdr = POP_GetValue(vhed, "content-type", _
         "multipart", "mixed", "boundary")
        ' Only a multipart/mixed Content-Type supplies a boundary; any other message is taken as a
        ' single text body.
        If vbdr = "" Then
            vtmp = mail
            'content-transfer-encoding
            vnct = POP_GetValue(vtmp, _
             "content-transfer-encoding", "", "", "")
            'content-type:charset
            venc = POP_GetValue(vtmp, _
             "content-type", "text", "plain", "charset")
            ' The body starts after the first blank line, and a trailing CRLF.CRLF (5 characters)
            ' left from the POP3 reply is cut off.
            vsht = vtmp.IndexOf(vbCrLf & vbCrLf)
            If vsht >= 0 Then
                vsht = vsht + 4
                If vtmp.EndsWith(vbCrLf & "." & vbCrLf) Then
                    body = vtmp.Substring(vsht, vtmp.Length - vsht - 5)
                Else
                    body = vtmp.Substring(vsht)
                End If
                ' A base64 body is decoded only when a charset is known; anything else keeps the
                ' text as received.
                If vnct.ToLower = "base64" And venc <> "" Then
                    body = POP_Base64(body, venc)
                Else
                    ' Undoes dot-stuffing by turning ".." at the start of a line into ".".
                    body = Regex.Replace(body, "^\.\.", ".", RegexOptions.Multiline)
                End If
            End If
        Else
            vtmp = mail
            ' Splitting on CRLF--boundary leaves the preamble at index 0, which is skipped. The
            ' closing "--" piece has neither charset nor name and is ignored as well.
            Dim vbds() As String = _
             Split(vtmp, vbCrLf & "--" & vbdr)
            Dim wsb As Integer
            For wsb = 1 To vbds.Length - 1
                vtmp = vbds(wsb)
                vnct = POP_GetValue(vtmp, _
                 "content-transfer-encoding", "", "", "")
                venc = POP_GetValue(vtmp, _
                 "content-type", "text", "plain", "charset")
                ' A part counts as text when its Content-Type holds text, plain and a charset, and
                ' its content after the part header is appended to body.
                If venc <> "" Then
                    vsht = vbds(wsb).IndexOf(vbCrLf & vbCrLf)
                    If vsht >= 0 Then
                        vsht = vsht + 4
                        vfdt = vbds(wsb).Substring(vsht)
                        If vfdt.EndsWith(vbCrLf & "." & vbCrLf) Then
                            vfdt = vfdt.Substring(0, vfdt.Length - 5)
                        End If
                        If vnct.ToLower = "base64" And venc <> "" Then
                            body = body & POP_Base64(vfdt, venc)
                        Else
                            body = body & Regex.Replace(vfdt, "^\.\.", ".", RegexOptions.Multiline)
                        End If
                    End If
                Else
                    ' Any other part with a name parameter in its Content-Type becomes an
                    ' attachment; parts without one are dropped.
                    Dim vnam As String = POP_GetValue(vtmp, _
                     "content-type", "", "", "name")
                    If vnam <> "" Then
                        If fils <> "" Then
                            fils = fils & vbCrLf
                            pths = pths & vbCrLf
                        End If
                        ' The name is decoded from encoded words before its extension is taken, so
                        ' the temporary file keeps the original extension.
                        vnam = POP_Base64(vnam, "")
                        Dim vext As String = IO.Path.GetExtension(vnam)
                        fils = fils & vnam

                        Dim vdat As String = ""
                        vtyp = New Byte() {}
                        vsht = vbds(wsb).IndexOf(vbCrLf & vbCrLf)
                        If vsht >= 0 Then
                            vsht = vsht + 4
                            vdat = vbds(wsb).Substring(vsht)
                            ' The base64 data is cut at the first blank line after the part
                            ' header; other data keeps its blank lines.
                            vend = vdat.IndexOf(vbCrLf & vbCrLf)
                            If vend >= 0 And vnct.ToLower = "base64" Then
                                vdat = vdat.Substring(0, vend)
                            End If
                            If vdat.EndsWith(vbCrLf & "." & vbCrLf) Then
                                vdat = vdat.Substring(0, vdat.Length - 5)
                            End If
                        End If
                        ' An empty part gives an empty array and so an empty file. Data in any
                        ' other transfer encoding (7bit, 8bit, quoted-printable) is saved as its
                        ' text in CHARSET.
                        If vnct.ToLower = "base64" Then
                            vtyp = System.Convert.FromBase64String(vdat)
                        Else
                            vtyp = Encoding.GetEncoding(CHARSET).GetBytes(vdat)
                        End If
                        pths = pths & POP_WriteFile(vtyp, vext)
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Returns the value of the first header named key1 (case-insensitive, at a line start) whose
    ''' unfolded value contains key2 and key3; an empty key skips that test. With para empty the
    ''' whole trimmed value is returned, otherwise the value of parameter para within it, without
    ''' quotes. Values keep their original case, and "" is returned when no header qualifies.
    ''' </summary>
    Public Function POP_GetValue( _
        ByVal mail As String, _
        ByVal key1 As String, _
        ByVal key2 As String, _
        ByVal key3 As String, _
        ByVal para As String) As String

        para = para.ToLower
        key1 = key1.ToLower : key2 = key2.ToLower : key3 = key3.ToLower
        Dim vwp1, vwp2, vwp3 As Integer
        Dim vrtn As String = ""
        Dim vhed As String, vres As String

        ' A leading LF lets the first line match LF plus key1 like any other line, and tabs become
        ' spaces so folded lines that start with a tab unfold.
        vhed = vbLf & mail
        vhed = vhed.Replace(vbTab, " ")
        vhed = vhed.Replace(vbCrLf, vbLf)
        vhed = vhed.Replace(vbCr, vbLf)
        vres = vhed

        ' vhed is the lowercase copy used for searching and vres the original-case copy; both get
        ' the same cuts, so indexes found in vhed apply to vres.
        vhed = vhed.ToLower
        ' vnxh and vnxr keep the text after the last header name found, so that the search for
        ' the next header with the same name goes on there once a value has been cut out.
        Dim vnxh As String = vhed, vnxr As String = vres
        Do
            vhed = vnxh : vres = vnxr
            vwp1 = vhed.IndexOf(vbLf & key1)
            If vwp1 < 0 Then
                Return ""
            Else
                vhed = vhed.Substring(vwp1 + key1.Length + 1)
                vres = vres.Substring(vwp1 + key1.Length + 1)
                vnxh = vhed : vnxr = vres
                ' The name must be followed directly by a colon, so a search for "to" skips a line
                ' such as "to-x: ..." and goes on.
                If vhed.StartsWith(":") Then
                    vhed = vhed.Substring(1)
                    vres = vres.Substring(1)
                    ' The value runs to the first line break that no space follows, so folded
                    ' lines stay and the next header's name or the blank line ends it. A colon
                    ' inside the value, as in "Re: ...", is kept.
                    Dim vnxt As Match = Regex.Match(vhed, "\n[^ ]")
                    If vnxt.Success Then
                        vhed = vhed.Substring(0, vnxt.Index)
                        vres = vres.Substring(0, vnxt.Index)
                    End If
                    vhed = vhed.Replace(vbLf, " ")
                    vres = vres.Replace(vbLf, " ")
                    vhed = vhed.Trim()
                    vres = vres.Trim()
                    ' A header that lacks key2 or key3 does not end the search; the next header
                    ' with the same name is tried.
                    If key2 <> "" Then
                        vwp2 = vhed.IndexOf(key2)
                        If vwp2 < 0 Then
                            Continue Do
                        End If
                    End If
                    If key3 <> "" Then
                        vwp2 = vhed.IndexOf(key3)
                        If vwp2 < 0 Then
                            Continue Do
                        End If
                    End If
                    If para <> "" Then
                        vwp3 = vhed.IndexOf(para)
                        If vwp3 < 0 Then
                            Continue Do
                        Else
                            vhed = vhed.Substring(vwp3 + para.Length)
                            vres = vres.Substring(vwp3 + para.Length)
                            Dim vfrs, vfre As Integer
                            Dim wfs, wfe As Integer
                            'クオート
                            vfrs = 0
                            ' Skips spaces, "=" and line breaks after the parameter name, plus one
                            ' opening quote, then takes characters up to a space, ";", quote or
                            ' line break. For 'charset="ISO-2022-JP"' this gives ISO-2022-JP.
                            For wfs = 0 To vhed.Length - 1
                                If vhed.Substring(wfs, 1) = " " Or _
                                 vhed.Substring(wfs, 1) = "=" Or _
                                 vhed.Substring(wfs, 1) = vbLf Then
                                    vfrs = wfs + 1
                                ElseIf vhed.Substring(wfs, 1) = """" Then
                                    vfrs = wfs + 1
                                    Exit For
                                Else
                                    Exit For
                                End If
                            Next
                            vfre = 0
                            For wfe = vfrs To vhed.Length - 1
                                If vhed.Substring(wfe, 1) <> " " And _
                                 vhed.Substring(wfe, 1) <> ";" And _
                                 vhed.Substring(wfe, 1) <> """" And _
                                 vhed.Substring(wfe, 1) <> vbLf Then
                                    vfre = wfe + 1
                                Else
                                    Exit For
                                End If
                            Next
                            ' An empty parameter value counts as not found, and the search moves
                            ' on to the next header.
                            If vfre - vfrs <= 0 Then
                            Else
                                vrtn = vres.Substring(vfrs, vfre - vfrs)
                                Exit Do
                            End If
                        End If
                    Else
                        vrtn = vres
                        Exit Do
                    End If
                End If
            End If
        Loop

        Return vrtn

    End Function

    ''' <summary>
    ''' Decodes base64 text. With enm empty, B-encoded words are replaced one at a time by their
    ''' text in the charset they name until a pass changes nothing, so "Re: =?UTF-8?B?...?=" keeps
    ''' "Re: " and gets the decoded word. With enm given, the whole string is base64-decoded in that
    ''' encoding. On bad base64 or an unknown charset the string is returned as it stands.
    ''' </summary>
    Public Function POP_Base64(str As String, enm As String) As String

        '変換
        If enm = "" Then
            Dim vstr, vadd, vbfr, vaft As String
            Do
                vbfr = str : vstr = str : vadd = "" : vaft = ""
                Dim vsin, venc, vend As Integer
                ' Each pass handles the first encoded word: the charset is the text between "=?"
                ' and "?B?" (matched in any case), the data runs up to the next "?=". If it fails
                ' to decode, str is unchanged, the loop ends, and any later encoded words stay
                ' encoded.
                vsin = str.IndexOf("=?")
                If vsin >= 0 Then
                    venc = str.ToLower.IndexOf("?b?", vsin + 2)
                    If venc >= 0 Then
                        vend = str.IndexOf("?=", venc + 3)
                        If vend >= 0 Then
                            Try
                                vstr = str.Substring(0, vsin)
                                enm = str.Substring(vsin + 2, venc - (vsin + 2))
                                vadd = str.Substring(venc + 3, vend - (venc + 3))
                                vaft = str.Substring(vend + 2)
                                Dim vdat() As Byte = Convert.FromBase64String(vadd)
                                vadd = System.Text.Encoding.GetEncoding(enm).GetString(vdat)
                                str = vstr & vadd & vaft
                            Catch ex As Exception
                                vstr = vbfr : vadd = "" : vaft = ""
                            End Try
                        End If
                    End If
                End If
            Loop Until vbfr = str
        Else
            Try
                Dim vdat() As Byte = Convert.FromBase64String(str)
                str = System.Text.Encoding.GetEncoding(enm).GetString(vdat)
            Catch ex As Exception
            End Try
        End If

        Return str

    End Function

    ''' <summary>
    ''' Running number for attachment file names, kept per instance.
    ''' </summary>
    Private PTHSSEC As Integer = 0
    ''' <summary>
    ''' Tick count at which the last SMTP or POP3 connection closed; 0 means none yet.
    ''' </summary>
    Private LASTTIC As Long = 0

    ''' <summary>
    ''' Creates a new folder for this instance's attachments, named "Non_" plus a random name under
    ''' the temp path; a failure to create it is ignored here.
    ''' </summary>
    Public Sub New()
        TEMPFLD = IO.Path.GetTempPath & "Non_" & IO.Path.GetRandomFileName
        Try
            Directory.CreateDirectory(TEMPFLD)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes one attachment's bytes to a new file in TEMPFLD and returns its path. Each name is
    ''' the next counter value as 8 digits plus ext, so the third file saved with ".jpg" is
    ''' "00000003.jpg". After 99999999 the counter restarts at 1, and FileMode.Create overwrites any
    ''' existing file.
    ''' </summary>
    Private Function POP_WriteFile( _
        ByVal fdt() As Byte, _
        ByVal ext As String) As String

        Dim vstm As Stream = Nothing
        Dim vwrt As BinaryWriter = Nothing
        Dim vpth As String = ""

        Try
            PTHSSEC = PTHSSEC + 1
            If PTHSSEC > 99999999 Then PTHSSEC = 1
            vpth = TEMPFLD & "\" & PTHSSEC.ToString("00000000") & ext
            vstm = System.IO.File.Open( _
             vpth, _
             FileMode.Create, _
             FileAccess.Write)
            vwrt = New BinaryWriter(vstm)
            vwrt.Write(fdt)
        Catch ex As Exception
            Throw ex
        Finally
            If vwrt IsNot Nothing Then vwrt.Close()
            If vstm IsNot Nothing Then vstm.Close()
        End Try

        Return vpth

    End Function

End Class
