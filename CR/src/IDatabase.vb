''' <summary>
''' Declares named objects with a display caption, optionally with an untyped primary key;
''' IUniqueIDObject carries the key alone.
''' </summary>
Public Interface INamePkObject
    Inherits INameObject

    Property PrimaryKey() As Object

End Interface
Public Interface INameObject

    Property Name As String
    ReadOnly Property NameProperty As String
    ReadOnly Property Caption As String
End Interface
Public Interface IUniqueIDObject
    Property PrimaryKey() As Object
End Interface
