Imports System.Net.Sockets
Imports CR.Bytes
Imports TComm.AGarlaNo
Imports TComm.AGarlaNo.Server

' The AGarlaNo family: ASocServerwithDict and the queued sender ByteQueueWithSocket.
Public Class AGarlaNoTests

    ''' <summary>Answers "ECHO:" and the bytes received.</summary>
    Public Class DictEcho
        Inherits ASocServerwithDict
        ''' <summary>
        ''' The number of connections still to refuse. Each request decrements it, and a request is
        ''' accepted once it drops below zero: with Rejects = 1 the first is refused and every later
        ''' one is accepted.
        ''' </summary>
        Public Rejects As Integer
        Public Sub New(port As Integer)
            MyBase.New(Srv(port))
            ' Keeps the server's log lines in memory.
            Logger = New MemLog
        End Sub
        Public Overrides Function ConnectionRequestOK(soc As Socket, sremoteip As String) As Boolean
            Rejects -= 1
            Return Rejects < 0
        End Function
        Public Overrides Function GetNewSocHolder(soc As Socket) As ADictBase.ASocHolder
            ' Each accepted socket gets a Holder tied to the server's dictionary.
            Return New Holder(soc, _ADictBase)
        End Function
        Private Class Holder
            Inherits ADictBase.ASocHolder
            Public Sub New(soc As Socket, parent As ADictBase)
                MyBase.New(soc, parent)
            End Sub
            Public Overrides Function OnReceiveBytes(ba As BawithSoc) As BawithSoc
                ' The reply carries the sender's socket so it goes back to the same client.
                Return New BawithSoc(New ByteAppender("ECHO:" & ba.GetString)) With {.Soc = ba.Soc}
            End Function
        End Class
    End Class

    ''' <summary>One holder per client port; counts what it sends.</summary>
    Public Class PortsEcho
        Inherits DictEcho
        Public Sends As Integer
        Public Sub New(port As Integer)
            MyBase.New(port)
        End Sub
        Public Overrides ReadOnly Property HasRemoteConnsFromSameIP As Boolean
            Get
                Return True
            End Get
        End Property
        Public Overrides Function SendBuff(ba As BawithSoc) As BawithSoc
            ' Interlocked because sends may run on socket threads while the test resets and reads
            ' the count.
            Threading.Interlocked.Increment(Sends)
            Return MyBase.SendBuff(ba)
        End Function
    End Class

    Public Class StrQueue
        Inherits ByteQueueWithSocket(Of String)
        ''' <summary>
        ''' A concurrent queue because replies arrive on a background thread while the test polls.
        ''' </summary>
        Public Replies As New Concurrent.ConcurrentQueue(Of String)
        Public Sub New(port As Integer)
            MyBase.New(Cli(port))
        End Sub
        Public Overrides Function GetBytes(data As String) As ByteAppender
            Return New ByteAppender(data)
        End Function
        Public Overrides Sub HandleReply(bi As BawithSoc)
            Replies.Enqueue(bi.GetString)
        End Sub
    End Class

    <Fact>
    Public Sub DictServerRepliesSendsToAllAndToOneAddress()
        Dim port = FreePort()
        ' The first connection is refused and later ones are accepted.
        Dim srv As New DictEcho(port) With {.Rejects = 1}
        Assert.True(srv.Connect())
        Try
            ' A rejected connection is closed, and the next one is still taken.
            Using rejected As New TcpClient("127.0.0.1", port)
                ' The text "x" never arrives, so the test passes only if the server closes the
                ' connection and ReadUntil returns empty.
                Assert.Equal("", ReadUntil(rejected, "x"))
            End Using
            Using cl As New TcpClient("127.0.0.1", port)
                Write(cl, "hi")
                Assert.Equal("ECHO:hi", ReadUntil(cl, "ECHO:hi"))
                srv.SendToAll(New BawithSoc(New ByteAppender("all")))
                Assert.Equal("all", ReadUntil(cl, "all"))
                srv.SendToIpAddress("127.0.0.1", New BawithSoc(New ByteAppender("one")))
                Assert.Equal("one", ReadUntil(cl, "one"))
                srv.Close()
                ' After Close the client's stream ends, which again gives an empty read.
                Assert.Equal("", ReadUntil(cl, "x"))
            End Using
        Finally
            ' Closes the server only if an assertion failed before the Close above.
            If srv.IsConnectedandRunning Then srv.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ClientThatLeavesIsDroppedFromTheTable()
        Dim port = FreePort()
        Dim srv As New PortsEcho(port)
        Assert.True(srv.Connect())
        Try
            ' This client disconnects at the end of its Using block, before the second client
            ' sends.
            Using gone As New TcpClient("127.0.0.1", port)
                Write(gone, "a")
                Assert.Equal("ECHO:a", ReadUntil(gone, "ECHO:a"))
            End Using
            Using cl As New TcpClient("127.0.0.1", port)
                Write(cl, "b")
                Assert.Equal("ECHO:b", ReadUntil(cl, "ECHO:b"))
                ' Sends to all reach only the client still connected.
                Assert.True(WaitFor(Function()
                                        srv.Sends = 0
                                        srv.SendToAll(New BawithSoc(New ByteAppender("all")))
                                        Return srv.Sends = 1
                                    End Function))
            End Using
        Finally
            srv.Close()
        End Try
    End Sub

    <Fact>
    Public Sub QueuedSenderHandsEachReplyToHandleReply()
        Dim port = FreePort()
        Dim srv As New DictEcho(port)
        ' The result is not asserted here; a failed start shows up as missing replies.
        srv.Connect()
        Dim q As New StrQueue(port) With {.Logger = New MemLog}
        Try
            ' Both items are queued before Start, and their replies are expected in the same
            ' order.
            q.AddItem("m1")
            q.AddItem("m2")
            q.Start()
            Assert.True(WaitFor(Function() q.Replies.Count = 2))
            Assert.Equal({"ECHO:m1", "ECHO:m2"}, q.Replies.ToArray())
        Finally
            q.Close()
            srv.Close()
        End Try
    End Sub

End Class
