Imports System.Data.SqlClient

Namespace ObjectBased
''' <summary>
''' One mapped field and the SQL parameter "@" + Fieldname built from it (Nothing goes as DBNull).
''' </summary>
Public Class FieldnameObject
    Implements IFieldnameObject

    Public Property IsPk As Boolean Implements IFieldnameObject.IsPk
    Public Property Fieldname As String Implements IFieldnameObject.Fieldname
    Public Property FieldObject As Object Implements IFieldnameObject.FieldObject

    Public ReadOnly Property Paramname As String Implements IFieldnameObject.Paramname
        Get
            Return "@" & Fieldname
        End Get
    End Property

    Public Function GetParamater() As SqlParameter Implements IFieldnameObject.GetParamater
        If FieldObject Is Nothing Then Return New SqlParameter(Paramname, DBNull.Value)
        Return New SqlParameter(Paramname, FieldObject)
    End Function
End Class
End Namespace
