' A date-range picker control that keeps a ReportDates object in a binding source and edits it
' through four date and time editors. It also edits the range through period, start-day and Next
' menus on a host form, and saves it between runs. The host supplies those menus through
' IPeriodHolder. Assigning PeriodHolder the first time loads saved settings through the nested
' SerialHolder, fills the menus and wires the Next button. Each menu click changes the range,
' refreshes the editors, writes the XML files and raises DateChanged, while editor edits only
' update the range and save it. The _shouldserialise flag, shared with SerialHolder, stops saving
' while loading and while the click handlers set editor values themselves.
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Controls
Imports System.IO
Imports System.Windows.Forms

Imports System.Xml.Serialization

Imports CodeEx.DateTimes
Imports CR.FilesandDir

Public Class DateFinder
    ''' <summary>
    ''' Implemented by the host form to hand over its menu items; the Form's Name prefixes both
    ''' settings file names, so two forms with the same Name share their settings.
    ''' </summary>
    Public Interface IPeriodHolder
        ReadOnly Property BarPeriodTimes As BarSubItem
        ReadOnly Property BarStartDay As BarSubItem
        ReadOnly Property BarNext As BarButtonItem
        ReadOnly Property BarPrevious As BarButtonItem
        ReadOnly Property Form As Windows.Forms.Form
    End Interface

    Private _PeriodHolder As IPeriodHolder
    Private _ser As CR.Serialisation.BinarySerialiser
    Private _xserinfo As CR.Serialisation.XMLSerialiser
    ''' <summary>
    ''' Sets the one directory used by every instance; call it before PeriodHolder is first
    ''' assigned, since that is when the saved files are read.
    ''' </summary>
    Public Shared Sub SetSerialPath(sdir As String)
        SerialHolder.SetSerialPath(sdir)
    End Sub
    Private Class SerialHolder
        Private _parent As DateFinder
        Private _ser As CR.Serialisation.BinarySerialiser
        Private _xserinfo As CR.Serialisation.XMLSerialiser
        ''' <summary>
        ''' Shared, so all instances save under one directory; when it is empty the file names are
        ''' relative to the current directory.
        ''' </summary>
        Private Shared _Directory As String = ""
        Public Shared Sub SetSerialPath(sdir As String)
            _Directory = sdir
        End Sub
        Sub New(parent As DateFinder)
            _parent = parent
        End Sub
        ''' <summary>
        ''' Builds the file prefix as directory, backslash, then form name, creating the directory
        ''' first; with directory Settings and form MainForm it yields Settings\MainForm, which the
        ''' two functions below extend with a suffix.
        ''' </summary>
        Private Function GetBasepath() As String
            Dim dirpath As String = _Directory
            If _Directory <> "" Then dirpath &= "\"
            If dirpath <> "" Then Directory.CreateDirectory(dirpath)
            If _parent._PeriodHolder IsNot Nothing Then dirpath &= _parent._PeriodHolder.Form.Name
            Return dirpath
        End Function
        Private Function GetRdatespath() As String
            Return GetBasepath() & "_DateFinder.xml"
        End Function
        Private Function GetPholderserpath() As String
            Return GetBasepath() & "_DTInfo.xml"
        End Function
        ''' <summary>
        ''' Runs only from the PeriodHolder setter, after _PeriodHolder is set, so the holder is
        ''' used here without a Nothing check.
        ''' </summary>
        Friend Sub Deserialise()
            With _parent
                Dim path As String = GetRdatespath()
                Dim smsg As String = ""
                Dim rd As ReportDates = Me.xmlDeserialise(Of ReportDates)(path, smsg)
                ' While this is False, Serialise calls from the editor handlers write nothing, so
                ' events raised during loading can't overwrite the files being read.
                ._shouldserialise = False
                ' A missing or unreadable file falls back to a range from 08:00 today to 08:00
                ' tomorrow.
                If rd Is Nothing Then
                    rd = New ReportDates
                    rd.SetStartDatenoUpdate(Today.Date.AddHours(8))
                    rd.SetendDatenoUpdate(Today.Date.AddHours(8).AddDays(1))
                    .ReportDatesBindingSource.DataSource = rd
                Else
                    .ReportDatesBindingSource.DataSource = rd
                End If
                path = GetPholderserpath()
                Dim pi As PeriodInfo = Me.xmlDeserialise(Of PeriodInfo)(path, smsg)
                If pi IsNot Nothing Then
                    ' A saved start day restores both menu captions and tags, plus the Next
                    ' button, from the file.
                    If Not pi.sdt Is Nothing Then
                        ._PeriodHolder.BarStartDay.Caption = pi.sdt.Datename
                        ._PeriodHolder.BarStartDay.Tag = pi.sdt
                        ._PeriodHolder.BarPeriodTimes.Caption = "One " & .GetPeriodname(pi.Interval)
                        ._PeriodHolder.BarPeriodTimes.Tag = pi.Interval
                        .setNextButton(pi.Interval)
                    Else
                        ' Saved period info without a start day restores the Today entry and the
                        ' One Day period.
                        Dim start As New StartDatetime("Today", Now, DateInterval.Day)
                        ._PeriodHolder.BarStartDay.Tag = start
                        ._PeriodHolder.BarStartDay.Caption = "Today"
                        ._PeriodHolder.BarPeriodTimes.Caption = "One Day"
                        ._PeriodHolder.BarPeriodTimes.Tag = DateInterval.Day
                        .setNextButton(DateInterval.Day)
                    End If
                Else ' pi Is Nothing
                    ' The One Day period shown is also the one Next steps by and the one saved.
                    ._PeriodHolder.BarStartDay.Caption = "Today"
                    ._PeriodHolder.BarPeriodTimes.Caption = "One Day"
                    ._PeriodHolder.BarPeriodTimes.Tag = DateInterval.Day
                    .setNextButton(DateInterval.Day)
                End If
                ' Saving is switched back on only once the whole state is restored.
                ._shouldserialise = True
            End With
        End Sub
        ''' <summary>
        ''' Without bforce, this writes only while _shouldserialise is True; bforce turns the flag
        ''' back on for good, which is how the click handlers end their silent editor updates.
        ''' </summary>
        Friend Sub Serialise(Optional bforce As Boolean = False)
            With _parent
                If bforce Then ._shouldserialise = True
                If ._shouldserialise Then
                    Dim path As String = GetRdatespath
                    Dim serr As String = ""
                    ' Commits any pending editor value into the bound ReportDates before it is
                    ' written.
                    .ReportDatesBindingSource.EndEdit()
                    Dim rd As ReportDates = .RDdates
                    XMLSerialise(rd, path, serr)
                End If
            End With
        End Sub
        ''' <summary>
        ''' Saves the current period and start day from the menus' tags; an unset period tag leaves
        ''' Interval at its default zero value, and an unset start-day tag leaves sdt Nothing.
        ''' </summary>
        Public Sub SerialisePeriodinfo()
            With _parent
                Dim path As String = GetPholderserpath
                Dim serr As String = ""
                Dim pi As New PeriodInfo
                Dim obj As Object = ._PeriodHolder.BarPeriodTimes.Tag
                If obj IsNot Nothing Then pi.Interval = CInt(obj)
                obj = ._PeriodHolder.BarStartDay.Tag
                If obj IsNot Nothing Then pi.sdt = CType(obj, StartDatetime)
                XMLSerialise(pi, path, serr)
            End With
        End Sub
        ''' <summary>
        ''' Returns Nothing, leaving serr alone, when the file is absent, and returns Nothing with
        ''' the message in serr when the XML can't be read as t; an error opening the file happens
        ''' outside the Try and reaches the caller.
        ''' </summary>
        Private Function xmlDeserialise(Of t)(_path As String, ByRef serr As String) As t
            Dim xml As New XmlSerializer(GetType(t))
            If Not File.Exists(_path) Then Return Nothing

            Using rd = System.Xml.XmlReader.Create(_path)
                Try
                    Return xml.Deserialize(rd)
                Catch ex As Exception
                    serr = ex.Message
                End Try
            End Using
        End Function
        Private Sub XMLSerialise(obj As Object, path As String, ByRef serr As String)
            Try
                DirectoryCreator.CreateDirectory(path)
                Dim xmls As New XmlSerializer(obj.GetType)
                ' Serialising into memory first means a failure in Serialize happens before the
                ' file is touched, so the old file stays intact.
                Using ms As New MemoryStream()
                    Using tw As TextWriter = New StreamWriter(ms)
                        xmls.Serialize(tw, obj)
                    End Using
                    ' ToArray runs after the writer's Using ends, so its buffered text has been
                    ' flushed into the stream; a closed MemoryStream still allows ToArray.
                    File.WriteAllBytes(path, ms.ToArray())
                End Using
            Catch ex As Exception
                ' Errors are only recorded in serr, which both callers here discard, so a failed
                ' save gives no sign.
                serr = ex.Message
            End Try
        End Sub
    End Class
    ''' <summary>
    ''' Shape of the _DTInfo.xml file; its public settable properties are what XmlSerializer writes.
    ''' </summary>
    Public Class PeriodInfo
        Public Property Interval As DateInterval
        Public Property sdt As StartDatetime
    End Class
    <Serializable> Public Class StartDatetime
        Public Property Datename As String
        Property Datevalue As Date
        Property Period As DateInterval
        ''' <summary>
        ''' XmlSerializer needs this parameterless constructor to rebuild saved instances.
        ''' </summary>
        Sub New()

        End Sub
        Sub New(datename As String, dv As Date, pd As DateInterval)
            Me.Datename = datename
            Me.Datevalue = dv
            Me.Period = pd
        End Sub
    End Class
    ''' <summary>
    ''' Created during field initialisation and given this instance, so it can reach the binding
    ''' source, the flag and the holder.
    ''' </summary>
    Private _SerialHolder As New SerialHolder(Me)

    ''' <summary>
    ''' Raised after each menu click with the current range; editor edits and SetStartEndDate don't
    ''' raise it.
    ''' </summary>
    Public Event DateChanged(sender As DateFinder, rd As ReportDates)
    Sub New()
        InitializeComponent()
        ' The parent form becomes the holder only if it implements IPeriodHolder; when it does, a
        ' later PeriodHolder assignment does none of the setup in the setter.
        Dim i = TryCast(ParentForm, IPeriodHolder)
        If Not i Is Nothing Then _PeriodHolder = i
        ' Gives RDdates an object to return before any saved range is loaded.
        ReportDatesBindingSource.DataSource = New ReportDates
    End Sub
    ''' <summary>
    ''' Each call adds one more ItemClick handler to every item linked at that moment, including
    ''' items AddPeriod already wired, so each call makes their clicks run bbiPeriod_ItemClick once
    ''' more.
    ''' </summary>
    Public Sub AddPeriodButtonhandlers()
        If Not _PeriodHolder.BarPeriodTimes Is Nothing Then
            For Each bl As BarButtonItemLink In _PeriodHolder.BarPeriodTimes.ItemLinks
                AddHandler bl.Item.ItemClick, AddressOf bbiPeriod_ItemClick
            Next
        End If

    End Sub
    ''' <summary>
    ''' Gate for saving: False while loading and while the click handlers set editor values
    ''' themselves, True otherwise.
    ''' </summary>
    Private _shouldserialise As Boolean
    ''' <summary>
    ''' Adds six period entries, Minute through Year; it needs a holder to be set, and each run adds
    ''' another full set.
    ''' </summary>
    Public Sub LoadPeriods()
        If _PeriodHolder.BarPeriodTimes IsNot Nothing Then
            AddPeriod(DateInterval.Minute)
            AddPeriod(DateInterval.Hour)
            AddPeriod(DateInterval.Day)
            AddPeriod(DateInterval.WeekOfYear)
            AddPeriod(DateInterval.Month)
            AddPeriod(DateInterval.Year)
        End If
    End Sub
    ''' <summary>
    ''' WeekOfYear reads as Week; other intervals use the enum name, so Day gives the Next Day and
    ''' One Day captions.
    ''' </summary>
    Private Function GetPeriodname(di As DateInterval) As String
        Select Case di
            Case DateInterval.WeekOfYear
                Return "Week"
            Case Else
                Return di.ToString
        End Select
    End Function
    ''' <summary>
    ''' The Tag holds the interval that bbiPeriod_ItemClick reads back, and the caption becomes the
    ''' menu's caption when the entry is chosen.
    ''' </summary>
    Private Function AddPeriod(di As DateInterval) As BarButtonItem
        Dim t As String
        Select Case di
            Case DateInterval.WeekOfYear
                t = "One Week"
            Case Else
                t = "One " & di.ToString
        End Select

        Dim bbi As New BarButtonItem
        bbi.Caption = t
        _PeriodHolder.BarPeriodTimes.AddItem(bbi)
        bbi.Tag = di
        AddHandler bbi.ItemClick, AddressOf bbiPeriod_ItemClick
        Return bbi
    End Function
    ''' <summary>
    ''' The Tag stores the interval that bbinext_ItemClick steps by; without a Next button nothing
    ''' is kept.
    ''' </summary>
    Private Sub setNextButton(di As DateInterval)
        Dim bbi = _PeriodHolder.BarNext
        If Not bbi Is Nothing Then
            bbi.Caption = "Next " & GetPeriodname(di)
            bbi.Tag = di
        End If
    End Sub
    ''' <summary>
    ''' Steps the range by one unit of the interval stored in the Next button's tag, then saves only
    ''' the range, because the period and start day are unchanged.
    ''' </summary>
    Private Sub bbinext_ItemClick(sender As Object, e As ItemClickEventArgs)
        Dim di As DateInterval
        di = CInt(DirectCast(e.Item, BarButtonItem).Tag)
        Dim rd = CType(ReportDatesBindingSource.DataSource, ReportDates)
        ' Commits pending editor input first so SetInterval works on the values shown.
        ReportDatesBindingSource.EndEdit()
        rd.SetInterval(di, 1)
        ' Turning saving off keeps the EditValueChanging handlers fired by the next two lines from
        ' writing; Serialise(True) then writes once and turns saving back on.
        _shouldserialise = False
        EndDateDateEdit.EditValue = rd.ReportEndDate
        EndTimeTimeEdit.EditValue = rd.ReportEndTime
        _SerialHolder.Serialise(True)
        RaiseEvent DateChanged(Me, rd)
    End Sub
    ''' <summary>
    ''' Makes the chosen entry the current period: copies its caption and interval to the menu,
    ''' retargets Next, steps the range by one unit, and saves both the range and the period info.
    ''' </summary>
    Private Sub bbiPeriod_ItemClick(sender As Object, e As ItemClickEventArgs)
        Dim bbi = DirectCast(e.Item, BarButtonItem)
        Dim di As DateInterval = CInt(bbi.Tag)
        _PeriodHolder.BarPeriodTimes.Caption = bbi.Caption
        _PeriodHolder.BarPeriodTimes.Tag = di
        setNextButton(di)
        Dim rd = CType(ReportDatesBindingSource.DataSource, ReportDates)
        ReportDatesBindingSource.EndEdit()
        rd.SetInterval(di, 1)
        _shouldserialise = False
        EndDateDateEdit.EditValue = rd.ReportEndDate
        EndTimeTimeEdit.EditValue = rd.ReportEndTime
        _SerialHolder.Serialise(True)
        _SerialHolder.SerialisePeriodinfo()
        RaiseEvent DateChanged(Me, rd)
    End Sub
    Public Property PeriodHolder As IPeriodHolder
        Get
            Return Me._PeriodHolder
        End Get
        Set(value As IPeriodHolder)
            ' Setup runs only when the previous holder was Nothing, so replacing one holder with
            ' another just swaps the reference and leaves menus, handlers and loaded settings as
            ' they were.
            Dim isFirstHolder As Boolean
            If Me._PeriodHolder Is Nothing Then isFirstHolder = True
            Me._PeriodHolder = value
            If isFirstHolder AndAlso Me._PeriodHolder IsNot Nothing Then
                ' Deserialise must follow the assignment above because it reads the new holder.
                _SerialHolder.Deserialise()
                LoadPeriods()
                LoadStartingDays()
                If Not value.BarNext Is Nothing Then
                    AddHandler value.BarNext.ItemClick, AddressOf bbinext_ItemClick
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Builds the start-day choices; every entry except Beginning of This Year keeps the current
    ''' time of day, while that one is at midnight.
    ''' </summary>
    Private Function getDateList() As List(Of StartDatetime)
        Dim ret As New List(Of StartDatetime)
        Dim dval As Integer = Now.DayOfWeek
        ret.Add(New StartDatetime("Today", Now, DateInterval.Day))
        ret.Add(New StartDatetime("Yesterday", Now.AddDays(-1), DateInterval.Day))
        Dim dt As Date
        Dim x As StartDatetime
        ' DayOfWeek counts Sunday as 0, so the Monday entry appears only from Wednesday to
        ' Saturday: on Thursday, dval 4 gives AddDays(-3), the Monday; on Monday and Tuesday it
        ' would repeat Today or Yesterday.
        If dval > 2 Then
            dt = Now.AddDays(-dval + 1)
            x = New StartDatetime(dt.DayOfWeek.ToString & " This Week", dt, DateInterval.WeekOfYear)
            ret.Add(x)
        End If
        ' Subtracting Day minus one days lands on the 1st: on the 17th this is AddDays(-16).
        dt = Now.AddDays(-Now.Day + 1)
        x = New StartDatetime("Beginning of the Month", dt, DateInterval.Month)
        ret.Add(x)
        dt = New Date(Now.Year, 1, 1)
        x = New StartDatetime("Beginning of This Year", dt, DateInterval.Year)
        ret.Add(x)

        Return ret
    End Function
    Private Sub LoadStartingDays()
        With _PeriodHolder
            ' Skips filling when there is no holder or no menu, or the menu already has links, so
            ' repeated calls don't duplicate entries.
            If _PeriodHolder Is Nothing OrElse .BarStartDay Is Nothing OrElse .BarStartDay.ItemLinks.Count > 0 Then Exit Sub
            For Each li In getDateList()
                Dim bbi As New BarButtonItem
                bbi.Caption = li.Datename
                Select Case li.Datename
                    Case "Today"
                End Select
                bbi.Tag = li
                .BarStartDay.AddItem(bbi)
                AddHandler bbi.ItemClick, AddressOf Me.bbiBarStartDay_ItemClick
            Next
        End With
    End Sub

    ''' <summary>
    ''' Only Datevalue is passed to the range; the entry's Period plays no part here.
    ''' </summary>
    Private Sub Setstartdate(bbi As BarButtonItem)
        _PeriodHolder.BarStartDay.Caption = bbi.Caption
        Dim di As StartDatetime = DirectCast(bbi.Tag, StartDatetime)
        _PeriodHolder.BarStartDay.Tag = di
        CType(ReportDatesBindingSource.DataSource, ReportDates).SetStartDate(di.Datevalue)
    End Sub
    ''' <summary>
    ''' Unlike the period and Next handlers, this refreshes all four editors, since the start
    ''' changes.
    ''' </summary>
    Private Sub bbiBarStartDay_ItemClick(sender As Object, e As ItemClickEventArgs)
        Dim bbi = DirectCast(e.Item, BarButtonItem)
        Setstartdate(bbi)
        _shouldserialise = False
        seteditvalues()
        _SerialHolder.Serialise(True)
        _SerialHolder.SerialisePeriodinfo()
        Dim rd = CType(ReportDatesBindingSource.DataSource, ReportDates)
        RaiseEvent DateChanged(Me, rd)
    End Sub
    Private Sub seteditvalues()
        With CType(ReportDatesBindingSource.DataSource, ReportDates)
            StartDateDateEdit.EditValue = .ReportStartDate
            StartTimeTimeEdit.EditValue = .ReportStartTime

            EndDateDateEdit.EditValue = .ReportEndDate
            EndTimeTimeEdit.EditValue = .ReportEndTime
        End With
    End Sub
    ''' <summary>
    ''' Changes the range only; no explicit editor refresh, save or DateChanged follows.
    ''' </summary>
    Public Sub SetStartEndDate(startdate As Date, enddate As Date)
        RDdates.SetStartEndDate(startdate, enddate)
    End Sub
    Private Sub DateFinder_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub
    ''' <summary>
    ''' Copies only the start date editor into the range.
    ''' </summary>
    Friend Sub getdatesfromContrls()
        RDdates.ReportStartDate = CDate(StartDateDateEdit.EditValue)

    End Sub
    ''' <summary>
    ''' Ignores non-date values such as a cleared editor; a new day keeps the current end time of
    ''' day, so picking a day while the end is at 08:00 gives 08:00 on that day; the save is
    ''' unforced, so it is skipped while the flag is off.
    ''' </summary>
    Private Sub EndDateDateEdit_EditValueChanging(sender As Object, e As ChangingEventArgs) Handles EndDateDateEdit.EditValueChanging
        If Not IsDate(e.NewValue) Then Return
        RDdates.SetendDatenoUpdate(CDate(e.NewValue).Date + RDdates.ReportEndTime.TimeOfDay)
        _SerialHolder.Serialise()
    End Sub

    ''' <summary>
    ''' Joins the new time to the date part of the current end value, so choosing 17:30 keeps the
    ''' end's day and moves it to 17:30.
    ''' </summary>
    Private Sub EndTimeTimeEdit_EditValueChanging(sender As Object, e As ChangingEventArgs) Handles EndTimeTimeEdit.EditValueChanging
        If Not IsDate(e.NewValue) Then Return
        RDdates.SetendDatenoUpdate(RDdates.ReportEndTime.Date + CDate(e.NewValue).TimeOfDay)
        _SerialHolder.Serialise()
    End Sub
    ''' <summary>
    ''' Uses the same joining as the end handlers, applied to the start value.
    ''' </summary>
    Private Sub StartTimeTimeEdit_EditValueChanging(sender As Object, e As ChangingEventArgs) Handles StartTimeTimeEdit.EditValueChanging
        If Not IsDate(e.NewValue) Then Return
        RDdates.SetStartDatenoUpdate(RDdates.ReportStartDate.Date + CDate(e.NewValue).TimeOfDay)
        _SerialHolder.Serialise()
    End Sub
    Private Sub StartDateDateEdit_EditValueChanging(sender As Object, e As ChangingEventArgs) Handles StartDateDateEdit.EditValueChanging
        If Not IsDate(e.NewValue) Then Return
        RDdates.SetStartDatenoUpdate(CDate(e.NewValue).Date + RDdates.ReportStartDate.TimeOfDay)
        _SerialHolder.Serialise()
    End Sub
    ''' <summary>
    ''' Casts the binding source's object, which the constructor sets to a ReportDates before any
    ''' load.
    ''' </summary>
    Public ReadOnly Property RDdates As ReportDates
        Get
            Return CType(ReportDatesBindingSource.DataSource, ReportDates)
        End Get
    End Property
End Class
