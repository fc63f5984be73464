Namespace EVRENO
Partial Class frmQuickReports
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmQuickReports))
        Me.MainPanel = New System.Windows.Forms.Panel
        Me.FilterLayoutPanel = New System.Windows.Forms.TableLayoutPanel
        Me.lblReportFilterStatus = New System.Windows.Forms.Label
        Me.lblReportStatus = New System.Windows.Forms.Label
        Me.lblReportTimeStamp = New System.Windows.Forms.Label
        Me.fraFilter = New System.Windows.Forms.Panel
        Me.cmdClearQuickFilter = New System.Windows.Forms.Button
        Me.cmdApplyQuickFilter = New System.Windows.Forms.Button
        Me.txtValue = New System.Windows.Forms.TextBox
        Me.cboOperator = New System.Windows.Forms.ComboBox
        Me.cboField = New System.Windows.Forms.ComboBox
        Me.lblQuickFilter = New System.Windows.Forms.Label
        Me.grdReportData = New System.Windows.Forms.DataGridView
        Me.tabReportTabs1 = New System.Windows.Forms.TabControl
        Me.fraDescriptionPanel = New System.Windows.Forms.Panel
        Me.lblDescription = New System.Windows.Forms.Label
        Me.tlpAdvFilter = New System.Windows.Forms.TableLayoutPanel
        Me.tbrAdvFilter = New System.Windows.Forms.ToolStrip
        Me.newfilter = New System.Windows.Forms.ToolStripButton
        Me.NewFilterSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.editfilter = New System.Windows.Forms.ToolStripButton
        Me.EditFilterSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.deletefilter = New System.Windows.Forms.ToolStripButton
        Me.cboAdvancedFilters = New System.Windows.Forms.ComboBox
        Me.lblSavedFilters = New System.Windows.Forms.Label
        Me.ContentPanel = New System.Windows.Forms.Panel
        Me.SplitPanel = New System.Windows.Forms.Panel
        Me.cmdApplyAdvFilter = New System.Windows.Forms.Button
        Me.TreeSplitter = New System.Windows.Forms.Splitter
        Me.tvwEnterprise = New System.Windows.Forms.TreeView
        Me.email = New System.Windows.Forms.ToolStripButton
        Me.AdvancedFilterGroup = New System.Windows.Forms.GroupBox
        Me.RefreshSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.PreviewSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.ReportToolStrip = New System.Windows.Forms.ToolStrip
        Me.Export = New System.Windows.Forms.ToolStripButton
        Me.Preview = New System.Windows.Forms.ToolStripButton
        Me.Refreshdata = New System.Windows.Forms.ToolStripButton
        Me.TreeSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.TreeToolbarSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.OptionsButton = New System.Windows.Forms.ToolStripButton
        Me.QuickFilterTextBox = New System.Windows.Forms.ToolStripTextBox
        Me.FilterCountLabel = New System.Windows.Forms.ToolStripLabel
        Me.ExportSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.customize = New System.Windows.Forms.ToolStripButton
        Me.HintToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.GridContextMenu = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.CopyMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.ShowDetailsMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ShowHeadersMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ResetLayoutMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ResetSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.ExpandAllMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TreeGroupBox = New System.Windows.Forms.GroupBox
        Me.MainPanel.SuspendLayout()
        Me.FilterLayoutPanel.SuspendLayout()
        Me.fraFilter.SuspendLayout()
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraDescriptionPanel.SuspendLayout()
        Me.tlpAdvFilter.SuspendLayout()
        Me.tbrAdvFilter.SuspendLayout()
        Me.ContentPanel.SuspendLayout()
        Me.SplitPanel.SuspendLayout()
        Me.ReportToolStrip.SuspendLayout()
        Me.GridContextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainPanel
        '
        Me.MainPanel.AutoScroll = True
        Me.MainPanel.Controls.Add(Me.FilterLayoutPanel)
        Me.MainPanel.Controls.Add(Me.fraFilter)
        Me.MainPanel.Controls.Add(Me.grdReportData)
        Me.MainPanel.Controls.Add(Me.tabReportTabs1)
        Me.MainPanel.Controls.Add(Me.fraDescriptionPanel)
        Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanel.Location = New System.Drawing.Point(216, 0)
        Me.MainPanel.Name = "RightPane"
        Me.MainPanel.Size = New System.Drawing.Size(555, 387)
        Me.MainPanel.TabIndex = 1
        '
        'FilterLayoutPanel
        '
        Me.FilterLayoutPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FilterLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Inset
        Me.FilterLayoutPanel.ColumnCount = 3
        Me.FilterLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 233.0!))
        Me.FilterLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 167.0!))
        Me.FilterLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.FilterLayoutPanel.Controls.Add(Me.lblReportFilterStatus, 2, 0)
        Me.FilterLayoutPanel.Controls.Add(Me.lblReportStatus, 1, 0)
        Me.FilterLayoutPanel.Controls.Add(Me.lblReportTimeStamp, 0, 0)
        Me.FilterLayoutPanel.Location = New System.Drawing.Point(6, 4)
        Me.FilterLayoutPanel.Name = "fraReportInfoDisplayPanel"
        Me.FilterLayoutPanel.RowCount = 1
        Me.FilterLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FilterLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 17.0!))
        Me.FilterLayoutPanel.Size = New System.Drawing.Size(539, 19)
        Me.FilterLayoutPanel.TabIndex = 1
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
        Me.lblReportFilterStatus.Size = New System.Drawing.Size(129, 15)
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
        Me.fraFilter.Location = New System.Drawing.Point(0, 332)
        Me.fraFilter.Name = "fraFilter"
        Me.fraFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraFilter.Size = New System.Drawing.Size(555, 55)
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
        Me.grdReportData.Location = New System.Drawing.Point(6, 25)
        Me.grdReportData.MultiSelect = False
        Me.grdReportData.Name = "grdReportData"
        Me.grdReportData.ReadOnly = True
        Me.grdReportData.RowHeadersVisible = False
        Me.grdReportData.Size = New System.Drawing.Size(540, 298)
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
        Me.tabReportTabs1.Location = New System.Drawing.Point(3, 0)
        Me.tabReportTabs1.Name = "tabReportTabs1"
        Me.tabReportTabs1.SelectedIndex = 0
        Me.tabReportTabs1.Size = New System.Drawing.Size(549, 328)
        Me.tabReportTabs1.TabIndex = 0
        '
        'fraDescriptionPanel
        '
        Me.fraDescriptionPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraDescriptionPanel.Controls.Add(Me.lblDescription)
        Me.fraDescriptionPanel.Location = New System.Drawing.Point(5, 5)
        Me.fraDescriptionPanel.Name = "fraDescriptionPanel"
        Me.fraDescriptionPanel.Size = New System.Drawing.Size(544, 320)
        Me.fraDescriptionPanel.TabIndex = 4
        '
        'lblDescription
        '
        Me.lblDescription.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDescription.BackColor = System.Drawing.SystemColors.Control
        Me.lblDescription.Location = New System.Drawing.Point(6, 13)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(535, 204)
        Me.lblDescription.TabIndex = 0
        Me.lblDescription.Text = "There are no items to show in this view. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Select a domain by clicking 'Selec" & _
            "t...' button and select any of the child objects under the 'AD Summary'."
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tlpAdvFilter
        '
        Me.tlpAdvFilter.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Inset
        Me.tlpAdvFilter.ColumnCount = 1
        Me.tlpAdvFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpAdvFilter.Controls.Add(Me.tbrAdvFilter, 0, 0)
        Me.tlpAdvFilter.Location = New System.Drawing.Point(372, -2)
        Me.tlpAdvFilter.Name = "tlpAdvFilter"
        Me.tlpAdvFilter.RowCount = 1
        Me.tlpAdvFilter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpAdvFilter.Size = New System.Drawing.Size(90, 28)
        Me.tlpAdvFilter.TabIndex = 19
        '
        'tbrAdvFilter
        '
        Me.tbrAdvFilter.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbrAdvFilter.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.newfilter, Me.NewFilterSeparator, Me.editfilter, Me.EditFilterSeparator, Me.deletefilter})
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
        'NewFilterSeparator
        '
        Me.NewFilterSeparator.Name = "ToolStripSeparator3"
        Me.NewFilterSeparator.Size = New System.Drawing.Size(6, 24)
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
        'EditFilterSeparator
        '
        Me.EditFilterSeparator.Name = "ToolStripSeparator5"
        Me.EditFilterSeparator.Size = New System.Drawing.Size(6, 24)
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
        'ContentPanel
        '
        Me.ContentPanel.AutoScroll = True
        Me.ContentPanel.BackColor = System.Drawing.SystemColors.Control
        Me.ContentPanel.Controls.Add(Me.SplitPanel)
        Me.ContentPanel.Controls.Add(Me.MainPanel)
        Me.ContentPanel.Controls.Add(Me.TreeSplitter)
        Me.ContentPanel.Controls.Add(Me.tvwEnterprise)
        Me.ContentPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContentPanel.Location = New System.Drawing.Point(0, 31)
        Me.ContentPanel.Name = "ControlsPanel"
        Me.ContentPanel.Size = New System.Drawing.Size(771, 387)
        Me.ContentPanel.TabIndex = 34
        '
        'SplitPanel
        '
        Me.SplitPanel.Controls.Add(Me.tlpAdvFilter)
        Me.SplitPanel.Controls.Add(Me.cboAdvancedFilters)
        Me.SplitPanel.Controls.Add(Me.lblSavedFilters)
        Me.SplitPanel.Controls.Add(Me.cmdApplyAdvFilter)
        Me.SplitPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SplitPanel.Location = New System.Drawing.Point(216, 362)
        Me.SplitPanel.Name = "fraAdvancedFilter"
        Me.SplitPanel.Size = New System.Drawing.Size(555, 25)
        Me.SplitPanel.TabIndex = 5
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
        'TreeSplitter
        '
        Me.TreeSplitter.Location = New System.Drawing.Point(213, 0)
        Me.TreeSplitter.Name = "Splitter2"
        Me.TreeSplitter.Size = New System.Drawing.Size(3, 387)
        Me.TreeSplitter.TabIndex = 2
        Me.TreeSplitter.TabStop = False
        '
        'tvwEnterprise
        '
        Me.tvwEnterprise.Dock = System.Windows.Forms.DockStyle.Left
        Me.tvwEnterprise.HideSelection = False
        Me.tvwEnterprise.ItemHeight = 20
        Me.tvwEnterprise.Location = New System.Drawing.Point(0, 0)
        Me.tvwEnterprise.Name = "tvwEnterprise"
        Me.tvwEnterprise.Size = New System.Drawing.Size(213, 387)
        Me.tvwEnterprise.TabIndex = 0
        '
        'email
        '
        Me.email.BackColor = System.Drawing.SystemColors.Control
        Me.email.ForeColor = System.Drawing.Color.Red
        Me.email.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.email.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.email.Name = "email"
        Me.email.Size = New System.Drawing.Size(45, 25)
        Me.email.Text = "E-mail"
        Me.email.ToolTipText = "E-mail"
        '
        'AdvancedFilterGroup
        '
        Me.AdvancedFilterGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.AdvancedFilterGroup.Location = New System.Drawing.Point(0, 28)
        Me.AdvancedFilterGroup.Name = "SepTop"
        Me.AdvancedFilterGroup.Size = New System.Drawing.Size(771, 3)
        Me.AdvancedFilterGroup.TabIndex = 1
        Me.AdvancedFilterGroup.TabStop = False
        '
        'RefreshSeparator
        '
        Me.RefreshSeparator.Name = "ToolStripSeparator2"
        Me.RefreshSeparator.Size = New System.Drawing.Size(6, 28)
        Me.RefreshSeparator.Visible = False
        '
        'PreviewSeparator
        '
        Me.PreviewSeparator.Name = "ToolStripSeparator1"
        Me.PreviewSeparator.Size = New System.Drawing.Size(6, 28)
        '
        'ReportToolStrip
        '
        Me.ReportToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ReportToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Export, Me.PreviewSeparator, Me.Preview, Me.RefreshSeparator, Me.Refreshdata, Me.TreeSeparator, Me.email, Me.TreeToolbarSeparator, Me.OptionsButton, Me.QuickFilterTextBox, Me.FilterCountLabel, Me.ExportSeparator, Me.customize})
        Me.ReportToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ReportToolStrip.Name = "tbrQuickReports"
        Me.ReportToolStrip.Size = New System.Drawing.Size(771, 28)
        Me.ReportToolStrip.TabIndex = 0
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
        'TreeSeparator
        '
        Me.TreeSeparator.Name = "_tbrReport_Button6"
        Me.TreeSeparator.Size = New System.Drawing.Size(6, 28)
        '
        'TreeToolbarSeparator
        '
        Me.TreeToolbarSeparator.Name = "ToolSripSeparator4"
        Me.TreeToolbarSeparator.Size = New System.Drawing.Size(6, 28)
        '
        'OptionsButton
        '
        Me.OptionsButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.OptionsButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.OptionsButton.Image = CType(resources.GetObject("FindData.Image"), System.Drawing.Image)
        Me.OptionsButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.OptionsButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OptionsButton.Name = "FindData"
        Me.OptionsButton.Size = New System.Drawing.Size(25, 25)
        '
        'QuickFilterTextBox
        '
        Me.QuickFilterTextBox.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.QuickFilterTextBox.Name = "tbrFindValue"
        Me.QuickFilterTextBox.Size = New System.Drawing.Size(100, 28)
        '
        'FilterCountLabel
        '
        Me.FilterCountLabel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FilterCountLabel.Name = "tbrFindLabel"
        Me.FilterCountLabel.Size = New System.Drawing.Size(30, 25)
        Me.FilterCountLabel.Text = "Find"
        '
        'ExportSeparator
        '
        Me.ExportSeparator.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ExportSeparator.Name = "ToolStripSeparator6"
        Me.ExportSeparator.Size = New System.Drawing.Size(6, 28)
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
        'GridContextMenu
        '
        Me.GridContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyMenuItem, Me.SaveMenuItem, Me.MenuSeparator, Me.ShowDetailsMenuItem, Me.ShowHeadersMenuItem, Me.ResetLayoutMenuItem, Me.ResetSeparator, Me.ExpandAllMenuItem})
        Me.GridContextMenu.Name = "ContextMenuStrip1"
        Me.GridContextMenu.Size = New System.Drawing.Size(143, 148)
        '
        'CopyMenuItem
        '
        Me.CopyMenuItem.Name = "cmnuNewQuery"
        Me.CopyMenuItem.Size = New System.Drawing.Size(142, 22)
        Me.CopyMenuItem.Text = "New Query..."
        '
        'SaveMenuItem
        '
        Me.SaveMenuItem.Name = "cmnuEditQuery"
        Me.SaveMenuItem.Size = New System.Drawing.Size(142, 22)
        Me.SaveMenuItem.Text = "Edit Query..."
        '
        'MenuSeparator
        '
        Me.MenuSeparator.Name = "ToolStripSeparator7"
        Me.MenuSeparator.Size = New System.Drawing.Size(139, 6)
        '
        'ShowDetailsMenuItem
        '
        Me.ShowDetailsMenuItem.Name = "cmnuDeleteQuery"
        Me.ShowDetailsMenuItem.Size = New System.Drawing.Size(142, 22)
        Me.ShowDetailsMenuItem.Text = "Delete"
        '
        'ShowHeadersMenuItem
        '
        Me.ShowHeadersMenuItem.Name = "cmnuRenameQuery"
        Me.ShowHeadersMenuItem.Size = New System.Drawing.Size(142, 22)
        Me.ShowHeadersMenuItem.Text = "Rename"
        '
        'ResetLayoutMenuItem
        '
        Me.ResetLayoutMenuItem.Name = "cmnuRefreshQuery"
        Me.ResetLayoutMenuItem.Size = New System.Drawing.Size(142, 22)
        Me.ResetLayoutMenuItem.Text = "Refresh"
        '
        'ResetSeparator
        '
        Me.ResetSeparator.Name = "ToolStripSeparator9"
        Me.ResetSeparator.Size = New System.Drawing.Size(139, 6)
        '
        'ExpandAllMenuItem
        '
        Me.ExpandAllMenuItem.Name = "cmnuHelpQuery"
        Me.ExpandAllMenuItem.Size = New System.Drawing.Size(142, 22)
        Me.ExpandAllMenuItem.Text = "Help"
        '
        'TreeGroupBox
        '
        Me.TreeGroupBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.TreeGroupBox.Location = New System.Drawing.Point(0, 31)
        Me.TreeGroupBox.Name = "GroupBox1"
        Me.TreeGroupBox.Size = New System.Drawing.Size(771, 3)
        Me.TreeGroupBox.TabIndex = 35
        Me.TreeGroupBox.TabStop = False
        '
        'frmQuickReports
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(771, 418)
        Me.Controls.Add(Me.TreeGroupBox)
        Me.Controls.Add(Me.ContentPanel)
        Me.Controls.Add(Me.AdvancedFilterGroup)
        Me.Controls.Add(Me.ReportToolStrip)
        Me.Name = "frmQuickReports"
        Me.Text = "frmQuickReports"
        Me.MainPanel.ResumeLayout(False)
        Me.FilterLayoutPanel.ResumeLayout(False)
        Me.fraFilter.ResumeLayout(False)
        Me.fraFilter.PerformLayout()
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraDescriptionPanel.ResumeLayout(False)
        Me.tlpAdvFilter.ResumeLayout(False)
        Me.tlpAdvFilter.PerformLayout()
        Me.tbrAdvFilter.ResumeLayout(False)
        Me.tbrAdvFilter.PerformLayout()
        Me.ContentPanel.ResumeLayout(False)
        Me.SplitPanel.ResumeLayout(False)
        Me.ReportToolStrip.ResumeLayout(False)
        Me.ReportToolStrip.PerformLayout()
        Me.GridContextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
