Namespace Reporting
Partial Class PermissionsReportWizard
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me._components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PermissionsReportWizard))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me._components)
		Me.fraAccountSelection = New System.Windows.Forms.Panel
		Me.cboOperator = New System.Windows.Forms.ComboBox
		Me.cmdRemoveAccount = New System.Windows.Forms.Button
		Me.txtAccountName = New System.Windows.Forms.TextBox
		Me.cmdAddAccount = New System.Windows.Forms.Button
		Me.lvwAccountList = New System.Windows.Forms.ListView
		Me.lblAccount = New System.Windows.Forms.Label
		Me.fraSaveReport = New System.Windows.Forms.Panel
		Me.txtPermissionsReportName = New System.Windows.Forms.TextBox
		Me.txtPermissionsReportDesc = New System.Windows.Forms.TextBox
		Me.lblPermissionsReportName = New System.Windows.Forms.Label
		Me.lblPermissionsReportDesc = New System.Windows.Forms.Label
		Me.fraReportCriteria = New System.Windows.Forms.Panel
		Me.txtReportCriteria = New System.Windows.Forms.TextBox
		Me.cmdEditReportCriteria = New System.Windows.Forms.Button
		Me.lblReportCriteria = New System.Windows.Forms.Label
		Me.fraFieldsSelection = New System.Windows.Forms.Panel
		Me.cmdAddField = New System.Windows.Forms.Button
		Me.cmdRemoveField = New System.Windows.Forms.Button
		Me.cmdMoveFieldDown = New System.Windows.Forms.Button
		Me.cmdMoveFieldUp = New System.Windows.Forms.Button
		Me.lvwAvailableFields = New System.Windows.Forms.ListView
		Me.lvwSelectedFields = New System.Windows.Forms.ListView
		Me.Label1 = New System.Windows.Forms.Label
		Me.Label2 = New System.Windows.Forms.Label
		Me.fraContainerSelection = New System.Windows.Forms.Panel
		Me.txtDomainName = New System.Windows.Forms.TextBox
		Me.cmdBrowseContainer = New System.Windows.Forms.Button
		Me.cmdConnecttoServer = New System.Windows.Forms.Button
		Me.txtServerName = New System.Windows.Forms.TextBox
		Me.cmdEditContainerOptions = New System.Windows.Forms.Button
		Me.cmdRemoveContainer = New System.Windows.Forms.Button
		Me.optScanOption0 = New System.Windows.Forms.RadioButton
		Me.optScanOption1 = New System.Windows.Forms.RadioButton
		Me.lvwContainerList = New System.Windows.Forms.ListView
		Me.Label3 = New System.Windows.Forms.Label
		Me.lblServer = New System.Windows.Forms.Label
		Me.fraObjectSelection = New System.Windows.Forms.Panel
		Me.chkSelectAllObjects = New System.Windows.Forms.CheckBox
		Me.tvwADObjects = New System.Windows.Forms.TreeView
		Me.fraReportCategorySelection = New System.Windows.Forms.Panel
		Me.tvwReportCategory = New System.Windows.Forms.TreeView
		Me.fraBanner = New System.Windows.Forms.Panel
		Me.lblInfo = New System.Windows.Forms.Label
		Me.PictureBox1 = New System.Windows.Forms.PictureBox
		Me.lblAction = New System.Windows.Forms.Label
		Me.lblDescription = New System.Windows.Forms.Label
		Me.Picture1 = New System.Windows.Forms.PictureBox
		Me.cmdNext = New System.Windows.Forms.Button
		Me.cmdBack = New System.Windows.Forms.Button
		Me.cmdClose = New System.Windows.Forms.Button
		Me.Frame2 = New System.Windows.Forms.GroupBox
		Me.Frame3 = New System.Windows.Forms.GroupBox
		Me.img16by16 = New System.Windows.Forms.ImageList(Me._components)
		Me.fraAccountSelection.SuspendLayout()
		Me.fraSaveReport.SuspendLayout()
		Me.fraReportCriteria.SuspendLayout()
		Me.fraFieldsSelection.SuspendLayout()
		Me.fraContainerSelection.SuspendLayout()
		Me.fraObjectSelection.SuspendLayout()
		Me.fraReportCategorySelection.SuspendLayout()
		Me.fraBanner.SuspendLayout()
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'fraAccountSelection
		'
		Me.fraAccountSelection.BackColor = System.Drawing.SystemColors.Control
		Me.fraAccountSelection.Controls.Add(Me.cboOperator)
		Me.fraAccountSelection.Controls.Add(Me.cmdRemoveAccount)
		Me.fraAccountSelection.Controls.Add(Me.txtAccountName)
		Me.fraAccountSelection.Controls.Add(Me.cmdAddAccount)
		Me.fraAccountSelection.Controls.Add(Me.lvwAccountList)
		Me.fraAccountSelection.Controls.Add(Me.lblAccount)
		Me.fraAccountSelection.Cursor = System.Windows.Forms.Cursors.Default
		Me.fraAccountSelection.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraAccountSelection.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraAccountSelection.Location = New System.Drawing.Point(0, 71)
		Me.fraAccountSelection.Name = "fraAccountSelection"
		Me.fraAccountSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraAccountSelection.Size = New System.Drawing.Size(615, 235)
		Me.fraAccountSelection.TabIndex = 49
		'
		'cboOperator
		'
		Me.cboOperator.BackColor = System.Drawing.SystemColors.Window
		Me.cboOperator.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboOperator.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cboOperator.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboOperator.Location = New System.Drawing.Point(104, 15)
		Me.cboOperator.Name = "cboOperator"
		Me.cboOperator.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboOperator.Size = New System.Drawing.Size(117, 21)
		Me.cboOperator.TabIndex = 51
		'
		'cmdRemoveAccount
		'
		Me.cmdRemoveAccount.BackColor = System.Drawing.SystemColors.Control
		Me.cmdRemoveAccount.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdRemoveAccount.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdRemoveAccount.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdRemoveAccount.Location = New System.Drawing.Point(448, 206)
		Me.cmdRemoveAccount.Name = "cmdRemoveAccount"
		Me.cmdRemoveAccount.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdRemoveAccount.Size = New System.Drawing.Size(81, 22)
		Me.cmdRemoveAccount.TabIndex = 7
		Me.cmdRemoveAccount.Text = "Re&move"
		Me.cmdRemoveAccount.UseVisualStyleBackColor = False
		'
		'txtAccountName
		'
		Me.txtAccountName.AcceptsReturn = True
		Me.txtAccountName.BackColor = System.Drawing.SystemColors.Window
		Me.txtAccountName.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtAccountName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtAccountName.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtAccountName.Location = New System.Drawing.Point(223, 15)
		Me.txtAccountName.MaxLength = 0
		Me.txtAccountName.Name = "txtAccountName"
		Me.txtAccountName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtAccountName.Size = New System.Drawing.Size(219, 20)
		Me.txtAccountName.TabIndex = 4
		'
		'cmdAddAccount
		'
		Me.cmdAddAccount.BackColor = System.Drawing.SystemColors.Control
		Me.cmdAddAccount.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdAddAccount.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdAddAccount.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdAddAccount.Location = New System.Drawing.Point(448, 15)
		Me.cmdAddAccount.Name = "cmdAddAccount"
		Me.cmdAddAccount.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdAddAccount.Size = New System.Drawing.Size(81, 22)
		Me.cmdAddAccount.TabIndex = 5
		Me.cmdAddAccount.Text = "A&dd to list"
		Me.cmdAddAccount.UseVisualStyleBackColor = False
		'
		'lvwAccountList
		'
		Me.lvwAccountList.BackColor = System.Drawing.SystemColors.Window
		Me.lvwAccountList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lvwAccountList.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lvwAccountList.LabelEdit = True
		Me.lvwAccountList.Location = New System.Drawing.Point(20, 43)
		Me.lvwAccountList.Name = "lvwAccountList"
		Me.lvwAccountList.Size = New System.Drawing.Size(514, 159)
		Me.lvwAccountList.TabIndex = 6
		Me.lvwAccountList.UseCompatibleStateImageBehavior = False
		'
		'lblAccount
		'
		Me.lblAccount.BackColor = System.Drawing.SystemColors.Control
		Me.lblAccount.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblAccount.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblAccount.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblAccount.Location = New System.Drawing.Point(20, 19)
		Me.lblAccount.Name = "lblAccount"
		Me.lblAccount.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblAccount.Size = New System.Drawing.Size(83, 12)
		Me.lblAccount.TabIndex = 3
		Me.lblAccount.Text = "&Account Name:"
		'
		'fraSaveReport
		'
		Me.fraSaveReport.BackColor = System.Drawing.SystemColors.Control
		Me.fraSaveReport.Controls.Add(Me.txtPermissionsReportName)
		Me.fraSaveReport.Controls.Add(Me.txtPermissionsReportDesc)
		Me.fraSaveReport.Controls.Add(Me.lblPermissionsReportName)
		Me.fraSaveReport.Controls.Add(Me.lblPermissionsReportDesc)
		Me.fraSaveReport.Cursor = System.Windows.Forms.Cursors.Default
		Me.fraSaveReport.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraSaveReport.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraSaveReport.Location = New System.Drawing.Point(0, 71)
		Me.fraSaveReport.Name = "fraSaveReport"
		Me.fraSaveReport.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraSaveReport.Size = New System.Drawing.Size(615, 235)
		Me.fraSaveReport.TabIndex = 41
		'
		'txtPermissionsReportName
		'
		Me.txtPermissionsReportName.AcceptsReturn = True
		Me.txtPermissionsReportName.BackColor = System.Drawing.SystemColors.Window
		Me.txtPermissionsReportName.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtPermissionsReportName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtPermissionsReportName.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtPermissionsReportName.Location = New System.Drawing.Point(124, 13)
		Me.txtPermissionsReportName.MaxLength = 0
		Me.txtPermissionsReportName.Name = "txtPermissionsReportName"
		Me.txtPermissionsReportName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtPermissionsReportName.Size = New System.Drawing.Size(161, 20)
		Me.txtPermissionsReportName.TabIndex = 31
		'
		'txtPermissionsReportDesc
		'
		Me.txtPermissionsReportDesc.AcceptsReturn = True
		Me.txtPermissionsReportDesc.BackColor = System.Drawing.SystemColors.Window
		Me.txtPermissionsReportDesc.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtPermissionsReportDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtPermissionsReportDesc.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtPermissionsReportDesc.Location = New System.Drawing.Point(124, 37)
		Me.txtPermissionsReportDesc.MaxLength = 0
		Me.txtPermissionsReportDesc.Name = "txtPermissionsReportDesc"
		Me.txtPermissionsReportDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtPermissionsReportDesc.Size = New System.Drawing.Size(449, 20)
		Me.txtPermissionsReportDesc.TabIndex = 33
		'
		'lblPermissionsReportName
		'
		Me.lblPermissionsReportName.AutoSize = True
		Me.lblPermissionsReportName.BackColor = System.Drawing.SystemColors.Control
		Me.lblPermissionsReportName.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblPermissionsReportName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblPermissionsReportName.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblPermissionsReportName.Location = New System.Drawing.Point(21, 13)
		Me.lblPermissionsReportName.Name = "lblPermissionsReportName"
		Me.lblPermissionsReportName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblPermissionsReportName.Size = New System.Drawing.Size(76, 13)
		Me.lblPermissionsReportName.TabIndex = 30
		Me.lblPermissionsReportName.Text = "Report Name: "
		'
		'lblPermissionsReportDesc
		'
		Me.lblPermissionsReportDesc.AutoSize = True
		Me.lblPermissionsReportDesc.BackColor = System.Drawing.SystemColors.Control
		Me.lblPermissionsReportDesc.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblPermissionsReportDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblPermissionsReportDesc.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblPermissionsReportDesc.Location = New System.Drawing.Point(21, 39)
		Me.lblPermissionsReportDesc.Name = "lblPermissionsReportDesc"
		Me.lblPermissionsReportDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblPermissionsReportDesc.Size = New System.Drawing.Size(101, 13)
		Me.lblPermissionsReportDesc.TabIndex = 32
		Me.lblPermissionsReportDesc.Text = "Report Description: "
		'
		'fraReportCriteria
		'
		Me.fraReportCriteria.BackColor = System.Drawing.SystemColors.Control
		Me.fraReportCriteria.Controls.Add(Me.txtReportCriteria)
		Me.fraReportCriteria.Controls.Add(Me.cmdEditReportCriteria)
		Me.fraReportCriteria.Controls.Add(Me.lblReportCriteria)
		Me.fraReportCriteria.Cursor = System.Windows.Forms.Cursors.Default
		Me.fraReportCriteria.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraReportCriteria.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraReportCriteria.Location = New System.Drawing.Point(0, 71)
		Me.fraReportCriteria.Name = "fraReportCriteria"
		Me.fraReportCriteria.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraReportCriteria.Size = New System.Drawing.Size(615, 235)
		Me.fraReportCriteria.TabIndex = 47
		'
		'txtReportCriteria
		'
		Me.txtReportCriteria.AcceptsReturn = True
		Me.txtReportCriteria.BackColor = System.Drawing.SystemColors.Window
		Me.txtReportCriteria.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtReportCriteria.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtReportCriteria.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtReportCriteria.Location = New System.Drawing.Point(66, 15)
		Me.txtReportCriteria.MaxLength = 0
		Me.txtReportCriteria.Multiline = True
		Me.txtReportCriteria.Name = "txtReportCriteria"
		Me.txtReportCriteria.ReadOnly = True
		Me.txtReportCriteria.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtReportCriteria.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.txtReportCriteria.Size = New System.Drawing.Size(465, 176)
		Me.txtReportCriteria.TabIndex = 28
		'
		'cmdEditReportCriteria
		'
		Me.cmdEditReportCriteria.BackColor = System.Drawing.SystemColors.Control
		Me.cmdEditReportCriteria.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdEditReportCriteria.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdEditReportCriteria.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdEditReportCriteria.Location = New System.Drawing.Point(460, 199)
		Me.cmdEditReportCriteria.Name = "cmdEditReportCriteria"
		Me.cmdEditReportCriteria.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdEditReportCriteria.Size = New System.Drawing.Size(71, 23)
		Me.cmdEditReportCriteria.TabIndex = 29
		Me.cmdEditReportCriteria.Text = "&Edit Criteria"
		Me.cmdEditReportCriteria.UseVisualStyleBackColor = False
		'
		'lblReportCriteria
		'
		Me.lblReportCriteria.BackColor = System.Drawing.SystemColors.Control
		Me.lblReportCriteria.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblReportCriteria.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblReportCriteria.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblReportCriteria.Location = New System.Drawing.Point(21, 15)
		Me.lblReportCriteria.Name = "lblReportCriteria"
		Me.lblReportCriteria.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblReportCriteria.Size = New System.Drawing.Size(43, 16)
		Me.lblReportCriteria.TabIndex = 27
		Me.lblReportCriteria.Text = "Criteria: "
		'
		'fraFieldsSelection
		'
		Me.fraFieldsSelection.BackColor = System.Drawing.SystemColors.Control
		Me.fraFieldsSelection.Controls.Add(Me.cmdAddField)
		Me.fraFieldsSelection.Controls.Add(Me.cmdRemoveField)
		Me.fraFieldsSelection.Controls.Add(Me.cmdMoveFieldDown)
		Me.fraFieldsSelection.Controls.Add(Me.cmdMoveFieldUp)
		Me.fraFieldsSelection.Controls.Add(Me.lvwAvailableFields)
		Me.fraFieldsSelection.Controls.Add(Me.lvwSelectedFields)
		Me.fraFieldsSelection.Controls.Add(Me.Label1)
		Me.fraFieldsSelection.Controls.Add(Me.Label2)
		Me.fraFieldsSelection.Cursor = System.Windows.Forms.Cursors.Default
		Me.fraFieldsSelection.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraFieldsSelection.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraFieldsSelection.Location = New System.Drawing.Point(0, 71)
		Me.fraFieldsSelection.Name = "fraFieldsSelection"
		Me.fraFieldsSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraFieldsSelection.Size = New System.Drawing.Size(615, 235)
		Me.fraFieldsSelection.TabIndex = 40
		'
		'cmdAddField
		'
		Me.cmdAddField.BackColor = System.Drawing.SystemColors.Control
		Me.cmdAddField.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdAddField.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdAddField.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdAddField.Location = New System.Drawing.Point(278, 82)
		Me.cmdAddField.Name = "cmdAddField"
		Me.cmdAddField.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdAddField.Size = New System.Drawing.Size(30, 25)
		Me.cmdAddField.TabIndex = 21
		Me.cmdAddField.Text = "&>>"
		Me.cmdAddField.UseVisualStyleBackColor = False
		'
		'cmdRemoveField
		'
		Me.cmdRemoveField.BackColor = System.Drawing.SystemColors.Control
		Me.cmdRemoveField.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdRemoveField.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdRemoveField.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdRemoveField.Location = New System.Drawing.Point(278, 123)
		Me.cmdRemoveField.Name = "cmdRemoveField"
		Me.cmdRemoveField.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdRemoveField.Size = New System.Drawing.Size(30, 25)
		Me.cmdRemoveField.TabIndex = 22
		Me.cmdRemoveField.Text = "&<<"
		Me.cmdRemoveField.UseVisualStyleBackColor = False
		'
		'cmdMoveFieldDown
		'
		Me.cmdMoveFieldDown.BackColor = System.Drawing.SystemColors.Control
		Me.cmdMoveFieldDown.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdMoveFieldDown.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdMoveFieldDown.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdMoveFieldDown.Image = CType(resources.GetObject("cmdMoveFieldDown.Image"), System.Drawing.Image)
		Me.cmdMoveFieldDown.Location = New System.Drawing.Point(570, 123)
		Me.cmdMoveFieldDown.Name = "cmdMoveFieldDown"
		Me.cmdMoveFieldDown.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdMoveFieldDown.Size = New System.Drawing.Size(30, 25)
		Me.cmdMoveFieldDown.TabIndex = 26
		Me.cmdMoveFieldDown.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.cmdMoveFieldDown.UseVisualStyleBackColor = False
		'
		'cmdMoveFieldUp
		'
		Me.cmdMoveFieldUp.BackColor = System.Drawing.SystemColors.Control
		Me.cmdMoveFieldUp.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdMoveFieldUp.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdMoveFieldUp.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdMoveFieldUp.Image = CType(resources.GetObject("cmdMoveFieldUp.Image"), System.Drawing.Image)
		Me.cmdMoveFieldUp.Location = New System.Drawing.Point(570, 82)
		Me.cmdMoveFieldUp.Name = "cmdMoveFieldUp"
		Me.cmdMoveFieldUp.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdMoveFieldUp.Size = New System.Drawing.Size(30, 25)
		Me.cmdMoveFieldUp.TabIndex = 25
		Me.cmdMoveFieldUp.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.cmdMoveFieldUp.UseVisualStyleBackColor = False
		'
		'lvwAvailableFields
		'
		Me.lvwAvailableFields.BackColor = System.Drawing.SystemColors.Window
		Me.lvwAvailableFields.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lvwAvailableFields.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lvwAvailableFields.LabelEdit = True
		Me.lvwAvailableFields.Location = New System.Drawing.Point(21, 33)
		Me.lvwAvailableFields.Name = "lvwAvailableFields"
		Me.lvwAvailableFields.Size = New System.Drawing.Size(253, 166)
		Me.lvwAvailableFields.TabIndex = 20
		Me.lvwAvailableFields.UseCompatibleStateImageBehavior = False
		'
		'lvwSelectedFields
		'
		Me.lvwSelectedFields.BackColor = System.Drawing.SystemColors.Window
		Me.lvwSelectedFields.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lvwSelectedFields.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lvwSelectedFields.LabelEdit = True
		Me.lvwSelectedFields.Location = New System.Drawing.Point(312, 33)
		Me.lvwSelectedFields.Name = "lvwSelectedFields"
		Me.lvwSelectedFields.Size = New System.Drawing.Size(253, 166)
		Me.lvwSelectedFields.TabIndex = 24
		Me.lvwSelectedFields.UseCompatibleStateImageBehavior = False
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.BackColor = System.Drawing.SystemColors.Control
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label1.Location = New System.Drawing.Point(21, 15)
		Me.Label1.Name = "Label1"
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.Size = New System.Drawing.Size(83, 13)
		Me.Label1.TabIndex = 19
		Me.Label1.Text = "Available Fields:"
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.BackColor = System.Drawing.SystemColors.Control
		Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label2.Location = New System.Drawing.Point(314, 15)
		Me.Label2.Name = "Label2"
		Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label2.Size = New System.Drawing.Size(82, 13)
		Me.Label2.TabIndex = 23
		Me.Label2.Text = "Selected Fields:"
		'
		'fraContainerSelection
		'
		Me.fraContainerSelection.BackColor = System.Drawing.SystemColors.Control
		Me.fraContainerSelection.Controls.Add(Me.txtDomainName)
		Me.fraContainerSelection.Controls.Add(Me.cmdBrowseContainer)
		Me.fraContainerSelection.Controls.Add(Me.cmdConnecttoServer)
		Me.fraContainerSelection.Controls.Add(Me.txtServerName)
		Me.fraContainerSelection.Controls.Add(Me.cmdEditContainerOptions)
		Me.fraContainerSelection.Controls.Add(Me.cmdRemoveContainer)
		Me.fraContainerSelection.Controls.Add(Me.optScanOption0)
		Me.fraContainerSelection.Controls.Add(Me.optScanOption1)
		Me.fraContainerSelection.Controls.Add(Me.lvwContainerList)
		Me.fraContainerSelection.Controls.Add(Me.Label3)
		Me.fraContainerSelection.Controls.Add(Me.lblServer)
		Me.fraContainerSelection.Cursor = System.Windows.Forms.Cursors.Default
		Me.fraContainerSelection.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraContainerSelection.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraContainerSelection.Location = New System.Drawing.Point(0, 71)
		Me.fraContainerSelection.Name = "fraContainerSelection"
		Me.fraContainerSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraContainerSelection.Size = New System.Drawing.Size(615, 235)
		Me.fraContainerSelection.TabIndex = 50
		'
		'txtDomainName
		'
		Me.txtDomainName.AcceptsReturn = True
		Me.txtDomainName.BackColor = System.Drawing.SystemColors.Control
		Me.txtDomainName.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtDomainName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtDomainName.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtDomainName.Location = New System.Drawing.Point(142, 41)
		Me.txtDomainName.MaxLength = 0
		Me.txtDomainName.Name = "txtDomainName"
		Me.txtDomainName.ReadOnly = True
		Me.txtDomainName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtDomainName.Size = New System.Drawing.Size(227, 20)
		Me.txtDomainName.TabIndex = 12
		'
		'cmdBrowseContainer
		'
		Me.cmdBrowseContainer.BackColor = System.Drawing.SystemColors.Control
		Me.cmdBrowseContainer.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdBrowseContainer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdBrowseContainer.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdBrowseContainer.Location = New System.Drawing.Point(532, 117)
		Me.cmdBrowseContainer.Name = "cmdBrowseContainer"
		Me.cmdBrowseContainer.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdBrowseContainer.Size = New System.Drawing.Size(71, 23)
		Me.cmdBrowseContainer.TabIndex = 16
		Me.cmdBrowseContainer.Text = "B&rowse..."
		Me.cmdBrowseContainer.UseVisualStyleBackColor = False
		'
		'cmdConnecttoServer
		'
		Me.cmdConnecttoServer.BackColor = System.Drawing.SystemColors.Control
		Me.cmdConnecttoServer.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdConnecttoServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdConnecttoServer.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdConnecttoServer.Location = New System.Drawing.Point(375, 15)
		Me.cmdConnecttoServer.Name = "cmdConnecttoServer"
		Me.cmdConnecttoServer.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdConnecttoServer.Size = New System.Drawing.Size(71, 22)
		Me.cmdConnecttoServer.TabIndex = 10
		Me.cmdConnecttoServer.Text = "Selec&t ..."
		Me.cmdConnecttoServer.UseVisualStyleBackColor = False
		'
		'txtServerName
		'
		Me.txtServerName.AcceptsReturn = True
		Me.txtServerName.BackColor = System.Drawing.SystemColors.Control
		Me.txtServerName.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtServerName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtServerName.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtServerName.Location = New System.Drawing.Point(142, 15)
		Me.txtServerName.MaxLength = 0
		Me.txtServerName.Name = "txtServerName"
		Me.txtServerName.ReadOnly = True
		Me.txtServerName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtServerName.Size = New System.Drawing.Size(227, 20)
		Me.txtServerName.TabIndex = 9
		'
		'cmdEditContainerOptions
		'
		Me.cmdEditContainerOptions.BackColor = System.Drawing.SystemColors.Control
		Me.cmdEditContainerOptions.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdEditContainerOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdEditContainerOptions.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdEditContainerOptions.Location = New System.Drawing.Point(365, 210)
		Me.cmdEditContainerOptions.Name = "cmdEditContainerOptions"
		Me.cmdEditContainerOptions.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdEditContainerOptions.Size = New System.Drawing.Size(81, 23)
		Me.cmdEditContainerOptions.TabIndex = 17
		Me.cmdEditContainerOptions.Text = "&Edit Options"
		Me.cmdEditContainerOptions.UseVisualStyleBackColor = False
		'
		'cmdRemoveContainer
		'
		Me.cmdRemoveContainer.BackColor = System.Drawing.SystemColors.Control
		Me.cmdRemoveContainer.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdRemoveContainer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdRemoveContainer.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdRemoveContainer.Location = New System.Drawing.Point(454, 210)
		Me.cmdRemoveContainer.Name = "cmdRemoveContainer"
		Me.cmdRemoveContainer.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdRemoveContainer.Size = New System.Drawing.Size(71, 23)
		Me.cmdRemoveContainer.TabIndex = 18
		Me.cmdRemoveContainer.Text = "&Remove"
		Me.cmdRemoveContainer.UseVisualStyleBackColor = False
		'
		'optScanOption0
		'
		Me.optScanOption0.AutoSize = True
		Me.optScanOption0.BackColor = System.Drawing.SystemColors.Control
		Me.optScanOption0.Cursor = System.Windows.Forms.Cursors.Default
		Me.optScanOption0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optScanOption0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optScanOption0.Location = New System.Drawing.Point(18, 70)
		Me.optScanOption0.Name = "optScanOption0"
		Me.optScanOption0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optScanOption0.Size = New System.Drawing.Size(119, 17)
		Me.optScanOption0.TabIndex = 13
		Me.optScanOption0.TabStop = True
		Me.optScanOption0.Text = "Scan Entire &Domain"
		Me.optScanOption0.UseVisualStyleBackColor = False
		'
		'optScanOption1
		'
		Me.optScanOption1.AutoSize = True
		Me.optScanOption1.BackColor = System.Drawing.SystemColors.Control
		Me.optScanOption1.Cursor = System.Windows.Forms.Cursors.Default
		Me.optScanOption1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optScanOption1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optScanOption1.Location = New System.Drawing.Point(18, 92)
		Me.optScanOption1.Name = "optScanOption1"
		Me.optScanOption1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optScanOption1.Size = New System.Drawing.Size(198, 17)
		Me.optScanOption1.TabIndex = 14
		Me.optScanOption1.TabStop = True
		Me.optScanOption1.Text = "Scan &Selected Containers in Domain"
		Me.optScanOption1.UseVisualStyleBackColor = False
		'
		'lvwContainerList
		'
		Me.lvwContainerList.BackColor = System.Drawing.SystemColors.Window
		Me.lvwContainerList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lvwContainerList.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lvwContainerList.LabelEdit = True
		Me.lvwContainerList.Location = New System.Drawing.Point(38, 117)
		Me.lvwContainerList.Name = "lvwContainerList"
		Me.lvwContainerList.Size = New System.Drawing.Size(487, 88)
		Me.lvwContainerList.TabIndex = 15
		Me.lvwContainerList.UseCompatibleStateImageBehavior = False
		'
		'Label3
		'
		Me.Label3.BackColor = System.Drawing.SystemColors.Control
		Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label3.Location = New System.Drawing.Point(18, 41)
		Me.Label3.Name = "Label3"
		Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label3.Size = New System.Drawing.Size(119, 12)
		Me.Label3.TabIndex = 11
		Me.Label3.Text = "Domain Name:"
		'
		'lblServer
		'
		Me.lblServer.BackColor = System.Drawing.SystemColors.Control
		Me.lblServer.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblServer.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblServer.Location = New System.Drawing.Point(18, 15)
		Me.lblServer.Name = "lblServer"
		Me.lblServer.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblServer.Size = New System.Drawing.Size(119, 12)
		Me.lblServer.TabIndex = 8
		Me.lblServer.Text = "Domain Controller Name:"
		'
		'fraObjectSelection
		'
		Me.fraObjectSelection.BackColor = System.Drawing.SystemColors.Control
		Me.fraObjectSelection.Controls.Add(Me.chkSelectAllObjects)
		Me.fraObjectSelection.Controls.Add(Me.tvwADObjects)
		Me.fraObjectSelection.Cursor = System.Windows.Forms.Cursors.Default
		Me.fraObjectSelection.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraObjectSelection.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraObjectSelection.Location = New System.Drawing.Point(0, 71)
		Me.fraObjectSelection.Name = "fraObjectSelection"
		Me.fraObjectSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraObjectSelection.Size = New System.Drawing.Size(615, 235)
		Me.fraObjectSelection.TabIndex = 38
		'
		'chkSelectAllObjects
		'
		Me.chkSelectAllObjects.BackColor = System.Drawing.SystemColors.Control
		Me.chkSelectAllObjects.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkSelectAllObjects.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkSelectAllObjects.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkSelectAllObjects.Location = New System.Drawing.Point(21, 205)
		Me.chkSelectAllObjects.Name = "chkSelectAllObjects"
		Me.chkSelectAllObjects.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkSelectAllObjects.Size = New System.Drawing.Size(107, 19)
		Me.chkSelectAllObjects.TabIndex = 2
		Me.chkSelectAllObjects.Text = "Select &All"
		Me.chkSelectAllObjects.UseVisualStyleBackColor = False
		'
		'tvwADObjects
		'
		Me.tvwADObjects.CheckBoxes = True
		Me.tvwADObjects.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.tvwADObjects.HideSelection = False
		Me.tvwADObjects.Indent = 20
		Me.tvwADObjects.ItemHeight = 20
		Me.tvwADObjects.Location = New System.Drawing.Point(21, 15)
		Me.tvwADObjects.Name = "tvwADObjects"
		Me.tvwADObjects.Size = New System.Drawing.Size(251, 182)
		Me.tvwADObjects.TabIndex = 1
		'
		'fraReportCategorySelection
		'
		Me.fraReportCategorySelection.BackColor = System.Drawing.SystemColors.Control
		Me.fraReportCategorySelection.Controls.Add(Me.tvwReportCategory)
		Me.fraReportCategorySelection.Cursor = System.Windows.Forms.Cursors.Default
		Me.fraReportCategorySelection.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraReportCategorySelection.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraReportCategorySelection.Location = New System.Drawing.Point(0, 71)
		Me.fraReportCategorySelection.Name = "fraReportCategorySelection"
		Me.fraReportCategorySelection.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraReportCategorySelection.Size = New System.Drawing.Size(615, 235)
		Me.fraReportCategorySelection.TabIndex = 48
		'
		'tvwReportCategory
		'
		Me.tvwReportCategory.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.tvwReportCategory.HideSelection = False
		Me.tvwReportCategory.Indent = 15
		Me.tvwReportCategory.ItemHeight = 20
		Me.tvwReportCategory.Location = New System.Drawing.Point(21, 15)
		Me.tvwReportCategory.Name = "tvwReportCategory"
		Me.tvwReportCategory.ShowLines = False
		Me.tvwReportCategory.ShowPlusMinus = False
		Me.tvwReportCategory.Size = New System.Drawing.Size(251, 149)
		Me.tvwReportCategory.TabIndex = 0
		'
		'fraBanner
		'
		Me.fraBanner.BackColor = System.Drawing.Color.Transparent
		Me.fraBanner.BackgroundImage = CType(resources.GetObject("fraBanner.BackgroundImage"), System.Drawing.Image)
		Me.fraBanner.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
		Me.fraBanner.Controls.Add(Me.lblInfo)
		Me.fraBanner.Controls.Add(Me.PictureBox1)
		Me.fraBanner.Controls.Add(Me.lblAction)
		Me.fraBanner.Controls.Add(Me.lblDescription)
		Me.fraBanner.Cursor = System.Windows.Forms.Cursors.Default
		Me.fraBanner.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraBanner.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraBanner.Location = New System.Drawing.Point(0, -4)
		Me.fraBanner.Name = "fraBanner"
		Me.fraBanner.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraBanner.Size = New System.Drawing.Size(617, 70)
		Me.fraBanner.TabIndex = 42
		'
		'lblInfo
		'
		Me.lblInfo.AutoSize = True
		Me.lblInfo.BackColor = System.Drawing.Color.Transparent
		Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblInfo.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblInfo.Location = New System.Drawing.Point(6, 7)
		Me.lblInfo.Name = "lblInfo"
		Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblInfo.Size = New System.Drawing.Size(111, 16)
		Me.lblInfo.TabIndex = 45
		Me.lblInfo.Text = "Select &Report: "
		'
		'PictureBox1
		'
		Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
		Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default
		Me.PictureBox1.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.PictureBox1.ForeColor = System.Drawing.SystemColors.WindowText
		Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
		Me.PictureBox1.Location = New System.Drawing.Point(570, 16)
		Me.PictureBox1.Name = "PictureBox1"
		Me.PictureBox1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.PictureBox1.Size = New System.Drawing.Size(37, 48)
		Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.PictureBox1.TabIndex = 51
		Me.PictureBox1.TabStop = False
		'
		'lblAction
		'
		Me.lblAction.AutoSize = True
		Me.lblAction.BackColor = System.Drawing.Color.Transparent
		Me.lblAction.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblAction.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblAction.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblAction.Location = New System.Drawing.Point(121, 7)
		Me.lblAction.Name = "lblAction"
		Me.lblAction.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblAction.Size = New System.Drawing.Size(111, 16)
		Me.lblAction.TabIndex = 44
		Me.lblAction.Text = "Select &Report: "
		'
		'lblDescription
		'
		Me.lblDescription.BackColor = System.Drawing.Color.Transparent
		Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblDescription.Location = New System.Drawing.Point(21, 26)
		Me.lblDescription.Name = "lblDescription"
		Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblDescription.Size = New System.Drawing.Size(538, 44)
		Me.lblDescription.TabIndex = 43
		Me.lblDescription.Text = "Descriptive text"
		'
		'Picture1
		'
		Me.Picture1.BackColor = System.Drawing.Color.Transparent
		Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Picture1.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Picture1.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Picture1.Image = CType(resources.GetObject("Picture1.Image"), System.Drawing.Image)
		Me.Picture1.Location = New System.Drawing.Point(317, 312)
		Me.Picture1.Name = "Picture1"
		Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Picture1.Size = New System.Drawing.Size(32, 30)
		Me.Picture1.TabIndex = 46
		Me.Picture1.TabStop = False
		Me.Picture1.Visible = False
		'
		'cmdNext
		'
		Me.cmdNext.BackColor = System.Drawing.SystemColors.Control
		Me.cmdNext.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdNext.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdNext.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdNext.Location = New System.Drawing.Point(459, 314)
		Me.cmdNext.Name = "cmdNext"
		Me.cmdNext.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdNext.Size = New System.Drawing.Size(71, 22)
		Me.cmdNext.TabIndex = 35
		Me.cmdNext.Text = "&Cancel"
		Me.cmdNext.UseVisualStyleBackColor = False
		'
		'cmdBack
		'
		Me.cmdBack.BackColor = System.Drawing.SystemColors.Control
		Me.cmdBack.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdBack.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdBack.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdBack.Location = New System.Drawing.Point(388, 314)
		Me.cmdBack.Name = "cmdBack"
		Me.cmdBack.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdBack.Size = New System.Drawing.Size(71, 22)
		Me.cmdBack.TabIndex = 34
		Me.cmdBack.Text = "&OK"
		Me.cmdBack.UseVisualStyleBackColor = False
		'
		'cmdClose
		'
		Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
		Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdClose.Location = New System.Drawing.Point(534, 314)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdClose.Size = New System.Drawing.Size(71, 22)
		Me.cmdClose.TabIndex = 36
		Me.cmdClose.Text = "C&lose"
		Me.cmdClose.UseVisualStyleBackColor = False
		'
		'Frame2
		'
		Me.Frame2.BackColor = System.Drawing.SystemColors.Control
		Me.Frame2.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame2.Location = New System.Drawing.Point(-2, 306)
		Me.Frame2.Name = "Frame2"
		Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame2.Size = New System.Drawing.Size(621, 2)
		Me.Frame2.TabIndex = 39
		Me.Frame2.TabStop = False
		'
		'Frame3
		'
		Me.Frame3.BackColor = System.Drawing.SystemColors.Control
		Me.Frame3.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame3.Location = New System.Drawing.Point(-2, 67)
		Me.Frame3.Name = "Frame3"
		Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame3.Size = New System.Drawing.Size(623, 2)
		Me.Frame3.TabIndex = 37
		Me.Frame3.TabStop = False
		'
		'img16by16
		'
		Me.img16by16.ImageStream = CType(resources.GetObject("img16by16.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.img16by16.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.img16by16.Images.SetKeyName(0, "wmi filters")
		Me.img16by16.Images.SetKeyName(1, "refreshdata")
		Me.img16by16.Images.SetKeyName(2, "export")
		Me.img16by16.Images.SetKeyName(3, "group policy objects")
		Me.img16by16.Images.SetKeyName(4, "reportwindow")
		Me.img16by16.Images.SetKeyName(5, "report")
		Me.img16by16.Images.SetKeyName(6, "props")
		Me.img16by16.Images.SetKeyName(7, "computer accounts")
		Me.img16by16.Images.SetKeyName(8, "organizational units")
		Me.img16by16.Images.SetKeyName(9, "computers")
		Me.img16by16.Images.SetKeyName(10, "sites")
		Me.img16by16.Images.SetKeyName(11, "users")
		Me.img16by16.Images.SetKeyName(12, "groups")
		Me.img16by16.Images.SetKeyName(13, "contacts")
		Me.img16by16.Images.SetKeyName(14, "rsop")
		Me.img16by16.Images.SetKeyName(15, "user")
		Me.img16by16.Images.SetKeyName(16, "props1")
		Me.img16by16.Images.SetKeyName(17, "torch")
		Me.img16by16.Images.SetKeyName(18, "custom")
		Me.img16by16.Images.SetKeyName(19, "warn")
		Me.img16by16.Images.SetKeyName(20, "checked")
		Me.img16by16.Images.SetKeyName(21, "unchecked")
		Me.img16by16.Images.SetKeyName(22, "greencomputer")
		'
		'PermissionsReportWizard
		'
		Me.AcceptButton = Me.cmdNext
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdClose
		Me.ClientSize = New System.Drawing.Size(617, 339)
		Me.Controls.Add(Me.Picture1)
		Me.Controls.Add(Me.fraBanner)
		Me.Controls.Add(Me.cmdNext)
		Me.Controls.Add(Me.cmdBack)
		Me.Controls.Add(Me.cmdClose)
		Me.Controls.Add(Me.Frame2)
		Me.Controls.Add(Me.Frame3)
		Me.Controls.Add(Me.fraContainerSelection)
		Me.Controls.Add(Me.fraObjectSelection)
		Me.Controls.Add(Me.fraReportCategorySelection)
		Me.Controls.Add(Me.fraAccountSelection)
		Me.Controls.Add(Me.fraSaveReport)
		Me.Controls.Add(Me.fraReportCriteria)
		Me.Controls.Add(Me.fraFieldsSelection)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmNewPermissionsReportWizard"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Form1"
		Me.fraAccountSelection.ResumeLayout(False)
		Me.fraAccountSelection.PerformLayout()
		Me.fraSaveReport.ResumeLayout(False)
		Me.fraSaveReport.PerformLayout()
		Me.fraReportCriteria.ResumeLayout(False)
		Me.fraReportCriteria.PerformLayout()
		Me.fraFieldsSelection.ResumeLayout(False)
		Me.fraFieldsSelection.PerformLayout()
		Me.fraContainerSelection.ResumeLayout(False)
		Me.fraContainerSelection.PerformLayout()
		Me.fraObjectSelection.ResumeLayout(False)
		Me.fraReportCategorySelection.ResumeLayout(False)
		Me.fraBanner.ResumeLayout(False)
		Me.fraBanner.PerformLayout()
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class
End Namespace
