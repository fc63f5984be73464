Namespace Reporting
Partial Friend Class PowerExportForm
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
		Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
		Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PowerExportForm))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.fraSummary = New System.Windows.Forms.Panel
		Me.grdSummary = New System.Windows.Forms.DataGridView
		Me.SummaryNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
		Me.SummaryValueColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
		Me.txtSchedule = New System.Windows.Forms.TextBox
		Me.lblReportType = New System.Windows.Forms.Label
		Me.Label1 = New System.Windows.Forms.Label
		Me.lblCaption = New System.Windows.Forms.Label
		Me.Label17 = New System.Windows.Forms.Label
		Me.Label14 = New System.Windows.Forms.Label
		Me.Label10 = New System.Windows.Forms.Label
		Me.lblTaskName = New System.Windows.Forms.Label
		Me.lblRunAs = New System.Windows.Forms.Label
		Me.fraScheduleSettings = New System.Windows.Forms.Panel
		Me.RunDatePicker = New System.Windows.Forms.DateTimePicker
		Me.Frame1 = New System.Windows.Forms.GroupBox
		Me.cmdAdvanced = New System.Windows.Forms.Button
		Me.TxtTaskName = New System.Windows.Forms.TextBox
		Me.optGenReport0 = New System.Windows.Forms.RadioButton
		Me.optGenReport1 = New System.Windows.Forms.RadioButton
		Me.cmdSetpassword = New System.Windows.Forms.Button
		Me.UserNameTextBox = New System.Windows.Forms.TextBox
		Me.cboScheduleTask = New System.Windows.Forms.ComboBox
		Me.lblStartTime = New System.Windows.Forms.Label
		Me.Label9 = New System.Windows.Forms.Label
		Me.Label4 = New System.Windows.Forms.Label
		Me.Label3 = New System.Windows.Forms.Label
		Me.lblScheduledTask = New System.Windows.Forms.Label
		Me.fraScheduleInfo1 = New System.Windows.Forms.GroupBox
		Me.WeekUpDown = New System.Windows.Forms.NumericUpDown
		Me.chkday1 = New System.Windows.Forms.CheckBox
		Me.chkday2 = New System.Windows.Forms.CheckBox
		Me.chkday3 = New System.Windows.Forms.CheckBox
		Me.chkday4 = New System.Windows.Forms.CheckBox
		Me.chkday5 = New System.Windows.Forms.CheckBox
		Me.chkday6 = New System.Windows.Forms.CheckBox
		Me.chkday0 = New System.Windows.Forms.CheckBox
		Me.Label6 = New System.Windows.Forms.Label
		Me.Label11 = New System.Windows.Forms.Label
		Me.fraScheduleInfo4 = New System.Windows.Forms.GroupBox
		Me.UDMin = New System.Windows.Forms.NumericUpDown
		Me.Label12 = New System.Windows.Forms.Label
		Me.Label13 = New System.Windows.Forms.Label
		Me.fraScheduleInfo2 = New System.Windows.Forms.GroupBox
		Me.UDMonthDay = New System.Windows.Forms.NumericUpDown
		Me.cmdMonths = New System.Windows.Forms.Button
		Me.OptDay = New System.Windows.Forms.RadioButton
		Me.OptThe = New System.Windows.Forms.RadioButton
		Me.WeekComboBox = New System.Windows.Forms.ComboBox
		Me.cboday = New System.Windows.Forms.ComboBox
		Me.Label5 = New System.Windows.Forms.Label
		Me.Label7 = New System.Windows.Forms.Label
		Me.fraScheduleInfo3 = New System.Windows.Forms.GroupBox
		Me.DtpOnce = New System.Windows.Forms.DateTimePicker
		Me.Label15 = New System.Windows.Forms.Label
		Me.fraScheduleInfo0 = New System.Windows.Forms.GroupBox
		Me.UDDay = New System.Windows.Forms.NumericUpDown
		Me.lblEvery = New System.Windows.Forms.Label
		Me.lblDays = New System.Windows.Forms.Label
		Me.fraReportSelection = New System.Windows.Forms.Panel
		Me.lblSelected = New System.Windows.Forms.Label
		Me.tvwReports = New System.Windows.Forms.TreeView
		Me.cboReports = New System.Windows.Forms.ComboBox
		Me.Frame3 = New System.Windows.Forms.GroupBox
		Me.Frame2 = New System.Windows.Forms.GroupBox
		Me.fraBanner = New System.Windows.Forms.Panel
		Me.Picture1 = New System.Windows.Forms.PictureBox
		Me.lblDescription = New System.Windows.Forms.Label
		Me.lblAction = New System.Windows.Forms.Label
		Me.lblInfo = New System.Windows.Forms.Label
		Me.PictureBox1 = New System.Windows.Forms.PictureBox
		Me.cmdClose = New System.Windows.Forms.Button
		Me.cmdBack = New System.Windows.Forms.Button
		Me.cmdNext = New System.Windows.Forms.Button
		Me.ImgListTvw = New System.Windows.Forms.ImageList(Me.components)
		Me.fraExportSettings = New System.Windows.Forms.Panel
		Me.UserLabel = New System.Windows.Forms.Label
		Me.HelpButton = New System.Windows.Forms.Button
		Me.OptionCheckBox = New System.Windows.Forms.CheckBox
		Me.NotesRichTextBox = New System.Windows.Forms.RichTextBox
		Me.cmdAdditionalEmailSettings = New System.Windows.Forms.Button
		Me.CheckNameButton = New System.Windows.Forms.Button
		Me.cboFileFormats = New System.Windows.Forms.ComboBox
		Me.lblToAddress = New System.Windows.Forms.Label
		Me.lblFileFormat = New System.Windows.Forms.Label
		Me.chkEmail = New System.Windows.Forms.CheckBox
		Me.DailyOption = New System.Windows.Forms.RadioButton
		Me.MonthlyOption = New System.Windows.Forms.RadioButton
		Me.WeeklyOption = New System.Windows.Forms.RadioButton
		Me.chkExportToTimeStampFolder = New System.Windows.Forms.CheckBox
		Me.ChkExport = New System.Windows.Forms.CheckBox
		Me.txtExportPath = New System.Windows.Forms.TextBox
		Me.CmdBrowse = New System.Windows.Forms.Button
		Me.lblExportPath = New System.Windows.Forms.Label
		Me.lblExportType = New System.Windows.Forms.Label
		Me.fraDomainSelection = New System.Windows.Forms.Panel
		Me.cmdConnecttoServer = New System.Windows.Forms.Button
		Me.txtServerName = New System.Windows.Forms.TextBox
		Me.lblServers = New System.Windows.Forms.Label
		Me.lblSelEvalDomain = New System.Windows.Forms.Label
		Me.lblNote = New System.Windows.Forms.Label
		Me.lblEvalDesc = New System.Windows.Forms.Label
		Me.FolderDialog = New System.Windows.Forms.FolderBrowserDialog
		Me.fraBuiltinReportEdit = New System.Windows.Forms.Panel
		Me.StatusLabel = New System.Windows.Forms.Label
		Me.FolderTree = New System.Windows.Forms.TreeView
		Me.PathTextBox = New System.Windows.Forms.TextBox
		Me.ConfirmButton = New System.Windows.Forms.Button
		Me.fraBuiltinSecurityReportEdit = New System.Windows.Forms.Panel
		Me.EnabledCheckBox = New System.Windows.Forms.CheckBox
		Me.CheckedFolderTree = New System.Windows.Forms.TreeView
		Me.CancelButton = New System.Windows.Forms.Button
		Me.PageSetup = New System.Windows.Forms.PageSetupDialog
		Me.MainMenu = New System.Windows.Forms.MenuStrip
		Me.FileMenu = New System.Windows.Forms.ToolStripMenuItem
		Me.ExportMenuItem = New System.Windows.Forms.ToolStripMenuItem
		Me.AzureFilter = New System.Windows.Forms.Panel
		Me.OptionsPanel = New System.Windows.Forms.Panel
		Me.CountLabel = New System.Windows.Forms.Label
		Me.PowerProgress = New System.Windows.Forms.ProgressBar
		Me.EnableScheduleCheckBox = New System.Windows.Forms.CheckBox
		Me.RefreshButton = New System.Windows.Forms.Button
		Me.LoginTextBox = New System.Windows.Forms.TextBox
		Me.PasswordLabel = New System.Windows.Forms.Label
		Me.RecipientsGrid = New System.Windows.Forms.DataGridView
		Me.SelectColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn
		Me.EmailColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
		Me.NameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
		Me.DetailsPanel = New System.Windows.Forms.Panel
		Me.HelpIcon = New System.Windows.Forms.PictureBox
		Me.EndDatePicker = New System.Windows.Forms.DateTimePicker
		Me.StartDatePicker = New System.Windows.Forms.DateTimePicker
		Me.TimeLabel = New System.Windows.Forms.Label
		Me.DateLabel = New System.Windows.Forms.Label
		Me.FrequencyComboBox = New System.Windows.Forms.ComboBox
		Me.FrequencyLabel = New System.Windows.Forms.Label
		Me.fraSummary.SuspendLayout()
		CType(Me.grdSummary, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.fraScheduleSettings.SuspendLayout()
		Me.fraScheduleInfo1.SuspendLayout()
		CType(Me.WeekUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.fraScheduleInfo4.SuspendLayout()
		CType(Me.UDMin, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.fraScheduleInfo2.SuspendLayout()
		CType(Me.UDMonthDay, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.fraScheduleInfo3.SuspendLayout()
		Me.fraScheduleInfo0.SuspendLayout()
		CType(Me.UDDay, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.fraReportSelection.SuspendLayout()
		Me.fraBanner.SuspendLayout()
		CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.fraExportSettings.SuspendLayout()
		Me.fraDomainSelection.SuspendLayout()
		Me.fraBuiltinReportEdit.SuspendLayout()
		Me.fraBuiltinSecurityReportEdit.SuspendLayout()
		Me.MainMenu.SuspendLayout()
		Me.AzureFilter.SuspendLayout()
		Me.OptionsPanel.SuspendLayout()
		CType(Me.RecipientsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.DetailsPanel.SuspendLayout()
		CType(Me.HelpIcon, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'ToolTip1
		'
		Me.ToolTip1.AutoPopDelay = 2000
		Me.ToolTip1.InitialDelay = 500
		Me.ToolTip1.ReshowDelay = 100
		'
		'fraSummary
		'
		Me.fraSummary.BackColor = System.Drawing.SystemColors.Control
		Me.fraSummary.Controls.Add(Me.grdSummary)
		Me.fraSummary.Controls.Add(Me.txtSchedule)
		Me.fraSummary.Controls.Add(Me.lblReportType)
		Me.fraSummary.Controls.Add(Me.Label1)
		Me.fraSummary.Controls.Add(Me.lblCaption)
		Me.fraSummary.Controls.Add(Me.Label17)
		Me.fraSummary.Controls.Add(Me.Label14)
		Me.fraSummary.Controls.Add(Me.Label10)
		Me.fraSummary.Controls.Add(Me.lblTaskName)
		Me.fraSummary.Controls.Add(Me.lblRunAs)
		Me.fraSummary.Cursor = System.Windows.Forms.Cursors.Default
		Me.fraSummary.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraSummary.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraSummary.Location = New System.Drawing.Point(0, 78)
		Me.fraSummary.Name = "fraSummary"
		Me.fraSummary.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraSummary.Size = New System.Drawing.Size(573, 260)
		Me.fraSummary.TabIndex = 75
		'
		'grdSummary
		'
		Me.grdSummary.AllowUserToAddRows = False
		Me.grdSummary.AllowUserToDeleteRows = False
		DataGridViewCellStyle6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.grdSummary.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle6
		Me.grdSummary.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
		Me.grdSummary.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
		Me.grdSummary.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.grdSummary.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.SummaryNameColumn, Me.SummaryValueColumn})
		DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
		DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
		DataGridViewCellStyle1.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
		DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
		DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
		DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
		Me.grdSummary.DefaultCellStyle = DataGridViewCellStyle1
		Me.grdSummary.Location = New System.Drawing.Point(22, 78)
		Me.grdSummary.MultiSelect = False
		Me.grdSummary.Name = "grdSummary"
		Me.grdSummary.ReadOnly = True
		Me.grdSummary.RowHeadersVisible = False
		DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.grdSummary.RowsDefaultCellStyle = DataGridViewCellStyle2
		Me.grdSummary.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
		Me.grdSummary.Size = New System.Drawing.Size(537, 167)
		Me.grdSummary.TabIndex = 48
		'
		'SummaryNameColumn
		'
		Me.SummaryNameColumn.HeaderText = "Column1"
		Me.SummaryNameColumn.Name = "DataGridViewTextBoxColumn3"
		Me.SummaryNameColumn.ReadOnly = True
		'
		'SummaryValueColumn
		'
		Me.SummaryValueColumn.HeaderText = "Column2"
		Me.SummaryValueColumn.Name = "DataGridViewTextBoxColumn4"
		Me.SummaryValueColumn.ReadOnly = True
		'
		'txtSchedule
		'
		Me.txtSchedule.AcceptsReturn = True
		Me.txtSchedule.BackColor = System.Drawing.SystemColors.Control
		Me.txtSchedule.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtSchedule.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtSchedule.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtSchedule.Location = New System.Drawing.Point(104, 46)
		Me.txtSchedule.MaxLength = 0
		Me.txtSchedule.Multiline = True
		Me.txtSchedule.Name = "txtSchedule"
		Me.txtSchedule.ReadOnly = True
		Me.txtSchedule.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtSchedule.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.txtSchedule.Size = New System.Drawing.Size(455, 25)
		Me.txtSchedule.TabIndex = 47
		Me.txtSchedule.Text = "Test" & Chr(13) & Chr(10) & "Alex" & Chr(13) & Chr(10)
		'
		'lblReportType
		'
		Me.lblReportType.AutoSize = True
		Me.lblReportType.BackColor = System.Drawing.SystemColors.Control
		Me.lblReportType.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblReportType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblReportType.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblReportType.Location = New System.Drawing.Point(462, 6)
		Me.lblReportType.Name = "lblReportType"
		Me.lblReportType.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblReportType.Size = New System.Drawing.Size(97, 13)
		Me.lblReportType.TabIndex = 106
		Me.lblReportType.Text = "Permissions Report"
		Me.lblReportType.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Label1
		'
		Me.Label1.BackColor = System.Drawing.SystemColors.Control
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label1.Location = New System.Drawing.Point(382, 6)
		Me.Label1.Name = "Label1"
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.Size = New System.Drawing.Size(82, 14)
		Me.Label1.TabIndex = 105
		Me.Label1.Text = "Report Type:"
		'
		'lblCaption
		'
		Me.lblCaption.AutoSize = True
		Me.lblCaption.BackColor = System.Drawing.SystemColors.Control
		Me.lblCaption.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblCaption.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblCaption.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblCaption.Location = New System.Drawing.Point(8, 108)
		Me.lblCaption.Name = "lblCaption"
		Me.lblCaption.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblCaption.Size = New System.Drawing.Size(53, 13)
		Me.lblCaption.TabIndex = 99
		Me.lblCaption.Text = "lblCaption"
		Me.lblCaption.Visible = False
		'
		'Label17
		'
		Me.Label17.BackColor = System.Drawing.SystemColors.Control
		Me.Label17.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label17.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label17.Location = New System.Drawing.Point(20, 50)
		Me.Label17.Name = "Label17"
		Me.Label17.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label17.Size = New System.Drawing.Size(77, 16)
		Me.Label17.TabIndex = 46
		Me.Label17.Text = "Schedule:"
		'
		'Label14
		'
		Me.Label14.BackColor = System.Drawing.SystemColors.Control
		Me.Label14.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label14.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label14.Location = New System.Drawing.Point(20, 6)
		Me.Label14.Name = "Label14"
		Me.Label14.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label14.Size = New System.Drawing.Size(77, 16)
		Me.Label14.TabIndex = 42
		Me.Label14.Text = "Task Name:"
		'
		'Label10
		'
		Me.Label10.BackColor = System.Drawing.SystemColors.Control
		Me.Label10.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label10.Location = New System.Drawing.Point(20, 26)
		Me.Label10.Name = "Label10"
		Me.Label10.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label10.Size = New System.Drawing.Size(77, 14)
		Me.Label10.TabIndex = 44
		Me.Label10.Text = "Run As:"
		'
		'lblTaskName
		'
		Me.lblTaskName.BackColor = System.Drawing.SystemColors.Control
		Me.lblTaskName.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblTaskName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblTaskName.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblTaskName.Location = New System.Drawing.Point(104, 6)
		Me.lblTaskName.Name = "lblTaskName"
		Me.lblTaskName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblTaskName.Size = New System.Drawing.Size(209, 14)
		Me.lblTaskName.TabIndex = 43
		Me.lblTaskName.Text = "TESTSTD"
		'
		'lblRunAs
		'
		Me.lblRunAs.BackColor = System.Drawing.SystemColors.Control
		Me.lblRunAs.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblRunAs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblRunAs.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblRunAs.Location = New System.Drawing.Point(104, 26)
		Me.lblRunAs.Name = "lblRunAs"
		Me.lblRunAs.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblRunAs.Size = New System.Drawing.Size(199, 14)
		Me.lblRunAs.TabIndex = 45
		Me.lblRunAs.Text = "DEVELOPMENT\Alex"
		'
		'fraScheduleSettings
		'
		Me.fraScheduleSettings.BackColor = System.Drawing.SystemColors.Control
		Me.fraScheduleSettings.Controls.Add(Me.RunDatePicker)
		Me.fraScheduleSettings.Controls.Add(Me.Frame1)
		Me.fraScheduleSettings.Controls.Add(Me.cmdAdvanced)
		Me.fraScheduleSettings.Controls.Add(Me.TxtTaskName)
		Me.fraScheduleSettings.Controls.Add(Me.optGenReport0)
		Me.fraScheduleSettings.Controls.Add(Me.optGenReport1)
		Me.fraScheduleSettings.Controls.Add(Me.cmdSetpassword)
		Me.fraScheduleSettings.Controls.Add(Me.UserNameTextBox)
		Me.fraScheduleSettings.Controls.Add(Me.cboScheduleTask)
		Me.fraScheduleSettings.Controls.Add(Me.lblStartTime)
		Me.fraScheduleSettings.Controls.Add(Me.Label9)
		Me.fraScheduleSettings.Controls.Add(Me.Label4)
		Me.fraScheduleSettings.Controls.Add(Me.Label3)
		Me.fraScheduleSettings.Controls.Add(Me.lblScheduledTask)
		Me.fraScheduleSettings.Controls.Add(Me.fraScheduleInfo1)
		Me.fraScheduleSettings.Controls.Add(Me.fraScheduleInfo4)
		Me.fraScheduleSettings.Controls.Add(Me.fraScheduleInfo2)
		Me.fraScheduleSettings.Controls.Add(Me.fraScheduleInfo3)
		Me.fraScheduleSettings.Controls.Add(Me.fraScheduleInfo0)
		Me.fraScheduleSettings.Cursor = System.Windows.Forms.Cursors.Default
		Me.fraScheduleSettings.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraScheduleSettings.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraScheduleSettings.Location = New System.Drawing.Point(0, 78)
		Me.fraScheduleSettings.Name = "fraScheduleSettings"
		Me.fraScheduleSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraScheduleSettings.Size = New System.Drawing.Size(573, 260)
		Me.fraScheduleSettings.TabIndex = 55
		'
		'RunDatePicker
		'
		Me.RunDatePicker.CustomFormat = "hh:mm tt"
		Me.RunDatePicker.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.RunDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom
		Me.RunDatePicker.Location = New System.Drawing.Point(309, 105)
		Me.RunDatePicker.Name = "dtpStartTime"
		Me.RunDatePicker.ShowUpDown = True
		Me.RunDatePicker.Size = New System.Drawing.Size(101, 20)
		Me.RunDatePicker.TabIndex = 35
		'
		'Frame1
		'
		Me.Frame1.BackColor = System.Drawing.SystemColors.Control
		Me.Frame1.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame1.Location = New System.Drawing.Point(-8, 35)
		Me.Frame1.Name = "Frame1"
		Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame1.Size = New System.Drawing.Size(583, 2)
		Me.Frame1.TabIndex = 98
		Me.Frame1.TabStop = False
		'
		'cmdAdvanced
		'
		Me.cmdAdvanced.BackColor = System.Drawing.SystemColors.Control
		Me.cmdAdvanced.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdAdvanced.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdAdvanced.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdAdvanced.Location = New System.Drawing.Point(424, 106)
		Me.cmdAdvanced.Name = "cmdAdvanced"
		Me.cmdAdvanced.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdAdvanced.Size = New System.Drawing.Size(85, 22)
		Me.cmdAdvanced.TabIndex = 36
		Me.cmdAdvanced.Text = "Ad&vanced"
		Me.cmdAdvanced.UseVisualStyleBackColor = False
		'
		'TxtTaskName
		'
		Me.TxtTaskName.AcceptsReturn = True
		Me.TxtTaskName.BackColor = System.Drawing.SystemColors.Window
		Me.TxtTaskName.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TxtTaskName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TxtTaskName.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TxtTaskName.Location = New System.Drawing.Point(109, 9)
		Me.TxtTaskName.MaxLength = 90
		Me.TxtTaskName.Name = "TxtTaskName"
		Me.TxtTaskName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtTaskName.Size = New System.Drawing.Size(297, 20)
		Me.TxtTaskName.TabIndex = 28
		'
		'optGenReport0
		'
		Me.optGenReport0.BackColor = System.Drawing.SystemColors.Control
		Me.optGenReport0.Cursor = System.Windows.Forms.Cursors.Default
		Me.optGenReport0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optGenReport0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optGenReport0.Location = New System.Drawing.Point(452, 22)
		Me.optGenReport0.Name = "optGenReport0"
		Me.optGenReport0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optGenReport0.Size = New System.Drawing.Size(121, 14)
		Me.optGenReport0.TabIndex = 96
		Me.optGenReport0.TabStop = True
		Me.optGenReport0.Text = "Export report(s) later"
		Me.optGenReport0.UseVisualStyleBackColor = False
		Me.optGenReport0.Visible = False
		'
		'optGenReport1
		'
		Me.optGenReport1.BackColor = System.Drawing.SystemColors.Control
		Me.optGenReport1.Cursor = System.Windows.Forms.Cursors.Default
		Me.optGenReport1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.optGenReport1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optGenReport1.Location = New System.Drawing.Point(444, 6)
		Me.optGenReport1.Name = "optGenReport1"
		Me.optGenReport1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optGenReport1.Size = New System.Drawing.Size(121, 14)
		Me.optGenReport1.TabIndex = 95
		Me.optGenReport1.TabStop = True
		Me.optGenReport1.Text = "Export report(s) now"
		Me.optGenReport1.UseVisualStyleBackColor = False
		Me.optGenReport1.Visible = False
		'
		'cmdSetpassword
		'
		Me.cmdSetpassword.BackColor = System.Drawing.SystemColors.Control
		Me.cmdSetpassword.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdSetpassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdSetpassword.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdSetpassword.Location = New System.Drawing.Point(424, 78)
		Me.cmdSetpassword.Name = "cmdSetpassword"
		Me.cmdSetpassword.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdSetpassword.Size = New System.Drawing.Size(85, 24)
		Me.cmdSetpassword.TabIndex = 31
		Me.cmdSetpassword.Text = "Set &Password"
		Me.cmdSetpassword.UseVisualStyleBackColor = False
		'
		'UserNameTextBox
		'
		Me.UserNameTextBox.AcceptsReturn = True
		Me.UserNameTextBox.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.UserNameTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.UserNameTextBox.ForeColor = System.Drawing.SystemColors.WindowText
		Me.UserNameTextBox.Location = New System.Drawing.Point(107, 78)
		Me.UserNameTextBox.MaxLength = 0
		Me.UserNameTextBox.Name = "txtRunas"
		Me.UserNameTextBox.ReadOnly = True
		Me.UserNameTextBox.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.UserNameTextBox.Size = New System.Drawing.Size(303, 20)
		Me.UserNameTextBox.TabIndex = 30
		'
		'cboScheduleTask
		'
		Me.cboScheduleTask.BackColor = System.Drawing.SystemColors.Window
		Me.cboScheduleTask.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboScheduleTask.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboScheduleTask.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cboScheduleTask.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboScheduleTask.Items.AddRange(New Object() {"Daily", "Weekly", "Monthly", "Once", "At System startup", "At Logon", "When idle"})
		Me.cboScheduleTask.Location = New System.Drawing.Point(107, 105)
		Me.cboScheduleTask.Name = "cboScheduleTask"
		Me.cboScheduleTask.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboScheduleTask.Size = New System.Drawing.Size(137, 21)
		Me.cboScheduleTask.TabIndex = 33
		'
		'lblStartTime
		'
		Me.lblStartTime.AutoSize = True
		Me.lblStartTime.BackColor = System.Drawing.Color.Transparent
		Me.lblStartTime.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblStartTime.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblStartTime.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblStartTime.Location = New System.Drawing.Point(250, 108)
		Me.lblStartTime.Name = "lblStartTime"
		Me.lblStartTime.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblStartTime.Size = New System.Drawing.Size(55, 14)
		Me.lblStartTime.TabIndex = 34
		Me.lblStartTime.Text = "S&tart time:"
		'
		'Label9
		'
		Me.Label9.AutoSize = True
		Me.Label9.BackColor = System.Drawing.Color.Transparent
		Me.Label9.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label9.Location = New System.Drawing.Point(24, 10)
		Me.Label9.Name = "Label9"
		Me.Label9.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label9.Size = New System.Drawing.Size(65, 13)
		Me.Label9.TabIndex = 27
		Me.Label9.Text = "Task Name "
		'
		'Label4
		'
		Me.Label4.AutoSize = True
		Me.Label4.BackColor = System.Drawing.Color.Transparent
		Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label4.Location = New System.Drawing.Point(24, 80)
		Me.Label4.Name = "Label4"
		Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label4.Size = New System.Drawing.Size(42, 13)
		Me.Label4.TabIndex = 29
		Me.Label4.Text = "Run As"
		'
		'Label3
		'
		Me.Label3.BackColor = System.Drawing.SystemColors.Control
		Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label3.Location = New System.Drawing.Point(24, 46)
		Me.Label3.Name = "Label3"
		Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label3.Size = New System.Drawing.Size(379, 25)
		Me.Label3.TabIndex = 97
		Me.Label3.Text = "Specify an account that has sufficient privileges to retrieve report information " & _
			"from the selected Domain."
		'
		'lblScheduledTask
		'
		Me.lblScheduledTask.AutoSize = True
		Me.lblScheduledTask.BackColor = System.Drawing.Color.Transparent
		Me.lblScheduledTask.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblScheduledTask.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblScheduledTask.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblScheduledTask.Location = New System.Drawing.Point(24, 108)
		Me.lblScheduledTask.Name = "lblScheduledTask"
		Me.lblScheduledTask.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblScheduledTask.Size = New System.Drawing.Size(80, 14)
		Me.lblScheduledTask.TabIndex = 32
		Me.lblScheduledTask.Text = "&Schedule Task:"
		'
		'fraScheduleInfo1
		'
		Me.fraScheduleInfo1.BackColor = System.Drawing.SystemColors.Control
		Me.fraScheduleInfo1.Controls.Add(Me.WeekUpDown)
		Me.fraScheduleInfo1.Controls.Add(Me.chkday1)
		Me.fraScheduleInfo1.Controls.Add(Me.chkday2)
		Me.fraScheduleInfo1.Controls.Add(Me.chkday3)
		Me.fraScheduleInfo1.Controls.Add(Me.chkday4)
		Me.fraScheduleInfo1.Controls.Add(Me.chkday5)
		Me.fraScheduleInfo1.Controls.Add(Me.chkday6)
		Me.fraScheduleInfo1.Controls.Add(Me.chkday0)
		Me.fraScheduleInfo1.Controls.Add(Me.Label6)
		Me.fraScheduleInfo1.Controls.Add(Me.Label11)
		Me.fraScheduleInfo1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraScheduleInfo1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraScheduleInfo1.Location = New System.Drawing.Point(24, 130)
		Me.fraScheduleInfo1.Name = "fraScheduleInfo1"
		Me.fraScheduleInfo1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraScheduleInfo1.Size = New System.Drawing.Size(375, 90)
		Me.fraScheduleInfo1.TabIndex = 39
		Me.fraScheduleInfo1.TabStop = False
		Me.fraScheduleInfo1.Text = "Schedule Task Weekly"
		Me.fraScheduleInfo1.Visible = False
		'
		'WeekUpDown
		'
		Me.WeekUpDown.Cursor = System.Windows.Forms.Cursors.Default
		Me.WeekUpDown.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.WeekUpDown.Location = New System.Drawing.Point(48, 13)
		Me.WeekUpDown.Maximum = New Decimal(New Integer() {32767, 0, 0, 0})
		Me.WeekUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
		Me.WeekUpDown.Name = "UDWeek"
		Me.WeekUpDown.Size = New System.Drawing.Size(64, 20)
		Me.WeekUpDown.TabIndex = 59
		Me.WeekUpDown.Value = New Decimal(New Integer() {1, 0, 0, 0})
		'
		'chkday1
		'
		Me.chkday1.BackColor = System.Drawing.SystemColors.Control
		Me.chkday1.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkday1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkday1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkday1.Location = New System.Drawing.Point(200, 25)
		Me.chkday1.Name = "chkday1"
		Me.chkday1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkday1.Size = New System.Drawing.Size(51, 16)
		Me.chkday1.TabIndex = 62
		Me.chkday1.Text = "Tue"
		Me.chkday1.UseVisualStyleBackColor = False
		'
		'chkday2
		'
		Me.chkday2.BackColor = System.Drawing.SystemColors.Control
		Me.chkday2.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkday2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkday2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkday2.Location = New System.Drawing.Point(200, 41)
		Me.chkday2.Name = "chkday2"
		Me.chkday2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkday2.Size = New System.Drawing.Size(51, 16)
		Me.chkday2.TabIndex = 63
		Me.chkday2.Text = "Wed"
		Me.chkday2.UseVisualStyleBackColor = False
		'
		'chkday3
		'
		Me.chkday3.BackColor = System.Drawing.SystemColors.Control
		Me.chkday3.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkday3.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkday3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkday3.Location = New System.Drawing.Point(200, 57)
		Me.chkday3.Name = "chkday3"
		Me.chkday3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkday3.Size = New System.Drawing.Size(51, 16)
		Me.chkday3.TabIndex = 64
		Me.chkday3.Text = "Thu"
		Me.chkday3.UseVisualStyleBackColor = False
		'
		'chkday4
		'
		Me.chkday4.BackColor = System.Drawing.SystemColors.Control
		Me.chkday4.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkday4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkday4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkday4.Location = New System.Drawing.Point(200, 72)
		Me.chkday4.Name = "chkday4"
		Me.chkday4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkday4.Size = New System.Drawing.Size(51, 16)
		Me.chkday4.TabIndex = 65
		Me.chkday4.Text = "Fri"
		Me.chkday4.UseVisualStyleBackColor = False
		'
		'chkday5
		'
		Me.chkday5.BackColor = System.Drawing.SystemColors.Control
		Me.chkday5.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkday5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkday5.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkday5.Location = New System.Drawing.Point(258, 9)
		Me.chkday5.Name = "chkday5"
		Me.chkday5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkday5.Size = New System.Drawing.Size(49, 16)
		Me.chkday5.TabIndex = 66
		Me.chkday5.Text = "Sat"
		Me.chkday5.UseVisualStyleBackColor = False
		'
		'chkday6
		'
		Me.chkday6.BackColor = System.Drawing.SystemColors.Control
		Me.chkday6.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkday6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkday6.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkday6.Location = New System.Drawing.Point(258, 25)
		Me.chkday6.Name = "chkday6"
		Me.chkday6.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkday6.Size = New System.Drawing.Size(49, 16)
		Me.chkday6.TabIndex = 67
		Me.chkday6.Text = "Sun"
		Me.chkday6.UseVisualStyleBackColor = False
		'
		'chkday0
		'
		Me.chkday0.BackColor = System.Drawing.SystemColors.Control
		Me.chkday0.Checked = True
		Me.chkday0.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkday0.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkday0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkday0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkday0.Location = New System.Drawing.Point(200, 9)
		Me.chkday0.Name = "chkday0"
		Me.chkday0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkday0.Size = New System.Drawing.Size(51, 16)
		Me.chkday0.TabIndex = 61
		Me.chkday0.Text = "Mon"
		Me.chkday0.UseVisualStyleBackColor = False
		'
		'Label6
		'
		Me.Label6.AutoSize = True
		Me.Label6.BackColor = System.Drawing.Color.Transparent
		Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label6.Location = New System.Drawing.Point(118, 17)
		Me.Label6.Name = "Label6"
		Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label6.Size = New System.Drawing.Size(65, 13)
		Me.Label6.TabIndex = 91
		Me.Label6.Text = "week(s) on: "
		'
		'Label11
		'
		Me.Label11.AutoSize = True
		Me.Label11.BackColor = System.Drawing.Color.Transparent
		Me.Label11.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label11.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label11.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label11.Location = New System.Drawing.Point(14, 17)
		Me.Label11.Name = "Label11"
		Me.Label11.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label11.Size = New System.Drawing.Size(35, 14)
		Me.Label11.TabIndex = 90
		Me.Label11.Text = "&Every"
		'
		'fraScheduleInfo4
		'
		Me.fraScheduleInfo4.BackColor = System.Drawing.SystemColors.Control
		Me.fraScheduleInfo4.Controls.Add(Me.UDMin)
		Me.fraScheduleInfo4.Controls.Add(Me.Label12)
		Me.fraScheduleInfo4.Controls.Add(Me.Label13)
		Me.fraScheduleInfo4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraScheduleInfo4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraScheduleInfo4.Location = New System.Drawing.Point(24, 130)
		Me.fraScheduleInfo4.Name = "fraScheduleInfo4"
		Me.fraScheduleInfo4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraScheduleInfo4.Size = New System.Drawing.Size(375, 90)
		Me.fraScheduleInfo4.TabIndex = 40
		Me.fraScheduleInfo4.TabStop = False
		Me.fraScheduleInfo4.Text = "Schedule Task When Idle"
		Me.fraScheduleInfo4.Visible = False
		'
		'UDMin
		'
		Me.UDMin.Cursor = System.Windows.Forms.Cursors.Default
		Me.UDMin.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.UDMin.Location = New System.Drawing.Point(208, 22)
		Me.UDMin.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
		Me.UDMin.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
		Me.UDMin.Name = "UDMin"
		Me.UDMin.Size = New System.Drawing.Size(45, 20)
		Me.UDMin.TabIndex = 68
		Me.UDMin.Value = New Decimal(New Integer() {10, 0, 0, 0})
		'
		'Label12
		'
		Me.Label12.AutoSize = True
		Me.Label12.BackColor = System.Drawing.Color.Transparent
		Me.Label12.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label12.Location = New System.Drawing.Point(16, 24)
		Me.Label12.Name = "Label12"
		Me.Label12.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label12.Size = New System.Drawing.Size(185, 13)
		Me.Label12.TabIndex = 89
		Me.Label12.Text = "&When the computer has been idle for:"
		'
		'Label13
		'
		Me.Label13.AutoSize = True
		Me.Label13.BackColor = System.Drawing.Color.Transparent
		Me.Label13.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label13.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label13.Location = New System.Drawing.Point(266, 26)
		Me.Label13.Name = "Label13"
		Me.Label13.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label13.Size = New System.Drawing.Size(49, 13)
		Me.Label13.TabIndex = 88
		Me.Label13.Text = "minute(s)"
		'
		'fraScheduleInfo2
		'
		Me.fraScheduleInfo2.BackColor = System.Drawing.SystemColors.Control
		Me.fraScheduleInfo2.Controls.Add(Me.UDMonthDay)
		Me.fraScheduleInfo2.Controls.Add(Me.cmdMonths)
		Me.fraScheduleInfo2.Controls.Add(Me.OptDay)
		Me.fraScheduleInfo2.Controls.Add(Me.OptThe)
		Me.fraScheduleInfo2.Controls.Add(Me.WeekComboBox)
		Me.fraScheduleInfo2.Controls.Add(Me.cboday)
		Me.fraScheduleInfo2.Controls.Add(Me.Label5)
		Me.fraScheduleInfo2.Controls.Add(Me.Label7)
		Me.fraScheduleInfo2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraScheduleInfo2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraScheduleInfo2.Location = New System.Drawing.Point(24, 130)
		Me.fraScheduleInfo2.Name = "fraScheduleInfo2"
		Me.fraScheduleInfo2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraScheduleInfo2.Size = New System.Drawing.Size(375, 90)
		Me.fraScheduleInfo2.TabIndex = 41
		Me.fraScheduleInfo2.TabStop = False
		Me.fraScheduleInfo2.Text = "Schedule Task Monthly"
		Me.fraScheduleInfo2.Visible = False
		'
		'UDMonthDay
		'
		Me.UDMonthDay.Cursor = System.Windows.Forms.Cursors.Default
		Me.UDMonthDay.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.UDMonthDay.Location = New System.Drawing.Point(62, 15)
		Me.UDMonthDay.Maximum = New Decimal(New Integer() {31, 0, 0, 0})
		Me.UDMonthDay.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
		Me.UDMonthDay.Name = "UDMonthDay"
		Me.UDMonthDay.Size = New System.Drawing.Size(43, 20)
		Me.UDMonthDay.TabIndex = 70
		Me.UDMonthDay.Value = New Decimal(New Integer() {1, 0, 0, 0})
		'
		'cmdMonths
		'
		Me.cmdMonths.BackColor = System.Drawing.SystemColors.Control
		Me.cmdMonths.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdMonths.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdMonths.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdMonths.Location = New System.Drawing.Point(10, 63)
		Me.cmdMonths.Name = "cmdMonths"
		Me.cmdMonths.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdMonths.Size = New System.Drawing.Size(89, 21)
		Me.cmdMonths.TabIndex = 74
		Me.cmdMonths.Text = "Select &Months"
		Me.cmdMonths.UseVisualStyleBackColor = False
		'
		'OptDay
		'
		Me.OptDay.BackColor = System.Drawing.SystemColors.Control
		Me.OptDay.Checked = True
		Me.OptDay.Cursor = System.Windows.Forms.Cursors.Default
		Me.OptDay.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.OptDay.ForeColor = System.Drawing.SystemColors.ControlText
		Me.OptDay.Location = New System.Drawing.Point(12, 17)
		Me.OptDay.Name = "OptDay"
		Me.OptDay.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.OptDay.Size = New System.Drawing.Size(45, 18)
		Me.OptDay.TabIndex = 85
		Me.OptDay.TabStop = True
		Me.OptDay.Text = "Da&y"
		Me.OptDay.UseVisualStyleBackColor = False
		'
		'OptThe
		'
		Me.OptThe.BackColor = System.Drawing.SystemColors.Control
		Me.OptThe.Cursor = System.Windows.Forms.Cursors.Default
		Me.OptThe.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.OptThe.ForeColor = System.Drawing.SystemColors.ControlText
		Me.OptThe.Location = New System.Drawing.Point(12, 41)
		Me.OptThe.Name = "OptThe"
		Me.OptThe.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.OptThe.Size = New System.Drawing.Size(45, 18)
		Me.OptThe.TabIndex = 84
		Me.OptThe.TabStop = True
		Me.OptThe.Text = "Th&e"
		Me.OptThe.UseVisualStyleBackColor = False
		'
		'WeekComboBox
		'
		Me.WeekComboBox.BackColor = System.Drawing.SystemColors.Window
		Me.WeekComboBox.Cursor = System.Windows.Forms.Cursors.Default
		Me.WeekComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.WeekComboBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.WeekComboBox.ForeColor = System.Drawing.SystemColors.WindowText
		Me.WeekComboBox.Items.AddRange(New Object() {"First", "Second", "Third", "Fourth", "last"})
		Me.WeekComboBox.Location = New System.Drawing.Point(62, 41)
		Me.WeekComboBox.Name = "cboWeek"
		Me.WeekComboBox.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.WeekComboBox.Size = New System.Drawing.Size(77, 21)
		Me.WeekComboBox.TabIndex = 72
		'
		'cboday
		'
		Me.cboday.BackColor = System.Drawing.SystemColors.Window
		Me.cboday.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboday.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboday.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cboday.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboday.Items.AddRange(New Object() {"Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday", "Sunday"})
		Me.cboday.Location = New System.Drawing.Point(146, 41)
		Me.cboday.Name = "cboday"
		Me.cboday.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboday.Size = New System.Drawing.Size(105, 21)
		Me.cboday.TabIndex = 73
		'
		'Label5
		'
		Me.Label5.AutoSize = True
		Me.Label5.BackColor = System.Drawing.Color.Transparent
		Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label5.Location = New System.Drawing.Point(254, 43)
		Me.Label5.Name = "Label5"
		Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label5.Size = New System.Drawing.Size(77, 13)
		Me.Label5.TabIndex = 87
		Me.Label5.Text = "of the month(s)"
		'
		'Label7
		'
		Me.Label7.AutoSize = True
		Me.Label7.BackColor = System.Drawing.Color.Transparent
		Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label7.Location = New System.Drawing.Point(110, 20)
		Me.Label7.Name = "Label7"
		Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label7.Size = New System.Drawing.Size(77, 13)
		Me.Label7.TabIndex = 86
		Me.Label7.Text = "of the month(s)"
		'
		'fraScheduleInfo3
		'
		Me.fraScheduleInfo3.BackColor = System.Drawing.SystemColors.Control
		Me.fraScheduleInfo3.Controls.Add(Me.DtpOnce)
		Me.fraScheduleInfo3.Controls.Add(Me.Label15)
		Me.fraScheduleInfo3.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraScheduleInfo3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraScheduleInfo3.Location = New System.Drawing.Point(24, 130)
		Me.fraScheduleInfo3.Name = "fraScheduleInfo3"
		Me.fraScheduleInfo3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraScheduleInfo3.Size = New System.Drawing.Size(375, 90)
		Me.fraScheduleInfo3.TabIndex = 37
		Me.fraScheduleInfo3.TabStop = False
		Me.fraScheduleInfo3.Visible = False
		'
		'DtpOnce
		'
		Me.DtpOnce.CalendarFont = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.DtpOnce.Location = New System.Drawing.Point(85, 24)
		Me.DtpOnce.Name = "DtpOnce"
		Me.DtpOnce.Size = New System.Drawing.Size(198, 20)
		Me.DtpOnce.TabIndex = 95
		'
		'Label15
		'
		Me.Label15.AutoSize = True
		Me.Label15.BackColor = System.Drawing.Color.Transparent
		Me.Label15.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label15.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label15.Location = New System.Drawing.Point(18, 24)
		Me.Label15.Name = "Label15"
		Me.Label15.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label15.Size = New System.Drawing.Size(45, 13)
		Me.Label15.TabIndex = 94
		Me.Label15.Text = "&Run on:"
		'
		'fraScheduleInfo0
		'
		Me.fraScheduleInfo0.BackColor = System.Drawing.SystemColors.Control
		Me.fraScheduleInfo0.Controls.Add(Me.UDDay)
		Me.fraScheduleInfo0.Controls.Add(Me.lblEvery)
		Me.fraScheduleInfo0.Controls.Add(Me.lblDays)
		Me.fraScheduleInfo0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraScheduleInfo0.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraScheduleInfo0.Location = New System.Drawing.Point(24, 130)
		Me.fraScheduleInfo0.Name = "fraScheduleInfo0"
		Me.fraScheduleInfo0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraScheduleInfo0.Size = New System.Drawing.Size(375, 90)
		Me.fraScheduleInfo0.TabIndex = 38
		Me.fraScheduleInfo0.TabStop = False
		Me.fraScheduleInfo0.Text = "Schedule Task Daily"
		'
		'UDDay
		'
		Me.UDDay.Cursor = System.Windows.Forms.Cursors.Default
		Me.UDDay.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.UDDay.Location = New System.Drawing.Point(50, 24)
		Me.UDDay.Maximum = New Decimal(New Integer() {32767, 0, 0, 0})
		Me.UDDay.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
		Me.UDDay.Name = "UDDay"
		Me.UDDay.Size = New System.Drawing.Size(64, 20)
		Me.UDDay.TabIndex = 57
		Me.UDDay.Value = New Decimal(New Integer() {1, 0, 0, 0})
		'
		'lblEvery
		'
		Me.lblEvery.AutoSize = True
		Me.lblEvery.BackColor = System.Drawing.Color.Transparent
		Me.lblEvery.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblEvery.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblEvery.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblEvery.Location = New System.Drawing.Point(16, 28)
		Me.lblEvery.Name = "lblEvery"
		Me.lblEvery.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblEvery.Size = New System.Drawing.Size(34, 13)
		Me.lblEvery.TabIndex = 93
		Me.lblEvery.Text = "&Every"
		'
		'lblDays
		'
		Me.lblDays.AutoSize = True
		Me.lblDays.BackColor = System.Drawing.Color.Transparent
		Me.lblDays.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblDays.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblDays.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblDays.Location = New System.Drawing.Point(120, 28)
		Me.lblDays.Name = "lblDays"
		Me.lblDays.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblDays.Size = New System.Drawing.Size(35, 13)
		Me.lblDays.TabIndex = 92
		Me.lblDays.Text = "day(s)"
		'
		'fraReportSelection
		'
		Me.fraReportSelection.BackColor = System.Drawing.SystemColors.Control
		Me.fraReportSelection.Controls.Add(Me.lblSelected)
		Me.fraReportSelection.Controls.Add(Me.tvwReports)
		Me.fraReportSelection.Cursor = System.Windows.Forms.Cursors.Default
		Me.fraReportSelection.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraReportSelection.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraReportSelection.Location = New System.Drawing.Point(0, 78)
		Me.fraReportSelection.Name = "fraReportSelection"
		Me.fraReportSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraReportSelection.Size = New System.Drawing.Size(573, 260)
		Me.fraReportSelection.TabIndex = 52
		'
		'lblSelected
		'
		Me.lblSelected.BackColor = System.Drawing.SystemColors.Control
		Me.lblSelected.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblSelected.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblSelected.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblSelected.Location = New System.Drawing.Point(120, 228)
		Me.lblSelected.Name = "lblSelected"
		Me.lblSelected.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblSelected.Size = New System.Drawing.Size(259, 21)
		Me.lblSelected.TabIndex = 82
		Me.lblSelected.Visible = False
		'
		'tvwReports
		'
		Me.tvwReports.CheckBoxes = True
		Me.tvwReports.Dock = System.Windows.Forms.DockStyle.Fill
		Me.tvwReports.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.tvwReports.HideSelection = False
		Me.tvwReports.Indent = 30
		Me.tvwReports.ItemHeight = 21
		Me.tvwReports.Location = New System.Drawing.Point(0, 0)
		Me.tvwReports.Name = "tvwReports"
		Me.tvwReports.Size = New System.Drawing.Size(573, 260)
		Me.tvwReports.TabIndex = 0
		'
		'cboReports
		'
		Me.cboReports.BackColor = System.Drawing.SystemColors.Window
		Me.cboReports.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboReports.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cboReports.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboReports.Location = New System.Drawing.Point(170, 343)
		Me.cboReports.Name = "cboReports"
		Me.cboReports.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboReports.Size = New System.Drawing.Size(111, 21)
		Me.cboReports.TabIndex = 83
		Me.cboReports.Text = "Combo1"
		Me.cboReports.Visible = False
		'
		'Frame3
		'
		Me.Frame3.BackColor = System.Drawing.SystemColors.Control
		Me.Frame3.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame3.Location = New System.Drawing.Point(-6, 73)
		Me.Frame3.Name = "Frame3"
		Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame3.Size = New System.Drawing.Size(585, 2)
		Me.Frame3.TabIndex = 80
		Me.Frame3.TabStop = False
		'
		'Frame2
		'
		Me.Frame2.BackColor = System.Drawing.SystemColors.Control
		Me.Frame2.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame2.Location = New System.Drawing.Point(-4, 345)
		Me.Frame2.Name = "Frame2"
		Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame2.Size = New System.Drawing.Size(583, 2)
		Me.Frame2.TabIndex = 81
		Me.Frame2.TabStop = False
		'
		'fraBanner
		'
		Me.fraBanner.BackColor = System.Drawing.Color.White
		Me.fraBanner.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
		Me.fraBanner.Controls.Add(Me.Picture1)
		Me.fraBanner.Controls.Add(Me.lblDescription)
		Me.fraBanner.Controls.Add(Me.lblAction)
		Me.fraBanner.Controls.Add(Me.lblInfo)
		Me.fraBanner.Controls.Add(Me.PictureBox1)
		Me.fraBanner.Cursor = System.Windows.Forms.Cursors.Default
		Me.fraBanner.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraBanner.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraBanner.Location = New System.Drawing.Point(0, -4)
		Me.fraBanner.Name = "fraBanner"
		Me.fraBanner.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraBanner.Size = New System.Drawing.Size(575, 76)
		Me.fraBanner.TabIndex = 76
		'
		'Picture1
		'
		Me.Picture1.BackColor = System.Drawing.Color.Transparent
		Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Picture1.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Picture1.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Picture1.Image = CType(resources.GetObject("Picture1.Image"), System.Drawing.Image)
		Me.Picture1.Location = New System.Drawing.Point(527, 24)
		Me.Picture1.Name = "Picture1"
		Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Picture1.Size = New System.Drawing.Size(24, 24)
		Me.Picture1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.Picture1.TabIndex = 100
		Me.Picture1.TabStop = False
		'
		'lblDescription
		'
		Me.lblDescription.BackColor = System.Drawing.Color.Transparent
		Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblDescription.Location = New System.Drawing.Point(21, 24)
		Me.lblDescription.Name = "lblDescription"
		Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblDescription.Size = New System.Drawing.Size(488, 49)
		Me.lblDescription.TabIndex = 79
		Me.lblDescription.Text = "Descriptive text"
		'
		'lblAction
		'
		Me.lblAction.AutoSize = True
		Me.lblAction.BackColor = System.Drawing.Color.Transparent
		Me.lblAction.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblAction.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblAction.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblAction.Location = New System.Drawing.Point(125, 6)
		Me.lblAction.Name = "lblAction"
		Me.lblAction.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblAction.Size = New System.Drawing.Size(111, 16)
		Me.lblAction.TabIndex = 78
		Me.lblAction.Text = "Select &Report: "
		'
		'lblInfo
		'
		Me.lblInfo.AutoSize = True
		Me.lblInfo.BackColor = System.Drawing.Color.Transparent
		Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblInfo.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblInfo.Location = New System.Drawing.Point(6, 6)
		Me.lblInfo.Name = "lblInfo"
		Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblInfo.Size = New System.Drawing.Size(111, 16)
		Me.lblInfo.TabIndex = 77
		Me.lblInfo.Text = "Select &Report: "
		'
		'PictureBox1
		'
		Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
		Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Default
		Me.PictureBox1.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.PictureBox1.ForeColor = System.Drawing.SystemColors.WindowText
		Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
		Me.PictureBox1.Location = New System.Drawing.Point(469, 24)
		Me.PictureBox1.Name = "PictureBox1"
		Me.PictureBox1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.PictureBox1.Size = New System.Drawing.Size(31, 31)
		Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.PictureBox1.TabIndex = 101
		Me.PictureBox1.TabStop = False
		Me.PictureBox1.Visible = False
		'
		'cmdClose
		'
		Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
		Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdClose.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cmdClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdClose.Location = New System.Drawing.Point(498, 352)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdClose.Size = New System.Drawing.Size(71, 22)
		Me.cmdClose.TabIndex = 51
		Me.cmdClose.Text = "C&lose"
		Me.cmdClose.UseVisualStyleBackColor = False
		'
		'cmdBack
		'
		Me.cmdBack.BackColor = System.Drawing.SystemColors.Control
		Me.cmdBack.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdBack.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cmdBack.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdBack.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdBack.Location = New System.Drawing.Point(352, 352)
		Me.cmdBack.Name = "cmdBack"
		Me.cmdBack.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdBack.Size = New System.Drawing.Size(71, 21)
		Me.cmdBack.TabIndex = 49
		Me.cmdBack.Text = "&OK"
		Me.cmdBack.UseVisualStyleBackColor = False
		'
		'cmdNext
		'
		Me.cmdNext.BackColor = System.Drawing.SystemColors.Control
		Me.cmdNext.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdNext.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cmdNext.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdNext.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdNext.Location = New System.Drawing.Point(423, 352)
		Me.cmdNext.Name = "cmdNext"
		Me.cmdNext.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdNext.Size = New System.Drawing.Size(71, 21)
		Me.cmdNext.TabIndex = 50
		Me.cmdNext.Text = "&Cancel"
		Me.cmdNext.UseVisualStyleBackColor = False
		'
		'ImgListTvw
		'
		Me.ImgListTvw.ImageStream = CType(resources.GetObject("ImgListTvw.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.ImgListTvw.TransparentColor = System.Drawing.Color.Transparent
		Me.ImgListTvw.Images.SetKeyName(0, "SiteConnector")
		Me.ImgListTvw.Images.SetKeyName(1, "Contact")
		Me.ImgListTvw.Images.SetKeyName(2, "Mailbox")
		Me.ImgListTvw.Images.SetKeyName(3, "MEGroup")
		Me.ImgListTvw.Images.SetKeyName(4, "Report")
		Me.ImgListTvw.Images.SetKeyName(5, "unchecked")
		Me.ImgListTvw.Images.SetKeyName(6, "checked")
		Me.ImgListTvw.Images.SetKeyName(7, "Favorites")
		Me.ImgListTvw.Images.SetKeyName(8, "PrivateIS")
		Me.ImgListTvw.Images.SetKeyName(9, "PublicIS")
		Me.ImgListTvw.Images.SetKeyName(10, "SA")
		Me.ImgListTvw.Images.SetKeyName(11, "MTA")
		Me.ImgListTvw.Images.SetKeyName(12, "Organization")
		Me.ImgListTvw.Images.SetKeyName(13, "Connections")
		Me.ImgListTvw.Images.SetKeyName(14, "Connector")
		Me.ImgListTvw.Images.SetKeyName(15, "CR")
		Me.ImgListTvw.Images.SetKeyName(16, "DL")
		Me.ImgListTvw.Images.SetKeyName(17, "MB")
		Me.ImgListTvw.Images.SetKeyName(18, "Newsfeed")
		Me.ImgListTvw.Images.SetKeyName(19, "PF")
		Me.ImgListTvw.Images.SetKeyName(20, "Protocols")
		Me.ImgListTvw.Images.SetKeyName(21, "Recipients")
		Me.ImgListTvw.Images.SetKeyName(22, "Server")
		Me.ImgListTvw.Images.SetKeyName(23, "Servers")
		Me.ImgListTvw.Images.SetKeyName(24, "Site")
		Me.ImgListTvw.Images.SetKeyName(25, "Configuration")
		'
		'fraExportSettings
		'
		Me.fraExportSettings.BackColor = System.Drawing.SystemColors.Control
		Me.fraExportSettings.Controls.Add(Me.UserLabel)
		Me.fraExportSettings.Controls.Add(Me.HelpButton)
		Me.fraExportSettings.Controls.Add(Me.OptionCheckBox)
		Me.fraExportSettings.Controls.Add(Me.NotesRichTextBox)
		Me.fraExportSettings.Controls.Add(Me.cmdAdditionalEmailSettings)
		Me.fraExportSettings.Controls.Add(Me.CheckNameButton)
		Me.fraExportSettings.Controls.Add(Me.cboFileFormats)
		Me.fraExportSettings.Controls.Add(Me.lblToAddress)
		Me.fraExportSettings.Controls.Add(Me.lblFileFormat)
		Me.fraExportSettings.Controls.Add(Me.chkEmail)
		Me.fraExportSettings.Controls.Add(Me.DailyOption)
		Me.fraExportSettings.Controls.Add(Me.MonthlyOption)
		Me.fraExportSettings.Controls.Add(Me.WeeklyOption)
		Me.fraExportSettings.Controls.Add(Me.chkExportToTimeStampFolder)
		Me.fraExportSettings.Controls.Add(Me.ChkExport)
		Me.fraExportSettings.Controls.Add(Me.txtExportPath)
		Me.fraExportSettings.Controls.Add(Me.CmdBrowse)
		Me.fraExportSettings.Controls.Add(Me.lblExportPath)
		Me.fraExportSettings.Controls.Add(Me.lblExportType)
		Me.fraExportSettings.Cursor = System.Windows.Forms.Cursors.Default
		Me.fraExportSettings.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraExportSettings.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraExportSettings.Location = New System.Drawing.Point(0, 78)
		Me.fraExportSettings.Name = "fraExportSettings"
		Me.fraExportSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraExportSettings.Size = New System.Drawing.Size(573, 260)
		Me.fraExportSettings.TabIndex = 5
		'
		'UserLabel
		'
		Me.UserLabel.AutoSize = True
		Me.UserLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.UserLabel.Location = New System.Drawing.Point(14, 236)
		Me.UserLabel.Name = "lblEvalMsg"
		Me.UserLabel.Size = New System.Drawing.Size(392, 13)
		Me.UserLabel.TabIndex = 39
		Me.UserLabel.Text = "Note: This evaluation version exports / e-mails only first 10 records."
		'
		'HelpButton
		'
		Me.HelpButton.AutoSize = True
		Me.HelpButton.BackColor = System.Drawing.SystemColors.Control
		Me.HelpButton.Cursor = System.Windows.Forms.Cursors.Hand
		Me.HelpButton.FlatAppearance.BorderSize = 0
		Me.HelpButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
		Me.HelpButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.HelpButton.Image = CType(resources.GetObject("TimestampHelp.Image"), System.Drawing.Image)
		Me.HelpButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.HelpButton.Location = New System.Drawing.Point(218, 85)
		Me.HelpButton.Name = "TimestampHelp"
		Me.HelpButton.Size = New System.Drawing.Size(22, 22)
		Me.HelpButton.TabIndex = 27
		Me.HelpButton.UseVisualStyleBackColor = False
		'
		'OptionCheckBox
		'
		Me.OptionCheckBox.AutoSize = True
		Me.OptionCheckBox.Checked = True
		Me.OptionCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
		Me.OptionCheckBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.OptionCheckBox.Location = New System.Drawing.Point(195, 177)
		Me.OptionCheckBox.Name = "chkZip"
		Me.OptionCheckBox.Size = New System.Drawing.Size(150, 17)
		Me.OptionCheckBox.TabIndex = 38
		Me.OptionCheckBox.Text = "&Compress the attachment"
		Me.OptionCheckBox.UseVisualStyleBackColor = True
		'
		'NotesRichTextBox
		'
		Me.NotesRichTextBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.NotesRichTextBox.Location = New System.Drawing.Point(100, 147)
		Me.NotesRichTextBox.Name = "txtToAddress"
		Me.NotesRichTextBox.Size = New System.Drawing.Size(273, 22)
		Me.NotesRichTextBox.TabIndex = 33
		Me.NotesRichTextBox.Text = ""
		'
		'cmdAdditionalEmailSettings
		'
		Me.cmdAdditionalEmailSettings.BackColor = System.Drawing.SystemColors.Control
		Me.cmdAdditionalEmailSettings.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdAdditionalEmailSettings.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdAdditionalEmailSettings.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdAdditionalEmailSettings.Location = New System.Drawing.Point(415, 144)
		Me.cmdAdditionalEmailSettings.Name = "cmdAdditionalEmailSettings"
		Me.cmdAdditionalEmailSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdAdditionalEmailSettings.Size = New System.Drawing.Size(148, 27)
		Me.cmdAdditionalEmailSettings.TabIndex = 35
		Me.cmdAdditionalEmailSettings.Text = "&Additional E-mail Settings..."
		Me.cmdAdditionalEmailSettings.UseVisualStyleBackColor = False
		'
		'CheckNameButton
		'
		Me.CheckNameButton.BackColor = System.Drawing.SystemColors.Control
		Me.CheckNameButton.Cursor = System.Windows.Forms.Cursors.Default
		Me.CheckNameButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CheckNameButton.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CheckNameButton.Image = CType(resources.GetObject("CheckNameButton.Image"), System.Drawing.Image)
		Me.CheckNameButton.Location = New System.Drawing.Point(379, 146)
		Me.CheckNameButton.Name = "CheckNameButton"
		Me.CheckNameButton.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CheckNameButton.Size = New System.Drawing.Size(30, 25)
		Me.CheckNameButton.TabIndex = 34
		Me.CheckNameButton.UseVisualStyleBackColor = False
		'
		'cboFileFormats
		'
		Me.cboFileFormats.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
		Me.cboFileFormats.BackColor = System.Drawing.SystemColors.Window
		Me.cboFileFormats.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboFileFormats.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboFileFormats.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cboFileFormats.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboFileFormats.Items.AddRange(New Object() {"HTML", "CSV", "XLSX"})
		Me.cboFileFormats.Location = New System.Drawing.Point(100, 173)
		Me.cboFileFormats.Name = "cboFileFormats"
		Me.cboFileFormats.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboFileFormats.Size = New System.Drawing.Size(88, 21)
		Me.cboFileFormats.TabIndex = 37
		'
		'lblToAddress
		'
		Me.lblToAddress.AutoSize = True
		Me.lblToAddress.BackColor = System.Drawing.SystemColors.Control
		Me.lblToAddress.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblToAddress.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblToAddress.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblToAddress.Location = New System.Drawing.Point(35, 150)
		Me.lblToAddress.Name = "lblToAddress"
		Me.lblToAddress.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblToAddress.Size = New System.Drawing.Size(67, 13)
		Me.lblToAddress.TabIndex = 32
		Me.lblToAddress.Text = "To Address: "
		'
		'lblFileFormat
		'
		Me.lblFileFormat.AutoSize = True
		Me.lblFileFormat.BackColor = System.Drawing.SystemColors.Control
		Me.lblFileFormat.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblFileFormat.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblFileFormat.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblFileFormat.Location = New System.Drawing.Point(35, 176)
		Me.lblFileFormat.Name = "lblFileFormat"
		Me.lblFileFormat.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblFileFormat.Size = New System.Drawing.Size(64, 13)
		Me.lblFileFormat.TabIndex = 36
		Me.lblFileFormat.Text = "File Format: "
		'
		'chkEmail
		'
		Me.chkEmail.AutoSize = True
		Me.chkEmail.BackColor = System.Drawing.SystemColors.Control
		Me.chkEmail.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkEmail.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkEmail.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkEmail.ImageAlign = System.Drawing.ContentAlignment.BottomRight
		Me.chkEmail.Location = New System.Drawing.Point(14, 124)
		Me.chkEmail.Name = "chkEmail"
		Me.chkEmail.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkEmail.Size = New System.Drawing.Size(54, 17)
		Me.chkEmail.TabIndex = 31
		Me.chkEmail.Text = "&E-mail"
		Me.chkEmail.TextAlign = System.Drawing.ContentAlignment.TopLeft
		Me.chkEmail.UseVisualStyleBackColor = False
		'
		'DailyOption
		'
		Me.DailyOption.AutoSize = True
		Me.DailyOption.Location = New System.Drawing.Point(224, 57)
		Me.DailyOption.Name = "rdbExportXLSX"
		Me.DailyOption.Size = New System.Drawing.Size(52, 17)
		Me.DailyOption.TabIndex = 22
		Me.DailyOption.TabStop = True
		Me.DailyOption.Text = "&XLSX"
		Me.DailyOption.UseVisualStyleBackColor = True
		'
		'MonthlyOption
		'
		Me.MonthlyOption.AutoSize = True
		Me.MonthlyOption.Location = New System.Drawing.Point(169, 57)
		Me.MonthlyOption.Name = "rdbExportCSV"
		Me.MonthlyOption.Size = New System.Drawing.Size(46, 17)
		Me.MonthlyOption.TabIndex = 21
		Me.MonthlyOption.TabStop = True
		Me.MonthlyOption.Text = "&CSV"
		Me.MonthlyOption.UseVisualStyleBackColor = True
		'
		'WeeklyOption
		'
		Me.WeeklyOption.AutoSize = True
		Me.WeeklyOption.Location = New System.Drawing.Point(109, 57)
		Me.WeeklyOption.Name = "rdbExportHTML"
		Me.WeeklyOption.Size = New System.Drawing.Size(55, 17)
		Me.WeeklyOption.TabIndex = 20
		Me.WeeklyOption.TabStop = True
		Me.WeeklyOption.Text = "&HTML"
		Me.WeeklyOption.UseVisualStyleBackColor = True
		'
		'chkExportToTimeStampFolder
		'
		Me.chkExportToTimeStampFolder.AutoSize = True
		Me.chkExportToTimeStampFolder.BackColor = System.Drawing.SystemColors.Control
		Me.chkExportToTimeStampFolder.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkExportToTimeStampFolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkExportToTimeStampFolder.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkExportToTimeStampFolder.Location = New System.Drawing.Point(35, 87)
		Me.chkExportToTimeStampFolder.Name = "chkExportToTimeStampFolder"
		Me.chkExportToTimeStampFolder.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkExportToTimeStampFolder.Size = New System.Drawing.Size(182, 17)
		Me.chkExportToTimeStampFolder.TabIndex = 26
		Me.chkExportToTimeStampFolder.Text = "Export to time-stamped sub-&folder"
		Me.chkExportToTimeStampFolder.UseVisualStyleBackColor = False
		'
		'ChkExport
		'
		Me.ChkExport.BackColor = System.Drawing.SystemColors.Control
		Me.ChkExport.Cursor = System.Windows.Forms.Cursors.Default
		Me.ChkExport.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ChkExport.ForeColor = System.Drawing.SystemColors.ControlText
		Me.ChkExport.Location = New System.Drawing.Point(16, 5)
		Me.ChkExport.Name = "ChkExport"
		Me.ChkExport.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ChkExport.Size = New System.Drawing.Size(71, 19)
		Me.ChkExport.TabIndex = 14
		Me.ChkExport.Text = "&Export"
		Me.ChkExport.UseVisualStyleBackColor = False
		'
		'txtExportPath
		'
		Me.txtExportPath.AcceptsReturn = True
		Me.txtExportPath.BackColor = System.Drawing.SystemColors.Window
		Me.txtExportPath.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtExportPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtExportPath.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtExportPath.Location = New System.Drawing.Point(110, 28)
		Me.txtExportPath.MaxLength = 0
		Me.txtExportPath.Name = "txtExportPath"
		Me.txtExportPath.ReadOnly = True
		Me.txtExportPath.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtExportPath.Size = New System.Drawing.Size(263, 20)
		Me.txtExportPath.TabIndex = 16
		'
		'CmdBrowse
		'
		Me.CmdBrowse.BackColor = System.Drawing.SystemColors.Control
		Me.CmdBrowse.Cursor = System.Windows.Forms.Cursors.Default
		Me.CmdBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CmdBrowse.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CmdBrowse.Location = New System.Drawing.Point(376, 28)
		Me.CmdBrowse.Name = "CmdBrowse"
		Me.CmdBrowse.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CmdBrowse.Size = New System.Drawing.Size(24, 19)
		Me.CmdBrowse.TabIndex = 17
		Me.CmdBrowse.Text = "..."
		Me.CmdBrowse.UseVisualStyleBackColor = False
		'
		'lblExportPath
		'
		Me.lblExportPath.AutoSize = True
		Me.lblExportPath.BackColor = System.Drawing.SystemColors.Control
		Me.lblExportPath.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblExportPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblExportPath.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblExportPath.Location = New System.Drawing.Point(35, 29)
		Me.lblExportPath.Name = "lblExportPath"
		Me.lblExportPath.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblExportPath.Size = New System.Drawing.Size(71, 13)
		Me.lblExportPath.TabIndex = 15
		Me.lblExportPath.Text = "Export Path : "
		Me.lblExportPath.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'lblExportType
		'
		Me.lblExportType.AutoSize = True
		Me.lblExportType.BackColor = System.Drawing.SystemColors.Control
		Me.lblExportType.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblExportType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblExportType.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblExportType.Location = New System.Drawing.Point(32, 61)
		Me.lblExportType.Name = "lblExportType"
		Me.lblExportType.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblExportType.Size = New System.Drawing.Size(67, 13)
		Me.lblExportType.TabIndex = 19
		Me.lblExportType.Text = "Export Type:"
		Me.lblExportType.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'fraDomainSelection
		'
		Me.fraDomainSelection.BackColor = System.Drawing.SystemColors.Control
		Me.fraDomainSelection.Controls.Add(Me.cmdConnecttoServer)
		Me.fraDomainSelection.Controls.Add(Me.txtServerName)
		Me.fraDomainSelection.Controls.Add(Me.lblServers)
		Me.fraDomainSelection.Controls.Add(Me.lblSelEvalDomain)
		Me.fraDomainSelection.Controls.Add(Me.lblNote)
		Me.fraDomainSelection.Controls.Add(Me.lblEvalDesc)
		Me.fraDomainSelection.Cursor = System.Windows.Forms.Cursors.Default
		Me.fraDomainSelection.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraDomainSelection.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraDomainSelection.Location = New System.Drawing.Point(0, 78)
		Me.fraDomainSelection.Name = "fraDomainSelection"
		Me.fraDomainSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraDomainSelection.Size = New System.Drawing.Size(573, 260)
		Me.fraDomainSelection.TabIndex = 53
		'
		'cmdConnecttoServer
		'
		Me.cmdConnecttoServer.BackColor = System.Drawing.SystemColors.Control
		Me.cmdConnecttoServer.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdConnecttoServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdConnecttoServer.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdConnecttoServer.Location = New System.Drawing.Point(267, 17)
		Me.cmdConnecttoServer.Name = "cmdConnecttoServer"
		Me.cmdConnecttoServer.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdConnecttoServer.Size = New System.Drawing.Size(78, 21)
		Me.cmdConnecttoServer.TabIndex = 107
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
		Me.txtServerName.Location = New System.Drawing.Point(100, 16)
		Me.txtServerName.MaxLength = 0
		Me.txtServerName.Name = "txtServerName"
		Me.txtServerName.ReadOnly = True
		Me.txtServerName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtServerName.Size = New System.Drawing.Size(161, 20)
		Me.txtServerName.TabIndex = 106
		'
		'lblServers
		'
		Me.lblServers.BackColor = System.Drawing.SystemColors.Control
		Me.lblServers.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblServers.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblServers.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblServers.Location = New System.Drawing.Point(16, 19)
		Me.lblServers.Name = "lblServers"
		Me.lblServers.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblServers.Size = New System.Drawing.Size(78, 13)
		Me.lblServers.TabIndex = 105
		Me.lblServers.Text = "DC Name:"
		'
		'lblSelEvalDomain
		'
		Me.lblSelEvalDomain.BackColor = System.Drawing.SystemColors.Control
		Me.lblSelEvalDomain.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblSelEvalDomain.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblSelEvalDomain.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblSelEvalDomain.Location = New System.Drawing.Point(412, 193)
		Me.lblSelEvalDomain.Name = "lblSelEvalDomain"
		Me.lblSelEvalDomain.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblSelEvalDomain.Size = New System.Drawing.Size(347, 16)
		Me.lblSelEvalDomain.TabIndex = 103
		Me.lblSelEvalDomain.Text = "test"
		Me.lblSelEvalDomain.Visible = False
		'
		'lblNote
		'
		Me.lblNote.BackColor = System.Drawing.SystemColors.Control
		Me.lblNote.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblNote.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblNote.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblNote.Location = New System.Drawing.Point(412, 212)
		Me.lblNote.Name = "lblNote"
		Me.lblNote.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblNote.Size = New System.Drawing.Size(33, 16)
		Me.lblNote.TabIndex = 102
		Me.lblNote.Text = "Note:"
		Me.lblNote.Visible = False
		'
		'lblEvalDesc
		'
		Me.lblEvalDesc.BackColor = System.Drawing.SystemColors.Control
		Me.lblEvalDesc.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblEvalDesc.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblEvalDesc.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblEvalDesc.Location = New System.Drawing.Point(68, 180)
		Me.lblEvalDesc.Name = "lblEvalDesc"
		Me.lblEvalDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblEvalDesc.Size = New System.Drawing.Size(427, 32)
		Me.lblEvalDesc.TabIndex = 101
		Me.lblEvalDesc.Visible = False
		'
		'fraBuiltinReportEdit
		'
		Me.fraBuiltinReportEdit.BackColor = System.Drawing.SystemColors.Control
		Me.fraBuiltinReportEdit.Controls.Add(Me.StatusLabel)
		Me.fraBuiltinReportEdit.Controls.Add(Me.FolderTree)
		Me.fraBuiltinReportEdit.Controls.Add(Me.PathTextBox)
		Me.fraBuiltinReportEdit.Controls.Add(Me.ConfirmButton)
		Me.fraBuiltinReportEdit.Cursor = System.Windows.Forms.Cursors.Default
		Me.fraBuiltinReportEdit.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraBuiltinReportEdit.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraBuiltinReportEdit.Location = New System.Drawing.Point(0, 78)
		Me.fraBuiltinReportEdit.Name = "fraBuiltinReportEdit"
		Me.fraBuiltinReportEdit.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraBuiltinReportEdit.Size = New System.Drawing.Size(573, 260)
		Me.fraBuiltinReportEdit.TabIndex = 85
		'
		'StatusLabel
		'
		Me.StatusLabel.AutoSize = True
		Me.StatusLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.StatusLabel.Location = New System.Drawing.Point(338, 7)
		Me.StatusLabel.Name = "Label2"
		Me.StatusLabel.Size = New System.Drawing.Size(102, 13)
		Me.StatusLabel.TabIndex = 53
		Me.StatusLabel.Text = "Criteria Description:"
		'
		'FolderTree
		'
		Me.FolderTree.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FolderTree.HideSelection = False
		Me.FolderTree.ItemHeight = 19
		Me.FolderTree.Location = New System.Drawing.Point(20, 3)
		Me.FolderTree.Name = "tvwBRParamSettings"
		Me.FolderTree.Size = New System.Drawing.Size(306, 232)
		Me.FolderTree.TabIndex = 52
		'
		'PathTextBox
		'
		Me.PathTextBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.PathTextBox.Location = New System.Drawing.Point(336, 26)
		Me.PathTextBox.Multiline = True
		Me.PathTextBox.Name = "txtBRParamSettings"
		Me.PathTextBox.ReadOnly = True
		Me.PathTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.PathTextBox.Size = New System.Drawing.Size(233, 182)
		Me.PathTextBox.TabIndex = 51
		'
		'ConfirmButton
		'
		Me.ConfirmButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ConfirmButton.Location = New System.Drawing.Point(457, 214)
		Me.ConfirmButton.Name = "cmdBRParamSettings"
		Me.ConfirmButton.Size = New System.Drawing.Size(108, 23)
		Me.ConfirmButton.TabIndex = 50
		Me.ConfirmButton.Text = "&Edit Criteria..."
		Me.ConfirmButton.UseVisualStyleBackColor = True
		'
		'fraBuiltinSecurityReportEdit
		'
		Me.fraBuiltinSecurityReportEdit.BackColor = System.Drawing.SystemColors.Control
		Me.fraBuiltinSecurityReportEdit.Controls.Add(Me.EnabledCheckBox)
		Me.fraBuiltinSecurityReportEdit.Controls.Add(Me.CheckedFolderTree)
		Me.fraBuiltinSecurityReportEdit.Controls.Add(Me.CancelButton)
		Me.fraBuiltinSecurityReportEdit.Cursor = System.Windows.Forms.Cursors.Default
		Me.fraBuiltinSecurityReportEdit.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraBuiltinSecurityReportEdit.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraBuiltinSecurityReportEdit.Location = New System.Drawing.Point(0, 78)
		Me.fraBuiltinSecurityReportEdit.Name = "fraBuiltinSecurityReportEdit"
		Me.fraBuiltinSecurityReportEdit.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraBuiltinSecurityReportEdit.Size = New System.Drawing.Size(573, 260)
		Me.fraBuiltinSecurityReportEdit.TabIndex = 87
		'
		'EnabledCheckBox
		'
		Me.EnabledCheckBox.AutoSize = True
		Me.EnabledCheckBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.EnabledCheckBox.Location = New System.Drawing.Point(20, 215)
		Me.EnabledCheckBox.Name = "chkSelectAll"
		Me.EnabledCheckBox.Size = New System.Drawing.Size(69, 17)
		Me.EnabledCheckBox.TabIndex = 53
		Me.EnabledCheckBox.Text = "Select &All"
		Me.EnabledCheckBox.UseVisualStyleBackColor = True
		'
		'CheckedFolderTree
		'
		Me.CheckedFolderTree.CheckBoxes = True
		Me.CheckedFolderTree.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CheckedFolderTree.HideSelection = False
		Me.CheckedFolderTree.ItemHeight = 19
		Me.CheckedFolderTree.Location = New System.Drawing.Point(20, 3)
		Me.CheckedFolderTree.Name = "tvwADObjects"
		Me.CheckedFolderTree.Size = New System.Drawing.Size(306, 206)
		Me.CheckedFolderTree.TabIndex = 52
		'
		'CancelButton
		'
		Me.CancelButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CancelButton.Location = New System.Drawing.Point(332, 193)
		Me.CancelButton.Name = "cmdEditOptionalParameters"
		Me.CancelButton.Size = New System.Drawing.Size(149, 25)
		Me.CancelButton.TabIndex = 50
		Me.CancelButton.Text = "&Edit Optional parameters..."
		Me.CancelButton.UseVisualStyleBackColor = True
		'
		'MainMenu
		'
		Me.MainMenu.Dock = System.Windows.Forms.DockStyle.None
		Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenu})
		Me.MainMenu.Location = New System.Drawing.Point(261, 164)
		Me.MainMenu.Name = "MenuStrip1"
		Me.MainMenu.Size = New System.Drawing.Size(55, 24)
		Me.MainMenu.TabIndex = 88
		Me.MainMenu.Text = "MenuStrip1"
		Me.MainMenu.Visible = False
		'
		'FileMenu
		'
		Me.FileMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExportMenuItem})
		Me.FileMenu.Name = "ToolsToolStripMenuItem"
		Me.FileMenu.Size = New System.Drawing.Size(47, 20)
		Me.FileMenu.Text = "Tools"
		'
		'ExportMenuItem
		'
		Me.ExportMenuItem.Name = "CheckNamesToolStripMenuItem"
		Me.ExportMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.K), System.Windows.Forms.Keys)
		Me.ExportMenuItem.Size = New System.Drawing.Size(188, 22)
		Me.ExportMenuItem.Text = "Check Names"
		'
		'AzureFilter
		'
		Me.AzureFilter.BackColor = System.Drawing.SystemColors.Control
		Me.AzureFilter.Controls.Add(Me.OptionsPanel)
		Me.AzureFilter.Controls.Add(Me.DetailsPanel)
		Me.AzureFilter.Cursor = System.Windows.Forms.Cursors.Default
		Me.AzureFilter.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.AzureFilter.ForeColor = System.Drawing.SystemColors.ControlText
		Me.AzureFilter.Location = New System.Drawing.Point(3, 77)
		Me.AzureFilter.Name = "AzureFilter"
		Me.AzureFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.AzureFilter.Size = New System.Drawing.Size(570, 260)
		Me.AzureFilter.TabIndex = 89
		'
		'OptionsPanel
		'
		Me.OptionsPanel.Controls.Add(Me.CountLabel)
		Me.OptionsPanel.Controls.Add(Me.PowerProgress)
		Me.OptionsPanel.Controls.Add(Me.EnableScheduleCheckBox)
		Me.OptionsPanel.Controls.Add(Me.RefreshButton)
		Me.OptionsPanel.Controls.Add(Me.LoginTextBox)
		Me.OptionsPanel.Controls.Add(Me.PasswordLabel)
		Me.OptionsPanel.Controls.Add(Me.RecipientsGrid)
		Me.OptionsPanel.Dock = System.Windows.Forms.DockStyle.Fill
		Me.OptionsPanel.Location = New System.Drawing.Point(0, 0)
		Me.OptionsPanel.Name = "PnlMailboxSelection"
		Me.OptionsPanel.Size = New System.Drawing.Size(570, 260)
		Me.OptionsPanel.TabIndex = 4
		'
		'CountLabel
		'
		Me.CountLabel.AutoSize = True
		Me.CountLabel.Location = New System.Drawing.Point(340, 240)
		Me.CountLabel.Name = "LblProgrss"
		Me.CountLabel.Size = New System.Drawing.Size(54, 14)
		Me.CountLabel.TabIndex = 6
		Me.CountLabel.Text = "Loading..."
		'
		'PowerProgress
		'
		Me.PowerProgress.Location = New System.Drawing.Point(400, 237)
		Me.PowerProgress.Maximum = 5
		Me.PowerProgress.Name = "PowerProgress"
		Me.PowerProgress.Size = New System.Drawing.Size(156, 20)
		Me.PowerProgress.Style = System.Windows.Forms.ProgressBarStyle.Marquee
		Me.PowerProgress.TabIndex = 4
		'
		'EnableScheduleCheckBox
		'
		Me.EnableScheduleCheckBox.AutoSize = True
		Me.EnableScheduleCheckBox.Location = New System.Drawing.Point(11, 237)
		Me.EnableScheduleCheckBox.Name = "chkSelectAllVal"
		Me.EnableScheduleCheckBox.Size = New System.Drawing.Size(70, 18)
		Me.EnableScheduleCheckBox.TabIndex = 5
		Me.EnableScheduleCheckBox.Text = "Select All"
		Me.EnableScheduleCheckBox.UseVisualStyleBackColor = True
		'
		'RefreshButton
		'
		Me.RefreshButton.Image = Global.EVRENO.Resources.Spinner
		Me.RefreshButton.Location = New System.Drawing.Point(547, 2)
		Me.RefreshButton.Name = "BtnFind"
		Me.RefreshButton.Size = New System.Drawing.Size(22, 22)
		Me.RefreshButton.TabIndex = 3
		Me.RefreshButton.UseVisualStyleBackColor = True
		'
		'LoginTextBox
		'
		Me.LoginTextBox.Location = New System.Drawing.Point(441, 4)
		Me.LoginTextBox.Name = "TxtSearchValue"
		Me.LoginTextBox.Size = New System.Drawing.Size(100, 20)
		Me.LoginTextBox.TabIndex = 2
		'
		'PasswordLabel
		'
		Me.PasswordLabel.AutoSize = True
		Me.PasswordLabel.Location = New System.Drawing.Point(402, 7)
		Me.PasswordLabel.Name = "LblFind"
		Me.PasswordLabel.Size = New System.Drawing.Size(33, 14)
		Me.PasswordLabel.TabIndex = 1
		Me.PasswordLabel.Text = "Find: "
		'
		'RecipientsGrid
		'
		Me.RecipientsGrid.AllowUserToAddRows = False
		Me.RecipientsGrid.AllowUserToDeleteRows = False
		Me.RecipientsGrid.AllowUserToResizeRows = False
		Me.RecipientsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.RecipientsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.SelectColumn, Me.EmailColumn, Me.NameColumn})
		Me.RecipientsGrid.Location = New System.Drawing.Point(6, 27)
		Me.RecipientsGrid.MultiSelect = False
		Me.RecipientsGrid.Name = "GrdUserSelection"
		Me.RecipientsGrid.ReadOnly = True
		Me.RecipientsGrid.RowHeadersVisible = False
		Me.RecipientsGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
		Me.RecipientsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
		Me.RecipientsGrid.Size = New System.Drawing.Size(556, 207)
		Me.RecipientsGrid.TabIndex = 0
		'
		'SelectColumn
		'
		Me.SelectColumn.Frozen = True
		Me.SelectColumn.HeaderText = ""
		Me.SelectColumn.Name = "ChkItems"
		Me.SelectColumn.ReadOnly = True
		Me.SelectColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
		Me.SelectColumn.Width = 25
		'
		'EmailColumn
		'
		Me.EmailColumn.HeaderText = "User Name"
		Me.EmailColumn.Name = "UserNameColumn"
		Me.EmailColumn.ReadOnly = True
		Me.EmailColumn.Width = 180
		'
		'NameColumn
		'
		Me.NameColumn.HeaderText = "E-Mail Address"
		Me.NameColumn.Name = "MailAddressColumn"
		Me.NameColumn.ReadOnly = True
		Me.NameColumn.Width = 197
		'
		'DetailsPanel
		'
		Me.DetailsPanel.Controls.Add(Me.HelpIcon)
		Me.DetailsPanel.Controls.Add(Me.EndDatePicker)
		Me.DetailsPanel.Controls.Add(Me.StartDatePicker)
		Me.DetailsPanel.Controls.Add(Me.TimeLabel)
		Me.DetailsPanel.Controls.Add(Me.DateLabel)
		Me.DetailsPanel.Controls.Add(Me.FrequencyComboBox)
		Me.DetailsPanel.Controls.Add(Me.FrequencyLabel)
		Me.DetailsPanel.Dock = System.Windows.Forms.DockStyle.Fill
		Me.DetailsPanel.Location = New System.Drawing.Point(0, 0)
		Me.DetailsPanel.Name = "PnlDaySelection"
		Me.DetailsPanel.Size = New System.Drawing.Size(570, 260)
		Me.DetailsPanel.TabIndex = 5
		'
		'HelpIcon
		'
		Me.HelpIcon.Image = Global.EVRENO.Resources.Informatio
		Me.HelpIcon.Location = New System.Drawing.Point(267, 48)
		Me.HelpIcon.Name = "PictureBox2"
		Me.HelpIcon.Size = New System.Drawing.Size(16, 16)
		Me.HelpIcon.TabIndex = 6
		Me.HelpIcon.TabStop = False
		'
		'EndDatePicker
		'
		Me.EndDatePicker.CustomFormat = "dd-MMM-yy"
		Me.EndDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom
		Me.EndDatePicker.Location = New System.Drawing.Point(233, 88)
		Me.EndDatePicker.Name = "DTPTo"
		Me.EndDatePicker.Size = New System.Drawing.Size(91, 20)
		Me.EndDatePicker.TabIndex = 5
		'
		'StartDatePicker
		'
		Me.StartDatePicker.CustomFormat = "dd-MMM-yy"
		Me.StartDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom
		Me.StartDatePicker.Location = New System.Drawing.Point(77, 89)
		Me.StartDatePicker.Name = "DTPFrom"
		Me.StartDatePicker.Size = New System.Drawing.Size(94, 20)
		Me.StartDatePicker.TabIndex = 4
		'
		'TimeLabel
		'
		Me.TimeLabel.AutoSize = True
		Me.TimeLabel.Location = New System.Drawing.Point(207, 91)
		Me.TimeLabel.Name = "LblTo"
		Me.TimeLabel.Size = New System.Drawing.Size(21, 14)
		Me.TimeLabel.TabIndex = 3
		Me.TimeLabel.Text = "To:"
		'
		'DateLabel
		'
		Me.DateLabel.AutoSize = True
		Me.DateLabel.Location = New System.Drawing.Point(39, 91)
		Me.DateLabel.Name = "LblFrom"
		Me.DateLabel.Size = New System.Drawing.Size(34, 14)
		Me.DateLabel.TabIndex = 2
		Me.DateLabel.Text = "From:"
		'
		'FrequencyComboBox
		'
		Me.FrequencyComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.FrequencyComboBox.FormattingEnabled = True
		Me.FrequencyComboBox.Items.AddRange(New Object() {"Today", "Yesterday", "Last 7 Days", "This Week", "Last Week", "This Month", "Last Month", "On", "Between"})
		Me.FrequencyComboBox.Location = New System.Drawing.Point(134, 44)
		Me.FrequencyComboBox.Name = "cmboDaySelection"
		Me.FrequencyComboBox.Size = New System.Drawing.Size(121, 22)
		Me.FrequencyComboBox.TabIndex = 1
		'
		'FrequencyLabel
		'
		Me.FrequencyLabel.AutoSize = True
		Me.FrequencyLabel.Location = New System.Drawing.Point(39, 48)
		Me.FrequencyLabel.Name = "Label8"
		Me.FrequencyLabel.Size = New System.Drawing.Size(91, 14)
		Me.FrequencyLabel.TabIndex = 0
		Me.FrequencyLabel.Text = "Number of Days: "
		'
		'PowerExportForm
		'
		Me.AcceptButton = Me.cmdNext
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(575, 375)
		Me.Controls.Add(Me.MainMenu)
		Me.Controls.Add(Me.cboReports)
		Me.Controls.Add(Me.Frame3)
		Me.Controls.Add(Me.Frame2)
		Me.Controls.Add(Me.fraBanner)
		Me.Controls.Add(Me.cmdClose)
		Me.Controls.Add(Me.cmdBack)
		Me.Controls.Add(Me.cmdNext)
		Me.Controls.Add(Me.fraScheduleSettings)
		Me.Controls.Add(Me.fraExportSettings)
		Me.Controls.Add(Me.fraBuiltinReportEdit)
		Me.Controls.Add(Me.fraSummary)
		Me.Controls.Add(Me.fraDomainSelection)
		Me.Controls.Add(Me.fraBuiltinSecurityReportEdit)
		Me.Controls.Add(Me.fraReportSelection)
		Me.Controls.Add(Me.AzureFilter)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmPowerExport"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Power Export"
		Me.fraSummary.ResumeLayout(False)
		Me.fraSummary.PerformLayout()
		CType(Me.grdSummary, System.ComponentModel.ISupportInitialize).EndInit()
		Me.fraScheduleSettings.ResumeLayout(False)
		Me.fraScheduleSettings.PerformLayout()
		Me.fraScheduleInfo1.ResumeLayout(False)
		Me.fraScheduleInfo1.PerformLayout()
		CType(Me.WeekUpDown, System.ComponentModel.ISupportInitialize).EndInit()
		Me.fraScheduleInfo4.ResumeLayout(False)
		Me.fraScheduleInfo4.PerformLayout()
		CType(Me.UDMin, System.ComponentModel.ISupportInitialize).EndInit()
		Me.fraScheduleInfo2.ResumeLayout(False)
		Me.fraScheduleInfo2.PerformLayout()
		CType(Me.UDMonthDay, System.ComponentModel.ISupportInitialize).EndInit()
		Me.fraScheduleInfo3.ResumeLayout(False)
		Me.fraScheduleInfo3.PerformLayout()
		Me.fraScheduleInfo0.ResumeLayout(False)
		Me.fraScheduleInfo0.PerformLayout()
		CType(Me.UDDay, System.ComponentModel.ISupportInitialize).EndInit()
		Me.fraReportSelection.ResumeLayout(False)
		Me.fraBanner.ResumeLayout(False)
		Me.fraBanner.PerformLayout()
		CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.fraExportSettings.ResumeLayout(False)
		Me.fraExportSettings.PerformLayout()
		Me.fraDomainSelection.ResumeLayout(False)
		Me.fraDomainSelection.PerformLayout()
		Me.fraBuiltinReportEdit.ResumeLayout(False)
		Me.fraBuiltinReportEdit.PerformLayout()
		Me.fraBuiltinSecurityReportEdit.ResumeLayout(False)
		Me.fraBuiltinSecurityReportEdit.PerformLayout()
		Me.MainMenu.ResumeLayout(False)
		Me.MainMenu.PerformLayout()
		Me.AzureFilter.ResumeLayout(False)
		Me.OptionsPanel.ResumeLayout(False)
		Me.OptionsPanel.PerformLayout()
		CType(Me.RecipientsGrid, System.ComponentModel.ISupportInitialize).EndInit()
		Me.DetailsPanel.ResumeLayout(False)
		Me.DetailsPanel.PerformLayout()
		CType(Me.HelpIcon, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
#End Region 
End Class
End Namespace
