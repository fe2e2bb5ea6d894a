' Client side of the socket layer: a settings base, a client that connects through a connect
' action and then reads and sends on that connection, and a subclass whose background thread
' reconnects. Connectandstart runs the connect synchronously within the settings timeout. The
' completed connect reaches AfterActionOK, which starts the first read, and then OnOpen runs. Each
' send takes the connected holder's socket and label before it goes out. The reconnecting worker
' sleeps in one-second steps and then calls AfterThirtySecondWait, which reconnects on schedule or
' when the link is down. CloseandStop raises a flag that ends the worker and waits for it before
' closing.
Imports System.Net.Sockets
Imports TordeLix.Common



Namespace Sock.Client
Public MustInherit Class ClientSettingsBase
    Inherits SockSettingstBase
    Implements TordeLix.Sock.IClientSettings
    Public MustOverride Property RemotePort As Integer Implements TordeLix.Sock.IClientSettings.RemotePort


    Public Property LocalPort As Integer = 0 Implements TordeLix.Sock.IClientSettings.LocalPort


    ''' <summary>
    ''' The reconnect worker sleeps this many one-second steps per cycle; zero or less gives no
    ''' wait, so cycles run back to back.
    ''' </summary>
    Public Property RetryConnectwaitSecs As Integer = 30 Implements TordeLix.Sock.IClientSettings.RetryConnectwaitSecs

End Class

Public Class ComSockClient
    Inherits ComSocketBase
    ''' <summary>
    ''' Binds the new send holder to the current connection's socket. Send copies the socket and the
    ''' label again before sending.
    ''' </summary>
    Function GetNewSendinfo(ba As CR.Bytes.ByteAppender) As SendInfo
        Return New SendInfo(ba) With {
                    .soc = _connecting.bs.soc
                }

    End Function

    Public Enum ReconnectingType
        OnlyOnFail
        RegularInternal
        RegularExternal
    End Enum

    ''' <summary>
    ''' Set by CloseandStop and cleared by Connectandstart. The reconnect worker checks it after
    ''' every second and after every wait, and leaves its loop when it is set.
    ''' </summary>
    Protected _ExternalDisconnect As Boolean = False

    ''' <summary>
    ''' One connect action for the client's lifetime. Its bs holder is the connection holder used
    ''' for reads, sends, IsConnected and log labels.
    ''' </summary>
    Private _connecting As ConnectingAction
    Public Sub New(settings As TordeLix.Sock.IClientSettings)
        MyBase.New(settings)

        _connecting = GetConnectAction()

    End Sub

    ''' <summary>
    ''' Called from the constructor, so an override runs before the derived class's field
    ''' initializers and constructor body.
    ''' </summary>
    Protected Overridable Function GetConnectAction() As ConnectingAction
        Return New ConnectingAction(Me)
    End Function


    Protected Overridable Sub OnConnectOK()
    End Sub

    ''' <summary>
    ''' On Connect, runs the hook and, when ReadOnconnect is True, starts the self-repeating read
    ''' chain on the connection holder. It returns Nothing, so ConnectInternal receives no holder.
    ''' Other actions use the base handling.
    ''' </summary>
    Friend Overrides Function AfterActionOK(action As SocketAction, bufinfo As BaseInfoSoc) As BaseInfoSoc
        If action = SocketAction.Connect Then
            OnConnectOK()

            If ReadOnconnect Then
                BeginRead(_connecting.bs)
            End If
        Else

            Return MyBase.AfterActionOK(action, bufinfo)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' The flag is set first, so the worker stops looping before the close. With basnyc True the
    ''' stop runs on a new task and the caller does not wait, which matters for the reconnecting
    ''' client because its stop can block for up to five seconds.
    ''' </summary>
    Public Overrides Sub CloseandStop(Optional basnyc As Boolean = False)
        _ExternalDisconnect = True
        If basnyc Then

            Dim t As New Task(Sub()
                                  StoppingSub()
                              End Sub)

            t.Start()
        Else
            StoppingSub()
        End If

    End Sub

    Protected Overridable Sub StoppingSub()
        CloseInternal()
    End Sub

    ''' <summary>
    ''' Does nothing, the log line included, when the socket does not report connected.
    ''' </summary>
    Protected Sub CloseInternal()
        If IsConnected Then
            _connecting.Close()
            LogInDebug(Settings.Name + " Closed")
        End If
    End Sub

    ''' <summary>
    ''' A failed action that UpdateStatus reports closes the connection holder. After that
    ''' RequiresReconnection is True, and the reconnecting client can reconnect on a later cycle.
    ''' </summary>
    Public Overrides Sub Connectionfail(info As ErrInfo, otherdata As BaseInfoSoc)
        _connecting.Close()

    End Sub

    ''' <summary>
    ''' Passing Nothing makes GetBinfosock create a new holder without a buffer, so RunAsyncAction
    ''' goes straight to RunAsy and waits up to the timeout. Success is read back from the holder's
    ''' closed flag, which performEndAction clears on Connect.
    ''' </summary>
    Protected Function ConnectInternal() As Boolean

        _connecting.RunAsyncAction(Nothing)

        Return _connecting.IsConnected

    End Function

    Protected Overridable Function OnOpen() As Boolean

        Return True
    End Function

    ''' <summary>
    ''' Clearing the flag before connecting lets a restarted worker keep looping. The result is the
    ''' connect outcome; OnOpen's return value is ignored.
    ''' </summary>
    Public Overrides Function Connectandstart() As Boolean
        _ExternalDisconnect = False

        Dim result As Boolean = ConnectInternal()
        If result Then
            OnOpen()
        End If

        Return result

    End Function


    Public ReadOnly Property Settings As TordeLix.Sock.IClientSettings
        Get
            Return CType(_settings, TordeLix.Sock.IClientSettings)
        End Get
    End Property

    ''' <summary>
    ''' Reads Socket.Connected, unlike ConnectingAction.IsConnected, which reads the holder's closed
    ''' flag.
    ''' </summary>
    Public Overrides ReadOnly Property IsConnected As Boolean
        Get
            Dim s As Socket = _connecting.bs.soc
            If s IsNot Nothing Then
                Return s.Connected
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Empty or missing data returns Nothing without touching the socket. Otherwise the SendInfo
    ''' takes the connection's socket and label, and the send runs synchronously. A reply holder
    ''' comes back only when ReadOnconnect is False and a reply is read.
    ''' </summary>
    Public Function Send(si As SendInfo) As BaseInfoSoc
        If si.ba Is Nothing Then
            Return Nothing
        ElseIf si.ba.Length = 0 Then
            Return Nothing
        Else
            si.CopySocandDebugToMe(_connecting.bs)
            Return _sendData.RunAsyncAction(si)
        End If
    End Function

    ''' <summary>
    ''' Every log line uses the connection holder's label instead of the passed holder's.
    ''' </summary>
    Protected Overrides Function GetDebugString(otherdata As BaseInfoSoc) As String
        Return _connecting.bs.DebugStr
    End Function

    Protected Overridable ReadOnly Property RequiresReconnection As Boolean
        Get
            Return Not IsConnected
        End Get
    End Property

    ''' <summary>
    ''' Scheduled path: closes and reconnects even while the connection is up.
    ''' </summary>
    Protected Overridable Sub ReconnectOrHeartBeatAfterRegularWait()
        CloseInternal()
        ConnectInternal()
    End Sub

    ''' <summary>
    ''' Failure path, called when RequiresReconnection is True.
    ''' </summary>
    Protected Overridable Sub Reconnect()
        CloseInternal()
        ConnectInternal()
    End Sub


    Protected Class ConnectingAction
        Inherits CommActionClass

        Sub New(parent As ComSockClient)
            MyBase.New(parent)

        End Sub

        Protected Overrides ReadOnly Property Action As SocketAction
            Get
                Return SocketAction.Connect
            End Get
        End Property


        Private ReadOnly Property Settings As TordeLix.Sock.IClientSettings
            Get
                Return CType(_parent.settings, TordeLix.Sock.IClientSettings)
            End Get
        End Property
        ''' <summary>
        ''' False, so a completed connect with a zero byte count is not reported as No_Data.
        ''' </summary>
        Protected Overrides ReadOnly Property RequiresBytes As Boolean
            Get
                Return False
            End Get
        End Property


        ''' <summary>
        ''' A new TcpClient per attempt. Its socket goes into the holder before BeginConnect, so
        ''' Close can still reach it after a failure or timeout. The holder becomes _BuffInfSoc at
        ''' once, so bs reflects the latest attempt. The label uses whichever endpoints are known
        ''' now; if none is, DoEndAction builds it after the connect completes.
        ''' </summary>
        Protected Overrides Function RunStartAction(bufinfo As BaseInfoSoc) As System.IAsyncResult
            Dim cl As New TcpClient()


            bufinfo.soc = cl.Client
            Dim r As IAsyncResult = cl.BeginConnect(Settings.IPAddress, Settings.RemotePort, Nothing, Nothing)
            bufinfo.SetDebugstr()
            _BuffInfSoc = bufinfo
            Return r
        End Function

        ''' <summary>
        ''' A holder whose connect never completed is still flagged closed, so its socket is closed
        ''' directly. An open holder goes through BaseInfoSoc.Close, which sets the flag and closes
        ''' the socket.
        ''' </summary>
        Public Sub Close()
            If _BuffInfSoc.isClosed AndAlso _BuffInfSoc.soc IsNot Nothing Then
                _BuffInfSoc.soc.Close()
            End If
            _BuffInfSoc.Close()
        End Sub


        ''' <summary>
        ''' Reuses a passed holder or creates an empty one. ConnectInternal passes Nothing, so each
        ''' attempt gets a new holder without a buffer.
        ''' </summary>
        Public Overrides Function GetBinfosock(bi As BaseInfoSoc) As BaseInfoSoc

            Dim bs As BaseInfoSoc

            If bi Is Nothing Then
                bs = New BaseInfoSoc()
            Else
                bs = bi
            End If

            Return bs
        End Function

        Friend ReadOnly Property IsConnected As Boolean
            Get
                If _BuffInfSoc Is Nothing Then
                    Return False
                End If

                Return Not _BuffInfSoc.isClosed
            End Get
        End Property
    End Class

    Private Class ConnectingActionOrdinary
        Inherits ConnectingAction

        Sub New(parent As ComSockClient)
            MyBase.New(parent)
        End Sub

        Private ReadOnly Property Settings As TordeLix.Sock.IClientSettings
            Get
                Return CType(_parent.settings, TordeLix.Sock.IClientSettings)
            End Get
        End Property

        ''' <summary>
        ''' Settings.IPAddress must parse as a literal address. A parse failure is thrown inside
        ''' RunAsy's Try and reported through UpdateStatus. The socket's address family follows the
        ''' parsed address.
        ''' </summary>
        Protected Overrides Function RunStartAction(bufinfo As BaseInfoSoc) As IAsyncResult
            Dim IPAdderess As System.Net.IPAddress = System.Net.IPAddress.Parse(Settings.IPAddress)

            bufinfo.soc = New Socket(IPAdderess.AddressFamily, SocketType.Stream, ProtocolType.Tcp)

            Dim r As IAsyncResult = bufinfo.soc.BeginConnect(New System.Net.IPEndPoint(IPAdderess, Settings.RemotePort), Nothing, Nothing)
            bufinfo.SetDebugstr()
            _BuffInfSoc = bufinfo
            Return r
        End Function


    End Class
End Class


Public Class ComSockReconClient

    Inherits ComSockClient


    ''' <summary>
    ''' When False and secondcount reaches RegularConnectSeconds, neither branch of
    ''' AfterThirtySecondWait runs and the count is not reset, so failure-driven reconnects stop as
    ''' well.
    ''' </summary>
    Public Property StartRegularConnect As Boolean = True

    Public Sub New(settings As TordeLix.Sock.IClientRegularConnectSettings)
        MyBase.New(settings)
        _InternalAutoReconnecter = GetNewAutoreconnector()

    End Sub

    Protected _InternalAutoReconnecter As InternalAutoReconnecter

    ''' <summary>
    ''' CloseandStop has already set the flag, so the worker usually leaves its wait within about a
    ''' second. A reconnect in progress can hold it longer.
    ''' </summary>
    Protected Overrides Sub StoppingSub()

        _InternalAutoReconnecter.WaitformeToStop()
        MyBase.StoppingSub()
    End Sub

    ''' <summary>
    ''' Connects without starting the reconnect worker.
    ''' </summary>
    Public Function BaseconnectandStart() As Boolean
        Return MyBase.Connectandstart()
    End Function

    Public Overrides Function Connectandstart() As Boolean

        Dim result As Boolean = MyBase.Connectandstart()

        ' The worker starts only when none is alive, so later calls while it runs do not start
        ' another one.
        If Not _InternalAutoReconnecter.IsRunning Then
            _InternalAutoReconnecter.Start()
        End If

        Return result

    End Function

    Public ReadOnly Property Settings As TordeLix.Sock.IClientRegularConnectSettings
        Get
            Return CType(_settings, TordeLix.Sock.IClientRegularConnectSettings)
        End Get
    End Property

    Public Overridable ReadOnly Property IsRunning As Boolean
        Get
            Return _InternalAutoReconnecter.IsRunning
        End Get
    End Property



    Public Class InternalAutoReconnecter
        Private _parent As ComSockReconClient


        Private _th As Threading.Thread
        Private _re As Threading.ManualResetEvent

        Sub New(parent As ComSockClient)
            _parent = CType(parent, ComSockReconClient)
        End Sub

        ''' <summary>
        ''' Each call starts a new thread; Connectandstart starts one only when none is alive.
        ''' </summary>
        Public Sub Start()
            _th = New Threading.Thread(AddressOf workerThread)
            _th.Start()
        End Sub


        ''' <summary>
        ''' Sleeps up to RetryConnectwaitSecs steps of one second and adds one to secondCount per
        ''' step. secondCount carries over between cycles, so with 30 here and RegularConnectSeconds
        ''' of 300 the scheduled branch fires on the tenth cycle.
        ''' </summary>
        Private Sub waitthirtysecs(ByRef secondCount As Integer)

            For i As Integer = 0 To _parent.Settings.RetryConnectwaitSecs - 1
                Threading.Thread.Sleep(1000)
                secondCount += 1
                If _parent._ExternalDisconnect Then
                    Exit For
                End If
            Next

        End Sub

        Public ReadOnly Property IsRunning As Boolean
            Get

                Return _th IsNot Nothing AndAlso _th.IsAlive
            End Get
        End Property

        ''' <summary>
        ''' A new event is created each time the worker runs, so WaitformeToStop returns at once if
        ''' no worker has started. secondcount starts at zero and is reset only by the scheduled
        ''' reconnect.
        ''' </summary>
        Protected Overridable Sub workerThread()
            _re = New Threading.ManualResetEvent(False)
            Dim secondcount As Integer
            Try
                While True
                    waitthirtysecs(secondcount)
                    If _parent._ExternalDisconnect Then
                        Exit While
                    End If

                    _parent.AfterThirtySecondWait(secondcount)
                End While

            Catch e As Threading.ThreadAbortException
                _parent.LogException("InternalAutoReconnecter", e)
            End Try

            _re.Set()
        End Sub

        ''' <summary>
        ''' Returns when the worker signals within five seconds. Otherwise it aborts a live thread
        ''' and clears the reference, so IsRunning reports False and a later Connectandstart starts
        ''' a new worker.
        ''' </summary>
        Friend Sub WaitformeToStop()
            If _re Is Nothing Then
                Exit Sub
            End If

            If _re.WaitOne(5000) Then
                Exit Sub
            End If

            If _th IsNot Nothing Then
                If _th.IsAlive Then
                    _th.Abort()
                End If

                _th = Nothing
            End If
        End Sub
    End Class


    ''' <summary>
    ''' Below RegularConnectSeconds, reconnects only when the connection is down. At or above it,
    ''' resets the count and reconnects whether or not the link is up. Example: a 60-second schedule
    ''' and a 30-second wait check the link at 30 and reconnect at 60, and counting restarts from
    ''' zero.
    ''' </summary>
    Protected Overridable Sub AfterThirtySecondWait(ByRef secondcount As Integer)
        If secondcount >= Settings.RegularConnectSeconds Then
            If StartRegularConnect Then
                secondcount = 0
                ReconnectOrHeartBeatAfterRegularWait()
            End If
        Else
            If RequiresReconnection Then
                Reconnect()
            End If
        End If
    End Sub

    Protected Overridable Function GetNewAutoreconnector() As InternalAutoReconnecter
        Return New InternalAutoReconnecter(Me)
    End Function

End Class


End Namespace
