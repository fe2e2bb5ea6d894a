''' <summary>
''' Wraps any value so it can act as an INameObject whose Name is the value's text, and offers the
''' same value through typed views such as IntValue, Int16Value, StrValue and EnumString. The shared
''' prop instance holds these property names as strings for code that refers to the properties by
''' name. CreateList and CreateListFromEnum wrap each element of a list or each member of an enum,
''' and Getstringlist turns a wrapper list back into strings. Equality compares the wrapped values.
''' </summary>
Public Class StringWrapper
    Implements INameObject
    Private _obj As Object
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Each field holds the name of the StringWrapper property it is named after, so callers avoid
    ''' literal property-name strings.
    ''' </summary>
    Public Class gprop
        Public Name As String = "Name"
        Public IntValue As String = "IntValue"
        Public StrValue As String = "StrValue"
        Public Value As String = "Value"
        Public Int16Value As String = "Int16Value"
        Public TostrValue As String = "TostrValue"
        Public EnumString As String = "EnumString"
        Public ValueString As String = "ValueString"
    End Class
    Private Shared _sprop As gprop

    Public Shared ReadOnly Property prop As gprop
        Get
            If _sprop Is Nothing Then _sprop = New gprop
            Return _sprop
        End Get
    End Property
    Public Sub New(obj As Object)
        _obj = obj
    End Sub
    ''' <summary>
    ''' The wrapped object is converted implicitly on read; a value outside Int16 range, such as
    ''' 40000, throws an OverflowException.
    ''' </summary>
    Public ReadOnly Property Int16Value As Int16
        Get
            Return _obj
        End Get
    End Property
    Public ReadOnly Property Caption As String Implements INameObject.Caption
        Get
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Name is the wrapped value's ToString text, so wrapping 5 gives "5".
    ''' </summary>
    Public Property Name As String Implements INameObject.Name
        Get
            Return _obj.ToString
        End Get
        Set(value As String)
        End Set
    End Property
    Public ReadOnly Property NameProperty As String Implements INameObject.NameProperty
        Get
            Return "Name"
        End Get
    End Property
    Public Shared Function CreateList(lst As IList) As List(Of StringWrapper)
        Dim lstr As New List(Of StringWrapper)
        For Each k In lst
            lstr.Add(New StringWrapper(k))
        Next

        Return lstr
    End Function
    Public ReadOnly Property Value As Object
        Get
            Return _obj
        End Get
    End Property
    Public ReadOnly Property IntValue As Integer
        Get
            Return _obj
        End Get
    End Property
    ''' <summary>
    ''' Gets or sets the value
    ''' </summary>
    Public Property StrValue As String
        Get
            Return _obj
        End Get
        Set(value As String)
            _obj = value

        End Set
    End Property
    Public ReadOnly Property TostrValue As String
        Get
            Return _obj.ToString
        End Get

    End Property

    Public ReadOnly Property EnumString As String
        Get
            ' Turns enum member names into readable text, so This_Day gives "This Day".
            Return _obj.ToString.Replace("_", " ")
        End Get
    End Property
    Public Property ValueString As String
        Get
            Return _obj.ToString
        End Get
        Set(value As String)
            _obj = value
        End Set
    End Property
    Shared Function CreateListFromEnum(Of t)() As List(Of StringWrapper)
        Dim tType As Type = GetType(t)
        Dim lst As New List(Of StringWrapper)
        If tType.BaseType Is GetType([Enum]) Then
            Dim k As t
            ' GetValues returns members in ascending numeric order, so ReportPeriods yields Yearly
            ' 0 first and Hourly 7 last; for any non-enum t the list stays empty.
            For Each k In [Enum].GetValues(tType)
                Dim sb As New StringWrapper(k)
                lst.Add(sb)
            Next

        End If
        Return lst
    End Function
    Public Overrides Function Equals(obj As Object) As Boolean
        Dim str As StringWrapper = TryCast(obj, StringWrapper)
        If str Is Nothing Then Return False
        ' Uses the late-bound = operator on the wrapped values, so numbers compare by value rather
        ' than by reference.
        If _obj = str._obj Then
            Return True
        Else
            Return False
        End If
    End Function

    Shared Function Getstringlist(lst As List(Of StringWrapper)) As List(Of String)
        Dim lststr As New List(Of String)
        For Each w In lst
            lststr.Add(w.StrValue)
        Next
        Return lststr
    End Function
End Class
