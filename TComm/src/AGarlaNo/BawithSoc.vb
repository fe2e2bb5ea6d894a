Imports System.Net.Sockets
Imports TComm.Sock

Namespace AGarlaNo
    ''' <summary>
    ''' A byte buffer with the socket it is read from or sent on. ReadWritelen holds the byte count of
    ''' the last read or write.
    ''' </summary>
    Public Class BawithSoc
        Inherits CR.Bytes.ByteAppender

        Public Property Soc As Socket
        Public Property ReadWritelen As Integer
        ''' <summary>
        ''' True when the send should wait for a reply (used only while the receive loop is off).
        ''' </summary>
        Public Property awaitreply As Boolean
        Public Property Result As ResultType

        Public Sub New(bufflen As Integer)
            MyBase.New(bufflen)
        End Sub

        Public Sub New(ba As CR.Bytes.ByteAppender)
            MyBase.New(ba.Buff)
        End Sub

        Public Function GetendPointsString() As String
            Return IPFunctions.GetRemoteandLocalEndpointString(Soc)
        End Function

        ''' <summary>
        ''' Ends a receive begun on Soc. The buffer is cut to the bytes read; a zero count (the peer
        ''' closed) leaves it as is and sets Result to ZeroReadWrite.
        ''' </summary>
        Public Function EndReceive(ar As IAsyncResult) As Integer
            ReadWritelen = Soc.EndReceive(ar)
            If ReadWritelen > 0 Then
                Cut(ReadWritelen)
            Else
                Result = ResultType.ZeroReadWrite
            End If
            Return ReadWritelen
        End Function
    End Class
End Namespace
