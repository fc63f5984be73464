Namespace App.AddressCheck
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EmailReportForm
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EmailReportForm))
        Me.SpareRichTextBox = New System.Windows.Forms.RichTextBox()
        Me.ServerLabel = New System.Windows.Forms.Label()
        Me.FromLabel = New System.Windows.Forms.Label()
        Me.SubjectLabel = New System.Windows.Forms.Label()
        Me.SubjectTextBox = New System.Windows.Forms.TextBox()
        Me.FromAddressTextBox = New System.Windows.Forms.TextBox()
        Me.ToAddressRichTextBox = New System.Windows.Forms.RichTextBox()
        Me.SmtpServerTextBox = New System.Windows.Forms.TextBox()
        Me.BodyRichTextBox = New System.Windows.Forms.RichTextBox()
        Me.AttachmentImages = New System.Windows.Forms.ImageList(Me.components)
        Me.ZipCheckBox = New System.Windows.Forms.CheckBox()
        Me.HeaderPanel = New System.Windows.Forms.Panel()
        Me.HeaderLogoPictureBox = New System.Windows.Forms.PictureBox()
        Me.InstructionLabel = New System.Windows.Forms.Label()
        Me.SendButton = New System.Windows.Forms.Button()
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.CheckNameButton = New System.Windows.Forms.ToolStripButton()
        Me.ExportFormatComboBox = New System.Windows.Forms.ComboBox()
        Me.AttachmentLabel = New System.Windows.Forms.Label()
        Me.SeparatorGroupBox = New System.Windows.Forms.GroupBox()
        Me.MenuBar = New System.Windows.Forms.MenuStrip()
        Me.ToolsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckNamesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddressBookButton = New System.Windows.Forms.Button()
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.PicPelveraLogo = New System.Windows.Forms.PictureBox()
        Me.HeaderPanel.SuspendLayout()
        CType(Me.HeaderLogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainToolStrip.SuspendLayout()
        Me.MenuBar.SuspendLayout()
        CType(Me.PicPelveraLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SpareRichTextBox
        '
        Me.SpareRichTextBox.Location = New System.Drawing.Point(779, 610)
        Me.SpareRichTextBox.Name = "RichTextBox1"
        Me.SpareRichTextBox.Size = New System.Drawing.Size(563, 25)
        Me.SpareRichTextBox.TabIndex = 2
        Me.SpareRichTextBox.Text = ""
        '
        'ServerLabel
        '
        Me.ServerLabel.AutoSize = True
        Me.ServerLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ServerLabel.Location = New System.Drawing.Point(52, 66)
        Me.ServerLabel.Name = "ServerLabel"
        Me.ServerLabel.Size = New System.Drawing.Size(72, 13)
        Me.ServerLabel.TabIndex = 2
        Me.ServerLabel.Text = "S&MTP Server:"
        '
        'FromLabel
        '
        Me.FromLabel.AutoSize = True
        Me.FromLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FromLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.FromLabel.Location = New System.Drawing.Point(77, 93)
        Me.FromLabel.Name = "FromLabel"
        Me.FromLabel.Size = New System.Drawing.Size(47, 13)
        Me.FromLabel.TabIndex = 4
        Me.FromLabel.Text = "    &From:"
        Me.FromLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SubjectLabel
        '
        Me.SubjectLabel.AutoSize = True
        Me.SubjectLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SubjectLabel.Location = New System.Drawing.Point(77, 154)
        Me.SubjectLabel.Name = "SubjectLabel"
        Me.SubjectLabel.Size = New System.Drawing.Size(47, 13)
        Me.SubjectLabel.TabIndex = 8
        Me.SubjectLabel.Text = "S&ubject:"
        '
        'SubjectTextBox
        '
        Me.SubjectTextBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SubjectTextBox.Location = New System.Drawing.Point(130, 151)
        Me.SubjectTextBox.Name = "txtEmailSubject"
        Me.SubjectTextBox.Size = New System.Drawing.Size(469, 21)
        Me.SubjectTextBox.TabIndex = 9
        '
        'FromAddressTextBox
        '
        Me.FromAddressTextBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FromAddressTextBox.Location = New System.Drawing.Point(130, 90)
        Me.FromAddressTextBox.Name = "txtFromAddress"
        Me.FromAddressTextBox.Size = New System.Drawing.Size(469, 21)
        Me.FromAddressTextBox.TabIndex = 5
        '
        'ToAddressRichTextBox
        '
        Me.ToAddressRichTextBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToAddressRichTextBox.Location = New System.Drawing.Point(130, 119)
        Me.ToAddressRichTextBox.Name = "txtToAddress"
        Me.ToAddressRichTextBox.Size = New System.Drawing.Size(423, 22)
        Me.ToAddressRichTextBox.TabIndex = 7
        Me.ToAddressRichTextBox.Text = ""
        '
        'SmtpServerTextBox
        '
        Me.SmtpServerTextBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SmtpServerTextBox.Location = New System.Drawing.Point(130, 63)
        Me.SmtpServerTextBox.Name = "txtSMTPServerName"
        Me.SmtpServerTextBox.Size = New System.Drawing.Size(470, 21)
        Me.SmtpServerTextBox.TabIndex = 3
        '
        'BodyRichTextBox
        '
        Me.BodyRichTextBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BodyRichTextBox.Location = New System.Drawing.Point(7, 205)
        Me.BodyRichTextBox.Name = "txtEmailBodyText"
        Me.BodyRichTextBox.Size = New System.Drawing.Size(599, 189)
        Me.BodyRichTextBox.TabIndex = 13
        Me.BodyRichTextBox.Text = ""
        '
        'AttachmentImages
        '
        Me.AttachmentImages.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.AttachmentImages.TransparentColor = System.Drawing.Color.Transparent
        Me.AttachmentImages.Images.SetKeyName(0, "UtilityText.ico")
        '
        'ZipCheckBox
        '
        Me.ZipCheckBox.AutoSize = True
        Me.ZipCheckBox.Checked = True
        Me.ZipCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ZipCheckBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ZipCheckBox.Location = New System.Drawing.Point(205, 182)
        Me.ZipCheckBox.Name = "chkZip"
        Me.ZipCheckBox.Size = New System.Drawing.Size(150, 17)
        Me.ZipCheckBox.TabIndex = 12
        Me.ZipCheckBox.Text = "&Compress the attachment"
        Me.ZipCheckBox.UseVisualStyleBackColor = True
        '
        'HeaderPanel
        '
        Me.HeaderPanel.BackColor = System.Drawing.SystemColors.Window
        Me.HeaderPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.HeaderPanel.Controls.Add(Me.HeaderLogoPictureBox)
        Me.HeaderPanel.Controls.Add(Me.InstructionLabel)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Name = "Panel1"
        Me.HeaderPanel.Size = New System.Drawing.Size(605, 56)
        Me.HeaderPanel.TabIndex = 0
        '
        'HeaderLogoPictureBox
        '
        Me.HeaderLogoPictureBox.BackColor = System.Drawing.Color.Transparent
        Me.HeaderLogoPictureBox.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.HeaderLogoPictureBox.Location = New System.Drawing.Point(15, 5)
        Me.HeaderLogoPictureBox.Name = "PictureBox2"
        Me.HeaderLogoPictureBox.Size = New System.Drawing.Size(48, 48)
        Me.HeaderLogoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.HeaderLogoPictureBox.TabIndex = 24
        Me.HeaderLogoPictureBox.TabStop = False
        '
        'InstructionLabel
        '
        Me.InstructionLabel.BackColor = System.Drawing.Color.Transparent
        Me.InstructionLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InstructionLabel.Location = New System.Drawing.Point(81, 9)
        Me.InstructionLabel.Name = "Label1"
        Me.InstructionLabel.Size = New System.Drawing.Size(528, 40)
        Me.InstructionLabel.TabIndex = 0
        Me.InstructionLabel.Text = "Specify SMTP Server name, From Address, To address, Subject, Body of the e-mail m" & _
            "essage, attachment format and option to attach the report as zip file format."
        '
        'SendButton
        '
        Me.SendButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SendButton.Image = CType(resources.GetObject("cmdSend.Image"), System.Drawing.Image)
        Me.SendButton.Location = New System.Drawing.Point(7, 90)
        Me.SendButton.Name = "cmdSend"
        Me.SendButton.Size = New System.Drawing.Size(48, 82)
        Me.SendButton.TabIndex = 14
        Me.SendButton.Text = vbCrLf & vbCrLf & vbCrLf & "&Send"
        Me.SendButton.UseVisualStyleBackColor = True
        '
        'MainToolStrip
        '
        Me.MainToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CheckNameButton})
        Me.MainToolStrip.Location = New System.Drawing.Point(559, 114)
        Me.MainToolStrip.Name = "ToolStrip1"
        Me.MainToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.MainToolStrip.Size = New System.Drawing.Size(43, 36)
        Me.MainToolStrip.TabIndex = 15
        Me.MainToolStrip.Text = "ToolStrip1"
        '
        'CheckNameButton
        '
        Me.CheckNameButton.Image = CType(resources.GetObject("CheckNameButton.Image"), System.Drawing.Image)
        Me.CheckNameButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CheckNameButton.Name = "CheckNameButton"
        Me.CheckNameButton.Size = New System.Drawing.Size(40, 33)
        Me.CheckNameButton.Text = "Check"
        Me.CheckNameButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ExportFormatComboBox
        '
        Me.ExportFormatComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ExportFormatComboBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExportFormatComboBox.FormattingEnabled = True
        Me.ExportFormatComboBox.Items.AddRange(New Object() {"HTML", "XLS", "PDF", "CSV", "MDB", "TIFF"})
        Me.ExportFormatComboBox.Location = New System.Drawing.Point(130, 179)
        Me.ExportFormatComboBox.Name = "cboExportFormat"
        Me.ExportFormatComboBox.Size = New System.Drawing.Size(57, 21)
        Me.ExportFormatComboBox.TabIndex = 11
        '
        'AttachmentLabel
        '
        Me.AttachmentLabel.AutoSize = True
        Me.AttachmentLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AttachmentLabel.Location = New System.Drawing.Point(20, 182)
        Me.AttachmentLabel.Name = "AttachmentLabel"
        Me.AttachmentLabel.Size = New System.Drawing.Size(104, 13)
        Me.AttachmentLabel.TabIndex = 10
        Me.AttachmentLabel.Text = "Attachment Format:"
        '
        'SeparatorGroupBox
        '
        Me.SeparatorGroupBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.SeparatorGroupBox.Location = New System.Drawing.Point(0, 56)
        Me.SeparatorGroupBox.Name = "Sep1"
        Me.SeparatorGroupBox.Size = New System.Drawing.Size(605, 2)
        Me.SeparatorGroupBox.TabIndex = 1
        Me.SeparatorGroupBox.TabStop = False
        '
        'MenuBar
        '
        Me.MenuBar.Dock = System.Windows.Forms.DockStyle.None
        Me.MenuBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolsMenuItem})
        Me.MenuBar.Location = New System.Drawing.Point(212, 401)
        Me.MenuBar.Name = "MenuStrip1"
        Me.MenuBar.Size = New System.Drawing.Size(52, 24)
        Me.MenuBar.TabIndex = 23
        Me.MenuBar.Text = "MenuStrip1"
        Me.MenuBar.Visible = False
        '
        'ToolsMenuItem
        '
        Me.ToolsMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CheckNamesMenuItem})
        Me.ToolsMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.ToolsMenuItem.Text = "Tools"
        '
        'CheckNamesMenuItem
        '
        Me.CheckNamesMenuItem.Name = "CheckNamesToolStripMenuItem"
        Me.CheckNamesMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.K), System.Windows.Forms.Keys)
        Me.CheckNamesMenuItem.Size = New System.Drawing.Size(187, 22)
        Me.CheckNamesMenuItem.Text = "Check Names"
        '
        'AddressBookButton
        '
        Me.AddressBookButton.Image = CType(resources.GetObject("cmdAddressBook.Image"), System.Drawing.Image)
        Me.AddressBookButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.AddressBookButton.Location = New System.Drawing.Point(63, 118)
        Me.AddressBookButton.Name = "cmdAddressBook"
        Me.AddressBookButton.Size = New System.Drawing.Size(61, 23)
        Me.AddressBookButton.TabIndex = 6
        Me.AddressBookButton.Text = "&To..."
        Me.AddressBookButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.AddressBookButton.UseVisualStyleBackColor = False
        '
        'PicPelveraLogo
        '
        Me.PicPelveraLogo.Image = CType(resources.GetObject("PicPelveraLogo.Image"), System.Drawing.Image)
        Me.PicPelveraLogo.Location = New System.Drawing.Point(0, 59)
        Me.PicPelveraLogo.Name = "PicPelveraLogo"
        Me.PicPelveraLogo.Size = New System.Drawing.Size(100, 50)
        Me.PicPelveraLogo.TabIndex = 24
        Me.PicPelveraLogo.TabStop = False
        Me.PicPelveraLogo.Visible = False
        '
        'EmailReportForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(605, 399)
        Me.Controls.Add(Me.AddressBookButton)
        Me.Controls.Add(Me.SeparatorGroupBox)
        Me.Controls.Add(Me.AttachmentLabel)
        Me.Controls.Add(Me.ExportFormatComboBox)
        Me.Controls.Add(Me.MainToolStrip)
        Me.Controls.Add(Me.SendButton)
        Me.Controls.Add(Me.HeaderPanel)
        Me.Controls.Add(Me.ZipCheckBox)
        Me.Controls.Add(Me.BodyRichTextBox)
        Me.Controls.Add(Me.SmtpServerTextBox)
        Me.Controls.Add(Me.ToAddressRichTextBox)
        Me.Controls.Add(Me.FromAddressTextBox)
        Me.Controls.Add(Me.SubjectTextBox)
        Me.Controls.Add(Me.SubjectLabel)
        Me.Controls.Add(Me.FromLabel)
        Me.Controls.Add(Me.ServerLabel)
        Me.Controls.Add(Me.SpareRichTextBox)
        Me.Controls.Add(Me.PicPelveraLogo)
        Me.Controls.Add(Me.MenuBar)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuBar
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "E_MailWindow"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "E-mail Report"
        Me.HeaderPanel.ResumeLayout(False)
        Me.HeaderPanel.PerformLayout()
        CType(Me.HeaderLogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.MenuBar.ResumeLayout(False)
        Me.MenuBar.PerformLayout()
        CType(Me.PicPelveraLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SpareRichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents ServerLabel As System.Windows.Forms.Label
    Friend WithEvents FromLabel As System.Windows.Forms.Label
    Friend WithEvents SubjectLabel As System.Windows.Forms.Label
    Friend WithEvents SubjectTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FromAddressTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ToAddressRichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents SmtpServerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents BodyRichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents AttachmentImages As System.Windows.Forms.ImageList
    Friend WithEvents ZipCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents InstructionLabel As System.Windows.Forms.Label
    Friend WithEvents SendButton As System.Windows.Forms.Button
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents CheckNameButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ExportFormatComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents AttachmentLabel As System.Windows.Forms.Label
    Friend WithEvents SeparatorGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents MenuBar As System.Windows.Forms.MenuStrip
    Friend WithEvents ToolsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckNamesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HeaderLogoPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents AddressBookButton As System.Windows.Forms.Button
    Friend WithEvents HelpToolTip As System.Windows.Forms.ToolTip
    Public WithEvents PicPelveraLogo As System.Windows.Forms.PictureBox
End Class
End Namespace
