' Configures DevExpress lookup and checked-combo editors, both stand-alone controls and grid
' repository items, from lists of named objects. SQLObjectLookupBuilder builds the list data for a
' type argument t and passes it to the MustOverride SetLookupBindingSource. Its two subclasses
' apply that data to a LookUpEdit (through Properties) or to a RepositoryItemLookUpEdit
' (directly).
Imports SQLLib
Imports CR
Imports CodeEx

Namespace Redesign.EditForm.Solo
   Public Class RepccBuider
      Dim rel As DevExpress.XtraEditors.Repository.RepositoryItemCheckedComboBoxEdit
      Public Sub New(rel As DevExpress.XtraEditors.Repository.RepositoryItemCheckedComboBoxEdit)
         Me.rel = rel
      End Sub

      ''' <summary>
      ''' Binds any IList; rows are count plus one capped at 20, and an omitted ValueMember means
      ''' each item's PrimaryKey.
      ''' </summary>
      Public Sub SetBindingSource(ByVal lst As System.Collections.IList, ByVal DisplayMember As String, Optional ValueMember As String = "")
         Dim _BindingSource As New BindingSource()
         _BindingSource.DataSource = lst
         rel.DataSource = _BindingSource
         rel.DisplayMember = DisplayMember
         rel.DropDownRows = Math.Min(lst.Count + 1, 20)
         If ValueMember = "" Then
            rel.ValueMember = "PrimaryKey"
         Else
            rel.ValueMember = ValueMember
         End If
      End Sub
   End Class
   Public MustInherit Class SQLObjectLookupBuilder
      Protected MustOverride Sub SetLookupBindingSource(ByVal ld As ListData)
      ''' <summary>
      ''' Creates a blank t only to ask the service for all stored t in order and to learn which
      ''' property holds the name; ValueMember stays empty.
      ''' </summary>
      Public Shared Function GetListDataForSqlobjCol(Of t As {New, INameObject, IUniqueIDObject})(listbuider As IGetAllerByName) As ListData
         Dim lst = New ListData
         Dim obj As INameObject = New t
         lst.Lst = listbuider.GetAllByOrderFromObj(obj)
         lst.DisplayMember = obj.NameProperty
         lst.ValueMember = ""
         Return lst
      End Function
      ''' <summary>
      ''' Template step: the list is built here and its display is left to the subclass override.
      ''' </summary>
      Public Sub CreateDatasource(Of t As {New, INameObject, IUniqueIDObject})(listbuider As IGetAllerByName)
         Dim ld As ListData = GetListDataForSqlobjCol(Of t)(listbuider)
         SetLookupBindingSource(ld)
      End Sub

   End Class
   Public Class SQLObjectLookupBuilderLookUpEdit : Inherits SQLObjectLookupBuilder
      Dim _rel As DevExpress.XtraEditors.LookUpEdit
      Public Sub New(rel As DevExpress.XtraEditors.LookUpEdit)
         _rel = rel
      End Sub
      Protected Overrides Sub SetLookupBindingSource(ByVal ld As ListData)
         ' A Nothing list leaves the editor unchanged.
         If ld IsNot Nothing Then
            Dim _BindingSource As New BindingSource()
            _BindingSource.DataSource = ld.Lst
            _rel.Properties.DataSource = _BindingSource
            _rel.Properties.DisplayMember = ld.DisplayMember
            _rel.Properties.Columns.Clear()
            _rel.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {
                         New DevExpress.XtraEditors.Controls.LookUpColumnInfo(ld.DisplayMember, ld.DisplayMember)})
            ' Up to 20 rows, one per item, with no spare row: 12 items give 12 rows.
            _rel.Properties.DropDownRows = Math.Min(ld.Lst.Count, 20)
            _rel.Properties.ShowFooter = False
            _rel.Properties.ShowHeader = False
            ' With the empty ValueMember produced by GetListDataForSqlobjCol, the editor keeps
            ' whatever ValueMember it already had.
            If ld.ValueMember <> "" Then _rel.Properties.ValueMember = ld.ValueMember

         End If
      End Sub
   End Class
   Public Class SQLObjectREItemLookUpEditBuilder : Inherits SQLObjectLookupBuilder
      Dim _rel As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
      Public Sub New(rel As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit)
         _rel = rel
      End Sub
      Protected Overrides Sub SetLookupBindingSource(ByVal ld As ListData)
         If ld IsNot Nothing Then
            Dim _BindingSource As New BindingSource()
            _BindingSource.DataSource = ld.Lst
            _rel.DataSource = _BindingSource
            _rel.DisplayMember = ld.DisplayMember
            _rel.Columns.Clear()
            _rel.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {
                         New DevExpress.XtraEditors.Controls.LookUpColumnInfo(ld.DisplayMember, ld.DisplayMember)})
            ' The same sizing as the LookUpEdit variant, applied directly to the repository item.
            _rel.DropDownRows = Math.Min(ld.Lst.Count, 20)
            _rel.ShowFooter = False
            _rel.ShowHeader = False
            If ld.ValueMember <> "" Then _rel.ValueMember = ld.ValueMember

         End If
      End Sub
   End Class
End Namespace
