Imports CR.Bytes
Imports TComm.SycroSocket

' The blocking request/reply pair SycroSocket.Server and SycroSocket.Client.
Public Class SycroTests

    ''' <summary>
    ''' The handler counts its calls and answers each request with its own text behind a
    ''' two-character "R:" prefix.
    ''' </summary>
    Public Class EchoSync
        Inherits Server
        Public Calls As Integer
        Public Overrides Function HandleReceive(sb As SockBuff) As ByteAppender
            Calls += 1
            Return New ByteAppender("R:" & sb.ba.GetString)
        End Function
    End Class

    Public Class AskSync
        Inherits Client
        Public Reply As String
        Public Overrides Function HandleReceive(sb As SockBuff) As ByteAppender
            ' Starting at offset 2 skips the "R:" that EchoSync puts in front, so Reply can equal
            ' the word that was sent.
            Reply = sb.GetBaAt(Of ByteAppender)(2, 100).GetString
            ' Clearing TryReceive after the single reply is what the test relies on to let
            ' SendReceive return.
            sb.TryReceive = False
            Return Nothing
        End Function
    End Class

    <Fact>
    Public Sub BlockingServerAnswersOneClientAfterAnother()
        Dim st As New SyncSet With {.Port = FreePort()}
        Dim srv As New EchoSync
        srv.Init(st, New MemLog)
        srv.ConnectandStart()
        Try
            Assert.True(WaitFor(Function() srv.IsConnected))
            Threading.Thread.Sleep(100)
            For Each word In {"one", "two"}
                ' Each word uses a fresh client, so the server has to take one connection after
                ' another.
                Dim cl As New AskSync
                cl.Init(st, New MemLog)
                cl.SendReceive(New ByteAppender(word))
                Assert.Equal(word, cl.Reply)
            Next
            ' Only the two requests reach HandleReceive, not the closes after them.
            Assert.Equal(2, srv.Calls)
        Finally
            srv.CloseandShutdown()
        End Try
    End Sub

    <Fact>
    Public Sub SockBuffCloseClosesASocketThatIsNotConnected()
        Dim soc As New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Stream, Net.Sockets.ProtocolType.Tcp)
        ' The socket was never connected, so this checks that Close still disposes it.
        Dim sb As New SockBuff(Nothing)
        sb.SetSock(soc)
        sb.Close()
        ' Reading Available on a disposed Socket throws ObjectDisposedException, which proves that
        ' Close reached the socket.
        Assert.Throws(Of ObjectDisposedException)(Function() soc.Available)
    End Sub

End Class
