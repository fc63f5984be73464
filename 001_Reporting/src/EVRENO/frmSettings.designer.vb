Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettings))
    Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("E-mail Settings")
    Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Profile Manager", 4, 4)
    Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("EVRENO Settings", New System.Windows.Forms.TreeNode() {TreeNode3, TreeNode4})
    Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
    Me.BottomPanel = New System.Windows.Forms.Panel()
    Me.GroupBox2 = New System.Windows.Forms.GroupBox()
    Me.cmdCancel = New System.Windows.Forms.Button()
    Me.OKButton = New System.Windows.Forms.Button()
    Me.CotrolsPanel = New System.Windows.Forms.Panel()
    Me.RightPane = New System.Windows.Forms.Panel()
    Me.ManagePasswordPanel = New System.Windows.Forms.Panel()
    Me.ContainerToolStrip = New System.Windows.Forms.ToolStrip()
    Me.AddProfileButton = New System.Windows.Forms.ToolStripButton()
    Me.RemoveProfileButton = New System.Windows.Forms.ToolStripButton()
    Me.lvwProfiles = New System.Windows.Forms.ListView()
    Me.EmailSettingsPanel = New System.Windows.Forms.Panel()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.ExampleLabel = New System.Windows.Forms.Label()
    Me.FromAddressValue = New System.Windows.Forms.TextBox()
    Me.SMTPValue = New System.Windows.Forms.TextBox()
    Me.FromAddressLabel = New System.Windows.Forms.Label()
    Me.SMTPLabel = New System.Windows.Forms.Label()
    Me.Splitter2 = New System.Windows.Forms.Splitter()
    Me.SettingsTreeView = New System.Windows.Forms.TreeView()
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.DescriptionPanel = New System.Windows.Forms.Panel()
    Me.SepTop = New System.Windows.Forms.GroupBox()
    Me.DescriptionTitle = New System.Windows.Forms.Label()
    Me.PictureBox1 = New System.Windows.Forms.PictureBox()
    Me.DescriptionLabel = New System.Windows.Forms.Label()
    Me.BottomPanel.SuspendLayout()
    Me.CotrolsPanel.SuspendLayout()
    Me.RightPane.SuspendLayout()
    Me.ManagePasswordPanel.SuspendLayout()
    Me.ContainerToolStrip.SuspendLayout()
    Me.EmailSettingsPanel.SuspendLayout()
    Me.DescriptionPanel.SuspendLayout()
    CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'ImageList1
    '
    Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
    Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
    Me.ImageList1.Images.SetKeyName(0, "CR.ico")
    Me.ImageList1.Images.SetKeyName(1, "eMail")
    Me.ImageList1.Images.SetKeyName(2, "servers")
    Me.ImageList1.Images.SetKeyName(3, "dbs.ico")
    Me.ImageList1.Images.SetKeyName(4, "managepass")
    Me.ImageList1.Images.SetKeyName(5, "User")
    Me.ImageList1.Images.SetKeyName(6, "evreno_app_logo_16x16.ico")
    '
    'BottomPanel
    '
    Me.BottomPanel.Controls.Add(Me.GroupBox2)
    Me.BottomPanel.Controls.Add(Me.cmdCancel)
    Me.BottomPanel.Controls.Add(Me.OKButton)
    Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.BottomPanel.Location = New System.Drawing.Point(0, 303)
    Me.BottomPanel.Name = "BottomPanel"
    Me.BottomPanel.Size = New System.Drawing.Size(564, 33)
    Me.BottomPanel.TabIndex = 2
    '
    'GroupBox2
    '
    Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Top
    Me.GroupBox2.Location = New System.Drawing.Point(0, 0)
    Me.GroupBox2.Name = "GroupBox2"
    Me.GroupBox2.Size = New System.Drawing.Size(564, 3)
    Me.GroupBox2.TabIndex = 16
    Me.GroupBox2.TabStop = False
    '
    'cmdCancel
    '
    Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.cmdCancel.Location = New System.Drawing.Point(480, 6)
    Me.cmdCancel.Name = "cmdCancel"
    Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
    Me.cmdCancel.TabIndex = 1
    Me.cmdCancel.Text = "&Cancel"
    Me.cmdCancel.UseVisualStyleBackColor = True
    '
    'OKButton
    '
    Me.OKButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.OKButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.OKButton.Location = New System.Drawing.Point(393, 6)
    Me.OKButton.Name = "OKButton"
    Me.OKButton.Size = New System.Drawing.Size(75, 23)
    Me.OKButton.TabIndex = 0
    Me.OKButton.Text = "&OK"
    Me.OKButton.UseVisualStyleBackColor = True
    '
    'CotrolsPanel
    '
    Me.CotrolsPanel.BackColor = System.Drawing.SystemColors.Control
    Me.CotrolsPanel.Controls.Add(Me.RightPane)
    Me.CotrolsPanel.Controls.Add(Me.Splitter2)
    Me.CotrolsPanel.Controls.Add(Me.SettingsTreeView)
    Me.CotrolsPanel.Dock = System.Windows.Forms.DockStyle.Fill
    Me.CotrolsPanel.Location = New System.Drawing.Point(0, 71)
    Me.CotrolsPanel.Name = "CotrolsPanel"
    Me.CotrolsPanel.Size = New System.Drawing.Size(564, 232)
    Me.CotrolsPanel.TabIndex = 1
    '
    'RightPane
    '
    Me.RightPane.Controls.Add(Me.ManagePasswordPanel)
    Me.RightPane.Controls.Add(Me.EmailSettingsPanel)
    Me.RightPane.Dock = System.Windows.Forms.DockStyle.Fill
    Me.RightPane.Location = New System.Drawing.Point(179, 0)
    Me.RightPane.Name = "RightPane"
    Me.RightPane.Size = New System.Drawing.Size(385, 232)
    Me.RightPane.TabIndex = 3
    '
    'ManagePasswordPanel
    '
    Me.ManagePasswordPanel.Controls.Add(Me.ContainerToolStrip)
    Me.ManagePasswordPanel.Controls.Add(Me.lvwProfiles)
    Me.ManagePasswordPanel.Dock = System.Windows.Forms.DockStyle.Fill
    Me.ManagePasswordPanel.Location = New System.Drawing.Point(0, 0)
    Me.ManagePasswordPanel.Name = "ManagePasswordPanel"
    Me.ManagePasswordPanel.Size = New System.Drawing.Size(385, 232)
    Me.ManagePasswordPanel.TabIndex = 8
    '
    'ContainerToolStrip
    '
    Me.ContainerToolStrip.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.ContainerToolStrip.Dock = System.Windows.Forms.DockStyle.None
    Me.ContainerToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
    Me.ContainerToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddProfileButton, Me.RemoveProfileButton})
    Me.ContainerToolStrip.Location = New System.Drawing.Point(-22, 4)
    Me.ContainerToolStrip.Name = "ContainerToolStrip"
    Me.ContainerToolStrip.Size = New System.Drawing.Size(158, 25)
    Me.ContainerToolStrip.TabIndex = 5
    Me.ContainerToolStrip.Text = "ToolStrip1"
    '
    'AddProfileButton
    '
    Me.AddProfileButton.Image = CType(resources.GetObject("AddProfileButton.Image"), System.Drawing.Image)
    Me.AddProfileButton.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.AddProfileButton.Name = "AddProfileButton"
    Me.AddProfileButton.Size = New System.Drawing.Size(58, 22)
    Me.AddProfileButton.Text = "&Add..."
    '
    'RemoveProfileButton
    '
    Me.RemoveProfileButton.Image = CType(resources.GetObject("RemoveProfileButton.Image"), System.Drawing.Image)
    Me.RemoveProfileButton.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.RemoveProfileButton.Name = "RemoveProfileButton"
    Me.RemoveProfileButton.Size = New System.Drawing.Size(66, 22)
    Me.RemoveProfileButton.Text = "Re&move"
    '
    'lvwProfiles
    '
    Me.lvwProfiles.Location = New System.Drawing.Point(9, 32)
    Me.lvwProfiles.Name = "lvwProfiles"
    Me.lvwProfiles.Size = New System.Drawing.Size(365, 184)
    Me.lvwProfiles.TabIndex = 4
    Me.lvwProfiles.UseCompatibleStateImageBehavior = False
    '
    'EmailSettingsPanel
    '
    Me.EmailSettingsPanel.Controls.Add(Me.Label3)
    Me.EmailSettingsPanel.Controls.Add(Me.Label1)
    Me.EmailSettingsPanel.Controls.Add(Me.ExampleLabel)
    Me.EmailSettingsPanel.Controls.Add(Me.FromAddressValue)
    Me.EmailSettingsPanel.Controls.Add(Me.SMTPValue)
    Me.EmailSettingsPanel.Controls.Add(Me.FromAddressLabel)
    Me.EmailSettingsPanel.Controls.Add(Me.SMTPLabel)
    Me.EmailSettingsPanel.Dock = System.Windows.Forms.DockStyle.Fill
    Me.EmailSettingsPanel.Location = New System.Drawing.Point(0, 0)
    Me.EmailSettingsPanel.Name = "EmailSettingsPanel"
    Me.EmailSettingsPanel.Size = New System.Drawing.Size(385, 232)
    Me.EmailSettingsPanel.TabIndex = 4
    '
    'Label3
    '
    Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label3.Location = New System.Drawing.Point(8, 87)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(374, 27)
    Me.Label3.TabIndex = 2
    Me.Label3.Text = "Enter a valid e-mail address for From Address field that will be displayed in the " & _
        "e-mail containing the generated report."
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label1.Location = New System.Drawing.Point(8, 13)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(374, 13)
    Me.Label1.TabIndex = 0
    Me.Label1.Text = "SMTP server is the server used for sending e-mail. Enter a valid SMTP server"
    '
    'ExampleLabel
    '
    Me.ExampleLabel.AutoSize = True
    Me.ExampleLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.ExampleLabel.Location = New System.Drawing.Point(94, 153)
    Me.ExampleLabel.Name = "ExampleLabel"
    Me.ExampleLabel.Size = New System.Drawing.Size(150, 13)
    Me.ExampleLabel.TabIndex = 5
    Me.ExampleLabel.Text = "e.g., someone@example.com"
    '
    'FromAddressValue
    '
    Me.FromAddressValue.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.FromAddressValue.Location = New System.Drawing.Point(97, 124)
    Me.FromAddressValue.Name = "FromAddressValue"
    Me.FromAddressValue.Size = New System.Drawing.Size(245, 21)
    Me.FromAddressValue.TabIndex = 4
    '
    'SMTPValue
    '
    Me.SMTPValue.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.SMTPValue.Location = New System.Drawing.Point(97, 38)
    Me.SMTPValue.Name = "SMTPValue"
    Me.SMTPValue.Size = New System.Drawing.Size(245, 21)
    Me.SMTPValue.TabIndex = 1
    '
    'FromAddressLabel
    '
    Me.FromAddressLabel.AutoSize = True
    Me.FromAddressLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.FromAddressLabel.Location = New System.Drawing.Point(17, 125)
    Me.FromAddressLabel.Name = "FromAddressLabel"
    Me.FromAddressLabel.Size = New System.Drawing.Size(77, 13)
    Me.FromAddressLabel.TabIndex = 3
    Me.FromAddressLabel.Text = "&From Address:"
    '
    'SMTPLabel
    '
    Me.SMTPLabel.AutoSize = True
    Me.SMTPLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.SMTPLabel.Location = New System.Drawing.Point(17, 41)
    Me.SMTPLabel.Name = "SMTPLabel"
    Me.SMTPLabel.Size = New System.Drawing.Size(72, 13)
    Me.SMTPLabel.TabIndex = 0
    Me.SMTPLabel.Text = "S&MTP Server:"
    '
    'Splitter2
    '
    Me.Splitter2.Location = New System.Drawing.Point(176, 0)
    Me.Splitter2.Name = "Splitter2"
    Me.Splitter2.Size = New System.Drawing.Size(3, 232)
    Me.Splitter2.TabIndex = 2
    Me.Splitter2.TabStop = False
    '
    'SettingsTreeView
    '
    Me.SettingsTreeView.Dock = System.Windows.Forms.DockStyle.Left
    Me.SettingsTreeView.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.SettingsTreeView.HideSelection = False
    Me.SettingsTreeView.ImageIndex = 0
    Me.SettingsTreeView.ImageList = Me.ImageList1
    Me.SettingsTreeView.ItemHeight = 20
    Me.SettingsTreeView.Location = New System.Drawing.Point(0, 0)
    Me.SettingsTreeView.Name = "SettingsTreeView"
    TreeNode3.ImageKey = "eMail"
    TreeNode3.Name = "E-mailNode"
    TreeNode3.SelectedImageKey = "eMail"
    TreeNode3.Tag = "email"
    TreeNode3.Text = "E-mail Settings"
    TreeNode4.ImageIndex = 4
    TreeNode4.Name = "Node0"
    TreeNode4.SelectedImageIndex = 4
    TreeNode4.Tag = "password"
    TreeNode4.Text = "Profile Manager"
    TreeNode5.ImageKey = "evreno_app_logo_16x16.ico"
    TreeNode5.Name = "EVRENONode"
    TreeNode5.SelectedImageKey = "evreno_app_logo_16x16.ico"
    TreeNode5.Tag = "EVRENO Settings"
    TreeNode5.Text = "EVRENO Settings"
    Me.SettingsTreeView.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode5})
    Me.SettingsTreeView.SelectedImageIndex = 0
    Me.SettingsTreeView.Size = New System.Drawing.Size(176, 232)
    Me.SettingsTreeView.TabIndex = 0
    '
    'DescriptionPanel
    '
    Me.DescriptionPanel.BackgroundImage = CType(resources.GetObject("DescriptionPanel.BackgroundImage"), System.Drawing.Image)
    Me.DescriptionPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
    Me.DescriptionPanel.Controls.Add(Me.SepTop)
    Me.DescriptionPanel.Controls.Add(Me.DescriptionTitle)
    Me.DescriptionPanel.Controls.Add(Me.PictureBox1)
    Me.DescriptionPanel.Controls.Add(Me.DescriptionLabel)
    Me.DescriptionPanel.Dock = System.Windows.Forms.DockStyle.Top
    Me.DescriptionPanel.Location = New System.Drawing.Point(0, 0)
    Me.DescriptionPanel.Name = "DescriptionPanel"
    Me.DescriptionPanel.Size = New System.Drawing.Size(564, 71)
    Me.DescriptionPanel.TabIndex = 0
    '
    'SepTop
    '
    Me.SepTop.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.SepTop.Location = New System.Drawing.Point(0, 68)
    Me.SepTop.Name = "SepTop"
    Me.SepTop.Size = New System.Drawing.Size(564, 3)
    Me.SepTop.TabIndex = 15
    Me.SepTop.TabStop = False
    '
    'DescriptionTitle
    '
    Me.DescriptionTitle.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.DescriptionTitle.BackColor = System.Drawing.Color.Transparent
    Me.DescriptionTitle.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.DescriptionTitle.Location = New System.Drawing.Point(51, 6)
    Me.DescriptionTitle.Name = "DescriptionTitle"
    Me.DescriptionTitle.Size = New System.Drawing.Size(354, 14)
    Me.DescriptionTitle.TabIndex = 0
    Me.DescriptionTitle.Text = "Select any category from the list of settings category."
    Me.DescriptionTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'PictureBox1
    '
    Me.PictureBox1.BackColor = System.Drawing.Color.WhiteSmoke
    Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
    Me.PictureBox1.Location = New System.Drawing.Point(13, 13)
    Me.PictureBox1.Name = "PictureBox1"
    Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
    Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
    Me.PictureBox1.TabIndex = 1
    Me.PictureBox1.TabStop = False
    '
    'DescriptionLabel
    '
    Me.DescriptionLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.DescriptionLabel.BackColor = System.Drawing.Color.Transparent
    Me.DescriptionLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.DescriptionLabel.Location = New System.Drawing.Point(65, 22)
    Me.DescriptionLabel.Name = "DescriptionLabel"
    Me.DescriptionLabel.Size = New System.Drawing.Size(496, 41)
    Me.DescriptionLabel.TabIndex = 1
    Me.DescriptionLabel.Text = resources.GetString("DescriptionLabel.Text")
    '
    'frmSettings
    '
    Me.AcceptButton = Me.OKButton
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(564, 336)
    Me.Controls.Add(Me.CotrolsPanel)
    Me.Controls.Add(Me.BottomPanel)
    Me.Controls.Add(Me.DescriptionPanel)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmSettings"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Configuration Settings"
    Me.BottomPanel.ResumeLayout(false)
    Me.CotrolsPanel.ResumeLayout(false)
    Me.RightPane.ResumeLayout(false)
    Me.ManagePasswordPanel.ResumeLayout(false)
    Me.ManagePasswordPanel.PerformLayout
    Me.ContainerToolStrip.ResumeLayout(false)
    Me.ContainerToolStrip.PerformLayout
    Me.EmailSettingsPanel.ResumeLayout(false)
    Me.EmailSettingsPanel.PerformLayout
    Me.DescriptionPanel.ResumeLayout(false)
    Me.DescriptionPanel.PerformLayout
    CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit
    Me.ResumeLayout(false)

End Sub
    Friend WithEvents DescriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents SepTop As System.Windows.Forms.GroupBox
    Friend WithEvents BottomPanel As System.Windows.Forms.Panel
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents CotrolsPanel As System.Windows.Forms.Panel
    Friend WithEvents EmailSettingsPanel As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ExampleLabel As System.Windows.Forms.Label
    Friend WithEvents FromAddressValue As System.Windows.Forms.TextBox
    Friend WithEvents SMTPValue As System.Windows.Forms.TextBox
    Friend WithEvents FromAddressLabel As System.Windows.Forms.Label
    Friend WithEvents SMTPLabel As System.Windows.Forms.Label
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents RightPane As System.Windows.Forms.Panel
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents DescriptionTitle As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents SettingsTreeView As System.Windows.Forms.TreeView
    Friend WithEvents ManagePasswordPanel As System.Windows.Forms.Panel
    Friend WithEvents ContainerToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents AddProfileButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RemoveProfileButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents lvwProfiles As System.Windows.Forms.ListView
End Class
End Namespace
