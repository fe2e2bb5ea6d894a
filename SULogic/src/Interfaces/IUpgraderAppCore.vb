Namespace Logic
''' <summary>
''' Who hosts a file client: the application (and its Windows service) it upgrades, and whether
''' the host is the Upgrader itself.
''' </summary>
Public Interface IUpgraderAppCore
    ReadOnly Property IsUpgraderApp As Boolean
    ReadOnly Property ApplicationName As String
    ReadOnly Property ServiceName As String
End Interface
End Namespace
