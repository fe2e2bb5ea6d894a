Imports SQLLib
Imports SQLLib.Tables

<Collection("StandIn")>
Public Class SqlServiceTests
    Private ReadOnly _standIn As StandIn

    Public Sub New(standIn As StandIn)
        _standIn = standIn
    End Sub

    <Fact>
    Public Sub SQLService_CreateSaveGetJoinUpdateAddColumnDelete()
        ' Its own database name keeps these tables apart from other tests on the shared StandIn.
        Db.Con = _standIn.Con("Shop")
        Dim cs As New CustService, os As New OrderService
        ' Before CreateShopTables the Customers table is expected to be missing.
        Assert.False(cs.DoesTableExist())
        CreateShopTables(cs)
        Ok(cs.DoesTableExist())

        Dim ann As New Customer With {.Name = "Ann"}, bob As New Customer With {.Name = "Bob"}
        Ok(cs.SaveObject(bob))
        Ok(cs.SaveObject(ann))
        ' Keys follow save order, so the customer saved first gets 1.
        Assert.Equal({1, 2}, {CInt(bob.PrimaryKey), CInt(ann.PrimaryKey)})
        Dim o1 As New Order With {.OrderDate = #1/2/2024 10:30:00 AM#, .Status = 1, .Customer = ann}
        For Each o In {o1, New Order With {.OrderDate = #1/3/2024#, .Status = 2, .Customer = ann}, New Order With {.OrderDate = #1/4/2024#, .Status = 1, .Customer = bob}}
            Ok(os.SaveObject(o))
        Next

        ' GetAll is expected in key order and GetAllByName in name order.
        Assert.Equal({"Bob", "Ann"}, cs.GetAll().Select(Function(c) c.Name))
        Assert.Equal({"Ann", "Bob"}, cs.GetAllByName().Cast(Of Customer).Select(Function(c) c.Name))
        Dim ji = New Customer().SqlData
        ji.Where("Name", "Ann")
        Assert.Equal(CInt(ann.PrimaryKey), CInt(cs.GetOne(ji).PrimaryKey))
        ji = New Customer().SqlData
        ' The inner join to Orders with Status 1 keeps both customers, since each has one such
        ' order. Each customer's Orders then holds only its matching order, as the Single() check
        ' shows.
        ji.InnerJoin("Orders").Where("Status", 1)
        ji.OrderAscending("Name")
        Dim withOrders = cs.GetListFromQuery(Of Customer)(ji)
        Assert.Equal({"Ann", "Bob"}, withOrders.Select(Function(c) c.Name))
        Assert.Equal(#1/2/2024 10:30:00 AM#, withOrders(0).Orders.Single().OrderDate)
        Dim bobs As Order = os.GetOneByParent("Customer", bob)
        Assert.Equal(#1/4/2024#, bobs.OrderDate)

        o1.Status = 7
        Ok(os.SaveObject(o1))
        Assert.Equal(7, os.GetOneByPk(o1.PrimaryKey).Status)
        Dim upd = New Order().SqlData
        ' The outer join to the customer lets the update filter orders by customer name. It sets
        ' that customer's one order to status 8.
        upd.OuterJoin("Customer").Where("Name", "Bob")
        upd.AddUpdate("Status", 8)
        Ok(os.PerformActionQuery(upd, SqlObject.JoinInfo.queryTypes.Update))
        Assert.Equal(8, os.GetOneByParent("Customer", bob).Status)

        Dim serr As String = ""
        Dim note = New TableBuilder("Orders").Addcolumn("Note", SqlDbType.VarChar, True, 200)
        ' Run twice: with the column already present, the second call is also expected to succeed.
        ' The check query returns a count of 1.
        Ok(os.CheckColumnAdd(note, serr))
        Assert.Equal(1, CInt(os.GetDataTableFromsql(os.CheckColumnExistsql("Orders", "Note")).Rows(0)(0)))
        Ok(os.CheckColumnAdd(note, serr))

        ' Deleting o1 (status 7) leaves two orders, with statuses 2 and 8. The Status 1 delete
        ' then matches none, so both remain.
        Ok(os.Delete(o1))
        Assert.Equal(2, os.GetTableRowcount())
        Dim del = New Order().SqlData
        del.Where("Status", 1)
        Ok(os.PerformActionQuery(del, SqlObject.JoinInfo.queryTypes.Delete))
        Assert.Equal({2, 8}, os.GetAll().Select(Function(o) o.Status))
    End Sub
End Class
