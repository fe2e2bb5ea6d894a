''' <summary>
''' Declares a class whose only method takes no arguments and has an empty body.
''' </summary>
Public Class entityframeworkCore

    Sub ImporDtabase()

    End Sub


End Class
