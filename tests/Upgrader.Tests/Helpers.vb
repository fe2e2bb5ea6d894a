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

''' <summary>
''' While alive, answers every modal window (message boxes, dialogs) with OK and notes its caption.
''' </summary>
Public Class DialogAnswerer
    Implements IDisposable
    Private WithEvents _t As New Timer With {.Interval = 100}
    Public ReadOnly Captions As New List(Of String)

    Public Sub New()
        _t.Start()
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs) Handles _t.Tick
        For Each f In Application.OpenForms.Cast(Of Form).ToList()
            If f.Modal AndAlso f.Visible Then
                Captions.Add(f.Text)
                f.DialogResult = DialogResult.OK
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _t.Stop()
        _t.Dispose()
    End Sub
End Class
