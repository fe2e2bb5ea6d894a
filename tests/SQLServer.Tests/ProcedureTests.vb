Imports SQLLib.Utilities

<Collection("StandIn")>
Public Class ProcedureTests
    Private ReadOnly _standIn As StandIn

    Public Sub New(standIn As StandIn)
        _standIn = standIn
    End Sub

    ''' <summary>
    ''' The strings given to BuildandExecute are these property names, matching the procedure's
    ''' parameters without the @. Day is an enum sent to a smallint parameter.
    ''' </summary>
    Public Class Tally
        Public Property TallyID As Integer
        Public Property Qty As Integer
        Public Property Price As Long
        Public Property Day As DayOfWeek
        Public Property Label As String
        Public Property Total As Long
    End Class

    <Fact>
    Public Sub SpCreatorAndSimpleSpCreator_RunProceduresWithInputAndOutputParameters()
        Db.Con = _standIn.Con("Procs")
        Dim svc As New CustService
        ' The table has no Price or Total columns; those exist only as procedure parameters.
        Ok(svc.PerformsqlNonquery("CREATE TABLE Tally (TallyID int IDENTITY(1,1) NOT NULL, Label varchar(50) NULL, Qty int NULL, Day smallint NULL)"))
        ' AddTally returns three outputs: the new identity, Qty × Price, and the upper-cased
        ' label. @Label is both an input and an output.
        Ok(svc.PerformsqlNonquery("CREATE PROCEDURE AddTally @Qty int, @Price bigint, @Day smallint, @Label varchar(50) OUTPUT, @Total bigint OUTPUT, @TallyID int OUTPUT AS " &
            "BEGIN SET NOCOUNT ON; INSERT INTO Tally (Label, Qty, Day) VALUES (@Label, @Qty, @Day); SET @TallyID = SCOPE_IDENTITY(); " &
            "SET @Total = @Qty * @Price; SELECT @Label = UPPER(@Label); END"))
        Ok(svc.PerformsqlNonquery("CREATE PROCEDURE ClearDay @Day smallint AS DELETE FROM Tally WHERE Day = @Day"))
        Ok(svc.PerformsqlNonquery("CREATE PROCEDURE ClearAll AS DELETE FROM Tally"))
        Ok(svc.PerformsqlNonquery("CREATE PROCEDURE TallyLabel @TallyID int, @Label varchar(50) OUTPUT AS SELECT @Label = Label FROM Tally WHERE TallyID = @TallyID"))

        Dim t As New Tally With {.Qty = 6, .Price = 7, .Day = DayOfWeek.Tuesday, .Label = "ann"}
        Dim sp As New SpCreator(t, "AddTally", svc)
        ' The first list is sent as inputs and the second is read back into the properties; Label
        ' appears in both. With Qty 6 and Price 7, Total comes back as 42, and TallyID is 1 from
        ' the first insert.
        sp.BuildandExecute({"Qty", "Price", "Day", "Label"}, {"Label", "Total", "TallyID"})
        Assert.Equal({1L, 42L}, {CLng(t.TallyID), t.Total})
        Assert.Equal("ANN", t.Label)
        t.Day = DayOfWeek.Friday
        ' Label is not read back this time, so it stays "ANN" and is stored that way. The second
        ' row gets TallyID 2.
        sp.BuildandExecute({"Qty", "Price", "Day", "Label"}, {"Total", "TallyID"})
        Assert.Equal(2, t.TallyID)
        ' An output-only string comes back into its property.
        Dim lt As New Tally With {.TallyID = 2}
        ' Reads back row 2's label, which the second call stored as "ANN".
        Call New SpCreator(lt, "TallyLabel", svc).BuildandExecute({"TallyID"}, {"Label"})
        Assert.Equal("ANN", lt.Label)

        ' Row 1 has Day Tuesday and row 2 has Friday, so only row 1 is removed and one row
        ' remains.
        Call New SimpleSpCreator("ClearDay", svc).ExecuteWithOneparam("@Day", CShort(DayOfWeek.Tuesday), 30)
        Assert.Equal(1, svc.GetTableRowcount("Tally"))
        Call New SimpleSpCreator("ClearAll", svc).Execute()
        Assert.Equal(0, svc.GetTableRowcount("Tally"))
    End Sub
End Class
