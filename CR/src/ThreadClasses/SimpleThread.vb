Imports CR.Logging


Namespace ThreadClasses

    Partial Public MustInherit Class SimpleThread
        Inherits CR.Logging.LoggingClass


#Region "Thread variables"

        Protected _th As Threading.Thread
        Protected _re As Threading.ManualResetEvent

        ''' <summary>
        ''' True before the first start and from the moment StopMe is called.
        ''' </summary>
        Protected _isShutdown As Boolean = True

#End Region

#Region "Thread functions"
        Public MustOverride ReadOnly Property Name As String
        Protected MustOverride Sub Worker()

        Protected Overridable ReadOnly Property Waitsecs As Integer
            Get
                Return 5
            End Get
        End Property

        Protected Overridable Sub Beforestop()

        End Sub

        Public Overridable Sub Start()
            ' Both checks are needed. After StopMe, _isShutdown is True while the old thread may
            ' still be alive, and Start refuses until that thread has ended.
            If Me.isrunning = False And _isShutdown = True Then

                _isShutdown = False
                LogAlways("Starting " & Name & " thread")
                'reset the event used to signal that a thread has finished
                _re = New Threading.ManualResetEvent(False)
                _th = New Threading.Thread(AddressOf Runthread)
                _th.Start()
            Else
                LogAlways("Attempting to run thread twice " & Name)
            End If
        End Sub

        Protected Overridable Sub Runthread()


            LogAlways(Name & " Thread Commenced")
            Try
                RunWorker()

            Catch ex As System.Threading.ThreadAbortException
                'the thread has been killed due to timeout waiting to finish


                'log exception publically
                LogException(Name & " Thread Shutdown By Abort", ex)

            Finally
                ' Set in Finally so StopMe's wait is released after a normal exit or an abort.
                _re.Set()
                LogInDebugTask(Name & " Thread Finished")
            End Try
        End Sub
        ''' <summary>
        ''' Waitsecs+1 one-second sleeps because the loop runs from 0 to Waitsecs inclusive: 5 gives
        ''' 6 seconds. A stop is noticed within about 1 second.
        ''' </summary>
        Public Overridable Function wait() As Boolean
            'run wait goes through the timeout & returns false if the thread is stopped during the timeout
            For cc = 0 To Waitsecs
                System.Threading.Thread.Sleep(1000)
                If _isShutdown Then Return False
            Next
            Return True
        End Function
        Protected Overridable Sub RunWorker()
            'run worker executes the worker function as long as the thread status remains running
            Do While _isShutdown = False

                Worker()

                'runwait goes through the timeout & returns false if the thread is stopped during the timeout
                If wait() = False Then Exit Do
            Loop

        End Sub

        Public ReadOnly Property isrunning As Boolean
            Get
                ' Reports True while the thread is alive, even after a stop has been requested.
                If _th Is Nothing Then Return False
                If _th.IsAlive Then Return True
                Return Not _isShutdown
            End Get
        End Property

        Public Overridable Sub StopMe()

            LogAlways(Name & " stopping thread externally")
            ' Called on every StopMe, even when the thread is already stopped.
            Beforestop()

            'check that thread status is at least greater than stopped
            If _isShutdown = False Then
                _isShutdown = True

                'once this status is set the thread will finish after it finishes the current worker run
                'and all post run functions are complete 
                'wait for 10000ms for a resetevent to be set indicating the thread has finished
                If _re IsNot Nothing Then
                    ' Wait up to 10 seconds for the current Worker run to end, then abort the
                    ' thread if it is still alive.
                    If Not _re.WaitOne(10000) Then
                        'if the thread is still not finished then abort it 
                        'this is required because some threads wait e.g. on a network response so
                        'these calls are hanging
                        If _th IsNot Nothing AndAlso _th.IsAlive Then
                            _th.Abort()
                        End If
                    End If
                End If
            End If

        End Sub

#End Region


    End Class


End Namespace
