' Handles an ITimeable object, which carries the time it was added.
Namespace SyncQue
Public Interface IDelayedObjectHandler
    Sub HandleDelayedObject(ito As ITimeable)

End Interface
End Namespace
