' Edits the folder holding the upgrader's settings through a Reg object bound to RegBindingSource.
' Load fills that object from the current path, and the folder picker changes only this bound
' copy. Nothing is stored until Save calls WriteAll; exit closes without writing. The Notepad and
' Explorer buttons read the bound path, so they follow an unsaved choice.
Imports System.IO
Imports UpgraderApp

Public Class frmSettingsFilepath
    Private Sub barsetPath_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barsetPath.ItemClick
        Dim FBD As New FolderBrowserDialog
        ' The dialog starts at the path currently in effect, not at a choice already made but
        ' unsaved in this form.
        FBD.SelectedPath = SULogic.DirectoryPathInfo.UpgraderSettingsPath
        If FBD.ShowDialog(Me) = DialogResult.OK Then
            CType(RegBindingSource.DataSource, Reg).UpgraderSettingsPath = FBD.SelectedPath
            RegBindingSource.ResetBindings(False) ' Mono's BindingSource does not pass on the object's PropertyChanged.
        End If
    End Sub

    Private Sub frmSettingsFilepath_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim regInfo As New Reg
        regInfo.ShouldWrite = False
        regInfo.UpgraderSettingsPath = SULogic.DirectoryPathInfo.UpgraderSettingsPath
        Me.RegBindingSource.DataSource = regInfo
        ' With the control box hidden, the toolbar buttons are the visible way to close the form.
        Me.ControlBox = False
    End Sub

    Private Sub barSave_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barSave.ItemClick
        CType(RegBindingSource.DataSource, Reg).WriteAll()
        Me.Close()
    End Sub

    Private Sub barexit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barexit.ItemClick
        Me.Close()
    End Sub

    Private Sub barOpenNote_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barOpenNote.ItemClick
        ' Path.Combine adds the separator, so C:\Up gives C:\Up\UpgraderDirectorySettings.xml.
        Dim location As String = System.IO.Path.Combine(CType(RegBindingSource.DataSource, Reg).UpgraderSettingsPath, "UpgraderDirectorySettings.xml")
        Process.Start("notepad.exe", location)
    End Sub

    Private Sub BarExplore_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarExplore.ItemClick
        Dim regInfo = CType(RegBindingSource.DataSource, Reg)
        ' For C:\Up, Explorer receives "/n, /e, C:\Up"; the path is passed without quotes.
        Process.Start("explorer.exe", String.Format("/n, /e, {0}", regInfo.UpgraderSettingsPath))
    End Sub
End Class
