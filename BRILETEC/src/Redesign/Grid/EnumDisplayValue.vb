' Wraps enum values as list items whose DisplayMember is the value's text with underscores turned
' into spaces, e.g. Not_Started shows as "Not Started".
Namespace Redesign.Grid
   Public Class EnumDisplayValue
      Private Property _eval As Object = 0
      Public Sub New()
         ' Without a value the item holds the integer 0, so DisplayMember gives "0".
         _eval = 0
      End Sub
      Public Sub New(ByVal eval As Object)
         _eval = eval
      End Sub
      Public ReadOnly Property ValueMember As Object
         Get
            Return _eval
         End Get
      End Property
      Public ReadOnly Property DisplayMember As String
         Get
            Return _eval.ToString.Replace("_", " ")
         End Get
      End Property
      Public Shared Function GetEnumList(ByVal stype As Type, Optional evals As System.Collections.IEnumerable = Nothing) As Object
         Dim lst As System.Collections.Generic.List(Of EnumDisplayValue) = New System.Collections.Generic.List(Of EnumDisplayValue)()
         'Get All possible Choices 
         If evals Is Nothing Then evals = [Enum].GetValues(stype)
         'Populate from source 
         For Each eval In evals
            lst.Add(New EnumDisplayValue(eval))
         Next
         Return lst
      End Function

   End Class
End Namespace
