' Runs one stored procedure, named at construction, through the ServiceBase it was given, either
' with no parameters or with one named parameter. Each call builds a fresh SqlCommand of type
' StoredProcedure and passes it to RuncmdNonquery, so nothing carries over between calls.
Imports System.Data.SqlClient
Namespace Utilities
Public Class SimpleSpCreator

    Protected ProcedureName As String
    Protected sqlservice As SQLLib.Serv.ServiceBase

    Public Sub New(procedureName As String, sqlservice As SQLLib.Serv.ServiceBase)

        Me.ProcedureName = procedureName
        Me.sqlservice = sqlservice

    End Sub

    Public Overridable Sub Execute()
        Dim cmd As New System.Data.SqlClient.SqlCommand
        cmd.CommandType = System.Data.CommandType.StoredProcedure
        cmd.CommandText = Me.ProcedureName
        sqlservice.RuncmdNonquery(cmd)
    End Sub


    ''' <summary>
    ''' A timeout of -1 keeps the command's default timeout; any other value is set before the call
    ''' and reset after it returns.
    ''' </summary>
    Public Overridable Sub ExecuteWithOneparam(paramname As String, value As Object, Optional timeout As Int32 = -1)
        Dim cmd As New System.Data.SqlClient.SqlCommand
        If timeout <> -1 Then cmd.CommandTimeout = timeout

        cmd.Parameters.Add(New System.Data.SqlClient.SqlParameter(paramname, value))

        cmd.CommandType = System.Data.CommandType.StoredProcedure
        cmd.CommandText = Me.ProcedureName
        sqlservice.RuncmdNonquery(cmd)
        If timeout <> -1 Then cmd.ResetCommandTimeout()

    End Sub


End Class
End Namespace
