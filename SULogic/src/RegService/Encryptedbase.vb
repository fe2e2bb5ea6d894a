Namespace RegService.ServerReply
''' <summary>
''' A site's licence as the registration server sends it, encrypted for that site. The program
''' holds no licence key and no way to open one: a licence is the registration server's to grant,
''' and this client never treats any bytes as a valid licence.
''' </summary>
Public Class Encryptedbase

    ''' <summary>
    ''' The licence in buff for siteName, or Nothing when it can't be opened here, which is always:
    ''' the program has no key for it.
    ''' </summary>
    Public Shared Function DecryptapplicationBa(ByVal buff As Byte(), ByVal siteName As String) As Encryptedbase
        Return Nothing
    End Function
End Class
End Namespace
