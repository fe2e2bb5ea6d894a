' Marshals calls to a form's Paramsub onto the form's UI thread, with zero, one or two arguments.
' DelegateFunc can be called from any thread: off the UI thread it invokes itself through the
' stored delegate, and on that second pass InvokeRequired is false so it calls Paramsub directly.
' Invoke blocks the caller until Paramsub returns.
Imports System.Windows.Forms

Namespace Delegates


    Public Class NoParameterDelegate
        Protected _ifrm As IFormWithNoParamaterDelegate
        Private _del As noParamDel

        Private Delegate Sub noParamDel()

        Public Sub New(ByVal Frm As IFormWithNoParamaterDelegate)
            _ifrm = Frm
            ' The delegate is built once here and reused for each cross-thread call.
            _del = New noParamDel(AddressOf DelegateFunc)
        End Sub

        Public Sub DelegateFunc()
            Dim frm As Form = TryCast(_ifrm, Form)
            ' Calls are dropped when the object isn't a Form or its AllowDelegate is False.
            If frm IsNot Nothing AndAlso _ifrm.AllowDelegate Then
                If frm.InvokeRequired Then
                    frm.Invoke(_del)
                Else
                    _ifrm.Paramsub()
                End If
            End If
        End Sub

    End Class


    Public Class ParameterDelegate
        Protected _ifrm As IFormWithParamaterDelegate
        Private _del As OneParamDel

        Private Delegate Sub OneParamDel(ByVal obj As Object)

        Public Sub New(ByVal Frm As IFormWithParamaterDelegate)
            _ifrm = Frm
            _del = New OneParamDel(AddressOf DelegateFunc)
        End Sub

        Public ReadOnly Property Frm() As Form
            Get
                ' Nothing when the wrapped object isn't a Form.
                Return TryCast(_ifrm, Form)
            End Get
        End Property

        Public ReadOnly Property IFrm() As IFormWithParamaterDelegate
            Get
                Return _ifrm
            End Get
        End Property

        Public Sub DelegateFunc(ByVal obj As Object)
            Dim fm As Form = TryCast(_ifrm, Form)
            ' This class gates on AllowLog, not AllowDelegate.
            If fm IsNot Nothing AndAlso _ifrm.AllowLog Then
                If fm.InvokeRequired Then
                    ' Arguments are packed into an array for Invoke and unpacked into
                    ' DelegateFunc's parameters on the UI thread.
                    fm.Invoke(_del, New Object() {obj})
                Else
                    _ifrm.Paramsub(obj)
                End If
            End If
        End Sub

    End Class


    Public Class TwoParameterDelegate
        Protected _ifrm As IFormWithTwoParamaterDelegate
        Private _del As TwoParamDel

        Private Delegate Sub TwoParamDel(ByVal obj As Object, ByVal obj2 As Object)

        Public Sub New(ByVal Frm As IFormWithTwoParamaterDelegate)
            _ifrm = Frm
            _del = New TwoParamDel(AddressOf DelegateFunc)
        End Sub

        Public Sub DelegateFunc(ByVal obj As Object, ByVal obj2 As Object)
            Dim frm As Form = TryCast(_ifrm, Form)
            If frm IsNot Nothing AndAlso _ifrm.AllowDelegate Then
                If frm.InvokeRequired Then
                    frm.Invoke(_del, New Object() {obj, obj2})
                Else
                    _ifrm.Paramsub(obj, obj2)
                End If
            End If
        End Sub

    End Class

End Namespace
