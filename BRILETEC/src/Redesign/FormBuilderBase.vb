Imports CodeEx
Imports SQLLib
Imports CR
Imports DevExpress.XtraEditors

Namespace Redesign
   ''' <summary>
   ''' Holds the two things every builder needs: the type wrapper for t, used to look up bound
   ''' properties by name, and the record service for t, used to fetch the lists that lookups show.
   ''' </summary>
   Public Class FormBuilderBase(Of t As {SQLObject})
      ''' <summary>
      ''' Set once by the constructor through getTypeWrapper. Derived builders read property
      ''' descriptors from it with GetPD.
      ''' </summary>
      Protected _tw As STypes.TDWrapper
      Protected listbuider As CR.IService(Of t)
      Public Sub New(ByVal listbuider As CR.IService(Of t))
         Me.listbuider = listbuider
         ' getTypeWrapper is overridable and called from this constructor, so an override runs
         ' before the derived class's constructor body and must not rely on its fields.
         _tw = getTypeWrapper()
      End Sub
      ''' <summary>
      ''' By default, returns the wrapper discovered for t. Override it to supply a different
      ''' property map.
      ''' </summary>
      Protected Overridable Function getTypeWrapper() As STypes.TDWrapper
         Return STypes.Discover.GetWrapper(Of t)
      End Function
      ''' <summary>
      ''' need to over this to get the lookup set correctly
      ''' </summary>
      ''' <param name="fieldName"></param>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Public Overridable Function GetListData(ByVal fieldName As String) As ListData
         ' The base returns Nothing for every field, so BuildLookups falls back to choosing the
         ' list from the property's type. An override that returns a list for a field takes
         ' precedence for that field.
         Return Nothing
      End Function
      ''' <summary>
      ''' The type must implement INameObject and have a public parameterless constructor. The
      ''' created instance is never saved. It only serves as the template passed to
      ''' GetAllByOrderFromObj, and it names the display property through NameProperty.
      ''' </summary>
      Public Shared Function GetListDataForSqlobjCol(stype As Type, listbuider As CR.IService(Of t)) As ListData
         Dim lst As ListData = Nothing
         ' Only INameObject types produce a list. Any other type returns Nothing, and callers then
         ' leave the editor unset.
         If GetType(INameObject).IsAssignableFrom(stype) Then
            lst = New ListData
            Dim obj As INameObject = TryCast(Activator.CreateInstance(stype), INameObject)
            If obj IsNot Nothing Then
               lst.Lst = listbuider.GetAllByOrderFromObj(obj)
               lst.DisplayMember = obj.NameProperty
               ' Left empty on purpose. A lookup then keeps whatever ValueMember it already had,
               ' and a checked combo switches to PrimaryKey.
               lst.ValueMember = ""
            Else
               ' Reset so that a ListData whose Lst was never filled is not returned.
               lst = Nothing
            End If
         End If
         Return lst
      End Function
      ''' <summary>
      ''' Returns Nothing when t does not implement INameObject.
      ''' </summary>
      Protected Function GetNewDisplayobject() As CR.INameObject
         ' Unlike GetListDataForSqlobjCol, there is no IsAssignableFrom check here, and t is not
         ' constrained to New. A t without a public parameterless constructor therefore fails at
         ' run time rather than at compile time.
         Return TryCast(Activator.CreateInstance(Of t), INameObject)
      End Function

      ''' <summary>
      ''' evals is passed through unchanged to EnumDisplayValue.GetEnumList. The two member names
      ''' are the property names of the items that call returns.
      ''' </summary>
      Public Shared Function GetEnumListData(stype As Type, Optional evals As System.Collections.IEnumerable = Nothing) As ListData
         Dim lst As New ListData
         lst.Lst = Grid.EnumDisplayValue.GetEnumList(stype, evals)
         lst.DisplayMember = "DisplayMember"
         lst.ValueMember = "ValueMember"
         Return lst
      End Function
      ''' <summary>
      ''' Same shape as GetEnumListData but built by EnumDisplayint. Checked combos use this one,
      ''' while single lookups use GetEnumListData.
      ''' </summary>
      Public Shared Function GetEnumintListData(stype As Type, Optional evals As System.Collections.IEnumerable = Nothing) As ListData
         Dim lst As New ListData
         lst.Lst = Grid.EnumDisplayint.GetEnumList(stype, evals)
         lst.DisplayMember = "DisplayMember"
         lst.ValueMember = "ValueMember"
         Return lst
      End Function


   End Class
   ''' <summary>
   ''' Shared variants for use without an edit-form builder, taking any IGetAllerByName as the
   ''' record source.
   ''' </summary>
   Public Class FormBuilderBB
      ''' <summary>
      ''' Same steps as FormBuilderBase.GetListDataForSqlobjCol, except that any IGetAllerByName can
      ''' serve as the source. The IsAssignableFrom test just above the cast means the DirectCast
      ''' only sees INameObject types.
      ''' </summary>
      Public Shared Function GetListDataForSqlobjCol(stype As Type, listbuider As CR.IGetAllerByName) As ListData
         Dim lst As ListData = Nothing
         If GetType(INameObject).IsAssignableFrom(stype) Then
            lst = New ListData
            Dim obj As INameObject = DirectCast(Activator.CreateInstance(stype), INameObject)
            If obj IsNot Nothing Then
               lst.Lst = listbuider.GetAllByOrderFromObj(obj)
               lst.DisplayMember = obj.NameProperty
               lst.ValueMember = ""
            Else
               lst = Nothing
            End If
         End If
         Return lst
      End Function
      Public Shared Function GetEnumintListData(stype As Type, Optional evals As System.Collections.IEnumerable = Nothing) As ListData
         Dim lst As New ListData
         lst.Lst = Grid.EnumDisplayint.GetEnumList(stype, evals)
         lst.DisplayMember = "DisplayMember"
         lst.ValueMember = "ValueMember"
         Return lst
      End Function
      ''' <summary>
      ''' The control must already be data-bound. A control with no EditValue binding yields "", and
      ''' that empty name is then handed on to the type wrapper.
      ''' </summary>
      Private Shared Function GetEditPropertyName(ctl As Control) As String
         ' Retrieve the Binding object for the control's EditValue property
         For Each b As Binding In ctl.DataBindings
            If b.PropertyName = "EditValue" Then
               Return b.BindingMemberInfo.BindingField
            End If
         Next
         Return ""
      End Function
      ''' <summary>
      ''' t is the record type holding the bound property, not the list type. Without listbuilder,
      ''' only enum-typed attributes fill the combo.
      ''' </summary>
      Public Shared Sub SetCheckBox(Of t)(ByVal rel As DevExpress.XtraEditors.CheckedComboBoxEdit, Optional listbuilder As CR.IGetAllerByName = Nothing)
         ' The property name is read from rel's own EditValue binding, so the binding has to exist
         ' before this is called. The wrapper for t then resolves that property's
         ' CheckComboProperty attribute.
         Dim v = GetListDataForCheckedCombo(Of t)(GetEditPropertyName(rel), listbuilder)
         If v IsNot Nothing Then SetCCBindingSource(DirectCast(v, ListData), rel)
      End Sub
      ''' <summary>
      ''' Record lists arrive with an empty ValueMember, so the checked values become each record's
      ''' PrimaryKey. For rows, 30 records still give 20, because the extra row is added before the
      ''' cap.
      ''' </summary>
      Private Shared Sub SetCCBindingSource(ByVal ld As ListData, ByVal rel As DevExpress.XtraEditors.CheckedComboBoxEdit)
         Dim _BindingSource As New BindingSource()
         _BindingSource.DataSource = ld.Lst
         rel.Properties.DataSource = _BindingSource
         rel.Properties.DisplayMember = ld.DisplayMember
         rel.Properties.DropDownRows = Math.Min(ld.Lst.Count + 1, 20)
         If ld.ValueMember = "" Then
            rel.Properties.ValueMember = "PrimaryKey"
         Else
            rel.Properties.ValueMember = ld.ValueMember
         End If
      End Sub
      ''' <summary>
      ''' The wrapper is looked up on every call rather than cached, because t varies per call. Only
      ''' String properties carrying CheckComboProperty return a type. Everything else returns
      ''' Nothing.
      ''' </summary>
      Private Shared Function GetPropertyDatasourceType(Of t)(ByVal sprop As String) As Type
         Dim tw = STypes.Discover.GetWrapper(Of t)
         If tw.GetPD(sprop).PropertyType Is GetType(String) Then
            Dim cc As Attributes.CheckComboProperty = DirectCast(tw.GetAttribute(sprop, "CheckComboProperty"), Attributes.CheckComboProperty)
            If cc IsNot Nothing Then Return cc.sType
         End If

         Return Nothing
      End Function
      ''' <summary>
      ''' Enum types are listed without any service. Record types need listbuider, and without it
      ''' this returns Nothing, so SetCheckBox leaves the combo as it was.
      ''' </summary>
      Protected Shared Function GetListDataForCheckedCombo(Of t)(ByVal sprop As String, listbuider As CR.IGetAllerByName) As Object
         Dim stype As Type = GetPropertyDatasourceType(Of t)(sprop)
         If stype Is Nothing Then Return Nothing

         Dim lst As ListData = Nothing
         If stype.IsEnum Then
            ' Checked combos take the EnumDisplayint list, while single-value lookups use the
            ' EnumDisplayValue list from GetEnumListData.
            lst = GetEnumintListData(stype)
         ElseIf listbuider IsNot Nothing Then
            lst = GetListDataForSqlobjCol(stype, listbuider)
         End If
         Return lst
      End Function
      ''' <summary>
      ''' Same steps as FormBuilderBase.GetEnumListData, made available here without a generic
      ''' builder.
      ''' </summary>
      Public Shared Function GetEnumListData(stype As Type, Optional evals As System.Collections.IEnumerable = Nothing) As ListData
         Dim lst As New ListData
         lst.Lst = Grid.EnumDisplayValue.GetEnumList(stype, evals)
         lst.DisplayMember = "DisplayMember"
         lst.ValueMember = "ValueMember"
         Return lst
      End Function
      ''' <summary>
      ''' Nested so a caller can fill a standalone LookUpEdit with enum values without creating an
      ''' edit-form builder. t is the enum type itself.
      ''' </summary>
      Public Class enumLookup
         ''' <summary>
         ''' evals limits the list to the given values, and Nothing lists every value of t.
         ''' </summary>
         Public Shared Sub SetEnumLookup(Of t)(ByVal rel As DevExpress.XtraEditors.LookUpEdit, Optional evals As System.Collections.IEnumerable = Nothing)
            Dim ld = GetEnumListData(GetType(t), evals)
            SetLookupBindingSource(rel, ld)
         End Sub
      End Class
      ''' <summary>
      ''' The counterpart of enumLookup for a grid's in-place RepositoryItemLookUpEdit.
      ''' </summary>
      Public Class relenumLookup
         Public Shared Sub SetEnumLookup(Of t)(ByVal rel As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit, Optional evals As System.Collections.IEnumerable = Nothing)
            Dim ld = GetEnumListData(GetType(t), evals)
            SetLookupBindingSource(rel, ld)
         End Sub
      End Class
      ''' <summary>
      ''' A Nothing list leaves the editor untouched. Both overloads apply the same settings, one
      ''' through Properties on the editor and one directly on the repository item.
      ''' </summary>
      Friend Shared Sub SetLookupBindingSource(ByVal rel As DevExpress.XtraEditors.LookUpEdit, ByVal ld As ListData)
         If ld Is Nothing Then Exit Sub
         Dim _BindingSource As New BindingSource()
         _BindingSource.DataSource = ld.Lst
         rel.Properties.DataSource = _BindingSource
         rel.Properties.DisplayMember = ld.DisplayMember
         ' Clearing first means that calling this again replaces the single display column instead
         ' of adding another one.
         rel.Properties.Columns.Clear()
         rel.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {
           New DevExpress.XtraEditors.Controls.LookUpColumnInfo(ld.DisplayMember, ld.DisplayMember)})
         ' Rows are capped at 20 with no extra row: 3 items give 3 rows.
         rel.Properties.DropDownRows = Math.Min(ld.Lst.Count, 20)
         ' With only the display column shown, the header and footer are hidden.
         rel.Properties.ShowFooter = False
         rel.Properties.ShowHeader = False
         If ld.ValueMember <> "" Then rel.Properties.ValueMember = ld.ValueMember
      End Sub
      ''' <summary>
      ''' Repository-item overload. Every editor in the grid column that shares this item gets the
      ''' same list.
      ''' </summary>
      Friend Shared Sub SetLookupBindingSource(ByVal rel As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit, ByVal ld As ListData)
         If ld Is Nothing Then Exit Sub
         Dim _BindingSource As New BindingSource()
         _BindingSource.DataSource = ld.Lst
         rel.DataSource = _BindingSource
         rel.DisplayMember = ld.DisplayMember
         rel.Columns.Clear()
         rel.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {
           New DevExpress.XtraEditors.Controls.LookUpColumnInfo(ld.DisplayMember, ld.DisplayMember)})
         rel.DropDownRows = Math.Min(ld.Lst.Count, 20)
         rel.ShowFooter = False
         rel.ShowHeader = False
         If ld.ValueMember <> "" Then rel.ValueMember = ld.ValueMember
      End Sub
   End Class
End Namespace
