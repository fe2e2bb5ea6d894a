' Builds a TCP server that keeps one holder object per client in a lookup table, so received data
' is routed to that client's holder and outgoing data can go to one address or to every client.
' Accepting runs as a chain. Each OnConnectRequest finishes one accept, vets it with
' ConnectionRequestOK, registers the socket, starts its read loop, and posts the next accept while
' the server is marked connected. Received chunks pass from the inherited ReadCallback to
' OnReceiveBytes, which finds the holder by the socket's remote endpoint and returns its reply; a
' read loop that ends on zero bytes removes its holder. The table type is fixed at construction,
' keyed either by remote address or by address and then port, and each table operation locks its
' dictionary.
Imports System.ComponentModel
Imports System.Net
Imports System.Net.Sockets
Imports TComm.Sock
Namespace AGarlaNo.Server

#Region "Base class for normal socket server"
    Public MustInherit Class ASocServerwithDict : Inherits ASocServer

        ''' <summary>
        ''' Created in the constructor and not replaced afterward; routing, sends and shutdown of
        ''' clients all go through it.
        ''' </summary>
        Protected _ADictBase As ADictBase
        ''' <summary>
        ''' Override this when we have a special set of settings to apply to a connection
        ''' </summary>
        Public Overridable ReadOnly Property HasRemoteConnsFromSameIP As Boolean
            Get
                ' Read during the base constructor by GetNewsocDictionary, so an override runs
                ' before the derived class's fields are initialised. It should return a constant
                ' or depend only on state that exists at that point.
                Return False
            End Get
        End Property

#Region "Constructors"
        Protected Sub New(settings As TordeLix.Sock.IServerSettings)
            MyBase.New(settings)
            _ADictBase = GetNewsocDictionary()
        End Sub

#End Region

#Region "Receive"
        ''' <summary>
        ''' Get a new socket holder
        ''' </summary>
        ''' <param name="soc"></param>
        ''' <returns></returns>
        Public Overridable Function GetNewSocHolder(soc As Socket) As ADictBase.ASocHolder
            ' The table calls this for each new key, so overriding it is how a derived server
            ' supplies its own holder type. The base holder's OnReceiveBytes has an empty body and
            ' returns Nothing.
            Return New ADictBase.ASocHolder(soc, _ADictBase)
        End Function

#End Region

#Region "Connect"

        Protected Overridable Function GetNewsocDictionary() As ADictBase

            ' False, the default, gives ASocketDict with one holder per remote address, where a
            ' second connection from the same address replaces the first. True gives
            ' ASocketDictWithManyPorts with one holder per address and port.
            If Not HasRemoteConnsFromSameIP Then
                Return New ASocketDict(Me)
            Else
                Return New ASocketDictWithManyPorts(Me)
            End If

        End Function

        ''' <summary>
        ''' Pass the received bytes to the socket holder found in the dictionary
        ''' </summary>
        ''' <param name="ba"></param>
        Public Overrides Function OnReceiveBytes(ba As BawithSoc) As BawithSoc
            ' The lookup uses the socket's remote endpoint key, not the socket's identity. When no
            ' entry exists under that key, the data is logged and dropped, and no reply is sent.
            Dim Sh As ADictBase.ASocHolder = _ADictBase.GetSocket(ba.Soc)

            If Sh IsNot Nothing Then
                ' The returned reply must carry its socket in Soc, because ReadCallback sends it
                ' through SendBuff, which writes to ba.Soc.
                Return Sh.ONReceiveBytes(ba)
            Else
                LogMe("cannot find in dictionary " & ba.GetendPointsString())
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' deliver a comm to all connected sockets
        ''' </summary>
        ''' <param name="ba"></param>
        Public Sub SendToAll(ba As BawithSoc)
            ' Sends happen one at a time on the caller's thread, and each may block for up to
            ' TimeoutMS per client.
            _ADictBase.SendToAll(ba)
        End Sub

        Public Sub SendToIpAddress(ipaddress As String, ba As BawithSoc)
            ' The address text is converted with GetIntAddress; text that converts to -1 sends
            ' nothing.
            _ADictBase.SenddToIpAddress(ipaddress, ba)
        End Sub


        ''' <summary>
        ''' Override for requirements - connected earlier
        ''' </summary>
        ''' <param name="soc">May not be needed but include here anyway</param>
        ''' <returns></returns>
        Public Overridable Function ConnectionRequestOK(soc As Socket,
                                                        sremoteip As String) As Boolean

            ' The base version accepts every connection. Returning False makes OnConnectRequest
            ' close the socket before it enters the table or is read.
            Return True

        End Function

        Public Overrides Sub OnConnectRequest(ar As IAsyncResult)
            ' The state is the listening socket that ASocServer.Connect or the Finally block below
            ' passed to BeginAccept.
            Dim socListen As Socket = DirectCast(ar.AsyncState, Socket)
            Try
                If socListen Is Nothing Then
                    LogMe("soclisten was nothing")
                Else
                    ' EndAccept throws once the listener is closed. The Catch block logs it, and
                    ' the Finally block then does not re-arm, because Close clears Isconnected
                    ' before closing the listener.
                    Dim soc As Socket = socListen.EndAccept(ar)
                    Dim sremoteip As String = IPFunctions.GetRemoteEndpointString(soc)
                    LogMe("End Accept " & sremoteip)

                    If ConnectionRequestOK(soc, sremoteip) Then
                        ' Registered before the receive is posted, so the first chunk read already
                        ' finds its holder.
                        _ADictBase.AddUpdateSocket(soc)

                        StartReceive(soc, AddressOf ReadCallback)
                    Else
                        soc.Close()
                    End If
                End If
            Catch ex As Exception
                Logex("OnConnectRequest", ex)
            Finally
                ' Accepting goes on only through this call. The state passed here becomes
                ' socListen in the next callback.
                If socListen IsNot Nothing AndAlso _ConState.Isconnected Then
                    ' A failure to post the next accept is logged and ends the accept chain.
                    Try
                        ' Passes _listener as the state rather than socListen; both are the same
                        ' socket unless Connect has since replaced _listener.
                        socListen.BeginAccept(AddressOf OnConnectRequest, _listener)
                    Catch ex As Exception
                        Logex("OnConnectRequest", ex)
                    End Try
                End If
            End Try
        End Sub

        Public Overrides Sub Close()
            ' The base Close clears the connected flag and closes the listener first, so no
            ' further accept is posted while the existing clients are shut down.
            MyBase.Close()
            ' Shuts down each client socket in both directions; the holders stay in the table.
            _ADictBase.Disconnectall()
        End Sub

        ''' <summary>
        ''' A read loop that ends (the client closed or reset) takes its holder out of the table and
        ''' closes its socket, so sends to all no longer reach it.
        ''' </summary>
        Protected Overrides Sub ReadCallback(ar As IAsyncResult)
            ' The base method runs first, so the holder has already seen any data, or Handlefail
            ' has already run, before the holder is removed.
            MyBase.ReadCallback(ar)
            Dim ba As BawithSoc = TryCast(ar.AsyncState, BawithSoc)
            ' Acts only while connected, matching the base method, which reads only in that case.
            If ba IsNot Nothing AndAlso ba.ReadWritelen = 0 AndAlso _ConState.Isconnected Then
                _ADictBase.RemoveSocket(ba.Soc)
                ba.Soc.Close()
            End If
        End Sub

#End Region

#Region "Dictionary handler"

        ''' <summary>
        ''' Defines the client table. Each implementation chooses its own key and locks its own
        ''' storage, because accept, read and send paths call into it from callback threads.
        ''' </summary>
        Public MustInherit Class ADictBase

#Region "Constructor and properties"

            Protected _parent As ASocServerwithDict

            Public MustOverride Sub AddUpdateSocket(soc As Socket)
            ''' <summary>
            ''' Drops the holder whose socket is soc. A holder given a newer socket stays.
            ''' </summary>
            Public MustOverride Sub RemoveSocket(soc As Socket)
            Public MustOverride Sub Disconnectall()
            Public MustOverride Sub SendToAll(ba As BawithSoc)
            Public MustOverride Sub SenddToIpAddress(ipaddress As String,
                                                ba As BawithSoc)
            Public MustOverride Function GetSocket(soc As Socket) As ASocHolder

            Public Sub New(parent As ASocServerwithDict)

                _parent = parent

            End Sub

            Public ReadOnly Property parent As ASocServerwithDict
                Get
                    Return _parent
                End Get
            End Property

#End Region

            ''' <summary>
            ''' Represents one client connection. It wraps the current socket, which UpdateSoc may
            ''' swap, and sends through the owning server so that sends use its timeout and logging.
            ''' </summary>
            Public Class ASocHolder


#Region "Properties and constructors"

                Protected _soc As Socket
                Protected _parent As ADictBase
                ''' <summary>
                ''' A holder made this way needs a socket set through UpdateSoc before Connected or
                ''' Shutdown is used; until then, SendBuff reports "Socket not initialised".
                ''' </summary>
                Public Sub New()
                End Sub
                Public Sub New(soc As Socket, Parent As ADictBase)
                    _soc = soc
                    _parent = Parent

                End Sub

                ''' <summary>
                ''' Computed from the current socket, so it follows any UpdateSoc.
                ''' </summary>
                Public ReadOnly Property IpdAddress As String
                    Get
                        Return IPFunctions.GetRemoteEndpointString(_soc)
                    End Get
                End Property

                Public ReadOnly Property Connected As Boolean
                    Get
                        Return _soc.Connected
                    End Get
                End Property

                ''' <summary>
                ''' Called when the same key connects again. The previous socket is closed and
                ''' replaced here.
                ''' </summary>
                Public Overridable Sub UpdateSoc(soc As Socket)
                    If _soc IsNot Nothing AndAlso _soc IsNot soc Then
                        _soc.Close()
                    End If
                    _soc = soc
                End Sub
                ''' <param name="how">Use SocketShutdown.Both for server shutdown</param>
                Public Sub Shutdown(how As SocketShutdown)
                    If _soc.Connected Then
                        _soc.Shutdown(how)
                    End If
                End Sub
                Public ReadOnly Property ClientSoc As Socket
                    Get
                        Return _soc
                    End Get
                End Property

#End Region
                ''' <summary>
                ''' Returns Nothing unless overridden, and a Nothing result means ReadCallback sends
                ''' no reply.
                ''' </summary>
                Public Overridable Function OnReceiveBytes(ba As BawithSoc) As BawithSoc

                End Function
                ''' <summary>
                ''' Points ba at this holder's current socket, so a send made after a reconnect
                ''' reaches the new socket. On a missing or unconnected socket it sets serr and
                ''' returns Nothing. Otherwise it returns the server's SendBuff result and leaves
                ''' serr as the caller passed it.
                ''' </summary>
                Public Function SendBuff(ba As BawithSoc, ByRef serr As String) As BawithSoc

                    If _soc IsNot Nothing Then
                        ba.Soc = _soc
                        If _soc.Connected Then
                            Return _parent.parent.SendBuff(ba)
                        Else
                            serr = "Socket not connected"
                        End If
                    Else
                        serr = "Socket not initialised"
                    End If
                    Return Nothing
                End Function
            End Class

        End Class

        ''' <summary>
        ''' DefaultProperty names GetSH for component designers; it is the Default keyword on GetSH
        ''' that lets code write dict(ipint).
        ''' </summary>
        <DefaultProperty("GetSH")>
        Public Class ASocketDict : Inherits ADictBase

            ''' <summary>
            ''' Keyed by the integer from GetRemoteIntAddress, so each remote address has at most
            ''' one holder.
            ''' </summary>
            Protected _dict As Generic.Dictionary(Of Integer, ASocHolder)


            Public Sub New(
                            parent As ASocServerwithDict)
                MyBase.New(parent)
                _dict = New Generic.Dictionary(Of Integer, ASocHolder)
            End Sub

            Public Function ContainsKey(
                                ipint As Integer
                                ) As Boolean

                SyncLock _dict
                    Return _dict.ContainsKey(ipint)
                End SyncLock

            End Function

            Default Public ReadOnly Property GetSH(ipint As Integer) As ASocHolder
                Get
                    SyncLock _dict
                        If _dict.ContainsKey(ipint) Then
                            Return _dict(ipint)
                        Else
                            Return Nothing
                        End If
                    End SyncLock
                End Get
            End Property

            Public Sub Add(
                    ipint As Integer,
                    sh As ASocHolder)

                SyncLock _dict
                    ' An existing key is left unchanged; unlike AddUpdateSocket, Add never
                    ' replaces a holder.
                    If Not _dict.ContainsKey(ipint) Then
                        _dict.Add(ipint, sh)
                    End If
                End SyncLock

            End Sub

            ''' <summary>
            ''' For example, a client connects from one address and gets a holder. When it
            ''' reconnects from a new port, the same key is found, and UpdateSoc closes the first
            ''' socket while keeping the holder, so any state held by the holder survives the
            ''' reconnect.
            ''' </summary>
            Public Overrides Sub AddUpdateSocket(soc As Socket)
                Dim ipint As Integer = IPFunctions.GetRemoteIntAddress(soc)
                SyncLock _dict
                    If _dict.ContainsKey(ipint) Then
                        _dict(ipint).UpdateSoc(soc)
                    Else
                        _dict.Add(ipint, _parent.GetNewSocHolder(soc))
                    End If
                End SyncLock
            End Sub

            Public Overrides Sub RemoveSocket(soc As Socket)
                SyncLock _dict
                    ' The keys are copied with ToList before removal, because a Dictionary cannot
                    ' be changed while it is being enumerated.
                    For Each ipint In _dict.Where(Function(kv) kv.Value.ClientSoc Is soc).Select(Function(kv) kv.Key).ToList()
                        _dict.Remove(ipint)
                    Next
                End SyncLock
            End Sub

            ''' <summary>
            '''  When server shutdown, disconnect all remote
            ''' </summary>
            Public Overrides Sub Disconnectall()

                SyncLock _dict
                    ' Only the sockets are shut down; the holders stay in the table.
                    For Each ash As ASocHolder In _dict.Values
                        If ash.Connected Then
                            ash.Shutdown(SocketShutdown.Both)
                        End If

                    Next
                End SyncLock

            End Sub
            Public Overrides Sub SendToAll(ba As BawithSoc)
                Dim holders As Generic.List(Of ASocHolder)
                SyncLock _dict
                    ' Taking a copy lets other threads add or remove clients while the sends run.
                    holders = New Generic.List(Of ASocHolder)(_dict.Values)
                End SyncLock
                ' Sent outside the lock, as SendBuff can wait on each client.
                For Each sh As ASocHolder In holders
                    ' The same ba is reused for every client with only Soc changed, so after the
                    ' loop its Soc and ReadWritelen describe the last send.
                    ba.Soc = sh.ClientSoc
                    _parent.SendBuff(ba)
                Next
            End Sub

            Public Overrides Sub SenddToIpAddress(ipaddress As String,
                                                    ba As BawithSoc)

                ' -1 is skipped; any other value is looked up with GetSH, and an address with no
                ' holder sends nothing.
                Dim in4 As Integer = IPFunctions.GetIntAddress(ipaddress)
                If in4 <> -1 Then
                    Dim sh As ASocHolder = GetSH(in4)
                    If sh IsNot Nothing Then
                        ba.Soc = sh.ClientSoc
                        _parent.SendBuff(ba)
                    End If
                End If

            End Sub

            Public Overrides Function GetSocket(soc As Socket) As ADictBase.ASocHolder

                Dim apd As IPFunctions.AddressPort =
                    IPFunctions.GetRemoteAddressPort(soc)

                ' Only the address part is used, so every socket from one address maps to that
                ' address's single holder.
                Return GetSH(apd.Address)

            End Function

        End Class


        ''' <summary>
        ''' For use with IB gateway which uses a different port for every client session
        ''' </summary>
        Public Class ASocketDictWithManyPorts : Inherits ADictBase

            ''' <summary>
            ''' The outer key is the remote address and the inner key is the remote port, so one
            ''' address can hold many sessions at once.
            ''' </summary>
            Private _dict As Generic.Dictionary(Of Integer, Generic.Dictionary(Of Integer, ADictBase.ASocHolder))

            Public Sub New(
                            parent As ASocServerwithDict)


                MyBase.New(parent)
                _dict = New Generic.Dictionary(Of Integer, Generic.Dictionary(Of Integer, ADictBase.ASocHolder))
            End Sub

            Public Overrides Sub AddUpdateSocket(soc As Socket)

                ' For example, a client at one address that opens ports 5001 and 5002 gets two
                ' holders under one outer entry. A later connection from port 5001 swaps the
                ' socket in the first holder and closes the old one.
                Dim apd As IPFunctions.AddressPort = IPFunctions.GetRemoteAddressPort(soc)
                Dim portHolders As Generic.Dictionary(Of Integer, ADictBase.ASocHolder)
                SyncLock _dict
                    If _dict.ContainsKey(apd.Address) Then
                        portHolders = _dict(apd.Address)
                    Else
                        portHolders = New Generic.Dictionary(Of Integer, ADictBase.ASocHolder)
                        ' The inner table is created on the first connection from an address.
                        _dict.Add(apd.Address, portHolders)
                    End If
                    If portHolders.ContainsKey(apd.Prt) Then
                        portHolders(apd.Prt).UpdateSoc(soc)
                    Else
                        portHolders.Add(apd.Prt, _parent.GetNewSocHolder(soc))
                    End If
                End SyncLock

            End Sub

            Public Overrides Sub RemoveSocket(soc As Socket)
                SyncLock _dict
                    ' Inner tables emptied here remain in the outer table, and AddUpdateSocket
                    ' reuses them on the next connection from that address.
                    For Each portHolders In _dict.Values
                        For Each prt In portHolders.Where(Function(kv) kv.Value.ClientSoc Is soc).Select(Function(kv) kv.Key).ToList()
                            portHolders.Remove(prt)
                        Next
                    Next
                End SyncLock
            End Sub

            ''' <summary>
            '''  When server shutdown, disconnect all remote
            ''' </summary>
            Public Overrides Sub Disconnectall()

                SyncLock _dict
                    For Each portHolders As Generic.Dictionary(Of Integer, ASocHolder) In _dict.Values
                        For Each ash As ASocHolder In portHolders.Values
                            If ash.Connected Then
                                ash.Shutdown(SocketShutdown.Both)
                            End If
                        Next
                    Next
                End SyncLock

            End Sub
            Public Overrides Sub SendToAll(ba As BawithSoc)
                Dim holders As Generic.List(Of ASocHolder)
                SyncLock _dict
                    ' SelectMany flattens every port of every address into one list, taken under
                    ' the lock so the sends can run outside it.
                    holders = _dict.Values.SelectMany(Function(d) d.Values).ToList()
                End SyncLock
                For Each sh As ASocHolder In holders
                    ba.Soc = sh.ClientSoc
                    _parent.SendBuff(ba)
                Next
            End Sub
            ''' <summary>
            ''' sends to every port on a particular ipaddress
            ''' </summary>
            ''' <param name="ipaddress"></param>
            ''' <param name="ba"></param>
            Public Overrides Sub SenddToIpAddress(ipaddress As String,
                                                    ba As BawithSoc)

                Dim in4 As Integer = IPFunctions.GetIntAddress(ipaddress)
                If in4 <> -1 Then
                    Dim holders As New Generic.List(Of ASocHolder)
                    SyncLock _dict
                        ' The holders are copied under the lock and the sends run after it is
                        ' released, as in SendToAll.
                        If _dict.ContainsKey(in4) Then holders.AddRange(_dict(in4).Values)
                    End SyncLock
                    For Each sh As ASocHolder In holders
                        ba.Soc = sh.ClientSoc
                        _parent.SendBuff(ba)
                    Next
                End If


            End Sub

            Public Overrides Function GetSocket(soc As Socket) As ADictBase.ASocHolder

                Dim apd As IPFunctions.AddressPort =
                    IPFunctions.GetRemoteAddressPort(soc)

                SyncLock _dict
                    ' Both the address and the exact port must match. A socket whose port has no
                    ' entry gets Nothing, and OnReceiveBytes then drops its data.
                    If _dict.ContainsKey(apd.Address) AndAlso
                                _dict(apd.Address).ContainsKey(apd.Prt) Then
                        Return _dict(apd.Address)(apd.Prt)
                    Else
                        Return Nothing
                    End If
                End SyncLock

            End Function

        End Class
#End Region

    End Class

#End Region
End Namespace
