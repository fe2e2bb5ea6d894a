Imports CR
Imports CR.Connections
Imports SQLLib
Imports SQLLib.Serv
Imports SQLLib.Tables

' Record types and services as the library's callers declare theirs; the services read their connection
' settings from Db.Con, which the tests point at the running stand-in.

Public Module Db
    Public Con As IConnectionData

    ''' <summary>The tables of Customer and Order, as TableBuilder writes them.</summary>
    Public Sub CreateShopTables(svc As ServiceBase)
        Dim tb As New TableBuilder("Customers")
        tb.Addcolumn("CustomerID", SqlDbType.Int, False, 4, True, True)
        tb.Addcolumn("Name", SqlDbType.VarChar, True, 50)
        svc.PerformsqlNonquery(tb.GetCreatetablesql(False))
        tb = New TableBuilder("Orders")
        tb.Addcolumn("OrderID", SqlDbType.Int, False, 4, True, True)
        tb.Addcolumn("OrderDate", SqlDbType.DateTime, True)
        tb.Addcolumn("CustomerID", SqlDbType.Int, True)
        tb.Addcolumn("Status", SqlDbType.Int, False)
        svc.PerformsqlNonquery(tb.GetCreatetablesql(False))
    End Sub
End Module

Public Class Customer
    Inherits SqlObject
    Implements INameObject
    Public Class lProp
        Inherits PropListBase
        Public Name As String = "Name"
        Public Orders As String = "Orders"
    End Class
    Public Property Name As String Implements INameObject.Name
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

Public Class CustService
    Inherits SQLService(Of Customer)
    Public Overrides Function GetCondata() As IConnectionData
        Return Db.Con
    End Function
End Class

Public Class OrderService
    Inherits SQLService(Of Order)
    Public Overrides Function GetCondata() As IConnectionData
        Return Db.Con
    End Function
End Class
