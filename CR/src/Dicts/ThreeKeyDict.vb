' Maps a triple of keys to one value through three levels of nested dictionaries. Add builds any
' missing outer or middle level on demand. Lookups walk the levels in order and stop at the first
' missing key. TryGetDict exposes a whole innermost dictionary for a given outer and middle key.
Namespace Dicts
Public Class ThreeKeyDict(Of A, B, C, D)


    Protected _dict As Dictionary(Of A, Dictionary(Of B, Dictionary(Of C, D)))

    Public Sub New()
        _dict = New Dictionary(Of A, Dictionary(Of B, Dictionary(Of C, D)))
    End Sub

    ''' <summary>
    ''' On a miss, item is left as the caller passed it, so callers must check the Boolean result.
    ''' </summary>
    Public Function TryGetValue(ByVal KeyA As A, ByVal KeyB As B, ByVal keyc As C, ByRef item As D) As Boolean
        If _dict.ContainsKey(KeyA) Then
            If _dict(KeyA).ContainsKey(KeyB) Then
                If _dict(KeyA)(KeyB).ContainsKey(keyc) Then
                    item = _dict(KeyA)(KeyB)(keyc)
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    Public Function Add(KeyA As A, KeyB As B, keyc As C, item As D) As C
        If _dict.ContainsKey(KeyA) = False Then
            _dict.Add(KeyA, New Dictionary(Of B, Dictionary(Of C, D)))
        End If
        If _dict(KeyA).ContainsKey(KeyB) = False Then
            _dict(KeyA).Add(KeyB, New Dictionary(Of C, D))
        End If
        ' The innermost Dictionary.Add throws ArgumentException if the same three keys are added
        ' twice. Any outer levels created just before the throw stay in place.
        _dict(KeyA)(KeyB).Add(keyc, item)

    End Function

    Public Function ContainsKey(ByVal KeyA As A, ByVal KeyB As B, ByVal keyc As C) As Boolean
        If _dict.ContainsKey(KeyA) Then
            If _dict(KeyA).ContainsKey(KeyB) Then
                If _dict(KeyA)(KeyB).ContainsKey(keyc) Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    Public Sub Clear()
        _dict.Clear()
    End Sub

    Public Function TryGetDict(ByVal keya As A, ByVal keyb As B, ByRef dict As Dictionary(Of C, D)) As Boolean
        If _dict.ContainsKey(keya) Then
            If _dict(keya).ContainsKey(keyb) Then
                ' Returns the live inner dictionary, so changes to it change this structure.
                dict = _dict(keya)(keyb)
                Return True
            End If
        End If
        Return False
    End Function
End Class
End Namespace
