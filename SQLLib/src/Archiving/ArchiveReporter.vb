' Routes report queries over a main table and its archive tables, each held as an
' ITableDataService in the archive holder's _dict. ArchiveReporter supplies ReportArchHolder as
' its holder. Its three query forms return the caller's list, or a new empty one, untouched when
' archiving is not allowed. MainDBServiceData presents the live table as one more
' ITableDataService whose date and id ranges start where PrevTableDataService ends and run
' open-ended. ReportArchHolder.Init registers that entry before the base Init and then links it to
' the latest archive.
Imports System.Collections.Generic
Imports SQLLib.Serv

Namespace Archiving

    Public MustInherit Class ArchiveReporter(Of t As {New, SqlObject}, c As {New, SqlObject, IArchiveObject})
        Inherits ArchiverBase(Of t, c)

        Protected Overrides Function GetnewArchholder() As ArchiverBase(Of t, c).ArchHolderBase
            Return New ReportArchHolder(Me)
        End Function
        Public Overrides Sub Init()
            MyBase.Init()
        End Sub

        ''' <summary>
        ''' Converts _ArchHolder to ReportArchHolder, which fails at run time if _ArchHolder holds
        ''' another ArchHolderBase type.
        ''' </summary>
        Private ReadOnly Property RPtArchHolder() As ReportArchHolder
            Get
                Return _ArchHolder
            End Get
        End Property
        Public Overridable Function RunqueryWithexit(Of g As {New, SqlObject})(ByVal sqldata As SqlObject.JoinInfo, Optional ByVal lst As List(Of g) = Nothing) As List(Of g)
            If lst Is Nothing Then lst = New List(Of g)
            If Not _allowArchiving Then Return lst
            Return RPtArchHolder.RunqueryWithexit(sqldata, lst)
        End Function

        Public Overridable Function Runquery(Of g As {New, SqlObject})(ByVal sqldata As SqlObject.JoinInfo, ByVal startDate As Date, ByVal enddate As Date, Optional ByVal lst As List(Of g) = Nothing) As List(Of g)
            If lst Is Nothing Then lst = New List(Of g)
            If Not _allowArchiving Then Return lst
            Return RPtArchHolder.Runquery(sqldata, startDate, enddate, lst)
        End Function

        Public Overridable Function RunqueryById(Of g As {New, SqlObject})(ByVal sqldata As SqlObject.JoinInfo, ByVal archid As Long, Optional ByVal lst As List(Of g) = Nothing) As List(Of g)
            If lst Is Nothing Then lst = New List(Of g)
            If Not _allowArchiving Then Return lst
            Return RPtArchHolder.RunqueryById(sqldata, archid, lst)
        End Function

        ''' <summary>
        ''' Wraps the main SQLService so queries treat the live table like an archive table. The
        ''' table name comes from a new t, and ISArchive is False.
        ''' </summary>
        Public Class MainDBServiceData
            Implements ITableDataService
            Private _serv As SQLService(Of t)

            Public Sub New(ByVal serv As SQLService(Of t))
                _serv = serv
            End Sub
            Public Property NextTableDataService As ITableDataService _
                                        Implements ITableDataService.NextTableDataService


            Public Property PrevTableDataService As ITableDataService _
                                        Implements ITableDataService.PrevTableDataService

            Public Overridable ReadOnly Property TableName As String Implements ITableDataService.TableName
                    Get
                        Return (New t).GetTableName
                    End Get

            End Property

            Public Overridable ReadOnly Property DictionaryTableName As String Implements ITableDataService.DictionaryTableName
                    Get
                        Return (New t).GetTableName
                    End Get
            End Property

            ''' <summary>
            ''' With no next service the range is open-ended (DateTime.MaxValue); otherwise it ends
            ''' where the next service starts.
            ''' </summary>
            Public Overridable ReadOnly Property LastDate As DateTime Implements ITableDataService.LastDate
                    Get
                        If NextTableDataService Is Nothing Then Return DateTime.MaxValue
                        Return NextTableDataService.Startdate
                    End Get

            End Property

            ''' <summary>
            ''' Starts where the previous service's data ends; with no previous service it reports
            ''' DATENOTSET.
            ''' </summary>
            Public Overridable ReadOnly Property Startdate As DateTime Implements ITableDataService.Startdate
                    Get
                        If Not PrevTableDataService Is Nothing Then Return PrevTableDataService.LastDate
                        Return CR.DateFMT.DATENOTSET
                    End Get

            End Property

            Public Overridable ReadOnly Property PrimaryKeName As String Implements ITableDataService.PrimaryKeName
                    Get
                        Return ""
                    End Get
            End Property

            Public ReadOnly Property ISArchive As Boolean Implements ITableDataService.ISArchive
                    Get
                        Return False
                    End Get

            End Property
            ''' <summary>
            ''' Both ends are inclusive. With Startdate at day 10 and no next service, days 1 to 10
            ''' match (day 10 &lt;= day 10 and MaxValue &gt;= day 1), while days 1 to 9 do not.
            ''' </summary>
            Public Overridable Function Contains(ByVal startDate As DateTime, ByVal enddate As DateTime) As Boolean Implements ITableDataService.Contains
                ' Matches when the span overlaps this table's range.
                Return Me.Startdate <= enddate AndAlso LastDate >= startDate
            End Function

            Public Overridable Function Contains(ByVal sDate As DateTime) As Boolean Implements ITableDataService.Contains
                If Startdate > sDate Then Return False
                If LastDate < sDate Then Return False
                Return True
            End Function

            Protected Overridable Function CreatenewSqldata() As SqlObject.JoinInfo
                Return Nothing
            End Function


            ''' <summary>
            ''' Re-targets the JoinInfo before querying: the table name becomes TableName and, if
            ''' the object is a c, the primary key name becomes PrimaryKeName (empty here). When
            ''' CreatenewSqldata returns Nothing, these changes stay on the caller's object.
            ''' </summary>
            Public Overridable Function GetListFromQuery(Of g As {New, SqlObject})(ByVal sqldata As SqlObject.JoinInfo) As List(Of g) Implements ITableDataService.GetListFromQuery
                Dim res As SqlObject.JoinInfo = CreatenewSqldata()
                If res Is Nothing Then
                    res = sqldata
                End If

                res.SQLObject.SetTableName(TableName)
                Dim r2 As c = TryCast(res.SQLObject, c)
                If r2 IsNot Nothing Then
                    r2.SetPrimaryKeyName(PrimaryKeName)
                End If

                Return _serv.GetListFromQuery(res)
            End Function
            ''' <summary>
            ''' Ids chain like dates: one past the previous service's LastId, or 0 when there is no
            ''' previous service.
            ''' </summary>
            Protected Overridable ReadOnly Property StartId As Long Implements ITableDataService.StartId

                Get
                    If Not PrevTableDataService Is Nothing Then Return PrevTableDataService.LastId + 1
                    Return 0
                End Get

            End Property

            ''' <summary>
            ''' Example: if the next service starts at id 500, this one ends at 499; with no next
            ''' service it is Long.MaxValue.
            ''' </summary>
            Public Overridable ReadOnly Property LastId As Long Implements ITableDataService.LastId
                Get
                    If NextTableDataService Is Nothing Then Return Long.MaxValue
                    Return NextTableDataService.StartId - 1
                End Get
            End Property

            Public Function ContainsID(ByVal archid As Long) As Boolean Implements ITableDataService.ContainsID
                If archid < StartId Then Return False
                If archid >= LastId Then Return False
                Return True
            End Function
        End Class
        ''' <summary>
        ''' Each query method walks every ITableDataService in _dict, including the main-table
        ''' entry, and appends matching rows to one list.
        ''' </summary>
        Public Class ReportArchHolder
            Inherits ArchHolderBase

            Public Sub New(ByVal parent As ArchiverBase(Of t, c))
                MyBase.New(parent)
            End Sub
            Protected _MainDBServiceData As MainDBServiceData
            Private ReadOnly Property Parent() As ArchiveReporter(Of t, c)
                Get
                    Return _parent
                End Get
            End Property
            ''' <summary>
            ''' The main-table entry is keyed by its table name and added before the base Init. If
            ''' _dict then holds more than that one entry, the entry's PrevTableDataService is set
            ''' to what GetLatest returns, so its date and id ranges begin after that archive.
            ''' </summary>
            Public Overrides Sub Init()
                _MainDBServiceData = New MainDBServiceData(_parent._MainDataBaseService)
                _dict.Add(_MainDBServiceData.DictionaryTableName, _MainDBServiceData)
                MyBase.Init()
                If _dict.Count > 1 Then _MainDBServiceData.PrevTableDataService = GetLatest()
            End Sub
            ''' <summary>
            ''' The dates only choose which tables are queried, by overlap; they are not added to
            ''' sqldata. ShouldClearAfterBuildList is turned off because the same sqldata goes to
            ''' every chosen table in turn.
            ''' </summary>
            Public Overridable Function Runquery(Of g As {New, SqlObject})(ByVal sqldata As SqlObject.JoinInfo, ByVal startDate As Date, ByVal enddate As Date, Optional ByVal lst As List(Of g) = Nothing) As List(Of g)
                If lst Is Nothing Then lst = New List(Of g)
                sqldata.ShouldClearAfterBuildList = False
                For Each data As ITableDataService In _dict.Values
                    If data.Contains(startDate, enddate) Then
                        For Each k As g In data.GetListFromQuery(Of g)(sqldata)
                            lst.Add(k)
                        Next
                    End If
                Next
                Return lst
            End Function
            ''' <summary>
            ''' Queries tables in _dict order and stops after the first one that leaves the list
            ''' non-empty. Because the test is on lst.Count, a caller list that already holds items
            ''' stops after the first table.
            ''' </summary>
            Public Overridable Function RunqueryWithexit(Of g As {New, SqlObject})(ByVal sqldata As SqlObject.JoinInfo, Optional ByVal lst As List(Of g) = Nothing) As List(Of g)
                If lst Is Nothing Then lst = New List(Of g)
                sqldata.ShouldClearAfterBuildList = False
                For Each data As ITableDataService In _dict.Values
                    For Each k As g In data.GetListFromQuery(Of g)(sqldata)
                        lst.Add(k)
                    Next
                    If lst.Count > 0 Then Exit For
                Next
                Return lst
            End Function
            ''' <summary>
            ''' archid only chooses the tables whose id range holds it; it is not added to the
            ''' query. Each chosen table gets sqldata re-targeted to its table name and primary key
            ''' name.
            ''' </summary>
            Public Overridable Function RunqueryById(Of g As {New, SqlObject})(ByVal sqldata As SqlObject.JoinInfo, ByVal archid As Long, Optional ByVal lst As List(Of g) = Nothing) As List(Of g)
                If lst Is Nothing Then lst = New List(Of g)
                sqldata.ShouldClearAfterBuildList = False
                For Each data As ITableDataService In _dict.Values
                    If data.ContainsID(archid) Then
                        sqldata.SQLObject.SetTableName(data.TableName)
                        Dim r2 As c = TryCast(sqldata.SQLObject, c)
                        If r2 IsNot Nothing Then
                            r2.SetPrimaryKeyName(data.PrimaryKeName)
                        End If
                        For Each k As g In data.GetListFromQuery(Of g)(sqldata)
                            lst.Add(k)
                        Next
                    End If
                Next
                Return lst
            End Function
        End Class
    End Class
End Namespace
