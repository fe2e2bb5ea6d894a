''' <summary>
''' Runs a caller's function while holding a lock on this instance and returns its result.
''' </summary>
Public Class ListSyncing


    Function TryAction(action As Func(Of Object))

        SyncLock Me

            Return action()

        End SyncLock


    End Function


    Sub test()


    End Sub
End Class
