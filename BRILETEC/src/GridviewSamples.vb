' Declares GridviewSamples with only an empty parameterless constructor.
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Views.Grid

Public Class GridviewSamples
    Public Sub New()
    End Sub

End Class
