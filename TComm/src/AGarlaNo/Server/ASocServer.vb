Imports System.Net.Sockets
Imports TordeLix.Sock

Namespace AGarlaNo.Server
    ''' <summary>
    ''' Listening end of the AGarlaNo family. Connect binds on ListeningPort and posts the first
    ''' accept; the derived class handles each accept in OnConnectRequest and posts the next.
    ''' </summary>
    Public MustInherit Class ASocServer
        Inherits ASocBase

        ''' <summary>
        ''' The listening socket. It travels as the state of each BeginAccept.
        ''' </summary>
        Protected _listener As Socket

        Protected Sub New(settings As IServerSettings)
            MyBase.New(settings)
        End Sub

        Public Overrides ReadOnly Property IsConnectedandRunning As Boolean
            Get
                Return _ConState.Isconnected
            End Get
        End Property

        ''' <summary>
        ''' Marks the server connected, so ReadCallback handles client data, before the first accept.
        ''' </summary>
        Public Overrides Function Connect() As Boolean
            _ConState.SetAttemptingConnect()
            _listener = BindMe(CType(_settings, IServerSettings).ListeningPort)
            If _listener Is Nothing Then Return False
            _ConState.SetConnected()
            _listener.BeginAccept(AddressOf OnConnectRequest, _listener)
            Return True
        End Function

        Public MustOverride Sub OnConnectRequest(ar As IAsyncResult)

        Public Overrides Sub Close()
            _ConState.SetDisconnectingNotConnected()
            If _listener IsNot Nothing Then
                _listener.Close()
                LogMe("listener closed")
            End If
        End Sub

    End Class
End Namespace
