''' <summary>
''' Wires barStart's item click to an empty handler, so clicking it does nothing.
''' </summary>
Public Class frmRegistration

    Private Sub barStart_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barStart.ItemClick

    End Sub
End Class
