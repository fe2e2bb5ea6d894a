Imports CR.Connections
Imports SQLLib
Imports SQLLib.Serv
Imports SQLLib.Tables

' Services as the library's callers declare theirs (the record types are SQLLib.Tests' Records.vb); the services
' read their connection settings from Db.Con, which the tests point at the running stand-in.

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
