Imports CR.Logging
Imports SULogic.FileClient

Namespace ParentApps.Application
''' <summary>
''' The file client an application embeds: receives its files from the Downstream server once per
''' ConnectandStart.
''' </summary>
Public Class ApplicationOnClientApp
    Inherits FileClientApp

    Public Sub Init(gp As IGrandParent, formlogger As IFormLogger, dinfo As DirectoryPathInfo)
        InitClient(gp, formlogger, Nothing, dinfo, Downstream())
    End Sub

    Public Sub ShutDownExternal()
        StopClient()
    End Sub
End Class
End Namespace
