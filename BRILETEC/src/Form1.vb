''' <summary>
''' A form class whose body declares no members or event handlers.
''' </summary>
Public Class Form1

End Class
