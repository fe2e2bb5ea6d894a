Imports System.IO
Imports System.Net.Sockets
Imports SULogic
Imports SULogic.ParentApps

''' <summary>
''' The client roles no window hosts here (command line with no window, the upgrade service client),
''' then the rules and error paths the transfers rest on; the windows' jobs are in FormsTests.
''' </summary>
Public Class TransferTests

    <Fact>
    Public Sub CommandLine_WithNoWindow_Upgrades()
        Dim src = TestHost.MakeSource()
        Dim di = TestHost.Dinfo("Demo", src, TestHost.NewFolder())
        ' The command-line path is given the directory settings through Current, not through a
        ' saved file.
        DirectoryPathInfo.Current = di
        Dim srv = TestHost.StartServer(TestHost.Downstream(TestHost.FreePort()), di)
        Try
            ' "False" as the second argument selects the path with no window, as the next assert
            ' confirms.
            Dim args = ProcessStarter.StartupArguments.GetArguments({"Demo", "False", "x"}, Logging.UpgradeLogger.Inst)
            Assert.False(args.bshowdialog)
            Assert.Equal("Demo", args.ApplicationName)
            Dim p As New Progressbar.EmptyProgress(args)
            ' AssertSameFiles follows Run directly, so the test expects Run to return only after
            ' the transfer ends.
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
        ' Nothing listens on this port yet, so the first run must fail to connect and log that
        ' port.
        Dim port = TestHost.FreePort()
        ServerUploadSettings.Current = TestHost.Downstream(port)
        Dim p As New Progressbar.EmptyProgress(ProcessStarter.StartupArguments.GetArguments({"Demo", "False", "x"}, Nothing))
        p.Run()
        Assert.Contains("No connection to 127.0.0.1:" & port, TestHost.LogText())

        ' The server now listens on the same port but only knows Demo. The client asks for Nope,
        ' which its own settings do list.
        Dim srv = TestHost.StartServer(TestHost.Downstream(port), di)
        Dim known = TestHost.Dinfo("Nope", TestHost.NewFolder(), TestHost.NewFolder())
        DirectoryPathInfo.Current = known
        Try
            Dim p2 As New Progressbar.EmptyProgress(ProcessStarter.StartupArguments.GetArguments({"Nope", "False", "x"}, Nothing))
            p2.Run()
            Assert.Contains("Unknown application Nope", TestHost.LogText())
            ' The unknown application ends the run with nothing written to the client's target
            ' folder.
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
            ' The client answers with the source folder from the settings it was given.
            Assert.Equal(src, c.FileClient.GetApplicationDirectory("CashTrax"))
            Dim chosen = TestHost.NewFolder()
            ' TestDirectoryPath is replaced after Init and before the start, so the files must
            ' land in chosen and not in the folder from Dinfo.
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
        ' One extension is given without a dot and one in upper case, and both still select files.
        ' notes.txt is dropped because txt is not listed, and Test.dll because of the start name
        ' "test".
        app.Extensions.AddRange({"dll", ".CONFIG"})
        app.ExclusionList.Add("test")
        ' Only the file name of this full path takes effect. app.config is copied on the first
        ' run, when the target is empty, and skipped on the second, so "site" stays.
        app.AllExcludeFilesList.Add("C:\somewhere\app.config")
        Dim srv = TestHost.StartServer(TestHost.Downstream(TestHost.FreePort()), di)
        Try
            ' Round 1 fills the empty target. Round 2 runs after the source has changed, with the
            ' target already holding files.
            For i = 1 To 2
                If i = 2 Then
                    File.WriteAllText(Path.Combine(src, "app.config"), "new")
                    ' f1.dll is replaced by one new byte, so the one random byte it held before
                    ' must turn up under PreviousVersion.
                    File.WriteAllBytes(Path.Combine(src, "f1.dll"), {9})
                End If
                Dim h As New TestHost
                Dim a As New Application.ApplicationOnClientApp
                a.Init(h, Nothing, di)
                a.ConnectandStart()
                Assert.True(h.Ended.WaitOne(20000))
            Next
            Dim got = Directory.GetFiles(app.TestDirectoryPath).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f)
            ' Five .dll files plus app.config. PreviousVersion is a folder, so GetFiles does not
            ' list it.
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
        ' A bare listener accepts the connection but never replies, so the client is left waiting
        ' mid-transfer.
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
                ' The stop comes from outside, so Ended must still fire and ShutdownFromBelow must
                ' stay 0.
                a.ShutDownExternal()
                Assert.True(h.Ended.WaitOne(5000))
            End Using
            Assert.Equal(0, h.ShutdownFromBelow)
        Finally
            l.Stop()
        End Try
    End Sub
End Class
