' Provides a generic base class that queries, saves and deletes SqlObject rows of type t over
' SqlClient, and adds missing columns to existing tables. Reads describe the query with a
' JoinInfo, build a SqlCommand from it, fill a DataTable and turn that table into objects, lists,
' hashtables or dictionaries. Nearly every public operation first asks ShouldHandleErrors and then
' takes one of two paths. One path reports exceptions through SQLLib.EH.HandleException and
' returns Nothing, False or an empty collection. The other lets exceptions reach the caller.
' Subclasses shape the shared queries through the overridable GetNewJoin, AddToGetAll and
' AddtoCommandtext hooks.
Imports System.Data.SqlClient
Imports SQLLib.Tables
Imports CR


Namespace Serv
''' <summary>
''' t must have a parameterless constructor, because many methods create a throwaway instance of t
''' only to get its JoinInfo or table name.
''' </summary>
Public MustInherit Class SQLService(Of t As {New, SqlObject})
    Inherits ServiceBase
    Implements IService(Of t)
    ''' <summary>
    ''' check if the column exists - if not add it - for table 'upgrades'
    ''' </summary>
    ''' <param name="cb"></param>
    ''' <param name="serr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckColumnAdd(cb As TableBuilder.ColumnBuilder, ByRef serr As String) As Boolean
        ' The schema query returns a single count. Zero means the column is missing and gets
        ' added, and any other count counts as already present. No rows at all (or a failed query) is reported through
        ' serr and returns False.
        Dim slq As String = CheckColumnExistsql(cb.Parent.TableName, cb.ColumnName)
        ' The count from the INFORMATION_SCHEMA query arrives as the first cell of the first row.
        Dim dt As DataTable = GetDataTableFromsql(slq)
        If dt IsNot Nothing AndAlso (dt.Rows.Count > 0) Then
            ' The cell is an Object compared late-bound with 0. For example, a count of 1 returns
            ' True and leaves the table unchanged.
            If (dt.Rows(0)(0) = 0) Then
                Return Addcolumn(cb, serr)
            Else
                Return True
            End If
        Else
            serr = "no rows returned querying schema " & cb.Parent.TableName
            Return False
        End If

    End Function
    ''' <summary>
    ''' build the addcolumn query for a columnbuilder
    ''' </summary>
    ''' <param name="cb"></param>
    ''' <param name="serr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function Addcolumn(cb As TableBuilder.ColumnBuilder, ByRef serr As String) As Boolean
        ' For example, table Orders with a nullable VarChar column Note of size 50 gives "ALTER
        ' TABLE [dbo].[Orders] ADD Note varchar( 50)  NULL".
        Dim sql As String = "ALTER TABLE [dbo].[" & cb.Parent.TableName & "] ADD " & cb.ColumnName
        ' A unique-id column ignores ColumnType, Size and Allownull and is always added as NOT
        ' NULL uniqueidentifier.
        If (cb.isuniqueid = True) Then
            sql &= " uniqueidentifier"
            sql &= " NOT NULL"
        Else
            If (cb.ColumnType = SqlDbType.VarChar) Then
                sql &= " varchar( " & cb.Size & ") "
            ElseIf (cb.ColumnType = SqlDbType.Binary) Then
                sql &= " Binary( " & cb.Size & ") "
            ElseIf cb.ColumnType = SqlDbType.NVarChar OrElse cb.ColumnType = SqlDbType.Char OrElse cb.ColumnType = SqlDbType.NChar OrElse cb.ColumnType = SqlDbType.VarBinary Then
                ' The enum name is used as the SQL type name, so NVarChar with size 100 becomes
                ' "NVarChar( 100) ".
                sql &= " " & cb.ColumnType.ToString & "( " & cb.Size & ") "
            Else
                ' Types without a size, such as Int, are written by their enum name alone, giving
                ' " Int ".
                sql &= " " & cb.ColumnType.ToString & " "
            End If
            If (cb.Allownull = True) Then
                sql &= " NULL"
            Else
                sql &= " NOT NULL"
            End If
        End If

        Dim ok As Boolean = PerformsqlNonquery(sql)
        If (ok) Then
            ' The default constraint is a second statement named DF_<table>_<column>, sent only
            ' after the column was added. If it fails, the method returns False, but the column
            ' stays in the table.
            If Not cb.defaultval Is Nothing Then
                sql = " ALTER TABLE [dbo].[" & cb.Parent.TableName & "] ADD  CONSTRAINT [DF_" & cb.Parent.TableName & "_" & cb.ColumnName & "]"
                sql &= "DEFAULT ((" & cb.defaultval.ToString & ")) FOR [" & cb.ColumnName & "]"
                ok = PerformsqlNonquery(sql)
                If (ok = False) Then
                    serr = "default value not set"
                End If
            End If

        Else
            serr = "alter table query failed"
        End If
        Return ok
    End Function
    ''' <summary>
    ''' check if the column exists - if not return empty
    ''' </summary>
    ''' <param name="tablename"></param>
    ''' <param name="column"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckColumnExistsql(tablename As String, column As String) As String
        ' Single quotes in either name are doubled so each stays inside its string literal, for
        ' example O'Brien becomes 'O''Brien'. The query yields one count row: 0 when the column is
        ' absent and 1 when it is present.
        Dim sql As String = "Select COUNT(*)" _
             & " From [INFORMATION_SCHEMA].[COLUMNS]" _
             & " Where TABLE_NAME = '" & Replace(tablename, "'", "''") & "'" _
             & " AND COLUMN_NAME = '" & Replace(column, "'", "''") & "'"


        Return sql
    End Function

    ''' <summary>
    ''' Only the error-handling path uses the caller's connection. The other path opens and disposes
    ''' its own connection in GetDataTableWithErr, so con is left untouched there.
    ''' </summary>
    Public Function GetdataTableFrom(con As SqlConnection, sqldata As SqlObject.JoinInfo) As DataTable
        If (ShouldHandleErrors()) Then
            Return GetDataTableHandlerror(con, sqldata)
        Else
            Return GetDataTableWithErr(sqldata)
        End If
    End Function

    ''' <summary>
    ''' This version has no Try, so failures in GetSQL or GetCommand reach the caller. It returns
    ''' Nothing only when GetConnectionOpen reports False.
    ''' </summary>
    Protected Overridable Function GetCommandwitherr(con As SqlConnection, sqldata As SqlObject.JoinInfo) As SqlCommand
        Dim sn As String = ""
        Dim cmd As SqlCommand = Nothing
        ' The SQL text must be produced first, because GetCommand builds the command from that
        ' text.
        sn = sqldata.GetSQL()
        cmd = sqldata.GetCommand(sn)
        If (GetConnectionOpen(con, sqldata) = True) Then
            cmd.Connection = con
            Return cmd
        Else
            Return Nothing
        End If


    End Function
    ''' <summary>
    ''' Each failure is stored on sqldata.Ex so the caller can inspect it on the JoinInfo, then it
    ''' is reported and Nothing is returned.
    ''' </summary>
    Private Function GetCommandHandleError(con As SqlConnection, sqldata As SqlObject.JoinInfo) As SqlCommand
        Dim sn As String = ""
        Dim cmd As SqlCommand = Nothing
        Try
            sn = sqldata.GetSQL()
        Catch ex As Exception
            ' The null check matters: a Nothing sqldata makes GetSQL throw, and without the guard,
            ' setting Ex would throw a second time inside the Catch.
            If Not sqldata Is Nothing Then sqldata.Ex = ex
            SQLLib.EH.HandleException("error building sql", ex, False)
            Return Nothing
        End Try
        Try
            cmd = sqldata.GetCommand(sn)
        Catch ex As Exception
            If Not sqldata Is Nothing Then sqldata.Ex = ex
            SQLLib.EH.HandleException("error building command", ex, False)
            Return Nothing
        End Try


        If (GetConnectionOpen(con, sqldata) = True) Then
            cmd.Connection = con
            Return cmd
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' The result is Nothing when the command could not be built or the connection did not open.
    ''' Otherwise GetdtfromCommandHandleerr gives the result.
    ''' </summary>
    Private Function GetDataTableHandlerror(con As SqlConnection, sqldata As SqlObject.JoinInfo) As DataTable
        Dim cmd As SqlCommand = GetCommandHandleError(con, sqldata)
        If (cmd Is Nothing = False) Then
            Return GetdtfromCommandHandleerr(cmd, sqldata)
        Else
            Return Nothing

        End If
    End Function
    ''' <summary>
    ''' The connection is created here, so it is disposed when the Using block ends, including after
    ''' the early Return dt. Fill exceptions propagate.
    ''' </summary>
    Protected Overridable Function GetDataTableWithErr(sqldata As SqlObject.JoinInfo) As DataTable
        Using con As New SqlConnection
            Dim cmd As SqlCommand = GetCommandwitherr(con, sqldata)
            If (cmd Is Nothing = False) Then
                CommandExtensions.GetsqlRaw(cmd)
                Dim da As SqlDataAdapter = New SqlDataAdapter(cmd)
                Dim dt As DataTable = New DataTable

                da.Fill(dt)
                Return dt
            End If

        End Using
        Return Nothing
    End Function
    ''' <summary>
    ''' get one with no error handling
    ''' </summary>
    ''' <param name="dt"></param>
    ''' <param name="join"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function lgetoneWithErr(dt As DataTable, join As SqlObject.JoinInfo) As t
        ' The whole result is built into a list and only the first element is kept. The untyped
        ' IList element is converted to t on return.
        Dim lst As IList = join.CreatenewList()
        lst = join.BuildList(dt, lst)
        If (lst.Count > 0) Then
            Return lst(0)
        Else
            Return Nothing

        End If
    End Function
    ''' <summary>
    ''' Any build exception is reported and swallowed. A caller then gets Nothing, the same result
    ''' as an empty query.
    ''' </summary>
    Private Function lgetoneHandleErr(dt As DataTable, join As SqlObject.JoinInfo) As t
        Try
            Dim lst As IList = join.CreatenewList()
            lst = join.BuildList(dt, lst)
            If (lst.Count > 0) Then
                Return lst(0)
            End If
        Catch ex As Exception
            SQLLib.EH.HandleException("error on build ", ex, False)

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' isdbfail is only ever set to True, when no DataTable came back. The caller must initialise
    ''' it to False. An empty result still leaves it unchanged and returns Nothing.
    ''' </summary>
    Public Function GetOnecheckdbfail(ji As SqlObject.JoinInfo, ByRef isdbfail As Boolean) As t Implements IService(Of t).GetOnecheckdbfail
        Using con As New SqlConnection

            Dim dt As DataTable = GetdataTableFrom(con, ji.GetMe)
            If (dt Is Nothing) Then
                isdbfail = True
                Return Nothing
            End If
            If (ShouldHandleErrors()) Then
                Return lgetoneHandleErr(dt, ji)
            Else
                Return lgetoneWithErr(dt, ji)
            End If

        End Using
    End Function

    ''' <summary>
    ''' This works the same way as GetOnecheckdbfail, but it is not bound to the interface. The
    ''' parameterless overload reaches the interface through this method.
    ''' </summary>
    Public Function GetOneCheckerr(ji As SqlObject.JoinInfo, ByRef hasDBerr As Boolean) As t
        Using con As New SqlConnection

            Dim dt As DataTable = GetdataTableFrom(con, ji.GetMe)
            If (dt Is Nothing) Then
                hasDBerr = True
                Return Nothing
            End If
            If (ShouldHandleErrors()) Then
                Return lgetoneHandleErr(dt, ji)
            Else
                Return lgetoneWithErr(dt, ji)
            End If

        End Using
    End Function
    ''' <summary>
    ''' get one record with the join info given
    ''' join can be the maximum of usable fields - to minimise returned columns unnecessarily
    ''' </summary>
    ''' <param name="ji"></param>
    ''' <returns></returns>
    Public Function GetOne(ji As SqlObject.JoinInfo) As t Implements IService(Of t).GetOne
        ' The local connection is only used on the error-handling path. A Nothing result means
        ' either a failed query or no matching row.
        Using con As New SqlConnection

            Dim dt As DataTable = GetdataTableFrom(con, ji.GetMe)
            If (dt Is Nothing) Then
                Return Nothing
            End If
            If (ShouldHandleErrors()) Then
                Return lgetoneHandleErr(dt, ji)
            Else
                Return lgetoneWithErr(dt, ji)
            End If

        End Using
    End Function
    ''' <summary>
    ''' This filters the default join on prop equal to the parent object and returns the first
    ''' matching row, or Nothing.
    ''' </summary>
    Public Function GetOneByParent(prop As String, parent As SqlObject) As t Implements IService(Of t).GetOneByParent
        Dim ji As SqlObject.JoinInfo = GetNewJoin()
        ji.Where(prop, parent)
        Return GetOne(ji.GetMe)
    End Function
    ''' <summary>
    ''' This adds an inner join on prop but no filter, so the result is the first row of the joined
    ''' query. Rows with no matching parent are dropped by the inner join.
    ''' </summary>
    Public Function GetOneandParents(prop As String) As t Implements IService(Of t).GetOneandParents
        Dim tobj As New t
        Dim ji As SqlObject.JoinInfo = tobj.SqlData()
        ji.InnerJoin(prop)
        Return GetOne(ji.GetMe)
    End Function

    ''' <summary>
    ''' get one record with the join info given
    ''' join can be the maximum of usable fields - to minimise returned columns unnecessarily
    ''' </summary>
    ''' <returns></returns>
    Public Overridable Function GetOne() As t Implements IService(Of t).GetOne

        ' The join comes from the overridable GetNewJoin, so an override changes what this
        ' returns. With no filter or ordering, the first row returned by the database is used.
        Dim ji As SqlObject.JoinInfo = GetNewJoin()

        Return GetOne(ji.GetMe)

    End Function

    Public Function GetOneCheckerr(ByRef hasDBerr As Boolean) As t Implements IService(Of t).GetOneCheckerr
        Dim ji As SqlObject.JoinInfo = GetNewJoin()
        Return GetOneCheckerr(ji.GetMe, hasDBerr)
    End Function

    ''' <summary>
    ''' c must be t or a subclass of t, so the typed JoinInfo still describes objects this service
    ''' can return.
    ''' </summary>
    Protected Function GetNewJoin(Of c As {t, New})() As SqlObject.JoinInfo(Of c)
        Dim tobj As New c
        Return tobj.SqlData(Of c)()
    End Function
    ''' <summary>
    ''' get the joininfo for another object type
    ''' </summary>
    ''' <typeparam name="c"></typeparam>
    ''' <returns></returns>
    Protected Function GetNonInheritedJoin(Of c As {SqlObject, New})() As SqlObject.JoinInfo(Of c)
        ' Unlike GetNewJoin(Of c), c is only required to be a SqlObject, so this builds joins for
        ' types unrelated to t.
        Dim tobj As New c
        Return tobj.SqlData(Of c)()
    End Function
    Public Sub New()
        MyBase.New()
    End Sub
#Region "dictionary methods"
    Public Function GetIDDict_All(Of c)() As Dictionary(Of c, t) Implements IService(Of t).GetIDDict_All
        ' All rows of t are loaded through GetAllOf, including its AddToGetAll hook, and keyed
        ' into a dictionary by dictionaryExtensions.
        Return dictionaryExtensions.GetIDDictionary(Of t, c)(GetAllOf(Of t)())

    End Function
#End Region
    ''' <summary>
    ''' check if the table exists
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DoesTableExist() As Boolean
        ' A fresh t instance gives the table name. The table is reported as existing only when the
        ' query returns a first cell greater than 0.
        Dim tobj As New t
        Dim s As String = tobj.GetTableName

        Dim stsql As String = Getfindtablesql(s)

        Dim dt As DataTable = GetDataTableFromsql(stsql)
        If dt IsNot Nothing AndAlso (dt.Rows.Count > 0) AndAlso (dt.Rows(0)(0) > 0) Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Function GetTableRowcount() As Integer Implements IService(Of t).GetTableRowcount
        Dim tobj As New t
        Dim s As String = tobj.GetTableName
        Return GetTableRowcount(s)
    End Function
    ''' <summary>
    ''' For example, count 5 returns the five rows with the lowest primary keys.
    ''' </summary>
    Public Function GetEarliest(count As Integer) As List(Of t) Implements IService(Of t).GetEarliest
        Dim jn As SqlObject.JoinInfo = GetNewJoin()
        jn.Top(count)
        jn.OrderAscending("PrimaryKey")
        Return GetListFromQuery(jn.GetMe)
    End Function

    Public Function GetTableRowcount(tablename As String) As Integer Implements IService(Of t).GetTableRowcount
        ' The table name is put into the SQL text as given, without brackets.
        Dim s As String = "select  count(*) FROM " & tablename
        Dim dt As DataTable = GetDataTableFromsql(s)
        If Not dt Is Nothing Then
            If (dt.Rows.Count > 0) Then
                Return dt.Rows(0)(0)
            End If
        End If
        ' -1 signals that the query failed or returned no rows, so it is never confused with a
        ' real count of 0.
        Return -1
    End Function

    ''' <summary>
    ''' Both Copy and GetClone hand the work to the TWMHolder.Inst singleton.
    ''' </summary>
    Public Sub Copy(sourceobj As t, targetobj As t) Implements IService(Of t).Copy
        TWMHolder.Inst.DBCopyToTarget(sourceobj, targetobj)
    End Sub
    Public Function GetClone(obj As t) As Object Implements IService(Of t).GetClone
        Return TWMHolder.Inst.DBCloneobject(obj)
    End Function
#Region "Getlist"
    ''' <summary>
    ''' get a list of objects from the given Joininfo
    ''' this one for selecting custom fields
    ''' </summary>
    ''' <param name="sqldata"></param>
    ''' <returns></returns>
    Public Function GetListFromQuery(Of c)(sqldata As SqlObject.JoinInfo) As List(Of c)
        ' On a failed query the empty list created here is returned. If BuildList fails on the
        ' error-handling path, its assignment is skipped, so lst still holds the list created
        ' here.
        Dim lst As New List(Of c)
        Using con As New SqlConnection
            Dim dt As DataTable = GetdataTableFrom(con, sqldata)
            If dt Is Nothing Then Return lst
            If (ShouldHandleErrors()) Then
                Try
                    lst = sqldata.BuildList(dt, lst)
                Catch ex As Exception
                    SQLLib.EH.HandleException("error on build", ex, False)
                End Try
            Else
                lst = sqldata.BuildList(dt, lst)
            End If

        End Using
        Return lst

    End Function
    Public Overridable Function GetListFromQuery(sqldata As SqlObject.JoinInfo) As IList
        ' CreatenewList gives a list typed for the JoinInfo's object type. BuildList fills it from
        ' the DataTable.
        Dim lst As IList = sqldata.CreatenewList()
        Using con As New SqlConnection
            Dim dt As DataTable = GetdataTableFrom(con, sqldata)
            If dt Is Nothing Then Return lst
            If (ShouldHandleErrors()) Then
                Try
                    lst = sqldata.BuildList(dt, lst)
                    ' sqldata.Ex is cleared on success and set on failure, so the JoinInfo records
                    ' the result of its last build. The generic overload above does not touch Ex.
                    sqldata.Ex = Nothing
                Catch ex As Exception
                    If Not sqldata Is Nothing Then sqldata.Ex = ex
                    SQLLib.EH.HandleException("error on build", ex, False)
                End Try
            Else
                lst = sqldata.BuildList(dt, lst)
            End If

        End Using
        Return lst

    End Function
    ''' <summary>
    ''' This loads every row from the default join as a Hashtable. The key and value layout is
    ''' decided by JoinInfo.BuildHashTable.
    ''' </summary>
    Public Overridable Function GetAllHashTable() As Hashtable Implements IService(Of t).GetAllHashTable
        Dim jn As SqlObject.JoinInfo = GetNewJoin()
        Return GetHashTableFromQuery(jn.GetMe)

    End Function
    Public Function GetHashTableFromQuery(sqldata As SqlObject.JoinInfo) As Hashtable
        Dim ht As Hashtable = New Hashtable
        Using con As New SqlConnection
            Dim dt As DataTable = GetdataTableFrom(con, sqldata)
            ' An empty Hashtable is returned both when the query fails and when it finds no rows.
            If dt Is Nothing Then Return ht
            If (ShouldHandleErrors()) Then
                Try
                    ht = sqldata.BuildHashTable(dt)
                Catch ex As Exception
                    SQLLib.EH.HandleException("error on build", ex, False)
                End Try
            Else
                ht = sqldata.BuildHashTable(dt)
            End If

        End Using
        Return ht

    End Function

    ''' <summary>
    ''' This always uses GetDataTableWithErr, whatever ShouldHandleErrors says. Every exception from
    ''' the query or the build ends up in the Catch. It is reported, its message goes to serr, and
    ''' Nothing is returned.
    ''' </summary>
    Public Function GetListwithError(sqldata As SqlObject.JoinInfo, ByRef serr As String) As IList(Of t)
        Try
            Dim lst As IList = sqldata.CreatenewList()
            Dim dt As DataTable = GetDataTableWithErr(sqldata)
            lst = sqldata.BuildList(dt, lst)
            Return lst
        Catch ex As Exception
            SQLLib.EH.HandleException("GetListwithError ", ex, False)
            serr = ex.Message

        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' get all of the other object type
    ''' </summary>
    ''' <typeparam name="c"></typeparam>
    ''' <returns></returns>
    Public Function GetAllOf(Of c As {t, New})() As List(Of c) Implements IService(Of t).GetAllOf
        ' AddToGetAll is called before the query so overrides can add conditions or joins to every
        ' get-all query.
        Dim js As SqlObject.JoinInfo(Of c) = GetNewJoin(Of c)()
        AddToGetAll(js.GetMe)
        Return GetListFromQuery(js.GetMe)
    End Function
    ''' <summary>
    ''' get all of the objects - 
    ''' command that each override for the type are required to implement
    ''' Note that this does not inherit for specified parent classes
    ''' </summary>
    ''' <returns></returns>
    Public Overridable Function GetAll() As List(Of t) Implements IService(Of t).GetAll
        ' The JoinInfo comes from SqlData on a new t, not from GetNewJoin, so overrides of
        ' GetNewJoin do not affect this method. AddToGetAll still applies.
        Dim tobj As New t
        Dim js As SqlObject.JoinInfo = tobj.SqlData()
        AddToGetAll(js.GetMe)
        Return GetListFromQuery(js.GetMe)
    End Function
#End Region
#Region "Getcomands"

    ''' <summary>
    ''' This is a hook that returns the save command unchanged. Overrides may change or replace the
    ''' command after GetSaveCmd builds it and before it runs.
    ''' </summary>
    Protected Overridable Function AddtoCommandtext(cmd As SqlCommand, obj As t) As SqlCommand
        Return cmd
    End Function

#End Region
#Region "Save"
    ''' <summary>
    ''' lstprop limits the saved properties and excludeprop leaves one out. The result is True only
    ''' after the command has run without error.
    ''' </summary>
    Private Function lsaveHandleError(obj As t, lstprop As IEnumerable(Of String), excludeprop As String) As Boolean
        Dim sqlc As SqlCommand
        Try
            sqlc = obj.SqlData().GetSaveCmd(obj, lstprop, excludeprop)
            sqlc = AddtoCommandtext(sqlc, obj)
        Catch ex As Exception
            Dim sec As String = "Error on GetSaveCmd "
            If obj Is Nothing Then
                ' The message names t, so a missing object can be traced to the service that
                ' received it.
                sec &= " object was nothing type = " & GetType(t).Name
            Else
                sec &= GetType(t).Name & " other error on getting command"

            End If
            SQLLib.EH.HandleException(sec, ex, False)
            Return False
        End Try
        If sqlc Is Nothing Then Return False
        Using con As New SqlConnection
            Try
                ' The command is disposed when this block ends. The connection is disposed by the
                ' outer Using.
                Using sqlc
                    If (GetConnectionOpen(con) = True) Then
                        sqlc.Connection = con
                        ' A primary key of 0 marks a new row. The scalar result becomes the key,
                        ' so a save that returns 42 sets obj.PrimaryKey to 42. For existing rows
                        ' the scalar result is ignored.
                        If (obj.PrimaryKey = 0) Then
                            obj.PrimaryKey = sqlc.ExecuteScalar
                        Else
                            sqlc.ExecuteScalar()
                        End If

                        EH.SqlExecutedOK()
                        Return True
                    End If
                End Using
            Catch ex As Exception
                ' The log message includes the raw SQL text of the command that failed.
                SQLLib.EH.HandleException("Error on GetSaveCmd " & CommandExtensions.GetsqlRaw(sqlc), ex, False)
                Return False
            End Try


        End Using
        Return False
    End Function

    ''' <summary>
    ''' save object, without error handling
    ''' raise errors, let something above handle them
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    Private Function lsavewitherror(obj As t, lstprop As IEnumerable(Of String), excludeprop As String) As Boolean
        Dim sc As SqlCommand
        Using con As New SqlConnection
            ' Nothing here catches exceptions, so errors from building, opening or executing reach
            ' the caller.
            sc = obj.SqlData().GetSaveCmd(obj, lstprop, excludeprop)
            sc = AddtoCommandtext(sc, obj)
            If (GetConnectionOpen(con, obj.SqlData()) = True) Then
                sc.Connection = con
                CommandExtensions.GetsqlRaw(sc)
                If (obj.PrimaryKey = 0) Then
                    obj.PrimaryKey = sc.ExecuteScalar
                Else
                    sc.ExecuteScalar()
                End If

                EH.SqlExecutedOK()
            End If
        End Using
        Return True

    End Function

    ''' <summary>
    '''  save all of the properties in the object
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    Public Overridable Function SaveObject(obj As t) As Boolean Implements IService(Of t).SaveObject
        ' A Nothing object returns False before any SQL is built. Otherwise every property is
        ' saved, with no exclusion.
        If obj Is Nothing Then Return False
        Return SaveObjectprops(obj, Nothing, "")
    End Function
    ''' <summary>
    '''  save the properties given in the list for the saveobject
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <param name="lstprop"></param>
    ''' <returns></returns>
    Public Overridable Function SaveObjectprops(obj As t, Optional lstprop As IEnumerable(Of String) = Nothing, Optional excludeprop As String = "") As Boolean Implements IService(Of t).SaveObjectprops
        ' Every SaveObject* overload below ends here, so the error mode is chosen in one place.
        If (ShouldHandleErrors()) Then
            Return lsaveHandleError(obj, lstprop, excludeprop)
        Else
            Return lsavewitherror(obj, lstprop, excludeprop)
        End If
    End Function
#End Region
#Region "delete"
    Protected Overridable Function DeleteWitherr(obj As t) As Boolean
        ' Exceptions from building or running the delete are thrown again to the caller. The
        ' method returns True when nothing was thrown.
        Using con As New SqlConnection
            Try
                Dim sqlc As SqlCommand
                Try
                    sqlc = obj.SqlData.GetDeleteCommand(obj)
                    If (GetConnectionOpen(con, obj.SqlData()) = True) Then
                        sqlc.Connection = con
                        sqlc.ExecuteNonQuery()
                        EH.SqlExecutedOK()
                    End If
                Catch ex As Exception
                    sqlc = obj.SqlData.GetDeleteCommand(obj)
                    Throw ex

                End Try
            Finally
                con.Dispose()
            End Try

        End Using
        Return True
    End Function
    ''' <summary>
    ''' This returns True only after ExecuteNonQuery succeeds. It returns False if the connection
    ''' did not open or any step threw, and the error is reported.
    ''' </summary>
    Protected Overridable Function DeleteHandleError(obj As t) As Boolean
        Using con As New SqlConnection
            Try
                Dim sqlc As SqlCommand = obj.SqlData.GetDeleteCommand(obj)
                If (GetConnectionOpen(con, obj.SqlData()) = True) Then
                    sqlc.Connection = con
                    ' This Using disposes the connection assigned to the command as soon as the
                    ' delete has run.
                    Using sqlc.Connection
                        sqlc.ExecuteNonQuery()
                        EH.SqlExecutedOK()
                        Return True
                    End Using

                End If
            Catch ex As Exception
                SQLLib.EH.HandleException("Error on delete ", ex, False)


            End Try
        End Using
        Return False
    End Function

    Public Overridable Function Delete(obj As t) As Boolean Implements IService(Of t).Delete
        If (ShouldHandleErrors()) Then
            Return DeleteHandleError(obj)
        Else
            Return DeleteWitherr(obj)
        End If


    End Function
#End Region
#Region "save fewer props"
    ''' <summary>
    ''' This hook is empty by default. Overrides can add filters, joins or ordering to the JoinInfo
    ''' that GetAll and GetAllOf run.
    ''' </summary>
    Protected Overridable Sub AddToGetAll(sqldata As SqlObject.JoinInfo)

    End Sub
    ''' <summary>
    ''' The ParamArray names are passed on as the property list, so SaveObjectwithProps(o, "Name",
    ''' "Code") saves only those two properties.
    ''' </summary>
    Public Overridable Function SaveObjectwithProps(obj As t, ParamArray props() As String) As Boolean Implements IService(Of t).SaveObjectwithProps
        Return Me.SaveObjectWithPropertyList(obj, props)
    End Function
    ''' <summary>
    ''' obj is converted to t when passed to SaveObjectWithPropertyList, so at runtime it must be a
    ''' t or the conversion throws.
    ''' </summary>
    Public Overridable Function SaveObjectFourProperties(obj As CR.IUniqueIDObject, sprop1 As String, sprop2 As String, sprop3 As String, sprop4 As String) As Boolean Implements IService(Of t).SaveObjectFourProperties
        Dim lst As New List(Of String)
        lst.Add(sprop1)
        lst.Add(sprop2)
        lst.Add(sprop3)
        lst.Add(sprop4)
        Return SaveObjectWithPropertyList(obj, lst)

    End Function
    Public Overridable Function SaveObjectThreeProperties(obj As CR.IUniqueIDObject, sprop1 As String, sprop2 As String, sprop3 As String) As Boolean Implements IService(Of t).SaveObjectThreeProperties
        Dim lst As New List(Of String)
        lst.Add(sprop1)
        lst.Add(sprop2)
        lst.Add(sprop3)

        Return SaveObjectWithPropertyList(obj, lst)

    End Function
    Public Overridable Function SaveObjectTwoProperties(obj As t, sprop1 As String, sprop2 As String) As Boolean Implements IService(Of t).SaveObjectTwoProperties
        Dim lst As New List(Of String)
        lst.Add(sprop1)
        lst.Add(sprop2)
        Return SaveObjectWithPropertyList(obj, lst)

    End Function
    Public Overridable Function SaveObjectOneProperty(obj As t, sprop As String) As Boolean Implements IService(Of t).SaveObjectOneProperty
        Dim lst As New List(Of String)
        lst.Add(sprop)
        Return SaveObjectWithPropertyList(obj, lst)
    End Function
    Public Overridable Function SaveObjectExcludingOneProperty(obj As t, exsprop As String) As Boolean Implements IService(Of t).SaveObjectExcludingOneProperty
        ' lstprop stays Nothing, so every property is saved except exsprop.
        Return SaveObjectprops(obj, excludeprop:=exsprop)

    End Function


    Public Overridable Function SaveObjectWithPropertyList(obj As t, lstprop As IEnumerable(Of String)) As Boolean Implements IService(Of t).SaveObjectWithPropertyList
        Return SaveObjectprops(obj, lstprop)
    End Function

#End Region
#Region "PerformActionquery"
    ''' <summary>
    ''' This runs on the caller's connection. Any failure is reported and gives False. It returns
    ''' True only after ExecuteNonQuery completes.
    ''' </summary>
    Private Function PerformActionHandlErr(con As SqlConnection, sqldata As SqlObject.JoinInfo) As Boolean

        Dim cmd As SqlCommand = GetCommandHandleError(con, sqldata)
        If (cmd Is Nothing = False) Then
            Try

                cmd.ExecuteNonQuery()
                EH.SqlExecutedOK()
                Return True
            Catch ex As Exception
                SQLLib.EH.HandleException("Error on non query", ex, False)
            End Try

        End If
        Return False
    End Function
    ''' <summary>
    ''' should not be used for resource where the deletion has to be audited
    ''' </summary>
    Public Sub DeleteAll()
        ' No Where condition is added, so the delete covers whatever the default SqlData query
        ' selects. PerformActionQuery sets the Delete query type again on the JoinInfo it
        ' receives.
        Dim tobj As New t()
        tobj.SqlData.QueryType = SqlObject.JoinInfo.queryTypes.Delete
        PerformActionQuery(tobj.SqlData(), SqlObject.JoinInfo.queryTypes.Delete)

    End Sub
    ''' <summary>
    ''' perform a command given the SQLDATA join info for it
    ''' </summary>
    ''' <param name="sqldata"></param>
    ''' <param name="qt"></param>
    ''' <returns></returns>
    Public Function PerformActionQuery(sqldata As SqlObject.JoinInfo, qt As SqlObject.JoinInfo.queryTypes) As Boolean
        ' The query type must be set before the command is built, because GetSQL produces the text
        ' for that type.
        sqldata.QueryType = qt
        Using con As New SqlConnection
            ' The error-handling path returns here. The code below runs only when errors should
            ' reach the caller.
            If (ShouldHandleErrors()) Then
                Return PerformActionHandlErr(con, sqldata)
            End If

            Try
                Dim cmd As SqlCommand = GetCommandwitherr(con, sqldata)
                If (cmd Is Nothing = False) Then
                    CommandExtensions.GetsqlRaw(cmd)
                    cmd.ExecuteNonQuery()
                    EH.SqlExecutedOK()
                    Return True
                End If

            Catch ex As Exception
                Throw ex

            End Try
            ' False means the command was not built or the connection did not open, without any
            ' exception.
            Return False
        End Using

    End Function
#End Region
    ''' <summary>
    ''' By default a new NMAllowDelete is returned for every object. Overrides can apply
    ''' type-specific rules.
    ''' </summary>
    Public Overridable Function AllowDelete(obj As t) As NMAllowDelete Implements IService(Of t).AllowDelete

        Return New NMAllowDelete
    End Function
#Region "get Dictionary"
    ''' <summary>
    ''' gets a Dictionary of the objects keyed on the PK 
    ''' </summary>
    ''' <returns></returns>
    Public Function GetDictPK(Of c)() As Dictionary(Of c, t) Implements IService(Of t).GetDictPK
        ' Keys come from PrimaryKey converted to c. A repeated key makes Dictionary.Add throw.
        ' Because it uses GetAll, overrides of GetAll and AddToGetAll change which rows are
        ' included.
        Dim dt As New Dictionary(Of c, t)
        For Each obj As t In GetAll()
            dt.Add(obj.PrimaryKey, obj)
        Next
        Return dt
    End Function
    ''' <summary>
    ''' get the dictionary for the sqldata
    ''' </summary>
    ''' <param name="sqldata"></param>
    ''' <returns></returns>
    Public Function GetDictPK(sqldata As SqlObject.JoinInfo) As Dictionary(Of Integer, t)
        Dim dt As New Dictionary(Of Integer, t)
        ' The keys are Integer primary keys. A query that returns the same row twice, for example
        ' through a join, makes Add throw on the duplicate key.
        For Each obj As t In GetListFromQuery(sqldata)
            dt.Add(obj.PrimaryKey, obj)
        Next
        Return dt
    End Function
    ''' <summary>
    ''' get object by pk
    ''' </summary>
    ''' <param name="pk"></param>
    ''' <returns></returns>
    Public Overridable Function GetOneByPk(pk As Integer) As t
        ' The filter is on the PrimaryKey property. The result is the first match, or Nothing when
        ' no row has that key or the query fails.
        Dim js As SqlObject.JoinInfo = New t().SqlData()
        js.Where("PrimaryKey", pk)
        Dim lst As List(Of t) = GetListFromQuery(js.GetMe)
        If lst.Count > 0 Then
            Return lst(0)
        End If
        js = Nothing
        Return Nothing
    End Function
#End Region
    Public Overridable Function GetAllByName() As IList Implements IService(Of t).GetAllByName
        Dim tobj As New t

        ' A new t supplies the NameProperty used for ordering.
        Return GetAllByOrderFromObj(tobj)

    End Function

    ''' <summary>
    ''' get all by order - not inheriting / duplicating
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    Public Function GetAllByOrderFromObj(obj As INameObject) As IList Implements CR.IGetAllerByName.GetAllByOrderFromObj
        ' obj must also be a SqlObject, or the CType throws InvalidCastException. Rows are sorted
        ' ascending on the property named by NameProperty.
        Dim js As SqlObject.JoinInfo = CType(obj, SqlObject).SqlData()
        js.OrderAscending(obj.NameProperty)
        Return GetListFromQuery(js.GetMe)
    End Function
    ''' <summary>
    ''' get a dictionary (with key of the  pk) of all of the objects, maybe setting the parent objects up
    ''' </summary>
    ''' <param name="parentprop"></param>
    ''' <param name="parentparentprop"></param>
    ''' <returns></returns>
    Public Function GetAllDictPK(Optional ByVal parentprop As String = "", Optional ByVal parentparentprop As String = "") As Dictionary(Of Integer, t) Implements IService(Of t).GetAllDictPK
        Dim js As SqlObject.JoinInfo = GetNewJoin()
        If (parentprop <> "") Then
            ' The second join is added to the join returned for the parent, not to the root. With
            ' "Customer" and "Region", Region is joined through Customer. The inner joins drop
            ' rows without a matching parent.
            Dim jnp As SqlObject.JoinInfo = js.InnerJoin(parentprop)
            If (parentparentprop <> "") Then
                jnp.InnerJoin(parentparentprop)
            End If
            jnp = Nothing
        End If
        Dim dt As New Dictionary(Of Integer, t)
        For Each obj As t In GetListFromQuery(js.GetMe)
            dt.Add(obj.PrimaryKey, obj)
        Next
        Return dt
    End Function


    ''' <summary>
    ''' GetOneByParent, GetOne(), GetOneCheckerr, GetEarliest, GetAllHashTable, GetAllDictPK and
    ''' GetLast all start from this method, so an override changes their base query. GetAll,
    ''' GetOneandParents and GetOneByPk call SqlData directly instead.
    ''' </summary>
    Protected Overridable Function GetNewJoin() As SqlObject.JoinInfo
        Dim tobj As New t
        Return tobj.SqlData()
    End Function

    Public Function GetLast(Optional sdateProp As String = "") As t Implements IService(Of t).GetLast
        Dim sj As SqlObject.JoinInfo = GetNewJoin()
        ' Top 1 with descending order picks the newest row. For example, sdateProp "Created"
        ' returns the row with the latest Created value, and an empty sdateProp uses the highest
        ' primary key.
        sj.Top(1)
        If (sdateProp = "") Then
            sj.OrderDescending("PrimaryKey")
        Else
            sj.OrderDescending(sdateProp)
        End If

        Return GetOne(sj.GetMe)
    End Function

End Class
End Namespace
