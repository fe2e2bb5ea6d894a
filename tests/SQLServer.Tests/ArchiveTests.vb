Imports CodeEx.Archiving
Imports CR.Connections
Imports SQLLib
Imports SQLLib.Archiving
Imports SQLLib.Tables

''' <summary>Archive copy of an order: stored in dated tables AO_yyyy_MM_dd of the archive database.</summary>
Public Class ArchOrder
    Inherits SqlObject
    Implements IArchiveObject
    Public Class lProp
        Inherits PropListBase
        Public OrderDate As String = "OrderDate"
        Public Status As String = "Status"
    End Class
    ''' <summary>
    ''' The key column name starts as OrderID and changes only through SetPrimaryKeyName with a
    ''' non-empty name.
    ''' </summary>
    Private _pkName As String = "OrderID"
    Public Property OrderDate As Date
    Public Property Status As Integer
    Public Overrides ReadOnly Property GetTableName As String
        Get
            ' An empty _TableName means the main Orders table; a set name replaces it.
            Return If(_TableName = "", "Orders", _TableName)
        End Get
    End Property
    Public Overrides ReadOnly Property PrimaryKeyName As String
        Get
            Return _pkName
        End Get
    End Property
    ''' <summary>The archiver hands in an empty name for its tables; the key column stays OrderID then.</summary>
    Public Sub SetPrimaryKeyName(fieldName As String) Implements ITableNameSetter.SetPrimaryKeyName
        If fieldName <> "" Then _pkName = fieldName
    End Sub
    ''' <summary>
    ''' ArchDateTime reads and writes OrderDate, the same property that ArchDataTimeProperty names.
    ''' </summary>
    Public Property ArchDateTime As Date Implements IArchiveObject.ArchDateTime
        Get
            Return OrderDate
        End Get
        Set(value As Date)
            OrderDate = value
        End Set
    End Property
    ''' <summary>
    ''' The prefix AO matches the reporter's StartLetters and the AO_ table names the test creates.
    ''' </summary>
    Public ReadOnly Property GetStartLetters As String = "AO" Implements IArchiveObject.GetStartLetters
    Public ReadOnly Property ArchDataTimeProperty As String = "OrderDate" Implements IArchiveObject.ArchDataTimeProperty
    ''' <summary>
    ''' ArchiveID is PrimaryKey converted with CLng, and ArchiveIDProperty names PrimaryKey to
    ''' match.
    ''' </summary>
    Public Property ArchiveID As Long Implements IArchiveObject.ArchiveID
        Get
            Return CLng(PrimaryKey)
        End Get
        Set(value As Long)
            PrimaryKey = value
        End Set
    End Property
    Public ReadOnly Property ArchiveIDProperty As String = "PrimaryKey" Implements IArchiveObject.ArchiveIDProperty
End Class

''' <summary>
''' Reporter over the Orders of the main database and their dated archive tables. ArchiverBase.Init and
''' ArchHolderBase.Init also check the archive database's catalogue through ArchOledbHelper (OleDb), which
''' Mono does not have; Init here takes the same steps without those two checks.
''' </summary>
Public Class OrderReporter
    Inherits ArchiveReporter(Of Order, ArchOrder)
    Implements IArchiveSettingsHolder
    ''' <summary>
    ''' _main serves the main database's Orders; _arch is the archive database's connection, which
    ''' Init hands to the archive data service.
    ''' </summary>
    Private ReadOnly _main As OrderService, _arch As IConnectionData

    Public Sub New(main As OrderService, arch As IConnectionData)
        _main = main
        _arch = arch
    End Sub
    ''' <summary>
    ''' Archiving is always reported as allowed.
    ''' </summary>
    Public ReadOnly Property ArchivingOn As Boolean = True Implements IArchiveSettingsHolder.AllowArchiving
    Protected Overrides Function GetArchCD() As IConnectionData
        Return _arch
    End Function
    Protected Overrides Function getMainService() As Serv.SQLService(Of Order)
        Return _main
    End Function
    Protected Overrides ReadOnly Property StartLetters As String = "AO"
    Protected Overrides ReadOnly Property Archivetype As ArchivTableType = ArchivTableType.Date_and_Id
    Protected Overrides Function GetArchSettings() As IArchiveSettingsHolder
        Return Me
    End Function
    Protected Overrides Function GetnewArchholder() As ArchHolderBase
        Return New Holder(Me)
    End Function

    ''' <summary>
    ''' Init sets up the services before anything reads them: DoesTableExist needs _archTableServ,
    ''' and the holder built last reads both _archTableServ and _ArchiveDataBaseService. When the
    ''' bookkeeping table is missing, it is created with an identity key plus name, end date, last
    ''' id and record count columns. Each call builds a fresh holder, so tables registered since the
    ''' last call are seen only after Init runs again.
    ''' </summary>
    Public Overrides Sub Init()
        _archTableServ = New ArchTableSv(Me)
        _ArchiveDataBaseService = New ArchiveDataBaseService(Of Order, ArchOrder)(_arch)
        ' Registers the type wrapper for ArchTable with its lProp before any ArchTable is read or
        ' saved.
        TWMHolder.Inst.GetTypeWrapper(GetType(ArchTable), GetType(ArchTable.lProp), True)
        If Not _archTableServ.DoesTableExist() Then
            Dim at = GetnewArchTable(), tb As New TableBuilder(at.GetTableName)
            tb.Addcolumn(at.PrimaryKeyName, SqlDbType.Int, False, 4, True, True)
            tb.Addcolumn(ArchTable.Prop.ArchTableName, SqlDbType.VarChar, False, 100)
            tb.Addcolumn(ArchTable.Prop.EndDate, SqlDbType.DateTime, False, 50)
            tb.Addcolumn(ArchTable.Prop.LastId, SqlDbType.BigInt, False, 50)
            tb.Addcolumn(ArchTable.Prop.RecordCount, SqlDbType.BigInt, True, 8)
            Ok(_archTableServ.PerformsqlNonquery(tb.GetCreatetablesql(False)))
        End If
        _allowArchiving = True
        _ArchHolder = GetnewArchholder()
        _ArchHolder.Init()
    End Sub

    ''' <summary>Registers an archive table in the bookkeeping table, named after its first record's date.</summary>
    Public Sub Register(first As ArchOrder, last As ArchOrder, recordCount As Long)
        ' The first record sets the name and the last sets the end date and LastId; the test names
        ' its tables from the same first record, for example AO_2024_01_05 for January.
        Dim atb = GetnewArchTable()
        atb.SetArchTableName(first, StartLetters)
        atb.setEnddate(last)
        atb.LastId = last.ArchiveID
        atb.RecordCount = recordCount
        Ok(_archTableServ.SaveObject(atb))
    End Sub

    ''' <summary>
    ''' Exposes the archive database service so the test can create, fill and inspect the dated
    ''' tables.
    ''' </summary>
    Public ReadOnly Property Archives As ArchDataServ(Of Order, ArchOrder)
        Get
            Return _ArchiveDataBaseService
        End Get
    End Property

    Private Class Holder
        Inherits ReportArchHolder
        Public Sub New(parent As OrderReporter)
            MyBase.New(parent)
        End Sub
        ''' <summary>ReportArchHolder.Init and BuildandCheckAchiveTables without CheckArchTables (OleDb).</summary>
        Public Overrides Sub Init()
            ' The dictionary is keyed by table name, with the main database entry added first.
            Dim p = DirectCast(_parent, OrderReporter)
            _MainDBServiceData = New MainDBServiceData(p._main)
            _dict.Add(_MainDBServiceData.DictionaryTableName, _MainDBServiceData)
            Dim previous As ArchTable = Nothing
            ' Tables come in descending name order, which with AO_yyyy_MM_dd names is newest
            ' first; each one is linked to the next older table through PreviousArchTB.
            For Each atb In p._archTableServ.ZOrderbyNameDesc()
                If previous IsNot Nothing Then previous.PreviousArchTB = atb
                atb.SetStartLetters(p.StartLetters)
                _dict.Add(atb.ArchTableName, New ArchServiceTableData(atb, p._ArchiveDataBaseService))
                previous = atb
            Next
            ' _dict also holds the main entry, so Count > 1 means at least one archive table
            ' exists; only then does the main table chain to the table GetLatest returns.
            If _dict.Count > 1 Then _MainDBServiceData.PrevTableDataService = GetLatest()
        End Sub
    End Class
End Class

<Collection("StandIn")>
Public Class ArchiveTests
    Private ReadOnly _standIn As StandIn

    Public Sub New(standIn As StandIn)
        _standIn = standIn
    End Sub

    <Fact>
    Public Sub ArchiveReporter_ReadsTheMainTableAndDatedArchiveTables()
        ' Db.Con is shared state, set here before the main service and tables are made; tests in
        ' the StandIn collection run one after another, so it does not change under them.
        Db.Con = _standIn.Con("ArchMain")
        Dim main As New OrderService
        CreateShopTables(main)
        Dim archCon = _standIn.Con("ArchStore")
        Dim rep As New OrderReporter(main, archCon)
        ' Archive tables hold ids 1-4 (January) and 5-8 (February); the main table goes on from id 9 (March).
        Dim months As New List(Of List(Of ArchOrder))
        ' Month m and day d give an OrderDate on day 5d, Status 10m + d and key 4(m - 1) + d; for
        ' example, m = 2 and d = 3 give 15 February, Status 23 and key 7.
        For m = 1 To 3
            Dim rows As New List(Of ArchOrder)
            For d = 1 To 4
                rows.Add(New ArchOrder With {.OrderDate = New Date(2024, m, d * 5), .Status = m * 10 + d, .PrimaryKey = (m - 1) * 4 + d})
            Next
            months.Add(rows)
        Next
        ' Only March's rows go to the main table, saved as new Orders without their keys.
        For Each o In months(2)
            Ok(main.SaveObject(New Order With {.OrderDate = o.OrderDate, .Status = o.Status}))
        Next
        ' This first Init makes sure the bookkeeping table exists before any table is registered;
        ' no archive table is known yet.
        rep.Init()
        For m = 0 To 1
            Dim name = "AO_" & months(m)(0).OrderDate.ToString("yyyy_MM_dd")
            ' OrderID is a plain bigint key without identity, so each archived row keeps the key
            ' set above.
            Ok(rep.Archives.PerformsqlNonquery("CREATE TABLE " & name & " (OrderID bigint NOT NULL PRIMARY KEY, OrderDate datetime NULL, CustomerID int NULL, Status int NULL)"))
            For Each o In months(m)
                Ok(rep.Archives.PerformsqlNonquery("INSERT INTO " & name & " VALUES (" & CLng(o.PrimaryKey) & ", '" & o.OrderDate.ToString("yyyy-MM-dd") & "', NULL, " & o.Status & ")"))
            Next
            ' For m = 0, the January table is registered with its first row on 5 January and its
            ' last on 20 January, with ArchiveID 4 and a count of 4.
            rep.Register(months(m)(0), months(m)(3), 4)
            Assert.Equal(4, rep.Archives.GetTableRowcount(name))
            Assert.Equal(months(m)(3).OrderDate, rep.Archives.GetLast(name, "OrderDate").OrderDate)
        Next
        ' Init runs again so the new holder loads both registered tables.
        rep.Init()

        ' The expected statuses hold every row of the February table and of the main table,
        ' including 21 and 22 from 5 and 10 February and 32 to 34 after 2 March, while January's
        ' 11 to 14 stay out.
        Dim span = rep.Runquery(Of ArchOrder)(New ArchOrder().SqlData, #2/12/2024#, #3/2/2024#)
        Assert.Equal({21, 22, 23, 24, 31, 32, 33, 34}, span.Select(Function(o) o.Status).OrderBy(Function(s) s))
        ' A span that holds the whole of February's table reads that table too.
        span = rep.Runquery(Of ArchOrder)(New ArchOrder().SqlData, #2/1/2024#, #2/28/2024#)
        Assert.Equal({21, 22, 23, 24, 31, 32, 33, 34}, span.Select(Function(o) o.Status).OrderBy(Function(s) s))
        Dim byId = New ArchOrder().SqlData
        byId.Where("PrimaryKey", 3)
        ' Key 3 lies in January's table, where its row has Status 13.
        Assert.Equal({13}, rep.RunqueryById(Of ArchOrder)(byId, 3).Select(Function(o) o.Status))
        ' With no span given, only the main table's March rows are returned.
        Assert.Equal({31, 32, 33, 34}, rep.RunqueryWithexit(Of ArchOrder)(New ArchOrder().SqlData).Select(Function(o) o.Status))
    End Sub
End Class
