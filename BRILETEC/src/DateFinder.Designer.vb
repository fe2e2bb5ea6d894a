<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DateFinder
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.StartTimeTimeEdit = New DevExpress.XtraEditors.TimeEdit()
        Me.DataLayoutControl1 = New DevExpress.XtraDataLayout.DataLayoutControl()
        Me.StartDateDateEdit = New DevExpress.XtraEditors.DateEdit()
        Me.EndDateDateEdit = New DevExpress.XtraEditors.DateEdit()
        Me.EndTimeTimeEdit = New DevExpress.XtraEditors.TimeEdit()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlGroup2 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ItemForStartDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ItemForEndDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.SimpleSeparator1 = New DevExpress.XtraLayout.SimpleSeparator()
        Me.ItemForStartTime = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ItemForEndTime = New DevExpress.XtraLayout.LayoutControlItem()
        Me.SimpleSeparator2 = New DevExpress.XtraLayout.SimpleSeparator()
        Me.ReportDatesBindingSource = New System.Windows.Forms.BindingSource()
        CType(Me.StartTimeTimeEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataLayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DataLayoutControl1.SuspendLayout()
        CType(Me.StartDateDateEdit.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StartDateDateEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EndDateDateEdit.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EndDateDateEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EndTimeTimeEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForStartDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForEndDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SimpleSeparator1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForStartTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemForEndTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SimpleSeparator2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDatesBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StartTimeTimeEdit
        '
        Me.StartTimeTimeEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.ReportDatesBindingSource, "ReportStartTime", True))
        Me.StartTimeTimeEdit.EditValue = Nothing
        Me.StartTimeTimeEdit.Location = New System.Drawing.Point(83, 92)
        Me.StartTimeTimeEdit.Name = "StartTimeTimeEdit"
        Me.StartTimeTimeEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.StartTimeTimeEdit.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Default
        Me.StartTimeTimeEdit.Properties.TimeEditStyle = DevExpress.XtraEditors.Repository.TimeEditStyle.TouchUI
        Me.StartTimeTimeEdit.Size = New System.Drawing.Size(89, 20)
        Me.StartTimeTimeEdit.StyleController = Me.DataLayoutControl1
        Me.StartTimeTimeEdit.TabIndex = 5
        '
        'DataLayoutControl1
        '
        Me.DataLayoutControl1.Controls.Add(Me.StartDateDateEdit)
        Me.DataLayoutControl1.Controls.Add(Me.EndDateDateEdit)
        Me.DataLayoutControl1.Controls.Add(Me.EndTimeTimeEdit)
        Me.DataLayoutControl1.Controls.Add(Me.StartTimeTimeEdit)
        Me.DataLayoutControl1.DataSource = Me.ReportDatesBindingSource
        Me.DataLayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataLayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.DataLayoutControl1.Name = "DataLayoutControl1"
        Me.DataLayoutControl1.OptionsCustomizationForm.DesignTimeCustomizationFormPositionAndSize = New System.Drawing.Rectangle(686, 237, 595, 400)
        Me.DataLayoutControl1.OptionsView.UseDefaultDragAndDropRendering = False
        Me.DataLayoutControl1.Root = Me.LayoutControlGroup1
        Me.DataLayoutControl1.Size = New System.Drawing.Size(202, 288)
        Me.DataLayoutControl1.TabIndex = 0
        Me.DataLayoutControl1.Text = "DataLayoutControl1"
        '
        'StartDateDateEdit
        '
        Me.StartDateDateEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.ReportDatesBindingSource, "ReportStartDate", True))
        Me.StartDateDateEdit.EditValue = Nothing
        Me.StartDateDateEdit.Location = New System.Drawing.Point(83, 30)
        Me.StartDateDateEdit.Name = "StartDateDateEdit"
        Me.StartDateDateEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.StartDateDateEdit.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.StartDateDateEdit.Size = New System.Drawing.Size(89, 20)
        Me.StartDateDateEdit.StyleController = Me.DataLayoutControl1
        Me.StartDateDateEdit.TabIndex = 4
        '
        'EndDateDateEdit
        '
        Me.EndDateDateEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.ReportDatesBindingSource, "ReportEndDate", True))
        Me.EndDateDateEdit.EditValue = Nothing
        Me.EndDateDateEdit.Location = New System.Drawing.Point(83, 154)
        Me.EndDateDateEdit.Name = "EndDateDateEdit"
        Me.EndDateDateEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.EndDateDateEdit.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.EndDateDateEdit.Size = New System.Drawing.Size(89, 20)
        Me.EndDateDateEdit.StyleController = Me.DataLayoutControl1
        Me.EndDateDateEdit.TabIndex = 6
        '
        'EndTimeTimeEdit
        '
        Me.EndTimeTimeEdit.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.ReportDatesBindingSource, "ReportEndTime", True))
        Me.EndTimeTimeEdit.EditValue = Nothing
        Me.EndTimeTimeEdit.Location = New System.Drawing.Point(83, 214)
        Me.EndTimeTimeEdit.Name = "EndTimeTimeEdit"
        Me.EndTimeTimeEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.EndTimeTimeEdit.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Default
        Me.EndTimeTimeEdit.Properties.TimeEditStyle = DevExpress.XtraEditors.Repository.TimeEditStyle.TouchUI
        Me.EndTimeTimeEdit.Size = New System.Drawing.Size(89, 20)
        Me.EndTimeTimeEdit.StyleController = Me.DataLayoutControl1
        Me.EndTimeTimeEdit.TabIndex = 7
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.CustomizationFormText = "LayoutControlGroup1"
        Me.LayoutControlGroup1.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.LayoutControlGroup1.GroupBordersVisible = False
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlGroup2})
        Me.LayoutControlGroup1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup1.Name = "Root"
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(202, 288)
        Me.LayoutControlGroup1.TextVisible = False
        '
        'LayoutControlGroup2
        '
        Me.LayoutControlGroup2.AllowDrawBackground = False
        Me.LayoutControlGroup2.CustomizationFormText = "autoGeneratedGroup0"
        Me.LayoutControlGroup2.GroupBordersVisible = False
        Me.LayoutControlGroup2.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ItemForStartDate, Me.ItemForEndDate, Me.SimpleSeparator1, Me.ItemForStartTime, Me.ItemForEndTime, Me.SimpleSeparator2})
        Me.LayoutControlGroup2.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup2.Name = "autoGeneratedGroup0"
        Me.LayoutControlGroup2.Size = New System.Drawing.Size(182, 268)
        '
        'ItemForStartDate
        '
        Me.ItemForStartDate.Control = Me.StartDateDateEdit
        Me.ItemForStartDate.CustomizationFormText = "Start Date"
        Me.ItemForStartDate.Location = New System.Drawing.Point(0, 0)
        Me.ItemForStartDate.Name = "ItemForStartDate"
        Me.ItemForStartDate.Padding = New DevExpress.XtraLayout.Utils.Padding(20, 20, 20, 20)
        Me.ItemForStartDate.Size = New System.Drawing.Size(182, 60)
        Me.ItemForStartDate.Text = "Start Date"
        Me.ItemForStartDate.TextSize = New System.Drawing.Size(50, 13)
        '
        'ItemForEndDate
        '
        Me.ItemForEndDate.Control = Me.EndDateDateEdit
        Me.ItemForEndDate.CustomizationFormText = "End Date"
        Me.ItemForEndDate.Location = New System.Drawing.Point(0, 124)
        Me.ItemForEndDate.Name = "ItemForEndDate"
        Me.ItemForEndDate.Padding = New DevExpress.XtraLayout.Utils.Padding(20, 20, 20, 20)
        Me.ItemForEndDate.Size = New System.Drawing.Size(182, 60)
        Me.ItemForEndDate.Text = "End Date"
        Me.ItemForEndDate.TextSize = New System.Drawing.Size(50, 13)
        '
        'SimpleSeparator1
        '
        Me.SimpleSeparator1.AllowHotTrack = False
        Me.SimpleSeparator1.Location = New System.Drawing.Point(0, 60)
        Me.SimpleSeparator1.Name = "SimpleSeparator1"
        Me.SimpleSeparator1.Size = New System.Drawing.Size(182, 2)
        '
        'ItemForStartTime
        '
        Me.ItemForStartTime.Control = Me.StartTimeTimeEdit
        Me.ItemForStartTime.CustomizationFormText = "Start Time"
        Me.ItemForStartTime.Location = New System.Drawing.Point(0, 62)
        Me.ItemForStartTime.Name = "ItemForStartTime"
        Me.ItemForStartTime.Padding = New DevExpress.XtraLayout.Utils.Padding(20, 20, 20, 20)
        Me.ItemForStartTime.Size = New System.Drawing.Size(182, 60)
        Me.ItemForStartTime.Text = "Start Time"
        Me.ItemForStartTime.TextSize = New System.Drawing.Size(50, 13)
        '
        'ItemForEndTime
        '
        Me.ItemForEndTime.Control = Me.EndTimeTimeEdit
        Me.ItemForEndTime.CustomizationFormText = "End Time"
        Me.ItemForEndTime.Location = New System.Drawing.Point(0, 184)
        Me.ItemForEndTime.Name = "ItemForEndTime"
        Me.ItemForEndTime.Padding = New DevExpress.XtraLayout.Utils.Padding(20, 20, 20, 20)
        Me.ItemForEndTime.Size = New System.Drawing.Size(182, 84)
        Me.ItemForEndTime.Text = "End Time"
        Me.ItemForEndTime.TextSize = New System.Drawing.Size(50, 13)
        '
        'SimpleSeparator2
        '
        Me.SimpleSeparator2.AllowHotTrack = False
        Me.SimpleSeparator2.Location = New System.Drawing.Point(0, 122)
        Me.SimpleSeparator2.Name = "SimpleSeparator2"
        Me.SimpleSeparator2.Size = New System.Drawing.Size(182, 2)
        '
        'ReportDatesBindingSource
        '
        Me.ReportDatesBindingSource.DataSource = GetType(CodeEx.DateTimes.ReportDates)
        '
        'DateFinder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.DataLayoutControl1)
        Me.Name = "DateFinder"
        Me.Size = New System.Drawing.Size(202, 288)
        CType(Me.StartTimeTimeEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataLayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DataLayoutControl1.ResumeLayout(False)
        CType(Me.StartDateDateEdit.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StartDateDateEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EndDateDateEdit.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EndDateDateEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EndTimeTimeEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForStartDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForEndDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SimpleSeparator1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForStartTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemForEndTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SimpleSeparator2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDatesBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ReportDatesBindingSource As BindingSource
    Friend WithEvents StartTimeTimeEdit As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents StartDateDateEdit As DevExpress.XtraEditors.DateEdit
    Friend WithEvents EndDateDateEdit As DevExpress.XtraEditors.DateEdit
    Friend WithEvents EndTimeTimeEdit As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup2 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ItemForStartDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ItemForEndDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents SimpleSeparator1 As DevExpress.XtraLayout.SimpleSeparator
    Friend WithEvents ItemForEndTime As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ItemForStartTime As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents SimpleSeparator2 As DevExpress.XtraLayout.SimpleSeparator
    Public WithEvents DataLayoutControl1 As DevExpress.XtraDataLayout.DataLayoutControl
End Class
