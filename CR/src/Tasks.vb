''' <summary>
''' Holds five empty classes and PropertyHelperList. PropertyHelperList resolves a path of property
''' names once, then reads or writes the property at a chosen depth of that path.
''' </summary>
Public Class Regulartimedelay
   
End Class


Public Class SavingObjectchildren

End Class

Public Class Storedprocedure
   
End Class
Public Class Tasks
    
End Class
Public Class ShowPassword

End Class
Public Class PropertyHelperList
    Private _lstph As New List(Of PropertyHelper)
    Private _ph As PropertyHelper
    Private _lstProp As List(Of String)


    Public Sub New(stype As Type, lst As List(Of String))
        _lstProp = lst
        _ph = New PropertyHelper(stype)
        Dim pcur As PropertyHelper = _ph
        For Each k As String In lst
            pcur = pcur.GetPropertyHelper(k)
            _lstph.Add(pcur)
        Next

    End Sub
    ''' <summary>
    ''' Level n uses the helper reached after n names together with the name at index n. For the
    ''' path A, B, level 1 asks the helper obtained via A for B.
    ''' </summary>
    Public Function GetValue(level As Integer, ParenttObj As Object) As Object

        If level = 0 Then
            Return _ph.GetValue(_lstProp.Item(level), ParenttObj)
        End If
        Return _lstph(level - 1).GetValue(_lstProp(level), ParenttObj)

    End Function
    Public Sub SetValue(level As Integer, objPar As Object, objchild As Object)
        If level = 0 Then
            _ph.SetValue(_lstProp.Item(level), objPar, objchild)
            Return
        End If
        _lstph(level - 1).SetValue(_lstProp(level), objPar, objchild)

    End Sub

End Class
