Imports SULogic.FileClient
Imports SULogic.ParentApps
Imports SULogic.ProcessStarter

Namespace Progressbar
''' <summary>
''' The command line's upgrade with no window: Run receives the application's files like
''' frmProgress does and returns when the transfer has ended. Everything goes to UpgradeLogger.
''' </summary>
Public Class EmptyProgress
    Implements IGrandParent

    Private _args As StartupArguments
    ''' <summary>
    ''' Starts unset. Run blocks on it until AfterFinalShutdown sets it, which FileClientApp's
    ''' worker does in its Finally, so Run also returns after an exception.
    ''' </summary>
    Private _ended As New Threading.ManualResetEvent(False)

    Public Sub New(args As StartupArguments)
        _args = args
    End Sub

    Public Sub Run()
        Dim app As New ProgressbarApp
        ' No form logger and no DirectoryPathInfo are passed, so InitClient loads
        ' DirectoryPathInfo.Current when nothing has loaded it.
        app.Init(Me, Nothing, Nothing)
        app.ConnectandStart()
        _ended.WaitOne()
    End Sub

    Public ReadOnly Property IsUpgraderApp As Boolean Implements Logic.IUpgraderAppCore.IsUpgraderApp
        Get
            ' True makes an empty ApplicationName, as from a command line without arguments, ask
            ' for the Upgrader's own files.
            Return True
        End Get
    End Property

    Public ReadOnly Property ApplicationName As String Implements Logic.IUpgraderAppCore.ApplicationName
        Get
            Return _args.ApplicationName
        End Get
    End Property

    Public ReadOnly Property ServiceName As String Implements Logic.IUpgraderAppCore.ServiceName
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Nothing shows here, and EmptyProgress is not a Form, so ProgressbarApp.OnFailed shows no
    ''' message box and the failure only reaches the log.
    ''' </summary>
    Public ReadOnly Property Form As Form Implements CR.Logging.IFormLogger.Form
        Get
            Return Nothing
        End Get
    End Property

    Public Property AllowLog As Boolean Implements CR.Logging.IFormLogger.AllowLog

    Public Sub LogMessage(msg As String) Implements CR.Logging.IFormLogger.LogMessage
        Logging.UpgradeLogger.Inst.LogAlways(msg)
    End Sub

    Public Sub AfterFileDataReceived(filename As String, currenttotal As Long, totalsize As Long) Implements ClientParent.IParent.AfterFileDataReceived
    End Sub

    ''' <summary>
    ''' There is nothing to close here. Run waits for AfterFinalShutdown, which comes after this
    ''' call.
    ''' </summary>
    Public Sub Shutdown(wasfromBelow As Boolean) Implements IGrandParent.Shutdown
    End Sub

    Public Sub AfterFinalShutdown() Implements IGrandParent.AfterFinalShutdown
        _ended.Set()
    End Sub
End Class
End Namespace
