Imports SULogic.FileClient

Namespace ParentApps.UpgraderService
''' <summary>
''' A client of the upgrade service for the host's application: receives its files from the
''' Downstream server once per ConnectandStart, through FileClient (whose TestDirectoryPath the
''' host may change after Init).
''' </summary>
Public Class PrirobexHomeupgraderSeviceClient
    Inherits DownstreamClientApp

    Public ReadOnly Property FileClient As FileReceiver
        Get
            Return _client
        End Get
    End Property
End Class
End Namespace
