Imports SQLLib
Imports SQLLib.ObjectBased

' Record types the tests map, shaped as the library's callers declare theirs.

Public Class Customer
    Inherits SqlObject
    Public Class lProp
        Inherits PropListBase
        Public Name As String = "Name"
        Public Orders As String = "Orders"
    End Class
    Public Property Name As String
    Public Property Orders As New List(Of Order)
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

Public Class Region
    Inherits BPRecord
    Public Class Holder
        Inherits BPHolder
        Public RName As New BuilderProp("RName")
        Public Custs As New ListProp("Custs")
        Public Sub New()
            MyBase.New(GetType(Region))
        End Sub
    End Class
    Public Property RName As String
    Public Property Custs As List(Of Cust)
    Public Overrides ReadOnly Property GetTableName As String
        Get
            Return "Regions"
        End Get
    End Property
    Public Overrides ReadOnly Property PrimaryKeyName As String
        Get
            Return "RegionID"
        End Get
    End Property
    Public Overrides Function GetNewBPholder() As BPHolder
        Return New Holder
    End Function
End Class

Public Class Cust
    Inherits BPRecord
    Public Class Holder
        Inherits BPHolder
        Public Name As New BuilderProp("Name")
        Public Region As New ParentProp("Region")
        Public Sub New()
            MyBase.New(GetType(Cust))
        End Sub
    End Class
    Public Property Name As String
    Public Property Region As Region
    Public Overrides ReadOnly Property GetTableName As String
        Get
            Return "Cust"
        End Get
    End Property
    Public Overrides ReadOnly Property PrimaryKeyName As String
        Get
            Return "CustID"
        End Get
    End Property
    Public Overrides Function GetNewBPholder() As BPHolder
        Return New Holder
    End Function
End Class
