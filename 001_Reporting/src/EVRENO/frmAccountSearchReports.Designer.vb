Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAccountSearchReports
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAccountSearchReports))
        Me.ReportButtonSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.FindSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ExportSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.PreviewSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.Email = New System.Windows.Forms.ToolStripButton()
        Me.FindValueBox = New System.Windows.Forms.ToolStripTextBox()
        Me.FindLabel = New System.Windows.Forms.ToolStripLabel()
        Me.CustomizeSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ReportToolStrip = New System.Windows.Forms.ToolStrip()
        Me.Export = New System.Windows.Forms.ToolStripButton()
        Me.Preview = New System.Windows.Forms.ToolStripButton()
        Me.Refreshdata = New System.Windows.Forms.ToolStripButton()
        Me.FindDataButton = New System.Windows.Forms.ToolStripButton()
        Me.customize = New System.Windows.Forms.ToolStripButton()
        Me.ControlsPanel = New System.Windows.Forms.Panel()
        Me.RightPane = New System.Windows.Forms.Panel()
        Me.SearchSettingsButton = New System.Windows.Forms.Button()
        Me.ReportTextBox = New System.Windows.Forms.TextBox()
        Me.ReportLabel = New System.Windows.Forms.Label()
        Me.ReportInfoPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.lblReportStatus = New System.Windows.Forms.Label()
        Me.lblReportTimeStamp = New System.Windows.Forms.Label()
        Me.ObjectCountLabel = New System.Windows.Forms.Label()
        Me.grdReportData = New System.Windows.Forms.DataGridView()
        Me.tabReportTabs1 = New System.Windows.Forms.TabControl()
        Me.fraDescriptionPanel = New System.Windows.Forms.Panel()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.TopSeparatorGroup = New System.Windows.Forms.GroupBox()
        Me.ReportToolStrip.SuspendLayout()
        Me.ControlsPanel.SuspendLayout()
        Me.RightPane.SuspendLayout()
        Me.ReportInfoPanel.SuspendLayout()
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraDescriptionPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ReportButtonSeparator
        '
        Me.ReportButtonSeparator.Name = "_tbrReport_Button6"
        Me.ReportButtonSeparator.Size = New System.Drawing.Size(6, 28)
        '
        'FindSeparator
        '
        Me.FindSeparator.Name = "ToolSripSeparator4"
        Me.FindSeparator.Size = New System.Drawing.Size(6, 28)
        '
        'ExportSeparator
        '
        Me.ExportSeparator.Name = "ToolStripSeparator1"
        Me.ExportSeparator.Size = New System.Drawing.Size(6, 28)
        '
        'PreviewSeparator
        '
        Me.PreviewSeparator.Name = "ToolStripSeparator2"
        Me.PreviewSeparator.Size = New System.Drawing.Size(6, 28)
        Me.PreviewSeparator.Visible = False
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
        'FindValueBox
        '
        Me.FindValueBox.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FindValueBox.Name = "tbrFindValue"
        Me.FindValueBox.Size = New System.Drawing.Size(100, 28)
        '
        'FindLabel
        '
        Me.FindLabel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FindLabel.Name = "tbrFindLabel"
        Me.FindLabel.Size = New System.Drawing.Size(30, 25)
        Me.FindLabel.Text = "Find"
        '
        'CustomizeSeparator
        '
        Me.CustomizeSeparator.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.CustomizeSeparator.Name = "ToolStripSeparator6"
        Me.CustomizeSeparator.Size = New System.Drawing.Size(6, 28)
        '
        'ReportToolStrip
        '
        Me.ReportToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ReportToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Export, Me.ExportSeparator, Me.Preview, Me.PreviewSeparator, Me.Refreshdata, Me.ReportButtonSeparator, Me.Email, Me.FindSeparator, Me.FindDataButton, Me.FindValueBox, Me.FindLabel, Me.CustomizeSeparator, Me.customize})
        Me.ReportToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ReportToolStrip.Name = "tbrPowerSearchReports"
        Me.ReportToolStrip.Size = New System.Drawing.Size(833, 28)
        Me.ReportToolStrip.TabIndex = 35
        Me.ReportToolStrip.Text = "ToolStrip1"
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
        'Preview
        '
        Me.Preview.BackColor = System.Drawing.SystemColors.Control
        Me.Preview.ForeColor = System.Drawing.Color.Red
        Me.Preview.Image = CType(resources.GetObject("Preview.Image"), System.Drawing.Image)
        Me.Preview.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Preview.Name = "Preview"
        Me.Preview.Size = New System.Drawing.Size(98, 25)
        Me.Preview.Text = "Print/Preview"
        Me.Preview.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Preview.ToolTipText = "Print/Preview"
        Me.Preview.Visible = False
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
        'customize
        '
        Me.customize.BackColor = System.Drawing.SystemColors.Control
        Me.customize.ForeColor = System.Drawing.Color.Red
        Me.customize.Image = CType(resources.GetObject("customize.Image"), System.Drawing.Image)
        Me.customize.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.customize.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.customize.Name = "customize"
        Me.customize.Size = New System.Drawing.Size(146, 25)
        Me.customize.Text = "Add/Remove columns"
        Me.customize.ToolTipText = "Add/Remove columns"
        '
        'ControlsPanel
        '
        Me.ControlsPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ControlsPanel.AutoScroll = True
        Me.ControlsPanel.BackColor = System.Drawing.SystemColors.Control
        Me.ControlsPanel.Controls.Add(Me.RightPane)
        Me.ControlsPanel.Location = New System.Drawing.Point(0, 28)
        Me.ControlsPanel.Name = "ControlsPanel"
        Me.ControlsPanel.Size = New System.Drawing.Size(833, 360)
        Me.ControlsPanel.TabIndex = 36
        '
        'RightPane
        '
        Me.RightPane.AutoScroll = True
        Me.RightPane.Controls.Add(Me.SearchSettingsButton)
        Me.RightPane.Controls.Add(Me.ReportTextBox)
        Me.RightPane.Controls.Add(Me.ReportLabel)
        Me.RightPane.Controls.Add(Me.ReportInfoPanel)
        Me.RightPane.Controls.Add(Me.grdReportData)
        Me.RightPane.Controls.Add(Me.tabReportTabs1)
        Me.RightPane.Controls.Add(Me.fraDescriptionPanel)
        Me.RightPane.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RightPane.Location = New System.Drawing.Point(0, 0)
        Me.RightPane.Name = "RightPane"
        Me.RightPane.Size = New System.Drawing.Size(833, 360)
        Me.RightPane.TabIndex = 1
        '
        'SearchSettingsButton
        '
        Me.SearchSettingsButton.Location = New System.Drawing.Point(288, 6)
        Me.SearchSettingsButton.Name = "btnSearchSettings"
        Me.SearchSettingsButton.Size = New System.Drawing.Size(92, 23)
        Me.SearchSettingsButton.TabIndex = 52
        Me.SearchSettingsButton.Text = "S&earch settings"
        Me.SearchSettingsButton.UseVisualStyleBackColor = True
        '
        'ReportTextBox
        '
        Me.ReportTextBox.BackColor = System.Drawing.SystemColors.Control
        Me.ReportTextBox.Enabled = False
        Me.ReportTextBox.Location = New System.Drawing.Point(101, 7)
        Me.ReportTextBox.Name = "txtReport"
        Me.ReportTextBox.ReadOnly = True
        Me.ReportTextBox.Size = New System.Drawing.Size(181, 20)
        Me.ReportTextBox.TabIndex = 51
        '
        'ReportLabel
        '
        Me.ReportLabel.AutoSize = True
        Me.ReportLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReportLabel.Location = New System.Drawing.Point(5, 10)
        Me.ReportLabel.Name = "lblReport"
        Me.ReportLabel.Size = New System.Drawing.Size(92, 13)
        Me.ReportLabel.TabIndex = 50
        Me.ReportLabel.Text = "Search Object:"
        '
        'ReportInfoPanel
        '
        Me.ReportInfoPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReportInfoPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Inset
        Me.ReportInfoPanel.ColumnCount = 3
        Me.ReportInfoPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 233.0!))
        Me.ReportInfoPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 167.0!))
        Me.ReportInfoPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.ReportInfoPanel.Controls.Add(Me.lblReportStatus, 1, 0)
        Me.ReportInfoPanel.Controls.Add(Me.lblReportTimeStamp, 0, 0)
        Me.ReportInfoPanel.Controls.Add(Me.ObjectCountLabel, 2, 0)
        Me.ReportInfoPanel.Location = New System.Drawing.Point(8, 41)
        Me.ReportInfoPanel.Name = "fraReportInfoDisplayPanel"
        Me.ReportInfoPanel.RowCount = 1
        Me.ReportInfoPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportInfoPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 17.0!))
        Me.ReportInfoPanel.Size = New System.Drawing.Size(817, 19)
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
        Me.ObjectCountLabel.Size = New System.Drawing.Size(403, 15)
        Me.ObjectCountLabel.TabIndex = 2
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
        Me.grdReportData.Location = New System.Drawing.Point(6, 61)
        Me.grdReportData.MultiSelect = False
        Me.grdReportData.Name = "grdReportData"
        Me.grdReportData.ReadOnly = True
        Me.grdReportData.RowHeadersVisible = False
        Me.grdReportData.Size = New System.Drawing.Size(818, 288)
        Me.grdReportData.TabIndex = 2
        '
        'tabReportTabs1
        '
        Me.tabReportTabs1.AllowDrop = True
        Me.tabReportTabs1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabReportTabs1.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.tabReportTabs1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabReportTabs1.Location = New System.Drawing.Point(3, 33)
        Me.tabReportTabs1.Name = "tabReportTabs1"
        Me.tabReportTabs1.SelectedIndex = 0
        Me.tabReportTabs1.Size = New System.Drawing.Size(827, 322)
        Me.tabReportTabs1.TabIndex = 0
        '
        'fraDescriptionPanel
        '
        Me.fraDescriptionPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraDescriptionPanel.Controls.Add(Me.lblDescription)
        Me.fraDescriptionPanel.Location = New System.Drawing.Point(5, 40)
        Me.fraDescriptionPanel.Name = "fraDescriptionPanel"
        Me.fraDescriptionPanel.Size = New System.Drawing.Size(822, 310)
        Me.fraDescriptionPanel.TabIndex = 4
        '
        'lblDescription
        '
        Me.lblDescription.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDescription.BackColor = System.Drawing.SystemColors.Control
        Me.lblDescription.Location = New System.Drawing.Point(6, 50)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(813, 178)
        Me.lblDescription.TabIndex = 0
        Me.lblDescription.Text = "There are no items to show in this view. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Select a domain by clicking 'Select...' button and " & _
            "select any of the child objects under the 'AD Summary'."
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TopSeparatorGroup
        '
        Me.TopSeparatorGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.TopSeparatorGroup.Location = New System.Drawing.Point(0, 28)
        Me.TopSeparatorGroup.Name = "SepTop"
        Me.TopSeparatorGroup.Size = New System.Drawing.Size(833, 3)
        Me.TopSeparatorGroup.TabIndex = 37
        Me.TopSeparatorGroup.TabStop = False
        '
        'frmAccountSearchReports
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(833, 386)
        Me.Controls.Add(Me.TopSeparatorGroup)
        Me.Controls.Add(Me.ControlsPanel)
        Me.Controls.Add(Me.ReportToolStrip)
        Me.Location = New System.Drawing.Point(4, 16)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmAccountSearchReports"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultBounds
        Me.Text = "Account Search"
        Me.ReportToolStrip.ResumeLayout(False)
        Me.ReportToolStrip.PerformLayout()
        Me.ControlsPanel.ResumeLayout(False)
        Me.RightPane.ResumeLayout(False)
        Me.RightPane.PerformLayout()
        Me.ReportInfoPanel.ResumeLayout(False)
        Me.ReportInfoPanel.PerformLayout()
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraDescriptionPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents Export As System.Windows.Forms.ToolStripButton
    Friend WithEvents ReportButtonSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FindSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FindDataButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ExportSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Preview As System.Windows.Forms.ToolStripButton
    Friend WithEvents PreviewSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Email As System.Windows.Forms.ToolStripButton
    Public WithEvents Refreshdata As System.Windows.Forms.ToolStripButton
    Friend WithEvents FindValueBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents FindLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents CustomizeSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents customize As System.Windows.Forms.ToolStripButton
    Friend WithEvents HelpToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ReportToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ControlsPanel As System.Windows.Forms.Panel
    Friend WithEvents RightPane As System.Windows.Forms.Panel
    Friend WithEvents ReportInfoPanel As System.Windows.Forms.TableLayoutPanel
    Public WithEvents lblReportStatus As System.Windows.Forms.Label
    Public WithEvents lblReportTimeStamp As System.Windows.Forms.Label
    Public WithEvents tabReportTabs1 As System.Windows.Forms.TabControl
    Public WithEvents fraDescriptionPanel As System.Windows.Forms.Panel
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents TopSeparatorGroup As System.Windows.Forms.GroupBox
    Public WithEvents grdReportData As System.Windows.Forms.DataGridView
    Friend WithEvents SearchSettingsButton As System.Windows.Forms.Button
    Friend WithEvents ReportTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ReportLabel As System.Windows.Forms.Label
    Friend WithEvents ObjectCountLabel As System.Windows.Forms.Label
End Class
End Namespace
