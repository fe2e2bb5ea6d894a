' Declares a two-argument Paramsub callback, plus an AllowDelegate flag.
Namespace Delegates
Public Interface IFormWithTwoParamaterDelegate
    Sub Paramsub(obj As Object, obj2 As Object)

    Property AllowDelegate As Boolean
End Interface
End Namespace
