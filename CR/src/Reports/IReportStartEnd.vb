' Declares a report's start and end times, and report periods valued identically to
' Dates.ReportPeriods.
Imports System.Linq.Expressions

Namespace Reports
    Public Interface IReportStartEnd
        Property ReportStart As DateTime
        Property ReportEnd As DateTime

    End Interface
    Public Enum Periods

        Hourly = 7
        Daily = 4
        Weekly = 5
        Monthly = 2
        Yearly = 0
    End Enum
End Namespace
