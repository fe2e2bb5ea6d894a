Imports System.Data.SqlClient
Imports SQLLib.ObjectBased

Namespace Serv
''' <summary>
''' SimpleExService is the IBPSQLService that DBFGen/BPQuery run their commands through: connections come
''' from its own connection data, and a command without a connection gets one of its own.
''' </summary>
Partial Public Class SimpleExService
    Implements IBPSQLService

    ''' <summary>
    ''' Pairs a connection with whether it opened.
    ''' </summary>
    Private Class ConOpen
        Implements IConOpen
        Public Property con As SqlConnection Implements IConOpen.con
        Public Property ConnectedOk As Boolean Implements IConOpen.ConnectedOk
    End Class

    Public Function OpenConnection() As IConOpen Implements IBPSQLService.OpenConnection
        Dim sqlcon = GetConnectionOpen()
        ' ConnectedOk is False when GetConnectionOpen gives Nothing or a connection not in the
        ' Open state; the connection is returned either way.
        Return New ConOpen With {.con = sqlcon, .ConnectedOk = sqlcon IsNot Nothing AndAlso sqlcon.State = ConnectionState.Open}
    End Function

    Public Function Openexisting(sqlCon As SqlConnection) As IConOpen Implements IBPSQLService.Openexisting
        ' An open connection is reused untouched; a closed one first gets the connection string
        ' from _condata, and a failed Open throws, so ConnectedOk is True on every return.
        If sqlCon.State <> ConnectionState.Open Then
            sqlCon.ConnectionString = GetConnectionstring(_condata)
            sqlCon.Open()
        End If
        Return New ConOpen With {.con = sqlCon, .ConnectedOk = True}
    End Function

    Public Function GetDataTable(cmd As SqlCommand, Optional con As SqlConnection = Nothing) As DataTable Implements IBPSQLService.GetDataTable
        ' With no connection, RunQueryCommand runs the query; otherwise the adapter fills a new
        ' table on the given connection.
        If con Is Nothing Then Return RunQueryCommand(cmd)
        cmd.Connection = con
        Dim dt As New DataTable()
        Using da As New SqlDataAdapter(cmd)
            da.Fill(dt)
        End Using
        Return dt
    End Function

    Public Function ExecuteScalar(cmd As SqlCommand) As Object Implements IBPSQLService.ExecuteScalar
        ' A command with its own connection runs on it; otherwise one is opened for this call and
        ' disposed when the Using block ends.
        If cmd.Connection IsNot Nothing Then Return cmd.ExecuteScalar()
        Using sqlcon = Openexisting(New SqlConnection()).con
            cmd.Connection = sqlcon
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Sub ExecuteCommand(cmd As SqlCommand) Implements IBPSQLService.ExecuteCommand
        ' Same split as ExecuteScalar.
        If cmd.Connection IsNot Nothing Then cmd.ExecuteNonQuery() : Return
        Using sqlcon = Openexisting(New SqlConnection()).con
            cmd.Connection = sqlcon
            cmd.ExecuteNonQuery()
        End Using
    End Sub
End Class
End Namespace
