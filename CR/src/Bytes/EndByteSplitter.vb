' Splits a stream of received chunks into messages that each end with the end byte, that byte
' included. _ba holds the bytes that came after the last end byte and puts them in front of the
' next complete message, so a message may span several calls; Clear discards them.
Namespace Bytes
Public Class EndByteSplitter
    Implements IByteSplitter
    Private _ba As ByteAppender
    Private _endByte As Byte

    Public Sub New(endByte As Byte)
        _ba = New ByteAppender
        _endByte = endByte
    End Sub
    ''' <summary>
    ''' newbuff is refilled from index 0 for each message, and i counts its bytes. With end byte 10,
    ''' a call with 'ab' returns nothing and keeps 'ab'; a later call with 'c', LF, 'd' returns
    ''' 'abc' plus LF and keeps 'd'.
    ''' </summary>
    Public Function Split(ba As ByteAppender, receivedlen As Integer) As List(Of ByteAppender) Implements IByteSplitter.Split
        Split = New List(Of ByteAppender)
        If ba IsNot Nothing Then
            Dim newbuff(ba.Length() - 1) As Byte
            Dim pos As Integer = 0
            Dim i As Integer
            Dim nba As ByteAppender
            For Each bt In ba.Buff
                newbuff(i) = bt
                i += 1
                If bt = _endByte Then
                    nba = New ByteAppender(newbuff, i)
                    ' A held partial message is joined with this one and returned as a copy before
                    ' _ba starts afresh.
                    If _ba.Length > 0 Then
                        _ba.Append(nba)
                        Split.Add(_ba.Clone)
                        _ba = New ByteAppender
                    Else
                        Split.Add(nba)
                    End If
                    i = 0
                End If
                pos += 1
            Next
            If i > 0 Then
                _ba.Append(New ByteAppender(newbuff, i))
            End If
        End If
    End Function
    Public Sub Clear()
        _ba = New ByteAppender
    End Sub

End Class
End Namespace
