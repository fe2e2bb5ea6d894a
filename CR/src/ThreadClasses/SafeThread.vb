Imports System.Threading
Imports CR.Logging


Namespace ThreadClasses

    ''' <summary>
    ''' Base class that runs WorkerFunction repeatedly on its own thread. It tracks progress in
    ''' ThreadStatus instead of a single flag, so it can tell starting, running and the two kinds of
    ''' stopping apart.
    ''' </summary>
    Public MustInherit Class SafeThread
        Inherits CR.Logging.LoggingClass


#Region "thread functions"

        ''' <summary>
        ''' Start proceeds in any state except Starting or Running, so it also proceeds during
        ''' either stopping state.
        ''' </summary>
        Enum ThreadStatus
            Stopped = 1
            Starting = 2
            Running = 3
            StoppingExternal = 4
            StoppingInternal = 5
        End Enum

        Protected _Are As Threading.ManualResetEvent 'used to signal that a thread has finished
        Protected _th As Threading.Thread
        Protected _ThreadStatus As ThreadStatus = ThreadStatus.Stopped

        Protected MustOverride Sub WorkerFunction()
        Protected MustOverride ReadOnly Property Name As String

        Public Sub New()

        End Sub

        Public Overridable ReadOnly Property IsRunningorStarting As Boolean
            Get
                Return _ThreadStatus = ThreadStatus.Running Or _ThreadStatus = ThreadStatus.Starting
            End Get
        End Property

        Public Overridable Sub Start()
            'rather than use isshuttingdown/ stopped use a structrue
            'can be more responsive & opens up scope for other options when shutting down
            'the thread
            'only start if it is stopped
            If IsRunningorStarting = False Then
                ' Set before the thread is created so that a second Start call made in the
                ' meantime is refused.
                _ThreadStatus = ThreadStatus.Starting
                LogAlways("Starting " & Name & " thread")
                'reset the event used to signal that a thread has finished
                _Are = New Threading.ManualResetEvent(False)
                _th = New Thread(AddressOf Runthread)
                _th.Start()
            Else
                LogAlways("Attempting to run thread twice " & Name)
            End If
        End Sub

        ''' <summary>
        ''' Does nothing if the thread was never started. The 500ms pause gives the aborted thread's
        ''' Finally time to set Stopped. If the status is still Running or Starting after that,
        ''' Start refuses and only logs.
        ''' </summary>
        Public Sub AbortandRestart()
            If _th IsNot Nothing Then
                _th.Abort()
                Thread.Sleep(500)
                Start()
            End If
        End Sub

        Protected Overridable Function RunWait() As Boolean
            'run wait goes through the timeout & returns false if the thread is stopped during the timeout
            Dim t = CInt(ThreadWaitMS / 500)
            For cc = 1 To t
                Threading.Thread.Sleep(500)
                ' Any status other than Running ends the wait, including StoppingInternal.
                If _ThreadStatus <> ThreadStatus.Running Then Return False

            Next
            Return True
        End Function

        Protected Overridable Sub Runthread()
            ' Set on the new thread itself, so the status stays Starting from Start until this
            ' line runs.
            If _ThreadStatus = ThreadStatus.Starting Then _ThreadStatus = ThreadStatus.Running


            'Call a virtual funtion to set stuff up, used to do this
            'in the start function but if the class containing the thread is 
            'cloned (e.g. using the lib1.cloneobject function) then it may not clone properly 
            'if there is a thread running
            OnStart()

            LogAlways(Name & " Thread Commenced")
            Try


                RunWorker()
            Catch ex As System.Threading.ThreadAbortException
                'the thread has been killed due to timeout waiting to finish
                LogException(Name & " Thread Shutdown By Abort", ex)

            Finally
                ' Set before OnStop, so StopMe can return while OnStop is still running.
                _Are.Set()
                LogAlways(Name & " Thread Finished")
                'thread has completed, call virtual stop function
                OnStop()
                ' Set last, so IsRunningorStarting stays True until OnStop has returned.
                If _th Is Thread.CurrentThread Then _ThreadStatus = ThreadStatus.Stopped

            End Try

        End Sub


        Protected Overridable Sub RunWorker()
            'run worker executes the worker function as long as the thread status remains running
            Do While _ThreadStatus = ThreadStatus.Running

                WorkerFunction()

                'runwait goes through the timeout & returns false if the thread is stopped during the timeout
                If RunWait() = False Then Exit Do


            Loop

        End Sub
        Protected Overridable Sub StopInternal()
            'called when the status goes to internal shutdown (e.g because no records read)
            'can be overriden to wake up a sleeping thread
            _ThreadStatus = ThreadStatus.StoppingInternal
            LogAlways(Name & " Thread Stopping Internally")
        End Sub
        Public Overridable Sub StopMe()

            LogAlways(Name & " stopping thread externally")
            ' BeforeStop and FinalStop run on every call, even when the thread is already stopped.
            BeforeStop()

            'check that thread status is at least greater than stopped
            If _ThreadStatus <> ThreadStatus.Stopped Then
                'set the thread status to stopping externally
                _ThreadStatus = ThreadStatus.StoppingExternal

                'once this status is set the thread will finish after it finishes the current worker run
                'and all post run functions are complete 
                'wait for 10000ms for a resetevent to be set indicating the thread has finished
                If _Are IsNot Nothing Then
                    If Not _Are.WaitOne(10000) Then
                        'if the thread is still not finished then abort it 
                        'this is required because some threads wait e.g. on a network response so
                        'these calls are hanging
                        If _th IsNot Nothing AndAlso _th.IsAlive Then
                            _th.Abort()
                        End If
                    End If
                End If
                LogAlways(Name & " Thread Stopped Successfully")
                ' Set here so IsRunningorStarting is False when StopMe returns, even if the
                ' worker's Finally has not run yet.
                _ThreadStatus = ThreadStatus.Stopped

            End If

            'few threads may use a different shutdown procedure (e.g. sending a stop message via a 
            'communications channel in which case the final stop may be delayed
            'in which case ensure there is a final stop override to complete the shutdown on final stop
            FinalStop()

        End Sub

        ''' <summary>
        ''' Should be a multiple of 500, since RunWait sleeps in 500ms steps.
        ''' </summary>
        Protected Overridable ReadOnly Property ThreadWaitMS As Integer
            Get
                Return 2000
            End Get
        End Property
        Protected Overridable Sub OnStart()
        End Sub
        Protected Overridable Sub OnStop()
        End Sub
        Public Overridable Sub FinalStop()
        End Sub
        Protected Overridable Sub BeforeStop()

        End Sub


#End Region


    End Class

    ''' <summary>
    ''' Adds a first-run hook and a periodic reset check. Runthread is overridden to use
    ''' RunthreadhandleEx.
    ''' </summary>
    Public MustInherit Class SafeThreadWithReset 'if you also need a reset
        Inherits SafeThread
        Protected _lastReset As DateTime = CDate(DateFMT.DATENOTSET)
        Protected _IsfirstRun As Boolean = True

        Public Overridable ReadOnly Property ResetPeriod As TimeSpan
            Get
                Return New TimeSpan(0, 10, 0)
            End Get
        End Property

        ''' <summary>
        ''' Reading this has a side effect: each True moves _lastReset on by one ResetPeriod. With a
        ''' 10 minute period, the thread started at time 0, and a read at minute 25: the first read
        ''' returns True and moves _lastReset from 10 to 20. A second read also returns True and
        ''' moves it to 30. A third read returns False. Missed periods are caught up one per read.
        ''' </summary>
        Public ReadOnly Property ShouldReset As Boolean
            Get
                If Now > _lastReset Then
                    _lastReset += ResetPeriod
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property
        Protected Overridable Sub OnFirstThreadRun()

        End Sub

        'run wait goes through the timeout & returns false if the thread is stopped during the timeout
        Protected Overridable Function RunThreadWait() As Boolean
            'run wait goes through the timeout & returns false if the thread is stopped during the timeout
            Dim t = CInt(ThreadWaitMS / 500)
            For cc = 1 To t
                Threading.Thread.Sleep(500)
                If _ThreadStatus <> ThreadStatus.Running Then Return False

            Next
            Return True
        End Function


        ''' <summary>
        ''' Unlike RunthreadhandleEx, the end-of-run steps come after the loop rather than in a
        ''' Finally. They run only when the loop exits normally.
        ''' </summary>
        Protected Sub Runthreadnoex()
            If _ThreadStatus = ThreadStatus.Starting Then _ThreadStatus = ThreadStatus.Running
            ' The first reset falls due one ResetPeriod after the thread starts.
            _lastReset = Now + ResetPeriod

            'Call a virtual funtion to set stuff up, used to do this
            'in the start function but if the class containing the thread is
            'cloned (e.g. using the lib1.cloneobject function) then it may not clone properly
            'if there is a thread running
            OnStart()

            LogAlways(Name & " Thread Commenced")

            Do While _ThreadStatus = ThreadStatus.Running


                If _IsfirstRun Then
                    _IsfirstRun = False
                    OnFirstThreadRun()
                End If
                WorkerFunction()

                'runwait goes through the timeout & returns false if the thread is stopped during the timeout
                If RunThreadWait() = False Then Exit Do


            Loop
            _Are.Set()
            LogAlways(Name & " Thread Finished")
            'thread has completed, call virtual stop function
            OnStop()
            ' Reset so that OnFirstThreadRun runs again after the next Start.
            _IsfirstRun = True
            If _th Is Thread.CurrentThread Then _ThreadStatus = ThreadStatus.Stopped

        End Sub

        Protected Overridable Sub RunthreadhandleEx()
            If _ThreadStatus = ThreadStatus.Starting Then _ThreadStatus = ThreadStatus.Running
            _lastReset = Now + ResetPeriod

            'Call a virtual funtion to set stuff up, used to do this
            'in the start function but if the class containing the thread is 
            'cloned (e.g. using the lib1.cloneobject function) then it may not clone properly 
            'if there is a thread running
            OnStart()

            LogAlways(Name & " Thread Commenced")
            Try
                ' Same loop as Runthreadnoex, but the end-of-run steps are in Finally, so they
                ' also run after an abort.
                While _ThreadStatus = ThreadStatus.Running


                    If _IsfirstRun Then
                        _IsfirstRun = False
                        OnFirstThreadRun()
                    End If
                    WorkerFunction()

                    'runwait goes through the timeout & returns false if the thread is stopped during the timeout
                    If RunThreadWait() = False Then Exit While


                End While
            Catch ex As System.Threading.ThreadAbortException
                'the thread has been killed due to timeout waiting to finish


                'log exception publically
                LogException(Name & " Thread Shutdown By Abort", ex)
            Finally
                _Are.Set()
                LogAlways(Name & " Thread Finished")
                'thread has completed, call virtual stop function
                OnStop()
                ' Reset so that OnFirstThreadRun runs again after the next Start.
                _IsfirstRun = True
                If _th Is Thread.CurrentThread Then _ThreadStatus = ThreadStatus.Stopped

            End Try


        End Sub

        Protected Overrides Sub Runthread()
            RunthreadhandleEx()
        End Sub

    End Class

End Namespace
