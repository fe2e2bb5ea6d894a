Imports BRILETEC
Imports Microsoft.Win32

' FrmRegistry edits the connection settings that NMRegistry keeps in the (Mono) registry.
Public Class RegistryTests
    ' Written as NMRegistry.RegPath writes it, so that Mono drops the same open key.
    Private Const Key = "SOFTWARE\\NotifyMe\\"

    <Fact>
    Public Sub FrmRegistry_SavesEditedSettings_ExitLeavesThemAlone()
        ' Start with no key so the form shows its defaults; False means a missing key does not
        ' throw.
        Registry.LocalMachine.DeleteSubKeyTree(Key, False)
        Try
            Using f As New FrmRegistry
                f.Show()
                Assert.False(f.ControlBox)
                ' With the key absent, the service name and database show their built-in defaults.
                Assert.Equal("MSSQL$SQLEXPRESS", f.SQLServiceNameTextEdit.EditValue)
                Assert.Equal("MaxPolling", f.DatabaseTextEdit.EditValue)
                f.ServerNameTextEdit.EditValue = "dbhost"
                f.DatabaseTextEdit.EditValue = "Polls"
                f.User_IdTextEdit.EditValue = "sa"
                ' Until Save, nothing reaches the registry.
                Assert.Equal("", New NMRegistry().ServerName)
                ' Save writes every field and hides the form.
                f.barSave.PerformClick()
                Assert.False(f.Visible)
            End Using
            Dim r As New NMRegistry
            Assert.Equal("dbhost", r.ServerName)
            Assert.Equal("Polls", r.Database)
            Assert.Equal("sa", r.User_Id)
            ' The untouched default is written too, not only the fields that were edited.
            Assert.Equal("MSSQL$SQLEXPRESS", r.SQLServiceName)

            Using f As New FrmRegistry
                f.Show()
                Assert.Equal("dbhost", f.ServerNameTextEdit.EditValue)
                f.ServerNameTextEdit.EditValue = "other"
                ' Exit closes the form without writing, so the edit to "other" is lost.
                f.barExit.PerformClick()
            End Using
            Assert.Equal("dbhost", New NMRegistry().ServerName)
        Finally
            ' Removes the key even if an assert fails, so later runs start clean.
            Registry.LocalMachine.DeleteSubKeyTree(Key, False)
        End Try
    End Sub
End Class
