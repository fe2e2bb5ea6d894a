' Central handler for exceptions raised by SQL work. Each exception is logged through LoggingClass
' unless the same message keeps repeating, and SqlExceptions are passed to a nested
' ServiceChecker. When the message shows SQL Server is unreachable, WaitForservice polls the
' Windows service named in IDBConSQLSVName, or the IConnectionTester when there is no service
' controller, until it is running; other threads block on a shared ManualResetEvent until that
' check ends. Any other SqlException is rethrown when HANDLE_ERRORS_IN_RELEASE is False.
' StopThread ends a running check, and SqlExecutedOK or ConnectionOpenOK reset the repeat counter.
Imports CR.Logging
Imports CR.Connections
Imports System.Data.SqlClient
Imports System.Threading

Namespace Serv.Errors
Public Class GarlaNoErrorHandler
    Inherits LoggingClass

    Public Interface IConnectionTester

        Function TestConnection(ByRef serr As String) As Boolean

    End Interface

    ''' <summary>
    ''' Tracks the last error message and how many times in a row it has arrived, so that a
    ''' repeating identical error stops being logged.
    ''' </summary>
    Private Class LastErrsring

        Private _lastErr As String = ""
        Private _count As Integer
        ''' <summary>
        ''' The count starts at 1 here, and HandleException then Adds the same message, making it 2.
        ''' A fresh tracker therefore logs the first seven occurrences and suppresses from the
        ''' eighth, when the count reaches 9 (greater than 8).
        ''' </summary>
        Public Sub New(lastErr As String)
            _lastErr = lastErr
            _count += 1

        End Sub

        Public Sub Add(err As String, ByRef shouldlog As Boolean)

            ' A different message restarts the count at 0, so it is logged nine times (counts 0 to
            ' 8) before suppression. The same holds after clear, since the stored message is then
            ' empty.
            If err = _lastErr Then
                _count += 1

            Else
                _lastErr = err
                _count = 0
            End If

            If _count > 8 Then
                shouldlog = False
                Exit Sub
            End If

            shouldlog = True

        End Sub

        Public ReadOnly Property LastErr As String
            Get
                Return _lastErr
            End Get
        End Property

        ''' <summary>
        ''' Becomes False after clear, which SqlExecutedOK and ConnectionOpenOK call.
        ''' </summary>
        Public ReadOnly Property HaseErrors As Boolean
            Get
                Return _lastErr <> ""
            End Get
        End Property

        Public Sub clear()
            _count = 0
            _lastErr = ""

        End Sub

    End Class


    Private _lasterr As LastErrsring
    Private _sb As IConnectionTester
    Private _IsServiceStopped As Boolean = False
    Public Const HANDLE_ERRS_IN_DEBUG As Boolean = False
    Private _HANDLE_ERRORS_IN_RELEASE As Boolean
    ''' <summary>
    ''' Built with the protected constructor, so this shared instance has no IConnectionTester until
    ''' SetSb supplies one. The ServiceChecker calls that tester whenever it has no service
    ''' controller.
    ''' </summary>
    Private Shared _inst As New GarlaNoErrorHandler

    Public Property HANDLE_ERRORS_IN_RELEASE As Boolean
        Get
            Return _HANDLE_ERRORS_IN_RELEASE
        End Get
        Set(value As Boolean)
            _HANDLE_ERRORS_IN_RELEASE = value
        End Set
    End Property


    ''' <summary>
    ''' Alias for ServiceChecker.RunServiceCheck; when it is False, WaitForservice returns True at
    ''' once without waiting.
    ''' </summary>
    Public Property StopAllOnSQLFail As Boolean
        Get
            Return _ServiceChecker.RunServiceCheck
        End Get
        Set(value As Boolean)
            _ServiceChecker.RunServiceCheck = value

        End Set
    End Property

    Public Shared ReadOnly Property Inst As GarlaNoErrorHandler
        Get
            If _inst Is Nothing Then

                _inst = New GarlaNoErrorHandler
            End If
            Return _inst
        End Get
    End Property

    Public Sub New(sb As IConnectionTester)
        HANDLE_ERRORS_IN_RELEASE = True

        _sb = sb
        _ServiceChecker = New ServiceChecker(Me)
    End Sub

    Protected Sub New()
        HANDLE_ERRORS_IN_RELEASE = True

        _ServiceChecker = New ServiceChecker(Me)
    End Sub

    Public Property IDBConSQLSVName As IConnectionDataIndexandSQLSVName
        Get
            Return _ServiceChecker.IDBConSQLSVName
        End Get
        Set(value As IConnectionDataIndexandSQLSVName)
            ' Assigning the details also runs CheckServiceExits, which creates the service
            ' controller when the name is usable, and the next line switches service checking on.
            _ServiceChecker.IDBConSQLSVName = value
            _ServiceChecker.RunServiceCheck = True
        End Set
    End Property

    Public ReadOnly Property LastErrorMessage As String
        Get
            If _lasterr IsNot Nothing Then
                Return _lasterr.LastErr
            Else
                Return ""
            End If
        End Get
    End Property

    Public Sub SetSb(Sb As IConnectionTester)
        _sb = Sb
    End Sub

    ''' <summary>
    ''' If HandleSqlException rethrows, control leaves this method before the logging step, so a
    ''' rethrown SqlException is not logged here.
    ''' </summary>
    Public Overridable Sub HandleException(ByVal preamble As String, ByVal ex As Exception, Optional ByVal backcompat As Boolean = False)

        If _lasterr Is Nothing Then

            ' The tracker is created on the first exception and kept for the handler's lifetime.
            _lasterr = New LastErrsring(ex.Message)

        End If

        Dim shouldlog As Boolean
        _lasterr.Add(ex.Message, shouldlog)

        Dim sqlx = TryCast(ex, SqlException)

        If sqlx IsNot Nothing Then

            HandleSqlException(sqlx)


        End If

        If shouldlog Then
            LogException(preamble, ex)

        End If

    End Sub

    Public Function ShouldHandleErrors() As Boolean
        Return HANDLE_ERRORS_IN_RELEASE

    End Function

    Class ServiceChecker

        Private _IDBConSQLSVName As IConnectionDataIndexandSQLSVName
        Private _rewaitConnect As ManualResetEvent
        Private ReadOnly _rewaitLock As New Object
        Private _sc As System.ServiceProcess.ServiceController
        Private _runstop As Boolean


        Private _RunServiceCheck As Boolean

        Public Property RunServiceCheck As Boolean
            Get
                Return _RunServiceCheck
            End Get
            Set(value As Boolean)
                _RunServiceCheck = value
            End Set
        End Property

        Public Property IsServiceStopped As Boolean = False

        Private _parent As GarlaNoErrorHandler
        Public Sub New(parent As GarlaNoErrorHandler)
            _parent = parent

        End Sub

        ''' <summary>
        ''' WaitOne(0) reads the event without blocking. If a check is in progress (event unset),
        ''' the caller blocks until it ends and gets False. With no event yet, or one already set,
        ''' the caller gets True.
        ''' </summary>
        Public Function Waitonevent() As Boolean
            If _rewaitConnect IsNot Nothing Then
                Dim wasSet = _rewaitConnect.WaitOne(0)
                If wasSet = False Then
                    _rewaitConnect.WaitOne()


                End If
                Return wasSet
            End If
            Return True

        End Function

        Public Property IDBConSQLSVName As IConnectionDataIndexandSQLSVName
            Get
                Return _IDBConSQLSVName
            End Get
            Set(value As IConnectionDataIndexandSQLSVName)
                _IDBConSQLSVName = value

                CheckServiceExits()


            End Set
        End Property

        ''' <summary>
        ''' Returns True only when a service name is configured and Refresh on its controller
        ''' succeeds. A controller that throws is disposed and cleared, so WaitForservice uses the
        ''' connection tester instead.
        ''' </summary>
        Public Function CheckServiceExits() As Boolean
            If _IDBConSQLSVName IsNot Nothing Then
                Dim str = _IDBConSQLSVName.SQLServiceName
                If str = "" Then
                    Return False
                End If

                If _sc Is Nothing Then

                    _sc = New System.ServiceProcess.ServiceController(str)

                End If
                Try
                    _sc.Refresh()
                    Return True
                Catch ex As Exception
                    _sc.Dispose()
                    _sc = Nothing
                    Return False
                End Try
            Else
                Return False

            End If

        End Function

        Private Sub WaitForMe()

            ' Sleeps 101 times for 100 ms, about ten seconds, checking _runstop after each sleep
            ' so that a stop request cuts the wait short.
            For index = 0 To 100 '10 seconds
                Threading.Thread.Sleep(100)
                If _runstop Then
                    Exit For
                End If
            Next
        End Sub


        Public Overridable Function WaitForservice() As Boolean
            If RunServiceCheck = False Then
                Return True

            End If
            ' A StopThread request made before this call ends it at once.
            If _runstop Then Return False
            IsServiceStopped = True
            Dim rewait As ManualResetEvent = Nothing
            ' The lock makes one caller the checker. An unset event means another thread is
            ' already checking, so this caller waits on it and returns True. A set event is reset,
            ' and a missing one is created unset, so later callers block until this check ends.
            SyncLock _rewaitLock
                If _rewaitConnect IsNot Nothing Then
                    If _rewaitConnect.WaitOne(0) = False Then
                        rewait = _rewaitConnect
                    Else
                        _rewaitConnect.Reset()
                    End If
                Else

                    _rewaitConnect = New ManualResetEvent(False)

                End If
            End SyncLock
            If rewait IsNot Nothing Then
                rewait.WaitOne()
                Return True
            End If
            _parent.LogInDebug("Service Checker start checking service")

            Do

                If _sc IsNot Nothing Then

                    Try


                        _sc.Refresh()

                        If _sc.Status = ServiceProcess.ServiceControllerStatus.Running Then
                            ' Setting the event releases every thread blocked in Waitonevent or in
                            ' the wait above.
                            _rewaitConnect.Set()
                            Thread.Sleep(100)
                            IsServiceStopped = False
                            _parent.LogInDebug("Service Checker service is running")
                            Return True
                        End If
                    Catch ex As Exception
                        ' A controller that throws is dropped for good, so later passes use the
                        ' IConnectionTester.
                        _sc.Dispose()
                        _sc = Nothing

                    End Try
                Else

                    Dim errs As String = ""
                    If _parent._sb.TestConnection(errs) Then
                        _rewaitConnect.Set()
                        Threading.Thread.Sleep(100)
                        IsServiceStopped = False
                        _parent.LogInDebug("Service Checker service is running as connection is OK")
                        Return True
                    End If
                End If
                WaitForMe()
            Loop Until _runstop

            _rewaitConnect.Set() ' just to ensure noone gets stuck when closing
            Threading.Thread.Sleep(500)

            ' Reaching this point means a stop was requested. The function then ends without a
            ' Return, so it yields False.
            IsServiceStopped = True
            _parent.LogInDebug("Service Checker exit on stop service")


        End Function

        Public Property StopThread As Boolean
            Get
                Return _runstop
            End Get
            Set(value As Boolean)
                ' True requests a stop; False clears a pending one.
                _runstop = value
            End Set
        End Property
    End Class

    Private _ServiceChecker As ServiceChecker
    Public Property IsServiceStopped As Boolean
        Get
            Return _ServiceChecker.IsServiceStopped

        End Get
        Set(value As Boolean)
            _ServiceChecker.IsServiceStopped = value
        End Set
    End Property
    Public ReadOnly Property HasError As Boolean
        Get
            Return _lasterr IsNot Nothing AndAlso _lasterr.HaseErrors

        End Get
    End Property

    Public Property StopThread As Boolean
        Get
            Return _ServiceChecker.StopThread
        End Get
        Set(value As Boolean)
            _ServiceChecker.StopThread = value
        End Set
    End Property

    Public Overridable Sub HandleSqlException(sqlx As SqlException)

        ' Waitonevent returns False when this thread had to wait for another thread's check to
        ' finish; nothing more is done then, so there is no second check and no rethrow.
        If _ServiceChecker.Waitonevent Then
            If IsServicefail(sqlx) Then
                _ServiceChecker.WaitForservice()
            Else
                If Not ShouldHandleErrors() Then
                    Throw sqlx

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Blocks while another thread's service check is in progress; the result is always True.
    ''' </summary>
    Public Function WaitFORSQlOnConnect()
        _ServiceChecker.Waitonevent()

        Return True
    End Function

    ''' <summary>
    ''' Called after successful SQL work, so the next error starts a fresh repeat count and HasError
    ''' reads False.
    ''' </summary>
    Public Sub SqlExecutedOK()

        If _lasterr IsNot Nothing Then

            _lasterr.clear()
        End If

    End Sub

    Protected Overridable Function IsServicefail(sqlx As SqlException) As Boolean

        ' Matching is done on message text, so it relies on the English wording of SqlClient
        ' messages (Mono's SqlClient words error 40 as SNI_ERROR_40).
        If sqlx.Message.Contains("error: 40 - Could not open a connection to SQL Server") OrElse sqlx.Message.Contains("error: 40 - SNI_ERROR_40") Then
            Return True
        ElseIf sqlx.Message.Contains("error: 0 - No process is on the other end of the pipe") Then
            Return True

        ElseIf sqlx.Message.Contains("A network-related or instance-specific error occurred while establishing a connection to SQL Server. The server was not found or was not accessible") Then
            Return True
        Else
            ' Any other SqlException is treated as an ordinary error, which HandleSqlException
            ' rethrows unless ShouldHandleErrors is True.
            Return False
        End If

    End Function

    ''' <summary>
    ''' Used at startup. It refreshes the service controller, then blocks until SQL Server is
    ''' reachable or StopThread is set, and returns True at once when RunServiceCheck is False.
    ''' </summary>
    Public Function WaitFORSQlOnConnectonfailOrStartUp() As Boolean

        _ServiceChecker.CheckServiceExits()

        Return _ServiceChecker.WaitForservice

    End Function

    Public Overridable Sub ConnectionOpenOK()

        If _lasterr IsNot Nothing Then

            _lasterr.clear()
        End If

    End Sub

End Class


End Namespace
