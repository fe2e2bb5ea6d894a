' Describes one database field: its name, value, primary-key flag, parameter name and a matching
' SqlParameter.
Imports System.Data.SqlClient

Namespace ObjectBased
Public Interface IFieldnameObject
  Property IsPk As Boolean
  Property Fieldname As String
  Property FieldObject As Object
  ReadOnly Property Paramname As String
  Function GetParamater() As SqlClient.SqlParameter
End Interface
End Namespace
