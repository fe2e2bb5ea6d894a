' Lists the calendar months with display names, numbered 1 to 12 like the Month of a Date.
Imports System.ComponentModel.DataAnnotations
Namespace Dates
Public Enum Month As Integer
    ''' <summary>
    ''' Numbering starts at 1, so the enum's default value 0 names no month.
    ''' </summary>
    <Display(Name:="January")> January = 1
    <Display(Name:="February")> February = 2
    <Display(Name:="March")> March = 3
    <Display(Name:="April")> April = 4
    <Display(Name:="May")> May = 5
    <Display(Name:="June")> June = 6
    <Display(Name:="July")> July = 7
    <Display(Name:="August")> August = 8
    <Display(Name:="September")> September = 9
    <Display(Name:="October")> October = 10
    <Display(Name:="November")> November = 11
    <Display(Name:="December")> December = 12
End Enum
End Namespace
