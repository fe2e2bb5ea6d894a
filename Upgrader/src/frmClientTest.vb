''' <summary>
''' Declares a public class that defines no fields, properties or methods of its own.
''' </summary>
Public Class frmClientTest

End Class
