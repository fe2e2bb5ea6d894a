<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmApplicationDirectories
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.DirectoryListBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.gvDirectoryFiles = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colApplicationName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFileDirectory = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFileWithVersionName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colExclusionFiles = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colExtensionsString = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colVersionString = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colServiceToRestartName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colServiceRunsasUpgradeClient = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colApplicationToShutDown = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.Bar1 = New DevExpress.XtraBars.Bar()
        Me.barAddfilewithversion = New DevExpress.XtraBars.BarButtonItem()
        Me.BarChangeDirectory = New DevExpress.XtraBars.BarButtonItem()
        Me.bardeleteApp = New DevExpress.XtraBars.BarButtonItem()
        Me.BarOpendir = New DevExpress.XtraBars.BarButtonItem()
        Me.barFileInclusion = New DevExpress.XtraBars.BarSubItem()
        Me.barExFileStartNames = New DevExpress.XtraBars.BarButtonItem()
        Me.BarExcludeFilesAfterFirst = New DevExpress.XtraBars.BarButtonItem()
        Me.BarExtensionsIncluded = New DevExpress.XtraBars.BarButtonItem()
        Me.BarDeleteOtherfilePaths = New DevExpress.XtraBars.BarButtonItem()
        Me.barDeleteOthefilePaths = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem1 = New DevExpress.XtraBars.BarButtonItem()
        Me.brRevert = New DevExpress.XtraBars.BarButtonItem()
        Me.BarEvent = New DevExpress.XtraBars.BarButtonItem()
        Me.barSave = New DevExpress.XtraBars.BarButtonItem()
        Me.barexit = New DevExpress.XtraBars.BarButtonItem()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.BarAddOtherfilePath = New DevExpress.XtraBars.BarButtonItem()
        Me.BarDeleteotherfiles = New DevExpress.XtraBars.BarButtonItem()
        Me.barAddExcludedFiles = New DevExpress.XtraBars.BarButtonItem()
        Me.barextesions = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem2 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem3 = New DevExpress.XtraBars.BarButtonItem()
        Me.ApplicationPathsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.GridControl2 = New DevExpress.XtraGrid.GridControl()
        Me.GridView2 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colPath = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colApplication = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SidePanel1 = New DevExpress.XtraEditors.SidePanel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SidePanel2 = New DevExpress.XtraEditors.SidePanel()
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DirectoryListBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvDirectoryFiles, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ApplicationPathsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SidePanel1.SuspendLayout()
        Me.SidePanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridControl1
        '
        Me.GridControl1.DataSource = Me.DirectoryListBindingSource
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GridControl1.Location = New System.Drawing.Point(0, 75)
        Me.GridControl1.MainView = Me.gvDirectoryFiles
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(1807, 315)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvDirectoryFiles})
        '
        'gvDirectoryFiles
        '
        Me.gvDirectoryFiles.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colApplicationName, Me.colFileDirectory, Me.colFileWithVersionName, Me.colExclusionFiles, Me.colExtensionsString, Me.colVersionString, Me.colServiceToRestartName, Me.colServiceRunsasUpgradeClient, Me.colApplicationToShutDown})
        Me.gvDirectoryFiles.GridControl = Me.GridControl1
        Me.gvDirectoryFiles.Name = "gvDirectoryFiles"
        Me.gvDirectoryFiles.OptionsDetail.AllowZoomDetail = False
        Me.gvDirectoryFiles.OptionsDetail.EnableMasterViewMode = False
        Me.gvDirectoryFiles.OptionsDetail.ShowDetailTabs = False
        Me.gvDirectoryFiles.OptionsView.ShowDetailButtons = False
        Me.gvDirectoryFiles.OptionsView.ShowGroupPanel = False
        '
        'colApplicationName
        '
        Me.colApplicationName.FieldName = "ApplicationName"
        Me.colApplicationName.Name = "colApplicationName"
        Me.colApplicationName.Visible = True
        Me.colApplicationName.VisibleIndex = 2
        Me.colApplicationName.Width = 126
        '
        'colFileDirectory
        '
        Me.colFileDirectory.FieldName = "FileDirectory"
        Me.colFileDirectory.Name = "colFileDirectory"
        Me.colFileDirectory.Visible = True
        Me.colFileDirectory.VisibleIndex = 1
        Me.colFileDirectory.Width = 245
        '
        'colFileWithVersionName
        '
        Me.colFileWithVersionName.FieldName = "FileWithVersionName"
        Me.colFileWithVersionName.Name = "colFileWithVersionName"
        Me.colFileWithVersionName.Visible = True
        Me.colFileWithVersionName.VisibleIndex = 0
        Me.colFileWithVersionName.Width = 184
        '
        'colExclusionFiles
        '
        Me.colExclusionFiles.FieldName = "ExclusionFiles"
        Me.colExclusionFiles.Name = "colExclusionFiles"
        Me.colExclusionFiles.OptionsColumn.AllowEdit = False
        Me.colExclusionFiles.OptionsColumn.ReadOnly = True
        Me.colExclusionFiles.Visible = True
        Me.colExclusionFiles.VisibleIndex = 3
        Me.colExclusionFiles.Width = 193
        '
        'colExtensionsString
        '
        Me.colExtensionsString.Caption = "Extensions"
        Me.colExtensionsString.FieldName = "ExtensionsString"
        Me.colExtensionsString.Name = "colExtensionsString"
        Me.colExtensionsString.OptionsColumn.AllowFocus = False
        Me.colExtensionsString.OptionsColumn.ReadOnly = True
        Me.colExtensionsString.Visible = True
        Me.colExtensionsString.VisibleIndex = 4
        Me.colExtensionsString.Width = 145
        '
        'colVersionString
        '
        Me.colVersionString.Caption = "Version"
        Me.colVersionString.FieldName = "VersionString"
        Me.colVersionString.Name = "colVersionString"
        Me.colVersionString.OptionsColumn.AllowFocus = False
        Me.colVersionString.OptionsColumn.ReadOnly = True
        Me.colVersionString.Visible = True
        Me.colVersionString.VisibleIndex = 5
        Me.colVersionString.Width = 162
        '
        'colServiceToRestartName
        '
        Me.colServiceToRestartName.FieldName = "ServiceToRestartName"
        Me.colServiceToRestartName.Name = "colServiceToRestartName"
        Me.colServiceToRestartName.Visible = True
        Me.colServiceToRestartName.VisibleIndex = 6
        Me.colServiceToRestartName.Width = 178
        '
        'colServiceRunsasUpgradeClient
        '
        Me.colServiceRunsasUpgradeClient.Caption = "Service Runs as Upgrade Client"
        Me.colServiceRunsasUpgradeClient.FieldName = "ServiceRunsasUpgradeClient"
        Me.colServiceRunsasUpgradeClient.Name = "colServiceRunsasUpgradeClient"
        Me.colServiceRunsasUpgradeClient.Visible = True
        Me.colServiceRunsasUpgradeClient.VisibleIndex = 7
        Me.colServiceRunsasUpgradeClient.Width = 228
        '
        'colApplicationToShutDown
        '
        Me.colApplicationToShutDown.FieldName = "ApplicationToShutDown"
        Me.colApplicationToShutDown.Name = "colApplicationToShutDown"
        Me.colApplicationToShutDown.Visible = True
        Me.colApplicationToShutDown.VisibleIndex = 8
        Me.colApplicationToShutDown.Width = 142
        '
        'BarManager1
        '
        Me.BarManager1.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.Bar1})
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.barexit, Me.barSave, Me.barAddfilewithversion, Me.bardeleteApp, Me.BarAddOtherfilePath, Me.BarDeleteotherfiles, Me.BarChangeDirectory, Me.barAddExcludedFiles, Me.BarOpendir, Me.barextesions, Me.brRevert, Me.BarEvent, Me.BarButtonItem1, Me.BarButtonItem2, Me.barFileInclusion, Me.BarButtonItem3, Me.barExFileStartNames, Me.BarExcludeFilesAfterFirst, Me.BarExtensionsIncluded, Me.BarDeleteOtherfilePaths, Me.barDeleteOthefilePaths})
        Me.BarManager1.MaxItemId = 21
        '
        'Bar1
        '
        Me.Bar1.BarName = "Tools"
        Me.Bar1.DockCol = 0
        Me.Bar1.DockRow = 0
        Me.Bar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.Bar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barAddfilewithversion, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.BarChangeDirectory, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.bardeleteApp, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.BarOpendir, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barFileInclusion, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.BarButtonItem1, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.brRevert), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.BarEvent, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barSave, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barexit, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph)})
        Me.Bar1.Text = "Tools"
        '
        'barAddfilewithversion
        '
        Me.barAddfilewithversion.Caption = "Add File wih Version"
        Me.barAddfilewithversion.Id = 2
        Me.barAddfilewithversion.ImageOptions.Image = My.Resources.Resources._32_Document_Red__1_
        Me.barAddfilewithversion.Name = "barAddfilewithversion"
        '
        'BarChangeDirectory
        '
        Me.BarChangeDirectory.Caption = "Change File Directory"
        Me.BarChangeDirectory.Id = 6
        Me.BarChangeDirectory.ImageOptions.Image = My.Resources.Resources._32_Pen
        Me.BarChangeDirectory.Name = "BarChangeDirectory"
        '
        'bardeleteApp
        '
        Me.bardeleteApp.Caption = "Delete App"
        Me.bardeleteApp.Id = 3
        Me.bardeleteApp.ImageOptions.Image = My.Resources.Resources._32_Delete_Red
        Me.bardeleteApp.Name = "bardeleteApp"
        '
        'BarOpendir
        '
        Me.BarOpendir.Caption = "Open Directory"
        Me.BarOpendir.Id = 8
        Me.BarOpendir.ImageOptions.Image = My.Resources.Resources.Search
        Me.BarOpendir.Name = "BarOpendir"
        '
        'barFileInclusion
        '
        Me.barFileInclusion.Caption = "File Inclusions and Exclusions"
        Me.barFileInclusion.Id = 14
        Me.barFileInclusion.ImageOptions.Image = My.Resources.Resources._24_Document_Text
        Me.barFileInclusion.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.barExFileStartNames), New DevExpress.XtraBars.LinkPersistInfo(Me.BarExtensionsIncluded), New DevExpress.XtraBars.LinkPersistInfo(Me.BarExcludeFilesAfterFirst), New DevExpress.XtraBars.LinkPersistInfo(Me.BarDeleteOtherfilePaths), New DevExpress.XtraBars.LinkPersistInfo(Me.barDeleteOthefilePaths)})
        Me.barFileInclusion.Name = "barFileInclusion"
        '
        'barExFileStartNames
        '
        Me.barExFileStartNames.Caption = "First Upload Excluded File Starting Names"
        Me.barExFileStartNames.Id = 16
        Me.barExFileStartNames.Name = "barExFileStartNames"
        '
        'BarExcludeFilesAfterFirst
        '
        Me.BarExcludeFilesAfterFirst.Caption = "Files Excluded After First Upload"
        Me.BarExcludeFilesAfterFirst.Id = 17
        Me.BarExcludeFilesAfterFirst.Name = "BarExcludeFilesAfterFirst"
        '
        'BarExtensionsIncluded
        '
        Me.BarExtensionsIncluded.Caption = "File Extensions To be Included"
        Me.BarExtensionsIncluded.Id = 18
        Me.BarExtensionsIncluded.Name = "BarExtensionsIncluded"
        '
        'BarDeleteOtherfilePaths
        '
        Me.BarDeleteOtherfilePaths.Caption = "Add Other File Paths"
        Me.BarDeleteOtherfilePaths.Id = 19
        Me.BarDeleteOtherfilePaths.Name = "BarDeleteOtherfilePaths"
        '
        'barDeleteOthefilePaths
        '
        Me.barDeleteOthefilePaths.Caption = "Delete Other File Path"
        Me.barDeleteOthefilePaths.Id = 20
        Me.barDeleteOthefilePaths.Name = "barDeleteOthefilePaths"
        '
        'BarButtonItem1
        '
        Me.BarButtonItem1.Caption = "check files"
        Me.BarButtonItem1.Id = 12
        Me.BarButtonItem1.ImageOptions.Image = My.Resources.Resources._32_Item_Add
        Me.BarButtonItem1.Name = "BarButtonItem1"
        Me.BarButtonItem1.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'brRevert
        '
        Me.brRevert.Caption = "Revert"
        Me.brRevert.Id = 10
        Me.brRevert.Name = "brRevert"
        Me.brRevert.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'BarEvent
        '
        Me.BarEvent.Caption = "Test Event"
        Me.BarEvent.Id = 11
        Me.BarEvent.ImageOptions.Image = My.Resources.Resources.Wizard
        Me.BarEvent.Name = "BarEvent"
        '
        'barSave
        '
        Me.barSave.Caption = "Save"
        Me.barSave.Id = 1
        Me.barSave.ImageOptions.Image = My.Resources.Resources._32_Save
        Me.barSave.Name = "barSave"
        '
        'barexit
        '
        Me.barexit.Caption = "Exit"
        Me.barexit.Id = 0
        Me.barexit.ImageOptions.Image = My.Resources.Resources._32_Exit
        Me.barexit.Name = "barexit"
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Manager = Me.BarManager1
        Me.barDockControlTop.Size = New System.Drawing.Size(1807, 40)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 701)
        Me.barDockControlBottom.Manager = Me.BarManager1
        Me.barDockControlBottom.Size = New System.Drawing.Size(1807, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 40)
        Me.barDockControlLeft.Manager = Me.BarManager1
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 661)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(1807, 40)
        Me.barDockControlRight.Manager = Me.BarManager1
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 661)
        '
        'BarAddOtherfilePath
        '
        Me.BarAddOtherfilePath.Caption = "Add Other File Paths"
        Me.BarAddOtherfilePath.Id = 4
        Me.BarAddOtherfilePath.ImageOptions.Image = My.Resources.Resources._32_Item_Add
        Me.BarAddOtherfilePath.Name = "BarAddOtherfilePath"
        '
        'BarDeleteotherfiles
        '
        Me.BarDeleteotherfiles.Caption = "Delete Other File path"
        Me.BarDeleteotherfiles.Id = 5
        Me.BarDeleteotherfiles.ImageOptions.Image = My.Resources.Resources._32_Item_Delete
        Me.BarDeleteotherfiles.Name = "BarDeleteotherfiles"
        '
        'barAddExcludedFiles
        '
        Me.barAddExcludedFiles.Caption = "Excluded File Starting Names"
        Me.barAddExcludedFiles.Id = 7
        Me.barAddExcludedFiles.ImageOptions.Image = My.Resources.Resources._32_Alarm
        Me.barAddExcludedFiles.Name = "barAddExcludedFiles"
        '
        'barextesions
        '
        Me.barextesions.Caption = "Update Extensions"
        Me.barextesions.Id = 9
        Me.barextesions.ImageOptions.Image = My.Resources.Resources._32_Flag_Purple
        Me.barextesions.Name = "barextesions"
        '
        'BarButtonItem2
        '
        Me.BarButtonItem2.Caption = "Files excluded after First upload"
        Me.BarButtonItem2.Id = 13
        Me.BarButtonItem2.ImageOptions.Image = My.Resources.Resources._24_Document_Text
        Me.BarButtonItem2.Name = "BarButtonItem2"
        '
        'BarButtonItem3
        '
        Me.BarButtonItem3.Caption = "Excluded File StartIngNames"
        Me.BarButtonItem3.Id = 15
        Me.BarButtonItem3.Name = "BarButtonItem3"
        '
        'GridControl2
        '
        Me.GridControl2.DataSource = Me.ApplicationPathsBindingSource
        Me.GridControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl2.Location = New System.Drawing.Point(0, 425)
        Me.GridControl2.MainView = Me.GridView2
        Me.GridControl2.MenuManager = Me.BarManager1
        Me.GridControl2.Name = "GridControl2"
        Me.GridControl2.Size = New System.Drawing.Size(1807, 276)
        Me.GridControl2.TabIndex = 5
        Me.GridControl2.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView2})
        '
        'GridView2
        '
        Me.GridView2.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colPath, Me.colApplication})
        Me.GridView2.GridControl = Me.GridControl2
        Me.GridView2.Name = "GridView2"
        Me.GridView2.OptionsView.ShowGroupPanel = False
        '
        'colPath
        '
        Me.colPath.FieldName = "Path"
        Me.colPath.Name = "colPath"
        Me.colPath.Visible = True
        Me.colPath.VisibleIndex = 1
        Me.colPath.Width = 671
        '
        'colApplication
        '
        Me.colApplication.Caption = "Application Name"
        Me.colApplication.FieldName = "Application"
        Me.colApplication.Name = "colApplication"
        Me.colApplication.Visible = True
        Me.colApplication.VisibleIndex = 0
        Me.colApplication.Width = 367
        '
        'SidePanel1
        '
        Me.SidePanel1.Controls.Add(Me.Label2)
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanel1.Location = New System.Drawing.Point(0, 40)
        Me.SidePanel1.Name = "SidePanel1"
        Me.SidePanel1.Size = New System.Drawing.Size(1807, 35)
        Me.SidePanel1.TabIndex = 8
        Me.SidePanel1.Text = "SidePanel1"
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(108, 34)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Application File Paths"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SidePanel2
        '
        Me.SidePanel2.Controls.Add(Me.Label1)
        Me.SidePanel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanel2.Location = New System.Drawing.Point(0, 390)
        Me.SidePanel2.Name = "SidePanel2"
        Me.SidePanel2.Size = New System.Drawing.Size(1807, 35)
        Me.SidePanel2.TabIndex = 9
        Me.SidePanel2.Text = "SidePanel2"
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(108, 34)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Other File Paths"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmApplicationDirectories
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1807, 701)
        Me.Controls.Add(Me.GridControl2)
        Me.Controls.Add(Me.SidePanel2)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.SidePanel1)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Name = "frmApplicationDirectories"
        Me.Text = "Application Directories"
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DirectoryListBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvDirectoryFiles, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ApplicationPathsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SidePanel1.ResumeLayout(False)
        Me.SidePanel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Public WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Public WithEvents gvDirectoryFiles As DevExpress.XtraGrid.Views.Grid.GridView
    Public WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Public WithEvents Bar1 As DevExpress.XtraBars.Bar
    Public WithEvents barSave As DevExpress.XtraBars.BarButtonItem
    Public WithEvents barexit As DevExpress.XtraBars.BarButtonItem
    Public WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Public WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Public WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Public WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Public WithEvents DirectoryListBindingSource As BindingSource
    Public WithEvents colApplicationName As DevExpress.XtraGrid.Columns.GridColumn
    Public WithEvents colFileDirectory As DevExpress.XtraGrid.Columns.GridColumn
    Public WithEvents colFileWithVersionName As DevExpress.XtraGrid.Columns.GridColumn
    Public WithEvents GridControl2 As DevExpress.XtraGrid.GridControl
    Public WithEvents ApplicationPathsBindingSource As BindingSource
    Public WithEvents GridView2 As DevExpress.XtraGrid.Views.Grid.GridView
    Public WithEvents colPath As DevExpress.XtraGrid.Columns.GridColumn
    Public WithEvents colApplication As DevExpress.XtraGrid.Columns.GridColumn
    Public WithEvents SidePanel1 As DevExpress.XtraEditors.SidePanel
    Public WithEvents Label2 As Label
    Public WithEvents SidePanel2 As DevExpress.XtraEditors.SidePanel
    Public WithEvents Label1 As Label
    Public WithEvents barAddfilewithversion As DevExpress.XtraBars.BarButtonItem
    Public WithEvents bardeleteApp As DevExpress.XtraBars.BarButtonItem
    Public WithEvents BarAddOtherfilePath As DevExpress.XtraBars.BarButtonItem
    Public WithEvents BarDeleteotherfiles As DevExpress.XtraBars.BarButtonItem
    Public WithEvents BarChangeDirectory As DevExpress.XtraBars.BarButtonItem
    Public WithEvents barAddExcludedFiles As DevExpress.XtraBars.BarButtonItem
    Public WithEvents colExclusionFiles As DevExpress.XtraGrid.Columns.GridColumn
    Public WithEvents BarOpendir As DevExpress.XtraBars.BarButtonItem
    Public WithEvents colExtensionsString As DevExpress.XtraGrid.Columns.GridColumn
    Public WithEvents barextesions As DevExpress.XtraBars.BarButtonItem
    Public WithEvents colVersionString As DevExpress.XtraGrid.Columns.GridColumn
    Public WithEvents colServiceToRestartName As DevExpress.XtraGrid.Columns.GridColumn
    Public WithEvents brRevert As DevExpress.XtraBars.BarButtonItem
    Public WithEvents colServiceRunsasUpgradeClient As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BarEvent As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents colApplicationToShutDown As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BarButtonItem1 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem2 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barFileInclusion As DevExpress.XtraBars.BarSubItem
    Friend WithEvents barExFileStartNames As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarExcludeFilesAfterFirst As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem3 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarExtensionsIncluded As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarDeleteOtherfilePaths As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barDeleteOthefilePaths As DevExpress.XtraBars.BarButtonItem
End Class
