<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DatesForm
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDates = New DevExpress.XtraBars.Bar()
        Me.barReports = New DevExpress.XtraBars.Bar()
        Me.barStatus = New DevExpress.XtraBars.Bar()
        Me.barReportStatus = New DevExpress.XtraBars.Bar()
        Me.barPeriod = New DevExpress.XtraBars.BarSubItem()
        Me.barFromDay = New DevExpress.XtraBars.BarSubItem()
        Me.barReportPeriod = New DevExpress.XtraBars.BarSubItem()
        Me.barReportStart = New DevExpress.XtraBars.BarSubItem()
        Me.barReportNext = New DevExpress.XtraBars.BarButtonItem()
        Me.barRange = New DevExpress.XtraBars.BarStaticItem()
        Me.barReport = New DevExpress.XtraBars.BarStaticItem()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.DateControl1 = New BRILETEC.DateControl()
        Me.DateFinder1 = New BRILETEC.DateFinder()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BarManager1
        '
        Me.BarManager1.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.barDates, Me.barReports, Me.barStatus, Me.barReportStatus})
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.barPeriod, Me.barFromDay, Me.barReportPeriod, Me.barReportStart, Me.barReportNext, Me.barRange, Me.barReport})
        '
        'barDates
        '
        Me.barDates.BarName = "Date Control"
        Me.barDates.DockRow = 0
        Me.barDates.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.barDates.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.barPeriod), New DevExpress.XtraBars.LinkPersistInfo(Me.barFromDay)})
        Me.barDates.Text = "Date Control"
        '
        'barReports
        '
        Me.barReports.BarName = "Date Finder"
        Me.barReports.DockRow = 1
        Me.barReports.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.barReports.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.barReportPeriod), New DevExpress.XtraBars.LinkPersistInfo(Me.barReportStart), New DevExpress.XtraBars.LinkPersistInfo(Me.barReportNext)})
        Me.barReports.Text = "Date Finder"
        '
        'barStatus
        '
        Me.barStatus.BarName = "Status"
        Me.barStatus.DockStyle = DevExpress.XtraBars.BarDockStyle.Bottom
        Me.barStatus.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.barRange)})
        Me.barStatus.Text = "Status"
        '
        'barReportStatus
        '
        Me.barReportStatus.BarName = "Report"
        Me.barReportStatus.DockRow = 1
        Me.barReportStatus.DockStyle = DevExpress.XtraBars.BarDockStyle.Bottom
        Me.barReportStatus.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.barReport)})
        Me.barReportStatus.Text = "Report"
        '
        'menus and buttons
        '
        Me.barPeriod.Caption = "Period"
        Me.barFromDay.Caption = "Start Day"
        Me.barReportPeriod.Caption = "Report Period"
        Me.barReportStart.Caption = "Report Start"
        Me.barReportNext.Caption = "Next"
        Me.barRange.Caption = ""
        Me.barReport.Caption = ""
        '
        'barDockControlTop
        '
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Manager = Me.BarManager1
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Manager = Me.BarManager1
        '
        'DateControl1
        '
        Me.DateControl1.Dock = System.Windows.Forms.DockStyle.Left
        Me.DateControl1.Name = "DateControl1"
        Me.DateControl1.Size = New System.Drawing.Size(220, 288)
        '
        'DateFinder1
        '
        Me.DateFinder1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DateFinder1.Name = "DateFinder1"
        '
        'DatesForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(460, 380)
        Me.Controls.Add(Me.DateFinder1)
        Me.Controls.Add(Me.DateControl1)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Name = "DatesForm"
        Me.Text = "Date ranges"
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents barDates As DevExpress.XtraBars.Bar
    Friend WithEvents barReports As DevExpress.XtraBars.Bar
    Friend WithEvents barStatus As DevExpress.XtraBars.Bar
    Friend WithEvents barReportStatus As DevExpress.XtraBars.Bar
    Friend WithEvents barPeriod As DevExpress.XtraBars.BarSubItem
    Friend WithEvents barFromDay As DevExpress.XtraBars.BarSubItem
    Friend WithEvents barReportPeriod As DevExpress.XtraBars.BarSubItem
    Friend WithEvents barReportStart As DevExpress.XtraBars.BarSubItem
    Friend WithEvents barReportNext As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barRange As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents barReport As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents DateControl1 As BRILETEC.DateControl
    Friend WithEvents DateFinder1 As BRILETEC.DateFinder
End Class
