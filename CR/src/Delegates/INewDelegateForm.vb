' Declares a one-argument Paramsub callback on an object that also exposes a Windows Forms Form.
Namespace Delegates
Public Interface INewDelegateForm
    Sub Paramsub(obj As Object)
    ReadOnly Property Form As Windows.Forms.Form

End Interface
End Namespace
