' Turns a list of Long ids into a one-column DataTable and returns it as a Structured @paramname
' parameter whose TypeName is the given table type, for a table-valued parameter.
Namespace Utilities
Public Class UserdefinedTables
    Public Shared Function GetSQLParam(paramname As String, uttypname As String, colname As String, lst As List(Of Long)) As SqlClient.SqlParameter
        Dim ut As New DataTable
        ut.Columns.Add(colname, GetType(Long))
        Dim dr As DataRow
        For Each id In lst
            dr = ut.Rows.Add()
            ' Sets the value by position, so the single column added above receives each id.
            dr.Item(0) = id
        Next
        Dim sqlp As New SqlClient.SqlParameter("@" & paramname, SqlDbType.Structured)
        sqlp.TypeName = uttypname
        sqlp.Value = ut
        Return sqlp
    End Function
End Class
End Namespace
