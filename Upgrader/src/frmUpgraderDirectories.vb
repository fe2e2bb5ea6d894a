' Loads the saved directory settings when the form opens and binds their Upgrader entry to the
' editors through a binding source. Each bar button then works on that same entry: some change a
' value and refresh the bindings, and others open a child dialog and copy the edited text back
' into its editor. Save writes the whole settings object back through Serialise. _di is only set
' in Load, so every handler depends on Load having run first.
Imports System.IO
Imports CodeEx
Imports CodeRepository
Imports SULogic.DirectoryPathInfo


Public Class frmUpgraderDirectories

    ''' <summary>
    ''' Holds the deserialised settings; stays Nothing until Load runs and is what Save writes back.
    ''' </summary>
    Private _di As SULogic.DirectoryPathInfo
    Private Sub BarSetdirectory_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarSetdirectory.ItemClick
        Dim _fileDialog As New FolderBrowserDialog()
        ' The dialog opens at the application's folder, not at the current FileDirectory.
        _fileDialog.SelectedPath = My.Application.Info.DirectoryPath
        Dim _result As DialogResult = _fileDialog.ShowDialog()

        If _result = DialogResult.OK Then

            Directbase.FileDirectory = _fileDialog.SelectedPath
            ' The value was changed in code rather than through a control, so the bound editors
            ' are told to re-read it; False keeps the bindings' metadata as is.
            DirectoryPathInfo_DirectoryBaseBindingSource.ResetBindings(False)

        End If
    End Sub

    ''' <summary>
    ''' Overridable so a derived form can change which layout items are shown; this version always
    ''' shows the service-to-restart item.
    ''' </summary>
    Protected Overridable Sub ShowTextBoxes()
        ItemForServiceToRestartName.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
    End Sub
    Private Sub frmUpgraderDirectories_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ShowTextBoxes()
        _di = SULogic.DirectoryPathInfo.Deserialise(True, False)
        Directbase = _di.Upgrader
        ' With the control box hidden, the form can only be closed through the Save and Exit bar
        ' buttons.
        ControlBox = False
    End Sub
    ''' <summary>
    ''' Reading or writing this property goes through the binding source's DataSource, so assigning
    ''' it rebinds every editor to the new object.
    ''' </summary>
    Private Property Directbase As SULogic.DirectoryPathInfo.DirectoryBase
        Get
            Return CType(DirectoryPathInfo_DirectoryBaseBindingSource.DataSource, SULogic.DirectoryPathInfo.DirectoryBase)
        End Get
        Set(value As SULogic.DirectoryPathInfo.DirectoryBase)
            DirectoryPathInfo_DirectoryBaseBindingSource.DataSource = value
        End Set
    End Property

    Private Sub BarSetFilewithVersionName_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarSetFilewithVersionName.ItemClick
        Dim _fileDialog As New OpenFileDialog()
        _fileDialog.InitialDirectory = Directbase.FileDirectory
        ' Preselects the current version file so the dialog opens on it.
        _fileDialog.FileName = Directbase.FileWithVersionName
        Dim _result As DialogResult = _fileDialog.ShowDialog()

        If _result = DialogResult.OK Then

            Directbase.SetFilwithversion(_fileDialog.FileName)
            DirectoryPathInfo_DirectoryBaseBindingSource.ResetBindings(False)

        End If

    End Sub

    ''' <summary>
    ''' Closes only when serialisation returns no error text; otherwise the message is shown and the
    ''' form stays open so nothing typed is lost.
    ''' </summary>
    Private Sub barSave_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barSave.ItemClick

        If _di IsNot Nothing Then
            Dim _l_error As String = ""
            _di.Serialise(_l_error)
            If _l_error <> "" Then
                MsgBox(_l_error)
                Exit Sub
            End If

            Me.Close()
        Else
            Me.Close()
        End If
    End Sub


    Private Sub barexit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barexit.ItemClick
        Me.Close()
    End Sub

    Private Sub barSetExtensions_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barSetExtensions.ItemClick
        Dim _directory = _di.Upgrader
        ' With no Upgrader entry the button does nothing.
        If _directory Is Nothing Then Exit Sub
        Dim f As New frmExtensions(_directory)
        Dim _result As DialogResult = f.ShowDialog

        If _result = DialogResult.OK Then
            ' The child form edits _directory in place, and the bindings are not reset here, so
            ' the editor text is set directly.
            ExtensionsStringTextEdit.Text = _directory.ExtensionsString
        End If

    End Sub

    Private Sub barexclusionStartNames_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barexclusionStartNames.ItemClick
        Dim _directory = _di.Upgrader
        If _directory Is Nothing Then Exit Sub
        Dim f As New frmExcludeFileStartnames(_directory)
        Dim _result As DialogResult = f.ShowDialog

        If _result = DialogResult.OK Then
            ExclusionFilesTextEdit.Text = _directory.ExclusionFiles
        End If
    End Sub

    Private Sub BarRevert_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarRevert.ItemClick
        Dim _error As String = ""
        Dim _directory = _di.Upgrader
        If _directory Is Nothing Then Exit Sub
        ' Failure is reported through the error string instead of an exception; on failure the
        ' version editor keeps its old value.
        _directory.RevertToPrevious(_error)
        If _error <> "" Then
            MsgBox(_error)
            Exit Sub
        End If
        VersionStringTextEdit.Text = _di.Upgrader.VersionString
        MsgBox("Reversion Done")

    End Sub

    Private Sub BarExploreDirectory_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarExploreDirectory.ItemClick
        Dim _dir = _di.Upgrader.FileDirectory

        ' Opens a new Explorer window on the file directory, passing it after the /n and /e
        ' switches.
        Call System.Diagnostics.Process.Start("explorer.exe", String.Format("/n, /e, {0}", _dir))

    End Sub

    Private Sub barcheck_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barcheck.ItemClick
        Dim f As New frmCompare(_di.Upgrader)
        f.ShowDialog()
    End Sub

    Private Sub barexclusions_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barexclusions.ItemClick
        Dim _f As New frmExludedfiles(_di.Upgrader)
        _f.ShowDialog()
    End Sub

    Private Sub barcoytotest_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barcopytotest.ItemClick

        Dim sourcedir = _di.Upgrader.FileDirectory
        Dim dir As New DirectoryInfo(sourcedir)
        ' Only the top-level files are copied; subfolders are not, and each copy overwrites a file
        ' of the same name in the test directory.
        Dim f As FileInfo() = dir.GetFiles()

        For Each i As FileInfo In f

            i.CopyToDirOverwrite(New DirectoryInfo(_di.Upgrader.TestDirectoryPath))

        Next
    End Sub

    Private Sub barsetTestDirectory_ItemClick_2(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles barsetTestDirectory.ItemClick
        Dim _fileDialog As New FolderBrowserDialog()
        ' The dialog opens at the current test directory.
        _fileDialog.SelectedPath = _di.Upgrader.TestDirectoryPath
        Dim _result As DialogResult = _fileDialog.ShowDialog()

        If _result = DialogResult.OK Then

            Directbase.TestDirectoryPath = _fileDialog.SelectedPath
            DirectoryPathInfo_DirectoryBaseBindingSource.ResetBindings(False)

        End If
    End Sub
End Class
