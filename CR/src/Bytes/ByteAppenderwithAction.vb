' Adds to ByteAppender an Action field that PerformAction invokes only when it is set.
Namespace Bytes
Public Class ByteAppenderwithAction
    Inherits ByteAppender
    Public Act As Action
    Public Sub New()
    End Sub

    Public Sub PerformAction()
        If Act IsNot Nothing Then
            Act.Invoke()
        End If
    End Sub
End Class
End Namespace
