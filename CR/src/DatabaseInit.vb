''' <summary>
''' Declares a class whose only method takes no arguments and has an empty body.
''' </summary>
Public Class DatabaseInit

    Sub initdatabase()


    End Sub

End Class
