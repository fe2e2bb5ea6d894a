' Holds the state of one socket operation: the socket, its byte buffer, the byte count from the
' last completed operation, a closed flag and a log label built from the endpoints. Action classes
' and the socket base class pass an instance to a Begin call as its state. They later hand it to
' performEndAction, which runs the matching End call and records the result there.
Imports System.Net.Sockets


Namespace Sock
Public Class BaseInfoSoc

    Property soc As Socket
    Property ba As CR.Bytes.ByteAppender


    Protected _byteCount As Integer

    Protected _DebugString As String
    Property isClosed As Boolean
    ''' <summary>
    ''' Every constructor starts the holder closed. The flag turns False in performEndAction's
    ''' Connect case, so a holder that never connected reports closed.
    ''' </summary>
    Public Sub New()
        Me.isClosed = True
    End Sub

    ''' <summary>
    ''' Returns Nothing here, so AwaitReply passes no callback and BeginRead falls back to
    ''' ReadResult.
    ''' </summary>
    Overridable ReadOnly Property ac As AsyncCallback
        Get
            Return Nothing
        End Get
    End Property

    Overridable Property ByteCount As Integer

        Get
            Return _byteCount
        End Get
        Set(value As Integer)
            _byteCount = value
        End Set
    End Property

    Friend Overridable ReadOnly Property BufReadStartPoint As Integer

        Get
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' Together with BufReadStartPoint, this sets where a callback-driven reply receive writes; by
    ''' default that is ba's full length from offset zero.
    ''' </summary>
    Friend Overridable ReadOnly Property BufReadSize As Integer

        Get
            Return ba.Length
        End Get
    End Property

    Public Sub New(ba As CR.Bytes.ByteAppender)
        Me.isClosed = True
        _ba = ba
    End Sub

    Public Sub New(soc As Socket, ba As CR.Bytes.ByteAppender)
        Me.isClosed = True
        _soc = soc
        _ba = ba
    End Sub

    Public Sub Close()
        If Not isClosed Then
            ' Set first: closing completes a pending accept or read, whose callback reads the flag.
            isClosed = True
            soc.Close()
        End If

        isClosed = True
    End Sub

    Public ReadOnly Property ReceiveString As String
        Get
            If _ba IsNot Nothing Then
                Return _ba.GetCPlusPlusString(False)
            Else
                Return ""
            End If
        End Get
    End Property
    Public ReadOnly Property Buffer As Byte()
        Get
            Return _ba.Buff
        End Get
    End Property

    Public ReadOnly Property Bufflen As Integer
        Get
            Return _ba.Buff.Length
        End Get
    End Property

    ''' <summary>
    ''' Endpoint properties can throw once the socket is disposed. Any exception yields an empty
    ''' string, so SetDebugstr leaves that part out.
    ''' </summary>
    Private Function GetLocalendString() As String
        Try
            If soc IsNot Nothing AndAlso soc.LocalEndPoint IsNot Nothing Then
                Return soc.LocalEndPoint.ToString()
            End If
        Catch e As Exception
        End Try

        Return ""
    End Function


    Private Function GetRemoteendString() As String
        Try
            If soc IsNot Nothing AndAlso soc.RemoteEndPoint IsNot Nothing Then
                Return soc.RemoteEndPoint.ToString()
            End If
        Catch e As Exception
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' The label is built only while it is empty, so a later call keeps the first text. With local
    ''' endpoint L and remote endpoint R the label is "Local Port L Remote Port R". If only R is
    ''' known, it starts with "Remote Port".
    ''' </summary>
    Public Sub SetDebugstr()
        If _DebugString = "" Then
            Dim ss As String = GetLocalendString()

            If ss <> "" Then
                _DebugString = "Local Port " + ss
            End If


            ss = GetRemoteendString()
            If ss <> "" Then
                If _DebugString <> "" Then
                    _DebugString += " "
                End If
                _DebugString += "Remote Port " + ss

            End If


        End If

    End Sub

    Public Overrides Function toString() As String
        Return _DebugString
    End Function


    Public Function GetDebugstr(ei As ErrInfo) As String
        Return toString() + " " + ei.ToString()
    End Function


    Public Function GetDebugstr(action As TComm.Common.ActionResult) As String
        Return toString() + " " + action.ToString()
    End Function

    ''' <summary>
    ''' Replaces any earlier buffer, so each BeginRead starts on a new buffer of the configured
    ''' size.
    ''' </summary>
    Public Sub Createbuffer(len As Integer)
        _ba = New CR.Bytes.ByteAppender(len)
    End Sub

    Public Sub SetDebugstr(str As String)
        _DebugString = str
    End Sub

    Public ReadOnly Property DebugStr As String

        Get
            Return _DebugString
        End Get
    End Property

    Public Sub CopySocandDebugToMe(bi As BaseInfoSoc)
        Me.soc = bi.soc
        _DebugString = bi._DebugString
    End Sub
    ''' <summary>
    ''' Runs the End call that matches the action, using the IAsyncResult from the Begin call. A
    ''' read stores its count and passes it to ba.Cut only when it is positive. A zero count leaves
    ''' the buffer untouched, and DoEndAction reports No_Data. Exceptions from the End calls reach
    ''' DoEndAction's handler.
    ''' </summary>
    Public Sub performEndAction(action As SocketAction, asr As IAsyncResult)



        Select Case action
            Case SocketAction.TryReceiveAfterSend, SocketAction.Read
                ByteCount = _soc.EndReceive(asr)
                If ByteCount > 0 Then
                    ba.Cut(ByteCount)

                End If


            Case SocketAction.Write
                ByteCount = _soc.EndSend(asr)

            Case SocketAction.Connect
                _soc.EndConnect(asr)
                isClosed = False

            Case Else

        End Select

    End Sub


End Class
End Namespace
