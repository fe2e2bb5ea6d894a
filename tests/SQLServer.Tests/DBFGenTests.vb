Imports System.Data.SqlClient
Imports SQLLib.ObjectBased
Imports SQLLib.Tables

<Collection("StandIn")>
Public Class DBFGenTests
    Private ReadOnly _standIn As StandIn

    Public Sub New(standIn As StandIn)
        _standIn = standIn
    End Sub

    <Fact>
    Public Sub DBFGen_SaveLoadWithJoinUpdateDelete()
        ' ExService takes its connection from Db.Con, so it is set before the service runs any
        ' command.
        Db.Con = _standIn.Con("Regions")
        Dim srv As New ExService
        Dim tb As New TableBuilder("Regions")
        ' Both tables get identity keys, so north and south receive 1 and 2, and Ann, the first
        ' customer saved, gets 1.
        tb.Addcolumn("RegionID", SqlDbType.Int, False, 4, True, True)
        tb.Addcolumn("RName", SqlDbType.VarChar, True, 50)
        srv.ExecuteCommand(New SqlCommand(tb.GetCreatetablesql(False)))
        tb = New TableBuilder("Cust")
        tb.Addcolumn("CustID", SqlDbType.Int, False, 4, True, True)
        tb.Addcolumn("Name", SqlDbType.VarChar, True, 50)
        tb.Addcolumn("RegionID", SqlDbType.Int, True)
        srv.ExecuteCommand(New SqlCommand(tb.GetCreatetablesql(False)))

        Dim regions As New DBFGen(Of Region)(srv), custs As New DBFGen(Of Cust)(srv)
        Dim north As New Region With {.RName = "North"}, south As New Region With {.RName = "South"}
        ' Regions are saved before customers so that each Cust insert can write its region's new
        ' key.
        Assert.True(regions.SaveObject(north))
        Assert.True(regions.SaveObject(south))
        Dim ann As New Cust With {.Name = "Ann", .Region = north}
        Assert.True(custs.SaveObject(ann))
        Assert.True(custs.SaveObject(New Cust With {.Name = "Bob", .Region = south}))
        Assert.Equal(1, CInt(ann.PrimaryKey))

        Dim h As New Cust.Holder, rh As New Region.Holder
        Dim q = custs.GetNewSelectquery()
        ' The join filters on the region's name and fills bob.Region from the joined columns.
        q.InnerJoin(h.Region).Where(rh.RName, "South")
        Dim bob = custs.GetListFromQuery(q).Single()
        Assert.Equal("Bob", bob.Name)
        Assert.Equal("South", bob.Region.RName)

        ann.Name = "Anna"
        Assert.True(custs.SaveObjectwithProps(ann, h.Name))
        Assert.Equal("Anna", custs.GetOneByPk(Of Cust)(1).Name)
        Assert.True(custs.Delete(ann))
        Assert.Equal({"Bob"}, custs.Getall().Select(Function(c) c.Name))
        ' The regions were inserted with their Custs list, which has no column; the join reads it back.
        Dim rq = regions.GetNewSelectquery()
        rq.InnerJoin(rh.Custs)
        ' The inner join drops North, which has no customer left after the delete, so only South
        ' with Bob comes back.
        Assert.Equal({"South:Bob"}, regions.GetListFromQuery(rq).Select(Function(r) r.RName & ":" & String.Join(",", r.Custs.Select(Function(c) c.Name))))
    End Sub
End Class
