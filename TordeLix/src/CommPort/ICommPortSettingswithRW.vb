' Extends the comm port settings with a receive buffer length and a read/write timeout in
' milliseconds.
Imports TordeLix.Common
Namespace CommPort
Public Interface ICommPortSettingswithRW
    Inherits ICommPortSettings
    Property ReceiveBuffLen As Integer
    Property REadWriteTimeoutMS As Integer

End Interface

End Namespace
