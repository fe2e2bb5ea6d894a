' Generic base that runs a subclass's Paramsub on the owning form's thread. Calls from other
' threads go through the synchronous Control.Invoke, so the caller blocks until Paramsub finishes.
Imports System.Windows.Forms

Namespace Delegates
Public MustInherit Class OnePDelegate(Of T As Form, C)

    Private Delegate Sub OneParamDel(ByVal obj As C)
    Private _del As OneParamDel
    Protected Frm As T

    Protected MustOverride Sub Paramsub(obj As C)

    Sub New(parent As T)
        Frm = parent
        _del = New OneParamDel(AddressOf DelegateFunc)
    End Sub

    Public Sub DelegateFunc(ByVal obj As C)

        If Frm.InvokeRequired Then
            Frm.Invoke(_del, obj)
            Return
        End If

        Paramsub(obj)

    End Sub

End Class
End Namespace
