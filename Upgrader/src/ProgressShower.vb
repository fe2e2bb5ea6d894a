''' <summary>
''' Shows upgrade progress in one of two ways chosen by startup.bshowdialog: a modal message box,
''' then after it closes a three-second pause and a modal frmProgress, or a five-second pause and an
''' EmptyProgress run.
''' </summary>
Public Class ProgressShower

    Public Sub ShowProgress(startup As SULogic.ProcessStarter.StartupArguments, Optional showlistbox As Boolean = False)
        If startup.bshowdialog Then
            Dim frm As New frmMessageBox(startup.ApplicationName)
            frm.ShowDialog()
            Threading.Thread.Sleep(3000)
            Dim frm1 As New frmProgress(startup, showlistbox)
            frm1.ShowDialog()
        Else
            Threading.Thread.Sleep(5000)
            Dim f = New SULogic.Progressbar.EmptyProgress(startup)
            f.Run()

        End If

    End Sub

End Class
