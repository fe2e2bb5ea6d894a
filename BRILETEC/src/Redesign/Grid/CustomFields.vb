' Connects a DevExpress GridView to a list of SqlObject items supplied by a CR.IService. It fills
' lookup and checked combo editors from list data and keeps the Add, Delete and Edit bar captions
' in step with the focused row. It also saves each valid object after a cell edit and adds or
' deletes rows through the bar buttons. EnumDisplayint turns enum values into value and display
' pairs. The constructor must run first: it makes the binding source hold a List(Of t), which
' GetList relies on, and it creates the checked combo helper that BuildgridLookups uses.
Imports SQLLib
Imports SQLLib.Attributes
Imports System.ComponentModel
Imports System.Reflection
Imports CodeEx
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls

Namespace Redesign.Grid
    ''' <summary>
    ''' The value of enum int will be used as its ValueMember. The Value of enum string will be its DisplayMember
    ''' </summary>
    Public Class EnumDisplayint
        ''' <summary>
        ''' Holds the raw enum value. ValueMember converts it to its Integer value, and
        ''' DisplayMember uses its name.
        ''' </summary>
        Private Property _eval As Object = 0

        Sub New()
            _eval = 0
        End Sub

        Sub New(eval As Object)
            _eval = eval
        End Sub

        Public ReadOnly Property ValueMember As Integer
            Get
                Return _eval
            End Get
        End Property
        Public ReadOnly Property DisplayMember As String
            Get
                ' Underscores become spaces, so a member named On_Hold displays as On Hold.
                Return _eval.ToString.Replace("_", " ")
            End Get
        End Property

        ''' <summary>
        ''' Wraps each value of evals, or every value of the enum stype when evals is Nothing,
        ''' keeping their order.
        ''' </summary>
        Public Shared Function GetEnumList(stype As Type, Optional evals As IEnumerable = Nothing) As List(Of EnumDisplayint)
            Dim lst = New List(Of EnumDisplayint)
            If evals Is Nothing Then evals = [Enum].GetValues(stype)
            For Each eval In evals
                lst.Add(New EnumDisplayint(eval))
            Next
            Return lst
        End Function

    End Class

    Partial Public Class GridViewBuilder(Of t As SQLLib.SqlObject)
        Inherits FormBuilderBase(Of t)
        Protected _IGridForm As IGridViewForm
        WithEvents _gv As GridView

        Public Sub New(iGridForm As IGridViewForm, gv As GridView, listbuider As CR.IService(Of t))
            MyBase.New(listbuider)
            _IGridForm = iGridForm
            ' Supplies an empty List(Of t) when no data source was set, since GetList converts
            ' DataSource to that type.
            If iGridForm.BindingSource.DataSource Is Nothing Then
                iGridForm.BindingSource.DataSource = New List(Of t)
            End If
            Me.listbuider = listbuider
            AddHandler _IGridForm.AddBar.ItemClick, AddressOf AddButton_ItemClick
            AddHandler _IGridForm.DeleteBar.ItemClick, AddressOf DeleteButton_ItemClick

            _gv = gv
            Me._tw = STypes.Discover.GetWrapper(Of t)()

            ' Needs t to have a public parameterless constructor; this throwaway instance only
            ' supplies the caption.
            Dim inameobj As CR.INameObject = TryCast(Activator.CreateInstance(Of t)(), CR.INameObject)
            If inameobj IsNot Nothing Then
                _IGridForm.AddBar.Caption = "Add New " & inameobj.Caption
            End If

            ' Created after _tw is set, because the helper keeps that wrapper.
            _ccb = New RepCheckedComboBuilder(_tw, listbuider, Me)

            ' AlllowEdit is overridable and is read during construction, so an override must not
            ' rely on fields set later in a derived constructor.
            If Not AlllowEdit Then
                gv.OptionsBehavior.Editable = False
            End If

        End Sub

        Protected Overridable ReadOnly Property NullvaluePrompt As String
            Get
                Return ""
            End Get
        End Property
        Protected Overridable ReadOnly Property AlllowEdit As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Fills checked combo editors for String properties marked with a CheckComboProperty
        ''' attribute; the attribute's sType names the type whose list supplies the choices.
        ''' </summary>
        Public Class RepCheckedComboBuilder
            Protected _tw As STypes.TDWrapper
            Protected listbuider As CR.IService(Of t)
            Private _parent As GridViewBuilder(Of t)
            Public Sub New(tw As STypes.TDWrapper, listbuider As CR.IService(Of t), parent As GridViewBuilder(Of t))
                _tw = tw
                Me.listbuider = listbuider
                _parent = parent
            End Sub

            Public Sub CreatDatasource(rel As RepositoryItemCheckedComboBoxEdit, col As GridColumn)

                Dim ld As Object = GetListDataForSqlobjCol(col)
                If ld IsNot Nothing Then
                    UpdateCheckCombo(ld, rel)
                End If
            End Sub


            Private Function GetPropertyDatasourceType(col As GridColumn) As Type
                ' Only String properties qualify. Any other type, or a string without the
                ' attribute, returns Nothing and leaves the editor untouched.
                If _tw.GetPD(col.FieldName).PropertyType Is GetType(String) Then
                    Dim checkcombo As CheckComboProperty = _tw.GetAttribute(col.FieldName, "CheckComboProperty")
                    If checkcombo IsNot Nothing Then
                        Return checkcombo.sType
                    End If
                End If
                Return Nothing
            End Function
            Protected Overridable Function GetListDataForSqlobjCol(col As GridColumn) As Object
                Dim ptype As Type = GetPropertyDatasourceType(col)
                If ptype Is Nothing Then
                    Return Nothing
                End If
                Return FormBuilderBase(Of t).GetListDataForSqlobjCol(ptype, listbuider)
            End Function

            Public Overridable Sub UpdateCheckCombo(ld As ListData, rel As RepositoryItemCheckedComboBoxEdit)
                Dim bs As New BindingSource
                bs.DataSource = ld.Lst
                rel.DataSource = bs
                rel.DisplayMember = ld.DisplayMember
                ' One row more than the item count, capped at 20: 5 items give 6 rows, and 30 give
                ' 20.
                rel.DropDownRows = Math.Min(ld.Lst.Count + 1, 20)

                rel.NullText = _parent.NullvaluePrompt
                ' An empty ValueMember in the list data makes the editor use the PrimaryKey
                ' property.
                If ld.ValueMember = "" Then
                    rel.ValueMember = "PrimaryKey"
                End If
            End Sub
        End Class
        Private _ccb As RepCheckedComboBuilder
        ''' <summary>
        ''' For each column, list data from GetListData is used first. Otherwise the property type
        ''' decides: an enum or SqlObject type fills a lookup editor, and a checked combo falls back
        ''' to the attribute-driven helper. Columns matching none of these are left as they are.
        ''' </summary>
        Public Function BuildgridLookups()
            Dim rel As RepositoryItemLookUpEdit
            For Each gcol As GridColumn In _gv.Columns
                rel = TryCast(gcol.ColumnEdit, RepositoryItemLookUpEdit)
                Dim relcheck As RepositoryItemCheckedComboBoxEdit = TryCast(gcol.ColumnEdit, RepositoryItemCheckedComboBoxEdit)
                Dim ld As ListData = GetListData(gcol.FieldName)

                If ld IsNot Nothing Then
                    If relcheck IsNot Nothing Then
                        _ccb.UpdateCheckCombo(ld, relcheck)
                    ElseIf rel IsNot Nothing Then
                        SetLookupBindingSource(rel, ld)
                    End If
                Else
                    Dim pd As Type = _tw.GetPD(gcol.FieldName).PropertyType
                    If pd.IsEnum AndAlso rel IsNot Nothing Then
                        ld = GetEnumListData(pd, Nothing)
                        SetLookupBindingSource(rel, ld)
                    ElseIf rel IsNot Nothing AndAlso GetType(SqlObject).IsAssignableFrom(pd) Then
                        ld = GetListDataForSqlobjCol(pd, Me.listbuider)
                        SetLookupBindingSource(rel, ld)
                    ElseIf relcheck IsNot Nothing Then
                        _ccb.CreatDatasource(relcheck, gcol)
                    End If
                End If
            Next
        End Function

        ''' <summary>
        ''' Nothing leaves the editor unchanged. The lookup shows a single DisplayMember column with
        ''' no header or footer. DropDownRows is the item count capped at 20, so 3 items give 3
        ''' rows. ValueMember changes only when the list data names one.
        ''' </summary>
        Protected Sub SetLookupBindingSource(rel As RepositoryItemLookUpEdit, ld As ListData)
            If ld IsNot Nothing Then
                Dim bs As New BindingSource
                bs.DataSource = ld.Lst
                rel.DataSource = bs
                rel.DisplayMember = ld.DisplayMember
                rel.Columns.Clear()
                rel.Columns.AddRange(New LookUpColumnInfo() {New LookUpColumnInfo(ld.DisplayMember, ld.DisplayMember, 5, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near)})
                rel.DropDownRows = Math.Min(ld.Lst.Count, 20)
                rel.ShowFooter = False
                rel.ShowHeader = False
                rel.NullText = NullvaluePrompt
                If ld.ValueMember <> "" Then
                    rel.ValueMember = ld.ValueMember
                End If
            End If
        End Sub


        Private Sub _gv_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles _gv.FocusedRowChanged
            ' Keeps the bar captions in step with the focused row.
            Setcaptions()
        End Sub
        Protected Overridable Sub Setcaptions()
            Dim inameobj As CR.INameObject = TryCast(_gv.GetRow(_gv.FocusedRowHandle), CR.INameObject)
            ' A focused row that is not an INameObject leaves all captions as they were.
            If inameobj IsNot Nothing Then
                _IGridForm.AddBar.Caption = "Add New " & inameobj.Caption
                _IGridForm.DeleteBar.Caption = "Delete " & inameobj.Name

                ' Only forms implementing IGVFormWithEdit have an Edit bar to rename.
                Dim formE As IGVFormWithEdit = TryCast(_IGridForm, IGVFormWithEdit)
                If formE IsNot Nothing Then
                    formE.EditBar.Caption = "Edit " & inameobj.Name
                End If
            End If
        End Sub
        ''' <summary>
        ''' Each cell edit saves the whole object at once when editing is allowed and the object is
        ''' valid. An invalid object is only saved by a later edit that makes it valid. Captions
        ''' refresh because the name may have changed.
        ''' </summary>
        Protected Overridable Sub _gv_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles _gv.CellValueChanged
            If AlllowEdit Then
                Dim iobj = GetFocusObject(e.RowHandle)
                If iobj IsNot Nothing AndAlso iobj.IsValid Then
                    listbuider.SaveObject(iobj)
                    Setcaptions()
                End If
            End If
        End Sub
        Protected Overridable Sub AddButton_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
            _gv.AddNewRow()
            ' The new object is taken as the last item of the bound list; with an empty list
            ' OnAddnew is not called.
            Dim lst = GetList()
            If lst.Count > 0 Then
                Dim iobj = lst(lst.Count - 1)
                OnAddnew(iobj)
            End If
        End Sub

        Public Overridable Function AllowDelete(obj As t) As CR.NMAllowDelete
            Return listbuider.AllowDelete(obj)
        End Function
        Private Sub DeleteButton_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
            Dim iobj = GetFocusObject(-1)
            Dim d As CR.NMAllowDelete = AllowDelete(iobj)
            If d.Allow Then
                ' With letuserchoose set, the user confirms through an OK/Cancel box showing
                ' Serror, and Cancel aborts. Unsaved objects are only removed from the list, while
                ' saved ones are first deleted through the service.
                If Not d.letuserchoose OrElse MsgBox(d.Serror, MsgBoxStyle.OkCancel, My.Application.Info.AssemblyName) <> MsgBoxResult.Cancel Then
                    If Not iobj.IsNew Then
                        listbuider.Delete(iobj)
                    End If
                    GetList.Remove(iobj)
                    ' List(Of t) raises no change notifications, so the grid must be refreshed to
                    ' drop the removed row.
                    _gv.RefreshData()
                    Setcaptions()
                End If
            Else
                ' A refused delete only shows the reason and changes nothing.
                MsgBox(d.Serror, MsgBoxStyle.OkOnly, My.Application.Info.AssemblyName)
            End If
        End Sub

        ''' <summary>
        ''' Hook for derived builders to prepare a newly added object; it does nothing by default.
        ''' </summary>
        Protected Overridable Sub OnAddnew(obj As t)

        End Sub


        ''' <summary>
        ''' Requires the binding source to hold a List(Of t); any other type makes the conversion
        ''' throw.
        ''' </summary>
        Protected Function GetList() As List(Of t)
            Return _IGridForm.BindingSource.DataSource
        End Function

    End Class
End Namespace
