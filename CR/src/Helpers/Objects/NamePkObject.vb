' Plain holder of a primary key and a display name for INamePkObject. NameProperty and Caption
' return fixed literals, the same for every instance, not values read from the object.
Namespace Helpers.Objects
Public Class NamePkObject
    Implements INamePkObject
    Private _PrimaryKey As Object
    Private _Name As String

    Public Property PrimaryKey As Object Implements INamePkObject.PrimaryKey
        Get
            Return _PrimaryKey
        End Get
        Set(value As Object)
            _PrimaryKey = value
        End Set
    End Property
    Public Property Name As String Implements INamePkObject.Name
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property

    Public ReadOnly Property NameProperty As String Implements INamePkObject.NameProperty
        Get
            ' Matches the name of the Name property above.
            Return "Name"
        End Get
    End Property

    Public ReadOnly Property Caption As String Implements INamePkObject.Caption
        Get
            Return "Caption"
        End Get
    End Property
End Class
End Namespace
