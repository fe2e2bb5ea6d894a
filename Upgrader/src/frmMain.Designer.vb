Imports DevExpress.XtraBars

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.RibbonControl1 = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.BarApplicatonDirectories = New DevExpress.XtraBars.BarButtonItem()
        Me.barclientSettings = New DevExpress.XtraBars.BarButtonItem()
        Me.barUpgraderSettings = New DevExpress.XtraBars.BarButtonItem()
        Me.barServersettings = New DevExpress.XtraBars.BarButtonItem()
        Me.barsettingsPath = New DevExpress.XtraBars.BarButtonItem()
        Me.barTestProgress = New DevExpress.XtraBars.BarButtonItem()
        Me.barServertest = New DevExpress.XtraBars.BarButtonItem()
        Me.Barlogfile = New DevExpress.XtraBars.BarButtonItem()
        Me.BarClientServiceTest = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem1 = New DevExpress.XtraBars.BarButtonItem()
        Me.barService = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem2 = New DevExpress.XtraBars.BarButtonItem()
        Me.barVersion = New DevExpress.XtraBars.BarStaticItem()
        Me.BarButtonItem3 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarApplicationOnMainApp = New DevExpress.XtraBars.BarButtonItem()
        Me.BarClient_In_AppicationService = New DevExpress.XtraBars.BarButtonItem()
        Me.barRegclient = New DevExpress.XtraBars.BarButtonItem()
        Me.barRegis = New DevExpress.XtraBars.BarButtonItem()
        Me.rpmain = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup4 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup3 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup5 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.rpdebug = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup6 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup7 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup8 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        CType(Me.RibbonControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl1
        '
        Me.RibbonControl1.AllowKeyTips = False
        Me.RibbonControl1.AllowMdiChildButtons = False
        Me.RibbonControl1.AllowMinimizeRibbon = False
        Me.RibbonControl1.AllowTrimPageText = False
        Me.RibbonControl1.ExpandCollapseItem.Id = 0
        Me.RibbonControl1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.RibbonControl1.ExpandCollapseItem, Me.BarApplicatonDirectories, Me.barclientSettings, Me.barUpgraderSettings, Me.barServersettings, Me.barsettingsPath, Me.barTestProgress, Me.barServertest, Me.Barlogfile, Me.BarClientServiceTest, Me.BarButtonItem1, Me.barService, Me.BarButtonItem2, Me.barVersion, Me.BarButtonItem3, Me.BarApplicationOnMainApp, Me.BarClient_In_AppicationService, Me.barRegclient, Me.barRegis})
        Me.RibbonControl1.Location = New System.Drawing.Point(0, 0)
        Me.RibbonControl1.MaxItemId = 35
        Me.RibbonControl1.MdiMergeStyle = DevExpress.XtraBars.Ribbon.RibbonMdiMergeStyle.Always
        Me.RibbonControl1.Name = "RibbonControl1"
        Me.RibbonControl1.OptionsPageCategories.ShowCaptions = False
        Me.RibbonControl1.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.rpmain, Me.rpdebug})
        Me.RibbonControl1.ShowApplicationButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.RibbonControl1.ShowDisplayOptionsMenuButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.RibbonControl1.ShowExpandCollapseButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.RibbonControl1.ShowPageHeadersMode = DevExpress.XtraBars.Ribbon.ShowPageHeadersMode.Hide
        Me.RibbonControl1.ShowToolbarCustomizeItem = False
        Me.RibbonControl1.Size = New System.Drawing.Size(1160, 126)
        Me.RibbonControl1.Toolbar.ShowCustomizeItem = False
        Me.RibbonControl1.ToolbarLocation = DevExpress.XtraBars.Ribbon.RibbonQuickAccessToolbarLocation.Hidden
        '
        'BarApplicatonDirectories
        '
        Me.BarApplicatonDirectories.Caption = "Application Directories"
        Me.BarApplicatonDirectories.Id = 17
        Me.BarApplicatonDirectories.ImageOptions.LargeImage = My.Resources.Resources._32_Tab_Sheet_Edit
        Me.BarApplicatonDirectories.LargeWidth = 100
        Me.BarApplicatonDirectories.Name = "BarApplicatonDirectories"
        '
        'barclientSettings
        '
        Me.barclientSettings.Caption = "Upstream Settings"
        Me.barclientSettings.Id = 18
        Me.barclientSettings.ImageOptions.Image = My.Resources.Resources.Upload
        Me.barclientSettings.ImageOptions.LargeImage = My.Resources.Resources.Upload1
        Me.barclientSettings.LargeWidth = 100
        Me.barclientSettings.Name = "barclientSettings"
        '
        'barUpgraderSettings
        '
        Me.barUpgraderSettings.Caption = "Upgrader Directory"
        Me.barUpgraderSettings.Id = 19
        Me.barUpgraderSettings.ImageOptions.LargeImage = My.Resources.Resources._32_Window_View
        Me.barUpgraderSettings.LargeWidth = 100
        Me.barUpgraderSettings.Name = "barUpgraderSettings"
        '
        'barServersettings
        '
        Me.barServersettings.Caption = "Downstream Settings"
        Me.barServersettings.Id = 20
        Me.barServersettings.ImageOptions.LargeImage = My.Resources.Resources.Download
        Me.barServersettings.LargeWidth = 100
        Me.barServersettings.Name = "barServersettings"
        '
        'barsettingsPath
        '
        Me.barsettingsPath.Caption = "Settings Path"
        Me.barsettingsPath.Id = 21
        Me.barsettingsPath.ImageOptions.Image = My.Resources.Resources._32_Tab_Sheet_Add
        Me.barsettingsPath.ImageOptions.LargeImage = My.Resources.Resources._32_Tab_Sheet_Add
        Me.barsettingsPath.LargeWidth = 100
        Me.barsettingsPath.Name = "barsettingsPath"
        '
        'barTestProgress
        '
        Me.barTestProgress.Caption = "Test Progress Bar"
        Me.barTestProgress.Id = 22
        Me.barTestProgress.ImageOptions.LargeImage = My.Resources.Resources._32_Flag_Purple
        Me.barTestProgress.Name = "barTestProgress"
        '
        'barServertest
        '
        Me.barServertest.Caption = "Test Server"
        Me.barServertest.Id = 23
        Me.barServertest.ImageOptions.Image = My.Resources.Resources.Shape_Perpendicular_Line
        Me.barServertest.ImageOptions.LargeImage = My.Resources.Resources.Shape_Perpendicular_Line
        Me.barServertest.Name = "barServertest"
        '
        'Barlogfile
        '
        Me.Barlogfile.Caption = "Log File"
        Me.Barlogfile.Id = 24
        Me.Barlogfile.ImageOptions.Image = My.Resources.Resources._32_Books
        Me.Barlogfile.ImageOptions.LargeImage = My.Resources.Resources._32_Books
        Me.Barlogfile.LargeWidth = 70
        Me.Barlogfile.Name = "Barlogfile"
        '
        'BarClientServiceTest
        '
        Me.BarClientServiceTest.Caption = "Test Combined Upgrader Server Client"
        Me.BarClientServiceTest.Id = 25
        Me.BarClientServiceTest.ImageOptions.LargeImage = My.Resources.Resources.Wizard
        Me.BarClientServiceTest.LargeWidth = 150
        Me.BarClientServiceTest.Name = "BarClientServiceTest"
        '
        'BarButtonItem1
        '
        Me.BarButtonItem1.Caption = "BarButtonItem1"
        Me.BarButtonItem1.Id = 26
        Me.BarButtonItem1.Name = "BarButtonItem1"
        '
        'barService
        '
        Me.barService.Caption = "Service"
        Me.barService.Id = 27
        Me.barService.ImageOptions.Image = My.Resources.Resources.Gift
        Me.barService.ImageOptions.LargeImage = My.Resources.Resources.Sale
        Me.barService.LargeWidth = 80
        Me.barService.Name = "barService"
        '
        'BarButtonItem2
        '
        Me.BarButtonItem2.Caption = "BarButtonItem2"
        Me.BarButtonItem2.Id = 28
        Me.BarButtonItem2.Name = "BarButtonItem2"
        '
        'barVersion
        '
        Me.barVersion.Caption = "Version"
        Me.barVersion.Id = 29
        Me.barVersion.Name = "barVersion"
        Me.barVersion.Width = 70
        '
        'BarButtonItem3
        '
        Me.BarButtonItem3.Caption = "Application on  Client App"
        Me.BarButtonItem3.Id = 30
        Me.BarButtonItem3.ImageOptions.LargeImage = My.Resources.Resources.Swatches
        Me.BarButtonItem3.Name = "BarButtonItem3"
        '
        'BarApplicationOnMainApp
        '
        Me.BarApplicationOnMainApp.Caption = "Application On Main App"
        Me.BarApplicationOnMainApp.Id = 31
        Me.BarApplicationOnMainApp.ImageOptions.LargeImage = My.Resources.Resources.Touch_Mode
        Me.BarApplicationOnMainApp.Name = "BarApplicationOnMainApp"
        '
        'BarClient_In_AppicationService
        '
        Me.BarClient_In_AppicationService.Caption = "Client In Appication Service"
        Me.BarClient_In_AppicationService.Id = 32
        Me.BarClient_In_AppicationService.ImageOptions.LargeImage = My.Resources.Resources.Currency_Dollar
        Me.BarClient_In_AppicationService.LargeWidth = 200
        Me.BarClient_In_AppicationService.Name = "BarClient_In_AppicationService"
        '
        'barRegclient
        '
        Me.barRegclient.Caption = "Registration Client"
        Me.barRegclient.Id = 33
        Me.barRegclient.ImageOptions.Image = My.Resources.Resources.Wizard
        Me.barRegclient.ImageOptions.LargeImage = My.Resources.Resources.Wizard
        Me.barRegclient.LargeWidth = 120
        Me.barRegclient.Name = "barRegclient"
        '
        'barRegis
        '
        Me.barRegis.Caption = "Registration"
        Me.barRegis.Id = 34
        Me.barRegis.ImageOptions.Image = My.Resources.Resources.Equalizer
        Me.barRegis.ImageOptions.LargeImage = My.Resources.Resources.Equalizer
        Me.barRegis.Name = "barRegis"
        '
        'rpmain
        '
        Me.rpmain.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup4, Me.RibbonPageGroup3, Me.RibbonPageGroup1, Me.RibbonPageGroup5})
        Me.rpmain.Name = "rpmain"
        Me.rpmain.Text = "Main"
        '
        'RibbonPageGroup4
        '
        Me.RibbonPageGroup4.ItemLinks.Add(Me.barService)
        Me.RibbonPageGroup4.Name = "RibbonPageGroup4"
        Me.RibbonPageGroup4.Text = "Service"
        '
        'RibbonPageGroup3
        '
        Me.RibbonPageGroup3.ItemLinks.Add(Me.Barlogfile)
        Me.RibbonPageGroup3.Name = "RibbonPageGroup3"
        Me.RibbonPageGroup3.Text = "logging"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.barsettingsPath)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarApplicatonDirectories)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.barUpgraderSettings)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.barclientSettings)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.barServersettings)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        '
        'RibbonPageGroup5
        '
        Me.RibbonPageGroup5.ItemLinks.Add(Me.barVersion)
        Me.RibbonPageGroup5.Name = "RibbonPageGroup5"
        Me.RibbonPageGroup5.Text = "Version"
        '
        'rpdebug
        '
        Me.rpdebug.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup2, Me.RibbonPageGroup6, Me.RibbonPageGroup7, Me.RibbonPageGroup8})
        Me.rpdebug.Name = "rpdebug"
        Me.rpdebug.Text = "Debug"
        '
        'RibbonPageGroup2
        '
        Me.RibbonPageGroup2.ItemLinks.Add(Me.barTestProgress)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.barServertest)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.BarClientServiceTest)
        Me.RibbonPageGroup2.Name = "RibbonPageGroup2"
        Me.RibbonPageGroup2.Text = "Test"
        '
        'RibbonPageGroup6
        '
        Me.RibbonPageGroup6.ItemLinks.Add(Me.BarButtonItem3)
        Me.RibbonPageGroup6.ItemLinks.Add(Me.BarApplicationOnMainApp)
        Me.RibbonPageGroup6.Name = "RibbonPageGroup6"
        Me.RibbonPageGroup6.Text = "Client Application"
        '
        'RibbonPageGroup7
        '
        Me.RibbonPageGroup7.ItemLinks.Add(Me.BarClient_In_AppicationService)
        Me.RibbonPageGroup7.Name = "RibbonPageGroup7"
        Me.RibbonPageGroup7.Text = "Application Service"
        '
        'RibbonPageGroup8
        '
        Me.RibbonPageGroup8.ItemLinks.Add(Me.barRegclient)
        Me.RibbonPageGroup8.Name = "RibbonPageGroup8"
        Me.RibbonPageGroup8.Text = "Registration Client"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1160, 590)
        Me.Controls.Add(Me.RibbonControl1)
        Me.IsMdiContainer = True
        Me.KeyPreview = True
        Me.Name = "frmMain"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.RibbonControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RibbonControl1 As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents rpmain As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarApplicatonDirectories As BarButtonItem
    Friend WithEvents barclientSettings As BarButtonItem
    Friend WithEvents barUpgraderSettings As BarButtonItem
    Friend WithEvents barServersettings As BarButtonItem
    Friend WithEvents barsettingsPath As BarButtonItem
    Friend WithEvents barTestProgress As BarButtonItem
    Friend WithEvents RibbonPageGroup2 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents barServertest As BarButtonItem
    Friend WithEvents Barlogfile As BarButtonItem
    Friend WithEvents RibbonPageGroup3 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarClientServiceTest As BarButtonItem
    Friend WithEvents BarButtonItem1 As BarButtonItem
    Friend WithEvents barService As BarButtonItem
    Friend WithEvents RibbonPageGroup4 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents rpdebug As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup5 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarButtonItem2 As BarButtonItem
    Friend WithEvents barVersion As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents BarButtonItem3 As BarButtonItem
    Friend WithEvents RibbonPageGroup6 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarApplicationOnMainApp As BarButtonItem
    Friend WithEvents RibbonPageGroup7 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarClient_In_AppicationService As BarButtonItem
    Friend WithEvents barRegclient As BarButtonItem
    Friend WithEvents RibbonPageGroup8 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents barRegis As BarButtonItem
End Class
