' Outcome codes for socket calls: success, timeout, or zero bytes transferred.
Namespace AGarlaNo
  Public Enum ResultType
    OK = 1
    Timeout = 2
    ZeroReadWrite = 3
  End Enum
End Namespace
