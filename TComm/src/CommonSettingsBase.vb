''' <summary>
''' Supplies defaults for the common settings: a 10000 ms timeout and a 20000-byte receive buffer,
''' while each subclass provides Name.
''' </summary>
Public MustInherit Class CommonSettingsBase : Implements TordeLix.Common.ICommonSettings

    Public Property TimeoutMS As Integer = 10000 Implements TordeLix.Common.ICommonSettings.TimeoutMS

    Public Property ReceiveBuffLen As Integer = 20000 Implements TordeLix.Common.ICommonSettings.ReceiveBuffLen

    Public MustOverride Property Name As String Implements TordeLix.Common.ICommonSettings.Name

End Class
