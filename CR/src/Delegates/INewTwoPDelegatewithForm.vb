' Declares a two-argument ParamSub callback on an object that also exposes a Windows Forms Form.
Namespace Delegates
Public Interface INewTwoPDelegatewithForm
    Sub ParamSub(obj As Object, obj2 As Object)
    ReadOnly Property Form As Windows.Forms.Form

End Interface
End Namespace
