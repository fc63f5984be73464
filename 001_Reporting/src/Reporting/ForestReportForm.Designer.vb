Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ForestReportForm
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents cboAdvancedFilters As System.Windows.Forms.ComboBox
	Public WithEvents cboField As System.Windows.Forms.ComboBox
	Public WithEvents cboOperator As System.Windows.Forms.ComboBox
	Public WithEvents txtValue As System.Windows.Forms.TextBox
    Public WithEvents cmdApplyQuickFilter As System.Windows.Forms.Button
    Public WithEvents cmdApplyAdvFilter As System.Windows.Forms.Button
	Public WithEvents cmdClearQuickFilter As System.Windows.Forms.Button
	Public WithEvents lblQuickFilter As System.Windows.Forms.Label
	Public WithEvents lblSavedFilters As System.Windows.Forms.Label
	Public WithEvents fraFilter As System.Windows.Forms.Panel
	Public WithEvents lblReportTimeStamp As System.Windows.Forms.Label
	Public WithEvents lblReportStatus As System.Windows.Forms.Label
	Public WithEvents lblReportFilterStatus As System.Windows.Forms.Label
	Public WithEvents fraReportInfoDisplayPanel As System.Windows.Forms.Panel
	Public WithEvents lblDescription As System.Windows.Forms.Label
    Public WithEvents FraDescription As System.Windows.Forms.Panel
	Public WithEvents FraBack As System.Windows.Forms.Panel
	Public WithEvents txtObjectName As System.Windows.Forms.TextBox
	Public WithEvents txtServerName As System.Windows.Forms.TextBox
    Public WithEvents cmdChangeReport As System.Windows.Forms.Button
    Public WithEvents txtReportName As System.Windows.Forms.TextBox
	Public WithEvents lblObject As System.Windows.Forms.Label
	Public WithEvents lblServerName As System.Windows.Forms.Label
    Public WithEvents lblReportName As System.Windows.Forms.Label
    Public WithEvents fraTools As System.Windows.Forms.Panel
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ForestReportForm))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdApplyQuickFilter = New System.Windows.Forms.Button()
        Me.cmdApplyAdvFilter = New System.Windows.Forms.Button()
        Me.cmdClearQuickFilter = New System.Windows.Forms.Button()
        Me.fraFilter = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.tbrAdvFilter = New System.Windows.Forms.ToolStrip()
        Me.newfilter = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.editfilter = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.deletefilter = New System.Windows.Forms.ToolStripButton()
        Me.cboAdvancedFilters = New System.Windows.Forms.ComboBox()
        Me.cboField = New System.Windows.Forms.ComboBox()
        Me.cboOperator = New System.Windows.Forms.ComboBox()
        Me.txtValue = New System.Windows.Forms.TextBox()
        Me.lblQuickFilter = New System.Windows.Forms.Label()
        Me.lblSavedFilters = New System.Windows.Forms.Label()
        Me.FraBack = New System.Windows.Forms.Panel()
        Me.tabReportTabs1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.fraReportInfoDisplayPanel = New System.Windows.Forms.Panel()
        Me.lblReportTimeStamp = New System.Windows.Forms.Label()
        Me.lblReportStatus = New System.Windows.Forms.Label()
        Me.lblReportFilterStatus = New System.Windows.Forms.Label()
        Me.FraDescription = New System.Windows.Forms.Panel()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.grdReportData = New System.Windows.Forms.DataGridView()
        Me.fraTools = New System.Windows.Forms.Panel()
        Me.txtObjectName = New System.Windows.Forms.TextBox()
        Me.txtServerName = New System.Windows.Forms.TextBox()
        Me.cmdChangeReport = New System.Windows.Forms.Button()
        Me.txtReportName = New System.Windows.Forms.TextBox()
        Me.lblObject = New System.Windows.Forms.Label()
        Me.lblServerName = New System.Windows.Forms.Label()
        Me.lblReportName = New System.Windows.Forms.Label()
        Me.tbrReport = New System.Windows.Forms.ToolStrip()
        Me.export = New System.Windows.Forms.ToolStripButton()
        Me.sep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.preview = New System.Windows.Forms.ToolStripButton()
        Me.sep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.refreshdata = New System.Windows.Forms.ToolStripButton()
        Me._tbrReport_Button6 = New System.Windows.Forms.ToolStripSeparator()
        Me.FindData = New System.Windows.Forms.ToolStripButton()
        Me.tbrFindValue = New System.Windows.Forms.ToolStripTextBox()
        Me.tbrFindLabel = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.email = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.customize = New System.Windows.Forms.ToolStripButton()
        Me.fraFilter.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.tbrAdvFilter.SuspendLayout()
        Me.FraBack.SuspendLayout()
        Me.tabReportTabs1.SuspendLayout()
        Me.fraReportInfoDisplayPanel.SuspendLayout()
        Me.FraDescription.SuspendLayout()
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraTools.SuspendLayout()
        Me.tbrReport.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdApplyQuickFilter
        '
        Me.cmdApplyQuickFilter.BackColor = System.Drawing.SystemColors.Control
        Me.cmdApplyQuickFilter.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdApplyQuickFilter.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdApplyQuickFilter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdApplyQuickFilter.Image = CType(resources.GetObject("cmdApplyQuickFilter.Image"), System.Drawing.Image)
        Me.cmdApplyQuickFilter.Location = New System.Drawing.Point(460, 4)
        Me.cmdApplyQuickFilter.Name = "cmdApplyQuickFilter"
        Me.cmdApplyQuickFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdApplyQuickFilter.Size = New System.Drawing.Size(23, 21)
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
        Me.cmdApplyAdvFilter.Location = New System.Drawing.Point(338, 30)
        Me.cmdApplyAdvFilter.Name = "cmdApplyAdvFilter"
        Me.cmdApplyAdvFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdApplyAdvFilter.Size = New System.Drawing.Size(23, 21)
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
        Me.cmdClearQuickFilter.Location = New System.Drawing.Point(489, 4)
        Me.cmdClearQuickFilter.Name = "cmdClearQuickFilter"
        Me.cmdClearQuickFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClearQuickFilter.Size = New System.Drawing.Size(25, 21)
        Me.cmdClearQuickFilter.TabIndex = 14
        Me.cmdClearQuickFilter.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.cmdClearQuickFilter, "Clear")
        Me.cmdClearQuickFilter.UseVisualStyleBackColor = False
        '
        'fraFilter
        '
        Me.fraFilter.BackColor = System.Drawing.SystemColors.Control
        Me.fraFilter.Controls.Add(Me.TableLayoutPanel1)
        Me.fraFilter.Controls.Add(Me.cboAdvancedFilters)
        Me.fraFilter.Controls.Add(Me.cboField)
        Me.fraFilter.Controls.Add(Me.cboOperator)
        Me.fraFilter.Controls.Add(Me.txtValue)
        Me.fraFilter.Controls.Add(Me.cmdApplyQuickFilter)
        Me.fraFilter.Controls.Add(Me.cmdApplyAdvFilter)
        Me.fraFilter.Controls.Add(Me.cmdClearQuickFilter)
        Me.fraFilter.Controls.Add(Me.lblQuickFilter)
        Me.fraFilter.Controls.Add(Me.lblSavedFilters)
        Me.fraFilter.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraFilter.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraFilter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraFilter.Location = New System.Drawing.Point(96, 336)
        Me.fraFilter.Name = "fraFilter"
        Me.fraFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraFilter.Size = New System.Drawing.Size(605, 55)
        Me.fraFilter.TabIndex = 27
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Inset
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.tbrAdvFilter, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(368, 26)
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
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 24)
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
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 24)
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
        Me.cboAdvancedFilters.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboAdvancedFilters.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboAdvancedFilters.Location = New System.Drawing.Point(100, 30)
        Me.cboAdvancedFilters.Name = "cboAdvancedFilters"
        Me.cboAdvancedFilters.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboAdvancedFilters.Size = New System.Drawing.Size(235, 21)
        Me.cboAdvancedFilters.TabIndex = 16
        '
        'cboField
        '
        Me.cboField.BackColor = System.Drawing.SystemColors.Window
        Me.cboField.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboField.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboField.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboField.Location = New System.Drawing.Point(100, 4)
        Me.cboField.Name = "cboField"
        Me.cboField.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboField.Size = New System.Drawing.Size(177, 21)
        Me.cboField.TabIndex = 10
        '
        'cboOperator
        '
        Me.cboOperator.BackColor = System.Drawing.SystemColors.Window
        Me.cboOperator.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOperator.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboOperator.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboOperator.Location = New System.Drawing.Point(280, 4)
        Me.cboOperator.Name = "cboOperator"
        Me.cboOperator.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboOperator.Size = New System.Drawing.Size(55, 21)
        Me.cboOperator.TabIndex = 11
        '
        'txtValue
        '
        Me.txtValue.AcceptsReturn = True
        Me.txtValue.BackColor = System.Drawing.SystemColors.Window
        Me.txtValue.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtValue.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtValue.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtValue.Location = New System.Drawing.Point(338, 4)
        Me.txtValue.MaxLength = 0
        Me.txtValue.Name = "txtValue"
        Me.txtValue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtValue.Size = New System.Drawing.Size(119, 21)
        Me.txtValue.TabIndex = 12
        '
        'lblQuickFilter
        '
        Me.lblQuickFilter.BackColor = System.Drawing.SystemColors.Control
        Me.lblQuickFilter.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblQuickFilter.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblQuickFilter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblQuickFilter.Location = New System.Drawing.Point(24, 10)
        Me.lblQuickFilter.Name = "lblQuickFilter"
        Me.lblQuickFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblQuickFilter.Size = New System.Drawing.Size(70, 15)
        Me.lblQuickFilter.TabIndex = 9
        Me.lblQuickFilter.Text = "Quick Filter:"
        Me.lblQuickFilter.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSavedFilters
        '
        Me.lblSavedFilters.BackColor = System.Drawing.SystemColors.Control
        Me.lblSavedFilters.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSavedFilters.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSavedFilters.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSavedFilters.Location = New System.Drawing.Point(4, 36)
        Me.lblSavedFilters.Name = "lblSavedFilters"
        Me.lblSavedFilters.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSavedFilters.Size = New System.Drawing.Size(97, 15)
        Me.lblSavedFilters.TabIndex = 15
        Me.lblSavedFilters.Text = "Advanced Filters:"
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
        Me.FraBack.Location = New System.Drawing.Point(0, 100)
        Me.FraBack.Name = "FraBack"
        Me.FraBack.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FraBack.Size = New System.Drawing.Size(489, 343)
        Me.FraBack.TabIndex = 25
        '
        'tabReportTabs1
        '
        Me.tabReportTabs1.Controls.Add(Me.TabPage1)
        Me.tabReportTabs1.Controls.Add(Me.TabPage2)
        Me.tabReportTabs1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabReportTabs1.Location = New System.Drawing.Point(15, 18)
        Me.tabReportTabs1.Name = "tabReportTabs1"
        Me.tabReportTabs1.SelectedIndex = 0
        Me.tabReportTabs1.Size = New System.Drawing.Size(410, 86)
        Me.tabReportTabs1.TabIndex = 31
        '
        'TabPage1
        '
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(402, 60)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(402, 60)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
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
        Me.fraReportInfoDisplayPanel.Location = New System.Drawing.Point(60, 124)
        Me.fraReportInfoDisplayPanel.Name = "fraReportInfoDisplayPanel"
        Me.fraReportInfoDisplayPanel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraReportInfoDisplayPanel.Size = New System.Drawing.Size(291, 19)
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
        Me.lblReportTimeStamp.Size = New System.Drawing.Size(99, 13)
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
        Me.lblReportStatus.Size = New System.Drawing.Size(59, 15)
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
        Me.lblReportFilterStatus.Size = New System.Drawing.Size(59, 15)
        Me.lblReportFilterStatus.TabIndex = 31
        Me.lblReportFilterStatus.Text = "Label1"
        '
        'FraDescription
        '
        Me.FraDescription.BackColor = System.Drawing.SystemColors.Control
        Me.FraDescription.Controls.Add(Me.lblDescription)
        Me.FraDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.FraDescription.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FraDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FraDescription.Location = New System.Drawing.Point(42, 182)
        Me.FraDescription.Name = "FraDescription"
        Me.FraDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FraDescription.Size = New System.Drawing.Size(367, 41)
        Me.FraDescription.TabIndex = 28
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.SystemColors.Control
        Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDescription.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDescription.Location = New System.Drawing.Point(6, 14)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDescription.Size = New System.Drawing.Size(359, 19)
        Me.lblDescription.TabIndex = 29
        Me.lblDescription.Text = "[No Data Available]"
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'grdReportData
        '
        Me.grdReportData.AllowUserToAddRows = False
        Me.grdReportData.AllowUserToDeleteRows = False
        Me.grdReportData.AllowUserToResizeRows = False
        Me.grdReportData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdReportData.Location = New System.Drawing.Point(19, 110)
        Me.grdReportData.Name = "grdReportData"
        Me.grdReportData.Size = New System.Drawing.Size(438, 66)
        Me.grdReportData.TabIndex = 32
        '
        'fraTools
        '
        Me.fraTools.BackColor = System.Drawing.SystemColors.Control
        Me.fraTools.Controls.Add(Me.txtObjectName)
        Me.fraTools.Controls.Add(Me.txtServerName)
        Me.fraTools.Controls.Add(Me.cmdChangeReport)
        Me.fraTools.Controls.Add(Me.txtReportName)
        Me.fraTools.Controls.Add(Me.lblObject)
        Me.fraTools.Controls.Add(Me.lblServerName)
        Me.fraTools.Controls.Add(Me.lblReportName)
        Me.fraTools.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraTools.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraTools.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraTools.Location = New System.Drawing.Point(0, 33)
        Me.fraTools.Name = "fraTools"
        Me.fraTools.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraTools.Size = New System.Drawing.Size(701, 70)
        Me.fraTools.TabIndex = 19
        '
        'txtObjectName
        '
        Me.txtObjectName.AcceptsReturn = True
        Me.txtObjectName.BackColor = System.Drawing.SystemColors.Control
        Me.txtObjectName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtObjectName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtObjectName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtObjectName.Location = New System.Drawing.Point(510, 11)
        Me.txtObjectName.MaxLength = 0
        Me.txtObjectName.Name = "txtObjectName"
        Me.txtObjectName.ReadOnly = True
        Me.txtObjectName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtObjectName.Size = New System.Drawing.Size(127, 21)
        Me.txtObjectName.TabIndex = 4
        '
        'txtServerName
        '
        Me.txtServerName.AcceptsReturn = True
        Me.txtServerName.BackColor = System.Drawing.SystemColors.Control
        Me.txtServerName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtServerName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtServerName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtServerName.Location = New System.Drawing.Point(146, 41)
        Me.txtServerName.MaxLength = 0
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.ReadOnly = True
        Me.txtServerName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtServerName.Size = New System.Drawing.Size(127, 21)
        Me.txtServerName.TabIndex = 6
        '
        'cmdChangeReport
        '
        Me.cmdChangeReport.BackColor = System.Drawing.SystemColors.Control
        Me.cmdChangeReport.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdChangeReport.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdChangeReport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdChangeReport.Location = New System.Drawing.Point(387, 11)
        Me.cmdChangeReport.Name = "cmdChangeReport"
        Me.cmdChangeReport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdChangeReport.Size = New System.Drawing.Size(26, 22)
        Me.cmdChangeReport.TabIndex = 2
        Me.cmdChangeReport.Text = "..."
        Me.cmdChangeReport.UseVisualStyleBackColor = False
        '
        'txtReportName
        '
        Me.txtReportName.AcceptsReturn = True
        Me.txtReportName.BackColor = System.Drawing.SystemColors.Control
        Me.txtReportName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtReportName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtReportName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtReportName.Location = New System.Drawing.Point(146, 12)
        Me.txtReportName.MaxLength = 0
        Me.txtReportName.Name = "txtReportName"
        Me.txtReportName.ReadOnly = True
        Me.txtReportName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtReportName.Size = New System.Drawing.Size(231, 21)
        Me.txtReportName.TabIndex = 1
        '
        'lblObject
        '
        Me.lblObject.BackColor = System.Drawing.SystemColors.Control
        Me.lblObject.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblObject.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblObject.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblObject.Location = New System.Drawing.Point(422, 15)
        Me.lblObject.Name = "lblObject"
        Me.lblObject.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblObject.Size = New System.Drawing.Size(89, 13)
        Me.lblObject.TabIndex = 3
        Me.lblObject.Text = " Object Name:"
        '
        'lblServerName
        '
        Me.lblServerName.BackColor = System.Drawing.SystemColors.Control
        Me.lblServerName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblServerName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServerName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblServerName.Location = New System.Drawing.Point(6, 45)
        Me.lblServerName.Name = "lblServerName"
        Me.lblServerName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblServerName.Size = New System.Drawing.Size(141, 13)
        Me.lblServerName.TabIndex = 5
        Me.lblServerName.Text = "Global  Catalog Server:"
        '
        'lblReportName
        '
        Me.lblReportName.BackColor = System.Drawing.SystemColors.Control
        Me.lblReportName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblReportName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblReportName.Location = New System.Drawing.Point(42, 16)
        Me.lblReportName.Name = "lblReportName"
        Me.lblReportName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblReportName.Size = New System.Drawing.Size(105, 13)
        Me.lblReportName.TabIndex = 0
        Me.lblReportName.Text = "Report: "
        Me.lblReportName.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'tbrReport
        '
        Me.tbrReport.BackColor = System.Drawing.SystemColors.Control
        Me.tbrReport.CanOverflow = False
        Me.tbrReport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbrReport.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbrReport.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.export, Me.sep1, Me.preview, Me.sep2, Me.refreshdata, Me._tbrReport_Button6, Me.FindData, Me.tbrFindValue, Me.tbrFindLabel, Me.ToolStripSeparator3, Me.email, Me.ToolStripSeparator4, Me.customize})
        Me.tbrReport.Location = New System.Drawing.Point(0, 0)
        Me.tbrReport.Name = "tbrReport"
        Me.tbrReport.Size = New System.Drawing.Size(710, 28)
        Me.tbrReport.TabIndex = 29
        '
        'export
        '
        Me.export.ForeColor = System.Drawing.Color.Red
        Me.export.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.export.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.export.Name = "export"
        Me.export.Size = New System.Drawing.Size(43, 25)
        Me.export.Text = "Export"
        Me.export.ToolTipText = "Export"
        '
        'sep1
        '
        Me.sep1.Name = "sep1"
        Me.sep1.Size = New System.Drawing.Size(6, 28)
        '
        'preview
        '
        Me.preview.ForeColor = System.Drawing.Color.Red
        Me.preview.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.preview.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.preview.Name = "preview"
        Me.preview.Size = New System.Drawing.Size(75, 25)
        Me.preview.Text = "Print/Preview"
        Me.preview.ToolTipText = "Print/Preview"
        Me.preview.Visible = False
        '
        'sep2
        '
        Me.sep2.Name = "sep2"
        Me.sep2.Size = New System.Drawing.Size(6, 28)
        Me.sep2.Visible = False
        '
        'refreshdata
        '
        Me.refreshdata.ForeColor = System.Drawing.Color.Red
        Me.refreshdata.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.refreshdata.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.refreshdata.Name = "refreshdata"
        Me.refreshdata.Size = New System.Drawing.Size(49, 25)
        Me.refreshdata.Text = "Refresh"
        Me.refreshdata.ToolTipText = "Refresh"
        '
        '_tbrReport_Button6
        '
        Me._tbrReport_Button6.AutoSize = False
        Me._tbrReport_Button6.Name = "_tbrReport_Button6"
        Me._tbrReport_Button6.Size = New System.Drawing.Size(5, 22)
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
        Me.tbrFindLabel.Size = New System.Drawing.Size(27, 25)
        Me.tbrFindLabel.Text = "Find"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 28)
        '
        'email
        '
        Me.email.BackColor = System.Drawing.SystemColors.Control
        Me.email.ForeColor = System.Drawing.Color.Red
        Me.email.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.email.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.email.Name = "email"
        Me.email.Size = New System.Drawing.Size(39, 25)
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
        Me.customize.Size = New System.Drawing.Size(130, 25)
        Me.customize.Text = "Add/Remove columns"
        Me.customize.ToolTipText = "Add/Remove columns"
        '
        'ForestReportForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(710, 445)
        Me.Controls.Add(Me.tbrReport)
        Me.Controls.Add(Me.fraTools)
        Me.Controls.Add(Me.fraFilter)
        Me.Controls.Add(Me.FraBack)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(4, 16)
        Me.MinimumSize = New System.Drawing.Size(220, 230)
        Me.Name = "frmForestReports"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultBounds
        Me.Text = "Form1"
        Me.fraFilter.ResumeLayout(False)
        Me.fraFilter.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.tbrAdvFilter.ResumeLayout(False)
        Me.tbrAdvFilter.PerformLayout()
        Me.FraBack.ResumeLayout(False)
        Me.tabReportTabs1.ResumeLayout(False)
        Me.fraReportInfoDisplayPanel.ResumeLayout(False)
        Me.FraDescription.ResumeLayout(False)
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraTools.ResumeLayout(False)
        Me.fraTools.PerformLayout()
        Me.tbrReport.ResumeLayout(False)
        Me.tbrReport.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents tbrReport As System.Windows.Forms.ToolStrip
    Public WithEvents refreshdata As System.Windows.Forms.ToolStripButton
    Public WithEvents sep1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents export As System.Windows.Forms.ToolStripButton
    Public WithEvents sep2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents preview As System.Windows.Forms.ToolStripButton
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
	Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Public WithEvents tabReportTabs1 As System.Windows.Forms.TabControl
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Public WithEvents tbrAdvFilter As System.Windows.Forms.ToolStrip
    Public WithEvents newfilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents editfilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents deletefilter As System.Windows.Forms.ToolStripButton
    Public WithEvents grdReportData As System.Windows.Forms.DataGridView
    Friend WithEvents FindData As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbrFindValue As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents tbrFindLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents _tbrReport_Button6 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents customize As System.Windows.Forms.ToolStripButton
    Public WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents email As System.Windows.Forms.ToolStripButton
#End Region

End Class
End Namespace
