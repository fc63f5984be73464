Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class ConnectAsForm
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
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
	Public WithEvents txtPassword As System.Windows.Forms.TextBox
	Public WithEvents txtUserName As System.Windows.Forms.TextBox
	Public WithEvents fraSep1 As System.Windows.Forms.GroupBox
	Public WithEvents cboDCName As System.Windows.Forms.ComboBox
	Public WithEvents cmdSave As System.Windows.Forms.Button
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents txtDomainName As System.Windows.Forms.TextBox
	Public WithEvents lblPassword As System.Windows.Forms.Label
	Public WithEvents lblUserName As System.Windows.Forms.Label
	Public WithEvents lblDomainName As System.Windows.Forms.Label
	Public WithEvents lblDCName As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.txtPassword = New System.Windows.Forms.TextBox
		Me.txtUserName = New System.Windows.Forms.TextBox
		Me.fraSep1 = New System.Windows.Forms.GroupBox
		Me.cboDCName = New System.Windows.Forms.ComboBox
		Me.cmdSave = New System.Windows.Forms.Button
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.txtDomainName = New System.Windows.Forms.TextBox
		Me.lblPassword = New System.Windows.Forms.Label
		Me.lblUserName = New System.Windows.Forms.Label
		Me.lblDomainName = New System.Windows.Forms.Label
		Me.lblDCName = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'txtPassword
		'
		Me.txtPassword.AcceptsReturn = True
		Me.txtPassword.BackColor = System.Drawing.SystemColors.Window
		Me.txtPassword.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtPassword.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtPassword.ImeMode = System.Windows.Forms.ImeMode.Disable
		Me.txtPassword.Location = New System.Drawing.Point(88, 100)
		Me.txtPassword.MaxLength = 0
		Me.txtPassword.Name = "txtPassword"
		Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
		Me.txtPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtPassword.Size = New System.Drawing.Size(239, 20)
		Me.txtPassword.TabIndex = 7
		'
		'txtUserName
		'
		Me.txtUserName.AcceptsReturn = True
		Me.txtUserName.BackColor = System.Drawing.SystemColors.Window
		Me.txtUserName.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtUserName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtUserName.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtUserName.Location = New System.Drawing.Point(88, 71)
		Me.txtUserName.MaxLength = 0
		Me.txtUserName.Name = "txtUserName"
		Me.txtUserName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtUserName.Size = New System.Drawing.Size(239, 20)
		Me.txtUserName.TabIndex = 5
		'
		'fraSep1
		'
		Me.fraSep1.BackColor = System.Drawing.SystemColors.Control
		Me.fraSep1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraSep1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraSep1.Location = New System.Drawing.Point(-4, 132)
		Me.fraSep1.Name = "fraSep1"
		Me.fraSep1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraSep1.Size = New System.Drawing.Size(345, 4)
		Me.fraSep1.TabIndex = 10
		Me.fraSep1.TabStop = False
		'
		'cboDCName
		'
		Me.cboDCName.BackColor = System.Drawing.SystemColors.Window
		Me.cboDCName.Cursor = System.Windows.Forms.Cursors.Default
		Me.cboDCName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboDCName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cboDCName.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cboDCName.Location = New System.Drawing.Point(88, 41)
		Me.cboDCName.Name = "cboDCName"
		Me.cboDCName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cboDCName.Size = New System.Drawing.Size(241, 21)
		Me.cboDCName.TabIndex = 3
		'
		'cmdSave
		'
		Me.cmdSave.BackColor = System.Drawing.SystemColors.Control
		Me.cmdSave.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdSave.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdSave.Location = New System.Drawing.Point(174, 141)
		Me.cmdSave.Name = "cmdSave"
		Me.cmdSave.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdSave.Size = New System.Drawing.Size(75, 23)
		Me.cmdSave.TabIndex = 8
		Me.cmdSave.Text = "&OK"
		Me.cmdSave.UseVisualStyleBackColor = False
		'
		'cmdCancel
		'
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Location = New System.Drawing.Point(252, 141)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
		Me.cmdCancel.TabIndex = 9
		Me.cmdCancel.Text = "&Cancel"
		Me.cmdCancel.UseVisualStyleBackColor = False
		'
		'txtDomainName
		'
		Me.txtDomainName.AcceptsReturn = True
		Me.txtDomainName.BackColor = System.Drawing.SystemColors.Window
		Me.txtDomainName.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtDomainName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtDomainName.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtDomainName.Location = New System.Drawing.Point(88, 11)
		Me.txtDomainName.MaxLength = 0
		Me.txtDomainName.Name = "txtDomainName"
		Me.txtDomainName.ReadOnly = True
		Me.txtDomainName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtDomainName.Size = New System.Drawing.Size(241, 20)
		Me.txtDomainName.TabIndex = 1
		'
		'lblPassword
		'
		Me.lblPassword.AutoSize = True
		Me.lblPassword.BackColor = System.Drawing.SystemColors.Control
		Me.lblPassword.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblPassword.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblPassword.Location = New System.Drawing.Point(8, 100)
		Me.lblPassword.Name = "lblPassword"
		Me.lblPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblPassword.Size = New System.Drawing.Size(62, 13)
		Me.lblPassword.TabIndex = 6
		Me.lblPassword.Text = "&Password : "
		'
		'lblUserName
		'
		Me.lblUserName.AutoSize = True
		Me.lblUserName.BackColor = System.Drawing.SystemColors.Control
		Me.lblUserName.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblUserName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblUserName.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblUserName.Location = New System.Drawing.Point(8, 72)
		Me.lblUserName.Name = "lblUserName"
		Me.lblUserName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblUserName.Size = New System.Drawing.Size(69, 13)
		Me.lblUserName.TabIndex = 4
		Me.lblUserName.Text = "User &Name : "
		'
		'lblDomainName
		'
		Me.lblDomainName.AutoSize = True
		Me.lblDomainName.BackColor = System.Drawing.SystemColors.Control
		Me.lblDomainName.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblDomainName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblDomainName.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblDomainName.Location = New System.Drawing.Point(8, 13)
		Me.lblDomainName.Name = "lblDomainName"
		Me.lblDomainName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblDomainName.Size = New System.Drawing.Size(77, 13)
		Me.lblDomainName.TabIndex = 0
		Me.lblDomainName.Text = "D&omain Name:"
		'
		'lblDCName
		'
		Me.lblDCName.AutoSize = True
		Me.lblDCName.BackColor = System.Drawing.SystemColors.Control
		Me.lblDCName.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblDCName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblDCName.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblDCName.Location = New System.Drawing.Point(8, 44)
		Me.lblDCName.Name = "lblDCName"
		Me.lblDCName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblDCName.Size = New System.Drawing.Size(56, 13)
		Me.lblDCName.TabIndex = 2
		Me.lblDCName.Text = "&DC Name:"
		'
		'ConnectAsForm
		'
		Me.AcceptButton = Me.cmdSave
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.AutoSize = True
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(335, 168)
		Me.Controls.Add(Me.txtPassword)
		Me.Controls.Add(Me.txtUserName)
		Me.Controls.Add(Me.fraSep1)
		Me.Controls.Add(Me.cboDCName)
		Me.Controls.Add(Me.cmdSave)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.txtDomainName)
		Me.Controls.Add(Me.lblPassword)
		Me.Controls.Add(Me.lblUserName)
		Me.Controls.Add(Me.lblDomainName)
		Me.Controls.Add(Me.lblDCName)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Symbol", 8.25!)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmConnectAs"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Connect As"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
End Class
End Namespace
