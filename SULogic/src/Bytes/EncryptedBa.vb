Imports System.Security.Cryptography

Namespace Bytes
''' <summary>
''' Bytes as they travel between file server and client. Encrypt and Decrypt are the same AES
''' counter-mode keystream, so the length stays and a stream can be done in pieces: a piece that
''' starts at byte n of the whole is done with offset n.
''' </summary>
Public Class EncryptedBa
    Inherits CR.Bytes.ByteAppender

    Private Shared ReadOnly _key As Byte() = {&H53, &H55, &H4C, &H6F, &H67, &H69, &H63, &H2E, &H46, &H69, &H6C, &H65, &H42, &H79, &H74, &H65}

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal buff As Byte())
        MyBase.New(buff)
    End Sub

    Public Sub Encrypt(Optional ByVal offset As Long = 0)
        Crypt(offset)
    End Sub

    Public Sub Decrypt(Optional ByVal offset As Long = 0)
        Crypt(offset)
    End Sub

    Private Sub Crypt(ByVal offset As Long)
        Using aes As Aes = Aes.Create()
            aes.Mode = CipherMode.ECB
            aes.Padding = PaddingMode.None
            aes.Key = _key
            Using enc = aes.CreateEncryptor()
                Dim counter(15) As Byte
                Dim ks(15) As Byte
                Dim block As Long = -1
                For i = 0 To _buff.Length - 1
                    Dim pos = offset + i
                    If pos \ 16 <> block Then
                        block = pos \ 16
                        BitConverter.GetBytes(block).CopyTo(counter, 0)
                        enc.TransformBlock(counter, 0, 16, ks, 0)
                    End If
                    _buff(i) = _buff(i) Xor ks(CInt(pos Mod 16))
                Next
            End Using
        End Using
    End Sub
End Class
End Namespace
