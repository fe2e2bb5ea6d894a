<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettingsFilepath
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
        Dim UpgraderSettingsPathLabel1 As System.Windows.Forms.Label
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.Bar1 = New DevExpress.XtraBars.Bar()
        Me.barsetPath = New DevExpress.XtraBars.BarButtonItem()
        Me.barOpenNote = New DevExpress.XtraBars.BarButtonItem()
        Me.barSave = New DevExpress.XtraBars.BarButtonItem()
        Me.barexit = New DevExpress.XtraBars.BarButtonItem()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.BarSetdirectory = New DevExpress.XtraBars.BarButtonItem()
        Me.BarSetFilewithVersionName = New DevExpress.XtraBars.BarButtonItem()
        Me.RegBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.UpgraderSettingsPathLabel2 = New System.Windows.Forms.Label()
        Me.BarExplore = New DevExpress.XtraBars.BarButtonItem()
        UpgraderSettingsPathLabel1 = New System.Windows.Forms.Label()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RegBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UpgraderSettingsPathLabel1
        '
        UpgraderSettingsPathLabel1.AutoSize = True
        UpgraderSettingsPathLabel1.Location = New System.Drawing.Point(27, 101)
        UpgraderSettingsPathLabel1.Name = "UpgraderSettingsPathLabel1"
        UpgraderSettingsPathLabel1.Size = New System.Drawing.Size(120, 13)
        UpgraderSettingsPathLabel1.TabIndex = 6
        UpgraderSettingsPathLabel1.Text = "Upgrader Settings Path:"
        '
        'BarManager1
        '
        Me.BarManager1.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.Bar1})
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.barexit, Me.barSave, Me.BarSetdirectory, Me.BarSetFilewithVersionName, Me.barsetPath, Me.barOpenNote, Me.BarExplore})
        Me.BarManager1.MaxItemId = 7
        '
        'Bar1
        '
        Me.Bar1.BarName = "Tools"
        Me.Bar1.DockCol = 0
        Me.Bar1.DockRow = 0
        Me.Bar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.Bar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barsetPath, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barOpenNote, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.BarExplore, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barSave, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barexit, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph)})
        Me.Bar1.Text = "Tools"
        '
        'barsetPath
        '
        Me.barsetPath.Caption = "Set Path"
        Me.barsetPath.Id = 4
        Me.barsetPath.ImageOptions.Image = My.Resources.Resources._32_Books
        Me.barsetPath.Name = "barsetPath"
        '
        'barOpenNote
        '
        Me.barOpenNote.Caption = "Open In Notepad"
        Me.barOpenNote.Id = 5
        Me.barOpenNote.ImageOptions.Image = My.Resources.Resources._24_Document_Text
        Me.barOpenNote.Name = "barOpenNote"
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
        Me.barDockControlTop.Size = New System.Drawing.Size(863, 47)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 215)
        Me.barDockControlBottom.Manager = Me.BarManager1
        Me.barDockControlBottom.Size = New System.Drawing.Size(863, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 47)
        Me.barDockControlLeft.Manager = Me.BarManager1
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 168)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(863, 47)
        Me.barDockControlRight.Manager = Me.BarManager1
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 168)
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
        'RegBindingSource
        '
        Me.RegBindingSource.DataSource = GetType(UpgraderApp.Reg)
        '
        'UpgraderSettingsPathLabel2
        '
        Me.UpgraderSettingsPathLabel2.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.RegBindingSource, "UpgraderSettingsPath", True))
        Me.UpgraderSettingsPathLabel2.Location = New System.Drawing.Point(153, 101)
        Me.UpgraderSettingsPathLabel2.Name = "UpgraderSettingsPathLabel2"
        Me.UpgraderSettingsPathLabel2.Size = New System.Drawing.Size(645, 23)
        Me.UpgraderSettingsPathLabel2.TabIndex = 7
        Me.UpgraderSettingsPathLabel2.Text = "Label1"
        '
        'BarExplore
        '
        Me.BarExplore.Caption = "Explore directory"
        Me.BarExplore.Id = 6
        Me.BarExplore.ImageOptions.Image = My.Resources.Resources._32_Document_Search
        Me.BarExplore.Name = "BarExplore"
        '
        'frmSettingsFilepath
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(863, 215)
        Me.Controls.Add(UpgraderSettingsPathLabel1)
        Me.Controls.Add(Me.UpgraderSettingsPathLabel2)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Name = "frmSettingsFilepath"
        Me.Text = "Settings File  Path"
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RegBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents Bar1 As DevExpress.XtraBars.Bar
    Friend WithEvents barSave As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barexit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarSetdirectory As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarSetFilewithVersionName As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barsetPath As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents UpgraderSettingsPathLabel2 As System.Windows.Forms.Label
    Friend WithEvents RegBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents barOpenNote As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarExplore As DevExpress.XtraBars.BarButtonItem
End Class
