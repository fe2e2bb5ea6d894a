Imports CR.Logging
Imports SULogic.FileClient

Namespace ParentApps
''' <summary>
''' A client role a host embeds that receives the host's application from the Downstream server
''' once per ConnectandStart, and that the host can stop.
''' </summary>
Public MustInherit Class DownstreamClientApp
    Inherits FileClientApp

    Public Sub Init(gp As IGrandParent, formlogger As IFormLogger, dinfo As DirectoryPathInfo)
        InitClient(gp, formlogger, Nothing, dinfo, Downstream())
    End Sub

    Public Sub ShutDownExternal()
        StopClient()
    End Sub
End Class
End Namespace
