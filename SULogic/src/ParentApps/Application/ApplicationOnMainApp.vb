Namespace ParentApps.Application
''' <summary>
''' The file client a site's main application embeds: receives its files from the Downstream
''' server once per ConnectandStart.
''' </summary>
Public Class ApplicationOnMainApp
    Inherits DownstreamClientApp
End Class
End Namespace
