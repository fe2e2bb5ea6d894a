' Declares objects that give themselves as CSV text; ICSVObjectCols adds a matching Columns
' string.
Namespace CSV
Public Interface ICSVObject
    ReadOnly Property CSV As String
End Interface
Public Interface ICSVObjectCols
    Inherits ICSVObject
    ReadOnly Property Columns As String
End Interface
End Namespace
