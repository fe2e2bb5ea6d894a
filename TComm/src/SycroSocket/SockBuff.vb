' Wraps one Socket together with the last buffer sent or received and the byte count of that
' transfer, so callers read results from fields instead of return values. Every send or receive
' replaces ba: receives allocate a new buffer of type t and trim it to the bytes read, sends store
' any buffer passed in. The owning BaseSock, when set, gets each sent buffer in _lastSend and logs
' traffic when its AlwaysLogsend or AlwaysLogRead switch is on. The timed async paths wait 10000
' ms and throw on timeout; the plain Receive blocks with no limit.
Imports System.Net.Sockets
Imports CR.Bytes

Namespace SycroSocket
  Public Class SockBuff
    Public ba As ByteAppender
    Protected _soc As Socket
    ''' <summary>
    ''' Set by every send and receive; 0 after a receive means the peer closed the connection.
    ''' </summary>
    Public BytesReadorwritten As Integer
    Private _baseParent As BaseSock
    ''' <summary>
    ''' Loop flag for BaseSock.TryReceiveSendLoop, set True when the loop starts.
    ''' </summary>
    Private _TryReceive As Boolean


    Public Sub New(ba As ByteAppender, basesock As BaseSock)
      Me.ba = ba
      _baseParent = basesock
    End Sub

    Public Sub New(basesock As BaseSock)
      _baseParent = basesock
    End Sub

    Public Sub SetSock(soc As Socket)
      _soc = soc
    End Sub

    Public Sub SetSock(sb As SockBuff)
      _soc = sb._soc
    End Sub

    Public ReadOnly Property RemoteIpAddress() As String
      Get
        Return TComm.Sock.IPFunctions.GetIPAddress(_soc)
      End Get
    End Property

    Public ReadOnly Property IsConnected() As Boolean
      Get
        Return If(_soc?.Connected, False)
      End Get
    End Property


    Public Overridable Function Accept(parent As BaseSock) As SockBuff
      Dim ReturnValue = parent.GetNewSocket()
      ' Blocks until a client connects; the parent's factory keeps any SockBuff subclass for the
      ' accepted socket.
      ReturnValue.SetSock(_soc.Accept())

      Return ReturnValue
    End Function

    Public Sub Listen(backlog As Integer)
      _soc?.Listen(backlog)
    End Sub

    Public ReadOnly Property IsBound() As Boolean
      Get
        If _soc IsNot Nothing Then
          Try
            Return _soc.IsBound
          Catch ex As Exception
          End Try
        End If
        Return False
      End Get
    End Property

    Public Sub CreateBuff(len As Integer)
      ba.CreateBuff(len)
    End Sub

    Public Property TryReceive() As Boolean
      Get
        Return _TryReceive
      End Get
      Set(ByVal value As Boolean)
        _TryReceive = value
      End Set
    End Property


    Public Sub CutDataFromBytesRead()
      ' A 1024-byte buffer that received 37 bytes is passed to ba.Cut with 37; nothing is cut on
      ' zero or negative counts or without a buffer.
      If BytesReadorwritten > 0 AndAlso ba IsNot Nothing Then
        ba.Cut(BytesReadorwritten)
      End If
    End Sub

    Public Sub Send(ba As ByteAppender, offset As Integer, len As Integer)
      ' With no argument the previous ba is sent again, from offset for len bytes.
      If ba IsNot Nothing Then Me.ba = ba
      BytesReadorwritten = _soc.Send(Me.ba.Buff, offset, len, SocketFlags.None)
      If _baseParent IsNot Nothing Then
        _baseParent._lastSend = ba
        If _baseParent.AlwaysLogsend Then
          _baseParent.LogInDebug("send " + CStr(Me.BytesReadorwritten) + " " + Me.ba.GetCPlusPlusString(False))
        End If
      End If
    End Sub


    Public Sub Send(Optional ba As ByteAppender = Nothing)
      If ba IsNot Nothing Then Me.ba = ba
      BytesReadorwritten = _soc.Send(Me.ba.Buff)
      If _baseParent IsNot Nothing Then
        _baseParent._lastSend = ba
        If _baseParent.AlwaysLogsend Then
          _baseParent.LogInDebug("send " + CStr(Me.BytesReadorwritten) + " " + Me.ba.GetCPlusPlusString(False))
        End If
      End If
    End Sub

    Protected Overridable Function SendAsync(Optional ba As ByteAppender = Nothing) As Integer
      If ba IsNot Nothing Then Me.ba = ba
      Dim wait = _soc.BeginSend(Me.ba.Buff, 0, Me.ba.Length, SocketFlags.None, Nothing, Nothing)
      If wait Is Nothing Then Return 0
      ' Waits up to 10 seconds; a send that completes with zero bytes is treated as an error just
      ' like a timeout.
      If wait.AsyncWaitHandle.WaitOne(10000, False) Then
        BytesReadorwritten = _soc.EndSend(wait)
        If BytesReadorwritten = 0 Then Throw New Exception("zero bytes written")
        If _baseParent IsNot Nothing AndAlso _baseParent.AlwaysLogsend Then
          _baseParent.LogInDebug("sendasync " + CStr(Me.BytesReadorwritten) + " " + Me.ba.GetCPlusPlusString(False))
        End If
        Return BytesReadorwritten
      Else
        Throw New Exception("Timeout on send")
      End If

    End Function

    ''' <summary>
    ''' Each call allocates a new t of len bytes, cut to the bytes read. It returns 0 without logging
    ''' when the peer closed.
    ''' On a 10000 ms timeout it logs the last send, then throws.
    ''' </summary>
    Public Overridable Function ReceiveAsync(Of t As {New, CR.Bytes.ByteAppender})(len As Integer) As Integer
      ba = New t()
      ba.CreateBuff(len)
      Dim wait = _soc.BeginReceive(ba.Buff, 0, ba.Length, SocketFlags.None, Nothing, Nothing)
      If wait Is Nothing Then Return 0
      If wait.AsyncWaitHandle.WaitOne(10000, False) Then
        BytesReadorwritten = _soc.EndReceive(wait)
        ' Returns before trimming, so on a peer close ba keeps its full len bytes.
        If BytesReadorwritten = 0 Then Return 0
        CutDataFromBytesRead()

        If _baseParent IsNot Nothing AndAlso _baseParent.AlwaysLogRead Then
          _baseParent.LogInDebug("ReceiveAsync " + CStr(Me.BytesReadorwritten) + " " + ba.GetCPlusPlusString(False))
        End If
        Return BytesReadorwritten
      Else
        If _baseParent IsNot Nothing Then _baseParent.LoglastSend()
        Throw New Exception("Timeout on ReceiveAsync")
      End If
    End Function

    Public Sub Receive(Of t As {New, CR.Bytes.ByteAppender})(len As Integer)
      ba = New t()
      ba.CreateBuff(len)
      If _soc IsNot Nothing Then
        ' The length argument sets the buffer size, and the whole buffer is offered to the read.
        BytesReadorwritten = _soc.Receive(ba.Buff)
        CutDataFromBytesRead()

        If _baseParent IsNot Nothing AndAlso _baseParent.AlwaysLogRead Then
          _baseParent.LogInDebug("Receive " + CStr(Me.BytesReadorwritten) + " " + ba.GetCPlusPlusString(False))
        End If

      End If
    End Sub

    Public Overrides Function ToString() As String
      Dim ReturnValue = ""
      Try
        If _soc IsNot Nothing Then
          ' Each endpoint is added only if present, so an unconnected socket gives just the local
          ' part or an empty string; exceptions from a closed socket are swallowed.
          If _soc.LocalEndPoint IsNot Nothing Then ReturnValue += "Local " + _soc.LocalEndPoint.ToString()
          If _soc.RemoteEndPoint IsNot Nothing Then ReturnValue += " Remote " + _soc.RemoteEndPoint.ToString()
        Else
          Return "empty socket"
        End If
      Catch ex As Exception
      End Try
      Return ReturnValue
    End Function

    Public Sub ClearBuff()
      ba = Nothing
    End Sub

    ''' <summary>
    ''' Casts the current buffer to t; it is Nothing after ClearBuff.
    ''' </summary>
    Public Function GetBa(Of t As ByteAppender)() As t
      Return ba
    End Function

    Public Function GetBaAt(Of t As {ByteAppender, New})(index As Long, len As Long) As t
      Dim ReturnValue As New t()
      ' Clamps to the bytes left: Length 100, index 90, len 20 gives 10; when nothing is left the
      ' function returns Nothing.
      len = Math.Min(ba.Length - index, len)
      If len > 0 Then
        ReturnValue.Append(ba.GetBuffAt(index, len))
        Return ReturnValue
      End If
    End Function

    Public Sub Shutdown(args As SocketShutdown)
      Try
        ' Errors are swallowed, so shutting down an unconnected or already closed socket does not
        ' throw.
        If _soc IsNot Nothing Then _soc.Shutdown(args)
      Catch ex As Exception

      End Try

    End Sub

    ''' <summary>
    ''' Closes the socket, connected or not (after a failed send it no longer reports Connected),
    ''' and drops the reference.
    ''' </summary>
    Public Sub Close()
      Try
        If _soc IsNot Nothing Then
          _soc.Close()
          _soc = Nothing
        End If
      Catch ex As Exception

      End Try

    End Sub

    ''' <summary>
    ''' Same steps as Close; Server uses it to close its listening socket.
    ''' </summary>
    Public Sub CloseAlways()
      Try
        If _soc IsNot Nothing Then
          _soc.Close()
          _soc = Nothing
        End If
      Catch ex As Exception

      End Try
    End Sub
  End Class


End Namespace
