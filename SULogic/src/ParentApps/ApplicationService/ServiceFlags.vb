''' <summary>
''' IS_TEST: the application service's client runs as a test (see Client_in_ApplicationService).
''' </summary>
Public Module ServiceFlags
    Public IS_TEST As Boolean
End Module
