' Keeps records of type c in dated archive tables in a separate archive database, and keeps an
' index table that describes those tables, so that data can be split by start date and later
' queried across tables. Init must run first. It reads the settings and the archive connection,
' and only when both are present and the connection test passes does it build the archive data
' service, the OLE DB helper, the index table and the holder, in that order, because each step
' uses the ones before it. The holder loads index rows newest first, links each row to the next
' older one, then reconciles the index with the tables that really exist. ArchServiceTableData
' presents one index row as an ITableDataService that redirects queries to its table, and
' ArchTable holds the date and id bounds used to pick tables and to decide when a new table is
' due.
Imports CodeEx.Archiving
Imports CR
Imports CR.Connections
Imports SQLLib.Serv
Imports SQLLib.Tables
Imports System.Globalization

Namespace Archiving
Public MustInherit Class ArchiverBase(Of t As {SqlObject, New}, c As {SqlObject, IArchiveObject, New})
    Inherits CR.Logging.LoggingClass


    ''' <summary>
    ''' Main-data service from getMainService; when archiving is enabled its Logger is replaced by
    ''' this class's logger.
    ''' </summary>
    Friend _MainDataBaseService As SQLLib.Serv.SQLService(Of t)
    ''' <summary>
    ''' Assigned only when the archive connection test passes, so it stays Nothing otherwise, as do
    ''' the OLE DB helper and the holder.
    ''' </summary>
    Protected _ArchiveDataBaseService As ArchDataServ(Of t, c)
    ''' <summary>
    ''' Service over the index table named StartLetters &amp; "_ArchTables". It is created before
    ''' the connection test because TestConnection runs on it.
    ''' </summary>
    Protected _archTableServ As ArchTableSv
    ''' <summary>
    ''' Archive connection from GetArchCD; when it is Nothing, Init leaves archiving off.
    ''' </summary>
    Protected _archcd As CR.Connections.IConnectionData
    ''' <summary>
    ''' Date part of every archive table name. IsValidTableName and ArchTable.StartDate parse it
    ''' back with the invariant culture, so changing it leaves existing tables unrecognised.
    ''' </summary>
    Protected Const DateFMT As String = "yyyy_MM_dd"
    Protected _ArchHolder As ArchHolderBase
    ''' <summary>
    ''' Checks, lists and drops tables in the archive database; it is built only after the
    ''' connection test passes.
    ''' </summary>
    Friend _ArchOledbHelper As ArchOledbHelper
    ''' <summary>
    ''' False when the settings forbid archiving, when GetArchCD returns Nothing, or when the
    ''' connection test fails; ArchivingEnabled reports it as text.
    ''' </summary>
    Protected _allowArchiving As Boolean
    Protected _IArchSettings As IArchiveSettingsHolder

    Protected MustOverride Function GetArchCD() As CR.Connections.IConnectionData
    Protected MustOverride Function getMainService() As SQLLib.Serv.SQLService(Of t)
    ''' <summary>
    ''' Prefix shared by the index table and every archive table name; an archive table is named
    ''' prefix, underscore, then yyyy_MM_dd.
    ''' </summary>
    Protected MustOverride ReadOnly Property StartLetters As String
    Protected MustOverride ReadOnly Property Archivetype As ArchivTableType
    Protected MustOverride Function GetArchSettings() As IArchiveSettingsHolder
    ''' <summary>
    ''' Init calls Init on the returned holder right after creating it, so a subclass holder's Init
    ''' override runs at that point.
    ''' </summary>
    Protected MustOverride Function GetnewArchholder() As ArchHolderBase


    Protected Sub New()
    End Sub
    ''' <summary>
    ''' Creates the index table only when it is missing, so repeated calls keep existing rows. The
    ''' key column comes from ArchTable.PrimaryKeyName, e.g. prefix AB gives table AB_ArchTables
    ''' with key AB_ArchTable_ID. It needs _ArchOledbHelper and _archTableServ, so Init calls it
    ''' only after both exist.
    ''' </summary>
    Protected Overridable Sub InitArchDataTable()
        Dim at As ArchTable = GetnewArchTable()
        Dim tn = at.GetTableName
        If _ArchOledbHelper.TableExists(tn, ArchOledbHelper.Connections.ARCHCON) = False Then
            Dim tb As New TableBuilder(tn)
            tb.Addcolumn(at.PrimaryKeyName, SqlDbType.Int, False, 4, True, True)
            ' Prop's strings equal the ArchTable property names, so renaming a property without
            ' its Prop entry puts the two out of step.
            tb.Addcolumn(ArchTable.Prop.ArchTableName, SqlDbType.VarChar, False, 100)
            tb.Addcolumn(ArchTable.Prop.EndDate, SqlDbType.DateTime, False, 50)
            tb.Addcolumn(ArchTable.Prop.LastId, SqlDbType.BigInt, False, 50)
            tb.Addcolumn(ArchTable.Prop.RecordCount, SqlDbType.BigInt, True, 8)
            Dim sql = tb.GetCreatetablesql(False)
            _archTableServ.PerformsqlNonquery(sql)
        End If
    End Sub
    ''' <summary>
    ''' With archiving disabled, the early returns leave _allowArchiving False and every archive
    ''' member Nothing, so callers must check before using those members.
    ''' </summary>
    Public Overridable Sub Init()
        _MainDataBaseService = getMainService()
        _IArchSettings = GetArchSettings()
        If _IArchSettings.AllowArchiving = False Then
            _allowArchiving = False
            Return
        End If
        _archcd = GetArchCD()
        If _archcd Is Nothing Then
            _allowArchiving = False
            Return
        End If

        _archTableServ = New ArchTableSv(Me)
        Dim err As String = ""
        ' The Boolean result alone decides whether the archive services below are built.
        _allowArchiving = _archTableServ.TestConnection(err)
        If _allowArchiving Then


            _ArchiveDataBaseService = New ArchiveDataBaseService(Of t, c)(_archcd)
            TWMHolder.Inst.GetTypeWrapper(GetType(ArchTable), GetType(ArchTable.lProp), True)
            _archTableServ.Logger = _logger
            _MainDataBaseService.Logger = _logger

            ' The helper must exist before InitArchDataTable, which checks table existence through
            ' it, and InitArchDataTable must run before the holder, whose Init reads the index
            ' table.
            _ArchOledbHelper = New ArchOledbHelper(_MainDataBaseService, _archcd)
            InitArchDataTable()
            _ArchHolder = GetnewArchholder()
            _ArchHolder.Init()
        End If

    End Sub

    ''' <summary>
    ''' Each call returns a new, unsaved row bound to this archiver's prefix, so its GetTableName
    ''' names this archiver's index table.
    ''' </summary>
    Public Function GetnewArchTable() As ArchTable
        Return New ArchTable(StartLetters)
    End Function
    Public ReadOnly Property ArchivingEnabled As String
        Get
            If _allowArchiving Then
                Return "Archiving"
            Else
                Return "No Archiving"
            End If

        End Get
    End Property


    ''' <summary>
    ''' Holds one ITableDataService per archive table, keyed by archive table name. It is built from
    ''' the index table and then reconciled with the archive database.
    ''' </summary>
    Public Class ArchHolderBase

        Protected _dict As Dictionary(Of String, ITableDataService)
        Protected _parent As ArchiverBase(Of t, c)
        Public Sub New(parent As ArchiverBase(Of t, c))

            _dict = New Dictionary(Of String, ITableDataService)
            _parent = parent
        End Sub

        ''' <summary>
        ''' ToList copies the values, so callers can enumerate the result while the dictionary
        ''' changes.
        ''' </summary>
        Friend ReadOnly Property Values As List(Of ITableDataService)
            Get
                Return _dict.Values.ToList
            End Get
        End Property


        Public Overridable Sub Init()
            BuildandCheckAchiveTables()
        End Sub

        ''' <summary>
        ''' ZOrderbyNameDesc yields rows newest first, since names share the prefix and end in
        ''' yyyy_MM_dd, which sorts like the date. Each row becomes PreviousArchTB of the row read
        ''' just before it, so every table links to the next older one, and StartId becomes that
        ''' table's LastId + 1. The oldest row keeps Nothing and starts at 0. A duplicate name in
        ''' the index makes Dictionary.Add throw.
        ''' </summary>
        Protected Sub BuildandCheckAchiveTables()
            Dim previousatb As ArchTable = Nothing
            For Each atb In _parent._archTableServ.ZOrderbyNameDesc()

                If previousatb IsNot Nothing Then
                    previousatb.PreviousArchTB = atb
                End If
                atb.SetStartLetters(_parent.StartLetters)
                _dict.Add(atb.ArchTableName, New ArchServiceTableData(atb, _parent._ArchiveDataBaseService))
                previousatb = atb
            Next

            ' Runs after loading, so tables missing from the index get added and index rows
            ' without a table get dropped.
            CheckArchTables()

        End Sub

        ''' <summary>
        ''' Returns the archive entry with the latest Startdate, keeping the first one seen on ties,
        ''' or Nothing when no entry is an archive.
        ''' </summary>
        Public Function GetLatest() As ITableDataService
            Dim latest As ITableDataService = Nothing
            For Each tb In _dict.Values
                If tb.ISArchive Then
                    If latest IsNot Nothing Then
                        If tb.Startdate > latest.Startdate Then
                            latest = tb
                        End If
                    Else
                        latest = tb
                    End If

                End If
            Next
            Return latest
        End Function
        ''' <summary>
        ''' Makes the same choice as GetLatest but returns the underlying ArchTable. When there is
        ''' none, it returns a dummy whose SouldCreateNew always answers True, so the caller starts
        ''' a first table.
        ''' </summary>
        Public Function GetLatestAtb() As ArchTable
            Dim latest As ITableDataService = Nothing
            For Each tb In _dict.Values
                If tb.ISArchive Then
                    If latest IsNot Nothing Then
                        If tb.Startdate > latest.Startdate Then
                            latest = tb
                        End If
                    Else
                        latest = tb
                    End If

                End If
            Next
            If latest IsNot Nothing Then

                Dim casted = TryCast(latest, ArchServiceTableData)
                If casted IsNot Nothing Then
                    Return casted.Atb
                End If
            End If
            Return ArchTable.CreateDummy
        End Function
        ''' <summary>
        ''' Reconciles the holder with the real tables in the archive database in two passes; it
        ''' does nothing when GetTables returns Nothing.
        ''' </summary>
        Public Sub CheckArchTables()

            ' Throwaway instance, used only to read the ArchDataTimeProperty name that GetLast
            ' goes by.
            Dim dummyc As c = Activator.CreateInstance(Of c)
            With _parent
                Dim l = ._ArchOledbHelper.GetTables(.StartLetters, ArchOledbHelper.Connections.ARCHCON)

                If l IsNot Nothing Then

                    Dim lDB As New List(Of ITableDataService)
                    For Each tb In l


                        ' Skips names whose part after the prefix and underscore is not a
                        ' yyyy_MM_dd date. The index table itself, e.g. AB_ArchTables, leaves
                        ' "ArchTables" and is skipped.
                        If ArchTable.IsValidTableName(tb, .StartLetters) Then
                            If _dict.ContainsKey(tb) = False Then
                                ' A table that has rows but no index entry gets one, with EndDate
                                ' set to the archive time of the row GetLast returns; LastId keeps
                                ' its default of 0.
                                Dim testco As c = ._ArchiveDataBaseService.GetLast(tb, dummyc.ArchDataTimeProperty)
                                If testco IsNot Nothing Then
                                    Dim aatb = _parent.GetnewArchTable()
                                    aatb.ArchTableName = tb

                                    aatb.EndDate = testco.ArchDateTime
                                    ._archTableServ.SaveObject(aatb)

                                    _dict.Add(aatb.ArchTableName, New ArchServiceTableData(aatb, _parent._ArchiveDataBaseService))
                                Else
                                    ' An unindexed table where GetLast found nothing is dropped
                                    ' only when its row count is 0.
                                    If ._ArchiveDataBaseService.GetTableRowcount(tb) = 0 Then
                                        ._ArchOledbHelper.DropTable(tb, ArchOledbHelper.Connections.ARCHCON)
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' Second pass: index entries whose table no longer appears in l are collected
                    ' first and removed afterwards, since a Dictionary cannot be changed while it
                    ' is being enumerated.
                    For Each tb In _dict.Values


                        If tb.ISArchive Then
                            If l.Contains(tb.DictionaryTableName) = False Then
                                lDB.Add(tb)

                            End If
                        End If
                    Next
                    For Each tbd In lDB
                        Dim std = TryCast(tbd, ArchServiceTableData)
                        If std IsNot Nothing Then
                            ' Deletes the row from the index table as well as removing it from the
                            ' holder.
                            ._archTableServ.Delete(std.Atb)
                            _dict.Remove(std.Atb.ArchTableName)
                        End If
                    Next
                End If
            End With
        End Sub
    End Class

    ''' <summary>
    ''' Presents one archive table, described by its index row, as an ITableDataService. Queries
    ''' through it run on the service passed in, with the table name switched to this archive table.
    ''' </summary>
    Public Class ArchServiceTableData
        Implements ITableDataService
        Private _atb As ArchTable
        Private _svc As SQLService(Of t)
        Public Sub New(atb As ArchTable, svc As SQLService(Of t))
            _atb = atb
            _svc = svc
        End Sub

        Public ReadOnly Property Atb As ArchTable
            Get
                Return _atb
            End Get
        End Property

        Public ReadOnly Property TableName As String Implements ITableDataService.TableName
            Get
                Return _atb.ArchTableName
            End Get
        End Property

        Public ReadOnly Property DictionaryTableName As String Implements ITableDataService.DictionaryTableName
            Get
                Return _atb.ArchTableName
            End Get
        End Property

        Public ReadOnly Property LastDate As Date Implements ITableDataService.LastDate
            Get
                Return _atb.EndDate
            End Get
        End Property
        Public ReadOnly Property Startdate As Date Implements ITableDataService.Startdate
            Get
                Return _atb.StartDate
            End Get
        End Property

        ''' <summary>
        ''' Empty key name, which GetListFromQuery passes on to query objects of type c.
        ''' </summary>
        Public ReadOnly Property PrimaryKeName As String Implements ITableDataService.PrimaryKeName
            Get
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' Every instance reports True, which is what GetLatest, GetLatestAtb and CheckArchTables
        ''' filter on.
        ''' </summary>
        Public ReadOnly Property ISArchive As Boolean Implements ITableDataService.ISArchive
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property StartId As Long Implements ITableDataService.StartId
            Get
                Return _atb.StartId
            End Get
        End Property

        Public ReadOnly Property LastId As Long Implements ITableDataService.LastId
            Get
                Return _atb.LastId
            End Get
        End Property

        ''' <summary>
        ''' Appends to lst, so one list can be passed through several tables to gather a range
        ''' spread over them. A table whose span misses the range adds nothing and returns lst
        ''' unchanged. The query's SQLObject keeps this table name after the call.
        ''' </summary>
        Public Overridable Function Runquery(Of g As {New, SqlObject})(sqldata As SqlObject.JoinInfo, startDate As Date, enddate As Date, Optional lst As List(Of g) = Nothing) As List(Of g)

            If lst Is Nothing Then
                lst = New List(Of g)
            End If
            If _atb.Contains(startDate, enddate) Then

                sqldata.SQLObject.SetTableName(Me.Atb.ArchTableName)

                For Each itm In _svc.GetListFromQuery(sqldata)
                    ' CType throws if an item is not a g.
                    lst.Add(CType(itm, g))
                Next

            End If
            Return lst
        End Function
        Public Function Contains(startDate As Date, enddate As Date) As Boolean Implements ITableDataService.Contains
            Return _atb.Contains(startDate, enddate)
        End Function
        Public Function Contains(sDate As Date) As Boolean Implements ITableDataService.Contains
            Return _atb.Contains(sDate)
        End Function

        Public Function ContainsID(archid As Long) As Boolean Implements ITableDataService.ContainsID
            Return _atb.ContainsId(archid)
        End Function
        Public Property NextTableDataService As ITableDataService Implements ITableDataService.NextTableDataService
        Public Property PrevTableDataService As ITableDataService Implements ITableDataService.PrevTableDataService

        ''' <summary>
        ''' Retargets the caller's query object at this archive table before running it, so a
        ''' JoinInfo reused later still names this table.
        ''' </summary>
        Public Overridable Function GetListFromQuery(Of g As {New, SqlObject})(sqldata As SqlObject.JoinInfo) As List(Of g) Implements ITableDataService.GetListFromQuery
            sqldata.SQLObject.SetTableName(TableName)
            Dim casted As c = TryCast(sqldata.SQLObject, c)
            If casted IsNot Nothing Then
                casted.SetPrimaryKeyName(PrimaryKeName)

            End If

            Return _svc.GetListFromQuery(Of g)(sqldata)
        End Function
    End Class
    ''' <summary>
    ''' One row of the index table: the name of an archive table plus its end date, last archive id
    ''' and record count. The start date is read back from the name.
    ''' </summary>
    Public Class ArchTable
        Inherits SqlObject
        ''' <summary>
        ''' Shared by all ArchTable instances of the same closed generic type, and created on first
        ''' read.
        ''' </summary>
        Private Shared _Prop As lProp
        Public Shared ReadOnly Property Prop As lProp
            Get
                If _Prop Is Nothing Then
                    _Prop = New lProp
                End If
                Return _Prop
            End Get
        End Property
        ''' <summary>
        ''' Column names of the index table; each string equals the name of the matching ArchTable
        ''' property.
        ''' </summary>
        Public Class lProp
            Inherits PropListBase
            Public EndDate As String = "EndDate"
            Public ArchTableName As String = "ArchTableName"
            Public RecordCount As String = "RecordCount"
            Public LastId As String = "LastId"

        End Class
        Public Sub New(startletters As String)
            _StartLetters = startletters
        End Sub

        Public Sub New()

        End Sub

        Property LastId As Long = 0
        Property RecordCount As Long
        Property ArchTableName As String = ""
        Property EndDate As Date = CR.DateFMT.DATENOTSET


        Private _StartLetters As String = ""
        ''' <summary>
        ''' Falls back to the prefix from a new c when none was set, as with rows built by the
        ''' parameterless constructor; the fallback is then cached.
        ''' </summary>
        Protected ReadOnly Property StartLetters As String
            Get
                If _StartLetters = "" Then
                    Dim co As c = Activator.CreateInstance(Of c)
                    _StartLetters = co.GetStartLetters
                End If
                Return _StartLetters
            End Get
        End Property

        Public Overrides ReadOnly Property GetTableName As String
            Get
                Return GetTableNameFromStart(StartLetters)
            End Get
        End Property
        ''' <summary>
        ''' Drops the last character of the table name and appends _ID, e.g. AB_ArchTables gives
        ''' AB_ArchTable_ID.
        ''' </summary>
        Public Overrides ReadOnly Property PrimaryKeyName As String
            Get
                Dim n = GetTableName
                Return n.Remove(n.Length - 1, 1) & "_ID"
            End Get
        End Property
        ''' <summary>
        ''' Only the date part of ArchDateTime is used, so objects from the same day give the same
        ''' name: prefix AB gives AB_ followed by the yyyy_MM_dd date.
        ''' </summary>
        Public Sub SetArchTableName(cvalstart As c, startletters As String)
            Me.ArchTableName = startletters & "_" & Format(cvalstart.ArchDateTime.Date, ArchiverBase(Of t, c).DateFMT)
        End Sub
        Public Sub setEnddate(cvalend As c)
            Me.EndDate = cvalend.ArchDateTime
        End Sub
        Public IsDummy As Boolean = False



        ''' <summary>
        ''' Strips the prefix plus one character for the underscore, then requires the rest to parse
        ''' exactly as yyyy_MM_dd in the invariant culture.
        ''' </summary>
        Public Shared Function IsValidTableName(tableName As String, startletters As String)

            Dim co As c = Activator.CreateInstance(Of c)

            tableName = tableName.Remove(0, startletters.Length + 1)
            Dim sdDate As Date = CR.DateFMT.DATENOTSET
            Return Date.TryParseExact(tableName, ArchiverBase(Of t, c).DateFMT, System.Globalization.CultureInfo.InvariantCulture, DateTimeStyles.None, sdDate)

        End Function
        Public Sub SetStartLetters(startletters As String)
            _StartLetters = startletters
        End Sub
        Public Shared Function GetTableNameFromStart(startletters As String) As String
            Return startletters & "_ArchTables"
        End Function
        Public Overrides Function ToString() As String
            Return """" & ArchTableName & """" & " " & RecordCount & " records" & " last date " & Format(EndDate, CR.DateFMT.ShortDate) & " lastid " & LastId
        End Function
        ''' <summary>
        ''' GetLatestAtb returns this dummy when no archive table exists; IsDummy makes
        ''' SouldCreateNew answer True at once.
        ''' </summary>
        Public Shared Function CreateDummy() As ArchTable
            Return New ArchTable With {.RecordCount = 9999999, .EndDate = CR.DateFMT.DATENOTSET, .IsDummy = True}
        End Function
        Public PreviousArchTB As ArchTable

        ''' <summary>
        ''' Decides whether a new archive table is due for cobject, and along the way moves EndDate
        ''' and LastId forward to cover it. For date types, an object on or before the table's start
        ''' day answers False; for id types, an id not above LastId answers False. Otherwise the
        ''' answer is RecordCount &gt; maxrecordcount, e.g. 600 rows with a maximum of 500 gives
        ''' True, and 500 rows gives False.
        ''' </summary>
        Public Function SouldCreateNew(cobject As c, maxrecordcount As Long, atype As ArchivTableType) As Boolean
            If IsDummy Then
                Return True
            End If
            Dim out As Boolean = True
            ' Date_and_Id runs both checks below, so either one can turn the answer False.
            If atype = ArchivTableType.DateTime Or atype = ArchivTableType.Date_and_Id Then
                If cobject.ArchDateTime > Me.EndDate Then
                    Me.EndDate = cobject.ArchDateTime
                End If
                If cobject.ArchDateTime.Date <= Me.StartDate.Date Then
                    out = False
                End If
            End If
            If atype = ArchivTableType.LongId Or atype = ArchivTableType.Date_and_Id Then
                If cobject.ArchiveID > Me.LastId Then
                    Me.LastId = cobject.ArchiveID
                Else
                    out = False
                End If
            End If


            If out Then
                If RecordCount > maxrecordcount Then
                    out = True
                Else
                    out = False
                End If
            End If
            Return out
        End Function
        ''' <summary>
        ''' Parses the date after the prefix and underscore, so the start is midnight of that day;
        ''' when the name does not parse, Date.TryParseExact leaves Date.MinValue.
        ''' </summary>
        Public Overridable ReadOnly Property StartDate As Date
            Get
                Dim datestr = Me.ArchTableName.Remove(0, StartLetters.Length + 1)
                Dim sdDate As Date = CR.DateFMT.DATENOTSET
                Date.TryParseExact(datestr, ArchiverBase(Of t, c).DateFMT, System.Globalization.CultureInfo.InvariantCulture, DateTimeStyles.None, sdDate)
                Return sdDate
            End Get
        End Property

        ''' <summary>
        ''' Returns True when the span overlaps StartDate..EndDate. StartDate is
        ''' midnight of the name's date, and EndDate keeps its time.
        ''' </summary>
        Public Overridable Function Contains(startdate As Date, enddate As Date) As Boolean
            ' Example: a table starting at midnight of day 10 with EndDate on day 12 at 15:00,
            ' queried from day 12 at 09:00 to day 20, passes this first test because EndDate >=
            ' startdate and StartDate <= enddate.
            If Me.EndDate >= startdate AndAlso Me.StartDate <= enddate Then
                Return True
            End If
            If Me.EndDate >= startdate AndAlso Me.StartDate <= startdate Then
                Return True
            End If
            Return False
        End Function
        Public Overridable Function Contains(sdate As Date) As Boolean

            ' Both ends are inclusive, so a time equal to EndDate, or midnight of the start day,
            ' counts.
            If sdate <= Me.EndDate AndAlso sdate >= Me.StartDate Then
                Return True
            End If

            Return False
        End Function
        ''' <summary>
        ''' Inclusive id range from the next older table's LastId + 1 up to this LastId, e.g. an
        ''' older LastId of 100 and an own LastId of 250 cover 101 to 250; with no older table the
        ''' range starts at 0.
        ''' </summary>
        Public Overridable Function ContainsId(ArchiveId As Long) As Boolean

            Dim startid As Long
            If PreviousArchTB IsNot Nothing Then
                startid = PreviousArchTB.LastId + 1
            End If


            If ArchiveId >= startid AndAlso ArchiveId <= Me.LastId Then
                Return True
            End If

            Return False
        End Function
        ''' <summary>
        ''' Same lower bound that ContainsId uses.
        ''' </summary>
        ReadOnly Property StartId As Long
            Get
                If PreviousArchTB IsNot Nothing Then
                    Return PreviousArchTB.LastId + 1
                End If
                Return 0
            End Get
        End Property
    End Class
    ''' <summary>
    ''' SQL service for the index table over the parent's archive connection.
    ''' </summary>
    Protected Class ArchTableSv
        Inherits SQLService(Of ArchTable)
        Private _parent As ArchiverBase(Of t, c)
        Private prop As ArchTable.lProp

        Public Sub New(parent As ArchiverBase(Of t, c))

            prop = ArchTable.Prop
            _parent = parent
            ' Calls GetArchCD a second time for InitCondata, while GetCondata returns the parent's
            ' stored _archcd.
            Me.InitCondata(parent.GetArchCD)
        End Sub
        Public Overrides Function GetCondata() As IConnectionData
            If _parent IsNot Nothing Then
                Return _parent._archcd
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Queries the index table through a new row, so the query names this archiver's index
        ''' table, sorted by ArchTableName descending; the holder relies on this newest-first order.
        ''' </summary>
        Public Function ZOrderbyNameDesc() As List(Of ArchTable)
            Dim sq = _parent.GetnewArchTable.SqlData
            sq.OrderDescending(prop.ArchTableName)
            Return MyBase.GetListFromQuery(sq.GetMe)
        End Function

        ''' <summary>
        ''' This and each write override below set the parent's prefix first, so loaded rows resolve
        ''' GetTableName to this archiver's index table rather than the fallback from c.
        ''' </summary>
        Public Overrides Function Delete(obj As ArchTable) As Boolean
            obj.SetStartLetters(_parent.StartLetters)
            Return MyBase.Delete(obj)
        End Function

        Public Overrides Function SaveObject(obj As ArchTable) As Boolean
            obj.SetStartLetters(_parent.StartLetters)
            Return MyBase.SaveObject(obj)
        End Function

        Public Overrides Function SaveObjectprops(obj As ArchTable, Optional lstprop As IEnumerable(Of String) = Nothing, Optional excludeprop As String = "") As Boolean
            obj.SetStartLetters(_parent.StartLetters)
            Return MyBase.SaveObjectprops(obj, lstprop, excludeprop)
        End Function

        Public Overrides Function SaveObjectwithProps(obj As ArchTable, ParamArray props() As String) As Boolean
            obj.SetStartLetters(_parent.StartLetters)
            Return MyBase.SaveObjectwithProps(obj, props)
        End Function
    End Class

    ''' <summary>
    ''' Common view of one table's date and id bounds plus its query entry point;
    ''' ArchServiceTableData is the archive implementation.
    ''' </summary>
    Public Interface ITableDataService
        ReadOnly Property TableName As String

        ReadOnly Property DictionaryTableName As String
        ReadOnly Property LastDate As Date
        ReadOnly Property Startdate As Date
        ReadOnly Property PrimaryKeName As String
        ReadOnly Property ISArchive As Boolean
        ReadOnly Property StartId As Long
        ReadOnly Property LastId As Long
        Overloads Function Contains(startDate As Date, enddate As Date) As Boolean
        Overloads Function Contains(sDate As Date) As Boolean
        Overloads Function GetListFromQuery(Of g As {New, SqlObject})(sqldata As SqlObject.JoinInfo) As List(Of g)
        Function ContainsID(archid As Long) As Boolean
        Property NextTableDataService As ITableDataService
        Property PrevTableDataService As ITableDataService

    End Interface


End Class
''' <summary>
''' Archive-side data service built from a connection data object. It passes that object to the
''' inherited _sh at construction and returns _sh.dbdetails as its connection data.
''' </summary>
Public Class ArchiveDataBaseService(Of t As {New, SqlObject}, c As {SqlObject, IArchiveObject, New})
    Inherits ArchDataServ(Of t, c)
    Public Sub New(condata As CR.Connections.IConnectionData)
        _sh.Init(condata)

    End Sub
    Public Overrides Function GetCondata() As IConnectionData
        Return _sh.dbdetails
    End Function
End Class
End Namespace
