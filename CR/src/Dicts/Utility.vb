' Formats a dictionary's count and its keys or values into one line of text, in enumeration order.
' For keys 1 and 2, GetKeystring gives "dictionary count = 2 key 1 , key 2", and an empty
' dictionary gives "dictionary count = 0 ".
Namespace Dicts
Public Class Utility
    Public Shared Function GetKeystring(Of t, c)(dict As Dictionary(Of t, c)) As String
        Dim txt As String = "dictionary count = " & dict.Count & " "
        Dim iCounter As Integer

        For Each key As t In dict.Keys
            If iCounter > 0 Then
                txt = txt & " , key " & key.ToString()
            Else
                txt = txt & "key " & key.ToString()
            End If
            iCounter = iCounter + 1
        Next
        Return txt
    End Function

    Public Shared Function GetValuesString(Of t, c)(dict As Dictionary(Of t, c)) As String
        Dim txt As String = "dictionary count = " & dict.Count & " "
        Dim iCounter As Integer

        For Each key As t In dict.Keys
            If iCounter > 0 Then
                ' ToString is called on each value, so every value must be non-Nothing.
                txt = txt & " , value " & dict(key).ToString()
            Else
                txt = txt & "value " & dict(key).ToString()
            End If
            iCounter = iCounter + 1
        Next
        Return txt
    End Function

End Class
End Namespace
