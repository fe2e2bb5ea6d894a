Namespace Redesign.Grid
    Partial Public Class GridViewBuilder(Of t As SQLLib.SqlObject)
        ''' <summary>
        ''' The row object at rowHandle, or at the focused row when rowHandle is -1, as
        ''' FormGridH.GetfocusObject. A handle with no data row gives Nothing.
        ''' </summary>
        Protected Function GetFocusObject(rowHandle As Integer) As t
            If rowHandle = -1 Then rowHandle = _gv.FocusedRowHandle
            Return TryCast(_gv.GetRow(rowHandle), t)
        End Function
    End Class
End Namespace
