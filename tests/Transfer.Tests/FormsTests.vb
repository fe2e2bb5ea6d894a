Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports SULogic

''' <summary>
''' The jobs through the program's own windows, with the settings in a fresh folder (the registry
''' value the program reads) and servers on free ports of 127.0.0.1.
''' </summary>
Public Class FormsTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance of the class for each test, so each test gets its own settings
    ''' folder.
    ''' </summary>
    Private ReadOnly _dir As String = TestHost.NewFolder()
    Private ReadOnly _old As String

    ''' <summary>
    ''' The registry value is remembered before it is pointed at the fresh folder, and Dispose
    ''' writes the remembered value back.
    ''' </summary>
    Public Sub New()
        Dim reg As New UpgraderApp.Reg
        _old = reg.UpgraderSettingsPath
        reg.UpgraderSettingsPath = _dir
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim reg As New UpgraderApp.Reg
        reg.UpgraderSettingsPath = _old
        ' Clearing the shared Current objects keeps settings loaded in one test from being reused
        ' by the next.
        DirectoryPathInfo.Current = Nothing
        ServerUploadSettings.Current = Nothing
        ClientUploadsettings.Current = Nothing
    End Sub

    ''' <summary>
    ''' Saves the Downstream settings and the directory settings the windows load.
    ''' </summary>
    Private Shared Sub Save(down As ServerUploadSettings, di As DirectoryPathInfo)
        ' Serialise reports failure as text, so comparing with "" turns a failed save into a
        ' failed test instead of a silent one.
        Assert.Equal("", down.Serialise())
        Dim serr = ""
        di.Serialise(serr)
        Assert.Equal("", serr)
    End Sub

    Private Shared Sub Click(f As Form, item As String)
        ' The bar items are looked up by name, public or not, and clicked late-bound. A wrong name
        ' gives Nothing from GetProperty, so GetValue throws.
        Dim it As Object = f.GetType().GetProperty(item, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(f)
        it.PerformClick()
    End Sub

    Private Shared Function Lines(f As Form) As String
        ' Find searches nested controls, and taking index 0 throws if the form has no ListBox1.
        Dim lb = CType(f.Controls.Find("ListBox1", True)(0), ListBox)
        Return String.Join(vbLf, lb.Items.Cast(Of Object))
    End Function

    ''' <summary>
    ''' Pumps the windows' messages until the condition holds (at most 20 s).
    ''' </summary>
    Private Shared Function WaitFor(cond As Func(Of Boolean)) As Boolean
        Dim sw = Diagnostics.Stopwatch.StartNew()
        ' The condition is tested before pumping, so one that is already true returns at once.
        ' DoEvents lets the shown windows handle their queued messages while the test thread
        ' waits.
        While Not cond() AndAlso sw.ElapsedMilliseconds < 20000
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        ' The condition is checked once more, so it still counts if it became true just as the 20
        ' s ran out.
        Return cond()
    End Function

    <Fact>
    Public Sub TestServer_StartListens_StopAndExitEnd()
        Dim port = TestHost.FreePort()
        Save(TestHost.Downstream(port), TestHost.Dinfo("Demo", TestHost.MakeSource(), ""))
        Dim f As New Upgrader.frmServerTest
        f.Show()
        Click(f, "barStart")
        Assert.True(WaitFor(Function() TestHost.CanConnect(port)))
        ' A second Start while the server is listening only adds a line to the list; the port
        ' stays open.
        Click(f, "barStart")
        Assert.Contains("already listening", Lines(f))
        Click(f, "barStop")
        Assert.True(WaitFor(Function() Not TestHost.CanConnect(port)))
        Click(f, "barStart")
        Assert.True(WaitFor(Function() TestHost.CanConnect(port)))
        ' Exit both stops the listener and disposes the window, and both are checked.
        Click(f, "barexit")
        Assert.True(WaitFor(Function() Not TestHost.CanConnect(port)))
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub ApplicationWindows_ReceiveFromTestServer_ListShowsProgress()
        Dim src = TestHost.MakeSource()
        Dim dst = TestHost.NewFolder()
        Save(TestHost.Downstream(TestHost.FreePort()), TestHost.Dinfo("Demo", src, dst))
        Dim srv As New Upgrader.frmServerTest
        srv.Show()
        Click(srv, "barStart")
        Try
            For Each f As Form In {New Upgrader.frmApplicationOnClientApp, New Upgrader.frmApplicationOnMainApp}
                ' The target is emptied before each window, so AssertSameFiles sees only what that
                ' window received.
                For Each old In Directory.GetFiles(dst)
                    File.Delete(old)
                Next
                f.Show()
                Click(f, "barStart")
                ' 71256 is the sum of the five source sizes: 0 + 1 + 255 + 1000 + 70000.
                Assert.True(WaitFor(Function() Lines(f).Contains("received 5 files, 71256 bytes")), Lines(f))
                Assert.Contains("wrote " & Path.Combine(dst, "f70000.dll"), Lines(f))
                TestHost.AssertSameFiles(src, dst)
                Click(f, "barexit")
            Next
            ' The server window's list keeps a line for each file it sent, including the
            ' 70000-byte one.
            Assert.Contains("sent f70000.dll 70000 bytes", Lines(srv))
        Finally
            Click(srv, "barexit")
        End Try
    End Sub

    <Fact>
    Public Sub ClientInApplicationService_RunAsTest()
        Dim src = TestHost.MakeSource()
        Dim di = TestHost.Dinfo("CashTrax", src, TestHost.NewFolder())
        Save(TestHost.Downstream(TestHost.FreePort()), di)
        Dim srv = TestHost.StartServer(ServerUploadSettings.Current, di)
        Dim f As New Upgrader.frmClient_in_ApplicationService
        Try
            f.Show()
            Click(f, "barTest")
            Assert.True(WaitFor(Function() Lines(f).Contains("received 5 files")), Lines(f))
            TestHost.AssertSameFiles(src, di.DirectoryList(0).TestDirectoryPath)
            Click(f, "barexit")
        Finally
            ' IS_TEST is shared state, and it is reset even when the test fails so later tests
            ' start with it False.
            IS_TEST = False
            srv.CloseandShutdown()
        End Try
    End Sub

    <Fact>
    Public Sub CombinedUpgraderServerClient_FetchesUpstreamAndServesDownstream()
        Dim src = TestHost.MakeSource()
        Dim upPort = TestHost.FreePort()
        ' The upstream server on upPort serves src. The window fetches into mid and then serves
        ' mid on the downstream port.
        Dim up = TestHost.StartServer(TestHost.Downstream(upPort), TestHost.Dinfo("Demo", src, ""))
        Dim mid = TestHost.NewFolder()
        Dim down = TestHost.Downstream(TestHost.FreePort())
        Save(down, TestHost.Dinfo("Demo", mid, ""))
        ' Clearing Current first means nothing cached from earlier tests stands in for the client
        ' settings saved next.
        ClientUploadsettings.Current = Nothing
        Assert.Equal("", New ClientUploadsettings With {.Port = upPort, .IPAddress = "127.0.0.1", .RunServiceAsClient = True}.Serialise())
        Dim f As New Upgrader.frmClientServiceTest
        Try
            f.Show()
            Click(f, "barStart")
            Assert.True(WaitFor(Function() Lines(f).Contains("received 5 files")), Lines(f))
            TestHost.AssertSameFiles(src, mid)

            Dim site = TestHost.NewFolder()
            Dim h As New TestHost
            Dim a As New ParentApps.Application.ApplicationOnClientApp
            ' The client connects to the port in ServerUploadSettings.Current, so it is pointed at
            ' down. Files reaching site can therefore only have come through the window's own
            ' server.
            ServerUploadSettings.Current = down
            a.Init(h, Nothing, TestHost.Dinfo("Demo", TestHost.NewFolder(), site))
            a.ConnectandStart()
            ' WaitOne(0) polls without blocking, so WaitFor keeps pumping the messages of the
            ' window that is serving.
            Assert.True(WaitFor(Function() h.Ended.WaitOne(0)))
            TestHost.AssertSameFiles(src, site)
            Click(f, "barexit")
        Finally
            up.CloseandShutdown()
        End Try
    End Sub

    ''' <summary>
    ''' The server waits a little after each file, so the window is seen while the files arrive.
    ''' </summary>
    Private Class SlowParent
        Implements ClientParent.IParent
        ''' <summary>
        ''' These members keep their defaults; only the pause in AfterFileDataReceived matters here.
        ''' </summary>
        Public ReadOnly Property IsUpgraderApp As Boolean Implements Logic.IUpgraderAppCore.IsUpgraderApp
        Public ReadOnly Property ApplicationName As String Implements Logic.IUpgraderAppCore.ApplicationName
        Public ReadOnly Property ServiceName As String Implements Logic.IUpgraderAppCore.ServiceName
        Public Sub AfterFileDataReceived(filename As String, currenttotal As Long, totalsize As Long) Implements ClientParent.IParent.AfterFileDataReceived
            Threading.Thread.Sleep(150)
        End Sub
    End Class

    ''' <summary>
    ''' Runs the command line's window path for appname, answering the notice and any message box,
    ''' and returns what was seen: "notice", "progress", each message box's caption, and the bar and file
    ''' label as the progress window closed.
    ''' </summary>
    Private Shared Function ShowProgress(appname As String) As List(Of String)
        Dim seen As New List(Of String)
        ' A Forms Timer ticks on the UI thread, so it still runs while ShowProgress sits in the
        ' modal loops of its dialogs.
        Dim t As New Timer With {.Interval = 20}
        AddHandler t.Tick, Sub()
                               For Each f In Application.OpenForms.Cast(Of Form).ToList()
                                   If TypeOf f Is Upgrader.frmProgress Then
                                       ' The progress window is recorded once. Its FormClosing
                                       ' handler reads the bar and the file label at closing time,
                                       ' which gives their final state.
                                       If seen.Contains("progress") Then Continue For
                                       seen.Add("progress")
                                       AddHandler f.FormClosing, Sub()
                                                                     Dim bar = CType(f.Controls.Find("ProgressBar1", True)(0), ProgressBar)
                                                                     seen.Add(bar.Value & "/" & bar.Maximum & " " & f.Controls.Find("lbfileName", True)(0).Text)
                                                                 End Sub
                                   ElseIf f.Visible AndAlso f.Modal Then
                                       seen.Add(If(TypeOf f Is Upgrader.frmMessageBox, "notice", f.Text))
                                       f.DialogResult = DialogResult.OK
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            ' The second argument "True" asks for the window path; TransferTests passes "False"
            ' for the path with no window.
            Call New Upgrader.ProgressShower().ShowProgress(ProcessStarter.StartupArguments.GetArguments({appname, "True", "x"}, Nothing), False)
        Finally
            ' The timer is stopped even on failure so it cannot go on answering forms in later
            ' tests.
            t.Stop()
        End Try
        Return seen
    End Function

    <Fact>
    Public Sub CommandLine_WithWindow_NoticeThenProgressWhichClosesAtTheEnd_OrAMessage()
        Dim src = TestHost.MakeSource()
        Dim di = TestHost.Dinfo("Demo", src, TestHost.NewFolder())
        Save(TestHost.Downstream(TestHost.FreePort()), di)
        Dim srv = TestHost.StartServer(ServerUploadSettings.Current, di, New SlowParent)
        DirectoryPathInfo.Current = Nothing
        Try
            ' A full run closes the progress window with the bar at its maximum, 100/100, and the
            ' last file's name on the label.
            Assert.Equal({"notice", "progress", "100/100 Uploading f70000.dll"}, ShowProgress("Demo"))
            TestHost.AssertSameFiles(src, di.DirectoryList(0).TestDirectoryPath)
            ' An application absent from the settings brings a message box captioned with its
            ' name. The bar is left at 0 and the label at its default.
            Assert.Equal({"notice", "progress", "Upgrading AnalyseMe", "0/100 File Name"}, ShowProgress("AnalyseMe"))
        Finally
            srv.CloseandShutdown()
        End Try
    End Sub
End Class
