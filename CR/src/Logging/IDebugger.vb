' Gives an object a settable ALogBase logger.
Namespace Logging
Public Interface IDebugger
    Property Logger As ALogBase
End Interface

End Namespace
