' Edits a start/end date-and-time range that is held in a StartEndTimes object behind
' StartEndTimesBindingSource, saves it to an XML file and reads it back. Two DevExpress bar
' submenus can be attached: one offers fixed periods, and the other offers start dates computed
' from the current date, such as today or the start of the month. Clicking either one updates the
' range and the period caption. Each editor's changing event pushes its value into the range, and
' each changed event refreshes the footer caption, but only after Load has set _isInitialised.
Imports System.ComponentModel
Imports CR.Dates
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Controls
Imports CR.Serialisation


Public Class DateControl
    Protected Shared _SerialFileName As String = "StartEndTimes.xml"
    ''' <summary>
    ''' Set only at the end of DateControl_Load, so value changes raised while the control loads do
    ''' not refresh the footer.
    ''' </summary>
    Dim _isInitialised As Boolean = False

    ''' <summary>
    ''' One start-day menu entry: its caption, the date it starts from, and the period shown once it
    ''' is picked.
    ''' </summary>
    Private Class StartDatetime
        Friend Datename As String
        Friend Datevalue As Date
        Friend Period As DateInterval
        Public Sub New(datename As String, dv As Date, pd As DateInterval)
            Me.Datename = datename
            Me.Datevalue = dv
            Me.Period = pd
        End Sub
    End Class
    Dim _ser As New XMLSerialise("StartEndTimes.xml")


    Public Sub New()

        'This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        StartEndTimesBindingSource.DataSource = New StartEndTimes
        '
    End Sub

    Private WithEvents _BarPeriodTimes As BarSubItem 'sub menu for setting the period of the start end times
    Private WithEvents _BarStartDay As BarSubItem
    Public WithEvents BarDateFromTo As BarStaticItem

    Public Property BarPeriodTimes As BarSubItem
        Get
            Return _BarPeriodTimes
        End Get
        Set(value As BarSubItem)
            _BarPeriodTimes = value
            ' Assigning a submenu fills it with the period buttons, wires their clicks, and then
            ' picks a caption from the current range.
            If value IsNot Nothing Then
                LoadPeriods()
                AddPeriodButtonhandlers()
                SetNearestPeriod()
            End If
        End Set
    End Property

    Public Property BarStartDay As BarSubItem
        Get
            Return _BarStartDay
        End Get
        Set(value As BarSubItem)
            _BarStartDay = value
            If value IsNot Nothing Then
                LoadStartingDays()
            End If
        End Set
    End Property

    Public Sub Init()

    End Sub


    Public Sub Serialise()
        Dim times = DirectCast(StartEndTimesBindingSource.DataSource, StartEndTimes)
        ' Any exception from writing is caught, so callers get no sign of whether the file was
        ' written.
        Try
            _ser.Serialise(times)
        Catch ex As Exception
            'do nothing
        End Try
    End Sub

    Private Function Deserialise() As StartEndTimes
        Dim times As StartEndTimes
        Try
            times = _ser.Deserialise(Of StartEndTimes)()
        Catch ex As Exception
            ' A missing or unreadable file yields Nothing, which GetSerialisedStartEndTimes takes
            ' as "keep the current range".
            times = Nothing
        End Try
        Return times
    End Function

    Public Sub GetSerialisedStartEndTimes()
        Dim x As StartEndTimes = Nothing
        x = Deserialise()
        If x IsNot Nothing Then StartEndTimesBindingSource.DataSource = x
    End Sub


    Private Function AddPeriod(di As DateInterval) As BarButtonItem
        Dim captiontext As String
        ' The caption is built from the enum name, for example DateInterval.Hour gives "One Hour".
        ' WeekOfYear is spelled out so it reads "One Week".
        Select Case di
            Case DateInterval.WeekOfYear : captiontext = "One Week"
            Case Else : captiontext = "One " & di.ToString
        End Select

        Dim bbi As New BarButtonItem
        bbi.Caption = captiontext
        _BarPeriodTimes.AddItem(bbi)
        ' The DateInterval is stored boxed in Tag; bbiPeriod_ItemClick reads it back.
        bbi.Tag = di
        Return bbi
    End Function


    Public Sub LoadPeriods()
        If _BarPeriodTimes IsNot Nothing Then
            AddPeriod(DateInterval.Minute)
            AddPeriod(DateInterval.Hour)
            AddPeriod(DateInterval.Day)
            AddPeriod(DateInterval.WeekOfYear)
            AddPeriod(DateInterval.Month)
            AddPeriod(DateInterval.Year)
        End If
    End Sub

    Public Sub AddPeriodButtonhandlers()
        ' Wires every link now in the submenu, which assumes each of them is a BarButtonItemLink.
        For Each bbi As BarButtonItemLink In BarPeriodTimes.ItemLinks
            AddHandler bbi.Item.ItemClick, AddressOf bbiPeriod_ItemClick
        Next
    End Sub


    Private Sub LoadStartingDays()
        ' Runs only while the submenu is empty, so the calls from the BarStartDay setter and from
        ' Load do not add the entries twice.
        If _BarStartDay IsNot Nothing AndAlso _BarStartDay.ItemLinks.Count <= 0 Then


            For Each sdt In getDateList()
                Dim bbi As New BarButtonItem
                bbi.Caption = sdt.Datename
                bbi.Tag = sdt
                _BarStartDay.AddItem(bbi)
                AddHandler bbi.ItemClick, AddressOf bbiBarStartDay_ItemClick
            Next
        End If

    End Sub

    Private Function getDateList() As List(Of StartDatetime)

        Dim DateList As New List(Of StartDatetime)

        ' DayOfWeek as an integer, where Sunday is 0 and Saturday is 6.
        Dim dw As Integer = DateAndTime.Now.DayOfWeek
        DateList.Add(New StartDatetime("Today", DateAndTime.Now, DateInterval.Day))
        DateList.Add(New StartDatetime("Yesterday", DateAndTime.Now.AddDays(-1), DateInterval.Day))

        ' Adds the week entry only from Wednesday (3) to Saturday (6). On a Thursday (4),
        ' AddDays(-3) gives Monday, with the caption "Monday This Week".
        If dw > 2 Then 'if it is already wednesday 
            Dim startOfWeek = DateAndTime.Now.AddDays((-dw) + 1)
            Dim sdt = New StartDatetime(startOfWeek.DayOfWeek.ToString & " This Week", startOfWeek, DateInterval.WeekOfYear)
            DateList.Add(sdt)
        End If
        ' Keeps the current time of day. On the 17th, AddDays(-16) gives the 1st. The year entry
        ' below starts at midnight instead.
        Dim beginthismonth = DateAndTime.Now.AddDays(-DateAndTime.Now.Day + 1)
        Dim beginthismonthsdt = New StartDatetime("Beginning of the Month", beginthismonth, DateInterval.Month)
        DateList.Add(beginthismonthsdt)


        Dim beginthisyear = New Date(DateAndTime.Now.Year, 1, 1)
        Dim beginthisyearsdt = New StartDatetime("Beginning of This Year", beginthisyear, DateInterval.Year)
        DateList.Add(beginthisyearsdt)


        Return DateList

    End Function


    ''' <summary>
    ''' Tag holds the StartDatetime set in LoadStartingDays.
    ''' </summary>
    Private Sub bbiBarStartDay_ItemClick(sender As Object, e As ItemClickEventArgs)
        Dim bbi As BarButtonItem = CType(e.Item, BarButtonItem)
        Me._BarStartDay.Caption = bbi.Caption
        Dim ts = DirectCast(StartEndTimesBindingSource.DataSource, StartEndTimes)
        Dim sset = CType(bbi.Tag, StartDatetime)

        ' Moves the start to the chosen date with a default time, then shows the period that was
        ' stored with the entry.
        ts.SetFromDatewithDefaultTime(sset.Datevalue)
        SetFromcaptionSEDfromDI(sset.Period)


    End Sub


    Private Sub bbiPeriod_ItemClick(sender As Object, e As ItemClickEventArgs)
        Dim bbi As BarButtonItem = CType(e.Item, BarButtonItem)
        ' Unboxes the Tag as an Integer, and the conversion back to DateInterval is implicit.
        Dim dio As DateInterval = CInt(bbi.Tag)
        SetFromcaptionSEDfromDI(dio)
        Me._BarPeriodTimes.Caption = bbi.Caption
        Me._BarPeriodTimes.Tag = dio
        ' Commits any pending editor input to the range before it is set to one unit of the chosen
        ' period.
        StartEndTimesBindingSource.EndEdit()
        Dim sd = GetSET()
        sd.SetInterval(dio, 1)
    End Sub

    Public Sub SetFromcaptionSEDfromDI(di As DateInterval)
        ' Does nothing when no period submenu is attached.
        If _BarPeriodTimes Is Nothing Then Exit Sub
        Select Case di
            Case DateInterval.WeekOfYear : Me._BarPeriodTimes.Caption = "One Week"
            Case Else : Me._BarPeriodTimes.Caption = "One " & di.ToString
        End Select
        ' Tag mirrors the caption, so the submenu always records which period it shows.
        BarPeriodTimes.Tag = di

    End Sub

    Private Sub setPeriodfromStart(buttontext As String)
        ' Takes the second word, so "One Month" gives "Month". Text with no space makes bpts(1)
        ' throw.
        Dim bpts As String() = buttontext.Split(" "c)
        _BarPeriodTimes.Caption = "One " & bpts(1)
    End Sub

    Public Sub SetDateFooter()
        ' Checks for the exact type, so a subclass of StartEndTimes leaves the footer unchanged.
        ' The data source must not be Nothing here.
        If StartEndTimesBindingSource.DataSource.GetType Is GetType(StartEndTimes) AndAlso BarDateFromTo IsNot Nothing Then
            Dim ste As StartEndTimes = CType(StartEndTimesBindingSource.DataSource, StartEndTimes)
            BarDateFromTo.Caption = ste.GetLongDateString(False)
        End If
    End Sub

    Private Sub StartDateDateEdit_EditValueChanged(sender As Object, e As EventArgs) Handles StartDateDateEdit.EditValueChanged
        If Me._isInitialised Then
            Me.SetDateFooter()
        End If

    End Sub

    Private Sub StartTimeTimeEdit_EditValueChanged(sender As Object, e As EventArgs) Handles StartTimeTimeEdit.EditValueChanged
        If Me._isInitialised Then
            Me.SetDateFooter()
        End If
    End Sub

    Private Sub EndDateDateEdit_EditValueChanged(sender As Object, e As EventArgs) Handles EndDateDateEdit.EditValueChanged
        If Me._isInitialised Then
            Me.SetDateFooter()
        End If
    End Sub

    Private Sub EndTimeTimeEdit_EditValueChanged(sender As Object, e As EventArgs) Handles EndTimeTimeEdit.EditValueChanged
        If Me._isInitialised Then
            Me.SetDateFooter()
        End If
    End Sub

    Private Sub EndTimeTimeEdit_EditValueChanging(sender As Object, e As ChangingEventArgs) Handles EndTimeTimeEdit.EditValueChanging
        ' Changing events push the new value into the range before the editor commits it. Any
        ' conversion or setter error is caught, and the edit still goes through.
        Dim se As StartEndTimes = TryCast(Me.StartEndTimesBindingSource.DataSource, StartEndTimes)
        If se IsNot Nothing Then
            Try
                If e.NewValue IsNot Nothing Then
                    se.SetEndTime(CDate(e.NewValue))
                    If Me._isInitialised Then
                        Me.SetDateFooter()
                    End If
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub StartTimeTimeEdit_EditValueChanging(sender As Object, e As ChangingEventArgs) Handles StartTimeTimeEdit.EditValueChanging
        If e.NewValue Is Nothing Then Return
        Dim se As StartEndTimes = TryCast(Me.StartEndTimesBindingSource.DataSource, StartEndTimes)
        If se IsNot Nothing Then
            Try
                se.SetStartTime(CDate(e.NewValue))
                If Me._isInitialised Then
                    Me.SetDateFooter()
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub StartDateEdit_EditValueChanging(sender As Object, e As ChangingEventArgs) Handles StartDateDateEdit.EditValueChanging
        If e.NewValue Is Nothing Then Return
        Dim se As StartEndTimes = TryCast(Me.StartEndTimesBindingSource.DataSource, StartEndTimes)
        If se IsNot Nothing Then
            Try
                se.SetStartDate(CDate(e.NewValue))
                If Me._isInitialised Then
                    Me.SetDateFooter()
                End If

            Catch ex As Exception
                ' do nothing
            End Try
        End If
    End Sub

    Private Sub EndDateEdit_EditValueChanging(sender As Object, e As ChangingEventArgs) Handles EndDateDateEdit.EditValueChanging
        If e.NewValue Is Nothing Then Return
        Dim se As StartEndTimes = TryCast(Me.StartEndTimesBindingSource.DataSource, StartEndTimes)
        If se IsNot Nothing Then
            Try
                se.SetEndDate(CDate(e.NewValue))
                If Me._isInitialised Then
                    Me.SetDateFooter()
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    Public Function GetSET() As StartEndTimes
        ' Commits pending edits first, so the returned range reflects what the editors show.
        StartEndTimesBindingSource.EndEdit()
        If TypeOf StartEndTimesBindingSource.DataSource Is StartEndTimes Then
            Return DirectCast(StartEndTimesBindingSource.DataSource, StartEndTimes)
        Else
            ' The fallback is a new range with no link to the control, so changes to it are not
            ' displayed.
            Return New StartEndTimes
        End If

    End Function

    Public Sub SetStartend(seti As StartEndTimes)
        StartEndTimesBindingSource.DataSource = seti
        SetNearestPeriod()
    End Sub


    Public Sub SetNearestPeriod()
        Dim se = GetSET()

        SetFromcaptionSEDfromDI(se.GetNearestPeriod())


    End Sub

    Public ReadOnly Property EditValue As StartEndTimes
        Get
            ' Throws if the data source is some other type.
            Return DirectCast(StartEndTimesBindingSource.DataSource, StartEndTimes)
        End Get
    End Property

    Private Sub DateControl_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Loads the saved range first, so the start days, period caption and footer all reflect
        ' it. The flag is set last, which turns on the footer updates from the editors.
        GetSerialisedStartEndTimes()
        LoadStartingDays()

        SetNearestPeriod()
        Me.SetDateFooter()
        Me._isInitialised = True
    End Sub


End Class
