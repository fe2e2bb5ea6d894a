' Contract for a form exposing a DevExpress grid view, its binding source, its add and delete bar
' buttons, and the form itself.
Imports System.ComponentModel

Imports System.Windows.Forms
Namespace GridForm

Public Interface IGridForm
    ReadOnly Property DeleteButton As DevExpress.XtraBars.BarButtonItem
    ReadOnly Property AddButton As DevExpress.XtraBars.BarButtonItem
    ReadOnly Property GridView As DevExpress.XtraGrid.Views.Grid.GridView
    ReadOnly Property BindingSource As BindingSource
    ReadOnly Property Form As Form
End Interface
End Namespace
