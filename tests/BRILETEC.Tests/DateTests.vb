Imports System.IO
Imports BRILETEC
Imports CR.Dates
Imports DevExpress.XtraBars

' DateControl and DateFinder: date-range editors with period and start-day menus, kept in XML files.
Public Class DateTests

    ''' <summary>
    ''' Each call makes a new, empty folder whose name holds a fresh GUID, so files saved by earlier
    ''' tests or runs are never found there.
    ''' </summary>
    Private Shared Function TempDir() As String
        Dim d = Path.Combine(Path.GetTempPath(), "briletec_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>
    ''' Single throws unless exactly one item of the menu has this caption, so a missing or
    ''' duplicated entry fails the test at this point.
    ''' </summary>
    Private Shared Function MenuItem(menu As BarSubItem, caption As String) As BarItem
        Return menu.ItemLinks.Cast(Of BarItemLink).Select(Function(l) l.Item).Single(Function(i) i.Caption = caption)
    End Function

    ''' <summary>
    ''' Gives the control new bar items for the range caption, the period menu and the start-day
    ''' menu, then puts it on a shown form. The tests read captions from these bar items and click
    ''' their entries.
    ''' </summary>
    Private Shared Function NewDateControl(f As Form) As DateControl
        Dim dc As New DateControl
        dc.BarDateFromTo = New BarStaticItem
        dc.BarPeriodTimes = New BarSubItem
        dc.BarStartDay = New BarSubItem
        f.Controls.Add(dc)
        f.Show()
        Return dc
    End Function

    <Fact>
    Public Sub DateControl_PeriodAndStartDayMenusSetTheRange_SavedAndLoaded()
        ' The control keeps its range in StartEndTimes.xml in the working directory.
        Dim oldDir = Environment.CurrentDirectory
        ' A fresh working directory means no StartEndTimes.xml exists yet. The Finally block puts
        ' the old directory back even if an assert fails.
        Environment.CurrentDirectory = TempDir()
        Try
            Using f As New Form
                Dim dc = NewDateControl(f)
                dc.SetStartend(New StartEndTimes(#2024-03-05 08:00#, #2024-03-06 08:00#))
                Assert.Equal("One Day", dc.BarPeriodTimes.Caption)
                ' One Week keeps the start of 2024-03-05 08:00 and moves the end to 7 days later,
                ' 2024-03-12 08:00. Both the range and the end date editor are checked for this.
                MenuItem(dc.BarPeriodTimes, "One Week").PerformClick()
                Assert.Equal("One Week", dc.BarPeriodTimes.Caption)
                Assert.Equal(#2024-03-12 08:00#, dc.GetSET().ReportEnd)
                Assert.Equal(#2024-03-12 08:00#, dc.EndDateDateEdit.EditValue)
                Assert.Equal(dc.GetSET().GetLongDateString(False), dc.BarDateFromTo.Caption)

                ' A start day keeps the time of day and selects its period.
                MenuItem(dc.BarStartDay, "Beginning of This Year").PerformClick()
                Assert.Equal("Beginning of This Year", dc.BarStartDay.Caption)
                Assert.Equal("One Year", dc.BarPeriodTimes.Caption)
                ' The start becomes 1 January of the current year, keeping the 08:00 of the
                ' previous start. Because it uses Now, the expected date follows the clock.
                Assert.Equal(New Date(Now.Year, 1, 1, 8, 0, 0), dc.GetSET().ReportStart)

                ' Typing a time into the end editor reaches the range.
                dc.EndTimeTimeEdit.EditValue = #2024-03-12 17:30#
                Assert.Equal(#2024-03-12 17:30#, dc.GetSET().ReportEnd)
                ' The second control below is created in the same working directory and should
                ' load this saved range on its own.
                dc.Serialise()
            End Using
            Using f As New Form
                Dim dc = NewDateControl(f)
                Assert.Equal(New Date(Now.Year, 1, 1, 8, 0, 0), dc.GetSET().ReportStart)
                Assert.Equal(#2024-03-12 17:30#, dc.GetSET().ReportEnd)
            End Using
        Finally
            Environment.CurrentDirectory = oldDir
        End Try
    End Sub

    ''' <summary>
    ''' Holder hands DateFinder its period menu, start-day menu, Next button and form. It returns
    ''' Nothing for BarPrevious, so that button is not used in this test.
    ''' </summary>
    Private Class Holder
        Implements DateFinder.IPeriodHolder
        Public ReadOnly Periods As New BarSubItem, StartDay As New BarSubItem, NextBar As New BarButtonItem
        Public ReadOnly Frm As New Form With {.Name = "DatesForm"}
        Public ReadOnly Property BarPeriodTimes As BarSubItem Implements DateFinder.IPeriodHolder.BarPeriodTimes
            Get
                Return Periods
            End Get
        End Property
        Public ReadOnly Property BarStartDay As BarSubItem Implements DateFinder.IPeriodHolder.BarStartDay
            Get
                Return StartDay
            End Get
        End Property
        Public ReadOnly Property BarNext As BarButtonItem Implements DateFinder.IPeriodHolder.BarNext
            Get
                Return NextBar
            End Get
        End Property
        Public ReadOnly Property BarPrevious As BarButtonItem Implements DateFinder.IPeriodHolder.BarPrevious
            Get
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property Form As Form Implements DateFinder.IPeriodHolder.Form
            Get
                Return Frm
            End Get
        End Property
    End Class

    Private Shared Function NewDateFinder(h As Holder) As DateFinder
        Dim df As New DateFinder
        h.Frm.Controls.Add(df)
        h.Frm.Show()
        df.PeriodHolder = h
        Return df
    End Function

    <Fact>
    Public Sub DateFinder_DefaultsToEightOClock_MenusAndNextSetTheRange_SavedAndLoaded()
        ' The save folder is shared by every DateFinder until it is set again. Starting with an
        ' empty folder means nothing is loaded, so the defaults below apply.
        DateFinder.SetSerialPath(TempDir())
        Dim h As New Holder
        Using h.Frm
            Dim df = NewDateFinder(h)
            ' With nothing saved, the range runs from today at 08:00 to 32 hours later, which is
            ' tomorrow at 08:00.
            Assert.Equal(Today.AddHours(8), df.RDdates.ReportStartDate)
            Assert.Equal(Today.AddHours(32), df.RDdates.ReportEndTime)
            Assert.Equal(Today.AddHours(8), df.StartTimeTimeEdit.EditValue)
            Dim changed As CodeEx.DateTimes.ReportDates = Nothing
            ' The handler keeps the ReportDates passed by DateChanged. Assert.Same then shows that
            ' the event passes the finder's own RDdates object.
            AddHandler df.DateChanged, Sub(s, rd) changed = rd

            MenuItem(h.Periods, "One Week").PerformClick()
            Assert.Same(df.RDdates, changed)
            Assert.Equal(Today.AddHours(8).AddDays(7), df.RDdates.ReportEndDate)
            Assert.Equal(Today.AddHours(8).AddDays(7), df.EndDateDateEdit.EditValue)
            Assert.Equal("Next Week", h.NextBar.Caption)

            MenuItem(h.StartDay, "Yesterday").PerformClick()
            Assert.Equal(Today.AddDays(-1).AddHours(8), df.RDdates.ReportStartDate)
            ' The editors change one half of an end each; Next sets the end one period after the start.
            df.StartTimeTimeEdit.EditValue = Today.AddHours(10.5)
            Assert.Equal(Today.AddDays(-1).AddHours(10.5), df.RDdates.ReportStartDate)
            changed = Nothing
            ' Next sets the end one week after the start: yesterday 10:30 plus 7 days gives Today
            ' plus 6 days at 10:30.
            h.NextBar.PerformClick()
            Assert.NotNull(changed)
            Assert.Equal(Today.AddDays(6).AddHours(10.5), df.RDdates.ReportEndTime)
        End Using
        ' A new holder and finder use the same save folder, so they should load the saved range
        ' along with the start-day, period and Next captions.
        Dim h2 As New Holder
        Using h2.Frm
            Dim df = NewDateFinder(h2)
            Assert.Equal(Today.AddDays(-1).AddHours(10.5), df.RDdates.ReportStartDate)
            Assert.Equal(Today.AddDays(6).AddHours(10.5), df.RDdates.ReportEndDate)
            Assert.Equal("Yesterday", h2.StartDay.Caption)
            Assert.Equal("One Week", h2.Periods.Caption)
            Assert.Equal("Next Week", h2.NextBar.Caption)
        End Using

        ' With no period chosen, the One Day shown is what Next steps by and what a restart shows.
        DateFinder.SetSerialPath(TempDir())
        Dim h3 As New Holder
        Using h3.Frm
            Dim df = NewDateFinder(h3)
            MenuItem(h3.StartDay, "Yesterday").PerformClick()
            h3.NextBar.PerformClick()
            Assert.Equal(Today.AddHours(8), df.RDdates.ReportEndDate)
        End Using
        Dim h4 As New Holder
        Using h4.Frm
            NewDateFinder(h4)
            ' A finder created afterwards in that folder shows One Day as its period caption.
            Assert.Equal("One Day", h4.Periods.Caption)
        End Using
    End Sub
End Class
