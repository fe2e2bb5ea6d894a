''' <summary>
''' Loads the server upload settings into a binding source when the form opens so bound controls can
''' edit them, then serialises the bound object on Save and closes; Exit closes without saving.
''' </summary>
Public Class frmServerSettings
    Private Sub barSave_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barSave.ItemClick
        ' The cast only works because Load set DataSource to a deserialised ServerUploadSettings.
        CType(ServerUploadsettingsBindingSource.DataSource, SULogic.ServerUploadSettings).Serialise()
        Me.Close()
    End Sub
    Protected Overridable Sub ShowOptions()
        ' Overridable, so a derived form can show or hide this option differently.
        Me.ItemForRunServiceAsServer.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
    End Sub
    Private Sub frmServerSettings_Load(sender As Object, e As EventArgs) Handles Me.Load
        ShowOptions()
        ServerUploadsettingsBindingSource.DataSource = SULogic.ServerUploadSettings.Deserialise
        Me.ControlBox = True

    End Sub

    Private Sub barexit_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles barexit.ItemClick
        Me.Close()
    End Sub

    Private Sub BarOpenInNotePad_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarOpenInNotePad.ItemClick
        Dim path As String = IO.Path.Combine(SULogic.DirectoryPathInfo.UpgraderSettingsPath, "UpgraderServerSettings.xml")

        ' Notepad edits the file directly and do not update the bound object on this form.
        System.Diagnostics.Process.Start("notepad.exe", path)

    End Sub
End Class
