Imports BRILETEC
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

' A grid form as a designer would lay it out: the given columns, bars and a binding source.
' SQLServer.Tests compiles this file too.
Public Class GridHost
    Implements GridForm.IGridForm, Redesign.IGridViewForm
    Public ReadOnly Frm As New Form, Bs As New BindingSource, Gc As New GridControl With {.Dock = DockStyle.Fill}
    Public ReadOnly Gv As New GridView(Gc), Add As New BarButtonItem, Del As New BarButtonItem
    Public Sub New(ParamArray columns() As GridColumn)
        Gv.Columns.AddRange(columns)
        Gc.DataSource = Bs
        Frm.Controls.Add(Gc)
        Frm.Show()
    End Sub
    ' Types a value into a cell of the grid, as a user would.
    Public Sub Type(row As Integer, col As Integer, value As Object)
        DirectCast(Gc.Controls(0), DataGridView).Rows(row).Cells(col).Value = value
    End Sub
    Public ReadOnly Property DeleteButton As BarButtonItem Implements GridForm.IGridForm.DeleteButton, Redesign.IGridViewForm.DeleteBar
        Get
            Return Del
        End Get
    End Property
    Public ReadOnly Property AddButton As BarButtonItem Implements GridForm.IGridForm.AddButton, Redesign.IGridViewForm.AddBar
        Get
            Return Add
        End Get
    End Property
    Public ReadOnly Property GridView As GridView Implements GridForm.IGridForm.GridView
        Get
            Return Gv
        End Get
    End Property
    Public ReadOnly Property BindingSource As BindingSource Implements GridForm.IGridForm.BindingSource, Redesign.IGridViewForm.BindingSource
        Get
            Return Bs
        End Get
    End Property
    Public ReadOnly Property Form As Form Implements GridForm.IGridForm.Form
        Get
            Return Frm
        End Get
    End Property
End Class
