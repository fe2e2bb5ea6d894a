' Builds queues on Queue.Synchronized, where each Enqueue, Dequeue or Count call is locked on its
' own. It also adds a delayed queue that releases an item only once DelayMs milliseconds have
' passed since its TimeAdded. QuewithDelayThread owns a QueWithDelay and a worker thread: AddItem
' stamps the time, the thread polls about every 200 ms and passes due items to an
' IDelayedObjectHandler, and stopMe ends the loop and flushes the rest. StartRunning must be
' called before anything is handled ahead of stopMe.
Imports System.Collections.Generic
Imports System.Threading

Namespace SyncQue
Public Class SyncQueue(Of t)
    Private exportQue As New Queue()
    Private syncExportQue As Queue = Queue.Synchronized(exportQue)

    Public Sub AddToque(msg As t)
       
        syncExportQue.Enqueue(msg)

    End Sub

    ''' <summary>
    ''' Moves items in FIFO order into lst until the queue is empty or Maxcount items were taken.
    ''' The limit is checked after each add, so a Maxcount of 0 or less still moves one item when
    ''' any is queued.
    ''' </summary>
    Public Sub GetQuelist(lst As List(Of t), Maxcount As Integer)
        Dim countel As Integer = 0
        While syncExportQue.Count > 0
            lst.Add(syncExportQue.Dequeue())
            countel += 1
            If countel >= Maxcount Then
                Exit While
            End If
        End While
    End Sub
    Public ReadOnly Property Count As Integer
        Get
            Return syncExportQue.Count
        End Get
    End Property
    ''' <summary>
    ''' For a value type t an empty queue returns its default, which looks the same as a queued
    ''' default value.
    ''' </summary>
    Public Function peek() As t

        If syncExportQue.Count > 0 Then
            Return syncExportQue.Peek
        End If
        Return Nothing

    End Function
    Public Function RemoveFirst() As t
        If syncExportQue.Count > 0 Then
            Return syncExportQue.Dequeue
        End If
        Return Nothing
    End Function
    Public Sub Clear()
        syncExportQue.Clear()
    End Sub
End Class
Public Class StringQue
    Private exportQue As New Queue()
    Private syncExportQue As Queue = Queue.Synchronized(exportQue)
    Public Sub AddMessage(msg As String)
        syncExportQue.Enqueue(msg)

    End Sub

    Public Sub GetMessages(lst As List(Of String), Maxcount As Integer)
        Dim countel As Integer = 0
        While syncExportQue.Count > 0
            lst.Add(syncExportQue.Dequeue())
            countel += 1
            If countel >= Maxcount Then
                Exit While
            End If
        End While
    End Sub
    Public ReadOnly Property Count As Integer
        Get
            Return syncExportQue.Count
        End Get
    End Property
    ''' <summary>
    ''' Scans a snapshot taken by ToArray, so the answer reflects the queue at that moment.
    ''' </summary>
    Public Function ContainsStr(msg As String)
        For Each str As String In syncExportQue.ToArray
            If str = msg Then
                Return True
            End If
        Next
        Return False

    End Function
    Public Sub RemoveFirst()
        If syncExportQue.Count > 0 Then
            syncExportQue.Dequeue()
        End If
    End Sub
    Public Sub Clear()
        syncExportQue.Clear()
    End Sub
End Class
Public Class SyncIntQue
    Private exportQue As New Queue()
    Private syncExportQue As Queue = Queue.Synchronized(exportQue)
    Public Sub AddInt(val As Integer)
        syncExportQue.Enqueue(val)
    End Sub

    Public Sub GetInts(lst As List(Of Integer), Maxcount As Integer)
        Dim countel As Integer = 0
        While syncExportQue.Count > 0
            lst.Add(syncExportQue.Dequeue())
            countel += 1
            If countel >= Maxcount Then
                Exit While
            End If
        End While
    End Sub
    Public ReadOnly Property Count As Integer
        Get
            Return syncExportQue.Count
        End Get
    End Property
    ''' <summary>
    ''' Valfound is the signal to check: -999 is returned when the queue is empty, but -999 can also
    ''' be a real queued value.
    ''' </summary>
    Public Function Deque(ByRef Valfound As Boolean) As Integer
        If syncExportQue.Count > 0 Then
            Valfound = True
            Return syncExportQue.Dequeue
        Else
            Valfound = False
            Return -999
        End If
    End Function
   
    Public Sub Clear()
        syncExportQue.Clear()
    End Sub

End Class
Public Class QueWithDelay

    Private exportQue As New Queue()
    Private syncExportQue As Queue = Queue.Synchronized(exportQue)
    Private _delayms As Integer
    Public Sub New(delayms As Integer)
        _delayms = delayms
    End Sub
    Public Property DelayMs As Integer
        Get
            Return _delayms
        End Get
        Set(value As Integer)
            _delayms = value
        End Set
    End Property
    Public Sub AddItem(msg As ITimeable)
        syncExportQue.Enqueue(msg)

    End Sub
    ''' <summary>
    ''' Stops at the first item not yet due, so items behind it wait even if their own TimeAdded is
    ''' earlier. With a delay of 500 ms, an item stamped at T is released at T+500 ms or later.
    ''' </summary>
    Public Sub GetMessages(lst As List(Of ITimeable))
        While syncExportQue.Count > 0
            Dim item As ITimeable = syncExportQue.Peek
            If Now < item.TimeAdded + New TimeSpan(0, 0, 0, 0, _delayms) Then
                Exit While
            End If
            lst.Add(syncExportQue.Dequeue)
        End While
    End Sub
    Public Function GetMessages() As List(Of ITimeable)
        Dim lst As New List(Of ITimeable)
        ' Holding SyncRoot keeps Peek and Dequeue paired, so another caller cannot remove the
        ' peeked item in between.
        SyncLock syncExportQue.SyncRoot
        While syncExportQue.Count > 0
            Dim item As ITimeable = syncExportQue.Peek
            If Now < item.TimeAdded + New TimeSpan(0, 0, 0, 0, _delayms) Then
                Exit While
            Else
                lst.Add(syncExportQue.Dequeue)
            End If

        End While
        End SyncLock
        Return lst
    End Function
    Public Function GetMessagesNoDelay() As List(Of ITimeable)
        Dim lst As New List(Of ITimeable)
        SyncLock syncExportQue.SyncRoot
        While syncExportQue.Count > 0
            lst.Add(syncExportQue.Dequeue)
        End While
        End SyncLock
        Return lst
    End Function
   
End Class
Public Class QuewithDelayThread
    Private qd As QueWithDelay
    Private _mshutdown As Boolean = False
    Private _thread As Thread
    Private _objh As IDelayedObjectHandler
    Public Sub New(delayms As Integer, objh As IDelayedObjectHandler)
        qd = New QueWithDelay(delayms)
        _objh = objh

    End Sub
    Public Sub StartRunning()
        _thread = New Thread(AddressOf Runthread)
        _thread.Start()
    End Sub
    ''' <summary>
    ''' Overwrites any TimeAdded the caller set, so the delay always counts from this call.
    ''' </summary>
    Public Sub AddItem(msg As ITimeable)
        msg.TimeAdded = Now
        qd.AddItem(msg)
    End Sub
    Public Property DelayMs As Integer
        Get
            Return qd.DelayMs
        End Get
        Set(value As Integer)
            qd.DelayMs = value
        End Set
    End Property
    ''' <summary>
    ''' Runs on the worker thread and calls the handler outside the queue lock. An item is handed
    ''' over between DelayMs and roughly DelayMs plus 200 ms after it was added, plus any time spent
    ''' handling earlier items.
    ''' </summary>
    Public Sub Runthread()


        While Not _mshutdown
            Dim lst As List(Of ITimeable) = qd.GetMessages()
            For Each item As ITimeable In lst
                _objh.HandleDelayedObject(item)
            Next
            Thread.Sleep(200)
        End While
    End Sub

    ''' <summary>
    ''' Ends the worker loop and waits for it to finish, then hands all remaining items to the
    ''' handler at once on the calling thread.
    ''' </summary>
    Public Sub stopMe()
        _mshutdown = True
        ' Joining from the worker itself would wait forever, so a call made from inside the
        ' handler skips the join.
        If _thread IsNot Nothing AndAlso _thread IsNot Thread.CurrentThread Then
            _thread.Join()
        End If
        ' Ignores the delay, so items not yet due are handled now on the caller's thread.
        Dim lst As List(Of ITimeable) = qd.GetMessagesNoDelay()

        For Each item As ITimeable In lst
            _objh.HandleDelayedObject(item)
        Next

    End Sub

End Class


End Namespace
