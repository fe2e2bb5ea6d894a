Imports System.Net.Sockets
Imports TComm.Sock
Imports TordeLix.Sock

Namespace AGarlaNo.Client
    ''' <summary>
    ''' Client end of the AGarlaNo family. Connect opens IPAddress:RemotePort and starts a worker that
    ''' checks the connection every RetryConnectwaitSecs: it reconnects when the connection is down,
    ''' and also once RegularConnectSeconds have passed since the last regular reconnect.
    ''' </summary>
    Public MustInherit Class SocClentWithReConnect
        Inherits ASocBase

        Private _soc As Socket
        Private _th As Threading.Thread
        Private _stop As Boolean

        Public Sub New(settings As IClientRegularConnectSettings)
            MyBase.New(settings)
        End Sub

        Private ReadOnly Property ClientSettings As IClientRegularConnectSettings
            Get
                Return CType(_settings, IClientRegularConnectSettings)
            End Get
        End Property

        Public Overrides ReadOnly Property IsConnectedandRunning As Boolean
            Get
                Return _ConState.Isconnected AndAlso _soc IsNot Nothing AndAlso _soc.Connected
            End Get
        End Property

        ''' <summary>
        ''' Connects once and starts the reconnect worker, which runs until Close. Returns whether this
        ''' first connect succeeded.
        ''' </summary>
        Public Overrides Function Connect() As Boolean
            _stop = False
            Dim ok As Boolean = ConnectOnce()
            If _th Is Nothing Then
                _th = New Threading.Thread(AddressOf Reconnecter) With {.IsBackground = True}
                _th.Start()
            End If
            Return ok
        End Function

        Private Function ConnectOnce() As Boolean
            _ConState.SetAttemptingConnect()
            Dim soc As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            Try
                Dim ar As IAsyncResult = soc.BeginConnect(ClientSettings.IPAddress, ClientSettings.RemotePort, Nothing, Nothing)
                If ar.AsyncWaitHandle.WaitOne(_settings.TimeoutMS, False) Then
                    soc.EndConnect(ar)
                    _soc = soc
                    _ConState.SetConnected()
                    LogMe("connected " & IPFunctions.GetRemoteandLocalEndpointString(soc))
                    If CommenceReadOnStartup Then StartReceive(soc)
                    Return True
                End If
                LogMe("connect timeout " & ClientSettings.IPAddress & " port " & ClientSettings.RemotePort)
            Catch ex As Exception
                ' A refused connect is expected while the server is down; the worker retries.
                LogMe("connect failed " & ex.Message)
            End Try
            soc.Close()
            Return False
        End Function

        Private Sub CloseSocket()
            _ConState.SetDisconnectingNotConnected()
            Dim soc As Socket = _soc
            _soc = Nothing
            If soc IsNot Nothing Then
                Try
                    If soc.Connected Then soc.Shutdown(SocketShutdown.Both)
                Catch ex As Exception
                End Try
                soc.Close()
            End If
        End Sub

        Private Sub Reconnecter()
            Dim secondcount As Integer
            While Not _stop
                For i As Integer = 1 To Math.Max(ClientSettings.RetryConnectwaitSecs, 1)
                    Threading.Thread.Sleep(1000)
                    secondcount += 1
                    If _stop Then Exit Sub
                Next
                If secondcount >= ClientSettings.RegularConnectSeconds Then
                    secondcount = 0
                    CloseSocket()
                    ConnectOnce()
                ElseIf Not IsConnectedandRunning Then
                    CloseSocket()
                    ConnectOnce()
                End If
            End While
        End Sub

        ''' <summary>
        ''' Stops the reconnect worker (it leaves within a second) and closes the connection.
        ''' </summary>
        Public Overrides Sub Close()
            _stop = True
            If _th IsNot Nothing Then
                _th.Join(2000)
                _th = Nothing
            End If
            CloseSocket()
        End Sub

        ''' <summary>
        ''' A zero-byte read or write on the current connection means the peer has gone, so the worker
        ''' reconnects on its next check.
        ''' </summary>
        Protected Overrides Sub Handlefail(ba As BawithSoc, msg As String)
            If ba IsNot Nothing AndAlso ba.Result = ResultType.ZeroReadWrite AndAlso ba.Soc Is _soc Then
                _ConState.SetDisconnectingNotConnected()
            End If
            MyBase.Handlefail(ba, msg)
        End Sub

        ''' <summary>
        ''' Sends on the current connection, whatever socket ba held before.
        ''' </summary>
        Public Overrides Function SendBuff(ba As BawithSoc) As BawithSoc
            ba.Soc = _soc
            Return MyBase.SendBuff(ba)
        End Function

    End Class
End Namespace
