Imports System.Data.SqlClient
Imports SQLLib.ObjectBased

Public Class BpobjectTests
    Private ReadOnly h As New Cust.Holder
    Private ReadOnly rh As New Region.Holder

    <Fact>
    Public Sub Select_WithJoinInAndOrder()
        ' Aliases follow join order: Epr0 for Cust and Epr1 for the joined Region. Parameters are
        ' numbered per filter in call order from 1, and Wherein adds _0, _1 per value, giving
        ' @Name1, then @CustID2_0 and @CustID2_1, then @RName3. h.PrimaryKey resolves to the key
        ' column CustID.
        Dim q = Bpobject.BPQuery.GetNewSelectquery(Of Cust)()
        q.TOP = 10
        q.Where(h.Name, "Ann")
        q.Wherein(h.PrimaryKey, 1, 2)
        ' InnerJoin returns the joined query, so this Where targets Epr1, yet its parameter
        ' carries on the root query's count as @RName3.
        q.InnerJoin(h.Region).Where(rh.RName, "North")
        q.OrderAscending(h.Name)
        Dim cmd = q.GetComand
        Assert.Equal("Select TOP 10 Epr0.*,Epr1.* From Cust as Epr0 INNER JOIN Regions as Epr1 on Epr1.RegionID = Epr0.RegionID Where Epr0.Name = @Name1 and Epr0.CustID in (@CustID2_0,@CustID2_1) and Epr1.RName = @RName3 Order by Epr0.Name", Text(cmd))
        Assert.Equal("@Name1=Ann;@CustID2_0=1;@CustID2_1=2;@RName3=North", Params(cmd))
    End Sub

    <Fact>
    Public Sub DataTableHolder_InitialiseSkipsAbstractTypesAndKeepsTheOthers()
        ' This assembly holds the abstract BPRecord beside Region and Cust.
        DataTableHolder.Inst.Initialise(GetType(Cust).Assembly.FullName)
        ' A kept type's row needs no holder.
        Assert.True(DataTableHolder.Inst.GetnewRow(GetType(Cust), Nothing).Table.Columns.Contains("Name"))
    End Sub

    <Fact>
    Public Sub UpdateAndDelete_SetAndWhereOnOnePropertyGetTheirOwnParameters()
        ' The Set value is numbered after the filters: Update is called first yet gets @Name2
        ' while Where gets @Name1, and in the parameter collection the Set parameter still comes
        ' first. Because Set and Where name the same column, each needs a parameter of its own.
        Dim u = Bpobject.BPQuery.GetNewUpdatequery(Of Cust)()
        u.Update(h.Name, "Bob")
        u.Where(h.Name, "Ann")
        Dim cmd = u.GetComand
        Assert.Equal("Update Epr0 Set Name = @Name2 From Cust as Epr0 Where Epr0.Name = @Name1", Text(cmd))
        Assert.Equal("@Name2=Bob;@Name1=Ann", Params(cmd))
        ' Building again numbers the same way.
        Assert.Equal("@Name2=Bob;@Name1=Ann", Params(u.GetComand))

        ' Delete uses the same alias form as Update; h.PrimaryKey again becomes CustID, numbered
        ' @CustID1.
        Dim d = Bpobject.BPQuery.GetNewdeletequery(Of Cust)()
        d.Where(h.PrimaryKey, 5)
        cmd = d.GetComand
        Assert.Equal("Delete from Epr0 From Cust as Epr0 Where Epr0.CustID = @CustID1", Text(cmd))
        Assert.Equal("@CustID1=5", Params(cmd))
    End Sub

    ''' <summary>
    ''' Records the commands DBFGen sends; ExecuteScalar answers as SCOPE_IDENTITY would.
    ''' </summary>
    Private Class RecordingService
        Implements IBPSQLService
        ''' <summary>
        ''' Every command passed to ExecuteScalar or ExecuteCommand is appended here in call order,
        ''' so Sent(0) is the insert and Sent(1) the update.
        ''' </summary>
        Public Sent As New List(Of SqlCommand)
        ''' <summary>
        ''' The other members throw NotSupportedException, so a save that reached them would fail
        ''' the test.
        ''' </summary>
        Public Function Openexisting(sqlCon As SqlConnection) As IConOpen Implements IBPSQLService.Openexisting
            Throw New NotSupportedException
        End Function
        Public Function OpenConnection() As IConOpen Implements IBPSQLService.OpenConnection
            Throw New NotSupportedException
        End Function
        Public Function GetDataTable(cmd As SqlCommand, Optional con As SqlConnection = Nothing) As DataTable Implements IBPSQLService.GetDataTable
            Throw New NotSupportedException
        End Function
        Public Function ExecuteScalar(cmd As SqlCommand) As Object Implements IBPSQLService.ExecuteScalar
            Sent.Add(cmd)
            ' SCOPE_IDENTITY comes back from SQL Server as a decimal; the test then expects the
            ' inserted object's PrimaryKey to equal 42D.
            Return 42D
        End Function
        Public Sub ExecuteCommand(cmd As SqlCommand) Implements IBPSQLService.ExecuteCommand
            Sent.Add(cmd)
        End Sub
    End Class

    <Fact>
    Public Sub DBFGenSave_InsertsNewThenUpdatesChosenProps()
        Dim srv As New RecordingService
        Dim gen As New DBFGen(Of Cust)(srv)
        ' The parent Region needs only its PrimaryKey: the insert writes it, 4, as @Region into
        ' the RegionID column.
        Dim cu As New Cust With {.Name = "Ann", .Region = New Region With {.PrimaryKey = 4}}

        Assert.True(gen.SaveObject(cu))
        ' The insert is sent through ExecuteScalar with SELECT SCOPE_IDENTITY() appended, and the
        ' returned value becomes the key.
        Assert.Equal("Insert Into Cust(Name,RegionID ) Values(@Name,@Region) ; SELECT SCOPE_IDENTITY();", Text(srv.Sent(0)))
        Assert.Equal("@Name=Ann;@Region=4", Params(srv.Sent(0)))
        Assert.Equal(42D, cu.PrimaryKey)

        cu.Name = "Bob"
        ' With a key set and h.Name listed, SaveObjectwithProps updates only Name, filtering on
        ' CustID with the key 42 taken from the insert.
        Assert.True(gen.SaveObjectwithProps(cu, h.Name))
        Assert.Equal("Update Cust Set Name = @Name Where CustID = @CustID", Text(srv.Sent(1)))
        Assert.Equal("@Name=Bob;@CustID=42", Params(srv.Sent(1)))
    End Sub

    <Fact>
    Public Sub GetObjectList_LoadsFieldsKeysAndJoinedParent()
        Dim q = Bpobject.BPQuery.GetNewSelectquery(Of Cust)()
        q.InnerJoin(h.Region)
        q.GetComand()
        ' The shape SqlClient returns for "Select Epr0.*,Epr1.*": the repeated RegionID becomes RegionID1.
        Dim dt As New DataTable
        dt.Columns.Add("CustID", GetType(Integer))
        dt.Columns.Add("Name", GetType(String))
        dt.Columns.Add("RegionID", GetType(Integer))
        dt.Columns.Add("RegionID1", GetType(Integer))
        dt.Columns.Add("RName", GetType(String))
        dt.Rows.Add(1, "Ann", 4, 4, "North")
        ' A DBNull in a string column is loaded as an empty string, as the later check on
        ' lst(1).Name shows.
        dt.Rows.Add(2, DBNull.Value, 4, 4, "North")

        Dim lst = q.GetObjectList(Of Cust)(dt)

        Assert.Equal({1, 2}, lst.Select(Function(c) CInt(c.PrimaryKey)))
        Assert.Equal("Ann", lst(0).Name)
        Assert.Equal("", lst(1).Name)
        Assert.Equal(4, lst(0).Region.PrimaryKey)
        Assert.Equal("North", lst(0).Region.RName)
        ' Both rows carry RegionID 4, and the loader gives them one shared Region instance, not
        ' one copy per row.
        Assert.Same(lst(0).Region, lst(1).Region)

        ' One region over two rows: both customers land in the one listed region.
        Dim rq = Bpobject.BPQuery.GetNewSelectquery(Of Region)()
        rq.InnerJoin(rh.Custs)
        ' Joining the child list puts Cust under Epr1 and matches its RegionID to the region's
        ' key.
        Assert.Equal("Select Epr0.*,Epr1.* From Regions as Epr0 INNER JOIN Cust as Epr1 on Epr1.RegionID = Epr0.RegionID", Text(rq.GetComand))
        dt = New DataTable
        dt.Columns.Add("RegionID", GetType(Integer))
        dt.Columns.Add("RName", GetType(String))
        dt.Columns.Add("CustID", GetType(Integer))
        dt.Columns.Add("Name", GetType(String))
        dt.Columns.Add("RegionID1", GetType(Integer))
        dt.Rows.Add(4, "North", 1, "Ann", 4)
        dt.Rows.Add(4, "North", 2, "Bob", 4)
        Dim regions = rq.GetObjectList(Of Region)(dt)
        ' Single checks that the two rows with RegionID 4 became one Region, whose Custs holds
        ' both customers in row order.
        Assert.Equal({"Ann", "Bob"}, regions.Single.Custs.Select(Function(c) c.Name))
    End Sub
End Class
