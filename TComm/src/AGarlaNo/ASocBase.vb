' Provides the socket plumbing that clients and servers build on: logging prefixed with the
' settings name, a timed send, a one-off blocking receive, a self-renewing asynchronous read loop,
' and helpers that bind a listening TCP socket. Received data flows from StartReceive to
' ReadCallback and into the derived OnReceiveBytes. Any reply that OnReceiveBytes returns goes
' back out through SendBuff before the next receive is posted on the same socket. The loop keeps
' running only while _ConState says connected, so a derived class must mark the state connected
' before it posts the first receive, and it stops the loop by clearing that state. The settings
' object supplies the timeout, buffer length, name and address used throughout.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports CR.Logging
Imports TComm.Sock
Imports TordeLix.Sock


Namespace AGarlaNo

    Public MustInherit Class ASocBase

        Private _Logger As ALogBase
        ''' <summary>
        ''' Protected so that derived classes can cast it to a wider settings interface, as
        ''' ASocServer does to read ListeningPort.
        ''' </summary>
        Protected _settings As ISockSettings

#Region "Constructors and properties"

        ''' <summary>
        ''' settings must not be Nothing, because LogMe, Logex, SendBuff, the receive methods and
        ''' the bind helpers all dereference it without checking.
        ''' </summary>
        Public Sub New(settings As ISockSettings)
            _settings = settings
        End Sub

        Public Property Settings As ISockSettings
            Get
                Return _settings
            End Get
            Set(value As ISockSettings)
            End Set
        End Property

        Private _LogReadandWrite As Boolean

        ''' <summary>
        ''' When True, every send that moves bytes and every non-empty receive is logged as a mixed
        ''' byte string.
        ''' </summary>
        Public Overridable Property LogReadandWrite As Boolean
            Get
                Return _LogReadandWrite
            End Get
            Set(value As Boolean)
                _LogReadandWrite = value
            End Set
        End Property

        Public Overridable Property Logger As ALogBase
            Get
                Return _Logger
            End Get
            Set(value As ALogBase)
                _Logger = value

            End Set
        End Property

        ''' <summary>
        ''' With the default True, SendBuff returns right after sending and never reads a reply
        ''' itself, which leaves all reads to the StartReceive loop. With False, a buffer that has
        ''' awaitreply set is answered by a blocking TryReceiveData on the same socket.
        ''' </summary>
        Public Overridable Property CommenceReadOnStartup As Boolean = True

#End Region

#Region "Logging"
        ''' <summary>
        ''' Does nothing when no Logger is set, so logging is optional; each message is prefixed
        ''' with the settings name.
        ''' </summary>
        Protected Overridable Sub LogMe(msg As String)
            If Logger IsNot Nothing Then
                Logger.Logindebug(_settings.Name & " " & msg)
            End If
        End Sub

        ''' <summary>
        ''' The optional ba adds its endpoint text, so failures can be tied to one connection; the
        ''' text is built even when no logger is set.
        ''' </summary>
        Protected Overridable Sub Logex(preamble As String, ex As Exception,
                                        Optional ba As BawithSoc = Nothing)
            Dim smg As String = _settings.Name & " "
            If ba IsNot Nothing Then
                smg = smg & ba.GetendPointsString()
            End If
            If Logger IsNot Nothing Then
                Logger.LogException(smg & " " & preamble, ex)
            End If
        End Sub

        ''' <summary>
        ''' Tracks whether reading and accepting may continue. ReadCallback and the accept chain in
        ''' ASocServerwithDict test Isconnected before re-arming, so SetDisconnectingNotConnected
        ''' stops both loops once their current callback finishes.
        ''' </summary>
        Protected Class ConnectionState

            Public IsDisconnecting As Boolean
            Public Isconnected As Boolean

            Public Sub New()
                IsDisconnecting = False

            End Sub

            Public Sub SetDisconnectingNotConnected()
                IsDisconnecting = True
                Isconnected = False
            End Sub

            ''' <summary>
            ''' Leaves Isconnected unchanged; the caller sets it through SetConnected once the
            ''' connection is up, as ASocServer.Connect does after a successful bind.
            ''' </summary>
            Public Sub SetAttemptingConnect()
                IsDisconnecting = False
            End Sub

            Public Sub SetConnected()
                IsDisconnecting = False
                Isconnected = True
            End Sub

        End Class

        ''' <summary>
        ''' One instance per socket object, read by the send, read and accept paths of that object.
        ''' </summary>
        Protected _ConState As New ConnectionState

        Public MustOverride ReadOnly Property IsConnectedandRunning As Boolean

#End Region

#Region "Open and close"
        Public MustOverride Function Connect() As Boolean

        Public MustOverride Sub Close()

#End Region
        ''' <summary>
        ''' The derived class will ALWAYS overload this.
        ''' The base class provides only the scaffolding between the
        ''' client soc and the TcpCs.
        ''' </summary>
        ''' <param name="ba"></param>
        ''' <remarks></remarks>
        Public MustOverride Function OnReceiveBytes(ba As BawithSoc) As BawithSoc
#Region "Send and receive"
        ''' <summary>
        ''' Sends the whole buffer with BeginSend and blocks on its wait handle for up to TimeoutMS,
        ''' so the call stays synchronous but bounded. On success, ReadWritelen takes the byte count
        ''' from EndSend. The method returns ba itself, except when CommenceReadOnStartup is False
        ''' and ba.awaitreply is set; then it returns the reply read by TryReceiveData. On timeout,
        ''' Result becomes Timeout and Handlefail runs; exceptions are logged and ba is returned.
        ''' </summary>
        Public Overridable Function SendBuff(ba As BawithSoc) As BawithSoc
            Try
                With ba
                    Dim ar As IAsyncResult = .Soc.BeginSend(.Buff, 0, .Length, SocketFlags.None, Nothing, Nothing)
                    ' Wait for the send operation to finish...
                    If ar.AsyncWaitHandle.WaitOne(_settings.TimeoutMS, False) Then
                        ' The send has succeeded - call EndSend() to get the result
                        .ReadWritelen = .Soc.EndSend(ar)
                        ' A zero-byte send skips logging and reply handling and falls through to
                        ' return ba.
                        If .ReadWritelen > 0 Then
                            ' Output into the debugger
                            If LogReadandWrite Then LogMe("sent " & ba.GetMixedByteString())
                            If CommenceReadOnStartup Then Return ba
                            If Not ba.awaitreply Then Return ba
                            ' Reads the reply synchronously on the same socket; whatever
                            ' OnReceiveBytes returns for that reply is not sent back.
                            Return TryReceiveData(.Soc)

                        End If
                    Else
                        .Result = ResultType.Timeout
                        Handlefail(ba, "SendBuff")
                    End If
                End With
            Catch ex As Exception
                Logex("SendBuff", ex, ba)
            End Try
            Return ba
        End Function

        ''' <summary>
        ''' Overridable hook reached on send timeouts and on zero-byte or timed-out receives. The
        ''' base version only logs, appending ba.Result when a buffer is given.
        ''' </summary>
        Protected Overridable Sub Handlefail(ba As BawithSoc,
                                             msg As String
                                          )

            If ba IsNot Nothing Then
                LogMe(msg & " " & ba.Result.ToString)
            Else
                LogMe(msg)
            End If
        End Sub

        ''' <summary>
        ''' overload as and when necessary
        ''' </summary>
        ''' <returns></returns>
        Protected Overridable Function GetReceiveBufflen() As Integer
            ' A setting of 0 means unset and falls back to 2000 bytes; for example, 0 gives
            ' 2000-byte buffers and 4096 gives 4096-byte buffers.
            If _settings.ReceiveBuffLen <> 0 Then
                Return _settings.ReceiveBuffLen
            Else
                Return 2000
            End If
        End Function

        ''' <summary>
        ''' Factory hook that lets a derived class supply its own BawithSoc type for the read loop;
        ''' the socket is attached before the receive is posted.
        ''' </summary>
        Protected Overridable Function GetNewBaWithbuffer(
                                            bufflen As Integer,
                                            soc As Socket) As BawithSoc
            Return New BawithSoc(bufflen) With {.Soc = soc}
        End Function

        ''' <summary>
        ''' Posts one asynchronous receive into a fresh buffer. ba travels as the async state, so
        ''' the callback reads from its own buffer and finds the socket there. With no callback
        ''' given, ReadCallback is used; it calls StartReceive again after each chunk, which keeps
        ''' the loop going. If BeginReceive throws, the error is logged and no receive is pending,
        ''' which ends the loop for that socket.
        ''' </summary>
        Public Overridable Sub StartReceive(soc As Socket,
                                            Optional asc As AsyncCallback = Nothing)
            Dim ba As BawithSoc = GetNewBaWithbuffer(GetReceiveBufflen(), soc)
            If asc Is Nothing Then
                asc = AddressOf ReadCallback
            End If
            With ba

                Try
                    .Soc.BeginReceive(.Buff, 0, .Length, SocketFlags.None, asc, ba)
                    ' Set only once the receive has been posted.
                    .Result = ResultType.OK
                Catch ex As Exception
                    Logex("StartReceive", ex, ba)
                End Try
            End With

        End Sub

        ''' <summary>
        ''' A blocking single receive, unlike the StartReceive loop. It waits on the wait handle
        ''' with no time limit, then hands the bytes to OnReceiveBytes and drops that method's
        ''' reply. It returns the buffer whether or not bytes arrived, and returns Nothing only if
        ''' an exception was thrown.
        ''' </summary>
        Public Overridable Function TryReceiveData(soc As Socket) As BawithSoc
            ' Built directly rather than through GetNewBaWithbuffer, so an overridden buffer
            ' factory does not apply here.
            Dim ba As New BawithSoc(GetReceiveBufflen())
            ba.Soc = soc
            With ba
                Try
                    Dim ar As IAsyncResult = .Soc.BeginReceive(.Buff, 0, .Length, SocketFlags.None, Nothing, Nothing)
                    If ar.AsyncWaitHandle.WaitOne() Then
                        ' A zero count from the buffer's EndReceive is handled as a failed read,
                        ' and OnReceiveBytes is not called.
                        If .EndReceive(ar) = 0 Then
                            Handlefail(ba, "TryReceiveData")
                        Else
                            If LogReadandWrite Then LogMe("received " & ba.GetMixedByteString())
                            OnReceiveBytes(ba)
                        End If
                    Else
                        .Result = ResultType.Timeout
                        Handlefail(ba, "TryReceiveData")
                    End If
                    Return ba

                Catch ex As Exception
                    Logex("TryReceiveData", ex, ba)
                End Try
            End With
            Return Nothing

        End Function

        ''' <summary>
        ''' Completion routine for StartReceive. While the object is marked connected, it ends the
        ''' receive and treats zero bytes as end of stream: Handlefail runs and no new receive is
        ''' posted, which ends the loop. Otherwise it passes the data to OnReceiveBytes, sends any
        ''' reply that is not Nothing, and posts the next receive if the object is still connected.
        ''' When not connected, nothing is read and no new receive is posted.
        ''' </summary>
        Protected Overridable Sub ReadCallback(ar As IAsyncResult)
            Dim ba As BawithSoc = Nothing

            Try
                ba = TryCast(ar.AsyncState, BawithSoc)
                With ba

                    If _ConState.Isconnected Then
                        Try
                            .EndReceive(ar)
                        Catch ex As Exception
                            Logex("ReadCallback", ex, ba)
                            ' An EndReceive failure, such as a reset connection, ends this
                            ' socket's loop because no new receive is posted.
                            Return
                        End Try
                        If .ReadWritelen = 0 Then
                            Handlefail(ba, "ReadCallback")
                        Else
                            If LogReadandWrite Then LogMe("received " & ba.GetMixedByteString())
                            'While still connected, retrigger the readcallback
                            Dim reply As BawithSoc = OnReceiveBytes(ba)
                            If reply IsNot Nothing Then
                                ' The reply goes out synchronously on this callback thread,
                                ' bounded by TimeoutMS, before the next receive is posted, so
                                ' reading on this socket pauses while it is sent.
                                SendBuff(reply)
                            End If
                            ' Checked again because Close may have cleared the flag on another
                            ' thread while the data was handled or the reply was sent.
                            If _ConState.Isconnected Then
                                StartReceive(ba.Soc)
                            End If
                        End If
                    End If
                End With
            Catch ex As Exception
                Logex("ReadCallback", ex, ba)

            End Try
        End Sub

#End Region

#Region "Communications with conssole"
        ''' <summary>
        ''' Get the server address from the settings. Override if more useful.
        ''' </summary>
        ''' <param name="ipv"></param>
        ''' <returns></returns>
        Protected Overridable Function Getipaddress(ipv As IPVersion) As IPAddress
            ' Resolves the configured address text through FetchServerIP; BindMe binds to whatever
            ' address this returns.
            Return IPFunctions.FetchServerIP(_settings.IPAddress)
        End Function

        ''' <summary>
        ''' Get the local address with the specified index
        ''' </summary>
        ''' <param name="index"></param>
        ''' <param name="ipv"></param>
        ''' <returns></returns>
        ''' <remarks>Always use IPv4 for the loclalhost</remarks>
        Protected Function GetIpaddressfromlocalhost(Optional index As Integer = 0,
                                   Optional ipv As IPVersion = IPVersion.Version4
                                        ) As IPAddress


            ' i counts only IPv4 addresses and starts at 0. For local addresses listed as an IPv6
            ' address, IPv4 b, then IPv4 c, index 1 returns c. Any ipv other than Version4 matches
            ' nothing and returns Nothing, as does an index past the last IPv4 address.
            Dim i As Integer
            Dim ipad As Net.IPAddress
            For Each ipad In IPFunctions.GetHostdata.aryLocalAddr
                If ipv = IPVersion.Version4 Then
                    If ipad.AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
                        If i = index Then
                            Return ipad
                        Else
                            i += 1
                        End If
                    End If
                End If
            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' Bind to a socket and return the socket
        ''' </summary>
        ''' <param name="port"></param>
        ''' <returns></returns>
        Public Function BindMe(port As Integer,
                                   Optional ipv As IPVersion = IPVersion.Version4
                                ) As Socket

            ' Binds to the settings address from Getipaddress, not to a chosen local interface,
            ' and listens with a backlog of 100. Any failure closes the partly made socket and
            ' returns Nothing, so callers test for Nothing, as ASocServer.Connect does.
            Dim soc As Socket = Nothing
            Try
                Dim ipaddress As IPAddress = Getipaddress(ipv)
                Dim addrfamily As AddressFamily = IPFunctions.GetaddressFamily(ipv)
                LogMe("Trying bind on " & ipaddress.ToString & " " &
                                   addrfamily.ToString & " port " & port.ToString)
                soc = New Socket(addrfamily, SocketType.Stream, ProtocolType.Tcp)
                Dim endPoint1 As New IPEndPoint(ipaddress, port)
                soc.Bind(endPoint1)
                soc.Listen(100)
                LogMe("Bind OK " & endPoint1.ToString)
                Return soc
            Catch ex As Exception
                ' ?. skips the close when the failure came before the socket was created.
                soc?.Close()
                Logex("BindMe", ex, Nothing)
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Bind to a socket and return the socket
        ''' </summary>
        ''' <param name="port"></param>
        ''' <returns></returns>
        Public Function GetHostandBindMe(port As Integer,
                                    Optional ipv As IPVersion = IPVersion.Version4
                                     ) As Socket

            ' Unlike BindMe, this picks the first local host address of the requested family, in
            ' the order GetHostdata lists them, and uses a backlog of 2. It returns Nothing when
            ' there are no host addresses, when none has that family, or on any exception.
            Dim soc As Socket = Nothing
            Try
                Dim Hst As IPFunctions.CurentHostData = IPFunctions.GetHostdata
                Dim addrfamily As AddressFamily = IPFunctions.GetaddressFamily(ipv)
                ' If aryLocalAddr is Nothing, ?.Count gives Nothing, so the comparison gives
                ' Nothing, which If treats as False, and the not-found branch runs.
                If Hst.aryLocalAddr?.Count > 0 Then
                    Dim ipaddress As IPAddress = Nothing
                    For Each ipadd As IPAddress In Hst.aryLocalAddr
                        If ipadd.AddressFamily = addrfamily Then
                            ipaddress = ipadd
                            Exit For
                        End If
                    Next

                    If ipaddress IsNot Nothing Then
                        LogMe("Trying bind on " & ipaddress.ToString & " " & addrfamily.ToString & " " & ipv.ToString)
                        soc = New Socket(addrfamily, SocketType.Stream, ProtocolType.Tcp)
                        Dim endPoint1 As New IPEndPoint(ipaddress, port)
                        soc.Bind(endPoint1)
                        'Set backlog, where backlog= 2 means 1 waiting and one conected
                        soc.Listen(2)
                        LogMe("Bind OK " & endPoint1.ToString)
                        Return soc
                    Else
                        LogMe("Cannot find address family " & addrfamily.ToString)
                    End If
                Else
                    LogMe("Local host not found")
                End If

            Catch ex As Exception
                soc?.Close()
                Logex("BindMe", ex, Nothing)
            End Try

            Return Nothing
        End Function

#End Region


    End Class

End Namespace
