' Lets any thread pass a message to a form logger. DelegateSub re-invokes itself on the form's UI
' thread and then calls the form's LogMessage.
Imports System.Windows.Forms


Namespace Logging
Public Class OneParameterDelegate

    Private Delegate Sub OneParamDel(ByVal obj As Object)

    Protected _ifrm As IFormLogger

    Private _del As OneParamDel

    Public Sub New(ByVal Frm As IFormLogger)
        _ifrm = Frm
        _del = AddressOf DelegateSub
    End Sub

    Public ReadOnly Property Frm() As Form
        Get
            Return TryCast(_ifrm, Form)
        End Get
    End Property

    Public ReadOnly Property IFrm() As IFormLogger
        Get
            Return _ifrm
        End Get
    End Property

    ''' <summary>
    ''' Drops the message when the logger is not a Form or AllowLog is false. Invoke blocks the
    ''' caller until the UI thread has handled the message, and errors are swallowed.
    ''' </summary>
    Public Overridable Sub DelegateSub(ByVal msg As Object)
        Try
            Dim f As Form = TryCast(_ifrm, Form)
            If f IsNot Nothing Then
                With _ifrm
                    If .AllowLog Then

                        If f.InvokeRequired Then
                            f.Invoke(_del, msg)
                        Else
                            _ifrm.LogMessage(CType(msg, String))
                        End If
                    End If
                End With
            End If

        Catch ex As Exception

        End Try



    End Sub
End Class
End Namespace
