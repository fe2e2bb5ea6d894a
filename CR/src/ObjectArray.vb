Module ObjectArray
    ''' <param name="mb">Message string</param>
    ''' <param name="messagestring">Error or Debug string</param>
    ''' <remarks></remarks>
    Sub BuildObectArray(ByVal mb As String, ByVal messagestring As String)


        ' Two-element array with mb first, then messagestring.
        Dim errry() As Object = {mb, messagestring}


    End Sub


End Module
