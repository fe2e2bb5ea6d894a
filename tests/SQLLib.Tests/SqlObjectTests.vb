Imports SQLLib

Public Class SqlObjectTests
    <Fact>
    Public Sub Select_OneTableAndWithJoin()
        ' On a single table, columns are qualified by the table name without an alias; parameters
        ' are @value0, @value1 in the order the filters are added, and PrimaryKey resolves to
        ' CustomerID.
        Dim ji = New Customer().SqlData
        ji.Top(5)
        ji.Where("Name", "Ann")
        ji.WhereGreater("PrimaryKey", 3)
        ji.OrderAscending("Name")
        Dim cmd = ji.GetCommand
        Assert.Equal("Select TOP 5 Customers.* From Customers Where Customers.Name = @value0 and Customers.CustomerID > @value1 Order By Customers.Name ASC", Text(cmd))
        Assert.Equal("@value0=Ann;@value1=3", Params(cmd))

        ji = New Customer().SqlData
        ' Once a join exists, every table gets an alias: tab0 for the root and tab1 for the join.
        ' The Where on the returned join targets tab1, and WhereIn takes one parameter per
        ' element.
        ji.InnerJoin("Orders").WhereIn("Status", New Integer() {1, 2})
        ji.OrderDescending("PrimaryKey")
        cmd = ji.GetCommand
        Assert.Equal("Select tab0.*,tab1.* From Customers as tab0 inner join Orders as tab1 ON tab0.CustomerID = tab1.CustomerID Where tab1.Status in (@value0,@value1) Order By tab0.CustomerID DESC", Text(cmd))
        Assert.Equal("@value0=1;@value1=2", Params(cmd))

        ' Customers with an order in status 1 and one in status 2: each join's filter has a parameter of its own.
        ji = New Customer().SqlData
        ' Joining Orders a second time adds a new alias, tab2, with its own join clause, rather
        ' than reusing tab1.
        ji.InnerJoin("Orders").Where("Status", 1)
        ji.InnerJoin("Orders").Where("Status", 2)
        cmd = ji.GetCommand
        Assert.Equal("Select tab0.*,tab1.*,tab2.* From Customers as tab0 inner join Orders as tab1 ON tab0.CustomerID = tab1.CustomerID inner join Orders as tab2 ON tab0.CustomerID = tab2.CustomerID Where tab1.Status = @value0 and tab2.Status = @value1", Text(cmd))
        Assert.Equal("@value0=1;@value1=2", Params(cmd))

        ' An empty list for WhereIn matches no customer, rather than dropping the filter.
        ji = New Customer().SqlData
        ji.WhereIn("Name", New String() {})
        Assert.Equal("Select Customers.* From Customers Where 1 = 0", Text(ji.GetCommand))
    End Sub

    <Fact>
    Public Sub Save_InsertsNewUpdatesSavedDeletesByKey()
        ' With no key set and Nothing as the property list, GetSaveCmd builds an insert of all
        ' three columns followed by Select Scope_Identity(); the Customer is written as its key,
        ' 7, under CustomerID.
        Dim ord As New Order With {.OrderDate = New Date(2024, 1, 2), .Status = 3, .Customer = New Customer With {.PrimaryKey = 7}}
        Dim cmd = ord.SqlData.GetSaveCmd(ord, Nothing, "")
        Assert.Equal("Insert Into Orders( OrderDate,CustomerID,Status ) Values ( @OrderDate,@CustomerID,@Status );Select Scope_Identity()", Text(cmd))
        ' Both sides format the date through Date.ToString, so the check holds under any culture.
        Assert.Equal("@OrderDate=" & New Date(2024, 1, 2).ToString & ";@CustomerID=7;@Status=3", Params(cmd))

        ' A set key turns the save into an update; the array limits SET to Status, and the key
        ' goes in as @PrimaryKey, not @OrderID.
        ord.PrimaryKey = 9
        cmd = ord.SqlData.GetSaveCmd(ord, New String() {"Status"}, "")
        Assert.Equal("Update Orders SET Status = @Status Where OrderID = @PrimaryKey", Text(cmd))
        Assert.Equal("@Status=3;@PrimaryKey=9", Params(cmd))

        cmd = ord.SqlData.GetDeleteCommand(ord)
        Assert.Equal("Delete from Orders Where OrderID = @PrimaryKey", Text(cmd))
        Assert.Equal("@PrimaryKey=9", Params(cmd))
    End Sub

    <Fact>
    Public Sub ActionQueries_UpdateWithAndWithoutJoinAndDeleteWhere()
        ' Without a join the update names the table directly; here the SET value is @value0 and
        ' the filter is @value1.
        Dim ji = New Order().SqlData
        ji.AddUpdate("Status", 4)
        ji.Where("Status", 1)
        Dim cmd = ji.GetCommand
        Assert.Equal("Update Orders SET Orders.Status = @value0 Where Orders.Status = @value1", Text(cmd))
        Assert.Equal("@value0=4;@value1=1", Params(cmd))

        ' With a join the clauses name aliases, which only the UPDATE alias SET ... FROM form defines.
        ji = New Order().SqlData
        ' OuterJoin gives a left outer join, matching the order's CustomerID to the customer's
        ' key.
        ji.OuterJoin("Customer")
        ji.AddUpdate("Status", 4)
        ji.Where("Status", 1)
        cmd = ji.GetCommand
        Assert.Equal("Update tab0 SET tab0.Status = @value0 From Orders as tab0 left outer join Customers as tab1 ON tab0.CustomerID = tab1.CustomerID Where tab0.Status = @value1", Text(cmd))

        ji = New Order().SqlData
        ' A delete is chosen by setting QueryType, and its text names Orders twice, once after
        ' Delete from and once after From.
        ji.QueryType = SqlObject.JoinInfo.queryTypes.Delete
        ji.Where("Status", 1)
        cmd = ji.GetCommand
        Assert.Equal("Delete from Orders From Orders Where Orders.Status = @value0", Text(cmd))
        Assert.Equal("@value0=1", Params(cmd))
    End Sub

    <Fact>
    Public Sub BuildList_MakesCustomersWithTheirOrders()
        ' The shape SqlClient returns for "Select tab0.*,tab1.*": the repeated CustomerID becomes CustomerID1.
        Dim dt As New DataTable
        dt.Columns.Add("CustomerID", GetType(Integer))
        dt.Columns.Add("Name", GetType(String))
        dt.Columns.Add("OrderID", GetType(Integer))
        dt.Columns.Add("OrderDate", GetType(Date))
        dt.Columns.Add("CustomerID1", GetType(Integer))
        dt.Columns.Add("Status", GetType(Integer))
        ' The first two rows share CustomerID 1 and become one customer holding both orders; the
        ' last row's all-DBNull order columns stand for the outer join finding no order.
        dt.Rows.Add(1, "Ann", 10, #1/2/2024#, 1, 1)
        dt.Rows.Add(1, "Ann", 11, #1/3/2024#, 1, 2)
        dt.Rows.Add(2, "Bob", 12, #1/4/2024#, 2, 3)
        dt.Rows.Add(3, "Cy", DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value)

        Dim ji = New Customer().SqlData
        ji.OuterJoin("Orders")
        ' BuildList returns the customers in the order their rows first appear: Ann, Bob, Cy.
        Dim lst = CType(ji.BuildList(dt, New List(Of Customer)), List(Of Customer))

        Assert.Equal({"Ann", "Bob", "Cy"}, lst.Select(Function(c) c.Name))
        Assert.Equal({10, 11}, lst(0).Orders.Select(Function(o) CInt(o.PrimaryKey)))
        Assert.Equal({1, 2}, lst(0).Orders.Select(Function(o) o.Status))
        ' Each order points back to the very Customer object whose list holds it.
        Assert.Same(lst(0), lst(0).Orders(1).Customer)
        Assert.Equal(#1/4/2024#, lst(1).Orders.Single.OrderDate)
        Assert.Empty(lst(2).Orders)

        ' Two levels: each order's customer with all that customer's orders. The customer repeats on
        ' every row, and each row still adds its order to the customer's list.
        dt = New DataTable
        ' Columns follow the aliases tab0 Order, tab1 Customer and tab2 Order, with repeated names
        ' suffixed 1 and 2; each column's type is picked by its name.
        For Each c In {"OrderID", "OrderDate", "CustomerID", "Status", "CustomerID1", "Name", "OrderID1", "OrderDate1", "CustomerID2", "Status1"}
            dt.Columns.Add(c, If(c.StartsWith("OrderDate"), GetType(Date), If(c = "Name", GetType(String), GetType(Integer))))
        Next
        dt.Rows.Add(10, #1/2/2024#, 1, 1, 1, "Ann", 10, #1/2/2024#, 1, 1)
        dt.Rows.Add(10, #1/2/2024#, 1, 1, 1, "Ann", 11, #1/3/2024#, 1, 2)
        Dim oj = New Order().SqlData
        oj.InnerJoin("Customer").InnerJoin("Orders")
        Dim ords = CType(oj.BuildList(dt, New List(Of Order)), List(Of Order))
        ' Both rows share order 10 as the root, so Single checks that they became one order, whose
        ' customer gathers orders 10 and 11 from the tab2 columns.
        Assert.Equal({10, 11}, ords.Single.Customer.Orders.Select(Function(o) CInt(o.PrimaryKey)))
    End Sub
End Class
