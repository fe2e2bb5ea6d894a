' Names report periods with fixed, non-sequential values that Reports.Periods repeats exactly.
Namespace Dates
Public Enum ReportPeriods
    Hourly = 7
    Daily = 4
    Weekly = 5
    Monthly = 2
    Yearly = 0
End Enum
End Namespace
