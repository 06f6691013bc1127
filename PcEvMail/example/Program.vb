'/*==========================================================================*/
'/* 機能：NonMailClass の使用例                                              */
'/*     メールを１通送信し、POP3 で最新のメールを受信して内容を表示する。    */
'/*==========================================================================*/
Module Program

    ''' <summary>
    ''' Arguments are positional: 0 to 13 are fixed settings, and any from 14 on are attachment
    ''' paths. Returns 2 for too few arguments, 1 when receiving fails or the mailbox is empty, and
    ''' 0 after printing the newest message.
    ''' </summary>
    Function Main(ByVal args() As String) As Integer
        If args.Length < 14 Then
            Console.WriteLine("usage: PcEvMailExample.exe smtp-server smtp-port pop-server pop-port user password " & _
                "from to subject body AUTO|LOGIN|PLAIN|CRAM-MD5 smtp-ssl pop-ssl apop [attachment ...]")
            Return 2
        End If
        Dim mail As New PcEvMail.NonMailClass
        Dim user As String = args(4), pass As String = args(5)
        ' CBool accepts text such as True or False; text it cannot convert throws and ends the
        ' program.
        Dim popssl As Boolean = CBool(args(12)), apop As Boolean = CBool(args(13))

        '送信（空文字列は送信成功）
        Dim vres As String = mail.SmtpSend(args(0), CInt(args(1)), user, pass, args(6), args(7), args(8), args(9), _
            String.Join(vbCrLf, args.Skip(14)), args(10), CBool(args(11)))
        ' The send result is only printed, so receiving goes ahead even when sending failed.
        Console.WriteLine("SmtpSend: " & If(vres = "", "sent", vres))

        '件数
        Dim vrcv As Object = mail.PopRecv(args(2), CInt(args(3)), user, pass, "STAT", apop, popssl)
        ' PopRecv reports failure as a String; otherwise its first element is the server's reply.
        If TypeOf vrcv Is String Then
            Console.WriteLine("PopRecv: " & vrcv)
            Return 1
        End If
        ' The STAT reply reads "+OK count size", so token 1 is the count. For example, "+OK 1 320"
        ' gives 1, which is also the newest message's number.
        Dim vcnt As Integer = CInt(vrcv(0).Split(" "c)(1))
        If vcnt = 0 Then
            Console.WriteLine("PopRecv: no mail")
            Return 1
        End If
        '最新のメールを受信
        vrcv = mail.PopRecv(args(2), CInt(args(3)), user, pass, "RETR " & vcnt, apop, popssl)
        If TypeOf vrcv Is String Then
            Console.WriteLine("PopRecv: " & vrcv)
            Return 1
        End If
        Dim fadr As String = "", tadr As String = "", subj As String = "", body As String = ""
        Dim fils As String = "", pths As String = ""
        mail.PopData(vrcv(0), fadr, tadr, subj, body, fils, pths)
        Console.WriteLine("From: " & fadr)
        Console.WriteLine("To: " & tadr)
        Console.WriteLine("Subject: " & subj)
        Console.WriteLine("Body:" & vbCrLf & body)
        If fils <> "" Then
            Dim vpth() As String = Split(pths, vbCrLf)
            Dim wsa As Integer = 0
            For Each vnam As String In Split(fils, vbCrLf)
                Console.WriteLine("Attachment: " & vnam & " -> " & vpth(wsa))
                wsa = wsa + 1
            Next
        End If
        Return 0
    End Function

End Module
