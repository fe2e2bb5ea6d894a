' Describes a SQL Server table as a set of ColumnBuilder objects keyed by column name, added one
' by one or read from the rows of a schema table. It turns that set into CREATE TABLE or ALTER
' TABLE ... ADD text. Comparing two builders lists the columns one has and the other lacks, which
' is the input GeatAddcolssql expects. GetDataTable makes a DataTable whose columns carry their
' ColumnBuilder in ExtendedProperties under the key ColumnBuilder, and the shared ColumnBuilder
' methods read that key to add typed SqlCommand parameters and build INSERT text. When no column
' carries the key, those methods fall back to bare column names.
Imports System.Data.SqlClient
Imports System.Data
Namespace Tables
Public Class TableBuilder

    Public Overridable Property TableName As String
    ''' <summary>
    ''' Stays Nothing until the first Addcolumn, so GetColumn, GetPk, GetCreatetablesql and the
    ''' comparison methods need at least one column added first. Generated SQL lists columns in the
    ''' dictionary's enumeration order.
    ''' </summary>
    Public Overridable Property CBList As Dictionary(Of String, ColumnBuilder)

    Public Sub New(tableName As String)
        Me.TableName = tableName
    End Sub
    ''' <summary>
    ''' Builds one ColumnBuilder per schema row, in row order.
    ''' </summary>
    Public Sub New(tablename As String, schemaTable As DataTable)
        Me.TableName = tablename

        For Each row As DataRow In schemaTable.Rows
            Dim colb As New ColumnBuilder(row, Me)
            Addcolumn(colb)
        Next


    End Sub
    ''' <summary>
    ''' Adding a second column with the same name makes Dictionary.Add throw, so column names must
    ''' be unique.
    ''' </summary>
    Public Function Addcolumn(ByVal cb As ColumnBuilder)
        If Me.CBList Is Nothing Then Me.CBList = New Dictionary(Of String, ColumnBuilder)
        Me.CBList.Add(cb.ColumnName, cb)
        Return cb

    End Function
    ''' <summary>
    ''' Same duplicate rule as the other overload. The key and auto-increment flags are set after
    ''' construction because this constructor does not take them.
    ''' </summary>
    Public Function Addcolumn(ByVal columnName As String, Optional columnType As SqlDbType = SqlDbType.VarChar, Optional Allownull As Boolean = True, Optional size As Integer = 50, Optional ispk As Boolean = False, Optional isAutoIncrement As Boolean = False) As ColumnBuilder
        If Me.CBList Is Nothing Then Me.CBList = New Dictionary(Of String, ColumnBuilder)
        Dim cb As New ColumnBuilder(Me, columnName, columnType, Allownull, size)
        cb.ISPK = ispk
        cb.IsAutoIncrement = isAutoIncrement
        Me.CBList.Add(cb.ColumnName, cb)
        Return cb
    End Function
    ''' <summary>
    ''' Returns Nothing when the name is absent, since the function then ends without a Return.
    ''' </summary>
    Public Function GetColumn(ByVal columnname As String) As ColumnBuilder
        If Me.CBList.ContainsKey(columnname) Then
            Return Me.CBList.Item(columnname)
        End If
    End Function
    ''' <summary>
    ''' Lists the columns of tb whose names are not in this builder; columns found only in this
    ''' builder are ignored. For example, if this builder has Id and Name and tb has Id, Name and
    ''' Age, the result is Age alone. GetNewColumns gives the same result.
    ''' </summary>
    Public Function FindExtra(tb As TableBuilder) As List(Of ColumnBuilder)
        Dim lst As New List(Of ColumnBuilder)

        For Each cb In tb.CBList.Values
            If Not Me.CBList.ContainsKey(cb.ColumnName) Then
                lst.Add(cb)

            End If


        Next

        Return lst

    End Function
    ''' <summary>
    ''' Joins each column's definition after a single ADD. For Age Int and Note VarChar 20 it gives:
    ''' ALTER TABLE [dbo].[T] ADD  Age Int  NULL, Note varchar( 20)  NULL. An empty list gives an
    ''' empty string, so callers can skip the statement.
    ''' </summary>
    Public Shared Function GeatAddcolssql(tablename As String, lst As List(Of ColumnBuilder)) As String
        If lst.Count = 0 Then Return ""

        Dim sb As String = "ALTER TABLE [dbo].[" + tablename + "] ADD "

        Dim i As Int32
        For Each cb In lst
            If i > 0 Then
                sb += ","
            End If
            sb += cb.GetColsql()
            i += 1
        Next
        Return sb
    End Function

    ''' <summary>
    ''' Returns the first ISPK column in enumeration order, or Nothing if there is none. Only this
    ''' one column ends up in the key constraint.
    ''' </summary>
    Public Function GetPk() As ColumnBuilder
        For Each c In CBList.Values
            If c.ISPK Then
                Return c
            End If

        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Column definitions are separated by " , ". With a key column, a clustered constraint named
    ''' PK_ plus the table name is appended on that single column, and the table is placed ON
    ''' [PRIMARY]. Without one, the statement just closes the column list.
    ''' </summary>
    Public Function GetCreatetablesql(Optional bHasidentity As Boolean = False) As String

        Dim s As String = "CREATE TABLE [dbo].[" + Me.TableName + "]("

        Dim i As Int32
        Dim pkcb As ColumnBuilder = Me.GetPk
        For Each cb In Me.CBList.Values
            If i > 0 Then
                s += " , "
            End If
            s += cb.GetColsql
            i += 1
        Next

        If pkcb IsNot Nothing Then
            s += ", Constraint [PK_" + TableName + "] PRIMARY KEY CLUSTERED"
            s = s + "(" + vbTab + "[" + pkcb.ColumnName + "] Asc"
            s += ")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON, OPTIMIZE_FOR_SEQUENTIAL_KEY = OFF) ON [PRIMARY]"
            ' This parenthesis closes the column list opened on the first line of the statement;
            ' the one before WITH closes the key column list.
            s += ") ON [PRIMARY]"
        Else
            s += ")"
        End If

        Return s
    End Function

    Public Function GetNewColumns(TB As TableBuilder) As List(Of ColumnBuilder)
        Dim lst As New List(Of ColumnBuilder)
        For Each cb As ColumnBuilder In TB.CBList.Values
            If Not Me.CBList.ContainsKey(cb.ColumnName) Then
                lst.Add(cb)
            End If
        Next
        Return lst
    End Function

    ''' <summary>
    ''' Each column is created by name only, so it gets the DataColumn default type String. When
    ''' bincludePrimarykey is False, every ISPK column is dropped. The ColumnBuilder attached to
    ''' each column is what AddParameters and GetAddnewSQL look for.
    ''' </summary>
    Public Function GetDataTable(Of t As {DataTable, New})(bincludePrimarykey As Boolean) As t
        Dim dt As New t
        dt.TableName = Me.TableName
        Dim col As DataColumn
        For Each cb As ColumnBuilder In Me.CBList.Values
            If bincludePrimarykey Then
                col = New DataColumn(cb.ColumnName)
                dt.Columns.Add(col)
                col.ExtendedProperties.Add("ColumnBuilder", cb)
            ElseIf Not cb.ISPK Then
                col = New DataColumn(cb.ColumnName)
                dt.Columns.Add(col)
                col.ExtendedProperties.Add("ColumnBuilder", cb)
            End If
        Next
        Return dt
    End Function

    ''' <summary>
    ''' Holds one column's definition: name, SQL type, size, nullability, and the key, identity and
    ''' unique-identifier flags. It also creates matching SqlCommand parameters.
    ''' </summary>
    Public Class ColumnBuilder
        Public Allownull As Boolean = True
        Public Property defaultval As Object = Nothing
        ''' <summary>
        ''' When True, GetColsql writes uniqueidentifier and NOT NULL, regardless of ColumnType and
        ''' Allownull.
        ''' </summary>
        Public isuniqueid As Boolean = False

        Public Property Parent As TableBuilder
        Public Property Size As Integer = 50
        Public Property ColumnName As String
        Public Property ColumnType As SqlDbType = SqlDbType.VarChar


        Public Property ShouldWrite As Boolean = True
        Public Property Index As Integer
        Public Property ISPK As Boolean
        Public Property IsAutoIncrement As Boolean
        Public Doesexist As Boolean



        ''' <summary>
        ''' The schema row this column was read from, if any. The copy constructor re-reads this row
        ''' instead of copying fields.
        ''' </summary>
        Private _schemarow As DataRow

        Public Sub New(ColumnName As String, ShouldWrite As Boolean, index As Integer)
            Me.ColumnName = ColumnName
            Me.ShouldWrite = ShouldWrite
            Me.Index = index

        End Sub
        ''' <summary>
        ''' If the source has a schema row, the copy re-reads that row and ignores index, so Index
        ''' stays 0 and ShouldWrite stays True. Otherwise every field is copied and Index is taken
        ''' from the argument.
        ''' </summary>
        Public Sub New(cb As ColumnBuilder, index As Integer)
            If cb._schemarow IsNot Nothing Then
                Me.Parent = cb.Parent

                _schemarow = cb._schemarow
                With _schemarow
                    Me.ColumnName = .Item(0)
                    Me.Size = .Item(2)
                    Me.ColumnType = getsqltypefrom(.Item(5))
                    Me.Allownull = .Item(8)
                    If .Item(12) And .Item(13) Then
                        Me.ISPK = True

                    End If
                    Me.IsAutoIncrement = .Item(13)

                End With

            Else

                With cb
                    Me.ColumnName = .ColumnName
                    Me.ShouldWrite = .ShouldWrite

                    Me.Index = index
                    Me.Size = .Size
                    Me.Allownull = .Allownull
                    Me.isuniqueid = .isuniqueid
                    Me.defaultval = .defaultval
                    Me.Parent = .Parent
                    Me.ISPK = .ISPK
                    Me.ColumnType = .ColumnType
                    Me.IsAutoIncrement = .IsAutoIncrement

                End With
            End If

        End Sub


        ''' <summary>
        ''' Reads the schema row by position: item 0 as the name, 2 as the size, 5 as a .NET Type
        ''' mapped by getsqltypefrom, and 8 as the null flag. The column is marked as the key only
        ''' when items 12 and 13 are both True, and item 13 alone sets IsAutoIncrement.
        ''' </summary>
        Public Sub New(Schemarow As DataRow, parent As TableBuilder)
            Me.Parent = parent


            _schemarow = Schemarow
            With Schemarow
                Me.ColumnName = .Item(0)
                Me.Size = .Item(2)
                Me.ColumnType = getsqltypefrom(.Item(5))
                Me.Allownull = .Item(8)
                If .Item(12) And .Item(13) Then
                    Me.ISPK = True

                End If
                Me.IsAutoIncrement = .Item(13)

            End With

        End Sub

        ''' <summary>
        ''' Maps the listed CLR types to SQL types, for example Integer to Int and Double to Float.
        ''' Any other type, such as Decimal, throws and aborts building that column.
        ''' </summary>
        Private Function getsqltypefrom(stype As Type) As SqlDbType
            If stype Is GetType(Integer) Then
                Return SqlDbType.Int
            ElseIf stype Is GetType(Long) Then
                Return SqlDbType.BigInt
            ElseIf stype Is GetType(Date) Then
                Return SqlDbType.DateTime
            ElseIf stype Is GetType(String) Then
                Return SqlDbType.VarChar
            ElseIf stype Is GetType(Short) Then
                Return SqlDbType.SmallInt
            ElseIf stype Is GetType(Byte()) Then
                Return SqlDbType.Binary
            ElseIf stype Is GetType(Boolean) Then
                Return SqlDbType.Bit
            ElseIf stype Is GetType(Single) Then
                Return SqlDbType.Real

            ElseIf stype Is GetType(Double) Then
                Return SqlDbType.Float


            End If

            Throw New Exception("Data type not supported " + stype.ToString())

        End Function

        Public Sub New(parent As TableBuilder, columnName As String, Optional columnType As SqlDbType = SqlDbType.VarChar, Optional Allownull As Boolean = True, Optional size As Integer = 50)
            Me.Parent = parent
            Me.ColumnName = columnName
            Me.ColumnType = columnType
            Me.Size = size
            Me.Allownull = Allownull
        End Sub
        ''' <summary>
        ''' The parameter name is @ plus the column name, matching the placeholders that
        ''' GetAddnewSQL writes. SourceColumn lets a data adapter fill the parameter from the row's
        ''' column of that name.
        ''' </summary>
        Public Function AddParamater(cmd As SqlCommand) As SqlParameter
            Dim p As SqlParameter = cmd.Parameters.Add("@" + ColumnName, ColumnType)
            p.SourceColumn = ColumnName
            Return p

        End Function
        ''' <summary>
        ''' The output variant used for the key, so the value assigned by SCOPE_IDENTITY in the
        ''' insert text can be read back after execution.
        ''' </summary>
        Public Function AddOutputParamater(cmd As SqlCommand) As SqlParameter
            Dim p As SqlParameter = cmd.Parameters.Add("@" + ColumnName, ColumnType)
            p.Direction = ParameterDirection.Output
            p.SourceColumn = ColumnName
            Return p

        End Function


        ''' <summary>
        ''' When any column has a builder, columns without one get no parameter. With
        ''' bgetprimaryOutput, the key column becomes an output parameter, which pairs with
        ''' GetAddnewSQL called with bgetPrimaryKey. Without any builders, the work passes to
        ''' AddParametersfromcols.
        ''' </summary>
        Public Shared Sub AddParameters(dt As DataTable, cmd As SqlCommand, Optional bgetprimaryOutput As Boolean = False)
            If Not HasBuilders(dt) Then
                AddParametersfromcols(dt, cmd)
                Return
            End If

            Dim cb As ColumnBuilder


            For Each col As DataColumn In dt.Columns
                cb = col.ExtendedProperties.Item("ColumnBuilder")
                If cb IsNot Nothing Then
                    If Not bgetprimaryOutput Then
                        cb.AddParamater(cmd)

                    Else
                        If cb.ISPK Then
                            cb.AddOutputParamater(cmd)
                        Else
                            cb.AddParamater(cmd)
                        End If
                    End If

                End If

            Next

        End Sub
        ''' <summary>
        ''' Adds one untyped parameter per column, named and sourced like the typed ones, so
        ''' SqlParameter infers each type from the value assigned later.
        ''' </summary>
        Public Shared Sub AddParametersfromcols(dt As DataTable, cmd As SqlCommand)
            For Each col As DataColumn In dt.Columns
                Dim p As New SqlParameter
                p.ParameterName = "@" + col.ColumnName
                p.SourceColumn = col.ColumnName
                cmd.Parameters.Add(p)
            Next
        End Sub
        Public Shared Function GetAddnewSQL(dt As DataTable, Optional bgetPrimaryKey As Boolean = False) As String
            Dim s As String
            If Not HasBuilders(dt) Then
                s = GetAddnewSQLFromcolnames(dt)
                Return s
            End If

            s = "Insert into " + dt.TableName + " ("
            Dim i As Integer
            Dim cb As ColumnBuilder
            Dim pkcb As ColumnBuilder = Nothing
            ' An auto-increment key column is left out of both lists because the server assigns it.
            ' Both loops must skip the same columns so the names line up with the placeholders.
            For Each col As DataColumn In dt.Columns
                cb = col.ExtendedProperties.Item("ColumnBuilder")
                If cb IsNot Nothing Then
                    If Not cb.ISPK OrElse Not cb.IsAutoIncrement Then
                        If i = 0 Then
                            s = s + cb.ColumnName
                        Else
                            s = s + "," + cb.ColumnName
                        End If
                        i += 1
                    Else
                        pkcb = cb
                    End If
                End If
            Next

            s = s + ") Values ("
            i = 0

            For Each col As DataColumn In dt.Columns
                cb = col.ExtendedProperties.Item("ColumnBuilder")
                If cb IsNot Nothing Then
                    If Not cb.ISPK OrElse Not cb.IsAutoIncrement Then

                        If i = 0 Then
                            s = s + "@" + cb.ColumnName
                        Else
                            s = s + ",@" + cb.ColumnName
                        End If
                        i += 1
                    End If
                End If
            Next

            s = s + ");"
            ' The SELECT is added only when an auto-increment key was skipped. A plain key column
            ' stays in the insert lists and nothing is returned for it.
            If bgetPrimaryKey AndAlso pkcb IsNot Nothing Then
                s += vbCrLf + " SELECT @" + pkcb.ColumnName + " = SCOPE_IDENTITY()"


            End If
            Return s

        End Function

        ''' <summary>
        ''' Returns True as soon as any column carries the ColumnBuilder property; one such column
        ''' is enough to switch callers to the builder path.
        ''' </summary>
        Private Shared Function HasBuilders(dt As DataTable) As Boolean
            For Each col As DataColumn In dt.Columns
                If col.ExtendedProperties.Item("ColumnBuilder") IsNot Nothing Then Return True
            Next

            Return False

        End Function

        ''' <summary>
        ''' Fallback that uses every column, key included, with no identity handling.
        ''' </summary>
        Public Shared Function GetAddnewSQLFromcolnames(dt As DataTable) As String
            Dim s As String = "Insert into " + dt.TableName + " ("
            Dim i As Integer
            For Each col As DataColumn In dt.Columns
                If i = 0 Then
                    s = s + col.ColumnName
                Else
                    s = s + "," + col.ColumnName
                End If
                i += 1

            Next
            s = s + ") Values ("
            i = 0

            For Each col As DataColumn In dt.Columns
                If i = 0 Then
                    s = s + "@" + col.ColumnName
                Else
                    s = s + ",@" + col.ColumnName
                End If
                i += 1

            Next

            s = s + ");"

            Return s
        End Function


        ''' <summary>
        ''' Two builders are equal when their column names match; no other setting, Parent included,
        ''' is compared.
        ''' </summary>
        Public Overloads Overrides Function equals(obj As Object) As Boolean
            Dim o As ColumnBuilder = TryCast(obj, ColumnBuilder)
            If o Is Nothing Then Return False

            Return Me.ColumnName = o.ColumnName


        End Function
        ''' <summary>
        ''' Writes name, type, identity and nullability. Name as VarChar size 50 allowing nulls
        ''' gives " Name varchar( 50)  NULL", and an auto-increment key Id of type Int gives " Id
        ''' Int  IDENTITY(1,1)  NOT NULL". Size is written only for the character and binary types
        ''' listed; all other types use the enum name alone.
        ''' </summary>
        Public Function GetColsql() As String
            Dim sb As String = " " + ColumnName
            If isuniqueid Then
                sb += " uniqueidentifier"

            ElseIf Me.ColumnType = SqlDbType.VarChar Then
                sb += " varchar( " & Size & ") "
            ElseIf Me.ColumnType = SqlDbType.Binary Then
                sb += " Binary( " & Size & ") "
            ElseIf Me.ColumnType = SqlDbType.NVarChar OrElse Me.ColumnType = SqlDbType.Char OrElse Me.ColumnType = SqlDbType.NChar OrElse Me.ColumnType = SqlDbType.VarBinary Then
                sb += " " + Me.ColumnType.ToString + "( " & Size & ") "

            Else
                sb += " " + Me.ColumnType.ToString + " "

            End If
            If Me.IsAutoIncrement Then
                sb += " IDENTITY(1,1) "
            End If
            ' A key or unique-identifier column is always NOT NULL, whatever Allownull says.
            If ISPK OrElse isuniqueid Then
                sb += " NOT NULL"
            Else
                If Allownull Then
                    sb += " NULL"
                Else
                    sb += " NOT NULL"

                End If
            End If

            Return sb

        End Function

    End Class

End Class

End Namespace
