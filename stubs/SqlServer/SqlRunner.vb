' Stand-in for SQL Server: runs T-SQL batches and stored procedures of one session on a SQLite database.
' Variables (@x) are bound as SQLite parameters; DECLARE, SET @x = ..., SELECT @x = ... and RETURN are done
' here; CREATE PROCEDURE keeps the procedure in the table __standin_procedures and RunProcedure runs its body.
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

''' <summary>A failure reported to the client as a TDS ERROR token with SQL Server's number.</summary>
Friend Class SqlFailure
    Inherits Exception
    Public ReadOnly Number As Integer

    Public Sub New(number As Integer, message As String)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class

Friend Class SqlRunner
    Implements IDisposable

    Private Const RO As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
    Private ReadOnly _con As SqliteConnection

    Public Sub New(folder As String, database As String)
        Dim file As String = Path.Combine(folder, Regex.Replace(database, "[^\w\-]", "_") & ".db")
        _con = New SqliteConnection("Data Source=" & file)
        _con.Open()
        Execute("PRAGMA busy_timeout = 10000")
        Execute("CREATE TABLE IF NOT EXISTS __standin_procedures (name TEXT PRIMARY KEY COLLATE NOCASE, params TEXT, body TEXT)")
    End Sub

    Public Shared Function NewVariables() As Dictionary(Of String, Object)
        Return New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    End Function

    Private Sub Execute(sql As String)
        Using cmd As SqliteCommand = _con.CreateCommand()
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Writes an exception as an ERROR token, SQLite's messages turned into SQL Server's.</summary>
    Public Shared Sub WriteError(w As TokenWriter, ex As Exception)
        Dim f As SqlFailure = TryCast(ex, SqlFailure)
        If f IsNot Nothing Then w.ErrorToken(f.Number, f.Message) : Return
        Dim lines As String() = ex.Message.Split(New Char() {ControlChars.Lf, ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
        Dim text As String = lines(lines.Length - 1).Trim()
        Dim m As Match = Regex.Match(text, "^no such table: (?:main\.)?(.+)$")
        If m.Success Then w.ErrorToken(208, "Invalid object name '" & m.Groups(1).Value & "'.") : Return
        m = Regex.Match(text, "^no such column: (.+)$")
        If m.Success Then w.ErrorToken(207, "Invalid column name '" & m.Groups(1).Value & "'.") : Return
        m = Regex.Match(text, "^table (\S+) already exists$")
        If m.Success Then w.ErrorToken(2714, "There is already an object named '" & m.Groups(1).Value.Trim(""""c) & "' in the database.") : Return
        m = Regex.Match(text, "^near ""(.*)"": syntax error$")
        If m.Success Then w.ErrorToken(102, "Incorrect syntax near '" & m.Groups(1).Value & "'.") : Return
        ' Any other SQLite message goes out with number 50000, the number SQL Server gives ad hoc
        ' RAISERROR messages, not the number SQL Server would raise for the same failure.
        w.ErrorToken(50000, text)
    End Sub

    ''' <summary>Runs a batch (or sp_executesql text) statement by statement.</summary>
    Public Sub RunBatch(text As String, vars As Dictionary(Of String, Object), w As TokenWriter, inProc As Boolean)
        If Regex.IsMatch(text, "^\s*CREATE\s+PROC", RO) Then
            CreateProcedure(text)
            w.StatementDone(inProc, -1)
            Return
        End If
        Dim ret As Integer
        RunStatements(text, vars, w, inProc, ret)
    End Sub

    ''' <summary>Returns False when a RETURN statement ended the run.</summary>
    Private Function RunStatements(text As String, vars As Dictionary(Of String, Object), w As TokenWriter, inProc As Boolean, ByRef ret As Integer) As Boolean
        For Each raw As String In TSql.SplitTopLevel(text, ";"c)
            Dim st As String = raw.Trim()
            If st = "" Then Continue For
            Dim m As Match
            If Regex.IsMatch(st, "^DROP\s+PROC", RO) Then
                Dim name As String = TSql.ObjectName(Regex.Match(st, "^DROP\s+PROC(?:EDURE)?\s+(\S+)", RO).Groups(1).Value)
                If Query("DELETE FROM __standin_procedures WHERE name = @n", Pair("@n", name)) = 0 Then
                    Throw New SqlFailure(3701, "Cannot drop the procedure '" & name & "', because it does not exist or you do not have permission.")
                End If
                w.StatementDone(inProc, -1)
            ElseIf Regex.IsMatch(st, "^DECLARE\s", RO) Then
                For Each d As String In TSql.SplitTopLevel(st.Substring(7), ","c)
                    m = Regex.Match(d, "^\s*(@\w+)\s+.*?(?:=\s*(.+))?$", RO)
                    ' The declared type is skipped and the variable keeps the evaluated value as
                    ' it is, so DECLARE @x int = 2.7 leaves 2.7, where SQL Server converts to int
                    ' and stores 2.
                    vars(m.Groups(1).Value) = If(m.Groups(2).Success, Evaluate(m.Groups(2).Value, vars), DBNull.Value)
                Next
            ElseIf Regex.IsMatch(st, "^SET\s+@", RO) Then
                m = Regex.Match(st, "^SET\s+(@\w+)\s*=\s*(.+)$", RO)
                If Not m.Success Then Throw New SqlFailure(102, "Incorrect syntax near '" & st & "'.")
                ' No declaration is checked and nothing is converted, so setting an undeclared
                ' variable creates it, where SQL Server raises error 137.
                vars(m.Groups(1).Value) = Evaluate(m.Groups(2).Value, vars)
            ElseIf Regex.IsMatch(st, "^SET\s", RO) Then
                w.StatementDone(inProc, -1) ' session options (NOCOUNT, ANSI_NULLS ...) change nothing here
            ElseIf Regex.IsMatch(st, "^RETURN\b", RO) Then
                Dim e As String = st.Substring(6).Trim()
                ret = If(e = "", 0, Convert.ToInt32(Evaluate(e, vars), CultureInfo.InvariantCulture))
                Return False
            ElseIf Regex.IsMatch(st, "^SELECT\s+@\w+\s*=(?!=)", RO) Then
                AssignSelect(st, vars, w, inProc)
            Else
                For Each sql As String In TSql.Translate(st, AddressOf IsTableEmpty)
                    If sql.StartsWith(TSql.SetDefaultMarker) Then
                        SetColumnDefault(sql.Substring(TSql.SetDefaultMarker.Length))
                        w.StatementDone(inProc, -1)
                    Else
                        RunSql(sql, vars, w, inProc, Nothing)
                    End If
                Next
            End If
        Next
        Return True
    End Function

    ''' <summary>SELECT @a = x, @b = y [FROM ...]: the variables take the values of the last row.</summary>
    Private Sub AssignSelect(st As String, vars As Dictionary(Of String, Object), w As TokenWriter, inProc As Boolean)
        Dim body As String = st.Substring(6)
        Dim iFrom As Integer = TSql.IndexOfWord(body, "FROM")
        Dim list As String = If(iFrom >= 0, body.Substring(0, iFrom), body)
        Dim targets As New List(Of String), exprs As New List(Of String)
        For Each item As String In TSql.SplitTopLevel(list, ","c)
            Dim m As Match = Regex.Match(item, "^\s*(@\w+)\s*=\s*(.+)$", RO)
            If Not m.Success Then Throw New SqlFailure(141, "A SELECT statement that assigns a value to a variable must not be combined with data-retrieval operations.")
            targets.Add(m.Groups(1).Value) : exprs.Add(m.Groups(2).Value)
        Next
        Dim sql As String = "SELECT " & String.Join(", ", exprs) & If(iFrom >= 0, " " & body.Substring(iFrom), "")
        For Each s As String In TSql.Translate(sql, AddressOf IsTableEmpty)
            RunSql(s, vars, w, inProc, targets)
        Next
    End Sub

    Private Function Evaluate(expr As String, vars As Dictionary(Of String, Object)) As Object
        Dim target As New List(Of String) From {"@__value"}
        vars("@__value") = DBNull.Value
        RunSql(TSql.Translate("SELECT " & expr, Nothing)(0), vars, Nothing, True, target)
        Dim v As Object = vars("@__value")
        vars.Remove("@__value")
        Return v
    End Function

    ''' <summary>Runs one SQLite statement. With targets the last row goes into those variables; otherwise a
    ''' result set goes to the client (COLMETADATA, ROW..., DONE) or a row count (DONE).</summary>
    Private Sub RunSql(sql As String, vars As Dictionary(Of String, Object), w As TokenWriter, inProc As Boolean, targets As List(Of String))
        Using cmd As SqliteCommand = _con.CreateCommand()
            cmd.CommandText = sql
            Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each m As Match In Regex.Matches(Regex.Replace(sql, "'(?:[^']|'')*'", "''"), "@\w+")
                If Not seen.Add(m.Value) Then Continue For
                If Not vars.ContainsKey(m.Value) Then Throw New SqlFailure(137, "Must declare the scalar variable """ & m.Value & """.")
                Dim v As Object = vars(m.Value)
                ' Decimal values are bound as Double, so digits past a double's precision are
                ' lost, unlike SQL Server's exact decimal arithmetic.
                If TypeOf v Is Decimal Then v = CDbl(v)
                cmd.Parameters.Add(New SqliteParameter(m.Value, If(v, DBNull.Value)))
            Next
            Using rdr As SqliteDataReader = cmd.ExecuteReader()
                If rdr.FieldCount = 0 Then
                    Dim isDml As Boolean = Regex.IsMatch(sql, "^\s*(INSERT|UPDATE|DELETE)\b", RO)
                    If w IsNot Nothing Then w.StatementDone(inProc, If(isDml, rdr.RecordsAffected, -1))
                    Return
                End If
                Dim names As New List(Of String), decls As New List(Of String)
                For i As Integer = 0 To rdr.FieldCount - 1
                    names.Add(rdr.GetName(i)) : decls.Add(rdr.GetDataTypeName(i))
                Next
                Dim rows As New List(Of Object())
                While rdr.Read()
                    Dim vals(rdr.FieldCount - 1) As Object
                    For i As Integer = 0 To vals.Length - 1
                        vals(i) = rdr.GetValue(i)
                    Next
                    rows.Add(vals)
                End While
                If targets IsNot Nothing Then
                    If rows.Count > 0 Then
                        For i As Integer = 0 To targets.Count - 1
                            vars(targets(i)) = rows(rows.Count - 1)(i)
                        Next
                    End If
                    If w IsNot Nothing Then w.StatementDone(inProc, -1)
                    Return
                End If
                Dim cols As New List(Of ColType)
                For i As Integer = 0 To names.Count - 1
                    cols.Add(PickType(decls(i), names(i), rows, i))
                    ' A name that is not a plain identifier, such as SQLite's text 1+1 for an
                    ' unaliased expression, goes out empty, as SQL Server sends no name for such a
                    ' column; a bracketed alias with a space in it is blanked too, unlike SQL
                    ' Server.
                    If Not Regex.IsMatch(names(i), "^[A-Za-z_][\w$#]*$") Then names(i) = ""
                Next
                w.ColMetadata(cols, names)
                For Each row As Object() In rows
                    w.Row(cols, row)
                Next
                w.StatementDone(inProc, rows.Count)
            End Using
        End Using
    End Sub

    ''' <summary>Wire type of a result column: from the declared SQL type, else from the values.</summary>
    Private Shared Function PickType(decl As String, name As String, rows As List(Of Object()), col As Integer) As ColType
        Dim d As String = If(decl, "").Trim().ToLowerInvariant()
        Dim baseName As String = Regex.Match(d, "^[a-z]+").Value
        Dim first As Object = Nothing, maxLen As Integer = 0, fitsInt As Boolean = True
        For Each r As Object() In rows
            Dim v As Object = r(col)
            If v Is Nothing OrElse TypeOf v Is DBNull Then Continue For
            If first Is Nothing Then first = v
            If TypeOf v Is String Then maxLen = Math.Max(maxLen, DirectCast(v, String).Length)
            If TypeOf v Is Byte() Then maxLen = Math.Max(maxLen, DirectCast(v, Byte()).Length)
            If TypeOf v Is Long AndAlso (CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue) Then fitsInt = False
        Next
        Select Case baseName
            Case "int", "integer" : Return New ColType(ColType.INTN, If(fitsInt, 4, 8))
            Case "bigint" : Return New ColType(ColType.INTN, 8)
            Case "smallint" : Return New ColType(ColType.INTN, 2)
            Case "tinyint" : Return New ColType(ColType.INTN, 1)
            Case "bit" : Return New ColType(ColType.BITN, 1)
            Case "float", "double" : Return New ColType(ColType.FLTN, 8)
            Case "real" : Return New ColType(ColType.FLTN, 4)
            Case "decimal", "numeric", "money", "smallmoney"
                Dim m As Match = Regex.Match(d, "\(\s*(\d+)\s*(?:,\s*(\d+))?")
                ' money and smallmoney both go out as decimal(19,4), not as SQL Server's money
                ' types.
                If baseName.EndsWith("money") Then Return New ColType(ColType.DECIMALN, 17, 19, 4)
                Return New ColType(ColType.DECIMALN, 17, CByte(If(m.Success, m.Groups(1).Value, "18")), CByte(If(m.Groups(2).Success, m.Groups(2).Value, "0")))
            ' date, smalldatetime and datetime2 all go out as datetime, so the client gets
            ' datetime's type and range instead of the column's own type.
            Case "datetime", "date", "smalldatetime", "datetime2" : Return New ColType(ColType.DATETIMN, 8)
            Case "uniqueidentifier" : Return New ColType(ColType.GUIDTYPE, 16)
            Case "varbinary", "binary", "image", "blob", "timestamp", "rowversion"
                Return New ColType(ColType.BIGVARBIN, If(maxLen > 8000, ColType.PLP, 8000))
            Case "varchar", "nvarchar", "char", "nchar", "text", "ntext", "xml"
                ' Every character type, varchar, char, text and xml included, goes out as
                ' nvarchar, where SQL Server keeps each column's own type.
                Return New ColType(ColType.NVARCHAR, If(maxLen > 4000, ColType.PLP, 8000))
        End Select
        If name.Equals("last_insert_rowid()", StringComparison.OrdinalIgnoreCase) Then Return New ColType(ColType.DECIMALN, 17, 38, 0)
        If first Is Nothing OrElse TypeOf first Is Long OrElse TypeOf first Is Integer Then Return New ColType(ColType.INTN, If(fitsInt, 4, 8))
        If TypeOf first Is Double OrElse TypeOf first Is Single Then Return New ColType(ColType.FLTN, 8)
        If TypeOf first Is Decimal Then Return New ColType(ColType.DECIMALN, 17, 38, 10)
        If TypeOf first Is Boolean Then Return New ColType(ColType.BITN, 1)
        If TypeOf first Is DateTime Then Return New ColType(ColType.DATETIMN, 8)
        If TypeOf first Is Guid Then Return New ColType(ColType.GUIDTYPE, 16)
        If TypeOf first Is Byte() Then Return New ColType(ColType.BIGVARBIN, If(maxLen > 8000, ColType.PLP, 8000))
        Return New ColType(ColType.NVARCHAR, If(maxLen > 4000, ColType.PLP, 8000))
    End Function

    Private Shared Function Pair(name As String, value As Object) As Dictionary(Of String, Object)
        Dim d As Dictionary(Of String, Object) = NewVariables()
        d(name) = value
        Return d
    End Function

    ''' <summary>Runs a statement of the stand-in's own with parameters; returns the changed row count.</summary>
    Private Function Query(sql As String, params As Dictionary(Of String, Object)) As Integer
        Using cmd As SqliteCommand = _con.CreateCommand()
            cmd.CommandText = sql
            For Each kv In params
                cmd.Parameters.Add(New SqliteParameter(kv.Key, kv.Value))
            Next
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Private Function Scalar(sql As String, params As Dictionary(Of String, Object)) As Object
        Using cmd As SqliteCommand = _con.CreateCommand()
            cmd.CommandText = sql
            For Each kv In params
                cmd.Parameters.Add(New SqliteParameter(kv.Key, kv.Value))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Function IsTableEmpty(table As String) As Boolean
        Return Scalar("SELECT COUNT(*) FROM (SELECT 1 FROM [" & table.Replace("]", "]]") & "] LIMIT 1)", NewVariables()) = 0
    End Function

    ''' <summary>ALTER TABLE t ADD CONSTRAINT ... DEFAULT (v) FOR [c]: SQLite has no such statement, so the
    ''' column's DEFAULT is written into the table's stored definition (SQLite's documented way to change a
    ''' default: writable_schema, then a new schema_version).</summary>
    Private Sub SetColumnDefault(spec As String)
        Dim parts As String() = spec.Split(ControlChars.Tab)
        Dim table As String = parts(0), column As String = parts(1), expr As String = parts(2)
        Dim createSql As Object = Scalar("SELECT sql FROM sqlite_master WHERE type = 'table' AND name = @t COLLATE NOCASE", Pair("@t", table))
        If createSql Is Nothing OrElse TypeOf createSql Is DBNull Then Throw New SqlFailure(4902, "Cannot find the object """ & table & """ because it does not exist or you do not have permissions.")
        Dim sql As String = CStr(createSql)
        Dim open As Integer = sql.IndexOf("("c), close As Integer = sql.LastIndexOf(")"c)
        Dim defs As List(Of String) = TSql.SplitTopLevel(sql.Substring(open + 1, close - open - 1), ","c)
        Dim found As Boolean = False
        For i As Integer = 0 To defs.Count - 1
            Dim first As String = Regex.Match(defs(i), "^\s*(\[[^\]]+\]|""[^""]+""|\S+)").Groups(1).Value.Trim("["c, "]"c, """"c)
            If first.Equals(column, StringComparison.OrdinalIgnoreCase) Then
                If Regex.IsMatch(defs(i), "\bDEFAULT\b", RO) Then Throw New SqlFailure(1781, "Column already has a DEFAULT bound to it.")
                defs(i) = defs(i).TrimEnd() & " DEFAULT " & expr
                found = True
            End If
        Next
        If Not found Then Throw New SqlFailure(1752, "Column '" & column & "' in table '" & table & "' is invalid for creating a default constraint.")
        Dim newSql As String = sql.Substring(0, open + 1) & String.Join(",", defs) & sql.Substring(close)
        ' Rows stored before the column was added hold no value for it and would show the new default;
        ' rewriting them stores their NULLs, as SQL Server keeps them.
        Execute("UPDATE [" & table.Replace("]", "]]") & "] SET [" & column.Replace("]", "]]") & "] = [" & column.Replace("]", "]]") & "]")
        Dim version As Long = Convert.ToInt64(Scalar("PRAGMA schema_version", NewVariables()))
        Execute("PRAGMA writable_schema = ON")
        Try
            Query("UPDATE sqlite_master SET sql = @s WHERE type = 'table' AND name = @t COLLATE NOCASE", New Dictionary(Of String, Object) From {{"@s", newSql}, {"@t", table}})
            Execute("PRAGMA schema_version = " & (version + 1))
        Finally
            Execute("PRAGMA writable_schema = OFF")
        End Try
    End Sub

    ''' <summary>CREATE PROC[EDURE] name [(]@p type [= default] [OUTPUT], ...[)] AS body</summary>
    Private Sub CreateProcedure(text As String)
        Dim m As Match = Regex.Match(text, "^\s*CREATE\s+PROC(?:EDURE)?\s+(?<name>[\[\]\w\.]+)(?<params>.*?)\bAS\b(?<body>.*)$", RO)
        If Not m.Success Then Throw New SqlFailure(102, "Incorrect syntax near 'PROCEDURE'.")
        Dim name As String = TSql.ObjectName(m.Groups("name").Value)
        Dim params As String = m.Groups("params").Value.Trim()
        If params.StartsWith("(") AndAlso params.EndsWith(")") Then params = params.Substring(1, params.Length - 2)
        ' Only other procedures are checked: unlike SQL Server, a table of the same name does not
        ' block the new procedure.
        If Scalar("SELECT COUNT(*) FROM __standin_procedures WHERE name = @n", Pair("@n", name)) > 0 Then
            Throw New SqlFailure(2714, "There is already an object named '" & name & "' in the database.")
        End If
        Query("INSERT INTO __standin_procedures (name, params, body) VALUES (@n, @p, @b)",
              New Dictionary(Of String, Object) From {{"@n", name}, {"@p", params}, {"@b", m.Groups("body").Value}})
    End Sub

    ''' <summary>Runs a stored procedure with the call's arguments (by name, else by position); the
    ''' procedure's variables are left in vars for the OUTPUT parameters. Returns the RETURN status.</summary>
    Public Function RunProcedure(procName As String, args As List(Of KeyValuePair(Of String, Object)), vars As Dictionary(Of String, Object), w As TokenWriter) As Integer
        Dim name As String = TSql.ObjectName(procName)
        Dim params As Object = Nothing, body As Object = Nothing
        Using cmd As SqliteCommand = _con.CreateCommand()
            cmd.CommandText = "SELECT params, body FROM __standin_procedures WHERE name = @n"
            cmd.Parameters.Add(New SqliteParameter("@n", name))
            Using rdr As SqliteDataReader = cmd.ExecuteReader()
                If Not rdr.Read() Then Throw New SqlFailure(2812, "Could not find stored procedure '" & name & "'.")
                params = rdr.GetString(0) : body = rdr.GetString(1)
            End Using
        End Using
        Dim position As Integer = 0
        For Each d As String In TSql.SplitTopLevel(CStr(params), ","c)
            If d.Trim() = "" Then Continue For
            Dim m As Match = Regex.Match(d, "^\s*(@\w+)\s+.*?(?:=\s*(.+?))?(?:\s+(?:OUTPUT|OUT))?\s*$", RO)
            Dim pname As String = m.Groups(1).Value
            Dim given As Integer = args.FindIndex(Function(a) a.Key.Equals(pname, StringComparison.OrdinalIgnoreCase))
            ' Arguments that match no parameter, by name or by position, are ignored, where SQL
            ' Server rejects the call.
            If given < 0 AndAlso position < args.Count AndAlso args(position).Key = "" Then given = position
            If given >= 0 Then
                vars(pname) = args(given).Value
            ElseIf m.Groups(2).Success Then
                vars(pname) = Evaluate(m.Groups(2).Value, vars)
            Else
                Throw New SqlFailure(201, "Procedure or function '" & name & "' expects parameter '" & pname & "', which was not supplied.")
            End If
            position += 1
        Next
        Dim text As String = CStr(body).Trim()
        Dim be As Match = Regex.Match(text, "^BEGIN\b(.*)\bEND\s*;?$", RO)
        If be.Success Then text = be.Groups(1).Value
        Dim ret As Integer = 0
        RunStatements(text, vars, w, True, ret)
        Return ret
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _con.Dispose()
    End Sub
End Class
