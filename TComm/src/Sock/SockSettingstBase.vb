Imports TComm.Sock
Imports TordeLix.Sock
Imports TordeLix

Namespace Sock
''' <summary>
''' Abstract settings base: subclasses must supply the IPAddress text required by ISockSettings, and
''' construction is protected.
''' </summary>
Public MustInherit Class SockSettingstBase
    Inherits CommonSettingsBase
    Implements TordeLix.Sock.ISockSettings

    Public MustOverride Property IPAddress As String Implements ISockSettings.IPAddress

    Protected Sub New()
    End Sub

End Class
End Namespace
