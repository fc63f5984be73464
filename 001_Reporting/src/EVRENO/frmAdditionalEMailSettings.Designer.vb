Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAdditionalEMailSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAdditionalEMailSettings))
        Me.SmtpServerNameBox = New System.Windows.Forms.TextBox()
        Me.ToAddressBox = New System.Windows.Forms.RichTextBox()
        Me.FromAddressBox = New System.Windows.Forms.TextBox()
        Me.EmailSubjectBox = New System.Windows.Forms.TextBox()
        Me.IconImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.EmailBodyBox = New System.Windows.Forms.RichTextBox()
        Me.ToLabel = New System.Windows.Forms.Label()
        Me.SubjectLabel = New System.Windows.Forms.Label()
        Me.FromLabel = New System.Windows.Forms.Label()
        Me.Separator2Group = New System.Windows.Forms.GroupBox()
        Me.Separator1Group = New System.Windows.Forms.GroupBox()
        Me.BannerDescriptionLabel = New System.Windows.Forms.Label()
        Me.OkButtonContainer = New System.Windows.Forms.TableLayoutPanel()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.DescriptionPanel = New System.Windows.Forms.Panel()
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
        Me.BannerSeperatorGroupBox = New System.Windows.Forms.GroupBox()
        Me.ServerLabel = New System.Windows.Forms.Label()
        Me.HintToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.OkButtonContainer.SuspendLayout()
        Me.DescriptionPanel.SuspendLayout()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SmtpServerNameBox
        '
        Me.SmtpServerNameBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SmtpServerNameBox.Location = New System.Drawing.Point(82, 61)
        Me.SmtpServerNameBox.Name = "txtSMTPServerName"
        Me.SmtpServerNameBox.Size = New System.Drawing.Size(253, 21)
        Me.SmtpServerNameBox.TabIndex = 32
        '
        'ToAddressBox
        '
        Me.ToAddressBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToAddressBox.Location = New System.Drawing.Point(82, 117)
        Me.ToAddressBox.Name = "txtToAddress"
        Me.ToAddressBox.Size = New System.Drawing.Size(252, 22)
        Me.ToAddressBox.TabIndex = 36
        Me.ToAddressBox.Text = ""
        '
        'FromAddressBox
        '
        Me.FromAddressBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FromAddressBox.Location = New System.Drawing.Point(82, 88)
        Me.FromAddressBox.Name = "txtFromAddress"
        Me.FromAddressBox.Size = New System.Drawing.Size(252, 21)
        Me.FromAddressBox.TabIndex = 34
        '
        'EmailSubjectBox
        '
        Me.EmailSubjectBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EmailSubjectBox.Location = New System.Drawing.Point(82, 150)
        Me.EmailSubjectBox.Name = "txtEmailSubject"
        Me.EmailSubjectBox.Size = New System.Drawing.Size(252, 21)
        Me.EmailSubjectBox.TabIndex = 38
        '
        'IconImageList
        '
        Me.IconImageList.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IconImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.IconImageList.Images.SetKeyName(0, "user")
        Me.IconImageList.Images.SetKeyName(1, "group")
        Me.IconImageList.Images.SetKeyName(2, "contact")
        '
        'EmailBodyBox
        '
        Me.EmailBodyBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EmailBodyBox.Location = New System.Drawing.Point(10, 177)
        Me.EmailBodyBox.Name = "txtEmailBodyText"
        Me.EmailBodyBox.Size = New System.Drawing.Size(325, 144)
        Me.EmailBodyBox.TabIndex = 39
        Me.EmailBodyBox.Text = ""
        '
        'ToLabel
        '
        Me.ToLabel.AutoSize = True
        Me.ToLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToLabel.Location = New System.Drawing.Point(50, 120)
        Me.ToLabel.Name = "ToLabel"
        Me.ToLabel.Size = New System.Drawing.Size(26, 13)
        Me.ToLabel.TabIndex = 35
        Me.ToLabel.Text = " &To:"
        Me.ToLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SubjectLabel
        '
        Me.SubjectLabel.AutoSize = True
        Me.SubjectLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SubjectLabel.Location = New System.Drawing.Point(29, 153)
        Me.SubjectLabel.Name = "SubjectLabel"
        Me.SubjectLabel.Size = New System.Drawing.Size(47, 13)
        Me.SubjectLabel.TabIndex = 37
        Me.SubjectLabel.Text = "S&ubject:"
        '
        'FromLabel
        '
        Me.FromLabel.AutoSize = True
        Me.FromLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FromLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.FromLabel.Location = New System.Drawing.Point(29, 91)
        Me.FromLabel.Name = "FromLabel"
        Me.FromLabel.Size = New System.Drawing.Size(47, 13)
        Me.FromLabel.TabIndex = 33
        Me.FromLabel.Text = "    &From:"
        Me.FromLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Separator2Group
        '
        Me.Separator2Group.Location = New System.Drawing.Point(0, 327)
        Me.Separator2Group.Name = "Sep2"
        Me.Separator2Group.Size = New System.Drawing.Size(351, 4)
        Me.Separator2Group.TabIndex = 30
        Me.Separator2Group.TabStop = False
        '
        'Separator1Group
        '
        Me.Separator1Group.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Separator1Group.Location = New System.Drawing.Point(0, 48)
        Me.Separator1Group.Name = "Sep1"
        Me.Separator1Group.Size = New System.Drawing.Size(347, 4)
        Me.Separator1Group.TabIndex = 102
        Me.Separator1Group.TabStop = False
        '
        'BannerDescriptionLabel
        '
        Me.BannerDescriptionLabel.BackColor = System.Drawing.Color.Transparent
        Me.BannerDescriptionLabel.Location = New System.Drawing.Point(48, 4)
        Me.BannerDescriptionLabel.Name = "BannerDescriptionLabel"
        Me.BannerDescriptionLabel.Size = New System.Drawing.Size(296, 41)
        Me.BannerDescriptionLabel.TabIndex = 1
        Me.BannerDescriptionLabel.Text = "You can customize the SMTP server, From && To address, Subject and body of the e-" & _
            "mail message."
        '
        'OkButtonContainer
        '
        Me.OkButtonContainer.ColumnCount = 2
        Me.OkButtonContainer.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.OkButtonContainer.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.OkButtonContainer.Controls.Add(Me.OkButton, 0, 0)
        Me.OkButtonContainer.Controls.Add(Me.CancelButton, 1, 0)
        Me.OkButtonContainer.Location = New System.Drawing.Point(193, 337)
        Me.OkButtonContainer.Name = "OkButtonContainer"
        Me.OkButtonContainer.RowCount = 1
        Me.OkButtonContainer.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.OkButtonContainer.Size = New System.Drawing.Size(146, 29)
        Me.OkButtonContainer.TabIndex = 28
        '
        'OkButton
        '
        Me.OkButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OkButton.Location = New System.Drawing.Point(3, 3)
        Me.OkButton.Name = "OKButton"
        Me.OkButton.Size = New System.Drawing.Size(67, 23)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = "OK"
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(76, 3)
        Me.CancelButton.Name = "CloseButton"
        Me.CancelButton.Size = New System.Drawing.Size(67, 23)
        Me.CancelButton.TabIndex = 1
        Me.CancelButton.Text = "Cancel"
        '
        'DescriptionPanel
        '
        Me.DescriptionPanel.BackColor = System.Drawing.Color.White
        Me.DescriptionPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.DescriptionPanel.Controls.Add(Me.LogoPictureBox)
        Me.DescriptionPanel.Controls.Add(Me.Separator1Group)
        Me.DescriptionPanel.Controls.Add(Me.BannerSeperatorGroupBox)
        Me.DescriptionPanel.Controls.Add(Me.BannerDescriptionLabel)
        Me.DescriptionPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionPanel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionPanel.Name = "DescriptionPanel"
        Me.DescriptionPanel.Size = New System.Drawing.Size(347, 54)
        Me.DescriptionPanel.TabIndex = 29
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.BackColor = System.Drawing.Color.Transparent
        Me.LogoPictureBox.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.LogoPictureBox.Location = New System.Drawing.Point(10, 8)
        Me.LogoPictureBox.Name = "PictureBox1"
        Me.LogoPictureBox.Size = New System.Drawing.Size(32, 32)
        Me.LogoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.LogoPictureBox.TabIndex = 103
        Me.LogoPictureBox.TabStop = False
        '
        'BannerSeperatorGroupBox
        '
        Me.BannerSeperatorGroupBox.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BannerSeperatorGroupBox.Location = New System.Drawing.Point(0, 52)
        Me.BannerSeperatorGroupBox.Name = "BannerSeperatorGroupBox"
        Me.BannerSeperatorGroupBox.Size = New System.Drawing.Size(347, 2)
        Me.BannerSeperatorGroupBox.TabIndex = 2
        Me.BannerSeperatorGroupBox.TabStop = False
        '
        'ServerLabel
        '
        Me.ServerLabel.AutoSize = True
        Me.ServerLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ServerLabel.Location = New System.Drawing.Point(4, 61)
        Me.ServerLabel.Name = "ServerLabel"
        Me.ServerLabel.Size = New System.Drawing.Size(72, 13)
        Me.ServerLabel.TabIndex = 31
        Me.ServerLabel.Text = "S&MTP Server:"
        '
        'frmAdditionalEMailSettings
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(347, 370)
        Me.Controls.Add(Me.SmtpServerNameBox)
        Me.Controls.Add(Me.ToAddressBox)
        Me.Controls.Add(Me.FromAddressBox)
        Me.Controls.Add(Me.EmailSubjectBox)
        Me.Controls.Add(Me.EmailBodyBox)
        Me.Controls.Add(Me.ToLabel)
        Me.Controls.Add(Me.SubjectLabel)
        Me.Controls.Add(Me.FromLabel)
        Me.Controls.Add(Me.Separator2Group)
        Me.Controls.Add(Me.OkButtonContainer)
        Me.Controls.Add(Me.DescriptionPanel)
        Me.Controls.Add(Me.ServerLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAdditionalEMailSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Additional E-mail Settings"
        Me.OkButtonContainer.ResumeLayout(False)
        Me.DescriptionPanel.ResumeLayout(False)
        Me.DescriptionPanel.PerformLayout()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SmtpServerNameBox As System.Windows.Forms.TextBox
    Friend WithEvents ToAddressBox As System.Windows.Forms.RichTextBox
    Friend WithEvents FromAddressBox As System.Windows.Forms.TextBox
    Friend WithEvents EmailSubjectBox As System.Windows.Forms.TextBox
    Friend WithEvents IconImageList As System.Windows.Forms.ImageList
    Friend WithEvents EmailBodyBox As System.Windows.Forms.RichTextBox
    Friend WithEvents ToLabel As System.Windows.Forms.Label
    Friend WithEvents SubjectLabel As System.Windows.Forms.Label
    Friend WithEvents FromLabel As System.Windows.Forms.Label
    Friend WithEvents Separator2Group As System.Windows.Forms.GroupBox
    Friend WithEvents Separator1Group As System.Windows.Forms.GroupBox
    Private WithEvents BannerDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents OkButtonContainer As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Private WithEvents DescriptionPanel As System.Windows.Forms.Panel
    Private WithEvents BannerSeperatorGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ServerLabel As System.Windows.Forms.Label
    Friend WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents HintToolTip As System.Windows.Forms.ToolTip
End Class
End Namespace
