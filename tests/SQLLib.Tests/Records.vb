Imports CR
Imports SQLLib
Imports SQLLib.ObjectBased

' Record types the tests map, shaped as the library's callers declare theirs; SQLServer.Tests compiles this file too.

Public Class Customer
    Inherits SqlObject
    Implements INameObject
    ''' <summary>
    ''' Each lProp lists its record's property names as strings, in the way ArchiveTests pairs
    ''' ArchTable with ArchTable.lProp when registering a type wrapper.
    ''' </summary>
    Public Class lProp
        Inherits PropListBase
        Public Name As String = "Name"
        Public Orders As String = "Orders"
    End Class
    Public Property Name As String Implements INameObject.Name
    ''' <summary>
    ''' Orders starts as an empty list, so a customer whose outer join found no order keeps an empty
    ''' list, not Nothing, as the test for Cy checks.
    ''' </summary>
    Public Property Orders As New List(Of Order)
    Public ReadOnly Property NameProperty As String Implements INameObject.NameProperty
        Get
            Return "Name"
        End Get
    End Property
    Public ReadOnly Property Caption As String Implements INameObject.Caption
        Get
            Return Name
        End Get
    End Property
    Public Overrides ReadOnly Property GetTableName As String
        Get
            Return "Customers"
        End Get
    End Property
    Public Overrides ReadOnly Property PrimaryKeyName As String
        Get
            Return "CustomerID"
        End Get
    End Property
End Class

Public Class Order
    Inherits SqlObject
    Public Class lProp
        Inherits PropListBase
        Public OrderDate As String = "OrderDate"
        Public Customer As String = "Customer"
        Public Status As String = "Status"
    End Class
    Public Property OrderDate As Date
    Public Property Customer As Customer
    Public Property Status As Integer
    Public Overrides ReadOnly Property GetTableName As String
        Get
            Return "Orders"
        End Get
    End Property
    Public Overrides ReadOnly Property PrimaryKeyName As String
        Get
            Return "OrderID"
        End Get
    End Property
End Class

''' <summary>
''' DataTableHolder.Initialise passes over this MustInherit type; its overrides read and write each
''' property through the BuilderProp's PD on this instance.
''' </summary>
Public MustInherit Class BPRecord
    Inherits BPDRObject
    Public Overrides Function GetvalueFromProperty(bp As BuilderProp) As Object
        Return bp.PD.GetValue(Me)
    End Function
    Public Overrides Sub SetPropertyValue(bp As BuilderProp, obj As Object)
        bp.PD.SetValue(Me, obj)
    End Sub
    Public Overrides Function GetDBObject(prop As BuilderProp) As Object
        Return prop.GetPropertyasDBval(Me)
    End Function
End Class
