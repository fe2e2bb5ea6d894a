' Wraps the component-model property descriptors of a type so that properties can be read,
' written, type-checked and instantiated by name. The generic class copies its type argument's
' descriptors into a dictionary once and mostly answers unknown names with Nothing or False. The
' non-generic class keeps the descriptor collection itself and expects existing names. Both can
' return a new helper for a property's type, so a caller can walk from a parent object into a
' child object or into a list's item type.
Imports System.ComponentModel
Public Class PropertyHelper(Of t)
    Implements IPropertyHelper


    Private _dict As New Dictionary(Of String, PropertyDescriptor)
    Public Sub New()
        Dim type As Type = GetType(t)
        For Each pd As PropertyDescriptor In TypeDescriptor.GetProperties(type)
            ' Add throws on a repeated key, so construction fails if two descriptors share a name.
            _dict.Add(pd.Name, pd)
        Next
    End Sub
    Public Function Getdescriptor(sprop As String) As PropertyDescriptor
        If _dict.ContainsKey(sprop) Then
            Return _dict(sprop)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Unlike the neighbouring lookups, this one does not check the name, so an unknown name makes
    ''' the dictionary indexer throw KeyNotFoundException.
    ''' </summary>
    Public Function GetPropertyType(sprop As String) As Type Implements IPropertyHelper.GetPropertyType
        Return _dict(sprop).PropertyType
    End Function
    Public Function ContainsProperty(sprop As String) As Boolean
        Return _dict.ContainsKey(sprop)
    End Function
    Public Function GetValue(ByVal sprop As String, ByVal obj As Object) As Object Implements IPropertyHelper.GetValue
        If _dict.ContainsKey(sprop) Then

            Return _dict(sprop).GetValue(obj)
        Else
            Return Nothing
        End If
    End Function
    Public Sub SetValue(ByVal sprop As String, ByVal objPar As Object, ByVal obchild As Object) Implements IPropertyHelper.SetValue
        If _dict.ContainsKey(sprop) Then
            _dict(sprop).SetValue(objPar, obchild)
        End If
    End Sub
    ''' <summary>
    ''' Matches on exact type identity only: for an Integer property, IsPropertyType(Of Integer) is
    ''' True, while IsPropertyType(Of Object) and IsPropertyType(Of Long) are False.
    ''' </summary>
    Public Function IsPropertyType(Of c)(sprop As String) As Boolean Implements IPropertyHelper.IsPropertyType
        If _dict.ContainsKey(sprop) Then
            If _dict(sprop).PropertyType Is GetType(c) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns a helper over the property's own type; for example, an Address property gives a
    ''' helper for Address.
    ''' </summary>
    Public Function GetPropertyHelper(sprop As String) As PropertyHelper

        Dim stype = _dict(sprop).PropertyType
        Return New PropertyHelper(stype)
    End Function

    ''' <summary>
    ''' Builds a new list on every read, so callers can change it without touching the dictionary.
    ''' </summary>
    Public ReadOnly Property PropList() As List(Of String)
        Get
            Dim pl As New List(Of String)
            For Each pd As PropertyDescriptor In _dict.Values
                pl.Add(pd.Name)

            Next
            Return pl
        End Get
    End Property
    Public Function CreateInstanceOfProp(sprop As String) As Object
        If _dict.ContainsKey(sprop) Then
            ' The property type must be one Activator can build without arguments: a value type,
            ' or a class with a public parameterless constructor.
            Return Activator.CreateInstance(_dict(sprop).PropertyType)
        Else
            Return Nothing
        End If
    End Function
    Public ReadOnly Property Dict() As Dictionary(Of String, PropertyDescriptor)
        Get
            Return _dict
        End Get
    End Property

End Class
Public Class PropertyHelper2(Of t)
    Inherits PropertyHelper
    Public Sub New()
        MyBase.New(GetType(t))
    End Sub
End Class
Public Class PropertyHelper
    Implements IPropertyHelper
    Private _pdcol As PropertyDescriptorCollection
    ''' <summary>
    ''' The list's runtime type must be generic: List(Of Customer) gives Customer, while a
    ''' non-generic list has no arguments, so indexing the empty array throws.
    ''' </summary>
    Public Shared Function GetTypeOfList(lst As IList) As Type
        Return lst.GetType().GetGenericArguments()(0)
    End Function
    Public Sub New(stype As Type)
        _pdcol = TypeDescriptor.GetProperties(stype)
    End Sub
    Public Function Getdescriptor(sprop As String) As PropertyDescriptor
        ' The collection's string indexer returns Nothing for an unknown name, and the members
        ' below use that result directly, so they need an existing property name.
        Return _pdcol(sprop)
    End Function
    ''' <summary>
    ''' Unlike GetPropertyPHelper, this steps into the first generic argument of the property's
    ''' type; for example, an Orders property of List(Of Order) gives a helper for Order.
    ''' </summary>
    Public Function GetPropertyHelper(sprop As String) As PropertyHelper

        Dim listtype = _pdcol(sprop).PropertyType
        Dim itemtype = listtype.GetGenericArguments()(0)

        Return New PropertyHelper(itemtype)
    End Function
    Public Function GetValue(ByVal sprop As String, ByVal obj As Object) As Object Implements IPropertyHelper.GetValue
        Return _pdcol(sprop).GetValue(obj)
    End Function
    Public Sub SetValue(ByVal sprop As String, ByVal objPar As Object, ByVal obchild As Object) Implements IPropertyHelper.SetValue
        Try
            ' Any exception from the descriptor's setter, such as a type mismatch, is caught and
            ' discarded, so the caller gets no sign that the value was not stored.
            _pdcol(sprop).SetValue(objPar, obchild)
        Catch ex As Exception

        End Try
    End Sub
    Public Function IsPropertyType(Of c)(sprop As String) As Boolean Implements IPropertyHelper.IsPropertyType
        If _pdcol(sprop).PropertyType Is GetType(c) Then
            Return True
        Else
            Return False
        End If


    End Function
    Public Function GetPropertyPHelper(sprop As String) As PropertyHelper
        Dim stype = _pdcol(sprop).PropertyType
        Return New PropertyHelper(stype)
    End Function
    Public Function GetPropertyType(sprop As String) As Type Implements IPropertyHelper.GetPropertyType
        Return _pdcol(sprop).PropertyType
    End Function
    Public Function GetProperties() As PropertyDescriptorCollection
        Return _pdcol
    End Function


    Public Shared Function GetDefaultValue(stype As Type) As Object
        If stype Is GetType(Integer) Then
            Return 0
        ElseIf stype Is GetType(Short) Then
            Return CShort(0)
        ElseIf stype Is GetType(String) Then
            Return ""
        ElseIf stype Is GetType(Boolean) Then
            Return False
        ElseIf stype Is GetType(Double) Then
            Return 0
        ElseIf stype Is GetType(Single) Then
            Return 0
        ElseIf stype Is GetType(Byte) Then
            Return CByte(0)
        Else
            Return Nothing
        End If
    End Function
End Class
