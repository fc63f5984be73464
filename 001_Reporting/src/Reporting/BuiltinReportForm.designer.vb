Namespace Reporting
    Partial Class BuiltinReportForm
        Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me._components = New System.ComponentModel.Container()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BuiltinReportForm))
            Me.tabReportTabs1 = New System.Windows.Forms.TabControl
            Me.TabPage1 = New System.Windows.Forms.TabPage
            Me.TabPage2 = New System.Windows.Forms.TabPage
            Me.txtObjectName = New System.Windows.Forms.TextBox
            Me.txtServerName = New System.Windows.Forms.TextBox
            Me.ToolTip1 = New System.Windows.Forms.ToolTip(_components)
            Me.cmdApplyQuickFilter = New System.Windows.Forms.Button
            Me.cmdApplyAdvFilter = New System.Windows.Forms.Button
            Me.cmdClearQuickFilter = New System.Windows.Forms.Button
            Me.txtReportName = New System.Windows.Forms.TextBox
            Me.fraReportInfoDisplayPanel = New System.Windows.Forms.Panel
            Me.lblReportTimeStamp = New System.Windows.Forms.Label
            Me.lblReportStatus = New System.Windows.Forms.Label
            Me.lblReportFilterStatus = New System.Windows.Forms.Label
            Me.lblObject = New System.Windows.Forms.Label
            Me.fraTools = New System.Windows.Forms.Panel
            Me.lblServerName = New System.Windows.Forms.Label
            Me.lblReportName = New System.Windows.Forms.Label
            Me.tbrReport = New System.Windows.Forms.ToolStrip
            Me.export = New System.Windows.Forms.ToolStripButton
            Me.sep1 = New System.Windows.Forms.ToolStripSeparator
            Me.preview = New System.Windows.Forms.ToolStripButton
            Me.sep2 = New System.Windows.Forms.ToolStripSeparator
            Me.refreshdata = New System.Windows.Forms.ToolStripButton
            Me.FindData = New System.Windows.Forms.ToolStripButton
            Me.tbrFindValue = New System.Windows.Forms.ToolStripTextBox
            Me.tbrFindLabel = New System.Windows.Forms.ToolStripLabel
            Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
            Me._tbrReport_Button6 = New System.Windows.Forms.ToolStripSeparator
            Me.email = New System.Windows.Forms.ToolStripButton
            Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
            Me.customize = New System.Windows.Forms.ToolStripButton
            Me.lblDescription = New System.Windows.Forms.Label
            Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
            Me.FraDescription = New System.Windows.Forms.Panel
            Me.deletefilter = New System.Windows.Forms.ToolStripButton
            Me.editfilter = New System.Windows.Forms.ToolStripButton
            Me.cboAdvancedFilters = New System.Windows.Forms.ComboBox
            Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
            Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
            Me.tbrAdvFilter = New System.Windows.Forms.ToolStrip
            Me.newfilter = New System.Windows.Forms.ToolStripButton
            Me.fraFilter = New System.Windows.Forms.Panel
            Me.fraAdvancedFilter = New System.Windows.Forms.Panel
            Me.lblSavedFilters = New System.Windows.Forms.Label
            Me.cboField = New System.Windows.Forms.ComboBox
            Me.cboOperator = New System.Windows.Forms.ComboBox
            Me.txtValue = New System.Windows.Forms.TextBox
            Me.lblQuickFilter = New System.Windows.Forms.Label
            Me.FraBack = New System.Windows.Forms.Panel
            Me.grdReportData = New System.Windows.Forms.DataGridView
            Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn
            Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn
            Me.tabReportTabs1.SuspendLayout()
            Me.fraReportInfoDisplayPanel.SuspendLayout()
            Me.fraTools.SuspendLayout()
            Me.tbrReport.SuspendLayout()
            Me.FraDescription.SuspendLayout()
            Me.TableLayoutPanel1.SuspendLayout()
            Me.tbrAdvFilter.SuspendLayout()
            Me.fraFilter.SuspendLayout()
            Me.fraAdvancedFilter.SuspendLayout()
            Me.FraBack.SuspendLayout()
            CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'tabReportTabs1
            '
            Me.tabReportTabs1.Controls.Add(Me.TabPage1)
            Me.tabReportTabs1.Controls.Add(Me.TabPage2)
            Me.tabReportTabs1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.tabReportTabs1.Location = New System.Drawing.Point(12, 3)
            Me.tabReportTabs1.Name = "tabReportTabs1"
            Me.tabReportTabs1.SelectedIndex = 0
            Me.tabReportTabs1.Size = New System.Drawing.Size(392, 84)
            Me.tabReportTabs1.TabIndex = 31
            '
            'TabPage1
            '
            Me.TabPage1.Location = New System.Drawing.Point(4, 22)
            Me.TabPage1.Name = "TabPage1"
            Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
            Me.TabPage1.Size = New System.Drawing.Size(384, 58)
            Me.TabPage1.TabIndex = 0
            Me.TabPage1.Text = "TabPage1"
            Me.TabPage1.UseVisualStyleBackColor = True
            '
            'TabPage2
            '
            Me.TabPage2.Location = New System.Drawing.Point(4, 22)
            Me.TabPage2.Name = "TabPage2"
            Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
            Me.TabPage2.Size = New System.Drawing.Size(384, 58)
            Me.TabPage2.TabIndex = 1
            Me.TabPage2.Text = "TabPage2"
            Me.TabPage2.UseVisualStyleBackColor = True
            '
            'txtObjectName
            '
            Me.txtObjectName.AcceptsReturn = True
            Me.txtObjectName.BackColor = System.Drawing.SystemColors.Control
            Me.txtObjectName.Cursor = System.Windows.Forms.Cursors.IBeam
            Me.txtObjectName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.txtObjectName.ForeColor = System.Drawing.SystemColors.WindowText
            Me.txtObjectName.Location = New System.Drawing.Point(540, 3)
            Me.txtObjectName.MaxLength = 0
            Me.txtObjectName.Name = "txtObjectName"
            Me.txtObjectName.ReadOnly = True
            Me.txtObjectName.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.txtObjectName.Size = New System.Drawing.Size(127, 20)
            Me.txtObjectName.TabIndex = 4
            '
            'txtServerName
            '
            Me.txtServerName.AcceptsReturn = True
            Me.txtServerName.BackColor = System.Drawing.SystemColors.Control
            Me.txtServerName.Cursor = System.Windows.Forms.Cursors.IBeam
            Me.txtServerName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.txtServerName.ForeColor = System.Drawing.SystemColors.WindowText
            Me.txtServerName.Location = New System.Drawing.Point(125, 30)
            Me.txtServerName.MaxLength = 0
            Me.txtServerName.Name = "txtServerName"
            Me.txtServerName.ReadOnly = True
            Me.txtServerName.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.txtServerName.Size = New System.Drawing.Size(135, 20)
            Me.txtServerName.TabIndex = 6
            '
            'cmdApplyQuickFilter
            '
            Me.cmdApplyQuickFilter.BackColor = System.Drawing.SystemColors.Control
            Me.cmdApplyQuickFilter.Cursor = System.Windows.Forms.Cursors.Default
            Me.cmdApplyQuickFilter.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cmdApplyQuickFilter.ForeColor = System.Drawing.SystemColors.ControlText
            Me.cmdApplyQuickFilter.Image = CType(resources.GetObject("cmdApplyQuickFilter.Image"), System.Drawing.Image)
            Me.cmdApplyQuickFilter.Location = New System.Drawing.Point(455, 4)
            Me.cmdApplyQuickFilter.Name = "cmdApplyQuickFilter"
            Me.cmdApplyQuickFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.cmdApplyQuickFilter.Size = New System.Drawing.Size(24, 21)
            Me.cmdApplyQuickFilter.TabIndex = 13
            Me.cmdApplyQuickFilter.TextAlign = System.Drawing.ContentAlignment.BottomCenter
            Me.ToolTip1.SetToolTip(Me.cmdApplyQuickFilter, "Go")
            Me.cmdApplyQuickFilter.UseVisualStyleBackColor = False
            '
            'cmdApplyAdvFilter
            '
            Me.cmdApplyAdvFilter.BackColor = System.Drawing.SystemColors.Control
            Me.cmdApplyAdvFilter.Cursor = System.Windows.Forms.Cursors.Default
            Me.cmdApplyAdvFilter.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cmdApplyAdvFilter.ForeColor = System.Drawing.SystemColors.ControlText
            Me.cmdApplyAdvFilter.Image = CType(resources.GetObject("cmdApplyAdvFilter.Image"), System.Drawing.Image)
            Me.cmdApplyAdvFilter.Location = New System.Drawing.Point(332, 2)
            Me.cmdApplyAdvFilter.Name = "cmdApplyAdvFilter"
            Me.cmdApplyAdvFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.cmdApplyAdvFilter.Size = New System.Drawing.Size(24, 22)
            Me.cmdApplyAdvFilter.TabIndex = 17
            Me.cmdApplyAdvFilter.TextAlign = System.Drawing.ContentAlignment.BottomCenter
            Me.ToolTip1.SetToolTip(Me.cmdApplyAdvFilter, "Go")
            Me.cmdApplyAdvFilter.UseVisualStyleBackColor = False
            '
            'cmdClearQuickFilter
            '
            Me.cmdClearQuickFilter.BackColor = System.Drawing.SystemColors.Control
            Me.cmdClearQuickFilter.Cursor = System.Windows.Forms.Cursors.Default
            Me.cmdClearQuickFilter.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cmdClearQuickFilter.ForeColor = System.Drawing.SystemColors.ControlText
            Me.cmdClearQuickFilter.Image = CType(resources.GetObject("cmdClearQuickFilter.Image"), System.Drawing.Image)
            Me.cmdClearQuickFilter.Location = New System.Drawing.Point(483, 4)
            Me.cmdClearQuickFilter.Name = "cmdClearQuickFilter"
            Me.cmdClearQuickFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.cmdClearQuickFilter.Size = New System.Drawing.Size(24, 21)
            Me.cmdClearQuickFilter.TabIndex = 14
            Me.cmdClearQuickFilter.TextAlign = System.Drawing.ContentAlignment.BottomCenter
            Me.ToolTip1.SetToolTip(Me.cmdClearQuickFilter, "Clear")
            Me.cmdClearQuickFilter.UseVisualStyleBackColor = False
            '
            'txtReportName
            '
            Me.txtReportName.AcceptsReturn = True
            Me.txtReportName.BackColor = System.Drawing.SystemColors.Control
            Me.txtReportName.Cursor = System.Windows.Forms.Cursors.IBeam
            Me.txtReportName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.txtReportName.ForeColor = System.Drawing.SystemColors.WindowText
            Me.txtReportName.Location = New System.Drawing.Point(125, 4)
            Me.txtReportName.MaxLength = 0
            Me.txtReportName.Name = "txtReportName"
            Me.txtReportName.ReadOnly = True
            Me.txtReportName.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.txtReportName.Size = New System.Drawing.Size(281, 20)
            Me.txtReportName.TabIndex = 1
            '
            'fraReportInfoDisplayPanel
            '
            Me.fraReportInfoDisplayPanel.BackColor = System.Drawing.SystemColors.Control
            Me.fraReportInfoDisplayPanel.Controls.Add(Me.lblReportTimeStamp)
            Me.fraReportInfoDisplayPanel.Controls.Add(Me.lblReportStatus)
            Me.fraReportInfoDisplayPanel.Controls.Add(Me.lblReportFilterStatus)
            Me.fraReportInfoDisplayPanel.Cursor = System.Windows.Forms.Cursors.Default
            Me.fraReportInfoDisplayPanel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.fraReportInfoDisplayPanel.ForeColor = System.Drawing.SystemColors.ControlText
            Me.fraReportInfoDisplayPanel.Location = New System.Drawing.Point(60, 115)
            Me.fraReportInfoDisplayPanel.Name = "fraReportInfoDisplayPanel"
            Me.fraReportInfoDisplayPanel.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.fraReportInfoDisplayPanel.Size = New System.Drawing.Size(291, 18)
            Me.fraReportInfoDisplayPanel.TabIndex = 30
            Me.fraReportInfoDisplayPanel.Text = "Frame2"
            '
            'lblReportTimeStamp
            '
            Me.lblReportTimeStamp.BackColor = System.Drawing.SystemColors.Window
            Me.lblReportTimeStamp.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblReportTimeStamp.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblReportTimeStamp.ForeColor = System.Drawing.SystemColors.WindowText
            Me.lblReportTimeStamp.Location = New System.Drawing.Point(0, 0)
            Me.lblReportTimeStamp.Name = "lblReportTimeStamp"
            Me.lblReportTimeStamp.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.lblReportTimeStamp.Size = New System.Drawing.Size(99, 12)
            Me.lblReportTimeStamp.TabIndex = 33
            Me.lblReportTimeStamp.Text = "Label1"
            '
            'lblReportStatus
            '
            Me.lblReportStatus.BackColor = System.Drawing.SystemColors.Window
            Me.lblReportStatus.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblReportStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblReportStatus.ForeColor = System.Drawing.SystemColors.WindowText
            Me.lblReportStatus.Location = New System.Drawing.Point(102, 0)
            Me.lblReportStatus.Name = "lblReportStatus"
            Me.lblReportStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.lblReportStatus.Size = New System.Drawing.Size(59, 14)
            Me.lblReportStatus.TabIndex = 32
            Me.lblReportStatus.Text = "Label2"
            '
            'lblReportFilterStatus
            '
            Me.lblReportFilterStatus.BackColor = System.Drawing.SystemColors.Window
            Me.lblReportFilterStatus.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblReportFilterStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblReportFilterStatus.ForeColor = System.Drawing.SystemColors.WindowText
            Me.lblReportFilterStatus.Location = New System.Drawing.Point(164, 0)
            Me.lblReportFilterStatus.Name = "lblReportFilterStatus"
            Me.lblReportFilterStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.lblReportFilterStatus.Size = New System.Drawing.Size(59, 14)
            Me.lblReportFilterStatus.TabIndex = 31
            Me.lblReportFilterStatus.Text = "Label1"
            '
            'lblObject
            '
            Me.lblObject.BackColor = System.Drawing.SystemColors.Control
            Me.lblObject.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblObject.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblObject.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblObject.Location = New System.Drawing.Point(417, 7)
            Me.lblObject.Name = "lblObject"
            Me.lblObject.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.lblObject.Size = New System.Drawing.Size(120, 13)
            Me.lblObject.TabIndex = 3
            Me.lblObject.Text = "Object Name:"
            Me.lblObject.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'fraTools
            '
            Me.fraTools.BackColor = System.Drawing.SystemColors.Control
            Me.fraTools.Controls.Add(Me.txtObjectName)
            Me.fraTools.Controls.Add(Me.txtServerName)
            Me.fraTools.Controls.Add(Me.txtReportName)
            Me.fraTools.Controls.Add(Me.lblObject)
            Me.fraTools.Controls.Add(Me.lblServerName)
            Me.fraTools.Controls.Add(Me.lblReportName)
            Me.fraTools.Cursor = System.Windows.Forms.Cursors.Default
            Me.fraTools.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.fraTools.ForeColor = System.Drawing.SystemColors.ControlText
            Me.fraTools.Location = New System.Drawing.Point(5, 39)
            Me.fraTools.Name = "fraTools"
            Me.fraTools.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.fraTools.Size = New System.Drawing.Size(701, 59)
            Me.fraTools.TabIndex = 29
            '
            'lblServerName
            '
            Me.lblServerName.AutoSize = True
            Me.lblServerName.BackColor = System.Drawing.SystemColors.Control
            Me.lblServerName.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblServerName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblServerName.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblServerName.Location = New System.Drawing.Point(6, 35)
            Me.lblServerName.Name = "lblServerName"
            Me.lblServerName.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.lblServerName.Size = New System.Drawing.Size(112, 13)
            Me.lblServerName.TabIndex = 5
            Me.lblServerName.Text = "Domain Controller:"
            '
            'lblReportName
            '
            Me.lblReportName.BackColor = System.Drawing.SystemColors.Control
            Me.lblReportName.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblReportName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblReportName.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblReportName.Location = New System.Drawing.Point(9, 7)
            Me.lblReportName.Name = "lblReportName"
            Me.lblReportName.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.lblReportName.Size = New System.Drawing.Size(109, 13)
            Me.lblReportName.TabIndex = 0
            Me.lblReportName.Text = "Report Name: "
            Me.lblReportName.TextAlign = System.Drawing.ContentAlignment.TopRight
            '
            'tbrReport
            '
            Me.tbrReport.BackColor = System.Drawing.SystemColors.Control
            Me.tbrReport.CanOverflow = False
            Me.tbrReport.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
            Me.tbrReport.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.export, Me.sep1, Me.preview, Me.sep2, Me.refreshdata, Me.FindData, Me.tbrFindValue, Me.tbrFindLabel, Me.ToolStripSeparator3, Me._tbrReport_Button6, Me.email, Me.ToolStripSeparator4, Me.customize})
            Me.tbrReport.Location = New System.Drawing.Point(0, 0)
            Me.tbrReport.Name = "tbrReport"
            Me.tbrReport.Size = New System.Drawing.Size(732, 28)
            Me.tbrReport.TabIndex = 29
            '
            'export
            '
            Me.export.ForeColor = System.Drawing.Color.Red
            Me.export.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.export.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
            Me.export.Name = "export"
            Me.export.Size = New System.Drawing.Size(44, 25)
            Me.export.Text = "Export"
            Me.export.ToolTipText = "Export"
            '
            'sep1
            '
            Me.sep1.AutoSize = False
            Me.sep1.Name = "sep1"
            Me.sep1.Size = New System.Drawing.Size(5, 22)
            '
            'preview
            '
            Me.preview.ForeColor = System.Drawing.Color.Red
            Me.preview.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.preview.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
            Me.preview.Name = "preview"
            Me.preview.Size = New System.Drawing.Size(82, 25)
            Me.preview.Text = "Print/Preview"
            Me.preview.ToolTipText = "Preview"
            Me.preview.Visible = False
            '
            'sep2
            '
            Me.sep2.AutoSize = False
            Me.sep2.Name = "sep2"
            Me.sep2.Size = New System.Drawing.Size(5, 22)
            Me.sep2.Visible = False
            '
            'refreshdata
            '
            Me.refreshdata.ForeColor = System.Drawing.Color.Red
            Me.refreshdata.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.refreshdata.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
            Me.refreshdata.Name = "refreshdata"
            Me.refreshdata.Size = New System.Drawing.Size(50, 25)
            Me.refreshdata.Text = "Refresh"
            Me.refreshdata.ToolTipText = "Refresh"
            '
            'FindData
            '
            Me.FindData.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
            Me.FindData.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
            Me.FindData.Image = CType(resources.GetObject("FindData.Image"), System.Drawing.Image)
            Me.FindData.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
            Me.FindData.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.FindData.Name = "FindData"
            Me.FindData.Size = New System.Drawing.Size(25, 25)
            '
            'tbrFindValue
            '
            Me.tbrFindValue.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
            Me.tbrFindValue.Name = "tbrFindValue"
            Me.tbrFindValue.Size = New System.Drawing.Size(100, 28)
            '
            'tbrFindLabel
            '
            Me.tbrFindLabel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
            Me.tbrFindLabel.Name = "tbrFindLabel"
            Me.tbrFindLabel.Size = New System.Drawing.Size(30, 25)
            Me.tbrFindLabel.Text = "Find"
            '
            'ToolStripSeparator3
            '
            Me.ToolStripSeparator3.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
            Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
            Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 28)
            '
            '_tbrReport_Button6
            '
            Me._tbrReport_Button6.AutoSize = False
            Me._tbrReport_Button6.Name = "_tbrReport_Button6"
            Me._tbrReport_Button6.Size = New System.Drawing.Size(5, 22)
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
            'ToolStripSeparator4
            '
            Me.ToolStripSeparator4.AutoSize = False
            Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
            Me.ToolStripSeparator4.Size = New System.Drawing.Size(5, 22)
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
            'lblDescription
            '
            Me.lblDescription.BackColor = System.Drawing.SystemColors.Control
            Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblDescription.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblDescription.Location = New System.Drawing.Point(6, 13)
            Me.lblDescription.Name = "lblDescription"
            Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.lblDescription.Size = New System.Drawing.Size(359, 18)
            Me.lblDescription.TabIndex = 29
            Me.lblDescription.Text = "[No Data Available]"
            Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.TopCenter
            '
            'ToolStripSeparator2
            '
            Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
            Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 24)
            '
            'FraDescription
            '
            Me.FraDescription.BackColor = System.Drawing.SystemColors.Control
            Me.FraDescription.Controls.Add(Me.lblDescription)
            Me.FraDescription.Cursor = System.Windows.Forms.Cursors.Default
            Me.FraDescription.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.FraDescription.ForeColor = System.Drawing.SystemColors.ControlText
            Me.FraDescription.Location = New System.Drawing.Point(42, 169)
            Me.FraDescription.Name = "FraDescription"
            Me.FraDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.FraDescription.Size = New System.Drawing.Size(367, 38)
            Me.FraDescription.TabIndex = 28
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
            'editfilter
            '
            Me.editfilter.AutoSize = False
            Me.editfilter.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
            Me.editfilter.Name = "editfilter"
            Me.editfilter.Size = New System.Drawing.Size(24, 22)
            Me.editfilter.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
            Me.editfilter.ToolTipText = "Edit Filter"
            '
            'cboAdvancedFilters
            '
            Me.cboAdvancedFilters.BackColor = System.Drawing.SystemColors.Window
            Me.cboAdvancedFilters.Cursor = System.Windows.Forms.Cursors.Default
            Me.cboAdvancedFilters.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cboAdvancedFilters.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cboAdvancedFilters.ForeColor = System.Drawing.SystemColors.WindowText
            Me.cboAdvancedFilters.Location = New System.Drawing.Point(95, 2)
            Me.cboAdvancedFilters.Name = "cboAdvancedFilters"
            Me.cboAdvancedFilters.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.cboAdvancedFilters.Size = New System.Drawing.Size(235, 22)
            Me.cboAdvancedFilters.TabIndex = 16
            '
            'ToolStripSeparator1
            '
            Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
            Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 24)
            '
            'TableLayoutPanel1
            '
            Me.TableLayoutPanel1.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Inset
            Me.TableLayoutPanel1.ColumnCount = 1
            Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.TableLayoutPanel1.Controls.Add(Me.tbrAdvFilter, 0, 0)
            Me.TableLayoutPanel1.Location = New System.Drawing.Point(360, -2)
            Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
            Me.TableLayoutPanel1.RowCount = 1
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.TableLayoutPanel1.Size = New System.Drawing.Size(90, 28)
            Me.TableLayoutPanel1.TabIndex = 20
            '
            'tbrAdvFilter
            '
            Me.tbrAdvFilter.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
            Me.tbrAdvFilter.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.newfilter, Me.ToolStripSeparator1, Me.editfilter, Me.ToolStripSeparator2, Me.deletefilter})
            Me.tbrAdvFilter.Location = New System.Drawing.Point(2, 2)
            Me.tbrAdvFilter.Name = "tbrAdvFilter"
            Me.tbrAdvFilter.Size = New System.Drawing.Size(86, 24)
            Me.tbrAdvFilter.TabIndex = 11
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
            'fraFilter
            '
            Me.fraFilter.BackColor = System.Drawing.SystemColors.Control
            Me.fraFilter.Controls.Add(Me.fraAdvancedFilter)
            Me.fraFilter.Controls.Add(Me.cboField)
            Me.fraFilter.Controls.Add(Me.cboOperator)
            Me.fraFilter.Controls.Add(Me.txtValue)
            Me.fraFilter.Controls.Add(Me.cmdApplyQuickFilter)
            Me.fraFilter.Controls.Add(Me.cmdClearQuickFilter)
            Me.fraFilter.Controls.Add(Me.lblQuickFilter)
            Me.fraFilter.Cursor = System.Windows.Forms.Cursors.Default
            Me.fraFilter.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.fraFilter.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.fraFilter.ForeColor = System.Drawing.SystemColors.ControlText
            Me.fraFilter.Location = New System.Drawing.Point(0, 395)
            Me.fraFilter.Name = "fraFilter"
            Me.fraFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.fraFilter.Size = New System.Drawing.Size(732, 55)
            Me.fraFilter.TabIndex = 31
            '
            'fraAdvancedFilter
            '
            Me.fraAdvancedFilter.Controls.Add(Me.TableLayoutPanel1)
            Me.fraAdvancedFilter.Controls.Add(Me.lblSavedFilters)
            Me.fraAdvancedFilter.Controls.Add(Me.cboAdvancedFilters)
            Me.fraAdvancedFilter.Controls.Add(Me.cmdApplyAdvFilter)
            Me.fraAdvancedFilter.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.fraAdvancedFilter.Location = New System.Drawing.Point(0, 30)
            Me.fraAdvancedFilter.Name = "fraAdvancedFilter"
            Me.fraAdvancedFilter.Size = New System.Drawing.Size(732, 25)
            Me.fraAdvancedFilter.TabIndex = 32
            '
            'lblSavedFilters
            '
            Me.lblSavedFilters.AutoSize = True
            Me.lblSavedFilters.BackColor = System.Drawing.SystemColors.Control
            Me.lblSavedFilters.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblSavedFilters.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblSavedFilters.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblSavedFilters.Location = New System.Drawing.Point(4, 7)
            Me.lblSavedFilters.Name = "lblSavedFilters"
            Me.lblSavedFilters.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.lblSavedFilters.Size = New System.Drawing.Size(91, 13)
            Me.lblSavedFilters.TabIndex = 15
            Me.lblSavedFilters.Text = "Advanced Filters:"
            '
            'cboField
            '
            Me.cboField.BackColor = System.Drawing.SystemColors.Window
            Me.cboField.Cursor = System.Windows.Forms.Cursors.Default
            Me.cboField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cboField.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cboField.ForeColor = System.Drawing.SystemColors.WindowText
            Me.cboField.Location = New System.Drawing.Point(95, 4)
            Me.cboField.Name = "cboField"
            Me.cboField.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.cboField.Size = New System.Drawing.Size(177, 22)
            Me.cboField.TabIndex = 10
            '
            'cboOperator
            '
            Me.cboOperator.BackColor = System.Drawing.SystemColors.Window
            Me.cboOperator.Cursor = System.Windows.Forms.Cursors.Default
            Me.cboOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cboOperator.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cboOperator.ForeColor = System.Drawing.SystemColors.WindowText
            Me.cboOperator.Location = New System.Drawing.Point(275, 4)
            Me.cboOperator.Name = "cboOperator"
            Me.cboOperator.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.cboOperator.Size = New System.Drawing.Size(55, 22)
            Me.cboOperator.TabIndex = 11
            '
            'txtValue
            '
            Me.txtValue.AcceptsReturn = True
            Me.txtValue.BackColor = System.Drawing.SystemColors.Window
            Me.txtValue.Cursor = System.Windows.Forms.Cursors.IBeam
            Me.txtValue.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.txtValue.ForeColor = System.Drawing.SystemColors.WindowText
            Me.txtValue.Location = New System.Drawing.Point(333, 4)
            Me.txtValue.MaxLength = 0
            Me.txtValue.Name = "txtValue"
            Me.txtValue.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.txtValue.Size = New System.Drawing.Size(119, 20)
            Me.txtValue.TabIndex = 12
            '
            'lblQuickFilter
            '
            Me.lblQuickFilter.AutoSize = True
            Me.lblQuickFilter.BackColor = System.Drawing.SystemColors.Control
            Me.lblQuickFilter.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblQuickFilter.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblQuickFilter.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblQuickFilter.Location = New System.Drawing.Point(31, 9)
            Me.lblQuickFilter.Name = "lblQuickFilter"
            Me.lblQuickFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.lblQuickFilter.Size = New System.Drawing.Size(64, 13)
            Me.lblQuickFilter.TabIndex = 9
            Me.lblQuickFilter.Text = "Quick Filter:"
            Me.lblQuickFilter.TextAlign = System.Drawing.ContentAlignment.TopRight
            '
            'FraBack
            '
            Me.FraBack.BackColor = System.Drawing.SystemColors.Control
            Me.FraBack.Controls.Add(Me.tabReportTabs1)
            Me.FraBack.Controls.Add(Me.fraReportInfoDisplayPanel)
            Me.FraBack.Controls.Add(Me.FraDescription)
            Me.FraBack.Controls.Add(Me.grdReportData)
            Me.FraBack.Cursor = System.Windows.Forms.Cursors.Default
            Me.FraBack.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.FraBack.ForeColor = System.Drawing.SystemColors.ControlText
            Me.FraBack.Location = New System.Drawing.Point(-29, 143)
            Me.FraBack.Name = "FraBack"
            Me.FraBack.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.FraBack.Size = New System.Drawing.Size(489, 318)
            Me.FraBack.TabIndex = 30
            '
            'grdReportData
            '
            Me.grdReportData.AllowUserToAddRows = False
            Me.grdReportData.AllowUserToDeleteRows = False
            Me.grdReportData.AllowUserToResizeRows = False
            Me.grdReportData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
            Me.grdReportData.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2})
            Me.grdReportData.Location = New System.Drawing.Point(6, 44)
            Me.grdReportData.Name = "grdReportData"
            Me.grdReportData.ReadOnly = True
            Me.grdReportData.RowHeadersVisible = False
            Me.grdReportData.Size = New System.Drawing.Size(471, 287)
            Me.grdReportData.TabIndex = 26
            '
            'Column1
            '
            Me.Column1.HeaderText = "Column1"
            Me.Column1.Name = "Column1"
            Me.Column1.ReadOnly = True
            '
            'Column2
            '
            Me.Column2.HeaderText = "Column2"
            Me.Column2.Name = "Column2"
            Me.Column2.ReadOnly = True
            '
            'frmBuiltinReport
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.BackColor = System.Drawing.SystemColors.Control
            Me.ClientSize = New System.Drawing.Size(732, 450)
            Me.Controls.Add(Me.tbrReport)
            Me.Controls.Add(Me.fraTools)
            Me.Controls.Add(Me.fraFilter)
            Me.Controls.Add(Me.FraBack)
            Me.Location = New System.Drawing.Point(4, 16)
            Me.MinimumSize = New System.Drawing.Size(220, 230)
            Me.Name = "frmBuiltinReport"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultBounds
            Me.Text = "Form1"
            Me.tabReportTabs1.ResumeLayout(False)
            Me.fraReportInfoDisplayPanel.ResumeLayout(False)
            Me.fraTools.ResumeLayout(False)
            Me.fraTools.PerformLayout()
            Me.tbrReport.ResumeLayout(False)
            Me.tbrReport.PerformLayout()
            Me.FraDescription.ResumeLayout(False)
            Me.TableLayoutPanel1.ResumeLayout(False)
            Me.TableLayoutPanel1.PerformLayout()
            Me.tbrAdvFilter.ResumeLayout(False)
            Me.tbrAdvFilter.PerformLayout()
            Me.fraFilter.ResumeLayout(False)
            Me.fraFilter.PerformLayout()
            Me.fraAdvancedFilter.ResumeLayout(False)
            Me.fraAdvancedFilter.PerformLayout()
            Me.FraBack.ResumeLayout(False)
            CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
#End Region
    End Class
End Namespace
