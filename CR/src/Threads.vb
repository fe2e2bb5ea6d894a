''' <summary>
''' Holds helper classes for periodic background workers. Both worker classes run WorkerFunc in a
''' loop on a private thread and pass True about once per ResetPeriod. Between runs they sleep in
''' 500 ms slices so a stop request is noticed quickly. To stop, they set m_Stopped, wait up to
''' ShutDownWaitMS on an AutoResetEvent that the loop sets on exit, abort the thread if it is still
''' alive, and then run OnStop. BetterThreadWithShutdown does this stop on a separate thread, while
''' OneThreadWithShutdown does it on the caller's thread. swEvent wraps one AutoResetEvent for
''' handing a signal between threads.
''' </summary>
Public Class Threads

    Public MustInherit Class BetterThreadWithShutdown
        Inherits CR.Logging.LoggingClass

        Protected _th As Threading.Thread

        Protected _Are As Threading.AutoResetEvent

        Protected m_Stopped As Boolean = True
        ''' <summary>
        ''' Used as the pause between runs; it holds 20000 until StartThread copies ReadTimeMS into
        ''' it.
        ''' </summary>
        Private _readtime As Integer = 20000 'default to 20secs
        Protected _lastReset As DateTime

        Protected _isRunning As Boolean = False
        Protected Sub New()

        End Sub

        MustOverride Sub WorkerFunc(ByVal breset As Boolean)

        Public Overridable ReadOnly Property ResetPeriod As TimeSpan
            Get
                Return New TimeSpan(0, 5, 0)
            End Get
        End Property
        Public ReadOnly Property IsRunning As Boolean
            Get
                Return _isRunning
            End Get
        End Property

        Public Overridable ReadOnly Property ShutDownWaitMS As Integer
            Get
                Return 2000
            End Get
        End Property

        MustOverride ReadOnly Property ReadTimeMS As Integer
        Public Sub StartThread()

            LogData("start", True)
            ' Only a stopped instance starts, so repeated StartThread calls create no extra
            ' threads; _isRunning is True from here until stopme clears it.
            If m_Stopped = True Then

                _isRunning = True
                m_Stopped = False
                _Are = New Threading.AutoResetEvent(False)
                ' The first reset is due one period after start, so the first WorkerFunc call
                ' receives False.
                _lastReset = Now + ResetPeriod
                LogData("Thread started", True)
                OnStart()

                _th = New Threading.Thread(AddressOf ThreadFunc)
                'start the thread
                _th.Start()
                _readtime = ReadTimeMS

            End If
        End Sub
        Protected Overridable Sub OnStart()

        End Sub
        Protected Overridable Sub OnStop()

        End Sub

        Protected Overridable Sub OnAbort()

        End Sub
        Private Sub ThreadFunc()
            Try
                While Not m_Stopped
                    ' _lastReset advances by one period per run, not to Now, so after a long gap
                    ' several consecutive runs can get True. For example, with a 5 minute period
                    ' and 12 minutes passed, _lastReset moves from T+5 to T+10 to T+15 and two
                    ' runs get True.
                    If Now > _lastReset Then
                        _lastReset += ResetPeriod
                        WorkerFunc(True)
                    Else
                        WorkerFunc(False)
                    End If

                    ' With the default 20000 ms this gives 40 half-second sleeps; Exit While
                    ' leaves both loops as soon as m_Stopped is seen.
                    For cc = 1 To _readtime / 500
                        'thread sleep timeout checks every 0.5 s
                        Threading.Thread.Sleep(500)
                        If m_Stopped Then Exit While
                    Next
                End While
            Catch ex As System.Threading.ThreadAbortException
                OnAbort()

                If _logger IsNot Nothing Then _logger.LogMessage("Thread Shutdown By Abort", False)

            End Try


            _Are.Set()

        End Sub
        Public Overridable Sub StopThread()
            ' The stop runs on its own thread, so StopThread returns at once and OnStop runs on
            ' that new thread, later.
            Dim t As New Threading.Thread(AddressOf Me.stopme)
            t.Start()

        End Sub
        Private Sub stopme()

            If m_Stopped = False Then
                m_Stopped = True
                ' The wait result is ignored; the alive check below decides whether to abort, so a
                ' loop that exited within ShutDownWaitMS is left alone.
                _Are.WaitOne(ShutDownWaitMS)
                _isRunning = False
                If _th IsNot Nothing Then
                    If _th.IsAlive Then _th.Abort()
                End If
            End If
            LogData("Thread Stopped", False)
            OnStop()
            LogData("Stop Functions complete", True)
        End Sub
    End Class

    Public MustInherit Class OneThreadWithShutdown


        Private _th As Threading.Thread

        Private _Are As Threading.AutoResetEvent

        Protected m_Stopped As Boolean = True

        ''' <summary>
        ''' Optional; when Nothing, every logging method in this class silently does nothing.
        ''' </summary>
        Protected _logger As Logging.ALogBase
        Private _readtime As Integer = 20000 'default to 20secs
        Protected _lastReset As DateTime


        Private _isRunning As Boolean = False
        Protected Sub New()

        End Sub
        MustOverride Sub WorkerFunc(ByVal breset As Boolean)

        Public ReadOnly Property IsRunning As Boolean
            Get
                Return _isRunning
            End Get
        End Property
        Public Overridable ReadOnly Property ResetPeriod As TimeSpan
            Get
                Return New TimeSpan(0, 5, 0)
            End Get
        End Property
        Public Overridable ReadOnly Property ShutDownWaitMS As Integer
            Get
                Return 2000
            End Get
        End Property

        Public Overridable Property Logger As Logging.ALogBase
            Get
                Return _logger
            End Get
            Set(value As Logging.ALogBase)
                _logger = value
            End Set
        End Property
        MustOverride ReadOnly Property ReadTimeMS As Integer
        Public Sub StartThread()

            LogData("start", True)
            If m_Stopped = True Then

                _isRunning = True
                m_Stopped = False
                _Are = New Threading.AutoResetEvent(False)
                _lastReset = Now + ResetPeriod
                LogData("Thread started", True)
                OnStart()

                _th = New Threading.Thread(AddressOf ThreadFunc)
                'start the thread
                _th.Start()
                _readtime = ReadTimeMS

            End If
        End Sub
        Protected Overridable Sub OnStart()

        End Sub
        Protected Overridable Sub OnStop()

        End Sub

        Protected Overridable Sub OnAbort()

        End Sub
        Private Sub ThreadFunc()
            Try
                While Not m_Stopped
                    If Now > _lastReset Then
                        _lastReset += ResetPeriod
                        WorkerFunc(True)
                    Else
                        WorkerFunc(False)
                    End If

                    For cc = 1 To _readtime / 500
                        'thread sleep timeout checks every 0.5 s
                        Threading.Thread.Sleep(500)
                        If m_Stopped Then Exit While
                    Next
                End While
            Catch ex As System.Threading.ThreadAbortException
                OnAbort()

                If _logger IsNot Nothing Then _logger.LogMessage("Thread Shutdown By Abort", False)

            End Try


            _Are.Set()

        End Sub
        ''' <summary>
        ''' Runs on the caller's thread, blocking for up to ShutDownWaitMS; OnStop still runs when
        ''' the worker was never started.
        ''' </summary>
        Public Sub StopThread()
            If m_Stopped = False Then
                m_Stopped = True
                _Are.WaitOne(ShutDownWaitMS)

                If _th IsNot Nothing Then
                    If _th.IsAlive Then _th.Abort()
                End If
            End If
            LogData("Thread Stopped", False)
            OnStop()
            LogData("Stop Functions complete", True)
            ' Cleared only after OnStop finishes, so IsRunning stays True while stop handlers run.
            _isRunning = False


        End Sub
        Public Overridable Sub LogData(msg As String, bonlyinDebug As Boolean)
            If _logger IsNot Nothing Then _logger.LogMessage(msg, bonlyinDebug)
        End Sub
        Public Overridable Sub LogAlways(msg As String)
            If _logger IsNot Nothing Then _logger.LogMessage(msg, False)
        End Sub
        Public Overridable Sub LogInDebug(msg As String)
            If _logger IsNot Nothing Then _logger.LogMessage(msg, True)
        End Sub
        Public Overridable Sub LogException(preamble As String, ex As System.Exception)
            If _logger IsNot Nothing Then


                ' Joins the inner exception's message, one level deep, into a single line logged
                ' regardless of debug mode.
                Dim msg As String = preamble & " " & ex.Message
                If ex.InnerException IsNot Nothing Then
                    msg &= " " & ex.InnerException.Message
                End If
                _logger.LogMessage(msg, False)
            End If

        End Sub
    End Class

    Public Class swEvent
        Private _ev As Threading.AutoResetEvent
        ''' <summary>
        ''' Must be called before any wait or release, because it creates the event; calling it
        ''' again replaces the event and any earlier Set is lost.
        ''' </summary>
        Public Sub Startwithwaiting()
            _ev = New Threading.AutoResetEvent(False)

        End Sub
        Public Sub WaitandStopThead()
            _ev.WaitOne()

        End Sub
        Public Sub WaitWithTimeout(timeout As Integer, ByRef wastimedout As Boolean)
            ' The result comes back through the ByRef argument: True when no Set arrived within
            ' timeout milliseconds. A received Set resets the event automatically, so each Set
            ' releases one wait.
            wastimedout = Not _ev.WaitOne(timeout)

        End Sub

        Public Sub ReleaseWaitingThead()
            _ev.Set()
        End Sub


    End Class
End Class
