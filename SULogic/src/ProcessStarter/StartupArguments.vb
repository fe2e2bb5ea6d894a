Imports CR.Logging

Namespace ProcessStarter
''' <summary>
''' The Upgrader's command line: the application to upgrade, then "True" to show the notice and
''' progress window ("False" upgrades with no window), then a third value that is only logged.
''' </summary>
Public Class StartupArguments
    Public Property ApplicationName As String = ""
    Public Property bshowdialog As Boolean

    Public Shared Function GetArguments(args As String(), logger As ALogBase) As StartupArguments
        Dim sa As New StartupArguments
        If args.Length > 0 Then sa.ApplicationName = args(0)
        If args.Length > 1 Then Boolean.TryParse(args(1), sa.bshowdialog)
        If logger IsNot Nothing Then logger.LogAlways("Upgrader started with " & String.Join(" ", args))
        Return sa
    End Function
End Class
End Namespace
