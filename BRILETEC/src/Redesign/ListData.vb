' Bundles a list with the property names an editor should display and store, for binding lookup
' and checked combo editors.
Namespace Redesign
	Public Class ListData
		Public DisplayMember, ValueMember As String
		Public Lst As IList
		Public Sub New()

		End Sub
        Public Sub New(lst As IList, displayMember As String)
            Me.DisplayMember = displayMember
            Me.lst = lst
        End Sub
        Public Sub New(displayMember As String, valueMember As String, lst As IList)
            Me.DisplayMember = displayMember
            Me.ValueMember = valueMember
            Me.lst = lst
        End Sub


    End Class
End Namespace
