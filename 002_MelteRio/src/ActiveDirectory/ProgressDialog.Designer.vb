Namespace ActiveDirectory
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProgressDialog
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
	Public WithEvents txtCurrentProcessDescription As System.Windows.Forms.TextBox
	Public WithEvents txtOverallProcessDescription As System.Windows.Forms.TextBox
	Public WithEvents txtHidden As System.Windows.Forms.TextBox
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents lblCurrentProcessDescription As System.Windows.Forms.Label
	Public WithEvents lblOverallProcessDescription As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.txtCurrentProcessDescription = New System.Windows.Forms.TextBox
		Me.txtOverallProcessDescription = New System.Windows.Forms.TextBox
		Me.txtHidden = New System.Windows.Forms.TextBox
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.lblCurrentProcessDescription = New System.Windows.Forms.Label
		Me.lblOverallProcessDescription = New System.Windows.Forms.Label
		Me.SuspendLayout()
		Me.txtCurrentProcessDescription.AcceptsReturn = True
		Me.txtCurrentProcessDescription.BackColor = System.Drawing.SystemColors.Window
		Me.txtCurrentProcessDescription.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtCurrentProcessDescription.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtCurrentProcessDescription.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtCurrentProcessDescription.Location = New System.Drawing.Point(48, 64)
		Me.txtCurrentProcessDescription.MaxLength = 0
		Me.txtCurrentProcessDescription.Name = "txtCurrentProcessDescription"
		Me.txtCurrentProcessDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtCurrentProcessDescription.Size = New System.Drawing.Size(201, 20)
		Me.txtCurrentProcessDescription.TabIndex = 5
		Me.txtCurrentProcessDescription.Text = "Text1"
		Me.txtOverallProcessDescription.AcceptsReturn = True
		Me.txtOverallProcessDescription.BackColor = System.Drawing.SystemColors.Window
		Me.txtOverallProcessDescription.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtOverallProcessDescription.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtOverallProcessDescription.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtOverallProcessDescription.Location = New System.Drawing.Point(48, 16)
		Me.txtOverallProcessDescription.MaxLength = 0
		Me.txtOverallProcessDescription.Name = "txtOverallProcessDescription"
		Me.txtOverallProcessDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtOverallProcessDescription.Size = New System.Drawing.Size(201, 20)
		Me.txtOverallProcessDescription.TabIndex = 4
		Me.txtOverallProcessDescription.Text = "Text1"
		Me.txtHidden.AcceptsReturn = True
		Me.txtHidden.BackColor = System.Drawing.SystemColors.Window
		Me.txtHidden.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtHidden.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtHidden.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtHidden.Location = New System.Drawing.Point(10, 96)
		Me.txtHidden.MaxLength = 0
		Me.txtHidden.Name = "txtHidden"
		Me.txtHidden.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtHidden.Size = New System.Drawing.Size(75, 20)
		Me.txtHidden.TabIndex = 3
		Me.txtHidden.Text = "Hidden textbox"
		Me.txtHidden.Visible = False
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Location = New System.Drawing.Point(120, 94)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancel.Size = New System.Drawing.Size(83, 25)
		Me.cmdCancel.TabIndex = 0
		Me.cmdCancel.Text = "&Cancel"
		Me.cmdCancel.UseVisualStyleBackColor = True
		Me.lblCurrentProcessDescription.BackColor = System.Drawing.SystemColors.Control
		Me.lblCurrentProcessDescription.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblCurrentProcessDescription.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblCurrentProcessDescription.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblCurrentProcessDescription.Location = New System.Drawing.Point(4, 52)
		Me.lblCurrentProcessDescription.Name = "lblCurrentProcessDescription"
		Me.lblCurrentProcessDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblCurrentProcessDescription.Size = New System.Drawing.Size(321, 37)
		Me.lblCurrentProcessDescription.TabIndex = 2
		Me.lblOverallProcessDescription.BackColor = System.Drawing.SystemColors.Control
		Me.lblOverallProcessDescription.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblOverallProcessDescription.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblOverallProcessDescription.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblOverallProcessDescription.Location = New System.Drawing.Point(4, 8)
		Me.lblOverallProcessDescription.Name = "lblOverallProcessDescription"
		Me.lblOverallProcessDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblOverallProcessDescription.Size = New System.Drawing.Size(321, 39)
		Me.lblOverallProcessDescription.TabIndex = 1
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(330, 123)
		Me.ControlBox = False
		Me.Controls.Add(Me.txtCurrentProcessDescription)
		Me.Controls.Add(Me.txtOverallProcessDescription)
		Me.Controls.Add(Me.txtHidden)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.lblCurrentProcessDescription)
		Me.Controls.Add(Me.lblOverallProcessDescription)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmProgressDialog"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Collecting data..."
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
#End Region 
End Class
End Namespace
