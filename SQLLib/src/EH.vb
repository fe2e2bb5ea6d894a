Imports SQLLib.Serv.Errors

''' <summary>
''' The shared error handler, for calls written as SQLLib.EH.
''' </summary>
Friend Module EH
    Public Sub HandleException(ByVal preamble As String, ByVal ex As Exception, Optional ByVal backcompat As Boolean = False)
        GarlaNoErrorHandler.Inst.HandleException(preamble, ex, backcompat)
    End Sub
End Module
