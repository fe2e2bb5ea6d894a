' State for one send operation: the socket and byte buffer inherited from BaseInfoSoc, plus an
' optional async callback. The presence of a callback implies that a reply is expected.
' GetReplyInfo builds the state used to read that reply: the same socket and callback, a new
' buffer of the parent's ReceiveBuffLen, and socket/debug details copied from this instance. The
' constructors differ only in what they take from an existing BaseInfoSoc and whether they create,
' take or omit a buffer.
Namespace Sock
Public Class SendInfo
    Inherits BaseInfoSoc
    Private _replyRequired As Boolean
    ''' <summary>
    ''' The callback is handed on to the reply state by GetReplyInfo and returned through ac.
    ''' </summary>
    Public _asc As AsyncCallback

    Public Overrides ReadOnly Property ac As AsyncCallback
        Get
            Return _asc
        End Get
    End Property
    ''' <summary>
    ''' if we know ww are waiting for reply send this on.
    ''' </summary>
    Public Property ReplyRequired As Boolean
        Get
            ' A non-null callback takes priority over the flag. While _asc is set, setting
            ' ReplyRequired to False still reads back True.
            If _asc IsNot Nothing Then
                Return True
            Else
                Return _replyRequired
            End If
        End Get
        Set(value As Boolean)
            _replyRequired = value
        End Set
    End Property
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Only the socket is taken from ri. A new empty buffer of len bytes is created.
    ''' </summary>
    Public Sub New(ri As BaseInfoSoc, len As Integer)
        soc = ri.soc
        ba = New CR.Bytes.ByteAppender(len)
    End Sub
    Public Sub New(len As Integer)
        ba = New CR.Bytes.ByteAppender(len)
    End Sub

    Public Sub New(ba As CR.Bytes.ByteAppender)
        MyBase.New(ba)
    End Sub

    Public Sub New(ba As CR.Bytes.ByteAppender, replyrequired As Boolean)
        MyBase.New(ba)
        _replyRequired = replyrequired
    End Sub
    ''' <summary>
    ''' If action call back is provided the we expect reply
    ''' </summary>
    Public Sub New(ba As CR.Bytes.ByteAppender, asc As AsyncCallback)
        MyBase.New(ba)
        _asc = asc
        ' The flag is set only when a callback is given. A Nothing callback leaves ReplyRequired
        ' False.
        If _asc IsNot Nothing Then _replyRequired = True
    End Sub

    Public Sub New(soc As Net.Sockets.Socket, ba As CR.Bytes.ByteAppender)
        MyBase.New(soc, ba)
    End Sub


    Public Sub New(ri As BaseInfoSoc)
        soc = ri.soc
    End Sub
    Public Sub New(ri As BaseInfoSoc, ba As CR.Bytes.ByteAppender)
        soc = ri.soc
        Me.ba = ba
    End Sub
    Public Sub New(ri As BaseInfoSoc, ba As CR.Bytes.ByteAppender, asc As AsyncCallback)
        soc = ri.soc
        Me.ba = ba
        _asc = asc
    End Sub
    Public Sub New(ri As BaseInfoSoc, len As Integer, asc As AsyncCallback)
        soc = ri.soc
        ba = New CR.Bytes.ByteAppender(len)
        _asc = asc
    End Sub
    ''' <summary>
    ''' DO not send on ba is created for replybufholder
    ''' </summary>
    Public Sub New(ri As BaseInfoSoc, asc As AsyncCallback)
        ' No buffer is assigned here. ReplyBuffHolder gets one later through
        ' AddSpaceAfterTotalReceived before it is used for reading.
        soc = ri.soc
        _asc = asc
    End Sub

    ''' <summary>
    ''' Overridable so that SendInfoWithReply can return its accumulating ReplyBuffHolder instead.
    ''' </summary>
    Public Overridable Function GetReplyInfo(parent As ComSocketBase) As SendInfo
        Dim rv As New SendInfo(soc, Nothing)
        rv._asc = Me._asc
        ' The reply buffer size comes from the parent's settings, not from the size of the sent
        ' buffer.
        rv.Createbuffer(parent.settings.ReceiveBuffLen)
        rv.CopySocandDebugToMe(Me)
        Return rv
    End Function

End Class
End Namespace
