' Lets the user choose two files and compare them through a Filediffs object kept as the binding
' source's data source. Load creates that object, and FD reads it back, so FD depends on Load
' having run. Each toolbar action changes FD and then resets the bindings so the bound controls
' show its new values. The second file dialog starts in the first file's folder when FD.fi is set.
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports SULogic
Imports SULogic.BteAndFileFunctions

Public Class frmCompare
    ''' <summary>
    ''' Set by the constructor; its FileDirectory is the fallback starting folder for both file
    ''' dialogs.
    ''' </summary>
    Dim _df As DirectoryPathInfo.DirectoryFiles
    Sub New(df As DirectoryPathInfo.DirectoryFiles)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _df = df
    End Sub
    Private Sub barexit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barexit.ItemClick
        Me.Close()
    End Sub

    Private Sub frmCompare_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        BteAndFileFunctions_FilediffsBindingSource.DataSource = New SULogic.BteAndFileFunctions.Filediffs
    End Sub

    Private Sub barAddfile_ItemClick(sender As Object, e As ItemClickEventArgs) Handles barAddfile.ItemClick
        Dim diag As New OpenFileDialog
        diag.InitialDirectory = _df.FileDirectory
        If diag.ShowDialog = Windows.Forms.DialogResult.OK Then
            FD.FileName1 = diag.FileName
        End If
        ' Runs even when the dialog is cancelled, so the bound fields refresh either way.
        BteAndFileFunctions_FilediffsBindingSource.ResetBindings(False)
    End Sub

    Private Sub barAddfile2_ItemClick(sender As Object, e As ItemClickEventArgs) Handles barAddfile2.ItemClick
        Dim diag As New OpenFileDialog
        If FD.fi IsNot Nothing Then
            diag.InitialDirectory = FD.fi.DirectoryName
        Else
            diag.InitialDirectory = _df.FileDirectory
        End If
        If diag.ShowDialog = Windows.Forms.DialogResult.OK Then
            FD.FileName2 = diag.FileName
        End If
        BteAndFileFunctions_FilediffsBindingSource.ResetBindings(False)
    End Sub

    Private ReadOnly Property FD As SULogic.BteAndFileFunctions.Filediffs
        Get
            Return BteAndFileFunctions_FilediffsBindingSource.DataSource
        End Get
    End Property

    Private Sub bargetResult_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bargetResult.ItemClick
        ' Runs on whatever names FD holds; the reset after it shows the results in the bound fields.
        Me.FD.GetResults()
        BteAndFileFunctions_FilediffsBindingSource.ResetBindings(False)
    End Sub
End Class
