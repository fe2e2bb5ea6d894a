Namespace Sock
''' <summary>
''' Adds a reconnect interval, in seconds, to the client settings.
''' </summary>
Public Interface IClientRegularConnectSettings
    Inherits IClientSettings
    ''' <summary>
    ''' Connection will refresh every this many seconds
    ''' </summary>
    Property RegularConnectSeconds As Integer
   
End Interface


End Namespace
