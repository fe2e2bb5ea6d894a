' Configures DevExpress grid columns and form editors from the properties of a model type t, using
' a property helper to get each bound field's type. Date columns get a short-date format,
' untouched spin editors get an integer format and range, and lookup editors get their item lists.
' A lookup list comes from an enum, from a builder registered per field name, or from a
' name-object service. Call SetService and SetLookupBuilder before the build methods, because the
' builders read _service and _DictLB when they run. Form editors are found by walking either a
' layout group tree or a control's direct children.
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Windows.Forms
Imports CodeRepository
Imports System.Reflection
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraLayout
Imports BRILETEC.CR
Imports SQLLib

Public Class EditorBuilder
    ''' <summary>
    ''' Supplies the list for one field's lookup when the default enum or name-object source is not
    ''' wanted; it is looked up by the grid column's FieldName.
    ''' </summary>
    Public Interface IListDataBuilder
        Function BuildListData(Of t)(sproperty As String) As ListData
    End Interface
    ''' <summary>
    ''' Item list plus the member names a lookup shows and returns. An empty ValueMember leaves the
    ''' editor's ValueMember unchanged.
    ''' </summary>
    Public Class ListData
        Public DisplayMember As String
        Public ValueMember As String
        Public Lst As IList
    End Class
    ''' <summary>
    ''' Read only by GetLookUpEditList. BuildgridLookups uses the service passed to it for its
    ''' name-object path instead.
    ''' </summary>
    Dim _service As CR.IGetAllerByName
    ''' <summary>
    ''' Keyed by property name with the default case-sensitive string comparison. An entry here
    ''' takes precedence over the name-object and GetLookUpEditList paths in BuildgridLookups, but
    ''' enum fields are handled before this dictionary is checked.
    ''' </summary>
    Dim _DictLB As New Dictionary(Of String, IListDataBuilder)
    Public Class MinMax
        Public min As Integer
        Public max As Integer
        Public Sub New(min As Integer, max As Integer)
            Me.min = min
            Me.max = max
        End Sub
    End Class

    Public Sub SetService(service As CR.IGetAllerByName)
        _service = service
    End Sub

    Public Sub SetGridDefaults(Of t)(gv As GridView, Optional allowaddrows As Boolean = True)
        Dim ph As New PropertyHelper(Of t)
        gv.GridControl.ShowOnlyPredefinedDetails = True
        For Each col As DevExpress.XtraGrid.Columns.GridColumn In gv.Columns
            ' Date columns are touched only when no format string is set yet, so formats set in
            ' the designer survive. Non-date columns go to the spin check, which ignores any
            ' column without a spin editor.
            If ph.IsPropertyType(Of Date)(col.FieldName) Then
                If col.DisplayFormat.FormatString = "" Then
                    col.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
                    col.DisplayFormat.FormatString = "d"
                    col.OptionsFilter.AllowFilter = False

                End If
            Else
                UpdateGridSpinDefault(col)
            End If
            col.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
            col.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near

        Next
        gv.OptionsView.ShowGroupPanel = False
        ' Without add rows the new-item row is also hidden (None); otherwise it sits at the bottom
        ' of the grid.
        If allowaddrows Then
            gv.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.True
            gv.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom

        Else
            gv.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.False
            gv.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.None
        End If
        gv.OptionsDetail.SmartDetailExpand = True
        gv.OptionsDetail.AllowExpandEmptyDetails = True
        gv.OptionsView.ShowViewCaption = False
    End Sub

    Private Sub UpdateGridSpinDefault(col As DevExpress.XtraGrid.Columns.GridColumn)
        Dim sped = TryCast(col.ColumnEdit, RepositoryItemSpinEdit)

        If sped IsNot Nothing Then
            ' Only a spin editor still in its untouched state (min 0, max 0, increment 1, float)
            ' is reformatted, so a range set deliberately elsewhere is kept.
            If Isdefaultspin(sped) Then
                sped.DisplayFormat.FormatString = "0"
                sped.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric

                sped.EditFormat.FormatString = "0"
                sped.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                sped.IsFloatValue = False
                sped.Mask.EditMask = "0#########"
                ' Runs last so the range from the overridable GetSpinMINMax (0 to 999999 by
                ' default) replaces the 0/0 bounds that made the editor count as default.
                SetSpinMaxMin(sped)


            End If
        End If



    End Sub
    Private Function Isdefaultspin(spedit As RepositoryItemSpinEdit) As Boolean
        If spedit.MaxValue = 0 AndAlso spedit.Increment = 1 AndAlso spedit.IsFloatValue AndAlso spedit.MinValue = 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    Protected Overridable Sub SetSpinMaxMin(spedit As RepositoryItemSpinEdit)
        ' Me(spedit) calls the default property GetSpinMINMax, so a subclass can give each editor
        ' its own range by overriding it.
        Dim mm = Me(spedit)
        spedit.MaxValue = mm.max
        spedit.MinValue = mm.min
    End Sub
    Default Protected Overridable ReadOnly Property GetSpinMINMax(spedit As RepositoryItemSpinEdit) As MinMax
        Get
            Return New MinMax(0, 999999)
        End Get
    End Property

    Public Sub SetLookupBuilder(sprop As String, value As IListDataBuilder)
        ' Replaces any existing builder for the same property, so the last registration wins.
        If _DictLB.ContainsKey(sprop) Then
            _DictLB(sprop) = value
        Else
            _DictLB.Add(sprop, value)
        End If

    End Sub

    ''' <summary>
    ''' Fills every lookup-edit column in the view. The source is tried in a fixed order: enum type
    ''' first, then a registered builder, then a fresh instance of an INameObject type whose list
    ''' comes from the service, and finally GetLookUpEditList. Columns with any other editor are
    ''' left alone.
    ''' </summary>
    Public Function BuildgridLookups(Of t As SqlObject)(cv As ColumnView, service As CR.IGetAllerByName)
        Dim ph As New PropertyHelper(Of t)
        Dim ld As ListData
        For Each col As DevExpress.XtraGrid.Columns.GridColumn In cv.Columns

            If col.ColumnEdit IsNot Nothing Then

                Dim rel = TryCast(col.ColumnEdit, RepositoryItemLookUpEdit)
                If rel IsNot Nothing Then
                    Dim propType As Type = ph.GetPropertyType(col.FieldName)


                    If propType.IsEnum Then
                        ld = CreateEnumWrapperLD(propType)

                        UpdateGridLookup(rel, ld)


                    ElseIf Not _DictLB.ContainsKey(col.FieldName) Then
                        If GetType(INameObject).IsAssignableFrom(propType) Then
                            ld = New ListData
                            ' A throwaway instance of the property type is created only so it can
                            ' be passed to GetList and asked for its NameProperty. This needs a
                            ' public parameterless constructor.
                            Dim nobj = DirectCast(Activator.CreateInstance(propType), CR.INameObject)
                            ld.Lst = GetList(service, nobj, col.FieldName)
                            ld.DisplayMember = nobj.NameProperty
                            ld.ValueMember = ""
                            UpdateGridLookup(rel, ld)
                        Else
                            ld = GetLookUpEditList(Of t)(col.FieldName, ph)
                            UpdateGridLookup(rel, ld)
                        End If
                    Else
                        ld = _DictLB(col.FieldName).BuildListData(Of t)(col.FieldName)
                        UpdateGridLookup(rel, ld)
                    End If
                    
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' A Nothing list (for example, a builder asked for a different property) leaves the editor
    ''' unchanged. The list is wrapped in a new BindingSource, and the editor shows a single display
    ''' column with the header and footer hidden.
    ''' </summary>
    Private Sub UpdateGridLookup(rel As RepositoryItemLookUpEdit, ld As ListData)
        If ld IsNot Nothing Then
            Dim bs As New BindingSource
            bs.DataSource = ld.Lst
            rel.DataSource = bs
            rel.DisplayMember = ld.DisplayMember
            rel.Columns.Clear()
            rel.Columns.AddRange({New LookUpColumnInfo(ld.DisplayMember, ld.DisplayMember, 5,
            DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near)})
            ' The drop-down height is capped at 20 rows. With 35 items it shows 20; with 3 items
            ' it shows 3.
            rel.DropDownRows = Math.Min(ld.Lst.Count, 20)
            rel.ShowFooter = False
            rel.ShowHeader = False
            If ld.ValueMember <> "" Then
                rel.ValueMember = ld.ValueMember
            End If

        End If

    End Sub
    Public Sub BuildEnumLookupandSpins(Of t)(lcgParent As LayoutControlGroup)
        LocalBuildEnumLookupandSpins(Of t)(lcgParent)
    End Sub
    Public Sub BuildFormSpinsandLookups(Of t)(parentctl As Control)
        Dim ph As New PropertyHelper(Of t)
        ' Only direct children are visited, so editors inside nested containers are not
        ' configured. Use the layout-group method for nested layouts.
        For Each litem As Control In parentctl.Controls
            BuildSpinorLOOKUP(litem, ph)
        Next
    End Sub
    Private Function GetPropname(le As Control) As String
        Dim b As Binding
        b = le.DataBindings("EditValue")
        If b IsNot Nothing Then
            Return b.BindingMemberInfo.BindingField

        Else
            Return ""
        End If
    End Function
    Private Sub BuildSpinorLOOKUP(Of t)(ctl As Control, ph As CR.PropertyHelper(Of t))
        ' Exact type comparison, so subclasses of LookUpEdit or SpinEdit are skipped.
        If ctl.GetType = GetType(DevExpress.XtraEditors.LookUpEdit) Then
            Dim lue = DirectCast(ctl, DevExpress.XtraEditors.LookUpEdit)
            Dim spropname As String

            ' Every EditValue binding on the editor triggers UpdateLE, so the editor is configured
            ' from the field that binding names.
            For Each bnd As Binding In lue.DataBindings

                If bnd.PropertyName = "EditValue" Then
                    spropname = bnd.BindingMemberInfo.BindingField
                    UpdateLE(ph, lue, spropname)
                End If
            Next

        ElseIf ctl.GetType = GetType(DevExpress.XtraEditors.SpinEdit) Then

            ' GetPropname returns "" when there is no EditValue binding. The base Updatespins does
            ' not use the name.
            Updatespins(DirectCast(ctl, DevExpress.XtraEditors.SpinEdit), GetPropname(ctl))
        End If


    End Sub

    Private Sub LocalBuildEnumLookupandSpins(Of t)(lcgParent As LayoutControlGroup)

        Dim ph As New PropertyHelper(Of t)
        For Each litem As BaseLayoutItem In lcgParent.Items
            ' Exact type match: plain items get their control configured, and nested groups are
            ' walked recursively, so the whole group tree is covered.
            If litem.GetType = GetType(LayoutControlItem) Then
                Dim lci = DirectCast(litem, LayoutControlItem)
                BuildSpinorLOOKUP(lci.Control, ph)
            ElseIf litem.GetType = GetType(LayoutControlGroup) Then
                Dim lcg = DirectCast(litem, LayoutControlGroup)
                LocalBuildEnumLookupandSpins(Of t)(lcg)
            End If
        Next
    End Sub
    Private Sub UpdateLE(Of t)(ph As PropertyHelper(Of t), le As DevExpress.XtraEditors.LookUpEdit, boundfield As String)

        ' Fields that t does not have are skipped, for example a binding to a property of another
        ' object.
        If ph.ContainsProperty(boundfield) Then
            Dim propType As Type = ph.GetPropertyType(boundfield)
            Dim ld As ListData
            If propType.IsEnum Then
                ld = CreateEnumWrapperLD(propType)
                UpdateLookup(le, ld)
            Else
                ld = GetLookUpEditList(Of t)(boundfield, ph)
                ' GetLookUpEditList returns Nothing for non-name-object types or when no service
                ' is set, and UpdateLookup has no null check of its own.
                If ld IsNot Nothing Then
                    UpdateLookup(le, ld)
                End If
                

            End If

        End If

    End Sub
    ''' <summary>
    ''' Makes a form spin editor integer-only with N0 formatting and a maximum of 999999. The
    ''' minimum is not changed.
    ''' </summary>
    Public Overridable Sub Updatespins(spedit As DevExpress.XtraEditors.SpinEdit, spropname As String)
        spedit.Properties.DisplayFormat.FormatString = "{N0}"
        spedit.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        spedit.Properties.EditFormat.FormatString = "{N0}"
        spedit.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        spedit.Properties.IsFloatValue = False
        spedit.Properties.Mask.UseMaskAsDisplayFormat = True
        spedit.Properties.MaskSettings.Set("mask", "N0")
        spedit.Properties.MaxValue = 999999

    End Sub
    

    ''' <summary>
    ''' Same settings as UpdateGridLookup, applied through the standalone editor's Properties. The
    ''' caller must not pass Nothing.
    ''' </summary>
    Private Sub UpdateLookup(rel As DevExpress.XtraEditors.LookUpEdit, ld As ListData)
        Dim bs As New BindingSource
        bs.DataSource = ld.Lst
        rel.Properties.DataSource = bs
        rel.Properties.DisplayMember = ld.DisplayMember
        rel.Properties.Columns.Clear()
        rel.Properties.Columns.AddRange({New LookUpColumnInfo(ld.DisplayMember, ld.DisplayMember, 5,
        DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near)})
        rel.Properties.DropDownRows = Math.Min(ld.Lst.Count, 20)
        rel.Properties.ShowFooter = False
        rel.Properties.ShowHeader = False
        If ld.ValueMember <> "" Then
            rel.Properties.ValueMember = ld.ValueMember
        End If
    End Sub
    ''' <summary>
    ''' Display uses the spaced text of each enum value, and the edit value is the enum value
    ''' itself.
    ''' </summary>
    Private Function CreateEnumWrapperLD(stype As Type) As ListData
        Dim ld As New ListData
        ld.Lst = CR.EnumWrapper.CreateListFromEnum(stype)
        ld.DisplayMember = CR.EnumWrapper.prop.SpacedString
        ld.ValueMember = CR.EnumWrapper.prop.EnumValue
        Return ld
    End Function
   
    ''' <summary>
    ''' Helper for subclasses that wraps plain values in StringWrapper items, showing StrValue and
    ''' returning Value.
    ''' </summary>
    Protected Function GetStrWrapperList(lst As IList) As ListData
        Dim ld As New ListData
        ld.DisplayMember = CR.StringWrapper.prop.StrValue
        ld.ValueMember = CR.StringWrapper.prop.Value
        ld.Lst = CR.StringWrapper.CreateList(lst)
        Return ld
    End Function
    Protected Overridable Function GetLookUpEditList(Of t)(sproperty As String, ph As CR.PropertyHelper(Of t)) As ListData
        Dim ld As ListData

        Dim propType As Type = ph.GetPropertyType(sproperty)
        ' Only types implementing INameObject get a list. For any other type ld is never assigned,
        ' so Nothing is returned.
        Dim nobj = If(GetType(CR.INameObject).IsAssignableFrom(propType), TryCast(Activator.CreateInstance(propType), CR.INameObject), Nothing)
        If nobj IsNot Nothing Then
            If _service IsNot Nothing Then
                ld = New ListData
                ld.Lst = GetList(_service, nobj, sproperty)
                ld.ValueMember = ""
                ld.DisplayMember = nobj.NameProperty

            Else
                ' Reports the missing service to the user and returns Nothing, so the lookup is
                ' left unfilled.
                MsgBox("No service set")
            End If

        End If
        Return ld
    End Function
    ''' <summary>
    ''' Override point for filtering by property. The base ignores sproperty and returns every
    ''' object ordered by the service.
    ''' </summary>
    Protected Overridable Function GetList(service As CR.IGetAllerByName, iname As CR.INameObject, sproperty As String) As IList
        Return service.GetAllByOrderFromObj(iname)
    End Function
   
End Class
