Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmViewBuiltinReport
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmViewBuiltinReport))
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Node1")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Node0", New System.Windows.Forms.TreeNode() {TreeNode1})
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Node2")
        Me._fraBanner = New System.Windows.Forms.Panel
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.lblAction = New System.Windows.Forms.Label
        Me.lblInfo = New System.Windows.Forms.Label
        Me.lblDescription = New System.Windows.Forms.Label
        Me._fraseptop = New System.Windows.Forms.GroupBox
        Me._fraReportSelection = New System.Windows.Forms.Panel
        Me._fraReportDetails = New System.Windows.Forms.GroupBox
        Me._rtfReportDetails = New System.Windows.Forms.RichTextBox
        Me._tvwReports = New System.Windows.Forms.TreeView
        Me._fraButtons = New System.Windows.Forms.Panel
        Me._cmdClose = New System.Windows.Forms.Button
        Me._cmdNext = New System.Windows.Forms.Button
        Me._cmdBack = New System.Windows.Forms.Button
        Me._fraSepDown = New System.Windows.Forms.GroupBox
        Me.fraObjectSelection = New System.Windows.Forms.Panel
        Me.chkSelectAllObjects = New System.Windows.Forms.CheckBox
        Me.tvwADObjects = New System.Windows.Forms.TreeView
        Me.fraAccountSelection = New System.Windows.Forms.Panel
        Me.cboOperator = New System.Windows.Forms.ComboBox
        Me.cmdRemoveAccount = New System.Windows.Forms.Button
        Me.txtAccountName = New System.Windows.Forms.TextBox
        Me.cmdAddAccount = New System.Windows.Forms.Button
        Me.lvwAccountList = New System.Windows.Forms.ListView
        Me.lblAccount = New System.Windows.Forms.Label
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
        Me._fraBanner.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._fraReportSelection.SuspendLayout()
        Me._fraReportDetails.SuspendLayout()
        Me._fraButtons.SuspendLayout()
        Me.fraObjectSelection.SuspendLayout()
        Me.fraAccountSelection.SuspendLayout()
        Me.fraFieldsSelection.SuspendLayout()
        Me.fraContainerSelection.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraBanner
        '
        Me._fraBanner.BackColor = System.Drawing.Color.Transparent
        Me._fraBanner.BackgroundImage = CType(resources.GetObject("fraBanner.BackgroundImage"), System.Drawing.Image)
        Me._fraBanner.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me._fraBanner.Controls.Add(Me.PictureBox1)
        Me._fraBanner.Controls.Add(Me.lblAction)
        Me._fraBanner.Controls.Add(Me.lblInfo)
        Me._fraBanner.Controls.Add(Me.lblDescription)
        Me._fraBanner.Dock = System.Windows.Forms.DockStyle.Top
        Me._fraBanner.Location = New System.Drawing.Point(0, 0)
        Me._fraBanner.Name = "fraBanner"
        Me._fraBanner.Size = New System.Drawing.Size(591, 59)
        Me._fraBanner.TabIndex = 1
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(547, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 9
        Me.PictureBox1.TabStop = False
        '
        'lblAction
        '
        Me.lblAction.AutoSize = True
        Me.lblAction.BackColor = System.Drawing.Color.Transparent
        Me.lblAction.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAction.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAction.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAction.Location = New System.Drawing.Point(103, 0)
        Me.lblAction.Name = "lblAction"
        Me.lblAction.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAction.Size = New System.Drawing.Size(106, 16)
        Me.lblAction.TabIndex = 1
        Me.lblAction.Text = "Select &Report: "
        '
        'lblInfo
        '
        Me.lblInfo.AutoSize = True
        Me.lblInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInfo.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInfo.Location = New System.Drawing.Point(6, 0)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInfo.Size = New System.Drawing.Size(106, 16)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = "Select &Report: "
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDescription.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDescription.Location = New System.Drawing.Point(24, 16)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDescription.Size = New System.Drawing.Size(516, 40)
        Me.lblDescription.TabIndex = 3
        Me.lblDescription.Text = resources.GetString("lblDescription.Text")
        '
        'fraseptop
        '
        Me._fraseptop.Dock = System.Windows.Forms.DockStyle.Top
        Me._fraseptop.Location = New System.Drawing.Point(0, 59)
        Me._fraseptop.Name = "fraseptop"
        Me._fraseptop.Size = New System.Drawing.Size(591, 8)
        Me._fraseptop.TabIndex = 6
        Me._fraseptop.TabStop = False
        '
        'fraReportSelection
        '
        Me._fraReportSelection.Controls.Add(Me._fraReportDetails)
        Me._fraReportSelection.Controls.Add(Me._tvwReports)
        Me._fraReportSelection.Location = New System.Drawing.Point(0, 65)
        Me._fraReportSelection.Name = "fraReportSelection"
        Me._fraReportSelection.Size = New System.Drawing.Size(593, 250)
        Me._fraReportSelection.TabIndex = 1
        '
        'fraReportDetails
        '
        Me._fraReportDetails.Controls.Add(Me._rtfReportDetails)
        Me._fraReportDetails.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._fraReportDetails.Location = New System.Drawing.Point(423, 5)
        Me._fraReportDetails.Name = "fraReportDetails"
        Me._fraReportDetails.Size = New System.Drawing.Size(163, 245)
        Me._fraReportDetails.TabIndex = 2
        Me._fraReportDetails.TabStop = False
        Me._fraReportDetails.Text = "Report Details"
        '
        'rtfReportDetails
        '
        Me._rtfReportDetails.BackColor = System.Drawing.SystemColors.Control
        Me._rtfReportDetails.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._rtfReportDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me._rtfReportDetails.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._rtfReportDetails.Location = New System.Drawing.Point(3, 17)
        Me._rtfReportDetails.Name = "rtfReportDetails"
        Me._rtfReportDetails.ReadOnly = True
        Me._rtfReportDetails.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me._rtfReportDetails.Size = New System.Drawing.Size(157, 225)
        Me._rtfReportDetails.TabIndex = 1
        Me._rtfReportDetails.Text = "             [No details availalble]"
        '
        'tvwReports
        '
        Me._tvwReports.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._tvwReports.HideSelection = False
        Me._tvwReports.Indent = 15
        Me._tvwReports.ItemHeight = 20
        Me._tvwReports.Location = New System.Drawing.Point(3, 5)
        Me._tvwReports.Name = "tvwReports"
        TreeNode1.Name = "Node1"
        TreeNode1.Text = "Node1"
        TreeNode2.Name = "Node0"
        TreeNode2.Text = "Node0"
        TreeNode3.Name = "Node2"
        TreeNode3.Text = "Node2"
        Me._tvwReports.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode2, TreeNode3})
        Me._tvwReports.Size = New System.Drawing.Size(417, 242)
        Me._tvwReports.TabIndex = 0
        '
        'fraButtons
        '
        Me._fraButtons.Controls.Add(Me._cmdClose)
        Me._fraButtons.Controls.Add(Me._cmdNext)
        Me._fraButtons.Controls.Add(Me._cmdBack)
        Me._fraButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._fraButtons.Location = New System.Drawing.Point(0, 321)
        Me._fraButtons.Name = "fraButtons"
        Me._fraButtons.Size = New System.Drawing.Size(591, 33)
        Me._fraButtons.TabIndex = 8
        '
        'cmdClose
        '
        Me._cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cmdClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._cmdClose.Location = New System.Drawing.Point(515, 5)
        Me._cmdClose.Name = "cmdClose"
        Me._cmdClose.Size = New System.Drawing.Size(75, 23)
        Me._cmdClose.TabIndex = 2
        Me._cmdClose.Text = "&Close"
        Me._cmdClose.UseVisualStyleBackColor = True
        '
        'cmdNext
        '
        Me._cmdNext.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._cmdNext.Location = New System.Drawing.Point(434, 5)
        Me._cmdNext.Name = "cmdNext"
        Me._cmdNext.Size = New System.Drawing.Size(75, 23)
        Me._cmdNext.TabIndex = 1
        Me._cmdNext.Text = "&Next"
        Me._cmdNext.UseVisualStyleBackColor = True
        '
        'cmdBack
        '
        Me._cmdBack.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._cmdBack.Location = New System.Drawing.Point(353, 5)
        Me._cmdBack.Name = "cmdBack"
        Me._cmdBack.Size = New System.Drawing.Size(75, 23)
        Me._cmdBack.TabIndex = 0
        Me._cmdBack.Text = "&Back"
        Me._cmdBack.UseVisualStyleBackColor = True
        '
        'fraSepDown
        '
        Me._fraSepDown.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._fraSepDown.Location = New System.Drawing.Point(0, 317)
        Me._fraSepDown.Name = "fraSepDown"
        Me._fraSepDown.Size = New System.Drawing.Size(591, 4)
        Me._fraSepDown.TabIndex = 7
        Me._fraSepDown.TabStop = False
        '
        'fraObjectSelection
        '
        Me.fraObjectSelection.BackColor = System.Drawing.SystemColors.Control
        Me.fraObjectSelection.Controls.Add(Me.chkSelectAllObjects)
        Me.fraObjectSelection.Controls.Add(Me.tvwADObjects)
        Me.fraObjectSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraObjectSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraObjectSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraObjectSelection.Location = New System.Drawing.Point(0, 65)
        Me.fraObjectSelection.Name = "fraObjectSelection"
        Me.fraObjectSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraObjectSelection.Size = New System.Drawing.Size(593, 250)
        Me.fraObjectSelection.TabIndex = 2
        '
        'chkSelectAllObjects
        '
        Me.chkSelectAllObjects.BackColor = System.Drawing.SystemColors.Control
        Me.chkSelectAllObjects.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSelectAllObjects.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSelectAllObjects.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSelectAllObjects.Location = New System.Drawing.Point(21, 231)
        Me.chkSelectAllObjects.Name = "chkSelectAllObjects"
        Me.chkSelectAllObjects.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSelectAllObjects.Size = New System.Drawing.Size(107, 19)
        Me.chkSelectAllObjects.TabIndex = 1
        Me.chkSelectAllObjects.Text = "Select &All"
        Me.chkSelectAllObjects.UseVisualStyleBackColor = False
        '
        'tvwADObjects
        '
        Me.tvwADObjects.CheckBoxes = True
        Me.tvwADObjects.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwADObjects.HideSelection = False
        Me.tvwADObjects.Indent = 20
        Me.tvwADObjects.ItemHeight = 20
        Me.tvwADObjects.Location = New System.Drawing.Point(21, 15)
        Me.tvwADObjects.Name = "tvwADObjects"
        Me.tvwADObjects.Size = New System.Drawing.Size(251, 210)
        Me.tvwADObjects.TabIndex = 0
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
        Me.fraAccountSelection.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraAccountSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraAccountSelection.Location = New System.Drawing.Point(0, 65)
        Me.fraAccountSelection.Name = "fraAccountSelection"
        Me.fraAccountSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraAccountSelection.Size = New System.Drawing.Size(593, 250)
        Me.fraAccountSelection.TabIndex = 4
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
        Me.cboOperator.TabIndex = 0
        '
        'cmdRemoveAccount
        '
        Me.cmdRemoveAccount.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRemoveAccount.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRemoveAccount.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRemoveAccount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRemoveAccount.Location = New System.Drawing.Point(453, 225)
        Me.cmdRemoveAccount.Name = "cmdRemoveAccount"
        Me.cmdRemoveAccount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRemoveAccount.Size = New System.Drawing.Size(81, 22)
        Me.cmdRemoveAccount.TabIndex = 5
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
        Me.txtAccountName.Size = New System.Drawing.Size(224, 20)
        Me.txtAccountName.TabIndex = 1
        '
        'cmdAddAccount
        '
        Me.cmdAddAccount.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddAccount.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddAccount.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddAccount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddAccount.Location = New System.Drawing.Point(453, 15)
        Me.cmdAddAccount.Name = "cmdAddAccount"
        Me.cmdAddAccount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAddAccount.Size = New System.Drawing.Size(81, 22)
        Me.cmdAddAccount.TabIndex = 3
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
        Me.lvwAccountList.Size = New System.Drawing.Size(514, 171)
        Me.lvwAccountList.TabIndex = 4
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
        Me.fraFieldsSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraFieldsSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraFieldsSelection.Location = New System.Drawing.Point(0, 65)
        Me.fraFieldsSelection.Name = "fraFieldsSelection"
        Me.fraFieldsSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraFieldsSelection.Size = New System.Drawing.Size(593, 250)
        Me.fraFieldsSelection.TabIndex = 5
        '
        'cmdAddField
        '
        Me.cmdAddField.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAddField.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddField.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddField.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAddField.Location = New System.Drawing.Point(268, 95)
        Me.cmdAddField.Name = "cmdAddField"
        Me.cmdAddField.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAddField.Size = New System.Drawing.Size(30, 25)
        Me.cmdAddField.TabIndex = 2
        Me.cmdAddField.Text = "&>>"
        Me.cmdAddField.UseVisualStyleBackColor = False
        '
        'cmdRemoveField
        '
        Me.cmdRemoveField.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRemoveField.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRemoveField.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRemoveField.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRemoveField.Location = New System.Drawing.Point(268, 136)
        Me.cmdRemoveField.Name = "cmdRemoveField"
        Me.cmdRemoveField.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRemoveField.Size = New System.Drawing.Size(30, 25)
        Me.cmdRemoveField.TabIndex = 3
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
        Me.cmdMoveFieldDown.Location = New System.Drawing.Point(556, 136)
        Me.cmdMoveFieldDown.Name = "cmdMoveFieldDown"
        Me.cmdMoveFieldDown.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdMoveFieldDown.Size = New System.Drawing.Size(30, 25)
        Me.cmdMoveFieldDown.TabIndex = 7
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
        Me.cmdMoveFieldUp.Location = New System.Drawing.Point(556, 95)
        Me.cmdMoveFieldUp.Name = "cmdMoveFieldUp"
        Me.cmdMoveFieldUp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdMoveFieldUp.Size = New System.Drawing.Size(30, 25)
        Me.cmdMoveFieldUp.TabIndex = 6
        Me.cmdMoveFieldUp.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdMoveFieldUp.UseVisualStyleBackColor = False
        '
        'lvwAvailableFields
        '
        Me.lvwAvailableFields.BackColor = System.Drawing.SystemColors.Window
        Me.lvwAvailableFields.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwAvailableFields.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwAvailableFields.LabelEdit = True
        Me.lvwAvailableFields.Location = New System.Drawing.Point(9, 33)
        Me.lvwAvailableFields.Name = "lvwAvailableFields"
        Me.lvwAvailableFields.Size = New System.Drawing.Size(253, 192)
        Me.lvwAvailableFields.TabIndex = 1
        Me.lvwAvailableFields.UseCompatibleStateImageBehavior = False
        '
        'lvwSelectedFields
        '
        Me.lvwSelectedFields.BackColor = System.Drawing.SystemColors.Window
        Me.lvwSelectedFields.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSelectedFields.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwSelectedFields.LabelEdit = True
        Me.lvwSelectedFields.Location = New System.Drawing.Point(300, 33)
        Me.lvwSelectedFields.Name = "lvwSelectedFields"
        Me.lvwSelectedFields.Size = New System.Drawing.Size(253, 192)
        Me.lvwSelectedFields.TabIndex = 5
        Me.lvwSelectedFields.UseCompatibleStateImageBehavior = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(6, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(84, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Available Fields:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(302, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(82, 13)
        Me.Label2.TabIndex = 4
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
        Me.fraContainerSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraContainerSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraContainerSelection.Location = New System.Drawing.Point(0, 65)
        Me.fraContainerSelection.Name = "fraContainerSelection"
        Me.fraContainerSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraContainerSelection.Size = New System.Drawing.Size(593, 250)
        Me.fraContainerSelection.TabIndex = 3
        '
        'txtDomainName
        '
        Me.txtDomainName.AcceptsReturn = True
        Me.txtDomainName.BackColor = System.Drawing.SystemColors.Control
        Me.txtDomainName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDomainName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDomainName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDomainName.Location = New System.Drawing.Point(142, 43)
        Me.txtDomainName.MaxLength = 0
        Me.txtDomainName.Name = "txtDomainName"
        Me.txtDomainName.ReadOnly = True
        Me.txtDomainName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDomainName.Size = New System.Drawing.Size(286, 21)
        Me.txtDomainName.TabIndex = 3
        '
        'cmdBrowseContainer
        '
        Me.cmdBrowseContainer.AutoSize = True
        Me.cmdBrowseContainer.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBrowseContainer.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdBrowseContainer.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBrowseContainer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdBrowseContainer.Location = New System.Drawing.Point(515, 126)
        Me.cmdBrowseContainer.Name = "cmdBrowseContainer"
        Me.cmdBrowseContainer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdBrowseContainer.Size = New System.Drawing.Size(71, 23)
        Me.cmdBrowseContainer.TabIndex = 7
        Me.cmdBrowseContainer.Text = "B&rowse..."
        Me.cmdBrowseContainer.UseVisualStyleBackColor = False
        '
        'cmdConnecttoServer
        '
        Me.cmdConnecttoServer.AutoSize = True
        Me.cmdConnecttoServer.BackColor = System.Drawing.SystemColors.Control
        Me.cmdConnecttoServer.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdConnecttoServer.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdConnecttoServer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdConnecttoServer.Location = New System.Drawing.Point(438, 15)
        Me.cmdConnecttoServer.Name = "cmdConnecttoServer"
        Me.cmdConnecttoServer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdConnecttoServer.Size = New System.Drawing.Size(71, 23)
        Me.cmdConnecttoServer.TabIndex = 10
        Me.cmdConnecttoServer.Text = "Selec&t ..."
        Me.cmdConnecttoServer.UseVisualStyleBackColor = False
        '
        'txtServerName
        '
        Me.txtServerName.AcceptsReturn = True
        Me.txtServerName.BackColor = System.Drawing.SystemColors.Control
        Me.txtServerName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtServerName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtServerName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtServerName.Location = New System.Drawing.Point(142, 17)
        Me.txtServerName.MaxLength = 0
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.ReadOnly = True
        Me.txtServerName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtServerName.Size = New System.Drawing.Size(286, 21)
        Me.txtServerName.TabIndex = 1
        '
        'cmdEditContainerOptions
        '
        Me.cmdEditContainerOptions.AutoSize = True
        Me.cmdEditContainerOptions.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEditContainerOptions.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEditContainerOptions.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEditContainerOptions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEditContainerOptions.Location = New System.Drawing.Point(358, 219)
        Me.cmdEditContainerOptions.Name = "cmdEditContainerOptions"
        Me.cmdEditContainerOptions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEditContainerOptions.Size = New System.Drawing.Size(75, 23)
        Me.cmdEditContainerOptions.TabIndex = 8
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
        Me.cmdRemoveContainer.Location = New System.Drawing.Point(438, 220)
        Me.cmdRemoveContainer.Name = "cmdRemoveContainer"
        Me.cmdRemoveContainer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRemoveContainer.Size = New System.Drawing.Size(71, 23)
        Me.cmdRemoveContainer.TabIndex = 9
        Me.cmdRemoveContainer.Text = "&Remove"
        Me.cmdRemoveContainer.UseVisualStyleBackColor = False
        '
        'optScanOption0
        '
        Me.optScanOption0.AutoSize = True
        Me.optScanOption0.BackColor = System.Drawing.SystemColors.Control
        Me.optScanOption0.Cursor = System.Windows.Forms.Cursors.Default
        Me.optScanOption0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optScanOption0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optScanOption0.Location = New System.Drawing.Point(25, 79)
        Me.optScanOption0.Name = "optScanOption0"
        Me.optScanOption0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optScanOption0.Size = New System.Drawing.Size(117, 17)
        Me.optScanOption0.TabIndex = 4
        Me.optScanOption0.TabStop = True
        Me.optScanOption0.Text = "Scan Entire &Domain"
        Me.optScanOption0.UseVisualStyleBackColor = False
        '
        'optScanOption1
        '
        Me.optScanOption1.AutoSize = True
        Me.optScanOption1.BackColor = System.Drawing.SystemColors.Control
        Me.optScanOption1.Cursor = System.Windows.Forms.Cursors.Default
        Me.optScanOption1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optScanOption1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optScanOption1.Location = New System.Drawing.Point(25, 101)
        Me.optScanOption1.Name = "optScanOption1"
        Me.optScanOption1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optScanOption1.Size = New System.Drawing.Size(196, 17)
        Me.optScanOption1.TabIndex = 5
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
        Me.lvwContainerList.Location = New System.Drawing.Point(45, 126)
        Me.lvwContainerList.Name = "lvwContainerList"
        Me.lvwContainerList.Size = New System.Drawing.Size(464, 88)
        Me.lvwContainerList.TabIndex = 6
        Me.lvwContainerList.UseCompatibleStateImageBehavior = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(65, 46)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(76, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Domain Name:"
        '
        'lblServer
        '
        Me.lblServer.AutoSize = True
        Me.lblServer.BackColor = System.Drawing.SystemColors.Control
        Me.lblServer.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblServer.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblServer.Location = New System.Drawing.Point(18, 17)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblServer.Size = New System.Drawing.Size(126, 13)
        Me.lblServer.TabIndex = 0
        Me.lblServer.Text = "Domain Controller Name:"
        '
        'frmViewBuiltinReport
        '
        Me.AcceptButton = Me._cmdNext
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me._cmdClose
        Me.ClientSize = New System.Drawing.Size(591, 354)
        Me.Controls.Add(Me._fraSepDown)
        Me.Controls.Add(Me._fraButtons)
        Me.Controls.Add(Me._fraseptop)
        Me.Controls.Add(Me._fraBanner)
        Me.Controls.Add(Me._fraReportSelection)
        Me.Controls.Add(Me.fraContainerSelection)
        Me.Controls.Add(Me.fraFieldsSelection)
        Me.Controls.Add(Me.fraAccountSelection)
        Me.Controls.Add(Me.fraObjectSelection)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmViewBuiltinReport"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Built-In Security Reports"
        Me._fraBanner.ResumeLayout(False)
        Me._fraBanner.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me._fraReportSelection.ResumeLayout(False)
        Me._fraReportDetails.ResumeLayout(False)
        Me._fraButtons.ResumeLayout(False)
        Me.fraObjectSelection.ResumeLayout(False)
        Me.fraAccountSelection.ResumeLayout(False)
        Me.fraAccountSelection.PerformLayout()
        Me.fraFieldsSelection.ResumeLayout(False)
        Me.fraFieldsSelection.PerformLayout()
        Me.fraContainerSelection.ResumeLayout(False)
        Me.fraContainerSelection.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _fraBanner As System.Windows.Forms.Panel
    Public WithEvents lblAction As System.Windows.Forms.Label
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents _fraseptop As System.Windows.Forms.GroupBox
    Friend WithEvents _fraReportSelection As System.Windows.Forms.Panel
    Friend WithEvents _fraReportDetails As System.Windows.Forms.GroupBox
    Friend WithEvents _rtfReportDetails As System.Windows.Forms.RichTextBox
    Friend WithEvents _tvwReports As System.Windows.Forms.TreeView
    Friend WithEvents _fraButtons As System.Windows.Forms.Panel
    Friend WithEvents _cmdClose As System.Windows.Forms.Button
    Friend WithEvents _cmdNext As System.Windows.Forms.Button
    Friend WithEvents _cmdBack As System.Windows.Forms.Button
    Friend WithEvents _fraSepDown As System.Windows.Forms.GroupBox
    Public WithEvents fraObjectSelection As System.Windows.Forms.Panel
    Public WithEvents chkSelectAllObjects As System.Windows.Forms.CheckBox
    Public WithEvents tvwADObjects As System.Windows.Forms.TreeView
    Public WithEvents fraAccountSelection As System.Windows.Forms.Panel
    Public WithEvents cboOperator As System.Windows.Forms.ComboBox
    Public WithEvents cmdRemoveAccount As System.Windows.Forms.Button
    Public WithEvents txtAccountName As System.Windows.Forms.TextBox
    Public WithEvents cmdAddAccount As System.Windows.Forms.Button
    Public WithEvents lvwAccountList As System.Windows.Forms.ListView
    Public WithEvents lblAccount As System.Windows.Forms.Label
    Public WithEvents fraFieldsSelection As System.Windows.Forms.Panel
    Public WithEvents cmdAddField As System.Windows.Forms.Button
    Public WithEvents cmdRemoveField As System.Windows.Forms.Button
    Public WithEvents cmdMoveFieldDown As System.Windows.Forms.Button
    Public WithEvents cmdMoveFieldUp As System.Windows.Forms.Button
    Public WithEvents lvwAvailableFields As System.Windows.Forms.ListView
    Public WithEvents lvwSelectedFields As System.Windows.Forms.ListView
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents fraContainerSelection As System.Windows.Forms.Panel
    Public WithEvents txtDomainName As System.Windows.Forms.TextBox
    Public WithEvents cmdBrowseContainer As System.Windows.Forms.Button
    Public WithEvents cmdConnecttoServer As System.Windows.Forms.Button
    Public WithEvents txtServerName As System.Windows.Forms.TextBox
    Public WithEvents cmdEditContainerOptions As System.Windows.Forms.Button
    Public WithEvents cmdRemoveContainer As System.Windows.Forms.Button
    Public WithEvents optScanOption0 As System.Windows.Forms.RadioButton
    Public WithEvents optScanOption1 As System.Windows.Forms.RadioButton
    Public WithEvents lvwContainerList As System.Windows.Forms.ListView
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents lblServer As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
End Class
End Namespace
