' Sets out the lifecycle of a Windows service worker: init, connect, mark startup complete, stop,
' raise OnStop.
Namespace Serv.Init
Public Interface IWinServFunctions
  Sub InitFunctions()
  Function ConnectFunctions() As Boolean
  Property IsStarting As Boolean
  Sub StartupComplete()
  Event OnStop()
  ReadOnly Property IsConnectedOrRunning As Boolean
  Sub StopMe()
  Property WinServiceInit As WinServiceInit
End Interface
End Namespace
