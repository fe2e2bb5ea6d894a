''' <summary>
''' Edits client upload settings: Load deserialises a ClientUploadsettings object into the binding
''' source, Save serialises that same object back and closes the form, Exit closes without saving,
''' and a third button opens the settings XML in Notepad.
''' </summary>
Public Class frmClientSettings
    Private Sub barSave_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barSave.ItemClick
        ' The cast depends on Load having already set DataSource to a ClientUploadsettings
        ' instance.
        With DirectCast(ClientUploadsettingsBindingSource.DataSource, SULogic.ClientUploadsettings)
            .Serialise()
        End With
        Me.Close()
    End Sub

    Private Sub frmClientSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ClientUploadsettingsBindingSource.DataSource = SULogic.ClientUploadsettings.Deserialise()
        Me.ControlBox = True

    End Sub

    ''' <summary>
    ''' Serialise is not called here, so changes made in the form are not written back.
    ''' </summary>
    Private Sub barexit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barexit.ItemClick

        Me.Close()

    End Sub

    Private Sub BarOpenNote_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarOpenNote.ItemClick
        ' Builds the path from the settings folder and a fixed file name.
        Dim s_filepath As String = IO.Path.Combine(SULogic.DirectoryPathInfo.UpgraderSettingsPath, "UpgraderClientSettings.xml")
        System.Diagnostics.Process.Start("notepad.exe", s_filepath)
    End Sub


End Class
