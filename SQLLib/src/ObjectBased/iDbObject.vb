' Declares contracts for objects mapped to SQL tables. One gives a field list with an insert flag,
' connection and last SqlException. One gives a DataRow with a primary key. One gives get and set
' access to values by property name, and one fills an object from a DataRow.
Imports System.Data.SqlClient
Imports CR.FClasses

Namespace ObjectBased
Public Interface IDbObject
  Function GetLstFields() As List(Of IFieldnameObject)
  ReadOnly Property ShouldInsert As Boolean
  ReadOnly Property TableName As String
  Property Connection As SqlClient.SqlConnection
  Property Ex As SqlException
  ReadOnly Property PKObject As FieldnameObject
End Interface
Public Interface IDataRowObject
  Inherits IGetValueTableName
  Property PrimaryKey As Object
  Property DR As DataRow
End Interface

Public Interface IGetValue
  Function GetDBValue(Optional propname As String = Nothing) As Object
  Sub Setvalue(value As Object, Optional propname As String = Nothing)
  ''' <summary>
  ''' Default indexed property, so obj(propname) tells whether that property goes into SQL
  ''' parameters; isupdate asks the same question for an update.
  ''' </summary>
  Default ReadOnly Property IncludeinSqlParamaters(propname As String, Optional isupdate As Boolean = False) As Boolean

End Interface
Public Interface IGetValueTableName
  Inherits IGetValue
  ReadOnly Property GetTableName As String
  ReadOnly Property PrimaryKeyName As String
End Interface

Public Interface IdrObject
  Sub SetDataRow(dr As DataRow, bph As Bpobject.BPHolder)
End Interface
End Namespace
