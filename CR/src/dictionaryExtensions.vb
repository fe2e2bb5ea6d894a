Imports System.Runtime.CompilerServices

Module dictionaryExtensions

    <Extension()>
    Public Sub AddTo(Of t, c As IUniqueIDObject)(ByVal dict As Dictionary(Of t, c), ByVal lst As List(Of c))
        For Each item As c In lst
            ' A duplicate PrimaryKey throws, and items added before it stay in dict.
            dict.Add(item.PrimaryKey, item)
        Next
    End Sub
End Module
