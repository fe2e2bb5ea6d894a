Namespace Global.CodeEx.Logging
''' <summary>
''' The host identity as the logging side sees it. It sits in SULogic because it inherits
''' SULogic's IUpgraderAppCore; the form logging itself is CR.Logging.IFormLogger.
''' </summary>
Public Interface ICRLogger
    Inherits SULogic.Logic.IUpgraderAppCore
End Interface
End Namespace
