' A SendInfo that owns a ReplyBuffHolder sharing its socket and callback, so a reply can build up
' over several reads. Until SetBuffReplyAddspace gives the holder a buffer, the reply state is
' built as in the base class.
Namespace Sock
Public Class SendInfoWithReply
    Inherits SendInfo
    Private _ReplyBuffHolder As ReplyBuffHolder

    Public Sub New(ri As BaseInfoSoc, ba As CR.Bytes.ByteAppender, asc As AsyncCallback)
        MyBase.New(ri, ba, asc)
        _ReplyBuffHolder = New ReplyBuffHolder(Me, asc)
    End Sub

    Public Sub SetBuffReplyAddspace(ba As CR.Bytes.ByteAppender, extraLen As Integer)
        _ReplyBuffHolder.AddSpaceAfterTotalReceived(ba, extraLen)
    End Sub

    Public Overrides Function GetReplyInfo(parent As ComSocketBase) As SendInfo
        ' The holder is returned only once a buffer has been assigned to it, so its running total
        ' carries over between reads.
        If _ReplyBuffHolder.ba IsNot Nothing Then
            Return _ReplyBuffHolder
        Else
            Return MyBase.GetReplyInfo(parent)
        End If
    End Function

End Class
End Namespace
