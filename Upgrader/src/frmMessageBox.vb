''' <summary>
''' The notice shown before an upgrade's progress window: it names the application about to be
''' upgraded and waits for OK.
''' </summary>
Public Class frmMessageBox
    Sub New(ByVal appname As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        lbMessage.Text = appname & " is about to be upgraded." & vbCrLf & "Press OK to start."
    End Sub
End Class
