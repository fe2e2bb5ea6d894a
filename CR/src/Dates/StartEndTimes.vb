''' -----------------------------------------------------------------------
''' <summary>
''' Holds a report start - report end pair
''' </summary>
''' -----------------------------------------------------------------------

Namespace Dates
''' <summary>
''' Holds a start and end date-time pair and the operations on it; both default to the not-set date
''' from DateFMT. The Set* methods change only the date part or only the time-of-day part of one
''' end. The StartDate, StartTime, EndDate and EndTime setters call them and then raise
''' OnValueChanged with the property name, while calling Set* directly raises nothing.
''' </summary>
<Serializable()> _
Public Class StartEndTimes
    Inherits ValidatingObject
    Protected _startDate As Date = DateFMT.DATENOTSET
    Protected _enddate As Date = DateFMT.DATENOTSET

    ''' <summary>
    ''' Picks the interval among hourly to yearly whose length, measured from ReportStart, is near
    ''' the span. Each candidate replaces the pick when it is closer than the candidate just before
    ''' it. For a 3-day span: Daily (1 day) beats Hourly, Weekly's 7 days is farther than 1 day, and
    ''' the rest are farther still, so Daily wins.
    ''' </summary>
    Public Function GetNearestPeriod() As DateInterval
        Dim lasttm As TimeSpan
        Dim icount As Integer = 0
        Dim t As TimeSpan = ReportEnd - ReportStart
        Dim ltm As New List(Of ReportPeriods)
        ltm.Add(ReportPeriods.Hourly)
        ltm.Add(ReportPeriods.Daily)
        ltm.Add(ReportPeriods.Weekly)
        ltm.Add(ReportPeriods.Monthly)
        ltm.Add(ReportPeriods.Yearly)

        Dim MinimumDateInterval As DateInterval
        Dim sdt As Date = ReportStart
        For Each di As DateInterval In ltm
            ' Month and year lengths depend on ReportStart, e.g. a month from a February start is
            ' 28 or 29 days.
            Dim newtm As TimeSpan = DateAdd(di, 1, sdt) - sdt
            If icount > 0 Then
                If Math.Abs(t.Ticks - newtm.Ticks) < Math.Abs(t.Ticks - lasttm.Ticks) Then
                    MinimumDateInterval = di
                End If
            Else
                MinimumDateInterval = di
            End If
            lasttm = DateAdd(di, 1, sdt) - sdt
            icount += 1
        Next
        Return MinimumDateInterval
    End Function

    Public Sub New()
    End Sub

    Public Sub SetFromDatewithDefaultTime(ByVal dt As Date)
        ' Goes through StartDate, so only the date changes, the existing time of day stays, and a
        ' change is raised.
        StartDate = dt
    End Sub

    Public Sub New(ByVal se As CR.Reports.IReportStartEnd)
        _startDate = se.ReportStart
        _enddate = se.ReportEnd
    End Sub

    Public Sub New(ByVal startdatetime As Date, ByVal enddatetime As Date)
        _startDate = startdatetime
        _enddate = enddatetime
    End Sub

    Public ReadOnly Property ReportStart() As Date
        Get
            Return _startDate
        End Get
    End Property

    Public ReadOnly Property ReportEnd() As Date
        Get
            Return _enddate
        End Get
    End Property

    Public Property StartDate() As Date
        Get
            Return _startDate
        End Get
        Set(ByVal value As Date)

            SetStartDate(value)
            OnValueChanged("StartDate")
        End Set
    End Property

    Public Property StartTime() As Date
        Get
            Return _startDate
        End Get
        Set(ByVal Value As Date)
            SetStartTime(Value)
            OnValueChanged("StartTime")
        End Set
    End Property

    Public Sub SetEndDate(ByVal value As Date)
        _enddate = value - value.TimeOfDay + _enddate.TimeOfDay
    End Sub

    Public Sub SetStartDate(ByVal value As Date)
        ' e.g. start 5 Mar 14:30 given 10 Mar 09:00 becomes 10 Mar 14:30.
        _startDate = value - value.TimeOfDay + _startDate.TimeOfDay
    End Sub

    Public Sub SetStartTime(ByVal value As Date)
        _startDate = _startDate - _startDate.TimeOfDay + value.TimeOfDay
    End Sub

    Public Sub SetEndTime(ByVal value As Date)
        _enddate = _enddate - _enddate.TimeOfDay + value.TimeOfDay
    End Sub

    Public Property EndDate() As Date
        Get
            Return _enddate
        End Get
        Set(ByVal value As Date)
            SetEndDate(value)
            OnValueChanged("EndDate")
        End Set
    End Property

    Public Property EndTime() As Date
        Get
            Return _enddate
        End Get
        Set(ByVal Value As Date)
            SetEndTime(Value)
            OnValueChanged("EndTime")
        End Set
    End Property

    Public Sub SetInterval(ByVal di As DateInterval, ByVal icount As Integer)
        ' Ends icount intervals after the start; DateAdd clamps month ends, so one month from 31
        ' Jan is the last day of February.
        _enddate = DateAdd(di, icount, _startDate)
        OnValueChanged("EndDate")
    End Sub

    Public Function GetDateString() As String
        Return "From " & DateFMT.GetLongDate(ReportStart) & " to " & DateFMT.GetLongDate(ReportEnd)
    End Function

    Public Function GetFileDateString() As String
        Return Format(ReportStart, "yyyy_MM_dd_HH_mm_ss") & "_ to_ " & Format(ReportEnd, "yyyy_MM_dd_HH_mm_ss")
    End Function

    Public Function GetLongDateString(Optional ByVal useampm As Boolean = False) As String
        If useampm Then
            Return "From " & Format(ReportStart, "dd/MM/yyyy h:mm tt") & " to " & Format(ReportEnd, "dd/MM/yyyy h:mm tt")
        End If
        Return "From " & Format(ReportStart, DateFMT.LongDate) & " to " & Format(ReportEnd, DateFMT.LongDate)
    End Function
    Public ReadOnly Property TimePeriod() As TimeSpan
        Get
            Return ReportEnd - ReportStart
        End Get
    End Property

    Public ReadOnly Property NextTime() As Date
        Get
            ' Start of the following period of equal length, e.g. start 1 Mar 00:00 and end 2 Mar
            ' 00:00 give 3 Mar 00:00.
            Return ReportEnd + TimePeriod
        End Get
    End Property
End Class
End Namespace
