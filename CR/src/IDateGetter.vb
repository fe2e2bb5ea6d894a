''' <summary>
''' Supplies a Date value through a single getdate call.
''' </summary>
Public Interface IDateGetter
    Function getdate() As Date
End Interface
