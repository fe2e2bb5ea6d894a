' Enumerates relative time ranges, each with a display name for showing to users.
Imports System.ComponentModel.DataAnnotations
Namespace Dates
<Serializable> Public Enum DateChoices
    <Display(Name:="This Minute")> This_Minute = 0
    <Display(Name:="This Hour")> This_Hour = 1
    <Display(Name:="Today")> This_Day = 2
    <Display(Name:="This Week")> This_Week = 3
    <Display(Name:="This Month")> This_Month = 4
    <Display(Name:="This Year")> This_Year = 5
    ''' <summary>
    ''' Values 6 to 11 repeat the This_ order for the previous period, so Last_Week 9 is This_Week 3
    ''' plus 6.
    ''' </summary>
    <Display(Name:="Last Minute")> Last_Minute = 6
    <Display(Name:="Last Hour")> Last_Hour = 7
    <Display(Name:="Yesterday")> Last_Day = 8
    <Display(Name:="Last Week")> Last_Week = 9
    <Display(Name:="Last Month")> Last_Month = 10
    <Display(Name:="Last Year")> Last_Year = 11

End Enum
End Namespace
