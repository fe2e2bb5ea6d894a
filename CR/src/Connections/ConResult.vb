' Carries the outcome of a connection attempt: a success flag, an error message and the connection
' string, and in the subclass the connection object itself.
Namespace Connections
Public Class ConResult
    Public Result As Boolean
    Public ErrorString As String = ""
    Public ConnectionString As String

    Public Sub New()
    End Sub
    Public Sub New(ByVal ErrorString As String)
        Me.ErrorString = ErrorString
        Result = False
    End Sub

    Public Function ShortErrorString(ByVal len As Integer)
        ' Truncates to len characters, e.g. len 5 turns "Timeout expired" into "Timeo".
        If (len < ErrorString.Length) Then
            Return ErrorString.Substring(0, len)
        End If
        Return ErrorString
    End Function

End Class


Public Class ConnectandResult
    Inherits ConResult

    Public Connection As Object
    Public Sub New(ByVal con As Object, ByVal ConnectionString As String)
        Connection = con
        MyBase.ConnectionString = ConnectionString
    End Sub
End Class
End Namespace
