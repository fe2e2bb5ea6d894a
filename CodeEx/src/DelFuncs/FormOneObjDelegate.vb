Imports System.Windows.Forms

Namespace DelFuncs
''' <summary>
''' Calls IFormdel.Runsub on the form's UI thread: a worker thread's call is passed through Invoke
''' and waits for it. A form already closed drops the call.
''' </summary>
Public Class FormOneObjDelegate
    Public Interface IFormdel
        Sub Runsub(obj As Object)
    End Interface

    Private Delegate Sub OneObjDel(obj As Object)
    Private _ifrm As IFormdel
    Private _del As OneObjDel

    Public Sub New(frm As IFormdel)
        _ifrm = frm
        _del = AddressOf Runsub
    End Sub

    Public Sub Runsub(obj As Object)
        Dim f As Form = TryCast(_ifrm, Form)
        Try
            If f IsNot Nothing AndAlso f.InvokeRequired Then
                f.Invoke(_del, obj)
            Else
                _ifrm.Runsub(obj)
            End If
        Catch ex As ObjectDisposedException
        Catch ex As InvalidOperationException
        End Try
    End Sub
End Class
End Namespace
