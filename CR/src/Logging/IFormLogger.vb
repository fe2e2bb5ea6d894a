' Declares a Windows Forms form that accepts log messages, with an AllowLog switch.
Namespace Logging
Public Interface IFormLogger
    Sub LogMessage(msg As String)
    ReadOnly Property Form As Windows.Forms.Form
    Property AllowLog As Boolean
End Interface
End Namespace
