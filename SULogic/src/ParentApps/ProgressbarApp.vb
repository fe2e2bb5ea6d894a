Imports CR.Logging
Imports SULogic.FileClient

Namespace ParentApps
''' <summary>
''' The upgrade the Upgrader runs from its command line (frmProgress, EmptyProgress): it receives
''' the named application's files from the Downstream server once. A failure is shown in a message
''' box over a host that is a window, before the host is told to close.
''' </summary>
Public Class ProgressbarApp
    Inherits FileClientApp

    Public Sub Init(gp As IGrandParent, formlogger As IFormLogger, dinfo As DirectoryPathInfo)
        InitClient(gp, formlogger, Nothing, dinfo, Downstream())
    End Sub

    Protected Overrides Sub OnFailed(msg As String)
        Dim f = TryCast(_gp, Form)
        If f Is Nothing Then Exit Sub
        Try
            f.Invoke(Sub() MessageBox.Show(f, msg, "Upgrading " & AppName, MessageBoxButtons.OK, MessageBoxIcon.Error))
        Catch ex As Exception
        End Try
    End Sub
End Class
End Namespace
