' LookupBuilder binds an EditorBuilder.ListData, made of a list, a display member and a value
' member, to a LookUpEdit or a RepositoryItemLookUpEdit. It wraps the list in a BindingSource and
' shows one column for the display member, with header and footer hidden and the drop-down capped
' at 20 rows. SWLookupBuilder's overloads build that ListData from typed lists, from arbitrary
' objects wrapped in StringWrapper, from ready StringWrapper lists, or from a service query for an
' INameObject type, then delegate to LookupBuilder. Only the LookUpEdit path can preselect the
' first value.
Imports System
Imports System.Collections.Generic

Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports CR
Imports DevExpress.XtraEditors.Controls
Imports System.Windows.Forms
Imports DevExpress.Utils

Namespace NewStuff
    Public Class LookupBuilder

        Public Shared Sub UpdateLookupFromld(ByVal ld As EditorBuilder.ListData, ByVal rel As LookUpEdit, Optional setTofirstValue As Boolean = False)
            ' A new BindingSource on each call replaces whatever data source the editor had
            ' before.
            Dim bs As BindingSource = New BindingSource()
            bs.DataSource = ld.Lst
            rel.Properties.DataSource = bs
            rel.Properties.DisplayMember = ld.DisplayMember
            ' Clearing first keeps repeated calls from piling up columns.
            rel.Properties.Columns.Clear()


            ' The only column is bound to the display member, which also serves as its caption.
            rel.Properties.Columns.AddRange(New LookUpColumnInfo() {New LookUpColumnInfo(ld.DisplayMember, ld.DisplayMember, 5, FormatType.None, "", True, HorzAlignment.Near)})
            ' For example, 7 items give 7 rows, 50 items give 20, and an empty list gives 0.
            rel.Properties.DropDownRows = Math.Min(ld.Lst.Count, 20)
            rel.Properties.ShowFooter = False
            rel.Properties.ShowHeader = False
            ' An empty ValueMember leaves the editor's previous ValueMember in place rather than
            ' clearing it.
            If ld.ValueMember <> "" Then
                rel.Properties.ValueMember = ld.ValueMember
            End If

            ' The first element's ValueMember field becomes EditValue, or the element itself when
            ' there is no ValueMember. An empty list leaves EditValue unchanged.
            If (setTofirstValue AndAlso ld.Lst.Count > 0) Then
                ' CallByName reads the property by name at run time, so a name the item lacks
                ' throws here rather than at compile time.
                rel.EditValue = If(ld.ValueMember <> "", CallByName(ld.Lst(0), ld.ValueMember, CallType.Get), ld.Lst(0))
            End If
        End Sub

        ''' <summary>
        ''' Mirrors UpdateLookupFromld for repository items, with no option to set a first value.
        ''' </summary>
        Public Shared Sub UpdateRelLookupFromld(ByVal ld As EditorBuilder.ListData, ByVal rel As RepositoryItemLookUpEdit)
            Dim bs As BindingSource = New BindingSource()
            bs.DataSource = ld.Lst
            rel.DataSource = bs
            rel.DisplayMember = ld.DisplayMember
            rel.Columns.Clear()


            rel.Columns.AddRange(New LookUpColumnInfo() {New LookUpColumnInfo(ld.DisplayMember, ld.DisplayMember, 5, FormatType.None, "", True, HorzAlignment.Near)})
            rel.DropDownRows = Math.Min(ld.Lst.Count, 20)
            rel.ShowFooter = False
            rel.ShowHeader = False
            If ld.ValueMember <> "" Then
                rel.ValueMember = ld.ValueMember
            End If
        End Sub
    End Class

    Public Class SWLookupBuilder

        Public Shared Sub UpdateLookup(Of t)(ByVal lst As IList(Of t), ByVal displayMemeber As String, ByVal valuemember As String, ByVal rel As LookUpEdit, Optional ByVal setTofirstValue As Boolean = False)
            ' The cast to the non-generic IList works for List(Of t) and arrays, but throws for a
            ' list that implements only IList(Of t).
            LookupBuilder.UpdateLookupFromld(New EditorBuilder.ListData() With {.Lst = CType(lst, IList), .DisplayMember = displayMemeber, .ValueMember = valuemember}, rel, setTofirstValue)
        End Sub

        Public Shared Sub UpdateLookup(Of t)(ByVal lst As IList(Of t), ByVal displayMemeber As String, ByVal valuemember As String, ByVal rel As RepositoryItemLookUpEdit)
            LookupBuilder.UpdateRelLookupFromld(New EditorBuilder.ListData() With {.Lst = CType(lst, IList), .DisplayMember = displayMemeber, .ValueMember = valuemember}, rel)
        End Sub

        Public Shared Sub UpdateLookup(ByVal lst As IList, ByVal rel As LookUpEdit)
            Dim ld As EditorBuilder.ListData = New EditorBuilder.ListData()
            Dim wrappers As List(Of StringWrapper) = New List(Of StringWrapper)()
            ' Every item is wrapped, so any object can be shown through StringWrapper's StrValue
            ' and selected through its Value.
            For Each item As Object In lst
                wrappers.Add(New StringWrapper(item))
            Next
            ld.Lst = wrappers
            ld.DisplayMember = "StrValue"
            ld.ValueMember = "Value"
            LookupBuilder.UpdateLookupFromld(ld, rel, False)
        End Sub

        Public Shared Sub UpdateLookup(ByVal lst As List(Of StringWrapper), ByVal rel As LookUpEdit)
            LookupBuilder.UpdateLookupFromld(New EditorBuilder.ListData() With {.Lst = lst, .DisplayMember = "StrValue", .ValueMember = "Value"}, rel, False)
        End Sub

        Public Shared Sub UpdateRelLookup(ByVal lst As List(Of StringWrapper), ByVal rel As RepositoryItemLookUpEdit)
            LookupBuilder.UpdateRelLookupFromld(New EditorBuilder.ListData() With {.Lst = lst, .DisplayMember = "StrValue", .ValueMember = "Value"}, rel)
        End Sub

        ''' <summary>
        ''' An instance of t is created only to read its NameProperty and to query the service. t
        ''' needs a public parameterless constructor. If t is not an INameObject, Nothing is
        ''' returned and the editor is left untouched.
        ''' </summary>
        Public Shared Function UpdateLookup(Of t)(ByVal svc As IGetAllerByName, ByVal rel As LookUpEdit, Optional ByVal setTofirstValue As Boolean = False) As List(Of t)
            Dim result As List(Of t)
            Dim nameObj As INameObject = TryCast(Activator.CreateInstance(GetType(t)), INameObject)
            If nameObj IsNot Nothing Then
                ' With an empty ValueMember, EditValue holds the whole selected object, and any
                ' earlier ValueMember setting stays unchanged.
                Dim ld As EditorBuilder.ListData = New EditorBuilder.ListData() With {.Lst = svc.GetAllByOrderFromObj(nameObj), .ValueMember = "", .DisplayMember = nameObj.NameProperty}
                LookupBuilder.UpdateLookupFromld(ld, rel, setTofirstValue)
                ' Throws if the service returns a list that is not a List(Of t).
                result = CType(ld.Lst, List(Of t))
            Else
                result = Nothing
            End If
            Return result
        End Function
    End Class
End Namespace
