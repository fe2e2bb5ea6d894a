' Base class for a background worker that calls WorkerFunction repeatedly, sleeping MSWaitTime
' between calls, until a stop flag is set. Start clears the flag, runs OnStart on the caller's
' thread, then launches ThreadFunctions on a new thread. StopMe sets the flag and blocks for up to
' 10 seconds on a ManualResetEvent that ThreadFunctions signals on exit. It aborts the thread if
' that wait times out. StopMeAsync runs the same stop on a Task so the caller does not block.
Imports CR.Logging


Namespace ThreadClasses

    Public MustInherit Class ANHThread
        Inherits CR.Logging.LoggingClass


#Region "Thread variables"

        Protected _th As Threading.Thread
        Protected _IsStoppedorShuttingDown As Boolean = True
        Protected _re As Threading.ManualResetEvent

#End Region

#Region "Thread functions"
        Protected MustOverride Sub WorkerFunction()
        Protected MustOverride ReadOnly Property Name As String
        Protected Overridable ReadOnly Property MSWaitTime As Integer
            Get
                Return 2000
            End Get
        End Property

        Protected Overridable Sub Wait()
            ' Subtracting one drops the final step: with 2000, cc runs 0, 200 … 1800, which is ten
            ' 200 ms sleeps and exactly 2000 ms in total. The flag is checked before each sleep.
            Dim wt = MSWaitTime - 1
            For cc = 0 To wt Step 200
                If _IsStoppedorShuttingDown Then Exit For
                Threading.Thread.Sleep(200)
            Next
        End Sub
        Protected Overridable Sub OnStart()
        End Sub

        Public Overridable Sub Start()

            If Not _IsStoppedorShuttingDown Then
                Return
            End If
            _IsStoppedorShuttingDown = False
            _re = New Threading.ManualResetEvent(False)
            ' OnStart runs synchronously before the thread exists, so setup it does is complete
            ' before WorkerFunction first runs.
            OnStart()
            _th = New Threading.Thread(AddressOf ThreadFunctions)
            _th.Start()
        End Sub

        Public Overridable ReadOnly Property IsRunning As Boolean
            Get
                Return Not _IsStoppedorShuttingDown
            End Get
        End Property


        Protected Overridable Sub ThreadFunctions()

            LogAlways("thread started")
            Try
                ' WorkerFunction always runs at least once per Start, because the flag is only
                ' tested after the wait.
                Do
                    WorkerFunction()

                    Wait()


                Loop Until _IsStoppedorShuttingDown

                LogInDebug("Thread stopping normally")
            Catch ex As System.Threading.ThreadAbortException
                LogInDebug("Thread stopped by abort")
            Finally
                ' Setting the event in Finally lets a blocked StopMe return early on both normal
                ' exit and abort; OnStop then runs on the worker thread.
                If _re IsNot Nothing Then
                    _re.Set()
                End If
                OnStop()
            End Try
        End Sub

        Protected Overridable Sub OnStop()
            LogInDebug("On Stop")
        End Sub

        Public Overrides Sub LogData(msg As String, bonlyinDebug As Boolean)
            MyBase.LogData(Name & " " & msg, bonlyinDebug)
        End Sub
        Public Overrides Sub LogAlways(msg As String)
            MyBase.LogAlways(Name & " " & msg)
        End Sub
        Public Overrides Sub LogInDebug(msg As String)
            MyBase.LogInDebug(Name & " " & msg)
        End Sub

        Public Overrides Sub LogException(preamble As String, ex As System.Exception)
            MyBase.LogException(Name & " " & preamble, ex)
        End Sub
        Public Overridable Sub StopMe()
            If _IsStoppedorShuttingDown = False Then
                _IsStoppedorShuttingDown = True

                ' Blocks the calling thread for up to 10 seconds. The event used here is the one
                ' created by the last Start, so StopMe is only reached after Start has run.
                If Not _re.WaitOne(10000) Then
                    If _th.IsAlive Then
                        LogInDebug("Try stopping thread by abort")
                        _th.Abort()
                    End If
                End If
            End If
        End Sub
        Public Overridable Sub StopMeAsync()
            ' The stop runs on a thread-pool task whose result is not observed, so any exception
            ' from StopMe is not seen by this caller.
            Dim d = New Task(AddressOf StopMe)
            d.Start()
        End Sub

#End Region

    End Class


End Namespace
