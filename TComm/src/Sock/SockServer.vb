' A TCP server that binds to the configured address and port and keeps a chain of asynchronous
' accepts running. It stores one SocHolder per remote IP address. Each accepted socket is
' registered and then read through the inherited BeginRead. Completed reads are passed to the
' holder for that IP, whose OnReceiveOk may return a reply to send. Outgoing data goes through
' _sendData to one IP or to all connected clients. Connectandstart must be called after settings
' are in place. CloseandStop closes the listener, which ends the accept chain, and shuts down
' client sockets.
Imports TComm.Sock
Imports TordeLix.Sock
Namespace Sock

Public Class SockServer
    Inherits ComSocketBase
    Implements IDisposable
    ''' <summary>
    ''' Holds the listening socket. Its isClosed flag decides whether accepts continue and what
    ''' IsConnected reports.
    ''' </summary>
    Public _ListenInfo As New BaseInfoSoc
    Protected _dictSocket As ISockDictionary
    ''' <summary>
    ''' Lookups are by remote IP address text. The socket overload derives that text from the
    ''' socket's remote endpoint.
    ''' </summary>
    Public Interface ISockDictionary
        Sub AddUpdateSocket(soc As Net.Sockets.Socket)

        Sub Disconnectall()
        Function getSocket(sc As Net.Sockets.Socket) As SocHolder
        Function getSocket(ipaddress As String) As SocHolder
        Function GetAll() As IList(Of SocHolder)
    End Interface
    Public Class SocDictionary
        Implements ISockDictionary
        ''' <summary>
        ''' The key is the remote IP without a port, so a second connection from the same host
        ''' replaces the first connection's socket in the existing holder.
        ''' </summary>
        Dim _dict As New Dictionary(Of String, SocHolder)
        Private _parent As SockServer

        Public Sub New(parent As SockServer)
            _parent = parent
        End Sub

        Public Sub AddUpdateSocket(soc As Net.Sockets.Socket) Implements ISockDictionary.AddUpdateSocket
            Dim sk = IPFunctions.GetIPAddress(soc)
            ' Locked because accept callbacks and senders can reach the dictionary from different
            ' threads.
            SyncLock _dict
                If _dict.ContainsKey(sk) Then
                    ' The existing holder, and any state a subclass keeps in it, is kept. Only its
                    ' socket is closed and replaced.
                    _dict(sk).Updatesoc(soc)
                Else
                    ' Created through GetNewSocHolder so that a subclass's holder type is stored.
                    ' A socket whose remote address can't be read is stored under empty text.
                    _dict.Add(sk, _parent.GetNewSocHolder(soc))
                End If
            End SyncLock

        End Sub

        Public Sub Disconnectall() Implements ISockDictionary.Disconnectall
            ' Works on the copy from GetAll, so the lock is not held while sockets shut down.
            ' Holders stay in the dictionary afterwards.
            For Each sa In GetAll()
                If sa.Connected Then
                    sa.Shutdown(Net.Sockets.SocketShutdown.Both)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns Nothing when no holder exists for that address.
        ''' </summary>
        Public Function getSocket(ipaddress As String) As SocHolder Implements ISockDictionary.getSocket
            SyncLock _dict
                If _dict.ContainsKey(ipaddress) Then
                    Return _dict(ipaddress)
                End If
            End SyncLock
            Return Nothing
        End Function

        Public Function getSocket(soc As Net.Sockets.Socket) As SocHolder Implements ISockDictionary.getSocket
            Dim sk = IPFunctions.GetIPAddress(soc)
            Return getSocket(sk)
        End Function

        Public Function GetAll() As IList(Of SocHolder) Implements ISockDictionary.GetAll
            ' The copy is made under the lock, so callers can enumerate it while new connections
            ' are being added.
            Dim ls As New List(Of SocHolder)
            SyncLock _dict
                For Each sa In _dict.Values
                    ls.Add(sa)

                Next
            End SyncLock
            Return ls
        End Function
    End Class
    ''' <summary>
    ''' Wraps the current socket for one remote IP. Subclasses override OnReceiveOk to produce
    ''' replies; the base returns Nothing, which means no reply.
    ''' </summary>
    Public Class SocHolder
        Protected _soc As Net.Sockets.Socket
        Protected _server As SockServer
        Public Sub New(soc As Net.Sockets.Socket)
            _soc = soc
        End Sub
        Public Sub New(soc As Net.Sockets.Socket, server As SockServer)
            Me.New(soc)
            _server = server
        End Sub

        Public Overridable ReadOnly Property RemoteEndpointString As String
            Get
                Return IPFunctions.GetRemoteEndpointString(_soc)
            End Get
        End Property

        Public ReadOnly Property Connected As Boolean
            Get
                Return _soc.Connected
            End Get
        End Property

        Public Sub Updatesoc(soc As Net.Sockets.Socket)
            ' The previous socket is closed before the new one takes its place.
            _soc.Close()
            _soc = soc

        End Sub

        Public Sub Shutdown(how As System.Net.Sockets.SocketShutdown)
            ' Does nothing on a socket that is no longer connected, and never closes the socket.
            If _soc.Connected Then _soc.Shutdown(how)
        End Sub
        ''' <summary>
        ''' Lock this before replying/resending
        ''' </summary>
        Public ReadOnly Property ClientSoc As System.Net.Sockets.Socket
            Get
                Return _soc
            End Get
        End Property

        ''' <summary>
        ''' default is no reply. Override to establishreply.
        ''' </summary>
        Public Overridable Function OnReceiveOk(bufinfo As BaseInfoSoc, parent As SockServer) As SendInfo
        End Function

    End Class

    Public Sub New(settings As IServerSettings)
        MyBase.New(settings)
        ' The dictionary comes from an overridable factory called inside the constructor. A
        ' subclass override therefore runs before the subclass's own constructor body and field
        ' initialisers.
        _dictSocket = GetNewsocDictionary()
    End Sub
    Public Overridable Function GetNewSocHolder(soc As Net.Sockets.Socket) As SocHolder
        ' The default holder is built without a reference to this server.
        Return New SocHolder(soc)
    End Function
    Protected Overridable Function GetNewsocDictionary() As ISockDictionary
        Return New SocDictionary(Me)
    End Function

    ''' <summary>
    ''' Close all connections
    ''' </summary>
    ''' <param name="basnyc">ignored in this class</param>

    Public Overrides Sub CloseandStop(Optional basnyc As Boolean = False)
        Dim ei As New ErrInfo(Common.ActionResult.Fail_No_Reason)
        Try
            ' The listener is closed first, so its closed state stops OnConnectRequest from
            ' re-arming accepts. Client sockets are shut down afterwards.
            _ListenInfo.Close()
            UpdateStatus(ei, _ListenInfo)
            _dictSocket.Disconnectall()
        Catch ex As Exception
            ' If closing fails, the exception is reported with Result set to Exception.
            ei.ex = ex
            UpdateStatus(ei, _ListenInfo)
        End Try
    End Sub

    Public Overrides ReadOnly Property IsConnected As Boolean
        Get
            ' Reflects only the listener, not whether any client is connected.
            If _ListenInfo IsNot Nothing Then
                Return Not _ListenInfo.isClosed
            End If
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Failures on client connections get no handling at the server level.
    ''' </summary>
    Public Overrides Sub Connectionfail(info As ErrInfo, otherdata As BaseInfoSoc)

    End Sub

    Protected Overridable ReadOnly Property GetIPVersion As IPVersion
        Get
            Return IPVersion.Version4
        End Get
    End Property

    Public Overrides Function onReadOK(bufinfo As BaseInfoSoc) As SendInfo
        ' The holder is found by the remote IP of the socket that was read. If none is found, no
        ' reply is returned.
        Dim sockHold = _dictSocket.getSocket(bufinfo.soc)
        If sockHold Is Nothing Then
            Return Nothing
        End If

        Return sockHold.OnReceiveOk(bufinfo, Me)

    End Function
    Private Function BindMe() As Boolean
        Dim ei As New ErrInfo(Common.ActionResult.Exception)
        Try

            ' A bad address throws here; the Catch turns this into a False return and reports the
            ' error through ei.
            Dim myip As Net.IPAddress = IPFunctions.FetchServerIP(Settings.IPAddress)
            Dim addrfamily = IPFunctions.GetaddressFamily(GetIPVersion)
            LogInDebug("Trying bind on " & myip.ToString & " " & addrfamily.ToString)
            _ListenInfo.soc = New Net.Sockets.Socket(addrfamily, Net.Sockets.SocketType.Stream, Net.Sockets.ProtocolType.Tcp)
            _ListenInfo.soc.Bind(New Net.IPEndPoint(myip, Settings.ListeningPort))
            ' Up to 100 pending connections can wait in the backlog before they are accepted.
            _ListenInfo.soc.Listen(100)
            _ListenInfo.SetDebugstr()
            ' The listener is marked open only after bind and listen succeed.
            _ListenInfo.isClosed = False
            Return True
        Catch ex As Exception
            ei.ex = ex
            _ListenInfo.soc?.Close()
            Return False
        Finally
            ' Status is reported on both paths. Result stays Ok on success and becomes Exception
            ' when ex is set.
            UpdateStatus(ei, _ListenInfo)
        End Try
    End Function

    Public Property Settings As IServerSettings
        Get
            Return _settings
        End Get
        Set(value As IServerSettings)
            _settings = value
        End Set
    End Property

    ''' <summary>
    ''' Cal this to start server as soon as settings and callbacks are set
    ''' </summary>
    Public Overrides Function Connectandstart() As Boolean

        ' Accepting starts only if binding succeeded. False is returned if binding fails or
        ' BeginAccept throws.
        If BindMe() Then

            Dim ei2 As New ErrInfo(Sock.SocketAction.Listen)


            Try
                ' The listener state is passed as the async state, so OnConnectRequest can call
                ' EndAccept and re-arm on the same socket.
                _ListenInfo.soc.BeginAccept(AddressOf OnConnectRequest, _ListenInfo)
                Return True
            Catch ex As Exception
                ei2.ex = ex
            Finally
                UpdateStatus(ei2, _ListenInfo)
            End Try
        End If
        Return False
    End Function

    Private Sub OnConnectRequest(ByVal ar As IAsyncResult)
        Dim ei As New ErrInfo(Sock.SocketAction.Accept)
        Dim RI As BaseInfoSoc = CType(ar.AsyncState, BaseInfoSoc)
        Dim NewRI As New BaseInfoSoc
        Try
            ' A completed accept that arrives after the listener was closed is not finished or
            ' registered.
            If _ListenInfo.isClosed = False Then
                NewRI.soc = RI.soc.EndAccept(ar)

                NewRI.isClosed = False
                NewRI.SetDebugstr()
                ' The socket is registered before its first read begins, so onReadOK can find the
                ' holder even if the read completes at once.
                _dictSocket.AddUpdateSocket(NewRI.soc)
                BeginRead(NewRI, Nothing)
                UpdateStatus(ei, NewRI)
            End If
        Catch ex As Exception
            NewRI.isClosed = True
            ei.ex = ex
            UpdateStatus(ei, _ListenInfo)
        Finally
            ' Re-arming in Finally keeps exactly one accept pending, even after an error in this
            ' accept, for as long as the listener is open.
            If RI.isClosed = False Then
                RI.soc.BeginAccept(AddressOf OnConnectRequest, RI)

            End If
        End Try
    End Sub

    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' CloseandStop runs only on the first Dispose call.
        If Not disposedValue Then
            CloseandStop(False)
        End If
        disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
    ''' <summary>
    ''' Returns True as soon as the send is queued, not when it is delivered. Each failure case logs
    ''' the buffer's text along with the reason.
    ''' </summary>
    Public Function SendToIPAddress(ba As CR.Bytes.ByteAppender, sIPaddress As String) As Boolean
        If IsConnected Then
            Dim sh = _dictSocket.getSocket(sIPaddress)
            If sh IsNot Nothing Then
                If sh.Connected Then
                    ' The send runs asynchronously through _sendData on the holder's current
                    ' socket.
                    _sendData.RunAsyncAction(New SendInfo(sh.ClientSoc, ba))
                    Return True
                Else
                    LogAlways(_settings.Name & " " & sIPaddress & " target socket not connected" & ba.GetString)
                End If
            Else

                LogAlways(_settings.Name & " " & sIPaddress & " ip address not found " & ba.GetString)
            End If
        Else
            LogAlways(_settings.Name & " listener not connected " & ba.GetString)
        End If
        Return False
    End Function
    ''' <summary>
    ''' send to all connected clients
    ''' </summary>
    Public Sub SendToAll(ba As CR.Bytes.ByteAppender)
        ' The same buffer object is shared by the SendInfo created for every connected client.
        For Each sa In _dictSocket.GetAll
            If sa.Connected Then
                _sendData.RunAsyncAction(New SendInfo(sa.ClientSoc, ba))
            End If
        Next
    End Sub
End Class
End Namespace
