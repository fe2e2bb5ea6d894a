Imports System.Net
Imports System.Net.Sockets
Imports CR.Bytes
Imports TComm.Sock

' Settings, a memory logger and small helpers shared by the loopback socket tests.
Public Module Loopback

    Public Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        ' Assigning to the function name sets the return value, so the port is returned after the
        ' listener stops.
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    ''' <summary>
    ''' Polls every 20 ms until cond holds or ms milliseconds pass. It then checks once more, so a
    ''' condition that turns true at the deadline still counts.
    ''' </summary>
    Public Function WaitFor(cond As Func(Of Boolean), Optional ms As Integer = 5000) As Boolean
        Dim sw = Stopwatch.StartNew()
        While sw.ElapsedMilliseconds < ms
            If cond() Then Return True
            Threading.Thread.Sleep(20)
        End While
        Return cond()
    End Function

    ''' <summary>Reads from a plain client until the text has arrived or 3 s passed.</summary>
    Public Function ReadUntil(cl As TcpClient, text As String) As String
        Dim got = ""
        Dim buf(1023) As Byte
        ' With a 3000 ms receive timeout, each Read throws instead of hanging when nothing
        ' arrives.
        cl.ReceiveTimeout = 3000
        While Not got.Contains(text)
            Dim n = cl.GetStream().Read(buf, 0, buf.Length)
            ' Zero bytes means the peer closed, so whatever arrived so far is returned. The tests
            ' rely on this, reading a closed connection as an empty string.
            If n = 0 Then Exit While
            ' ASCII matches Write below and the plain-text messages of the tests.
            got &= System.Text.Encoding.ASCII.GetString(buf, 0, n)
        End While
        Return got
    End Function

    Public Sub Write(cl As TcpClient, text As String)
        Dim b = System.Text.Encoding.ASCII.GetBytes(text)
        cl.GetStream().Write(b, 0, b.Length)
    End Sub

    Public Class MemLog
        Inherits CR.Logging.ALogBase
        ''' <summary>
        ''' Written only through Add, which locks the list because log calls can come from socket
        ''' threads.
        ''' </summary>
        Public Lines As New List(Of String)
        Private Sub Add(s As String)
            SyncLock Lines
                Lines.Add(s)
            End SyncLock
        End Sub
        Public Overrides ReadOnly Property Directorypath As String = ""
        Public Overrides ReadOnly Property GetfileNameNoex As String = ""
        Public Overrides ReadOnly Property ShouldLogDebug As Boolean = True
        Public Overrides Function GetChangingFileName(dtnow As Date, Optional ext As String = "") As String
            Return ""
        End Function
        Public Overrides Sub LogException(info As String, ex As Exception, ParamArray args() As Object)
            ' The exception is kept as its info and message joined by a space.
            Add(info & " " & ex.Message)
        End Sub
        Public Overrides Sub LogAlways(msg As String)
            Add(msg)
        End Sub
        Public Overrides Sub LogMessage(msg As String, onlyindebug As Boolean)
            Add(msg)
        End Sub
        Public Overrides Sub Logindebug(msg As String)
            Add(msg)
        End Sub
    End Class

    Public Class SrvSet
        Inherits SockSettingstBase
        Implements TordeLix.Sock.IServerSettings
        Public Overrides Property Name As String = "srv"
        Public Overrides Property IPAddress As String = "127.0.0.1"
        Public Property ListeningPort As Integer Implements TordeLix.Sock.IServerSettings.ListeningPort
    End Class

    Public Class CliSet
        Inherits Client.ClientSettingsBase
        Implements TordeLix.Sock.IClientRegularConnectSettings
        Public Overrides Property Name As String = "cli"
        Public Overrides Property IPAddress As String = "127.0.0.1"
        Public Overrides Property RemotePort As Integer
        Public Property RegularConnectSeconds As Integer = 3600 Implements TordeLix.Sock.IClientRegularConnectSettings.RegularConnectSeconds
    End Class

    Public Function Srv(port As Integer) As SrvSet
        Return New SrvSet With {.ListeningPort = port, .TimeoutMS = 2000, .ReceiveBuffLen = 2000}
    End Function

    Public Function Cli(port As Integer) As CliSet
        ' RetryConnectwaitSecs of 1 is the one-second wait that the connect-per-send test sleeps
        ' past.
        Return New CliSet With {.RemotePort = port, .TimeoutMS = 2000, .ReceiveBuffLen = 2000, .RetryConnectwaitSecs = 1}
    End Function

    Public Class SyncSet
        Implements TordeLix.SycroSocket.ISettings
        Public Property Port As Integer Implements TordeLix.SycroSocket.ISettings.Port
        Public Property IPAddress As String = "127.0.0.1" Implements TordeLix.SycroSocket.ISettings.IPAddress
        Public Property Receivebuflen As Integer = 1000 Implements TordeLix.SycroSocket.ISettings.Receivebuflen
        Public Property Name As String = "sync" Implements TordeLix.SycroSocket.ISettings.Name
    End Class

End Module
