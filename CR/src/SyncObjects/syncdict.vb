' Wraps a List in ArrayList.Synchronized so that each single call, such as Add, Remove or Count,
' is locked on the wrapper's SyncRoot. Multi-step reads like Last take that SyncRoot explicitly,
' so the count check and the indexed read stay consistent.
Imports System.Collections.Generic
Namespace SyncObjects
Public Class StringList
    Private lst As New List(Of String)
    Private syncList As IList
 
    Public Sub New()
        syncList = ArrayList.Synchronized(lst)

    End Sub
    Public Sub Add(msg As String)
        syncList.Add(msg)
    End Sub
    Public Sub RemoveAt(msg As String)
        syncList.RemoveAt(msg)
    End Sub
  
    Public Sub Clear()
        syncList.Clear()
    End Sub
    Public ReadOnly Property Count As Integer
        Get
            Return syncList.Count
        End Get
    End Property
    ''' <summary>
    ''' Returns the unwrapped list, so access through it does not take the synchronized wrapper's
    ''' lock.
    ''' </summary>
    Public ReadOnly Property Innerlist() As List(Of String)
        Get
            Return lst
        End Get
    End Property

End Class
Public Class SafeList(Of t)
    Private lst As New List(Of t)
    Private syncList As IList
    Public Sub New()
        syncList = ArrayList.Synchronized(lst)

    End Sub
    ''' <summary>
    ''' Wraps the caller's list rather than copying it, so the caller's own reference sees every
    ''' change.
    ''' </summary>
    Public Sub New(lst As List(Of t))
        Me.lst = lst
        syncList = ArrayList.Synchronized(lst)
    End Sub
    Public Sub Add(msg As t)
        syncList.Add(msg)
    End Sub
    Public Sub RemoveAt(index As Integer)
        syncList.RemoveAt(index)
    End Sub
    Public Sub Remove(obj As t)
        syncList.Remove(obj)
    End Sub
    Public Sub Clear()
        syncList.Clear()
    End Sub
    ''' <summary>
    ''' Returns Nothing, the default of t, when the list is empty.
    ''' </summary>
    Public ReadOnly Property Last As t
        Get
            SyncLock syncList.SyncRoot
                If syncList.Count > 0 Then

                    Return CType(syncList(syncList.Count - 1), t)

                End If
            End SyncLock


        End Get

    End Property
    Public ReadOnly Property Count As Integer
        Get
            Return syncList.Count
        End Get
    End Property
    Public ReadOnly Property Innerlist As IList
        Get
            Return syncList
        End Get
    End Property
End Class
End Namespace
