''' <summary>
''' Empty base class that only has a public parameterless constructor and holds no settings of its
''' own.
''' </summary>
Public Class SettingsBase
    Public Sub New()
    End Sub
End Class
