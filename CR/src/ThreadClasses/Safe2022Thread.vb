' Base class for a background worker that repeats a subclass's ThreadFunctions, waiting between
' runs, until a shared stop flag is set. Start clears the flag, creates a fresh ManualResetEvent
' and a thread running workerFunc. Close sets the flag and then, either on the caller's thread or
' on a new one, waits for workerFunc to signal that event. If the wait runs past ForceShutdownMS,
' the thread is aborted. Every log message is prefixed with Name so output from several workers
' can be told apart.
Imports CR.Logging


Namespace ThreadClasses

    Public MustInherit Class Safe2022Thread
        Inherits CR.Logging.LoggingClass


#Region "Thread variables"

        Protected _th As Threading.Thread
        Protected _IsStoppedorShuttingDown As Boolean = True
        Protected _re As Threading.ManualResetEvent

#End Region

#Region "Thread functions"

        Protected MustOverride ReadOnly Property Name As String
        Protected MustOverride Sub ThreadFunctions()


        Public Overridable Property UseSyncronousClose As Boolean = True
        Public Overridable Property ForceShutdownMS As Integer = 5000

        Protected Overridable ReadOnly Property MSWaitTime As Integer
            Get
                Return 2000
            End Get
        End Property

        Public Overridable Sub Start()

            ' A second Start while running returns at once, so only one worker thread exists per
            ' instance; the flag is cleared here, before the thread exists, so IsRunning reads
            ' True immediately.
            If _IsStoppedorShuttingDown = False Then Exit Sub
            _IsStoppedorShuttingDown = False
            _re = New Threading.ManualResetEvent(False)
            _th = New Threading.Thread(AddressOf workerFunc)
            _th.Start()
        End Sub
        Protected Overridable Sub Wait()
            ' The flag is checked before each 500 ms sleep: with MSWaitTime 2000, cc takes 0, 500,
            ' 1000, 1500 and 2000, giving up to five sleeps (2500 ms); a stop request is noticed
            ' within 500 ms.
            For cc = 0 To MSWaitTime Step 500
                If _IsStoppedorShuttingDown Then Exit For
                Try
                    Threading.Thread.Sleep(500)

                Catch ex As Exception

                End Try

            Next
        End Sub
        Public ReadOnly Property IsRunning As Boolean
            Get
                Return Not _IsStoppedorShuttingDown
            End Get
        End Property
        Protected Overridable Sub OnThreadStart()

        End Sub
        Protected Overridable Sub OnThreadfinish()
            LogInDebug("worker func thread finished")
        End Sub
        Protected Overridable Sub workerFunc()
            OnThreadStart()
            LogAlways("thread started")
            Try
                ' Do…Loop Until runs ThreadFunctions at least once, even if Close set the flag
                ' just after Start.
                Do
                    ThreadFunctions()

                    Wait()


                Loop Until _IsStoppedorShuttingDown

                LogInDebug("Thread stopping nomally")
            Catch ex As System.Threading.ThreadAbortException

            Finally
                ' Signalling in Finally releases shutdownsub's WaitOne on both normal exit and
                ' abort; OnThreadfinish then runs on this worker thread, not the caller's.
                If _re IsNot Nothing Then
                    _re.Set()
                End If

                OnThreadfinish()
            End Try
        End Sub
        Protected Overridable Sub BeforeExternalStop()

        End Sub
        Protected Overridable Sub AfterFinalStop()

        End Sub
        Public Overridable Sub Close()
            ' BeforeExternalStop runs on every Close, including when the worker is already
            ' stopped, so overrides must tolerate repeated calls.
            BeforeExternalStop()

            If _IsStoppedorShuttingDown = False Then
                _IsStoppedorShuttingDown = True

                ' Synchronous close blocks the caller for up to ForceShutdownMS; otherwise the
                ' same wait runs on a separate thread and Close returns at once.
                If UseSyncronousClose Then
                    shutdownsub(ForceShutdownMS)
                Else
                    Dim t As New Threading.Thread(AddressOf shutdownsub)
                    t.Start()
                End If
            End If
        End Sub

        Private Sub shutdownsub(param As Object)
            Try
                If _re IsNot Nothing Then
                    ' ForceShutdownMS reads the property directly, not the param argument; a value
                    ' of 0 means wait without limit and never abort.
                    If ForceShutdownMS = 0 Then
                        _re.WaitOne()
                    Else
                        If _re.WaitOne(ForceShutdownMS) = False Then
                            If _th IsNot Nothing Then
                                If _th.IsAlive Then
                                    LogInDebug("Thread stopping by abort")
                                    _th.Abort()
                                End If
                            End If
                        End If
                    End If
                    ' The event and thread references are dropped so the next Start builds new
                    ' ones; AfterFinalStop in Finally runs even if the wait or abort throws.
                    _re = Nothing
                End If
                _th = Nothing
            Catch ex As Exception

            Finally
                AfterFinalStop()
            End Try

        End Sub


        ''' <summary>
        ''' Each logging entry point is overridden so that every path, including LogData, adds the
        ''' Name prefix before passing to the base logger.
        ''' </summary>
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
#End Region

    End Class

End Namespace
