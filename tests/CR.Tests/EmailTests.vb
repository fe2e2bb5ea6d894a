Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports CR.Emails

' E-mail through a real SMTP server on 127.0.0.1: Debian's python3 -m aiosmtpd, writing each
' received message into a Maildir.
Public Class EmailTests
    Implements IDisposable

    ''' <summary>
    ''' A separate mail folder and server for each test instance.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "crmail_" & Guid.NewGuid.ToString("N"))
    Private ReadOnly _port As Integer
    Private ReadOnly _server As Process

    Public Sub New()
        ' Binding to port 0 gets a free port from the OS; the listener is stopped so the SMTP
        ' server can take that port.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        _port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        ' The Mailbox handler stores each message it receives in the Maildir at _dir.
        _server = Process.Start(New ProcessStartInfo("/usr/bin/python3",
            "-m aiosmtpd -n -l 127.0.0.1:" & _port & " -c aiosmtpd.handlers.Mailbox " & _dir) With {.UseShellExecute = False})
        Dim sw = Stopwatch.StartNew
        ' Polls every 100 ms until a connection succeeds, and rethrows the socket error after 15
        ' seconds.
        Do
            Try
                Using c As New TcpClient("127.0.0.1", _port)
                End Using
                Exit Do
            Catch ex As SocketException
                If sw.ElapsedMilliseconds > 15000 Then Throw
                Threading.Thread.Sleep(100)
            End Try
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kills the server if it is still running, waits for it to exit, then removes the mail
        ' folder.
        If Not _server.HasExited Then _server.Kill()
        _server.WaitForExit(5000)
        If Directory.Exists(_dir) Then Directory.Delete(_dir, True)
    End Sub

    Private Function Received() As String()
        ' Maildir puts newly delivered messages in its "new" subfolder.
        Return Directory.GetFiles(Path.Combine(_dir, "new")).Select(Function(f) File.ReadAllText(f)).ToArray
    End Function

    ''' <summary>
    ''' One settings object serves both the EmailCreator and EmailBuilder interfaces; only Port
    ''' changes from test to test.
    ''' </summary>
    Public Class Settings
        Implements EmailCreator.IEmailserverSettings, IEmailserverDetails
        Public Property AddressFrom As String = "upgrader@example.test" Implements EmailCreator.IEmailserverSettings.AddressFrom, IEmailserverDetails.AddressFrom
        Public Property Hostname As String = "127.0.0.1" Implements EmailCreator.ISMPTSetting.Hostname, ISMPTDetails.SMTPServer
        Public Property UserName As String = "" Implements EmailCreator.ISMPTSetting.UserName, ISMPTDetails.SMTPUserName
        Public Property Password As String = "" Implements EmailCreator.ISMPTSetting.Password, ISMPTDetails.Password
        Public Property Port As Integer Implements EmailCreator.ISMPTSetting.Port, ISMPTDetails.SMPTPort
        Public Property IsGmail As Boolean Implements EmailCreator.ISMPTSetting.IsGmail
        Public Property SmptType As SMPTType = SMPTType.DefaultSMPT Implements ISMPTDetails.SmptType
    End Class

    ''' <summary>
    ''' A fixed two-line CSV, so the attachment's exact content can be checked.
    ''' </summary>
    Public Class Report
        Implements ICSVCreator
        Public Function GetCSVString() As String Implements ICSVCreator.GetCSVString
            Return "Site,Files" & vbCrLf & "Main,12" & vbCrLf
        End Function
    End Class

    <Fact>
    Public Sub EmailCreatorSendsMessageAndTest()
        Dim ec As New EmailCreator(New Settings With {.Port = _port})
        Dim m As New EmailCreator.Message With {.Subject = "Nightly", .Footer = "All done"}
        m.AddDestination("ops@example.test")
        Dim serr = ""
        ' serr is passed as the assert message, so a failure shows the send error.
        Assert.True(ec.Send(m, serr), serr)
        Assert.True(m.messageSent)
        Assert.True(ec.SendTest("Main", "ops@example.test", serr, "Upgrader"), serr)
        Dim mails = Received()
        Assert.Equal(2, mails.Length)
        Assert.Contains(mails, Function(t) t.Contains("Subject: Nightly") AndAlso t.Contains("All done"))
        ' The test message's subject is built as site name, " - ", sender label, then " Test
        ' message".
        Assert.Contains(mails, Function(t) t.Contains("Subject: Main - Upgrader Test message"))
    End Sub

    <Fact>
    Public Sub EmailBuilderSendsCsvAttachmentAndTest()
        Dim eb As New EmailBuilder(New Settings With {.Port = _port})
        Dim m As New message With {.Subject = "Report", .Footer = "See attached",
            .DestinationList = New List(Of String) From {"a@example.test", "b@example.test"}}
        m.AtachmentObjects.Add(New CSVAttachmentCreator(New Report, "report.csv"))
        Dim serr = ""
        Assert.True(eb.SendMessage(m, serr), serr)
        Assert.True(m.MessageSent)
        Assert.True(eb.SendTestMessage(serr, "Main", "c@example.test", "Upgrader"), serr)
        Dim mails = Received()
        Assert.Equal(2, mails.Length)
        Dim rep = mails.Single(Function(t) t.Contains("Subject: Report"))
        Assert.Contains("b@example.test", rep)
        Assert.Contains("report.csv", rep)
        ' The attachment is expected as the base64 of the CSV's ASCII bytes, so its exact content
        ' can be found in the raw message.
        Assert.Contains(Convert.ToBase64String(Text.Encoding.ASCII.GetBytes(New Report().GetCSVString())), rep)
        Assert.Contains(mails, Function(t) t.Contains("Subject: Main - Upgrader Test message"))
    End Sub
End Class
