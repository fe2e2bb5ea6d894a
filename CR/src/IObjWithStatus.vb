''' <summary>
''' Marks a keyed object whose status can be set from a string.
''' </summary>
Public Interface IObjWithStatus
    Inherits IUniqueIDObject

    Sub SetStatus(str As String)
End Interface
