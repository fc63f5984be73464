Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPowerSearchReports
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPowerSearchReports))
        Me.ReportToolbarSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolbarSeparatorFour = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolbarSeparatorOne = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolbarSeparatorTwo = New System.Windows.Forms.ToolStripSeparator()
        Me.Email = New System.Windows.Forms.ToolStripButton()
        Me.FindValueBox = New System.Windows.Forms.ToolStripTextBox()
        Me.FindLabel = New System.Windows.Forms.ToolStripLabel()
        Me.ToolbarSeparatorSix = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolTipHelper = New System.Windows.Forms.ToolTip(Me.components)
        Me.ReportToolStrip = New System.Windows.Forms.ToolStrip()
        Me.Export = New System.Windows.Forms.ToolStripButton()
        Me.Preview = New System.Windows.Forms.ToolStripButton()
        Me.Refreshdata = New System.Windows.Forms.ToolStripButton()
        Me.FindDataButton = New System.Windows.Forms.ToolStripButton()
        Me.customize = New System.Windows.Forms.ToolStripButton()
        Me.ControlsPanel = New System.Windows.Forms.Panel()
        Me.AdvancedFilterPanel = New System.Windows.Forms.Panel()
        Me.AdvancedFilterLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.tbrAdvFilter = New System.Windows.Forms.ToolStrip()
        Me.newfilter = New System.Windows.Forms.ToolStripButton()
        Me.ToolbarSeparatorThree = New System.Windows.Forms.ToolStripSeparator()
        Me.editfilter = New System.Windows.Forms.ToolStripButton()
        Me.ToolbarSeparatorFive = New System.Windows.Forms.ToolStripSeparator()
        Me.deletefilter = New System.Windows.Forms.ToolStripButton()
        Me.cboAdvancedFilters = New System.Windows.Forms.ComboBox()
        Me.lblSavedFilters = New System.Windows.Forms.Label()
        Me.cmdApplyAdvFilter = New System.Windows.Forms.Button()
        Me.RightPane = New System.Windows.Forms.Panel()
        Me.SearchSettingsButton = New System.Windows.Forms.Button()
        Me.ReportNameBox = New System.Windows.Forms.TextBox()
        Me.ReportNameLabel = New System.Windows.Forms.Label()
        Me.ReportInfoLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.lblReportFilterStatus = New System.Windows.Forms.Label()
        Me.lblReportStatus = New System.Windows.Forms.Label()
        Me.lblReportTimeStamp = New System.Windows.Forms.Label()
        Me.fraFilter = New System.Windows.Forms.Panel()
        Me.cmdClearQuickFilter = New System.Windows.Forms.Button()
        Me.cmdApplyQuickFilter = New System.Windows.Forms.Button()
        Me.txtValue = New System.Windows.Forms.TextBox()
        Me.cboOperator = New System.Windows.Forms.ComboBox()
        Me.cboField = New System.Windows.Forms.ComboBox()
        Me.lblQuickFilter = New System.Windows.Forms.Label()
        Me.grdReportData = New System.Windows.Forms.DataGridView()
        Me.tabReportTabs1 = New System.Windows.Forms.TabControl()
        Me.fraDescriptionPanel = New System.Windows.Forms.Panel()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.TopSeparator = New System.Windows.Forms.GroupBox()
        Me.ReportToolStrip.SuspendLayout()
        Me.ControlsPanel.SuspendLayout()
        Me.AdvancedFilterPanel.SuspendLayout()
        Me.AdvancedFilterLayout.SuspendLayout()
        Me.tbrAdvFilter.SuspendLayout()
        Me.RightPane.SuspendLayout()
        Me.ReportInfoLayout.SuspendLayout()
        Me.fraFilter.SuspendLayout()
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraDescriptionPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ReportToolbarSeparator
        '
        Me.ReportToolbarSeparator.Name = "_tbrReport_Button6"
        Me.ReportToolbarSeparator.Size = New System.Drawing.Size(6, 28)
        '
        'ToolbarSeparatorFour
        '
        Me.ToolbarSeparatorFour.Name = "ToolSripSeparator4"
        Me.ToolbarSeparatorFour.Size = New System.Drawing.Size(6, 28)
        '
        'ToolbarSeparatorOne
        '
        Me.ToolbarSeparatorOne.Name = "ToolStripSeparator1"
        Me.ToolbarSeparatorOne.Size = New System.Drawing.Size(6, 28)
        '
        'ToolbarSeparatorTwo
        '
        Me.ToolbarSeparatorTwo.Name = "ToolStripSeparator2"
        Me.ToolbarSeparatorTwo.Size = New System.Drawing.Size(6, 28)
        Me.ToolbarSeparatorTwo.Visible = False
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
        'ToolbarSeparatorSix
        '
        Me.ToolbarSeparatorSix.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolbarSeparatorSix.Name = "ToolStripSeparator6"
        Me.ToolbarSeparatorSix.Size = New System.Drawing.Size(6, 28)
        '
        'ReportToolStrip
        '
        Me.ReportToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ReportToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Export, Me.ToolbarSeparatorOne, Me.Preview, Me.ToolbarSeparatorTwo, Me.Refreshdata, Me.ReportToolbarSeparator, Me.Email, Me.ToolbarSeparatorFour, Me.FindDataButton, Me.FindValueBox, Me.FindLabel, Me.ToolbarSeparatorSix, Me.customize})
        Me.ReportToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ReportToolStrip.Name = "tbrPowerSearchReports"
        Me.ReportToolStrip.Size = New System.Drawing.Size(808, 28)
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
        Me.ControlsPanel.Controls.Add(Me.AdvancedFilterPanel)
        Me.ControlsPanel.Controls.Add(Me.RightPane)
        Me.ControlsPanel.Location = New System.Drawing.Point(0, 28)
        Me.ControlsPanel.Name = "ControlsPanel"
        Me.ControlsPanel.Size = New System.Drawing.Size(808, 478)
        Me.ControlsPanel.TabIndex = 36
        '
        'AdvancedFilterPanel
        '
        Me.AdvancedFilterPanel.Controls.Add(Me.AdvancedFilterLayout)
        Me.AdvancedFilterPanel.Controls.Add(Me.cboAdvancedFilters)
        Me.AdvancedFilterPanel.Controls.Add(Me.lblSavedFilters)
        Me.AdvancedFilterPanel.Controls.Add(Me.cmdApplyAdvFilter)
        Me.AdvancedFilterPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.AdvancedFilterPanel.Location = New System.Drawing.Point(0, 453)
        Me.AdvancedFilterPanel.Name = "fraAdvancedFilter"
        Me.AdvancedFilterPanel.Size = New System.Drawing.Size(808, 25)
        Me.AdvancedFilterPanel.TabIndex = 5
        '
        'AdvancedFilterLayout
        '
        Me.AdvancedFilterLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Inset
        Me.AdvancedFilterLayout.ColumnCount = 1
        Me.AdvancedFilterLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.AdvancedFilterLayout.Controls.Add(Me.tbrAdvFilter, 0, 0)
        Me.AdvancedFilterLayout.Location = New System.Drawing.Point(372, -2)
        Me.AdvancedFilterLayout.Name = "tlpAdvFilter"
        Me.AdvancedFilterLayout.RowCount = 1
        Me.AdvancedFilterLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.AdvancedFilterLayout.Size = New System.Drawing.Size(90, 28)
        Me.AdvancedFilterLayout.TabIndex = 19
        '
        'tbrAdvFilter
        '
        Me.tbrAdvFilter.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbrAdvFilter.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.newfilter, Me.ToolbarSeparatorThree, Me.editfilter, Me.ToolbarSeparatorFive, Me.deletefilter})
        Me.tbrAdvFilter.Location = New System.Drawing.Point(2, 2)
        Me.tbrAdvFilter.Name = "tbrAdvFilter"
        Me.tbrAdvFilter.Size = New System.Drawing.Size(86, 24)
        Me.tbrAdvFilter.TabIndex = 0
        '
        'newfilter
        '
        Me.newfilter.AutoSize = False
        Me.newfilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.newfilter.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.newfilter.Name = "newfilter"
        Me.newfilter.Size = New System.Drawing.Size(24, 22)
        Me.newfilter.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.newfilter.ToolTipText = "New Filter"
        '
        'ToolbarSeparatorThree
        '
        Me.ToolbarSeparatorThree.Name = "ToolStripSeparator3"
        Me.ToolbarSeparatorThree.Size = New System.Drawing.Size(6, 24)
        '
        'editfilter
        '
        Me.editfilter.AutoSize = False
        Me.editfilter.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.editfilter.Name = "editfilter"
        Me.editfilter.Size = New System.Drawing.Size(24, 22)
        Me.editfilter.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.editfilter.ToolTipText = "Edit Filter"
        '
        'ToolbarSeparatorFive
        '
        Me.ToolbarSeparatorFive.Name = "ToolStripSeparator5"
        Me.ToolbarSeparatorFive.Size = New System.Drawing.Size(6, 24)
        '
        'deletefilter
        '
        Me.deletefilter.AutoSize = False
        Me.deletefilter.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.deletefilter.Name = "deletefilter"
        Me.deletefilter.Size = New System.Drawing.Size(24, 22)
        Me.deletefilter.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.deletefilter.ToolTipText = "Delete Filter"
        '
        'cboAdvancedFilters
        '
        Me.cboAdvancedFilters.BackColor = System.Drawing.SystemColors.Window
        Me.cboAdvancedFilters.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboAdvancedFilters.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAdvancedFilters.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboAdvancedFilters.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboAdvancedFilters.Location = New System.Drawing.Point(96, 1)
        Me.cboAdvancedFilters.Name = "cboAdvancedFilters"
        Me.cboAdvancedFilters.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboAdvancedFilters.Size = New System.Drawing.Size(235, 21)
        Me.cboAdvancedFilters.TabIndex = 7
        '
        'lblSavedFilters
        '
        Me.lblSavedFilters.BackColor = System.Drawing.SystemColors.Control
        Me.lblSavedFilters.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSavedFilters.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSavedFilters.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSavedFilters.Location = New System.Drawing.Point(7, 8)
        Me.lblSavedFilters.Name = "lblSavedFilters"
        Me.lblSavedFilters.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSavedFilters.Size = New System.Drawing.Size(114, 15)
        Me.lblSavedFilters.TabIndex = 6
        Me.lblSavedFilters.Text = "Advanced Filters:"
        '
        'cmdApplyAdvFilter
        '
        Me.cmdApplyAdvFilter.BackColor = System.Drawing.SystemColors.Control
        Me.cmdApplyAdvFilter.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdApplyAdvFilter.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdApplyAdvFilter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdApplyAdvFilter.Image = CType(resources.GetObject("cmdApplyAdvFilter.Image"), System.Drawing.Image)
        Me.cmdApplyAdvFilter.Location = New System.Drawing.Point(338, 1)
        Me.cmdApplyAdvFilter.Name = "cmdApplyAdvFilter"
        Me.cmdApplyAdvFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdApplyAdvFilter.Size = New System.Drawing.Size(26, 23)
        Me.cmdApplyAdvFilter.TabIndex = 8
        Me.cmdApplyAdvFilter.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdApplyAdvFilter.UseVisualStyleBackColor = False
        '
        'RightPane
        '
        Me.RightPane.AutoScroll = True
        Me.RightPane.Controls.Add(Me.SearchSettingsButton)
        Me.RightPane.Controls.Add(Me.ReportNameBox)
        Me.RightPane.Controls.Add(Me.ReportNameLabel)
        Me.RightPane.Controls.Add(Me.ReportInfoLayout)
        Me.RightPane.Controls.Add(Me.fraFilter)
        Me.RightPane.Controls.Add(Me.grdReportData)
        Me.RightPane.Controls.Add(Me.tabReportTabs1)
        Me.RightPane.Controls.Add(Me.fraDescriptionPanel)
        Me.RightPane.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RightPane.Location = New System.Drawing.Point(0, 0)
        Me.RightPane.Name = "RightPane"
        Me.RightPane.Size = New System.Drawing.Size(808, 478)
        Me.RightPane.TabIndex = 1
        '
        'SearchSettingsButton
        '
        Me.SearchSettingsButton.Location = New System.Drawing.Point(379, 6)
        Me.SearchSettingsButton.Name = "btnSearchSettings"
        Me.SearchSettingsButton.Size = New System.Drawing.Size(92, 23)
        Me.SearchSettingsButton.TabIndex = 52
        Me.SearchSettingsButton.Text = "S&earch settings"
        Me.SearchSettingsButton.UseVisualStyleBackColor = True
        '
        'ReportNameBox
        '
        Me.ReportNameBox.BackColor = System.Drawing.SystemColors.Control
        Me.ReportNameBox.Enabled = False
        Me.ReportNameBox.Location = New System.Drawing.Point(91, 7)
        Me.ReportNameBox.Name = "txtReport"
        Me.ReportNameBox.ReadOnly = True
        Me.ReportNameBox.Size = New System.Drawing.Size(278, 20)
        Me.ReportNameBox.TabIndex = 51
        '
        'ReportNameLabel
        '
        Me.ReportNameLabel.AutoSize = True
        Me.ReportNameLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReportNameLabel.Location = New System.Drawing.Point(5, 10)
        Me.ReportNameLabel.Name = "lblReport"
        Me.ReportNameLabel.Size = New System.Drawing.Size(85, 13)
        Me.ReportNameLabel.TabIndex = 50
        Me.ReportNameLabel.Text = "Search name:"
        '
        'ReportInfoLayout
        '
        Me.ReportInfoLayout.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReportInfoLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Inset
        Me.ReportInfoLayout.ColumnCount = 3
        Me.ReportInfoLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 233.0!))
        Me.ReportInfoLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 167.0!))
        Me.ReportInfoLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.ReportInfoLayout.Controls.Add(Me.lblReportFilterStatus, 2, 0)
        Me.ReportInfoLayout.Controls.Add(Me.lblReportStatus, 1, 0)
        Me.ReportInfoLayout.Controls.Add(Me.lblReportTimeStamp, 0, 0)
        Me.ReportInfoLayout.Location = New System.Drawing.Point(8, 41)
        Me.ReportInfoLayout.Name = "fraReportInfoDisplayPanel"
        Me.ReportInfoLayout.RowCount = 1
        Me.ReportInfoLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportInfoLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 17.0!))
        Me.ReportInfoLayout.Size = New System.Drawing.Size(792, 19)
        Me.ReportInfoLayout.TabIndex = 1
        '
        'lblReportFilterStatus
        '
        Me.lblReportFilterStatus.BackColor = System.Drawing.SystemColors.Info
        Me.lblReportFilterStatus.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblReportFilterStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblReportFilterStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportFilterStatus.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblReportFilterStatus.Location = New System.Drawing.Point(409, 2)
        Me.lblReportFilterStatus.Name = "lblReportFilterStatus"
        Me.lblReportFilterStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblReportFilterStatus.Size = New System.Drawing.Size(378, 15)
        Me.lblReportFilterStatus.TabIndex = 2
        Me.lblReportFilterStatus.Text = "Label1"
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
        'fraFilter
        '
        Me.fraFilter.AllowDrop = True
        Me.fraFilter.BackColor = System.Drawing.SystemColors.Control
        Me.fraFilter.Controls.Add(Me.cmdClearQuickFilter)
        Me.fraFilter.Controls.Add(Me.cmdApplyQuickFilter)
        Me.fraFilter.Controls.Add(Me.txtValue)
        Me.fraFilter.Controls.Add(Me.cboOperator)
        Me.fraFilter.Controls.Add(Me.cboField)
        Me.fraFilter.Controls.Add(Me.lblQuickFilter)
        Me.fraFilter.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraFilter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.fraFilter.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraFilter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraFilter.Location = New System.Drawing.Point(0, 423)
        Me.fraFilter.Name = "fraFilter"
        Me.fraFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraFilter.Size = New System.Drawing.Size(808, 55)
        Me.fraFilter.TabIndex = 3
        '
        'cmdClearQuickFilter
        '
        Me.cmdClearQuickFilter.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClearQuickFilter.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClearQuickFilter.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClearQuickFilter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClearQuickFilter.Image = CType(resources.GetObject("cmdClearQuickFilter.Image"), System.Drawing.Image)
        Me.cmdClearQuickFilter.Location = New System.Drawing.Point(485, 4)
        Me.cmdClearQuickFilter.Name = "cmdClearQuickFilter"
        Me.cmdClearQuickFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClearQuickFilter.Size = New System.Drawing.Size(26, 22)
        Me.cmdClearQuickFilter.TabIndex = 5
        Me.cmdClearQuickFilter.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdClearQuickFilter.UseVisualStyleBackColor = False
        '
        'cmdApplyQuickFilter
        '
        Me.cmdApplyQuickFilter.BackColor = System.Drawing.SystemColors.Control
        Me.cmdApplyQuickFilter.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdApplyQuickFilter.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdApplyQuickFilter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdApplyQuickFilter.Image = CType(resources.GetObject("cmdApplyQuickFilter.Image"), System.Drawing.Image)
        Me.cmdApplyQuickFilter.Location = New System.Drawing.Point(459, 4)
        Me.cmdApplyQuickFilter.Name = "cmdApplyQuickFilter"
        Me.cmdApplyQuickFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdApplyQuickFilter.Size = New System.Drawing.Size(26, 22)
        Me.cmdApplyQuickFilter.TabIndex = 4
        Me.cmdApplyQuickFilter.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdApplyQuickFilter.UseVisualStyleBackColor = False
        '
        'txtValue
        '
        Me.txtValue.AcceptsReturn = True
        Me.txtValue.BackColor = System.Drawing.SystemColors.Window
        Me.txtValue.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtValue.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtValue.Location = New System.Drawing.Point(337, 4)
        Me.txtValue.MaxLength = 0
        Me.txtValue.Name = "txtValue"
        Me.txtValue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtValue.Size = New System.Drawing.Size(119, 20)
        Me.txtValue.TabIndex = 3
        '
        'cboOperator
        '
        Me.cboOperator.BackColor = System.Drawing.SystemColors.Window
        Me.cboOperator.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOperator.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboOperator.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboOperator.Location = New System.Drawing.Point(276, 3)
        Me.cboOperator.Name = "cboOperator"
        Me.cboOperator.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboOperator.Size = New System.Drawing.Size(55, 21)
        Me.cboOperator.TabIndex = 2
        '
        'cboField
        '
        Me.cboField.BackColor = System.Drawing.SystemColors.Window
        Me.cboField.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboField.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboField.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboField.Location = New System.Drawing.Point(96, 4)
        Me.cboField.Name = "cboField"
        Me.cboField.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboField.Size = New System.Drawing.Size(177, 21)
        Me.cboField.TabIndex = 1
        '
        'lblQuickFilter
        '
        Me.lblQuickFilter.BackColor = System.Drawing.SystemColors.Control
        Me.lblQuickFilter.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblQuickFilter.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblQuickFilter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblQuickFilter.Location = New System.Drawing.Point(15, 10)
        Me.lblQuickFilter.Name = "lblQuickFilter"
        Me.lblQuickFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblQuickFilter.Size = New System.Drawing.Size(80, 15)
        Me.lblQuickFilter.TabIndex = 0
        Me.lblQuickFilter.Text = "Quick Filter:"
        Me.lblQuickFilter.TextAlign = System.Drawing.ContentAlignment.TopRight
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
        Me.grdReportData.Size = New System.Drawing.Size(793, 353)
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
        Me.tabReportTabs1.Size = New System.Drawing.Size(802, 386)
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
        Me.fraDescriptionPanel.Size = New System.Drawing.Size(797, 376)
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
        Me.lblDescription.Size = New System.Drawing.Size(788, 244)
        Me.lblDescription.TabIndex = 0
        Me.lblDescription.Text = "There are no items to show in this view. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Select a domain by clicking 'Select" & _
            "...' button and select any of the child objects under the 'AD Summary'."
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TopSeparator
        '
        Me.TopSeparator.Dock = System.Windows.Forms.DockStyle.Top
        Me.TopSeparator.Location = New System.Drawing.Point(0, 28)
        Me.TopSeparator.Name = "SepTop"
        Me.TopSeparator.Size = New System.Drawing.Size(808, 3)
        Me.TopSeparator.TabIndex = 37
        Me.TopSeparator.TabStop = False
        '
        'frmPowerSearchReports
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(808, 506)
        Me.Controls.Add(Me.TopSeparator)
        Me.Controls.Add(Me.ControlsPanel)
        Me.Controls.Add(Me.ReportToolStrip)
        Me.Location = New System.Drawing.Point(4, 16)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmPowerSearchReports"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultBounds
        Me.Text = "Power Search"
        Me.ReportToolStrip.ResumeLayout(False)
        Me.ReportToolStrip.PerformLayout()
        Me.ControlsPanel.ResumeLayout(False)
        Me.AdvancedFilterPanel.ResumeLayout(False)
        Me.AdvancedFilterLayout.ResumeLayout(False)
        Me.AdvancedFilterLayout.PerformLayout()
        Me.tbrAdvFilter.ResumeLayout(False)
        Me.tbrAdvFilter.PerformLayout()
        Me.RightPane.ResumeLayout(False)
        Me.RightPane.PerformLayout()
        Me.ReportInfoLayout.ResumeLayout(False)
        Me.fraFilter.ResumeLayout(False)
        Me.fraFilter.PerformLayout()
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraDescriptionPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Public WithEvents Export As System.Windows.Forms.ToolStripButton
    Friend WithEvents ReportToolbarSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolbarSeparatorFour As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FindDataButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolbarSeparatorOne As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Preview As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolbarSeparatorTwo As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Email As System.Windows.Forms.ToolStripButton
    Public WithEvents Refreshdata As System.Windows.Forms.ToolStripButton
    Friend WithEvents FindValueBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents FindLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolbarSeparatorSix As System.Windows.Forms.ToolStripSeparator
    Public WithEvents customize As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolTipHelper As System.Windows.Forms.ToolTip
    Friend WithEvents ReportToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ControlsPanel As System.Windows.Forms.Panel
    Friend WithEvents AdvancedFilterPanel As System.Windows.Forms.Panel
    Friend WithEvents AdvancedFilterLayout As System.Windows.Forms.TableLayoutPanel
    Public WithEvents tbrAdvFilter As System.Windows.Forms.ToolStrip
    Public WithEvents newfilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolbarSeparatorThree As System.Windows.Forms.ToolStripSeparator
    Public WithEvents editfilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolbarSeparatorFive As System.Windows.Forms.ToolStripSeparator
    Public WithEvents deletefilter As System.Windows.Forms.ToolStripButton
    Public WithEvents cboAdvancedFilters As System.Windows.Forms.ComboBox
    Public WithEvents lblSavedFilters As System.Windows.Forms.Label
    Public WithEvents cmdApplyAdvFilter As System.Windows.Forms.Button
    Friend WithEvents RightPane As System.Windows.Forms.Panel
    Friend WithEvents ReportInfoLayout As System.Windows.Forms.TableLayoutPanel
    Public WithEvents lblReportFilterStatus As System.Windows.Forms.Label
    Public WithEvents lblReportStatus As System.Windows.Forms.Label
    Public WithEvents lblReportTimeStamp As System.Windows.Forms.Label
    Public WithEvents fraFilter As System.Windows.Forms.Panel
    Public WithEvents cmdClearQuickFilter As System.Windows.Forms.Button
    Public WithEvents cmdApplyQuickFilter As System.Windows.Forms.Button
    Public WithEvents txtValue As System.Windows.Forms.TextBox
    Public WithEvents cboOperator As System.Windows.Forms.ComboBox
    Public WithEvents cboField As System.Windows.Forms.ComboBox
    Public WithEvents lblQuickFilter As System.Windows.Forms.Label
    Public WithEvents tabReportTabs1 As System.Windows.Forms.TabControl
    Public WithEvents fraDescriptionPanel As System.Windows.Forms.Panel
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents TopSeparator As System.Windows.Forms.GroupBox
    Public WithEvents grdReportData As System.Windows.Forms.DataGridView
    Friend WithEvents SearchSettingsButton As System.Windows.Forms.Button
    Friend WithEvents ReportNameBox As System.Windows.Forms.TextBox
    Friend WithEvents ReportNameLabel As System.Windows.Forms.Label

End Class
End Namespace
