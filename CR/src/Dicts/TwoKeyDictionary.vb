' Maps a pair of keys to one value, using an outer dictionary of inner dictionaries keyed by the
' second key. AddItem creates inner dictionaries on demand and keeps the first value for a pair.
' Remove prunes an outer key once its inner dictionary is empty. Performaction walks every pair in
' enumeration order and hands each to an IActionHandler as a Combovals, with its position. Several
' members return the live inner dictionaries rather than copies.
Namespace Dicts
Public Class TwokeyDictionary(Of A, B, C)


    ''' <summary>
    ''' Snapshot of one visited pair plus its zero-based positions. aindex is the position among
    ''' outer keys, and bindex the position within that key's inner dictionary.
    ''' </summary>
    Public Class Combovals
        Public keyA As A
        Public Keyb As B
        Public ItemC As C
        Public aindex As Integer
        Public bindex As Integer

        Public Sub New(keyA As A, keyb As B, keyc As C, dict As Dictionary(Of A, Dictionary(Of B, C)))
            Me.keyA = keyA
            Me.Keyb = keyb
            Me.ItemC = keyc
            _dict = dict
        End Sub

        Private _dict As Dictionary(Of A, Dictionary(Of B, C))

        Public ReadOnly Property WasLastA() As Boolean
            Get
                ' Example: with 3 outer keys, WasLastA is True only when aindex = 2. The count is
                ' read when the property is called, so it reflects later additions or removals.
                Return _dict.Keys.Count - 1 = aindex
            End Get
        End Property

        Public ReadOnly Property WasLastB() As Boolean
            Get
                Return _dict(keyA).Keys.Count - 1 = bindex
            End Get
        End Property




    End Class

    Public Interface IActionHandler

        Sub PerformAction(cb As Combovals)

    End Interface

    ''' <summary>
    ''' icounterA starts at 0 and rises once per outer key. icounterb resets to 0 for each outer
    ''' key. The handler runs inside both For Each loops, so adding or removing keys from within it
    ''' makes the enumerators throw.
    ''' </summary>
    Public Sub Performaction(ah As IActionHandler)

        Dim cb As Combovals
        Dim icounterA As Integer
        Dim icounterb As Integer


        For Each keya As A In _dict.Keys
            icounterb = 0

            For Each keyb As B In _dict(keya).Keys
                cb = New Combovals(keya, keyb, _dict(keya)(keyb), _dict)
                cb.aindex = icounterA
                cb.bindex = icounterb
                ah.PerformAction(cb)
                icounterb += 1
            Next

            icounterA += 1
        Next

    End Sub

    Protected _dict As Dictionary(Of A, Dictionary(Of B, C))


    Public Sub New()
        _dict = New Dictionary(Of A, Dictionary(Of B, C))
    End Sub

    Public ReadOnly Property KeyAlist As List(Of A)
        Get
            Dim lst As New List(Of A)
            For Each Key As A In (_dict.Keys)
                lst.Add(Key)
            Next
            Return lst
        End Get
    End Property

    Public Sub SetValue(ByVal KeyA As A, ByVal KeyB As B, ByVal item As C)
        If _dict.ContainsKey(KeyA) AndAlso _dict(KeyA).ContainsKey(KeyB) Then
            _dict(KeyA)(KeyB) = item
        End If

    End Sub

    Public Function TryGetValue(ByVal KeyA As A, ByVal KeyB As B, ByRef item As C) As Boolean
        If _dict.ContainsKey(KeyA) Then
            If _dict(KeyA).ContainsKey(KeyB) Then
                item = _dict(KeyA)(KeyB)
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Gives the first value in the inner dictionary's enumeration order. The Count check avoids
    ''' entering the loop for an empty inner dictionary, such as one made by AddDictionary.
    ''' </summary>
    Public Function TryGetFirstValue(ByVal KeyA As A, ByRef ITEMC As C) As Boolean
        If _dict.ContainsKey(KeyA) AndAlso _dict(KeyA).Count > 0 Then
            For Each item As C In _dict(KeyA).Values
                ITEMC = item
                Return True
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Unlike Dictionary.Add, an existing pair is left unchanged instead of throwing, so the first
    ''' value added wins. SetValue is the way to overwrite one.
    ''' </summary>
    Public Function AddItem(KeyA As A, KeyB As B, item As C) As C
        If _dict.ContainsKey(KeyA) = False Then
            _dict.Add(KeyA, New Dictionary(Of B, C))
            _dict(KeyA).Add(KeyB, item)
        ElseIf _dict(KeyA).ContainsKey(KeyB) = False Then
            _dict(KeyA).Add(KeyB, item)
        End If
    End Function

    ''' <summary>
    ''' Sums inner counts as a Long across all outer keys. An empty inner dictionary adds 0.
    ''' </summary>
    Public ReadOnly Property ItemCount() As Long
        Get
            Dim icount As Long
            For Each dict As Dictionary(Of B, C) In _dict.Values
                icount = icount + dict.Count
            Next
            Return icount
        End Get
    End Property

    ''' <summary>
    ''' returns the count of number of items that use this key
    ''' </summary>
    ''' <param name="KeyA">key</param>
    ''' <returns></returns>
    Public Function Count(ByVal KeyA As A) As Integer
        If _dict.ContainsKey(KeyA) Then
            Return _dict(KeyA).Count
        End If
        Return 0
    End Function

    Public Function ContainsKey(ByVal KeyA As A, ByVal KeyB As B) As Boolean
        If _dict.ContainsKey(KeyA) Then
            Return _dict(KeyA).ContainsKey(KeyB)
        End If
        Return False
    End Function

    Public Function ContainsKey(KeyA As A) As Boolean
        Return _dict.ContainsKey(KeyA)
    End Function

    Public Sub Clear()
        _dict.Clear()
    End Sub

    ''' <summary>
    ''' Example: if "x" holds only "b1", Remove("x","b1") empties it and drops "x" as well. An
    ''' existing "x" with an already empty dictionary is also dropped, even when keyb is absent.
    ''' </summary>
    Public Sub Remove(ByVal keya As A, ByVal keyb As B)
        If _dict.ContainsKey(keya) Then
            Dim dict As Dictionary(Of B, C) = _dict(keya)
            If dict.ContainsKey(keyb) Then
                dict.Remove(keyb)
            End If
            If dict.Count = 0 Then
                _dict.Remove(keya)
            End If
        End If
    End Sub

    ''' <summary>
    ''' For an unknown key this returns a new dictionary that is not stored, so items added to it
    ''' are lost.
    ''' </summary>
    Public Function KeyADict(Keya As A) As Dictionary(Of B, C)
        If _dict.ContainsKey(Keya) Then
            Return _dict(Keya)
        Else
            Return New Dictionary(Of B, C)
        End If
    End Function

    ''' <summary>
    ''' Collects the value stored under KeyB from every outer key, in outer enumeration order. Outer
    ''' keys without KeyB are skipped.
    ''' </summary>
    Public Function GetKeyBList(KeyB As B) As List(Of C)
        Dim lst As New List(Of C)
        For Each dict As Dictionary(Of B, C) In _dict.Values
            If dict.ContainsKey(KeyB) Then
                lst.Add(dict(KeyB))
            End If
        Next
        Return lst

    End Function

    ''' <summary>
    ''' returns a list of all the items
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Values As List(Of C)
        Get
            Dim lst As New List(Of C)
            For Each dict As Dictionary(Of B, C) In _dict.Values
                For Each item As C In dict.Values
                    lst.Add(item)
                Next
            Next
            Return lst
        End Get
    End Property



    'dictionary access


    Public Sub AddDictionary(keya As A)
        If Not _dict.ContainsKey(keya) Then
            _dict.Add(keya, New Dictionary(Of B, C))
        End If
    End Sub

    Public Function TryGetdict(keya As A, ByRef dict As Dictionary(Of B, C)) As Boolean
        Return _dict.TryGetValue(keya, dict)
    End Function

    Public ReadOnly Property Dicts As Dictionary(Of A, Dictionary(Of B, C)).ValueCollection
        Get
            Return _dict.Values
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing rather than an empty collection for an unknown key.
    ''' </summary>
    Public Function GetKeyAValues(keyA As A) As Dictionary(Of B, C).ValueCollection
        If _dict.ContainsKey(keyA) Then
            Return _dict(keyA).Values
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a filtered copy holding every pair whose value satisfies func, keeping both keys. The
    ''' values themselves are shared, not cloned.
    ''' </summary>
    Public Function GetDictNewdict(func As Func(Of C, Boolean)) As TwokeyDictionary(Of A, B, C)
        Dim dnew As New TwokeyDictionary(Of A, B, C)

        Dim item As C
        For Each keya As A In _dict.Keys
            For Each keyb As B In _dict(keya).Keys
                item = _dict(keya)(keyb)
                If func.Invoke(item) Then
                    dnew.AddItem(keya, keyb, item)
                End If
            Next
        Next
        Return dnew
    End Function

    ''' <summary>
    ''' Takes the first outer key in enumeration order, then the first value under it. defval is
    ''' used only when there are no outer keys at all.
    ''' </summary>
    Public Function GetFirstItem(defval As C) As C
        If _dict.Count > 0 Then
            Return _dict(_dict.Keys(0)).Values(0)
        Else
            Return defval
        End If
    End Function
End Class
End Namespace
