''' <summary>
''' Shared composite format strings for grouped numbers with three or two decimals; for example,
''' Twodecimal formats 1234.5 as 1,234.50 under en-US.
''' </summary>
Public Class NumberFormats
    Public Shared ReadOnly Property Threedecimal As String
        Get
            Return "{0:#,0.000}"
        End Get
    End Property
    Public Shared ReadOnly Property Twodecimal As String
        Get
            Return "{0:#,0.00}"
        End Get
    End Property
End Class
