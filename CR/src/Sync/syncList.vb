' Wraps a list, an array and a dictionary so that every public call goes through one private
' dispatcher. The dispatcher takes a lock, picks the operation by an enum or a null delegate, and
' runs it. Callers reach the contents only through delegates or IAction callbacks. Those callbacks
' run while the lock is held, so a callback must not wait on another thread that needs the same
' container.
Imports System.Collections.Generic

Namespace Sync
Public Class SyncActionList(Of t)
    Public Delegate Sub ListactionDelegate(lst As List(Of t))
    Private _lst As New List(Of t)


    Public Sub Add(obj As t)
        PerformAction(Nothing, obj)

    End Sub
    Public Sub PerformListActions(del As ListactionDelegate)
        PerformAction(del, Nothing)
    End Sub
    ''' <summary>
    ''' A non-null delegate wins and obj is ignored. With no delegate, obj is appended, so
    ''' Add(Nothing) appends Nothing. The result is always Nothing.
    ''' </summary>
    Public Function PerformAction(del As ListactionDelegate, obj As Object) As Object
        SyncLock _lst
            If Not del Is Nothing Then
                del(_lst)
            Else
                _lst.Add(obj)
            End If
        End SyncLock
        Return Nothing
    End Function


End Class
Public Class SyncArray(Of t)
    Public Enum reqtype
        SetallValues = 1
        getValues = 2
        ActionItems = 3
    End Enum
    Public Interface IAction
       
         Sub ActionItem(itemt As t, actionobj As Object)
    End Interface
    Protected _internalValues() As t

    ''' <summary>
    ''' Locks on the instance itself, so outside code that locks the same SyncArray also blocks
    ''' these calls. SetallValues stores the caller's array reference, not a copy.
    ''' </summary>
    Protected Overridable Function Getsetinternal(reqtype As reqtype, itemt() As t, actionh As iaction, actionobj As Object) As Object
        SyncLock Me
            Select Case reqtype
                Case reqtype.SetallValues
                    _internalValues = itemt
                    Return itemt
                Case reqtype.getValues
                    Return _internalValues
                Case reqtype.ActionItems
                    ' SetArray must have run first; IsEmpty reports whether it has.
                    For Each itm As t In _internalValues
                        actionh.ActionItem(itm, actionobj)
                    Next
                    Return Nothing
            End Select
        End SyncLock
    End Function
    Public Sub SetArray(itemt As t())
        Getsetinternal(reqtype.SetallValues, itemt, Nothing, Nothing)


    End Sub
    Public Sub ActionItems(actionh As IAction, actionobj As Object)
        Getsetinternal(reqtype.ActionItems, Nothing, actionh, actionobj)


    End Sub
    ''' <summary>
    ''' True until SetArray stores a non-null array.
    ''' </summary>
    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return _internalValues Is Nothing
        End Get
    End Property
End Class
Public Class SyncDict(Of C, T As New)
    Public Enum reqtype
        GetAdd = 1
        getValue = 2
        ActionItems = 3
        Add = 4
    End Enum
    Public Interface IAction

        Sub ActionItem(itemt As T, actionobj As Object)
    End Interface
    Private _dict As New Dictionary(Of C, T)
    ''' <summary>
    ''' The lock is on the dictionary. GetAdd returns the existing value, or creates one with New T,
    ''' stores it and hands it back both through itemt and as the return value. getValue yields
    ''' Nothing, the default of T, for a missing key. Add keeps the first value stored for a key and
    ''' ignores later ones.
    ''' </summary>
    Private Function GetSetinternal(reqtype As reqtype, keyc As C, ByRef itemt As T, action As IAction, actionobj As Object) As T
        SyncLock _dict
            Select Case reqtype
                Case reqtype.GetAdd
                    If Not _dict.TryGetValue(keyc, itemt) Then
                        itemt = New T
                        _dict.Add(keyc, itemt)
                    End If
                    Return itemt

                Case reqtype.getValue
                    If _dict.ContainsKey(keyc) Then
                        Return _dict(keyc)
                    End If
                Case reqtype.ActionItems
                    For Each itm As T In _dict.Values
                        action.ActionItem(itm, actionobj)
                    Next
                Case reqtype.Add
                    If Not _dict.ContainsKey(keyc) Then
                        _dict.Add(keyc, itemt)
                    End If
            End Select
            Return Nothing

        End SyncLock
    End Function
    Public Function GetAdd(keyc As C, ByRef itemt As T) As T
        Return GetSetinternal(reqtype.GetAdd, keyc, itemt, Nothing, Nothing)
    End Function
    Public Sub ActionItems(action As iaction, actionobj As Object)
        GetSetinternal(reqtype.ActionItems, Nothing, Nothing, action, actionobj)
    End Sub
    Public Function GetValue(keyc As C) As T
        Return GetSetinternal(reqtype.getValue, keyc, Nothing, Nothing, Nothing)
    End Function
    Public Sub Add(keyc As C, ByRef itemt As T)
        GetSetinternal(reqtype.Add, keyc, itemt, Nothing, Nothing)
    End Sub

End Class
End Namespace
