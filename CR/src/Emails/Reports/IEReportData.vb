' Defines report frequencies valued like ReportPeriods without Hourly, and report data holding
' filter keys, user ids and start time.
Namespace Emails.Reports
Public Enum ReportFrequency
    Day = 4
    Week = 5
    Month = 2
    Year = 0

End Enum
Interface IEReportData
    Property FrequencyType As ReportFrequency
    Property Filter1PKs As String
    Property Filter2PKs As String
    Property UserIds As String
    Property StartDateTime As DateTime
End Interface
End Namespace
