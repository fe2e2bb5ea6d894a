' Wraps each PropertyDescriptor of a database class in a PDWrap. The wrapper records whether the
' property holds a plain value, one related SqlObject, or a generic list of related objects, and
' keeps any JoinColumn attribute the property carries. GetNewPDWrap picks the matching subclass,
' and the base constructor classifies again through setData, so ptyp agrees with that subclass.
' Subclasses override the hooks used when related objects are filled in: BuildCurrentObject
' supplies the object, UpdateParentPropertyAddToList and Updateparent attach it, and GetListObject
' and SetListObject reach the list property.
Imports System.ComponentModel
Imports CR.Sync

Public Class PDWrap
    ''' <summary>
    ''' Passes the wrapped descriptor's name but no attributes to the base and forwards type,
    ''' read-only state and value access to it. OnValueChanged is overridden empty, so this
    ''' descriptor raises no value-changed handlers.
    ''' </summary>
    Private Class ForwardingPropertyDescriptor
        Inherits PropertyDescriptor

        Private _pd As PropertyDescriptor

        Public Sub New(pd As PropertyDescriptor)
            MyBase.New(pd.Name, CType(Nothing, Attribute()))
            _pd = pd
        End Sub

        Public Overrides ReadOnly Property ComponentType As Type
            Get
                Return _pd.ComponentType
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                Return _pd.IsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property PropertyType As Type
            Get
                Return _pd.PropertyType
            End Get
        End Property

        Public Overrides Sub ResetValue(component As Object)
            _pd.ResetValue(component)
        End Sub

        Public Overrides Sub SetValue(component As Object, value As Object)
            _pd.SetValue(component, value)
        End Sub
        Protected Overrides Sub OnValueChanged(component As Object, e As EventArgs)
        End Sub
        Public Overrides Function CanResetValue(component As Object) As Boolean
            Return _pd.CanResetValue(component)
        End Function

        Public Overrides Function GetValue(component As Object) As Object
            Return _pd.GetValue(component)
        End Function

        Public Overrides Function ShouldSerializeValue(component As Object) As Boolean
            Return _pd.ShouldSerializeValue(component)
        End Function

    End Class
    Public ptyp As Ptypes = Ptypes.plain
    ''' <summary>
    ''' setJoin fills this only for SqlObject and list properties; PDWrapList tests it to decide
    ''' whether to set a back-reference on the child.
    ''' </summary>
    Public JC As JoinColumn
    Protected WithEvents _PD As PropertyDescriptor
    Public Sub New()

    End Sub
    Public Sub New(pd As PropertyDescriptor)
        _PD = pd
        setData()
    End Sub
    Public Property PD As PropertyDescriptor
        Get
            Return _PD
        End Get
        Set(ByVal value As PropertyDescriptor)
            _PD = value
            setData()
        End Set
    End Property
    ''' <summary>
    ''' Classifies by declared type. A type assignable to SqlObject becomes SQLOBJ. An IList with
    ''' generic arguments becomes list; List(Of Integer) also counts, because only the presence of
    ''' generic arguments is checked. Everything else stays plain, including a non-generic ArrayList
    ''' or a String. Only the first two kinds read the JoinColumn. _PD must be set before this runs.
    ''' </summary>
    Public Sub setData()
        If GetType(SqlObject).IsAssignableFrom(_PD.PropertyType) Then
            ptyp = Ptypes.SQLOBJ
            setJoin(_PD)
        ElseIf GetType(IList).IsAssignableFrom(_PD.PropertyType) Then
            Dim agrs = _PD.PropertyType.GetGenericArguments
            If agrs.Count > 0 Then
                ptyp = Ptypes.list
                setJoin(_PD)
            Else
                ptyp = Ptypes.plain
            End If
        Else
            ptyp = Ptypes.plain
        End If
    End Sub
    ''' <summary>
    ''' Stops at the first attribute that is a JoinColumn. If attributes exist but none matches, JC
    ''' ends as Nothing from the last TryCast. With no attributes at all, JC keeps its earlier
    ''' value.
    ''' </summary>
    Private Sub setJoin(pd As PropertyDescriptor)
        If pd.Attributes IsNot Nothing Then
            For Each attr As Attribute In pd.Attributes
                JC = TryCast(attr, JoinColumn)
                If Not (JC Is Nothing) Then Return
            Next
        End If
    End Sub
    Public Overrides Function ToString() As String
        Return PD.Name
    End Function
    Protected Overridable Function GetNewMe() As PDWrap
        Return New PDWrap()
    End Function
    ''' <summary>
    ''' GetNewMe keeps the subclass and the JoinColumn is cloned. The field is assigned directly
    ''' rather than through PD, so setData does not run on the copy.
    ''' </summary>
    Public Overridable Function CloneMe() As PDWrap
        Dim aret As PDWrap = GetNewMe()
        aret.ptyp = ptyp
        If Not (JC Is Nothing) Then
            aret.JC = JC.CloneMe
        End If
        aret._PD = _PD
        Return aret
    End Function
    ''' <summary>
    ''' Uses the same tests as setData to choose the subclass, so the subclass and its ptyp always
    ''' match.
    ''' </summary>
    Public Shared Function GetNewPDWrap(pd As PropertyDescriptor) As PDWrap
        If GetType(SqlObject).IsAssignableFrom(pd.PropertyType) Then
            Return New PDWrapSQLOBJ(pd)
        ElseIf GetType(IList).IsAssignableFrom(pd.PropertyType) Then
            Dim agrs = pd.PropertyType.GetGenericArguments
            If agrs.Count > 0 Then
                Return New PDWrapList(pd)
            Else
                Return New PDWrapPlain(pd)
            End If
        Else
            Return New PDWrapPlain(pd)
        End If
    End Function
    Public Overridable Function UpdateParentPropertyAddToList(parentobject As SqlObject, tdw As TypewithMembers, curobj As SqlObject, lst As IList) As SqlObject

    End Function
    ''' <summary>
    ''' Reuses the related object already held in the property and calls the parent's late-bound
    ''' CreatePropertyObject only when the property is empty.
    ''' </summary>
    Friend Overridable Function BuildCurrentObject(parentobject As Object, joinparentype As Type) As Object
        Dim curobj As SqlObject = CType(Me.PD.GetValue(parentobject), SqlObject)
        If curobj Is Nothing Then
            curobj = parentobject.CreatePropertyObject(Me.PD.Name, joinparentype)
        End If
        Return curobj
    End Function
    Public Overridable Sub Updateparent(parentobject As Object, SQLOBJ As SqlObject)

    End Sub
    Public Overridable Function GetListObject(curobj As SqlObject) As IList
        Return Nothing
    End Function
    Public Overridable Sub SetListObject(curobj As SqlObject)
    End Sub
End Class
Public Class PDWrapSQLOBJ
    Inherits PDWrap
    Public Sub New()
    End Sub
    Public Sub New(pd As PropertyDescriptor)
        MyBase.New(pd)
    End Sub
    ''' <summary>
    ''' A single related object is stored straight into the parent's property; tdw and lst play no
    ''' part for this kind.
    ''' </summary>
    Public Overrides Function UpdateParentPropertyAddToList(parentobject As SqlObject, tdw As TypewithMembers, curobj As SqlObject, lst As IList) As SqlObject
        _PD.SetValue(parentobject, curobj)
        Return curobj
    End Function
    Friend Overrides Function BuildCurrentObject(parentobject As Object, joinparentype As Type) As Object
        Dim curobj As SqlObject = CType(Me.PD.GetValue(parentobject), SqlObject)
        If curobj Is Nothing Then
            curobj = parentobject.CreatePropertyObject(Me.PD.Name, joinparentype)
        End If
        Return curobj
    End Function
    Protected Overrides Function GetNewMe() As PDWrap
        Return New PDWrapSQLOBJ()
    End Function
    Public Overrides Sub Updateparent(parentobject As Object, SQLOBJ As SqlObject)
        _PD.SetValue(parentobject, SQLOBJ)
    End Sub
End Class
Public Class PDWrapList

    Inherits PDWrap
    Public Sub New()
    End Sub

    Public Sub New(pd As PropertyDescriptor)
        MyBase.New(pd)
    End Sub
    ''' <summary>
    ''' Without a JoinColumn, the child gets a back-reference to its parent through its parent-typed
    ''' property. The child is then appended to lst when a list is given.
    ''' </summary>
    Public Overrides Function UpdateParentPropertyAddToList(parentobject As SqlObject, tdw As TypewithMembers, curobj As SqlObject, lst As IList) As SqlObject
        If JC Is Nothing Then ' !!! will not work if parent can be one of a subtype of the object in the datatype
            Dim parentProp As PDWrap = FindParentProperty(parentobject.GetTypeLookup, tdw)
            If Not (parentProp Is Nothing) Then
                parentProp.PD.SetValue(curobj, parentobject)
            End If
        End If
        If Not (lst Is Nothing) Then
            lst.Add(curobj)
        End If
        Return curobj
    End Function
    ''' <summary>
    ''' Tries the key formed from the parent type name plus _Parent first, e.g. Customer_Parent for
    ''' a Customer parent. Failing that, it takes the first entry whose declared type is exactly
    ''' parenttype; base types do not match. It returns Nothing if neither exists.
    ''' </summary>
    Private Function FindParentProperty(parenttype As Type, tdw As TypewithMembers) As PDWrap
        Dim scol As String = parenttype.Name & "_Parent"
        If tdw.Dict.ContainsKey(scol) Then
            Return tdw.Dict(scol)
        Else
            For Each p As PDWrap In tdw.Dict.Values
                If (p.PD.PropertyType Is parenttype) Then
                    Return p
                End If
            Next
            Return Nothing
        End If
    End Function
    Protected Overrides Function GetNewMe() As PDWrap
        Return New PDWrapList()
    End Function
    ''' <summary>
    ''' Always creates a new child and never reuses the property value, since each list item is a
    ''' separate object.
    ''' </summary>
    Friend Overrides Function BuildCurrentObject(parentobject As Object, joinparentype As Type) As Object
        Return parentobject.CreatePropertyObject(Me.PD.Name, joinparentype)
    End Function
    Public Overrides Function GetListObject(curobj As SqlObject) As IList
        Return CType(Me.PD.GetValue(curobj), IList)
    End Function
    ''' <summary>
    ''' Creates the list lazily. When the property is Nothing, an instance of its declared type is
    ''' made with Activator.CreateInstance and stored, so that type needs a public parameterless
    ''' constructor.
    ''' </summary>
    Public Overrides Sub SetListObject(curobj As SqlObject)
        Dim lst As Object = Me.PD.GetValue(curobj)
        If lst Is Nothing Then
            lst = Activator.CreateInstance(Me.PD.PropertyType)
            Me.PD.SetValue(curobj, lst)
        End If
    End Sub
End Class
Public Class PDWrapPlain
    Inherits PDWrap
    Public Sub New()
    End Sub
    Public Sub New(pd As PropertyDescriptor)
        MyBase.New(pd)
    End Sub
    ''' <summary>
    ''' Lets clones of a plain wrapper stay PDWrapPlain.
    ''' </summary>
    Protected Overrides Function GetNewMe() As PDWrap
        Return New PDWrapPlain()

    End Function

End Class
