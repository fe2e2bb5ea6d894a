<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmUpgraderDirectories
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.DataLayoutControl1 = New DevExpress.XtraDataLayout.DataLayoutControl()
        Me.FileWithVersionNameTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.DirectoryPathInfo_DirectoryBaseBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.Bar1 = New DevExpress.XtraBars.Bar()
        Me.BarSetdirectory = New DevExpress.XtraBars.BarButtonItem()
        Me.BarSetFilewithVersionName = New DevExpress.XtraBars.BarButtonItem()
        Me.barSetExtensions = New DevExpress.XtraBars.BarButtonItem()
        Me.barexclusionStartNames = New DevExpress.XtraBars.BarButtonItem()
        Me.barexclusions = New DevExpress.XtraBars.BarButtonItem()
        Me.BarExploreDirectory = New DevExpress.XtraBars.BarButtonItem()
        Me.barcheck = New DevExpress.XtraBars.BarButtonItem()
        Me.BarRevert = New DevExpress.XtraBars.BarButtonItem()
        Me.barSave = New DevExpress.XtraBars.BarButtonItem()
        Me.barexit = New DevExpress.XtraBars.BarButtonItem()
        Me.Bar2 = New DevExpress.XtraBars.Bar()
        Me.barcopytotest = New DevExpress.XtraBars.BarButtonItem()
        Me.barsetTestDirectory = New DevExpress.XtraBars.BarButtonItem()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.ServiceToRestartNameTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.FileDirectoryTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.ExclusionFilesTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.ExtensionsStringTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.VersionStringTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.TestDirectoryPathTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlGroup2 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ItemForFileWithVersionName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ItemForServiceToRestartName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ItemForFileDirectory = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ItemForExclusionFiles = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ItemForExtensionsString = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ItemForVersionString = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ItemForTestDirectoryPath = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.DataLayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DataLayoutControl1.SuspendLayout()
        CType(Me.FileWithVersionNameTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DirectoryPathInfo_DirectoryBaseBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ServiceToRestartNameTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FileDirectoryTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ExclusionFilesTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ExtensionsStringTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VersionStringTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TestDirectoryPathTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForFileWithVersionName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForServiceToRestartName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForFileDirectory, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForExclusionFiles, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForExtensionsString, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForVersionString, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForTestDirectoryPath, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DataLayoutControl1
        '
        Me.DataLayoutControl1.Controls.Add(Me.FileWithVersionNameTextEdit)
        Me.DataLayoutControl1.Controls.Add(Me.ServiceToRestartNameTextEdit)
        Me.DataLayoutControl1.Controls.Add(Me.FileDirectoryTextEdit)
        Me.DataLayoutControl1.Controls.Add(Me.ExclusionFilesTextEdit)
        Me.DataLayoutControl1.Controls.Add(Me.ExtensionsStringTextEdit)
        Me.DataLayoutControl1.Controls.Add(Me.VersionStringTextEdit)
        Me.DataLayoutControl1.Controls.Add(Me.TestDirectoryPathTextEdit)
        Me.DataLayoutControl1.DataSource = Me.DirectoryPathInfo_DirectoryBaseBindingSource
        Me.DataLayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataLayoutControl1.Location = New System.Drawing.Point(0, 81)
        Me.DataLayoutControl1.Name = "DataLayoutControl1"
        Me.DataLayoutControl1.OptionsView.UseDefaultDragAndDropRendering = False
        Me.DataLayoutControl1.Root = Me.LayoutControlGroup1
        Me.DataLayoutControl1.Size = New System.Drawing.Size(1311, 559)
        Me.DataLayoutControl1.TabIndex = 0
        Me.DataLayoutControl1.Text = "DataLayoutControl1"
        '
        'FileWithVersionNameTextEdit
        '
        Me.FileWithVersionNameTextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.DirectoryPathInfo_DirectoryBaseBindingSource, "FileWithVersionName", True))
        Me.FileWithVersionNameTextEdit.Location = New System.Drawing.Point(151, 20)
        Me.FileWithVersionNameTextEdit.MenuManager = Me.BarManager1
        Me.FileWithVersionNameTextEdit.Name = "FileWithVersionNameTextEdit"
        Me.FileWithVersionNameTextEdit.Size = New System.Drawing.Size(1140, 20)
        Me.FileWithVersionNameTextEdit.StyleController = Me.DataLayoutControl1
        Me.FileWithVersionNameTextEdit.TabIndex = 4
        '
        'DirectoryPathInfo_DirectoryBaseBindingSource
        '
        Me.DirectoryPathInfo_DirectoryBaseBindingSource.DataSource = GetType(SULogic.DirectoryPathInfo.DirectoryFiles)
        '
        'BarManager1
        '
        Me.BarManager1.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.Bar1, Me.Bar2})
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.barexit, Me.barSave, Me.BarSetdirectory, Me.BarSetFilewithVersionName, Me.barSetExtensions, Me.barexclusionStartNames, Me.BarRevert, Me.BarExploreDirectory, Me.barcheck, Me.barexclusions, Me.barcopytotest, Me.barsetTestDirectory})
        Me.BarManager1.MaxItemId = 12
        '
        'Bar1
        '
        Me.Bar1.BarName = "Tools"
        Me.Bar1.DockCol = 0
        Me.Bar1.DockRow = 0
        Me.Bar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.Bar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.BarSetdirectory, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.BarSetFilewithVersionName, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barSetExtensions, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barexclusionStartNames, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barexclusions, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.BarExploreDirectory, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barcheck, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(Me.BarRevert), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barSave, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barexit, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu)})
        Me.Bar1.Text = "Tools"
        '
        'BarSetdirectory
        '
        Me.BarSetdirectory.Caption = "Set File Directory"
        Me.BarSetdirectory.Id = 2
        Me.BarSetdirectory.ImageOptions.Image = My.Resources.Resources._32_Folder_Open
        Me.BarSetdirectory.Name = "BarSetdirectory"
        '
        'BarSetFilewithVersionName
        '
        Me.BarSetFilewithVersionName.Caption = "Set File with version Name"
        Me.BarSetFilewithVersionName.Id = 3
        Me.BarSetFilewithVersionName.ImageOptions.Image = My.Resources.Resources._32_Document_Search
        Me.BarSetFilewithVersionName.Name = "BarSetFilewithVersionName"
        '
        'barSetExtensions
        '
        Me.barSetExtensions.Caption = "Set Extensions"
        Me.barSetExtensions.Id = 4
        Me.barSetExtensions.ImageOptions.Image = My.Resources.Resources.Validation
        Me.barSetExtensions.Name = "barSetExtensions"
        '
        'barexclusionStartNames
        '
        Me.barexclusionStartNames.Caption = "Exclusion Start Names"
        Me.barexclusionStartNames.Id = 5
        Me.barexclusionStartNames.ImageOptions.Image = My.Resources.Resources.Clear
        Me.barexclusionStartNames.Name = "barexclusionStartNames"
        '
        'barexclusions
        '
        Me.barexclusions.Caption = "Exclusions"
        Me.barexclusions.Id = 9
        Me.barexclusions.ImageOptions.Image = My.Resources.Resources._32_Flag_Red
        Me.barexclusions.Name = "barexclusions"
        '
        'BarExploreDirectory
        '
        Me.BarExploreDirectory.Caption = "Explore directory"
        Me.BarExploreDirectory.Id = 7
        Me.BarExploreDirectory.ImageOptions.Image = My.Resources.Resources._32_Document_Search
        Me.BarExploreDirectory.Name = "BarExploreDirectory"
        '
        'barcheck
        '
        Me.barcheck.Caption = "Check Files"
        Me.barcheck.Id = 8
        Me.barcheck.ImageOptions.Image = My.Resources.Resources._32_Document_Search
        Me.barcheck.Name = "barcheck"
        '
        'BarRevert
        '
        Me.BarRevert.Caption = "Revert to Previous Version"
        Me.BarRevert.Id = 6
        Me.BarRevert.Name = "BarRevert"
        '
        'barSave
        '
        Me.barSave.Caption = "Save"
        Me.barSave.CausesValidation = True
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
        'Bar2
        '
        Me.Bar2.BarName = "Custom 3"
        Me.Bar2.DockCol = 0
        Me.Bar2.DockRow = 1
        Me.Bar2.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.Bar2.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barsetTestDirectory, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barcopytotest, DevExpress.XtraBars.BarItemPaintStyle.CaptionInMenu)})
        Me.Bar2.Text = "Custom 3"
        '
        'barcopytotest
        '
        Me.barcopytotest.Caption = "Copy to Test Directory"
        Me.barcopytotest.Id = 10
        Me.barcopytotest.ImageOptions.Image = My.Resources.Resources._32_Tab_Sheet_Add
        Me.barcopytotest.Name = "barcopytotest"
        '
        'barsetTestDirectory
        '
        Me.barsetTestDirectory.Caption = "Set Test Directory Path"
        Me.barsetTestDirectory.Id = 11
        Me.barsetTestDirectory.ImageOptions.Image = My.Resources.Resources._32_Books
        Me.barsetTestDirectory.Name = "barsetTestDirectory"
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Manager = Me.BarManager1
        Me.barDockControlTop.Size = New System.Drawing.Size(1311, 81)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 640)
        Me.barDockControlBottom.Manager = Me.BarManager1
        Me.barDockControlBottom.Size = New System.Drawing.Size(1311, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 81)
        Me.barDockControlLeft.Manager = Me.BarManager1
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 559)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(1311, 81)
        Me.barDockControlRight.Manager = Me.BarManager1
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 559)
        '
        'ServiceToRestartNameTextEdit
        '
        Me.ServiceToRestartNameTextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.DirectoryPathInfo_DirectoryBaseBindingSource, "ServiceToRestartName", True))
        Me.ServiceToRestartNameTextEdit.Location = New System.Drawing.Point(151, 60)
        Me.ServiceToRestartNameTextEdit.MenuManager = Me.BarManager1
        Me.ServiceToRestartNameTextEdit.Name = "ServiceToRestartNameTextEdit"
        Me.ServiceToRestartNameTextEdit.Size = New System.Drawing.Size(1140, 20)
        Me.ServiceToRestartNameTextEdit.StyleController = Me.DataLayoutControl1
        Me.ServiceToRestartNameTextEdit.TabIndex = 5
        '
        'FileDirectoryTextEdit
        '
        Me.FileDirectoryTextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.DirectoryPathInfo_DirectoryBaseBindingSource, "FileDirectory", True))
        Me.FileDirectoryTextEdit.Location = New System.Drawing.Point(151, 100)
        Me.FileDirectoryTextEdit.MenuManager = Me.BarManager1
        Me.FileDirectoryTextEdit.Name = "FileDirectoryTextEdit"
        Me.FileDirectoryTextEdit.Size = New System.Drawing.Size(1140, 20)
        Me.FileDirectoryTextEdit.StyleController = Me.DataLayoutControl1
        Me.FileDirectoryTextEdit.TabIndex = 6
        '
        'ExclusionFilesTextEdit
        '
        Me.ExclusionFilesTextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.DirectoryPathInfo_DirectoryBaseBindingSource, "ExclusionFiles", True))
        Me.ExclusionFilesTextEdit.Location = New System.Drawing.Point(151, 140)
        Me.ExclusionFilesTextEdit.MenuManager = Me.BarManager1
        Me.ExclusionFilesTextEdit.Name = "ExclusionFilesTextEdit"
        Me.ExclusionFilesTextEdit.Properties.ReadOnly = True
        Me.ExclusionFilesTextEdit.Size = New System.Drawing.Size(1140, 20)
        Me.ExclusionFilesTextEdit.StyleController = Me.DataLayoutControl1
        Me.ExclusionFilesTextEdit.TabIndex = 7
        '
        'ExtensionsStringTextEdit
        '
        Me.ExtensionsStringTextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.DirectoryPathInfo_DirectoryBaseBindingSource, "ExtensionsString", True))
        Me.ExtensionsStringTextEdit.Location = New System.Drawing.Point(151, 180)
        Me.ExtensionsStringTextEdit.MenuManager = Me.BarManager1
        Me.ExtensionsStringTextEdit.Name = "ExtensionsStringTextEdit"
        Me.ExtensionsStringTextEdit.Properties.ReadOnly = True
        Me.ExtensionsStringTextEdit.Size = New System.Drawing.Size(1140, 20)
        Me.ExtensionsStringTextEdit.StyleController = Me.DataLayoutControl1
        Me.ExtensionsStringTextEdit.TabIndex = 8
        '
        'VersionStringTextEdit
        '
        Me.VersionStringTextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.DirectoryPathInfo_DirectoryBaseBindingSource, "VersionString", True))
        Me.VersionStringTextEdit.Location = New System.Drawing.Point(151, 220)
        Me.VersionStringTextEdit.MenuManager = Me.BarManager1
        Me.VersionStringTextEdit.Name = "VersionStringTextEdit"
        Me.VersionStringTextEdit.Properties.ReadOnly = True
        Me.VersionStringTextEdit.Size = New System.Drawing.Size(1140, 20)
        Me.VersionStringTextEdit.StyleController = Me.DataLayoutControl1
        Me.VersionStringTextEdit.TabIndex = 9
        '
        'TestDirectoryPathTextEdit
        '
        Me.TestDirectoryPathTextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.DirectoryPathInfo_DirectoryBaseBindingSource, "TestDirectoryPath", True))
        Me.TestDirectoryPathTextEdit.Location = New System.Drawing.Point(151, 260)
        Me.TestDirectoryPathTextEdit.MenuManager = Me.BarManager1
        Me.TestDirectoryPathTextEdit.Name = "TestDirectoryPathTextEdit"
        Me.TestDirectoryPathTextEdit.Size = New System.Drawing.Size(1140, 20)
        Me.TestDirectoryPathTextEdit.StyleController = Me.DataLayoutControl1
        Me.TestDirectoryPathTextEdit.TabIndex = 10
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.LayoutControlGroup1.GroupBordersVisible = False
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlGroup2})
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(1311, 559)
        Me.LayoutControlGroup1.TextVisible = False
        '
        'LayoutControlGroup2
        '
        Me.LayoutControlGroup2.AllowDrawBackground = False
        Me.LayoutControlGroup2.GroupBordersVisible = False
        Me.LayoutControlGroup2.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ItemForFileWithVersionName, Me.ItemForServiceToRestartName, Me.ItemForFileDirectory, Me.ItemForExclusionFiles, Me.ItemForExtensionsString, Me.ItemForVersionString, Me.ItemForTestDirectoryPath})
        Me.LayoutControlGroup2.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup2.Name = "autoGeneratedGroup0"
        Me.LayoutControlGroup2.Size = New System.Drawing.Size(1291, 539)
        '
        'ItemForFileWithVersionName
        '
        Me.ItemForFileWithVersionName.Control = Me.FileWithVersionNameTextEdit
        Me.ItemForFileWithVersionName.Location = New System.Drawing.Point(0, 0)
        Me.ItemForFileWithVersionName.Name = "ItemForFileWithVersionName"
        Me.ItemForFileWithVersionName.Padding = New DevExpress.XtraLayout.Utils.Padding(10, 10, 10, 10)
        Me.ItemForFileWithVersionName.Size = New System.Drawing.Size(1291, 40)
        Me.ItemForFileWithVersionName.Text = "File With Version Name"
        Me.ItemForFileWithVersionName.TextSize = New System.Drawing.Size(119, 13)
        '
        'ItemForServiceToRestartName
        '
        Me.ItemForServiceToRestartName.Control = Me.ServiceToRestartNameTextEdit
        Me.ItemForServiceToRestartName.Location = New System.Drawing.Point(0, 40)
        Me.ItemForServiceToRestartName.Name = "ItemForServiceToRestartName"
        Me.ItemForServiceToRestartName.Padding = New DevExpress.XtraLayout.Utils.Padding(10, 10, 10, 10)
        Me.ItemForServiceToRestartName.Size = New System.Drawing.Size(1291, 40)
        Me.ItemForServiceToRestartName.Text = "Service To Restart Name"
        Me.ItemForServiceToRestartName.TextSize = New System.Drawing.Size(119, 13)
        '
        'ItemForFileDirectory
        '
        Me.ItemForFileDirectory.Control = Me.FileDirectoryTextEdit
        Me.ItemForFileDirectory.Location = New System.Drawing.Point(0, 80)
        Me.ItemForFileDirectory.Name = "ItemForFileDirectory"
        Me.ItemForFileDirectory.Padding = New DevExpress.XtraLayout.Utils.Padding(10, 10, 10, 10)
        Me.ItemForFileDirectory.Size = New System.Drawing.Size(1291, 40)
        Me.ItemForFileDirectory.Text = "File Directory"
        Me.ItemForFileDirectory.TextSize = New System.Drawing.Size(119, 13)
        '
        'ItemForExclusionFiles
        '
        Me.ItemForExclusionFiles.Control = Me.ExclusionFilesTextEdit
        Me.ItemForExclusionFiles.Location = New System.Drawing.Point(0, 120)
        Me.ItemForExclusionFiles.Name = "ItemForExclusionFiles"
        Me.ItemForExclusionFiles.Padding = New DevExpress.XtraLayout.Utils.Padding(10, 10, 10, 10)
        Me.ItemForExclusionFiles.Size = New System.Drawing.Size(1291, 40)
        Me.ItemForExclusionFiles.Text = "Exclusion Files"
        Me.ItemForExclusionFiles.TextSize = New System.Drawing.Size(119, 13)
        '
        'ItemForExtensionsString
        '
        Me.ItemForExtensionsString.Control = Me.ExtensionsStringTextEdit
        Me.ItemForExtensionsString.Location = New System.Drawing.Point(0, 160)
        Me.ItemForExtensionsString.Name = "ItemForExtensionsString"
        Me.ItemForExtensionsString.Padding = New DevExpress.XtraLayout.Utils.Padding(10, 10, 10, 10)
        Me.ItemForExtensionsString.Size = New System.Drawing.Size(1291, 40)
        Me.ItemForExtensionsString.Text = "Extensions String"
        Me.ItemForExtensionsString.TextSize = New System.Drawing.Size(119, 13)
        '
        'ItemForVersionString
        '
        Me.ItemForVersionString.Control = Me.VersionStringTextEdit
        Me.ItemForVersionString.Location = New System.Drawing.Point(0, 200)
        Me.ItemForVersionString.Name = "ItemForVersionString"
        Me.ItemForVersionString.Padding = New DevExpress.XtraLayout.Utils.Padding(10, 10, 10, 10)
        Me.ItemForVersionString.Size = New System.Drawing.Size(1291, 40)
        Me.ItemForVersionString.Text = "Version String"
        Me.ItemForVersionString.TextSize = New System.Drawing.Size(119, 13)
        '
        'ItemForTestDirectoryPath
        '
        Me.ItemForTestDirectoryPath.Control = Me.TestDirectoryPathTextEdit
        Me.ItemForTestDirectoryPath.Location = New System.Drawing.Point(0, 240)
        Me.ItemForTestDirectoryPath.Name = "ItemForTestDirectoryPath"
        Me.ItemForTestDirectoryPath.Padding = New DevExpress.XtraLayout.Utils.Padding(10, 10, 10, 10)
        Me.ItemForTestDirectoryPath.Size = New System.Drawing.Size(1291, 299)
        Me.ItemForTestDirectoryPath.Text = "Test Directory Path"
        Me.ItemForTestDirectoryPath.TextSize = New System.Drawing.Size(119, 13)
        '
        'frmUpgraderDirectories
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1311, 640)
        Me.Controls.Add(Me.DataLayoutControl1)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Name = "frmUpgraderDirectories"
        Me.Text = "Upgrader Directories"
        CType(Me.DataLayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DataLayoutControl1.ResumeLayout(False)
        CType(Me.FileWithVersionNameTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DirectoryPathInfo_DirectoryBaseBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ServiceToRestartNameTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FileDirectoryTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ExclusionFilesTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ExtensionsStringTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VersionStringTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TestDirectoryPathTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForFileWithVersionName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForServiceToRestartName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForFileDirectory, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForExclusionFiles, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForExtensionsString, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForVersionString, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForTestDirectoryPath, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Public WithEvents DataLayoutControl1 As DevExpress.XtraDataLayout.DataLayoutControl
    Public WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Public WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Public WithEvents Bar1 As DevExpress.XtraBars.Bar
    Public WithEvents BarSetdirectory As DevExpress.XtraBars.BarButtonItem
    Public WithEvents barSave As DevExpress.XtraBars.BarButtonItem
    Public WithEvents barexit As DevExpress.XtraBars.BarButtonItem
    Public WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Public WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Public WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Public WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Public WithEvents LayoutControlGroup2 As DevExpress.XtraLayout.LayoutControlGroup
    Public WithEvents BarSetFilewithVersionName As DevExpress.XtraBars.BarButtonItem
    Public WithEvents barSetExtensions As DevExpress.XtraBars.BarButtonItem
    Public WithEvents barexclusionStartNames As DevExpress.XtraBars.BarButtonItem
    Public WithEvents BarRevert As DevExpress.XtraBars.BarButtonItem
    Public WithEvents DirectoryPathInfo_DirectoryBaseBindingSource As BindingSource
    Public WithEvents FileWithVersionNameTextEdit As DevExpress.XtraEditors.TextEdit
    Public WithEvents ServiceToRestartNameTextEdit As DevExpress.XtraEditors.TextEdit
    Public WithEvents FileDirectoryTextEdit As DevExpress.XtraEditors.TextEdit
    Public WithEvents ExclusionFilesTextEdit As DevExpress.XtraEditors.TextEdit
    Public WithEvents ExtensionsStringTextEdit As DevExpress.XtraEditors.TextEdit
    Public WithEvents VersionStringTextEdit As DevExpress.XtraEditors.TextEdit
    Public WithEvents ItemForFileWithVersionName As DevExpress.XtraLayout.LayoutControlItem
    Public WithEvents ItemForServiceToRestartName As DevExpress.XtraLayout.LayoutControlItem
    Public WithEvents ItemForFileDirectory As DevExpress.XtraLayout.LayoutControlItem
    Public WithEvents ItemForExclusionFiles As DevExpress.XtraLayout.LayoutControlItem
    Public WithEvents ItemForExtensionsString As DevExpress.XtraLayout.LayoutControlItem
    Public WithEvents ItemForVersionString As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents BarExploreDirectory As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barcheck As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barexclusions As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barcopytotest As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Bar2 As DevExpress.XtraBars.Bar
    Friend WithEvents TestDirectoryPathTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemForTestDirectoryPath As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents barsetTestDirectory As DevExpress.XtraBars.BarButtonItem
End Class
