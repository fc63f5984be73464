Namespace App.AddressCheck
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class RecipientPickerDialog
        Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing Then
                    If Not (Me.components Is Nothing) Then
                        Me.components.Dispose()
                    End If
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
            Me.components = New System.ComponentModel.Container
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RecipientPickerDialog))
            Me.RecipientsListView = New System.Windows.Forms.ListView
            Me.ProgressLabel = New System.Windows.Forms.ToolStripStatusLabel
            Me.DescriptionLabel = New System.Windows.Forms.Label
            Me.SelectedObjectLabel = New System.Windows.Forms.ToolStripStatusLabel
            Me.ButtonLayoutPanel = New System.Windows.Forms.TableLayoutPanel
            Me.OkButton = New System.Windows.Forms.Button
            Me.CancelButton = New System.Windows.Forms.Button
            Me.ProgressBar = New System.Windows.Forms.ToolStripProgressBar
            Me.StatusStrip = New System.Windows.Forms.StatusStrip
            Me.DescriptionPanel = New System.Windows.Forms.Panel
            Me.GroupBox = New System.Windows.Forms.GroupBox
            Me.ToolStrip = New System.Windows.Forms.ToolStrip
            Me.SearchLabel = New System.Windows.Forms.ToolStripLabel
            Me.SearchTextBox = New System.Windows.Forms.ToolStripTextBox
            Me.FindNowButton = New System.Windows.Forms.ToolStripButton
            Me.ClearButton = New System.Windows.Forms.ToolStripButton
            Me.PictureBox = New System.Windows.Forms.PictureBox
            Me.imgListReports = New System.Windows.Forms.ImageList(Me.components)
            Me.NoDataLabel = New System.Windows.Forms.Label
            Me.ButtonLayoutPanel.SuspendLayout()
            Me.StatusStrip.SuspendLayout()
            Me.DescriptionPanel.SuspendLayout()
            Me.ToolStrip.SuspendLayout()
            CType(Me.PictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'RecipientsListView
            '
            Me.RecipientsListView.FullRowSelect = True
            Me.RecipientsListView.HideSelection = False
            Me.RecipientsListView.Location = New System.Drawing.Point(4, 82)
            Me.RecipientsListView.Name = "RecipientsListview"
            Me.RecipientsListView.Size = New System.Drawing.Size(503, 194)
            Me.RecipientsListView.TabIndex = 12
            Me.RecipientsListView.UseCompatibleStateImageBehavior = False
            Me.RecipientsListView.View = System.Windows.Forms.View.Details
            '
            'ProgressLabel
            '
            Me.ProgressLabel.AutoSize = False
            Me.ProgressLabel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
            Me.ProgressLabel.Name = "ProgressLabel"
            Me.ProgressLabel.Size = New System.Drawing.Size(210, 21)
            Me.ProgressLabel.Spring = True
            Me.ProgressLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'DescriptionLabel
            '
            Me.DescriptionLabel.BackColor = System.Drawing.Color.Transparent
            Me.DescriptionLabel.Location = New System.Drawing.Point(67, 9)
            Me.DescriptionLabel.Name = "lblDescription"
            Me.DescriptionLabel.Size = New System.Drawing.Size(426, 32)
            Me.DescriptionLabel.TabIndex = 0
            Me.DescriptionLabel.Text = "Select the desired recipient objects for which report has to be generated."
            '
            'SelectedObjectLabel
            '
            Me.SelectedObjectLabel.AutoSize = False
            Me.SelectedObjectLabel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
            Me.SelectedObjectLabel.Name = "SelectedObjectLabel"
            Me.SelectedObjectLabel.Size = New System.Drawing.Size(180, 21)
            Me.SelectedObjectLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'ButtonLayoutPanel
            '
            Me.ButtonLayoutPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ButtonLayoutPanel.ColumnCount = 2
            Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.ButtonLayoutPanel.Controls.Add(Me.OkButton, 0, 0)
            Me.ButtonLayoutPanel.Controls.Add(Me.CancelButton, 1, 0)
            Me.ButtonLayoutPanel.Location = New System.Drawing.Point(358, 280)
            Me.ButtonLayoutPanel.Name = "TableLayoutPanel1"
            Me.ButtonLayoutPanel.RowCount = 1
            Me.ButtonLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.ButtonLayoutPanel.Size = New System.Drawing.Size(146, 29)
            Me.ButtonLayoutPanel.TabIndex = 10
            '
            'OkButton
            '
            Me.OkButton.Anchor = System.Windows.Forms.AnchorStyles.None
            Me.OkButton.Location = New System.Drawing.Point(3, 3)
            Me.OkButton.Name = "OK_Button"
            Me.OkButton.Size = New System.Drawing.Size(67, 23)
            Me.OkButton.TabIndex = 0
            Me.OkButton.Text = "OK"
            '
            'CancelButton
            '
            Me.CancelButton.Anchor = System.Windows.Forms.AnchorStyles.None
            Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.CancelButton.Location = New System.Drawing.Point(76, 3)
            Me.CancelButton.Name = "Cancel_Button"
            Me.CancelButton.Size = New System.Drawing.Size(67, 23)
            Me.CancelButton.TabIndex = 1
            Me.CancelButton.Text = "&Cancel"
            '
            'ProgressBar
            '
            Me.ProgressBar.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
            Me.ProgressBar.AutoSize = False
            Me.ProgressBar.Name = "ProgressBar"
            Me.ProgressBar.Size = New System.Drawing.Size(100, 20)
            Me.ProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Marquee
            '
            'StatusStrip
            '
            Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SelectedObjectLabel, Me.ProgressLabel, Me.ProgressBar})
            Me.StatusStrip.Location = New System.Drawing.Point(0, 311)
            Me.StatusStrip.Name = "StatusStrip1"
            Me.StatusStrip.Size = New System.Drawing.Size(507, 26)
            Me.StatusStrip.SizingGrip = False
            Me.StatusStrip.TabIndex = 13
            Me.StatusStrip.Text = "StatusStrip1"
            '
            'DescriptionPanel
            '
            Me.DescriptionPanel.BackColor = System.Drawing.SystemColors.Window
            Me.DescriptionPanel.BackgroundImage = CType(resources.GetObject("DescriptionPanel.BackgroundImage"), System.Drawing.Image)
            Me.DescriptionPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Me.DescriptionPanel.Controls.Add(Me.GroupBox)
            Me.DescriptionPanel.Controls.Add(Me.ToolStrip)
            Me.DescriptionPanel.Controls.Add(Me.PictureBox)
            Me.DescriptionPanel.Controls.Add(Me.DescriptionLabel)
            Me.DescriptionPanel.Dock = System.Windows.Forms.DockStyle.Top
            Me.DescriptionPanel.Location = New System.Drawing.Point(0, 0)
            Me.DescriptionPanel.Name = "DescriptionPanel"
            Me.DescriptionPanel.Size = New System.Drawing.Size(507, 76)
            Me.DescriptionPanel.TabIndex = 11
            '
            'GroupBox
            '
            Me.GroupBox.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.GroupBox.Location = New System.Drawing.Point(0, 49)
            Me.GroupBox.Name = "GroupBox1"
            Me.GroupBox.Size = New System.Drawing.Size(507, 2)
            Me.GroupBox.TabIndex = 3
            Me.GroupBox.TabStop = False
            '
            'ToolStrip
            '
            Me.ToolStrip.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
            Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SearchLabel, Me.SearchTextBox, Me.FindNowButton, Me.ClearButton})
            Me.ToolStrip.Location = New System.Drawing.Point(0, 51)
            Me.ToolStrip.Name = "ToolStrip1"
            Me.ToolStrip.Size = New System.Drawing.Size(507, 25)
            Me.ToolStrip.TabIndex = 2
            Me.ToolStrip.Text = "ToolStrip1"
            '
            'SearchLabel
            '
            Me.SearchLabel.Name = "SearchLabel"
            Me.SearchLabel.Size = New System.Drawing.Size(44, 22)
            Me.SearchLabel.Text = "&Search:"
            '
            'SearchTextBox
            '
            Me.SearchTextBox.Name = "SearchTextbox"
            Me.SearchTextBox.Size = New System.Drawing.Size(100, 25)
            '
            'FindNowButton
            '
            Me.FindNowButton.Image = CType(resources.GetObject("FindNowButton.Image"), System.Drawing.Image)
            Me.FindNowButton.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.FindNowButton.Name = "FindNowButton"
            Me.FindNowButton.Size = New System.Drawing.Size(71, 22)
            Me.FindNowButton.Text = "Fi&nd Now"
            '
            'ClearButton
            '
            Me.ClearButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
            Me.ClearButton.Image = CType(resources.GetObject("ClearButton.Image"), System.Drawing.Image)
            Me.ClearButton.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.ClearButton.Name = "ClearButton"
            Me.ClearButton.Size = New System.Drawing.Size(36, 22)
            Me.ClearButton.Text = "Cl&ear"
            '
            'PictureBox
            '
            Me.PictureBox.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
            Me.PictureBox.Location = New System.Drawing.Point(4, 1)
            Me.PictureBox.Name = "PictureBox1"
            Me.PictureBox.Size = New System.Drawing.Size(59, 47)
            Me.PictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
            Me.PictureBox.TabIndex = 1
            Me.PictureBox.TabStop = False
            '
            'imgListReports
            '
            Me.imgListReports.ImageStream = CType(resources.GetObject("imgListReports.ImageStream"), System.Windows.Forms.ImageListStreamer)
            Me.imgListReports.TransparentColor = System.Drawing.Color.Transparent
            Me.imgListReports.Images.SetKeyName(0, "SiteConnector")
            Me.imgListReports.Images.SetKeyName(1, "Check_CR")
            Me.imgListReports.Images.SetKeyName(2, "Uncheck_CR")
            Me.imgListReports.Images.SetKeyName(3, "AdminGroup")
            Me.imgListReports.Images.SetKeyName(4, "Policies")
            Me.imgListReports.Images.SetKeyName(5, "AddressList")
            Me.imgListReports.Images.SetKeyName(6, "contact")
            Me.imgListReports.Images.SetKeyName(7, "Mailbox-Enabled User_old")
            Me.imgListReports.Images.SetKeyName(8, "Mail-Enabled User_old")
            Me.imgListReports.Images.SetKeyName(9, "Mail-Enabled Group_old")
            Me.imgListReports.Images.SetKeyName(10, "Report")
            Me.imgListReports.Images.SetKeyName(11, "CReport1")
            Me.imgListReports.Images.SetKeyName(12, "CReport")
            Me.imgListReports.Images.SetKeyName(13, "Uncheck")
            Me.imgListReports.Images.SetKeyName(14, "Check")
            Me.imgListReports.Images.SetKeyName(15, "Favorites")
            Me.imgListReports.Images.SetKeyName(16, "InformationStore")
            Me.imgListReports.Images.SetKeyName(17, "PublicIS")
            Me.imgListReports.Images.SetKeyName(18, "SA")
            Me.imgListReports.Images.SetKeyName(19, "MTA")
            Me.imgListReports.Images.SetKeyName(20, "Connector")
            Me.imgListReports.Images.SetKeyName(21, "Newsfeed")
            Me.imgListReports.Images.SetKeyName(22, "Server")
            Me.imgListReports.Images.SetKeyName(23, "Site")
            Me.imgListReports.Images.SetKeyName(24, "Configuration")
            Me.imgListReports.Images.SetKeyName(25, "Mail-Enabled User")
            Me.imgListReports.Images.SetKeyName(26, "Mail-Enabled Group")
            Me.imgListReports.Images.SetKeyName(27, "Contact")
            Me.imgListReports.Images.SetKeyName(28, "Mailbox-Enabled User")
            Me.imgListReports.Images.SetKeyName(29, "Public Folder")
            Me.imgListReports.Images.SetKeyName(30, "Servers")
            Me.imgListReports.Images.SetKeyName(31, "Connections")
            Me.imgListReports.Images.SetKeyName(32, "CR")
            Me.imgListReports.Images.SetKeyName(33, "DL")
            Me.imgListReports.Images.SetKeyName(34, "MB")
            Me.imgListReports.Images.SetKeyName(35, "Organization")
            Me.imgListReports.Images.SetKeyName(36, "Protocols")
            Me.imgListReports.Images.SetKeyName(37, "Recipients")
            Me.imgListReports.Images.SetKeyName(38, "computer")
            Me.imgListReports.Images.SetKeyName(39, "user")
            Me.imgListReports.Images.SetKeyName(40, "group")
            Me.imgListReports.Images.SetKeyName(41, "foreignsecurityprincipal")
            '
            'NoDataLabel
            '
            Me.NoDataLabel.BackColor = System.Drawing.SystemColors.Window
            Me.NoDataLabel.Location = New System.Drawing.Point(158, 113)
            Me.NoDataLabel.Name = "NoDataLabel"
            Me.NoDataLabel.Size = New System.Drawing.Size(162, 18)
            Me.NoDataLabel.TabIndex = 14
            Me.NoDataLabel.Text = "There are no objects to select."
            Me.NoDataLabel.Visible = False
            '
            'RecipientPickerDialog
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(507, 337)
            Me.Controls.Add(Me.DescriptionPanel)
            Me.Controls.Add(Me.ButtonLayoutPanel)
            Me.Controls.Add(Me.StatusStrip)
            Me.Controls.Add(Me.RecipientsListView)
            Me.Controls.Add(Me.NoDataLabel)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "RecipientPickerDialog"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Recipient Picker"
            Me.ButtonLayoutPanel.ResumeLayout(False)
            Me.StatusStrip.ResumeLayout(False)
            Me.StatusStrip.PerformLayout()
            Me.DescriptionPanel.ResumeLayout(False)
            Me.DescriptionPanel.PerformLayout()
            Me.ToolStrip.ResumeLayout(False)
            Me.ToolStrip.PerformLayout()
            CType(Me.PictureBox, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
        Friend WithEvents RecipientsListView As System.Windows.Forms.ListView
        Friend WithEvents ProgressLabel As System.Windows.Forms.ToolStripStatusLabel
        Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
        Friend WithEvents SelectedObjectLabel As System.Windows.Forms.ToolStripStatusLabel
        Friend WithEvents ButtonLayoutPanel As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents OkButton As System.Windows.Forms.Button
        Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
        Friend WithEvents ProgressBar As System.Windows.Forms.ToolStripProgressBar
        Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
        Friend WithEvents DescriptionPanel As System.Windows.Forms.Panel
        Friend WithEvents PictureBox As System.Windows.Forms.PictureBox
        Public WithEvents imgListReports As System.Windows.Forms.ImageList
        Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
        Friend WithEvents SearchLabel As System.Windows.Forms.ToolStripLabel
        Friend WithEvents SearchTextBox As System.Windows.Forms.ToolStripTextBox
        Friend WithEvents FindNowButton As System.Windows.Forms.ToolStripButton
        Friend WithEvents ClearButton As System.Windows.Forms.ToolStripButton
        Friend WithEvents GroupBox As System.Windows.Forms.GroupBox
        Friend WithEvents NoDataLabel As System.Windows.Forms.Label
    End Class
End Namespace
