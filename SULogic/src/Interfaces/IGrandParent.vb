Namespace FileClient
''' <summary>
''' What a client role (ParentApps) needs from the window or service hosting it: identity,
''' progress, log lines, and the two shutdown calls. Shutdown is asked for (wasfromBelow True when
''' the client itself asks); AfterFinalShutdown comes once the client has stopped.
''' </summary>
Public Interface IGrandParent
    Inherits ClientParent.IParent, Global.CodeEx.Logging.ICRLogger, CR.Logging.IFormLogger
    Sub Shutdown(wasfromBelow As Boolean)
    Sub AfterFinalShutdown()
End Interface
End Namespace
