''' <summary>
''' Declares a class that has no members, fields or methods.
''' </summary>
Public Class Packetsniff

End Class
