Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportCriteriaForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportCriteriaForm))
        Me.ContainerSelectionBox = New System.Windows.Forms.GroupBox()
        Me.IncludeSubContainersCheck = New System.Windows.Forms.CheckBox()
        Me.txtContainerName = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmdBrowseContainer = New System.Windows.Forms.Button()
        Me.cmdConnecttocontainerDC = New System.Windows.Forms.Button()
        Me.txtContainerServerName = New System.Windows.Forms.TextBox()
        Me.lblServer = New System.Windows.Forms.Label()
        Me.fraCountParam = New System.Windows.Forms.GroupBox()
        Me.CountValueUpDown = New System.Windows.Forms.NumericUpDown()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.fraDateRangeParam = New System.Windows.Forms.GroupBox()
        Me.ToDatePicker = New System.Windows.Forms.DateTimePicker()
        Me.FromDatePicker = New System.Windows.Forms.DateTimePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.lblFrom = New System.Windows.Forms.Label()
        Me.txtReportName = New System.Windows.Forms.TextBox()
        Me.Line3 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.BuiltinObjectPanel = New System.Windows.Forms.Panel()
        Me.BuiltinSecurityPanel = New System.Windows.Forms.Panel()
        Me.SecurityTabs = New System.Windows.Forms.TabControl()
        Me.ContainerSelectionTab = New System.Windows.Forms.TabPage()
        Me.cmdConnecttoServer = New System.Windows.Forms.Button()
        Me.txtDomainName = New System.Windows.Forms.TextBox()
        Me.cmdBRSecurityBrowseForContainer = New System.Windows.Forms.Button()
        Me.txtServerName = New System.Windows.Forms.TextBox()
        Me.cmdEditContainerOptions = New System.Windows.Forms.Button()
        Me.cmdRemoveContainer = New System.Windows.Forms.Button()
        Me.optScanOption0 = New System.Windows.Forms.RadioButton()
        Me.optScanOption1 = New System.Windows.Forms.RadioButton()
        Me.lvwContainerList = New System.Windows.Forms.ListView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.AccountSelectionTab = New System.Windows.Forms.TabPage()
        Me.cboOperator = New System.Windows.Forms.ComboBox()
        Me.cmdRemoveAccount = New System.Windows.Forms.Button()
        Me.txtAccountName = New System.Windows.Forms.TextBox()
        Me.cmdAddAccount = New System.Windows.Forms.Button()
        Me.lvwAccountList = New System.Windows.Forms.ListView()
        Me.lblAccount = New System.Windows.Forms.Label()
        Me.FieldsTab = New System.Windows.Forms.TabPage()
        Me.AvailableFieldsLabel = New System.Windows.Forms.Label()
        Me.cmdMoveFieldDown = New System.Windows.Forms.Button()
        Me.cmdMoveFieldUp = New System.Windows.Forms.Button()
        Me.lvwSelectedFields = New System.Windows.Forms.ListView()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ContainerSelectionBox.SuspendLayout()
        Me.fraCountParam.SuspendLayout()
        CType(Me.CountValueUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraDateRangeParam.SuspendLayout()
        Me.BuiltinObjectPanel.SuspendLayout()
        Me.BuiltinSecurityPanel.SuspendLayout()
        Me.SecurityTabs.SuspendLayout()
        Me.ContainerSelectionTab.SuspendLayout()
        Me.AccountSelectionTab.SuspendLayout()
        Me.FieldsTab.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContainerSelectionBox
        '
        Me.ContainerSelectionBox.Controls.Add(Me.IncludeSubContainersCheck)
        Me.ContainerSelectionBox.Controls.Add(Me.txtContainerName)
        Me.ContainerSelectionBox.Controls.Add(Me.Label4)
        Me.ContainerSelectionBox.Controls.Add(Me.cmdBrowseContainer)
        Me.ContainerSelectionBox.Controls.Add(Me.cmdConnecttocontainerDC)
        Me.ContainerSelectionBox.Controls.Add(Me.txtContainerServerName)
        Me.ContainerSelectionBox.Controls.Add(Me.lblServer)
        Me.ContainerSelectionBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ContainerSelectionBox.Location = New System.Drawing.Point(0, 0)
        Me.ContainerSelectionBox.Name = "fraContainerSelection"
        Me.ContainerSelectionBox.Size = New System.Drawing.Size(448, 117)
        Me.ContainerSelectionBox.TabIndex = 5
        Me.ContainerSelectionBox.TabStop = False
        Me.ContainerSelectionBox.Text = "Parameters"
        '
        'IncludeSubContainersCheck
        '
        Me.IncludeSubContainersCheck.AutoSize = True
        Me.IncludeSubContainersCheck.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.IncludeSubContainersCheck.Location = New System.Drawing.Point(136, 94)
        Me.IncludeSubContainersCheck.Name = "chkIncludeSubContainers"
        Me.IncludeSubContainersCheck.Size = New System.Drawing.Size(135, 17)
        Me.IncludeSubContainersCheck.TabIndex = 23
        Me.IncludeSubContainersCheck.Text = "Include sub-containers"
        Me.IncludeSubContainersCheck.UseVisualStyleBackColor = True
        '
        'txtContainerName
        '
        Me.txtContainerName.AcceptsReturn = True
        Me.txtContainerName.BackColor = System.Drawing.SystemColors.Control
        Me.txtContainerName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtContainerName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtContainerName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtContainerName.Location = New System.Drawing.Point(136, 54)
        Me.txtContainerName.MaxLength = 0
        Me.txtContainerName.Name = "txtContainerName"
        Me.txtContainerName.ReadOnly = True
        Me.txtContainerName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtContainerName.Size = New System.Drawing.Size(227, 21)
        Me.txtContainerName.TabIndex = 22
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(40, 57)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(88, 13)
        Me.Label4.TabIndex = 21
        Me.Label4.Text = "Container Name:"
        '
        'cmdBrowseContainer
        '
        Me.cmdBrowseContainer.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBrowseContainer.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdBrowseContainer.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBrowseContainer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdBrowseContainer.Location = New System.Drawing.Point(369, 54)
        Me.cmdBrowseContainer.Name = "cmdBrowseContainer"
        Me.cmdBrowseContainer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdBrowseContainer.Size = New System.Drawing.Size(71, 23)
        Me.cmdBrowseContainer.TabIndex = 20
        Me.cmdBrowseContainer.Text = "B&rowse..."
        Me.cmdBrowseContainer.UseVisualStyleBackColor = False
        '
        'cmdConnecttocontainerDC
        '
        Me.cmdConnecttocontainerDC.BackColor = System.Drawing.SystemColors.Control
        Me.cmdConnecttocontainerDC.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdConnecttocontainerDC.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdConnecttocontainerDC.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdConnecttocontainerDC.Location = New System.Drawing.Point(369, 22)
        Me.cmdConnecttocontainerDC.Name = "cmdConnecttocontainerDC"
        Me.cmdConnecttocontainerDC.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdConnecttocontainerDC.Size = New System.Drawing.Size(71, 22)
        Me.cmdConnecttocontainerDC.TabIndex = 19
        Me.cmdConnecttocontainerDC.Text = "Selec&t ..."
        Me.cmdConnecttocontainerDC.UseVisualStyleBackColor = False
        '
        'txtContainerServerName
        '
        Me.txtContainerServerName.AcceptsReturn = True
        Me.txtContainerServerName.BackColor = System.Drawing.SystemColors.Control
        Me.txtContainerServerName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtContainerServerName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtContainerServerName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtContainerServerName.Location = New System.Drawing.Point(136, 22)
        Me.txtContainerServerName.MaxLength = 0
        Me.txtContainerServerName.Name = "txtContainerServerName"
        Me.txtContainerServerName.ReadOnly = True
        Me.txtContainerServerName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtContainerServerName.Size = New System.Drawing.Size(227, 21)
        Me.txtContainerServerName.TabIndex = 18
        '
        'lblServer
        '
        Me.lblServer.AutoSize = True
        Me.lblServer.BackColor = System.Drawing.SystemColors.Control
        Me.lblServer.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblServer.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblServer.Location = New System.Drawing.Point(7, 22)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblServer.Size = New System.Drawing.Size(126, 13)
        Me.lblServer.TabIndex = 17
        Me.lblServer.Text = "Domain Controller Name:"
        '
        'fraCountParam
        '
        Me.fraCountParam.BackColor = System.Drawing.SystemColors.Control
        Me.fraCountParam.Controls.Add(Me.CountValueUpDown)
        Me.fraCountParam.Controls.Add(Me.Label5)
        Me.fraCountParam.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraCountParam.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraCountParam.Location = New System.Drawing.Point(0, 0)
        Me.fraCountParam.Name = "fraCountParam"
        Me.fraCountParam.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraCountParam.Size = New System.Drawing.Size(448, 117)
        Me.fraCountParam.TabIndex = 8
        Me.fraCountParam.TabStop = False
        Me.fraCountParam.Text = "Parameters"
        '
        'CountValueUpDown
        '
        Me.CountValueUpDown.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CountValueUpDown.Location = New System.Drawing.Point(84, 32)
        Me.CountValueUpDown.Maximum = New Decimal(New Integer() {32767, 0, 0, 0})
        Me.CountValueUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.CountValueUpDown.Name = "udCountValue"
        Me.CountValueUpDown.Size = New System.Drawing.Size(60, 21)
        Me.CountValueUpDown.TabIndex = 4
        Me.CountValueUpDown.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(5, 34)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(77, 15)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "Specify value:"
        '
        'fraDateRangeParam
        '
        Me.fraDateRangeParam.BackColor = System.Drawing.SystemColors.Control
        Me.fraDateRangeParam.Controls.Add(Me.ToDatePicker)
        Me.fraDateRangeParam.Controls.Add(Me.FromDatePicker)
        Me.fraDateRangeParam.Controls.Add(Me.Label3)
        Me.fraDateRangeParam.Controls.Add(Me.lblTo)
        Me.fraDateRangeParam.Controls.Add(Me.lblFrom)
        Me.fraDateRangeParam.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraDateRangeParam.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraDateRangeParam.Location = New System.Drawing.Point(0, 0)
        Me.fraDateRangeParam.Name = "fraDateRangeParam"
        Me.fraDateRangeParam.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraDateRangeParam.Size = New System.Drawing.Size(448, 117)
        Me.fraDateRangeParam.TabIndex = 7
        Me.fraDateRangeParam.TabStop = False
        Me.fraDateRangeParam.Text = "Parameters"
        '
        'ToDatePicker
        '
        Me.ToDatePicker.CustomFormat = "MM/dd/yyy"
        Me.ToDatePicker.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.ToDatePicker.Location = New System.Drawing.Point(53, 84)
        Me.ToDatePicker.Name = "dtpToDate1"
        Me.ToDatePicker.Size = New System.Drawing.Size(90, 21)
        Me.ToDatePicker.TabIndex = 11
        '
        'FromDatePicker
        '
        Me.FromDatePicker.CustomFormat = "MM/dd/yyyy"
        Me.FromDatePicker.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FromDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.FromDatePicker.Location = New System.Drawing.Point(53, 57)
        Me.FromDatePicker.Name = "dtpFromDate1"
        Me.FromDatePicker.Size = New System.Drawing.Size(91, 21)
        Me.FromDatePicker.TabIndex = 9
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(6, 27)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(79, 15)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Specify dates:"
        '
        'lblTo
        '
        Me.lblTo.BackColor = System.Drawing.SystemColors.Control
        Me.lblTo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTo.Location = New System.Drawing.Point(5, 86)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTo.Size = New System.Drawing.Size(36, 18)
        Me.lblTo.TabIndex = 10
        Me.lblTo.Text = "To:"
        '
        'lblFrom
        '
        Me.lblFrom.BackColor = System.Drawing.SystemColors.Control
        Me.lblFrom.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFrom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFrom.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFrom.Location = New System.Drawing.Point(6, 57)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFrom.Size = New System.Drawing.Size(41, 17)
        Me.lblFrom.TabIndex = 8
        Me.lblFrom.Text = "From:"
        '
        'txtReportName
        '
        Me.txtReportName.AcceptsReturn = True
        Me.txtReportName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtReportName.BackColor = System.Drawing.SystemColors.Control
        Me.txtReportName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtReportName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtReportName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtReportName.Location = New System.Drawing.Point(83, 7)
        Me.txtReportName.MaxLength = 0
        Me.txtReportName.Name = "txtReportName"
        Me.txtReportName.ReadOnly = True
        Me.txtReportName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtReportName.Size = New System.Drawing.Size(370, 21)
        Me.txtReportName.TabIndex = 18
        '
        'Line3
        '
        Me.Line3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Line3.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Line3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Line3.Location = New System.Drawing.Point(-2, 35)
        Me.Line3.Name = "Line3"
        Me.Line3.Size = New System.Drawing.Size(495, 1)
        Me.Line3.TabIndex = 19
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.SystemColors.Control
        Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(3, 9)
        Me.Label8.Name = "Label8"
        Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label8.Size = New System.Drawing.Size(74, 17)
        Me.Label8.TabIndex = 17
        Me.Label8.Text = "Report Title:"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(382, 167)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(71, 23)
        Me.cmdCancel.TabIndex = 21
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(305, 167)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(71, 23)
        Me.cmdOK.TabIndex = 20
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'BuiltinObjectPanel
        '
        Me.BuiltinObjectPanel.Controls.Add(Me.ContainerSelectionBox)
        Me.BuiltinObjectPanel.Controls.Add(Me.fraDateRangeParam)
        Me.BuiltinObjectPanel.Controls.Add(Me.fraCountParam)
        Me.BuiltinObjectPanel.Location = New System.Drawing.Point(1, 39)
        Me.BuiltinObjectPanel.Name = "fraBuiltinObject"
        Me.BuiltinObjectPanel.Size = New System.Drawing.Size(453, 120)
        Me.BuiltinObjectPanel.TabIndex = 22
        '
        'BuiltinSecurityPanel
        '
        Me.BuiltinSecurityPanel.Controls.Add(Me.SecurityTabs)
        Me.BuiltinSecurityPanel.Location = New System.Drawing.Point(1, 39)
        Me.BuiltinSecurityPanel.Name = "fraBuiltinSecurity"
        Me.BuiltinSecurityPanel.Size = New System.Drawing.Size(629, 282)
        Me.BuiltinSecurityPanel.TabIndex = 23
        Me.BuiltinSecurityPanel.Visible = False
        '
        'SecurityTabs
        '
        Me.SecurityTabs.Controls.Add(Me.ContainerSelectionTab)
        Me.SecurityTabs.Controls.Add(Me.AccountSelectionTab)
        Me.SecurityTabs.Controls.Add(Me.FieldsTab)
        Me.SecurityTabs.Location = New System.Drawing.Point(3, 3)
        Me.SecurityTabs.Name = "TabControl1"
        Me.SecurityTabs.SelectedIndex = 0
        Me.SecurityTabs.Size = New System.Drawing.Size(619, 273)
        Me.SecurityTabs.TabIndex = 0
        '
        'ContainerSelectionTab
        '
        Me.ContainerSelectionTab.Controls.Add(Me.cmdConnecttoServer)
        Me.ContainerSelectionTab.Controls.Add(Me.txtDomainName)
        Me.ContainerSelectionTab.Controls.Add(Me.cmdBRSecurityBrowseForContainer)
        Me.ContainerSelectionTab.Controls.Add(Me.txtServerName)
        Me.ContainerSelectionTab.Controls.Add(Me.cmdEditContainerOptions)
        Me.ContainerSelectionTab.Controls.Add(Me.cmdRemoveContainer)
        Me.ContainerSelectionTab.Controls.Add(Me.optScanOption0)
        Me.ContainerSelectionTab.Controls.Add(Me.optScanOption1)
        Me.ContainerSelectionTab.Controls.Add(Me.lvwContainerList)
        Me.ContainerSelectionTab.Controls.Add(Me.Label1)
        Me.ContainerSelectionTab.Controls.Add(Me.Label2)
        Me.ContainerSelectionTab.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ContainerSelectionTab.Location = New System.Drawing.Point(4, 22)
        Me.ContainerSelectionTab.Name = "TabcontainerSelection"
        Me.ContainerSelectionTab.Padding = New System.Windows.Forms.Padding(3)
        Me.ContainerSelectionTab.Size = New System.Drawing.Size(611, 247)
        Me.ContainerSelectionTab.TabIndex = 0
        Me.ContainerSelectionTab.Text = "Container Selection"
        Me.ContainerSelectionTab.UseVisualStyleBackColor = True
        '
        'cmdConnecttoServer
        '
        Me.cmdConnecttoServer.AutoSize = True
        Me.cmdConnecttoServer.BackColor = System.Drawing.SystemColors.Control
        Me.cmdConnecttoServer.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdConnecttoServer.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdConnecttoServer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdConnecttoServer.Location = New System.Drawing.Point(442, 17)
        Me.cmdConnecttoServer.Name = "cmdConnecttoServer"
        Me.cmdConnecttoServer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdConnecttoServer.Size = New System.Drawing.Size(71, 23)
        Me.cmdConnecttoServer.TabIndex = 20
        Me.cmdConnecttoServer.Text = "Selec&t ..."
        Me.cmdConnecttoServer.UseVisualStyleBackColor = False
        '
        'txtDomainName
        '
        Me.txtDomainName.AcceptsReturn = True
        Me.txtDomainName.BackColor = System.Drawing.SystemColors.Control
        Me.txtDomainName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDomainName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDomainName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDomainName.Location = New System.Drawing.Point(137, 43)
        Me.txtDomainName.MaxLength = 0
        Me.txtDomainName.Name = "txtDomainName"
        Me.txtDomainName.ReadOnly = True
        Me.txtDomainName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDomainName.Size = New System.Drawing.Size(286, 21)
        Me.txtDomainName.TabIndex = 13
        '
        'cmdBRSecurityBrowseForContainer
        '
        Me.cmdBRSecurityBrowseForContainer.AutoSize = True
        Me.cmdBRSecurityBrowseForContainer.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBRSecurityBrowseForContainer.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdBRSecurityBrowseForContainer.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBRSecurityBrowseForContainer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdBRSecurityBrowseForContainer.Location = New System.Drawing.Point(525, 126)
        Me.cmdBRSecurityBrowseForContainer.Name = "cmdBRSecurityBrowseForContainer"
        Me.cmdBRSecurityBrowseForContainer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdBRSecurityBrowseForContainer.Size = New System.Drawing.Size(71, 23)
        Me.cmdBRSecurityBrowseForContainer.TabIndex = 17
        Me.cmdBRSecurityBrowseForContainer.Text = "B&rowse..."
        Me.cmdBRSecurityBrowseForContainer.UseVisualStyleBackColor = False
        '
        'txtServerName
        '
        Me.txtServerName.AcceptsReturn = True
        Me.txtServerName.BackColor = System.Drawing.SystemColors.Control
        Me.txtServerName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtServerName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtServerName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtServerName.Location = New System.Drawing.Point(137, 17)
        Me.txtServerName.MaxLength = 0
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.ReadOnly = True
        Me.txtServerName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtServerName.Size = New System.Drawing.Size(286, 21)
        Me.txtServerName.TabIndex = 11
        '
        'cmdEditContainerOptions
        '
        Me.cmdEditContainerOptions.AutoSize = True
        Me.cmdEditContainerOptions.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEditContainerOptions.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEditContainerOptions.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEditContainerOptions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEditContainerOptions.Location = New System.Drawing.Point(362, 219)
        Me.cmdEditContainerOptions.Name = "cmdEditContainerOptions"
        Me.cmdEditContainerOptions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEditContainerOptions.Size = New System.Drawing.Size(75, 23)
        Me.cmdEditContainerOptions.TabIndex = 18
        Me.cmdEditContainerOptions.Text = "&Edit Options"
        Me.cmdEditContainerOptions.UseVisualStyleBackColor = False
        '
        'cmdRemoveContainer
        '
        Me.cmdRemoveContainer.AutoSize = True
        Me.cmdRemoveContainer.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRemoveContainer.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRemoveContainer.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRemoveContainer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRemoveContainer.Location = New System.Drawing.Point(442, 220)
        Me.cmdRemoveContainer.Name = "cmdRemoveContainer"
        Me.cmdRemoveContainer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRemoveContainer.Size = New System.Drawing.Size(71, 23)
        Me.cmdRemoveContainer.TabIndex = 19
        Me.cmdRemoveContainer.Text = "&Remove"
        Me.cmdRemoveContainer.UseVisualStyleBackColor = False
        '
        'optScanOption0
        '
        Me.optScanOption0.AutoSize = True
        Me.optScanOption0.BackColor = System.Drawing.Color.Transparent
        Me.optScanOption0.Cursor = System.Windows.Forms.Cursors.Default
        Me.optScanOption0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optScanOption0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optScanOption0.Location = New System.Drawing.Point(20, 79)
        Me.optScanOption0.Name = "optScanOption0"
        Me.optScanOption0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optScanOption0.Size = New System.Drawing.Size(117, 17)
        Me.optScanOption0.TabIndex = 14
        Me.optScanOption0.TabStop = True
        Me.optScanOption0.Text = "Scan Entire &Domain"
        Me.optScanOption0.UseVisualStyleBackColor = False
        '
        'optScanOption1
        '
        Me.optScanOption1.AutoSize = True
        Me.optScanOption1.BackColor = System.Drawing.Color.Transparent
        Me.optScanOption1.Cursor = System.Windows.Forms.Cursors.Default
        Me.optScanOption1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optScanOption1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optScanOption1.Location = New System.Drawing.Point(20, 101)
        Me.optScanOption1.Name = "optScanOption1"
        Me.optScanOption1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optScanOption1.Size = New System.Drawing.Size(196, 17)
        Me.optScanOption1.TabIndex = 15
        Me.optScanOption1.TabStop = True
        Me.optScanOption1.Text = "Scan &Selected Containers in Domain"
        Me.optScanOption1.UseVisualStyleBackColor = False
        '
        'lvwContainerList
        '
        Me.lvwContainerList.BackColor = System.Drawing.SystemColors.Window
        Me.lvwContainerList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwContainerList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwContainerList.LabelEdit = True
        Me.lvwContainerList.Location = New System.Drawing.Point(40, 126)
        Me.lvwContainerList.Name = "lvwContainerList"
        Me.lvwContainerList.Size = New System.Drawing.Size(473, 88)
        Me.lvwContainerList.TabIndex = 16
        Me.lvwContainerList.UseCompatibleStateImageBehavior = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(60, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(76, 13)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Domain Name:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(13, 17)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(126, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Domain Controller Name:"
        '
        'AccountSelectionTab
        '
        Me.AccountSelectionTab.Controls.Add(Me.cboOperator)
        Me.AccountSelectionTab.Controls.Add(Me.cmdRemoveAccount)
        Me.AccountSelectionTab.Controls.Add(Me.txtAccountName)
        Me.AccountSelectionTab.Controls.Add(Me.cmdAddAccount)
        Me.AccountSelectionTab.Controls.Add(Me.lvwAccountList)
        Me.AccountSelectionTab.Controls.Add(Me.lblAccount)
        Me.AccountSelectionTab.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AccountSelectionTab.Location = New System.Drawing.Point(4, 22)
        Me.AccountSelectionTab.Name = "TabAccountSelection"
        Me.AccountSelectionTab.Padding = New System.Windows.Forms.Padding(3)
        Me.AccountSelectionTab.Size = New System.Drawing.Size(611, 247)
        Me.AccountSelectionTab.TabIndex = 2
        Me.AccountSelectionTab.Text = "Account Selection"
        Me.AccountSelectionTab.UseVisualStyleBackColor = True
        '
        'cboOperator
        '
        Me.cboOperator.BackColor = System.Drawing.SystemColors.Window
        Me.cboOperator.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOperator.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboOperator.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboOperator.Location = New System.Drawing.Point(107, 11)
        Me.cboOperator.Name = "cboOperator"
        Me.cboOperator.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboOperator.Size = New System.Drawing.Size(117, 21)
        Me.cboOperator.TabIndex = 6
        '
        'cmdRemoveAccount
        '
        Me.cmdRemoveAccount.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRemoveAccount.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRemoveAccount.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRemoveAccount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRemoveAccount.Location = New System.Drawing.Point(456, 221)
        Me.cmdRemoveAccount.Name = "cmdRemoveAccount"
        Me.cmdRemoveAccount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRemoveAccount.Size = New System.Drawing.Size(81, 22)
        Me.cmdRemoveAccount.TabIndex = 11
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
        Me.txtAccountName.Location = New System.Drawing.Point(226, 11)
        Me.txtAccountName.MaxLength = 0
        Me.txtAccountName.Name = "txtAccountName"
        Me.txtAccountName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtAccountName.Size = New System.Drawing.Size(224, 20)
        Me.txtAccountName.TabIndex = 7
        '
        'cmdAddAccount
        '
        Me.cmdAddAccount.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddAccount.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddAccount.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddAccount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddAccount.Location = New System.Drawing.Point(456, 11)
        Me.cmdAddAccount.Name = "cmdAddAccount"
        Me.cmdAddAccount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAddAccount.Size = New System.Drawing.Size(81, 22)
        Me.cmdAddAccount.TabIndex = 9
        Me.cmdAddAccount.Text = "A&dd to list"
        Me.cmdAddAccount.UseVisualStyleBackColor = False
        '
        'lvwAccountList
        '
        Me.lvwAccountList.BackColor = System.Drawing.SystemColors.Window
        Me.lvwAccountList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwAccountList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwAccountList.LabelEdit = True
        Me.lvwAccountList.Location = New System.Drawing.Point(23, 39)
        Me.lvwAccountList.Name = "lvwAccountList"
        Me.lvwAccountList.Size = New System.Drawing.Size(514, 171)
        Me.lvwAccountList.TabIndex = 10
        Me.lvwAccountList.UseCompatibleStateImageBehavior = False
        '
        'lblAccount
        '
        Me.lblAccount.BackColor = System.Drawing.Color.Transparent
        Me.lblAccount.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAccount.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAccount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAccount.Location = New System.Drawing.Point(23, 15)
        Me.lblAccount.Name = "lblAccount"
        Me.lblAccount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAccount.Size = New System.Drawing.Size(83, 12)
        Me.lblAccount.TabIndex = 8
        Me.lblAccount.Text = "&Account Name:"
        '
        'FieldsTab
        '
        Me.FieldsTab.Controls.Add(Me.AvailableFieldsLabel)
        Me.FieldsTab.Controls.Add(Me.cmdMoveFieldDown)
        Me.FieldsTab.Controls.Add(Me.cmdMoveFieldUp)
        Me.FieldsTab.Controls.Add(Me.lvwSelectedFields)
        Me.FieldsTab.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FieldsTab.Location = New System.Drawing.Point(4, 22)
        Me.FieldsTab.Name = "TabFields"
        Me.FieldsTab.Padding = New System.Windows.Forms.Padding(3)
        Me.FieldsTab.Size = New System.Drawing.Size(611, 247)
        Me.FieldsTab.TabIndex = 1
        Me.FieldsTab.Text = "Fields"
        Me.FieldsTab.UseVisualStyleBackColor = True
        '
        'AvailableFieldsLabel
        '
        Me.AvailableFieldsLabel.AutoSize = True
        Me.AvailableFieldsLabel.Location = New System.Drawing.Point(13, 11)
        Me.AvailableFieldsLabel.Name = "lblAvailablefields"
        Me.AvailableFieldsLabel.Size = New System.Drawing.Size(84, 13)
        Me.AvailableFieldsLabel.TabIndex = 11
        Me.AvailableFieldsLabel.Text = "Available Fields:"
        '
        'cmdMoveFieldDown
        '
        Me.cmdMoveFieldDown.BackColor = System.Drawing.SystemColors.Control
        Me.cmdMoveFieldDown.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdMoveFieldDown.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMoveFieldDown.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdMoveFieldDown.Image = CType(resources.GetObject("cmdMoveFieldDown.Image"), System.Drawing.Image)
        Me.cmdMoveFieldDown.Location = New System.Drawing.Point(289, 130)
        Me.cmdMoveFieldDown.Name = "cmdMoveFieldDown"
        Me.cmdMoveFieldDown.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdMoveFieldDown.Size = New System.Drawing.Size(30, 25)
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
        Me.cmdMoveFieldUp.Location = New System.Drawing.Point(289, 89)
        Me.cmdMoveFieldUp.Name = "cmdMoveFieldUp"
        Me.cmdMoveFieldUp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdMoveFieldUp.Size = New System.Drawing.Size(30, 25)
        Me.cmdMoveFieldUp.TabIndex = 9
        Me.cmdMoveFieldUp.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdMoveFieldUp.UseVisualStyleBackColor = False
        '
        'lvwSelectedFields
        '
        Me.lvwSelectedFields.BackColor = System.Drawing.SystemColors.Window
        Me.lvwSelectedFields.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSelectedFields.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwSelectedFields.LabelEdit = True
        Me.lvwSelectedFields.Location = New System.Drawing.Point(16, 27)
        Me.lvwSelectedFields.Name = "lvwSelectedFields"
        Me.lvwSelectedFields.Size = New System.Drawing.Size(253, 192)
        Me.lvwSelectedFields.TabIndex = 8
        Me.lvwSelectedFields.UseCompatibleStateImageBehavior = False
        '
        'Label6
        '
        Me.Label6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(0, 163)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(495, 1)
        Me.Label6.TabIndex = 24
        '
        'ReportCriteriaForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(456, 192)
        Me.ControlBox = False
        Me.Controls.Add(Me.BuiltinObjectPanel)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.txtReportName)
        Me.Controls.Add(Me.Line3)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.BuiltinSecurityPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmBREditOptions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmBREditOptions"
        Me.ContainerSelectionBox.ResumeLayout(False)
        Me.ContainerSelectionBox.PerformLayout()
        Me.fraCountParam.ResumeLayout(False)
        CType(Me.CountValueUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraDateRangeParam.ResumeLayout(False)
        Me.BuiltinObjectPanel.ResumeLayout(False)
        Me.BuiltinSecurityPanel.ResumeLayout(False)
        Me.SecurityTabs.ResumeLayout(False)
        Me.ContainerSelectionTab.ResumeLayout(False)
        Me.ContainerSelectionTab.PerformLayout()
        Me.AccountSelectionTab.ResumeLayout(False)
        Me.AccountSelectionTab.PerformLayout()
        Me.FieldsTab.ResumeLayout(False)
        Me.FieldsTab.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ContainerSelectionBox As System.Windows.Forms.GroupBox
    Friend WithEvents IncludeSubContainersCheck As System.Windows.Forms.CheckBox
    Public WithEvents txtContainerName As System.Windows.Forms.TextBox
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents cmdBrowseContainer As System.Windows.Forms.Button
    Public WithEvents cmdConnecttocontainerDC As System.Windows.Forms.Button
    Public WithEvents txtContainerServerName As System.Windows.Forms.TextBox
    Public WithEvents lblServer As System.Windows.Forms.Label
    Public WithEvents fraCountParam As System.Windows.Forms.GroupBox
    Friend WithEvents CountValueUpDown As System.Windows.Forms.NumericUpDown
    Public WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents fraDateRangeParam As System.Windows.Forms.GroupBox
    Friend WithEvents ToDatePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents FromDatePicker As System.Windows.Forms.DateTimePicker
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents lblTo As System.Windows.Forms.Label
    Public WithEvents lblFrom As System.Windows.Forms.Label
    Public WithEvents txtReportName As System.Windows.Forms.TextBox
    Public WithEvents Line3 As System.Windows.Forms.Label
    Public WithEvents Label8 As System.Windows.Forms.Label
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents BuiltinObjectPanel As System.Windows.Forms.Panel
    Friend WithEvents BuiltinSecurityPanel As System.Windows.Forms.Panel
    Friend WithEvents SecurityTabs As System.Windows.Forms.TabControl
    Friend WithEvents ContainerSelectionTab As System.Windows.Forms.TabPage
    Friend WithEvents FieldsTab As System.Windows.Forms.TabPage
    Friend WithEvents AccountSelectionTab As System.Windows.Forms.TabPage
    Public WithEvents cmdConnecttoServer As System.Windows.Forms.Button
    Public WithEvents txtDomainName As System.Windows.Forms.TextBox
    Public WithEvents cmdBRSecurityBrowseForContainer As System.Windows.Forms.Button
    Public WithEvents txtServerName As System.Windows.Forms.TextBox
    Public WithEvents cmdEditContainerOptions As System.Windows.Forms.Button
    Public WithEvents cmdRemoveContainer As System.Windows.Forms.Button
    Public WithEvents optScanOption0 As System.Windows.Forms.RadioButton
    Public WithEvents optScanOption1 As System.Windows.Forms.RadioButton
    Public WithEvents lvwContainerList As System.Windows.Forms.ListView
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents cmdMoveFieldDown As System.Windows.Forms.Button
    Public WithEvents cmdMoveFieldUp As System.Windows.Forms.Button
    Public WithEvents lvwSelectedFields As System.Windows.Forms.ListView
    Public WithEvents cboOperator As System.Windows.Forms.ComboBox
    Public WithEvents cmdRemoveAccount As System.Windows.Forms.Button
    Public WithEvents txtAccountName As System.Windows.Forms.TextBox
    Public WithEvents cmdAddAccount As System.Windows.Forms.Button
    Public WithEvents lvwAccountList As System.Windows.Forms.ListView
    Public WithEvents lblAccount As System.Windows.Forms.Label
    Friend WithEvents AvailableFieldsLabel As System.Windows.Forms.Label
    Public WithEvents Label6 As System.Windows.Forms.Label
End Class
End Namespace
