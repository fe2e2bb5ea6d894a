' Runs an add/edit dialog for one SQLObject type. On load, it fills the lookup and checked-combo
' editors in the form's layout group. It then binds either a new t (add) or a copy of the passed
' object (edit) to the form's BindingSource and sets the caption. Save commits pending edits and
' validates; a valid object goes to SaveObject and the form closes with OK, while an invalid one
' shows its error and the form stays open. Exit closes with Cancel. EditObject just casts
' BindingSource.DataSource, so it holds a t only after frm_Load has run.
Imports System.Windows.Forms
Imports CR
Imports CodeEx
Imports SQLLib

Namespace Redesign.EditForm
   Public Class EditFormBuilder(Of t As {New, SQLObject}) : Inherits FormBuilderBase(Of t)
      Protected WithEvents _frm As IEditForm
      ''' <summary>
      ''' Object the form was opened with; Nothing means add mode, and it drives the caption,
      ''' GetDataSource and SaveObject.
      ''' </summary>
      Protected _Oldobj As t


      Public Sub New(ByVal listbuider As IService(Of t), frm As IEditForm, ByVal obj As t)
         MyBase.New(listbuider)
         _frm = frm
         _Oldobj = obj
         ' The form events are wired here, so building this object is enough to make the form
         ' work; Load triggers lookup building and data binding.
         AddHandler frm.Frm.Load, AddressOf frm_Load
         AddHandler frm.SaveBar.ItemClick, AddressOf SaveButton_ItemClick
         AddHandler frm.ExitBar.ItemClick, AddressOf ExitBar_ItemClick
         ' Built after the base constructor, so the checked-combo helper receives _tw as it stands
         ' once the base has run.
         _ccb = New CheckedComboBuilder(_tw, listbuider)
      End Sub

      ''' <summary>
      ''' In edit mode the form binds to a clone rather than to oldobj itself, so cancelling leaves
      ''' the original untouched.
      ''' </summary>
      Protected Overridable Function GetDataSource(ByVal oldobj As t) As t
         If oldobj Is Nothing Then
            Return New t
         Else
            Dim newobj As t = CType(oldobj.DBCloneMe, t)
            ' The clone is given the original's key explicitly, so the saved object keeps the
            ' identity of the record being edited.
            newobj.PrimaryKey = oldobj.PrimaryKey
            Return newobj
         End If
      End Function
      ''' <summary>
      ''' this actual save the object.The function call will be made on save button pressed
      ''' </summary>
      ''' <param name="eobj"></param>
      ''' <remarks></remarks>
      Protected Overridable Sub SaveObject(ByVal eobj As t)
         ' In edit mode the edited copy is passed to DBCopymeToTarget with _Oldobj as target; the
         ' copy itself is what gets handed to the list service.
         If _Oldobj IsNot Nothing Then eobj.DBCopymeToTarget(_Oldobj)
         listbuider.SaveObject(eobj)
      End Sub
      Protected Overridable Sub SaveButton_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
         ' Pushes the value of the control still being edited into the bound object; without this
         ' the last change could be missing when IsValid runs.
         _frm.BindingSource.EndEdit()
         Dim eobj As t = Me.EditObject
         If eobj.IsValid Then
            Me.SaveObject(eobj)
            _frm.Frm.DialogResult = DialogResult.OK
            _frm.Frm.Close()
         Else
            ' Invalid input only shows the error; the dialog result is left unset and the form
            ' stays open for correction.
            MsgBox(eobj.Error)

         End If
      End Sub

      Protected Overridable Sub ExitBar_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
         _frm.Frm.DialogResult = Windows.Forms.DialogResult.Cancel
         _frm.Frm.Close()
      End Sub
      Protected Overridable Sub frm_Load(ByVal sender As Object, ByVal e As System.EventArgs)
         ' Lookup lists are filled before the data source is set, so the editors already have
         ' their lists when the bound values arrive.
         Me.BuildLookups()
         _frm.BindingSource.DataSource = GetDataSource(_Oldobj)
         Dim nameObj As CR.INameObject = TryCast(EditObject, CR.INameObject)
         If nameObj IsNot Nothing Then
            If _Oldobj IsNot Nothing Then
               ' Caption is chosen by mode, e.g. "Edit Acme" or "Add New  Acme" (two spaces); it
               ' is only set when the object implements INameObject.
               _frm.Frm.Text = "Edit " & nameObj.Name
            Else
               _frm.Frm.Text = "Add New  " & nameObj.Name
            End If

         End If
      End Sub
      ''' <summary>
      ''' Finds the data member behind the control's EditValue binding, e.g. a binding to "Customer"
      ''' gives "Customer"; a control without such a binding gives "".
      ''' </summary>
      Private Function GetEditPropertyName(ctl As Control) As String
         ' Retrieve the Binding object for the control's EditValue property
         For Each b As Binding In ctl.DataBindings
            If b.PropertyName = "EditValue" Then
               Return b.BindingMemberInfo.BindingField
            End If
         Next
         Return ""
      End Function
      Private Function GetEditPropertyType(ctl As Control) As Type
         Dim spropName As String = GetEditPropertyName(ctl)
         Dim pd = _tw.GetPD(spropName)
         Return pd.PropertyType
      End Function
      ''' <summary>
      ''' A missing list leaves the editor as it is; otherwise it shows one header-less column of
      ''' DisplayMember values.
      ''' </summary>
      Private Sub SetLookupBindingSource(ByVal rel As DevExpress.XtraEditors.LookUpEdit, ByVal ld As ListData)
         If ld Is Nothing Then Exit Sub
         Dim _BindingSource As New BindingSource()
         _BindingSource.DataSource = ld.Lst
         rel.Properties.DataSource = _BindingSource
         rel.Properties.DisplayMember = ld.DisplayMember
         rel.Properties.Columns.Clear()
         rel.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {
           New DevExpress.XtraEditors.Controls.LookUpColumnInfo(ld.DisplayMember, ld.DisplayMember)})
         ' The drop-down shows the whole list up to 20 rows: 7 items give 7 rows, and 35 items
         ' give 20.
         rel.Properties.DropDownRows = Math.Min(ld.Lst.Count, 20)
         rel.Properties.ShowFooter = False
         rel.Properties.ShowHeader = False
         ' An empty ValueMember leaves the editor's existing ValueMember in place.
         If ld.ValueMember <> "" Then rel.Properties.ValueMember = ld.ValueMember
      End Sub
      Protected _ccb As CheckedComboBuilder
      Public Sub BuildLookups()
         For Each itm As DevExpress.XtraLayout.BaseLayoutItem In _frm.ControlGroup.Items
            ' The exact type must match, so items of classes derived from LayoutControlItem are
            ' skipped.
            If GetType(DevExpress.XtraLayout.LayoutControlItem) Is itm.GetType Then
               Dim li As DevExpress.XtraLayout.LayoutControlItem = DirectCast(itm, DevExpress.XtraLayout.LayoutControlItem)
               Dim clup As DevExpress.XtraEditors.LookUpEdit = TryCast(li.Control, DevExpress.XtraEditors.LookUpEdit)
               Dim ccob As DevExpress.XtraEditors.CheckedComboBoxEdit = TryCast(li.Control, DevExpress.XtraEditors.CheckedComboBoxEdit)
               Dim sprop As String = GetEditPropertyName(li.Control)
               ' List data registered for the property wins; the property's type is only examined
               ' when none is found.
               Dim ld = GetListData(sprop)
               If ld IsNot Nothing Then
                  ' When list data exists, a checked combo takes precedence over a lookup; other
                  ' control types are ignored.
                  If Not ccob Is Nothing Then
                     _ccb.SetCCBindingSource(ld, ccob)
                  ElseIf clup IsNot Nothing Then
                     SetLookupBindingSource(clup, ld)
                  End If
               Else
                  Dim pType As Type = _tw.GetPD(sprop).PropertyType
                  If clup IsNot Nothing Then
                     ' Fallback for lookups: enum properties list their enum values, and
                     ' SQLObject-typed properties list the stored objects of that type.
                     If pType.IsEnum Then
                        ld = GetEnumListData(pType)
                        SetLookupBindingSource(clup, ld)
                     ElseIf GetType(SQLObject).IsAssignableFrom(pType) Then
                        ld = GetListDataForSqlobjCol(pType, listbuider)
                        If ld IsNot Nothing Then
                           SetLookupBindingSource(clup, ld)
                        End If
                     End If
                  ElseIf ccob IsNot Nothing Then
                     ' Checked combos without registered list data are filled from the property's
                     ' CheckComboProperty attribute.
                     _ccb.CreatDatasource(ccob, sprop)
                  End If
               End If
            End If
         Next
      End Sub
      Public ReadOnly Property EditObject As t
         Get
            Return CType(_frm.BindingSource.DataSource, t)
         End Get
      End Property
      ''' <summary>
      ''' Nested in the generic builder so it shares t; its list service is typed to the edited
      ''' type.
      ''' </summary>
      Public Class CheckedComboBuilder
         Protected _tw As STypes.TDWrapper
         Protected listbuider As IService(Of t)


         Public Sub New(ByVal tw As STypes.TDWrapper, ByVal listbuider As IService(Of t))
            _tw = tw
            Me.listbuider = listbuider
         End Sub
         Public Sub CreatDatasource(ByVal rel As DevExpress.XtraEditors.CheckedComboBoxEdit, ByVal sprop As String)
            Dim v = GetListDataForCheckedCombo(sprop)
            If v IsNot Nothing Then SetCCBindingSource(DirectCast(v, ListData), rel)
         End Sub
         Private Function GetPropertyDatasourceType(ByVal sprop As String) As Type
            ' Only string properties qualify; the attribute's sType names the enum or object type
            ' whose values fill the combo.
            If _tw.GetPD(sprop).PropertyType Is GetType(String) Then
               Dim cc As Attributes.CheckComboProperty = DirectCast(_tw.GetAttribute(sprop, "CheckComboProperty"), Attributes.CheckComboProperty)
               If cc IsNot Nothing Then Return cc.sType


            End If

            Return Nothing
         End Function
         Protected Overridable Function GetListDataForCheckedCombo(ByVal sprop As String) As Object
            Dim stype As Type = GetPropertyDatasourceType(sprop)
            ' Without a qualifying property the result is Nothing, and CreatDatasource then leaves
            ' the editor alone.
            If stype Is Nothing Then Return Nothing

            Dim lst As ListData
            If stype.IsEnum Then
               lst = GetEnumintListData(stype)
            Else
               lst = GetListDataForSqlobjCol(stype, listbuider)
            End If
            Return lst
         End Function

         Friend Sub SetCCBindingSource(ByVal ld As ListData, ByVal rel As DevExpress.XtraEditors.CheckedComboBoxEdit)
            Dim _BindingSource As New BindingSource()
            _BindingSource.DataSource = ld.Lst
            rel.Properties.DataSource = _BindingSource
            rel.Properties.DisplayMember = ld.DisplayMember
            ' One row more than the item count, capped at 20: 5 items give 6 rows, while 19 or
            ' more give 20.
            rel.Properties.DropDownRows = Math.Min(ld.Lst.Count + 1, 20)
            ' An empty ValueMember, as in object lists, falls back to each item's PrimaryKey.
            If ld.ValueMember = "" Then
               rel.Properties.ValueMember = "PrimaryKey"
            Else
               rel.Properties.ValueMember = ld.ValueMember
            End If
         End Sub
      End Class
   End Class
End Namespace
