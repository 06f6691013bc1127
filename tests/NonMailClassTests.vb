Imports System.IO
Imports PcEvMail

Public Class NonMailClassTests
    Private Const Greeting = "220 peer ESMTP" & vbCrLf
    ''' <summary>
    ''' This is a multi-line EHLO reply: "250-" lines continue it, the "250 " line ends it, and it
    ''' lists LOGIN, PLAIN and CRAM-MD5.
    ''' </summary>
    Private Const Ehlo = "250-peer" & vbCrLf & "250-AUTH LOGIN PLAIN CRAM-MD5" & vbCrLf & "250 HELP" & vbCrLf
    Private Const Ok = "250 ok" & vbCrLf
    Private Const Data = "354 go" & vbCrLf
    Private Const Bye = "221 bye" & vbCrLf

    Private ReadOnly mail As New NonMailClass With {.CONWSEC = 0}

    ' A whole send to one recipient, with the given replies to the sign-in.
    Private Function Send(auth As String, ParamArray authReplies() As String) As ScriptedPeer
        ' The script answers, in order, the greeting, EHLO, each sign-in step, MAIL FROM, one RCPT
        ' TO, DATA, the message end and QUIT. A command beyond the script gets no reply.
        Dim peer As New ScriptedPeer({Greeting, Ehlo}.Concat(authReplies).Concat({Ok, Ok, Data, Ok, Bye}).ToArray())
        ' An empty result means sent; the empty ninth argument means no attachment.
        Assert.Equal("", mail.SmtpSend("127.0.0.1", peer.Port, "tim", "tanstaaftanstaaf", "tim@example.com",
                                       "to@example.com", "s", "b", "", auth))
        Return peer
    End Function

    <Fact>
    Public Sub SmtpSend_Auto_SignsInWithLogin_AndSendsTheMessage()
        ' With the method left empty and LOGIN offered, sign-in takes two 334 prompts and a 235.
        ' Three 250s then cover MAIL FROM and the two RCPT TOs.
        Dim peer As New ScriptedPeer(Greeting, Ehlo, "334 VXNlcm5hbWU6" & vbCrLf, "334 UGFzc3dvcmQ6" & vbCrLf,
                                     "235 ok" & vbCrLf, Ok, Ok, Ok, Data, Ok, Bye)
        ' Addresses separated by "; " become separate recipients.
        Assert.Equal("", mail.SmtpSend("127.0.0.1", peer.Port, "tim", "tanstaaftanstaaf", "tim@example.com",
                                       "a@x.example; b@y.example", "件名", "line" & vbCrLf & "." & vbCrLf & ".x" & vbCrLf & "end", ""))
        Dim sent = peer.Received
        ' The user name and password each go out Base64-encoded on their own line.
        Assert.Contains(vbCrLf & "AUTH LOGIN" & vbCrLf & "dGlt" & vbCrLf & "dGFuc3RhYWZ0YW5zdGFhZg==" & vbCrLf &
                        "MAIL FROM:<tim@example.com>" & vbCrLf &
                        "RCPT TO:<a@x.example>" & vbCrLf & "RCPT TO:<b@y.example>" & vbCrLf & "DATA" & vbCrLf, sent)
        ' The To header puts each further address on a tab-indented continuation line.
        Assert.Contains(vbCrLf & "To: <a@x.example>," & vbCrLf & vbTab & "<b@y.example>" & vbCrLf, sent)
        ' A non-ASCII subject goes out as an ISO-2022-JP Base64 encoded-word.
        Assert.Contains(vbCrLf & "Subject: =?ISO-2022-JP?B?GyRCN29MPhsoQg==?=" & vbCrLf, sent)
        ' every line that starts with a dot gets a second one
        Assert.Contains(vbCrLf & "line" & vbCrLf & ".." & vbCrLf & "..x" & vbCrLf & "end" & vbCrLf & vbCrLf & "." & vbCrLf & "QUIT" & vbCrLf, sent)
    End Sub

    <Fact>
    Public Sub SmtpSend_PlainAndCramMd5_SendTheirAnswers()
        ' PLAIN sends one Base64 line after an empty 334 challenge.
        Assert.Contains(vbCrLf & "AUTH PLAIN" & vbCrLf & "dGltAHRpbQB0YW5zdGFhZnRhbnN0YWFm" & vbCrLf,
                        Send("PLAIN", "334 " & vbCrLf, "235 ok" & vbCrLf).Received)
        ' RFC 2195's example challenge and answer
        Assert.Contains(vbCrLf & "AUTH CRAM-MD5" & vbCrLf & "dGltIGI5MTNhNjAyYzdlZGE3YTQ5NWI0ZTZlNzMzNGQzODkw" & vbCrLf,
                        Send("CRAM-MD5", "334 PDE4OTYuNjk3MTcwOTUyQHBvc3RvZmZpY2UucmVzdG9uLm1jaS5uZXQ+" & vbCrLf, "235 ok" & vbCrLf).Received)
        ' A server without AUTH answers 502, and the send goes on unsigned
        Assert.Contains(vbCrLf & "AUTH LOGIN" & vbCrLf & "MAIL FROM:<tim@example.com>" & vbCrLf,
                        Send("LOGIN", "502 unknown command" & vbCrLf).Received)
    End Sub

    <Fact>
    Public Sub SmtpSend_Refusals_ReturnTheirError()
        ' With an empty user and password no AUTH is sent, so the Ok answers MAIL FROM and the 550
        ' refuses the recipient.
        Dim peer As New ScriptedPeer(Greeting, Ehlo, Ok, "550 no such user" & vbCrLf)
        ' A refusal returns the command name, "エラー:" and the server's whole reply line, CRLF
        ' included.
        Assert.Equal("RCPT TOエラー:550 no such user" & vbCrLf,
                     mail.SmtpSend("127.0.0.1", peer.Port, "", "", "me@example.com", "nobody@example.com", "s", "b", ""))
        ' SSL on a port other than 465 asks for STARTTLS
        peer = New ScriptedPeer(Greeting, Ehlo, "454 TLS not available" & vbCrLf)
        ' The last argument True asks for SSL, and the refused STARTTLS ends the send.
        Assert.Equal("STARTTLSエラー:454 TLS not available" & vbCrLf,
                     mail.SmtpSend("127.0.0.1", peer.Port, "", "", "me@example.com", "to@example.com", "s", "b", "", "AUTO", True))
        ' STARTTLS is the last thing sent, so no QUIT follows a refusal here.
        Assert.EndsWith(vbCrLf & "STARTTLS" & vbCrLf, peer.Received)
    End Sub

    <Fact>
    Public Sub SmtpSend_Attachment_GoesOutAsABase64Part()
        Dim file = Path.Combine(Path.GetTempPath(), "添付.bin")
        Dim bytes = Enumerable.Range(0, 200).Select(Function(i) CByte(i)).ToArray()
        IO.File.WriteAllBytes(file, bytes)
        Dim peer As New ScriptedPeer(Greeting, Ehlo, Ok, Ok, Data, Ok, Bye)
        Assert.Equal("", mail.SmtpSend("127.0.0.1", peer.Port, "", "", "me@example.com", "to@example.com", "s", "b", file))
        Dim sent = peer.Received
        Dim bdr = Text.RegularExpressions.Regex.Match(sent, "multipart/mixed; boundary=""([^""]+)""").Groups(1).Value
        ' Splitting at boundary lines gives the headers, the text part and the attachment. The
        ' closing "--" boundary doesn't match the separator, so there are 3 pieces.
        Dim part = sent.Split({vbCrLf & "--" & bdr & vbCrLf}, StringSplitOptions.None)
        Assert.Equal(3, part.Length)
        Assert.StartsWith("Content-Type: text/plain; charset=""ISO-2022-JP""" & vbCrLf, part(1))
        Assert.Contains("name=""=?ISO-2022-JP?B?GyRCRTpJVRsoQi5iaW4=?=""", part(2))
        ' The attachment body starts after the part's first blank line and runs to the closing
        ' boundary.
        Dim lines = part(2).Substring(part(2).IndexOf(vbCrLf & vbCrLf) + 4).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim b64 = lines.TakeWhile(Function(l) l <> "--" & bdr & "--").ToArray()
        ' 200 bytes make 67 Base64 groups of 4, or 268 characters, wrapped at 72: 72+72+72+52.
        Assert.Equal({72, 72, 72, 52}, b64.Select(Function(l) l.Length))
        Assert.Equal(bytes, Convert.FromBase64String(String.Concat(b64)))
    End Sub

    <Fact>
    Public Sub PopRecv_UserPass_ReturnsTheReplyToTheCommand()
        ' The text part's charset is found after the multipart Content-Type, and the message decoded with it
        Dim retr = "+OK 40 octets" & vbCrLf & "Content-Type: multipart/mixed; boundary=b" & vbCrLf & vbCrLf & "--b" & vbCrLf &
            "Content-Type: text/plain; charset=UTF-8" & vbCrLf & vbCrLf & "本文" & vbCrLf & "." & vbCrLf
        Dim peer As New ScriptedPeer("+OK ready" & vbCrLf, "+OK" & vbCrLf, "+OK" & vbCrLf, retr, "+OK bye" & vbCrLf)
        ' The single element is the whole RETR reply, status line and final dot included.
        Assert.Equal({retr}, mail.PopRecv("127.0.0.1", peer.Port, "u", "p", "RETR 1"))
        Assert.Equal("USER u" & vbCrLf & "PASS p" & vbCrLf & "RETR 1" & vbCrLf & "QUIT" & vbCrLf, peer.Received)
    End Sub

    <Fact>
    Public Sub PopRecv_ApopAndRefusal()
        ' RFC 1939's example
        Dim peer As New ScriptedPeer("+OK POP3 server ready <1896.697170952@dbc.mtview.ca.us>" & vbCrLf,
                                     "+OK" & vbCrLf, "+OK 1 320" & vbCrLf, "+OK" & vbCrLf)
        ' With apop True, one APOP command replaces USER and PASS, so the script has one fewer
        ' reply.
        Assert.Equal({"+OK 1 320" & vbCrLf}, mail.PopRecv("127.0.0.1", peer.Port, "mrose", "tanstaaf", "STAT", True))
        ' The digest is the lowercase hex MD5 of the greeting's angle-bracketed timestamp followed
        ' by the password.
        Assert.StartsWith("APOP mrose c4c9334bac560ecc979e58001b3e22fb" & vbCrLf, peer.Received)
        peer = New ScriptedPeer("+OK ready" & vbCrLf, "+OK" & vbCrLf, "-ERR bad password" & vbCrLf)
        ' A refused step returns a String, not an array, naming that step.
        Assert.Equal("PASSエラー:-ERR bad password" & vbCrLf, mail.PopRecv("127.0.0.1", peer.Port, "u", "p", "STAT"))
    End Sub

    <Fact>
    Public Sub PopData_Multipart_GivesFieldsTextAndSavedAttachment()
        Dim msg = "+OK" & vbCrLf & "From: =?ISO-2022-JP?B?GyRCOzNFRBsoQg==?= <taro@example.com>" & vbCrLf &
            "To: a@x.example," & vbCrLf & vbTab & "b@y.example" & vbCrLf &
            "Subject: =?ISO-2022-JP?B?GyRCN29MPhsoQg==?=" & vbCrLf &
            "Content-Type: multipart/mixed; boundary=""b1""" & vbCrLf & vbCrLf &
            "--b1" & vbCrLf & "Content-Type: text/plain; charset=""ISO-2022-JP""" & vbCrLf & vbCrLf & "本文..." & vbCrLf &
            "--b1" & vbCrLf & "Content-Type: application/octet-stream;" & vbCrLf & vbTab & "name=""a.bin""" & vbCrLf &
            "Content-Transfer-Encoding: base64" & vbCrLf & vbCrLf & "AAEC/w==" & vbCrLf & vbCrLf &
            "--b1" & vbCrLf & "Content-Type: text/plain; name=""n.txt""" & vbCrLf & "Content-Transfer-Encoding: 7bit" & vbCrLf & vbCrLf &
            "a" & vbCrLf & vbCrLf & "b" & vbCrLf & "--b1--" & vbCrLf & "." & vbCrLf
        Dim from = "", tos = "", subj = "", body = "", fils = "", pths = ""
        ' PopData takes the raw RETR reply, status line included, and fills the six ByRef strings.
        mail.PopData(msg, from, tos, subj, body, fils, pths)
        ' Encoded words are decoded and the display name is kept with its address. The folded To
        ' becomes comma-joined with no spaces, and attachment names are CRLF-joined.
        Assert.Equal({"山田 <taro@example.com>", "a@x.example,b@y.example", "件名", "本文...", "a.bin" & vbCrLf & "n.txt"},
                     {from, tos, subj, body, fils})
        ' pths lists the saved files in the same order as the names in fils.
        Dim saved = Split(pths, vbCrLf)
        Assert.Equal(New Byte() {0, 1, 2, 255}, File.ReadAllBytes(saved(0)))
        ' a 7bit attachment is saved as its text, blank line included
        Assert.Equal("a" & vbCrLf & vbCrLf & "b", File.ReadAllText(saved(1)))
    End Sub

    <Fact>
    Public Sub PopData_SinglePart_DecodesBase64AndUndoesDotStuffing()
        Dim head = "+OK" & vbCrLf & "Subject: Re: s" & vbCrLf
        Dim from = "", tos = "", subj = "", body = "", fils = "", pths = ""
        ' The Base64 body is decoded with the part's charset, UTF-8 here.
        mail.PopData(head & "Content-Type: text/plain; charset=UTF-8" & vbCrLf & "Content-Transfer-Encoding: base64" & vbCrLf & vbCrLf &
                     "44GT44KT44Gr44Gh44Gv" & vbCrLf & "." & vbCrLf, from, tos, subj, body, fils, pths)
        Assert.Equal({"Re: s", "こんにちは"}, {subj, body})
        ' only a dot at the start of a line was doubled
        mail.PopData(head & vbCrLf & "a" & vbCrLf & ".." & vbCrLf & "b... c" & vbCrLf & "." & vbCrLf, from, tos, subj, body, fils, pths)
        ' This message has no Content-Type header, and the final "." line is not part of the body.
        Assert.Equal("a" & vbCrLf & "." & vbCrLf & "b... c", body)
    End Sub
End Class
