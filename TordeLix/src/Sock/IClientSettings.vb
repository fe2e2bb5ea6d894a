' Client socket settings: remote and local ports, plus seconds to wait between connection retries.
Namespace Sock
Public Interface IClientSettings
    Inherits ISockSettings
    Property RemotePort As Integer
    Property LocalPort As Integer
    Property RetryConnectwaitSecs As Integer
End Interface

End Namespace
