Imports System.ComponentModel

Namespace STypes
''' <summary>
''' The property descriptors of one type, found once by name (see Discover.GetWrapper).
''' </summary>
Public Class TDWrapper
    Private ReadOnly _pds As PropertyDescriptorCollection

    Public Sub New(stype As Type)
        _pds = TypeDescriptor.GetProperties(stype)
    End Sub

    ''' <summary>
    ''' The descriptor of the named property, or Nothing when the type has none of that name.
    ''' </summary>
    Public Function GetPD(name As String) As PropertyDescriptor
        Return _pds.Find(name, False)
    End Function

    ''' <summary>
    ''' The attribute on the named property whose TypeId equals typeId, or Nothing.
    ''' </summary>
    Public Function GetAttribute(propName As String, typeId As String) As Attribute
        Dim pd = GetPD(propName)
        If pd Is Nothing Then Return Nothing
        For Each att As Attribute In pd.Attributes
            If typeId.Equals(att.TypeId) Then Return att
        Next
        Return Nothing
    End Function
End Class
End Namespace
