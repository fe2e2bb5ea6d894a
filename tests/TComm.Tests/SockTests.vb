Imports System.Net.Sockets
Imports CR.Bytes
Imports TComm.Sock
Imports TComm.Sock.Client
Imports TComm.Sock.AlwaysConect

' The ComSocketBase family on 127.0.0.1: SockServer, ComSockClient, ComSockReconClient, and the
' connect-per-send ConenctEachTimeClient.
Public Class SockTests

    ''' <summary>Answers "ECHO:" and the bytes received, and keeps what it got.</summary>
    Public Class EchoServer
        Inherits SockServer
        ''' <summary>
        ''' Everything the server receives, in order. A test can check a message whose reply the
        ''' client never reads.
        ''' </summary>
        Public Got As New Concurrent.ConcurrentQueue(Of String)
        Public Sub New(port As Integer)
            MyBase.New(Srv(port))
            Logger = New MemLog
        End Sub
        Public Overrides Function GetNewSocHolder(soc As Socket) As SocHolder
            ' Each accepted socket gets an EchoHolder bound to this server.
            Return New EchoHolder(soc, Me)
        End Function
        Private Class EchoHolder
            Inherits SocHolder
            Public Sub New(soc As Socket, server As SockServer)
                MyBase.New(soc, server)
            End Sub
            Public Overrides Function OnReceiveOk(bufinfo As BaseInfoSoc, parent As SockServer) As SendInfo
                ' parent is the owning server, cast to reach its Got queue.
                CType(parent, EchoServer).Got.Enqueue(bufinfo.ba.GetString)
                ' The reply uses the socket the data came from, so it goes back to the sender.
                Return New SendInfo(bufinfo.soc, New ByteAppender("ECHO:" & bufinfo.ba.GetString))
            End Function
        End Class
    End Class

    Public Class LoopClient
        Inherits ComSockClient
        Public Got As New Concurrent.ConcurrentQueue(Of String)
        Public Sub New(port As Integer)
            MyBase.New(Cli(port))
            Logger = New MemLog
        End Sub
        Public Overrides Function onReadOK(rinfio As BaseInfoSoc) As SendInfo
            ' Records each read and returns no SendInfo.
            Got.Enqueue(rinfio.ba.GetString)
            Return Nothing
        End Function
    End Class

    Public Class ReplyClient
        Inherits LoopClient
        Public Sub New(port As Integer)
            MyBase.New(port)
        End Sub
        ''' <summary>
        ''' Turned off for the client whose test reads each reply through Send itself rather than
        ''' through onReadOK.
        ''' </summary>
        Protected Overrides ReadOnly Property ReadOnconnect As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

    Public Class ReconClient
        Inherits ComSockReconClient
        Public Got As New Concurrent.ConcurrentQueue(Of String)
        Public Sub New(port As Integer)
            MyBase.New(Cli(port))
            Logger = New MemLog
        End Sub
        Public Overrides Function onReadOK(rinfio As BaseInfoSoc) As SendInfo
            Got.Enqueue(rinfio.ba.GetString)
            Return Nothing
        End Function
    End Class

    <Fact>
    Public Sub ServerRepliesSendsToAllAndToOneAddress()
        Dim port = FreePort()
        Dim srv As New EchoServer(port)
        ' The server must be listening before any TcpClient below connects.
        Assert.True(srv.Connectandstart())
        Try
            Using cl As New TcpClient("127.0.0.1", port)
                Write(cl, "hi")
                Assert.Equal("ECHO:hi", ReadUntil(cl, "ECHO:hi"))
                srv.SendToAll(New ByteAppender("all"))
                Assert.Equal("all", ReadUntil(cl, "all"))
                ' A send to one address is expected to report True when a client from that address
                ' is connected.
                Assert.True(srv.SendToIPAddress(New ByteAppender("one"), "127.0.0.1"))
                Assert.Equal("one", ReadUntil(cl, "one"))
                srv.CloseandStop()
                ' After CloseandStop the stream ends, so ReadUntil returns empty instead of the
                ' "x" it waits for.
                Assert.Equal("", ReadUntil(cl, "x"))
            End Using
        Finally
            ' Dispose runs whether or not an assertion failed.
            srv.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ClientReadLoopAndSendWaitingForReply()
        Dim port = FreePort()
        Dim srv As New EchoServer(port)
        srv.Connectandstart()
        Try
            Dim lc As New LoopClient(port)
            Assert.True(lc.Connectandstart())
            ' GetNewSendinfo wraps the bytes for this client's socket. The echo arrives through
            ' the read loop into Got.
            lc.Send(lc.GetNewSendinfo(New ByteAppender("a")))
            Assert.True(WaitFor(Function() lc.Got.Contains("ECHO:a")))
            ' Closed before the next client connects to the same server.
            lc.CloseandStop()

            Dim rc As New ReplyClient(port)
            Assert.True(rc.Connectandstart())
            ' With True, Send returns the reply, whose ba holds "ECHO:b".
            Assert.Equal("ECHO:b", rc.Send(New SendInfo(New ByteAppender("b"), True)).ba.GetString)
            ' A reply read through a callback gets its holder as the state.
            Dim got As String = Nothing
            Dim done As New Threading.ManualResetEvent(False)
            rc.Send(New SendInfo(New ByteAppender("c"),
                                 Sub(ar)
                                     ' EndReceive gives the number of bytes read, and GetStringAt
                                     ' turns that many bytes from offset 0 into the reply text.
                                     Dim h = TryCast(ar.AsyncState, BaseInfoSoc)
                                     If h IsNot Nothing Then got = h.ba.GetStringAt(0, h.soc.EndReceive(ar))
                                     ' Set even when the state is not a holder, so the wait ends
                                     ' and the next assert fails instead of timing out.
                                     done.Set()
                                 End Sub))
            ' Waits at most 3 s for the callback.
            Assert.True(done.WaitOne(3000))
            Assert.Equal("ECHO:c", got)
            rc.CloseandStop()
        Finally
            srv.CloseandStop()
        End Try
    End Sub

    <Fact>
    Public Sub ReconnectingClientComesBackAfterServerRestart()
        Dim port = FreePort()
        Dim srv As New EchoServer(port)
        srv.Connectandstart()
        Dim cl As New ReconClient(port)
        Try
            Assert.True(cl.Connectandstart())
            ' Connectandstart can return before the server has accepted the socket, and a stop in
            ' that gap leaves it open; one echo shows that the server holds the client.
            cl.Send(cl.GetNewSendinfo(New ByteAppender("first")))
            Assert.True(WaitFor(Function() cl.Got.Contains("ECHO:first")))
            srv.CloseandStop()
            ' The client notices the stopped server by itself, without any call from the test.
            Assert.True(WaitFor(Function() Not cl.IsConnected))
            ' A new server on the same port. The client is expected to reconnect on its own and
            ' echo again.
            srv = New EchoServer(port)
            Assert.True(srv.Connectandstart())
            Assert.True(WaitFor(Function() cl.IsConnected))
            cl.Send(cl.GetNewSendinfo(New ByteAppender("back")))
            ' The echo proves the restored connection carries data both ways.
            Assert.True(WaitFor(Function() cl.Got.Contains("ECHO:back")))
        Finally
            ' The client is closed first, then whichever server is current.
            cl.CloseandStop()
            srv.CloseandStop()
        End Try
    End Sub

    <Fact>
    Public Sub ConnectPerSendClientReadsReplyAndWaitsAfterFailure()
        Dim port = FreePort()
        ' Nothing listens on this port yet, so the first send fails and starts the retry wait.
        Dim cl As New ConenctEachTimeClient(Cli(port)) With {.Logger = New MemLog}
        ' With False the bytes are sent without waiting for a reply. With True the reply is
        ' written back into the same ByteAppender, as the "ask" and "ECHO:ask" check shows.
        Assert.False(cl.SendBuff(New ByteAppender("x"), False))
        Dim srv As New EchoServer(port)
        srv.Connectandstart()
        Try
            ' Still inside the one-second retry wait after the failure.
            Assert.False(cl.SendBuff(New ByteAppender("x"), False))
            ' 1100 ms gets past the one-second RetryConnectwaitSecs set by Cli.
            Threading.Thread.Sleep(1100)
            Dim ba As New ByteAppender("ask")
            Assert.True(cl.SendBuff(ba, True))
            Assert.Equal("ECHO:ask", ba.GetString)
            Assert.True(cl.SendBuff(New ByteAppender("tell"), False))
            ' No reply is read for "tell", so the server's Got queue shows that it arrived.
            Assert.True(WaitFor(Function() srv.Got.Contains("tell")))
        Finally
            srv.CloseandStop()
        End Try
    End Sub

End Class
