' Shows a Windows service's status in a bar, with start and stop buttons, and two buttons that
' open log files through a caller-supplied ILogFormOpener. refreshService reads the
' ServiceController's status and enables only the button that fits it. The _refreshfail and
' _startfail flags switch off further refreshes, and for _refreshfail the start and stop actions
' too, once a failure occurs; nothing here clears them. The log buttons need both LoggingClass and
' LogFormOpener set before a click does anything.
Imports System.ServiceProcess
Imports CR
Imports DevExpress.XtraBars

Public Class ServiceControl

#Region "fields"

    ''' <summary>
    ''' Created with no service name; ServiceName writes the name straight into this controller.
    ''' </summary>
    Dim _sc As New ServiceProcess.ServiceController
    ''' <summary>
    ''' Also blocks sbStart and sbStop clicks once set.
    ''' </summary>
    Dim _refreshfail As Boolean 'used to specify a refresh failure so it doesnt keep repeating the failure
    Dim _loggingClass As Logging.ALogBase
    Dim _startfail As Boolean
    Dim _LogFormOpener As ILogFormOpener

#End Region

    Public Sub New()

        InitializeComponent()
    End Sub

    Public Property ServiceName As String
        Get
            Return _sc.ServiceName
        End Get
        Set(value As String)
            ' Mono's ServiceController keeps the name and then throws NotImplementedException (no
            ' service control); refreshService then finds no service and says so.
            Try
                _sc.ServiceName = value
            Catch ex As NotImplementedException
            End Try
        End Set
    End Property

    Public Property LoggingClass As Logging.ALogBase
        Get
            Return _loggingClass
        End Get
        Set(value As Logging.ALogBase)
            _loggingClass = value
            ' The LogFormOpener setter also changes these two buttons, so the last of the two
            ' properties to be set decides whether they show.
            If _loggingClass Is Nothing Then
                BarOpenTodayLog.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
                BarOpenAny.Visibility = DevExpress.XtraBars.BarItemVisibility.Never

            Else
                BarOpenTodayLog.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
                BarOpenAny.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
            End If
        End Set
    End Property

    Public Sub refreshService()

        Try
            'do not refresh it has failed to start
            If _startfail Then Exit Sub

            If Not _refreshfail Then
                _sc.Refresh()

                ' Only Stopped enables Start and only Running enables Stop; pending or paused
                ' states disable both until a later refresh.
                Select Case _sc.Status
                    Case ServiceProcess.ServiceControllerStatus.Stopped
                        sbStop.Enabled = False
                        sbStart.Enabled = True
                    Case ServiceProcess.ServiceControllerStatus.Running
                        sbStart.Enabled = False
                        sbStop.Enabled = True
                    Case Else
                        sbStop.Enabled = False
                        sbStart.Enabled = False
                End Select

                barStatus.Text = _sc.DisplayName + " " + _sc.Status.ToString
            End If
        Catch ex As Exception
            ' Any failure, such as an unknown service name, leaves both buttons disabled, and
            ' later refreshService calls do nothing.
            _refreshfail = True
            sbStart.Enabled = False
            sbStop.Enabled = False
            barStatus.Text = _sc.ServiceName + " not found "
        End Try

    End Sub

    Private Sub ServiceControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If GreenFlag IsNot Nothing Then
            sbStart.ImageOptions.Image = GreenFlag
            sbStop.ImageOptions.Image = RedFlag
            BarOpenTodayLog.ImageOptions.Image = DocumentImage
            BarOpenAny.ImageOptions.Image = Document_SearchImage
        End If
        ' Sets the initial button states and status text when the control loads.
        refreshService()

    End Sub

    Private Sub sbStart_ItemClick(sender As Object, e As ItemClickEventArgs) Handles sbStart.ItemClick
        If Not _refreshfail Then
            Try
                ' The status text and buttons are not updated here; they change only when
                ' refreshService runs next.
                _sc.Start()
            Catch ex As Exception
                sbStart.Enabled = False
                sbStop.Enabled = False
                ' Makes every later refreshService call return at once, so the failure text stays
                ' in the status bar.
                _startfail = True
                barStatus.Text = ex.InnerException.Message
            End Try

        End If
    End Sub

    Private Sub sbStop_ItemClick(sender As Object, e As ItemClickEventArgs) Handles sbStop.ItemClick
        If Not _refreshfail Then
            Try
                _sc.Stop()
            Catch ex As Exception
                barStatus.Text = ex.Message
            End Try
        End If
    End Sub

#Region "View Log File"

    Private Sub BarOpenTodayLog_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarOpenTodayLog.ItemClick
        If LogFormOpener IsNot Nothing AndAlso _loggingClass IsNot Nothing Then
            ' Asks the logging class for the file path that goes with the current time.
            Dim spaths As String = _loggingClass.GetChangingFileName(Now, "")

            LogFormOpener.OpenLoggingForm(spaths, _loggingClass)
        End If
    End Sub

    Public Interface ILogFormOpener
        Sub OpenLoggingForm(ByVal spath As String, ByVal loggingclass As Logging.ALogBase)
    End Interface

    Public Property LogFormOpener As ILogFormOpener
        Get
            Return _LogFormOpener
        End Get
        Set(value As ILogFormOpener)
            _LogFormOpener = value
            If value Is Nothing Then
                BarOpenAny.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
                BarOpenTodayLog.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
            Else
                BarOpenAny.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
                BarOpenTodayLog.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
            End If

        End Set
    End Property

    Private Sub BarOpenAny_ItemClick_1(sender As Object, e As ItemClickEventArgs) Handles BarOpenAny.ItemClick
        If LogFormOpener IsNot Nothing AndAlso _loggingClass IsNot Nothing Then
            Dim spaths As String = _loggingClass.GetFilePathFromFileDialog()
            ' An empty path means no file was chosen, so nothing is opened.
            If spaths <> "" Then
                LogFormOpener.OpenLoggingForm(spaths, _loggingClass)
            End If
        End If
    End Sub

#End Region

    Public Enum Icons
        Flag_Green
        Flag_Red
        Document_Red__1_
        Document_Search
    End Enum

    ''' <summary>
    ''' Lets a caller set any of the four button images by name; unlisted values are ignored. Unlike
    ''' the image properties below, this also accepts Nothing.
    ''' </summary>
    Public Sub AddImage(ico As Icons, image As System.Drawing.Image)
        Select Case ico
            Case Icons.Flag_Green
                sbStart.ImageOptions.Image = image
            Case Icons.Flag_Red
                sbStop.ImageOptions.Image = image
            Case Icons.Document_Red__1_
                BarOpenTodayLog.ImageOptions.Image = image
            Case Icons.Document_Search
                BarOpenAny.ImageOptions.Image = image
            Case Else

        End Select

    End Sub

    Public Property GreenFlag As System.Drawing.Image
        Get
            Return sbStart.ImageOptions.Image
        End Get
        Set(value As System.Drawing.Image)
            ' Nothing is ignored, so an image cannot be cleared through these properties.
            If value IsNot Nothing Then
                sbStart.ImageOptions.Image = value
            End If
        End Set
    End Property

    Public Property RedFlag As System.Drawing.Image
        Get
            Return sbStop.ImageOptions.Image
        End Get
        Set(value As System.Drawing.Image)
            If value IsNot Nothing Then
                sbStop.ImageOptions.Image = value
            End If
        End Set
    End Property

    Public Property DocumentImage As System.Drawing.Image
        Get
            Return BarOpenTodayLog.ImageOptions.Image
        End Get
        Set(value As System.Drawing.Image)
            If value IsNot Nothing Then
                BarOpenTodayLog.ImageOptions.Image = value
            End If
        End Set
    End Property

    Public Property Document_SearchImage As System.Drawing.Image
        Get
            Return BarOpenAny.ImageOptions.Image
        End Get
        Set(value As System.Drawing.Image)
            If value IsNot Nothing Then
                BarOpenAny.ImageOptions.Image = value
            End If
        End Set
    End Property
End Class
