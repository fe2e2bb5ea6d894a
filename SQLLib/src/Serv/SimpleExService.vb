' Opens SQL Server connections and fills DataTables for a service that supplies its connection
' data once, through GetConData in the constructor. Each query opens its own connection with
' GetConnectionOpen, which returns Nothing on failure instead of throwing. RunQueryCommand
' disposes the connection afterwards. There is no error handler, so fill errors reach the caller.
Imports System.Data.SqlClient
Imports CR.Connections

Namespace Serv
Public MustInherit Class SimpleExService
    Protected _condata As IConnectionData

    ''' <summary>
    ''' Called from the base constructor, before a derived class's own initializers run.
    ''' </summary>
    Protected MustOverride Function GetConData() As IConnectionData

    Public Sub New()
        _condata = GetConData()
    End Sub

    Public Function TestConnection(cd As IConnectionData, ByRef serr As String) As Boolean
        Dim sqlcon As SqlClient.SqlConnection = Nothing
        Try
            Dim constr = GetConnectionstring(cd)
            sqlcon = New SqlClient.SqlConnection(constr)

            Using sqlcon
                sqlcon.Open()
            End Using
            Return True
        Catch ex As Exception
            serr = ex.Message
        End Try
        Return False
    End Function

    Protected Function GetConnectionstring(cd As IConnectionData) As String
        Dim conString = ""
        ' An empty server name falls back to '.', the local default instance: database db gives
        ' 'Data Source=.;Initial Catalog=db'.
        If cd.ServerName = "" Then
            conString = "Data Source=.;Initial Catalog=" & cd.Database

        Else
            conString = "Data Source=" & cd.ServerName & ";Initial Catalog=" & cd.Database

        End If

        If cd.UseWindowsAuthentication Then
            conString = conString & ";Integrated Security=True"
        Else
            conString = conString & ";Integrated Security=False"
            If cd.User_Id.Length > 0 Then
                conString = conString & ";User ID=" & cd.User_Id

            End If
            If cd.Password.Length > 0 Then
                conString = conString & ";Password=" & cd.Password
            End If
        End If
        Return conString
    End Function

    ''' <summary>
    ''' Returns an open connection that the caller must dispose, or Nothing when building or opening
    ''' it fails.
    ''' </summary>
    Public Function GetConnectionOpen() As SqlClient.SqlConnection
        Dim sqlcon As SqlClient.SqlConnection = Nothing
        Try

            Dim constr = GetConnectionstring(_condata)

            sqlcon = New SqlClient.SqlConnection(constr)

            sqlcon.Open()

        Catch ex As Exception
            If sqlcon IsNot Nothing Then
                sqlcon.Dispose()
            End If
            sqlcon = Nothing
        End Try
        Return sqlcon
    End Function

    Public Function RunQueryCommand(cmd As SqlCommand) As DataTable
        Dim sqlcon = GetConnectionOpen()
        ' Using accepts Nothing and then disposes nothing; the result is Nothing when no
        ' connection could be opened.
        Using sqlcon
            If sqlcon IsNot Nothing Then
                cmd.Connection = sqlcon
                Dim da As New SqlClient.SqlDataAdapter(cmd)
                Dim dt As New DataTable()
                cmd.GetsqlRaw()
                da.Fill(dt)
                Return dt
            End If
        End Using

        Return Nothing
    End Function



End Class
End Namespace
