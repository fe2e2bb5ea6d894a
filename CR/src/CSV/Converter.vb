' Converts between comma-separated strings and lists of integers, longs, enum values or keyed
' objects. Join methods put commas only between items and add no quoting or spaces; parse methods
' split on commas and keep only tokens IsNumeric accepts, so "4,x,7" gives 4 and 7. Getlist is the
' parser the Contains and selection helpers build on.
Imports System.Collections
Namespace CSV
Public Class Converter
    ''' <summary>
    ''' Each item's ToString is written unchanged, e.g. {1, "a"} gives "1,a".
    ''' </summary>
    Public Shared Function Tocsvstring(ByVal lst As IList) As String
        Dim ssMain As String = ""
        For i As Integer = 0 To lst.Count - 1
            If i > 0 Then
                ssMain &= ","
            End If
            ssMain &= lst.Item(i).ToString
        Next
        Return ssMain
    End Function

    Public Shared Function GetPropertyFromAllenum(Of t)() As String
        Dim sslist As String = ""
        Dim ncount As Integer = 0
        ' Each enum value is converted to Integer, so the result lists numbers, not names, in
        ' Enum.GetValues order.
        For Each ch As Integer In [Enum].GetValues(GetType(t))
            If ncount = 0 Then
                sslist = ch
            Else
                sslist = sslist & "," & ch
            End If
            ncount = ncount + 1
        Next
        Return sslist
    End Function

    Public Shared Function GetEnumlist(Of t)(ByVal sprop As String) As List(Of t)

        Dim ch As t
        Dim lst As New List(Of t)
        For Each st As String In sprop.Split(","c)
            If IsNumeric(st) Then
                ' CShort throws for numbers outside the Short range, and IsNumeric also passes
                ' decimals such as "2.5", which CShort rounds to a whole number.
                ch = CType([Enum].ToObject(GetType(t), CShort(st)), t)
                lst.Add(ch)
            End If
        Next
        Return lst
    End Function

    Public Shared Function GetEnumPropertyString(Of t)(ByVal sprop As String) As String
        Dim ch As t
        Dim ss As String = ""
        Dim i As Integer
        ' Gives member names, e.g. "3,5" becomes the names of values 3 and 5; an undefined number
        ' prints as the number itself. i counts every token, numeric or not.
        For Each st As String In sprop.Split(","c)
            If IsNumeric(st) Then
                ch = CType([Enum].ToObject(GetType(t), CShort(st)), t)
                If i = 0 Then
                    ss = ch.ToString
                Else
                    ss &= "," & ch.ToString
                End If
            End If
            i += 1
        Next
        Return ss
    End Function

    Public Shared Function GetPropertyFromenumvals(ByVal lst As IList) As String
        Dim sslist As String = ""
        Dim ncount As Integer = 0
        For Each ch As Integer In lst
            If ncount = 0 Then
                sslist = ch
            Else
                sslist = sslist & "," & ch
            End If
            ncount = ncount + 1
        Next
        Return sslist
    End Function

    Public Shared Function ContainsEval(ByVal sprop As String, ByVal eval As Object) As Boolean
        Dim ival As Integer = CInt(eval)
        ' eval is converted with CInt, so an enum value matches its underlying number.
        Return (Getlist(sprop).Contains(ival))
    End Function

    Public Shared Function Getlonglist(ByVal sprop As String) As List(Of Long)
        Dim sparr As String() = sprop.Split(","c)
        Dim lst As New List(Of Long)
        For Each st As String In sparr
            If IsNumeric(st) Then
                lst.Add(CLng(st))
            End If
        Next
        Return lst
    End Function

    Public Shared Function Getlist(ByVal sprop As String) As List(Of Integer)
        Dim lst As New List(Of Integer)
        ' A null string gives an empty list instead of an error.
        If sprop Is Nothing Then
            Return lst
        End If
        For Each st As String In sprop.Split(","c)
            If IsNumeric(st) Then
                lst.Add(CInt(st))
            End If
        Next
        Return lst
    End Function

    Public Shared Function GetChosenFromlist(Of t As IUniqueIDObject)(ByVal sprop As String, ByVal lst As List(Of t)) As List(Of t)
        Dim lstpks As List(Of Integer) = Getlist(sprop)
        Dim newlst As New List(Of t)
        For Each it As t In lst
            ' Output keeps lst's order; repeats in sprop don't repeat items, and each primary key
            ' must convert with CInt.
            If lstpks.Contains(CInt(it.PrimaryKey)) Then
                newlst.Add(it)
            End If
        Next
        Return newlst
    End Function

    Public Shared Function Contains(ByVal sprop As String, ByVal pk As Integer) As Boolean
        Return (Getlist(sprop).Contains(pk))
    End Function

    Public Shared Function GetPropertyFromList(Of t As IUniqueIDObject)(ByVal lst As List(Of t)) As String
        Dim sslist As String = ""
        Dim ncount As Integer = 0

        For Each it As t In lst
            If ncount = 0 Then
                ' Produces the string Getlist parses back, e.g. keys 3 and 9 give "3,9".
                sslist = it.PrimaryKey
            Else
                sslist = sslist & "," & it.PrimaryKey
            End If
            ncount = ncount + 1
        Next
        Return sslist
    End Function

    Public Shared Function GetPropertyFromLongs(ByVal lst As List(Of Long)) As String
        Dim sslist As String = ""
        Dim ncount As Integer = 0

        For Each it As Long In lst
            If ncount = 0 Then
                sslist = it
            Else
                sslist = sslist & "," & it
            End If
            ncount = ncount + 1
        Next
        Return sslist
    End Function
End Class
End Namespace
