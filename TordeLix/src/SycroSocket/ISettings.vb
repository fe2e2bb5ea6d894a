' SycroSocket settings: port, string IP address, receive buffer length and name, with no inherited
' interface.
Namespace SycroSocket
Public Interface ISettings

    Property Port As Integer

    Property IPAddress As String

    Property Receivebuflen As Integer

    Property Name As String

End Interface
End Namespace
