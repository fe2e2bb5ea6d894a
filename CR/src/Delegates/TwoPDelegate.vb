' Generic base that routes two typed arguments to the subclass's Paramsub on the form's UI thread.
' A worker thread calls DelegateFunc, which re-invokes itself on that thread through a cached
' delegate and then blocks until it returns.
Imports System.Windows.Forms

Namespace Delegates
Public MustInherit Class TwoPDelegate(Of T As Form, C, D)

    Private Delegate Sub TWOParamDel(ByVal obj As C, ByVal obj2 As D)
    Private _del As TWOParamDel
    Protected Frm As T

    Protected MustOverride Sub Paramsub(obj As C, obj2 As D)

    Sub New(parent As T)
        Frm = parent
        _del = New TWOParamDel(AddressOf DelegateFunc)
    End Sub

    Public Sub DelegateFunc(ByVal obj As C, ByVal obj2 As D)

        If Frm.InvokeRequired Then
            Frm.Invoke(_del, obj, obj2)
            Return
        End If

        Paramsub(obj, obj2)

    End Sub

End Class
End Namespace
