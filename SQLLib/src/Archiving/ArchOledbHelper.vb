' Opens short-lived OLE DB connections to one of two SQL Server databases, the main one or the
' archive, to inspect and change their schema. Each database operation builds its connection
' string with GetOledbConStr from a Connections index and opens the connection through
' OpenOledbConnection, which may decline to open it. OLE DB errors are logged instead of thrown.
' Missing columns are handled in a fixed order: AddColumns wraps a table's columns in a tablcols,
' checkcols flags which columns exist, and CheckolumnsExistanAddNew runs generated SQL for the
' rest.
Imports CR.Logging
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports SQLLib.Serv.Errors
Imports SQLLib.Serv
Imports SQLLib.Tables

Namespace Archiving
    Public Class ArchOledbHelper
        Inherits LoggingClass

        Private Shared _inst As ArchOledbHelper

        Public Const ARCHCON As Integer = 1
        Public Const MAINCON As Integer = 0

        Private _Archreg As CR.Connections.IConnectionData


        Public EH As GarlaNoErrorHandler

        ''' <summary>
        ''' The order of the two Adds fixes the Connections mapping: index 0 (MAINCON) reads the
        ''' service's DBDetails and index 1 (ARCHCON) reads archcd. The error handler is taken from
        ''' the service.
        ''' </summary>
        Public Sub New(ByVal sb As ServiceBase, ByVal archcd As CR.Connections.IConnectionData)
            _lstCD.Add(sb.DBDetails)
            _lstCD.Add(archcd)
            _Archreg = archcd
            EH = sb.EH
        End Sub
        Public Enum Connections As Integer
            MAINCON = 0
            ARCHCON = 1
        End Enum
        Private _lstCD As New List(Of CR.Connections.IConnectionData)
        ''' <summary>
        ''' Nothing runs if the connection is not opened, and an execution error is only logged, so
        ''' the caller cannot tell whether the table was dropped.
        ''' </summary>
        Public Sub DropTable(ByVal stableName As String, ByVal index As Connections)
            Dim cmd As New OleDbCommand

            Using con As New OleDbConnection
                con.ConnectionString = GetOledbConStr(index)

                cmd.Connection = con

                If OpenOledbConnection(con) Then
                    ' Doubling each closing bracket keeps the name inside one bracketed
                    ' identifier, e.g. a]b becomes [dbo].[a]]b].
                    cmd.CommandText = " DROP TABLE [dbo].[" & Replace(stableName, "]", "]]") & "]"
                    Try


                        cmd.ExecuteNonQuery()
                    Catch ex As Exception
                        LogException("DropTable", ex)
                    End Try
                End If
            End Using

        End Sub
        ''' <summary>
        ''' The enum value is used directly as the list index, so only MAINCON and ARCHCON are
        ''' valid. Example: server S and database D with Windows authentication give
        ''' "Provider=SQLOLEDB;Data Source=S ;Initial Catalog=D;Integrated Security=SSPI"; otherwise
        ''' User ID and Password are appended, even when empty.
        ''' </summary>
        Public Function GetOledbConStr(ByVal index As Connections) As String
            Dim _cd As CR.Connections.IConnectionData
            _cd = _lstCD(index)
            Dim res As String = "Provider=SQLOLEDB;Data Source=" & _
                                _cd.ServerName & " ;Initial Catalog="
            res &= _cd.Database
            If _cd.UseWindowsAuthentication Then
                res &= ";Integrated Security=SSPI"
            Else
                res &= ";User ID=" & _cd.User_Id & _
                       ";Password=" & _cd.Password
            End If

            Return res
        End Function

        ''' <summary>
        ''' Builds a provider-less string for the archive database only, independent of _lstCD. User
        ''' ID and Password are each added only when non-empty, so SQL authentication with no
        ''' credentials ends at ";Integrated Security=False".
        ''' </summary>
        Public Function GetArchivingConStr() As String
            Dim Res As String = ""
            Res = "Data Source=" & _Archreg.ServerName & _
                ";Initial Catalog=" & _Archreg.Database
            If _Archreg.UseWindowsAuthentication Then
                Res &= ";Integrated Security=True"
            Else
                Res &= ";Integrated Security=False"
                If _Archreg.User_Id.Length > 0 Then
                    Res &= ";User ID=" & _Archreg.User_Id
                End If
                If _Archreg.Password.Length > 0 Then
                    Res &= ";Password=" & _Archreg.Password

                End If
            End If

            Return Res
        End Function

        ''' <summary>
        ''' Matches the exact name among base tables through a positional parameter. A read row
        ''' yields True; an unopened connection reaches the end without a Return and so yields
        ''' False.
        ''' </summary>
        Public Function TableExists(ByVal tableName As String, ByVal index As Connections) As Boolean
            Dim cmd As New OleDbCommand

            Using con As New OleDbConnection
                con.ConnectionString = GetOledbConStr(index)
                Try


                    If OpenOledbConnection(con) Then

                        cmd.Connection = con
                        cmd.CommandText = "SELECT TABLE_NAME"

                        cmd.CommandText &= " FROM INFORMATION_SCHEMA.TABLES"

                        cmd.CommandText &= " WHERE(TABLE_TYPE = 'BASE TABLE')" & _
                                          " AND (TABLE_NAME = ?)"

                        cmd.CommandText &= " ORDER BY TABLE_NAME ASC"
                        cmd.Parameters.AddWithValue("@TableName", If(tableName, ""))

                        Dim tdr As OleDbDataReader = cmd.ExecuteReader(Data.CommandBehavior.KeyInfo)
                        If tdr.Read Then Return True

                    End If
                Catch ex As OleDbException
                    LogException("GetMessageDataSchema", ex)
                    ' An OleDbException is logged and reported as True, so a failed lookup looks
                    ' the same as an existing table.
                    Return True
                End Try
            End Using

        End Function

        Public Function GetTables(ByVal startName As String, ByVal index As Connections) As List(Of String)

            Dim res As New List(Of String)

            Dim cmd As New OleDbCommand
            Dim con As New OleDbConnection
            Using con
                con.ConnectionString = GetOledbConStr(index)

                Try


                    If OpenOledbConnection(con) Then

                        cmd.Connection = con
                        cmd.CommandText = "SELECT TABLE_NAME"

                        cmd.CommandText &= " FROM INFORMATION_SCHEMA.TABLES"

                        cmd.CommandText &= " WHERE(TABLE_TYPE = 'BASE TABLE')" & _
                                          " AND (TABLE_NAME LIKE ?)"

                        cmd.CommandText &= " ORDER BY TABLE_NAME ASC"
                        ' The appended % makes this a prefix match, and any % or _ in startName
                        ' also act as wildcards. A Nothing startName becomes just %, which lists
                        ' every base table.
                        cmd.Parameters.AddWithValue("@StartName", startName & "%")

                        Dim tdr As OleDbDataReader = cmd.ExecuteReader(Data.CommandBehavior.KeyInfo)
                        While tdr.Read
                            res.Add(tdr(0))
                        End While
                    End If


                Catch ex As OleDbException
                    LogException("GetMessageDataSchema", ex)
                    Return Nothing
                End Try


            End Using
            Return res

        End Function
        ''' <summary>
        ''' Pairs a table name with new ColumnBuilder objects built from the caller's, so checkcols
        ''' sets its flags on these rather than on the originals.
        ''' </summary>
        Public Class tablcols


            Public Sub New(ByVal sTableName As String, ByVal lst As List(Of TableBuilder.ColumnBuilder))

                Me.sTableName = sTableName
                Dim resx As New List(Of TableBuilder.ColumnBuilder)
                Dim o As TableBuilder.ColumnBuilder
                For Each c As TableBuilder.ColumnBuilder In lst
                    o = New TableBuilder.ColumnBuilder(c, resx.Count)
                    resx.Add(o)
                Next
                Columns = resx

            End Sub
            Public sTableName As String
            Public Columns As New List(Of TableBuilder.ColumnBuilder)
            ''' <summary>
            ''' Meaningful only after checkcols has set Doesexist; builds a fresh list of the
            ''' columns still marked absent, in their original order.
            ''' </summary>
            Public ReadOnly Property ColsNotexisting() As List(Of TableBuilder.ColumnBuilder)


                Get
                    Dim res As New List(Of TableBuilder.ColumnBuilder)

                    For Each c In Columns
                        If Not c.Doesexist Then res.Add(c)
                    Next
                    Return res
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Loads the whole COLUMNS schema and filters it in memory with DataTable.Select, doubling
        ''' single quotes so a name like it's stays inside the literal. False covers absence, an
        ''' unopened connection and an OleDbException alike.
        ''' </summary>
        Public Function DoesColumnexist(ByVal tableName As String, ByVal colname As String, ByVal conindex As Connections) As Boolean
            Dim cmd As New OleDbCommand

            Using con As New OleDbConnection
                con.ConnectionString = GetOledbConStr(conindex)
                Try


                    If OpenOledbConnection(con) Then
                        Dim dt As DataTable = con.GetSchema("COLUMNS")
                        Dim filter As String = "TABLE_NAME='" & Replace(tableName, "'", "''") & "' AND COLUMN_NAME='" & Replace(colname, "'", "''") & "'"
                        If dt.Select(filter).Length > 0 Then
                            Return True
                        End If

                        Return False
                    End If
                Catch ex As OleDbException
                    LogException("GetMessageDataSchema", ex)
                    Return False
                End Try

            End Using
            Return False
        End Function

        ''' <summary>
        ''' One row per column of the dbo table, with key details requested through KeyInfo. Nothing
        ''' is returned both when the connection is not opened and after an OleDbException.
        ''' </summary>
        Public Function GetDataSchema(ByVal tableName As String, ByVal conindex As Connections) As DataTable
            Dim cmd As New OleDbCommand


            Dim tbl As DataTable = Nothing
            Using con As New OleDbConnection
                con.ConnectionString = GetOledbConStr(conindex)
                Try


                    If OpenOledbConnection(con) Then

                        cmd.Connection = con


                        cmd.CommandText = "SELECT * FROM [dbo].[" & Replace(tableName, "]", "]]") & "]"

                        Dim tdr As OleDbDataReader = cmd.ExecuteReader(Data.CommandBehavior.KeyInfo)
                        tbl = tdr.GetSchemaTable
                    End If
                Catch ex As OleDbException
                    LogException("GetMessageDataSchema", ex)
                    Return Nothing
                End Try


            End Using

            Return tbl
        End Function

        ''' <summary>
        ''' No attempt to open is made unless the error handler's WaitFORSQlOnConnect returns True.
        ''' Every failure returns False, which callers treat as "skip the work".
        ''' </summary>
        Public Function OpenOledbConnection(ByVal con As OleDbConnection) As Boolean
            If EH.WaitFORSQlOnConnect Then
                Try
                    con.Open()
                    Return True
                Catch ex As OleDbException
                    If _logger IsNot Nothing Then _logger.LogException("OpenOledbConnection", ex)
                End Try
            End If
            Return False
        End Function

        ''' <summary>
        ''' True only when the statement completed; False means the connection was not opened or an
        ''' OleDbException was logged.
        ''' </summary>
        Public Function Execute(ByVal sql As String, ByVal index As Connections, _
                                Optional ByVal Timeout As Integer = -1) As Boolean

            Dim cmd As New OleDbCommand(sql)
            Using con As New OleDbConnection
                ' -1 keeps the command's default timeout; any other value, including 0, replaces
                ' it.
                If Timeout <> -1 Then cmd.CommandTimeout = Timeout
                cmd.Connection = con
                con.ConnectionString = GetOledbConStr(index)
                Try
                    If Me.OpenOledbConnection(con) Then
                        cmd.ExecuteNonQuery()
                        Return True
                    End If
                Catch ex As OleDbException
                    LogException("GetMessageDataSchema", ex)
                End Try
            End Using
            Return False

        End Function

        ''' <summary>
        ''' Reads the COLUMNS schema once and sets Doesexist on every column of every entry by exact
        ''' table and column name. The outcome lives in those flags: the Boolean is False on every
        ''' path, and an unopened connection leaves the flags unchanged.
        ''' </summary>
        Public Function checkcols(ByVal conindex As Connections, ByVal _lstTableCols As List(Of tablcols)) As Boolean
            Dim cmd As New OleDbCommand
            Using con As New OleDbConnection
                con.ConnectionString = GetOledbConStr(conindex)
                Try


                    If OpenOledbConnection(con) Then
                        Dim dt As DataTable = con.GetSchema("COLUMNS")
                        Dim filter As String
                        For Each k In _lstTableCols
                            For Each t In k.Columns
                                filter = "TABLE_NAME='" & Replace(k.sTableName, "'", "''") & "' AND COLUMN_NAME='" & Replace(t.ColumnName, "'", "''") & "'"
                                If dt.Select(filter).Length > 0 Then
                                    t.Doesexist = True
                                Else
                                    t.Doesexist = False
                                End If
                            Next
                        Next
                    End If
                Catch ex As OleDbException
                    LogException("GetMessageDataSchema", ex)
                    Return False
                End Try

            End Using
            Return False
        End Function
        ''' <summary>
        ''' Ignores index and does not touch the database. Returns Nothing for an empty list,
        ''' otherwise a one-element list ready for CheckolumnsExistanAddNew.
        ''' </summary>
        Public Function AddColumns(ByVal sTableName As String, ByVal lst As List(Of TableBuilder.ColumnBuilder), ByVal index As Connections) As List(Of tablcols)
            Dim res As New List(Of tablcols)

            If lst.Count = 0 Then Return Nothing
            res.Add(New tablcols(sTableName, lst))

            Return res
        End Function
        ''' <summary>
        ''' checkcols must run first so ColsNotexisting reflects the database. Then one statement
        ''' from GeatAddcolssql runs per table that has absent columns; Execute's result is not
        ''' checked, so a failure leaves those columns missing silently.
        ''' </summary>
        Public Sub CheckolumnsExistanAddNew(ByVal index As Connections, ByVal lsttbcol As List(Of tablcols))
            checkcols(index, lsttbcol)
            For Each tblcol In lsttbcol
                Dim cols As List(Of TableBuilder.ColumnBuilder) = tblcol.ColsNotexisting
                If cols.Count > 0 Then
                    Dim str As String = SQLLib.Tables.TableBuilder.GeatAddcolssql(tblcol.sTableName, cols)
                    Execute(str, index)
                End If
            Next

        End Sub

    End Class
End Namespace
