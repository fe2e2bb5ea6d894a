Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports DevExpress.XtraBars
Imports SULogic

''' <summary>
''' The Registration Client (Debug page) through frmRegservClient: the Upstream settings, in a fresh
''' settings folder, point at the registration-server stand-in this class starts on a free port of
''' 127.0.0.1 (or at a port where nothing listens). The form is closed through Stop and Exit: Stop
''' holds the form while the thread's last log line waits to be shown on it, so the form is kept
''' running until the thread has ended before Exit closes it.
''' </summary>
Public Class RegistrationTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own instance, and so its own settings folder.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "regtest_" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' The settings path in use before the test, put back in Dispose.
    ''' </summary>
    Private ReadOnly _oldPath As String
    ''' <summary>
    ''' Lines are added from the process output event and read by the test, so every access locks
    ''' this list.
    ''' </summary>
    Private ReadOnly _served As New List(Of String)
    Private _server As Process
    Private _form As Upgrader.frmRegservClient

    Public Sub New()
        Directory.CreateDirectory(_dir)
        Dim reg As New UpgraderApp.Reg
        ' The current path is saved before it is pointed at the new folder.
        _oldPath = reg.UpgraderSettingsPath
        reg.UpgraderSettingsPath = _dir
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _form IsNot Nothing Then
            ' Reflection reads the form's private service and the Thread held in the private _th
            ' field of Safe2022Thread. Dispose can then wait for that thread to end.
            Dim svc = GetType(Upgrader.frmRegservClient).GetField("_TestService", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(_form)
            Dim th = CType(GetType(CR.ThreadClasses.Safe2022Thread).GetField("_th", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(svc), Thread)
            Item(Of BarButtonItem)("barStop").PerformClick()
            ' WaitFor pumps messages while it waits, for up to 10 seconds.
            If th IsNot Nothing Then WaitFor(Function() Not th.IsAlive, 10000)
            Item(Of BarButtonItem)("barexit").PerformClick()
        End If
        ' The server process is killed only if a test started it and it is still running.
        If _server IsNot Nothing AndAlso Not _server.HasExited Then _server.Kill()
        Dim reg As New UpgraderApp.Reg
        reg.UpgraderSettingsPath = _oldPath
        Directory.Delete(_dir, True)
    End Sub

    <Fact>
    Public Sub StandIn_RefusalShownInStatusAndLog()
        Open(StartStandIn())
        Item(Of BarButtonItem)("barStart").PerformClick()
        ' Status reads the caption of BarRegStat, and the refusal should appear there within 10
        ' seconds.
        Assert.True(WaitFor(Function() Status() = "NotRegistered", 10000))
        ' The log line shows the host and the port chosen for this test.
        Assert.Contains(LogLines(), Function(l) l.Contains("127.0.0.1:" & _port & " answered NotRegistered"))
        ' Today's file from RegClientLogger must also record the answer.
        Assert.Contains("answered NotRegistered", File.ReadAllText(SULogic.Logging.RegClientLogger.Inst.GetChangingFileName(Now)))
        ' Served returns only the lines that hold " -> ", meaning the requests the server
        ' answered.
        Assert.Contains(Served(), Function(l) l.Contains("REG|RegistrationServiceClient|"))
    End Sub

    <Fact>
    Public Sub StartStop_FollowIsRunning()
        Open(StartStandIn())
        Dim start = Item(Of BarButtonItem)("barStart"), halt = Item(Of BarButtonItem)("barStop")
        start.PerformClick()
        ' While the client runs, Stop is enabled and Start is not.
        Assert.True(WaitFor(Function() halt.Enabled AndAlso Not start.Enabled, 5000))
        ' Two or more answered requests show that the client asks again while running.
        Assert.True(WaitFor(Function() Served().Count >= 2, 10000))
        halt.PerformClick()
        Assert.True(WaitFor(Function() start.Enabled AndAlso Not halt.Enabled, 5000))
        Dim n = Served().Count
        ' The condition is never true, so this is a pause of 3.5 seconds that keeps messages
        ' flowing. No new requests may arrive during it.
        WaitFor(Function() False, 3500)
        Assert.Equal(n, Served().Count)
    End Sub

    <Fact>
    Public Sub TestDateMoved_StillRefused()
        Open(StartStandIn())
        ' The chosen date is expected to travel in the request and appear in the server's answer
        ' line.
        Item(Of BarEditItem)("Bardate").EditValue = New Date(2099, 12, 31)
        Item(Of BarButtonItem)("barStart").PerformClick()
        Assert.True(WaitFor(Function() Served().Any(Function(l) l.Contains("|2099-12-31 -> NotRegistered")), 10000))
        Assert.True(WaitFor(Function() Status() = "NotRegistered", 5000))
    End Sub

    <Fact>
    Public Sub NothingListening_NotReachable_AndKeepsTrying()
        ' FreePort stops its listener before returning, so nothing listens on the port.
        Open(FreePort())
        Item(Of BarButtonItem)("barStart").PerformClick()
        Assert.True(WaitFor(Function() Status() = "ServerNotReachable", 10000))
        ' At least two "could not be reached" lines show that the client keeps retrying. Stop
        ' staying enabled shows it is still running.
        Assert.True(WaitFor(Function() LogLines().Where(Function(l) l.Contains("could not be reached")).Count >= 2, 10000))
        Assert.True(Item(Of BarButtonItem)("barStop").Enabled)
    End Sub

    ''' <summary>
    ''' A server that says Registered does not register the client: no licence bytes open here.
    ''' </summary>
    <Fact>
    Public Sub RegisteredAnswer_StillNotRegistered()
        ' Port 0 lets the system pick a free port.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        ' For each connection, the thread reads one request line and replies "Registered" plus a
        ' line feed, followed by the bytes 0 to 63. The Catch ends the loop once l.Stop makes
        ' AcceptTcpClient throw.
        Dim t As New Thread(Sub()
                                Try
                                    Do
                                        Using c = l.AcceptTcpClient()
                                            Dim s = c.GetStream()
                                            Call New StreamReader(s).ReadLine()
                                            Dim reply = Text.Encoding.ASCII.GetBytes("Registered" & vbLf).Concat(Enumerable.Range(0, 64).Select(Function(i) CByte(i))).ToArray()
                                            s.Write(reply, 0, reply.Length)
                                        End Using
                                    Loop
                                Catch
                                End Try
                            End Sub) With {.IsBackground = True}
        t.Start()
        Try
            Open(CType(l.LocalEndpoint, IPEndPoint).Port)
            Item(Of BarButtonItem)("barStart").PerformClick()
            ' The test first waits for Status to leave its initial "Not Known" caption, then
            ' expects NotRegistered.
            Assert.True(WaitFor(Function() Status() <> "Not Known", 10000))
            Assert.Equal("NotRegistered", Status())
            ' The registration string caption is expected to stay "BarStaticItem1".
            Assert.Equal("BarStaticItem1", Item(Of BarStaticItem)("barRegstring").Caption)
        Finally
            l.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Set by StartStandIn and Open, and read by the log assertions.
    ''' </summary>
    Private _port As Integer

    Private Function StartStandIn() As Integer
        _port = FreePort()
        ' RegistrationServer.exe is expected in the same folder as the test assembly. It is
        ' started through mono with the port as its argument.
        Dim exe = Path.Combine(Path.GetDirectoryName(New Uri(GetType(RegistrationTests).Assembly.CodeBase).LocalPath), "RegistrationServer.exe")
        _server = New Process With {.StartInfo = New ProcessStartInfo("mono", """" & exe & """ " & _port) With {.UseShellExecute = False, .RedirectStandardOutput = True}}
        AddHandler _server.OutputDataReceived, Sub(s, e)
                                                   ' A Nothing in Data signals the end of the output
                                                   ' stream.
                                                   If e.Data Is Nothing Then Return
                                                   SyncLock _served
                                                       _served.Add(e.Data)
                                                   End SyncLock
                                               End Sub
        _server.Start()
        _server.BeginOutputReadLine()
        ' This uses every printed line, not just the answers, until the server reports that it is
        ' listening on the chosen port.
        Assert.True(WaitFor(Function() Served(False).Any(Function(s) s.Contains("listening on 127.0.0.1:" & _port)), 10000))
        Return _port
    End Function

    ''' <summary>
    ''' Saves the Upstream settings with the registration server at 127.0.0.1:port, then opens the form.
    ''' </summary>
    Private Sub Open(port As Integer)
        _port = port
        ' Serialise must return an empty string. Any other text fails the test before the form
        ' opens.
        Assert.Equal("", New ClientUploadsettings With {.IPAddress = "127.0.0.1", .RegistrationPort = port}.Serialise())
        _form = New Upgrader.frmRegservClient
        _form.Show()
        ' DoEvents lets the new form handle its pending show and load messages.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The request lines the stand-in has answered (or all it printed).
    ''' </summary>
    Private Function Served(Optional onlyAnswers As Boolean = True) As List(Of String)
        SyncLock _served
            Return _served.Where(Function(s) Not onlyAnswers OrElse s.Contains(" -> ")).ToList()
        End SyncLock
    End Function

    Private Function Status() As String
        Return Item(Of BarStaticItem)("BarRegStat").Caption
    End Function

    Private Function LogLines() As List(Of String)
        Return Item(Of ListBox)("ListBox1").Items.Cast(Of Object).Select(Function(o) o.ToString).ToList()
    End Function

    Private Function Item(Of T)(name As String) As T
        ' Controls declared WithEvents in VB are properties, so a non-public instance property
        ' lookup by name finds them on the form.
        Return CType(GetType(Upgrader.frmRegservClient).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(_form), T)
    End Function

    Private Shared Function FreePort() As Integer
        ' Port 0 lets the system choose a free port. Once the listener stops, the port is free
        ' again, though another process could take it before it is used.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim p = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return p
    End Function

    ''' <summary>
    ''' Keeps the form's messages flowing until cond holds or ms have passed.
    ''' </summary>
    Private Shared Function WaitFor(cond As Func(Of Boolean), ms As Integer) As Boolean
        Dim sw = Stopwatch.StartNew()
        ' The condition is checked before the timeout, so a condition met late still counts.
        ' DoEvents between the 20 ms sleeps keeps the form handling its messages.
        Do Until cond()
            If sw.ElapsedMilliseconds > ms Then Return False
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Return True
    End Function
End Class
