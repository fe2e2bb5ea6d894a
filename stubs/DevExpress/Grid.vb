' Stand-in for DevExpress.XtraGrid (grid control, grid view, columns, view info, menu, registrator),
' written from the calls in BRILETEC and Upgrader. The grid shows its DataSource (a
' BindingSource in every caller) in a WinForms DataGridView; the view maps data-row handles 0..n-1 to
' the list's items, keeps the focused row and raises the view's events.

Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace XtraGrid
    Public Class GridControl
        Inherits Control
        Implements ISupportInitialize

        Private _dataSource As Object
        Private _mainView As BaseView
        Private _initializing As Boolean
        Private _syncing As Boolean
        Private ReadOnly _grid As New DataGridView() With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False, .MultiSelect = False, .Visible = False,
            .BackgroundColor = SystemColors.Window}

        Public Sub New()
            Controls.Add(_grid)
            AddHandler _grid.CurrentCellChanged, AddressOf GridCurrentCellChanged
            _grid.VirtualMode = True
            AddHandler _grid.CellValueNeeded, AddressOf GridCellValueNeeded
            AddHandler _grid.CellValuePushed, AddressOf GridCellValuePushed
            AddHandler _grid.MouseUp, AddressOf GridMouseUp
            ' Mono makes the form's BindingContext on first use, and a combo cell's editor is the first
            ' user: the grid then rebinds and closes that editor. The grid's own context avoids that.
            _grid.BindingContext = New BindingContext()
            ' A lookup cell whose value is not in its list is shown empty instead of raising an error.
            AddHandler _grid.DataError, Sub(s, e) e.ThrowException = False
        End Sub

        Public ReadOnly Property ViewCollection As New ViewRepositoryCollection
        Public Property MenuManager As Object
        Public Property ShowOnlyPredefinedDetails As Boolean

        Public Property MainView As BaseView
            Get
                Return _mainView
            End Get
            Set(value As BaseView)
                _mainView = value
                If value IsNot Nothing Then value.GridControl = Me
                OnDataChanged()
            End Set
        End Property

        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                Dim old = TryCast(_dataSource, IBindingList)
                If old IsNot Nothing Then RemoveHandler old.ListChanged, AddressOf SourceListChanged
                _dataSource = value
                Dim bl = TryCast(value, IBindingList)
                If bl IsNot Nothing Then AddHandler bl.ListChanged, AddressOf SourceListChanged
                OnDataChanged()
            End Set
        End Property

        Private ReadOnly Property View As ColumnView
            Get
                Return TryCast(_mainView, ColumnView)
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            _initializing = False
            OnDataChanged()
        End Sub

        ''' <summary>The rows: the list behind DataSource, or Nothing when there is none.</summary>
        Friend Function DataList() As IList
            If _dataSource Is Nothing Then Return Nothing
            Return TryCast(ListBindingHelper.GetList(_dataSource), IList)
        End Function

        Friend Function ItemProperties() As PropertyDescriptorCollection
            If _dataSource Is Nothing Then Return PropertyDescriptorCollection.Empty
            Return ListBindingHelper.GetListItemProperties(_dataSource)
        End Function

        Private Sub SourceListChanged(sender As Object, e As ListChangedEventArgs)
            OnDataChanged()
        End Sub

        Friend Sub OnDataChanged()
            If _initializing Then Return
            If View IsNot Nothing Then View.OnDataChanged()
            BindGrid()
        End Sub

        ''' <summary>
        ''' Makes the DataGridView's columns from the view's visible columns and sets its row count.
        ''' The DataGridView runs in virtual mode: cell values are read from and written to the
        ''' view's rows, so it needs no binding of its own.
        ''' </summary>
        Friend Sub BindGrid()
            If _initializing OrElse View Is Nothing Then Return
            ' An open editor belongs to a row that may have moved: it is cancelled, not written.
            _grid.CancelEdit()
            _syncing = True
            Try
                Dim gv = TryCast(View, GridView)
                If gv IsNot Nothing Then
                    _grid.ReadOnly = Not gv.OptionsBehavior.Editable
                    _grid.MultiSelect = gv.OptionsSelection.MultiSelect
                    _grid.RowHeadersVisible = gv.OptionsView.ShowIndicator
                End If
                _grid.RowCount = 0
                _grid.Columns.Clear()
                For Each c In View.Columns.Where(Function(x) x.Visible).OrderBy(Function(x) x.VisibleIndex)
                    _grid.Columns.Add(MakeGridColumn(c))
                Next
                If _grid.Columns.Count > 0 Then _grid.RowCount = View.RowCount
                ' Mono's DataGridView fails to paint without columns, so it is shown only with some.
                _grid.Visible = _grid.Columns.Count > 0
                _grid.Invalidate()
            Finally
                _syncing = False
            End Try
            ShowFocus()
        End Sub

        Private Function MakeGridColumn(c As GridColumn) As DataGridViewColumn
            Dim col As DataGridViewColumn
            Dim lookup = TryCast(c.ColumnEdit, XtraEditors.Repository.RepositoryItemLookUpEdit)
            Dim pd = ItemProperties().Find(If(c.FieldName, ""), True)
            If lookup IsNot Nothing AndAlso lookup.DataSource IsNot Nothing Then
                Dim cb As New DataGridViewComboBoxColumn()
                cb.Items.AddRange(lookup.Rows().Cast(Of Object)().Select(Function(r) CObj(lookup.TextOf(r))).ToArray())
                col = cb
            ElseIf pd IsNot Nothing AndAlso pd.PropertyType Is GetType(Boolean) Then
                col = New DataGridViewCheckBoxColumn()
            Else
                col = New DataGridViewTextBoxColumn()
            End If
            col.DataPropertyName = c.FieldName
            col.Name = If(c.Name, c.FieldName)
            col.HeaderText = If(String.IsNullOrEmpty(c.Caption), c.FieldName, c.Caption)
            If c.Width > 0 Then col.Width = c.Width
            col.ReadOnly = c.OptionsColumn.ReadOnly OrElse Not c.OptionsColumn.AllowEdit
            Dim fs = c.DisplayFormat.FormatString
            If fs <> "" Then col.DefaultCellStyle.Format = fs.Trim("{"c, "}"c)
            Return col
        End Function

        ''' <summary>Makes the view's focused row the DataGridView's current and selected row.</summary>
        Friend Sub ShowFocus()
            If View Is Nothing OrElse _syncing Then Return
            Dim h = View.FocusedRowHandle
            If h < 0 OrElse h >= _grid.RowCount Then Return
            _syncing = True
            Try
                If Not _grid.Rows(h).Selected Then
                    _grid.ClearSelection()
                    _grid.Rows(h).Selected = True
                End If
                MoveCurrentRow(h)
            Finally
                _syncing = False
            End Try
        End Sub

        ''' <summary>Puts the DataGridView's current cell (its marker) on row h; the selected rows stay selected.</summary>
        Private Sub MoveCurrentRow(h As Integer)
            If _grid.Columns.Count = 0 OrElse (_grid.CurrentCell IsNot Nothing AndAlso _grid.CurrentCell.RowIndex = h) Then Return
            Dim selected = SelectedRows()
            _grid.CurrentCell = _grid.Rows(h).Cells(If(_grid.CurrentCell Is Nothing, 0, _grid.CurrentCell.ColumnIndex))
            _grid.ClearSelection()
            For Each r In selected
                _grid.Rows(r).Selected = True
            Next
        End Sub

        ''' <summary>Writes an open editor's value to its row and closes the editor.</summary>
        Friend Sub CloseEditor()
            If _grid.IsCurrentCellInEditMode Then _grid.EndEdit()
        End Sub

        Friend ReadOnly Property IsEditing As Boolean
            Get
                Return _grid.IsCurrentCellInEditMode
            End Get
        End Property

        Friend Function SelectedRows() As Integer()
            Return (From r As DataGridViewRow In _grid.SelectedRows Select r.Index Order By Index).ToArray()
        End Function

        Private Sub GridCurrentCellChanged(sender As Object, e As EventArgs)
            If _syncing OrElse View Is Nothing OrElse _grid.CurrentCell Is Nothing Then Return
            _syncing = True
            Try
                View.FocusedRowHandle = _grid.CurrentCell.RowIndex
            Finally
                _syncing = False
            End Try
        End Sub

        Private Function ColumnAt(index As Integer) As GridColumn
            Return View.Columns(_grid.Columns(index).DataPropertyName)
        End Function

        Private Sub GridCellValueNeeded(sender As Object, e As DataGridViewCellValueEventArgs)
            If View Is Nothing OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            e.Value = MapLookup(e.ColumnIndex, View.GetRowCellValue(e.RowIndex, ColumnAt(e.ColumnIndex)), True)
        End Sub

        ''' <summary>
        ''' A lookup column lists its rows' DisplayMember texts: a value is shown as its row's text (empty
        ''' when it has none) and a chosen text gives its row's ValueMember value. Other columns pass values on.
        ''' </summary>
        Private Function MapLookup(index As Integer, value As Object, toText As Boolean) As Object
            Dim lookup = If(TypeOf _grid.Columns(index) Is DataGridViewComboBoxColumn, TryCast(ColumnAt(index).ColumnEdit, XtraEditors.Repository.RepositoryItemLookUpEdit), Nothing)
            If lookup Is Nothing Then Return value
            For Each r In lookup.Rows()
                If toText AndAlso Equals(lookup.ValueOf(r), value) Then Return lookup.TextOf(r)
                If Not toText AndAlso lookup.TextOf(r) = Convert.ToString(value) Then Return lookup.ValueOf(r)
            Next
            Return If(toText, "", value)
        End Function

        ''' <summary>An edited cell is written to the row's property, then CellValueChanged is raised.</summary>
        Private Sub GridCellValuePushed(sender As Object, e As DataGridViewCellValueEventArgs)
            If View Is Nothing OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim col = ColumnAt(e.ColumnIndex)
            Dim row = View.GetRow(e.RowIndex)
            Dim pd = If(row Is Nothing OrElse col Is Nothing, Nothing, TypeDescriptor.GetProperties(row).Find(col.FieldName, True))
            If pd Is Nothing OrElse pd.IsReadOnly Then Return
            pd.SetValue(row, XtraEditors.BaseEdit.ConvertTo(MapLookup(e.ColumnIndex, e.Value, False), pd.PropertyType))
            View.RaiseCellValueChanged(e.RowIndex, col, pd.GetValue(row))
        End Sub

        ''' <summary>
        ''' A click on a row header focuses its row as a cell click does (Mono's DataGridView only selects it).
        ''' A right click on a row focuses it and shows the menu that PopupMenuShowing supplies.
        ''' </summary>
        Private Sub GridMouseUp(sender As Object, e As MouseEventArgs)
            Dim gv = TryCast(View, GridView)
            If gv Is Nothing Then Return
            Dim hit = _grid.HitTest(e.X, e.Y)
            Dim inRow = hit.RowIndex >= 0 AndAlso hit.RowIndex < gv.RowCount
            If e.Button = MouseButtons.Left AndAlso inRow AndAlso hit.Type = DataGridViewHitTestType.RowHeader Then MoveCurrentRow(hit.RowIndex)
            If e.Button <> MouseButtons.Right Then Return
            If inRow Then gv.FocusedRowHandle = hit.RowIndex
            Dim menu = gv.RaisePopupMenuShowing(If(inRow, hit.RowIndex, ColumnView.InvalidRowHandle), inRow)
            If menu IsNot Nothing AndAlso menu.Items.Count > 0 Then menu.CreateContextMenu().Show(_grid, e.Location)
        End Sub
    End Class

    Public Class ViewRepositoryCollection
        Inherits System.Collections.ObjectModel.Collection(Of BaseView)

        Public Sub AddRange(views As BaseView())
            For Each v In views
                Add(v)
            Next
        End Sub
    End Class

    Public Class GridSummaryItem
        Public Property FieldName As String
    End Class

    Public Class GridColumnSummaryItem
        Inherits GridSummaryItem
    End Class

    Public Class GridGroupSummaryItem
        Inherits GridSummaryItem
    End Class
End Namespace

Namespace XtraGrid.Columns
    Public Class OptionsColumn
        Public Property AllowEdit As Boolean = True
        Public Property AllowFocus As Boolean = True
        Public Property [ReadOnly] As Boolean
    End Class

    Public Class OptionsColumnFilter
        Public Property AllowFilter As Boolean = True
    End Class

    Public Class GridColumn
        Inherits Component

        Public Property FieldName As String
        Public Property Caption As String
        Public Property Name As String
        ''' <summary>
        ''' Visible and VisibleIndex are kept apart here and BindGrid filters on Visible, then
        ''' orders by VisibleIndex, so a column set Visible with the default index of -1 sorts
        ''' first; in DevExpress the two are linked, as setting Visible to True gives the column the
        ''' next visible index and a VisibleIndex of -1 hides it.
        ''' </summary>
        Public Property Visible As Boolean
        Public Property VisibleIndex As Integer = -1
        Public Property Width As Integer
        Public Property ColumnEdit As XtraEditors.Repository.RepositoryItem
        Public ReadOnly Property DisplayFormat As New Utils.FormatInfo
        Public ReadOnly Property OptionsColumn As New OptionsColumn
        Public ReadOnly Property OptionsFilter As New OptionsColumnFilter
        Public ReadOnly Property AppearanceCell As New Utils.AppearanceObject
        Public ReadOnly Property AppearanceHeader As New Utils.AppearanceObject
    End Class

    ''' <summary>The view's columns; the String indexer finds a column by FieldName (Nothing if none).</summary>
    Public Class GridColumnCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridColumn)

        Public Sub AddRange(columns As GridColumn())
            For Each c In columns
                Add(c)
            Next
        End Sub

        Default Public Overloads ReadOnly Property Item(fieldName As String) As GridColumn
            Get
                Return Me.FirstOrDefault(Function(c) String.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class
End Namespace

Namespace XtraGrid.Views.Base
    Public Delegate Sub FocusedRowChangedEventHandler(sender As Object, e As FocusedRowChangedEventArgs)
    Public Delegate Sub CellValueChangedEventHandler(sender As Object, e As CellValueChangedEventArgs)

    Public Class FocusedRowChangedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' prevFocusedRowHandle is dropped and there is no PrevFocusedRowHandle property, unlike
        ''' DevExpress, whose event arguments carry both the previous and the new handle.
        ''' </summary>
        Public Sub New(prevFocusedRowHandle As Integer, focusedRowHandle As Integer)
            Me.FocusedRowHandle = focusedRowHandle
        End Sub

        Public ReadOnly Property FocusedRowHandle As Integer
    End Class

    Public Class CellValueChangedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Only the row handle is kept: column and value are dropped, unlike DevExpress, whose
        ''' arguments also expose Column and Value, so handlers must read the value back through
        ''' GetRowCellValue.
        ''' </summary>
        Public Sub New(rowHandle As Integer, column As GridColumn, value As Object)
            Me.RowHandle = rowHandle
        End Sub

        Public ReadOnly Property RowHandle As Integer
    End Class

    Public Class BaseView
        Inherits Component
        Implements ISupportInitialize

        Private _grid As XtraGrid.GridControl

        Public Property Name As String

        Public Property GridControl As XtraGrid.GridControl
            Get
                Return _grid
            End Get
            Set(value As XtraGrid.GridControl)
                If _grid Is value Then Return
                _grid = value
                If value IsNot Nothing AndAlso value.MainView Is Nothing Then value.MainView = Me
            End Set
        End Property

        Protected Overridable ReadOnly Property ViewName As String
            Get
                Return "BaseView"
            End Get
        End Property

        Public Sub CloseEditor()
            If _grid IsNot Nothing Then _grid.CloseEditor()
        End Sub

        ''' <summary>
        ''' BeginInit and EndInit do nothing on the view; only GridControl's pair defers its data
        ''' rebinding until EndInit.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>
    ''' The rows and columns of the grid's data. Data-row handle h is item h of the DataSource's list;
    ''' InvalidRowHandle stands for no row.
    ''' </summary>
    Public Class ColumnView
        Inherits BaseView

        Friend Const InvalidRowHandle As Integer = Integer.MinValue

        Public Event FocusedRowChanged As FocusedRowChangedEventHandler
        Public Event CellValueChanged As CellValueChangedEventHandler

        Private _focused As Integer = InvalidRowHandle

        Public ReadOnly Property Columns As New GridColumnCollection

        Friend ReadOnly Property RowCount As Integer
            Get
                Dim l = If(GridControl Is Nothing, Nothing, GridControl.DataList())
                Return If(l Is Nothing, 0, l.Count)
            End Get
        End Property

        Public Function GetRow(rowHandle As Integer) As Object
            If rowHandle < 0 OrElse rowHandle >= RowCount Then Return Nothing
            Return GridControl.DataList()(rowHandle)
        End Function

        Public Function GetRowCellValue(rowHandle As Integer, column As GridColumn) As Object
            Dim row = GetRow(rowHandle)
            If row Is Nothing OrElse column Is Nothing Then Return Nothing
            Dim pd = TypeDescriptor.GetProperties(row).Find(column.FieldName, True)
            Return If(pd Is Nothing, Nothing, pd.GetValue(row))
        End Function

        ''' <summary>Setting a handle outside the rows moves the focus to the nearest row.</summary>
        Public Property FocusedRowHandle As Integer
            Get
                Return _focused
            End Get
            Set(value As Integer)
                Dim n = RowCount
                If n = 0 Then
                    value = InvalidRowHandle
                Else
                    value = Math.Max(0, Math.Min(value, n - 1))
                End If
                If value = _focused Then Return
                Dim prev = _focused
                _focused = value
                If GridControl IsNot Nothing Then GridControl.ShowFocus()
                RaiseEvent FocusedRowChanged(Me, New FocusedRowChangedEventArgs(prev, value))
            End Set
        End Property

        ''' <summary>Re-reads the list (a BindingSource is reset so every bound control sees the change).</summary>
        Public Sub RefreshData()
            Dim bs = If(GridControl Is Nothing, Nothing, TryCast(GridControl.DataSource, BindingSource))
            If bs IsNot Nothing Then bs.ResetBindings(False)
            If GridControl IsNot Nothing Then GridControl.OnDataChanged()
        End Sub

        ''' <summary>Cell values are written to the row as each editor closes, so this only closes an open one.</summary>
        Public Sub UpdateCurrentRow()
            CloseEditor()
        End Sub

        ''' <summary>Appends a new item to the list and focuses it.</summary>
        Public Sub AddNewRow()
            If GridControl Is Nothing Then Return
            Dim lst = GridControl.DataList()
            If lst Is Nothing Then Return
            Dim bl = TryCast(lst, IBindingList)
            If bl IsNot Nothing AndAlso bl.AllowNew Then
                bl.AddNew()
                Dim can = TryCast(lst, ICancelAddNew)
                ' EndNew commits the new item at once, so it becomes an ordinary data row at
                ' handle Count - 1 before the focus moves there; in DevExpress AddNewRow leaves
                ' the new row at the new item row handle until it is posted.
                If can IsNot Nothing Then can.EndNew(lst.Count - 1)
            Else
                lst.Add(Activator.CreateInstance(ListBindingHelper.GetListItemType(GridControl.DataSource)))
            End If
            GridControl.OnDataChanged()
            FocusedRowHandle = lst.Count - 1
        End Sub

        Public Sub DeleteRow(rowHandle As Integer)
            If rowHandle < 0 OrElse rowHandle >= RowCount Then Return
            GridControl.DataList().RemoveAt(rowHandle)
            GridControl.OnDataChanged()
        End Sub

        ''' <summary>
        ''' After the data changed: columns are made from the item's properties when the view has none,
        ''' and the focus moves onto the rows (the first row when it had none).
        ''' </summary>
        Friend Overridable Sub OnDataChanged()
            If GridControl Is Nothing Then Return
            If Columns.Count = 0 Then
                Dim i = 0
                For Each pd As PropertyDescriptor In GridControl.ItemProperties()
                    If pd.PropertyType IsNot GetType(String) AndAlso GetType(IList).IsAssignableFrom(pd.PropertyType) Then Continue For
                    Columns.Add(New GridColumn() With {.FieldName = pd.Name, .Caption = pd.DisplayName, .Name = "col" & pd.Name, .Visible = True, .VisibleIndex = i})
                    i += 1
                Next
            End If
            FocusedRowHandle = If(_focused = InvalidRowHandle, 0, _focused)
        End Sub

        Friend Sub RaiseCellValueChanged(rowHandle As Integer, column As GridColumn, value As Object)
            RaiseEvent CellValueChanged(Me, New CellValueChangedEventArgs(rowHandle, column, value))
        End Sub
    End Class
End Namespace

Namespace XtraGrid.Views.Base.ViewInfo
    Public Class BaseViewInfo
    End Class
End Namespace

Namespace XtraGrid.Views.Grid
    ''' <summary>
    ''' There is no Top member, unlike DevExpress, and the value is never read here, so no new item
    ''' row is ever shown.
    ''' </summary>
    Public Enum NewItemRowPosition
        None
        Bottom
    End Enum

    Public Enum GridState
        Normal
        Editing
    End Enum

    ''' <summary>
    ''' BindGrid reads only ShowIndicator from these options; the group panel, detail buttons,
    ''' horizontal lines and new item row that DevExpress shows for the other settings never appear
    ''' here.
    ''' </summary>
    Public Class GridOptionsView
        Public Property NewItemRowPosition As NewItemRowPosition
        Public Property ShowDetailButtons As Boolean = True
        Public Property ShowGroupPanel As Boolean = True
        Public Property ShowHorizontalLines As Utils.DefaultBoolean = Utils.DefaultBoolean.Default
        Public Property ShowIndicator As Boolean = True
        Public Property ShowViewCaption As Boolean
    End Class

    Public Class GridOptionsBehavior
        ''' <summary>
        ''' AllowAddRows is stored without effect; the DataGridView is built with AllowUserToAddRows
        ''' off whatever this holds.
        ''' </summary>
        Public Property AllowAddRows As Utils.DefaultBoolean = Utils.DefaultBoolean.Default
        Public Property Editable As Boolean = True
    End Class

    ''' <summary>
    ''' All these settings are stored without effect, since this GridControl shows only its MainView
    ''' and never any detail view.
    ''' </summary>
    Public Class GridOptionsDetail
        Public Property AllowExpandEmptyDetails As Boolean
        Public Property AllowZoomDetail As Boolean = True
        Public Property EnableMasterViewMode As Boolean = True
        Public Property ShowDetailTabs As Boolean = True
        Public Property SmartDetailExpand As Boolean
    End Class

    Public Class GridOptionsSelection
        Public Property MultiSelect As Boolean
    End Class

    Public Class GridOptionsCustomization
        Public Property AllowGroup As Boolean = True
    End Class

    Public Delegate Sub PopupMenuShowingEventHandler(sender As Object, e As PopupMenuShowingEventArgs)

    Public Class PopupMenuShowingEventArgs
        Inherits EventArgs

        Public Sub New(hitInfo As ViewInfo.GridHitInfo)
            Me.HitInfo = hitInfo
        End Sub

        Public ReadOnly Property HitInfo As ViewInfo.GridHitInfo
        Public Property Menu As Utils.Menu.DXPopupMenu
    End Class

    ''' <summary>
    ''' A ColumnView with grid options, the right-click menu event and custom summaries. The
    ''' stand-in has no summary definitions: every column gets a custom total summary, raised
    ''' through CustomSummaryCalculate (Start, Calculate per row, Finalize) whenever the data changes.
    ''' </summary>
    Public Class GridView
        Inherits ColumnView

        Public Event CustomSummaryCalculate As Data.CustomSummaryEventHandler
        Public Event PopupMenuShowing As PopupMenuShowingEventHandler

        Public Sub New()
        End Sub

        Public Sub New(grid As XtraGrid.GridControl)
            If grid IsNot Nothing Then GridControl = grid
        End Sub

        Public ReadOnly Property OptionsView As New GridOptionsView
        Public ReadOnly Property OptionsBehavior As New GridOptionsBehavior
        Public ReadOnly Property OptionsDetail As New GridOptionsDetail
        Public ReadOnly Property OptionsSelection As New GridOptionsSelection
        Public ReadOnly Property OptionsCustomization As New GridOptionsCustomization

        Protected Overrides ReadOnly Property ViewName As String
            Get
                Return "GridView"
            End Get
        End Property

        Public ReadOnly Property State As GridState
            Get
                Return If(GridControl IsNot Nothing AndAlso GridControl.IsEditing, GridState.Editing, GridState.Normal)
            End Get
        End Property

        ''' <summary>The rows selected in the grid, or the focused row when none is.</summary>
        Public Function GetSelectedRows() As Integer()
            Dim sel = If(GridControl Is Nothing, New Integer() {}, GridControl.SelectedRows())
            If sel.Length = 0 AndAlso FocusedRowHandle >= 0 Then sel = {FocusedRowHandle}
            Return sel
        End Function

        ''' <summary>The stand-in does not group rows, so every row is on level 0 with no parent.</summary>
        Public Function GetParentRowHandle(rowHandle As Integer) As Integer
            Return InvalidRowHandle
        End Function

        Public Function GetRowLevel(rowHandle As Integer) As Integer
            Return 0
        End Function

        Public Function IsGroupRow(rowHandle As Integer) As Boolean
            Return False
        End Function

        Friend Function RaisePopupMenuShowing(rowHandle As Integer, inDataRow As Boolean) As Utils.Menu.DXPopupMenu
            Dim e As New PopupMenuShowingEventArgs(New ViewInfo.GridHitInfo(rowHandle, inDataRow))
            RaiseEvent PopupMenuShowing(Me, e)
            Return e.Menu
        End Function

        Friend Overrides Sub OnDataChanged()
            MyBase.OnDataChanged()
            If CustomSummaryCalculateEvent Is Nothing Then Return
            Dim n = RowCount
            For Each c In Columns.ToArray()
                Dim item As New GridColumnSummaryItem() With {.FieldName = c.FieldName}
                Dim e As New Data.CustomSummaryEventArgs(item, Data.CustomSummaryProcess.Start, InvalidRowHandle, True, Nothing)
                RaiseEvent CustomSummaryCalculate(Me, e)
                For h = 0 To n - 1
                    e = New Data.CustomSummaryEventArgs(item, Data.CustomSummaryProcess.Calculate, h, True, e.TotalValue)
                    RaiseEvent CustomSummaryCalculate(Me, e)
                Next
                e = New Data.CustomSummaryEventArgs(item, Data.CustomSummaryProcess.Finalize, InvalidRowHandle, True, e.TotalValue)
                RaiseEvent CustomSummaryCalculate(Me, e)
            Next
        End Sub
    End Class
End Namespace

Namespace XtraGrid.Views.Grid.Handler
    Public Class GridHandler
        Public Sub New(view As GridView)
            Me.View = view
        End Sub

        Protected ReadOnly Property View As GridView

        ''' <summary>
        ''' The empty body means an override that calls MyBase gets no default key handling, unlike
        ''' DevExpress, whose handler moves the focus and opens editors on navigation keys.
        ''' </summary>
        Protected Overridable Sub OnKeyDown(e As KeyEventArgs)
        End Sub
    End Class
End Namespace

Namespace XtraGrid.Views.Grid.ViewInfo
    Public Class GridHitInfo
        Public Sub New(rowHandle As Integer, inDataRow As Boolean)
            Me.RowHandle = rowHandle
            Me.InDataRow = inDataRow
        End Sub

        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property InDataRow As Boolean
    End Class

    Public Class GridRow
    End Class

    ''' <summary>Bounds and IndicatorRect are fields, so callers can set their X, Y, Width and Height.</summary>
    Public Class GridRowFooterInfo
        Public Bounds As Rectangle
        Public IndicatorRect As Rectangle
        Public Level As Integer
        Public RowHandle As Integer
    End Class

    Public Class GridRowFootersInfo
        Inherits System.Collections.ObjectModel.Collection(Of GridRowFooterInfo)

        Public Property Bounds As Rectangle
        Public Property RowFooterCount As Integer
        Public Property RowFootersHeight As Integer
    End Class

    Public Class GridRowInfo
        Public ReadOnly Property RowFooters As New GridRowFootersInfo
        Public Property Level As Integer
        Public Property RowHandle As Integer
        Public Property IsGroupRow As Boolean
        Public Property Bounds As Rectangle
        Public Property TotalBounds As Rectangle
        Public Property RowSeparatorBounds As Rectangle
        Public Property IndentRect As Rectangle
        Public Property DataBounds As Rectangle
        Public Property IndicatorRect As Rectangle

        ''' <summary>
        ''' Nothing is recorded, so row lines added by a custom view info are never drawn, unlike
        ''' DevExpress, which paints each added line with the given appearance.
        ''' </summary>
        Public Sub AddRowLineInfo(x As Integer, y As Integer, width As Integer, height As Integer, appearance As Utils.AppearanceObject)
        End Sub
    End Class

    Public Class GridViewAppearances
        Public ReadOnly Property HorzLine As New Utils.AppearanceObject
    End Class

    ''' <summary>
    ''' Layout hooks of the grid's painting that project subclasses override. The stand-in draws
    ''' with a DataGridView and has no group rows, so there are no row footers to lay out.
    ''' </summary>
    Public Class GridViewInfo
        Inherits Base.ViewInfo.BaseViewInfo

        Public Sub New(view As GridView)
            Me.View = view
        End Sub

        Public ReadOnly Property View As GridView
        Public ReadOnly Property PaintAppearance As New GridViewAppearances
        Public Property LevelIndent As Integer = 16
        Public Property GroupFooterHeight As Integer = 20

        Public ReadOnly Property IsRightToLeft As Boolean
            Get
                Return View IsNot Nothing AndAlso View.GridControl IsNot Nothing AndAlso View.GridControl.RightToLeft = RightToLeft.Yes
            End Get
        End Property

        ''' <summary>
        ''' IsGroupRow is never set to True by any code in this stub, so this stays False unless a
        ''' caller sets it on the row info it passes in.
        ''' </summary>
        Public Function IsShowCurrentRowFooter(ri As GridRowInfo) As Boolean
            Return ri.IsGroupRow
        End Function

        Public Sub CalcRowCellsFooterInfo(fi As GridRowFooterInfo, ri As GridRowInfo)
        End Sub

        Protected Overridable Sub CalcRowFooterInfo(ri As GridRowInfo, row As GridRow, nextRow As GridRow)
        End Sub

        Public Overridable Function GetRowFooterCount(rowHandle As Integer, rowVisibleIndex As Integer, isExpanded As Boolean) As Integer
            Return 0
        End Function
    End Class
End Namespace

Namespace XtraGrid.Menu
    Public Class GridViewMenu
        Inherits Utils.Menu.DXPopupMenu

        ''' <summary>
        ''' The view argument is ignored and kept nowhere, unlike DevExpress, whose GridViewMenu
        ''' keeps the view it was made for.
        ''' </summary>
        Public Sub New(view As GridView)
        End Sub
    End Class
End Namespace

Namespace XtraGrid.Registrator
    Public Class GridInfoRegistrator
        Public Overridable Function CreateView(grid As GridControl) As BaseView
            Return New GridView(grid)
        End Function

        Public Overridable Function CreateViewInfo(view As BaseView) As Views.Base.ViewInfo.BaseViewInfo
            Return New Views.Grid.ViewInfo.GridViewInfo(TryCast(view, GridView))
        End Function

        Public Overridable ReadOnly Property ViewName As String
            Get
                Return "GridView"
            End Get
        End Property
    End Class
End Namespace
