' Socket settings: the common name, timeout and buffer length, plus an IP address held as a
' string.
Imports TordeLix.Common
Namespace Sock
Public Interface ISockSettings
    Inherits ICommonSettings
    Property IPAddress As String
End Interface

End Namespace
