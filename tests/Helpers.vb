Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading

' The settings file, the Log folder and the message boxes are shared: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A mail server on 127.0.0.1 that plays a fixed script: it sends the first reply on connect and
''' each next one after a command line (after a 354 reply, after the message's CRLF.CRLF), and
''' keeps every byte the client sent. Replies go out in UTF-8.
''' </summary>
Friend Class ScriptedPeer
    Private ReadOnly lsn As New TcpListener(IPAddress.Loopback, 0)
    Private ReadOnly thr As Thread
    Private ReadOnly rcv As New MemoryStream

    Public Sub New(ParamArray replies() As String)
        lsn.Start()
        thr = New Thread(Sub() Serve(replies)) With {.IsBackground = True}
        thr.Start()
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(lsn.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    ''' <summary>All the client sent, once it has closed the connection.</summary>
    Public ReadOnly Property Received As String
        Get
            thr.Join(10000)
            Return Text.Encoding.ASCII.GetString(rcv.ToArray())
        End Get
    End Property

    Private Sub Serve(replies() As String)
        Using cli = lsn.AcceptTcpClient(), stm = cli.GetStream()
            Dim ending = vbCrLf
            For i = 0 To replies.Length - 1
                If i > 0 AndAlso Not ReadUntil(stm, ending) Then Exit For
                Dim out = Text.Encoding.UTF8.GetBytes(replies(i))
                stm.Write(out, 0, out.Length)
                ending = If(replies(i).StartsWith("354"), vbCrLf & "." & vbCrLf, vbCrLf)
            Next
            ReadUntil(stm, Nothing)
        End Using
        lsn.Stop()
    End Sub

    ' Reads until what came so far ends with ending (Nothing: until the client closes).
    Private Function ReadUntil(stm As Stream, ending As String) As Boolean
        Dim start = rcv.Length
        Do
            Dim b = stm.ReadByte()
            If b < 0 Then Return False
            rcv.WriteByte(CByte(b))
            If ending IsNot Nothing AndAlso rcv.Length - start >= ending.Length AndAlso
               Text.Encoding.ASCII.GetString(rcv.GetBuffer(), CInt(rcv.Length) - ending.Length, ending.Length) = ending Then Return True
        Loop
    End Function
End Class

''' <summary>
''' Answers the message boxes that open while it lives, in turn with the given buttons (then OK),
''' and keeps the text of each.
''' </summary>
Friend Class MessageBoxes
    Implements IDisposable
    Public ReadOnly Texts As New List(Of String)
    Private ReadOnly answers As Queue(Of DialogResult)
    Private WithEvents Tmr As New Windows.Forms.Timer With {.Interval = 20, .Enabled = True}

    Public Sub New(ParamArray answers() As DialogResult)
        Me.answers = New Queue(Of DialogResult)(answers)
    End Sub

    Private Sub Tmr_Tick(sender As Object, e As EventArgs) Handles Tmr.Tick
        For Each f As Form In Application.OpenForms
            If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                Texts.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.DialogResult = If(answers.Count > 0, answers.Dequeue(), DialogResult.OK)
                Exit For
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Tmr.Dispose()
    End Sub
End Class

Friend Module FormHelpers
    Public ReadOnly Dir As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly EnvFile As String = Path.Combine(Dir, "PcEvMail.xml")
    Public ReadOnly ServiceFile As String = Path.Combine(Dir, "PcEvMail.service")

    ''' <summary>Writes the settings file (none when env is Nothing), stops the service and opens the window as the program does.</summary>
    Public Function OpenForm(env As PcEvMailEnv.clsEnv.EnvFields) As PcEvMailEnv.frmMain
        File.Delete(EnvFile)
        File.Delete(ServiceFile)
        If env IsNot Nothing Then
            PcEvMailEnv.clsEnv.Fields = env
            PcEvMailEnv.clsEnv.serialize()
        End If
        Dim frm As New PcEvMailEnv.frmMain
        frm.Show()
        Return frm
    End Function

    ''' <summary>Runs the window's events until done holds (3 s at most), then returns the service's state file.</summary>
    Public Function NextTick(done As Func(Of Boolean)) As String
        Dim limit = Now.AddSeconds(3)
        Do Until done() OrElse Now > limit
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Return File.ReadAllText(ServiceFile)
    End Function

    Public Function Ctl(Of T As Control)(frm As Form, name As String) As T
        Return CType(frm.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>The settings file as the program reads it back.</summary>
    Public Function Saved() As PcEvMailEnv.clsEnv.EnvFields
        PcEvMailEnv.clsEnv.initialize()
        Return PcEvMailEnv.clsEnv.Fields
    End Function
End Module
