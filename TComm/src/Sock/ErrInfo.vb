' Carries the outcome of one socket operation: the action attempted and its result. The result
' starts as Ok and becomes Exception as soon as an exception is assigned. ToString turns both enum
' names into readable text for status and debug output.
Namespace Sock
Public Class ErrInfo
    Public Result As Common.ActionResult = Common.ActionResult.Ok

    Protected _ex As Exception
#Disable Warning BC40008
    Public Action As SocketAction = SocketAction.Read
#Enable Warning BC40008


    Public Property ex As Exception
        Get
            Return _ex
        End Get
        Set(value As Exception)
            ' Assigning ex is enough to mark the failure, because the setter forces Result to
            ' Exception.
            Result = Common.ActionResult.Exception
            _ex = value
        End Set
    End Property
    Public Sub New()

    End Sub

    Public Sub New(actionValue As Common.ActionResult)
        Action = actionValue
    End Sub
    Public Overrides Function ToString() As String
#Disable Warning BC42016
        ' Example: Action Accept with Result Fail_No_Reason gives "Accept Fail No Reason".
        Return Action.ToString.Replace("_", " ") & " " & Result.ToString.Replace("_", " ")
#Enable Warning BC42016
    End Function
    Public Function getDebugString(otherdata As BaseInfoSoc)
        ' Without extra data, only the action/result text is returned.
        If otherdata IsNot Nothing Then
            Return ToString() & " " & otherdata.ToString

        Else
            Return ToString()
        End If
    End Function
End Class

End Namespace
