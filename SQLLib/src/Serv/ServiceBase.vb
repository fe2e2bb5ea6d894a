' Builds SQL Server connection strings from IConnectionData and runs queries, schema reads,
' inserts and non-queries, each over a fresh connection. ServiceBase takes its connection data
' from GetCondata into an SQLConnectStringHolder, and its error handler from GetnewErrorhandler.
' Its database methods ask that handler whether to handle errors. If so, failures go to
' EH.HandleException and the method returns Nothing, False, 0 or -1; otherwise exceptions reach
' the caller. ServiceConTester tests arbitrary connection data.
Imports SQLLib.Tables
Imports CR.Connections
Imports SQLLib.Serv.Errors
Imports SQLLib.SqlObject
Imports SQLLib.Tables.TableBuilder

Namespace Serv
Public MustInherit Class ServiceBase
    Inherits ServiceConTester
    Implements GarlaNoErrorHandler.IConnectionTester

    ''' <summary>
    ''' By default if we are in debug mode errors would be handled on the main thread, if attached to a debugger and an error occurs the debugger is sent to the location of the error
    ''' By setting this to false in debug mode we can simulate a release environment where most (but not all) errors are handled on background threads
    ''' </summary>
    ''' <remarks></remarks>
    Public Const HANDLE_ERRS_IN_DEBUG As Boolean = True
    Public Property EH As GarlaNoErrorHandler

    Protected _sh As SQLConnectStringHolder


    ''' <summary>
    ''' If True this will trigger a debug stop if an error occurs
    ''' After having been supplied with the necessary info we can then continue processing on an exception handler thread
    ''' </summary>
    ''' <remarks></remarks>
    Public Property HANDLE_ERRORS_IN_RELEASE As Boolean = True
    Public MustOverride Function GetCondata() As IConnectionData

    ''' <summary>
    ''' OLE DB form of the same settings. With Windows authentication, server srv and database db it
    ''' yields 'Provider=SQLOLEDB;Data Source=srv ;Initial Catalog=db;Integrated Security=SSPI'.
    ''' Otherwise User ID and Password are appended even when empty, unlike SQLConnectStringHolder.
    ''' </summary>
    Public Function GetOledbConStr() As String
        Dim dbm = DBDetails
        Dim constr = "Provider=SQLOLEDB;Data Source=" & dbm.ServerName & " ;Initial Catalog="
        constr = constr & dbm.Database
        If dbm.UseWindowsAuthentication Then
            constr = constr & ";Integrated Security=SSPI"
        Else
            constr = constr & ";User ID=" & dbm.User_Id & ";Password=" & dbm.Password
        End If
        Return constr

    End Function

    Public Function OpenOledbConnection(con As Data.OleDb.OleDbConnection) As Boolean

        ' The open is only attempted when the handler's wait reports True. An OleDbException is
        ' reported to EH and gives False, while other exception types propagate.
        If EH.WaitFORSQlOnConnect() Then
            Try


                con.Open()

                Return True

            Catch ex As Data.OleDb.OleDbException
                EH.HandleException(NameOf(OpenOledbConnection), ex, False)
            End Try
        End If
        Return False
    End Function

    Public Function GetDataSchema(tableName As String) As DataTable

        Dim cmd As New Data.OleDb.OleDbCommand
        Dim result As DataTable = Nothing
        Using con As New Data.OleDb.OleDbConnection()
            con.ConnectionString = GetOledbConStr()
            Try

                If OpenOledbConnection(con) Then
                    cmd.Connection = con

                    ' Brackets the table name and doubles any ']' inside it, so 'a]b' becomes
                    ' [dbo].[a]]b]; the table is always looked up in the dbo schema.
                    cmd.CommandText = "SELECT * FROM [dbo].[" & Replace(tableName, "]", "]]") & "]"
                    ' KeyInfo makes the provider add key and base-table details to the table
                    ' GetSchemaTable returns; no rows of the result are read.
                    Dim dr = cmd.ExecuteReader(Data.CommandBehavior.KeyInfo)

                    result = dr.GetSchemaTable()
                End If

            Catch ex As Data.OleDb.OleDbException
                EH.HandleException(NameOf(GetDataSchema), ex, False)
                Return Nothing
            End Try
        End Using
        Return result
    End Function

    Public Function GetTableBuilder(tablename As String) As TableBuilder

        Dim dt = GetDataSchema(tablename)
        If dt IsNot Nothing Then
            Return New TableBuilder(tablename, dt)
        Else
            Return Nothing
        End If

    End Function




    ''' <summary>
    ''' Swaps in a new holder, so later connections and DBDetails use cd; needed when GetCondata
    ''' returned Nothing during construction.
    ''' </summary>
    Public Sub InitCondata(cd As IConnectionData)
        _sh = New SQLConnectStringHolder()
        _sh.Init(cd)

    End Sub


    ''' <summary>
    ''' GetCondata and GetnewErrorhandler are overridable and run from this base constructor, before
    ''' a derived class's field initializers and constructor body, so overrides must not depend on
    ''' them. When GetCondata returns Nothing, the holder keeps an empty connection string and
    ''' DBDetails stays Nothing until InitCondata is called.
    ''' </summary>
    Public Sub New()

        EH = GetnewErrorhandler()

        _sh = New SQLConnectStringHolder()
        Dim cd = GetCondata()
        If cd IsNot Nothing Then
            _sh.Init(cd)

        End If

        EH.SetSb(Me)
    End Sub

    ''' <summary>
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' -getting a connection doesn't check all the time it just returns sql connection parameters to connect
    ''' </remarks>
    Public ReadOnly Property Getconstring As String
        Get
            Return _sh.ConnectionString
        End Get
    End Property

    Public ReadOnly Property DBDetails As IConnectionData
        Get
            Return _sh.dbdetails
        End Get
    End Property

    Protected Overridable Function GetnewErrorhandler() As SQLLib.Serv.Errors.GarlaNoErrorHandler
        Return GarlaNoErrorHandler.Inst
    End Function

    Public Overridable ReadOnly Property ConnectionIndex As Integer
        Get
            Return 0
        End Get
    End Property

    Protected Function ShouldHandleErrors() As Boolean
        Return EH.ShouldHandleErrors()
    End Function

    ''' <summary>
    ''' Tests the stored settings by opening and disposing one connection. On failure the exception
    ''' message goes into serr and False is returned; serr is left unchanged on success.
    ''' </summary>
    Public Function TestConnection(ByRef serr As String) As Boolean Implements GarlaNoErrorHandler.IConnectionTester.TestConnection
        Dim sqlcon As SqlClient.SqlConnection = Nothing
        Try
            Dim constr As String = _sh.ConnectionString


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

    Public Property Logger() As CR.Logging.ALogBase
        Get
            Return EH.Logger
        End Get
        Set(value As CR.Logging.ALogBase)
            EH.Logger = value
        End Set
    End Property


    ''' <summary>
    ''' Chooses the path per call. The handling variant reports failures to EH and returns Nothing;
    ''' the other lets exceptions from opening or filling reach the caller. sqldata is passed on so
    ''' a failed open can be recorded in it.
    ''' </summary>
    Public Function GetDataTableFromCommand(cmd As SqlClient.SqlCommand, sqldata As JoinInfo) As DataTable

        If ShouldHandleErrors() Then
            Return GetdtfromCommandHandleerr(cmd, sqldata)
        Else
            Return GetdtfromCommandWitherr(cmd, sqldata)
        End If

    End Function


    Protected Overridable Function GetdtfromCommandHandleerr(cmd As SqlClient.SqlCommand, sqldata As JoinInfo) As DataTable
        Using sqlcon As New SqlClient.SqlConnection()
            If GetConnectionOpen(sqlcon, sqldata) = True Then
                cmd.Connection = sqlcon

                Dim da As New SqlClient.SqlDataAdapter(cmd)
                Dim dt As New DataTable()
                Try
                    cmd.GetsqlRaw()
                    da.Fill(dt)
                    EH.SqlExecutedOK()
                    Return dt
                Catch ex As Exception
                    EH.HandleException("error data fill", ex, False)

                End Try
            End If
        End Using
        Return Nothing
    End Function

    Protected Function GetdtfromCommandWitherr(cmd As SqlClient.SqlCommand, sqldata As JoinInfo) As DataTable
        Using sqlcon As New SqlClient.SqlConnection()
            If GetConnectionOpen(sqlcon, sqldata) = True Then
                cmd.Connection = sqlcon

                Dim da As New SqlClient.SqlDataAdapter(cmd)
                Dim dt As New DataTable()

                da.Fill(dt)
                EH.SqlExecutedOK()
                Return dt
            End If
        End Using
        Return Nothing
    End Function


    Protected Overridable ReadOnly Property Name As String

        Get
            Return Me.GetType.Name
        End Get
    End Property


    ''' <summary>
    ''' opens a connection using supplied sql con
    ''' </summary>
    ''' <param name="con"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Public Overridable Function GetConnectionOpen(con As SqlClient.SqlConnection, Optional sqldata As JoinInfo = Nothing) As Boolean


        ' Waits on the handler before every open; unlike OpenOledbConnection, the wait's result is
        ' ignored and the open is always attempted. In handling mode a failure is stored in
        ' sqldata.Ex when given, reported to EH with True as the last argument, and turned into
        ' False. Otherwise the method returns True or throws.
        EH.WaitFORSQlOnConnect()
        Dim location = ""
        If Me.ShouldHandleErrors() Then


            Try
                con.ConnectionString = _sh.ConnectionString
                con.Open()
                EH.ConnectionOpenOK()
                Return True
            Catch ex As Exception
                If sqldata IsNot Nothing Then
                    sqldata.Ex = ex
                End If
                EH.HandleException(Name & " error opening connection " & location, ex, True)

            End Try
        Else
            con.ConnectionString = _sh.ConnectionString
            con.Open()
            EH.ConnectionOpenOK()
            Return True

        End If

        Return False

    End Function

    ''' <summary>
    ''' True for any non-negative row count. The Runcmd methods turn ExecuteNonQuery's -1 into 0, so
    ''' an UPDATE touching no rows still gives True. Only a failed open or a handled exception (-1)
    ''' gives False.
    ''' </summary>
    Public Function PerformsqlNonquery(sql As String) As Boolean
        Dim cmd As New SqlClient.SqlCommand(sql)
        Return RuncmdNonquery(cmd) >= 0
    End Function

    Public Function GetDataTableFromJoin(jo As JoinInfo) As DataTable

        ' The join info both builds the command and is passed on, so a connection failure is
        ' recorded in jo.Ex.
        Dim cmd As SqlClient.SqlCommand = jo.GetCommand("")

        If ShouldHandleErrors() Then
            Return GetdtfromCommandHandleerr(cmd, jo)
        Else
            Return GetdtfromCommandWitherr(cmd, jo)
        End If
    End Function

    Public Function GetDataTableFromCommand(cmd As SqlClient.SqlCommand) As DataTable

        If ShouldHandleErrors() Then
            Return GetdtfromCommandHandleerr(cmd, Nothing)
        Else
            Return GetdtfromCommandWitherr(cmd, Nothing)
        End If
    End Function
    Public Function GetDataTableFromsql(sql As String) As DataTable
        Dim cmd As New SqlClient.SqlCommand(sql)

        If ShouldHandleErrors() Then
            Return GetdtfromCommandHandleerr(cmd, Nothing)
        Else
            Return GetdtfromCommandWitherr(cmd, Nothing)
        End If
    End Function

    Public Function AllowOpenConnection() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Counts INFORMATION_SCHEMA.TABLES rows with that name in any schema, doubling single quotes
    ''' so O'Brien becomes 'O''Brien'. A count above zero means a table or view of that name exists.
    ''' </summary>
    Protected Overridable Function Getfindtablesql(tablename As String) As String

        Dim cmdText = "Select COUNT(*)"
        cmdText = cmdText & " From [INFORMATION_SCHEMA].[TABLES]"
        cmdText = cmdText & " Where TABLE_NAME = '" & Replace(tablename, "'", "''") & "'"
        Return cmdText
    End Function

    Public Overridable ReadOnly Property SQLServiceName As String
        Get
            Dim ii = TryCast(DBDetails, IConnectionDataIndexandSQLSVName)
            If ii IsNot Nothing Then
                Return ii.SQLServiceName
            End If
            Return ""
        End Get
    End Property


    Public Function InsertRows(dt As DataTable, bgetPrimaryKey As Boolean) As Integer
        Using sqlcon As New SqlClient.SqlConnection
            If GetConnectionOpen(sqlcon) Then
                Dim adapter As New SqlClient.SqlDataAdapter

                Dim sqlText As String = ColumnBuilder.GetAddnewSQL(dt, bgetPrimaryKey)

                adapter.InsertCommand = New SqlClient.SqlCommand(sqlText, sqlcon)
                ColumnBuilder.AddParameters(dt, adapter.InsertCommand, bgetPrimaryKey)
                ' OutputParameters copies the values of any output parameters on the insert
                ' command back into each inserted row, which is how a generated key can reach the
                ' DataTable when bgetPrimaryKey is True.
                adapter.InsertCommand.UpdatedRowSource = System.Data.UpdateRowSource.OutputParameters
                Return UpdateAdapter(adapter, dt)
            End If
        End Using
        Return 0
    End Function

    Public Function BatchInsert(dt As DataTable, Optional batchSize As Integer = -1, Optional conindex As Integer = 0) As Integer

        ' -1 means one batch for the whole table: 250 rows give UpdateBatchSize 250.
        If batchSize = -1 Then
            batchSize = dt.Rows.Count
        End If


        Using sqlcon As New SqlClient.SqlConnection
            If Not GetConnectionOpen(sqlcon) Then
                Return 0
            End If
            Dim adapter As New SqlClient.SqlDataAdapter

            Dim sqlText As String = ColumnBuilder.GetAddnewSQL(dt, False)

            adapter.InsertCommand = New SqlClient.SqlCommand(sqlText, sqlcon)
            ColumnBuilder.AddParameters(dt, adapter.InsertCommand, False)
            adapter.InsertCommand.UpdatedRowSource = System.Data.UpdateRowSource.None
            adapter.UpdateBatchSize = batchSize
            Return UpdateAdapter(adapter, dt)
        End Using

    End Function

    Public Shared Sub AddParameters(dt As DataTable, cmd As SqlClient.SqlCommand)
        For Each col As DataColumn In dt.Columns
            Dim param As New SqlClient.SqlParameter()
            param.ParameterName = "@" & col.ColumnName
            param.SourceColumn = col.ColumnName
            cmd.Parameters.Add(param)
        Next
    End Sub

    ''' <summary>
    ''' Update runs the insert command for each row in the Added state and returns how many rows it
    ''' changed. In handling mode a failure is reported to EH and gives 0; otherwise it is rethrown.
    ''' </summary>
    Public Function UpdateAdapter(adapter As SqlClient.SqlDataAdapter, dt As DataTable) As Integer
        Try
            Return adapter.Update(dt)
        Catch ex As Exception
            If ShouldHandleErrors() Then
                EH.HandleException("Error on UpdateAdapter", ex, False)
            Else
                Throw ex
            End If
            Return 0
        End Try
    End Function


    Protected Shadows Function RuncmdhandleErr(cmd As SqlClient.SqlCommand) As Integer
        Dim rows As Integer = -1
        Using sqlcon As New SqlClient.SqlConnection
            If GetConnectionOpen(sqlcon) Then
                cmd.Connection = sqlcon
                Try
                    rows = cmd.ExecuteNonQuery()
                    EH.SqlExecutedOK()
                    ' ExecuteNonQuery gives -1 for statements that report no row count, such as
                    ' DDL or under SET NOCOUNT ON. Mapping it to 0 keeps -1 free to mean failure.
                    If rows = -1 Then
                        rows = 0
                    End If
                    Return rows
                Catch ex As Exception

                    EH.HandleException("Error on non query", ex, False)
                    Return -1

                End Try
            End If
        End Using
        Return rows

    End Function

    Protected Function RuncmdwithErr(cmd As SqlClient.SqlCommand) As Integer
        Dim rows As Integer = -1
        Using sqlcon As New SqlClient.SqlConnection
            If GetConnectionOpen(sqlcon) Then
                cmd.Connection = sqlcon
                Try
                    rows = cmd.ExecuteNonQuery()
                    EH.SqlExecutedOK()
                    If rows = -1 Then
                        rows = 0
                    End If
                    Return rows
                Catch ex As Exception
                    Throw ex

                End Try
            End If
        End Using
        Return rows

    End Function
    Public Function RuncmdNonquery(cmd As SqlClient.SqlCommand) As Integer

        If ShouldHandleErrors() Then
            Return RuncmdhandleErr(cmd)
        Else
            Return RuncmdwithErr(cmd)
        End If
    End Function


End Class

Public Class ServiceConTester
    ''' <summary>
    ''' Tests connection data that need not belong to any service. It builds its own holder from
    ''' Condata, opens and closes one connection, and on failure writes the exception message to
    ''' serr. ServiceBase adds an overload that tests its stored settings.
    ''' </summary>
    Public Overridable Function TestConnection(Condata As IConnectionData, ByRef serr As String) As Boolean
        Dim cs As SQLConnectStringHolder = New SQLConnectStringHolder()
        cs.Init(Condata)
        Try

            Dim constr As String = cs.ConnectionString
            Dim sqlcon As New SqlClient.SqlConnection(constr)

            sqlcon.Open()
            sqlcon.Close()

            Return True
        Catch ex As Exception
            serr = ex.Message
        End Try
        Return False
    End Function
End Class

Public Class SQLConnectStringHolder
    Implements IConnectStringHolder

    Private _ConnectionString As String = ""
    Private _dbdetails As CR.Connections.IConnectionData


    ''' <summary>
    ''' Builds the SqlClient string and keeps the data for DBDetails. For SQL authentication, User
    ''' ID and Password are added only when non-empty, so both must not be Nothing. Server srv,
    ''' database db, user u and no password give 'Data Source=srv;Initial Catalog=db;Integrated
    ''' Security=False;User ID=u'.
    ''' </summary>
    Public Sub Init(dbdetails As CR.Connections.IConnectionData) Implements IConnectStringHolder.Init

        _dbdetails = dbdetails


        _ConnectionString = "Data Source=" & dbdetails.ServerName & ";Initial Catalog=" & dbdetails.Database
        If dbdetails.UseWindowsAuthentication Then
            _ConnectionString = _ConnectionString & ";Integrated Security=True"
        Else
            _ConnectionString = _ConnectionString & ";Integrated Security=False"
            If dbdetails.User_Id.Length > 0 Then
                _ConnectionString = _ConnectionString & ";User ID=" & dbdetails.User_Id

            End If
            If dbdetails.Password.Length > 0 Then
                _ConnectionString = _ConnectionString & ";Password=" & dbdetails.Password
            End If
        End If

    End Sub

    Public ReadOnly Property ConnectionString As String Implements IConnectStringHolder.ConnectionString
        Get
            Return _ConnectionString
        End Get
    End Property

    Public ReadOnly Property dbdetails As IConnectionData Implements IConnectStringHolder.dbdetails
        Get
            Return _dbdetails
        End Get
    End Property

End Class
End Namespace
