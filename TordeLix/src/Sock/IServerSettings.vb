' Server socket settings, which add only the listening port to the shared socket settings.
Namespace Sock
Public Interface IServerSettings
    Inherits ISockSettings
    Property ListeningPort As Integer

End Interface

End Namespace
