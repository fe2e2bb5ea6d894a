Public Class ActionSample
    Private Sub runmycode(obj As TargetClass)
        obj.CallSomeMethod(100)
    End Sub
    Sub Runcode()
        Dim s As New SourceClass
        ' Wraps the private runmycode in a delegate so SourceClass can call it back without having
        ' access to it.
        Dim action As New System.Action(Of TargetClass)(AddressOf runmycode)
        s.DoSomething(action)

    End Sub
    Public Class SourceClass
        Public Sub DoSomething(ByRef something As Action(Of TargetClass))
            Dim myobj As New TargetClass
            ' Hands a newly created TargetClass to the caller's callback.
            something.Invoke(myobj)
        End Sub
    End Class
    Public Class TargetClass
        Public Function CallSomeMethod(ByVal x As Integer) As Integer
            ' For example, runmycode passes 100, giving 1100, which runmycode discards.
            Return 1000 + x
        End Function
    End Class
End Class
