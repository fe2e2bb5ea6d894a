Imports System.Threading

''' <summary>
''' Named events by which one program tells a running instance of an application to close: the
''' instance waits on the event named after its application (CreateEventandWait), another sets it
''' (SetEventWaitHandleMsgbox). Under Mono a named event is seen only within one process.
''' </summary>
Public Module Events

    ''' <summary>
    ''' Says in a message box whether anything waits on the event named appname and, if so, sets it
    ''' once the box is closed (a window closing on the event could not close behind a modal box).
    ''' </summary>
    Public Sub SetEventWaitHandleMsgbox(ByVal appname As String)
        Dim created As Boolean
        Using ev As New EventWaitHandle(False, EventResetMode.AutoReset, appname, created)
            If created Then
                MsgBox("No running " & appname & " waits on its event.")
            Else
                MsgBox("A running " & appname & " waits on its event: OK sets it.")
                ev.Set()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Creates the event named evname and, when this call created it (created = True), blocks until
    ''' it is set. When it already existed another instance waits on it, and this returns at once.
    ''' </summary>
    Public Sub CreateEventandWait(ByVal evname As String, ByRef created As Boolean, ByVal dbg As CR.Logging.IDebugger)
        Dim ev As New EventWaitHandle(False, EventResetMode.AutoReset, evname, created)
        If created Then
            dbg.Logger.LogAlways("waiting on event " & evname)
            ev.WaitOne()
            dbg.Logger.LogAlways("event " & evname & " set")
        Else
            dbg.Logger.LogAlways("event " & evname & " already exists: another instance waits on it")
        End If
        ev.Dispose()
    End Sub
End Module
