' Enumerations for relative time windows, calendar months numbered 1 to 12, and report periods
' with fixed numeric codes.
Namespace Dates
<Serializable()> _
Public Enum DateChoices
    This_Minute
    This_Hour
    This_Day
    This_Week
    This_Month
    This_Year
    Last_Minute
    Last_Hour
    Last_Day
    Last_Week
    Last_Month
    Last_Year
End Enum
Public Enum Month
    January = 1
    February = 2
    March = 3
    April = 4
    May = 5
    June = 6
    July = 7
    August = 8
    September = 9
    October = 10
    November = 11
    December = 12
End Enum
''' <summary>
''' Codes are explicit and unordered, so reordering these members leaves each value unchanged.
''' </summary>
Public Enum ReportPeriods
    Hourly = 7
    Daily = 4
    Weekly = 5
    Monthly = 2
    Yearly = 0
End Enum
End Namespace
