''' <summary>
''' Holds a table name and its primary key name, both set by the constructor, while PropListBase
''' starts with a key name of "PrimaryKey".
''' </summary>
Public Class TablePK
    Inherits NTOBJect
    Public TableName As String
    Public Primarykeyname As String
    Public Sub New(tableName As String, primarykeyname As String)
        Me.TableName = tableName
        Me.Primarykeyname = primarykeyname
    End Sub
End Class


Public Class PropListBase
    Public PrimaryKey As String = "PrimaryKey"

End Class
