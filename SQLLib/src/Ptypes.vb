' Lists three property kinds, numbered 1 to 3: list, plain, SQLOBJ.
Imports CR
Public Enum Ptypes
  list = 1
  plain
  SQLOBJ
End Enum
