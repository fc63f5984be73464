Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCustomPowerSearch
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCustomPowerSearch))
        Me.btnDeleteCustomReport = New System.Windows.Forms.Button()
        Me.btnEditCustomReport = New System.Windows.Forms.Button()
        Me.btnRun = New System.Windows.Forms.Button()
        Me.btnViewDetails = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnNewCustomReport = New System.Windows.Forms.Button()
        Me.SavedSearchTabs = New System.Windows.Forms.TabControl()
        Me.BuiltinTab = New System.Windows.Forms.TabPage()
        Me.PermissionDetailsGroupBox = New System.Windows.Forms.GroupBox()
        Me.PermissionDetailsBox = New System.Windows.Forms.RichTextBox()
        Me.lvwTemplates = New System.Windows.Forms.ListView()
        Me.SavedReportsTab = New System.Windows.Forms.TabPage()
        Me.lvwCustomPSReports = New System.Windows.Forms.ListView()
        Me.DescriptionPanel = New System.Windows.Forms.Panel()
        Me.DescriptionPictureBox = New System.Windows.Forms.PictureBox()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.ActionsGroupBox = New System.Windows.Forms.GroupBox()
        Me.SavedSearchTabs.SuspendLayout()
        Me.BuiltinTab.SuspendLayout()
        Me.PermissionDetailsGroupBox.SuspendLayout()
        Me.SavedReportsTab.SuspendLayout()
        Me.DescriptionPanel.SuspendLayout()
        CType(Me.DescriptionPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ActionsGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnDeleteCustomReport
        '
        Me.btnDeleteCustomReport.BackColor = System.Drawing.SystemColors.Control
        Me.btnDeleteCustomReport.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnDeleteCustomReport.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDeleteCustomReport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnDeleteCustomReport.Location = New System.Drawing.Point(540, 11)
        Me.btnDeleteCustomReport.Name = "btnDeleteCustomReport"
        Me.btnDeleteCustomReport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnDeleteCustomReport.Size = New System.Drawing.Size(81, 23)
        Me.btnDeleteCustomReport.TabIndex = 13
        Me.btnDeleteCustomReport.Text = "&Delete"
        Me.btnDeleteCustomReport.UseVisualStyleBackColor = False
        '
        'btnEditCustomReport
        '
        Me.btnEditCustomReport.BackColor = System.Drawing.SystemColors.Control
        Me.btnEditCustomReport.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnEditCustomReport.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEditCustomReport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnEditCustomReport.Location = New System.Drawing.Point(455, 11)
        Me.btnEditCustomReport.Name = "btnEditCustomReport"
        Me.btnEditCustomReport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnEditCustomReport.Size = New System.Drawing.Size(81, 23)
        Me.btnEditCustomReport.TabIndex = 12
        Me.btnEditCustomReport.Text = "&Edit"
        Me.btnEditCustomReport.UseVisualStyleBackColor = False
        '
        'btnRun
        '
        Me.btnRun.BackColor = System.Drawing.SystemColors.Control
        Me.btnRun.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnRun.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRun.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnRun.Location = New System.Drawing.Point(285, 11)
        Me.btnRun.Name = "btnRun"
        Me.btnRun.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnRun.Size = New System.Drawing.Size(81, 23)
        Me.btnRun.TabIndex = 15
        Me.btnRun.Text = "&Run"
        Me.btnRun.UseVisualStyleBackColor = False
        '
        'btnViewDetails
        '
        Me.btnViewDetails.BackColor = System.Drawing.SystemColors.Control
        Me.btnViewDetails.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnViewDetails.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnViewDetails.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnViewDetails.Location = New System.Drawing.Point(370, 11)
        Me.btnViewDetails.Name = "btnViewDetails"
        Me.btnViewDetails.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnViewDetails.Size = New System.Drawing.Size(81, 23)
        Me.btnViewDetails.TabIndex = 14
        Me.btnViewDetails.Text = "&View Details"
        Me.btnViewDetails.UseVisualStyleBackColor = False
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.SystemColors.Control
        Me.btnClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnClose.Location = New System.Drawing.Point(540, 41)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnClose.Size = New System.Drawing.Size(81, 23)
        Me.btnClose.TabIndex = 17
        Me.btnClose.Text = "C&lose"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'btnNewCustomReport
        '
        Me.btnNewCustomReport.BackColor = System.Drawing.SystemColors.Control
        Me.btnNewCustomReport.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnNewCustomReport.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNewCustomReport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnNewCustomReport.Location = New System.Drawing.Point(6, 11)
        Me.btnNewCustomReport.Name = "btnNewCustomReport"
        Me.btnNewCustomReport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnNewCustomReport.Size = New System.Drawing.Size(81, 23)
        Me.btnNewCustomReport.TabIndex = 11
        Me.btnNewCustomReport.Text = "Ne&w "
        Me.btnNewCustomReport.UseVisualStyleBackColor = False
        '
        'SavedSearchTabs
        '
        Me.SavedSearchTabs.Controls.Add(Me.BuiltinTab)
        Me.SavedSearchTabs.Controls.Add(Me.SavedReportsTab)
        Me.SavedSearchTabs.Location = New System.Drawing.Point(9, 72)
        Me.SavedSearchTabs.Name = "tbctrlSavedPowerSearch"
        Me.SavedSearchTabs.SelectedIndex = 0
        Me.SavedSearchTabs.Size = New System.Drawing.Size(630, 240)
        Me.SavedSearchTabs.TabIndex = 28
        '
        'BuiltinTab
        '
        Me.BuiltinTab.Controls.Add(Me.PermissionDetailsGroupBox)
        Me.BuiltinTab.Controls.Add(Me.lvwTemplates)
        Me.BuiltinTab.Location = New System.Drawing.Point(4, 22)
        Me.BuiltinTab.Name = "tbpgBuiltin"
        Me.BuiltinTab.Padding = New System.Windows.Forms.Padding(3)
        Me.BuiltinTab.Size = New System.Drawing.Size(622, 214)
        Me.BuiltinTab.TabIndex = 0
        Me.BuiltinTab.Text = "Built-in Templates"
        Me.BuiltinTab.UseVisualStyleBackColor = True
        '
        'PermissionDetailsGroupBox
        '
        Me.PermissionDetailsGroupBox.BackColor = System.Drawing.SystemColors.Control
        Me.PermissionDetailsGroupBox.Controls.Add(Me.PermissionDetailsBox)
        Me.PermissionDetailsGroupBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PermissionDetailsGroupBox.Location = New System.Drawing.Point(439, 3)
        Me.PermissionDetailsGroupBox.Name = "fraReportDetails"
        Me.PermissionDetailsGroupBox.Size = New System.Drawing.Size(177, 208)
        Me.PermissionDetailsGroupBox.TabIndex = 18
        Me.PermissionDetailsGroupBox.TabStop = False
        Me.PermissionDetailsGroupBox.Text = "Permission Details"
        '
        'PermissionDetailsBox
        '
        Me.PermissionDetailsBox.BackColor = System.Drawing.SystemColors.Control
        Me.PermissionDetailsBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.PermissionDetailsBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PermissionDetailsBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PermissionDetailsBox.Location = New System.Drawing.Point(3, 17)
        Me.PermissionDetailsBox.Name = "rtxtBPSPermissionDetails"
        Me.PermissionDetailsBox.ReadOnly = True
        Me.PermissionDetailsBox.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.PermissionDetailsBox.Size = New System.Drawing.Size(171, 188)
        Me.PermissionDetailsBox.TabIndex = 1
        Me.PermissionDetailsBox.Text = "             [No details availalble]"
        '
        'lvwTemplates
        '
        Me.lvwTemplates.BackColor = System.Drawing.SystemColors.Window
        Me.lvwTemplates.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwTemplates.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwTemplates.FullRowSelect = True
        Me.lvwTemplates.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvwTemplates.HideSelection = False
        Me.lvwTemplates.Location = New System.Drawing.Point(3, 3)
        Me.lvwTemplates.MultiSelect = False
        Me.lvwTemplates.Name = "lvwTemplates"
        Me.lvwTemplates.Size = New System.Drawing.Size(431, 208)
        Me.lvwTemplates.TabIndex = 17
        Me.lvwTemplates.UseCompatibleStateImageBehavior = False
        Me.lvwTemplates.View = System.Windows.Forms.View.Details
        '
        'SavedReportsTab
        '
        Me.SavedReportsTab.Controls.Add(Me.lvwCustomPSReports)
        Me.SavedReportsTab.Location = New System.Drawing.Point(4, 22)
        Me.SavedReportsTab.Name = "tbpgSavedReports"
        Me.SavedReportsTab.Padding = New System.Windows.Forms.Padding(3)
        Me.SavedReportsTab.Size = New System.Drawing.Size(622, 214)
        Me.SavedReportsTab.TabIndex = 1
        Me.SavedReportsTab.Text = "Saved Reports"
        Me.SavedReportsTab.UseVisualStyleBackColor = True
        '
        'lvwCustomPSReports
        '
        Me.lvwCustomPSReports.BackColor = System.Drawing.SystemColors.Window
        Me.lvwCustomPSReports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwCustomPSReports.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwCustomPSReports.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwCustomPSReports.FullRowSelect = True
        Me.lvwCustomPSReports.HideSelection = False
        Me.lvwCustomPSReports.Location = New System.Drawing.Point(3, 3)
        Me.lvwCustomPSReports.MultiSelect = False
        Me.lvwCustomPSReports.Name = "lvwCustomPSReports"
        Me.lvwCustomPSReports.Size = New System.Drawing.Size(616, 208)
        Me.lvwCustomPSReports.TabIndex = 16
        Me.lvwCustomPSReports.UseCompatibleStateImageBehavior = False
        Me.lvwCustomPSReports.View = System.Windows.Forms.View.Details
        '
        'DescriptionPanel
        '
        Me.DescriptionPanel.BackColor = System.Drawing.SystemColors.Window
        Me.DescriptionPanel.Controls.Add(Me.DescriptionPictureBox)
        Me.DescriptionPanel.Controls.Add(Me.lblDescription)
        Me.DescriptionPanel.Location = New System.Drawing.Point(9, 5)
        Me.DescriptionPanel.Name = "pnlDescription"
        Me.DescriptionPanel.Size = New System.Drawing.Size(630, 63)
        Me.DescriptionPanel.TabIndex = 28
        '
        'DescriptionPictureBox
        '
        Me.DescriptionPictureBox.BackColor = System.Drawing.SystemColors.Window
        Me.DescriptionPictureBox.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.DescriptionPictureBox.InitialImage = Nothing
        Me.DescriptionPictureBox.Location = New System.Drawing.Point(572, 7)
        Me.DescriptionPictureBox.Name = "PictureBox1"
        Me.DescriptionPictureBox.Size = New System.Drawing.Size(52, 48)
        Me.DescriptionPictureBox.TabIndex = 15
        Me.DescriptionPictureBox.TabStop = False
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.SystemColors.Window
        Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDescription.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblDescription.Location = New System.Drawing.Point(5, 5)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(563, 53)
        Me.lblDescription.TabIndex = 14
        '
        'ActionsGroupBox
        '
        Me.ActionsGroupBox.Controls.Add(Me.btnClose)
        Me.ActionsGroupBox.Controls.Add(Me.btnDeleteCustomReport)
        Me.ActionsGroupBox.Controls.Add(Me.btnEditCustomReport)
        Me.ActionsGroupBox.Controls.Add(Me.btnNewCustomReport)
        Me.ActionsGroupBox.Controls.Add(Me.btnRun)
        Me.ActionsGroupBox.Controls.Add(Me.btnViewDetails)
        Me.ActionsGroupBox.Location = New System.Drawing.Point(9, 314)
        Me.ActionsGroupBox.Name = "GroupBox1"
        Me.ActionsGroupBox.Size = New System.Drawing.Size(626, 69)
        Me.ActionsGroupBox.TabIndex = 29
        Me.ActionsGroupBox.TabStop = False
        '
        'frmCustomPowerSearch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(641, 388)
        Me.Controls.Add(Me.ActionsGroupBox)
        Me.Controls.Add(Me.DescriptionPanel)
        Me.Controls.Add(Me.SavedSearchTabs)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCustomPowerSearch"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Power Search Manager"
        Me.SavedSearchTabs.ResumeLayout(False)
        Me.BuiltinTab.ResumeLayout(False)
        Me.PermissionDetailsGroupBox.ResumeLayout(False)
        Me.SavedReportsTab.ResumeLayout(False)
        Me.DescriptionPanel.ResumeLayout(False)
        CType(Me.DescriptionPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ActionsGroupBox.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents btnDeleteCustomReport As System.Windows.Forms.Button
    Public WithEvents btnClose As System.Windows.Forms.Button
    Public WithEvents btnEditCustomReport As System.Windows.Forms.Button
    Public WithEvents btnNewCustomReport As System.Windows.Forms.Button
    Public WithEvents btnRun As System.Windows.Forms.Button
    Public WithEvents btnViewDetails As System.Windows.Forms.Button
    Friend WithEvents SavedSearchTabs As System.Windows.Forms.TabControl
    Friend WithEvents BuiltinTab As System.Windows.Forms.TabPage
    Friend WithEvents SavedReportsTab As System.Windows.Forms.TabPage
    Friend WithEvents DescriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents DescriptionPictureBox As System.Windows.Forms.PictureBox
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents ActionsGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents lvwCustomPSReports As System.Windows.Forms.ListView
    Public WithEvents lvwTemplates As System.Windows.Forms.ListView
    Friend WithEvents PermissionDetailsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents PermissionDetailsBox As System.Windows.Forms.RichTextBox
End Class
End Namespace
