' Start-up plumbing for a Windows service that depends on SQL Server. WinServiceInit wires one
' logger into the service's EH, GarlaNoErrorHandler.Inst and the IWinServFunctions object. It then
' runs the startup sequence on a new thread: OnStartupRun, optionally InitFunctions, then
' ConnectFunctions and StartupComplete. WinServiceWithSqlInit overrides OnStartupRun to block that
' thread until SQL Server is reachable through the service's EH. Starting clears StopThread on
' GarlaNoErrorHandler.Inst and stopping sets it, which is what ends a pending SQL wait.
Imports CR
Imports CR.Logging
Imports SQLLib.Serv.Errors

Namespace Serv.Init
Public Class startupinfo
    Public Logger As ALogBase
    Public Serv As ServiceBase


    ''' <summary>
    ''' Pairs the logger with the service and gives the service's EH the same logger.
    ''' </summary>
    Public Sub New(logger As ALogBase, serv As ServiceBase)
        Me.Logger = logger
        Me.Serv = serv
        If serv IsNot Nothing Then
            serv.EH.Logger = logger
        End If
    End Sub

    Public Function GetCondata() As Connections.IConnectionData
        If Me.Serv IsNot Nothing Then
            Return Serv.DBDetails
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Nothing when DBDetails does not implement IConnectionDataIndexandSQLSVName.
    ''' </summary>
    Public ReadOnly Property DBConSQLSVName As Connections.IConnectionDataIndexandSQLSVName
        Get
            Return TryCast(Serv.DBDetails, Connections.IConnectionDataIndexandSQLSVName)
        End Get
    End Property

End Class
Public Class WinServiceInit
    Inherits LoggingClass

    Protected _startupinfo As startupinfo


    Protected WithEvents _WinServFunctions As IWinServFunctions
    Private _th As Threading.Thread
    Private _Service As ServiceProcess.ServiceBase


    Private _isclosing As Boolean
    Public Property Service As ServiceProcess.ServiceBase
        Get
            Return _Service
        End Get
        Set(value As ServiceProcess.ServiceBase)

            _Service = value
        End Set
    End Property

    Public Sub StopService()
        If _Service IsNot Nothing Then
            _Service.Stop()
        End If

    End Sub
    Public ReadOnly Property IsConnectedOrRunning As Boolean
        Get
            Return _WinServFunctions.IsConnectedOrRunning
        End Get
    End Property


    Public ReadOnly Property WinServiceFunctions As IWinServFunctions
        Get

            Return _WinServFunctions

        End Get

    End Property

    Public Sub New(Serv As ServiceBase, Logger As ALogBase, istart As IWinServFunctions, Optional Frm As CR.Logging.IFormLogger = Nothing)
        _startupinfo = New startupinfo(Logger, Serv)
        _WinServFunctions = istart
        Me.Logger = Logger
        If Frm IsNot Nothing AndAlso Logger IsNot Nothing Then
            Me.Logger.InitFormLogger(Frm)
        End If
        GarlaNoErrorHandler.Inst.Logger = Logger

        ' Gives istart a back-reference to this initialiser.
        istart.WinServiceInit = Me

        SetLogger()


        If Frm IsNot Nothing AndAlso Logger IsNot Nothing Then
            Logger.InitFormLogger(Frm)
        End If

    End Sub

    Public Sub Init()
        SetLogger()
        _WinServFunctions.InitFunctions()
    End Sub

    Public Sub StartServiceWithInit(Optional service As ServiceProcess.ServiceBase = Nothing)

        SetLogger()
        Me.Service = service
        ' A new start clears a stop request left by an earlier stop.
        GarlaNoErrorHandler.Inst.StopThread = False

        ' The thread argument True makes RunStartupFunctions run InitFunctions first;
        ' StartServicenoInit passes False instead.
        _th = New Threading.Thread(New Threading.ParameterizedThreadStart(AddressOf Me.RunStartupFunctions))
        _th.Start(True)
    End Sub


    Public Sub StartServicenoInit()
        'started from windows service start  first lets init and get the sqlserv running
        SetLogger()
        GarlaNoErrorHandler.Inst.StopThread = False
        _th = New Threading.Thread(New Threading.ParameterizedThreadStart(AddressOf Me.RunStartupFunctions))
        _th.Start(False)

    End Sub

    Protected Overridable Sub OnStartupRun()

    End Sub


    ''' <summary>
    ''' Keeps the IWinServFunctions object's logger in step with this one when that object is a
    ''' LoggingClass; other implementations are left alone.
    ''' </summary>
    Private Sub SetLogger()
        Dim lgc = TryCast(_WinServFunctions, LoggingClass)
        If lgc IsNot Nothing Then

            lgc.Logger = Logger
        End If
    End Sub


    ''' <summary>
    ''' balsoinit arrives as Object because ParameterizedThreadStart passes a single argument of
    ''' that type.
    ''' </summary>
    Public Sub RunStartupFunctions(ByVal balsoinit As Object)

        Try


            OnStartupRun()


            If _WinServFunctions IsNot Nothing Then
                If CBool(balsoinit) Then
                    _WinServFunctions.InitFunctions()
                    SetLogger()
                    LogInDebug("Init functions complete")

                End If

                _WinServFunctions.ConnectFunctions()
                LogInDebug("Connect functions complete")
                _WinServFunctions.StartupComplete()
                _WinServFunctions.IsStarting = False
                LogInDebug("Startup functions complete")
            Else
                LogAlways("No Startup functions set")
            End If
        Catch tha As Threading.ThreadAbortException


        Finally

            ' Runs whatever happened above, so IsStarting ends False even when a step throws. A
            ' ThreadAbortException is caught and ignored, while any other exception still leaves
            ' the thread after this block.
            If _WinServFunctions IsNot Nothing Then
                _WinServFunctions.IsStarting = False

            End If
            LogInDebug("finished run startup functions")

        End Try

    End Sub

    ''' <summary>
    ''' Stops the functions first, then sets StopThread so that any SQL service wait still running
    ''' on the startup thread exits at its next check.
    ''' </summary>
    Public Sub StopMe()

        _isclosing = True
        _WinServFunctions.StopMe()


        GarlaNoErrorHandler.Inst.StopThread = True
        _isclosing = False
    End Sub


    ''' <summary>
    ''' A stop raised by the functions object ends pending SQL waits in the same way.
    ''' </summary>
    Private Sub _WinServFunctions_OnStop() Handles _WinServFunctions.OnStop
        GarlaNoErrorHandler.Inst.StopThread = True
    End Sub

End Class

Public Class WinServiceWithSqlInit
    Inherits WinServiceInit


    Private _sch As SQLServTester    ' service check to establish sql service is started

    Public Sub New(Serv As ServiceBase, Logger As ALogBase, istart As IWinServFunctions, Optional Frm As CR.Logging.IFormLogger = Nothing)
        MyBase.new(Serv, Logger, istart, Frm)
        ' Turns on service checking in Serv.EH and hands it the connection details, which also
        ' creates its service controller when the name is usable.
        Serv.EH.StopAllOnSQLFail = True
        Serv.EH.IDBConSQLSVName = _startupinfo.DBConSQLSVName

    End Sub


    Protected Overridable ReadOnly Property SQLServiceName As String
        Get
            Dim dbdet = TryCast(_startupinfo.GetCondata(), Connections.IConnectionDataIndexandSQLSVName)
            If dbdet IsNot Nothing Then ' should have user info on sq server
                Return dbdet.SQLServiceName

            End If
            ' Default service name of a SQL Server Express instance, used when the connection data
            ' does not implement IConnectionDataIndexandSQLSVName.
            Return "MSSQL$SQLEXPRESS"
        End Get
    End Property

    Protected Overrides Sub OnStartupRun()

        ' An empty configured name skips the SQL wait entirely.
        If SQLServiceName <> "" Then
            Dim sch = New SQLServTester(SQLServiceName, _startupinfo.Logger)
            sch.Logger = Logger
            ' Blocks the startup thread until SQL Server is reachable or a stop is requested, so
            ' ConnectFunctions runs only afterwards.
            _startupinfo.Serv.EH.WaitFORSQlOnConnectonfailOrStartUp()

            Threading.Thread.Sleep(300)
        End If

    End Sub

End Class

End Namespace
