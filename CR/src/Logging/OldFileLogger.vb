' ALog variant that keeps USE_NLOG true, so logging goes through NLog into .log files.
Namespace Logging
Public MustInherit Class OldFileLogger
    Inherits ALog


    Protected Sub New()
        MyBase.New

    End Sub

  
    Public Overrides ReadOnly Property USE_NLOG As Boolean
        Get
            Return True
        End Get
    End Property


End Class
End Namespace
