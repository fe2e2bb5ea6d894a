' Lists six connection states, numbered 1 to 6, from OK to failed.
Namespace Serv.Errors
Public Enum ConnectionStatus
  Connection_Ok = 1
  Connection_Intermittent = 2
  OffLine = 3
  SQL_Service_Not_Running = 4
  Connected_WithErrors = 5
  Connection_Fail = 6
End Enum
End Namespace
