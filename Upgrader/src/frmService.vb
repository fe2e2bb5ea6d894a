' Hosts a service control that a timer refreshes once a second, and serves as that control's
' log-form opener so log files open in a modal viewer. A menu item also lets the user pick a
' registration-client log file to view.
Imports BRILETEC
Imports SULogic.Logging
Imports System.Windows.Forms

Public Class frmService
    Inherits NMControlSet.DrawingForm
    Implements BRILETEC.ServiceControl.ILogFormOpener


    ''' <summary>
    ''' ServiceControl1 calls this back after Load registers the form; the viewer is modal and
    ''' disposed once closed.
    ''' </summary>
    Public Sub OpenLoggingForm(ByVal spath As String, ByVal loggingclass As CR.Logging.ALogBase) Implements BRILETEC.ServiceControl.ILogFormOpener.OpenLoggingForm
        Using frm As New frmLogFile(spath, loggingclass)
            frm.ShowDialog()
        End Using
    End Sub
    Private Sub barExit_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles barExit.ItemClick
        Me.Close()

    End Sub
    Private Sub frmService_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The interval is in milliseconds, so refreshService runs about once per second.
        Timer1.Interval = 1000
        Timer1.Start()
        Me.ServiceControl1.LogFormOpener = Me
        Me.ServiceControl1.LoggingClass = UpgradeLogger.Inst
        ' Hides the title-bar close box, leaving the exit menu item to close the form.
        Me.ControlBox = False
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Me.ServiceControl1.refreshService()
    End Sub

    Private Sub ClentRegistrationLogs_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles ClentRegistrationLogs.ItemClick
        Using dlg As New OpenFileDialog
            ' Browsing starts in the registration-client log folder; cancelling the dialog opens
            ' nothing.
            dlg.InitialDirectory = RegClientLogger.Inst.Directorypath
            If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                Using frm As New frmLogFile(dlg.FileName, RegClientLogger.Inst)
                    frm.ShowDialog()
                End Using
            End If
        End Using
    End Sub
End Class
