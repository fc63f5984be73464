Namespace Reporting
Partial Class CustomReportWizard
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CustomReportWizard))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me._components)
        Me.fraReportCriteria = New System.Windows.Forms.Panel()
        Me.txtReportCriteria = New System.Windows.Forms.TextBox()
        Me.cmdEditReportCriteria = New System.Windows.Forms.Button()
        Me.lblReportCriteria = New System.Windows.Forms.Label()
        Me.fraFieldsSelection = New System.Windows.Forms.Panel()
        Me.AttributesTabs = New System.Windows.Forms.TabControl()
        Me.SelectedTab = New System.Windows.Forms.TabPage()
        Me.tvwAvailableFields = New System.Windows.Forms.TreeView()
        Me.AllTab = New System.Windows.Forms.TabPage()
        Me.tvwAllAttributes = New System.Windows.Forms.TreeView()
        Me.cboReports = New System.Windows.Forms.ComboBox()
        Me.lvwAvailableFields = New System.Windows.Forms.ListView()
        Me.lblReportName = New System.Windows.Forms.Label()
        Me.cmdAddField = New System.Windows.Forms.Button()
        Me.cmdRemoveField = New System.Windows.Forms.Button()
        Me.cmdMoveFieldDown = New System.Windows.Forms.Button()
        Me.cmdMoveFieldUp = New System.Windows.Forms.Button()
        Me.lvwSelectedFields = New System.Windows.Forms.ListView()
        Me.lblObjectName = New System.Windows.Forms.Label()
        Me.lblObjectNameCaption = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.fraObjectSelection = New System.Windows.Forms.Panel()
        Me.tvwADObjects = New System.Windows.Forms.TreeView()
        Me.fraSaveReport = New System.Windows.Forms.Panel()
        Me.txtCustomReportName = New System.Windows.Forms.TextBox()
        Me.txtCustomReportDesc = New System.Windows.Forms.TextBox()
        Me.lblCustomReportName = New System.Windows.Forms.Label()
        Me.lblCustomReportDesc = New System.Windows.Forms.Label()
        Me.fraBanner = New System.Windows.Forms.Panel()
        Me.Picture1 = New System.Windows.Forms.PictureBox()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblAction = New System.Windows.Forms.Label()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.cmdNext = New System.Windows.Forms.Button()
        Me.cmdBack = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.Frame2 = New System.Windows.Forms.GroupBox()
        Me.Frame3 = New System.Windows.Forms.GroupBox()
        Me.ContextMenu = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.ConnectionManagerMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConnectMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RefreshMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.fraReportCriteria.SuspendLayout()
        Me.fraFieldsSelection.SuspendLayout()
        Me.AttributesTabs.SuspendLayout()
        Me.SelectedTab.SuspendLayout()
        Me.AllTab.SuspendLayout()
        Me.fraObjectSelection.SuspendLayout()
        Me.fraSaveReport.SuspendLayout()
        Me.fraBanner.SuspendLayout()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraReportCriteria
        '
        Me.fraReportCriteria.BackColor = System.Drawing.SystemColors.Control
        Me.fraReportCriteria.Controls.Add(Me.txtReportCriteria)
        Me.fraReportCriteria.Controls.Add(Me.cmdEditReportCriteria)
        Me.fraReportCriteria.Controls.Add(Me.lblReportCriteria)
        Me.fraReportCriteria.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraReportCriteria.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraReportCriteria.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraReportCriteria.Location = New System.Drawing.Point(0, 76)
        Me.fraReportCriteria.Name = "fraReportCriteria"
        Me.fraReportCriteria.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraReportCriteria.Size = New System.Drawing.Size(615, 261)
        Me.fraReportCriteria.TabIndex = 33
        '
        'txtReportCriteria
        '
        Me.txtReportCriteria.AcceptsReturn = True
        Me.txtReportCriteria.BackColor = System.Drawing.SystemColors.Window
        Me.txtReportCriteria.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtReportCriteria.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtReportCriteria.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtReportCriteria.Location = New System.Drawing.Point(66, 14)
        Me.txtReportCriteria.MaxLength = 0
        Me.txtReportCriteria.Multiline = True
        Me.txtReportCriteria.Name = "txtReportCriteria"
        Me.txtReportCriteria.ReadOnly = True
        Me.txtReportCriteria.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtReportCriteria.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtReportCriteria.Size = New System.Drawing.Size(465, 185)
        Me.txtReportCriteria.TabIndex = 12
        '
        'cmdEditReportCriteria
        '
        Me.cmdEditReportCriteria.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEditReportCriteria.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEditReportCriteria.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEditReportCriteria.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEditReportCriteria.Location = New System.Drawing.Point(460, 206)
        Me.cmdEditReportCriteria.Name = "cmdEditReportCriteria"
        Me.cmdEditReportCriteria.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEditReportCriteria.Size = New System.Drawing.Size(71, 23)
        Me.cmdEditReportCriteria.TabIndex = 13
        Me.cmdEditReportCriteria.Text = "&Edit Criteria"
        Me.cmdEditReportCriteria.UseVisualStyleBackColor = False
        '
        'lblReportCriteria
        '
        Me.lblReportCriteria.BackColor = System.Drawing.SystemColors.Control
        Me.lblReportCriteria.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblReportCriteria.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportCriteria.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblReportCriteria.Location = New System.Drawing.Point(21, 13)
        Me.lblReportCriteria.Name = "lblReportCriteria"
        Me.lblReportCriteria.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblReportCriteria.Size = New System.Drawing.Size(43, 17)
        Me.lblReportCriteria.TabIndex = 11
        Me.lblReportCriteria.Text = "Criteria: "
        '
        'fraFieldsSelection
        '
        Me.fraFieldsSelection.BackColor = System.Drawing.SystemColors.Control
        Me.fraFieldsSelection.Controls.Add(Me.AttributesTabs)
        Me.fraFieldsSelection.Controls.Add(Me.cboReports)
        Me.fraFieldsSelection.Controls.Add(Me.lvwAvailableFields)
        Me.fraFieldsSelection.Controls.Add(Me.lblReportName)
        Me.fraFieldsSelection.Controls.Add(Me.cmdAddField)
        Me.fraFieldsSelection.Controls.Add(Me.cmdRemoveField)
        Me.fraFieldsSelection.Controls.Add(Me.cmdMoveFieldDown)
        Me.fraFieldsSelection.Controls.Add(Me.cmdMoveFieldUp)
        Me.fraFieldsSelection.Controls.Add(Me.lvwSelectedFields)
        Me.fraFieldsSelection.Controls.Add(Me.lblObjectName)
        Me.fraFieldsSelection.Controls.Add(Me.lblObjectNameCaption)
        Me.fraFieldsSelection.Controls.Add(Me.Label2)
        Me.fraFieldsSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraFieldsSelection.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraFieldsSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraFieldsSelection.Location = New System.Drawing.Point(0, 76)
        Me.fraFieldsSelection.Name = "fraFieldsSelection"
        Me.fraFieldsSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraFieldsSelection.Size = New System.Drawing.Size(615, 263)
        Me.fraFieldsSelection.TabIndex = 24
        '
        'AttributesTabs
        '
        Me.AttributesTabs.Controls.Add(Me.SelectedTab)
        Me.AttributesTabs.Controls.Add(Me.AllTab)
        Me.AttributesTabs.Location = New System.Drawing.Point(9, 30)
        Me.AttributesTabs.Name = "tbctrlAttributes"
        Me.AttributesTabs.SelectedIndex = 0
        Me.AttributesTabs.Size = New System.Drawing.Size(262, 228)
        Me.AttributesTabs.TabIndex = 37
        '
        'SelectedTab
        '
        Me.SelectedTab.Controls.Add(Me.tvwAvailableFields)
        Me.SelectedTab.Location = New System.Drawing.Point(4, 22)
        Me.SelectedTab.Name = "tbpgSelected"
        Me.SelectedTab.Padding = New System.Windows.Forms.Padding(3)
        Me.SelectedTab.Size = New System.Drawing.Size(254, 202)
        Me.SelectedTab.TabIndex = 0
        Me.SelectedTab.Text = "General"
        Me.SelectedTab.UseVisualStyleBackColor = True
        '
        'tvwAvailableFields
        '
        Me.tvwAvailableFields.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvwAvailableFields.HideSelection = False
        Me.tvwAvailableFields.Indent = 20
        Me.tvwAvailableFields.ItemHeight = 18
        Me.tvwAvailableFields.Location = New System.Drawing.Point(3, 3)
        Me.tvwAvailableFields.Name = "tvwAvailableFields"
        Me.tvwAvailableFields.Size = New System.Drawing.Size(248, 196)
        Me.tvwAvailableFields.TabIndex = 32
        '
        'AllTab
        '
        Me.AllTab.Controls.Add(Me.tvwAllAttributes)
        Me.AllTab.Location = New System.Drawing.Point(4, 22)
        Me.AllTab.Name = "tbpgAll"
        Me.AllTab.Padding = New System.Windows.Forms.Padding(3)
        Me.AllTab.Size = New System.Drawing.Size(254, 202)
        Me.AllTab.TabIndex = 1
        Me.AllTab.Text = "All"
        Me.AllTab.UseVisualStyleBackColor = True
        '
        'tvwAllAttributes
        '
        Me.tvwAllAttributes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvwAllAttributes.HideSelection = False
        Me.tvwAllAttributes.Indent = 20
        Me.tvwAllAttributes.ItemHeight = 18
        Me.tvwAllAttributes.Location = New System.Drawing.Point(3, 3)
        Me.tvwAllAttributes.Name = "tvwAllAttributes"
        Me.tvwAllAttributes.Size = New System.Drawing.Size(248, 196)
        Me.tvwAllAttributes.TabIndex = 33
        '
        'cboReports
        '
        Me.cboReports.BackColor = System.Drawing.SystemColors.Window
        Me.cboReports.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboReports.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboReports.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboReports.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboReports.Location = New System.Drawing.Point(460, 3)
        Me.cboReports.Name = "cboReports"
        Me.cboReports.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboReports.Size = New System.Drawing.Size(167, 21)
        Me.cboReports.TabIndex = 34
        Me.cboReports.Visible = False
        '
        'lvwAvailableFields
        '
        Me.lvwAvailableFields.BackColor = System.Drawing.SystemColors.Window
        Me.lvwAvailableFields.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwAvailableFields.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwAvailableFields.LabelEdit = True
        Me.lvwAvailableFields.Location = New System.Drawing.Point(460, 30)
        Me.lvwAvailableFields.Name = "lvwAvailableFields"
        Me.lvwAvailableFields.Size = New System.Drawing.Size(253, 20)
        Me.lvwAvailableFields.TabIndex = 36
        Me.lvwAvailableFields.UseCompatibleStateImageBehavior = False
        Me.lvwAvailableFields.Visible = False
        '
        'lblReportName
        '
        Me.lblReportName.BackColor = System.Drawing.SystemColors.Control
        Me.lblReportName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblReportName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblReportName.Location = New System.Drawing.Point(374, 5)
        Me.lblReportName.Name = "lblReportName"
        Me.lblReportName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblReportName.Size = New System.Drawing.Size(80, 10)
        Me.lblReportName.TabIndex = 33
        Me.lblReportName.Text = "Report Name:"
        Me.lblReportName.Visible = False
        '
        'cmdAddField
        '
        Me.cmdAddField.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddField.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddField.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddField.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddField.Location = New System.Drawing.Point(277, 110)
        Me.cmdAddField.Name = "cmdAddField"
        Me.cmdAddField.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAddField.Size = New System.Drawing.Size(30, 27)
        Me.cmdAddField.TabIndex = 5
        Me.cmdAddField.Text = "&>>"
        Me.cmdAddField.UseVisualStyleBackColor = False
        '
        'cmdRemoveField
        '
        Me.cmdRemoveField.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRemoveField.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRemoveField.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRemoveField.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRemoveField.Location = New System.Drawing.Point(277, 154)
        Me.cmdRemoveField.Name = "cmdRemoveField"
        Me.cmdRemoveField.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRemoveField.Size = New System.Drawing.Size(30, 27)
        Me.cmdRemoveField.TabIndex = 6
        Me.cmdRemoveField.Text = "&<<"
        Me.cmdRemoveField.UseVisualStyleBackColor = False
        '
        'cmdMoveFieldDown
        '
        Me.cmdMoveFieldDown.BackColor = System.Drawing.SystemColors.Control
        Me.cmdMoveFieldDown.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdMoveFieldDown.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMoveFieldDown.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdMoveFieldDown.Image = CType(resources.GetObject("cmdMoveFieldDown.Image"), System.Drawing.Image)
        Me.cmdMoveFieldDown.Location = New System.Drawing.Point(572, 154)
        Me.cmdMoveFieldDown.Name = "cmdMoveFieldDown"
        Me.cmdMoveFieldDown.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdMoveFieldDown.Size = New System.Drawing.Size(30, 27)
        Me.cmdMoveFieldDown.TabIndex = 10
        Me.cmdMoveFieldDown.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdMoveFieldDown.UseVisualStyleBackColor = False
        '
        'cmdMoveFieldUp
        '
        Me.cmdMoveFieldUp.BackColor = System.Drawing.SystemColors.Control
        Me.cmdMoveFieldUp.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdMoveFieldUp.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMoveFieldUp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdMoveFieldUp.Image = CType(resources.GetObject("cmdMoveFieldUp.Image"), System.Drawing.Image)
        Me.cmdMoveFieldUp.Location = New System.Drawing.Point(572, 110)
        Me.cmdMoveFieldUp.Name = "cmdMoveFieldUp"
        Me.cmdMoveFieldUp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdMoveFieldUp.Size = New System.Drawing.Size(30, 27)
        Me.cmdMoveFieldUp.TabIndex = 9
        Me.cmdMoveFieldUp.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdMoveFieldUp.UseVisualStyleBackColor = False
        '
        'lvwSelectedFields
        '
        Me.lvwSelectedFields.BackColor = System.Drawing.SystemColors.Window
        Me.lvwSelectedFields.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSelectedFields.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwSelectedFields.LabelEdit = True
        Me.lvwSelectedFields.Location = New System.Drawing.Point(313, 53)
        Me.lvwSelectedFields.Name = "lvwSelectedFields"
        Me.lvwSelectedFields.Size = New System.Drawing.Size(253, 203)
        Me.lvwSelectedFields.TabIndex = 8
        Me.lvwSelectedFields.UseCompatibleStateImageBehavior = False
        '
        'lblObjectName
        '
        Me.lblObjectName.BackColor = System.Drawing.SystemColors.Control
        Me.lblObjectName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblObjectName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblObjectName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblObjectName.Location = New System.Drawing.Point(93, 4)
        Me.lblObjectName.Name = "lblObjectName"
        Me.lblObjectName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblObjectName.Size = New System.Drawing.Size(275, 13)
        Me.lblObjectName.TabIndex = 31
        Me.lblObjectName.Text = "Object Category:"
        '
        'lblObjectNameCaption
        '
        Me.lblObjectNameCaption.BackColor = System.Drawing.SystemColors.Control
        Me.lblObjectNameCaption.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblObjectNameCaption.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblObjectNameCaption.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblObjectNameCaption.Location = New System.Drawing.Point(6, 4)
        Me.lblObjectNameCaption.Name = "lblObjectNameCaption"
        Me.lblObjectNameCaption.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblObjectNameCaption.Size = New System.Drawing.Size(82, 13)
        Me.lblObjectNameCaption.TabIndex = 30
        Me.lblObjectNameCaption.Text = "Object Name:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(310, 34)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(82, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Selected Fields:"
        '
        'fraObjectSelection
        '
        Me.fraObjectSelection.BackColor = System.Drawing.SystemColors.Control
        Me.fraObjectSelection.Controls.Add(Me.tvwADObjects)
        Me.fraObjectSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraObjectSelection.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraObjectSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraObjectSelection.Location = New System.Drawing.Point(0, 76)
        Me.fraObjectSelection.Name = "fraObjectSelection"
        Me.fraObjectSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraObjectSelection.Size = New System.Drawing.Size(615, 259)
        Me.fraObjectSelection.TabIndex = 22
        '
        'tvwADObjects
        '
        Me.tvwADObjects.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwADObjects.HideSelection = False
        Me.tvwADObjects.Indent = 20
        Me.tvwADObjects.ItemHeight = 20
        Me.tvwADObjects.Location = New System.Drawing.Point(24, 4)
        Me.tvwADObjects.Margin = New System.Windows.Forms.Padding(10, 3, 3, 3)
        Me.tvwADObjects.Name = "tvwADObjects"
        Me.tvwADObjects.ShowLines = False
        Me.tvwADObjects.ShowPlusMinus = False
        Me.tvwADObjects.Size = New System.Drawing.Size(251, 239)
        Me.tvwADObjects.TabIndex = 0
        '
        'fraSaveReport
        '
        Me.fraSaveReport.BackColor = System.Drawing.SystemColors.Control
        Me.fraSaveReport.Controls.Add(Me.txtCustomReportName)
        Me.fraSaveReport.Controls.Add(Me.txtCustomReportDesc)
        Me.fraSaveReport.Controls.Add(Me.lblCustomReportName)
        Me.fraSaveReport.Controls.Add(Me.lblCustomReportDesc)
        Me.fraSaveReport.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraSaveReport.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraSaveReport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraSaveReport.Location = New System.Drawing.Point(0, 76)
        Me.fraSaveReport.Name = "fraSaveReport"
        Me.fraSaveReport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraSaveReport.Size = New System.Drawing.Size(615, 261)
        Me.fraSaveReport.TabIndex = 25
        '
        'txtCustomReportName
        '
        Me.txtCustomReportName.AcceptsReturn = True
        Me.txtCustomReportName.BackColor = System.Drawing.SystemColors.Window
        Me.txtCustomReportName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCustomReportName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCustomReportName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCustomReportName.Location = New System.Drawing.Point(129, 14)
        Me.txtCustomReportName.MaxLength = 0
        Me.txtCustomReportName.Name = "txtCustomReportName"
        Me.txtCustomReportName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCustomReportName.Size = New System.Drawing.Size(161, 20)
        Me.txtCustomReportName.TabIndex = 15
        '
        'txtCustomReportDesc
        '
        Me.txtCustomReportDesc.AcceptsReturn = True
        Me.txtCustomReportDesc.BackColor = System.Drawing.SystemColors.Window
        Me.txtCustomReportDesc.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCustomReportDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCustomReportDesc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCustomReportDesc.Location = New System.Drawing.Point(129, 40)
        Me.txtCustomReportDesc.MaxLength = 0
        Me.txtCustomReportDesc.Name = "txtCustomReportDesc"
        Me.txtCustomReportDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCustomReportDesc.Size = New System.Drawing.Size(449, 20)
        Me.txtCustomReportDesc.TabIndex = 17
        '
        'lblCustomReportName
        '
        Me.lblCustomReportName.BackColor = System.Drawing.SystemColors.Control
        Me.lblCustomReportName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCustomReportName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCustomReportName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCustomReportName.Location = New System.Drawing.Point(21, 14)
        Me.lblCustomReportName.Name = "lblCustomReportName"
        Me.lblCustomReportName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCustomReportName.Size = New System.Drawing.Size(84, 17)
        Me.lblCustomReportName.TabIndex = 14
        Me.lblCustomReportName.Text = "Report Name: "
        '
        'lblCustomReportDesc
        '
        Me.lblCustomReportDesc.BackColor = System.Drawing.SystemColors.Control
        Me.lblCustomReportDesc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCustomReportDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCustomReportDesc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCustomReportDesc.Location = New System.Drawing.Point(21, 42)
        Me.lblCustomReportDesc.Name = "lblCustomReportDesc"
        Me.lblCustomReportDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCustomReportDesc.Size = New System.Drawing.Size(104, 17)
        Me.lblCustomReportDesc.TabIndex = 16
        Me.lblCustomReportDesc.Text = "Report Description: "
        '
        'fraBanner
        '
        Me.fraBanner.BackColor = System.Drawing.Color.Transparent
        Me.fraBanner.BackgroundImage = CType(resources.GetObject("fraBanner.BackgroundImage"), System.Drawing.Image)
        Me.fraBanner.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.fraBanner.Controls.Add(Me.Picture1)
        Me.fraBanner.Controls.Add(Me.lblInfo)
        Me.fraBanner.Controls.Add(Me.lblAction)
        Me.fraBanner.Controls.Add(Me.lblDescription)
        Me.fraBanner.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraBanner.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraBanner.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraBanner.Location = New System.Drawing.Point(0, -4)
        Me.fraBanner.Name = "fraBanner"
        Me.fraBanner.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraBanner.Size = New System.Drawing.Size(617, 75)
        Me.fraBanner.TabIndex = 26
        '
        'Picture1
        '
        Me.Picture1.BackColor = System.Drawing.Color.Transparent
        Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Picture1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Picture1.Image = CType(resources.GetObject("Picture1.Image"), System.Drawing.Image)
        Me.Picture1.Location = New System.Drawing.Point(574, 23)
        Me.Picture1.Name = "Picture1"
        Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture1.Size = New System.Drawing.Size(32, 32)
        Me.Picture1.TabIndex = 32
        Me.Picture1.TabStop = False
        '
        'lblInfo
        '
        Me.lblInfo.AutoSize = True
        Me.lblInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInfo.Location = New System.Drawing.Point(6, 8)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInfo.Size = New System.Drawing.Size(111, 16)
        Me.lblInfo.TabIndex = 29
        Me.lblInfo.Text = "Select &Report: "
        '
        'lblAction
        '
        Me.lblAction.AutoSize = True
        Me.lblAction.BackColor = System.Drawing.Color.Transparent
        Me.lblAction.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAction.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAction.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAction.Location = New System.Drawing.Point(113, 8)
        Me.lblAction.Name = "lblAction"
        Me.lblAction.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAction.Size = New System.Drawing.Size(111, 16)
        Me.lblAction.TabIndex = 28
        Me.lblAction.Text = "Select &Report: "
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDescription.Location = New System.Drawing.Point(21, 28)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDescription.Size = New System.Drawing.Size(538, 41)
        Me.lblDescription.TabIndex = 27
        Me.lblDescription.Text = "Descriptive text"
        '
        'cmdNext
        '
        Me.cmdNext.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNext.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdNext.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNext.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdNext.Location = New System.Drawing.Point(459, 349)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdNext.Size = New System.Drawing.Size(71, 23)
        Me.cmdNext.TabIndex = 19
        Me.cmdNext.Text = "&Cancel"
        Me.cmdNext.UseVisualStyleBackColor = False
        '
        'cmdBack
        '
        Me.cmdBack.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBack.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdBack.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBack.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdBack.Location = New System.Drawing.Point(382, 349)
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdBack.Size = New System.Drawing.Size(71, 23)
        Me.cmdBack.TabIndex = 18
        Me.cmdBack.Text = "&OK"
        Me.cmdBack.UseVisualStyleBackColor = False
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(534, 349)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(71, 23)
        Me.cmdClose.TabIndex = 20
        Me.cmdClose.Text = "C&lose"
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(-2, 340)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(621, 2)
        Me.Frame2.TabIndex = 23
        Me.Frame2.TabStop = False
        '
        'Frame3
        '
        Me.Frame3.BackColor = System.Drawing.SystemColors.Control
        Me.Frame3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame3.Location = New System.Drawing.Point(-2, 72)
        Me.Frame3.Name = "Frame3"
        Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame3.Size = New System.Drawing.Size(623, 2)
        Me.Frame3.TabIndex = 21
        Me.Frame3.TabStop = False
        '
        'ContextMenu
        '
        Me.ContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConnectionManagerMenuItem, Me.ConnectMenuItem, Me.RefreshMenuItem})
        Me.ContextMenu.Name = "CtMenuStrip"
        Me.ContextMenu.Size = New System.Drawing.Size(200, 70)
        '
        'ConnectionManagerMenuItem
        '
        Me.ConnectionManagerMenuItem.Name = "tlstpConnectionManager"
        Me.ConnectionManagerMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.ConnectionManagerMenuItem.Text = "Connection Manager ..."
        '
        'ConnectMenuItem
        '
        Me.ConnectMenuItem.Name = "tlstpConnect"
        Me.ConnectMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.ConnectMenuItem.Text = "Connect ..."
        '
        'RefreshMenuItem
        '
        Me.RefreshMenuItem.Name = "tlstpRefresh"
        Me.RefreshMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.RefreshMenuItem.Text = "Refresh ..."
        '
        'CustomReportWizard
        '
        Me.AcceptButton = Me.cmdNext
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(617, 375)
        Me.Controls.Add(Me.fraBanner)
        Me.Controls.Add(Me.cmdNext)
        Me.Controls.Add(Me.cmdBack)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.Frame3)
        Me.Controls.Add(Me.fraFieldsSelection)
        Me.Controls.Add(Me.fraObjectSelection)
        Me.Controls.Add(Me.fraSaveReport)
        Me.Controls.Add(Me.fraReportCriteria)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNewCustomReportWizard"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Form1"
        Me.fraReportCriteria.ResumeLayout(False)
        Me.fraReportCriteria.PerformLayout()
        Me.fraFieldsSelection.ResumeLayout(False)
        Me.fraFieldsSelection.PerformLayout()
        Me.AttributesTabs.ResumeLayout(False)
        Me.SelectedTab.ResumeLayout(False)
        Me.AllTab.ResumeLayout(False)
        Me.fraObjectSelection.ResumeLayout(False)
        Me.fraSaveReport.ResumeLayout(False)
        Me.fraSaveReport.PerformLayout()
        Me.fraBanner.ResumeLayout(False)
        Me.fraBanner.PerformLayout()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
End Namespace
