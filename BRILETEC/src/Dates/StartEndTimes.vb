' Holds a report's start and end moments and lets callers change the date part and the time-of-day
' part of each separately, raising a change notice through the inherited OnValueChanged after each
' property set. The two fields are the only state; every property, setter and string builder reads
' or rewrites them. GetNearestPeriod picks a calendar unit that roughly matches the span, and
' TimePeriod and NextTime let a caller step through equal windows.
Option Strict Off
Imports CR
Imports CR.Reports

Namespace Dates
<Serializable()> _
Public Class StartEndTimes
    Inherits ValidatingObject

    Protected _startDate As Date = DateFMT.DATENOTSET
    Protected _enddate As Date = DateFMT.DATENOTSET

#Region "Getting The best Graph Times"

    ''' <summary>
    ''' Walks the units from smallest to largest, measuring one unit forward from ReportStart. A
    ''' later unit replaces the choice when its span is closer to the range length than the previous
    ''' unit's span was. For a three-day range: Daily beats Hourly (2 days off against 71 hours),
    ''' and Weekly (4 days off) loses to Daily, so Daily is returned.
    ''' </summary>
    Public Function GetNearestPeriod() As DateInterval
        Dim diffr As TimeSpan
        Dim lastdiff As TimeSpan
        Dim startdt As Date
        Dim icount As Integer = 0

        Dim diffrentInterval As TimeSpan = ReportEnd - ReportStart
        Dim colperiod As New List(Of ReportPeriods)

        ' ReportPeriods values are used as DateInterval; Option Strict Off allows that conversion.
        colperiod.Add(ReportPeriods.Hourly)
        colperiod.Add(ReportPeriods.Daily)
        colperiod.Add(ReportPeriods.Weekly)
        colperiod.Add(ReportPeriods.Monthly)
        colperiod.Add(ReportPeriods.Yearly)

        Dim besttime As DateInterval

        startdt = ReportStart

        For Each di As DateInterval In colperiod
            diffr = DateAdd(di, 1.0, startdt) - startdt
            If icount > 0 Then
                If (System.Math.Abs(diffrentInterval.Ticks - diffr.Ticks) < System.Math.Abs(diffrentInterval.Ticks - lastdiff.Ticks)) Then
                    besttime = di
                End If
            Else
                besttime = di
            End If
            lastdiff = DateAdd(di, 1.0, startdt) - startdt
            icount += 1
        Next

        Return besttime
    End Function

    ''' <summary>
    ''' Goes through the StartDate setter, so the current start time of day is kept and a change
    ''' notice is raised.
    ''' </summary>
    Public Sub SetFromDatewithDefaultTime(ByVal dt As Date)
        StartDate = dt
    End Sub

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(ByVal se As CR.Reports.IReportStartEnd)
        _startDate = se.ReportStart
        _enddate = se.ReportEnd
    End Sub

    Public Sub New(ByVal startdatetime As Date, ByVal enddatetime As Date)
        _startDate = startdatetime
        _enddate = enddatetime
    End Sub

#End Region

#Region "Properties"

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

    ''' <summary>
    ''' StartDate and StartTime both return the full start value; only their setters differ in which
    ''' part they replace.
    ''' </summary>
    Public Overloads Property StartDate() As Date
        Get
            Return _startDate
        End Get
        Set(ByVal value As Date)
            SetStartDate(value)
            OnValueChanged("StartDate")
        End Set
    End Property

    Public Overloads Property StartTime() As Date
        Get
            Return _startDate
        End Get
        Set(ByVal value As Date)
            SetStartTime(value)
            OnValueChanged("StartTime")
        End Set
    End Property

    Public Sub SetEndDate(ByVal value As Date)
        ' Replaces only the date part: an end at 17:00 given a value on another day at 08:00
        ' becomes that day at 17:00.
        _enddate = value - value.TimeOfDay + _enddate.TimeOfDay
    End Sub

    Public Sub SetStartDate(ByVal value As Date)
        _startDate = value - value.TimeOfDay + _startDate.TimeOfDay
    End Sub

    Public Sub SetStartTime(ByVal value As Date)
        ' Replaces only the time of day, keeping the start's calendar day.
        _startDate = _startDate - _startDate.TimeOfDay + value.TimeOfDay
    End Sub

    Public Sub SetEndTime(ByVal value As Date)
        _enddate = _enddate - _enddate.TimeOfDay + value.TimeOfDay
    End Sub

    Public Overloads Property EndDate() As Date
        Get
            Return _enddate
        End Get
        Set(ByVal value As Date)
            SetEndDate(value)
            OnValueChanged("EndDate")
        End Set
    End Property

    Public Overloads Property EndTime() As Date
        Get
            Return _enddate
        End Get
        Set(ByVal value As Date)
            SetEndTime(value)
            OnValueChanged("EndTime")
        End Set
    End Property

    ''' <summary>
    ''' Moves the end to icount units after the start; the start is left unchanged.
    ''' </summary>
    Public Sub SetInterval(ByVal di As Microsoft.VisualBasic.DateInterval, ByVal icount As Integer)
        _enddate = DateAdd(di, icount, _startDate)
        OnValueChanged("EndDate")
    End Sub
#End Region

    Public Function GetDateString() As String
        'Returns a string for the date interval 

        Return "From " + DateFMT.GetLongDate(Me.ReportStart) + " to " + DateFMT.GetLongDate(Me.ReportEnd)

    End Function

    Public Function GetFileDateString() As String
        ' The format uses underscores, so the result has no slashes or colons.
        Return Format(Me.ReportStart, "yyyy_MM_dd_HH_mm_ss") + "_ to_ " + Format(Me.ReportEnd, "yyyy_MM_dd_HH_mm_ss")
    End Function

    Public Function GetLongDateString() As String
        Return "From " + Format(Me.ReportStart, "F") + " to " + Format(Me.ReportEnd, "F")
    End Function

    Public ReadOnly Property TimePeriod As TimeSpan
        Get
            Return ReportEnd - ReportStart
        End Get
    End Property

    ''' <summary>
    ''' Adds the window length to the end: a 00:00 to 06:00 window gives 12:00, the end of the next
    ''' equal window.
    ''' </summary>
    Public ReadOnly Property NextTime As Date
        Get
            'this is usefull  for running a loop iterating on a date

            Return ReportEnd + TimePeriod

        End Get
    End Property

End Class
End Namespace
