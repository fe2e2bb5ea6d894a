Imports TordeLix.Sock

Namespace Sock
''' <summary>
''' Implementers must also supply the address, ports, timeouts and reconnect interval from the
''' client chain.
''' </summary>
Public Interface ISMSSetting
    Inherits IClientRegularConnectSettings
    ''' <summary>
    ''' COM port number to use for SMS modem
    ''' </summary>
    Property SMSPortNo As Integer

    ''' <summary>
    ''' Number to use for the SMS centre. eg 0123456788
    ''' </summary>
    Property SMSCentreNo As String

    Property Password As String
    Property UserId As String
    ''' <summary>
    ''' Last index number sent. These are persistable.
    ''' </summary>
    Property CurrentSendingID As Int64
    
    ''' <summary>
    ''' Stores the current CurrentSendingID value.
    ''' </summary>
    Sub SaveSendingId()
End Interface

End Namespace
