Imports System.Threading
Imports System.Windows.Forms
Imports CR.Delegates
Imports CR.SyncQue
Imports CR.ThreadClasses

' Worker threads, queues and the UI-thread delegates.
Public Class ThreadTests

    ''' <summary>
    ''' WaitFor polls every 20 ms until cond holds or ms milliseconds pass. A timeout just returns,
    ''' so the assertions that follow report the failure.
    ''' </summary>
    Private Shared Sub WaitFor(cond As Func(Of Boolean), Optional ms As Integer = 5000)
        Dim sw = Diagnostics.Stopwatch.StartNew
        While Not cond() AndAlso sw.ElapsedMilliseconds < ms
            Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>
    ''' ThreadFunctions runs on the worker thread, and the test reads Runs from its own thread, so
    ''' the count is raised with Interlocked.
    ''' </summary>
    Public Class Worker2022
        Inherits Safe2022Thread
        Public Runs As Integer
        Protected Overrides ReadOnly Property Name As String
            Get
                Return "w2022"
            End Get
        End Property
        Protected Overrides Sub ThreadFunctions()
            Interlocked.Increment(Runs)
        End Sub
        Protected Overrides ReadOnly Property MSWaitTime As Integer
            Get
                Return 0
            End Get
        End Property
    End Class

    Public Class SafeWorker
        Inherits SafeThread
        Public Runs As Integer
        Protected Overrides ReadOnly Property Name As String
            Get
                Return "safe"
            End Get
        End Property
        Protected Overrides Sub WorkerFunction()
            Interlocked.Increment(Runs)
        End Sub
        ''' <summary>
        ''' This 500 ms wait is shorter than the 700 ms sleep below.
        ''' </summary>
        Protected Overrides ReadOnly Property ThreadWaitMS As Integer
            Get
                Return 500
            End Get
        End Property
    End Class

    <Fact>
    Public Sub WorkerThreadsLoopAndStop()
        Dim w As New Worker2022()
        w.Start()
        WaitFor(Function() w.Runs >= 2)
        w.Close()
        ' Close is expected to leave the worker stopped by the time it returns.
        Assert.False(w.IsRunning)
        ' Runs is captured after Close, so the check after the sleep proves Worker2022 never ran
        ' again.
        Dim n = w.Runs
        Assert.True(n >= 2)
        Dim s As New SafeWorker()
        s.Start()
        WaitFor(Function() s.Runs >= 2)
        ' After StopMe, the worker must be neither running nor starting.
        s.StopMe()
        Assert.False(s.IsRunningorStarting)
        Thread.Sleep(700)
        Assert.Equal(n, w.Runs)
        Assert.True(s.Runs >= 2)
    End Sub

    <Fact>
    Public Sub SyncQueueIsFifo()
        Dim q As New SyncQueue(Of Integer)
        For i = 1 To 5
            q.AddToque(i)
        Next
        Dim lst As New List(Of Integer)
        ' GetQuelist takes the first three items off the queue in the order they were added. Two
        ' of the five remain.
        q.GetQuelist(lst, 3)
        Assert.Equal({1, 2, 3}, lst.ToArray)
        ' peek leaves 4 in place and RemoveFirst takes it away, so one item remains.
        Assert.Equal(4, q.peek)
        Assert.Equal(4, q.RemoveFirst)
        Assert.Equal(1, q.Count)
    End Sub

    Public Class Item
        Implements ITimeable
        Public Property TimeAdded As Date Implements ITimeable.TimeAdded
        Public Handled As Date
    End Class

    Public Class Handler
        Implements IDelayedObjectHandler
        Public Items As New Concurrent.ConcurrentQueue(Of Item)
        ''' <summary>
        ''' This is called from the queue's thread. It stamps the handling time and stores the item
        ''' in a concurrent queue that the test thread reads.
        ''' </summary>
        Public Sub HandleDelayedObject(ito As ITimeable) Implements IDelayedObjectHandler.HandleDelayedObject
            Dim it = DirectCast(ito, Item)
            it.Handled = Now
            Items.Enqueue(it)
        End Sub
    End Class

    <Fact>
    Public Sub QuewithDelayThreadHandsItemsOnAfterDelay()
        Dim h As New Handler
        ' Each added item should reach the handler no sooner than 400 ms after it was added.
        Dim qt As New QuewithDelayThread(400, h)
        qt.StartRunning()
        Dim a As New Item
        qt.AddItem(a)
        WaitFor(Function() h.Items.Count = 1)
        ' The gap between adding and handling must be at least the 400 ms delay.
        Assert.True((a.Handled - a.TimeAdded).TotalMilliseconds >= 400)
        Dim b As New Item
        qt.AddItem(b)
        qt.stopMe()
        ' The count is checked right after stopMe. Stopping is therefore expected to hand on b,
        ' still inside its delay, rather than drop it.
        Assert.Equal(2, h.Items.Count)
    End Sub

    ''' <summary>
    ''' Several interface members map to the same method. Record tags any call that runs off the
    ''' form's UI thread, so an untagged entry proves the call was marshalled.
    ''' </summary>
    Public Class DelForm
        Inherits Form
        Implements IFormWithNoParamaterDelegate, IFormWithParamaterDelegate, IFormWithTwoParamaterDelegate,
            INewDelegateForm, INewTwoPDelegatewithForm
        Public Calls As New Concurrent.ConcurrentQueue(Of String)
        ''' <summary>
        ''' WithUiForm sets UiThread on the form's own thread before the form is shown.
        ''' </summary>
        Public UiThread As Integer
        Private Sub Record(s As String)
            Calls.Enqueue(s & If(Thread.CurrentThread.ManagedThreadId = UiThread, "", "!offthread"))
        End Sub
        Public Sub P0() Implements IFormWithNoParamaterDelegate.Paramsub
            Record("none")
        End Sub
        Public Sub P1(obj As Object) Implements IFormWithParamaterDelegate.Paramsub, INewDelegateForm.Paramsub
            Record(CStr(obj))
        End Sub
        Public Sub P2(obj As Object, obj2 As Object) Implements IFormWithTwoParamaterDelegate.Paramsub, INewTwoPDelegatewithForm.ParamSub
            Record(obj & "+" & obj2)
        End Sub
        Public Property AllowDelegate As Boolean = True Implements IFormWithNoParamaterDelegate.AllowDelegate, IFormWithTwoParamaterDelegate.AllowDelegate
        Public Property AllowLog As Boolean = True Implements IFormWithParamaterDelegate.AllowLog
        Public ReadOnly Property Form As Form Implements INewDelegateForm.Form, INewTwoPDelegatewithForm.Form
            Get
                Return Me
            End Get
        End Property
    End Class

    Public Class OneP
        Inherits OnePDelegate(Of DelForm, Integer)
        Public Sub New(f As DelForm)
            MyBase.New(f)
        End Sub
        Protected Overrides Sub Paramsub(obj As Integer)
            ' The "one" prefix tells this call apart from the one ParameterDelegate records.
            Frm.P1("one" & obj)
        End Sub
    End Class

    Public Class TwoP
        Inherits TwoPDelegate(Of DelForm, String, Integer)
        Public Sub New(f As DelForm)
            MyBase.New(f)
        End Sub
        Protected Overrides Sub Paramsub(obj As String, obj2 As Integer)
            Frm.P2(obj, obj2)
        End Sub
    End Class

    ' Runs a form on its own UI thread, hands it to body on the test thread, then closes it.
    Friend Shared Sub WithUiForm(body As Action(Of DelForm))
        ' f is assigned on the UI thread. It is read here only after the Shown signal, so the
        ' assignment has happened by then.
        Dim f As DelForm = Nothing
        Dim shown As New ManualResetEvent(False)
        Dim ui As New Thread(Sub()
                                 f = New DelForm()
                                 f.UiThread = Thread.CurrentThread.ManagedThreadId
                                 AddHandler f.Shown, Sub() shown.Set()
                                 Application.Run(f)
                             End Sub)
        ' A WinForms message loop needs a single-threaded apartment.
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        ' The test fails if the form is not shown within 20 seconds, and body never runs on a form
        ' that is not ready.
        Assert.True(shown.WaitOne(20000))
        Try
            body(f)
        Finally
            ' The form belongs to the UI thread, so Close is invoked there. Closing the main form
            ' ends Application.Run, which lets Join return.
            f.Invoke(New MethodInvoker(AddressOf f.Close))
            ui.Join(10000)
        End Try
    End Sub

    <Fact>
    Public Sub DelegatesRunCallsOnUiThread()
        WithUiForm(Sub(f)
                       Call New NoParameterDelegate(f).DelegateFunc()
                       Call New ParameterDelegate(f).DelegateFunc("p")
                       Call New TwoParameterDelegate(f).DelegateFunc("a", "b")
                       Call New OneP(f).DelegateFunc(1)
                       Call New TwoP(f).DelegateFunc("t", 2)
                       Call New NewDelegate(f).DelegateFunc("n")
                       Call New NewTwoPDelegate(f).DelegateFunc("x", "y")
                       ' With AllowDelegate set to False, the next call is expected to record
                       ' nothing, so the list holds only seven entries.
                       f.AllowDelegate = False
                       Call New NoParameterDelegate(f).DelegateFunc()
                       Assert.Equal({"none", "p", "a+b", "one1", "t+2", "n", "x+y"}, f.Calls.ToArray)
                   End Sub)
    End Sub
End Class
