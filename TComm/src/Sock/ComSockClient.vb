' Core of the socket layer: an action class that starts one asynchronous operation and waits for
' it within the settings timeout, and a connection base class that finishes operations, reports
' status and chains follow-up work. RunAsyncAction picks a holder through GetBinfosock. RunAsy
' calls BeforeAction and the Begin call, then waits. DoEndAction runs the End call, reports
' through UpdateStatus and hands off to AfterActionOK, which can turn a send into a reply receive
' or a read into a reply send. Continuous reads go through BeginRead and the ReadResult callback,
' which starts the next read after each successful one.
Imports System.Net.Sockets

Namespace Sock
Public MustInherit Class CommActionClass
    Protected _parent As ComSocketBase
    ''' <summary>
    ''' Replaced on every RunAsyncAction, so bs refers to the holder of the most recent operation.
    ''' </summary>
    Protected _BuffInfSoc As New BaseInfoSoc

    Protected MustOverride ReadOnly Property Action As SocketAction

    Protected MustOverride Function RunStartAction(BaseInfo As BaseInfoSoc) As IAsyncResult

    Public MustOverride Function GetBinfosock(BaseInfo As BaseInfoSoc) As BaseInfoSoc

    Sub New(parent As ComSocketBase)
        _parent = parent
    End Sub


    ''' <summary>
    ''' Tells DoEndAction whether a zero byte count means No_Data: True for sends and receives,
    ''' False for connect, accept and any other action.
    ''' </summary>
    Protected Overridable ReadOnly Property RequiresBytes As Boolean
        Get
            If Action = SocketAction.Connect Or Action = SocketAction.EndAccept Then
                Return False
            ElseIf Action = SocketAction.TryReceiveAfterSend Then
                Return True
            ElseIf Action = SocketAction.Write Then
                Return True
            ElseIf Action = SocketAction.Read Then
                Return True
            Else
                Return False
            End If
    

        End Get
    End Property
    ''' <summary>
    ''' Waits on an asynchronous call. A Nothing IAsyncResult means a callback handles completion,
    ''' so nothing is waited for. On timeout, Time_Out is reported through UpdateStatus and the
    ''' pending operation is not ended here. Exceptions from BeforeAction or the Begin call are
    ''' stored on ei and reported.
    ''' </summary>
    Protected Overridable Function RunAsy(bufinfo As BaseInfoSoc, ei As ErrInfo) As BaseInfoSoc
        Try
            
            _parent.BeforeAction(ei.Action, bufinfo)
            Dim r As IAsyncResult = RunStartAction(bufinfo)
            If r Is Nothing Then
                Return Nothing
            End If

            If r.AsyncWaitHandle.WaitOne(_parent.settings.TimeoutMS, False) Then

                Return _parent.DoEndAction(bufinfo, ei, RequiresBytes, r)
            Else
                ei.Result = TComm.Common.ActionResult.Time_Out
                _parent.UpdateStatus(ei, bufinfo)
            End If
            
        Catch e As Exception
            ei.ex = e
            _parent.UpdateStatus(ei, bufinfo)
        End Try

        Return Nothing
    End Function


    ''' <summary>
    ''' A holder with a buffer goes to RunAsy only when its socket is connected; otherwise the
    ''' attempt is just logged. A holder without a buffer, such as a new connect holder, goes
    ''' straight to RunAsy. ei carries this class's Action, which picks the End call.
    ''' </summary>
    Public Overridable Function RunAsyncAction(BaseInfo As BaseInfoSoc) As BaseInfoSoc

        _BuffInfSoc = GetBinfosock(BaseInfo)

        Dim ei As New ErrInfo
        ei.Action = Action

        If _BuffInfSoc.ba IsNot Nothing Then

            If _BuffInfSoc.soc.Connected Then

                Return RunAsy(_BuffInfSoc, ei)
            Else
                _parent.LogAlways(" trying to " + Action.ToString() + " when not connected")

            End If

        Else


            Return RunAsy(_BuffInfSoc, ei)
        End If

        Return Nothing
    End Function

    Public ReadOnly Property bs As BaseInfoSoc
        Get
            Return _BuffInfSoc

        End Get

    End Property

    Public Sub SetDebugInfo(debugstr As String)
        If _BuffInfSoc IsNot Nothing Then
            _BuffInfSoc.SetDebugstr(debugstr)
        End If


    End Sub

End Class

Public MustInherit Class ComSocketBase
    Inherits CR.Logging.LoggingClass


    Public MustOverride ReadOnly Property IsConnected As Boolean
    Public Sub New(settings As TordeLix.Sock.ISockSettings)
        _settings = settings
    End Sub


    Public MustOverride Sub CloseandStop(Optional basnyc As Boolean = False) 'used like closing user has initiated this
    Public MustOverride Function Connectandstart() As Boolean

    Public MustOverride Sub Connectionfail(info As ErrInfo, otherdata As BaseInfoSoc)


    Protected _settings As TordeLix.Sock.ISockSettings

    ''' <summary>
    ''' One send action is shared by every send, and its RunAsyncAction runs them one at a time
    ''' under SyncLock.
    ''' </summary>
    Protected _sendData As New SendActionClass(Me)
    Protected _TryRecAfterSend As New TryRecAfterSend(Me)
    ''' <summary>
    ''' Marks the holder of an in-progress second receive, so GetBinfosock keeps it and
    ''' AfterActionOK skips onReadOK for it.
    ''' </summary>
    Private _appendHolder As BaseInfoSoc
    Public Overridable Sub BeforeAction(action As SocketAction, bufinfo As BaseInfoSoc)
    End Sub

    ''' <summary>
    ''' True: reads run continuously from connect onward. False: a send that wants a reply does one
    ''' receive afterwards.
    ''' </summary>
    Protected Overridable ReadOnly Property ReadOnconnect As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overridable Function onReadOK(rinfio As BaseInfoSoc) As SendInfo
        Return Nothing
    End Function

    Public ReadOnly Property settings As TordeLix.Sock.ISockSettings
        Get
            Return _settings
        End Get

    End Property

    Public Overrides Sub LogAlways(msg As String)
        MyBase.LogAlways(_settings.Name + " " + msg)

    End Sub

    ''' <summary>
    ''' Any result other than OK is logged, with the exception when there is one, and passed to
    ''' Connectionfail. OK results are logged only for connect, bind, accept and close, so
    ''' successful sends and reads add no log line here.
    ''' </summary>
    Public Overridable Sub UpdateStatus(info As ErrInfo, otherdata As BaseInfoSoc)

        If info.Result <> TComm.Common.ActionResult.OK Then
            If info.ex IsNot Nothing Then
                LogException(info.ToString + " " + GetDebugString(otherdata), info.ex)

            Else
                LogAlways(info.ToString + " " + GetDebugString(otherdata))

            End If
            Connectionfail(info, otherdata)

        Else
            If info.Action = SocketAction.Connect Or info.Action = SocketAction.Bind Or info.Action = SocketAction.BeginAccept Or info.Action = SocketAction.EndAccept Or info.Action = SocketAction.Close Then

                LogAlways(info.ToString + " " + GetDebugString(otherdata))

            End If
        End If
    End Sub


    Protected Overridable Function GetDebugString(otherdata As BaseInfoSoc) As String

        Return otherdata.DebugStr


    End Function

    Public Overrides Sub LogData(msg As String, bonlyinDebug As Boolean)

        MyBase.LogData(_settings.Name + " " + msg, bonlyinDebug)

    End Sub

    Public Overrides Sub LogException(preamble As String, ex As Exception)

        MyBase.LogException(_settings.Name + " " + preamble, ex)

    End Sub

    Public Overrides Sub LogInDebug(msg As String)

        MyBase.LogInDebug(_settings.Name + " " + msg)

    End Sub


    ' Begin receive to end receive to required length.
    Public Function TryReceiveAgainAppendReply(LastReceive As BaseInfoSoc) As BaseInfoSoc


        ' LastReceive is returned whether or not the second receive got data. Anything it did
        ' receive is appended to LastReceive's buffer. A full buffer has nothing left to receive.
        Dim remaining = _settings.ReceiveBuffLen - LastReceive.ByteCount
        If remaining <= 0 Then Return LastReceive
        ' Example: with ReceiveBuffLen 1024 and 400 bytes already received, a 624-byte holder on
        ' the same socket does the second receive, and any bytes it gets are appended.
        Dim appendInfo As New BaseInfoSoc(LastReceive.soc, New CR.Bytes.ByteAppender(remaining))

        ' Set only around the call, so TryRecAfterSend receives into this holder unchanged and no
        ' reply send is triggered for it.
        _appendHolder = appendInfo
        Dim bs As BaseInfoSoc = _TryRecAfterSend.RunAsyncAction(appendInfo)
        _appendHolder = Nothing
        If bs IsNot Nothing Then
            LastReceive.ba.Append(bs.ba)
        End If
        Return LastReceive
    End Function

    Public Property LogRead As Boolean
        Property Logwrite As Boolean

    ''' <summary>
    ''' The holder returned here is what RunAsy gives back to the caller. With ReadOnconnect False,
    ''' a write is followed by one receive on the same socket when the sent holder is not a SendInfo
    ''' or asks for a reply.
    ''' </summary>
    Friend Overridable Function AfterActionOK(action As SocketAction, bufinfo As BaseInfoSoc) As BaseInfoSoc
        Select Case action

            Case SocketAction.Write

                If Logwrite Then
                    LogAlways("sent " + bufinfo.ReceiveString)

                End If
                If Not ReadOnconnect Then
                    Dim sentInfo As SendInfo = TryCast(bufinfo, SendInfo)
                    If sentInfo IsNot Nothing Then
                        If sentInfo.ReplyRequired Then
                            Return _TryRecAfterSend.RunAsyncAction(bufinfo)
                        End If
                    Else
                        Return _TryRecAfterSend.RunAsyncAction(bufinfo)
                    End If


                End If


            Case SocketAction.Read, SocketAction.TryReceiveAfterSend
                If LogRead Then
                    LogAlways("received " + bufinfo.ReceiveString)
                End If
                ' A SendInfo from onReadOK is sent at once. TryReceiveAfterSend returns the holder
                ' so the sender gets the reply; plain reads return Nothing because ReadResult
                ' drives them.
                Dim si As SendInfo = If(bufinfo Is _appendHolder, Nothing, onReadOK(bufinfo))

                If si IsNot Nothing Then

                    _sendData.RunAsyncAction(si)
                End If


                If action = SocketAction.TryReceiveAfterSend Then
                    Return bufinfo
                End If

        End Select

        Return Nothing
    End Function


    ''' <summary>
    ''' Uses the holder's own callback; when that is Nothing, BeginRead uses ReadResult.
    ''' </summary>
    Public Function AwaitReply(sb As BaseInfoSoc) As Boolean
        Return BeginRead(sb, sb.ac)
    End Function

    ''' <summary>
    ''' Creates a new buffer of ReceiveBuffLen each time and receives into all of it, with the
    ''' holder as the callback state. Returns at once. An error when starting the receive is
    ''' reported through UpdateStatus and gives False.
    ''' </summary>
    Protected Function BeginRead(sb As BaseInfoSoc, Optional ac As AsyncCallback = Nothing) As Boolean

        Dim ei As New ErrInfo(TComm.Common.ActionResult.Sock_connect)
        sb.Createbuffer(_settings.ReceiveBuffLen)
        Try
            If ac Is Nothing Then
                ac = AddressOf ReadResult
            End If
            sb.soc.BeginReceive(sb.Buffer, 0, _settings.ReceiveBuffLen, SocketFlags.None, ac, sb)
            sb.SetDebugstr()
            Return True
        Catch ex As Exception
            ei.ex = ex
            UpdateStatus(ei, sb)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Callback for the continuous read chain. When the client no longer reports connected, it
    ''' returns without ending the receive, so a closed socket stops the chain here. Otherwise
    ''' DoEndAction finishes the read and may send a reply. A zero-byte read sets No_Data, so no
    ''' further read is started.
    ''' </summary>
    Protected Overridable Function ReadResult(ar As IAsyncResult) As BaseInfoSoc
        Dim ei As New ErrInfo(TComm.Common.ActionResult.Sock_recv)

        Dim bufinfo As BaseInfoSoc = CType(ar.AsyncState, BaseInfoSoc)
        If Not Me.IsConnected Then

            Return Nothing
        End If

        BeforeAction(ei.Action, bufinfo)


        DoEndAction(bufinfo, ei, True, ar)


        If ei.ex Is Nothing AndAlso ei.Result = TComm.Common.ActionResult.OK Then
            If Not bufinfo.isClosed AndAlso bufinfo.soc.Connected AndAlso ReadOnconnect Then
                BeginRead(bufinfo)
            End If

        End If
        Return bufinfo

    End Function

    ''' <summary>
    ''' When bytes are required and none arrived, No_Data is reported and Nothing is returned
    ''' without AfterActionOK. Otherwise the label is filled in if it is still empty, the result is
    ''' reported and AfterActionOK's holder is returned. An exception from any step is stored on ei
    ''' and reported.
    ''' </summary>
    Friend Function DoEndAction(bufinfo As BaseInfoSoc, ei As ErrInfo, requiresBytes As Boolean, asr As IAsyncResult) As BaseInfoSoc
        Try
            bufinfo.performEndAction(ei.Action, asr)



            If requiresBytes Then
                If bufinfo.ByteCount = 0 Then
                    ei.Result = TComm.Common.ActionResult.No_Data
                    UpdateStatus(ei, bufinfo)

                End If
            End If


            If ei.Result <> TComm.Common.ActionResult.No_Data Then
                bufinfo.SetDebugstr()
                UpdateStatus(ei, bufinfo)
                Return AfterActionOK(ei.Action, bufinfo)
            End If

            Return Nothing
        Catch e As Exception
            ei.ex = e
            UpdateStatus(ei, bufinfo)
        End Try

        Return Nothing
    End Function

    Protected Class SendActionClass
        Inherits CommActionClass

        Sub New(parent As ComSocketBase)
            MyBase.New(parent)
        End Sub

        Protected Overrides ReadOnly Property Action As SocketAction
            Get
                Return SocketAction.Write
            End Get
        End Property
        Public Overrides Function GetBinfosock(BaseInfo As BaseInfoSoc) As BaseInfoSoc
            Return BaseInfo
        End Function

        ''' <summary>
        ''' Sends ba's contents from offset zero, using the caller's holder unchanged.
        ''' </summary>
        Protected Overrides Function RunStartAction(bufinfo As BaseInfoSoc) As System.IAsyncResult
            Return bufinfo.soc.BeginSend(bufinfo.ba.Buff, 0, bufinfo.ba.Length, SocketFlags.None, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' SyncLock serializes sends from callers and from read callbacks, because _BuffInfSoc is
        ''' shared. An empty buffer returns first. A missing or unconnected socket is logged and
        ''' gives Nothing.
        ''' </summary>
        Public Overrides Function RunAsyncAction(BaseInfo As BaseInfoSoc) As BaseInfoSoc
            SyncLock Me
                If BaseInfo.ba.Length = 0 Then
                    Return Nothing
                End If

                _BuffInfSoc = GetBinfosock(BaseInfo)

                Dim ei As New ErrInfo
                ei.Action = Action

                If _BuffInfSoc.ba IsNot Nothing Then
                    If _BuffInfSoc.soc Is Nothing Then
                        _parent.LogAlways(" trying to " + Action.ToString() + " when socket destroyed")
                        Return Nothing
                    ElseIf _BuffInfSoc.soc.Connected Then

                        Return RunAsy(_BuffInfSoc, ei)
                    Else
                        _parent.LogAlways(" trying to " + Action.ToString() + " when not connected")
                    End If
                Else
                    Return RunAsy(_BuffInfSoc, ei)
                End If

                Return Nothing
            End SyncLock
        End Function

    End Class

    Protected Class TryRecAfterSend
        Inherits CommActionClass

        Sub New(parent As ComSocketBase)
            MyBase.New(parent)


        End Sub
        Protected Overrides ReadOnly Property Action As SocketAction
            Get
                Return SocketAction.TryReceiveAfterSend
            End Get
        End Property

        Public Overrides Function GetBinfosock(basinfo As BaseInfoSoc) As BaseInfoSoc
            Dim si As SendInfo = TryCast(basinfo, SendInfo)
            ' A SendInfo supplies its own reply holder. Otherwise, apart from a second receive being
            ' appended, a fresh full-size buffer shares the sent holder's socket and log text.
            If basinfo Is _parent._appendHolder Then
                Return basinfo
            End If
            If si IsNot Nothing Then
                Return si.GetReplyInfo(_parent)
            End If

            Dim replyInfo As New BaseInfoSoc(basinfo.soc, Nothing)
            replyInfo.Createbuffer(_parent.settings.ReceiveBuffLen)
            replyInfo.CopySocandDebugToMe(basinfo)


            Return replyInfo
        End Function
        ''' <summary>
        ''' A plain holder, or a SendInfo without a callback, receives into the whole buffer and
        ''' returns the IAsyncResult, so RunAsy waits for it.
        ''' </summary>
        Protected Overrides Function RunStartAction(basinfo As BaseInfoSoc) As IAsyncResult
            Dim s As SendInfo = TryCast(basinfo, SendInfo)

            Dim r As IAsyncResult = Nothing

            If s IsNot Nothing Then

                If s._asc Is Nothing Then
                    r = basinfo.soc.BeginReceive(basinfo.ba.Buff, 0, basinfo.ba.Buff.Length, SocketFlags.None, Nothing, Nothing)
                Else
                    ' With a callback the IAsyncResult is not kept, so RunAsy returns Nothing and
                    ' the callback handles completion; it gets the reply holder as its state.
                    basinfo.soc.BeginReceive(basinfo.ba.Buff, basinfo.BufReadStartPoint, basinfo.BufReadSize, SocketFlags.None, s._asc, basinfo)

                End If

            Else

                r = basinfo.soc.BeginReceive(basinfo.ba.Buff, 0, basinfo.ba.Buff.Length, SocketFlags.None, Nothing, Nothing)
            End If


            Return r
        End Function
    End Class

End Class

End Namespace
