Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutDialog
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
	Public WithEvents txtLicenseInfo As System.Windows.Forms.RichTextBox
	Public WithEvents frSep0 As System.Windows.Forms.GroupBox
	Public WithEvents cmdPurchase As System.Windows.Forms.Button
	Public WithEvents cmdLicAgreement As System.Windows.Forms.Button
	Public WithEvents cmdActivate As System.Windows.Forms.Button
	Public WithEvents cmdClose As System.Windows.Forms.Button
	Public WithEvents frSep1 As System.Windows.Forms.GroupBox
	Public WithEvents pbLogo As System.Windows.Forms.PictureBox
	Public WithEvents lblCopyright As System.Windows.Forms.Label
	Public WithEvents lblProductName As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AboutDialog))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtLicenseInfo = New System.Windows.Forms.RichTextBox
        Me.frSep0 = New System.Windows.Forms.GroupBox
        Me.cmdPurchase = New System.Windows.Forms.Button
        Me.cmdLicAgreement = New System.Windows.Forms.Button
        Me.cmdActivate = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.frSep1 = New System.Windows.Forms.GroupBox
        Me.pbLogo = New System.Windows.Forms.PictureBox
        Me.lblCopyright = New System.Windows.Forms.Label
        Me.lblProductName = New System.Windows.Forms.Label
        Me.txtApplicationFolder = New System.Windows.Forms.TextBox
        Me.txtProgramFolder = New System.Windows.Forms.TextBox
        Me.ApplicationFolderLabel = New System.Windows.Forms.Label
        Me.ProgramFolderLabel = New System.Windows.Forms.Label
        CType(Me.pbLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtLicenseInfo
        '
        Me.txtLicenseInfo.BackColor = System.Drawing.SystemColors.Control
        Me.txtLicenseInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLicenseInfo.Location = New System.Drawing.Point(82, 126)
        Me.txtLicenseInfo.Name = "txtLicenseInfo"
        Me.txtLicenseInfo.ReadOnly = True
        Me.txtLicenseInfo.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.txtLicenseInfo.Size = New System.Drawing.Size(389, 102)
        Me.txtLicenseInfo.TabIndex = 9
        Me.txtLicenseInfo.Text = ""
        '
        'frSep0
        '
        Me.frSep0.BackColor = System.Drawing.SystemColors.Control
        Me.frSep0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frSep0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frSep0.Location = New System.Drawing.Point(0, 34)
        Me.frSep0.Name = "frSep0"
        Me.frSep0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frSep0.Size = New System.Drawing.Size(481, 9)
        Me.frSep0.TabIndex = 8
        Me.frSep0.TabStop = False
        '
        'cmdPurchase
        '
        Me.cmdPurchase.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPurchase.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPurchase.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPurchase.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPurchase.Location = New System.Drawing.Point(8, 275)
        Me.cmdPurchase.Name = "cmdPurchase"
        Me.cmdPurchase.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPurchase.Size = New System.Drawing.Size(113, 25)
        Me.cmdPurchase.TabIndex = 7
        Me.cmdPurchase.Text = "&Purchase..."
        Me.cmdPurchase.UseVisualStyleBackColor = False
        '
        'cmdLicAgreement
        '
        Me.cmdLicAgreement.BackColor = System.Drawing.SystemColors.Control
        Me.cmdLicAgreement.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdLicAgreement.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdLicAgreement.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdLicAgreement.Location = New System.Drawing.Point(351, 234)
        Me.cmdLicAgreement.Name = "cmdLicAgreement"
        Me.cmdLicAgreement.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdLicAgreement.Size = New System.Drawing.Size(120, 25)
        Me.cmdLicAgreement.TabIndex = 6
        Me.cmdLicAgreement.Text = "&License Agreement..."
        Me.cmdLicAgreement.UseVisualStyleBackColor = False
        '
        'cmdActivate
        '
        Me.cmdActivate.BackColor = System.Drawing.SystemColors.Control
        Me.cmdActivate.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdActivate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdActivate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdActivate.Location = New System.Drawing.Point(127, 275)
        Me.cmdActivate.Name = "cmdActivate"
        Me.cmdActivate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdActivate.Size = New System.Drawing.Size(113, 25)
        Me.cmdActivate.TabIndex = 5
        Me.cmdActivate.Text = "&Activate..."
        Me.cmdActivate.UseVisualStyleBackColor = False
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(396, 275)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(75, 26)
        Me.cmdClose.TabIndex = 0
        Me.cmdClose.Text = "&Close"
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'frSep1
        '
        Me.frSep1.BackColor = System.Drawing.SystemColors.Control
        Me.frSep1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frSep1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frSep1.Location = New System.Drawing.Point(-2, 262)
        Me.frSep1.Name = "frSep1"
        Me.frSep1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frSep1.Size = New System.Drawing.Size(489, 9)
        Me.frSep1.TabIndex = 4
        Me.frSep1.TabStop = False
        '
        'pbLogo
        '
        Me.pbLogo.BackColor = System.Drawing.SystemColors.Control
        Me.pbLogo.Cursor = System.Windows.Forms.Cursors.Default
        Me.pbLogo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pbLogo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.pbLogo.Image = CType(resources.GetObject("pbLogo.Image"), System.Drawing.Image)
        Me.pbLogo.Location = New System.Drawing.Point(8, 93)
        Me.pbLogo.Name = "pbLogo"
        Me.pbLogo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pbLogo.Size = New System.Drawing.Size(56, 51)
        Me.pbLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbLogo.TabIndex = 2
        Me.pbLogo.TabStop = False
        '
        'lblCopyright
        '
        Me.lblCopyright.BackColor = System.Drawing.SystemColors.Control
        Me.lblCopyright.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCopyright.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopyright.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCopyright.Location = New System.Drawing.Point(80, 96)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCopyright.Size = New System.Drawing.Size(391, 27)
        Me.lblCopyright.TabIndex = 3
        Me.lblCopyright.Text = "lblCopyright"
        '
        'lblProductName
        '
        Me.lblProductName.BackColor = System.Drawing.SystemColors.Control
        Me.lblProductName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblProductName.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProductName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblProductName.Location = New System.Drawing.Point(8, 0)
        Me.lblProductName.Name = "lblProductName"
        Me.lblProductName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblProductName.Size = New System.Drawing.Size(433, 35)
        Me.lblProductName.TabIndex = 1
        Me.lblProductName.Text = "ProductName"
        '
        'txtApplicationFolder
        '
        Me.txtApplicationFolder.BackColor = System.Drawing.SystemColors.Control
        Me.txtApplicationFolder.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtApplicationFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtApplicationFolder.Location = New System.Drawing.Point(117, 71)
        Me.txtApplicationFolder.Name = "txtApplicationFolder"
        Me.txtApplicationFolder.ReadOnly = True
        Me.txtApplicationFolder.Size = New System.Drawing.Size(354, 14)
        Me.txtApplicationFolder.TabIndex = 31
        Me.txtApplicationFolder.WordWrap = False
        '
        'txtProgramFolder
        '
        Me.txtProgramFolder.BackColor = System.Drawing.SystemColors.Control
        Me.txtProgramFolder.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtProgramFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProgramFolder.Location = New System.Drawing.Point(117, 49)
        Me.txtProgramFolder.Name = "txtProgramFolder"
        Me.txtProgramFolder.ReadOnly = True
        Me.txtProgramFolder.Size = New System.Drawing.Size(354, 14)
        Me.txtProgramFolder.TabIndex = 30
        Me.txtProgramFolder.WordWrap = False
        '
        'ApplicationFolderLabel
        '
        Me.ApplicationFolderLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ApplicationFolderLabel.Location = New System.Drawing.Point(5, 68)
        Me.ApplicationFolderLabel.Name = "lblApplicationFolder"
        Me.ApplicationFolderLabel.Size = New System.Drawing.Size(106, 17)
        Me.ApplicationFolderLabel.TabIndex = 29
        Me.ApplicationFolderLabel.Text = "Application Data:"
        Me.ApplicationFolderLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ProgramFolderLabel
        '
        Me.ProgramFolderLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ProgramFolderLabel.Location = New System.Drawing.Point(5, 46)
        Me.ProgramFolderLabel.Name = "lblProgramFolder"
        Me.ProgramFolderLabel.Size = New System.Drawing.Size(106, 17)
        Me.ProgramFolderLabel.TabIndex = 28
        Me.ProgramFolderLabel.Text = "Program Folder:"
        Me.ProgramFolderLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'AboutDialog
        '
        Me.AcceptButton = Me.cmdClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(476, 305)
        Me.Controls.Add(Me.txtApplicationFolder)
        Me.Controls.Add(Me.txtProgramFolder)
        Me.Controls.Add(Me.ApplicationFolderLabel)
        Me.Controls.Add(Me.ProgramFolderLabel)
        Me.Controls.Add(Me.txtLicenseInfo)
        Me.Controls.Add(Me.frSep0)
        Me.Controls.Add(Me.cmdPurchase)
        Me.Controls.Add(Me.cmdLicAgreement)
        Me.Controls.Add(Me.cmdActivate)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.frSep1)
        Me.Controls.Add(Me.pbLogo)
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.lblProductName)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 15)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "EVRENO Readme"
        CType(Me.pbLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents txtApplicationFolder As System.Windows.Forms.TextBox
    Public WithEvents txtProgramFolder As System.Windows.Forms.TextBox
    Friend WithEvents ApplicationFolderLabel As System.Windows.Forms.Label
    Friend WithEvents ProgramFolderLabel As System.Windows.Forms.Label
#End Region 
End Class
End Namespace
