''' <summary>
''' While alive, answers every modal window (message boxes, dialogs) with OK and notes its caption.
''' Upgrader.Tests compiles this file too.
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
