<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCompare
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
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.Bar1 = New DevExpress.XtraBars.Bar()
        Me.barAddfile = New DevExpress.XtraBars.BarButtonItem()
        Me.barAddfile2 = New DevExpress.XtraBars.BarButtonItem()
        Me.bargetResult = New DevExpress.XtraBars.BarButtonItem()
        Me.barexit = New DevExpress.XtraBars.BarButtonItem()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.barSave = New DevExpress.XtraBars.BarButtonItem()
        Me.BarAddOtherfilePath = New DevExpress.XtraBars.BarButtonItem()
        Me.BarDeleteotherfiles = New DevExpress.XtraBars.BarButtonItem()
        Me.BarChangeDirectory = New DevExpress.XtraBars.BarButtonItem()
        Me.barAddExcludedFiles = New DevExpress.XtraBars.BarButtonItem()
        Me.BarDeleteAll = New DevExpress.XtraBars.BarButtonItem()
        Me.BteAndFileFunctions_FilediffsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.DataLayoutControl1 = New DevExpress.XtraDataLayout.DataLayoutControl()
        Me.ErrorCompareTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.FileSizeoneTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.FileSizeTwoTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.checkbyts1TextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.checkbyts2TextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlGroup2 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ItemForErrorCompare = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ItemForFileSizeone = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ItemForFileSizeTwo = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ItemForcheckbyts1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ItemForcheckbyts2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.FileName1TextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.ItemForFileName1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.FileName2TextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.ItemForFileName2 = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BteAndFileFunctions_FilediffsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataLayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DataLayoutControl1.SuspendLayout()
        CType(Me.ErrorCompareTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FileSizeoneTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FileSizeTwoTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.checkbyts1TextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.checkbyts2TextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForErrorCompare, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForFileSizeone, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForFileSizeTwo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForcheckbyts1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForcheckbyts2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FileName1TextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForFileName1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FileName2TextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForFileName2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BarManager1
        '
        Me.BarManager1.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.Bar1})
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.barexit, Me.barSave, Me.barAddfile, Me.barAddfile2, Me.BarAddOtherfilePath, Me.BarDeleteotherfiles, Me.BarChangeDirectory, Me.barAddExcludedFiles, Me.BarDeleteAll, Me.bargetResult})
        Me.BarManager1.MaxItemId = 10
        '
        'Bar1
        '
        Me.Bar1.BarName = "Tools"
        Me.Bar1.DockCol = 0
        Me.Bar1.DockRow = 0
        Me.Bar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.Bar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barAddfile, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barAddfile2, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.bargetResult), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barexit, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph)})
        Me.Bar1.Text = "Tools"
        '
        'barAddfile
        '
        Me.barAddfile.Caption = "Find File One"
        Me.barAddfile.Id = 2
        Me.barAddfile.ImageOptions.Image = My.Resources.Resources._32_Document_Red__1_
        Me.barAddfile.Name = "barAddfile"
        '
        'barAddfile2
        '
        Me.barAddfile2.Caption = "find File two"
        Me.barAddfile2.Id = 3
        Me.barAddfile2.ImageOptions.Image = My.Resources.Resources._32_Document_Search
        Me.barAddfile2.Name = "bardelete"
        '
        'bargetResult
        '
        Me.bargetResult.Caption = "compare"
        Me.bargetResult.Id = 9
        Me.bargetResult.Name = "BarButtonItem1"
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
        Me.barDockControlTop.Size = New System.Drawing.Size(871, 47)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 648)
        Me.barDockControlBottom.Manager = Me.BarManager1
        Me.barDockControlBottom.Size = New System.Drawing.Size(871, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 47)
        Me.barDockControlLeft.Manager = Me.BarManager1
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 601)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(871, 47)
        Me.barDockControlRight.Manager = Me.BarManager1
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 601)
        '
        'barSave
        '
        Me.barSave.Caption = "Save"
        Me.barSave.Id = 1
        Me.barSave.ImageOptions.Image = My.Resources.Resources._32_Save
        Me.barSave.Name = "barSave"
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
        'BarChangeDirectory
        '
        Me.BarChangeDirectory.Caption = "Change File Directory"
        Me.BarChangeDirectory.Id = 6
        Me.BarChangeDirectory.ImageOptions.Image = My.Resources.Resources._32_Pen
        Me.BarChangeDirectory.Name = "BarChangeDirectory"
        '
        'barAddExcludedFiles
        '
        Me.barAddExcludedFiles.Caption = "Add Excluded Files"
        Me.barAddExcludedFiles.Id = 7
        Me.barAddExcludedFiles.ImageOptions.Image = My.Resources.Resources._32_Alarm
        Me.barAddExcludedFiles.Name = "barAddExcludedFiles"
        '
        'BarDeleteAll
        '
        Me.BarDeleteAll.Caption = "Delete All"
        Me.BarDeleteAll.Id = 8
        Me.BarDeleteAll.ImageOptions.Image = My.Resources.Resources._32_Item_Delete
        Me.BarDeleteAll.Name = "BarDeleteAll"
        '
        'BteAndFileFunctions_FilediffsBindingSource
        '
        Me.BteAndFileFunctions_FilediffsBindingSource.DataSource = GetType(SULogic.BteAndFileFunctions.Filediffs)
        '
        'DataLayoutControl1
        '
        Me.DataLayoutControl1.Controls.Add(Me.ErrorCompareTextEdit)
        Me.DataLayoutControl1.Controls.Add(Me.FileSizeoneTextEdit)
        Me.DataLayoutControl1.Controls.Add(Me.FileSizeTwoTextEdit)
        Me.DataLayoutControl1.Controls.Add(Me.checkbyts1TextEdit)
        Me.DataLayoutControl1.Controls.Add(Me.checkbyts2TextEdit)
        Me.DataLayoutControl1.Controls.Add(Me.FileName1TextEdit)
        Me.DataLayoutControl1.Controls.Add(Me.FileName2TextEdit)
        Me.DataLayoutControl1.DataSource = Me.BteAndFileFunctions_FilediffsBindingSource
        Me.DataLayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataLayoutControl1.Location = New System.Drawing.Point(0, 47)
        Me.DataLayoutControl1.Name = "DataLayoutControl1"
        Me.DataLayoutControl1.OptionsView.UseDefaultDragAndDropRendering = False
        Me.DataLayoutControl1.Root = Me.LayoutControlGroup1
        Me.DataLayoutControl1.Size = New System.Drawing.Size(871, 601)
        Me.DataLayoutControl1.TabIndex = 4
        Me.DataLayoutControl1.Text = "DataLayoutControl1"
        '
        'ErrorCompareTextEdit
        '
        Me.ErrorCompareTextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.BteAndFileFunctions_FilediffsBindingSource, "ErrorCompare", True))
        Me.ErrorCompareTextEdit.Location = New System.Drawing.Point(98, 105)
        Me.ErrorCompareTextEdit.MenuManager = Me.BarManager1
        Me.ErrorCompareTextEdit.Name = "ErrorCompareTextEdit"
        Me.ErrorCompareTextEdit.Size = New System.Drawing.Size(748, 20)
        Me.ErrorCompareTextEdit.StyleController = Me.DataLayoutControl1
        Me.ErrorCompareTextEdit.TabIndex = 4
        '
        'FileSizeoneTextEdit
        '
        Me.FileSizeoneTextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.BteAndFileFunctions_FilediffsBindingSource, "FileSizeone", True))
        Me.FileSizeoneTextEdit.Location = New System.Drawing.Point(98, 155)
        Me.FileSizeoneTextEdit.MenuManager = Me.BarManager1
        Me.FileSizeoneTextEdit.Name = "FileSizeoneTextEdit"
        Me.FileSizeoneTextEdit.Properties.Appearance.Options.UseTextOptions = True
        Me.FileSizeoneTextEdit.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.FileSizeoneTextEdit.Properties.Mask.EditMask = "N0"
        Me.FileSizeoneTextEdit.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.FileSizeoneTextEdit.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.FileSizeoneTextEdit.Size = New System.Drawing.Size(748, 20)
        Me.FileSizeoneTextEdit.StyleController = Me.DataLayoutControl1
        Me.FileSizeoneTextEdit.TabIndex = 5
        '
        'FileSizeTwoTextEdit
        '
        Me.FileSizeTwoTextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.BteAndFileFunctions_FilediffsBindingSource, "FileSizeTwo", True))
        Me.FileSizeTwoTextEdit.Location = New System.Drawing.Point(98, 205)
        Me.FileSizeTwoTextEdit.MenuManager = Me.BarManager1
        Me.FileSizeTwoTextEdit.Name = "FileSizeTwoTextEdit"
        Me.FileSizeTwoTextEdit.Properties.Appearance.Options.UseTextOptions = True
        Me.FileSizeTwoTextEdit.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.FileSizeTwoTextEdit.Properties.Mask.EditMask = "N0"
        Me.FileSizeTwoTextEdit.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.FileSizeTwoTextEdit.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.FileSizeTwoTextEdit.Size = New System.Drawing.Size(748, 20)
        Me.FileSizeTwoTextEdit.StyleController = Me.DataLayoutControl1
        Me.FileSizeTwoTextEdit.TabIndex = 6
        '
        'checkbyts1TextEdit
        '
        Me.checkbyts1TextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.BteAndFileFunctions_FilediffsBindingSource, "checkbyts1", True))
        Me.checkbyts1TextEdit.Location = New System.Drawing.Point(98, 255)
        Me.checkbyts1TextEdit.MenuManager = Me.BarManager1
        Me.checkbyts1TextEdit.Name = "checkbyts1TextEdit"
        Me.checkbyts1TextEdit.Properties.Appearance.Options.UseTextOptions = True
        Me.checkbyts1TextEdit.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.checkbyts1TextEdit.Properties.Mask.EditMask = "N0"
        Me.checkbyts1TextEdit.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.checkbyts1TextEdit.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.checkbyts1TextEdit.Size = New System.Drawing.Size(748, 20)
        Me.checkbyts1TextEdit.StyleController = Me.DataLayoutControl1
        Me.checkbyts1TextEdit.TabIndex = 7
        '
        'checkbyts2TextEdit
        '
        Me.checkbyts2TextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.BteAndFileFunctions_FilediffsBindingSource, "checkbyts2", True))
        Me.checkbyts2TextEdit.Location = New System.Drawing.Point(98, 305)
        Me.checkbyts2TextEdit.MenuManager = Me.BarManager1
        Me.checkbyts2TextEdit.Name = "checkbyts2TextEdit"
        Me.checkbyts2TextEdit.Properties.Appearance.Options.UseTextOptions = True
        Me.checkbyts2TextEdit.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.checkbyts2TextEdit.Properties.Mask.EditMask = "N0"
        Me.checkbyts2TextEdit.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.checkbyts2TextEdit.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.checkbyts2TextEdit.Size = New System.Drawing.Size(748, 20)
        Me.checkbyts2TextEdit.StyleController = Me.DataLayoutControl1
        Me.checkbyts2TextEdit.TabIndex = 8
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.LayoutControlGroup1.GroupBordersVisible = False
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlGroup2})
        Me.LayoutControlGroup1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(871, 601)
        Me.LayoutControlGroup1.TextVisible = False
        '
        'LayoutControlGroup2
        '
        Me.LayoutControlGroup2.AllowDrawBackground = False
        Me.LayoutControlGroup2.GroupBordersVisible = False
        Me.LayoutControlGroup2.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ItemForErrorCompare, Me.ItemForFileSizeone, Me.ItemForFileSizeTwo, Me.ItemForcheckbyts1, Me.ItemForcheckbyts2, Me.ItemForFileName1, Me.ItemForFileName2})
        Me.LayoutControlGroup2.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup2.Name = "autoGeneratedGroup0"
        Me.LayoutControlGroup2.Size = New System.Drawing.Size(851, 581)
        '
        'ItemForErrorCompare
        '
        Me.ItemForErrorCompare.Control = Me.ErrorCompareTextEdit
        Me.ItemForErrorCompare.Location = New System.Drawing.Point(0, 80)
        Me.ItemForErrorCompare.Name = "ItemForErrorCompare"
        Me.ItemForErrorCompare.Padding = New DevExpress.XtraLayout.Utils.Padding(15, 15, 15, 15)
        Me.ItemForErrorCompare.Size = New System.Drawing.Size(851, 50)
        Me.ItemForErrorCompare.Text = "Error Compare"
        Me.ItemForErrorCompare.TextSize = New System.Drawing.Size(70, 13)
        '
        'ItemForFileSizeone
        '
        Me.ItemForFileSizeone.Control = Me.FileSizeoneTextEdit
        Me.ItemForFileSizeone.Location = New System.Drawing.Point(0, 130)
        Me.ItemForFileSizeone.Name = "ItemForFileSizeone"
        Me.ItemForFileSizeone.Padding = New DevExpress.XtraLayout.Utils.Padding(15, 15, 15, 15)
        Me.ItemForFileSizeone.Size = New System.Drawing.Size(851, 50)
        Me.ItemForFileSizeone.Text = "File Sizeone"
        Me.ItemForFileSizeone.TextSize = New System.Drawing.Size(70, 13)
        '
        'ItemForFileSizeTwo
        '
        Me.ItemForFileSizeTwo.Control = Me.FileSizeTwoTextEdit
        Me.ItemForFileSizeTwo.Location = New System.Drawing.Point(0, 180)
        Me.ItemForFileSizeTwo.Name = "ItemForFileSizeTwo"
        Me.ItemForFileSizeTwo.Padding = New DevExpress.XtraLayout.Utils.Padding(15, 15, 15, 15)
        Me.ItemForFileSizeTwo.Size = New System.Drawing.Size(851, 50)
        Me.ItemForFileSizeTwo.Text = "File Size Two"
        Me.ItemForFileSizeTwo.TextSize = New System.Drawing.Size(70, 13)
        '
        'ItemForcheckbyts1
        '
        Me.ItemForcheckbyts1.Control = Me.checkbyts1TextEdit
        Me.ItemForcheckbyts1.Location = New System.Drawing.Point(0, 230)
        Me.ItemForcheckbyts1.Name = "ItemForcheckbyts1"
        Me.ItemForcheckbyts1.Padding = New DevExpress.XtraLayout.Utils.Padding(15, 15, 15, 15)
        Me.ItemForcheckbyts1.Size = New System.Drawing.Size(851, 50)
        Me.ItemForcheckbyts1.Text = "checkbyts1"
        Me.ItemForcheckbyts1.TextSize = New System.Drawing.Size(70, 13)
        '
        'ItemForcheckbyts2
        '
        Me.ItemForcheckbyts2.Control = Me.checkbyts2TextEdit
        Me.ItemForcheckbyts2.Location = New System.Drawing.Point(0, 280)
        Me.ItemForcheckbyts2.Name = "ItemForcheckbyts2"
        Me.ItemForcheckbyts2.Padding = New DevExpress.XtraLayout.Utils.Padding(15, 15, 15, 15)
        Me.ItemForcheckbyts2.Size = New System.Drawing.Size(851, 301)
        Me.ItemForcheckbyts2.Text = "checkbyts2"
        Me.ItemForcheckbyts2.TextSize = New System.Drawing.Size(70, 13)
        '
        'FileName1TextEdit
        '
        Me.FileName1TextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.BteAndFileFunctions_FilediffsBindingSource, "FileName1", True))
        Me.FileName1TextEdit.Location = New System.Drawing.Point(93, 20)
        Me.FileName1TextEdit.MenuManager = Me.BarManager1
        Me.FileName1TextEdit.Name = "FileName1TextEdit"
        Me.FileName1TextEdit.Size = New System.Drawing.Size(758, 20)
        Me.FileName1TextEdit.StyleController = Me.DataLayoutControl1
        Me.FileName1TextEdit.TabIndex = 9
        '
        'ItemForFileName1
        '
        Me.ItemForFileName1.Control = Me.FileName1TextEdit
        Me.ItemForFileName1.Location = New System.Drawing.Point(0, 0)
        Me.ItemForFileName1.Name = "ItemForFileName1"
        Me.ItemForFileName1.Padding = New DevExpress.XtraLayout.Utils.Padding(10, 10, 10, 10)
        Me.ItemForFileName1.Size = New System.Drawing.Size(851, 40)
        Me.ItemForFileName1.Text = "File Name1"
        Me.ItemForFileName1.TextSize = New System.Drawing.Size(70, 13)
        '
        'FileName2TextEdit
        '
        Me.FileName2TextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.BteAndFileFunctions_FilediffsBindingSource, "FileName2", True))
        Me.FileName2TextEdit.Location = New System.Drawing.Point(93, 60)
        Me.FileName2TextEdit.MenuManager = Me.BarManager1
        Me.FileName2TextEdit.Name = "FileName2TextEdit"
        Me.FileName2TextEdit.Size = New System.Drawing.Size(758, 20)
        Me.FileName2TextEdit.StyleController = Me.DataLayoutControl1
        Me.FileName2TextEdit.TabIndex = 10
        '
        'ItemForFileName2
        '
        Me.ItemForFileName2.Control = Me.FileName2TextEdit
        Me.ItemForFileName2.Location = New System.Drawing.Point(0, 40)
        Me.ItemForFileName2.Name = "ItemForFileName2"
        Me.ItemForFileName2.Padding = New DevExpress.XtraLayout.Utils.Padding(10, 10, 10, 10)
        Me.ItemForFileName2.Size = New System.Drawing.Size(851, 40)
        Me.ItemForFileName2.Text = "File Name2"
        Me.ItemForFileName2.TextSize = New System.Drawing.Size(70, 13)
        '
        'frmCompare
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(871, 648)
        Me.Controls.Add(Me.DataLayoutControl1)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Name = "frmCompare"
        Me.Text = "frmCompare"
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BteAndFileFunctions_FilediffsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataLayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DataLayoutControl1.ResumeLayout(False)
        CType(Me.ErrorCompareTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FileSizeoneTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FileSizeTwoTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.checkbyts1TextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.checkbyts2TextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForErrorCompare, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForFileSizeone, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForFileSizeTwo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForcheckbyts1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForcheckbyts2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FileName1TextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForFileName1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FileName2TextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForFileName2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents Bar1 As DevExpress.XtraBars.Bar
    Friend WithEvents barAddfile As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barAddfile2 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barexit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barSave As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarAddOtherfilePath As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarDeleteotherfiles As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarChangeDirectory As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barAddExcludedFiles As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarDeleteAll As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BteAndFileFunctions_FilediffsBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents DataLayoutControl1 As DevExpress.XtraDataLayout.DataLayoutControl
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents bargetResult As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ErrorCompareTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents FileSizeoneTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents FileSizeTwoTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents checkbyts1TextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents checkbyts2TextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LayoutControlGroup2 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ItemForErrorCompare As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ItemForFileSizeone As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ItemForFileSizeTwo As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ItemForcheckbyts1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ItemForcheckbyts2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents FileName1TextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents FileName2TextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemForFileName1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ItemForFileName2 As DevExpress.XtraLayout.LayoutControlItem
End Class
