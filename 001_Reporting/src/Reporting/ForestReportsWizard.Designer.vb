Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class ForestReportsWizard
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
	Public WithEvents cmdConnecttoServer As System.Windows.Forms.Button
	Public WithEvents txtServerName As System.Windows.Forms.TextBox
	Public WithEvents lblServers As System.Windows.Forms.Label
	Public WithEvents fraServerSelection As System.Windows.Forms.Panel
	Public WithEvents tvwReports As System.Windows.Forms.TreeView
	Public WithEvents fraReportSelection As System.Windows.Forms.Panel
	Public WithEvents _frSep1 As System.Windows.Forms.GroupBox
	Public WithEvents cmdClose As System.Windows.Forms.Button
	Public WithEvents cmdBack As System.Windows.Forms.Button
	Public WithEvents cmdNext As System.Windows.Forms.Button
	Public WithEvents Frame3 As System.Windows.Forms.GroupBox
	Public WithEvents Picture1 As System.Windows.Forms.PictureBox
	Public WithEvents lblDescription As System.Windows.Forms.Label
	Public WithEvents lblAction As System.Windows.Forms.Label
	Public WithEvents lblInfo As System.Windows.Forms.Label
	Public WithEvents fraBanner As System.Windows.Forms.Panel
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ForestReportsWizard))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.fraServerSelection = New System.Windows.Forms.Panel()
        Me.cmdConnecttoServer = New System.Windows.Forms.Button()
        Me.txtServerName = New System.Windows.Forms.TextBox()
        Me.lblServers = New System.Windows.Forms.Label()
        Me.fraReportSelection = New System.Windows.Forms.Panel()
        Me.tvwReports = New System.Windows.Forms.TreeView()
        Me._frSep1 = New System.Windows.Forms.GroupBox()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdBack = New System.Windows.Forms.Button()
        Me.cmdNext = New System.Windows.Forms.Button()
        Me.Frame3 = New System.Windows.Forms.GroupBox()
        Me.fraBanner = New System.Windows.Forms.Panel()
        Me.Picture1 = New System.Windows.Forms.PictureBox()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.lblAction = New System.Windows.Forms.Label()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.fraServerSelection.SuspendLayout()
        Me.fraReportSelection.SuspendLayout()
        Me.fraBanner.SuspendLayout()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'fraServerSelection
        '
        Me.fraServerSelection.BackColor = System.Drawing.SystemColors.Control
        Me.fraServerSelection.Controls.Add(Me.cmdConnecttoServer)
        Me.fraServerSelection.Controls.Add(Me.txtServerName)
        Me.fraServerSelection.Controls.Add(Me.lblServers)
        Me.fraServerSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraServerSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraServerSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraServerSelection.Location = New System.Drawing.Point(6, 74)
        Me.fraServerSelection.Name = "fraServerSelection"
        Me.fraServerSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraServerSelection.Size = New System.Drawing.Size(545, 243)
        Me.fraServerSelection.TabIndex = 2
        '
        'cmdConnecttoServer
        '
        Me.cmdConnecttoServer.BackColor = System.Drawing.SystemColors.Control
        Me.cmdConnecttoServer.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdConnecttoServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdConnecttoServer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdConnecttoServer.Location = New System.Drawing.Point(316, 17)
        Me.cmdConnecttoServer.Name = "cmdConnecttoServer"
        Me.cmdConnecttoServer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdConnecttoServer.Size = New System.Drawing.Size(78, 21)
        Me.cmdConnecttoServer.TabIndex = 5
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
        Me.txtServerName.Location = New System.Drawing.Point(149, 16)
        Me.txtServerName.MaxLength = 0
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.ReadOnly = True
        Me.txtServerName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtServerName.Size = New System.Drawing.Size(161, 20)
        Me.txtServerName.TabIndex = 4
        '
        'lblServers
        '
        Me.lblServers.BackColor = System.Drawing.SystemColors.Control
        Me.lblServers.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblServers.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServers.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblServers.Location = New System.Drawing.Point(4, 20)
        Me.lblServers.Name = "lblServers"
        Me.lblServers.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblServers.Size = New System.Drawing.Size(148, 13)
        Me.lblServers.TabIndex = 3
        Me.lblServers.Text = "Global Catalog Server Name:"
        '
        'fraReportSelection
        '
        Me.fraReportSelection.BackColor = System.Drawing.SystemColors.Control
        Me.fraReportSelection.Controls.Add(Me.tvwReports)
        Me.fraReportSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraReportSelection.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraReportSelection.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraReportSelection.Location = New System.Drawing.Point(6, 74)
        Me.fraReportSelection.Name = "fraReportSelection"
        Me.fraReportSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraReportSelection.Size = New System.Drawing.Size(545, 243)
        Me.fraReportSelection.TabIndex = 0
        '
        'tvwReports
        '
        Me.tvwReports.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvwReports.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwReports.HideSelection = False
        Me.tvwReports.Indent = 20
        Me.tvwReports.ItemHeight = 20
        Me.tvwReports.Location = New System.Drawing.Point(2, 2)
        Me.tvwReports.Name = "tvwReports"
        Me.tvwReports.Size = New System.Drawing.Size(541, 239)
        Me.tvwReports.TabIndex = 1
        '
        '_frSep1
        '
        Me._frSep1.BackColor = System.Drawing.SystemColors.Control
        Me._frSep1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frSep1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frSep1.Location = New System.Drawing.Point(0, 320)
        Me._frSep1.Name = "frSep1"
        Me._frSep1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frSep1.Size = New System.Drawing.Size(643, 2)
        Me._frSep1.TabIndex = 15
        Me._frSep1.TabStop = False
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(468, 328)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(81, 23)
        Me.cmdClose.TabIndex = 8
        Me.cmdClose.Text = "C&lose"
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'cmdBack
        '
        Me.cmdBack.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBack.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdBack.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBack.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdBack.Location = New System.Drawing.Point(298, 328)
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdBack.Size = New System.Drawing.Size(81, 23)
        Me.cmdBack.TabIndex = 6
        Me.cmdBack.Text = "&OK"
        Me.cmdBack.UseVisualStyleBackColor = False
        '
        'cmdNext
        '
        Me.cmdNext.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNext.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdNext.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNext.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdNext.Location = New System.Drawing.Point(381, 328)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdNext.Size = New System.Drawing.Size(81, 23)
        Me.cmdNext.TabIndex = 7
        Me.cmdNext.Text = "Ca&ncel"
        Me.cmdNext.UseVisualStyleBackColor = False
        '
        'Frame3
        '
        Me.Frame3.BackColor = System.Drawing.SystemColors.Control
        Me.Frame3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame3.Location = New System.Drawing.Point(-2, 70)
        Me.Frame3.Name = "Frame3"
        Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame3.Size = New System.Drawing.Size(645, 2)
        Me.Frame3.TabIndex = 14
        Me.Frame3.TabStop = False
        '
        'fraBanner
        '
        Me.fraBanner.BackColor = System.Drawing.Color.Transparent
        Me.fraBanner.BackgroundImage = CType(resources.GetObject("fraBanner.BackgroundImage"), System.Drawing.Image)
        Me.fraBanner.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.fraBanner.Controls.Add(Me.Picture1)
        Me.fraBanner.Controls.Add(Me.lblDescription)
        Me.fraBanner.Controls.Add(Me.lblAction)
        Me.fraBanner.Controls.Add(Me.lblInfo)
        Me.fraBanner.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraBanner.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraBanner.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraBanner.Location = New System.Drawing.Point(0, 0)
        Me.fraBanner.Name = "fraBanner"
        Me.fraBanner.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraBanner.Size = New System.Drawing.Size(557, 69)
        Me.fraBanner.TabIndex = 9
        '
        'Picture1
        '
        Me.Picture1.BackColor = System.Drawing.Color.Transparent
        Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Picture1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Picture1.Image = CType(resources.GetObject("Picture1.Image"), System.Drawing.Image)
        Me.Picture1.Location = New System.Drawing.Point(512, 20)
        Me.Picture1.Name = "Picture1"
        Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture1.Size = New System.Drawing.Size(24, 24)
        Me.Picture1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Picture1.TabIndex = 10
        Me.Picture1.TabStop = False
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
        Me.lblDescription.Size = New System.Drawing.Size(482, 33)
        Me.lblDescription.TabIndex = 13
        Me.lblDescription.Text = "Descriptive text"
        '
        'lblAction
        '
        Me.lblAction.AutoSize = True
        Me.lblAction.BackColor = System.Drawing.Color.Transparent
        Me.lblAction.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAction.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAction.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAction.Location = New System.Drawing.Point(106, 6)
        Me.lblAction.Name = "lblAction"
        Me.lblAction.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAction.Size = New System.Drawing.Size(111, 16)
        Me.lblAction.TabIndex = 12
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
        Me.lblInfo.TabIndex = 11
        Me.lblInfo.Text = "Select &Report: "
        '
        'ForestReportsWizard
        '
        Me.AcceptButton = Me.cmdNext
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(556, 356)
        Me.Controls.Add(Me._frSep1)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdBack)
        Me.Controls.Add(Me.cmdNext)
        Me.Controls.Add(Me.Frame3)
        Me.Controls.Add(Me.fraBanner)
        Me.Controls.Add(Me.fraServerSelection)
        Me.Controls.Add(Me.fraReportSelection)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmViewForestReportsWizard"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Form1"
        Me.fraServerSelection.ResumeLayout(False)
        Me.fraServerSelection.PerformLayout()
        Me.fraReportSelection.ResumeLayout(False)
        Me.fraBanner.ResumeLayout(False)
        Me.fraBanner.PerformLayout()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
End Namespace
