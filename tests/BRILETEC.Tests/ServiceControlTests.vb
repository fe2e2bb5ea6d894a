Imports BRILETEC

' ServiceControl: a start/stop bar for a named Windows service. Mono has no service control, so the
' control's own failure handling is what runs here.
Public Class ServiceControlTests

    ''' <summary>
    ''' A file logger that writes to the temp folder under the base name "briletec", with debug
    ''' logging off.
    ''' </summary>
    Public Class DayLog
        Inherits CR.Logging.FileLogger
        Public Overrides ReadOnly Property Directorypath As String
            Get
                Return IO.Path.GetTempPath()
            End Get
        End Property
        Public Overrides ReadOnly Property GetfileNameNoex As String
            Get
                Return "briletec"
            End Get
        End Property
        Public Overrides ReadOnly Property ShouldLogDebug As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Records what ServiceControl passes when it asks to open a log, instead of showing a form.
    ''' </summary>
    Private Class Opener
        Implements ServiceControl.ILogFormOpener
        Public Path As String
        Public Log As CR.Logging.ALogBase
        Public Sub OpenLoggingForm(spath As String, loggingclass As CR.Logging.ALogBase) Implements ServiceControl.ILogFormOpener.OpenLoggingForm
            Path = spath
            Log = loggingclass
        End Sub
    End Class

    <Fact>
    Public Sub ServiceControl_ReportsServiceNotFound_AndHandsTodaysLogToOpener()
        Using f As New Form, sc As New ServiceControl
            ' No service has this name, so every service call the control makes fails.
            sc.ServiceName = "BriletecNoSuchService"
            f.Controls.Add(sc)
            f.Show()
            ' Lets the control's Load run before the asserts.
            Application.DoEvents()
            ' Load ran refreshService: no service control answers, so both buttons are off.
            Assert.Equal("BriletecNoSuchService not found ", sc.barStatus.Text)
            Assert.False(sc.sbStart.Enabled)
            Assert.False(sc.sbStop.Enabled)
            ' Start with no service must leave the status as it was and must not throw.
            sc.sbStart.PerformClick()
            Assert.Equal("BriletecNoSuchService not found ", sc.barStatus.Text)

            Dim op As New Opener, log As New DayLog
            ' Clicking before any opener is set must do nothing and must not throw.
            sc.BarOpenTodayLog.PerformClick()
            Assert.Null(op.Path)
            sc.LogFormOpener = op
            sc.LoggingClass = log
            ' Once an opener and a logger are set, the open-log button is expected to be visible.
            Assert.Equal(DevExpress.XtraBars.BarItemVisibility.Always, sc.BarOpenTodayLog.Visibility)
            sc.BarOpenTodayLog.PerformClick()
            ' The opener gets the path that the logger's GetChangingFileName returns for now,
            ' along with the logger itself.
            Assert.Equal(log.GetChangingFileName(Now, ""), op.Path)
            Assert.Same(log, op.Log)
        End Using
    End Sub
End Class
