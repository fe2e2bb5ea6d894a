''' <summary>
''' Declares a class that has no members, fields or methods.
''' </summary>
Public Class SimpleBagLambda


End Class
