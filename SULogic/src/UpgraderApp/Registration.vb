Namespace Global.UpgraderApp.Registration
''' <summary>
''' What the registration server last said of this site's application group.
''' </summary>
Public Enum RegStatus
    NotKnown
    Registered
    NotRegistered
    ServerNotReachable
End Enum

''' <summary>
''' The application groups a site registers for.
''' </summary>
Public Enum ApplicationGroups
    RegistrationServiceClient
End Enum

''' <summary>
''' The host of a registration client: which group it asks for, and where each answer goes (the
''' status and the licence bytes as received, still encrypted).
''' </summary>
Public Interface IRegGrandparent
    Sub SetRegistrationStatus(regstatus As RegStatus, bas As CR.Bytes.ByteAppender)
    ReadOnly Property ApplicationGroup As ApplicationGroups
End Interface
End Namespace
