Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CustomReportsWizardForm
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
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
	Public WithEvents cmdNext As System.Windows.Forms.Button
	Public WithEvents cmdBack As System.Windows.Forms.Button
	Public WithEvents cmdClose As System.Windows.Forms.Button
	Public WithEvents Frame3 As System.Windows.Forms.GroupBox
	Public WithEvents Picture1 As System.Windows.Forms.PictureBox
	Public WithEvents lblInfo As System.Windows.Forms.Label
	Public WithEvents lblAction As System.Windows.Forms.Label
	Public WithEvents lblDescription As System.Windows.Forms.Label
	Public WithEvents fraBanner As System.Windows.Forms.Panel
	Public WithEvents cmdDeleteCustomReport As System.Windows.Forms.Button
	Public WithEvents cmdEditCustomReport As System.Windows.Forms.Button
	Public WithEvents cmdNewCustomReport As System.Windows.Forms.Button
	Public WithEvents cmdViewDetails As System.Windows.Forms.Button
	Public WithEvents lvwCustomReports As System.Windows.Forms.ListView
	Public WithEvents fraReportSelection As System.Windows.Forms.Panel
	Public WithEvents txtServerName As System.Windows.Forms.TextBox
	Public WithEvents cmdConnecttoServer As System.Windows.Forms.Button
	Public WithEvents lblServers As System.Windows.Forms.Label
	Public WithEvents fraServerSelection As System.Windows.Forms.Panel
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CustomReportsWizardForm))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.cmdNext = New System.Windows.Forms.Button
		Me.cmdBack = New System.Windows.Forms.Button
		Me.cmdClose = New System.Windows.Forms.Button
		Me.Frame3 = New System.Windows.Forms.GroupBox
		Me.fraReportSelection = New System.Windows.Forms.Panel
		Me.cmdDeleteCustomReport = New System.Windows.Forms.Button
		Me.cmdEditCustomReport = New System.Windows.Forms.Button
		Me.cmdNewCustomReport = New System.Windows.Forms.Button
		Me.cmdViewDetails = New System.Windows.Forms.Button
		Me.lvwCustomReports = New System.Windows.Forms.ListView
		Me.fraServerSelection = New System.Windows.Forms.Panel
		Me.txtServerName = New System.Windows.Forms.TextBox
		Me.cmdConnecttoServer = New System.Windows.Forms.Button
		Me.lblServers = New System.Windows.Forms.Label
		Me.BottomSeparator = New System.Windows.Forms.GroupBox
		Me.fraBanner = New System.Windows.Forms.Panel
		Me.Picture1 = New System.Windows.Forms.PictureBox
		Me.lblInfo = New System.Windows.Forms.Label
		Me.lblAction = New System.Windows.Forms.Label
		Me.lblDescription = New System.Windows.Forms.Label
		Me.fraReportSelection.SuspendLayout()
		Me.fraServerSelection.SuspendLayout()
		Me.fraBanner.SuspendLayout()
		CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'cmdNext
		'
		Me.cmdNext.BackColor = System.Drawing.SystemColors.Control
		Me.cmdNext.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdNext.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdNext.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdNext.Location = New System.Drawing.Point(455, 372)
		Me.cmdNext.Name = "cmdNext"
		Me.cmdNext.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdNext.Size = New System.Drawing.Size(81, 23)
		Me.cmdNext.TabIndex = 9
		Me.cmdNext.Text = "Ca&ncel"
		Me.cmdNext.UseVisualStyleBackColor = False
		'
		'cmdBack
		'
		Me.cmdBack.BackColor = System.Drawing.SystemColors.Control
		Me.cmdBack.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdBack.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdBack.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdBack.Location = New System.Drawing.Point(372, 372)
		Me.cmdBack.Name = "cmdBack"
		Me.cmdBack.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdBack.Size = New System.Drawing.Size(81, 23)
		Me.cmdBack.TabIndex = 8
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
		Me.cmdClose.Location = New System.Drawing.Point(542, 372)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdClose.Size = New System.Drawing.Size(81, 23)
		Me.cmdClose.TabIndex = 10
		Me.cmdClose.Text = "C&lose"
		Me.cmdClose.UseVisualStyleBackColor = False
		'
		'Frame3
		'
		Me.Frame3.BackColor = System.Drawing.SystemColors.Control
		Me.Frame3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame3.Location = New System.Drawing.Point(-4, 84)
		Me.Frame3.Name = "Frame3"
		Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame3.Size = New System.Drawing.Size(645, 2)
		Me.Frame3.TabIndex = 16
		Me.Frame3.TabStop = False
		'
		'fraReportSelection
		'
		Me.fraReportSelection.BackColor = System.Drawing.SystemColors.Control
		Me.fraReportSelection.Controls.Add(Me.cmdDeleteCustomReport)
		Me.fraReportSelection.Controls.Add(Me.cmdEditCustomReport)
		Me.fraReportSelection.Controls.Add(Me.cmdNewCustomReport)
		Me.fraReportSelection.Controls.Add(Me.cmdViewDetails)
		Me.fraReportSelection.Controls.Add(Me.lvwCustomReports)
		Me.fraReportSelection.Cursor = System.Windows.Forms.Cursors.Default
		Me.fraReportSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraReportSelection.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraReportSelection.Location = New System.Drawing.Point(8, 87)
		Me.fraReportSelection.Name = "fraReportSelection"
		Me.fraReportSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraReportSelection.Size = New System.Drawing.Size(620, 276)
		Me.fraReportSelection.TabIndex = 17
		'
		'cmdDeleteCustomReport
		'
		Me.cmdDeleteCustomReport.BackColor = System.Drawing.SystemColors.Control
		Me.cmdDeleteCustomReport.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdDeleteCustomReport.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdDeleteCustomReport.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdDeleteCustomReport.Location = New System.Drawing.Point(448, 250)
		Me.cmdDeleteCustomReport.Name = "cmdDeleteCustomReport"
		Me.cmdDeleteCustomReport.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdDeleteCustomReport.Size = New System.Drawing.Size(81, 23)
		Me.cmdDeleteCustomReport.TabIndex = 3
		Me.cmdDeleteCustomReport.Text = "&Delete"
		Me.cmdDeleteCustomReport.UseVisualStyleBackColor = False
		'
		'cmdEditCustomReport
		'
		Me.cmdEditCustomReport.BackColor = System.Drawing.SystemColors.Control
		Me.cmdEditCustomReport.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdEditCustomReport.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdEditCustomReport.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdEditCustomReport.Location = New System.Drawing.Point(362, 250)
		Me.cmdEditCustomReport.Name = "cmdEditCustomReport"
		Me.cmdEditCustomReport.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdEditCustomReport.Size = New System.Drawing.Size(81, 23)
		Me.cmdEditCustomReport.TabIndex = 2
		Me.cmdEditCustomReport.Text = "&Edit"
		Me.cmdEditCustomReport.UseVisualStyleBackColor = False
		'
		'cmdNewCustomReport
		'
		Me.cmdNewCustomReport.BackColor = System.Drawing.SystemColors.Control
		Me.cmdNewCustomReport.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdNewCustomReport.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdNewCustomReport.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdNewCustomReport.Location = New System.Drawing.Point(276, 250)
		Me.cmdNewCustomReport.Name = "cmdNewCustomReport"
		Me.cmdNewCustomReport.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdNewCustomReport.Size = New System.Drawing.Size(81, 23)
		Me.cmdNewCustomReport.TabIndex = 1
		Me.cmdNewCustomReport.Text = "Ne&w "
		Me.cmdNewCustomReport.UseVisualStyleBackColor = False
		'
		'cmdViewDetails
		'
		Me.cmdViewDetails.BackColor = System.Drawing.SystemColors.Control
		Me.cmdViewDetails.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdViewDetails.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdViewDetails.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdViewDetails.Location = New System.Drawing.Point(534, 250)
		Me.cmdViewDetails.Name = "cmdViewDetails"
		Me.cmdViewDetails.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdViewDetails.Size = New System.Drawing.Size(81, 23)
		Me.cmdViewDetails.TabIndex = 4
		Me.cmdViewDetails.Text = "&View Details"
		Me.cmdViewDetails.UseVisualStyleBackColor = False
		'
		'lvwCustomReports
		'
		Me.lvwCustomReports.BackColor = System.Drawing.SystemColors.Window
		Me.lvwCustomReports.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lvwCustomReports.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lvwCustomReports.FullRowSelect = True
		Me.lvwCustomReports.HideSelection = False
		Me.lvwCustomReports.LabelEdit = True
		Me.lvwCustomReports.Location = New System.Drawing.Point(0, 12)
		Me.lvwCustomReports.MultiSelect = False
		Me.lvwCustomReports.Name = "lvwCustomReports"
		Me.lvwCustomReports.Size = New System.Drawing.Size(617, 231)
		Me.lvwCustomReports.TabIndex = 0
		Me.lvwCustomReports.UseCompatibleStateImageBehavior = False
		'
		'fraServerSelection
		'
		Me.fraServerSelection.BackColor = System.Drawing.SystemColors.Control
		Me.fraServerSelection.Controls.Add(Me.txtServerName)
		Me.fraServerSelection.Controls.Add(Me.cmdConnecttoServer)
		Me.fraServerSelection.Controls.Add(Me.lblServers)
		Me.fraServerSelection.Cursor = System.Windows.Forms.Cursors.Default
		Me.fraServerSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraServerSelection.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraServerSelection.Location = New System.Drawing.Point(8, 87)
		Me.fraServerSelection.Name = "fraServerSelection"
		Me.fraServerSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraServerSelection.Size = New System.Drawing.Size(620, 276)
		Me.fraServerSelection.TabIndex = 19
		'
		'txtServerName
		'
		Me.txtServerName.AcceptsReturn = True
		Me.txtServerName.BackColor = System.Drawing.SystemColors.Window
		Me.txtServerName.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtServerName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtServerName.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtServerName.Location = New System.Drawing.Point(130, 16)
		Me.txtServerName.MaxLength = 0
		Me.txtServerName.Name = "txtServerName"
		Me.txtServerName.ReadOnly = True
		Me.txtServerName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtServerName.Size = New System.Drawing.Size(161, 20)
		Me.txtServerName.TabIndex = 6
		'
		'cmdConnecttoServer
		'
		Me.cmdConnecttoServer.BackColor = System.Drawing.SystemColors.Control
		Me.cmdConnecttoServer.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdConnecttoServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdConnecttoServer.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdConnecttoServer.Location = New System.Drawing.Point(298, 16)
		Me.cmdConnecttoServer.Name = "cmdConnecttoServer"
		Me.cmdConnecttoServer.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdConnecttoServer.Size = New System.Drawing.Size(81, 21)
		Me.cmdConnecttoServer.TabIndex = 7
		Me.cmdConnecttoServer.Text = "Selec&t ..."
		Me.cmdConnecttoServer.UseVisualStyleBackColor = False
		'
		'lblServers
		'
		Me.lblServers.BackColor = System.Drawing.SystemColors.Control
		Me.lblServers.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblServers.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblServers.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblServers.Location = New System.Drawing.Point(4, 16)
		Me.lblServers.Name = "lblServers"
		Me.lblServers.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblServers.Size = New System.Drawing.Size(119, 13)
		Me.lblServers.TabIndex = 5
		Me.lblServers.Text = "Domain Controller Name:"
		'
		'fraSepBottom
		'
		Me.BottomSeparator.Location = New System.Drawing.Point(-2, 364)
		Me.BottomSeparator.Name = "fraSepBottom"
		Me.BottomSeparator.Size = New System.Drawing.Size(643, 2)
		Me.BottomSeparator.TabIndex = 20
		Me.BottomSeparator.TabStop = False
		Me.BottomSeparator.Text = "GroupBox1"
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
		Me.fraBanner.Location = New System.Drawing.Point(0, 0)
		Me.fraBanner.Name = "fraBanner"
		Me.fraBanner.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraBanner.Size = New System.Drawing.Size(635, 85)
		Me.fraBanner.TabIndex = 11
		'
		'Picture1
		'
		Me.Picture1.BackColor = System.Drawing.Color.Transparent
		Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Picture1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Picture1.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Picture1.Image = CType(resources.GetObject("Picture1.Image"), System.Drawing.Image)
		Me.Picture1.Location = New System.Drawing.Point(590, 20)
		Me.Picture1.Name = "Picture1"
		Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Picture1.Size = New System.Drawing.Size(32, 32)
		Me.Picture1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
		Me.Picture1.TabIndex = 12
		Me.Picture1.TabStop = False
		'
		'lblInfo
		'
		Me.lblInfo.AutoSize = True
		Me.lblInfo.BackColor = System.Drawing.Color.Transparent
		Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblInfo.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblInfo.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblInfo.Location = New System.Drawing.Point(6, 6)
		Me.lblInfo.Name = "lblInfo"
		Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblInfo.Size = New System.Drawing.Size(102, 16)
		Me.lblInfo.TabIndex = 15
		Me.lblInfo.Text = "Select &Report: "
		'
		'lblAction
		'
		Me.lblAction.AutoSize = True
		Me.lblAction.BackColor = System.Drawing.Color.Transparent
		Me.lblAction.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblAction.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblAction.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblAction.Location = New System.Drawing.Point(106, 6)
		Me.lblAction.Name = "lblAction"
		Me.lblAction.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblAction.Size = New System.Drawing.Size(102, 16)
		Me.lblAction.TabIndex = 14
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
		Me.lblDescription.Size = New System.Drawing.Size(556, 53)
		Me.lblDescription.TabIndex = 13
		Me.lblDescription.Text = "Descriptive text"
		'
		'frmViewCustomReportsWizard
		'
		Me.AcceptButton = Me.cmdNext
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdClose
		Me.ClientSize = New System.Drawing.Size(636, 399)
		Me.Controls.Add(Me.BottomSeparator)
		Me.Controls.Add(Me.cmdNext)
		Me.Controls.Add(Me.cmdBack)
		Me.Controls.Add(Me.cmdClose)
		Me.Controls.Add(Me.Frame3)
		Me.Controls.Add(Me.fraBanner)
		Me.Controls.Add(Me.fraReportSelection)
		Me.Controls.Add(Me.fraServerSelection)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Location = New System.Drawing.Point(3, 29)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmViewCustomReportsWizard"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Custom Reports Wizard"
		Me.fraReportSelection.ResumeLayout(False)
		Me.fraServerSelection.ResumeLayout(False)
		Me.fraServerSelection.PerformLayout()
		Me.fraBanner.ResumeLayout(False)
		Me.fraBanner.PerformLayout()
		CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents BottomSeparator As System.Windows.Forms.GroupBox
#End Region 
End Class
End Namespace
