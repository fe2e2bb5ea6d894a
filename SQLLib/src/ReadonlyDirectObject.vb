' Reads column values from a DataRow and substitutes a type default for database nulls.
Imports CR

Public Class ReadonlyDirectObject
    Public dr As DataRow
    ''' <summary>
    ''' CallerMemberName puts the calling property's name in sprop, so a property Amount calling
    ''' GetValue() reads column Amount. With no row, the result is Nothing.
    ''' </summary>
    Protected Overridable Function GetValue(Optional defaultval As Object = Nothing, <Runtime.CompilerServices.CallerMemberName> Optional sprop As String = "") As Object
        If Not (dr Is Nothing) Then
            If dr.Item(sprop) Is DBNull.Value Then
                Return GetDefaultvalue(dr, sprop)
            Else
                Return dr.Item(sprop)
            End If
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' Any column type not listed here gets 0.
    ''' </summary>
    Private Function GetDefaultvalue(dr As DataRow, colname As String) As Object
        Dim col As DataColumn = dr.Table.Columns(colname)
        If col.DataType Is GetType(String) Then
            Return ""
        ElseIf col.DataType Is GetType(Date) Then
            Return DateFMT.DATENOTSET
        ElseIf col.DataType Is GetType(Byte()) Then
            Dim b As Byte() = New Byte() {}
            Return b
        End If
        Return 0
    End Function
End Class
