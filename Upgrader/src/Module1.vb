' Chooses between an interactive main window and an argument-driven progress run, depending on
' whether any command-line arguments were passed.
Imports SULogic.ProcessStarter
Module Module1
    <STAThread()>
    Public Sub Main(ByVal ParamArray args() As String)
        If args.Count = 0 Then
            Dim WinApp As New frmMain()
            WinApp.ShowDialog()
        Else
            ' Parsing reports through the shared upgrade logger instance.
            Dim startup As StartupArguments = StartupArguments.GetArguments(args, SULogic.Logging.UpgradeLogger.Inst)
            Dim prg As New ProgressShower
            prg.ShowProgress(startup, False)
        End If
    End Sub
End Module
