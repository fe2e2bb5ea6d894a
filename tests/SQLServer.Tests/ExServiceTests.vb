Imports System.Data.SqlClient

<Collection("StandIn")>
Public Class ExServiceTests
    Private ReadOnly _standIn As StandIn

    ''' <summary>
    ''' xUnit passes the one StandIn shared by the collection. Each test therefore uses its own
    ''' database name to keep its tables apart.
    ''' </summary>
    Public Sub New(standIn As StandIn)
        _standIn = standIn
    End Sub

    <Fact>
    Public Sub SimpleExService_RunQueryCommandReturnsATypedDataTable()
        Db.Con = _standIn.Con("Readings")
        Dim srv As New ExService
        srv.ExecuteCommand(New SqlCommand("CREATE TABLE Readings (ReadingID int IDENTITY(1,1) NOT NULL, Taken datetime NOT NULL, " &
            "Ok bit NULL, Value float NULL, Amount decimal(10, 2) NULL, Tag uniqueidentifier NULL, Raw varbinary(50) NULL)"))
        Dim tag = Guid.NewGuid()
        For i = 1 To 3
            Dim ins As New SqlCommand("INSERT INTO Readings (Taken, Ok, Value, Amount, Tag, Raw) VALUES (@t, @o, @v, @a, @g, @r)")
            ' The 500 ms part checks that milliseconds come back intact. Row 2's value is asserted
            ' below.
            ins.Parameters.AddWithValue("@t", New Date(2024, 1, i, 10, 0, 0, 500))
            ' Row 2 gets False; rows 1 and 3 get True.
            ins.Parameters.AddWithValue("@o", i <> 2)
            ' `/` is floating division here, giving 0.25, 0.5 and 0.75.
            ins.Parameters.AddWithValue("@v", i / 4)
            ins.Parameters.AddWithValue("@a", i * 1.25D)
            ins.Parameters.AddWithValue("@g", tag)
            ins.Parameters.AddWithValue("@r", New Byte() {CByte(i), 0, 255})
            srv.ExecuteCommand(ins)
        Next

        ' Rows 2 and 3 (2 and 3 January) are after the 1 January 11:00 bound, but row 1 (10:00) is
        ' not. DESC puts ReadingID 3 first, so Rows(1) is the second insert.
        Dim q As New SqlCommand("SELECT TOP 2 * FROM Readings WHERE Taken > @from ORDER BY Taken DESC")
        q.Parameters.AddWithValue("@from", #1/1/2024 11:00:00 AM#)
        Dim dt = srv.RunQueryCommand(q)
        ' Column order follows the table. Each SQL type maps to its CLR type: int to Integer,
        ' datetime to Date, bit to Boolean, float to Double, decimal to Decimal, uniqueidentifier
        ' to Guid, varbinary to Byte().
        Assert.Equal({GetType(Integer), GetType(Date), GetType(Boolean), GetType(Double), GetType(Decimal), GetType(Guid), GetType(Byte())},
                     dt.Columns.Cast(Of DataColumn).Select(Function(c) c.DataType))
        Assert.Equal({3, 2}, dt.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("ReadingID"))))
        ' Skip(1) drops ReadingID and Take(5) stops before Raw, which is compared on its own
        ' below. For i = 2 the expected values are False, 2 / 4 = 0.5 and 2 × 1.25 = 2.5.
        Assert.Equal({New Date(2024, 1, 2, 10, 0, 0, 500), False, 0.5, 2.5D, tag}, dt.Rows(1).ItemArray.Skip(1).Take(5))
        Assert.Equal(New Byte() {2, 0, 255}, dt.Rows(1)("Raw"))
    End Sub
End Class
