' Fills a DevExpress checked combo box that is bound on its own, outside the edit-form builder. It
' finds the property behind the control's EditValue binding. If that property is a string with a
' CheckComboProperty attribute, it fills the drop-down with that type's enum values or stored
' objects, fetched through an IGetAllerByName.
Imports SQLLib
Imports CodeEx
Imports CR

Namespace Redesign.EditForm.Solo
   Public Class CCBBuilder
      Protected _tw As STypes.TDWrapper
      Protected listbuider As IGetAllerByName

      ''' <summary>
      ''' Obtains the property wrapper for stype from STypes.Discover; the other constructor takes a
      ''' ready wrapper.
      ''' </summary>
      Public Sub New(stype As Type, ByVal listbuider As IGetAllerByName)
         _tw = STypes.Discover.GetWrapper(stype)
         Me.listbuider = listbuider
      End Sub

      Public Sub New(ByVal tw As STypes.TDWrapper, ByVal listbuider As IGetAllerByName)
         _tw = tw
         Me.listbuider = listbuider
      End Sub
      Public Sub Build(ByVal rel As DevExpress.XtraEditors.CheckedComboBoxEdit)
         ' An unbound control yields "", which is then looked up as a property name.
         Dim sprop As String = GetEditPropertyName(rel)
         CreatDatasource(rel, sprop)
      End Sub
      ''' <summary>
      ''' Returns the data member behind the EditValue binding, or "" when the control has none.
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
      Public Sub CreatDatasource(ByVal rel As DevExpress.XtraEditors.CheckedComboBoxEdit, ByVal sprop As String)
         Dim v = GetListDataForCheckedCombo(sprop)
         If v IsNot Nothing Then SetCCBindingSource(DirectCast(v, ListData), rel)
      End Sub
      Private Function GetPropertyDatasourceType(ByVal sprop As String) As Type
         ' Only string properties that carry the attribute produce a type; anything else yields
         ' Nothing, so the combo is left unfilled.
         If _tw.GetPD(sprop).PropertyType Is GetType(String) Then
            Dim cc As Attributes.CheckComboProperty = DirectCast(_tw.GetAttribute(sprop, "CheckComboProperty"), Attributes.CheckComboProperty)
            If cc IsNot Nothing Then Return cc.sType


         End If

         Return Nothing
      End Function
      ''' <summary>
      ''' Both member names are fixed, so the combo reads DisplayMember and ValueMember from each
      ''' item; evals is passed through unchanged.
      ''' </summary>
      Public Shared Function GetEnumintListData(stype As Type, Optional evals As System.Collections.IEnumerable = Nothing) As ListData
         Dim lst As New ListData
         lst.Lst = Grid.EnumDisplayint.GetEnumList(stype, evals)
         lst.DisplayMember = "DisplayMember"
         lst.ValueMember = "ValueMember"
         Return lst
      End Function
      ''' <summary>
      ''' Returns Nothing for types that do not implement INameObject. Otherwise a throwaway
      ''' instance, made with the parameterless constructor, supplies both the ordered list from the
      ''' service and the display property name.
      ''' </summary>
      Public Shared Function GetListDataForSqlobjCol(stype As Type, listbuider As IGetAllerByName) As ListData
         Dim lst As ListData = Nothing
         If GetType(INameObject).IsAssignableFrom(stype) Then
            lst = New ListData
            Dim obj As INameObject = DirectCast(Activator.CreateInstance(stype), INameObject)
            If obj IsNot Nothing Then
               lst.Lst = listbuider.GetAllByOrderFromObj(obj)
               lst.DisplayMember = obj.NameProperty
               ' Left empty on purpose: SetCCBindingSource maps an empty ValueMember to
               ' "PrimaryKey".
               lst.ValueMember = ""
            Else
               lst = Nothing
            End If
         End If
         Return lst
      End Function
      Protected Overridable Function GetListDataForCheckedCombo(ByVal sprop As String) As Object
         Dim stype As Type = GetPropertyDatasourceType(sprop)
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
         ' Item count plus one, capped at 20; e.g. 4 items give 5 rows.
         rel.Properties.DropDownRows = Math.Min(ld.Lst.Count + 1, 20)
         If ld.ValueMember = "" Then
            rel.Properties.ValueMember = "PrimaryKey"
         Else
            rel.Properties.ValueMember = ld.ValueMember
         End If
      End Sub

   End Class
End Namespace
