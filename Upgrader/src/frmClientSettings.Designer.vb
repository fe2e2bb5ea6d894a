<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmClientSettings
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
        Me.ClientUploadsettingsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.DataLayoutControl1 = New DevExpress.XtraDataLayout.DataLayoutControl()
        Me.SecondsBetweenUploadsSpinEdit = New DevExpress.XtraEditors.SpinEdit()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.Bar1 = New DevExpress.XtraBars.Bar()
        Me.barSave = New DevExpress.XtraBars.BarButtonItem()
        Me.BarOpenNote = New DevExpress.XtraBars.BarButtonItem()
        Me.barexit = New DevExpress.XtraBars.BarButtonItem()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.BarSetdirectory = New DevExpress.XtraBars.BarButtonItem()
        Me.BarSetFilewithVersionName = New DevExpress.XtraBars.BarButtonItem()
        Me.PortTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.IPAddressTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.ReceivebuflenSpinEdit = New DevExpress.XtraEditors.SpinEdit()
        Me.NameTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.RunServiceAsClientCheckEdit = New DevExpress.XtraEditors.CheckEdit()
        Me.RegistrationPortTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlGroup2 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ItemForSecondsBetweenUploads = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ItemForName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ItemForPort = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ItemForIPAddress = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ItemForReceivebuflen = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ItemForRunServiceAsClient = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ItemForRegistrationPort = New DevExpress.XtraLayout.LayoutControlItem()
        Me.UploadMinitesTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.ItemForUploadMinites = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.ClientUploadsettingsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataLayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DataLayoutControl1.SuspendLayout()
        CType(Me.SecondsBetweenUploadsSpinEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PortTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IPAddressTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReceivebuflenSpinEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NameTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RunServiceAsClientCheckEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RegistrationPortTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForSecondsBetweenUploads, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForPort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForIPAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForReceivebuflen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForRunServiceAsClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForRegistrationPort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UploadMinitesTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForUploadMinites, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ClientUploadsettingsBindingSource
        '
        Me.ClientUploadsettingsBindingSource.DataSource = GetType(SULogic.ClientUploadsettings)
        '
        'DataLayoutControl1
        '
        Me.DataLayoutControl1.Controls.Add(Me.SecondsBetweenUploadsSpinEdit)
        Me.DataLayoutControl1.Controls.Add(Me.PortTextEdit)
        Me.DataLayoutControl1.Controls.Add(Me.IPAddressTextEdit)
        Me.DataLayoutControl1.Controls.Add(Me.ReceivebuflenSpinEdit)
        Me.DataLayoutControl1.Controls.Add(Me.NameTextEdit)
        Me.DataLayoutControl1.Controls.Add(Me.RunServiceAsClientCheckEdit)
        Me.DataLayoutControl1.Controls.Add(Me.RegistrationPortTextEdit)
        Me.DataLayoutControl1.Controls.Add(Me.UploadMinitesTextEdit)
        Me.DataLayoutControl1.DataSource = Me.ClientUploadsettingsBindingSource
        Me.DataLayoutControl1.Dock = System.Windows.Forms.DockStyle.Left
        Me.DataLayoutControl1.Location = New System.Drawing.Point(0, 40)
        Me.DataLayoutControl1.Name = "DataLayoutControl1"
        Me.DataLayoutControl1.OptionsView.UseDefaultDragAndDropRendering = False
        Me.DataLayoutControl1.Root = Me.LayoutControlGroup1
        Me.DataLayoutControl1.Size = New System.Drawing.Size(466, 410)
        Me.DataLayoutControl1.TabIndex = 0
        Me.DataLayoutControl1.Text = "DataLayoutControl1"
        '
        'SecondsBetweenUploadsSpinEdit
        '
        Me.SecondsBetweenUploadsSpinEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.ClientUploadsettingsBindingSource, "SecondsBetweenUploads", True))
        Me.SecondsBetweenUploadsSpinEdit.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.SecondsBetweenUploadsSpinEdit.Location = New System.Drawing.Point(229, 180)
        Me.SecondsBetweenUploadsSpinEdit.MenuManager = Me.BarManager1
        Me.SecondsBetweenUploadsSpinEdit.Name = "SecondsBetweenUploadsSpinEdit"
        Me.SecondsBetweenUploadsSpinEdit.Properties.Appearance.Options.UseTextOptions = True
        Me.SecondsBetweenUploadsSpinEdit.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.SecondsBetweenUploadsSpinEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SecondsBetweenUploadsSpinEdit.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Default
        Me.SecondsBetweenUploadsSpinEdit.Properties.Mask.EditMask = "N0"
        Me.SecondsBetweenUploadsSpinEdit.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SecondsBetweenUploadsSpinEdit.Properties.MaxValue = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.SecondsBetweenUploadsSpinEdit.Size = New System.Drawing.Size(217, 20)
        Me.SecondsBetweenUploadsSpinEdit.StyleController = Me.DataLayoutControl1
        Me.SecondsBetweenUploadsSpinEdit.TabIndex = 4
        '
        'BarManager1
        '
        Me.BarManager1.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.Bar1})
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.barexit, Me.barSave, Me.BarSetdirectory, Me.BarSetFilewithVersionName, Me.BarOpenNote})
        Me.BarManager1.MaxItemId = 5
        '
        'Bar1
        '
        Me.Bar1.BarName = "Tools"
        Me.Bar1.DockCol = 0
        Me.Bar1.DockRow = 0
        Me.Bar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.Bar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barSave, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.BarOpenNote, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.barexit, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph)})
        Me.Bar1.Text = "Tools"
        '
        'barSave
        '
        Me.barSave.Caption = "Save"
        Me.barSave.CausesValidation = True
        Me.barSave.Id = 1
        Me.barSave.ImageOptions.Image = My.Resources.Resources._32_Save
        Me.barSave.Name = "barSave"
        '
        'BarOpenNote
        '
        Me.BarOpenNote.Caption = "Open In NotePad"
        Me.BarOpenNote.Id = 4
        Me.BarOpenNote.ImageOptions.Image = My.Resources.Resources._24_Document_Text
        Me.BarOpenNote.Name = "BarOpenNote"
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
        Me.barDockControlTop.Size = New System.Drawing.Size(800, 40)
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
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 40)
        Me.barDockControlLeft.Manager = Me.BarManager1
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 410)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(800, 40)
        Me.barDockControlRight.Manager = Me.BarManager1
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 410)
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
        'PortTextEdit
        '
        Me.PortTextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.ClientUploadsettingsBindingSource, "Port", True))
        Me.PortTextEdit.Location = New System.Drawing.Point(229, 60)
        Me.PortTextEdit.MenuManager = Me.BarManager1
        Me.PortTextEdit.Name = "PortTextEdit"
        Me.PortTextEdit.Properties.Appearance.Options.UseTextOptions = True
        Me.PortTextEdit.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.PortTextEdit.Properties.Mask.EditMask = "N0"
        Me.PortTextEdit.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.PortTextEdit.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.PortTextEdit.Size = New System.Drawing.Size(217, 20)
        Me.PortTextEdit.StyleController = Me.DataLayoutControl1
        Me.PortTextEdit.TabIndex = 5
        '
        'IPAddressTextEdit
        '
        Me.IPAddressTextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.ClientUploadsettingsBindingSource, "IPAddress", True))
        Me.IPAddressTextEdit.Location = New System.Drawing.Point(229, 100)
        Me.IPAddressTextEdit.MenuManager = Me.BarManager1
        Me.IPAddressTextEdit.Name = "IPAddressTextEdit"
        Me.IPAddressTextEdit.Size = New System.Drawing.Size(217, 20)
        Me.IPAddressTextEdit.StyleController = Me.DataLayoutControl1
        Me.IPAddressTextEdit.TabIndex = 6
        '
        'ReceivebuflenSpinEdit
        '
        Me.ReceivebuflenSpinEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.ClientUploadsettingsBindingSource, "Receivebuflen", True))
        Me.ReceivebuflenSpinEdit.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.ReceivebuflenSpinEdit.Location = New System.Drawing.Point(229, 140)
        Me.ReceivebuflenSpinEdit.MenuManager = Me.BarManager1
        Me.ReceivebuflenSpinEdit.Name = "ReceivebuflenSpinEdit"
        Me.ReceivebuflenSpinEdit.Properties.Appearance.Options.UseTextOptions = True
        Me.ReceivebuflenSpinEdit.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReceivebuflenSpinEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ReceivebuflenSpinEdit.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Default
        Me.ReceivebuflenSpinEdit.Properties.Mask.EditMask = "N0"
        Me.ReceivebuflenSpinEdit.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.ReceivebuflenSpinEdit.Properties.MaxValue = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.ReceivebuflenSpinEdit.Size = New System.Drawing.Size(217, 20)
        Me.ReceivebuflenSpinEdit.StyleController = Me.DataLayoutControl1
        Me.ReceivebuflenSpinEdit.TabIndex = 7
        '
        'NameTextEdit
        '
        Me.NameTextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.ClientUploadsettingsBindingSource, "Name", True))
        Me.NameTextEdit.Location = New System.Drawing.Point(229, 20)
        Me.NameTextEdit.MenuManager = Me.BarManager1
        Me.NameTextEdit.Name = "NameTextEdit"
        Me.NameTextEdit.Size = New System.Drawing.Size(217, 20)
        Me.NameTextEdit.StyleController = Me.DataLayoutControl1
        Me.NameTextEdit.TabIndex = 8
        '
        'RunServiceAsClientCheckEdit
        '
        Me.RunServiceAsClientCheckEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.ClientUploadsettingsBindingSource, "RunServiceAsClient", True))
        Me.RunServiceAsClientCheckEdit.Location = New System.Drawing.Point(221, 212)
        Me.RunServiceAsClientCheckEdit.MenuManager = Me.BarManager1
        Me.RunServiceAsClientCheckEdit.Name = "RunServiceAsClientCheckEdit"
        Me.RunServiceAsClientCheckEdit.Properties.Caption = ""
        Me.RunServiceAsClientCheckEdit.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.[Default]
        Me.RunServiceAsClientCheckEdit.Size = New System.Drawing.Size(233, 20)
        Me.RunServiceAsClientCheckEdit.StyleController = Me.DataLayoutControl1
        Me.RunServiceAsClientCheckEdit.TabIndex = 9
        '
        'RegistrationPortTextEdit
        '
        Me.RegistrationPortTextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.ClientUploadsettingsBindingSource, "RegistrationPort", True))
        Me.RegistrationPortTextEdit.Location = New System.Drawing.Point(229, 244)
        Me.RegistrationPortTextEdit.MenuManager = Me.BarManager1
        Me.RegistrationPortTextEdit.Name = "RegistrationPortTextEdit"
        Me.RegistrationPortTextEdit.Properties.Appearance.Options.UseTextOptions = True
        Me.RegistrationPortTextEdit.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.RegistrationPortTextEdit.Properties.Mask.EditMask = "N0"
        Me.RegistrationPortTextEdit.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.RegistrationPortTextEdit.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.RegistrationPortTextEdit.Size = New System.Drawing.Size(217, 20)
        Me.RegistrationPortTextEdit.StyleController = Me.DataLayoutControl1
        Me.RegistrationPortTextEdit.TabIndex = 10
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.LayoutControlGroup1.GroupBordersVisible = False
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlGroup2})
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(466, 410)
        Me.LayoutControlGroup1.TextVisible = False
        '
        'LayoutControlGroup2
        '
        Me.LayoutControlGroup2.AllowDrawBackground = False
        Me.LayoutControlGroup2.GroupBordersVisible = False
        Me.LayoutControlGroup2.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ItemForSecondsBetweenUploads, Me.ItemForName, Me.ItemForPort, Me.ItemForIPAddress, Me.ItemForReceivebuflen, Me.ItemForRunServiceAsClient, Me.ItemForRegistrationPort, Me.ItemForUploadMinites})
        Me.LayoutControlGroup2.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup2.Name = "autoGeneratedGroup0"
        Me.LayoutControlGroup2.Size = New System.Drawing.Size(446, 390)
        '
        'ItemForSecondsBetweenUploads
        '
        Me.ItemForSecondsBetweenUploads.Control = Me.SecondsBetweenUploadsSpinEdit
        Me.ItemForSecondsBetweenUploads.Location = New System.Drawing.Point(0, 160)
        Me.ItemForSecondsBetweenUploads.Name = "ItemForSecondsBetweenUploads"
        Me.ItemForSecondsBetweenUploads.Padding = New DevExpress.XtraLayout.Utils.Padding(10, 10, 10, 10)
        Me.ItemForSecondsBetweenUploads.Size = New System.Drawing.Size(446, 40)
        Me.ItemForSecondsBetweenUploads.Text = "Seconds Between Uploads"
        Me.ItemForSecondsBetweenUploads.TextSize = New System.Drawing.Size(197, 13)
        '
        'ItemForName
        '
        Me.ItemForName.Control = Me.NameTextEdit
        Me.ItemForName.Location = New System.Drawing.Point(0, 0)
        Me.ItemForName.Name = "ItemForName"
        Me.ItemForName.Padding = New DevExpress.XtraLayout.Utils.Padding(10, 10, 10, 10)
        Me.ItemForName.Size = New System.Drawing.Size(446, 40)
        Me.ItemForName.Text = "Name"
        Me.ItemForName.TextSize = New System.Drawing.Size(197, 13)
        '
        'ItemForPort
        '
        Me.ItemForPort.Control = Me.PortTextEdit
        Me.ItemForPort.Location = New System.Drawing.Point(0, 40)
        Me.ItemForPort.Name = "ItemForPort"
        Me.ItemForPort.Padding = New DevExpress.XtraLayout.Utils.Padding(10, 10, 10, 10)
        Me.ItemForPort.Size = New System.Drawing.Size(446, 40)
        Me.ItemForPort.Text = "Port"
        Me.ItemForPort.TextSize = New System.Drawing.Size(197, 13)
        '
        'ItemForIPAddress
        '
        Me.ItemForIPAddress.Control = Me.IPAddressTextEdit
        Me.ItemForIPAddress.Location = New System.Drawing.Point(0, 80)
        Me.ItemForIPAddress.Name = "ItemForIPAddress"
        Me.ItemForIPAddress.Padding = New DevExpress.XtraLayout.Utils.Padding(10, 10, 10, 10)
        Me.ItemForIPAddress.Size = New System.Drawing.Size(446, 40)
        Me.ItemForIPAddress.Text = "IP Address"
        Me.ItemForIPAddress.TextSize = New System.Drawing.Size(197, 13)
        '
        'ItemForReceivebuflen
        '
        Me.ItemForReceivebuflen.Control = Me.ReceivebuflenSpinEdit
        Me.ItemForReceivebuflen.Location = New System.Drawing.Point(0, 120)
        Me.ItemForReceivebuflen.Name = "ItemForReceivebuflen"
        Me.ItemForReceivebuflen.Padding = New DevExpress.XtraLayout.Utils.Padding(10, 10, 10, 10)
        Me.ItemForReceivebuflen.Size = New System.Drawing.Size(446, 40)
        Me.ItemForReceivebuflen.Text = "Receivebuflen"
        Me.ItemForReceivebuflen.TextSize = New System.Drawing.Size(197, 13)
        '
        'ItemForRunServiceAsClient
        '
        Me.ItemForRunServiceAsClient.Control = Me.RunServiceAsClientCheckEdit
        Me.ItemForRunServiceAsClient.Location = New System.Drawing.Point(0, 200)
        Me.ItemForRunServiceAsClient.Name = "ItemForRunServiceAsClient"
        Me.ItemForRunServiceAsClient.Size = New System.Drawing.Size(446, 24)
        Me.ItemForRunServiceAsClient.Text = "Upgrade Service is Client to Cloud Server"
        Me.ItemForRunServiceAsClient.TextSize = New System.Drawing.Size(197, 13)
        '
        'ItemForRegistrationPort
        '
        Me.ItemForRegistrationPort.Control = Me.RegistrationPortTextEdit
        Me.ItemForRegistrationPort.Location = New System.Drawing.Point(0, 224)
        Me.ItemForRegistrationPort.Name = "ItemForRegistrationPort"
        Me.ItemForRegistrationPort.Padding = New DevExpress.XtraLayout.Utils.Padding(10, 10, 10, 10)
        Me.ItemForRegistrationPort.Size = New System.Drawing.Size(446, 40)
        Me.ItemForRegistrationPort.Text = "Registration Port"
        Me.ItemForRegistrationPort.TextSize = New System.Drawing.Size(197, 13)
        '
        'UploadMinitesTextEdit
        '
        Me.UploadMinitesTextEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.ClientUploadsettingsBindingSource, "UploadMinites", True))
        Me.UploadMinitesTextEdit.Location = New System.Drawing.Point(229, 284)
        Me.UploadMinitesTextEdit.MenuManager = Me.BarManager1
        Me.UploadMinitesTextEdit.Name = "UploadMinitesTextEdit"
        Me.UploadMinitesTextEdit.Properties.Appearance.Options.UseTextOptions = True
        Me.UploadMinitesTextEdit.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.UploadMinitesTextEdit.Properties.Mask.EditMask = "N0"
        Me.UploadMinitesTextEdit.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.UploadMinitesTextEdit.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.UploadMinitesTextEdit.Size = New System.Drawing.Size(217, 20)
        Me.UploadMinitesTextEdit.StyleController = Me.DataLayoutControl1
        Me.UploadMinitesTextEdit.TabIndex = 11
        '
        'ItemForUploadMinites
        '
        Me.ItemForUploadMinites.Control = Me.UploadMinitesTextEdit
        Me.ItemForUploadMinites.Location = New System.Drawing.Point(0, 264)
        Me.ItemForUploadMinites.Name = "ItemForUploadMinites"
        Me.ItemForUploadMinites.Padding = New DevExpress.XtraLayout.Utils.Padding(10, 10, 10, 10)
        Me.ItemForUploadMinites.Size = New System.Drawing.Size(446, 126)
        Me.ItemForUploadMinites.Text = "Registration Upload Minites"
        Me.ItemForUploadMinites.TextSize = New System.Drawing.Size(197, 13)
        '
        'frmClientSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.DataLayoutControl1)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Name = "frmClientSettings"
        Me.Text = "Client Settings"
        CType(Me.ClientUploadsettingsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataLayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DataLayoutControl1.ResumeLayout(False)
        CType(Me.SecondsBetweenUploadsSpinEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PortTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IPAddressTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReceivebuflenSpinEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NameTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RunServiceAsClientCheckEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RegistrationPortTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForSecondsBetweenUploads, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForPort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForIPAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForReceivebuflen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForRunServiceAsClient, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForRegistrationPort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UploadMinitesTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForUploadMinites, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ClientUploadsettingsBindingSource As BindingSource
    Friend WithEvents DataLayoutControl1 As DevExpress.XtraDataLayout.DataLayoutControl
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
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
    Friend WithEvents SecondsBetweenUploadsSpinEdit As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents PortTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents IPAddressTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ReceivebuflenSpinEdit As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents NameTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LayoutControlGroup2 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ItemForSecondsBetweenUploads As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ItemForPort As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ItemForIPAddress As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ItemForReceivebuflen As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ItemForName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents RunServiceAsClientCheckEdit As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ItemForRunServiceAsClient As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents BarOpenNote As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RegistrationPortTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemForRegistrationPort As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents UploadMinitesTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemForUploadMinites As DevExpress.XtraLayout.LayoutControlItem
End Class
