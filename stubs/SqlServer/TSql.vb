' Stand-in for SQL Server: rewrites the T-SQL forms SQLLib sends that SQLite lacks (TOP n, SCOPE_IDENTITY(),
' INFORMATION_SCHEMA.TABLES/COLUMNS, DELETE/UPDATE alias ... FROM, qualified SET columns, IDENTITY(1,1),
' CLUSTERED/WITH (...)/ON [PRIMARY], [dbo]. prefixes, several columns in one ALTER TABLE ADD, ADD CONSTRAINT
' ... DEFAULT ... FOR, N'...' literals). Everything else goes to SQLite as written.
Imports System.Text
Imports System.Text.RegularExpressions

Friend Module TSql
    Private Const RO As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
    ''' <summary>Prefix of the pseudo statement "table TAB column TAB default" that SqlRunner carries out.</summary>
    Public Const SetDefaultMarker As String = "--set default" & ControlChars.Tab

    Private ReadOnly InfoTables As String = "(SELECT 'dbo' AS TABLE_SCHEMA, name COLLATE NOCASE AS TABLE_NAME, " &
        "CASE type WHEN 'view' THEN 'VIEW' ELSE 'BASE TABLE' END AS TABLE_TYPE FROM sqlite_master " &
        "WHERE type IN ('table', 'view') AND name NOT LIKE 'sqlite!_%' ESCAPE '!' AND name <> '__standin_procedures')"
    Private ReadOnly InfoColumns As String = "(SELECT 'dbo' AS TABLE_SCHEMA, m.name COLLATE NOCASE AS TABLE_NAME, " &
        "p.name COLLATE NOCASE AS COLUMN_NAME, p.cid + 1 AS ORDINAL_POSITION, p.type AS DATA_TYPE, " &
        "CASE p.""notnull"" WHEN 0 THEN 'YES' ELSE 'NO' END AS IS_NULLABLE, p.dflt_value AS COLUMN_DEFAULT " &
        "FROM sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type = 'table' AND m.name <> '__standin_procedures')"
    Private ReadOnly Keywords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "JOIN", "FROM", "ON", "WHERE", "AND", "OR", "INNER", "OUTER", "LEFT", "RIGHT", "CROSS", "SET", "UPDATE", "DELETE"}

    ''' <summary>Splits at sep outside quotes, brackets and parentheses.</summary>
    Public Function SplitTopLevel(text As String, sep As Char) As List(Of String)
        Dim parts As New List(Of String)
        Dim depth As Integer = 0, start As Integer = 0, i As Integer = 0
        While i < text.Length
            Dim c As Char = text(i)
            If c = "'"c OrElse c = """"c OrElse c = "["c Then
                i = SkipQuoted(text, i)
                Continue While
            End If
            If c = "("c Then depth += 1
            If c = ")"c Then depth -= 1
            If c = sep AndAlso depth = 0 Then parts.Add(text.Substring(start, i - start)) : start = i + 1
            i += 1
        End While
        parts.Add(text.Substring(start))
        Return parts
    End Function

    Private Function SkipQuoted(text As String, i As Integer) As Integer
        Dim close As Char = If(text(i) = "["c, "]"c, text(i))
        i += 1
        While i < text.Length
            If text(i) = close Then
                If i + 1 < text.Length AndAlso text(i + 1) = close Then i += 2 : Continue While
                Return i + 1
            End If
            i += 1
        End While
        Return i
    End Function

    ''' <summary>Position of a whole word outside quotes and parentheses, or -1.</summary>
    Public Function IndexOfWord(text As String, word As String) As Integer
        Dim depth As Integer = 0, i As Integer = 0
        While i < text.Length
            Dim c As Char = text(i)
            If c = "'"c OrElse c = """"c OrElse c = "["c Then
                i = SkipQuoted(text, i)
                Continue While
            End If
            If c = "("c Then depth += 1
            If c = ")"c Then depth -= 1
            If depth = 0 AndAlso String.Compare(text, i, word, 0, word.Length, StringComparison.OrdinalIgnoreCase) = 0 _
                AndAlso (i = 0 OrElse Not IsWordChar(text(i - 1))) _
                AndAlso (i + word.Length >= text.Length OrElse Not IsWordChar(text(i + word.Length))) Then Return i
            i += 1
        End While
        Return -1
    End Function

    Private Function IsWordChar(c As Char) As Boolean
        Return Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c OrElse c = "."c
    End Function

    ''' <summary>[dbo].[Name] / dbo.Name / [Name] -> Name</summary>
    Public Function ObjectName(name As String) As String
        Dim parts As String() = name.Trim().Split("."c)
        Return parts(parts.Length - 1).Trim("["c, "]"c)
    End Function

    ''' <summary>The SQLite statement(s) for one T-SQL statement.</summary>
    Public Function Translate(st As String, isTableEmpty As Func(Of String, Boolean)) As List(Of String)
        Dim s As String = Regex.Replace(st, "(?:\[dbo\]|\bdbo)\s*\.\s*", "", RO)
        s = Regex.Replace(s, "(?<![\w'])N'", "'")
        s = Regex.Replace(s, "(?:\[INFORMATION_SCHEMA\]|\bINFORMATION_SCHEMA)\s*\.\s*(?:\[TABLES\]|TABLES\b)", InfoTables, RO)
        s = Regex.Replace(s, "(?:\[INFORMATION_SCHEMA\]|\bINFORMATION_SCHEMA)\s*\.\s*(?:\[COLUMNS\]|COLUMNS\b)", InfoColumns, RO)
        s = Regex.Replace(s, "\bSCOPE_IDENTITY\s*\(\s*\)|@@IDENTITY\b", "last_insert_rowid()", RO)
        Dim m As Match = Regex.Match(s, "^\s*SELECT\s+(DISTINCT\s+)?TOP\s*\(?\s*(\d+)\s*\)?\s", RO)
        If m.Success Then s = "SELECT " & m.Groups(1).Value & s.Substring(m.Length) & " LIMIT " & m.Groups(2).Value
        If Regex.IsMatch(s, "^\s*DELETE\s", RO) Then Return New List(Of String) From {Delete(s)}
        If Regex.IsMatch(s, "^\s*UPDATE\s", RO) Then Return New List(Of String) From {Update(s)}
        If Regex.IsMatch(s, "^\s*CREATE\s+TABLE\s", RO) Then Return New List(Of String) From {CreateTable(s)}
        m = Regex.Match(s, "^\s*ALTER\s+TABLE\s+(?<t>\[[^\]]+\]|\S+)\s+ADD\s+(?<body>.*)$", RO)
        If m.Success Then Return AlterAdd(m.Groups("t").Value, m.Groups("body").Value, isTableEmpty)
        Return New List(Of String) From {s}
    End Function

    ''' <summary>The table an alias (or table name) of a FROM clause stands for.</summary>
    Private Function TableOf(aliasName As String, fromClause As String) As String
        Dim a As String = aliasName.Trim("["c, "]"c)
        For Each m As Match In Regex.Matches(fromClause, "(\[[^\]]+\]|[\w]+)\s+(?:AS\s+)?\[?" & Regex.Escape(a) & "\]?(?![\w\.])", RO)
            If Not Keywords.Contains(m.Groups(1).Value) Then Return m.Groups(1).Value
        Next
        Return aliasName
    End Function

    ''' <summary>DELETE [FROM] x FROM tables WHERE ... -> DELETE FROM table WHERE rowid IN (SELECT x.rowid FROM ...)</summary>
    Private Function Delete(s As String) As String
        Dim m As Match = Regex.Match(s, "^\s*DELETE\s+(?:FROM\s+)?(?<x>\[[^\]]+\]|\w+)\s+FROM\s+(?<rest>.*)$", RO)
        If Not m.Success Then Return s
        Dim x As String = m.Groups("x").Value, rest As String = m.Groups("rest").Value
        Return "DELETE FROM " & TableOf(x, rest) & " WHERE rowid IN (SELECT " & x & ".rowid FROM " & rest & ")"
    End Function

    ''' <summary>UPDATE x SET a.c = v [FROM tables] [WHERE ...]: SET columns lose their qualifier; with FROM the
    ''' rows are chosen by rowid as for DELETE.</summary>
    Private Function Update(s As String) As String
        Dim m As Match = Regex.Match(s, "^\s*UPDATE\s+(?<x>\[[^\]]+\]|\w+)\s+SET\s+(?<body>.*)$", RO)
        If Not m.Success Then Return s
        Dim x As String = m.Groups("x").Value, body As String = m.Groups("body").Value
        Dim iFrom As Integer = IndexOfWord(body, "FROM"), iWhere As Integer = IndexOfWord(body, "WHERE")
        Dim useFrom As Boolean = iFrom >= 0 AndAlso (iWhere < 0 OrElse iFrom < iWhere)
        Dim endSets As Integer = If(useFrom, iFrom, If(iWhere >= 0, iWhere, body.Length))
        Dim sets As New List(Of String)
        For Each a As String In SplitTopLevel(body.Substring(0, endSets), ","c)
            sets.Add(Regex.Replace(a, "^\s*(?:(?:\[[^\]]+\]|\w+)\s*\.\s*)+", " "))
        Next
        Dim setText As String = String.Join(",", sets)
        If useFrom Then
            Dim rest As String = body.Substring(iFrom + 4)
            Return "UPDATE " & TableOf(x, rest) & " SET " & setText & " WHERE rowid IN (SELECT " & x & ".rowid FROM " & rest & ")"
        End If
        Return "UPDATE " & x & " SET " & setText & " " & body.Substring(endSets)
    End Function

    ''' <summary>IDENTITY(1,1) column -> INTEGER PRIMARY KEY AUTOINCREMENT (its PRIMARY KEY constraint dropped);
    ''' CLUSTERED, WITH (...) and ON [PRIMARY] dropped; (max) -> (-1).</summary>
    Private Function CreateTable(s As String) As String
        s = Regex.Replace(s, "\b(?:TEXTIMAGE_)?ON\s+\[PRIMARY\]", "", RO)
        s = Regex.Replace(s, "\)\s*WITH\s*\([^()]*\)", ")", RO)
        s = Regex.Replace(s, "\b(?:NON)?CLUSTERED\b", "", RO)
        s = Regex.Replace(s, "\(\s*max\s*\)", "(-1)", RO)
        Dim m As Match = Regex.Match(s, "(?<n>\[[^\]]+\]|\w+)\s+(?<t>\w+)\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)", RO)
        If m.Success Then
            s = s.Substring(0, m.Index) & m.Groups("n").Value & " INTEGER PRIMARY KEY AUTOINCREMENT" & s.Substring(m.Index + m.Length)
            Dim col As String = Regex.Escape(m.Groups("n").Value.Trim("["c, "]"c))
            s = Regex.Replace(s, ",\s*CONSTRAINT\s+(?:\[[^\]]+\]|\w+)\s+PRIMARY\s+KEY\s*\(\s*\[?" & col & "\]?\s*(?:ASC|DESC)?\s*\)", "", RO)
        End If
        Return s
    End Function

    ''' <summary>ALTER TABLE t ADD c1 def1, c2 def2 -> one ALTER TABLE ... ADD COLUMN per column (NOT NULL without
    ''' DEFAULT only on an empty table, as SQL Server allows); ADD CONSTRAINT n DEFAULT v FOR c -> set default.</summary>
    Private Function AlterAdd(table As String, body As String, isTableEmpty As Func(Of String, Boolean)) As List(Of String)
        Dim result As New List(Of String)
        Dim name As String = table.Trim("["c, "]"c)
        Dim m As Match = Regex.Match(body, "^\s*CONSTRAINT\s+(?:\[[^\]]+\]|\w+)\s*DEFAULT\s*(?<v>.+?)\s+FOR\s+(?<c>\[[^\]]+\]|\w+)\s*$", RO)
        If m.Success Then
            result.Add(SetDefaultMarker & name & ControlChars.Tab & m.Groups("c").Value.Trim("["c, "]"c) & ControlChars.Tab & m.Groups("v").Value)
            Return result
        End If
        For Each def As String In SplitTopLevel(body, ","c)
            Dim d As String = Regex.Replace(def, "\(\s*max\s*\)", "(-1)", RO)
            If Regex.IsMatch(d, "\bNOT\s+NULL\b", RO) AndAlso Not Regex.IsMatch(d, "\bDEFAULT\b", RO) AndAlso isTableEmpty(name) Then
                d = Regex.Replace(d, "\bNOT\s+NULL\b", "", RO)
            End If
            result.Add("ALTER TABLE " & table & " ADD COLUMN " & d.Trim())
        Next
        Return result
    End Function

End Module
