' Variant of FormGridH whose bound list holds a subtype C of t, so its list casts use List(Of C)
' instead of List(Of t). The rest of the load sequence, the add flow and the inherited delete,
' save and focus logic are unchanged, and the service's GetAll must return a List(Of C).
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors.Repository
Imports System.Windows.Forms

Namespace GridForm
Public Class FormGridHEx(Of t As {SQLLib.SqlObject, New}, C As t)
    Inherits FormGridH(Of t)

    Public Sub New(frm As IGridForm, svc As CR.IService(Of t), Optional eb As EditorBuilder = Nothing, Optional Buldcontext As Boolean = False)
        MyBase.New(frm, svc, eb, Buldcontext)
    End Sub

    Public Overrides Sub AddItemtoListRefesh(obj As t)
        ' Throws an InvalidCastException if obj is a t that is not also a C.
        CType(GetList(), List(Of C)).Add(CType(obj, C))
        GridView1.RefreshData()
    End Sub

    Protected Overrides Sub AddButton_ItemClick(sender As Object, e As ItemClickEventArgs)
        GridView1.AddNewRow()
        SetFocusData()
        Dim lst = CType(GetList(), List(Of C))
        If lst.Count > 0 Then
            ' The last C item is widened to t for the OnAddnew hook.
            Dim newobj As t = lst(lst.Count - 1)
            OnAddnew(newobj)
        End If
    End Sub
    Public Overrides Sub Load()
        BuildGridLookups(_eb, GridView1, _svc)
        _eb.SetGridDefaults(Of t)(GridView1, False)
        _frm.BindingSource.DataSource = GetDataSource()
        ' Repeats the base load steps only so the count check casts to List(Of C).
        If CType(GetList(), List(Of C)).Count > 0 Then
            GridView1.FocusedRowHandle = 0
        End If
        SetFocusData()
        Dim i = TryCast(Activator.CreateInstance(Of t)(), CR.INameObject)
        If i IsNot Nothing Then
            AddButton.Caption = "Add New " + i.Caption
        End If
        If _frm.Form IsNot Nothing Then
            _frm.Form.ControlBox = False
        End If
        
    End Sub
    
End Class
End Namespace
