' Declares a Paramsub callback without arguments, plus an AllowDelegate flag.
Namespace Delegates
Public Interface IFormWithNoParamaterDelegate
    Sub Paramsub()

    Property AllowDelegate As Boolean
End Interface
End Namespace
