<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExcludeFileStartnames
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
        Me.bardelete = New DevExpress.XtraBars.BarButtonItem()
        Me.barSave = New DevExpress.XtraBars.BarButtonItem()
        Me.barexit = New DevExpress.XtraBars.BarButtonItem()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.BarAddOtherfilePath = New DevExpress.XtraBars.BarButtonItem()
        Me.BarDeleteotherfiles = New DevExpress.XtraBars.BarButtonItem()
        Me.BarChangeDirectory = New DevExpress.XtraBars.BarButtonItem()
        Me.barAddExcludedFiles = New DevExpress.XtraBars.BarButtonItem()
        Me.MyGridControl1 = New BRILETEC.MyXtraGrid.MyGridControl()
        Me.StringWrapperBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.MyGridView1 = New BRILETEC.MyXtraGrid.MyGridView()
        Me.colStrValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BarDeleteAll = New DevExpress.XtraBars.BarButtonItem()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MyGridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StringWrapperBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MyGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.barexit, Me.barSave, Me.barAddfile, Me.bardelete, Me.BarAddOtherfilePath, Me.BarDeleteotherfiles, Me.BarChangeDirectory, Me.barAddExcludedFiles, Me.BarDeleteAll})
        Me.BarManager1.MaxItemId = 9
        '
        'Bar1
        '
        Me.Bar1.BarName = "Tools"
        Me.Bar1.DockCol = 0
        Me.Bar1.DockRow = 0
        Me.Bar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.Bar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barAddfile, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.bardelete, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.BarDeleteAll, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barSave, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barexit, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph)})
        Me.Bar1.Text = "Tools"
        '
        'barAddfile
        '
        Me.barAddfile.Caption = "Add File Part Name"
        Me.barAddfile.Id = 2
        Me.barAddfile.ImageOptions.Image = My.Resources.Resources._32_Document_Red__1_
        Me.barAddfile.Name = "barAddfile"
        '
        'bardelete
        '
        Me.bardelete.Caption = "Delete File"
        Me.bardelete.Id = 3
        Me.bardelete.ImageOptions.Image = My.Resources.Resources._32_Delete_Red
        Me.bardelete.Name = "bardelete"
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
        Me.barDockControlTop.Size = New System.Drawing.Size(800, 47)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 450)
        Me.barDockControlBottom.Manager = Me.BarManager1
        Me.barDockControlBottom.Size = New System.Drawing.Size(800, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 47)
        Me.barDockControlLeft.Manager = Me.BarManager1
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 403)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(800, 47)
        Me.barDockControlRight.Manager = Me.BarManager1
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 403)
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
        'MyGridControl1
        '
        Me.MyGridControl1.DataSource = Me.StringWrapperBindingSource
        Me.MyGridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MyGridControl1.Location = New System.Drawing.Point(0, 47)
        Me.MyGridControl1.MainView = Me.MyGridView1
        Me.MyGridControl1.MenuManager = Me.BarManager1
        Me.MyGridControl1.Name = "MyGridControl1"
        Me.MyGridControl1.Size = New System.Drawing.Size(800, 403)
        Me.MyGridControl1.TabIndex = 4
        Me.MyGridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.MyGridView1})
        '
        'StringWrapperBindingSource
        '
        Me.StringWrapperBindingSource.DataSource = GetType(CR.StringWrapper)
        '
        'MyGridView1
        '
        Me.MyGridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colStrValue})
        Me.MyGridView1.GridControl = Me.MyGridControl1
        Me.MyGridView1.Name = "MyGridView1"
        Me.MyGridView1.OptionsView.ShowGroupPanel = False
        '
        'colStrValue
        '
        Me.colStrValue.FieldName = "StrValue"
        Me.colStrValue.Name = "colStrValue"
        Me.colStrValue.Visible = True
        Me.colStrValue.VisibleIndex = 0
        '
        'BarDeleteAll
        '
        Me.BarDeleteAll.Caption = "Delete All"
        Me.BarDeleteAll.Id = 8
        Me.BarDeleteAll.ImageOptions.Image = My.Resources.Resources._32_Item_Delete
        Me.BarDeleteAll.Name = "BarButtonItem1"
        '
        'frmExcludeFiles
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.MyGridControl1)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Name = "frmExcludeFiles"
        Me.Text = "frmExcludeFiles"
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MyGridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StringWrapperBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MyGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents Bar1 As DevExpress.XtraBars.Bar
    Friend WithEvents barAddfile As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarChangeDirectory As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bardelete As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barAddExcludedFiles As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarAddOtherfilePath As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarDeleteotherfiles As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barSave As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barexit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents MyGridControl1 As BRILETEC.MyXtraGrid.MyGridControl
    Friend WithEvents StringWrapperBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents MyGridView1 As BRILETEC.MyXtraGrid.MyGridView
    Friend WithEvents colStrValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BarDeleteAll As DevExpress.XtraBars.BarButtonItem
End Class
