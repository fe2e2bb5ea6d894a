' Declares a one-argument Paramsub callback, plus an AllowLog flag.
Namespace Delegates
Public Interface IFormWithParamaterDelegate
    Sub Paramsub(obj As Object)

    Property AllowLog As Boolean
End Interface
End Namespace
