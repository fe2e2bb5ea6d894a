' A SendInfo used as receive state when a reply has to be gathered over several reads into one
' buffer. Each ByteCount assignment adds to a running total. The next read then starts after the
' bytes already received and is limited to the space left. AddSpaceAfterTotalReceived swaps in a
' buffer sized to the received total plus extra room, so reading can continue.
Imports TComm.Sock

Namespace Sock
Public Class ReplyBuffHolder
    Inherits TComm.Sock.SendInfo
    Private _totalLenReceived As Integer
    Public Sub New(ri As TComm.Sock.BaseInfoSoc, asc As AsyncCallback)
        MyBase.New(ri, asc)
    End Sub
    Public Overrides Property ByteCount As Integer
        Get
            Return _byteCount
        End Get
        Set(value As Integer)
            MyBase._byteCount = value
            ' Example: reads of 100 and then 50 bytes give a total of 150. The next read starts at
            ' offset 150 with ba.Length - 150 bytes free.
            _totalLenReceived += value
        End Set
    End Property

    Friend Overrides ReadOnly Property BufReadStartPoint As Integer
        Get
            Return _totalLenReceived
        End Get
    End Property

    Friend Overrides ReadOnly Property BufReadSize As Integer
        Get
            Return ba.Length - _totalLenReceived
        End Get
    End Property

    ''' <summary>
    ''' Example: with 150 bytes received and extraLen 200, the given buffer is resized to 350,
    ''' leaving 200 bytes for the next read.
    ''' </summary>
    Public Sub AddSpaceAfterTotalReceived(ba As CR.Bytes.ByteAppender, extraLen As Integer)
        Me.ba = ba
        ba.Resize(_totalLenReceived + extraLen)
    End Sub

End Class
End Namespace
