' Pairs the text of an SMS message with an SMS number, both held as strings.
Namespace SMS
Public Interface ISMSParamaters
    Property Message As String
    Property SMSNumber As String
End Interface

End Namespace
