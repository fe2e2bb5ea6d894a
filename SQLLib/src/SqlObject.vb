' SqlObject is the base for objects mapped to SQL Server tables, and its nested JoinInfo builds
' queries for them step by step. SqlData creates the root JoinInfo once and caches it on the
' object. InnerJoin and OuterJoin add child JoinInfos for properties, and Where, Order and Update
' calls add clause objects to whichever node they are called on. GetCommand numbers the @valueN
' parameters and emits one SqlCommand, walking root first and then each join depth-first.
' BuildList walks a result DataTable in that same depth-first order, and column builders map the
' columns back onto properties. They remove duplicates by primary key through per-builder
' hashtables, and ClearSqlObj then detaches the query from the object. GetSaveCmd and
' GetDeleteCommand build single-row insert, update and delete commands from the same column
' metadata.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Data.SqlClient
Imports CR

''' <summary>
''' Subclasses supply the table name and the key column name. Everything else here, including query
''' building, saving, equality and hashing, works from those two names, the PrimaryKey value and the
''' type's property metadata from TWMHolder.
''' </summary>
Public MustInherit Class SqlObject
    Inherits ValidatingObject
    Implements IUniqueIDObject
    Implements IDataErrorInfo

    ''' <summary>
    ''' Starts as True and is read through the null-conditional ?.T in SetRowValue, so there a null
    ''' reference counts as false and a present SqlObject counts as true while T keeps its initial
    ''' value.
    ''' </summary>
    Public T As Object = True
    Public Overridable Property TAG As Object
    ''' <summary>
    ''' Defaults to 0, which IsNew treats as unsaved, so a fresh instance produces an insert from
    ''' GetSaveCommand. It is typed Object, so every comparison against it below is late-bound.
    ''' </summary>
    Public Overridable Property PrimaryKey As Object = 0 Implements IUniqueIDObject.PrimaryKey
    ''' <summary>
    ''' Holds the cached query from SqlData. A child JoinInfo also sets it on the SqlObject it
    ''' creates. WhereInfo, UpdateInfo and Orderinfo read the table alias back through this field
    ''' when SQL is generated, so it must still point at the owning JoinInfo at that time.
    ''' ClearSqlObj resets it to Nothing.
    ''' </summary>
    Private _Jinfo As JoinInfo
    Protected _TableName As String = ""
    Public MustOverride ReadOnly Property GetTableName As String
    Public MustOverride ReadOnly Property PrimaryKeyName As String

    ''' <summary>
    ''' Only stores the value. Whether it affects the SQL depends on how a subclass implements
    ''' GetTableName.
    ''' </summary>
    Public Overridable Sub SetTableName(tableName As String)
        _TableName = tableName
    End Sub

    ''' <summary>
    ''' The base version ignores the property name and needs a public parameterless constructor on
    ''' stype, or Activator throws MissingMethodException.
    ''' </summary>
    Public Overridable Function CreatePropertyObject(spropname As String, stype As Type) As Object
        Return Activator.CreateInstance(stype)
    End Function

    Public Overridable ReadOnly Property IsValid As Boolean Implements IUniqueIDObject.IsValid
        Get
            ' The object counts as valid only if no validation result carries a non-empty message.
            ' A result whose message is empty does not make the object invalid.
            Dim VR = Validate(New ValidationContext(Me))
            For Each vresults In VR
                If vresults.ErrorMessage <> "" Then Return False
            Next
            Return True
        End Get
    End Property

    Public Overridable ReadOnly Property [Error] As String Implements IDataErrorInfo.Error
        Get
            ' All validation messages are joined with single spaces. The result is Nothing, not an
            ' empty string, when there are none, which data-binding callers of IDataErrorInfo
            ' treat as no error.
            Dim VR = Validate(New ValidationContext(Me))
            Dim sreturn As String = Nothing
            For Each vresults In VR
                ' sreturn starts as Nothing, and VB compares a Nothing string as equal to "", so
                ' the first message gets no leading space. For example, messages "A" and "B" give
                ' "A B".
                If sreturn <> "" Then sreturn += " "
                sreturn += vresults.ErrorMessage
            Next
            If sreturn = String.Empty Then Return Nothing
            Return sreturn
        End Get
    End Property

    Public Overridable ReadOnly Property Item(propertyName As String) As String Implements IDataErrorInfo.Item
        Get
            ' The property name is only passed along in the context's Items dictionary. Validate
            ' still validates the whole object, so the messages returned here are not filtered to
            ' this one property.
            Dim res As New Dictionary(Of Object, Object)
            res.Add(propertyName, propertyName)
            Dim vc = New ValidationContext(Me, res)
            Dim VR = Validate(vc)
            Dim sreturn As String = ""
            For Each vresults In VR
                If sreturn <> "" Then sreturn += " "
                sreturn += vresults.ErrorMessage
            Next
            If sreturn = String.Empty Then Return Nothing
            Return sreturn
        End Get
    End Property

    ''' <summary>
    ''' Uses the TryValidateObject overload without validateAllProperties, so among property
    ''' attributes only Required is evaluated, plus type-level checks. The results list is returned
    ''' whether or not validation passed.
    ''' </summary>
    Public Function Validate(validationContext As ValidationContext) As IEnumerable(Of ValidationResult)
        Dim vr As New List(Of ValidationResult)
        Validator.TryValidateObject(Me, validationContext, vr)
        Return vr
    End Function

    ''' <summary>
    ''' A key of Nothing or 0 means not yet stored. With the default key of 0, or after a failed
    ''' insert leaves 0, GetSaveCommand builds an insert. A key of 42 builds an update.
    ''' </summary>
    Public ReadOnly Property IsNew As Boolean Implements IUniqueIDObject.IsNew
        Get
            If PrimaryKey Is Nothing Then Return True
            ' The late-bound comparison converts the key to a number. A key that cannot convert,
            ' such as the string "abc", throws InvalidCastException instead of returning False.
            If PrimaryKey = 0 Then Return True
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Creates the JoinInfo only on the first call and caches it in _Jinfo, so repeated SqlData()
    ''' calls keep adding joins and clauses to the same query until ClearSqlObj resets it.
    ''' </summary>
    Public Function SqlData() As JoinInfo
        If _Jinfo Is Nothing Then _Jinfo = New JoinInfo(Me)
        Dim tw = TWMHolder.Inst.GetTypeWrapper(GetTypeLookup, True)
        ' The null-conditional makes a Dict of Nothing compare as Nothing, so no exception is
        ' raised in that case. The throw happens only when the type wrapper exists with zero
        ' entries.
        If tw.Dict?.Count = 0 Then Throw New Exception("No sub class of property names found")
        Return _Jinfo
    End Function

    ''' <summary>
    ''' Builds a JoinInfo(Of t) whose root builder creates instances of t for result rows, and it
    ''' skips the empty-metadata check above. If _Jinfo already exists, that existing JoinInfo is
    ''' returned whatever its kind.
    ''' </summary>
    Public Function SqlData(Of t As SqlObject)() As JoinInfo
        If _Jinfo Is Nothing Then _Jinfo = New JoinInfo(Of t)(Me)
        Return _Jinfo
    End Function

    ''' <summary>
    ''' The type used for every metadata lookup, in SqlData, GetPDW, the column builders and
    ''' GetPreOperator. Overriding it lets an object take its column mapping from another type.
    ''' </summary>
    Public Overridable ReadOnly Property GetTypeLookup As Type
        Get
            Return Me.GetType
        End Get
    End Property

    Public Overridable Function DBCloneMe() As SqlObject
        Return TWMHolder.Inst.DBCloneobject(Me)
    End Function

    Public Overridable Sub DBCopymeToTarget(TargetObj As SqlObject)
        TWMHolder.Inst.DBCopyToTarget(Me, TargetObj)
    End Sub

    ''' <summary>
    ''' Two objects are equal when they have exactly the same runtime type and their keys compare
    ''' equal late-bound. So two unsaved instances of one class, both with key 0, are equal.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing OrElse Me.GetType IsNot obj.GetType Then Return False
        Dim itf = TryCast(obj, SqlObject)
        If itf IsNot Nothing Then
            Return itf.PrimaryKey = Me.PrimaryKey
        End If
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>
    ''' Converts the key to Integer, so a key of Nothing hashes as 0. A key that cannot convert to
    ''' Integer throws InvalidCastException. Equal integer keys give equal hashes, which agrees with
    ''' Equals.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return CType(PrimaryKey, Integer).GetHashCode
    End Function

    ''' <summary>
    ''' One node in a join tree. The root has no PDW and no _Parent, and each InnerJoin or OuterJoin
    ''' hangs a child node on a property of the parent's object. SQL generation, parameter
    ''' numbering, parameter adding and column mapping all recurse through _lstJoins in the same
    ''' depth-first order, and that shared order is what keeps the names, aliases and result columns
    ''' lined up.
    ''' </summary>
    Public Class JoinInfo
        Inherits NTOBJect

        Public Ex As Exception
        ''' <summary>
        ''' Nothing only on the root. Almost every method branches on it to tell the root, which
        ''' writes Select, From, Where and Order By, from a joined node, which adds to the parent's
        ''' text.
        ''' </summary>
        Friend PDW As PDWrap
        ''' <summary>
        ''' A value of -1 means the command keeps its default timeout. Any other value is copied
        ''' onto the SqlCommand in GetCommand.
        ''' </summary>
        Public CommandTimeout As Integer = -1
        ''' <summary>
        ''' When False, ClearSqlObj keeps the SqlObject, its back-pointer and the clause lists, so
        ''' the same JoinInfo can build SQL again after BuildList.
        ''' </summary>
        Public ShouldClearAfterBuildList As Boolean = True
        ''' <summary>
        ''' Set by the child constructor when the joined property is a collection. The default ON
        ''' clause then uses the parent's key name on both sides instead of the child's.
        ''' </summary>
        Protected ISList As Boolean
        ''' <summary>
        ''' This node's number in its alias "tab" &amp; n. It stays 0 on the root, so a root with
        ''' joins is aliased tab0.
        ''' </summary>
        Protected currentJoincount As Integer
        Protected _Parent As JoinInfo
        Protected _lstJoins As List(Of JoinInfo)
        Protected _lstWhere As List(Of WhereBase)
        Protected _lstOrder As List(Of Orderinfo)
        Protected _lstUpdate As List(Of UpdateInfo)
        ''' <summary>
        ''' Only the root's counter is used. IncJoinCount always walks up to the root, so every node
        ''' in the tree, however deep, gets a distinct number: 1, 2, 3 and so on.
        ''' </summary>
        Protected _JointCount As Integer
        ''' <summary>
        ''' Either empty or "TOP n ". It is inserted straight after "Select " or after the alias in
        ''' Getupdates.
        ''' </summary>
        Protected _Top As String = ""
        Public QueryType As queryTypes = queryTypes.Select
        ''' <summary>
        ''' The join keyword, "inner join" or "left outer join", written before this node's table in
        ''' FromSQL and UpdateFromSQL.
        ''' </summary>
        Private sjoin As String = ""
        Private _colinfoBuilder As ColinfoBuilderBase

        ''' <summary>
        ''' For the root this is " From " plus the table name, aliased when there are joins. For a
        ''' child it is its join keyword, table, alias and ON condition, which GetFrom appends after
        ''' the parent's text.
        ''' </summary>
        Public Function FromSQL() As String
            If PDW Is Nothing Then
                Return " From " & PartFrom()
            Else
                Dim sOn As String
                If PDW.JC IsNot Nothing Then
                    ' Example: when PDW.JC is set with source column CustomerID and target column
                    ' ID, a child tab1 under root tab0 gives " ON tab0.CustomerID = tab1.ID".
                    sOn = " ON " & ParentAlias & "." & PDW.JC.SourceCol & " = " & sAlias & "." & PDW.JC.TargetCol
                Else
                    ' Without PDW.JC the same key name is used on both sides. A single Customer
                    ' property joins on Customer's key name. A collection of Lines joins on the
                    ' parent's key name, giving for example "tab0.OrderID = tab2.OrderID".
                    Dim pkName As String = ""
                    If ISList Then
                        pkName = _Parent.SQLObject.PrimaryKeyName
                    Else
                        pkName = SQLObject.PrimaryKeyName
                    End If
                    sOn = " ON " & ParentAlias & "." & pkName & " = " & sAlias & "." & pkName
                End If
                If PDW Is Nothing AndAlso _lstJoins Is Nothing Then
                    Return " " & GetTableName() & sOn
                Else
                    Return sjoin & " " & GetTableName() & " as " & sAlias & sOn
                End If
            End If
        End Function

        ''' <summary>
        ''' Builds the FROM text pre-order: this node's part first, then each child's, with every
        ''' child appending to the text it receives. For example, " From Orders as tab0  inner join
        ''' Customers as tab1 ON ...".
        ''' </summary>
        Private Function GetFrom(Optional sfrom As String = "") As String
            If PDW Is Nothing Then
                sfrom = FromSQL()
            Else
                sfrom = sfrom & " " & FromSQL()
            End If
            If _lstJoins IsNot Nothing Then
                For Each ji In _lstJoins
                    sfrom = ji.GetFrom(sfrom)
                Next
            End If
            Return sfrom
        End Function

        ''' <summary>
        ''' A root without joins keeps its bare table name, matching sAlias, which then returns that
        ''' same name. Once there are joins, the root is written "Table as tab0".
        ''' </summary>
        Private Function PartFrom() As String
            If _lstJoins Is Nothing Then
                Return GetTableName()
            Else
                Return GetTableName() & " as " & sAlias
            End If
        End Function

        ''' <summary>
        ''' Builds the same join chain as GetFrom but through UpdateFromSQL, which names tables
        ''' rather than aliases in its ON conditions.
        ''' </summary>
        Private Function GetupdateFrom(Optional sfrom As String = "") As String
            If PDW Is Nothing Then
                sfrom = GetTableName()
            Else
                sfrom = sfrom & " " & UpdateFromSQL()
            End If
            If _lstJoins IsNot Nothing Then
                For Each ji In _lstJoins
                    sfrom = ji.GetupdateFrom(sfrom)
                Next
            End If
            Return sfrom
        End Function

        ''' <summary>
        ''' Matches FromSQL, but the ON condition uses the parent's and child's table names instead
        ''' of their tabN aliases.
        ''' </summary>
        Public Function UpdateFromSQL() As String
            If PDW Is Nothing Then
                Return " " & PartFrom()
            Else
                Dim sOn As String
                If PDW.JC IsNot Nothing Then
                    sOn = " ON " & ParentTableName & "." & PDW.JC.SourceCol & " = " & GetTableName() & "." & PDW.JC.TargetCol
                Else
                    Dim pkName As String = ""
                    If ISList Then
                        pkName = _Parent.SQLObject.PrimaryKeyName
                    Else
                        pkName = SQLObject.PrimaryKeyName
                    End If
                    sOn = " ON " & ParentTableName & "." & pkName & " = " & GetTableName() & "." & pkName
                End If
                Return sjoin & " " & GetTableName() & sOn
            End If
        End Function

        ''' <summary>
        ''' When set, GetSaveCommand always builds an insert, even for an object that already has a
        ''' key. The key column is then included in the insert, and the identity select is left off.
        ''' </summary>
        Public Property InsertPK As Boolean

        ''' <summary>
        ''' The root constructor. It leaves _Parent and PDW Nothing, which marks this node as the
        ''' root, and creates a builder bound to itself, normally ColinfoBuilderProtected or the
        ''' CIBuilder of the generic subclass.
        ''' </summary>
        Public Sub New(parent As SqlObject)
            _Parent = Nothing
            SQLObject = parent
            _colinfoBuilder = GetNewColBuilder(Nothing)
        End Sub

        Public Function CloneMe() As JoinInfo
            Return Nothing
        End Function

        Public Property SQLObject As SqlObject

        Public ReadOnly Property GetMe As JoinInfo
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' Detaches the query from the SqlObject so its next SqlData() call starts a fresh query.
        ''' It recurses into the joins and drops the clause lists and builders. _lstJoins itself is
        ''' kept. This runs at the end of BuildList and BuildHashTable.
        ''' </summary>
        Public Sub ClearSqlObj()
            If ShouldClearAfterBuildList Then
                If SQLObject IsNot Nothing Then SQLObject._Jinfo = Nothing
                SQLObject = Nothing
                If _lstJoins IsNot Nothing Then
                    For Each ji In _lstJoins
                        ji.ClearSqlObj()
                    Next
                End If
                _lstWhere = Nothing
                _lstOrder = Nothing
                _lstUpdate = Nothing
                ColBuilder = Nothing
            End If
        End Sub

        ''' <summary>
        ''' The child constructor. It looks up the property on the parent's object type, creates an
        ''' instance of that property's object type, points that instance's _Jinfo at this node so
        ''' its clauses resolve this node's alias, and takes the next join number from the root.
        ''' </summary>
        Public Sub New(parent As JoinInfo, sjoin As String, prop As String)
            _Parent = parent
            Me.sjoin = sjoin
            PDW = TWMHolder.Inst.GetPDW(parent.SQLObject.GetTypeLookup, prop)
            ' GetChildObject also sets ISList as a ByRef side effect. The resulting instance
            ' exists only to carry this node's table name, key name and clause back-pointer.
            SQLObject = GetChildObject(Activator.CreateInstance(PDW.PD.PropertyType), ISList)
            SQLObject._Jinfo = Me
            currentJoincount = parent.IncJoinCount()
        End Sub

        Protected Overridable Function GetTableName() As String
            Return SQLObject.GetTableName
        End Function

        ''' <summary>
        ''' The column on the child's side of the default join: PDW.JC.TargetCol when PDW.JC is set,
        ''' otherwise the same key name that FromSQL uses. Reading it on the root throws, because
        ''' PDW is Nothing there.
        ''' </summary>
        Public ReadOnly Property TargetColName As String
            Get
                If PDW.JC IsNot Nothing Then
                    Return PDW.JC.TargetCol
                ElseIf ISList Then
                    Return _Parent.SQLObject.PrimaryKeyName
                Else
                    Return SQLObject.PrimaryKeyName
                End If
            End Get
        End Property

        ''' <summary>
        ''' Switches the query to an UPDATE before checking that this is the root, so a call on a
        ''' joined node both throws and leaves that node marked as Update. The value is converted by
        ''' UpdateInfo, with enums becoming integers and SqlObjects becoming their keys.
        ''' </summary>
        Public Sub AddUpdate(prop As String, value As Object)
            QueryType = queryTypes.Update
            If PDW IsNot Nothing Then Throw New Exception("Cannot add updates to joined tables")
            If _lstUpdate Is Nothing Then _lstUpdate = New List(Of UpdateInfo)
            _lstUpdate.Add(New UpdateInfo(SQLObject, prop, value))
        End Sub

        ''' <summary>
        ''' Adds literal SET text. It still takes a parameter index in SetParameterIndexes but adds
        ''' no parameter to the command.
        ''' </summary>
        Public Sub AddUpdate(supdate As String)
            QueryType = queryTypes.Update
            If PDW IsNot Nothing Then Throw New Exception("Cannot add updates to joined tables")
            If _lstUpdate Is Nothing Then _lstUpdate = New List(Of UpdateInfo)
            _lstUpdate.Add(New UpdateInfo(SQLObject, supdate))
        End Sub

        ''' <summary>
        ''' Returns the new child rather than Me, so chained calls after InnerJoin or OuterJoin
        ''' apply to the joined table.
        ''' </summary>
        Private Function AddJoin(jo As JoinInfo) As JoinInfo
            If _lstJoins Is Nothing Then _lstJoins = New List(Of JoinInfo)
            _lstJoins.Add(jo)
            Return jo
        End Function

        ''' <summary>
        ''' Each call adds one to the root's counter and returns the new value. With a root tab0,
        ''' the joins Customer then Lines then Lines→Product get 1, 2 and 3 in the order they were
        ''' created.
        ''' </summary>
        Private Function IncJoinCount() As Integer
            If _Parent Is Nothing Then
                _JointCount += 1
                Return _JointCount
            Else
                Return _Parent.IncJoinCount()
            End If
        End Function

        ''' <summary>
        ''' Example: Orders.SqlData().InnerJoin("Customer") returns the Customer node, aliased tab1.
        ''' The property name must exist in the parent type's metadata for GetPDW to find it.
        ''' </summary>
        Public Function InnerJoin(prop As String) As JoinInfo
            Dim ji As New JoinInfo(Me, "inner join", prop)
            Return AddJoin(ji)
        End Function

        Public Function OuterJoin(prop As String) As JoinInfo
            Dim ji As New JoinInfo(Me, "left outer join", prop)
            Return AddJoin(ji)
        End Function

        Public Sub RemovelastWhere()
        End Sub

        ''' <summary>
        ''' Adds raw SQL for the condition. It is combined with the other conditions using " and "
        ''' exactly as written, without the table alias being added.
        ''' </summary>
        Public Sub Where(wherestr As String)
            setWhereList()
            _lstWhere.Add(New WhereInfo(wherestr, SQLObject))
        End Sub

        Public Sub Where(prop As String, value As Object)
            setWhereList()
            _lstWhere.Add(New WhereInfo("=", SQLObject, prop, value))
        End Sub

        Public Sub WhereGreater(prop As String, value As Object)
            setWhereList()
            _lstWhere.Add(New WhereInfo(">", SQLObject, prop, value))
        End Sub

        Public Sub WhereLess(prop As String, value As Object)
            setWhereList()
            _lstWhere.Add(New WhereInfo("<", SQLObject, prop, value))
        End Sub

        Public Sub WhereGreaterorEqual(prop As String, value As Object)
            setWhereList()
            _lstWhere.Add(New WhereInfo(">=", SQLObject, prop, value))
        End Sub

        Public Sub WhereLessorEqual(prop As String, value As Object)
            setWhereList()
            _lstWhere.Add(New WhereInfo("<=", SQLObject, prop, value))
        End Sub

        Public Sub WhereNotEqual(prop As String, value As Object)
            setWhereList()
            _lstWhere.Add(New WhereInfo("<>", SQLObject, prop, value))
        End Sub

        Private Sub setWhereList()
            If _lstWhere Is Nothing Then _lstWhere = New List(Of WhereBase)
        End Sub

        ''' <summary>
        ''' A list of Nothing adds no condition at all. An empty list still adds a condition that
        ''' matches no rows, as GetFullSQLClause shows.
        ''' </summary>
        Public Sub WhereIn(prop As String, lst As IEnumerable)
            If lst IsNot Nothing Then
                setWhereList()
                _lstWhere.Add(New WhereinInfo(SQLObject, prop, lst))
            End If
        End Sub

        Public Overridable Sub SetParameterIndexes(ByRef i As Integer)
            If PDW Is Nothing Then i = 0
            If _lstUpdate IsNot Nothing Then
                For Each ui In _lstUpdate
                    ui.SetIndex(i)
                Next
            End If
            If _lstWhere IsNot Nothing Then
                For Each wb In _lstWhere
                    wb.SetIndex(i)
                Next
            End If
            If _lstJoins IsNot Nothing Then
                For Each ji In _lstJoins
                    ji.SetParameterIndexes(i)
                Next
            End If
        End Sub

        ''' <summary>
        ''' The sort column is prefixed with this node's alias. A child's ORDER BY items follow its
        ''' parent's in Getorder's depth-first order.
        ''' </summary>
        Public Sub OrderAscending(sprop As String)
            Dim oi As New Orderinfo("ASC", SQLObject, sprop)
            If _lstOrder Is Nothing Then _lstOrder = New List(Of Orderinfo)
            _lstOrder.Add(oi)
        End Sub

        Public Sub OrderDescending(sprop As String)
            Dim oi As New Orderinfo("DESC", SQLObject, sprop)
            If _lstOrder Is Nothing Then _lstOrder = New List(Of Orderinfo)
            _lstOrder.Add(oi)
        End Sub

        ''' <summary>
        ''' Replaces any earlier count. The text is written with no separator, so it relies on its
        ''' trailing space before the column list.
        ''' </summary>
        Public Sub Top(ncount As Integer)
            _Top = "TOP " & ncount & " "
        End Sub

        Public Overridable Function GetSQL() As String
            Dim ssql As String = ""
            Dim nindex As Integer = 0
            SetParameterIndexes(nindex)
            If QueryType = queryTypes.Select Then
                ssql = GetSelects("") & vbCrLf
                ssql = ssql & GetFrom("") & vbCrLf
            ElseIf QueryType = queryTypes.Update Then
                ssql = Getupdates()
            ElseIf QueryType = queryTypes.Delete Then
                ' Example: with no joins this gives "Delete from Orders  From Orders" followed by
                ' any WHERE, which SQL Server accepts as a DELETE with a FROM clause.
                ssql = "Delete from " & GetTableName() & " "
                ssql = ssql & GetFrom("") & vbCrLf
            End If
            ssql &= GetWhere("")
            ssql = ssql & Getorder("") & vbCrLf
            Return ssql
        End Function

        Private Function Getupdates() As String
            Dim ssql As String = ""
            ' With no joins the alias is the table name. For example, AddUpdate("Status", 3) plus
            ' Where("PrimaryKey", 9) gives "Update Orders SET Orders.Status = @value0 Where
            ' Orders.OrderID = @value1", because the update takes an index before the where
            ' condition does.
            ssql = "Update " & sAlias & _Top
            ssql &= " SET "
            Dim ncount As Integer = 0
            If _lstUpdate IsNot Nothing Then
                For Each ui In _lstUpdate
                    If ncount > 0 Then ssql &= ","
                    ssql &= ui.GetFullSQLClause()
                    ncount += 1
                Next
            End If
            ' With joins the clauses name aliases, so the aliased tables follow in a FROM.
            If _lstJoins IsNot Nothing Then ssql &= GetFrom("")
            Return ssql
        End Function

        ''' <summary>
        ''' Collects conditions pre-order, joining them with " and ". Only the root adds the leading
        ''' " Where ", and only when at least one clause text is non-empty.
        ''' </summary>
        Private Function GetWhere(Optional swhere As String = "") As String
            Dim sclause As String
            If _lstWhere IsNot Nothing Then
                For Each wb In _lstWhere
                    sclause = wb.GetFullSQLClause()
                    ' An empty clause is skipped once text exists. Before that, an empty clause is
                    ' simply appended, which leaves the text empty, so the " and " joining stays
                    ' correct.
                    If swhere.Length > 0 Then
                        If sclause <> "" Then swhere = swhere & " and " & sclause
                    Else
                        swhere &= sclause
                    End If
                Next
            End If
            If _lstJoins IsNot Nothing Then
                For Each ji In _lstJoins
                    swhere = ji.GetWhere(swhere)
                Next
            End If
            If PDW Is Nothing AndAlso swhere <> "" Then swhere = " Where " & swhere
            Return swhere
        End Function

        ''' <summary>
        ''' Selects every column of every table: "Select " &amp; _Top &amp; "tab0.*" then ",tab1.*"
        ''' and so on in pre-order. That order matters because ColinfoBuilderProtected.Initialise
        ''' numbers repeated column names in the same order.
        ''' </summary>
        Private Function GetSelects(Optional selct As String = "") As String
            If PDW Is Nothing Then
                selct = "Select " & _Top & sAlias & ".*"
            Else
                selct = selct & "," & sAlias & ".*"
            End If
            If _lstJoins IsNot Nothing Then
                For Each ji In _lstJoins
                    selct = ji.GetSelects(selct)
                Next
            End If
            Return selct
        End Function

        ''' <summary>
        ''' Like GetWhere, but items are separated by " , " and the root adds a line break and "
        ''' Order By " only when at least one item exists.
        ''' </summary>
        Private Function Getorder(Optional sorder As String = "") As String
            Dim sclause As String
            If _lstOrder IsNot Nothing Then
                For Each oi In _lstOrder
                    sclause = oi.orderbyClause
                    If sclause <> "" Then
                        If sorder <> "" Then sorder &= " , "
                        sorder = sorder & " " & sclause
                    End If
                Next
            End If
            If _lstJoins IsNot Nothing Then
                For Each ji In _lstJoins
                    sorder = ji.Getorder(sorder)
                Next
            End If
            If PDW Is Nothing AndAlso sorder <> "" Then sorder = vbCrLf & " Order By " & sorder
            Return sorder
        End Function

        Public Overridable Function GetCommand(Optional stext As String = "") As SqlCommand
            If PDW IsNot Nothing Then Throw New Exception("Wrong joininfo put it outside the with or getlistfromquery .getme needs to point to first join")
            If stext = "" Then stext = GetSQL()
            Dim cmd As New SqlCommand(stext)
            AddParamaters(cmd)
            If CommandTimeout <> -1 Then cmd.CommandTimeout = CommandTimeout
            Return cmd
        End Function

        ''' <summary>
        ''' Adds parameters in the same order as SetParameterIndexes: updates, then this node's
        ''' where conditions, then each join recursively. Each clause object adds only its own
        ''' parameters, under the index it was given.
        ''' </summary>
        Private Function AddParamaters(cmd As SqlCommand) As List(Of SqlParameter)
            Dim lst As New List(Of SqlParameter)
            If _lstUpdate IsNot Nothing Then
                For Each ui In _lstUpdate
                    ui.AddToCommand(cmd)
                Next
            End If
            If _lstWhere IsNot Nothing Then
                For Each wb In _lstWhere
                    cmd = wb.AddToCommand(cmd)
                Next
            End If
            If _lstJoins IsNot Nothing Then
                For Each ji In _lstJoins
                    lst = ji.AddParamaters(cmd)
                Next
            End If
            Return lst
        End Function

        ''' <summary>
        ''' If the property's value is itself a SqlObject, that is the joined object. Otherwise the
        ''' value is taken as a generic collection and its first type argument is instantiated. For
        ''' example, List(Of OrderLine) gives an OrderLine with islist True. A non-generic
        ''' collection throws IndexOutOfRangeException here.
        ''' </summary>
        Private Function GetChildObject(PropObject As Object, ByRef islist As Boolean) As SqlObject
            Dim sobj As SqlObject = TryCast(PropObject, SqlObject)
            If sobj IsNot Nothing Then
                islist = False
                Return sobj
            Else
                islist = True
                Return CType(Activator.CreateInstance(PropObject.GetType.GetGenericArguments()(0)), SqlObject)
            End If
        End Function

        ''' <summary>
        ''' Only valid on a joined node. On the root PDW is Nothing, so this throws
        ''' NullReferenceException.
        ''' </summary>
        Public Function Getnewpropertyinstance() As Object
            Return Activator.CreateInstance(PDW.PD.PropertyType)
        End Function

        ''' <summary>
        ''' The root with no joins uses its plain table name, so its clauses read like
        ''' "Orders.Status". Any node in a tree that has joins uses "tab" &amp; its number, with the
        ''' root as tab0.
        ''' </summary>
        Public ReadOnly Property sAlias As String
            Get
                If PDW Is Nothing AndAlso _lstJoins Is Nothing Then
                    Return GetTableName()
                Else
                    Return "tab" & currentJoincount
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns an empty string on the root, which has no parent. It is only used in a child's
        ''' ON clause.
        ''' </summary>
        Public ReadOnly Property ParentAlias As String
            Get
                If _Parent IsNot Nothing Then
                    Return _Parent.sAlias
                Else
                    Return ""
                End If
            End Get
        End Property

        Public ReadOnly Property ParentTableName As String
            Get
                If _Parent IsNot Nothing Then
                    Return _Parent.GetTableName()
                Else
                    Return ""
                End If
            End Get
        End Property

        ''' <summary>
        ''' Builds a List(Of T) from the runtime type of this node's object. Any failure returns
        ''' Nothing, including the case after ClearSqlObj has set SQLObject to Nothing.
        ''' </summary>
        Public Function CreatenewList() As IList
            Try
                Return CType(Activator.CreateInstance(GetType(List(Of )).MakeGenericType(New Type() {SQLObject.GetType})), IList)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' A new builder is created for each call, so duplicate removal by key covers only this one
        ''' DataTable. Each row goes through the root builder, which recurses into the joins and
        ''' attaches child objects, so repeated parent keys produce one object each. Because of the
        ''' final ClearSqlObj, the JoinInfo cannot be reused unless ShouldClearAfterBuildList is
        ''' False.
        ''' </summary>
        Public Function BuildList(dt As DataTable, lst As IList) As IList
            ColBuilder = GetNewColBuilder(Nothing)
            Dim sobj As SqlObject
            ColBuilder.Initialise(Nothing)
            For Each dr As DataRow In dt.Rows
                ' With ColinfoBuilderProtected, new top-level objects are added to lst inside
                ' Buildobject2 and Nothing is returned. The Add below only applies when a builder
                ' returns the object instead.
                sobj = ColBuilder.Buildobject2(dr, Nothing, lst)
                If sobj IsNot Nothing Then lst.Add(sobj)
            Next
            ClearSqlObj()
            Return lst
        End Function

        ''' <summary>
        ''' Passes no list, so top-level objects are collected only in the root builder's hashtable,
        ''' keyed by primary key. That hashtable is returned after the query is detached.
        ''' </summary>
        Public Function BuildHashTable(dt As DataTable) As Hashtable
            ColBuilder = GetNewColBuilder(Nothing)
            ColBuilder.Initialise(Nothing)
            For Each dr As DataRow In dt.Rows
                ColBuilder.Buildobject2(dr, Nothing, Nothing)
            Next
            Dim ht As Hashtable = ColBuilder.HT
            ClearSqlObj()
            Return ht
        End Function

        ''' <summary>
        ''' Gives each child node a builder bound to that child, through the child's lazy ColBuilder
        ''' getter, and hands every builder the same shared dictionary. Each builder recurses
        ''' further, so names are registered in the same pre-order as the SELECT list.
        ''' </summary>
        Private Sub InitialiseColBuilders(glist As Dictionary(Of String, ColInfo))
            If _lstJoins IsNot Nothing Then
                For Each ji In _lstJoins
                    If ji.ColBuilder Is Nothing Then ji.ColBuilder = GetNewColBuilder(ji)
                    ji.ColBuilder.Initialise(glist)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Reuses this node's builder, so the save command comes from the same column metadata as
        ''' queries. The ColBuilder getter creates the builder when it is missing.
        ''' </summary>
        Public Function GetSaveCmd(obj As SqlObject, lstprop As IEnumerable(Of String), excludeprop As String) As SqlCommand
            If ColBuilder Is Nothing Then ColBuilder = GetNewColBuilder(Nothing)
            Return ColBuilder.GetSaveCommand(obj, lstprop, excludeprop)
        End Function

        ''' <summary>
        ''' Fills obj from a row without the join tree. With ColinfoBuilderProtected, the builder
        ''' also records the object's key, so calling this twice for the same key on one JoinInfo
        ''' throws from Hashtable.Add.
        ''' </summary>
        Public Sub SetCurrentvalues(dr As DataRow, obj As SqlObject)
            If ColBuilder Is Nothing Then
                ColBuilder = GetNewColBuilder(Nothing)
                ColBuilder.Initialise(Nothing)
            End If
            ColBuilder.setCurrentvalues(dr, obj)
        End Sub

        Public Function GetDeleteCommand(obj As SqlObject) As SqlCommand
            Dim ssql As String = "Delete from " & obj.GetTableName
            ssql = ssql & " Where " & obj.PrimaryKeyName & " = @PrimaryKey"
            Dim cmd As New SqlCommand(ssql)
            cmd.Parameters.Add(New SqlParameter("@PrimaryKey", obj.PrimaryKey))
            Return cmd
        End Function

        ''' <summary>
        ''' Created on first read for this node, so reading it never returns Nothing. ClearSqlObj
        ''' sets it to Nothing, and the next read creates a fresh builder.
        ''' </summary>
        Friend Property ColBuilder As ColinfoBuilderBase
            Get
                If _colinfoBuilder Is Nothing Then _colinfoBuilder = GetNewColBuilder(Nothing)
                Return _colinfoBuilder
            End Get
            Set(value As ColinfoBuilderBase)
                _colinfoBuilder = value
            End Set
        End Property

        ''' <summary>
        ''' The factory point for builders. The generic JoinInfo(Of t) overrides it so its root
        ''' creates t instances. Children are created as plain JoinInfo and so get
        ''' ColinfoBuilderProtected.
        ''' </summary>
        Protected Overridable Function GetNewColBuilder(Optional ji As JoinInfo = Nothing) As ColinfoBuilderBase
            If ji Is Nothing Then
                Return New ColinfoBuilderProtected(Me)
            Else
                Return New ColinfoBuilderProtected(ji)
            End If
        End Function

        ''' <summary>
        ''' Maps one property to one result column. RawcolName is the database name, used for
        ''' insert, update and parameter names. Count tells which repeat of that name this property
        ''' reads when joined tables share column names.
        ''' </summary>
        Public Class ColInfo
            ''' <summary>
            ''' Zero means the first occurrence of the name in the SELECT list. IncCount raises it
            ''' for each later table that selects the same name.
            ''' </summary>
            Public Count As Integer = 0
            Public RawcolName As String
            Private _sqlObj As SqlObject
            Public IsPk As Boolean = False
            Public pdw As PDWrap

            ''' <summary>
            ''' Copies the entry so the shared dictionary can be counted up without changing the
            ''' Count of the builder's own entry, which IncCount sets explicitly.
            ''' </summary>
            Public Sub New(ci As ColInfo)
                Count = ci.Count
                RawcolName = ci.RawcolName
                _sqlObj = ci._sqlObj
                pdw = ci.pdw
                IsPk = ci.IsPk
            End Sub

            Public Sub New(parent As SqlObject, twm As PDWrap)
                pdw = twm
                _sqlObj = parent
                RawcolName = GetRawColumName(pdw, parent)
                ' Marks the property whose name is PrimaryKey, ignoring case, as the key. Its
                ' column name comes from the parent's PrimaryKeyName.
                If pdw.PD.Name.ToUpper = "PrimaryKey".ToUpper Then IsPk = True
            End Sub

            ''' <summary>
            ''' Decides whether the builder's own dictionary gets this entry. Without PDW.JC, a
            ''' non-key property whose column has the same name as the key is left out, so the key
            ''' column is mapped only once. With PDW.JC, a property whose source column is the
            ''' object's key is left out.
            ''' </summary>
            Public ReadOnly Property AddToLocalDict As Boolean
                Get
                    If pdw.JC Is Nothing Then
                        If RawcolName = _sqlObj.PrimaryKeyName AndAlso pdw.PD.Name.ToUpper <> "PrimaryKey".ToUpper Then Return False
                        Return True
                    End If
                    If pdw.JC.SourceCol = _sqlObj.PrimaryKeyName Then Return False
                    Return True
                End Get
            End Property

            ''' <summary>
            ''' Insert and update commands skip collection properties and the key. The key is
            ''' written only through the InsertPK path or the WHERE of an update.
            ''' </summary>
            Public ReadOnly Property Includeinsave As Boolean
                Get
                    If pdw.ptyp <> Ptypes.list AndAlso Not IsPk Then
                        Return True
                    Else
                        Return False
                    End If
                End Get
            End Property

            ''' <summary>
            ''' A plain property is copied straight from the row, so DBNull or an incompatible type
            ''' makes SetValue throw. Any other property only gets a new default instance, and only
            ''' if it is currently Nothing.
            ''' </summary>
            Public Sub SetObject(curobj As SqlObject, pdw As PDWrap, dr As DataRow)
                If pdw.ptyp = Ptypes.plain Then
                    pdw.PD.SetValue(curobj, dr(GetColname))
                    Return
                End If
                If pdw.PD.GetValue(curobj) Is Nothing Then
                    pdw.PD.SetValue(curobj, Activator.CreateInstance(pdw.PD.PropertyType))
                End If
            End Sub

            ''' <summary>
            ''' Returns defaultval when the row's table has no column under this entry's numbered
            ''' name, or the value is DBNull. Otherwise the value goes through CDate.
            ''' </summary>
            Friend Function GetActualColDateVal(dr As DataRow, Optional defaultval As DateTime = DateFMT.EMPTYDATE) As DateTime
                If dr.Table.Columns(GetColname) IsNot Nothing Then
                    Dim val As Object = dr(GetColname)
                    If val IsNot DBNull.Value Then
                        Return CDate(val)
                    Else
                        Return defaultval
                    End If
                Else
                    Return defaultval
                End If
            End Function

            ''' <summary>
            ''' Falls back to defaultval, or, when defaultval is Nothing, to a default for the type
            ''' from GetDefaultvalue, when the column is missing or DBNull.
            ''' </summary>
            Public Function GetActualColVal(dr As DataRow, defaultval As Object) As Object
                Dim scol As String = GetColname
                If dr.Table.Columns(scol) IsNot Nothing Then
                    Dim val As Object = dr(GetColname)
                    If val IsNot DBNull.Value Then Return val
                End If
                If defaultval Is Nothing Then
                    Return GetDefaultvalue(dr)
                Else
                    Return defaultval
                End If
            End Function

            ''' <summary>
            ''' Converts values for a DataRow column: Nothing becomes DBNull, a SqlObject becomes
            ''' its key, and an enum becomes Short. Any other value is stored as is.
            ''' </summary>
            Friend Sub SetRowValue(dr As DataRow, value As Object)
                If value Is Nothing Then
                    dr(GetColname) = DBNull.Value
                    Return
                End If
                Dim sobj As SqlObject = TryCast(value, SqlObject)
                ' The null-conditional makes a value that is not a SqlObject read as false, so
                ' only references to other mapped objects are replaced by their key.
                If sobj?.T Then
                    dr(GetColname) = sobj.PrimaryKey
                    Return
                End If
                If value.GetType.IsEnum Then
                    Dim nval As Short = CShort(value)
                    dr(GetColname) = nval
                    Return
                End If
                dr(GetColname) = value
            End Sub

            ''' <summary>
            ''' Uses the column's type when the column exists, otherwise the property's type. So a
            ''' missing Byte() column gives Nothing while an existing one gives an empty array, and
            ''' dates get DATENOTSET or EMPTYDATE. Any other type gives 0.
            ''' </summary>
            Friend Function GetDefaultvalue(dr As DataRow) As Object
                Dim col As DataColumn = dr.Table.Columns(GetColname)
                If col IsNot Nothing Then
                    If col.DataType Is GetType(String) Then
                        Return ""
                    ElseIf col.DataType Is GetType(DateTime) Then
                        Return DateFMT.DATENOTSET
                    ElseIf col.DataType Is GetType(Byte()) Then
                        Return New Byte() {}
                    Else
                        Return 0
                    End If
                Else
                    Dim ptype As Type = pdw.PD.PropertyType
                    If ptype Is GetType(String) Then
                        Return ""
                    ElseIf ptype Is GetType(DateTime) Then
                        Return DateFMT.EMPTYDATE
                    ElseIf ptype Is GetType(Byte()) Then
                        Return Nothing
                    Else
                        Return 0
                    End If
                End If
            End Function

            ''' <summary>
            ''' For a property holding another SqlObject, the column is PDW.JC.SourceCol, or else
            ''' the referenced type's key name. For example, property Customer of type Customer with
            ''' key CustomerID maps to CustomerID. The PrimaryKey property maps to the parent's key
            ''' name. Any other property uses its own name.
            ''' </summary>
            Public Function GetRawColumName(pdw As PDWrap, parent As SqlObject) As String
                Dim scol As String = ""
                If pdw.ptyp = Ptypes.SQLOBJ Then
                    If pdw.JC IsNot Nothing Then
                        scol = pdw.JC.SourceCol
                    Else
                        scol = CType(Activator.CreateInstance(pdw.PD.PropertyType), SqlObject).PrimaryKeyName
                    End If
                End If
                If scol <> "" Then
                    Return scol
                ElseIf pdw.PD.Name.ToUpper = "PrimaryKey".ToUpper Then
                    Return parent.PrimaryKeyName
                Else
                    Return pdw.PD.Name
                End If
            End Function

            ''' <summary>
            ''' Example: Name is registered by Orders at count 0, then Customers' Name makes the
            ''' shared entry 1 and its local entry 1, so it reads column Name1. A third table's Name
            ''' reads Name2.
            ''' </summary>
            Public Sub IncCount(ci As ColInfo)
                Count += 1
                ci.Count = Count
            End Sub

            ''' <summary>
            ''' The numbered name under which this property's value appears in a joined DataTable.
            ''' Reading a joined result through an uninitialised builder, where every count is 0,
            ''' always reads the first table's column.
            ''' </summary>
            Public ReadOnly Property GetColname As String
                Get
                    If Count = 0 Then
                        Return RawcolName
                    Else
                        Return RawcolName & Count
                    End If
                End Get
            End Property

            Public Function CmdName() As String
                Return "@" & RawcolName
            End Function

            Public ReadOnly Property UpdateText As String
                Get
                    Return RawcolName & " = " & CmdName()
                End Get
            End Property

            ''' <summary>
            ''' Converts a property value for a parameter: Nothing becomes DBNull, an enum becomes
            ''' Integer, a date earlier than FIRSTSQLDATE becomes EMPTYDATE, and a SqlObject becomes
            ''' its key. Any other value passes through unchanged.
            ''' </summary>
            Public Shared Function GetCommandValue(pdw As PDWrap, objParent As SqlObject) As Object
                Dim val As Object = pdw.PD.GetValue(objParent)
                If val Is Nothing Then
                    val = DBNull.Value
                ElseIf val.GetType.IsEnum Then
                    val = CInt(val)
                Else
                    If val.GetType Is GetType(DateTime) AndAlso val < DateFMT.FIRSTSQLDATE Then
                        val = DateFMT.EMPTYDATE
                    End If
                    Dim sobj As SqlObject = TryCast(val, SqlObject)
                    If sobj IsNot Nothing Then val = sobj.PrimaryKey
                End If
                Return val
            End Function

            ''' <summary>
            ''' Byte() properties are typed Binary after being added. Every other parameter keeps
            ''' the type SqlParameter infers from its value.
            ''' </summary>
            Public Shared Sub AddtoCommand(cmd As SqlCommand, CmdName As String, pdw As PDWrap, value As SqlObject)
                Dim param As New SqlParameter(CmdName, GetCommandValue(pdw, value))
                cmd.Parameters.Add(param)
                If pdw.PD.PropertyType Is GetType(Byte()) Then param.SqlDbType = SqlDbType.Binary
            End Sub

            Public Overrides Function ToString() As String
                Return RawcolName
            End Function
        End Class

        ''' <summary>
        ''' A column builder that keeps its own column dictionary and metadata. It builds its
        ''' dictionary with LocalInit rather than through LocalListHolder.
        ''' </summary>
        Public Class ColinfoBuilder
            Private _JoinParent As JoinInfo
            Private globalList As Dictionary(Of String, ColInfo)
            Private LocalList As Dictionary(Of String, ColInfo)
            Private pkinfo As ColInfo
            Private tdw As TypewithMembers
            Friend HT As New Hashtable
            Private IsSqlDirect As Boolean

            ''' <summary>
            ''' Follows the same row walk as ColinfoBuilderBase.Buildobject2 further down. When a
            ''' child key is already in its hashtable, it links the existing object to the parent
            ''' but leaves curobj unset, so that child's own joins are not visited for the row.
            ''' </summary>
            Public Function Buildobject2(dr As DataRow, parentobject As SqlObject, lst As IList) As SqlObject
                If pkinfo Is Nothing Then Throw New ArgumentException("no primary key set")
                Dim curobj As SqlObject = Nothing
                Dim pkr As ColinfoBuilderBase.PkResult = GetPkHtresult(dr)
                Dim pdwParent As PDWrap = _JoinParent.PDW
                If parentobject Is Nothing Then
                    If pkr.NotFoundandPKNotNull Then
                        curobj = CreatInstanceOfTopLevelObject()
                        setCurrentvalues(dr, curobj)
                        If lst IsNot Nothing Then lst.Add(curobj)
                    Else
                        curobj = CType(HT(pkr.pk), SqlObject)
                    End If
                ElseIf pkr.NotFoundandPKNotNull Then
                    curobj = CType(pdwParent.BuildCurrentObject(parentobject, _JoinParent.SQLObject.GetType), SqlObject)
                    setCurrentvalues(dr, curobj)
                    pdwParent.UpdateParentPropertyAddToList(parentobject, tdw, curobj, lst)
                ElseIf pkr.FoundInHT Then
                    pdwParent.Updateparent(parentobject, pkr.SQLOBJ)
                End If
                If curobj IsNot Nothing Then
                    If _JoinParent._lstJoins IsNot Nothing Then
                        For Each ji In _JoinParent._lstJoins
                            ji.ColBuilder.Buildobject2(dr, curobj, ji.PDW.GetListObject(curobj))
                        Next
                    End If
                    If curobj.PrimaryKey IsNot Nothing AndAlso Not HT.ContainsKey(curobj.PrimaryKey) Then Return curobj
                End If
                Return Nothing
            End Function

            ''' <summary>
            ''' The null-conditional makes IsSqlDirect False whenever the query object is not a
            ''' SqlDirectObject, because CBool(Nothing) is False.
            ''' </summary>
            Public Sub New(parent As JoinInfo)
                _JoinParent = parent
                IsSqlDirect = CBool(TryCast(_JoinParent.SQLObject, SqlDirectObject)?.T)
            End Sub

            Protected Overridable Function GetTypeWrapper() As TypewithMembers
                Return TWMHolder.Inst.GetTypeWrapper(_JoinParent.SQLObject.GetTypeLookup, True)
            End Function

            ''' <summary>
            ''' Rebuilds the dictionary from the type's metadata on every call. The entry named
            ''' PrimaryKey becomes pkinfo, and the first entry per raw column name is kept.
            ''' </summary>
            Protected Sub LocalInit()
                LocalList = New Dictionary(Of String, ColInfo)
                tdw = GetTypeWrapper()
                Dim ci As ColInfo
                For Each pw In tdw.Dict.Values
                    ci = New ColInfo(_JoinParent.SQLObject, pw)
                    If ci.IsPk Then pkinfo = ci
                    If ci.AddToLocalDict AndAlso Not LocalList.ContainsKey(ci.RawcolName) Then LocalList.Add(ci.RawcolName, ci)
                Next
            End Sub

            ''' <summary>
            ''' The root starts a new shared dictionary, because the incoming one is ByVal and
            ''' ignored there. Each builder then registers or counts its raw names and passes the
            ''' dictionary on to the child builders.
            ''' </summary>
            Public Sub Initialise(gdict As Dictionary(Of String, ColInfo))
                LocalInit()
                If _JoinParent.PDW Is Nothing Then
                    gdict = New Dictionary(Of String, ColInfo)
                    globalList = gdict
                End If
                For Each ci In LocalList.Values
                    If Not gdict.ContainsKey(ci.RawcolName) Then
                        gdict.Add(ci.RawcolName, New ColInfo(ci))
                    Else
                        gdict(ci.RawcolName).IncCount(ci)
                    End If
                Next
                _JoinParent.InitialiseColBuilders(gdict)
            End Sub

            ''' <summary>
            ''' Only for collection joins without PDW.JC. It points the child object's
            ''' back-reference property at the parent, when FindParentProperty finds one.
            ''' </summary>
            Private Function SetParentforlistObject(parentobject As SqlObject, dr As DataRow, curobj As SqlObject) As SqlObject
                If _JoinParent.PDW.ptyp = Ptypes.list AndAlso _JoinParent.PDW.JC Is Nothing Then
                    Dim pw As PDWrap = FindParentProperty(parentobject.GetType)
                    If pw IsNot Nothing Then pw.PD.SetValue(curobj, parentobject)
                End If
                Return curobj
            End Function

            ''' <summary>
            ''' Looks first for a property keyed by the parent type's name plus "_Parent", for
            ''' example "Order_Parent". Otherwise it takes the first property of exactly the
            ''' parent's type, or Nothing if there is none.
            ''' </summary>
            Private Function FindParentProperty(parenttype As Type) As PDWrap
                Dim skey As String = parenttype.Name & "_Parent"
                If tdw.Dict.ContainsKey(skey) Then
                    Return tdw.Dict(skey)
                Else
                    For Each pw In tdw.Dict.Values
                        If pw.PD.PropertyType Is parenttype Then Return pw
                    Next
                    Return Nothing
                End If
            End Function

            Private Sub SetListObjects(dr As DataRow, curobj As SqlObject)
                For Each ci In LocalList.Values
                    ci.pdw.SetListObject(curobj)
                Next
            End Sub

            Protected Overridable Function CreatInstanceOfTopLevelObject() As SqlObject
                Return CType(Activator.CreateInstance(_JoinParent.SQLObject.GetType), SqlObject)
            End Function

            Private Function GetPkHtresult(dr As DataRow) As ColinfoBuilderBase.PkResult
                Dim pkr As New ColinfoBuilderBase.PkResult(dr, pkinfo)
                If Not pkr.PkWasNull AndAlso HT.ContainsKey(pkr.pk) Then
                    pkr.SQLOBJ = CType(HT(pkr.pk), SqlObject)
                End If
                Return pkr
            End Function

            ''' <summary>
            ''' The SqlObject test comes first, so a type that is both a SqlObject and an IList
            ''' counts as SQLOBJ. Anything else that is not a list counts as plain.
            ''' </summary>
            Public Shared Function GetPropType(pd As PropertyDescriptor) As Ptypes
                If GetType(SqlObject).IsAssignableFrom(pd.PropertyType) Then
                    Return Ptypes.SQLOBJ
                ElseIf GetType(IList).IsAssignableFrom(pd.PropertyType) Then
                    Return Ptypes.list
                Else
                    Return Ptypes.plain
                End If
            End Function

            ''' <summary>
            ''' Works like ColinfoBuilderBase.GetSaveCommand below, but chooses its columns through
            ''' CMDListBuider over a dictionary rebuilt by LocalInit on each call.
            ''' </summary>
            Public Function GetSaveCommand(obj As SqlObject, lstprop As IEnumerable(Of String), excludeprop As String) As SqlCommand
                Dim isInsert As Boolean = False
                If obj.IsNew Then
                    isInsert = True
                ElseIf _JoinParent.InsertPK Then
                    isInsert = True
                Else
                    isInsert = False
                End If
                LocalInit()
                Dim stext As String
                Dim builder As ColinfoBuilderBase.CmdTextBuilderBase
                Dim lstcols As List(Of ColInfo) = New CMDListBuider(lstprop, excludeprop, Me).GetQualifyingList(LocalList)
                If isInsert Then
                    builder = New ColinfoBuilderBase.InsertBuilderStart(lstcols, obj)
                    stext = builder.GetCommandText()
                    builder = New ColinfoBuilderBase.InsertValuesBuilder(lstcols, obj)
                    stext = stext & " " & builder.GetCommandText()
                Else
                    builder = New ColinfoBuilderBase.UpdateBuilder(lstcols, pkinfo, obj)
                    stext = builder.GetCommandText()
                End If
                Dim cmd As New SqlCommand(stext)
                For Each ci In lstcols
                    ColInfo.AddtoCommand(cmd, ci.CmdName(), ci.pdw, obj)
                Next
                If Not isInsert And Not _JoinParent.InsertPK Then
                    ColInfo.AddtoCommand(cmd, "@PrimaryKey", pkinfo.pdw, obj)
                End If
                Return cmd
            End Function

            Private Sub Setsqldirectdata(dr As DataRow, curobj As SqlDirectObject)
            End Sub

            Public Function setCurrentvalues(dr As DataRow, curobj As SqlObject) As IList
                Return Nothing
            End Function

            ''' <summary>
            ''' Holds the column choices for one save command: an explicit list of property names,
            ''' one property name to exclude, or neither. The choice of entries is made by
            ''' GetQualifyingList.
            ''' </summary>
            Friend Class CMDListBuider
                Public lstprop As IEnumerable(Of String) = Nothing
                Public excludeprop As String = ""
                Public Parent As ColinfoBuilder

                Public Sub New(lstprop As IEnumerable(Of String), excludeprop As String, parentBuilder As ColinfoBuilder)
                    Me.lstprop = lstprop
                    Me.excludeprop = excludeprop
                    Parent = parentBuilder
                End Sub

                ''' <summary>
                ''' Picks the first filter that applies. An explicit property list matches names
                ''' case-sensitively and takes precedence. Otherwise the one excluded name is
                ''' compared ignoring case. Otherwise InsertPK takes every non-collection column,
                ''' key included, and in any other case every column that Includeinsave allows. Any
                ''' exception gives an empty list.
                ''' </summary>
                Public Function GetQualifyingList(localdict As Dictionary(Of String, ColInfo)) As List(Of ColInfo)
                    Try
                        Dim lst As New List(Of ColInfo)
                        If lstprop IsNot Nothing Then
                            For Each ci In localdict.Values
                                If ci.Includeinsave AndAlso lstprop.Contains(ci.pdw.PD.Name) Then lst.Add(ci)
                            Next
                        ElseIf excludeprop <> "" Then
                            For Each ci In localdict.Values
                                If ci.pdw.PD.Name.ToUpper <> excludeprop.ToUpper AndAlso ci.Includeinsave Then lst.Add(ci)
                            Next
                        ElseIf Parent._JoinParent.InsertPK Then
                            For Each ci In localdict.Values
                                If ci.pdw.ptyp <> Ptypes.list Then lst.Add(ci)
                            Next
                        Else
                            For Each ci In localdict.Values
                                If ci.Includeinsave Then lst.Add(ci)
                            Next
                        End If
                        Return lst
                    Catch ex As Exception
                        Return New List(Of ColInfo)
                    End Try
                End Function
            End Class
        End Class

        ''' <summary>
        ''' The builder base used by the JoinInfos, with ColinfoBuilderProtected as its working
        ''' subclass. It keeps the key entry, the type metadata and a hashtable of built objects by
        ''' key, and turns result rows into object graphs or objects into save commands.
        ''' </summary>
        Public MustInherit Class ColinfoBuilderBase
            Protected _JoinParent As JoinInfo
            Protected globalList As Dictionary(Of String, ColInfo)
            Protected pkinfo As ColInfo
            Protected tdw As TypewithMembers
            ''' <summary>
            ''' Keys are primary key values and values are the objects built from them. The
            ''' hashtable is scoped to one builder, and so to one join position, which is what
            ''' removes duplicate repeated parent rows and lets one child object be shared by
            ''' several parents.
            ''' </summary>
            Friend HT As New Hashtable
            Protected IsSqlDirect As Boolean

            Protected MustOverride Sub SetListObjects(dr As DataRow, curobj As SqlObject)
            Protected MustOverride Function GetQualifyingList(obj As SqlObject, lstprop As IEnumerable(Of String), excludeprop As String) As List(Of ColInfo)
            Protected MustOverride Sub Setsqldirectdata(dr As DataRow, curobj As SqlObject)
            Public MustOverride Function setCurrentvalues(dr As DataRow, curobj As SqlObject) As IList

            Public Sub New(parent As JoinInfo)
                _JoinParent = parent
                IsSqlDirect = CBool(TryCast(_JoinParent.SQLObject, SqlDirectObject)?.T)
            End Sub

            ''' <summary>
            ''' Does nothing in the base class. Subclasses register column names and initialise the
            ''' child builders. gdict is ByRef so the root can hand a new dictionary back.
            ''' </summary>
            Public Overridable Sub Initialise(ByRef gdict As Dictionary(Of String, ColInfo))
            End Sub

            Public Function GetSaveCommand(obj As SqlObject, lstprop As IEnumerable(Of String), excludeprop As String) As SqlCommand
                Dim isInsert As Boolean = False
                If obj.IsNew Then
                    isInsert = True
                ElseIf _JoinParent.InsertPK Then
                    isInsert = True
                Else
                    isInsert = False
                End If
                Dim stext As String
                Dim builder As CmdTextBuilderBase
                Dim lstcols As List(Of ColInfo) = GetQualifyingList(obj, lstprop, excludeprop)
                If isInsert Then
                    builder = New InsertBuilderStart(lstcols, obj)
                    stext = builder.GetCommandText()
                    builder = New InsertValuesBuilder(lstcols, obj)
                    ' Example: Orders with columns CustomerID and Status gives "Insert Into
                    ' Orders( CustomerID,Status ) Values ( @CustomerID,@Status );Select
                    ' Scope_Identity()". The trailing select returns the new identity value, and
                    ' the builder leaves it to the caller to read.
                    stext = stext & " " & builder.GetCommandText()
                Else
                    ' Example: "Update Orders SET  CustomerID = @CustomerID,Status = @Status Where
                    ' OrderID = @PrimaryKey", where OrderID is the raw name of the key entry.
                    builder = New UpdateBuilder(lstcols, pkinfo, obj)
                    stext = builder.GetCommandText()
                End If
                Dim cmd As New SqlCommand(stext)
                For Each ci In lstcols
                    ColInfo.AddtoCommand(cmd, ci.CmdName(), ci.pdw, obj)
                Next
                ' InsertPK always leads to an insert, so in practice this condition holds exactly
                ' for updates, and @PrimaryKey is added only when the WHERE needs it.
                If Not isInsert And Not _JoinParent.InsertPK Then
                    ColInfo.AddtoCommand(cmd, "@PrimaryKey", pkinfo.pdw, obj)
                End If
                Return cmd
            End Function

            Private Function FindParentProperty(parenttype As Type) As PDWrap
                Dim skey As String = parenttype.Name & "_Parent"
                If tdw.Dict.ContainsKey(skey) Then
                    Return tdw.Dict(skey)
                Else
                    For Each pw In tdw.Dict.Values
                        If pw.PD.PropertyType Is parenttype Then Return pw
                    Next
                    Return Nothing
                End If
            End Function

            Protected Overridable Function CreatInstanceOfTopLevelObject() As SqlObject
                Return CType(Activator.CreateInstance(_JoinParent.SQLObject.GetType), SqlObject)
            End Function

            ''' <summary>
            ''' Reads the key from the row under the key entry's numbered column name. If the key is
            ''' not DBNull and this builder has already built an object with that key, the result
            ''' carries that object.
            ''' </summary>
            Private Function GetPkHtresult(dr As DataRow) As PkResult
                Dim pkr As New PkResult(dr, pkinfo)
                If Not pkr.PkWasNull AndAlso HT.ContainsKey(pkr.pk) Then
                    pkr.SQLOBJ = CType(HT(pkr.pk), SqlObject)
                End If
                Return pkr
            End Function

            Public Function Buildobject2(dr As DataRow, parentobject As SqlObject, lst As IList) As SqlObject
                If pkinfo Is Nothing Then Throw New ArgumentException("no primary key set")
                Dim curobj As SqlObject = Nothing
                Dim pkr As PkResult = GetPkHtresult(dr)
                Dim pdwParent As PDWrap = _JoinParent.PDW
                If parentobject Is Nothing Then
                    ' A new top-level key: the object is created, filled and recorded in HT by
                    ' setCurrentvalues, and added to the caller's list here, exactly once per key.
                    If pkr.NotFoundandPKNotNull Then
                        curobj = CreatInstanceOfTopLevelObject()
                        setCurrentvalues(dr, curobj)
                        If lst IsNot Nothing Then lst.Add(curobj)
                    Else
                        ' Here the key is either already known, so the existing object is reused
                        ' for its joins, or DBNull, in which case the Hashtable lookup returns
                        ' Nothing and the row produces no object.
                        curobj = CType(HT(pkr.pk), SqlObject)
                    End If
                ElseIf pkr.NotFoundandPKNotNull Then
                    curobj = CType(pdwParent.BuildCurrentObject(parentobject, _JoinParent.SQLObject.GetType), SqlObject)
                    setCurrentvalues(dr, curobj)
                    pdwParent.UpdateParentPropertyAddToList(parentobject, tdw, curobj, lst)
                ElseIf pkr.FoundInHT Then
                    curobj = pkr.SQLOBJ
                    pdwParent.Updateparent(parentobject, curobj)
                End If
                If curobj IsNot Nothing Then
                    If _JoinParent._lstJoins IsNot Nothing Then
                        For Each ji In _JoinParent._lstJoins
                            ji.ColBuilder.Buildobject2(dr, curobj, ji.PDW.GetListObject(curobj))
                        Next
                    End If
                    ' With ColinfoBuilderProtected, setCurrentvalues has already put any
                    ' non-Nothing key into HT, so Nothing comes back and new objects reach lists
                    ' only through the Add calls above.
                    If curobj.PrimaryKey IsNot Nothing AndAlso Not HT.ContainsKey(curobj.PrimaryKey) Then Return curobj
                End If
                Return Nothing
            End Function

            ''' <summary>
            ''' A template for insert and update text: preamble, then one comma-separated item per
            ''' column, then post text. Subclasses supply only those three parts.
            ''' </summary>
            Friend MustInherit Class CmdTextBuilderBase
                Protected localList As List(Of ColInfo)
                Protected _obj As SqlObject
                Protected MustOverride Function GetProperty(ci As ColInfo) As String
                Protected MustOverride ReadOnly Property GetPreamble As String
                Protected MustOverride ReadOnly Property GetPostText As String

                Public Sub New(localList As List(Of ColInfo), obj As SqlObject)
                    Me.localList = localList
                    _obj = obj
                End Sub

                Public Function GetCommandText() As String
                    Dim stext As String = GetPreamble & " "
                    Dim ncount As Integer = 0
                    For Each ci In localList
                        If ncount > 0 Then stext &= ","
                        stext &= GetProperty(ci)
                        ncount += 1
                    Next
                    stext = stext & " " & GetPostText
                    Return stext
                End Function
            End Class

            ''' <summary>
            ''' Builds the "Insert Into Table(" column list from raw column names.
            ''' </summary>
            Friend Class InsertBuilderStart
                Inherits CmdTextBuilderBase

                Public Sub New(localList As List(Of ColInfo), obj As SqlObject)
                    MyBase.New(localList, obj)
                End Sub

                Protected Overrides ReadOnly Property GetPreamble As String
                    Get
                        Return "Insert Into " & _obj.GetTableName & "("
                    End Get
                End Property

                Protected Overrides ReadOnly Property GetPostText As String
                    Get
                        Return ")"
                    End Get
                End Property

                Protected Overrides Function GetProperty(ci As ColInfo) As String
                    Return ci.RawcolName
                End Function
            End Class

            ''' <summary>
            ''' Builds the matching VALUES list, using the same parameter names that GetSaveCommand
            ''' adds.
            ''' </summary>
            Friend Class InsertValuesBuilder
                Inherits CmdTextBuilderBase

                Public Sub New(localList As List(Of ColInfo), obj As SqlObject)
                    MyBase.New(localList, obj)
                End Sub

                Protected Overrides ReadOnly Property GetPreamble As String
                    Get
                        Return "Values ("
                    End Get
                End Property

                Protected Overrides ReadOnly Property GetPostText As String
                    Get
                        ' The identity select is left off only on the path where the object has a
                        ' JoinInfo that passes the T test and has InsertPK set, since the key was
                        ' supplied. Every other path appends ";Select Scope_Identity()".
                        If _obj._Jinfo?.T Then
                            If Not _obj._Jinfo.InsertPK Then
                                Return ");Select Scope_Identity()"
                            Else
                                Return ");"
                            End If
                        Else
                            Return ");Select Scope_Identity()"
                        End If
                    End Get
                End Property

                Protected Overrides Function GetProperty(ci As ColInfo) As String
                    Return ci.CmdName()
                End Function
            End Class

            Friend Class UpdateBuilder
                Inherits CmdTextBuilderBase

                Private pkinfo As ColInfo

                Public Sub New(localList As List(Of ColInfo), pkinfo As ColInfo, obj As SqlObject)
                    MyBase.New(localList, obj)
                    Me.pkinfo = pkinfo
                    _obj = obj
                End Sub

                Protected Overrides ReadOnly Property GetPreamble As String
                    Get
                        Return "Update " & _obj.GetTableName & " SET "
                    End Get
                End Property

                Protected Overrides ReadOnly Property GetPostText As String
                    Get
                        Return "Where " & pkinfo.RawcolName & " = @PrimaryKey"
                    End Get
                End Property

                Protected Overrides Function GetProperty(ci As ColInfo) As String
                    Return ci.UpdateText
                End Function
            End Class

            ''' <summary>
            ''' The key read from one row, plus the object already built for that key, if there is
            ''' one. Only GetPkHtresult sets SQLOBJ.
            ''' </summary>
            Friend Class PkResult
                Public SQLOBJ As SqlObject
                Public pk As Object

                Public Sub New(dr As DataRow, pkinfo As ColInfo)
                    pk = dr(pkinfo.GetColname)
                End Sub

                ''' <summary>
                ''' Returns a Boolean value even though it is declared As Object. Only a DBNull key
                ''' counts as null.
                ''' </summary>
                Public ReadOnly Property PkWasNull As Object
                    Get
                        Return pk Is DBNull.Value
                    End Get
                End Property

                Public ReadOnly Property FoundInHT As Boolean
                    Get
                        Return SQLOBJ IsNot Nothing
                    End Get
                End Property

                ''' <summary>
                ''' True only for a non-null key that has not been seen before. That is the sole
                ''' case in which Buildobject2 creates an object.
                ''' </summary>
                Public ReadOnly Property NotFoundandPKNotNull As Boolean
                    Get
                        If pk IsNot DBNull.Value AndAlso SQLOBJ Is Nothing Then
                            Return True
                        Else
                            Return False
                        End If
                    End Get
                End Property
            End Class

            ''' <summary>
            ''' Builds a builder's column dictionary once, on first access, from the type metadata,
            ''' and finds the key entry at the same time. It also gives lookups by raw column name
            ''' to SqlDirectObject.SetData and to save-column selection.
            ''' </summary>
            Public Class LocalListHolder
                Private _LocalDict As Dictionary(Of String, ColInfo)
                Private _parent As ColinfoBuilderBase
                Public Shared ISTEST As Boolean
                Public PKI As PKInfoDw
                Private _actionstate As Actions = Actions.None

                Public Sub New(parent As ColinfoBuilderBase)
                    _parent = parent
                    Dim sobj As SqlObject = parent._JoinParent.SQLObject
                    ' Reading LocalDict here forces the dictionary and PKI to be built during
                    ' construction. ColinfoBuilderProtected reads PKI.tdw and PKI.pkinfo straight
                    ' after creating this holder.
                    Dim ldict As Dictionary(Of String, ColInfo) = LocalDict
                End Sub

                Public ReadOnly Property SQLObject As SqlObject
                    Get
                        Return _parent._JoinParent.SQLObject
                    End Get
                End Property

                ''' <summary>
                ''' Keyed by raw column name, not property name. For example, the Customer property
                ''' is found under "CustomerID". Later lookups by sprop in this class must therefore
                ''' pass column names.
                ''' </summary>
                Public ReadOnly Property LocalDict As Dictionary(Of String, ColInfo)
                    Get
                        Dim ci As ColInfo
                        If _LocalDict Is Nothing Then
                            _LocalDict = New Dictionary(Of String, ColInfo)
                            PKI = New PKInfoDw(TWMHolder.Inst.GetTypeWrapper(SQLObject.GetTypeLookup, True))
                            For Each pw In PKI.tdw.Dict.Values
                                ci = New ColInfo(SQLObject, pw)
                                If ci.IsPk Then PKI.pkinfo = ci
                                If ci.AddToLocalDict AndAlso Not _LocalDict.ContainsKey(ci.RawcolName) Then _LocalDict.Add(ci.RawcolName, ci)
                            Next
                        End If
                        Return _LocalDict
                    End Get
                End Property

                Public Function GetActualColDateVal(dr As DataRow, sprop As String, Optional defaultval As DateTime = DateFMT.EMPTYDATE) As Object
                    ' Uses the indexer, so a name that is not in the dictionary throws
                    ' KeyNotFoundException. The string-keyed lookups below return Nothing in that
                    ' case.
                    Return PerformAction(Function() LocalDict(sprop).GetActualColDateVal(dr, defaultval), Actions.AllOthers)
                End Function

                ''' <summary>
                ''' Returns Nothing for an unknown column name. Otherwise it applies
                ''' GetActualColVal's fallback: the default given, or a default for the type.
                ''' </summary>
                Friend Function GetNonPKValuefromDataRow(dr As DataRow, defaultval As Object, sprop As String) As Object
                    Return PerformAction(Function()
                                             If LocalDict.ContainsKey(sprop) Then
                                                 Return LocalDict(sprop).GetActualColVal(dr, defaultval)
                                             Else
                                                 Return Nothing
                                             End If
                                         End Function, Actions.AllOthers)
                End Function

                Public Function Containskey(sprop As String) As Boolean
                    Return CBool(PerformAction(Function()
                                                   If LocalDict.ContainsKey(sprop) Then
                                                       Return True
                                                   Else
                                                       Return False
                                                   End If
                                               End Function, Actions.AllOthers))
                End Function

                Public Function GetActualColVal(dr As DataRow, sprop As String, defaultval As Object) As Object
                    Return PerformAction(Function()
                                             If LocalDict.ContainsKey(sprop) Then
                                                 Return LocalDict(sprop).GetActualColVal(dr, defaultval)
                                             Else
                                                 Return Nothing
                                             End If
                                         End Function, Actions.AllOthers)
                End Function

                ''' <summary>
                ''' Whatever the current state, fn is invoked exactly once, and the Finally block
                ''' always puts the state back to None. Seen from outside, each call just runs fn,
                ''' and an exception from fn propagates.
                ''' </summary>
                Private Function PerformAction(fn As Func(Of Object), Optional actio As Actions = Actions.AllOthers) As Object
                    Try
                        If _actionstate = Actions.None Then
                            _actionstate = actio
                            Return fn.Invoke()
                        End If
                        If _actionstate = actio Then
                            _actionstate = actio
                            Return fn.Invoke()
                        End If
                        If _actionstate <> actio Then
                            _actionstate = actio
                            Return fn.Invoke()
                        End If
                        Return Nothing
                    Catch ex As Exception
                        Throw ex
                    Finally
                        _actionstate = Actions.None
                    End Try
                End Function

                ''' <summary>
                ''' Registers this builder's raw names in the shared dictionary. The first table to
                ''' use a name adds a copy of its entry at count 0. Each later table bumps the
                ''' shared count and takes the new number into its own entry. The same dictionary
                ''' comes back.
                ''' </summary>
                Friend Function AddRawColnames(gdict As Dictionary(Of String, ColInfo)) As Dictionary(Of String, ColInfo)
                    Return CType(PerformAction(Function()
                                                   For Each ci In LocalDict.Values
                                                       If Not gdict.ContainsKey(ci.RawcolName) Then
                                                           gdict.Add(ci.RawcolName, New ColInfo(ci))
                                                       Else
                                                           gdict(ci.RawcolName).IncCount(ci)
                                                       End If
                                                   Next
                                                   Return gdict
                                               End Function, Actions.AllOthers), Dictionary(Of String, ColInfo))
                End Function

                ''' <summary>
                ''' Passes the object to SetListObject on the PDW of every entry, collection or not.
                ''' </summary>
                Friend Sub SetListObjects(dr As DataRow, curobj As SqlObject)
                    PerformAction(Function()
                                      For Each ci In LocalDict.Values
                                          ci.pdw.SetListObject(curobj)
                                      Next
                                      Return Nothing
                                  End Function, Actions.AllOthers)
                End Sub

                ''' <summary>
                ''' Follows the same order as CMDListBuider.GetQualifyingList: the explicit list,
                ''' matched case-sensitively, then the single exclusion, ignoring case, then
                ''' insertpk with every non-collection column including the key, else every column
                ''' that Includeinsave allows. An exception gives an empty list.
                ''' </summary>
                Public Function GetQualifyingList(lstprop As IEnumerable(Of String), excludeprop As String, insertpk As Boolean) As List(Of ColInfo)
                    Return CType(PerformAction(Function()
                                                   Try
                                                       Dim lst As New List(Of ColInfo)
                                                       If lstprop IsNot Nothing Then
                                                           For Each ci In LocalDict.Values
                                                               If ci.Includeinsave AndAlso lstprop.Contains(ci.pdw.PD.Name) Then lst.Add(ci)
                                                           Next
                                                       ElseIf excludeprop <> "" Then
                                                           For Each ci In LocalDict.Values
                                                               If ci.pdw.PD.Name.ToUpper <> excludeprop.ToUpper AndAlso ci.Includeinsave Then lst.Add(ci)
                                                           Next
                                                       ElseIf insertpk Then
                                                           For Each ci In LocalDict.Values
                                                               If ci.pdw.ptyp <> Ptypes.list Then lst.Add(ci)
                                                           Next
                                                       Else
                                                           For Each ci In LocalDict.Values
                                                               If ci.Includeinsave Then lst.Add(ci)
                                                           Next
                                                       End If
                                                       Return lst
                                                   Catch ex As Exception
                                                       Return New List(Of ColInfo)
                                                   End Try
                                               End Function, Actions.AllOthers), List(Of ColInfo))
                End Function

                Public Sub SetRowValue(dr As DataRow, sprop As String, obj As Object)
                    PerformAction(Function()
                                      ' Throws KeyNotFoundException for an unknown column name.
                                      ' The value is converted as in ColInfo.SetRowValue.
                                      LocalDict(sprop).SetRowValue(dr, obj)
                                      Return Nothing
                                  End Function, Actions.AllOthers)
                End Sub

                ''' <summary>
                ''' Copies only plain properties, reading each under its numbered column name.
                ''' DBNull leaves the property's current value. A column missing from the table
                ''' makes the row indexer throw.
                ''' </summary>
                Public Sub SetPlainPropValues(dr As DataRow, curobj As SqlObject)
                    Dim val As Object
                    For Each ci In LocalDict.Values
                        If ci.pdw.ptyp = Ptypes.plain Then
                            val = dr(ci.GetColname)
                            If val IsNot DBNull.Value Then ci.pdw.PD.SetValue(curobj, val)
                        End If
                    Next
                End Sub

                ''' <summary>
                ''' Holds the type metadata and the key entry found while LocalDict is built. pkinfo
                ''' stays Nothing when the type has no PrimaryKey property.
                ''' </summary>
                Public Class PKInfoDw
                    Public tdw As TypewithMembers
                    Public pkinfo As ColInfo

                    Public Sub New(tdw As TypewithMembers)
                        Me.tdw = tdw
                    End Sub
                End Class

                Private Enum Actions As Integer
                    None = 0
                    Initialise = 1
                    AllOthers = 2
                End Enum
            End Class
        End Class

        Protected Class UpdateInfo
            Inherits ParamaterBuilderbase

            Private _supdate As String = ""

            Public Sub New(sqlobj As SqlObject, supdate As String)
                MyBase.New(sqlobj)
                _supdate = supdate
            End Sub

            Public Sub New(sqlobj As SqlObject, prop As String, value As Object)
                MyBase.New(sqlobj)
                ' The column name is resolved through GetPreOperator, so a property holding
                ' another mapped object updates its key column. The value is stored in converted
                ' form by SetValueOBJ.
                preOperator = GetPreOperator(prop, value)
                SetValueOBJ(value)
            End Sub

            Public Overrides Function AddToCommand(cmd As SqlCommand) As SqlCommand
                ' Literal SET text gets no parameter, although SetIndex still used up an index for
                ' it.
                If _supdate = "" Then cmd.Parameters.Add(GetCmdPmtr(index))
                Return cmd
            End Function

            Public Overrides Function GetFullSQLClause() As String
                If _supdate <> "" Then
                    Return _supdate
                Else
                    Return sqlclause() & ParamaterName(index)
                End If
            End Function

            ''' <summary>
            ''' The alias is read through the object's _Jinfo when the SQL is generated, so the
            ''' SqlObject must still be attached then, before ClearSqlObj runs.
            ''' </summary>
            Public Overrides Function sqlclause() As String
                Return _parentSqlObj._Jinfo.sAlias & "." & preOperator & " = "
            End Function
        End Class

        Protected MustInherit Class ParamaterBuilderbase
            Protected index As Integer
            Public valueOBj As Object
            Protected preOperator As String
            Protected _parentSqlObj As SqlObject

            Public MustOverride Function GetFullSQLClause() As String
            Public MustOverride Function sqlclause() As String

            Public Sub New(sqlobj As SqlObject)
                _parentSqlObj = sqlobj
            End Sub

            ''' <summary>
            ''' Takes the next number and advances the shared counter by one. Subclasses that need
            ''' several parameters override this to advance it further.
            ''' </summary>
            Public Overridable Sub SetIndex(ByRef index As Integer)
                Me.index = index
                index += 1
            End Sub

            ''' <summary>
            ''' Converts the value for a parameter: Nothing becomes DBNull, an enum becomes Integer,
            ''' and a SqlObject becomes its key. Any other value is kept unchanged.
            ''' </summary>
            Protected Overridable Sub SetValueOBJ(value As Object)
                If value Is Nothing Then
                    valueOBj = DBNull.Value
                    Return
                End If
                Dim nval As Integer
                If value.GetType.IsEnum Then
                    nval = CInt(value)
                    valueOBj = nval
                    Return
                End If
                Dim sobj As SqlObject = TryCast(value, SqlObject)
                If sobj IsNot Nothing Then
                    valueOBj = sobj.PrimaryKey
                    Return
                End If
                valueOBj = value
            End Sub

            ''' <summary>
            ''' Despite its name, this returns the column name. A property holding another mapped
            ''' object resolves to that type's key name, and the name PrimaryKey, in any case,
            ''' resolves to the owner's key column. Any other name is used as given, and the value
            ''' argument is not read.
            ''' </summary>
            Protected Overridable Function GetPreOperator(prop As String, Optional value As Object = Nothing) As String
                Dim scol As String = ""
                If _parentSqlObj IsNot Nothing Then
                    Dim pw As PDWrap = TWMHolder.Inst.GetPDW(_parentSqlObj.GetTypeLookup, prop)
                    If pw.ptyp = Ptypes.SQLOBJ Then
                        scol = CType(Activator.CreateInstance(pw.PD.PropertyType), SqlObject).PrimaryKeyName
                    End If
                End If
                If scol = "" Then
                    If prop.ToUpper = "PrimaryKey".ToUpper Then
                        scol = _parentSqlObj.PrimaryKeyName
                    Else
                        scol = prop
                    End If
                End If
                Return scol
            End Function

            Protected Overridable Function GetCmdPmtr(index As Integer) As SqlParameter
                If valueOBj Is Nothing Then valueOBj = DBNull.Value
                Return New SqlParameter(ParamaterName(index), valueOBj)
            End Function

            Public Overridable Function AddToCommand(cmd As SqlCommand) As SqlCommand
                cmd.Parameters.Add(GetCmdPmtr(index))
                Return cmd
            End Function

            Protected Overridable Function ParamaterName(index As Integer) As String
                Return "@value" & index
            End Function
        End Class

        ''' <summary>
        ''' Marks the items that may go into WHERE lists. sOperator holds the comparison text for
        ''' WhereInfo.
        ''' </summary>
        Protected MustInherit Class WhereBase
            Inherits ParamaterBuilderbase

            Protected sOperator As String

            Public Sub New(sqlobj As SqlObject)
                MyBase.New(sqlobj)
            End Sub
        End Class

        ''' <summary>
        ''' A single comparison against a parameter, or a literal condition. A literal condition
        ''' leaves valueOBj as Nothing, so it adds no parameter but still uses up an index.
        ''' </summary>
        Protected Class WhereInfo
            Inherits WhereBase

            Private _wherestr As String = ""

            Public Sub New(wherestr As String, sqlobj As SqlObject)
                MyBase.New(sqlobj)
                _wherestr = wherestr
            End Sub

            Public Sub New(sOperator As String, sqlobj As SqlObject, prop As String, value As Object)
                MyBase.New(sqlobj)
                ' The raw value is stored first and then replaced by SetValueOBJ. Its only effect
                ' is on the Nothing case, where valueOBj ends up as DBNull.
                valueOBj = value
                Me.sOperator = sOperator
                preOperator = GetPreOperator(prop, value)
                SetValueOBJ(value)
                ' Nothing becomes a null test: "=" turns into IS NULL, and every other operator,
                ' including ">" and "<", turns into IS NOT NULL.
                If value Is Nothing Then
                    If sOperator = "=" Then
                        Me.sOperator = "IS NULL"
                    Else
                        Me.sOperator = "IS NOT NULL"
                    End If
                End If
            End Sub

            Public Overrides Function AddToCommand(cmd As SqlCommand) As SqlCommand
                ' For a null test valueOBj is DBNull, so a DBNull parameter is still added under
                ' this index, and the clause text does not refer to it.
                If valueOBj IsNot Nothing Then cmd.Parameters.Add(GetCmdPmtr(index))
                Return cmd
            End Function

            Public Overrides Function GetFullSQLClause() As String
                If _wherestr = "" Then
                    If valueOBj IsNot Nothing Then
                        If valueOBj IsNot DBNull.Value Then
                            Return sqlclause() & " " & ParamaterName(index)
                        Else
                            Return sqlclause() & " "
                        End If
                    Else
                        Return sqlclause() & " "
                    End If
                Else
                    Return _wherestr
                End If
            End Function

            Public Overrides Function sqlclause() As String
                Return _parentSqlObj._Jinfo.sAlias & "." & preOperator & " " & sOperator
            End Function
        End Class

        ''' <summary>
        ''' An IN list with one parameter per value. Enum values are stored as Integer. A Nothing
        ''' element in the list throws NullReferenceException in the constructor.
        ''' </summary>
        Protected Class WhereinInfo
            Inherits WhereBase

            Private Lstvalue As New List(Of Object)

            Public Sub New(sqlobj As SqlObject, prop As String, lst As IEnumerable)
                MyBase.New(sqlobj)
                For Each val As Object In lst
                    If val.GetType.IsEnum Then
                        Dim nval As Integer = CInt(val)
                        Lstvalue.Add(nval)
                    Else
                        Lstvalue.Add(val)
                    End If
                Next
                preOperator = GetPreOperator(prop, sqlobj)
            End Sub

            Public Overrides Sub SetIndex(ByRef index As Integer)
                Me.index = index
                For Each val As Object In Lstvalue
                    index += 1
                Next
            End Sub

            Public Overrides Function GetFullSQLClause() As String
                ' An empty list matches no row, so the filter still holds.
                Dim sclause As String = "1 = 0 "
                Dim nindex As Integer
                ' Example: index 3 with values {10,20} on tab1.Id gives "tab1.Id in
                ' (@value3,@value4) ". AddToCommand adds the same two names.
                If Lstvalue?.Count > 0 Then
                    sclause = sqlclause() & "("
                    nindex = index
                    For Each val As Object In Lstvalue
                        If nindex = index Then
                            sclause &= ParamaterName(nindex)
                        Else
                            sclause = sclause & "," & ParamaterName(nindex)
                        End If
                        nindex += 1
                    Next
                    sclause &= ") "
                End If
                Return sclause
            End Function

            Public Overrides Function AddToCommand(cmd As SqlCommand) As SqlCommand
                With cmd
                    Dim nindex As Integer = index
                    If Lstvalue IsNot Nothing Then
                        For Each val As Object In Lstvalue
                            .Parameters.Add(New SqlParameter(ParamaterName(nindex), val))
                            nindex += 1
                        Next
                    End If
                End With
                Return cmd
            End Function

            Public Overrides Function sqlclause() As String
                Return _parentSqlObj._Jinfo.sAlias & "." & preOperator & " in "
            End Function
        End Class

        ''' <summary>
        ''' One ORDER BY item. The name PrimaryKey, in any case, is mapped to the key column when
        ''' the item is created. The alias is read from _Jinfo only when SQL is generated.
        ''' </summary>
        Protected Class Orderinfo
            Private prop As String
            Private sqlobj As SqlObject
            Private orderType As String

            Public Sub New(orderType As String, sqlobj As SqlObject, prop As String)
                If prop.ToUpper = "PrimaryKey".ToUpper Then
                    Me.prop = sqlobj.PrimaryKeyName
                Else
                    Me.prop = prop
                End If
                Me.sqlobj = sqlobj
                Me.orderType = orderType
            End Sub

            Public ReadOnly Property orderbyClause As String
                Get
                    Return sqlobj._Jinfo.sAlias & "." & prop & " " & orderType
                End Get
            End Property
        End Class

        ''' <summary>
        ''' The builder the JoinInfos use by default. LocalListHolder supplies its columns and key,
        ''' and its setCurrentvalues fills objects and records each key in HT, which Buildobject2
        ''' relies on to remove duplicates.
        ''' </summary>
        Public Class ColinfoBuilderProtected
            Inherits ColinfoBuilderBase

            Private _LocalListHolder As LocalListHolder

            Public Sub New(parent As JoinInfo)
                MyBase.New(parent)
                _LocalListHolder = New LocalListHolder(Me)
                ' These come from the dictionary that the holder built in its constructor, so
                ' Buildobject2 can check pkinfo without Initialise having run. Column numbering,
                ' however, does need Initialise.
                tdw = _LocalListHolder.PKI.tdw
                pkinfo = _LocalListHolder.PKI.pkinfo
            End Sub

            Public Overrides Sub Initialise(ByRef gdict As Dictionary(Of String, ColInfo))
                MyBase.Initialise(gdict)
                ' The root, which has no PDW, always starts a new shared dictionary, whatever was
                ' passed in. BuildList passes Nothing. Joined builders add to the dictionary they
                ' are given.
                If _JoinParent.PDW Is Nothing Then gdict = New Dictionary(Of String, ColInfo)
                globalList = gdict
                ' Registers this table's names before the child builders are initialised. That
                ' gives the same pre-order as GetSelects, so the numbered names match the
                ' DataTable columns.
                gdict = _LocalListHolder.AddRawColnames(gdict)
                _JoinParent.InitialiseColBuilders(gdict)
            End Sub

            Protected Overrides Sub SetListObjects(dr As DataRow, curobj As SqlObject)
                _LocalListHolder.SetListObjects(dr, curobj)
            End Sub

            Protected Overrides Function GetQualifyingList(obj As SqlObject, lstprop As IEnumerable(Of String), excludeprop As String) As List(Of ColInfo)
                Return _LocalListHolder.GetQualifyingList(lstprop, excludeprop, _JoinParent.InsertPK)
            End Function

            Protected Overrides Sub Setsqldirectdata(dr As DataRow, curobj As SqlObject)
                Dim sdo As SqlDirectObject = TryCast(curobj, SqlDirectObject)
                If sdo IsNot Nothing Then sdo.SetData(_LocalListHolder, dr, pkinfo)
            End Sub

            ''' <summary>
            ''' A SqlDirectObject fills itself from the row through SetData. Any other object gets
            ''' its plain properties and then SetListObject for each entry.
            ''' </summary>
            Public Overrides Function setCurrentvalues(dr As DataRow, curobj As SqlObject) As IList
                If IsSqlDirect Then
                    CType(curobj, SqlDirectObject).SetData(_LocalListHolder, dr, pkinfo)
                Else
                    _LocalListHolder.SetPlainPropValues(dr, curobj)
                    SetListObjects(dr, curobj)
                End If
                ' Hashtable.Add throws ArgumentException if this builder already holds the key.
                ' Buildobject2 avoids that by calling this only for keys it has not seen; other
                ' callers must do the same.
                If curobj.PrimaryKey IsNot Nothing Then HT.Add(curobj.PrimaryKey, curobj)
                Return Nothing
            End Function
        End Class

        ''' <summary>
        ''' Chooses what GetSQL writes. Select is the default, and the first AddUpdate switches a
        ''' node to Update.
        ''' </summary>
        Public Enum queryTypes As Integer
            [Select] = 1
            Update = 2
            Delete = 3
        End Enum
    End Class

    ''' <summary>
    ''' A JoinInfo whose root builds result objects as t rather than through the query object's
    ''' runtime type. SqlObject.SqlData(Of t) creates it.
    ''' </summary>
    Public Class JoinInfo(Of t As SqlObject)
        Inherits JoinInfo

        Public Sub New(parent As SqlObject)
            MyBase.New(parent)
        End Sub

        Protected Overrides Function GetNewColBuilder(Optional ji As JoinInfo = Nothing) As ColinfoBuilderBase
            If ji Is Nothing Then
                Return New CIBuilder(Me)
            Else
                Return New CIBuilder(ji)
            End If
        End Function

        ''' <summary>
        ''' Changes only how top-level objects are created. Column mapping and duplicate removal are
        ''' inherited from ColinfoBuilderProtected.
        ''' </summary>
        Public Class CIBuilder
            Inherits ColinfoBuilderProtected

            Public Sub New(parent As JoinInfo)
                MyBase.New(parent)
            End Sub

            Protected Overrides Function CreatInstanceOfTopLevelObject() As SqlObject
                ' Requires t to have a public parameterless constructor. Only root rows, which
                ' have no parent object, reach this method.
                Return Activator.CreateInstance(Of t)()
            End Function
        End Class
    End Class

End Class
