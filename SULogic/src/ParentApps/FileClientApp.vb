Imports CR.Logging
Imports SULogic.FileClient

Namespace ParentApps
''' <summary>
''' What the client roles share: on ConnectandStart a worker thread asks the server for the host's
''' application (IGrandParent.ApplicationName, "" with IsUpgraderApp for the Upgrader's own files)
''' and writes the files; the host hears AfterFileDataReceived while they arrive, Shutdown(True)
''' when the client is done by itself, and AfterFinalShutdown once the worker ends, also after a
''' stop from the host.
''' </summary>
Public MustInherit Class FileClientApp
    Protected _gp As IGrandParent
    Protected _client As New FileReceiver
    Private _th As Threading.Thread
    Private _stopping As Boolean

    Protected Sub InitClient(gp As IGrandParent, formlogger As IFormLogger, logger As ALogBase, dinfo As DirectoryPathInfo, settings As TordeLix.SycroSocket.ISettings, Optional alwaysTestDirectory As Boolean = False)
        _gp = gp
        If dinfo Is Nothing AndAlso DirectoryPathInfo.Current Is Nothing Then DirectoryPathInfo.Deserialise(False, False)
        _client.Init(settings, gp, formlogger, logger, dinfo)
        _client.SetTestDirectory(AppName, alwaysTestDirectory)
    End Sub

    ''' <summary>
    ''' The Downstream settings, loaded if nothing loaded them yet.
    ''' </summary>
    Protected Shared Function Downstream() As ServerUploadSettings
        If ServerUploadSettings.Current Is Nothing Then ServerUploadSettings.Deserialise()
        Return ServerUploadSettings.Current
    End Function

    Protected ReadOnly Property AppName As String
        Get
            Return If(_gp?.ApplicationName, "")
        End Get
    End Property

    Public Overridable Sub ConnectandStart()
        If _th IsNot Nothing AndAlso _th.IsAlive Then Exit Sub
        _stopping = False
        _th = New Threading.Thread(AddressOf Run) With {.IsBackground = True, .Name = Me.GetType().Name}
        _th.Start()
    End Sub

    Private Sub Run()
        Try
            Dim ok = _client.ReceiveFiles(AppName, _gp.IsUpgraderApp)
            If Not _stopping Then
                If Not ok Then OnFailed(_client.Message)
                _gp.Shutdown(True)
            End If
        Catch ex As Exception
            _client.LogException("upgrade", ex)
        Finally
            _gp.AfterFinalShutdown()
        End Try
    End Sub

    ''' <summary>
    ''' Called on the worker when the files did not all arrive; the message is already logged.
    ''' </summary>
    Protected Overridable Sub OnFailed(msg As String)
    End Sub

    ''' <summary>
    ''' Ends a running transfer; the worker then calls AfterFinalShutdown.
    ''' </summary>
    Protected Sub StopClient()
        _stopping = True
        _client.Stopme()
    End Sub
End Class
End Namespace
