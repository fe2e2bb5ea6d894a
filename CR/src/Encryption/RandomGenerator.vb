Imports System.Security.Cryptography

Namespace Encryption
Public Class RandomGenerator
    Private Shared rand As RandomNumberGenerator = RandomNumberGenerator.Create()
    ''' <summary>
    ''' Fills the entire buffer with cryptographically strong random bytes from one shared
    ''' generator.
    ''' </summary>
    Public Shared Sub NextBytes(buff As Byte())
        rand.GetBytes(buff)
    End Sub
End Class
End Namespace
