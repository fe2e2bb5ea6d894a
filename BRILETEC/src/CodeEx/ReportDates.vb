Namespace Global.CodeEx.DateTimes
''' <summary>
''' The report range that DateFinder binds and saves as XML. CR's StartEndTimes already holds the
''' start and end pair; this class gives it the names DateFinder uses. Each end is one date-time, so
''' the Date and Time properties of an end read the same value and each setter replaces only its
''' own half.
''' </summary>
Public Class ReportDates
    Inherits CR.Dates.StartEndTimes

    Public Property ReportStartDate As Date
        Get
            Return StartDate
        End Get
        Set(value As Date)
            StartDate = value
        End Set
    End Property

    Public Property ReportStartTime As Date
        Get
            Return StartTime
        End Get
        Set(value As Date)
            StartTime = value
        End Set
    End Property

    Public Property ReportEndDate As Date
        Get
            Return EndDate
        End Get
        Set(value As Date)
            EndDate = value
        End Set
    End Property

    Public Property ReportEndTime As Date
        Get
            Return EndTime
        End Get
        Set(value As Date)
            EndTime = value
        End Set
    End Property

    ''' <summary>
    ''' Takes the whole date-time and raises no change notice; DateFinder calls it while an editor
    ''' is changing.
    ''' </summary>
    Public Sub SetStartDatenoUpdate(value As Date)
        _startDate = value
    End Sub

    Public Sub SetendDatenoUpdate(value As Date)
        _enddate = value
    End Sub

    ''' <summary>
    ''' Sets both ends whole and tells the bindings that every value changed.
    ''' </summary>
    Public Sub SetStartEndDate(startdate As Date, enddate As Date)
        _startDate = startdate
        _enddate = enddate
        OnValueChanged("")
    End Sub
End Class
End Namespace
