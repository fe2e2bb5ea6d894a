' Runs a one-argument callback on the form's UI thread, and drops it once after the form starts
' closing. DelegateFunc sends cross-thread calls back to itself through Invoke, then calls
' Paramsub only while _ar is signalled; the FormClosing handler resets _ar.
Imports System.Threading
Imports System.ComponentModel

Namespace Delegates
Public Class NewDelegate

    Protected _ifrm As INewDelegateForm
    Private Delegate Sub OneParamDel(ByVal obj As Object)
    Private _del As OneParamDel
    Private _f As System.Windows.Forms.Form

    Private _ar As New ManualResetEvent(True)

    Sub New(indf As INewDelegateForm)
        _ifrm = indf

        _del = New OneParamDel(AddressOf DelegateFunc)
        If indf.Form IsNot Nothing Then
            AddHandler indf.Form.FormClosing, AddressOf Frm_Closing
        End If
    End Sub

    Private Sub Frm_Closing(ByVal sender As Object, ByVal e As CancelEventArgs)

        _ar.Reset()

    End Sub

    Public Sub DelegateFunc(ByVal obj As Object)

        If _ifrm.Form.InvokeRequired Then
            _ifrm.Form.Invoke(_del, obj)
            Return
        End If

        ' _ar starts signalled, so calls pass at once. After a FormClosing reset, the next call
        ' blocks the UI thread for 100 ms, is dropped, and Set lets later calls through.
        If _ar.WaitOne(100) Then
            _ifrm.Paramsub(obj)
        Else
            _ar.Set()
            Return
        End If

    End Sub

End Class
End Namespace
