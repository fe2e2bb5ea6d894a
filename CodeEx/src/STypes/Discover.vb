Namespace STypes
''' <summary>
''' Hands out one TDWrapper per type.
''' </summary>
Public Class Discover
    ''' <summary>
    ''' One wrapper per type, kept for the process's life; nothing removes entries.
    ''' </summary>
    Private Shared ReadOnly _wrappers As New Dictionary(Of Type, TDWrapper)

    Public Shared Function GetWrapper(stype As Type) As TDWrapper
        ' Lookup and Add share the lock, so concurrent first calls for a type get one wrapper and
        ' Add never sees a duplicate key.
        SyncLock _wrappers
            Dim tw As TDWrapper = Nothing
            If Not _wrappers.TryGetValue(stype, tw) Then
                tw = New TDWrapper(stype)
                _wrappers.Add(stype, tw)
            End If
            Return tw
        End SyncLock
    End Function

    Public Shared Function GetWrapper(Of t)() As TDWrapper
        Return GetWrapper(GetType(t))
    End Function
End Class
End Namespace
