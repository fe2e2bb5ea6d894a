Namespace ParentApps.Application
''' <summary>
''' The file client an application embeds: receives its files from the Downstream server once per
''' ConnectandStart.
''' </summary>
Public Class ApplicationOnClientApp
    Inherits DownstreamClientApp
End Class
End Namespace
