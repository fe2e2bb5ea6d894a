Imports CR.Logging
Imports SULogic.FileClient

Namespace ParentApps.ApplicationService
''' <summary>
''' The file client an application's Windows service embeds: receives the application's files from
''' the Downstream server once per ConnectandStart. With IS_TEST set when it starts, the files go
''' into the application's Test Directory Path wherever the server is.
''' </summary>
Public Class Client_in_ApplicationService
    Inherits FileClientApp

    Public Sub New(gp As IGrandParent)
        _gp = gp
    End Sub

    Public Sub Init(logger As ALogBase, formlogger As IFormLogger)
        InitClient(_gp, formlogger, logger, Nothing, Downstream())
    End Sub

    Public Overrides Sub ConnectandStart()
        _client.SetTestDirectory(AppName, IS_TEST)
        MyBase.ConnectandStart()
    End Sub

    Public Sub Stopme()
        StopClient()
    End Sub
End Class
End Namespace
