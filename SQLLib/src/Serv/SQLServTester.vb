' Watches a database server from a background task and gates callers on a manual-reset event. The
' event is signaled while the server is usable and reset while it is judged down, so
' WaitForservice blocks only during an outage. CheckrunningandWait starts RunThread on a task.
' RunThread calls the derived Workerfunction in a loop until StopMe sets _isShutdown or
' Workerfunction returns False, then signals the event. SQLServTester polls a Windows service
' every two seconds; RemoteServTester tries a SQL connection every twenty seconds.
Imports System.ServiceProcess

Namespace Serv
Public MustInherit Class SQLServTesterBase
    Inherits CR.Logging.LoggingClass


    Dim _re As New Threading.ManualResetEvent(True)
    Dim _WaitingThreadCount As Integer
    ''' <summary>
    ''' true if the thread has been shut down or test was successful
    ''' </summary>
    ''' <remarks></remarks>
    Protected _isReset As Boolean
    ''' <summary>
    ''' true if shutdown has been requested
    ''' </summary>
    ''' <remarks></remarks>
    Protected _isShutdown As Boolean
    ''' <summary>
    ''' returns true if service started ok
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected MustOverride Function Workerfunction() As Boolean

    Public Sub New(logger As CR.Logging.ALogBase)
        MyBase.New()
        _logger = logger
    End Sub

    Protected Sub CreateNewEvent()
        _re = New Threading.ManualResetEvent(True)
        _isReset = False
    End Sub

    ''' <summary>
    ''' Blocks later waiters. The _isReset guard makes repeated calls during the same outage do
    ''' nothing, so the debug message is written once per state change; SetEvent uses the same guard
    ''' the other way round.
    ''' </summary>
    Friend Sub Resetevent()
        If _isReset Then Exit Sub
        _re.Reset()
        LogInDebug("SQLServTesterBase resetting event stopping database service")
        _isReset = True
    End Sub

    Friend Sub SetEvent()
        If Not _isReset Then Exit Sub
        _re.Set()
        LogInDebug("SQLServTesterBase setting event starting database service")
        _isReset = False
    End Sub

    ReadOnly Property RE As Threading.ManualResetEvent
        Get
            Return _re
        End Get
    End Property

    ''' <summary>
    ''' Clears any earlier shutdown request and starts the polling loop on a task, then waits on the
    ''' event; the wait returns at once unless the worker has already reset it.
    ''' </summary>
    Public Sub CheckrunningandWait()
        _isShutdown = False
        Dim TA As New Task(AddressOf RunThread)
        TA.Start()

        While _re Is Nothing
            Threading.Thread.Sleep(200)
        End While

        WaitForservice()
        LogInDebug("finished wait for service")
    End Sub

    Private Sub RunThread()
        CreateNewEvent()

        While Not _isShutdown
            If Not Workerfunction() Then
                Exit While
            End If
        End While

        LogInDebug("service tester runthread finishing")

        ' Final Set so threads blocked in WaitForservice are released once monitoring ends, even
        ' if the last state seen was down.
        _re.Set()
    End Sub

    Public Function WaitForservice() As Boolean
        _WaitingThreadCount += 1
        _re.WaitOne()
        _WaitingThreadCount -= 1
        Return True
    End Function

    Public Sub StopMe()
        _isShutdown = True
        _re.Set()
    End Sub
End Class

Public Class SQLServTester
    Inherits SQLServTesterBase


    Dim _sc As ServiceController
    Public Property CurrentStatus As ServiceControllerStatus = ServiceControllerStatus.Running

    Public Sub New(serviceName As String, logger As CR.Logging.ALogBase)
        MyBase.New(logger)
        _sc = New ServiceController(serviceName)
    End Sub

    ''' <summary>
    ''' One polling step: after a two-second pause it refreshes the cached status and sets or resets
    ''' the event. It returns True to keep polling. Any exception is logged, releases waiters and
    ''' returns False, which ends RunThread's loop.
    ''' </summary>
    Protected Overrides Function Workerfunction() As Boolean
        Try
            Threading.Thread.Sleep(2000)
            _sc.Refresh()


            If _sc.Status = ServiceControllerStatus.Running Then
                SetEvent()
            Else
                Resetevent()
            End If
        Catch ex As Exception
            LogException("SQLStartupServTester", ex)
            SetEvent()
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Reading Status throws when no service of that name can be queried, so any exception becomes
    ''' False; the status value itself is not used.
    ''' </summary>
    Public Shared Function DoesServiceExist(serviceName As String) As Boolean
        Using _sc = New ServiceController(serviceName)
        Try
            _sc.Refresh()
            Dim status = _sc.Status
            Return True
        Catch ex As Exception
            Return False
        End Try
        End Using
    End Function
End Class

Public Class RemoteServTester
    Inherits SQLServTesterBase

    Dim _Servicebase As ServiceBase

    Public Sub New(parent As ServiceBase, logger As CR.Logging.ALogBase)
        MyBase.New(logger)
        _Servicebase = parent
    End Sub

    Private Sub LocalCheckservice(binternal As Boolean)

    End Sub


    ''' <summary>
    ''' Waits twenty one-second ticks, checking _isShutdown each tick so StopMe ends the wait within
    ''' about a second, then tries one connection with the parent service's connection string.
    ''' </summary>
    Protected Overrides Function Workerfunction() As Boolean
        For i As Integer = 0 To 19
            Threading.Thread.Sleep(1000)
            If _isShutdown Then
                Return False
            End If
        Next
        Dim Serverstopped As Boolean
        Dim constr = _Servicebase.Getconstring
        Using sqlcon As New SqlClient.SqlConnection(constr)
            'Try to open Connection

            If OpenConnection(sqlcon, Serverstopped) Then
                SetEvent()
                ' A successful connection releases waiters and returns False, so the loop ends
                ' after the first success.
                Return False
            Else

                If Serverstopped Then
                    'Service stop if SQL dead with code error: 40 - Could not open a connection to SQL Server
                    Resetevent()
                Else
                    'On any other error allow the thread to continue
                    SetEvent()
                End If
            End If
        End Using

        Return True
    End Function

    ''' <summary>
    ''' Returns True when the connection opens. serverstopped is set only for SqlExceptions whose
    ''' message contains one of the two network error texts. Other SqlExceptions leave it False
    ''' without logging, and non-SQL exceptions are logged.
    ''' </summary>
    Private Shadows Function OpenConnection(sqlcon As Data.SqlClient.SqlConnection, ByRef serverstopped As Boolean) As Boolean
        Try
            sqlcon.Open()
            Return True
        Catch sqlex As SqlClient.SqlException

            If sqlex.Message.Contains("error: 40 - Could not open a connection to SQL Server") Then
                serverstopped = True
            ElseIf sqlex.Message.Contains("error: 0 - No process is on the other end of the pipe") Then
                serverstopped = True
            End If

        Catch ex As Exception
            LogException("Regular remote sevice checking thread connection attempt ", ex)
        End Try
        Return False
    End Function
End Class


End Namespace
