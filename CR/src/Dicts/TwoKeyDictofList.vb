' Appends any number of values, duplicates included, to a List reached by two keys. Add creates
' the outer dictionary, inner dictionary and list as needed, and TryGetValue hands back that live
' list.
Namespace Dicts
Public Class TwoKeyDictofList(Of A, B, C)


    Protected _dict As Dictionary(Of A, Dictionary(Of B, List(Of C)))

    Public Sub New()
        _dict = New Dictionary(Of A, Dictionary(Of B, List(Of C)))
    End Sub

    ''' <summary>
    ''' lst is untouched on a miss, and on a hit it is the stored list itself, so appending to it
    ''' changes the dictionary.
    ''' </summary>
    Public Function TryGetValue(ByVal KeyA As A, ByVal KeyB As B, ByRef lst As List(Of C)) As Boolean
        If _dict.ContainsKey(KeyA) Then
            If _dict(KeyA).ContainsKey(KeyB) Then
                lst = _dict(KeyA)(KeyB)
                Return True
            End If
        End If
        Return False
    End Function

    Public Function Add(KeyA As A, KeyB As B, item As C) As C
        Dim dict As Dictionary(Of B, List(Of C))
        Dim lst As List(Of C)
        If _dict.ContainsKey(KeyA) Then
            'has KeyA so does it have B?
            If _dict(KeyA).ContainsKey(KeyB) Then
                lst = _dict(KeyA)(KeyB)
            Else
                'has KeyA but no B
                lst = New List(Of C)
                _dict(KeyA).Add(KeyB, lst)
            End If

        Else
            'doesn't have KeyA
            dict = New Dictionary(Of B, List(Of C))
            lst = New List(Of C)
            dict.Add(KeyB, lst)
            _dict.Add(KeyA, dict)
        End If
        ' Every call appends, so repeated Add calls with the same keys and item store the item
        ' repeatedly.
        lst.Add(item)

    End Function


    Public Sub Clear()
        _dict.Clear()

    End Sub

End Class
End Namespace
