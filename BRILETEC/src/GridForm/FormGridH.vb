' Runs a grid form for model type t by connecting an IGridForm's grid view, binding source and
' add/delete buttons to a service of t. Load builds the lookups, applies the grid defaults,
' fetches the list and focuses the first row, in that order. After that, focus changes refresh the
' delete button and the caption hooks, cell edits save valid objects, and delete asks the service
' whether removal is allowed. All list access casts the binding source's DataSource to List(Of t),
' so it must hold that type. Overridable hooks let derived forms react to adds, focus changes and
' captions.
Imports System.Reflection
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors.Repository
Imports System.Windows.Forms

Namespace GridForm
Public Class FormGridH(Of t As {SQLLib.SqlObject, New})
    Protected _frm As IGridForm
    Protected WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Protected WithEvents AddButton As DevExpress.XtraBars.BarButtonItem
    Protected WithEvents DeleteButton As DevExpress.XtraBars.BarButtonItem
    Protected _svc As CR.IService(Of t)
    Protected _eb As EditorBuilder
    Protected _ct As GridUtilities.GridViewcontext(Of t)
    ''' <summary>
    ''' Throws an InvalidCastException if the data source is not a List(Of t). FormGridHEx overrides
    ''' this for lists of a subtype.
    ''' </summary>
    Public Overridable Sub AddItemtoListRefesh(obj As t)
        CType(GetList(), List(Of t)).Add(obj)
        GridView1.RefreshData()
    End Sub
    Public Sub New(frm As IGridForm, svc As CR.IService(Of t), Optional eb As EditorBuilder = Nothing, Optional Buldcontext As Boolean = False)
        _frm = frm
        GridView1 = frm.GridView

        ' The add handler is attached by hand because AddButton_ItemClick has no Handles clause.
        ' The delete button is wired through Handles once DeleteButton is assigned.
        AddHandler frm.AddButton.ItemClick, AddressOf AddButton_ItemClick
        AddButton = frm.AddButton
        DeleteButton = frm.DeleteButton
        _svc = svc
        If eb IsNot Nothing Then
            _eb = eb
        Else
            _eb = New EditorBuilder()
        End If

        ' The editor builder gets this form's service, so lookups built by GetLookUpEditList can
        ' load name-object lists.
        _eb.SetService(svc)
        If Buldcontext Then
            ' With a context, the add and delete buttons are also registered with it, and
            ' SetFocusData then stops setting the delete caption.
            _ct = New GridUtilities.GridViewcontext(Of t)(frm.GridView)
            If frm.AddButton IsNot Nothing Then
                _ct.AddButtons(False, AddButton, False)
            End If
            If frm.DeleteButton IsNot Nothing Then
                _ct.AddButtons(True, frm.DeleteButton, True)

            End If
        End If
    End Sub
    Protected Overridable Sub AddButton_ItemClick(sender As Object, e As ItemClickEventArgs)
        ' Takes the last list item as the new object, which relies on AddNewRow appending the row
        ' to the end of the bound list.
        GridView1.AddNewRow()
        SetFocusData()
        Dim lst = CType(GetList(), List(Of t))
        If lst.Count > 0 Then
            Dim newobj = lst(lst.Count - 1)
            OnAddnew(newobj)
        End If
    End Sub
    
    Public ReadOnly Property ObjectList As List(Of t)
        Get
            Return CType(_frm.BindingSource.DataSource, List(Of t))
        End Get
    End Property

    Public ReadOnly Property CT As GridUtilities.GridViewcontext(Of t)
        Get
            Return _ct
        End Get
    End Property
    ''' <summary>
    ''' Override to load a subset. The result must be a List(Of t), or the later casts fail.
    ''' </summary>
    Protected Overridable Function GetDataSource() As IList
        Return _svc.GetAll()
    End Function

    Protected Overridable Sub BuildGridLookups(eb As EditorBuilder, gv As GridView, svc As CR.IService(Of t))
        ' Skipped when no service was given, since the name-object lookups need it.
        If _svc IsNot Nothing Then
            eb.BuildgridLookups(Of t)(GridView1, _svc)

        End If
    End Sub

    ''' <summary>
    ''' Lookups and defaults are set before the data source is assigned, so the editors are ready
    ''' when rows first appear. Grid add rows are turned off here, and adding goes through the add
    ''' button.
    ''' </summary>
    Public Overridable Sub Load()
        BuildGridLookups(_eb, GridView1, _svc)
        _eb.SetGridDefaults(Of t)(GridView1, False)
        _frm.BindingSource.DataSource = GetDataSource()
        If CType(GetList(), List(Of t)).Count > 0 Then
            GridView1.FocusedRowHandle = 0
        End If
        SetFocusData()
        ' A fresh t is created only to read its Caption for the add button text.
        Dim i = TryCast(Activator.CreateInstance(Of t)(), CR.INameObject)
        If i IsNot Nothing Then
            AddButton.Caption = "Add New " + i.Caption
        End If
        If _frm.Form IsNot Nothing Then
            _frm.Form.ControlBox = False
        End If
    End Sub
    
    Public Overridable Sub SetDataSourceRefresh()
        _frm.BindingSource.DataSource = GetDataSource()
        GridView1.RefreshData()
        SetFocusData()
    End Sub

    
    Protected Overridable Sub OnLoadOrFocusChange(obj As t)

    End Sub
    Private Sub GridView1_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridView1.FocusedRowChanged
        SetFocusData(e.FocusedRowHandle)
    End Sub
    ''' <summary>
    ''' -1 means the currently focused row. The delete button is enabled only when a row object
    ''' exists, and the focused object (possibly Nothing) is passed to OnLoadOrFocusChange.
    ''' </summary>
    Protected Overridable Sub SetFocusData(Optional rowindex As Integer = -1)
        Dim obj As t
        obj = GetfocusObject(rowindex)

        _frm.DeleteButton.Enabled = obj IsNot Nothing
        OnLoadOrFocusChange(obj)
        If _ct Is Nothing Then
            Dim i = TryCast(obj, CR.INameObject)
            If i IsNot Nothing Then
                _frm.DeleteButton.Caption = "Delete " + i.Name
                OnCaptionsSet(obj, i.Name)
            Else
                _frm.DeleteButton.Caption = "Delete "
                OnCaptionsSet(obj, "")
            End If
        End If
        
    End Sub
    Protected Overridable Sub OnCaptionsSet(obj As t, Name As String)

    End Sub
    ''' <summary>
    ''' GetRow returns Nothing for a handle with no data row, so callers must check the result for
    ''' Nothing.
    ''' </summary>
    Public Function GetfocusObject(Optional rowindex As Integer = -1) As t
        Dim i As SQLLib.SqlObject
        If rowindex <> -1 Then
            i = CType(GridView1.GetRow(rowindex), SQLLib.SqlObject)
        Else
            i = CType(GridView1.GetRow(GridView1.FocusedRowHandle), SQLLib.SqlObject)
        End If


        Return CType(i, t)
    End Function

    Protected Overridable Sub OnAddnew(obj As t)

    End Sub
    Protected Function GetList() As IList
        Return _frm.BindingSource.DataSource
    End Function
    
    Public Overridable Function AllowDelete(obj As t) As CR.NMAllowDelete
        Return _svc.AllowDelete(obj)
    End Function
    Protected Overridable Sub DeleteButton_ItemClick(sender As Object, e As ItemClickEventArgs) Handles DeleteButton.ItemClick
        Dim obj = GetfocusObject()
        Dim retobj = AllowDelete(obj)

        If retobj.Allow Then

            ' When letuserchoose is set, Serror is shown as an OK/Cancel question and Cancel
            ' aborts. Otherwise the delete goes ahead without asking.
            If Not retobj.letuserchoose OrElse
                MsgBox(retobj.Serror, MsgBoxStyle.OkCancel,
               My.Application.Info.AssemblyName) <> MsgBoxResult.Cancel Then
                ' Objects never saved are only removed from the list, without a service call.
                If Not obj.IsNew Then
                    _svc.Delete(obj)
                End If
                GetList.Remove(obj)
                _frm.GridView.RefreshData()
                SetFocusData()
            End If

        Else
            MsgBox(retobj.Serror, MsgBoxStyle.OkOnly, My.Application.Info.AssemblyName)
        End If

    End Sub

    ''' <summary>
    ''' Every cell edit saves the row's object if it passes IsValid. Invalid objects stay unsaved in
    ''' the list.
    ''' </summary>
    Protected Overridable Sub GridView1_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles GridView1.CellValueChanged
        Dim obj = GetfocusObject(e.RowHandle)
        If obj IsNot Nothing Then
            OnValueChangedSave(obj)
            SetFocusData()
        End If
    End Sub
    Public Sub SaveFocusObject()
        Dim obj = GetfocusObject(GridView1.FocusedRowHandle)
        If obj IsNot Nothing Then
            OnValueChangedSave(obj)
            SetFocusData()
        End If
    End Sub
    Protected Overridable Sub OnValueChangedSave(obj As t)
        If obj.IsValid Then
            _svc.SaveObject(obj)
        End If

    End Sub

    Public Sub refreshdata()
        GridView1.RefreshData()
    End Sub
  
    Public Sub AddObjecttoList(obj As t)
        GetList.Add(obj)
        GridView1.RefreshData()
    End Sub
    ''' <summary>
    ''' Registers a fixed list for one property's grid lookup. It must be called before Load, since
    ''' BuildgridLookups reads the registrations then.
    ''' </summary>
    Public Sub AddDataBuilders(sprop As String, displaymember As String, lst As IList,
                               Optional valuemember As String = "")

        _eb.SetLookupBuilder(sprop, New propListData(sprop, displaymember, lst, valuemember))
    End Sub
    ''' <summary>
    ''' Builder holding one fixed ListData.
    ''' </summary>
    Private Class propListData
        Implements EditorBuilder.IListDataBuilder
        Private _sprop As String
        Friend LD As New EditorBuilder.ListData
        Public Sub New(sprop As String, displaymember As String, lst As IList, valuemember As String)
            _sprop = sprop
            LD.Lst = lst
            LD.DisplayMember = displaymember
            LD.ValueMember = valuemember
        End Sub
        Public Function BuildListData(Of t1)(sproperty As String) As EditorBuilder.ListData _
        Implements EditorBuilder.IListDataBuilder.BuildListData
            ' Returns the list only for the property it was registered under. Any other name gets
            ' Nothing, which the lookup update ignores.
            If sproperty = _sprop Then
                Return LD
            Else
                Return Nothing
            End If
        End Function
    End Class
End Class
End Namespace
