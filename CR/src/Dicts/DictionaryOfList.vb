' Groups many values under one key by keeping a List per key, and creates each list the first time
' Add sees its key. Lookups treat a missing key and a Nothing list alike, as "not present".
' InnerDict, Keys and Values hand out the live dictionary and its views, not copies.
Namespace Dicts
Public Class DictionaryOfList(Of t, c)

    Private _dict As New Dictionary(Of t, List(Of c))

    Public ReadOnly Property InnerDict As Dictionary(Of t, List(Of c))
        Get
            Return _dict
        End Get
    End Property

    Public Function Contains(key As t, obj As c) As Boolean
        If _dict.ContainsKey(key) = False Then
            'object not a member as list not yet exists
            Return False
        End If
        Dim lst As List(Of c) = _dict(key)
        ' The indexer setter can store Nothing as a list, so a key can exist with no list behind
        ' it.
        If lst IsNot Nothing Then
            Return lst.Contains(obj)
        End If
        Return False
    End Function

    Public Function ContainsKey(key As t) As Boolean
        Return _dict.ContainsKey(key)
    End Function

    Public Sub Add(key As t, obj As c)
        Dim lst As List(Of c)
        If _dict.ContainsKey(key) = False Then
            'doesn't exist so create
            lst = New List(Of c)
            _dict.Add(key, lst)
        Else
            lst = _dict(key)
        End If
        lst.Add(obj)
    End Sub

    ''' <summary>
    ''' Get returns Nothing for an unknown key. Set only replaces the list of an existing key and
    ''' silently ignores new keys, so new keys must come through Add.
    ''' </summary>
    Default Public Property ItemList(key As t) As List(Of c)
        Get
            If _dict.ContainsKey(key) Then
                Return _dict(key)
            End If
            Return Nothing
        End Get
        Set(value As List(Of c))
            If _dict.ContainsKey(key) Then
                _dict(key) = value
            End If
        End Set
    End Property

    Public ReadOnly Property Keys As Dictionary(Of t, List(Of c)).KeyCollection
        Get
            Return _dict.Keys
        End Get
    End Property

    Public ReadOnly Property Values As Dictionary(Of t, List(Of c)).ValueCollection
        Get
            Return _dict.Values
        End Get
    End Property


End Class
End Namespace
