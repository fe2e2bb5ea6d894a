Imports CR.Logging
Imports SULogic.FileClient

Namespace ParentApps.UpgraderService
''' <summary>
''' The upgrade service's work: with ClientUploadsettings.RunServiceAsClient it fetches every
''' managed application (the Upgrader's entry, then DirectoryList) from the Upstream server, again
''' every SecondsBetweenUploads; with ServerUploadSettings.RunServiceAsServer it serves them to site
''' clients with a FileServer on the Downstream settings.
''' </summary>
Public Class CombinedUpgraderServerClient
    Inherits CR.ThreadClasses.Safe2022Thread

    Private _gp As IGrandParent
    Private _upstream As ClientUploadsettings
    Private _downstream As ServerUploadSettings
    Private _client As New FileReceiver
    Private _server As New FileServer

    Public Sub New(gp As IGrandParent)
        _gp = gp
        UseSyncronousClose = False
    End Sub

    Public Sub Init(logger As ALogBase, formlogger As IFormLogger)
        ' Only the thread's own logger falls back to UpgradeLogger here. _client and _server get
        ' logger as it was passed, and FileServer.Init makes the same fallback itself.
        Me.Logger = If(logger, Logging.UpgradeLogger.Inst)
        ' Settings are loaded only when nothing has loaded them yet, so an earlier load of the
        ' shared Current is reused.
        If ClientUploadsettings.Current Is Nothing Then ClientUploadsettings.Deserialise()
        If ServerUploadSettings.Current Is Nothing Then ServerUploadSettings.Deserialise()
        _upstream = ClientUploadsettings.Current
        _downstream = ServerUploadSettings.Current
        _client.Init(_upstream, _gp, formlogger, logger, Nothing)
        _server.Init(Nothing, _gp, formlogger, logger)
    End Sub

    Protected Overrides ReadOnly Property Name As String
        Get
            Return "Combined Upgrader"
        End Get
    End Property

    Protected Overrides ReadOnly Property MSWaitTime As Integer
        Get
            ' This is the wait between rounds in milliseconds, never less than one second. A
            ' setting of 0 or below gives 1000, and 30 gives 30000.
            Return Math.Max(1, _upstream.SecondsBetweenUploads) * 1000
        End Get
    End Property

    Public Sub ConnectandStart()
        ' The two roles start independently of each other: server, client, both or neither,
        ' according to the two flags.
        If _downstream.RunServiceAsServer Then
            _server.ConnectandStart()
        Else
            _client.LogAlways("Downstream: not run as server to site clients (setting off)")
        End If
        If _upstream.RunServiceAsClient Then
            Start()
        Else
            _client.LogAlways("Upstream: not run as client to the cloud server (setting off)")
        End If
    End Sub

    Protected Overrides Sub ThreadFunctions()
        Dim dinfo = DirectoryPathInfo.Current
        If dinfo Is Nothing Then
            _client.LogAlways("Upstream: no application directory settings to fetch")
            Exit Sub
        End If
        ' The leading empty name stands for the Upgrader's entry. Only that name is asked for with
        ' isupgrader True.
        Dim names As New List(Of String) From {""}
        names.AddRange(dinfo.DirectoryList.Select(Function(d) d.ApplicationName))
        For Each appname In names
            ' Checked before each application, so a stop ends the round between transfers, while
            ' _client.Stopme ends the transfer under way.
            If _IsStoppedorShuttingDown Then Exit For
            _client.SetTestDirectory(appname)
            _client.ReceiveFiles(appname, appname = "")
        Next
    End Sub

    Protected Overrides Sub OnThreadfinish()
        MyBase.OnThreadfinish()
        ' The host learns here that the worker has ended.
        _gp.AfterFinalShutdown()
    End Sub

    Public Sub Stopme()
        _server.CloseandShutdown()
        If IsRunning Then
            Close()
            _client.Stopme()
        Else
            ' With no thread running, OnThreadfinish will not come, so the host is told directly.
            _gp.AfterFinalShutdown()
        End If
    End Sub
End Class
End Namespace
