' Defines the mapped object base, its per-type property holders, and the column props that turn
' rows into objects and objects into Insert, Update and Delete commands. A subclass supplies the
' table, key name, typed get/set hooks and a BPHolder whose public BuilderProp fields name the
' mapped properties. The holder binds each prop to a PropertyDescriptor and to its owner.
' BuilderProp maps a plain column, ParentProp a reference to another mapped object used for joins,
' and DrIndexObject gives repeated column names their row suffix. Queries and saves both get
' props, parameter names and SQL fragments from the holder.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel ' namespace contains the IDataErrorInfo interface
Imports System.Data.SqlClient
Imports System.Reflection
Imports CR

Namespace ObjectBased
''' <summary>
''' Base for mapped objects. Equality is by runtime type and primary key, which the query code
''' relies on to merge repeated rows.
''' </summary>
Public MustInherit Class Bpobject
    Inherits ValidatingObject
    Implements CR.IUniqueIDObject
    Implements IdrObject
    Implements IDataErrorInfo

    ''' <summary>
    ''' Typed hooks the subclass implements: read or write the property a prop names, and give the
    ''' value to send as a parameter.
    ''' </summary>
    Public MustOverride Function GetvalueFromProperty(bp As BuilderProp) As Object

    Public MustOverride Sub SetPropertyValue(bp As BuilderProp, obj As Object)

    Public MustOverride Function GetDBObject(prop As BuilderProp) As Object

    Public Sub New()
    End Sub


    ''' <summary>
    ''' The holder this object is bound to; in this code it is set once by SetQueryPropHolder and
    ''' not replaced afterwards.
    ''' </summary>
    Protected _QueryBPH As BPHolder
    Public ReadOnly Property GetMe As Bpobject
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Runs DataAnnotations validation on the whole object on each read. It is False as soon as any
    ''' result carries a message.
    ''' </summary>
    Public ReadOnly Overridable Property IsValid As Boolean
        Get

            Dim Results As List(Of ValidationResult) = Validate(New ValidationContext(Me))

            For Each valres In Results
                If valres.ErrorMessage <> "" Then

                    Return False
                End If
            Next
            Return True
        End Get
    End Property

    ''' <summary>
    ''' All messages joined with single spaces, or Nothing when there are none.
    ''' </summary>
    Public Overridable ReadOnly Property [Error] As String Implements IDataErrorInfo.Error
        Get

            Dim result As String = Nothing

            Dim Results As List(Of ValidationResult) = Validate(New ValidationContext(Me))

            For Each itm In Results

                If result <> "" Then

                    result = result + " "
                End If

                result = result + itm.ErrorMessage
            Next

            If result = String.Empty Then
                Return Nothing
            End If

            Return result
        End Get
    End Property

    ''' <summary>
    ''' The property name travels only in the context's Items dictionary, while the validation
    ''' itself covers the whole object. The text therefore differs from Error only if a validator
    ''' reads those items.
    ''' </summary>
    Public Overridable ReadOnly Property Item(propertyName As String) As String Implements IDataErrorInfo.Item
        Get

            Dim d As New Dictionary(Of Object, Object)
            d.Add(propertyName, propertyName)


            Dim Results As List(Of ValidationResult) = Validate(New ValidationContext(Me, d))

            Dim strres As String = ""
            For Each itm In Results

                If strres <> "" Then

                    strres = strres + " "
                End If

                strres = strres + itm.ErrorMessage
            Next

            If strres = String.Empty Then
                Return Nothing
            End If

            Return strres
        End Get
    End Property

    ''' <summary>
    ''' Uses Validator.TryValidateObject with validateAllProperties left False. Besides type-level
    ''' attributes, properties are checked only for Required.
    ''' </summary>
    Public Function Validate(ByVal validationContext As  _
    ValidationContext) As IEnumerable(Of ValidationResult)

        Dim results As New List(Of ValidationResult)
        Validator.TryValidateObject(Me, validationContext, results)

        ' Return collection of validation results
        Return results
    End Function

    ''' <summary>
    ''' The runtime type needs a parameterless constructor. Values move through the subclass hooks
    ''' for every prop of this object's holder.
    ''' </summary>
    Public Function DBCloneMe() As Bpobject

        Dim bpr As Bpobject = Activator.CreateInstance(Me.GetType)

        DBCopymeToTarget(bpr)

        Return bpr

    End Function
    Public Sub DBCopymeToTarget(Target As Bpobject)
        Dim obj As Object
        For Each bp In PropHolder.Getdict.Values
            obj = GetvalueFromProperty(bp)

            Target.SetPropertyValue(bp, obj)

        Next
    End Sub

    Public Overridable Function GetProplist() As List(Of BuilderProp)

        Return PropHolder.Getdict.Values.ToList

    End Function

    ''' <summary>
    ''' Used when a column is missing or DBNull. Numeric types and enums give 0 (boxed as Integer),
    ''' Boolean gives False, String empty, Date DateFMT.EMPTYDATE and Byte() an empty array. Other
    ''' types, plain nullable numbers included, get defaultvalue.
    ''' </summary>
    Public Overridable Function GetDefaultValue(PropType As Type, Optional defaultvalue As Object = Nothing) As Object


        If PropType.IsEnum Then

            Return 0
        End If

        If PropType Is GetType(Boolean) Then
            Return False
        End If

        If PropType Is GetType(Integer) Then
            Return 0
        End If

        If PropType Is GetType(Long) Then
            Return 0
        End If

        If PropType Is GetType(String) Then
            Return ""
        End If

        If PropType Is GetType(Double) Then
            Return 0
        End If
        If PropType Is GetType(Single) Then
            Return 0
        End If
        If PropType Is GetType(Date) Then
            Return DateFMT.EMPTYDATE
        End If

        If PropType Is GetType(Byte()) Then
            Return New Byte() {}
        End If

        ' A nullable enum also gives 0; other nullable types fall through to defaultvalue.
        Dim btype As Type = Nullable.GetUnderlyingType(PropType)
        If btype IsNot Nothing AndAlso btype.IsEnum Then
            Return 0
        End If

        Return defaultvalue

    End Function
    ''' <summary>
    ''' Creates the element object for a property. A generic property type yields its last type
    ''' argument, so List(Of Order) and Dictionary(Of Object, Order) both give an Order; a
    ''' non-generic type is created as is.
    ''' </summary>
    Public Overridable Function GetnewPropObject(spop As String, PropType As Type) As Bpobject

        Dim genarg() As Type = PropType.GetGenericArguments

        If genarg.Count > 0 Then

            Return Activator.CreateInstance(genarg.Last)

        End If

        Return Activator.CreateInstance(PropType)


    End Function
    Public MustOverride ReadOnly Property GetTableName As String

    Public MustOverride ReadOnly Property PrimaryKeyName As String


    '****** IUniqueIDObject implementation
    Public Overridable Property PrimaryKey() As Object Implements CR.IUniqueIDObject.PrimaryKey

    ''' <summary>
    ''' Overrides the key-based default of ShouldInsert until it is called again.
    ''' </summary>
    Public Sub SetShouldInsert(bshould As Boolean)

        If bshould Then
            _insertstat = InsertStat.ShouldInsert
        Else
            _insertstat = InsertStat.DoNotInsert

        End If

    End Sub
    Protected Enum InsertStat

        NotSet = 0

        ShouldInsert = 1

        DoNotInsert = 2
    End Enum
    Protected _insertstat As InsertStat = InsertStat.NotSet
    ''' <summary>
    ''' An explicit SetShouldInsert choice wins; otherwise an object without a primary key counts as
    ''' new.
    ''' </summary>
    Public Overridable ReadOnly Property ShouldInsert As Boolean

        Get
            If _insertstat <> InsertStat.NotSet Then
                Return _insertstat = InsertStat.ShouldInsert
            End If


            Return PrimaryKey Is Nothing
        End Get

    End Property

    ''' <summary>
    ''' False lets the database create the key: the insert leaves out the key column and appends
    ''' SELECT SCOPE_IDENTITY() to return it.
    ''' </summary>
    Public Overridable ReadOnly Property IncludePKInInsert As Boolean

        Get
            Return False
        End Get

    End Property
    ''' <summary>
    ''' First holder wins. Objects built by a query keep that node's holder, whose props carry the
    ''' node's column suffixes, and the holder's owner becomes this object.
    ''' </summary>
    Friend Sub SetQueryPropHolder(bph As BPHolder)

        If _QueryBPH Is Nothing Then
            _QueryBPH = bph
            _QueryBPH.SetparentObject(Me)
        End If


    End Sub

    '***** End of IUniqueIDObject implementation
    Public Overridable ReadOnly Property PropHolder As BPHolder

        Get
            ' An object not built by a query gets a fresh holder of its own on first use.
            If _QueryBPH Is Nothing Then

                SetQueryPropHolder(GetNewBPholder())

            End If

            Return _QueryBPH

        End Get

    End Property
    Public MustOverride Function GetNewBPholder() As BPHolder

    ''' <summary>
    ''' Every prop of the given holder reads its column from the row. ParentProps ignore this call,
    ''' so references are filled only by joins.
    ''' </summary>
    Public Overridable Sub SetDataRow(dr As DataRow, bph As BPHolder) Implements IdrObject.SetDataRow
        For Each bp In bph.Getdict.Values : bp.SetPropertyvalue(dr, Me) : Next
    End Sub
    ''' <summary>
    ''' Equal when both objects have the same runtime type and both keys are set and equal under
    ''' VB's =. A set key never equals a missing one; two objects without keys fall back to the base
    ''' comparison.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean

        If obj Is Nothing OrElse obj.GetType IsNot Me.GetType Then

            Return False
        End If

        Dim pobj As Bpobject = TryCast(obj, Bpobject)

        If pobj.PrimaryKey IsNot Nothing Then


            If PrimaryKey IsNot Nothing Then


                If pobj.PrimaryKey = PrimaryKey Then

                    Return True

                End If

                Return False

            End If

            Return False

        Else

            If PrimaryKey IsNot Nothing Then

                Return False

            End If

        End If


        Return MyBase.Equals(obj)
    End Function

    Protected Overridable ReadOnly Property SubTypeName As String
        Get
            Return "lProp"
        End Get
    End Property
    Public Overridable ReadOnly Property GetTypeLookup As Type
        Get
            Return Me.GetType
        End Get
    End Property
    ''' <summary>
    ''' Per-type description of the mapped props. Subclasses declare public BuilderProp fields,
    ''' which reflection over the holder's own public members finds; a prop kept in a property or a
    ''' non-public field is not seen.
    ''' </summary>
    Public Class BPHolder

        Public Sub New(stype As Type)

            _stype = stype

            ' The key prop is named PrimaryKey and maps to the Bpobject PrimaryKey property; its
            ' column name comes from the owner's PrimaryKeyName.
            PrimaryKey = New BuilderProp("PrimaryKey")
            Me._Properties = TypeDescriptor.GetProperties(stype)

            Dim d As New Dictionary(Of String, BuilderProp)

            Dim m1() As System.Reflection.MemberInfo = Me.GetType.GetMembers
            Dim m As System.Reflection.FieldInfo
            Dim bp As BuilderProp
            For Each itm In m1
                m = TryCast(itm, FieldInfo)
                If m IsNot Nothing Then
                    bp = TryCast(m.GetValue(Me), BuilderProp)
                    If bp IsNot Nothing Then
                        ' The descriptor is looked up by the prop's name on the mapped type, so
                        ' field PropName and property name must match.
                        bp.SetPd(_Properties(bp.PropName))
                        bp.SetParentobjType(stype)
                    End If
                End If

            Next
        End Sub
        ''' <summary>
        ''' Builds the map from prop name to prop. Each prop ends up bound to the holder's owner
        ''' object (created on demand) and to its type. When two fields carry the same name, the
        ''' first one found is kept.
        ''' </summary>
        Public Overridable Function GetNewdict(Optional po As Bpobject = Nothing) As Dictionary(Of String, BuilderProp)

            Dim d As New Dictionary(Of String, BuilderProp)


            Dim m1() As System.Reflection.MemberInfo = Me.GetType.GetMembers
            Dim m As System.Reflection.FieldInfo
            Dim bp As BuilderProp
            Dim propname As String
            For Each itm In m1
                m = TryCast(itm, FieldInfo)
                If m IsNot Nothing Then
                    bp = TryCast(m.GetValue(Me), BuilderProp)
                    If bp IsNot Nothing Then
                        propname = bp.PropName
                        bp.SetPd(_Properties(propname))
                        bp.SetparentObject(po)
                        bp.SetParentobjType(_stype)
                        bp.SetparentObject(GetaParentObject)
                        If Not d.ContainsKey(propname) Then
                            d.Add(propname, bp)

                        End If

                    End If
                End If

            Next

            Return d
        End Function
        Protected _dict As Dictionary(Of String, BuilderProp)

        ''' <summary>
        ''' Default indexer: holder("Name") returns the prop with that name, building the map on
        ''' first use. An unknown name throws KeyNotFoundException.
        ''' </summary>
        Default Public ReadOnly Property BpFind(propName As String) As BuilderProp

            Get
                If _dict Is Nothing Then
                    _dict = GetNewdict(GetaParentObject)

                End If


                Return _dict(propName)

            End Get

        End Property
        Public PrimaryKey As BuilderProp

        Protected _stype As Type

        Protected _parentObj As Bpobject
        Public Sub SetparentObject(po As Bpobject)
            _parentObj = po

        End Sub
        ''' <summary>
        ''' Creates an owner of the mapped type on first use and binds it back to this holder, so
        ''' props have an object for key names and descriptors.
        ''' </summary>
        Public Function GetaParentObject() As Bpobject
            If _parentObj Is Nothing Then

                _parentObj = Activator.CreateInstance(_stype)
                _parentObj.SetQueryPropHolder(Me)

            End If

            Return _parentObj

        End Function
        Protected _Properties As PropertyDescriptorCollection
        ''' <summary>
        ''' Without proplist, returns the cached full map, which includes PrimaryKey because it is a
        ''' field too. With a list, only names the holder knows are kept, blank names and repeats
        ''' are skipped, and the caller's prop instances are the ones stored. bincludepk then adds
        ''' the holder's PrimaryKey if it is absent.
        ''' </summary>
        Public Function Getdict(Optional po As Bpobject = Nothing, Optional proplist As IEnumerable(Of BuilderProp) = Nothing, Optional bincludepk As Boolean = False) As Dictionary(Of String, BuilderProp)

            If _dict Is Nothing Then
                _dict = GetNewdict(po)

            End If

            If proplist Is Nothing Then
                Return _dict
            End If

            Dim dnew As New Dictionary(Of String, BuilderProp)
            Dim pname As String

            For Each Itm In proplist
                pname = Itm.PropName
                If pname = "" Then
                    GoTo nexti
                End If
                If _dict.ContainsKey(pname) AndAlso (Not dnew.ContainsKey(pname)) Then

                    dnew.Add(pname, Itm)

                End If

nexti:
            Next

            If bincludepk Then

                If PrimaryKey IsNot Nothing Then

                    pname = PrimaryKey.PropName

                    If Not dnew.ContainsKey(pname) Then

                        dnew.Add(pname, PrimaryKey)

                    End If
                End If

            End If
            Return dnew
        End Function

        Public Function GetSaveUpdatestring(parent As Bpobject, dict As Dictionary(Of String, BuilderProp)) As String


            Dim res As String = "Update " + parent.GetTableName + " Set "

            Dim setupdate As BuilderProp = Nothing

            Dim i As Integer = 0


            For Each bp In dict.Values

                ' Rebinding to the saved object lets key and reference props resolve their column
                ' names from it.
                bp.SetparentObject(parent)

                res = bp.AddToUpdatestring(i, res, parent)

            Next

            If setupdate Is Nothing Then
                setupdate = parent.PropHolder.PrimaryKey


            End If

            res = res + " Where " + parent.PrimaryKeyName + " = " + setupdate.ParamName

            Return res
        End Function


        Public Function GetInsertstring(parent As Bpobject, dict As Dictionary(Of String, BuilderProp)) As String


            Dim res As String = "Insert Into " + parent.GetTableName + "("
            Dim i As Integer = 0
            For Each bp In dict.Values

                bp.SetparentObject(parent)

                If bp.IsPkColumn Then

                    'Pk code has been changed so the pk is inserted with all the other properties , 

                    If parent.IncludePKInInsert Then

                        If i > 0 Then
                            res = res + ","
                        End If

                        res = res + bp.SourceColname

                        i = i + 1
                    End If

                ElseIf bp.SourceColname <> parent.PrimaryKeyName Then
                    ' A list prop sits on the object's own key (as AddToUpdatestring and AddParamater skip it).
                    If i > 0 Then
                        res = res + ","
                    End If

                    res = res + bp.SourceColname

                    i = i + 1
                End If

            Next
            res = res + " ) "

            res = res + Me.GetValuesstring(parent, dict)

            If parent.IncludePKInInsert = False Then

                res = res + " ; SELECT SCOPE_IDENTITY();"

            End If

            Return res
        End Function

        ''' <summary>
        ''' Parameters mirror the text. The key parameter is added only when the key is part of the
        ''' insert, and ParentProp.AddParamater drops props on the owner's key just as the text
        ''' does.
        ''' </summary>
        Public Function GetInsertcommand(po As Bpobject, lstprop As IEnumerable(Of BuilderProp)) As SqlCommand

            Dim cmd As New SqlCommand

            Dim dict As Dictionary(Of String, BuilderProp) = po.PropHolder.Getdict(po, lstprop, False)
            cmd.CommandText = GetInsertstring(po, dict)

            For Each bp In dict.Values
                If po.IncludePKInInsert = False Then
                    If bp.IsPkColumn = False Then
                        bp.AddParamater(po.GetDBObject(bp), cmd, po)
                    End If
                Else
                    bp.AddParamater(po.GetDBObject(bp), cmd, po)

                End If
            Next
            Return cmd


        End Function
        ''' <summary>
        ''' Props are filtered by lstprop with the key forced in, so the Where clause's key
        ''' parameter is added.
        ''' </summary>
        Public Function GetUpdateSavecommand(po As Bpobject, lstprop As IEnumerable(Of BuilderProp)) As SqlCommand

            Dim cmd As New SqlCommand

            Dim dict As Dictionary(Of String, BuilderProp) = po.PropHolder.Getdict(po, lstprop, True)
            cmd.CommandText = GetSaveUpdatestring(po, dict)


            For Each bp In dict.Values
                bp.AddParamater(po.GetDBObject(bp), cmd, po)

            Next
            Return cmd


        End Function



        ''' <summary>
        ''' Writes parameter names without an index, matching the names AddParamater uses.
        ''' </summary>
        Protected Function GetValuesstring(parent As Bpobject, dict As Dictionary(Of String, BuilderProp)) As String


            Dim res As String = " Values("

            Dim i As Integer = 0

            For Each bp In dict.Values

                bp.SetparentObject(parent)
                If bp.IsPkColumn Then

                    ' Microsoft version install has primary key with rest of column , phone does not have as ther pk has been entered manualy ,
                    ' not home grown

                    If parent.IncludePKInInsert Then

                        If i > 0 Then
                            res = res + ","
                        End If

                        res = res + bp.ParamName(-1)

                        i = i + 1
                    End If

                ElseIf bp.SourceColname <> parent.PrimaryKeyName Then
                    ' A list prop sits on the object's own key (as AddToUpdatestring and AddParamater skip it).
                    If i > 0 Then
                        res = res + ","
                    End If

                    res = res + bp.ParamName(-1)

                    i = i + 1
                End If

            Next

            res = res + ")"

            Return res

        End Function

        Public Sub SetDBvalue(dr As BPDRObject.DataRowEX, value As Object, prop As String)

            If Getdict.ContainsKey(prop) Then

                dr(prop) = value

            Else

                GetNewdict()

            End If

        End Sub
        ''' <summary>
        ''' Getdict is called first so that _dict exists before it is indexed; an unknown name gives
        ''' defaultvalue.
        ''' </summary>
        Public Function GetPropertyvalue(dr As BPDRObject.DataRowEX, prop As String, defaultvalue As Object, bpo As Bpobject) As Object

            If Getdict.ContainsKey(prop) Then

                Return dr.GetPropertyValue(_dict(prop), Nothing)

            End If

            Return defaultvalue

        End Function

        Public Function GetDBvalue(dr As BPDRObject.DataRowEX, prop As String) As Object

            Return dr(prop)

        End Function

        ''' <summary>
        ''' Registers each prop's source column in the shared map, and for ParentProps also the
        ''' target column. The order of props decides which one claims a suffix first within this
        ''' node.
        ''' </summary>
        Public Function UpdateColumNames(dictio As Dictionary(Of String, DrIndexObject), joinindex As Integer) As Dictionary(Of String, DrIndexObject)

            Dim dict As Dictionary(Of String, BuilderProp) = Getdict()
            Dim cn As String

            For Each bp In dict.Values

                cn = bp.SourceColname

                AddUpdatedict(Sub(x As BuilderProp, dr As DrIndexObject) x.SetSourceDataRowindex(dr, joinindex), bp, cn, dictio, joinindex)


                If TypeOf bp Is ParentProp Then

                    cn = bp.TargetColumnName

                    If cn <> "" Then

                        AddUpdatedict(Sub(x As BuilderProp, dr As DrIndexObject) x.SetTargetDataRowindex(dr, joinindex), bp, cn, dictio, joinindex)


                    End If

                End If

            Next
            Return dictio

        End Function
        ''' <summary>
        ''' Empty column names are ignored. A column seen before reuses its DrIndexObject, so
        ''' suffixes continue across nodes.
        ''' </summary>
        Private Sub AddUpdatedict(saction As Action(Of BuilderProp, DrIndexObject), BP As BuilderProp, colname As String, dictio As Dictionary(Of String, DrIndexObject), joinindex As Integer)
            If colname <> "" Then
                Dim dri As DrIndexObject

                If dictio.ContainsKey(colname) Then
                    dri = dictio(colname)

                Else

                    dri = New DrIndexObject(colname, joinindex)
                    dictio.Add(colname, dri)
                End If

                saction.Invoke(BP, dri)
            End If

        End Sub
        ''' <summary>
        ''' Root table in the From clause, e.g. ' T as Epr0'.
        ''' </summary>
        Public Overridable Function AddNameAlias(ByRef str As String, join As BPQuery) As String

            str += " " + Me.GetaParentObject.GetTableName + " as " + join.Alais

            Return str


        End Function

    End Class
    
    ''' <summary>
    ''' Deletes rows of the root table only. The text is Delete from Epr0, followed by the same
    ''' From/join and Where text as a select; in this T-SQL form the alias names the target table.
    ''' </summary>
    Public Class DeleteQuery

        Inherits BPQuery

        Public Sub New(bph As BPHolder)

            MyBase.New(bph)
        End Sub
        ''' <summary>
        ''' Same numbering sequence as the select command. No select list or Order by is written,
        ''' though orders are still numbered.
        ''' </summary>
        Public Overrides Function GetComand() As SqlCommand

            Dim cmd As New SqlCommand

            Dim i As Integer = 0
            SetJoinIndexes(i)

            i = 0

            UpdateWhereIndexes(i)
            i = 0

            Updateorders(i)


            UpdateColumNames(Nothing)

            UpdateLinkedProps()

            Dim selstr As String = "Delete "

            If Me.TOP <> 0 Then

                selstr += "TOP " + Me.TOP.ToString + " "

            End If

            selstr += " from " + Me.Alais

            AddJoinStrings(selstr)

            Dim Wherestr As String = ""

            Wherestr = AddWherestrings(Wherestr)

            If Wherestr <> "" Then

                selstr += " Where " + Wherestr

            End If

            cmd.CommandText = selstr

            AddWhereParameters(cmd)

            Return cmd

        End Function

    End Class
    ''' <summary>
    ''' Maps one property of a mapped type to a column and produces its SQL fragments and
    ''' parameters. PrimaryKey is the special name for the owner's key column.
    ''' </summary>
    Public Class BuilderProp

        Public Sub New(prop As String)

            _prop = prop

        End Sub
        Protected _prop As String = ""

        Public ReadOnly Property PropName As String
            Get
                Return _prop
            End Get
        End Property

        ''' <summary>
        ''' A missing column gives Nothing and DBNull gives defaultvalue. Only if the result is
        ''' still Nothing and an object is passed does the type default apply; a DBNull Integer
        ''' column read for an object gives 0.
        ''' </summary>
        Public Function GetPropertyvalue(dr As DataRow, Optional defaultvalue As Object = Nothing, Optional bpo As Bpobject = Nothing) As Object

            Dim retobj As Object = Nothing
            If dr.Table.Columns.Contains(DrColumnName) Then

                If dr(DrColumnName) Is DBNull.Value Then

                    retobj = defaultvalue

                Else

                    retobj = dr(DrColumnName)

                End If


            End If

            If retobj Is Nothing AndAlso bpo IsNot Nothing Then

                retobj = bpo.GetDefaultValue(PD.PropertyType)

            End If

            Return retobj

        End Function
        ''' <summary>
        ''' Row suffix from UpdateColumNames; 0 means the plain column name.
        ''' </summary>
        Protected _datarowindex As Integer = 0

        Public Overridable Function GetParentObjectPK(bpo As Bpobject) As Object

            Return DBNull.Value
        End Function
        Protected _ParentObject As Bpobject
        Protected _Targetdatarowindex As Integer = 0
        Protected _pd As PropertyDescriptor
        Protected Friend _parentstype As Type

        Public Sub SetParentobjType(styp As Type)
            _parentstype = styp

        End Sub


        Public Sub New(prop As String, bph As BPHolder)

            _prop = prop

        End Sub

        Public Function GetPropertyasDBval(bpo As Bpobject) As Object

            Dim obj As Object
            obj = PD.GetValue(bpo)
            Return ConvertObjectDBVal(obj)

        End Function
        ''' <summary>
        ''' A Nothing value (column absent and no default for the type) leaves the property as it
        ''' was. Otherwise the value is written through the descriptor the holder bound.
        ''' </summary>
        Friend Overridable Sub SetPropertyvalue(dr As DataRow, bpObject As Bpobject)

            Dim obj As Object = GetPropertyvalue(dr, bpo:=bpObject)

            If obj Is Nothing Then

            Else
                _pd.SetValue(bpObject, obj)

            End If


        End Sub

        ''' <summary>
        ''' Uses the descriptor set by the holder, else looks it up by name on the bound owner, then
        ''' on the owner type.
        ''' </summary>
        Public ReadOnly Property PD As PropertyDescriptor
            Get
                If _pd Is Nothing AndAlso _ParentObject IsNot Nothing Then
                    _pd = TypeDescriptor.GetProperties(_ParentObject.GetType)(_prop)

                ElseIf _pd Is Nothing AndAlso _parentstype IsNot Nothing Then
                    _pd = TypeDescriptor.GetProperties(_parentstype)(_prop)

                End If

                Return _pd

            End Get
        End Property

        Public Overridable Sub SetPd(propdesc As PropertyDescriptor)
            _pd = propdesc

        End Sub

        Public Overridable Sub SetparentObject(parent As Bpobject)
            _ParentObject = parent

        End Sub
        ''' <summary>
        ''' Creates an owner from the stored type when none is bound, so column and parameter names
        ''' can still be formed.
        ''' </summary>
        Protected ReadOnly Property ParentObject As Bpobject
            Get
                If _ParentObject Is Nothing AndAlso _parentstype IsNot Nothing Then

                    _ParentObject = Activator.CreateInstance(_parentstype)

                End If


                Return _ParentObject
            End Get
        End Property
        ''' <summary>
        ''' Suffix for this prop's target column as read from the result row; see
        ''' DrIndexObject.GetindexIncCount.
        ''' </summary>
        Public Overridable Sub SetTargetDataRowindex(dri As DrIndexObject, joinindex As Integer)

            _Targetdatarowindex = dri.GetindexIncCount(joinindex)

        End Sub

        Public Overridable Sub SetSourceDataRowindex(dri As DrIndexObject, joinindex As Integer)

            _datarowindex = dri.GetindexIncCount(joinindex)

        End Sub
        Public Overrides Function ToString() As String
            Return _prop

        End Function

        ''' <summary>
        ''' Example: source column Id with suffix 0 is read as Id; with suffix 2 it is read as Id2.
        ''' </summary>
        Public Overridable ReadOnly Property DrColumnName As String
            Get
                If _datarowindex = 0 Then
                    Return SourceColname
                End If
                Return SourceColname & _datarowindex
            End Get
        End Property

        Public Overridable ReadOnly Property TargetDrColumnName As String
            Get
                Return ""
            End Get
        End Property
        ''' <summary>
        ''' The prop name is the column name, except PrimaryKey, which maps to the owner's key name.
        ''' With no owner it maps to an empty string, and AddUpdatedict skips such a column.
        ''' </summary>
        Public Overridable ReadOnly Property SourceColname As String
            Get
                If _prop = "PrimaryKey" Then

                    Dim po As Bpobject = ParentObject

                    If po IsNot Nothing Then

                        Return po.PrimaryKeyName
                    End If

                    Return ""
                End If

                Return _prop

            End Get

        End Property

        Public Overridable ReadOnly Property TargetColumnName As String
            Get
                Return ""
            End Get

        End Property

        Public Overridable Function GetDBvalue(dr As DataRow, Optional bpo As Bpobject = Nothing) As Object

            If dr IsNot Nothing AndAlso dr.Table.Columns.Contains(DrColumnName) AndAlso dr(DrColumnName) IsNot DBNull.Value Then


                Return dr(DrColumnName)

            End If

            Return DBNull.Value

        End Function

        ''' <summary>
        ''' A reference object is stored as its key and an enum as Int16, so enum values outside the
        ''' Int16 range throw. Nothing becomes DBNull.
        ''' </summary>
        Public Function ConvertObjectDBVal(obj As Object) As Object

            If obj Is Nothing Then

                Return DBNull.Value

            End If

            Dim bpo As Bpobject = TryCast(obj, Bpobject)

            If bpo IsNot Nothing Then

                Return bpo.PrimaryKey

            End If

            If obj.GetType.IsEnum Then

                Return Convert.ToInt16(obj)

            End If


            Return obj
        End Function
        Public Overridable Sub SetDBValue(dr As DataRow, obj As Object)

            dr(DrColumnName) = obj

        End Sub
        Public Overridable ReadOnly Property ParamName(Optional index As Integer = -1) As String
            Get

                If index = -1 Then
                    If _prop = "PrimaryKey" Then
                        Return "@" + ParentObject.PrimaryKeyName
                    End If

                    Return "@" + _prop

                End If

                If _prop = "PrimaryKey" Then
                    Return "@" + ParentObject.PrimaryKeyName + index.ToString
                End If

                Return "@" + _prop + index.ToString

            End Get
        End Property

        Public Sub AddParamater(dr As DataRow, cmd As SqlCommand)

            ' The parameter carries the row value, or DBNull when the column is absent or null.
            Dim par As New SqlParameter(ParamName, GetDBvalue(dr))
            cmd.Parameters.Add(par)

        End Sub

        Public ReadOnly Property IsPkColumn() As Boolean

            Get
                If _prop = "PrimaryKey" Then
                    Return True
                End If

                Return False
            End Get

        End Property

        ''' <summary>
        ''' Prefixes and/or unless this is the first condition, then writes alias.DrColumnName with
        ''' the operator and parameter. With no value, Equals becomes is null and every other
        ''' operator is not null. Raw text is written as is.
        ''' </summary>
        Friend Sub AddToWhereString(whereholder As BPQuery.Whers.Whereholder, parentJoin As BPQuery, ByRef str As String)

            Dim wh As BPQuery.Whers.Whereholder = whereholder

            If str <> "" Then
                If wh.isor Then
                    str += " or "
                Else
                    str += " and "

                End If

            End If

            If wh.WhereStr <> "" Then

                str += wh.WhereStr

            Else
                str += parentJoin.Alais + "." + DrColumnName + " "

                If wh.wherobj IsNot Nothing Then


                    Select Case wh.wopertor

                        Case BPQuery.Whers.WhereOperator.Equals
                            str += "="
                        Case BPQuery.Whers.WhereOperator.GeaterThan
                            str += ">"

                        Case BPQuery.Whers.WhereOperator.GreaterThanOrEqualTo
                            str += ">="
                        Case BPQuery.Whers.WhereOperator.LessThan
                            str += "<"

                        Case BPQuery.Whers.WhereOperator.LessthaorEqualTo
                            str += "<="
                        Case BPQuery.Whers.WhereOperator.NotEqual

                            str += "<>"

                        Case Else
                            str += "="

                    End Select

                    str += " " + ParamName(whereholder.index)

                Else

                    Select Case wh.wopertor

                        Case BPQuery.Whers.WhereOperator.Equals
                            str += "is null"
                        Case BPQuery.Whers.WhereOperator.GeaterThan
                            str += "is not null"

                        Case BPQuery.Whers.WhereOperator.GreaterThanOrEqualTo
                            str += "is not null"
                        Case BPQuery.Whers.WhereOperator.LessThan
                            str += "is not null"
                        Case BPQuery.Whers.WhereOperator.LessthaorEqualTo

                            str += "is not null"
                        Case BPQuery.Whers.WhereOperator.NotEqual

                            str += "is not null"

                    End Select

                End If

            End If


        End Sub
        ''' <summary>
        ''' Nothing is written for a Nothing or empty list, not even the and/or joiner, so the next
        ''' condition joins straight onto the previous text.
        ''' </summary>
        Friend Sub AddWhereInString(whereholder As BPQuery.Whers.WhereIn, parentJoin As BPQuery, ByRef str As String)

            Dim wh As BPQuery.Whers.WhereIn = whereholder

            If wh.WhereList IsNot Nothing AndAlso wh.WhereList.Count Then

                If str <> "" Then
                    If wh.isor Then
                        str += " or  "
                    Else
                        str += " and "

                    End If

                End If

                str += parentJoin.Alais + "." + DrColumnName + " "

                If wh.isnotIn Then

                    str += " not in "
                Else

                    str += " in "
                End If

                Dim i As Integer = 0

                For Each obj In wh.WhereList

                    If i = 0 Then
                        str += "(" + ParamName(wh.index) + "_" + i.ToString

                    Else
                        str += "," + ParamName(wh.index) + "_" + i.ToString

                    End If

                    i += 1
                Next


                str += ")"


            End If


        End Sub
        ''' <summary>
        ''' Parameter names must match those in the text: one per list item, with _i after the
        ''' condition index, or a single one for a comparison. Values pass through
        ''' ConvertObjectDBVal.
        ''' </summary>
        Friend Sub AddWhereParameter(cmd As SqlCommand, whbb As BPQuery.Whers.WhereBase)

            If TypeOf whbb Is BPQuery.Whers.WhereIn Then

                Dim wh As BPQuery.Whers.WhereIn = TryCast(whbb, BPQuery.Whers.WhereIn)

                If wh.WhereList IsNot Nothing Then

                    Dim i As Integer = 0

                    For Each obj In wh.WhereList

                        cmd.Parameters.Add(New SqlParameter(ParamName(whbb.index) + "_" + i.ToString, ConvertObjectDBVal(obj)))

                        i += 1
                    Next

                End If

            Else

                cmd.Parameters.Add(New SqlParameter(ParamName(whbb.index), ConvertObjectDBVal(whbb.wherobj)))

            End If

        End Sub
        ''' <summary>
        ''' Set fragment: the column equals a parameter named by the update's index, or else the raw
        ''' text.
        ''' </summary>
        Friend Sub AddUpdateString(ByRef str As String, uph As Updatequery.Updateh)
            Dim uh As Updatequery.Updateh = uph

            If uh.Updatestr = "" Then

                str += SourceColname + " = " + ParamName(uph.Index)

            Else
                str += " " + uh.Updatestr + " "

            End If


        End Sub
        ''' <summary>
        ''' Binds the prop to the node's owner first, so a PrimaryKey prop can resolve its column.
        ''' The first term writes the Order by prefix, and the source column is used without a row
        ''' suffix.
        ''' </summary>
        Friend Sub AddOrderString(ByRef oderstr As String, uph As BPQuery.Orderh, parent As BPQuery)

            If _ParentObject Is Nothing Then
                _ParentObject = parent.bph.GetaParentObject
            End If

            If oderstr = "" Then
                oderstr = " Order by "
            End If

            oderstr += parent.Alais + "." + SourceColname

            If uph.Isascending = False Then


                oderstr += " desc "

            End If


        End Sub

        ''' <summary>
        ''' Props compare equal by name alone, whatever holder or owner they belong to.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean

            Dim prp As BuilderProp = TryCast(obj, BuilderProp)

            If prp IsNot Nothing AndAlso prp._prop = _prop Then

                Return True

            End If

            Return False

        End Function
        ''' <summary>
        ''' The key is never written into a Set list. i counts the columns already written, so
        ''' commas go only between them.
        ''' </summary>
        Public Overridable Function AddToUpdatestring(ByRef i As Integer, cmdtext As String, bpo As Bpobject) As String

            If IsPkColumn Then

                Return cmdtext

            Else
                If i > 0 Then

                    cmdtext += ","

                End If
                cmdtext += SourceColname
                cmdtext += " = "

                cmdtext += ParamName(-1)

                i += 1

                Return cmdtext

            End If

        End Function

        Public Overridable Sub AddParamater(dbvalue As Object, cmd As SqlCommand, bp As Bpobject)

            Dim par As New SqlParameter(ParamName, dbvalue)
            cmd.Parameters.Add(par)
        End Sub
        Friend Overridable Sub AddUpdateParameter(cmd As SqlCommand, uph As Updatequery.Updateh)

            ' The value passes through ConvertObjectDBVal, so objects are sent as their keys and
            ' Nothing as DBNull.
            cmd.Parameters.Add(New SqlParameter(ParamName(uph.Index), ConvertObjectDBVal(uph.Updateobj)))

        End Sub

    End Class
    ''' <summary>
    ''' Tracks one column name across the select list: _index counts the tables that have claimed
    ''' it, and joinIndex remembers the last node that claimed it.
    ''' </summary>
    Public Class DrIndexObject
        Public Sub New(colname As String, jindex As Integer)
            Me.Columnname = colname

        End Sub
        Private _index As Integer = 0
        Friend joinIndex As Integer
        Public Sub SetJoinindex(jindex As Integer)

            Me.joinIndex = jindex


        End Sub
        Private _Columnname As String

        Public Property Columnname As String
            Get
                Return _Columnname
            End Get
            Set(value As String)
                _Columnname = value

            End Set
        End Property

        Public Sub IncCount()
            _index += 1

        End Sub

        Public Overrides Function ToString() As String
            Return Columnname & " index " & _index & " Joinindex  " & joinIndex

        End Function

        Public ReadOnly Property Index As Integer
            Get
                Return _index
            End Get
        End Property
        ''' <summary>
        ''' The first claim returns 0. A claim from a different node returns the current count and
        ''' advances it; another claim from the same node returns the last value again. Example for
        ''' Id: the root gets 0, join 1 gets 1, a second Id prop in join 1 also gets 1, and join 2
        ''' then gets 2.
        ''' </summary>
        Public Function GetindexIncCount(CurentjoinIndex As Integer) As Integer

            Dim i As Integer

            If Index = 0 Then
                i = Index
                IncCount()
            ElseIf Me.joinIndex <> CurentjoinIndex Then
                i = Index
                IncCount()
            Else
                i = Index - 1


            End If

            Me.joinIndex = CurentjoinIndex

            Return i

        End Function


    End Class

    ''' <summary>
    ''' Property that references another mapped object. It writes the join clause and builds the
    ''' referenced object from joined rows. When its source column is the owner's own key, it is
    ''' left out of Set lists and parameters.
    ''' </summary>
    Public Class ParentProp

        Inherits BuilderProp

        Protected _SourceColName As String = ""
        Protected _targetColumName As String = ""
        Private _PropertyObject As Bpobject
        ''' <summary>
        ''' Referenced objects by key, shared by every parent this prop instance fills, so parents
        ''' pointing at the same row receive the same object.
        ''' </summary>
        Private _dict As Dictionary(Of Object, Bpobject)
        ''' <summary>
        ''' A prop whose column is the owner's own key is not written in an update.
        ''' </summary>
        Public Overrides Function AddToUpdatestring(ByRef i As Integer, cmdtext As String, bpo As Bpobject) As String

            If SourceColname = bpo.PrimaryKeyName Then

                Return cmdtext

            Else

                Return MyBase.AddToUpdatestring(i, cmdtext, bpo)

            End If

        End Function
        Public Overrides Sub AddParamater(dbvalue As Object, cmd As SqlCommand, bp As Bpobject)

            If SourceColname <> bp.PrimaryKeyName Then

                Dim par As New SqlParameter(ParamName, dbvalue)

                cmd.Parameters.Add(par)

            End If

        End Sub
        ''' <summary>
        ''' The referenced object's key, or DBNull when the property is empty.
        ''' </summary>
        Public Overrides Function GetParentObjectPK(bpo As Bpobject) As Object

            Dim obj As Object = PD.GetValue(bpo)
            If obj IsNot Nothing Then

                Return ConvertObjectDBVal(obj)

            End If


            Return DBNull.Value
        End Function
        ''' <summary>
        ''' The value saved is the referenced object's key taken from the property, not from the
        ''' row.
        ''' </summary>
        Public Overrides Function GetDBvalue(dr As DataRow, Optional bpo As Bpobject = Nothing) As Object

            Return GetPropertyasDBval(bpo)

        End Function
        ''' <summary>
        ''' Does nothing, so SetDataRow leaves reference properties alone; joins fill them through
        ''' AddSetObjectfromDataRow.
        ''' </summary>
        Friend Overrides Sub SetPropertyvalue(dr As DataRow, bpObject As Bpobject)

        End Sub
        ''' <summary>
        ''' Sets the reference on the given object and rebinds this prop to it; used for
        ''' back-references from collection children.
        ''' </summary>
        Public Overloads Sub SetPropertyvalue(parentobj As Object, propobj As Bpobject)

            _ParentObject = parentobj
            PD.SetValue(parentobj, propobj)

        End Sub

        ''' <summary>
        ''' A single reference has nothing to link; DictProp overrides this.
        ''' </summary>
        Public Overridable Sub SetLinkedProp(dict As Dictionary(Of String, BuilderProp))

        End Sub

        ''' <summary>
        ''' Returns the referenced object for this row, built once per key and filled from the row.
        ''' Returns Nothing when the row has no key, as with an outer join without a match, which
        ''' stops nested joins. A repeated key reassigns the same instance to the current parent.
        ''' </summary>
        Friend Overridable Function AddSetObjectfromDataRow(Drow As DataRow, bpparent As Bpobject, bph As BPHolder) As Bpobject

            If _dict Is Nothing Then
                _dict = New Dictionary(Of Object, Bpobject)

            End If

            Dim bpo As Bpobject = Nothing

            Dim bppk As Object = bph.PrimaryKey.GetPropertyvalue(Drow, Nothing)

            If bppk IsNot Nothing Then

                If Not _dict.ContainsKey(bppk) Then

                    bpo = GetnewPropertyobject(bpparent)

                    SetPropertyObjectInParent(bpparent, bpo)
                    bpo.SetDataRow(Drow, bph)
                    bpo.SetQueryPropHolder(bph)
                    _dict.Add(bppk, bpo)

                    Return bpo
                Else
                    bpo = _dict(bppk)
                    SetPropertyObjectInParent(bpparent, bpo)

                End If

            Else

                bppk = bph.PrimaryKey.GetPropertyvalue(Drow, Nothing)

            End If

            Return bpo
        End Function

        Public Function AddNameAlias(ByRef str As String, join As BPQuery) As String

            str += " " + PropertyObject.GetTableName + " as " + join.Alais

            Return str


        End Function


        ''' <summary>
        ''' Inner joins drop rows without a match; outer joins keep them with null columns.
        ''' </summary>
        Friend Sub AddJoinType(ByRef str As String, join As BPQuery.BPJoin)

            If join.IsInner Then
                str += vbNewLine + " INNER JOIN "
            Else
                str += vbNewLine + " LEFT OUTER JOIN "

            End If

        End Sub

        ''' <summary>
        ''' Example for join Epr1 under the root, with source Id and target CustomerId: on Epr1.Id =
        ''' Epr0.CustomerId. Join columns are written without a row suffix.
        ''' </summary>
        Public Function AddJoinToSql(ByRef str As String, join As BPQuery.BPJoin) As String


            str += " on " + join.Alais + "." + SourceColname + " = " + join.Queryparent.Alais + "." + TargetColumnName


            Return str

        End Function


        Public Sub New(prop As String, sourcecol As String, targetecol As String)

            MyBase.New(prop)

            _targetColumName = targetecol
            _SourceColName = sourcecol

        End Sub

        Public Sub New(prop As String)

            MyBase.New(prop)
        End Sub

        ''' <summary>
        ''' The element type comes from the owning object's GetnewPropObject, so a subclass can
        ''' change how it is created.
        ''' </summary>
        Friend Overridable Function GetnewPropertyobject(parentobj As Bpobject) As Bpobject

            Return parentobj.GetnewPropObject(_prop, PD.PropertyType)

        End Function
        ''' <summary>
        ''' Shared form without an owner, using the same rule: the last generic argument, or the
        ''' type itself.
        ''' </summary>
        Public Shared Function GetnewPropertyobject(Proptype As Type) As Bpobject

            Dim genarg() As Type = Proptype.GetGenericArguments

            If genarg.Count > 0 Then

                Return Activator.CreateInstance(genarg.Last)

            End If

            Return Activator.CreateInstance(Proptype)

        End Function


        ''' <summary>
        ''' Sample of the referenced type, created once from the property type and used for its
        ''' table and key names and its holder.
        ''' </summary>
        Friend ReadOnly Property PropertyObject As Bpobject
            Get
                If _PropertyObject Is Nothing Then

                    Dim ppd As PropertyDescriptor = PD

                    If ppd IsNot Nothing Then

                        _PropertyObject = GetnewPropertyobject(ppd.PropertyType)

                    End If

                End If

                Return _PropertyObject

            End Get
        End Property
        ''' <summary>
        ''' Defaults to the referenced type's key name.
        ''' </summary>
        Public Overrides ReadOnly Property SourceColname As String
            Get

                If _SourceColName = "" Then

                    Dim bo As Bpobject = PropertyObject

                    If bo IsNot Nothing Then

                        _SourceColName = bo.PrimaryKeyName

                    End If


                End If

                Return _SourceColName

            End Get
        End Property

        Public Overrides ReadOnly Property TargetColumnName As String
            Get
                If _targetColumName Is "" Then

                    Dim bo As Bpobject = PropertyObject

                    If bo IsNot Nothing Then
                        _targetColumName = bo.PrimaryKeyName

                    End If


                End If

                Return _targetColumName

            End Get
        End Property

        ''' <summary>
        ''' Target column as read from the row, suffixed in the same way as DrColumnName.
        ''' </summary>
        Public Overrides ReadOnly Property TargetDrColumnName As String
            Get
                If _Targetdatarowindex = 0 Then
                    Return TargetColumnName
                End If
                Return TargetColumnName + _Targetdatarowindex.ToString
            End Get
        End Property

        ''' <summary>
        ''' Binding to an owner resets the source column to the referenced type's key name whenever
        ''' that type is known.
        ''' </summary>
        Public Overrides Sub SetparentObject(pobj As Bpobject)

            _ParentObject = pobj
            Dim bo As Bpobject = PropertyObject

            If bo IsNot Nothing Then

                _SourceColName = bo.PrimaryKeyName


            End If

            bo = PropertyObject
        End Sub
        Protected Function GetPD(po As Bpobject) As Object

            If _pd Is Nothing Then
                _pd = TypeDescriptor.GetProperties(po.GetType)(_prop)

            End If
            Return _pd

        End Function
        Public Overrides ReadOnly Property DrColumnName As String
            Get
                If _datarowindex = 0 Then
                    Return SourceColname
                End If
                Return SourceColname & _datarowindex
            End Get
        End Property

        ''' <summary>
        ''' Writes the referenced object's key into the row, or DBNull when the value is not a
        ''' mapped object. Rows without the column are left untouched.
        ''' </summary>
        Public Overrides Sub SetDBValue(dr As DataRow, obj As Object)

            Dim po As Bpobject = TryCast(obj, Bpobject)

            If dr.Table.Columns.Contains(DrColumnName) Then

                If po IsNot Nothing Then

                    dr(DrColumnName) = po.PrimaryKey

                Else
                    dr(DrColumnName) = DBNull.Value

                End If
            End If

        End Sub

        Public Overridable Function SetPropertyObjectInParent(parent As Bpobject, propobject As Object) As Bpobject

            PD.SetValue(parent, propobject)

        End Function

        ''' <summary>
        ''' Returns the current reference, first creating and assigning an object of the property
        ''' type when it is empty. Returns Nothing if that type is not a Bpobject.
        ''' </summary>
        Public Function BuildParentProp(parent As Bpobject) As Bpobject

            Dim propobject As Object

            propobject = PD.GetValue(parent)

            If propobject Is Nothing Then


                propobject = Activator.CreateInstance(PD.PropertyType)
                PD.SetValue(parent, propobject)

            End If


            Return TryCast(propobject, Bpobject)


        End Function


    End Class


    ''' <summary>
    ''' Updates the root table: Update Epr0 Set ..., followed by the From/join and Where text of a
    ''' select, so conditions on joined tables can limit which rows change.
    ''' </summary>
    Public Class Updatequery
        Inherits BPQuery

        Private _updatelst As New List(Of Updateh)
        Public Sub New(bph As BPHolder)

            MyBase.New(bph)




        End Sub

        ''' <summary>
        ''' Raw Set fragment written as is, without a parameter.
        ''' </summary>
        Public Function Update(Updatestr As String) As Object
            _updatelst.Add(New Updateh(Updatestr))

            Return Me

        End Function
        Public Function Update(bp As BuilderProp, Updateobj As Object) As Object
            _updatelst.Add(New Updateh(bp, Updateobj))

            Return Me

        End Function
        Friend Class Updateh
            Friend Updateobj As Object
            Friend bp As BuilderProp
            Friend Index As Integer

            Friend Updatestr As String
            Public Sub New(bp As BuilderProp, uobj As Object)

                Me.Updateobj = uobj
                Me.bp = bp

            End Sub
            Public Sub New(Updatestr As String)


                Me.Updatestr = Updatestr


            End Sub

        End Class
        Protected Sub UpdateUpdateIndexes(ByRef index As Integer)

            For Each uph In _updatelst

                index += 1 : uph.Index = index

            Next

        End Sub

        ''' <summary>
        ''' Starts the text anew; entries are separated by commas.
        ''' </summary>
        Private Sub AddUpdatestrings(ByRef str As String)

            str = "Update " + Alais + " Set "


            Dim i As Integer = 0

            For Each uph In _updatelst

                If i > 0 Then
                    str += ","

                End If

                If uph.bp Is Nothing Then
                    str += " " + uph.Updatestr + " "
                Else
                    uph.bp.AddUpdateString(str, uph)
                End If

                i += 1

            Next

        End Sub
        ''' <summary>
        ''' Set parameters are numbered after the where conditions without resetting the counter. No
        ''' Order by is written.
        ''' </summary>
        Public Overrides Function GetComand() As SqlCommand

            Dim cmd As New SqlCommand

            Dim i As Integer = 0
            SetJoinIndexes(i)

            i = 0

            UpdateWhereIndexes(i)

            UpdateUpdateIndexes(i)

            i = 0
            Updateorders(i)

            UpdateColumNames(Nothing)


            Dim upstr As String = ""

            AddUpdatestrings(upstr)

            AddJoinStrings(upstr)

            Dim Wherestr As String = ""

            Wherestr = AddWherestrings(Wherestr)

            If Wherestr <> "" Then

                upstr += " Where " + Wherestr

            End If


            cmd.CommandText = upstr

            AddUpdateParameters(cmd)

            AddWhereParameters(cmd)


            Return cmd

        End Function
        ''' <summary>
        ''' Raw Set fragments have no parameter.
        ''' </summary>
        Protected Sub AddUpdateParameters(cmd As SqlCommand)

            For Each uph In _updatelst

                If uph.bp IsNot Nothing Then
                    uph.bp.AddUpdateParameter(cmd, uph)
                End If

            Next

        End Sub
    End Class

End Class
End Namespace
