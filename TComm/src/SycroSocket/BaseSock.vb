' Shared core of the synchronous TCP client and server: it resolves the configured address into an
' endpoint, creates a fresh TCP socket wrapped in a SockBuff for each Connect or bind, and runs
' the receive-then-reply loop. Init must be called first, since endpoint creation and every
' logging override read _settings. Subclasses shape behaviour through GetNewSocket (which SockBuff
' type wraps sockets), GetIPVersion, HandleReceive (the reply to each chunk received) and
' OnConnectfail. _lastSend is written by SockBuff on every send and logged when a receive times
' out.
Imports System.Net
Imports System.Net.Sockets
Imports CR.Bytes
Imports CR.Logging
Imports TordeLix.SycroSocket

Namespace SycroSocket
  Public Class BaseSock
    Inherits CR.Logging.LoggingClass
    Protected _settings As TordeLix.SycroSocket.ISettings
    Private _sb As SockBuff
    Private _AsyncReceive As Boolean
    Private _AlwaysLogRead As Boolean
    Private _AlwaysLogsend As Boolean
    Public _lastSend As CR.Bytes.ByteAppender

    Public Property AsyncReceive() As Boolean
      Get
        Return _AsyncReceive
      End Get
      Set(ByVal value As Boolean)
        _AsyncReceive = value
      End Set
    End Property

    Public Sub New()
      ' Receives default to the 10 second timed ReceiveAsync rather than a blocking Receive.
      AsyncReceive = True
      AlwaysLogRead = False
      AlwaysLogsend = False
    End Sub

    Public Sub Listen(backlog As Integer)
      ' Does nothing until Connect or BindMe has created a SockBuff.
      _sb?.Listen(backlog)
    End Sub

    Public Overridable ReadOnly Property IsConnected() As Boolean
      Get
        Return If(_sb?.IsConnected, False)
      End Get
    End Property


    Public Function Connect() As Boolean
      ' Each call builds a new Socket; a failed endpoint lookup returns False with no
      ' OnConnectfail call.
      Dim sep = socendpoit.GetNewSocEP(Me)
      If sep Is Nothing Then
        Return False
      End If
      Dim soc = sep.Soc
      ' _sb is replaced before connecting, so OnConnectfail and later Send or Close calls see this
      ' socket even when connect throws.
      _sb = GetNewSetSocket(soc)
      Try
        LogInDebug("Try to connect " + sep.EndPoint.ToString())
        soc.Connect(sep.EndPoint)
        LogInDebug("Socket connected to " + soc.RemoteEndPoint.ToString())
        Return True
      Catch ex As ArgumentNullException
        LogInDebug("ArgumentNullException : " + ex.ToString())
        OnConnectfail(ex, _sb)
      Catch ex As SocketException
        LogException("connect", ex)
        OnConnectfail(ex, _sb)
      Catch ex As Exception
        LogException("Unexpected exception  connect", ex)
        OnConnectfail(ex, _sb)
      End Try
      Return False
    End Function

    Protected Function BindMe() As Boolean
      Try
        Dim sep = socendpoit.GetNewSocEP(Me)
        With sep
          LogInDebug("Trying bind on " + .ipadd.ToString() + " " + .AddressFamily.ToString())
          _sb = GetNewSetSocket(.Soc)
          .Soc.Bind(sep.EndPoint)
          LogInDebug("Bind  OK " + sep.ipadd.ToString() + " " + sep.AddressFamily.ToString())
        End With
        Return True
      Catch ex As Exception
        LogException("BindMe", ex)
      End Try
      Return False
    End Function

    Public Property AlwaysLogRead() As Boolean
      Get
        Return _AlwaysLogRead
      End Get
      Set(ByVal value As Boolean)
        _AlwaysLogRead = value
      End Set
    End Property

    Public Property AlwaysLogsend() As Boolean
      Get
        Return _AlwaysLogsend
      End Get
      Set(ByVal value As Boolean)
        _AlwaysLogsend = value
      End Set
    End Property

    Protected Overridable Sub OnConnectfail(ex As Exception, sb As SockBuff)
    End Sub

    Public Function Accept() As SockBuff
      Return _sb.Accept(Me)
    End Function

    ''' <summary>
    ''' Factory used by Connect, BindMe and Accept; override to have every socket wrapped in a
    ''' SockBuff subclass.
    ''' </summary>
    Public Overridable Function GetNewSocket() As SockBuff
      Return New SockBuff(Me)
    End Function

    Protected Function GetNewSetSocket(soc As System.Net.Sockets.Socket) As SockBuff
      Dim newsocket = GetNewSocket()
      newsocket.SetSock(soc)
      Return newsocket
    End Function

    Protected Function GetSoc() As SockBuff
      Return _sb
    End Function

    ''' <summary>
    ''' The new SockBuff shares sb's Socket object, so closing either closes the connection for
    ''' both.
    ''' </summary>
    Protected Function GetNewSetSocket(sb As SockBuff) As SockBuff
      Dim newsocket = GetNewSocket()
      newsocket.SetSock(sb)
      Return newsocket
    End Function

    Private Class socendpoit
      Public Soc As Socket
      Public EndPoint As EndPoint
      Public ipadd As IPAddress
      Public AddressFamily As AddressFamily

      Friend Shared Function GetNewSocEP(parent As BaseSock) As socendpoit
        Try
          Dim ReturnValue As New socendpoit()
          With ReturnValue
            ' FetchServerIP turns the configured address into an IPAddress; the address family
            ' comes separately from GetIPVersion, not from the resolved address.
            Dim ipad = TComm.Sock.IPFunctions.FetchServerIP(parent._settings.IPAddress)
            .ipadd = ipad
            .AddressFamily = TComm.Sock.IPFunctions.GetaddressFamily(parent.GetIPVersion)
            .EndPoint = New IPEndPoint(ipad, parent._settings.Port)
            .Soc = New System.Net.Sockets.Socket(.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
          End With
          Return ReturnValue
        Catch ex As Exception
          ' Any failure is logged and turned into Nothing for the caller to check.
          If parent IsNot Nothing Then parent.LogException("GetNewSocEP", ex)
        End Try
        Return Nothing
      End Function
    End Class

    Public Overridable Sub Init(settings As ISettings, logger As CR.Logging.ALogBase)
      _logger = logger
      _settings = settings
    End Sub

    Protected Overridable ReadOnly Property GetIPVersion() As TComm.Sock.IPVersion
      Get
        Return Sock.IPVersion.Version4
      End Get
    End Property

    ''' <summary>
    ''' The base returns Nothing, so the loop sends no reply; an override returns the bytes to send
    ''' back and can clear sb.TryReceive to end the conversation.
    ''' </summary>
    Public Overridable Function HandleReceive(sb As SockBuff) As ByteAppender

    End Function

    Public Overrides Sub LogData(msg As String, bonlyinDebug As Boolean)
      MyBase.LogData(_settings.Name + " " + msg, bonlyinDebug)
    End Sub

    Public Overrides Sub LogAlways(msg As String)
      MyBase.LogAlways(_settings.Name + " " + msg)
    End Sub

    Public Overrides Sub LogInDebug(msg As String)
      MyBase.LogInDebug(_settings.Name + " " + msg)
    End Sub

    Public Overrides Sub LogException(preamble As String, ex As Exception)
      MyBase.LogException(_settings.Name + preamble, ex)
    End Sub

    Private Function GrtMeifreceiveLog() As Object

    End Function

    Friend Sub LoglastSend()
      If _lastSend IsNot Nothing Then
        Me.LogAlways("last send was" + _lastSend.GetCPlusPlusString(False))
      Else
        LogAlways("last send was nothing")
      End If
    End Sub


    ''' <summary>
    ''' Runs until something clears sb.TryReceive: a HandleReceive override, the peer closing (a
    ''' zero-byte read), or an exception such as a 10 second ReceiveAsync timeout. Each pass receives into a new buffer of Receivbuffen
    ''' bytes, and -1 means the Receivebuflen setting.
    ''' </summary>
    Protected Overridable Sub TryReceiveSendLoop(Of t As {New, CR.Bytes.ByteAppender})(sb As SockBuff, Optional Receivbuffen As Integer = -1)
      sb.TryReceive = True
      _loopcount = 0
      While sb.TryReceive
        ' Only the first pass sees -1; after that the resolved length is reused.
        If Receivbuffen = -1 Then Receivbuffen = _settings.Receivebuflen
        If AsyncReceive Then
          sb.ReceiveAsync(Of t)(Receivbuffen)
        Else
          sb.Receive(Of t)(Receivbuffen)
        End If
        ' Reads the count stored on sb rather than a return value, so both receive paths share
        ' this exit.
        If sb.BytesReadorwritten = 0 Then Exit While
        Dim ret = HandleReceive(sb)
        If ret IsNot Nothing Then
          ' The received buffer is dropped before the reply goes out, so HandleReceive must take
          ' what it needs from sb before returning.
          sb.ClearBuff()
          _lastSend = ret
          sb.Send(ret)
        End If
      End While

    End Sub

    Private _loopcount As Integer

    Public Overridable Sub CloseandShutdown()
      If _sb IsNot Nothing Then
        ' Shutdown before Close lets both directions end; SockBuff.Shutdown swallows errors, so an
        ' unconnected socket still gets closed.
        _sb.Shutdown(SocketShutdown.Both)
        _sb.Close()
      End If
    End Sub
  End Class

End Namespace
