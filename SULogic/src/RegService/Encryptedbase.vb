Imports System.Security.Cryptography

Namespace RegService.ServerReply
''' <summary>
''' A site's licence as the registration server sends it: AES (16-byte IV, then the CBC text) of
''' "site|group|expiry yyyy-MM-dd", under the site's licence key. The key is the one the supplier
''' installs in the registry (UpgraderApp.Reg LicenceKey, hex); the program holds none of its own.
''' </summary>
Public Class Encryptedbase
    Public Property SiteName As String
    Public Property Group As String
    Public Property Expiry As Date

    ''' <summary>
    ''' The licence in bytes for siteName, or Nothing when there is no key, the bytes don't open
    ''' with it, or they name another site.
    ''' </summary>
    Public Shared Function DecryptapplicationBa(ByVal buff As Byte(), ByVal siteName As String) As Encryptedbase
        Dim skey = New UpgraderApp.Reg().LicenceKey
        If skey = "" OrElse buff Is Nothing OrElse buff.Length < 32 Then Return Nothing
        Try
            Using aes As Aes = Aes.Create()
                aes.Key = Enumerable.Range(0, skey.Length \ 2).Select(Function(i As Integer) Convert.ToByte(skey.Substring(i * 2, 2), 16)).ToArray()
                aes.IV = buff.Take(16).ToArray()
                Dim plain = aes.CreateDecryptor().TransformFinalBlock(buff, 16, buff.Length - 16)
                Dim parts = Text.Encoding.UTF8.GetString(plain).Split("|"c)
                If parts.Length <> 3 OrElse parts(0) <> siteName Then Return Nothing
                Return New Encryptedbase With {.SiteName = parts(0), .Group = parts(1), .Expiry = Date.ParseExact(parts(2), "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)}
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Overrides Function ToString() As String
        Return SiteName & " " & Group & " until " & Format(Expiry, "yyyy-MM-dd")
    End Function
End Class
End Namespace
