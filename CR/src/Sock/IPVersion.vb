' Names IP versions by their version number, so 4 and 6 convert directly.
Namespace Sock
Public Enum IPVersion
    Version6 = 6
    Version4 = 4
End Enum
End Namespace
