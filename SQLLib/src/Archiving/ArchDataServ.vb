Imports SQLLib
Imports SQLLib.Archiving
Imports SQLLib.Serv

Namespace Global.CodeEx.Archiving
''' <summary>
''' Service of the archive database: records t, with c the record type of the dated archive tables.
''' </summary>
Public MustInherit Class ArchDataServ(Of t As {New, SqlObject}, c As {SqlObject, IArchiveObject, New})
    Inherits SQLService(Of t)

    ''' <summary>
    ''' The newest record in the named archive table by dateProp, or Nothing when the table is empty or
    ''' the query fails.
    ''' </summary>
    Public Overloads Function GetLast(tableName As String, dateProp As String) As c
        Dim co As New c
        co.SetTableName(tableName)
        Dim sj As SqlObject.JoinInfo = co.SqlData()
        sj.Top(1)
        sj.OrderDescending(dateProp)
        Dim lst As List(Of c) = GetListFromQuery(Of c)(sj.GetMe)
        If lst IsNot Nothing AndAlso lst.Count > 0 Then Return lst(0)
        Return Nothing
    End Function
End Class

''' <summary>
''' Archiving settings an archiver reads at Init.
''' </summary>
Public Interface IArchiveSettingsHolder
    ReadOnly Property AllowArchiving As Boolean
End Interface
End Namespace
