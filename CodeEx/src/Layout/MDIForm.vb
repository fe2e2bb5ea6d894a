Imports System.Windows.Forms

Namespace Layout
''' <summary>
''' Opening child windows inside an MDI parent.
''' </summary>
Public Class MDIForm

    ''' <summary>
    ''' Brings the parent's open child of type T to the front, or opens a new one in the parent.
    ''' </summary>
    Public Shared Sub Openchild(Of T As {Form, New})(ByVal parent As Form)
        For Each frm In parent.MdiChildren
            If TypeOf frm Is T Then
                frm.Activate()
                Exit Sub
            End If
        Next
        Dim child As New T
        child.MdiParent = parent
        child.Show()
    End Sub
End Class
End Namespace
