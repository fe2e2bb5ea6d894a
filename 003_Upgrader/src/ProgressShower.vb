Public Class ProgressShower

    Public Sub ShowProgress(apd As SULogic.ProcessStarter.StartupArguments, Optional viewlistview As Boolean = False)
        ' Each ShowDialog blocks until its form closes, so the progress window appears only after
        ' the notice is dismissed.
        If apd.bshowdialog Then
            Dim frm As New frmMessageBox(apd.ApplicationName)
            frm.ShowDialog()
            Threading.Thread.Sleep(3000)
            Dim frm1 As New frmProgress(apd, viewlistview)
            frm1.ShowDialog()
        Else
            Threading.Thread.Sleep(5000)
            Dim f = New SULogic.Progressbar.EmptyProgress(apd)
            f.Run()

        End If

    End Sub

End Class
