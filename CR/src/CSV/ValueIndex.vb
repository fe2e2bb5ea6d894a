' Splits a string and pairs each piece with its zero-based position; empty pieces are kept, so
' "a,,b" gives (0,"a"), (1,""), (2,"b").
Namespace CSV
Public Class ValueIndexBuilder
    Public Shared Function BuildSlplitvalueIndexes(ByVal str As String, Optional ByVal ch As Char = ","c) As List(Of ValueIndex)
        Dim i As Integer
        Dim lst As New List(Of ValueIndex)
        ' The separator defaults to a comma but any single character works.
        For Each st As String In str.Split(ch)
            lst.Add(New ValueIndex(i, st))
            i += 1
        Next
        Return lst
    End Function
End Class

Public Class ValueIndex
    Public Sub New(ByVal index As Integer, ByVal value As String)
        Me.Index = index
        Me.Value = value
    End Sub

    Public Property Index As Integer
    Public Property Value As String
End Class
End Namespace
