' Base settings inherited by the socket settings: a name, a millisecond timeout and a receive
' buffer length.
Namespace Common
Public Interface ICommonSettings
    Property TimeoutMS As Integer
    Property Name As String
    Property ReceiveBuffLen As Integer
End Interface

End Namespace
