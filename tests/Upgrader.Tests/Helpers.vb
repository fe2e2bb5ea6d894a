Imports System.IO
Imports System.Reflection

''' <summary>
''' Points the Upgrader's settings folder (registry) at a fresh temporary folder for one test and
''' puts the old value back afterwards.
''' </summary>
Public MustInherit Class SettingsTest
    Implements IDisposable

    Protected ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "upgtest_" & Guid.NewGuid.ToString("N"))
    Private ReadOnly _old As String

    Protected Sub New()
        Directory.CreateDirectory(Dir)
        Dim reg As New UpgraderApp.Reg
        _old = reg.UpgraderSettingsPath
        reg.UpgraderSettingsPath = Dir
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim reg As New UpgraderApp.Reg With {.UpgraderSettingsPath = _old}
        Try
            Directory.Delete(Dir, True)
        Catch
        End Try
    End Sub

    Protected Shared Function Field(obj As Object, name As String) As Object
        Return obj.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(obj)
    End Function
End Class
