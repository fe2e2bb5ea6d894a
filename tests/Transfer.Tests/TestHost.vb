Imports System.IO
Imports System.Net
Imports System.Threading
Imports SULogic
Imports SULogic.FileClient

''' <summary>
''' A host for the client roles in place of a window, plus the folders, settings and servers the
''' tests share.
''' </summary>
Public Class TestHost
    Implements IGrandParent

    ''' <summary>
    ''' AppName is what ApplicationName reports to the client roles. Its default matches the "Demo"
    ''' entry most tests build.
    ''' </summary>
    Public Property AppName As String = "Demo"
    Public Property IsUpgrader As Boolean = True
    ''' <summary>
    ''' Adds are locked because the list is written from whichever thread reports progress.
    ''' </summary>
    Public ReadOnly Progress As New List(Of Tuple(Of String, Long, Long))
    ''' <summary>
    ''' This counts only shutdowns reported as coming from below; Stop_EndsAWaitingTransfer expects
    ''' 0.
    ''' </summary>
    Public ShutdownFromBelow As Integer
    ''' <summary>
    ''' A manual-reset event stays set once AfterFinalShutdown fires, so a later WaitOne still sees
    ''' the end.
    ''' </summary>
    Public ReadOnly Ended As New ManualResetEvent(False)

    Public ReadOnly Property IsUpgraderApp As Boolean Implements Logic.IUpgraderAppCore.IsUpgraderApp
        Get
            Return IsUpgrader
        End Get
    End Property
    Public ReadOnly Property ApplicationName As String Implements Logic.IUpgraderAppCore.ApplicationName
        Get
            Return AppName
        End Get
    End Property
    Public ReadOnly Property ServiceName As String Implements Logic.IUpgraderAppCore.ServiceName
        Get
            Return ""
        End Get
    End Property
    Public ReadOnly Property Form As Windows.Forms.Form Implements CR.Logging.IFormLogger.Form
        Get
            Return Nothing
        End Get
    End Property
    Public Property AllowLog As Boolean Implements CR.Logging.IFormLogger.AllowLog
    Public Sub LogMessage(msg As String) Implements CR.Logging.IFormLogger.LogMessage
    End Sub
    Public Sub AfterFileDataReceived(filename As String, currenttotal As Long, totalsize As Long) Implements ClientParent.IParent.AfterFileDataReceived
        SyncLock Progress
            Progress.Add(Tuple.Create(filename, currenttotal, totalsize))
        End SyncLock
    End Sub
    Public Sub Shutdown(wasfromBelow As Boolean) Implements IGrandParent.Shutdown
        If wasfromBelow Then ShutdownFromBelow += 1
    End Sub
    Public Sub AfterFinalShutdown() Implements IGrandParent.AfterFinalShutdown
        Ended.Set()
    End Sub

    Public Shared Function NewFolder() As String
        ' The "N" format gives 32 hex digits with no hyphens, so each call gets a new folder name.
        Dim d = Path.Combine(Path.GetTempPath(), "transfer-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>
    ''' Files of 0, 1, 255, 1000 and 70000 bytes, so 256-byte chunks and reads cross their edges.
    ''' </summary>
    Public Shared Function MakeSource() As String
        Dim d = NewFolder()
        ' A fixed seed gives the same bytes on every run. For n = 0 the array is Dim b(-1), which
        ' is empty, so f0.dll has no bytes.
        Dim rnd As New Random(7)
        For Each n In {0, 1, 255, 1000, 70000}
            Dim b(n - 1) As Byte
            rnd.NextBytes(b)
            File.WriteAllBytes(Path.Combine(d, "f" & n & ".dll"), b)
        Next
        Return d
    End Function

    Public Shared Function FreePort() As Integer
        ' Port 0 lets the system choose a free port; the listener is stopped so a server can bind
        ' that port.
        Dim l As New Sockets.TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim p = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return p
    End Function

    Public Shared Function Downstream(port As Integer) As ServerUploadSettings
        ' Receivebuflen 256 pairs with MakeSource's sizes; for example, 255 bytes fit in one chunk
        ' and 1000 bytes span four.
        Return New ServerUploadSettings With {.Port = port, .IPAddress = "127.0.0.1", .Receivebuflen = 256, .Name = "test", .RunServiceAsServer = True}
    End Function

    ''' <summary>
    ''' Settings with one application (and the Upgrader's entry) in source, received into test.
    ''' </summary>
    Public Shared Function Dinfo(appname As String, source As String, test As String) As DirectoryPathInfo
        Dim di As New DirectoryPathInfo
        di.Upgrader = New DirectoryPathInfo.DirectoryFiles With {.ApplicationName = "Upgrader", .FileDirectory = source, .TestDirectoryPath = test}
        di.DirectoryList.Add(New DirectoryPathInfo.DirectoryFiles With {.ApplicationName = appname, .FileDirectory = source, .TestDirectoryPath = test})
        Return di
    End Function

    Public Shared Function StartServer(settings As ServerUploadSettings, di As DirectoryPathInfo, Optional parent As ClientParent.IParent = Nothing) As FileServer
        ' Current is set before the server is made and started; the settings object itself is not
        ' passed to Init.
        ServerUploadSettings.Current = settings
        Dim srv As New FileServer
        srv.Init(di, parent, Nothing, Nothing)
        srv.ConnectandStart()
        Dim sw = Diagnostics.Stopwatch.StartNew()
        ' The wait is at most 5 s and then 200 ms more. The method returns the server even if it
        ' never reports connected.
        While Not srv.IsConnected AndAlso sw.ElapsedMilliseconds < 5000
            Thread.Sleep(20)
        End While
        Thread.Sleep(200)
        Return srv
    End Function

    Public Shared Sub AssertSameFiles(expected As String, actual As String)
        ' Names are sorted because GetFiles gives no set order. Only top-level files are compared,
        ' so a PreviousVersion subfolder is ignored.
        Dim names = Directory.GetFiles(expected).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToList()
        Assert.Equal(names, Directory.GetFiles(actual).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToList())
        For Each n In names
            Assert.Equal(File.ReadAllBytes(Path.Combine(expected, n)), File.ReadAllBytes(Path.Combine(actual, n)))
        Next
    End Sub

    Public Shared Function CanConnect(port As Integer) As Boolean
        Try
            ' The probe connection is closed at once, and any SocketException counts as nothing
            ' listening.
            Using c As New Sockets.TcpClient()
                c.Connect("127.0.0.1", port)
                Return True
            End Using
        Catch ex As Sockets.SocketException
            Return False
        End Try
    End Function

    Public Shared Function LogText() As String
        Dim f = SULogic.Logging.UpgradeLogger.Inst.GetChangingFileName(Now)
        ' FileShare.ReadWrite lets the test read the log while the logger may still hold it open
        ' for writing.
        Using fs As New FileStream(f, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), sr As New StreamReader(fs)
            Return sr.ReadToEnd()
        End Using
    End Function
End Class
