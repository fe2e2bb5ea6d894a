' Byte buffer that grows on demand: SetBytes appends at the fill counter, CutFromStart removes
' bytes from the front and shifts the rest down, and Getstring decodes the filled part as ASCII.
' Counter, not the array length, says how many bytes hold data.
Imports System.Text

Namespace Bytes
Public Class FlexiBytes
    Friend _buff() As Byte
    Private _ncounter As Integer

    Public Sub New(ByVal len As Integer)
        ReDim _buff(len - 1)
    End Sub

    Public ReadOnly Property Counter() As Integer
        Get
            Return _ncounter
        End Get
    End Property

    Public Sub SetBytes(ByVal appbuff() As Byte, ByVal len As Integer)
        ' Grows to exactly the needed size; e.g. length 4, counter 3, appending 2 gives length 5.
        If _buff.Length < _ncounter + len Then
            ReDim Preserve _buff(_ncounter + len - 1)
        End If
        Array.Copy(appbuff, 0, _buff, _ncounter, len)
        _ncounter += len
    End Sub

    Public Function CutFromStart(ByVal len As Integer) As ByteAppender
        If _buff.Length < len Then
            Return Nothing
        End If
        Dim sndbytes(len - 1) As Byte
        Array.Copy(_buff, 0, sndbytes, 0, len)
        Dim rembytesnum As Integer = _ncounter - len
        If rembytesnum >= 0 Then
            ' When every filled byte is cut, this is a zero-length array and the whole buffer is
            ' then cleared.
            Dim tmpbuff(rembytesnum - 1) As Byte
            Array.Copy(_buff, len, tmpbuff, 0, rembytesnum)
            Array.Copy(tmpbuff, 0, _buff, 0, rembytesnum)
            Array.Clear(_buff, rembytesnum, _buff.Length - rembytesnum)
            _ncounter -= len
        End If
        Return New ByteAppender(sndbytes)
    End Function

    Public Sub reset()
        _ncounter = 0
        Array.Clear(_buff, 0, _buff.Length)
    End Sub

    Public ReadOnly Property Getstring() As String
        Get
            Dim sndbytes(_ncounter - 1) As Byte
            Array.Copy(_buff, 0, sndbytes, 0, _ncounter)
            Return Encoding.ASCII.GetString(sndbytes)
        End Get
    End Property
End Class
End Namespace
