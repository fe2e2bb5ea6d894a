<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProgress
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
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.lbPercent = New System.Windows.Forms.Label()
        Me.lbfileName = New System.Windows.Forms.Label()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.SidePanel1 = New DevExpress.XtraEditors.SidePanel()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.SidePanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(60, 47)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(797, 44)
        Me.ProgressBar1.TabIndex = 0
        '
        'lbPercent
        '
        Me.lbPercent.AutoSize = True
        Me.lbPercent.Location = New System.Drawing.Point(57, 21)
        Me.lbPercent.Name = "lbPercent"
        Me.lbPercent.Size = New System.Drawing.Size(121, 13)
        Me.lbPercent.TabIndex = 3
        Me.lbPercent.Text = "Uploading 0 % complete"
        '
        'lbfileName
        '
        Me.lbfileName.AutoSize = True
        Me.lbfileName.Location = New System.Drawing.Point(57, 115)
        Me.lbfileName.Name = "lbfileName"
        Me.lbfileName.Size = New System.Drawing.Size(54, 13)
        Me.lbfileName.TabIndex = 4
        Me.lbfileName.Text = "File Name"
        '
        'ListBox1
        '
        Me.ListBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.Location = New System.Drawing.Point(0, 153)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(902, 656)
        Me.ListBox1.TabIndex = 5
        '
        'SidePanel1
        '
        Me.SidePanel1.Controls.Add(Me.lbPercent)
        Me.SidePanel1.Controls.Add(Me.ProgressBar1)
        Me.SidePanel1.Controls.Add(Me.lbfileName)
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanel1.Location = New System.Drawing.Point(0, 0)
        Me.SidePanel1.Name = "SidePanel1"
        Me.SidePanel1.Size = New System.Drawing.Size(902, 153)
        Me.SidePanel1.TabIndex = 6
        Me.SidePanel1.Text = "SidePanel1"
        '
        'frmProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(902, 809)
        Me.ControlBox = False
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.SidePanel1)
        Me.Name = "frmProgress"
        Me.Text = "Software Upgrader"
        Me.SidePanel1.ResumeLayout(False)
        Me.SidePanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lbPercent As System.Windows.Forms.Label
    Friend WithEvents lbfileName As System.Windows.Forms.Label
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents SidePanel1 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
End Class
