' Labels for socket steps, where Listen and Accept alias BeginAccept and EndAccept, plus IP
' version numbers.
Namespace Sock
  Public Enum SocketAction
    Connect = 1
    Write = 2
    Read = 3
    Bind = 4
    BeginAccept = 5
    BeginRead = 6
    TryReceiveAfterSend = 7
    Close = 8
    EndAccept = 9
    Listen = BeginAccept
    Accept = EndAccept
  End Enum

  Public Enum IPVersion
    Version6 = 6
    Version4 = 4
  End Enum
End Namespace
