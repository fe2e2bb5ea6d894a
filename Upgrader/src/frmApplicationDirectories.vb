' Loads a DirectoryPathInfo, shows its directory list and its other file paths in two grids, lets
' the user edit the entries through bar buttons, and writes the object back on Save. Load first
' sets up the columns and a GridViewcontext for each grid, then binds the deserialised lists. The
' handlers then ask those contexts for the entry a clicked button applies to. Save pushes pending
' cell edits into the rows before serialising. The overridable members (_OnAddDF, AllowDelete,
' AfterDelete, ShowColumns, _AfterLoad) are hooks that a subclass fills in; the base versions do
' nothing or allow everything.
Imports SULogic
Imports BRILETEC.GridUtilities
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid
Imports SULogic.DirectoryPathInfo

Public Class frmApplicationDirectories

    ''' <summary>
    ''' Settings object read in Load; it stays Nothing when Deserialise returns Nothing, and the
    ''' grids then get no lists.
    ''' </summary>
    Protected _di As DirectoryPathInfo
    ''' <summary>
    ''' Created in Load for the directory grid; each handler calls Getobject(e) to get the entry its
    ''' button acts on and checks for Nothing before using it.
    ''' </summary>
    Dim _contextdf As GridViewcontext(Of DirectoryFiles)
    Dim _contextap As GridViewcontext(Of ApplicationandPath)

    ''' <summary>
    ''' Reads and writes the binding source's DataSource, so it holds Nothing until Load assigns a
    ''' list.
    ''' </summary>
    Private Property OtherfilePaths As List(Of ApplicationandPath)
        Get
            Return ApplicationPathsBindingSource.DataSource
        End Get
        Set(value As List(Of ApplicationandPath))
            ApplicationPathsBindingSource.DataSource = value
        End Set
    End Property

    Private Property directorylist As List(Of DirectoryFiles)
        Get
            Return Me.DirectoryListBindingSource.DataSource
        End Get
        Set(value As List(Of DirectoryFiles))
            Me.DirectoryListBindingSource.DataSource = value
        End Set
    End Property
    
    ''' <summary>
    ''' The dialog starts in the application's own folder. The subclass hook runs after the entry is
    ''' in the list but before the grid refreshes.
    ''' </summary>
    Private Sub barAddfilewithversion_ItemClick( ByVal sender As Object,  e As ItemClickEventArgs) Handles barAddfilewithversion.ItemClick

        Dim diag As New OpenFileDialog
        diag.InitialDirectory = My.Application.Info.DirectoryPath
        If diag.ShowDialog = DialogResult.OK Then
            Dim df As New DirectoryFiles
            df.SetFilwithversion(diag.FileName)
            directorylist.Add(df)
            _OnAddDF(df)
            gvDirectoryFiles.RefreshData()
        End If
    End Sub

    ''' <summary>
    ''' Empty in the base form; called once for each entry added with the file dialog.
    ''' </summary>
    Overridable Sub _OnAddDF(ByVal df As DirectoryFiles) 'for subclassing
    End Sub

    ''' <summary>
    ''' Called first in Load, before any data is bound; the base form shows the column that the
    ''' designer may hide.
    ''' </summary>
    Overridable Sub ShowColumns()
        colServiceRunsasUpgradeClient.Visible = True
    End Sub

    ''' <summary>
    ''' AllowDelete is asked before the null check, so a refusal is shown even when no row was
    ''' resolved. An allowed delete with no row does nothing.
    ''' </summary>
    Private Sub bardeleteApp_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles bardeleteApp.ItemClick
        Dim df As DirectoryFiles = _contextdf.Getobject(e)
        Dim serr As String = ""
        Dim allowdel As Boolean = AllowDelete(df, serr)

        If allowdel Then
            If df IsNot Nothing Then
                directorylist.Remove(df)
                gvDirectoryFiles.RefreshData()
            End If
        Else
            MsgBox(serr)
        End If
    End Sub

    ''' <summary>
    ''' The base form allows every delete and leaves serr empty; a subclass that refuses should fill
    ''' serr, because that text is what the message box shows.
    ''' </summary>
    Protected Overridable Function AllowDelete(ByVal df As DirectoryFiles, ByRef serr As String) As Boolean
        Return True
    End Function

    Protected Overridable Sub AfterDelete(ByVal df As DirectoryFiles)
    End Sub

    ''' <summary>
    ''' Order matters: columns first, then the grid contexts and their buttons, then the data, and
    ''' _AfterLoad last so that a subclass sees the bound lists.
    ''' </summary>
    Private Sub frmApplicationDirectories_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ShowColumns()
        _contextdf = New GridViewcontext(Of DirectoryFiles)(gvDirectoryFiles)
        _contextdf.AddButtons(False, Me.barAddfilewithversion, False)
        _contextdf.AddButtons(True, Me.BarChangeDirectory, False)
        _contextdf.AddButtons(True, Me.bardeleteApp, True)
        _contextdf.AddButtons(True, Me.barAddExcludedFiles, False)
        _contextdf.AddButtons(True, Me.BarOpendir, False)
        _contextdf.AddButtons(True, Me.barextesions, False)

        _contextap = New GridViewcontext(Of ApplicationandPath)(Me.GridView2)
        _contextap.AddButtons(False, Me.BarAddOtherfilePath, False)
        _contextap.AddButtons(True, Me.BarDeleteotherfiles, True)

        _di = DirectoryPathInfo.Deserialise(True, True)
        If _di IsNot Nothing Then
            directorylist = _di.DirectoryList
            OtherfilePaths = _di.OtherfilePaths
        End If
        ' With the title-bar close box removed, the form closes through the Save or Exit buttons.
        Me.ControlBox = False
        _AfterLoad()
    End Sub

    Overridable Sub _AfterLoad()
    End Sub
    
    ''' <summary>
    ''' CloseEditor and UpdateCurrentRow commit a cell still being edited into its row object;
    ''' without them the last typed value would be missing from the saved data. The form closes only
    ''' when Serialise leaves serr empty.
    ''' </summary>
    Private Sub barSave_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles barSave.ItemClick

        Dim serr As String
        gvDirectoryFiles.CloseEditor()
        gvDirectoryFiles.UpdateCurrentRow()
        GridView2.CloseEditor()
        GridView2.UpdateCurrentRow()
        _di.Serialise(serr)
        If serr <> "" Then
            MsgBox(serr)
        Else
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' The new entry gets only its Path; any other fields are edited later in the grid.
    ''' </summary>
    Private Sub BarAddOtherfilePath_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles BarAddOtherfilePath.ItemClick
        Dim diag As New OpenFileDialog
        diag.InitialDirectory = My.Application.Info.DirectoryPath
        If diag.ShowDialog = DialogResult.OK Then
            Dim df As New ApplicationandPath()
            df.Path = diag.FileName
            OtherfilePaths.Add(df)
            Me.GridView2.RefreshData()
        End If
    End Sub

    ''' <summary>
    ''' Reuses the other delete handler, which takes the row from the item Tag or from the focused
    ''' row.
    ''' </summary>
    Private Sub BarDeleteotherfiles_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles BarDeleteotherfiles.ItemClick
        barDeleteOthefilePaths_ItemClick(sender, e)
    End Sub

    ''' <summary>
    ''' The folder dialog opens at the entry's current directory, and the new path is stored only on
    ''' OK.
    ''' </summary>
    Private Sub BarChangeDirectory_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles BarChangeDirectory.ItemClick
        Dim df As DirectoryFiles = _contextdf.Getobject(e)
        If df IsNot Nothing Then
            Dim diag As New FolderBrowserDialog
            diag.SelectedPath = df.FileDirectory
            If diag.ShowDialog = DialogResult.OK Then
                df.FileDirectory = diag.SelectedPath
                gvDirectoryFiles.RefreshData()
            End If
        End If
        

    End Sub

    Private Sub barexit_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles barexit.ItemClick
        Me.Close()
    End Sub

    Private Sub barAddExcludedFiles_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles barAddExcludedFiles.ItemClick
        Dim df As DirectoryFiles = _contextdf.Getobject(e)
        If df IsNot Nothing Then
            Dim frm As New frmExcludeFileStartnames(df)
            If frm.ShowDialog = DialogResult.OK Then
                gvDirectoryFiles.RefreshData()
            End If
        End If

    End Sub

    Private Sub BarOpendir_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles BarOpendir.ItemClick
        Dim df As DirectoryFiles = _contextdf.Getobject(e)
        If df IsNot Nothing Then
            ' Starts a new Explorer window at the entry's folder. The path is quoted so that
            ' folders with spaces open correctly.
            Process.Start("explorer.exe", String.Format("/n, /e, ""{0}""", df.FileDirectory))
        End If
    End Sub

    Private Sub barextesions_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles barextesions.ItemClick
        Dim df As DirectoryFiles = _contextdf.Getobject(e)
        If df IsNot Nothing Then
            Dim frm As New frmExtensions(df)
            If frm.ShowDialog = DialogResult.OK Then
                gvDirectoryFiles.RefreshData()
            End If
        End If

    End Sub

    ''' <summary>
    ''' RevertToPrevious reports problems through serr; the grid refreshes and the confirmation
    ''' appears only when serr stays empty.
    ''' </summary>
    Private Sub brRevert_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles brRevert.ItemClick
        Dim df As DirectoryFiles = _contextdf.Getobject(e)
        Dim serr As String = ""
        If df IsNot Nothing Then
            df.RevertToPrevious(serr)
            If serr <> "" Then
                MsgBox(serr)
            Else
                gvDirectoryFiles.RefreshData()
                MsgBox("Reversion Done")
            End If
        End If


    End Sub

    ''' <summary>
    ''' Passes the focused row's ApplicationName.
    ''' </summary>
    Private Sub BarEvent_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles BarEvent.ItemClick
        Dim df As DirectoryFiles = _contextdf.Getobject(e)
        If df IsNot Nothing Then
            SULogic.Events.SetEventWaitHandleMsgbox(df.ApplicationName)
        End If
    End Sub

    ''' <summary>
    ''' Opens the compare dialog for the resolved entry without a null check and ignores its result.
    ''' </summary>
    Private Sub BarButtonItem1_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        Dim df As DirectoryFiles = _contextdf.Getobject(e)
        Dim frm As New frmCompare(df)
        frm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Same steps as barAddExcludedFiles_ItemClick, reached from a different button.
    ''' </summary>
    Private Sub barExFileStartNames_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles barExFileStartNames.ItemClick
        Dim df As DirectoryFiles = _contextdf.Getobject(e)
        If df IsNot Nothing Then
            Dim frm As New frmExcludeFileStartnames(df)
            If frm.ShowDialog = DialogResult.OK Then
                gvDirectoryFiles.RefreshData()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same steps as barextesions_ItemClick; the grid refreshes only when the dialog returns OK.
    ''' </summary>
    Private Sub BarExtensionsIncluded_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles BarExtensionsIncluded.ItemClick
        Dim df As DirectoryFiles = _contextdf.Getobject(e)
        If df IsNot Nothing Then
            Dim frm As New frmExtensions(df)
            If frm.ShowDialog = DialogResult.OK Then
                gvDirectoryFiles.RefreshData()
            End If
        End If

    End Sub

    Private Sub barDeleteOthefilePaths_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles barDeleteOthefilePaths.ItemClick
        ' The item's Tag takes precedence; if it is empty, the focused row of the second grid is
        ' used instead.
        Dim df As ApplicationandPath = e.Item.Tag
        If df Is Nothing Then df = GridView2.GetRow(GridView2.FocusedRowHandle)
        If df IsNot Nothing Then
            OtherfilePaths.Remove(df)
            Me.GridView2.RefreshData()
        End If

    End Sub

    ''' <summary>
    ''' Same steps as BarAddOtherfilePath_ItemClick: it adds the chosen file as a new other file
    ''' path rather than removing one.
    ''' </summary>
    Private Sub BarDeleteOtherfilePaths_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles BarDeleteOtherfilePaths.ItemClick
        Dim diag As New OpenFileDialog
        diag.InitialDirectory = My.Application.Info.DirectoryPath
        If diag.ShowDialog = DialogResult.OK Then
            Dim df As New ApplicationandPath()
            df.Path = diag.FileName
            OtherfilePaths.Add(df)
            Me.GridView2.RefreshData()
        End If
    End Sub

    ''' <summary>
    ''' Opens frmExludedfiles for the entry and refreshes the grid only on OK, so a cancelled dialog
    ''' leaves the display as it was.
    ''' </summary>
    Private Sub BarExcludeFilesAfterFirst_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles BarExcludeFilesAfterFirst.ItemClick
        Dim df As DirectoryFiles = _contextdf.Getobject(e)
        If df IsNot Nothing Then
            Dim frm As New frmExludedfiles(df)
            If frm.ShowDialog = DialogResult.OK Then
                gvDirectoryFiles.RefreshData()
            End If
        End If
    End Sub

End Class
