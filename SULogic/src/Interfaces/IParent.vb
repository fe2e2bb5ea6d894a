Namespace ClientParent
''' <summary>
''' The host's side of a file client: told after each received piece of a file.
''' </summary>
Public Interface IParent
    Inherits Logic.IUpgraderAppCore
    Sub AfterFileDataReceived(filename As String, currenttotal As Long, totalsize As Long)
End Interface
End Namespace
