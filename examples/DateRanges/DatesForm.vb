Imports BRILETEC
Imports DevExpress.XtraBars

''' <summary>
''' Hands its bar items to both controls: DateControl fills the Period and Start Day menus of the
''' top bar and writes the range into the bottom bar; DateFinder, through IPeriodHolder, fills the
''' second bar's menus and its Next button.
''' </summary>
Public Class DatesForm
    Implements DateFinder.IPeriodHolder

    Public Sub New()
        InitializeComponent()
        ' The bars are handed over before the controls load, so their Load fills the footer.
        DateControl1.BarDateFromTo = barRange
        DateControl1.BarPeriodTimes = barPeriod
        DateControl1.BarStartDay = barFromDay
        DateFinder1.PeriodHolder = Me
    End Sub

    Private Sub DateFinder1_DateChanged(sender As DateFinder, rd As CodeEx.DateTimes.ReportDates) Handles DateFinder1.DateChanged
        barReport.Caption = "Report " & rd.GetLongDateString()
    End Sub

    Private Sub DatesForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        DateControl1.Serialise()
    End Sub

    Public ReadOnly Property BarPeriodTimes As BarSubItem Implements DateFinder.IPeriodHolder.BarPeriodTimes
        Get
            Return barReportPeriod
        End Get
    End Property

    Public ReadOnly Property BarStartDay As BarSubItem Implements DateFinder.IPeriodHolder.BarStartDay
        Get
            Return barReportStart
        End Get
    End Property

    Public ReadOnly Property BarNext As BarButtonItem Implements DateFinder.IPeriodHolder.BarNext
        Get
            Return barReportNext
        End Get
    End Property

    Public ReadOnly Property BarPrevious As BarButtonItem Implements DateFinder.IPeriodHolder.BarPrevious
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Form As Form Implements DateFinder.IPeriodHolder.Form
        Get
            Return Me
        End Get
    End Property
End Class
