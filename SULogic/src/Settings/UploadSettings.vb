''' <summary>
''' Downstream settings: where this machine's file server listens for site clients (the clients
''' connect to the same address and port). Kept as UpgraderServerSettings.xml.
''' </summary>
Public Class ServerUploadSettings
    Implements TordeLix.SycroSocket.ISettings

    Public Const FileName As String = "UpgraderServerSettings.xml"

    Public Property Port As Integer = 9050 Implements TordeLix.SycroSocket.ISettings.Port
    Public Property IPAddress As String = "127.0.0.1" Implements TordeLix.SycroSocket.ISettings.IPAddress
    Public Property Receivebuflen As Integer = 4096 Implements TordeLix.SycroSocket.ISettings.Receivebuflen
    Public Property Name As String = "Upgrader Server" Implements TordeLix.SycroSocket.ISettings.Name
    Public Property RunServiceAsServer As Boolean
    Public Property RegistrationServerPort As Integer = 9052

    ''' <summary>
    ''' The last instance Deserialise returned.
    ''' </summary>
    Public Shared Property Current As ServerUploadSettings

    ''' <summary>
    ''' The saved settings, or the defaults when none are saved; kept in Current.
    ''' </summary>
    Public Shared Function Deserialise() As ServerUploadSettings
        Current = SettingsXml.Load(Of ServerUploadSettings)(FileName)
        Return Current
    End Function

    ''' <summary>
    ''' Returns "" or the reason the file was not written.
    ''' </summary>
    Public Function Serialise() As String
        Dim serr = SettingsXml.Save(FileName, Me)
        If serr = "" Then Current = Me
        Return serr
    End Function
End Class

''' <summary>
''' Upstream settings: the server this machine's upgrade service fetches from, and the registration
''' server's port. Kept as UpgraderClientSettings.xml.
''' </summary>
Public Class ClientUploadsettings
    Implements TordeLix.SycroSocket.ISettings

    Public Const FileName As String = "UpgraderClientSettings.xml"

    Public Property Port As Integer = 9051 Implements TordeLix.SycroSocket.ISettings.Port
    Public Property IPAddress As String = "127.0.0.1" Implements TordeLix.SycroSocket.ISettings.IPAddress
    Public Property Receivebuflen As Integer = 4096 Implements TordeLix.SycroSocket.ISettings.Receivebuflen
    Public Property Name As String = "Upgrader Client" Implements TordeLix.SycroSocket.ISettings.Name
    Public Property RunServiceAsClient As Boolean
    Public Property SecondsBetweenUploads As Integer = 60
    Public Property RegistrationPort As Integer = 9052
    Public Property UploadMinites As Integer = 60

    Public Shared Property Current As ClientUploadsettings

    Public Shared Function Deserialise() As ClientUploadsettings
        Current = SettingsXml.Load(Of ClientUploadsettings)(FileName)
        Return Current
    End Function

    Public Function Serialise() As String
        Dim serr = SettingsXml.Save(FileName, Me)
        If serr = "" Then Current = Me
        Return serr
    End Function
End Class
