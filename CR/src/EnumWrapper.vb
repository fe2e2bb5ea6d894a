''' <summary>
''' Wraps enum values, and separately doubles, in objects that expose a raw value and a display
''' string, with member names also available as strings. The EnumWrapper factory methods check that
''' a type derives from System.Enum and then wrap each of its values, either typed as EnumWrapper(Of
''' t) or untyped as EnumWrapp; for a type that is not an enum they return an empty list rather than
''' throwing. DoubleWrapper publishes its own member names and builds lists with repeats removed
''' through its value-based Equals.
''' </summary>
Public Class EnumWrapper(Of t)
    Private _obj As t
    Public Sub New(ByVal obj As t)
        _obj = obj
    End Sub
    Public Property EnumValue As t
        Get
            Return _obj
        End Get
        Set(value As t)
            _obj = value
        End Set
    End Property
    Public ReadOnly Property SpacedString As String

        Get
            ' Every underscore becomes a space, so a member named Value_One displays as "Value
            ' One"; the enum value itself is left unchanged.
            Return _obj.ToString.Replace("_", " ")
        End Get
    End Property


End Class
Public Class EnumWrapper
    Private Shared _sprop As gprop
    Public Shared ReadOnly Property prop As gprop
        Get
            ' Created on first read and reused after that; there is no locking, so two threads
            ' reading it at the same time could each create an instance.
            If _sprop Is Nothing Then _sprop = New gprop
            Return _sprop

        End Get
    End Property

    Public Class gprop
        Public EnumValue As String = "EnumValue"
        Public SpacedString As String = "SpacedString"
    End Class
    Public Shared Function CreateListFromEnum(Of t)() As List(Of EnumWrapper(Of t))
        Dim tp As Type = GetType(t)

        Dim ret As New List(Of EnumWrapper(Of t))
        ' For an enum type, BaseType is exactly System.Enum; any other t skips the loop, so
        ' callers get an empty list instead of an error.
        If tp.BaseType Is GetType(System.Enum) Then
            For Each v As t In System.Enum.GetValues(tp)
                Dim en As New EnumWrapper(Of t)(v)
                ret.Add(en)
            Next
        End If
        Return ret

    End Function

    ''' <summary>
    ''' Same as the typed version, but each value is boxed into an untyped EnumWrapp, so lists from
    ''' different enum types share one element type.
    ''' </summary>
    Public Shared Function CreateEnumWrapListFromEnum(Of t)() As List(Of EnumWrapp)
        Dim ret As New List(Of EnumWrapp)
        If GetType(t).BaseType Is GetType(System.Enum) Then
            For Each v In System.Enum.GetValues(GetType(t))
                Dim en As New EnumWrapp(v)
                ret.Add(en)
            Next
        End If
        Return ret

    End Function

    ''' <summary>
    ''' Takes the enum type at run time rather than as a type argument, for callers that only hold a
    ''' Type object.
    ''' </summary>
    Public Shared Function CreateListFromEnum(proptype As Type) As List(Of EnumWrapp)
        Dim ret As New List(Of EnumWrapp)
        If proptype.BaseType Is GetType(System.Enum) Then
            For Each v In System.Enum.GetValues(proptype)
                Dim en As New EnumWrapp(v)
                ret.Add(en)
            Next
        End If
        Return ret

    End Function

    ''' <summary>
    ''' No enum check is made, so any item is wrapped; IntString on such a wrapper works only if the
    ''' item converts to Integer.
    ''' </summary>
    Public Shared Function CreateListFromEnumList(lst As System.Collections.IList) As List(Of EnumWrapp)
        Dim ret As New List(Of EnumWrapp)
        For Each v In lst
            Dim en As New EnumWrapp(v)
            ret.Add(en)
        Next
        Return ret
    End Function

    Public Shared Function CreateFromList(Of t)(lst As List(Of t)) As List(Of EnumWrapper(Of t))
        Dim ret As New List(Of EnumWrapper(Of t))
        For Each v As t In lst

            Dim en As New EnumWrapper(Of t)(v)
            ret.Add(en)

        Next
        Return ret

    End Function

End Class


Public Class EnumWrapp
    Private _obj As Object
    Public Sub New(ByVal obj As Object)
        _obj = obj
    End Sub
    Public Property EnumValue As Object
        Get
            Return _obj
        End Get
        Set(value As Object)
            _obj = value
        End Set
    End Property
    Public ReadOnly Property SpacedString As String

        Get
            Return _obj.ToString.Replace("_", " ")
        End Get
    End Property
    Public ReadOnly Property IntString As String

        Get
            ' CInt on a boxed enum gives its underlying number, so a member with value 3 shows as
            ' "3" while SpacedString shows its name.
            Return CInt(_obj).ToString
        End Get
    End Property

    Public Overrides Function Equals(ByVal obj As System.Object) As Boolean
        Dim en As EnumWrapp = TryCast(obj, EnumWrapp)
        If en IsNot Nothing Then
            ' Delegates to the wrapped value's own Equals, so two wrappers around the same enum
            ' member are equal; List.Contains and IndexOf rely on this.
            Return _obj.Equals(en._obj)

        Else
            Return False
        End If
    End Function
    

End Class

Public Class DoubleWrapper


    Private _dbVal As Double
    Public Sub New()

    End Sub

    Public Sub New(dbVal As Double)
        _dbVal = dbVal
    End Sub
    Public Sub Setvalue(dble As Double)
        _dbVal = dble
    End Sub

    Public ReadOnly Property dbVal As Double
        Get
            Return _dbVal
        End Get
    End Property
    Public ReadOnly Property DisplayValue As String
        Get
            Return _dbVal.ToString
        End Get
    End Property

    Public Shared ReadOnly Property ValueMember As String
        Get
            Return "dbVal"
        End Get
    End Property

    Public Shared ReadOnly Property DisplayMember As String
        Get
            Return "DisplayValue"
        End Get
    End Property

    Public Interface IOBJwithdbval
        Property DBVal As Double

    End Interface
    ''' <summary>
    ''' For each input item, a new c is created with the item's DBVal and is kept only if no equal
    ''' wrapper is already present. Input values 1.5, 2, 1.5 therefore give two entries, 1.5 and 2,
    ''' in first-seen order.
    ''' </summary>
    Public Shared Function GetUniqueList(Of t As IOBJwithdbval, c As {DoubleWrapper, New})(ByVal lst As IList(Of t)) As List(Of c)
        Dim ret As New List(Of c)
        Dim eset As c
        For Each r In lst
            eset = New c
            eset.Setvalue(r.DBVal)
            If ret.Contains(eset) = False Then
                ret.Add(eset)
            End If
        Next
        Return ret
    End Function
    Public Overrides Function Equals(ByVal obj As System.Object) As Boolean
        Dim eset As DoubleWrapper = TryCast(obj, DoubleWrapper)
        If eset IsNot Nothing Then
            ' Uses exact Double equality, so 0.1+0.2 and 0.3 count as different values, and NaN
            ' never matches, giving each NaN its own entry.
            Return eset._dbVal = _dbVal
        End If
        Return False

    End Function
    Public Overrides Function ToString() As String
        Return _dbVal.ToString
    End Function

End Class
