Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DomainSelectionForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    Public ToolTip1 As System.Windows.Forms.ToolTip
    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents txtSpecifiedDCName As System.Windows.Forms.TextBox
    Public WithEvents txtPassword As System.Windows.Forms.TextBox
    Public WithEvents chkConnectAs As System.Windows.Forms.CheckBox
    Public WithEvents lblPassword As System.Windows.Forms.Label
    Public WithEvents lblUserName As System.Windows.Forms.Label
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdRefreshDomains As System.Windows.Forms.Button
    Public WithEvents cboDomainController As System.Windows.Forms.ComboBox
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Public WithEvents fraBanner As System.Windows.Forms.Panel
    Public WithEvents cboDomain As System.Windows.Forms.ComboBox
    Public WithEvents lblNetBiosNote As System.Windows.Forms.Label
    Public WithEvents lblSeparator As System.Windows.Forms.Label
    Public WithEvents lblSelectDCName As System.Windows.Forms.Label
    Public WithEvents lblSelectDomainName As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DomainSelectionForm))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtSpecifiedDCName = New System.Windows.Forms.TextBox
        Me.SaveCheckBox = New System.Windows.Forms.CheckBox
        Me.UserNameComboBox = New System.Windows.Forms.ComboBox
        Me.chkConnectAs = New System.Windows.Forms.CheckBox
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.lblPassword = New System.Windows.Forms.Label
        Me.lblUserName = New System.Windows.Forms.Label
        Me.optBindOption1 = New System.Windows.Forms.RadioButton
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdRefreshDomains = New System.Windows.Forms.Button
        Me.cboDomainController = New System.Windows.Forms.ComboBox
        Me.fraBanner = New System.Windows.Forms.Panel
        Me.BannerPictureBox = New System.Windows.Forms.PictureBox
        Me.lblDescription = New System.Windows.Forms.Label
        Me.cboDomain = New System.Windows.Forms.ComboBox
        Me.lblNetBiosNote = New System.Windows.Forms.Label
        Me.lblSeparator = New System.Windows.Forms.Label
        Me.lblSelectDCName = New System.Windows.Forms.Label
        Me.lblSelectDomainName = New System.Windows.Forms.Label
        Me.optBindOption2 = New System.Windows.Forms.RadioButton
        Me.HelpPictureBox = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.IconImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.lblSpecifyDCName = New System.Windows.Forms.Label
        Me.fraBanner.SuspendLayout()
        CType(Me.BannerPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HelpPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtSpecifiedDCName
        '
        Me.txtSpecifiedDCName.AcceptsReturn = True
        Me.txtSpecifiedDCName.BackColor = System.Drawing.SystemColors.Window
        Me.txtSpecifiedDCName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtSpecifiedDCName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSpecifiedDCName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSpecifiedDCName.Location = New System.Drawing.Point(111, 99)
        Me.txtSpecifiedDCName.MaxLength = 64
        Me.txtSpecifiedDCName.Name = "txtSpecifiedDCName"
        Me.txtSpecifiedDCName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtSpecifiedDCName.Size = New System.Drawing.Size(163, 20)
        Me.txtSpecifiedDCName.TabIndex = 5
        '
        'chkSave
        '
        Me.SaveCheckBox.AutoSize = True
        Me.SaveCheckBox.BackColor = System.Drawing.Color.Transparent
        Me.SaveCheckBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SaveCheckBox.Location = New System.Drawing.Point(29, 311)
        Me.SaveCheckBox.Name = "chkSave"
        Me.SaveCheckBox.Size = New System.Drawing.Size(263, 30)
        Me.SaveCheckBox.TabIndex = 16
        Me.SaveCheckBox.Text = "&Store the above credentials in Microsoft Windows" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Stored User Name and Passwords applet"
        Me.SaveCheckBox.UseVisualStyleBackColor = False
        '
        'cboUserName
        '
        Me.UserNameComboBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserNameComboBox.FormattingEnabled = True
        Me.UserNameComboBox.Location = New System.Drawing.Point(111, 251)
        Me.UserNameComboBox.Name = "cboUserName"
        Me.UserNameComboBox.Size = New System.Drawing.Size(163, 21)
        Me.UserNameComboBox.TabIndex = 13
        '
        'chkConnectAs
        '
        Me.chkConnectAs.AutoSize = True
        Me.chkConnectAs.BackColor = System.Drawing.SystemColors.Control
        Me.chkConnectAs.Checked = True
        Me.chkConnectAs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkConnectAs.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkConnectAs.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkConnectAs.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkConnectAs.Location = New System.Drawing.Point(4, 223)
        Me.chkConnectAs.Name = "chkConnectAs"
        Me.chkConnectAs.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkConnectAs.Size = New System.Drawing.Size(134, 17)
        Me.chkConnectAs.TabIndex = 11
        Me.chkConnectAs.Text = "Log on &as current user"
        Me.chkConnectAs.UseVisualStyleBackColor = False
        '
        'txtPassword
        '
        Me.txtPassword.AcceptsReturn = True
        Me.txtPassword.BackColor = System.Drawing.SystemColors.Window
        Me.txtPassword.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPassword.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPassword.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPassword.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtPassword.Location = New System.Drawing.Point(111, 284)
        Me.txtPassword.MaxLength = 0
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPassword.Size = New System.Drawing.Size(163, 21)
        Me.txtPassword.TabIndex = 15
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.BackColor = System.Drawing.SystemColors.Control
        Me.lblPassword.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPassword.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPassword.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPassword.Location = New System.Drawing.Point(27, 290)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPassword.Size = New System.Drawing.Size(60, 13)
        Me.lblPassword.TabIndex = 14
        Me.lblPassword.Text = "&Password: "
        '
        'lblUserName
        '
        Me.lblUserName.AutoSize = True
        Me.lblUserName.BackColor = System.Drawing.SystemColors.Control
        Me.lblUserName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUserName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUserName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUserName.Location = New System.Drawing.Point(26, 254)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUserName.Size = New System.Drawing.Size(66, 13)
        Me.lblUserName.TabIndex = 12
        Me.lblUserName.Text = "User &Name: "
        '
        'optBindOption1
        '
        Me.optBindOption1.AutoSize = True
        Me.optBindOption1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optBindOption1.Location = New System.Drawing.Point(2, 76)
        Me.optBindOption1.Name = "optBindOption1"
        Me.optBindOption1.Size = New System.Drawing.Size(148, 17)
        Me.optBindOption1.TabIndex = 2
        Me.optBindOption1.TabStop = True
        Me.optBindOption1.Text = "Specif&y Domain Controller"
        Me.optBindOption1.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(201, 359)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 23)
        Me.cmdOK.TabIndex = 17
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(286, 359)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 23)
        Me.cmdCancel.TabIndex = 18
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdRefreshDomains
        '
        Me.cmdRefreshDomains.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRefreshDomains.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRefreshDomains.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRefreshDomains.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRefreshDomains.Location = New System.Drawing.Point(286, 148)
        Me.cmdRefreshDomains.Name = "cmdRefreshDomains"
        Me.cmdRefreshDomains.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRefreshDomains.Size = New System.Drawing.Size(73, 23)
        Me.cmdRefreshDomains.TabIndex = 8
        Me.cmdRefreshDomains.Text = "&Refresh"
        Me.cmdRefreshDomains.UseVisualStyleBackColor = False
        '
        'cboDomainController
        '
        Me.cboDomainController.BackColor = System.Drawing.SystemColors.Window
        Me.cboDomainController.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboDomainController.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDomainController.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboDomainController.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboDomainController.Location = New System.Drawing.Point(111, 176)
        Me.cboDomainController.Name = "cboDomainController"
        Me.cboDomainController.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboDomainController.Size = New System.Drawing.Size(163, 21)
        Me.cboDomainController.TabIndex = 10
        '
        'fraBanner
        '
        Me.fraBanner.BackColor = System.Drawing.Color.White
        Me.fraBanner.Controls.Add(Me.BannerPictureBox)
        Me.fraBanner.Controls.Add(Me.lblDescription)
        Me.fraBanner.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraBanner.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraBanner.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraBanner.Location = New System.Drawing.Point(0, 0)
        Me.fraBanner.Name = "fraBanner"
        Me.fraBanner.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraBanner.Size = New System.Drawing.Size(367, 68)
        Me.fraBanner.TabIndex = 0
        '
        'PictureBox2
        '
        Me.BannerPictureBox.BackColor = System.Drawing.Color.Transparent
        Me.BannerPictureBox.ErrorImage = Nothing
        Me.BannerPictureBox.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.BannerPictureBox.Location = New System.Drawing.Point(0, 5)
        Me.BannerPictureBox.Name = "PictureBox2"
        Me.BannerPictureBox.Size = New System.Drawing.Size(44, 56)
        Me.BannerPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.BannerPictureBox.TabIndex = 24
        Me.BannerPictureBox.TabStop = False
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDescription.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDescription.Location = New System.Drawing.Point(41, 7)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDescription.Size = New System.Drawing.Size(323, 54)
        Me.lblDescription.TabIndex = 0
        Me.lblDescription.Text = resources.GetString("lblDescription.Text")
        '
        'cboDomain
        '
        Me.cboDomain.BackColor = System.Drawing.SystemColors.Window
        Me.cboDomain.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboDomain.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDomain.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboDomain.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboDomain.Location = New System.Drawing.Point(111, 147)
        Me.cboDomain.Name = "cboDomain"
        Me.cboDomain.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboDomain.Size = New System.Drawing.Size(163, 21)
        Me.cboDomain.TabIndex = 7
        '
        'lblNetBiosNote
        '
        Me.lblNetBiosNote.AutoSize = True
        Me.lblNetBiosNote.BackColor = System.Drawing.SystemColors.Control
        Me.lblNetBiosNote.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNetBiosNote.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNetBiosNote.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblNetBiosNote.Location = New System.Drawing.Point(26, 204)
        Me.lblNetBiosNote.Name = "lblNetBiosNote"
        Me.lblNetBiosNote.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblNetBiosNote.Size = New System.Drawing.Size(307, 13)
        Me.lblNetBiosNote.TabIndex = 21
        Me.lblNetBiosNote.Text = "Note: This option requires NetBIOS over TCP/IP to be enabled."
        '
        'lblSeparator
        '
        Me.lblSeparator.BackColor = System.Drawing.SystemColors.Control
        Me.lblSeparator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSeparator.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSeparator.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblSeparator.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSeparator.Location = New System.Drawing.Point(0, 349)
        Me.lblSeparator.Name = "lblSeparator"
        Me.lblSeparator.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSeparator.Size = New System.Drawing.Size(365, 3)
        Me.lblSeparator.TabIndex = 21
        Me.lblSeparator.Text = "Separator"
        '
        'lblSelectDCName
        '
        Me.lblSelectDCName.AutoSize = True
        Me.lblSelectDCName.BackColor = System.Drawing.SystemColors.Control
        Me.lblSelectDCName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSelectDCName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectDCName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSelectDCName.Location = New System.Drawing.Point(26, 178)
        Me.lblSelectDCName.Name = "lblSelectDCName"
        Me.lblSelectDCName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSelectDCName.Size = New System.Drawing.Size(55, 13)
        Me.lblSelectDCName.TabIndex = 9
        Me.lblSelectDCName.Text = "&DC Name:"
        '
        'lblSelectDomainName
        '
        Me.lblSelectDomainName.AutoSize = True
        Me.lblSelectDomainName.BackColor = System.Drawing.SystemColors.Control
        Me.lblSelectDomainName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSelectDomainName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectDomainName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSelectDomainName.Location = New System.Drawing.Point(26, 151)
        Me.lblSelectDomainName.Name = "lblSelectDomainName"
        Me.lblSelectDomainName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSelectDomainName.Size = New System.Drawing.Size(76, 13)
        Me.lblSelectDomainName.TabIndex = 6
        Me.lblSelectDomainName.Text = "Do&main Name:"
        '
        'optBindOption2
        '
        Me.optBindOption2.AutoSize = True
        Me.optBindOption2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optBindOption2.Location = New System.Drawing.Point(2, 124)
        Me.optBindOption2.Name = "optBindOption2"
        Me.optBindOption2.Size = New System.Drawing.Size(142, 17)
        Me.optBindOption2.TabIndex = 3
        Me.optBindOption2.TabStop = True
        Me.optBindOption2.Text = "S&elect Domain Controller"
        Me.optBindOption2.UseVisualStyleBackColor = True
        '
        'PicHelp
        '
        Me.HelpPictureBox.BackColor = System.Drawing.Color.Transparent
        Me.HelpPictureBox.Cursor = System.Windows.Forms.Cursors.Hand
        Me.HelpPictureBox.ErrorImage = Nothing
        Me.HelpPictureBox.Image = CType(resources.GetObject("PicHelp.Image"), System.Drawing.Image)
        Me.HelpPictureBox.InitialImage = CType(resources.GetObject("PicHelp.InitialImage"), System.Drawing.Image)
        Me.HelpPictureBox.Location = New System.Drawing.Point(294, 315)
        Me.HelpPictureBox.Name = "PicHelp"
        Me.HelpPictureBox.Size = New System.Drawing.Size(20, 20)
        Me.HelpPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.HelpPictureBox.TabIndex = 22
        Me.HelpPictureBox.TabStop = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(0, 69)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(365, 3)
        Me.Label1.TabIndex = 23
        Me.Label1.Text = "Separator"
        '
        'ImageList1
        '
        Me.IconImageList.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IconImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.IconImageList.Images.SetKeyName(0, "Enabled")
        Me.IconImageList.Images.SetKeyName(1, "Disabled")
        '
        'lblSpecifyDCName
        '
        Me.lblSpecifyDCName.BackColor = System.Drawing.SystemColors.Control
        Me.lblSpecifyDCName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSpecifyDCName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSpecifyDCName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSpecifyDCName.Location = New System.Drawing.Point(27, 105)
        Me.lblSpecifyDCName.Name = "lblSpecifyDCName"
        Me.lblSpecifyDCName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSpecifyDCName.Size = New System.Drawing.Size(58, 16)
        Me.lblSpecifyDCName.TabIndex = 4
        Me.lblSpecifyDCName.Text = "&DC Name:"
        '
        'frmDomainSelection
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(365, 388)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.HelpPictureBox)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.SaveCheckBox)
        Me.Controls.Add(Me.optBindOption2)
        Me.Controls.Add(Me.UserNameComboBox)
        Me.Controls.Add(Me.optBindOption1)
        Me.Controls.Add(Me.lblUserName)
        Me.Controls.Add(Me.chkConnectAs)
        Me.Controls.Add(Me.txtSpecifiedDCName)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdRefreshDomains)
        Me.Controls.Add(Me.cboDomainController)
        Me.Controls.Add(Me.fraBanner)
        Me.Controls.Add(Me.cboDomain)
        Me.Controls.Add(Me.lblNetBiosNote)
        Me.Controls.Add(Me.lblSpecifyDCName)
        Me.Controls.Add(Me.lblSeparator)
        Me.Controls.Add(Me.lblSelectDCName)
        Me.Controls.Add(Me.lblSelectDomainName)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(3, 15)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDomainSelection"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.fraBanner.ResumeLayout(False)
        CType(Me.BannerPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HelpPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Public WithEvents optBindOption1 As System.Windows.Forms.RadioButton
    Public WithEvents optBindOption2 As System.Windows.Forms.RadioButton
    Friend WithEvents SaveCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents UserNameComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents HelpPictureBox As System.Windows.Forms.PictureBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BannerPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents IconImageList As System.Windows.Forms.ImageList
    Public WithEvents lblSpecifyDCName As System.Windows.Forms.Label

End Class
End Namespace
