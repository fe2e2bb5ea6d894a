<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmRegistry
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
		Me.RegistryBindingSource = New System.Windows.Forms.BindingSource()
		Me.components = New System.ComponentModel.Container()
		Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
		Me.Bar1 = New DevExpress.XtraBars.Bar()
		Me.barSave = New DevExpress.XtraBars.BarButtonItem()
		Me.barExit = New DevExpress.XtraBars.BarButtonItem()
		Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
		Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
		Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
		Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
		Me.DataLayoutControl1 = New DevExpress.XtraDataLayout.DataLayoutControl()
		Me.SQLServiceNameTextEdit = New DevExpress.XtraEditors.TextEdit()
		Me.PasswordTextEdit = New DevExpress.XtraEditors.TextEdit()
		Me.User_IdTextEdit = New DevExpress.XtraEditors.TextEdit()
		Me.ServerNameTextEdit = New DevExpress.XtraEditors.TextEdit()
		Me.DatabaseTextEdit = New DevExpress.XtraEditors.TextEdit()
		Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
		Me.LayoutControlGroup2 = New DevExpress.XtraLayout.LayoutControlGroup()
		Me.ItemForSQLServiceName = New DevExpress.XtraLayout.LayoutControlItem()
		Me.ItemForPassword = New DevExpress.XtraLayout.LayoutControlItem()
		Me.ItemForUser_Id = New DevExpress.XtraLayout.LayoutControlItem()
		Me.ItemForServerName = New DevExpress.XtraLayout.LayoutControlItem()
		Me.ItemForDatabase = New DevExpress.XtraLayout.LayoutControlItem()
		Me.BarSetDoc = New DevExpress.XtraBars.BarButtonItem()
		CType(Me.RegistryBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.DataLayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.DataLayoutControl1.SuspendLayout()
		CType(Me.SQLServiceNameTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PasswordTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.User_IdTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.ServerNameTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.DatabaseTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.ItemForSQLServiceName, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.ItemForPassword, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.ItemForUser_Id, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.ItemForServerName, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.ItemForDatabase, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'RegistryBindingSource
		'
		Me.RegistryBindingSource.DataSource = GetType(BRILETEC.NMRegistry)
		'
		'BarManager1
		'
		Me.BarManager1.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.Bar1})
		Me.BarManager1.DockControls.Add(Me.barDockControlTop)
		Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
		Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
		Me.BarManager1.DockControls.Add(Me.barDockControlRight)
		Me.BarManager1.Form = Me
		Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.barSave, Me.barExit, Me.BarSetDoc})
		Me.BarManager1.MaxItemId = 3
		'
		'Bar1
		'
		Me.Bar1.BarName = "Tools"
		Me.Bar1.DockCol = 0
		Me.Bar1.DockRow = 0
		Me.Bar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
		Me.Bar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barSave, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barExit, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.BarSetDoc)})
		Me.Bar1.Text = "Tools"
		'
		'barSave
		'
		Me.barSave.Caption = "Save"
		Me.barSave.CausesValidation = True
		Me.barSave.Id = 0
		Me.barSave.Name = "barSave"
		'
		'barExit
		'
		Me.barExit.Caption = "Exit"
		Me.barExit.Id = 1
		Me.barExit.Name = "barExit"
		'
		'barDockControlTop
		'
		Me.barDockControlTop.CausesValidation = False
		Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
		Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
		Me.barDockControlTop.Manager = Me.BarManager1
		Me.barDockControlTop.Size = New System.Drawing.Size(607, 29)
		'
		'barDockControlBottom
		'
		Me.barDockControlBottom.CausesValidation = False
		Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.barDockControlBottom.Location = New System.Drawing.Point(0, 562)
		Me.barDockControlBottom.Manager = Me.BarManager1
		Me.barDockControlBottom.Size = New System.Drawing.Size(607, 0)
		'
		'barDockControlLeft
		'
		Me.barDockControlLeft.CausesValidation = False
		Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
		Me.barDockControlLeft.Location = New System.Drawing.Point(0, 29)
		Me.barDockControlLeft.Manager = Me.BarManager1
		Me.barDockControlLeft.Size = New System.Drawing.Size(0, 533)
		'
		'barDockControlRight
		'
		Me.barDockControlRight.CausesValidation = False
		Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
		Me.barDockControlRight.Location = New System.Drawing.Point(607, 29)
		Me.barDockControlRight.Manager = Me.BarManager1
		Me.barDockControlRight.Size = New System.Drawing.Size(0, 533)
		'
		'DataLayoutControl1
		'
		Me.DataLayoutControl1.BackColor = System.Drawing.Color.Transparent
		Me.DataLayoutControl1.Controls.Add(Me.SQLServiceNameTextEdit)
		Me.DataLayoutControl1.Controls.Add(Me.PasswordTextEdit)
		Me.DataLayoutControl1.Controls.Add(Me.User_IdTextEdit)
		Me.DataLayoutControl1.Controls.Add(Me.ServerNameTextEdit)
		Me.DataLayoutControl1.Controls.Add(Me.DatabaseTextEdit)
		Me.DataLayoutControl1.DataSource = Me.RegistryBindingSource
		Me.DataLayoutControl1.Location = New System.Drawing.Point(33, 60)
		Me.DataLayoutControl1.Name = "DataLayoutControl1"
		Me.DataLayoutControl1.OptionsView.UseDefaultDragAndDropRendering = False
		Me.DataLayoutControl1.Root = Me.LayoutControlGroup1
		Me.DataLayoutControl1.Size = New System.Drawing.Size(529, 464)
		Me.DataLayoutControl1.TabIndex = 20
		Me.DataLayoutControl1.Text = "DataLayoutControl1"
		'
		'SQLServiceNameTextEdit
		'
		Me.SQLServiceNameTextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.RegistryBindingSource, "SQLServiceName", True))
		Me.SQLServiceNameTextEdit.Location = New System.Drawing.Point(115, 25)
		Me.SQLServiceNameTextEdit.MenuManager = Me.BarManager1
		Me.SQLServiceNameTextEdit.Name = "SQLServiceNameTextEdit"
		Me.SQLServiceNameTextEdit.Size = New System.Drawing.Size(389, 20)
		Me.SQLServiceNameTextEdit.StyleController = Me.DataLayoutControl1
		Me.SQLServiceNameTextEdit.TabIndex = 4
		'
		'PasswordTextEdit
		'
		Me.PasswordTextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.RegistryBindingSource, "Password", True))
		Me.PasswordTextEdit.Location = New System.Drawing.Point(115, 75)
		Me.PasswordTextEdit.MenuManager = Me.BarManager1
		Me.PasswordTextEdit.Name = "PasswordTextEdit"
		Me.PasswordTextEdit.Size = New System.Drawing.Size(389, 20)
		Me.PasswordTextEdit.StyleController = Me.DataLayoutControl1
		Me.PasswordTextEdit.TabIndex = 5
		'
		'User_IdTextEdit
		'
		Me.User_IdTextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.RegistryBindingSource, "User_Id", True))
		Me.User_IdTextEdit.Location = New System.Drawing.Point(115, 125)
		Me.User_IdTextEdit.MenuManager = Me.BarManager1
		Me.User_IdTextEdit.Name = "User_IdTextEdit"
		Me.User_IdTextEdit.Size = New System.Drawing.Size(389, 20)
		Me.User_IdTextEdit.StyleController = Me.DataLayoutControl1
		Me.User_IdTextEdit.TabIndex = 6
		'
		'ServerNameTextEdit
		'
		Me.ServerNameTextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.RegistryBindingSource, "ServerName", True))
		Me.ServerNameTextEdit.Location = New System.Drawing.Point(115, 175)
		Me.ServerNameTextEdit.MenuManager = Me.BarManager1
		Me.ServerNameTextEdit.Name = "ServerNameTextEdit"
		Me.ServerNameTextEdit.Size = New System.Drawing.Size(389, 20)
		Me.ServerNameTextEdit.StyleController = Me.DataLayoutControl1
		Me.ServerNameTextEdit.TabIndex = 7
		'
		'DatabaseTextEdit
		'
		Me.DatabaseTextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.RegistryBindingSource, "Database", True))
		Me.DatabaseTextEdit.Location = New System.Drawing.Point(115, 225)
		Me.DatabaseTextEdit.MenuManager = Me.BarManager1
		Me.DatabaseTextEdit.Name = "DatabaseTextEdit"
		Me.DatabaseTextEdit.Size = New System.Drawing.Size(389, 20)
		Me.DatabaseTextEdit.StyleController = Me.DataLayoutControl1
		Me.DatabaseTextEdit.TabIndex = 8
		'
		'LayoutControlGroup1
		'
		Me.LayoutControlGroup1.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
		Me.LayoutControlGroup1.GroupBordersVisible = False
		Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlGroup2})
		Me.LayoutControlGroup1.Location = New System.Drawing.Point(0, 0)
		Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
		Me.LayoutControlGroup1.Size = New System.Drawing.Size(529, 464)
		Me.LayoutControlGroup1.TextVisible = False
		'
		'LayoutControlGroup2
		'
		Me.LayoutControlGroup2.AllowDrawBackground = False
		Me.LayoutControlGroup2.GroupBordersVisible = False
		Me.LayoutControlGroup2.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ItemForSQLServiceName, Me.ItemForPassword, Me.ItemForUser_Id, Me.ItemForServerName, Me.ItemForDatabase})
		Me.LayoutControlGroup2.Location = New System.Drawing.Point(0, 0)
		Me.LayoutControlGroup2.Name = "autoGeneratedGroup0"
		Me.LayoutControlGroup2.Size = New System.Drawing.Size(509, 444)
		'
		'ItemForSQLServiceName
		'
		Me.ItemForSQLServiceName.Control = Me.SQLServiceNameTextEdit
		Me.ItemForSQLServiceName.Location = New System.Drawing.Point(0, 0)
		Me.ItemForSQLServiceName.Name = "ItemForSQLServiceName"
		Me.ItemForSQLServiceName.Padding = New DevExpress.XtraLayout.Utils.Padding(15, 15, 15, 15)
		Me.ItemForSQLServiceName.Size = New System.Drawing.Size(509, 50)
		Me.ItemForSQLServiceName.Text = "SQL Service Name"
		Me.ItemForSQLServiceName.TextSize = New System.Drawing.Size(87, 13)
		'
		'ItemForPassword
		'
		Me.ItemForPassword.Control = Me.PasswordTextEdit
		Me.ItemForPassword.Location = New System.Drawing.Point(0, 50)
		Me.ItemForPassword.Name = "ItemForPassword"
		Me.ItemForPassword.Padding = New DevExpress.XtraLayout.Utils.Padding(15, 15, 15, 15)
		Me.ItemForPassword.Size = New System.Drawing.Size(509, 50)
		Me.ItemForPassword.Text = "Password"
		Me.ItemForPassword.TextSize = New System.Drawing.Size(87, 13)
		'
		'ItemForUser_Id
		'
		Me.ItemForUser_Id.Control = Me.User_IdTextEdit
		Me.ItemForUser_Id.Location = New System.Drawing.Point(0, 100)
		Me.ItemForUser_Id.Name = "ItemForUser_Id"
		Me.ItemForUser_Id.Padding = New DevExpress.XtraLayout.Utils.Padding(15, 15, 15, 15)
		Me.ItemForUser_Id.Size = New System.Drawing.Size(509, 50)
		Me.ItemForUser_Id.Text = "User_Id"
		Me.ItemForUser_Id.TextSize = New System.Drawing.Size(87, 13)
		'
		'ItemForServerName
		'
		Me.ItemForServerName.Control = Me.ServerNameTextEdit
		Me.ItemForServerName.Location = New System.Drawing.Point(0, 150)
		Me.ItemForServerName.Name = "ItemForServerName"
		Me.ItemForServerName.Padding = New DevExpress.XtraLayout.Utils.Padding(15, 15, 15, 15)
		Me.ItemForServerName.Size = New System.Drawing.Size(509, 50)
		Me.ItemForServerName.Text = "Server Name"
		Me.ItemForServerName.TextSize = New System.Drawing.Size(87, 13)
		'
		'ItemForDatabase
		'
		Me.ItemForDatabase.Control = Me.DatabaseTextEdit
		Me.ItemForDatabase.Location = New System.Drawing.Point(0, 200)
		Me.ItemForDatabase.Name = "ItemForDatabase"
		Me.ItemForDatabase.Padding = New DevExpress.XtraLayout.Utils.Padding(15, 15, 15, 15)
		Me.ItemForDatabase.Size = New System.Drawing.Size(509, 244)
		Me.ItemForDatabase.Text = "Database"
		Me.ItemForDatabase.TextSize = New System.Drawing.Size(87, 13)
		'
		'BarSetDoc
		'
		Me.BarSetDoc.Caption = "Set Document Path"
		Me.BarSetDoc.Id = 2
		Me.BarSetDoc.Name = "BarSetDoc"
		'
		'frmRegistry
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(607, 562)
		Me.Controls.Add(Me.DataLayoutControl1)
		Me.Controls.Add(Me.barDockControlLeft)
		Me.Controls.Add(Me.barDockControlRight)
		Me.Controls.Add(Me.barDockControlBottom)
		Me.Controls.Add(Me.barDockControlTop)
		Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Margin = New System.Windows.Forms.Padding(4)
		Me.Name = "frmRegistry"
		Me.Text = "Settings"
		CType(Me.RegistryBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.DataLayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.DataLayoutControl1.ResumeLayout(False)
		CType(Me.SQLServiceNameTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PasswordTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.User_IdTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.ServerNameTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.DatabaseTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.ItemForSQLServiceName, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.ItemForPassword, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.ItemForUser_Id, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.ItemForServerName, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.ItemForDatabase, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents RegistryBindingSource As System.Windows.Forms.BindingSource
	Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
	Friend WithEvents Bar1 As DevExpress.XtraBars.Bar
	Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
	Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
	Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
	Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barSave As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barExit As DevExpress.XtraBars.BarButtonItem
	Friend WithEvents DataLayoutControl1 As DevExpress.XtraDataLayout.DataLayoutControl
	Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
	Friend WithEvents SQLServiceNameTextEdit As DevExpress.XtraEditors.TextEdit
	Friend WithEvents PasswordTextEdit As DevExpress.XtraEditors.TextEdit
	Friend WithEvents User_IdTextEdit As DevExpress.XtraEditors.TextEdit
	Friend WithEvents ServerNameTextEdit As DevExpress.XtraEditors.TextEdit
	Friend WithEvents DatabaseTextEdit As DevExpress.XtraEditors.TextEdit
	Friend WithEvents LayoutControlGroup2 As DevExpress.XtraLayout.LayoutControlGroup
	Friend WithEvents ItemForSQLServiceName As DevExpress.XtraLayout.LayoutControlItem
	Friend WithEvents ItemForPassword As DevExpress.XtraLayout.LayoutControlItem
	Friend WithEvents ItemForUser_Id As DevExpress.XtraLayout.LayoutControlItem
	Friend WithEvents ItemForServerName As DevExpress.XtraLayout.LayoutControlItem
	Friend WithEvents ItemForDatabase As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents BarSetDoc As DevExpress.XtraBars.BarButtonItem
End Class
