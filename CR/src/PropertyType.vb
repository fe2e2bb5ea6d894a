''' <summary>
''' Classifies properties as NonDB, PlainDB, List, OneChild, OneParent or NonDBParent; numbering
''' differs from declaration order.
''' </summary>
Public Enum PropertyType
    NonDB = 0
    List = 2
    OneChild = 1
    OneParent = 4
    PlainDB = 3
    NonDBParent = 5
End Enum
