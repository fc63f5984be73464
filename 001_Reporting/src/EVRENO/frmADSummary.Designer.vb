Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmADSummary
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmADSummary))
        Me.TopSeparator = New System.Windows.Forms.GroupBox()
        Me.DescriptionPanel = New System.Windows.Forms.Panel()
        Me.SelectDomainButton = New System.Windows.Forms.Button()
        Me.DomainTextBox = New System.Windows.Forms.TextBox()
        Me.DomainLabel = New System.Windows.Forms.Label()
        Me.DescriptionIcon = New System.Windows.Forms.PictureBox()
        Me.DomainControllerLabel = New System.Windows.Forms.Label()
        Me.DomainControllerTextBox = New System.Windows.Forms.TextBox()
        Me.ReportToolStrip = New System.Windows.Forms.ToolStrip()
        Me.Export = New System.Windows.Forms.ToolStripButton()
        Me.ExportSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.Preview = New System.Windows.Forms.ToolStripButton()
        Me.PreviewSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.Refreshdata = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.email = New System.Windows.Forms.ToolStripButton()
        Me.ControlsPanel = New System.Windows.Forms.Panel()
        Me.RightPane = New System.Windows.Forms.Panel()
        Me.ReportDescriptionPanel = New System.Windows.Forms.Panel()
        Me.ReportDescriptionLabel = New System.Windows.Forms.Label()
        Me.grdReportData = New System.Windows.Forms.DataGridView()
        Me.tabReportTabs1 = New System.Windows.Forms.TabControl()
        Me.CaptionBannerPanel = New System.Windows.Forms.Panel()
        Me.Picture1 = New System.Windows.Forms.PictureBox()
        Me.SummaryLabel = New System.Windows.Forms.Label()
        Me.ObjectSplitter = New System.Windows.Forms.Splitter()
        Me.ObjectTree = New System.Windows.Forms.TreeView()
        Me.DescriptionPanel.SuspendLayout()
        CType(Me.DescriptionIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportToolStrip.SuspendLayout()
        Me.ControlsPanel.SuspendLayout()
        Me.RightPane.SuspendLayout()
        Me.ReportDescriptionPanel.SuspendLayout()
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CaptionBannerPanel.SuspendLayout()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TopSeparator
        '
        Me.TopSeparator.Dock = System.Windows.Forms.DockStyle.Top
        Me.TopSeparator.Location = New System.Drawing.Point(0, 0)
        Me.TopSeparator.Name = "SepTop"
        Me.TopSeparator.Size = New System.Drawing.Size(816, 3)
        Me.TopSeparator.TabIndex = 23
        Me.TopSeparator.TabStop = False
        '
        'DescriptionPanel
        '
        Me.DescriptionPanel.BackgroundImage = CType(resources.GetObject("DescriptionPanel.BackgroundImage"), System.Drawing.Image)
        Me.DescriptionPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.DescriptionPanel.Controls.Add(Me.SelectDomainButton)
        Me.DescriptionPanel.Controls.Add(Me.DomainTextBox)
        Me.DescriptionPanel.Controls.Add(Me.DomainLabel)
        Me.DescriptionPanel.Controls.Add(Me.DescriptionIcon)
        Me.DescriptionPanel.Controls.Add(Me.DomainControllerLabel)
        Me.DescriptionPanel.Controls.Add(Me.DomainControllerTextBox)
        Me.DescriptionPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionPanel.Location = New System.Drawing.Point(0, 3)
        Me.DescriptionPanel.Name = "DescriptionPanel"
        Me.DescriptionPanel.Size = New System.Drawing.Size(816, 69)
        Me.DescriptionPanel.TabIndex = 0
        '
        'SelectDomainButton
        '
        Me.SelectDomainButton.Location = New System.Drawing.Point(468, 11)
        Me.SelectDomainButton.Name = "cmdSelectDC"
        Me.SelectDomainButton.Size = New System.Drawing.Size(79, 22)
        Me.SelectDomainButton.TabIndex = 2
        Me.SelectDomainButton.Text = "Selec&t..."
        Me.SelectDomainButton.UseVisualStyleBackColor = True
        '
        'DomainTextBox
        '
        Me.DomainTextBox.Location = New System.Drawing.Point(163, 38)
        Me.DomainTextBox.Name = "txtDomain"
        Me.DomainTextBox.ReadOnly = True
        Me.DomainTextBox.Size = New System.Drawing.Size(299, 20)
        Me.DomainTextBox.TabIndex = 4
        Me.DomainTextBox.Text = "LDAP://DC1/dc=corp,dc=example"
        '
        'DomainLabel
        '
        Me.DomainLabel.AutoSize = True
        Me.DomainLabel.BackColor = System.Drawing.Color.Transparent
        Me.DomainLabel.Location = New System.Drawing.Point(82, 41)
        Me.DomainLabel.Name = "lblDomain"
        Me.DomainLabel.Size = New System.Drawing.Size(77, 13)
        Me.DomainLabel.TabIndex = 3
        Me.DomainLabel.Text = "Domain Name:"
        '
        'DescriptionIcon
        '
        Me.DescriptionIcon.BackColor = System.Drawing.Color.Transparent
        Me.DescriptionIcon.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.DescriptionIcon.Location = New System.Drawing.Point(12, 16)
        Me.DescriptionIcon.Name = "PictureBox1"
        Me.DescriptionIcon.Size = New System.Drawing.Size(32, 32)
        Me.DescriptionIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.DescriptionIcon.TabIndex = 1
        Me.DescriptionIcon.TabStop = False
        '
        'DomainControllerLabel
        '
        Me.DomainControllerLabel.AutoSize = True
        Me.DomainControllerLabel.BackColor = System.Drawing.Color.Transparent
        Me.DomainControllerLabel.Location = New System.Drawing.Point(66, 14)
        Me.DomainControllerLabel.Name = "lblDC"
        Me.DomainControllerLabel.Size = New System.Drawing.Size(93, 13)
        Me.DomainControllerLabel.TabIndex = 0
        Me.DomainControllerLabel.Text = "Domain Controller:"
        '
        'DomainControllerTextBox
        '
        Me.DomainControllerTextBox.Location = New System.Drawing.Point(163, 11)
        Me.DomainControllerTextBox.Name = "txtDC"
        Me.DomainControllerTextBox.ReadOnly = True
        Me.DomainControllerTextBox.Size = New System.Drawing.Size(299, 20)
        Me.DomainControllerTextBox.TabIndex = 1
        Me.DomainControllerTextBox.Text = "CORP\jdoe"
        '
        'ReportToolStrip
        '
        Me.ReportToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ReportToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Export, Me.ExportSeparator, Me.Preview, Me.PreviewSeparator, Me.Refreshdata, Me.ToolStripSeparator4, Me.email})
        Me.ReportToolStrip.Location = New System.Drawing.Point(0, 72)
        Me.ReportToolStrip.Name = "tbrADSummary"
        Me.ReportToolStrip.Size = New System.Drawing.Size(816, 25)
        Me.ReportToolStrip.TabIndex = 1
        Me.ReportToolStrip.Text = "ToolStrip1"
        '
        'Export
        '
        Me.Export.BackColor = System.Drawing.SystemColors.Control
        Me.Export.ForeColor = System.Drawing.Color.Red
        Me.Export.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Export.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Export.Name = "Export"
        Me.Export.Size = New System.Drawing.Size(44, 22)
        Me.Export.Text = "Export"
        Me.Export.ToolTipText = "Export"
        '
        'ExportSeparator
        '
        Me.ExportSeparator.Name = "ToolStripSeparator1"
        Me.ExportSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'Preview
        '
        Me.Preview.BackColor = System.Drawing.SystemColors.Control
        Me.Preview.ForeColor = System.Drawing.Color.Red
        Me.Preview.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Preview.Name = "Preview"
        Me.Preview.Size = New System.Drawing.Size(82, 22)
        Me.Preview.Text = "Print/Preview"
        Me.Preview.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Preview.ToolTipText = "Print/Preview"
        Me.Preview.Visible = False
        '
        'PreviewSeparator
        '
        Me.PreviewSeparator.Name = "ToolStripSeparator2"
        Me.PreviewSeparator.Size = New System.Drawing.Size(6, 25)
        Me.PreviewSeparator.Visible = False
        '
        'Refreshdata
        '
        Me.Refreshdata.BackColor = System.Drawing.SystemColors.Control
        Me.Refreshdata.ForeColor = System.Drawing.Color.Red
        Me.Refreshdata.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Refreshdata.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Refreshdata.Name = "Refreshdata"
        Me.Refreshdata.Size = New System.Drawing.Size(50, 22)
        Me.Refreshdata.Text = "Refresh"
        Me.Refreshdata.ToolTipText = "Refresh"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.AutoSize = False
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(5, 22)
        '
        'email
        '
        Me.email.BackColor = System.Drawing.SystemColors.Control
        Me.email.ForeColor = System.Drawing.Color.Red
        Me.email.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.email.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.email.Name = "email"
        Me.email.Size = New System.Drawing.Size(45, 22)
        Me.email.Text = "E-mail"
        Me.email.ToolTipText = "E-mail"
        '
        'ControlsPanel
        '
        Me.ControlsPanel.AutoScroll = True
        Me.ControlsPanel.BackColor = System.Drawing.SystemColors.Control
        Me.ControlsPanel.Controls.Add(Me.RightPane)
        Me.ControlsPanel.Controls.Add(Me.CaptionBannerPanel)
        Me.ControlsPanel.Controls.Add(Me.ObjectSplitter)
        Me.ControlsPanel.Controls.Add(Me.ObjectTree)
        Me.ControlsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ControlsPanel.Location = New System.Drawing.Point(0, 97)
        Me.ControlsPanel.Name = "ControlsPanel"
        Me.ControlsPanel.Size = New System.Drawing.Size(816, 375)
        Me.ControlsPanel.TabIndex = 30
        '
        'RightPane
        '
        Me.RightPane.AutoScroll = True
        Me.RightPane.Controls.Add(Me.ReportDescriptionPanel)
        Me.RightPane.Controls.Add(Me.grdReportData)
        Me.RightPane.Controls.Add(Me.tabReportTabs1)
        Me.RightPane.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RightPane.Location = New System.Drawing.Point(216, 48)
        Me.RightPane.Name = "RightPane"
        Me.RightPane.Size = New System.Drawing.Size(600, 327)
        Me.RightPane.TabIndex = 4
        '
        'ReportDescriptionPanel
        '
        Me.ReportDescriptionPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReportDescriptionPanel.Controls.Add(Me.ReportDescriptionLabel)
        Me.ReportDescriptionPanel.Location = New System.Drawing.Point(6, 9)
        Me.ReportDescriptionPanel.Name = "fraReportDescriptionPanel"
        Me.ReportDescriptionPanel.Size = New System.Drawing.Size(586, 309)
        Me.ReportDescriptionPanel.TabIndex = 1
        '
        'ReportDescriptionLabel
        '
        Me.ReportDescriptionLabel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReportDescriptionLabel.BackColor = System.Drawing.SystemColors.Control
        Me.ReportDescriptionLabel.Location = New System.Drawing.Point(5, 5)
        Me.ReportDescriptionLabel.Name = "lblReportDescription"
        Me.ReportDescriptionLabel.Size = New System.Drawing.Size(575, 299)
        Me.ReportDescriptionLabel.TabIndex = 0
        Me.ReportDescriptionLabel.Text = "There are no items to show in this view. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Select a domain by clicki" & _
            "ng 'Select...' button and select any of the child objects under the 'AD Summary'" & _
            "."
        Me.ReportDescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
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
        Me.grdReportData.Location = New System.Drawing.Point(6, 9)
        Me.grdReportData.MultiSelect = False
        Me.grdReportData.Name = "grdReportData"
        Me.grdReportData.ReadOnly = True
        Me.grdReportData.RowHeadersVisible = False
        Me.grdReportData.Size = New System.Drawing.Size(586, 309)
        Me.grdReportData.TabIndex = 2
        '
        'tabReportTabs1
        '
        Me.tabReportTabs1.AllowDrop = True
        Me.tabReportTabs1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabReportTabs1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabReportTabs1.Location = New System.Drawing.Point(3, 3)
        Me.tabReportTabs1.Name = "tabReportTabs1"
        Me.tabReportTabs1.SelectedIndex = 0
        Me.tabReportTabs1.Size = New System.Drawing.Size(595, 321)
        Me.tabReportTabs1.TabIndex = 0
        '
        'CaptionBannerPanel
        '
        Me.CaptionBannerPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CaptionBannerPanel.Controls.Add(Me.Picture1)
        Me.CaptionBannerPanel.Controls.Add(Me.SummaryLabel)
        Me.CaptionBannerPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.CaptionBannerPanel.Location = New System.Drawing.Point(216, 0)
        Me.CaptionBannerPanel.Name = "CaptionBannerPanel"
        Me.CaptionBannerPanel.Size = New System.Drawing.Size(600, 48)
        Me.CaptionBannerPanel.TabIndex = 1
        '
        'Picture1
        '
        Me.Picture1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Picture1.BackColor = System.Drawing.Color.Transparent
        Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Picture1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Picture1.Image = CType(resources.GetObject("Picture1.Image"), System.Drawing.Image)
        Me.Picture1.Location = New System.Drawing.Point(19, 15)
        Me.Picture1.Name = "Picture1"
        Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture1.Size = New System.Drawing.Size(16, 16)
        Me.Picture1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Picture1.TabIndex = 34
        Me.Picture1.TabStop = False
        '
        'SummaryLabel
        '
        Me.SummaryLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SummaryLabel.AutoSize = True
        Me.SummaryLabel.BackColor = System.Drawing.Color.Transparent
        Me.SummaryLabel.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SummaryLabel.Location = New System.Drawing.Point(46, 10)
        Me.SummaryLabel.Name = "SummaryPanelLabel"
        Me.SummaryLabel.Size = New System.Drawing.Size(308, 23)
        Me.SummaryLabel.TabIndex = 0
        Me.SummaryLabel.Text = "Domain Summary - corp.example"
        '
        'ObjectSplitter
        '
        Me.ObjectSplitter.Location = New System.Drawing.Point(213, 0)
        Me.ObjectSplitter.Name = "Splitter2"
        Me.ObjectSplitter.Size = New System.Drawing.Size(3, 375)
        Me.ObjectSplitter.TabIndex = 2
        Me.ObjectSplitter.TabStop = False
        '
        'ObjectTree
        '
        Me.ObjectTree.Dock = System.Windows.Forms.DockStyle.Left
        Me.ObjectTree.HideSelection = False
        Me.ObjectTree.ItemHeight = 20
        Me.ObjectTree.Location = New System.Drawing.Point(0, 0)
        Me.ObjectTree.Name = "tvwADObjects"
        Me.ObjectTree.Size = New System.Drawing.Size(213, 375)
        Me.ObjectTree.TabIndex = 0
        '
        'frmADSummary
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(816, 472)
        Me.Controls.Add(Me.ControlsPanel)
        Me.Controls.Add(Me.ReportToolStrip)
        Me.Controls.Add(Me.DescriptionPanel)
        Me.Controls.Add(Me.TopSeparator)
        Me.Name = "frmADSummary"
        Me.Text = "frmQuickReports"
        Me.DescriptionPanel.ResumeLayout(False)
        Me.DescriptionPanel.PerformLayout()
        CType(Me.DescriptionIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReportToolStrip.ResumeLayout(False)
        Me.ReportToolStrip.PerformLayout()
        Me.ControlsPanel.ResumeLayout(False)
        Me.RightPane.ResumeLayout(False)
        Me.ReportDescriptionPanel.ResumeLayout(False)
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CaptionBannerPanel.ResumeLayout(False)
        Me.CaptionBannerPanel.PerformLayout()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TopSeparator As System.Windows.Forms.GroupBox
    Friend WithEvents DescriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents SelectDomainButton As System.Windows.Forms.Button
    Friend WithEvents DomainTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DomainLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionIcon As System.Windows.Forms.PictureBox
    Friend WithEvents DomainControllerLabel As System.Windows.Forms.Label
    Friend WithEvents DomainControllerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ReportToolStrip As System.Windows.Forms.ToolStrip
    Public WithEvents Export As System.Windows.Forms.ToolStripButton
    Friend WithEvents ExportSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Preview As System.Windows.Forms.ToolStripButton
    Friend WithEvents PreviewSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Refreshdata As System.Windows.Forms.ToolStripButton
    Friend WithEvents ControlsPanel As System.Windows.Forms.Panel
    Friend WithEvents CaptionBannerPanel As System.Windows.Forms.Panel
    Public WithEvents Picture1 As System.Windows.Forms.PictureBox
    Friend WithEvents SummaryLabel As System.Windows.Forms.Label
    Friend WithEvents ObjectSplitter As System.Windows.Forms.Splitter
    Friend WithEvents ObjectTree As System.Windows.Forms.TreeView
    Public WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents email As System.Windows.Forms.ToolStripButton
    Friend WithEvents RightPane As System.Windows.Forms.Panel
    Public WithEvents grdReportData As System.Windows.Forms.DataGridView
    Public WithEvents tabReportTabs1 As System.Windows.Forms.TabControl
    Friend WithEvents ReportDescriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents ReportDescriptionLabel As System.Windows.Forms.Label
End Class
End Namespace
