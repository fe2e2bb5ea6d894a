' Queues items from any caller and, on its own worker thread, turns each into bytes through
' GetBytes and sends it over a reconnecting client socket, waiting for a reply by default.
' OnThreadStart connects and enables sending, then ThreadFunctions drains the queue one item at a
' time with a short pause between sends. A failure reported by the inner Csr socket disables
' sending. Stopping refuses new items first and closes the socket last.
Imports CR.Logging
Imports CR.Msc
Imports CR.Bytes
Imports TordeLix.Sock
Imports CR.ThreadClasses
Imports CR.SyncQue

Public MustInherit Class ByteQueueWithSocket(Of t)
  Inherits CR.ThreadClasses.Safe2022Thread
  ''' <summary>
  ''' Read before every item, so clearing it stops the drain after the current send.
  ''' </summary>
  Private _StartSending As Boolean
  Protected _queue As New SyncQueue(Of t)()
  Private _soc As TComm.AGarlaNo.ASocBase
  Protected _LastSend As Date = CR.DateFMT.EMPTYDATE
  Protected _stopAdding As Boolean

  Public MustOverride Function GetBytes(data As t) As ByteAppender

  Protected Overrides ReadOnly Property Name() As String
    Get
      Return "ByteQueueWithSocket"
    End Get
  End Property

  Sub New(setting As ISockSettings)
    MyBase.New()
    _soc = GetSocket(setting)
    Me.ForceShutdownMS = 6000
  End Sub

  Protected Overridable Function GetSocket(setting As ISockSettings) As AGarlaNo.ASocBase
    ' Called from the base constructor, so the Csr constructor reads ReplyRequired before any
    ' field of a derived class is initialized; an override must not depend on such fields.
    Return New Csr(CType(setting, IClientSettings), Me)
  End Function

  Protected Overrides Sub OnThreadStart()
    _soc.Connect()
    StartSending()
  End Sub

  Public Sub AddItem(item As t)
    If Not _stopAdding Then _queue.AddToque(item)
  End Sub


  Public Overridable Sub StartSending()
    If Not _StartSending Then
      LogAlways("ByteDataQueue start sending")
      _StartSending = True
      Threading.Thread.Sleep(1000)
    End If
  End Sub

  Public Overridable Sub StopSending()
    LogAlways("ByteDataQueue stop sending")
    _StartSending = False
    Threading.Thread.Sleep(1000)
  End Sub

  Protected Overrides Sub ThreadFunctions()
    If _StartSending Then
      Dim data = _queue.peek
      While _StartSending AndAlso _queue.Count > 0
        ' Exits leaving the item queued when the socket is not connected and running.
        If Not _soc.IsConnectedandRunning Then Exit Sub
        data = _queue.RemoveFirst()
        Senddata(data)
        WaitBetweenSends()
      End While
    End If
  End Sub

  Public Overridable Sub Senddata(data As t)
    Dim cl = TryCast(_soc, Csr)
    ' awaitreply follows ReplyRequired, so with the default True SendBuff returns the reply, which
    ' HandleReply then receives.
    Dim ba As New Agarlano.BawithSoc(GetBytes(data)) With {.awaitreply = ReplyRequired}
    Dim reply = cl.SendBuff(ba)
    HandleReply(reply)
  End Sub


  Public Overridable Sub HandleReply(bi As Agarlano.BawithSoc)

  End Sub

  Public Overridable ReadOnly Property ReplyRequired() As Boolean
    Get
      Return True
    End Get
  End Property

  Protected Overridable Sub WaitBetweenSends()
    Threading.Thread.Sleep(20)
  End Sub

  Protected Overrides Sub BeforeExternalStop()
    _stopAdding = True
  End Sub

  Protected Overrides Sub AfterFinalStop()
    _soc.Close()
  End Sub


  Protected Class Csr
    Inherits TComm.AGarlaNo.Client.SocClentWithReConnect
    Private _parent As ByteQueueWithSocket(Of t)
    Sub New(settings As IClientSettings, parent As ByteQueueWithSocket(Of t))
      MyBase.New(CType(settings, IClientRegularConnectSettings))
      _parent = parent
      ' With a reply required, SendBuff waits for it; otherwise a receive loop would take it.
      CommenceReadOnStartup = Not parent.ReplyRequired
    End Sub

    Protected Overrides Sub Logex(preamble As String, ex As Exception, Optional ba As TComm.AGarlaNo.BawithSoc = Nothing)
      ' Any logged socket exception or failed send turns sending off; StartSending must be called
      ' again to resume.
      _parent.StopSending()
      MyBase.Logex(preamble, ex, ba)
    End Sub

    Protected Overrides Sub Handlefail(ba As Agarlano.BawithSoc, msg As String)
      _parent.StopSending()
      MyBase.Handlefail(ba, msg)
    End Sub

    Public Overrides Function OnReceiveBytes(ba As Agarlano.BawithSoc) As Agarlano.BawithSoc
    End Function
  End Class

End Class
