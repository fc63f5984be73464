Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PermissionReportDetailsForm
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
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public WithEvents cmdClose As System.Windows.Forms.Button
	Public WithEvents lvwObjectList As System.Windows.Forms.ListView
	Public WithEvents txtDomainInfo As System.Windows.Forms.TextBox
	Public WithEvents txtReporName As System.Windows.Forms.TextBox
	Public WithEvents lvwAccountList As System.Windows.Forms.ListView
	Public WithEvents lvwContainerList As System.Windows.Forms.ListView
	Public WithEvents Label5 As System.Windows.Forms.Label
	Public WithEvents Label4 As System.Windows.Forms.Label
	Public WithEvents lblBanner As System.Windows.Forms.Label
	Public WithEvents Label3 As System.Windows.Forms.Label
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents Label1 As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.Frame1 = New System.Windows.Forms.GroupBox
		Me.cmdClose = New System.Windows.Forms.Button
		Me.lvwObjectList = New System.Windows.Forms.ListView
		Me.txtDomainInfo = New System.Windows.Forms.TextBox
		Me.txtReporName = New System.Windows.Forms.TextBox
		Me.lvwAccountList = New System.Windows.Forms.ListView
		Me.lvwContainerList = New System.Windows.Forms.ListView
		Me.Label5 = New System.Windows.Forms.Label
		Me.Label4 = New System.Windows.Forms.Label
		Me.lblBanner = New System.Windows.Forms.Label
		Me.Label3 = New System.Windows.Forms.Label
		Me.Label2 = New System.Windows.Forms.Label
		Me.Label1 = New System.Windows.Forms.Label
		Me.SuspendLayout()
		Me.Frame1.BackColor = System.Drawing.SystemColors.Control
		Me.Frame1.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame1.Location = New System.Drawing.Point(-2, 42)
		Me.Frame1.Name = "Frame1"
		Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame1.Size = New System.Drawing.Size(489, 2)
		Me.Frame1.TabIndex = 12
		Me.Frame1.TabStop = False
		Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
		Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdClose.Location = New System.Drawing.Point(338, 350)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdClose.Size = New System.Drawing.Size(71, 23)
		Me.cmdClose.TabIndex = 10
		Me.cmdClose.Text = "C&lose"
		Me.cmdClose.UseVisualStyleBackColor = False
		Me.lvwObjectList.BackColor = System.Drawing.SystemColors.Window
		Me.lvwObjectList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lvwObjectList.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lvwObjectList.Location = New System.Drawing.Point(6, 128)
		Me.lvwObjectList.Name = "lvwObjectList"
		Me.lvwObjectList.Size = New System.Drawing.Size(189, 95)
		Me.lvwObjectList.TabIndex = 5
		Me.lvwObjectList.UseCompatibleStateImageBehavior = False
		Me.lvwObjectList.View = System.Windows.Forms.View.Details
		Me.txtDomainInfo.AcceptsReturn = True
		Me.txtDomainInfo.BackColor = System.Drawing.SystemColors.Window
		Me.txtDomainInfo.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtDomainInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtDomainInfo.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtDomainInfo.Location = New System.Drawing.Point(78, 78)
		Me.txtDomainInfo.MaxLength = 0
		Me.txtDomainInfo.Name = "txtDomainInfo"
		Me.txtDomainInfo.ReadOnly = True
		Me.txtDomainInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtDomainInfo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.txtDomainInfo.Size = New System.Drawing.Size(332, 23)
		Me.txtDomainInfo.TabIndex = 3
		Me.txtReporName.AcceptsReturn = True
		Me.txtReporName.BackColor = System.Drawing.SystemColors.Window
		Me.txtReporName.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtReporName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtReporName.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtReporName.Location = New System.Drawing.Point(78, 48)
		Me.txtReporName.MaxLength = 0
		Me.txtReporName.Name = "txtReporName"
		Me.txtReporName.ReadOnly = True
		Me.txtReporName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtReporName.Size = New System.Drawing.Size(332, 23)
		Me.txtReporName.TabIndex = 1
		Me.lvwAccountList.BackColor = System.Drawing.SystemColors.Window
		Me.lvwAccountList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lvwAccountList.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lvwAccountList.Location = New System.Drawing.Point(202, 128)
		Me.lvwAccountList.Name = "lvwAccountList"
		Me.lvwAccountList.Size = New System.Drawing.Size(207, 95)
		Me.lvwAccountList.TabIndex = 7
		Me.lvwAccountList.UseCompatibleStateImageBehavior = False
		Me.lvwAccountList.View = System.Windows.Forms.View.Details
		Me.lvwContainerList.BackColor = System.Drawing.SystemColors.Window
		Me.lvwContainerList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lvwContainerList.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lvwContainerList.Location = New System.Drawing.Point(6, 248)
		Me.lvwContainerList.Name = "lvwContainerList"
		Me.lvwContainerList.Size = New System.Drawing.Size(403, 95)
		Me.lvwContainerList.TabIndex = 9
		Me.lvwContainerList.UseCompatibleStateImageBehavior = False
		Me.lvwContainerList.View = System.Windows.Forms.View.Details
		Me.Label5.BackColor = System.Drawing.SystemColors.Control
		Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label5.Location = New System.Drawing.Point(6, 230)
		Me.Label5.Name = "Label5"
		Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label5.Size = New System.Drawing.Size(103, 15)
		Me.Label5.TabIndex = 8
		Me.Label5.Text = "Selected Containers:"
		Me.Label4.BackColor = System.Drawing.SystemColors.Control
		Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label4.Location = New System.Drawing.Point(202, 110)
		Me.Label4.Name = "Label4"
		Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label4.Size = New System.Drawing.Size(97, 15)
		Me.Label4.TabIndex = 6
		Me.Label4.Text = "Selected Accounts:"
		Me.lblBanner.BackColor = System.Drawing.SystemColors.Control
		Me.lblBanner.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblBanner.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblBanner.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblBanner.Location = New System.Drawing.Point(4, 2)
		Me.lblBanner.Name = "lblBanner"
		Me.lblBanner.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblBanner.Size = New System.Drawing.Size(410, 39)
		Me.lblBanner.TabIndex = 11
		Me.Label3.BackColor = System.Drawing.SystemColors.Control
		Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label3.Location = New System.Drawing.Point(6, 110)
		Me.Label3.Name = "Label3"
		Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label3.Size = New System.Drawing.Size(97, 15)
		Me.Label3.TabIndex = 4
		Me.Label3.Text = "Selected Objects:"
		Me.Label2.BackColor = System.Drawing.SystemColors.Control
		Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label2.Location = New System.Drawing.Point(6, 78)
		Me.Label2.Name = "Label2"
		Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label2.Size = New System.Drawing.Size(67, 21)
		Me.Label2.TabIndex = 2
		Me.Label2.Text = "Domain:"
		Me.Label1.BackColor = System.Drawing.SystemColors.Control
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label1.Location = New System.Drawing.Point(6, 48)
		Me.Label1.Name = "Label1"
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.Size = New System.Drawing.Size(67, 23)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "Report:"
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdClose
		Me.ClientSize = New System.Drawing.Size(416, 378)
		Me.Controls.Add(Frame1)
		Me.Controls.Add(cmdClose)
		Me.Controls.Add(lvwObjectList)
		Me.Controls.Add(txtDomainInfo)
		Me.Controls.Add(txtReporName)
		Me.Controls.Add(lvwAccountList)
		Me.Controls.Add(lvwContainerList)
		Me.Controls.Add(Label5)
		Me.Controls.Add(Label4)
		Me.Controls.Add(lblBanner)
		Me.Controls.Add(Label3)
		Me.Controls.Add(Label2)
		Me.Controls.Add(Label1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Location = New System.Drawing.Point(3, 15)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmPermissionsReportDetails"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Form1"
		Me.ResumeLayout(False)
	End Sub
#End Region
End Class
End Namespace
