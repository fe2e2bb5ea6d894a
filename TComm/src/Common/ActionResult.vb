Namespace Common
  ''' <summary>
  ''' Values are not sequential. Keep them as set wherever they are compared as numbers.
  ''' </summary>
  Public Enum ActionResult
    Ok = 0
    No_Data = 1
    Time_Out = 7
    Exception = 4
    Fail_No_Reason = 8
    ' Used as SocketAction labels in ErrInfo: Sock_recv = Read (3), Sock_connect = BeginRead (6).
    Sock_recv = 3
    Sock_connect = 6
  End Enum
End Namespace
