Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUserProfile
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUserProfile))
        Me.ConfirmPasswordBox = New System.Windows.Forms.TextBox
        Me.PasswordBox = New System.Windows.Forms.TextBox
        Me.Seperator1 = New System.Windows.Forms.GroupBox
        Me.BannerLabel = New System.Windows.Forms.Label
        Me.BannerPanel = New System.Windows.Forms.Panel
        Me.Sep1 = New System.Windows.Forms.GroupBox
        Me.ActionPanel = New System.Windows.Forms.Panel
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.PasswordLabel = New System.Windows.Forms.Label
        Me.UserNameBox = New System.Windows.Forms.TextBox
        Me.ConfirmPasswordLabel = New System.Windows.Forms.Label
        Me.UserNameLabel = New System.Windows.Forms.Label
        Me.DomainExampleLabel = New System.Windows.Forms.Label
        Me.UserNameStar = New System.Windows.Forms.Label
        Me.PasswordStar = New System.Windows.Forms.Label
        Me.ConfirmPasswordStar = New System.Windows.Forms.Label
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.DescriptionBox = New System.Windows.Forms.RichTextBox
        Me.MandatoryNote = New System.Windows.Forms.Label
        Me.BannerPanel.SuspendLayout()
        Me.ActionPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ConfirmPasswordBox
        '
        Me.ConfirmPasswordBox.Location = New System.Drawing.Point(115, 130)
        Me.ConfirmPasswordBox.Name = "txtConfirmPassword"
        Me.ConfirmPasswordBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.ConfirmPasswordBox.Size = New System.Drawing.Size(268, 21)
        Me.ConfirmPasswordBox.TabIndex = 10
        Me.ConfirmPasswordBox.UseSystemPasswordChar = True
        '
        'PasswordBox
        '
        Me.PasswordBox.Location = New System.Drawing.Point(115, 103)
        Me.PasswordBox.Name = "txtPassword"
        Me.PasswordBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordBox.Size = New System.Drawing.Size(268, 21)
        Me.PasswordBox.TabIndex = 7
        Me.PasswordBox.UseSystemPasswordChar = True
        '
        'Seperator1
        '
        Me.Seperator1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Seperator1.Location = New System.Drawing.Point(0, 0)
        Me.Seperator1.Name = "Seperator1"
        Me.Seperator1.Size = New System.Drawing.Size(389, 4)
        Me.Seperator1.TabIndex = 2
        Me.Seperator1.TabStop = False
        '
        'BannerLabel
        '
        Me.BannerLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BannerLabel.Location = New System.Drawing.Point(6, 6)
        Me.BannerLabel.Name = "BannerLabel"
        Me.BannerLabel.Size = New System.Drawing.Size(308, 30)
        Me.BannerLabel.TabIndex = 0
        Me.BannerLabel.Text = "Create a new user profile and store it in Windows stored user names and passwords" & _
            " applet."
        '
        'BannerPanel
        '
        Me.BannerPanel.Controls.Add(Me.BannerLabel)
        Me.BannerPanel.Controls.Add(Me.Sep1)
        Me.BannerPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.BannerPanel.Location = New System.Drawing.Point(0, 0)
        Me.BannerPanel.Name = "BannerPanel"
        Me.BannerPanel.Size = New System.Drawing.Size(389, 44)
        Me.BannerPanel.TabIndex = 0
        '
        'Sep1
        '
        Me.Sep1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Sep1.Location = New System.Drawing.Point(0, 40)
        Me.Sep1.Name = "Sep1"
        Me.Sep1.Size = New System.Drawing.Size(389, 4)
        Me.Sep1.TabIndex = 1
        Me.Sep1.TabStop = False
        Me.Sep1.Text = "GroupBox1"
        '
        'ActionPanel
        '
        Me.ActionPanel.Controls.Add(Me.Seperator1)
        Me.ActionPanel.Controls.Add(Me.cmdCancel)
        Me.ActionPanel.Controls.Add(Me.cmdOK)
        Me.ActionPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ActionPanel.Location = New System.Drawing.Point(0, 211)
        Me.ActionPanel.Name = "ActionPanel"
        Me.ActionPanel.Size = New System.Drawing.Size(389, 36)
        Me.ActionPanel.TabIndex = 15
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.Location = New System.Drawing.Point(307, 8)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOK.Location = New System.Drawing.Point(227, 8)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "&OK"
        '
        'PasswordLabel
        '
        Me.PasswordLabel.AutoSize = True
        Me.PasswordLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.PasswordLabel.Location = New System.Drawing.Point(10, 103)
        Me.PasswordLabel.Name = "lblPassword"
        Me.PasswordLabel.Size = New System.Drawing.Size(57, 13)
        Me.PasswordLabel.TabIndex = 5
        Me.PasswordLabel.Text = "&Password:"
        Me.PasswordLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'UserNameBox
        '
        Me.UserNameBox.Location = New System.Drawing.Point(115, 60)
        Me.UserNameBox.Name = "txtUserName"
        Me.UserNameBox.Size = New System.Drawing.Size(268, 21)
        Me.UserNameBox.TabIndex = 3
        '
        'ConfirmPasswordLabel
        '
        Me.ConfirmPasswordLabel.AutoSize = True
        Me.ConfirmPasswordLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ConfirmPasswordLabel.Location = New System.Drawing.Point(10, 130)
        Me.ConfirmPasswordLabel.Name = "Label1"
        Me.ConfirmPasswordLabel.Size = New System.Drawing.Size(97, 13)
        Me.ConfirmPasswordLabel.TabIndex = 8
        Me.ConfirmPasswordLabel.Text = "Co&nfirm Password:"
        Me.ConfirmPasswordLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'UserNameLabel
        '
        Me.UserNameLabel.AutoSize = True
        Me.UserNameLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.UserNameLabel.Location = New System.Drawing.Point(10, 60)
        Me.UserNameLabel.Name = "lblRunAs"
        Me.UserNameLabel.Size = New System.Drawing.Size(62, 13)
        Me.UserNameLabel.TabIndex = 1
        Me.UserNameLabel.Text = "&User name:"
        Me.UserNameLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'DomainExampleLabel
        '
        Me.DomainExampleLabel.AutoSize = True
        Me.DomainExampleLabel.Location = New System.Drawing.Point(113, 85)
        Me.DomainExampleLabel.Name = "lblExample"
        Me.DomainExampleLabel.Size = New System.Drawing.Size(118, 13)
        Me.DomainExampleLabel.TabIndex = 4
        Me.DomainExampleLabel.Text = "eg., domain\user name"
        '
        'UserNameStar
        '
        Me.UserNameStar.AutoSize = True
        Me.UserNameStar.ForeColor = System.Drawing.Color.Red
        Me.UserNameStar.Location = New System.Drawing.Point(63, 57)
        Me.UserNameStar.Name = "lblstar_UserName"
        Me.UserNameStar.Size = New System.Drawing.Size(13, 13)
        Me.UserNameStar.TabIndex = 2
        Me.UserNameStar.Text = "*"
        '
        'PasswordStar
        '
        Me.PasswordStar.AutoSize = True
        Me.PasswordStar.ForeColor = System.Drawing.Color.Red
        Me.PasswordStar.Location = New System.Drawing.Point(58, 102)
        Me.PasswordStar.Name = "lblStar_Pwd"
        Me.PasswordStar.Size = New System.Drawing.Size(13, 13)
        Me.PasswordStar.TabIndex = 6
        Me.PasswordStar.Text = "*"
        '
        'ConfirmPasswordStar
        '
        Me.ConfirmPasswordStar.AutoSize = True
        Me.ConfirmPasswordStar.ForeColor = System.Drawing.Color.Red
        Me.ConfirmPasswordStar.Location = New System.Drawing.Point(98, 128)
        Me.ConfirmPasswordStar.Name = "lblStar_ConfirmPwd"
        Me.ConfirmPasswordStar.Size = New System.Drawing.Size(13, 13)
        Me.ConfirmPasswordStar.TabIndex = 9
        Me.ConfirmPasswordStar.Text = "*"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.DescriptionLabel.Location = New System.Drawing.Point(11, 158)
        Me.DescriptionLabel.Name = "Label2"
        Me.DescriptionLabel.Size = New System.Drawing.Size(64, 13)
        Me.DescriptionLabel.TabIndex = 11
        Me.DescriptionLabel.Text = "&Description:"
        Me.DescriptionLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'DescriptionBox
        '
        Me.DescriptionBox.Location = New System.Drawing.Point(115, 157)
        Me.DescriptionBox.Name = "rtxDescription"
        Me.DescriptionBox.Size = New System.Drawing.Size(268, 37)
        Me.DescriptionBox.TabIndex = 12
        Me.DescriptionBox.Text = ""
        '
        'MandatoryNote
        '
        Me.MandatoryNote.AutoSize = True
        Me.MandatoryNote.ForeColor = System.Drawing.Color.Red
        Me.MandatoryNote.Location = New System.Drawing.Point(9, 198)
        Me.MandatoryNote.Name = "lblMandatoryFields"
        Me.MandatoryNote.Size = New System.Drawing.Size(106, 13)
        Me.MandatoryNote.TabIndex = 13
        Me.MandatoryNote.Text = "(* Mandatory Fields)"
        '
        'frmUserProfile
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(389, 247)
        Me.Controls.Add(Me.MandatoryNote)
        Me.Controls.Add(Me.DescriptionBox)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.ConfirmPasswordStar)
        Me.Controls.Add(Me.PasswordStar)
        Me.Controls.Add(Me.UserNameStar)
        Me.Controls.Add(Me.DomainExampleLabel)
        Me.Controls.Add(Me.ConfirmPasswordBox)
        Me.Controls.Add(Me.PasswordBox)
        Me.Controls.Add(Me.BannerPanel)
        Me.Controls.Add(Me.ActionPanel)
        Me.Controls.Add(Me.PasswordLabel)
        Me.Controls.Add(Me.UserNameBox)
        Me.Controls.Add(Me.ConfirmPasswordLabel)
        Me.Controls.Add(Me.UserNameLabel)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUserProfile"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "New User Profile"
        Me.BannerPanel.ResumeLayout(False)
        Me.ActionPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ConfirmPasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents PasswordBox As System.Windows.Forms.TextBox
    Private WithEvents Seperator1 As System.Windows.Forms.GroupBox
    Private WithEvents BannerLabel As System.Windows.Forms.Label
    Private WithEvents BannerPanel As System.Windows.Forms.Panel
    Private WithEvents Sep1 As System.Windows.Forms.GroupBox
    Private WithEvents ActionPanel As System.Windows.Forms.Panel
    Private WithEvents cmdCancel As System.Windows.Forms.Button
    Private WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents UserNameBox As System.Windows.Forms.TextBox
    Friend WithEvents ConfirmPasswordLabel As System.Windows.Forms.Label
    Friend WithEvents UserNameLabel As System.Windows.Forms.Label
    Friend WithEvents DomainExampleLabel As System.Windows.Forms.Label
    Friend WithEvents UserNameStar As System.Windows.Forms.Label
    Friend WithEvents PasswordStar As System.Windows.Forms.Label
    Friend WithEvents ConfirmPasswordStar As System.Windows.Forms.Label
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionBox As System.Windows.Forms.RichTextBox
    Friend WithEvents MandatoryNote As System.Windows.Forms.Label
End Class
End Namespace
