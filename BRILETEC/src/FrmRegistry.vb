''' <summary>
''' A settings form that edits one NMRegistry object through RegistryBindingSource. On load it
''' builds the editors for the layout group, creates the object with ShouldWrite set to False and
''' binds it. The document-folder button edits DocumentPath directly. Save writes the object through
''' WriteAll and closes the form.
''' </summary>
Public Class FrmRegistry

	Private Sub FrmRegistry_Load(sender As Object, e As EventArgs) Handles MyBase.Load
		Dim EB As New EditorBuilder
		EB.BuildEnumLookupandSpins(Of NMRegistry)(LayoutControlGroup2)
		Dim nR As New NMRegistry
        nR.ShouldWrite = False
        RegistryBindingSource.DataSource = nR
        Me.ControlBox = False
	End Sub

	Private Sub BarButtonItem2_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
		Me.Close()
	End Sub

    Private Sub BarSetDoc_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarSetDoc.ItemClick
        ' The cast only works because Load set this DataSource to an NMRegistry.
        Dim nmr As NMRegistry = CType(RegistryBindingSource.DataSource, NMRegistry)
        Dim FBD As New System.Windows.Forms.FolderBrowserDialog
        ' The dialog opens at the current path, and cancelling leaves DocumentPath unchanged.
        FBD.SelectedPath = nmr.DocumentPath
        If FBD.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            nmr.DocumentPath = FBD.SelectedPath
        End If
    End Sub

    Private Sub barexit_ItemClick(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barExit.ItemClick
        Me.Close()

    End Sub

	Private Sub barSave_ItemClick_1(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barSave.ItemClick
        ' EndEdit pushes any value still being edited into the bound object, so WriteAll sees it
        ' too.
        RegistryBindingSource.EndEdit()
        CType(RegistryBindingSource.DataSource, BRILETEC.NMRegistry).WriteAll()

        Me.Close()

    End Sub
End Class
