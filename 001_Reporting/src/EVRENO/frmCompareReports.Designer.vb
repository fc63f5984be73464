Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCompareReports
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCompareReports))
        Me.ReportInfoPanel = New System.Windows.Forms.TableLayoutPanel
        Me.lblReportStatus = New System.Windows.Forms.Label
        Me.lblReportTimeStamp = New System.Windows.Forms.Label
        Me.ObjectCountLabel = New System.Windows.Forms.Label
        Me.RightPane = New System.Windows.Forms.Panel
        Me.grdReportData = New System.Windows.Forms.DataGridView
        Me.tabReportTabs1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.fraDescriptionPanel = New System.Windows.Forms.Panel
        Me.fraTools = New System.Windows.Forms.Panel
        Me.NewCompareButton = New System.Windows.Forms.Button
        Me.txtServerName = New System.Windows.Forms.TextBox
        Me.txtReportName = New System.Windows.Forms.TextBox
        Me.lblCompareReport = New System.Windows.Forms.Label
        Me.lblBaseReport = New System.Windows.Forms.Label
        Me.lblDescription = New System.Windows.Forms.Label
        Me.ControlsPanel = New System.Windows.Forms.Panel
        Me.FindDataButton = New System.Windows.Forms.ToolStripButton
        Me.Refreshdata = New System.Windows.Forms.ToolStripButton
        Me.Email = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.FindValueTextBox = New System.Windows.Forms.ToolStripTextBox
        Me.SeparatorTop = New System.Windows.Forms.GroupBox
        Me.Export = New System.Windows.Forms.ToolStripButton
        Me.FindLabel = New System.Windows.Forms.ToolStripLabel
        Me.ReportToolStrip = New System.Windows.Forms.ToolStrip
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.ReportInfoPanel.SuspendLayout()
        Me.RightPane.SuspendLayout()
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabReportTabs1.SuspendLayout()
        Me.fraDescriptionPanel.SuspendLayout()
        Me.fraTools.SuspendLayout()
        Me.ControlsPanel.SuspendLayout()
        Me.ReportToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'ReportInfoPanel
        '
        Me.ReportInfoPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReportInfoPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Inset]
        Me.ReportInfoPanel.ColumnCount = 3
        Me.ReportInfoPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 233.0!))
        Me.ReportInfoPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 167.0!))
        Me.ReportInfoPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.ReportInfoPanel.Controls.Add(Me.lblReportStatus, 1, 0)
        Me.ReportInfoPanel.Controls.Add(Me.lblReportTimeStamp, 0, 0)
        Me.ReportInfoPanel.Controls.Add(Me.ObjectCountLabel, 2, 0)
        Me.ReportInfoPanel.Location = New System.Drawing.Point(9, 85)
        Me.ReportInfoPanel.Name = "fraReportInfoDisplayPanel"
        Me.ReportInfoPanel.RowCount = 1
        Me.ReportInfoPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportInfoPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 17.0!))
        Me.ReportInfoPanel.Size = New System.Drawing.Size(847, 19)
        Me.ReportInfoPanel.TabIndex = 1
        '
        'lblReportStatus
        '
        Me.lblReportStatus.BackColor = System.Drawing.SystemColors.Info
        Me.lblReportStatus.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblReportStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblReportStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportStatus.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblReportStatus.Location = New System.Drawing.Point(240, 2)
        Me.lblReportStatus.Name = "lblReportStatus"
        Me.lblReportStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblReportStatus.Size = New System.Drawing.Size(161, 15)
        Me.lblReportStatus.TabIndex = 1
        Me.lblReportStatus.Text = "Label2"
        '
        'lblReportTimeStamp
        '
        Me.lblReportTimeStamp.BackColor = System.Drawing.SystemColors.Info
        Me.lblReportTimeStamp.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblReportTimeStamp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblReportTimeStamp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportTimeStamp.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblReportTimeStamp.Location = New System.Drawing.Point(5, 2)
        Me.lblReportTimeStamp.Name = "lblReportTimeStamp"
        Me.lblReportTimeStamp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblReportTimeStamp.Size = New System.Drawing.Size(227, 15)
        Me.lblReportTimeStamp.TabIndex = 0
        Me.lblReportTimeStamp.Text = "Label1"
        '
        'ObjectCountLabel
        '
        Me.ObjectCountLabel.AutoSize = True
        Me.ObjectCountLabel.BackColor = System.Drawing.SystemColors.Info
        Me.ObjectCountLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ObjectCountLabel.Location = New System.Drawing.Point(409, 2)
        Me.ObjectCountLabel.Name = "lblObjectCount"
        Me.ObjectCountLabel.Size = New System.Drawing.Size(433, 15)
        Me.ObjectCountLabel.TabIndex = 2
        '
        'RightPane
        '
        Me.RightPane.AutoScroll = True
        Me.RightPane.Controls.Add(Me.grdReportData)
        Me.RightPane.Controls.Add(Me.ReportInfoPanel)
        Me.RightPane.Controls.Add(Me.tabReportTabs1)
        Me.RightPane.Controls.Add(Me.fraDescriptionPanel)
        Me.RightPane.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RightPane.Location = New System.Drawing.Point(0, 0)
        Me.RightPane.Name = "RightPane"
        Me.RightPane.Size = New System.Drawing.Size(864, 435)
        Me.RightPane.TabIndex = 1
        '
        'grdReportData
        '
        Me.grdReportData.AllowUserToAddRows = False
        Me.grdReportData.AllowUserToDeleteRows = False
        Me.grdReportData.AllowUserToResizeRows = False
        Me.grdReportData.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdReportData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdReportData.Location = New System.Drawing.Point(9, 105)
        Me.grdReportData.MultiSelect = False
        Me.grdReportData.Name = "grdReportData"
        Me.grdReportData.ReadOnly = True
        Me.grdReportData.RowHeadersVisible = False
        Me.grdReportData.Size = New System.Drawing.Size(847, 318)
        Me.grdReportData.TabIndex = 2
        '
        'tabReportTabs1
        '
        Me.tabReportTabs1.AllowDrop = True
        Me.tabReportTabs1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabReportTabs1.Controls.Add(Me.TabPage1)
        Me.tabReportTabs1.Controls.Add(Me.TabPage2)
        Me.tabReportTabs1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabReportTabs1.Location = New System.Drawing.Point(3, 61)
        Me.tabReportTabs1.Name = "tabReportTabs1"
        Me.tabReportTabs1.SelectedIndex = 0
        Me.tabReportTabs1.Size = New System.Drawing.Size(858, 369)
        Me.tabReportTabs1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(850, 343)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(850, 343)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'fraDescriptionPanel
        '
        Me.fraDescriptionPanel.Controls.Add(Me.fraTools)
        Me.fraDescriptionPanel.Controls.Add(Me.lblDescription)
        Me.fraDescriptionPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraDescriptionPanel.Location = New System.Drawing.Point(0, 0)
        Me.fraDescriptionPanel.Name = "fraDescriptionPanel"
        Me.fraDescriptionPanel.Size = New System.Drawing.Size(864, 435)
        Me.fraDescriptionPanel.TabIndex = 4
        '
        'fraTools
        '
        Me.fraTools.BackColor = System.Drawing.SystemColors.Control
        Me.fraTools.Controls.Add(Me.NewCompareButton)
        Me.fraTools.Controls.Add(Me.txtServerName)
        Me.fraTools.Controls.Add(Me.txtReportName)
        Me.fraTools.Controls.Add(Me.lblCompareReport)
        Me.fraTools.Controls.Add(Me.lblBaseReport)
        Me.fraTools.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraTools.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraTools.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraTools.Location = New System.Drawing.Point(3, 3)
        Me.fraTools.Name = "fraTools"
        Me.fraTools.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraTools.Size = New System.Drawing.Size(858, 52)
        Me.fraTools.TabIndex = 30
        '
        'NewCompareButton
        '
        Me.NewCompareButton.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NewCompareButton.Location = New System.Drawing.Point(451, 4)
        Me.NewCompareButton.Name = "btnNewCompare"
        Me.NewCompareButton.Size = New System.Drawing.Size(26, 22)
        Me.NewCompareButton.TabIndex = 7
        Me.NewCompareButton.Text = "..."
        Me.NewCompareButton.UseVisualStyleBackColor = True
        '
        'txtServerName
        '
        Me.txtServerName.AcceptsReturn = True
        Me.txtServerName.BackColor = System.Drawing.SystemColors.Control
        Me.txtServerName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtServerName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtServerName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtServerName.Location = New System.Drawing.Point(115, 30)
        Me.txtServerName.MaxLength = 0
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.ReadOnly = True
        Me.txtServerName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtServerName.Size = New System.Drawing.Size(330, 20)
        Me.txtServerName.TabIndex = 6
        '
        'txtReportName
        '
        Me.txtReportName.AcceptsReturn = True
        Me.txtReportName.BackColor = System.Drawing.SystemColors.Control
        Me.txtReportName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtReportName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtReportName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtReportName.Location = New System.Drawing.Point(115, 4)
        Me.txtReportName.MaxLength = 0
        Me.txtReportName.Name = "txtReportName"
        Me.txtReportName.ReadOnly = True
        Me.txtReportName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtReportName.Size = New System.Drawing.Size(330, 20)
        Me.txtReportName.TabIndex = 1
        '
        'lblCompareReport
        '
        Me.lblCompareReport.AutoSize = True
        Me.lblCompareReport.BackColor = System.Drawing.SystemColors.Control
        Me.lblCompareReport.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCompareReport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCompareReport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCompareReport.Location = New System.Drawing.Point(4, 35)
        Me.lblCompareReport.Name = "lblCompareReport"
        Me.lblCompareReport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCompareReport.Size = New System.Drawing.Size(110, 13)
        Me.lblCompareReport.TabIndex = 5
        Me.lblCompareReport.Text = "Compared Report:"
        '
        'lblBaseReport
        '
        Me.lblBaseReport.BackColor = System.Drawing.SystemColors.Control
        Me.lblBaseReport.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBaseReport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBaseReport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBaseReport.Location = New System.Drawing.Point(4, 7)
        Me.lblBaseReport.Name = "lblBaseReport"
        Me.lblBaseReport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBaseReport.Size = New System.Drawing.Size(109, 13)
        Me.lblBaseReport.TabIndex = 0
        Me.lblBaseReport.Text = "Base Report: "
        '
        'lblDescription
        '
        Me.lblDescription.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDescription.BackColor = System.Drawing.SystemColors.Control
        Me.lblDescription.Location = New System.Drawing.Point(3, 135)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(854, 295)
        Me.lblDescription.TabIndex = 0
        Me.lblDescription.Text = "There are no items to show in this view. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Select a domain by clicking 'Select...' " & _
            "button and select any of the child objects under the 'AD Summary'."
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ControlsPanel
        '
        Me.ControlsPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ControlsPanel.AutoScroll = True
        Me.ControlsPanel.BackColor = System.Drawing.SystemColors.Control
        Me.ControlsPanel.Controls.Add(Me.RightPane)
        Me.ControlsPanel.Location = New System.Drawing.Point(0, 35)
        Me.ControlsPanel.Name = "ControlsPanel"
        Me.ControlsPanel.Size = New System.Drawing.Size(864, 435)
        Me.ControlsPanel.TabIndex = 39
        '
        'FindDataButton
        '
        Me.FindDataButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FindDataButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FindDataButton.Image = CType(resources.GetObject("FindData.Image"), System.Drawing.Image)
        Me.FindDataButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.FindDataButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FindDataButton.Name = "FindData"
        Me.FindDataButton.Size = New System.Drawing.Size(25, 25)
        '
        'Refreshdata
        '
        Me.Refreshdata.BackColor = System.Drawing.SystemColors.Control
        Me.Refreshdata.ForeColor = System.Drawing.Color.Red
        Me.Refreshdata.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Refreshdata.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Refreshdata.Name = "Refreshdata"
        Me.Refreshdata.Size = New System.Drawing.Size(50, 25)
        Me.Refreshdata.Text = "Refresh"
        Me.Refreshdata.ToolTipText = "Refresh"
        '
        'Email
        '
        Me.Email.BackColor = System.Drawing.SystemColors.Control
        Me.Email.ForeColor = System.Drawing.Color.Red
        Me.Email.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Email.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Email.Name = "Email"
        Me.Email.Size = New System.Drawing.Size(45, 25)
        Me.Email.Text = "E-mail"
        Me.Email.ToolTipText = "E-mail"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 28)
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "_tbrReport_Button6"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 28)
        '
        'FindValueTextBox
        '
        Me.FindValueTextBox.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FindValueTextBox.Name = "tbrFindValue"
        Me.FindValueTextBox.Size = New System.Drawing.Size(100, 28)
        '
        'SeparatorTop
        '
        Me.SeparatorTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SeparatorTop.Location = New System.Drawing.Point(0, 28)
        Me.SeparatorTop.Name = "SepTop"
        Me.SeparatorTop.Size = New System.Drawing.Size(864, 3)
        Me.SeparatorTop.TabIndex = 40
        Me.SeparatorTop.TabStop = False
        '
        'Export
        '
        Me.Export.BackColor = System.Drawing.SystemColors.Control
        Me.Export.ForeColor = System.Drawing.Color.Red
        Me.Export.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Export.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Export.Name = "Export"
        Me.Export.Size = New System.Drawing.Size(44, 25)
        Me.Export.Text = "Export"
        Me.Export.ToolTipText = "Export"
        '
        'FindLabel
        '
        Me.FindLabel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FindLabel.Name = "tbrFindLabel"
        Me.FindLabel.Size = New System.Drawing.Size(30, 25)
        Me.FindLabel.Text = "Find"
        '
        'ReportToolStrip
        '
        Me.ReportToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ReportToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Export, Me.ToolStripSeparator1, Me.Refreshdata, Me.ToolStripSeparator2, Me.Email, Me.FindDataButton, Me.FindValueTextBox, Me.FindLabel, Me.ToolStripSeparator6})
        Me.ReportToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ReportToolStrip.Name = "tbrCompareReports"
        Me.ReportToolStrip.Size = New System.Drawing.Size(864, 28)
        Me.ReportToolStrip.TabIndex = 38
        Me.ReportToolStrip.Text = "ToolStrip1"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 28)
        '
        'frmCompareReports
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(864, 472)
        Me.Controls.Add(Me.ControlsPanel)
        Me.Controls.Add(Me.SeparatorTop)
        Me.Controls.Add(Me.ReportToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCompareReports"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmCompareReports"
        Me.ReportInfoPanel.ResumeLayout(False)
        Me.ReportInfoPanel.PerformLayout()
        Me.RightPane.ResumeLayout(False)
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabReportTabs1.ResumeLayout(False)
        Me.fraDescriptionPanel.ResumeLayout(False)
        Me.fraTools.ResumeLayout(False)
        Me.fraTools.PerformLayout()
        Me.ControlsPanel.ResumeLayout(False)
        Me.ReportToolStrip.ResumeLayout(False)
        Me.ReportToolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ReportInfoPanel As System.Windows.Forms.TableLayoutPanel
    Public WithEvents lblReportStatus As System.Windows.Forms.Label
    Public WithEvents lblReportTimeStamp As System.Windows.Forms.Label
    Friend WithEvents ObjectCountLabel As System.Windows.Forms.Label
    Friend WithEvents RightPane As System.Windows.Forms.Panel
    Public WithEvents grdReportData As System.Windows.Forms.DataGridView
    Public WithEvents tabReportTabs1 As System.Windows.Forms.TabControl
    Public WithEvents fraDescriptionPanel As System.Windows.Forms.Panel
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents ControlsPanel As System.Windows.Forms.Panel
    Friend WithEvents FindDataButton As System.Windows.Forms.ToolStripButton
    Public WithEvents Refreshdata As System.Windows.Forms.ToolStripButton
    Public WithEvents Email As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FindValueTextBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents SeparatorTop As System.Windows.Forms.GroupBox
    Public WithEvents Export As System.Windows.Forms.ToolStripButton
    Friend WithEvents FindLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ReportToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Public WithEvents fraTools As System.Windows.Forms.Panel
    Public WithEvents txtServerName As System.Windows.Forms.TextBox
    Public WithEvents txtReportName As System.Windows.Forms.TextBox
    Public WithEvents lblCompareReport As System.Windows.Forms.Label
    Public WithEvents lblBaseReport As System.Windows.Forms.Label
    Friend WithEvents NewCompareButton As System.Windows.Forms.Button
End Class
End Namespace
