''' <summary>
''' Allows to get the values if the properties with Cr.Property
''' </summary>
Public Interface IPropertyHelper
    ''' <summary>
    ''' sprop names the property; SetValue stores obchild into objPar.
    ''' </summary>
    Function GetValue(sprop As String, obj As Object) As Object
    Sub SetValue(sprop As String, objPar As Object, obchild As Object)
    Function IsPropertyType(Of c)(sprop As String) As Boolean
    Function GetPropertyType(sprop As String) As Type

End Interface
