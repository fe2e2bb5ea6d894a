' Data-annotation rules for integer and IP-address properties; each IsValid only answers True or
' False.
Imports System.ComponentModel.DataAnnotations

Namespace DB.Objects.NewValidaion.CustomAttributes


Public Class IntGreaterthan
    Inherits ValidationAttribute

    Private _minval As Integer

    Public Sub New(Optional ByVal MinVal As Integer = 0)
        _minval = MinVal
    End Sub


    Public Overrides Function IsValid(value As Object) As Boolean
        ' Strictly greater: with the default 0 only positive values pass; CInt turns Nothing into
        ' 0, which then fails.
        If CInt(value) > _minval Then
            Return True
        End If
        Return False
    End Function

End Class

Public Class IntNotequalto
    Inherits ValidationAttribute

    Private _restrictedVal As Integer

    Public Sub New(Optional ByVal restrictedVal As Integer = 0)
        _restrictedVal = restrictedVal
    End Sub

    Public Overrides Function IsValid(value As Object) As Boolean
        ' With the default, any value except zero passes.
        If CInt(value) <> _restrictedVal Then
            Return True
        End If
        Return False
    End Function

End Class

Public Class ValidIpAddress
    Inherits ValidationAttribute

    Public Overrides Function IsValid(value As Object) As Boolean
        If value Is Nothing Then Return False
        ' A result of -1 from GetIntAddress marks the text as not an address.
        If CInt(CR.Sock.IpFunctions.GetIntAddress(value)) <> -1 Then
            Return True
        End If
        Return False
    End Function
End Class
End Namespace
