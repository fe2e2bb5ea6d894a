' Extends connection data with an ODBC driver name and a flag for file DSNs.
Namespace Connections
Public Interface IConnectionDataforODBC
    Inherits IConnectionData
    Property DriverName As String
    Property IsFileDSN As Boolean
End Interface
End Namespace
