' Holds a connection string and the connection details that Init receives.
Namespace Serv
Public Interface IConnectStringHolder
  ReadOnly Property ConnectionString As String
  Sub Init(dbdetails As CR.Connections.IConnectionData)
  ReadOnly Property dbdetails As CR.Connections.IConnectionData
End Interface
End Namespace
