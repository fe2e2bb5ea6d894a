' Two-argument form of the closing-aware UI-thread dispatcher. A call from a worker thread goes
' through Invoke to the form's thread and re-enters DelegateFunc. There _ar decides whether
' ParamSub runs. _ar is reset by FormClosing, so the first call after closing begins waits 100 ms
' and is discarded.
Imports System.Threading
Imports System.ComponentModel

Namespace Delegates
Public Class NewTwoPDelegate

    Protected _ifrm As INewTwoPDelegatewithForm
    Private Delegate Sub TwoParamDel(ByVal obj As Object, ByVal obj2 As Object)
    Private _del As TwoParamDel
    Private _f As System.Windows.Forms.Form
    Private _ar As New ManualResetEvent(True)

    Sub New(indf As INewTwoPDelegatewithForm)
        _ifrm = indf

        _del = New TwoParamDel(AddressOf DelegateFunc)
        If indf.Form IsNot Nothing Then
            AddHandler indf.Form.FormClosing, AddressOf Frm_Closing
        End If
    End Sub

    Private Sub Frm_Closing(ByVal sender As Object, ByVal e As CancelEventArgs)

        _ar.Reset()

    End Sub

    Public Sub DelegateFunc(ByVal obj As Object, ByVal obj2 As Object)

        If _ifrm.Form.InvokeRequired Then
            _ifrm.Form.Invoke(_del, obj, obj2)
            Return
        End If

        ' Form must be non-Nothing here, although the constructor only skips hooking FormClosing
        ' when it is Nothing. A timed-out wait re-signals _ar, so only one call per closing event
        ' is lost.
        If _ar.WaitOne(100) Then

            _ifrm.ParamSub(obj, obj2)
        Else : _ar.Set()
            Return
        End If

    End Sub
End Class
End Namespace
