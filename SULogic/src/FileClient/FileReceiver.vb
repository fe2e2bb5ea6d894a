Namespace FileClient
Partial Public Class FileReceiver

    ''' <summary>
    ''' One received file of a declared length, put together from the buffers the socket hands on,
    ''' which need not end where the file ends. The bytes are as sent, encrypted as one stream from
    ''' offset 0; GetFileBytes gives them decrypted once IsComplete.
    ''' </summary>
    Public Class FileBytes
        Private _filelength As Long
        Private _data As Bytes.EncryptedBa
        Private _received As Long

        Public Sub New(ByVal filelength As Long)
            _filelength = filelength
            _data = New Bytes.EncryptedBa(New Byte(CInt(filelength) - 1) {})
        End Sub

        Public ReadOnly Property FileLength As Long
            Get
                Return _filelength
            End Get
        End Property

        Public ReadOnly Property Received As Long
            Get
                Return _received
            End Get
        End Property

        Public ReadOnly Property IsComplete As Boolean
            Get
                Return _received >= _filelength
            End Get
        End Property

        ''' <summary>
        ''' The bytes past the file's end in the last buffer handled (the start of the next
        ''' message), else Nothing.
        ''' </summary>
        Public ReadOnly Property Surplus As Bytes.EncryptedBa

        ''' <summary>
        ''' Takes the first len bytes of ba: those the file still needs are kept, the rest are
        ''' returned (and left in Surplus) for whatever follows.
        ''' </summary>
        Public Function HandleBa(ByVal ba As Bytes.EncryptedBa, ByVal len As Integer) As Bytes.EncryptedBa
            Dim take = CInt(Math.Min(Math.Max(_filelength - _received, 0), len))
            If take > 0 Then Array.Copy(ba.Buff, 0, _data.Buff, _received, take)
            _received += take
            If len > take Then
                _Surplus = New Bytes.EncryptedBa(ba.GetBuffAt(take, len - take))
            Else
                _Surplus = Nothing
            End If
            Return _Surplus
        End Function

        Public Function GetFileBytes() As CR.Bytes.ByteAppender
            Dim ba As New Bytes.EncryptedBa(CType(_data.Buff.Clone(), Byte()))
            ba.Decrypt(0)
            Return ba
        End Function
    End Class
End Class
End Namespace
