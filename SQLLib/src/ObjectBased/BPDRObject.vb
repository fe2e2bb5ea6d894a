Namespace ObjectBased
''' <summary>
''' A Bpobject loaded from a query's DataRow.
''' </summary>
Public MustInherit Class BPDRObject
    Inherits Bpobject

    ''' <summary>
    ''' A DataRow read and written by column name; a prop's value is read from the prop's own row
    ''' column (DrColumnName), so joined tables' repeated names stay apart.
    ''' </summary>
    Public Class DataRowEX
        Private ReadOnly _dr As DataRow

        Public Sub New(dr As DataRow)
            _dr = dr
        End Sub

        Default Public Property Item(columnName As String) As Object
            Get
                Return _dr(columnName)
            End Get
            Set(value As Object)
                _dr(columnName) = value
            End Set
        End Property

        ''' <summary>
        ''' defaultValue for DBNull; Nothing when the row has no such column.
        ''' </summary>
        Public Function GetPropertyValue(bp As BuilderProp, defaultValue As Object) As Object
            Return bp.GetPropertyvalue(_dr, defaultValue)
        End Function
    End Class
End Class
End Namespace
