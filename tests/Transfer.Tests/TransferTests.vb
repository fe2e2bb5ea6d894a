Imports System.IO
Imports System.Net.Sockets
Imports SULogic
Imports SULogic.ParentApps

''' <summary>
''' The file server and the client roles on 127.0.0.1, one test per job of the transfer issue, then
''' the rules and error paths they rest on.
''' </summary>
Public Class TransferTests

    Private Shared Function CanConnect(port As Integer) As Boolean
        Try
            Using c As New TcpClient()
                c.Connect("127.0.0.1", port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    <Fact>
    Public Sub TestServer_StartListens_StopEnds()
        Dim port = TestHost.FreePort()
        Dim srv = TestHost.StartServer(TestHost.Downstream(port), TestHost.Dinfo("Demo", TestHost.MakeSource(), TestHost.NewFolder()))
        Assert.True(CanConnect(port))
        srv.CloseandShutdown()
        Threading.Thread.Sleep(300)
        Assert.False(CanConnect(port))
    End Sub

    <Fact>
    Public Sub ApplicationOnClientAppAndOnMainApp_ReceiveEveryFileWhole()
        Dim src = TestHost.MakeSource()
        Dim di = TestHost.Dinfo("Demo", src, TestHost.NewFolder())
        Dim srv = TestHost.StartServer(TestHost.Downstream(TestHost.FreePort()), di)
        Try
            Dim h1 As New TestHost
            Dim a1 As New Application.ApplicationOnClientApp
            a1.Init(h1, Nothing, di)
            a1.ConnectandStart()
            Assert.True(h1.Ended.WaitOne(20000))
            TestHost.AssertSameFiles(src, di.DirectoryList(0).TestDirectoryPath)
            Assert.Equal(1, h1.ShutdownFromBelow)
            Dim last = h1.Progress.Last()
            Assert.Equal(last.Item3, last.Item2)
            Assert.Equal(71256L, last.Item3)

            di.Upgrader.TestDirectoryPath = TestHost.NewFolder()
            Dim h2 As New TestHost With {.AppName = ""}
            Dim a2 As New Application.ApplicationOnMainApp
            a2.Init(h2, Nothing, di)
            a2.ConnectandStart()
            Assert.True(h2.Ended.WaitOne(20000))
            TestHost.AssertSameFiles(src, di.Upgrader.TestDirectoryPath)
        Finally
            srv.CloseandShutdown()
        End Try
    End Sub

    <Fact>
    Public Sub ClientInApplicationService_RunAsTest_ReceivesIntoTestDirectory()
        Dim src = TestHost.MakeSource()
        Dim di = TestHost.Dinfo("CashTrax", src, TestHost.NewFolder())
        DirectoryPathInfo.Current = di
        Dim srv = TestHost.StartServer(TestHost.Downstream(TestHost.FreePort()), di)
        Try
            Dim h As New TestHost With {.AppName = "CashTrax", .IsUpgrader = False}
            Dim c As New ApplicationService.Client_in_ApplicationService(h)
            c.Init(Nothing, h)
            IS_TEST = True
            c.ConnectandStart()
            Assert.True(h.Ended.WaitOne(20000))
            c.Stopme()
            TestHost.AssertSameFiles(src, di.DirectoryList(0).TestDirectoryPath)
        Finally
            IS_TEST = False
            srv.CloseandShutdown()
        End Try
    End Sub

    <Fact>
    Public Sub CombinedUpgraderServerClient_FetchesUpstreamAndServesDownstream()
        Dim src = TestHost.MakeSource()
        Dim upstreamPort = TestHost.FreePort()
        Dim up = TestHost.StartServer(TestHost.Downstream(upstreamPort), TestHost.Dinfo("Demo", src, ""))
        ' The service's own settings: it keeps Demo in mid and serves it from there.
        Dim mid = TestHost.NewFolder()
        DirectoryPathInfo.Current = TestHost.Dinfo("Demo", mid, "")
        ClientUploadsettings.Current = New ClientUploadsettings With {.Port = upstreamPort, .IPAddress = "127.0.0.1", .Receivebuflen = 256, .RunServiceAsClient = True, .SecondsBetweenUploads = 60}
        ServerUploadSettings.Current = TestHost.Downstream(TestHost.FreePort())
        Dim hs As New TestHost With {.AppName = ""}
        Dim svc As New UpgraderService.CombinedUpgraderServerClient(hs)
        svc.Init(Nothing, Nothing)
        svc.ConnectandStart()
        Try
            Dim sw = Diagnostics.Stopwatch.StartNew()
            While Directory.GetFiles(mid).Length < 5 AndAlso sw.ElapsedMilliseconds < 20000
                Threading.Thread.Sleep(100)
            End While
            Threading.Thread.Sleep(500)
            TestHost.AssertSameFiles(src, mid)

            Dim site = TestHost.NewFolder()
            Dim h As New TestHost
            Dim a As New Application.ApplicationOnClientApp
            a.Init(h, Nothing, TestHost.Dinfo("Demo", TestHost.NewFolder(), site))
            a.ConnectandStart()
            Assert.True(h.Ended.WaitOne(20000))
            TestHost.AssertSameFiles(src, site)
        Finally
            svc.Stopme()
            up.CloseandShutdown()
        End Try
        Assert.True(hs.Ended.WaitOne(10000))
    End Sub

    <Fact>
    Public Sub CommandLine_WithNoWindow_Upgrades()
        Dim src = TestHost.MakeSource()
        Dim di = TestHost.Dinfo("Demo", src, TestHost.NewFolder())
        DirectoryPathInfo.Current = di
        Dim srv = TestHost.StartServer(TestHost.Downstream(TestHost.FreePort()), di)
        Try
            Dim args = ProcessStarter.StartupArguments.GetArguments({"Demo", "False", "x"}, Logging.UpgradeLogger.Inst)
            Assert.False(args.bshowdialog)
            Assert.Equal("Demo", args.ApplicationName)
            Dim p As New Progressbar.EmptyProgress(args)
            p.Run()
            TestHost.AssertSameFiles(src, di.DirectoryList(0).TestDirectoryPath)
        Finally
            srv.CloseandShutdown()
        End Try
    End Sub

    <Fact>
    Public Sub CommandLine_NoServerOrUnknownApplication_EndsWithAMessage()
        Dim di = TestHost.Dinfo("Demo", TestHost.MakeSource(), TestHost.NewFolder())
        DirectoryPathInfo.Current = di
        Dim port = TestHost.FreePort()
        ServerUploadSettings.Current = TestHost.Downstream(port)
        Dim p As New Progressbar.EmptyProgress(ProcessStarter.StartupArguments.GetArguments({"Demo", "False", "x"}, Nothing))
        p.Run()
        Assert.Contains("No connection to 127.0.0.1:" & port, TestHost.LogText())

        Dim srv = TestHost.StartServer(TestHost.Downstream(port), di)
        Dim known = TestHost.Dinfo("Nope", TestHost.NewFolder(), TestHost.NewFolder())
        DirectoryPathInfo.Current = known
        Try
            Dim p2 As New Progressbar.EmptyProgress(ProcessStarter.StartupArguments.GetArguments({"Nope", "False", "x"}, Nothing))
            p2.Run()
            Assert.Contains("Unknown application Nope", TestHost.LogText())
            Assert.Empty(Directory.GetFiles(known.DirectoryList(0).TestDirectoryPath))
        Finally
            srv.CloseandShutdown()
        End Try
    End Sub

    <Fact>
    Public Sub UpgradeServiceClient_ReceivesIntoItsTestDirectoryPath()
        Dim src = TestHost.MakeSource()
        Dim di = TestHost.Dinfo("CashTrax", src, TestHost.NewFolder())
        Dim srv = TestHost.StartServer(TestHost.Downstream(TestHost.FreePort()), di)
        Try
            Dim h As New TestHost With {.AppName = "CashTrax"}
            Dim c As New UpgraderService.PrirobexHomeupgraderSeviceClient
            c.Init(h, Nothing, di)
            Assert.Equal(src, c.FileClient.GetApplicationDirectory("CashTrax"))
            Dim chosen = TestHost.NewFolder()
            c.FileClient.TestDirectoryPath = chosen
            c.ConnectandStart()
            Assert.True(h.Ended.WaitOne(20000))
            TestHost.AssertSameFiles(src, chosen)
        Finally
            srv.CloseandShutdown()
        End Try
    End Sub

    ''' <summary>
    ''' Extensions and start names always filter; the after-first-upload list only once the
    ''' target holds files; a replaced file is kept in PreviousVersion.
    ''' </summary>
    <Fact>
    Public Sub Filters_FirstUpload_AndPreviousVersion()
        Dim src = TestHost.MakeSource()
        File.WriteAllText(Path.Combine(src, "notes.txt"), "x")
        File.WriteAllText(Path.Combine(src, "app.config"), "site")
        File.WriteAllText(Path.Combine(src, "Test.dll"), "t")
        Dim di = TestHost.Dinfo("Demo", src, TestHost.NewFolder())
        Dim app = di.DirectoryList(0)
        app.Extensions.AddRange({"dll", ".CONFIG"})
        app.ExclusionList.Add("test")
        app.AllExcludeFilesList.Add("C:\somewhere\app.config")
        Dim srv = TestHost.StartServer(TestHost.Downstream(TestHost.FreePort()), di)
        Try
            For i = 1 To 2
                If i = 2 Then
                    File.WriteAllText(Path.Combine(src, "app.config"), "new")
                    File.WriteAllBytes(Path.Combine(src, "f1.dll"), {9})
                End If
                Dim h As New TestHost
                Dim a As New Application.ApplicationOnClientApp
                a.Init(h, Nothing, di)
                a.ConnectandStart()
                Assert.True(h.Ended.WaitOne(20000))
            Next
            Dim got = Directory.GetFiles(app.TestDirectoryPath).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f)
            Assert.Equal({"app.config", "f0.dll", "f1.dll", "f1000.dll", "f255.dll", "f70000.dll"}, got)
            Assert.Equal("site", File.ReadAllText(Path.Combine(app.TestDirectoryPath, "app.config")))
            Assert.Equal({CByte(9)}, File.ReadAllBytes(Path.Combine(app.TestDirectoryPath, "f1.dll")))
            Assert.Equal(1, File.ReadAllBytes(Path.Combine(app.TestDirectoryPath, "PreviousVersion", "f1.dll")).Length)
        Finally
            srv.CloseandShutdown()
        End Try
    End Sub

    <Fact>
    Public Sub Stop_EndsAWaitingTransfer()
        Dim l As New TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Try
            Dim di = TestHost.Dinfo("Demo", TestHost.MakeSource(), TestHost.NewFolder())
            ServerUploadSettings.Current = TestHost.Downstream(CType(l.LocalEndpoint, Net.IPEndPoint).Port)
            Dim h As New TestHost
            Dim a As New Application.ApplicationOnClientApp
            a.Init(h, Nothing, di)
            a.ConnectandStart()
            Using s = l.AcceptSocket()
                Threading.Thread.Sleep(300)
                a.ShutDownExternal()
                Assert.True(h.Ended.WaitOne(5000))
            End Using
            Assert.Equal(0, h.ShutdownFromBelow)
        Finally
            l.Stop()
        End Try
    End Sub
End Class
