' Gives an object a settable time at which it was added.
Namespace SyncQue
Public Interface ITimeable
    Property TimeAdded As DateTime
End Interface
End Namespace
