' Builds or extends dictionaries keyed by each object's PrimaryKey.
Imports CR

Module dictionaryExtensions
    Public Function GetIDDictionary(Of c As CR.IUniqueIDObject, t)(lst As List(Of c)) As Dictionary(Of t, c)
        Dim nd As New Dictionary(Of t, c)
        For Each ob In lst

            nd.Add(ob.PrimaryKey, ob)
        Next
        Return nd
    End Function


    Public Sub AddFromList(Of t, c As CR.IUniqueIDObject)(dict As Dictionary(Of t, c), lst As List(Of c))

        For Each ob In lst

            ' A key already present, from the list or from dict itself, makes Dictionary.Add throw
            ' ArgumentException.
            dict.Add(ob.PrimaryKey, ob)
        Next
    End Sub

    

End Module

#Region "for unit test"
Public Class NTOBJect
    Public ReadOnly Property T As Boolean
        Get
            Return True
        End Get
    End Property


End Class
#End Region
