' Interfaces exposing an edit form's exit and save buttons, layout group and binding source, and a
' grid form's add and delete buttons with its binding source.
Namespace Redesign

Public Interface IEditForm
    ReadOnly Property Frm As Form
    ReadOnly Property ExitBar As DevExpress.XtraBars.BarButtonItem
    ReadOnly Property SaveBar As DevExpress.XtraBars.BarButtonItem
    ReadOnly Property ControlGroup As DevExpress.XtraLayout.LayoutControlGroup
    ReadOnly Property BindingSource As BindingSource
End Interface

''' <summary>
''' Inherits IGridViewForm, so implementers also supply AddBar, DeleteBar and BindingSource.
''' </summary>
Public Interface IGVFormWithEdit
    Inherits IGridViewForm
    ReadOnly Property EditBar As DevExpress.XtraBars.BarButtonItem
End Interface

Public Interface IGridViewForm
    ReadOnly Property AddBar As DevExpress.XtraBars.BarButtonItem
    ReadOnly Property DeleteBar As DevExpress.XtraBars.BarButtonItem
    ReadOnly Property BindingSource As BindingSource
End Interface
End Namespace
