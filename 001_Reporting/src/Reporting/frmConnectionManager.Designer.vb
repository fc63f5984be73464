Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConnectionManager
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConnectionManager))
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("AD Configuration", 8, 8)
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Azure AD Configuration", 7, 7)
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("E-Mail Settings", 1, 1)
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Profile Manager", 4, 4)
        Me.fraDescriptionBanner = New System.Windows.Forms.Panel
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.lblDescription = New System.Windows.Forms.Label
        Me.fraBottom = New System.Windows.Forms.Panel
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdConnect = New System.Windows.Forms.Button
        Me.ImgListTools = New System.Windows.Forms.ImageList(Me.components)
        Me.TvwADReportConfiguration = New System.Windows.Forms.TreeView
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ReportPanel = New System.Windows.Forms.Panel
        Me.ADReportPanel = New System.Windows.Forms.Panel
        Me.ADServerButtonPanel = New System.Windows.Forms.Panel
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.cmdADDServer = New System.Windows.Forms.ToolStripButton
        Me.Sep1 = New System.Windows.Forms.ToolStripSeparator
        Me.cmdEditServer = New System.Windows.Forms.ToolStripButton
        Me.Sep2 = New System.Windows.Forms.ToolStripSeparator
        Me.cmdDeleteServer = New System.Windows.Forms.ToolStripButton
        Me.Sep3 = New System.Windows.Forms.ToolStripSeparator
        Me.cmdServerProperties = New System.Windows.Forms.ToolStripButton
        Me.dgvConnectionManager = New System.Windows.Forms.DataGridView
        Me.AzureADReportPanel = New System.Windows.Forms.Panel
        Me.AzureServerPanel = New System.Windows.Forms.Panel
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip
        Me.cmdAzureAddServer = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.cmdAzureEditServer = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.cmdAzureDeleteServer = New System.Windows.Forms.ToolStripButton
        Me.AzuredgvConnectionManager = New System.Windows.Forms.DataGridView
        Me.ManagePasswordPanel = New System.Windows.Forms.Panel
        Me.ContainerToolStrip = New System.Windows.Forms.ToolStrip
        Me.AddProfileButton = New System.Windows.Forms.ToolStripButton
        Me.RemoveProfileButton = New System.Windows.Forms.ToolStripButton
        Me.lvwProfiles = New System.Windows.Forms.ListView
        Me.EmailSettingsPanel = New System.Windows.Forms.Panel
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.ExampleLabel = New System.Windows.Forms.Label
        Me.FromAddressValue = New System.Windows.Forms.TextBox
        Me.SMTPValue = New System.Windows.Forms.TextBox
        Me.FromAddressLabel = New System.Windows.Forms.Label
        Me.SMTPLabel = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ShowBaloonTooltip = New System.Windows.Forms.ToolTip(Me.components)
        Me.fraDescriptionBanner.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraBottom.SuspendLayout()
        Me.ReportPanel.SuspendLayout()
        Me.ADReportPanel.SuspendLayout()
        Me.ADServerButtonPanel.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.dgvConnectionManager, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.AzureADReportPanel.SuspendLayout()
        Me.AzureServerPanel.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        CType(Me.AzuredgvConnectionManager, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ManagePasswordPanel.SuspendLayout()
        Me.ContainerToolStrip.SuspendLayout()
        Me.EmailSettingsPanel.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraDescriptionBanner
        '
        Me.fraDescriptionBanner.BackColor = System.Drawing.Color.White
        Me.fraDescriptionBanner.Controls.Add(Me.PictureBox2)
        Me.fraDescriptionBanner.Controls.Add(Me.lblDescription)
        Me.fraDescriptionBanner.Dock = System.Windows.Forms.DockStyle.Top
        Me.fraDescriptionBanner.Location = New System.Drawing.Point(0, 0)
        Me.fraDescriptionBanner.Name = "fraDescriptionBanner"
        Me.fraDescriptionBanner.Size = New System.Drawing.Size(640, 54)
        Me.fraDescriptionBanner.TabIndex = 1
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(5, 3)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(40, 45)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox2.TabIndex = 27
        Me.PictureBox2.TabStop = False
        '
        'lblDescription
        '
        Me.lblDescription.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.Location = New System.Drawing.Point(51, 9)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(575, 39)
        Me.lblDescription.TabIndex = 1
        Me.lblDescription.Text = resources.GetString("lblDescription.Text")
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'fraBottom
        '
        Me.fraBottom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.fraBottom.Controls.Add(Me.cmdClose)
        Me.fraBottom.Controls.Add(Me.cmdConnect)
        Me.fraBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.fraBottom.Location = New System.Drawing.Point(0, 391)
        Me.fraBottom.Name = "fraBottom"
        Me.fraBottom.Size = New System.Drawing.Size(640, 42)
        Me.fraBottom.TabIndex = 2
        '
        'cmdClose
        '
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(550, 10)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 1
        Me.cmdClose.Text = "C&lose"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdConnect
        '
        Me.cmdConnect.Location = New System.Drawing.Point(469, 10)
        Me.cmdConnect.Name = "cmdConnect"
        Me.cmdConnect.Size = New System.Drawing.Size(75, 23)
        Me.cmdConnect.TabIndex = 0
        Me.cmdConnect.Text = "&Connect"
        Me.cmdConnect.UseVisualStyleBackColor = True
        '
        'ImgListTools
        '
        Me.ImgListTools.ImageStream = CType(resources.GetObject("ImgListTools.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgListTools.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ImgListTools.Images.SetKeyName(0, "Properties")
        Me.ImgListTools.Images.SetKeyName(1, "Edit Server")
        Me.ImgListTools.Images.SetKeyName(2, "New Server")
        Me.ImgListTools.Images.SetKeyName(3, "Delete Server")
        Me.ImgListTools.Images.SetKeyName(4, "NewServer")
        Me.ImgListTools.Images.SetKeyName(5, "DeleteServer")
        Me.ImgListTools.Images.SetKeyName(6, "EditServer")
        Me.ImgListTools.Images.SetKeyName(7, "Customize")
        Me.ImgListTools.Images.SetKeyName(8, "")
        Me.ImgListTools.Images.SetKeyName(9, "Active_Directory_png16.png")
        Me.ImgListTools.Images.SetKeyName(10, "Azure_AD16.png")
        '
        'TvwADReportConfiguration
        '
        Me.TvwADReportConfiguration.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TvwADReportConfiguration.Dock = System.Windows.Forms.DockStyle.Left
        Me.TvwADReportConfiguration.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TvwADReportConfiguration.FullRowSelect = True
        Me.TvwADReportConfiguration.HideSelection = False
        Me.TvwADReportConfiguration.ImageIndex = 0
        Me.TvwADReportConfiguration.ImageList = Me.ImageList1
        Me.TvwADReportConfiguration.Indent = 10
        Me.TvwADReportConfiguration.ItemHeight = 32
        Me.TvwADReportConfiguration.Location = New System.Drawing.Point(0, 0)
        Me.TvwADReportConfiguration.Name = "TvwADReportConfiguration"
        TreeNode1.ImageIndex = 8
        TreeNode1.Name = "ADReport"
        TreeNode1.SelectedImageIndex = 8
        TreeNode1.Tag = "ADReport"
        TreeNode1.Text = "AD Configuration"
        TreeNode2.ImageIndex = 7
        TreeNode2.Name = "AzureADReport"
        TreeNode2.SelectedImageIndex = 7
        TreeNode2.Tag = "AzureADReport"
        TreeNode2.Text = "Azure AD Configuration"
        TreeNode3.ImageIndex = 1
        TreeNode3.Name = "EMailSettings"
        TreeNode3.SelectedImageIndex = 1
        TreeNode3.Tag = "EMailSettings"
        TreeNode3.Text = "E-Mail Settings"
        TreeNode4.ImageIndex = 4
        TreeNode4.Name = "ProfileManager"
        TreeNode4.SelectedImageIndex = 4
        TreeNode4.Tag = "ProfileManager"
        TreeNode4.Text = "Profile Manager"
        Me.TvwADReportConfiguration.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3, TreeNode4})
        Me.TvwADReportConfiguration.SelectedImageIndex = 0
        Me.TvwADReportConfiguration.ShowLines = False
        Me.TvwADReportConfiguration.ShowNodeToolTips = True
        Me.TvwADReportConfiguration.ShowPlusMinus = False
        Me.TvwADReportConfiguration.ShowRootLines = False
        Me.TvwADReportConfiguration.Size = New System.Drawing.Size(163, 337)
        Me.TvwADReportConfiguration.TabIndex = 0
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
        Me.ImageList1.Images.SetKeyName(7, "Azure_AD16.png")
        Me.ImageList1.Images.SetKeyName(8, "Active_Directory_png16.png")
        '
        'ReportPanel
        '
        Me.ReportPanel.Controls.Add(Me.ADReportPanel)
        Me.ReportPanel.Controls.Add(Me.AzureADReportPanel)
        Me.ReportPanel.Controls.Add(Me.ManagePasswordPanel)
        Me.ReportPanel.Controls.Add(Me.EmailSettingsPanel)
        Me.ReportPanel.Dock = System.Windows.Forms.DockStyle.Right
        Me.ReportPanel.Location = New System.Drawing.Point(162, 0)
        Me.ReportPanel.Name = "ReportPanel"
        Me.ReportPanel.Size = New System.Drawing.Size(478, 337)
        Me.ReportPanel.TabIndex = 2
        '
        'ADReportPanel
        '
        Me.ADReportPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ADReportPanel.Controls.Add(Me.ADServerButtonPanel)
        Me.ADReportPanel.Controls.Add(Me.dgvConnectionManager)
        Me.ADReportPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ADReportPanel.Location = New System.Drawing.Point(0, 0)
        Me.ADReportPanel.Name = "ADReportPanel"
        Me.ADReportPanel.Size = New System.Drawing.Size(478, 337)
        Me.ADReportPanel.TabIndex = 0
        '
        'ADServerButtonPanel
        '
        Me.ADServerButtonPanel.Controls.Add(Me.ToolStrip1)
        Me.ADServerButtonPanel.Location = New System.Drawing.Point(7, 3)
        Me.ADServerButtonPanel.Name = "ADServerButtonPanel"
        Me.ADServerButtonPanel.Size = New System.Drawing.Size(466, 25)
        Me.ADServerButtonPanel.TabIndex = 5
        '
        'ToolStrip1
        '
        Me.ToolStrip1.AutoSize = False
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdADDServer, Me.Sep1, Me.cmdEditServer, Me.Sep2, Me.cmdDeleteServer, Me.Sep3, Me.cmdServerProperties})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(466, 25)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.TabStop = True
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'cmdADDServer
        '
        Me.cmdADDServer.Image = CType(resources.GetObject("cmdADDServer.Image"), System.Drawing.Image)
        Me.cmdADDServer.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdADDServer.Name = "cmdADDServer"
        Me.cmdADDServer.Size = New System.Drawing.Size(49, 22)
        Me.cmdADDServer.Text = "&Add"
        Me.cmdADDServer.ToolTipText = "New Server (Ctrl+N)"
        '
        'Sep1
        '
        Me.Sep1.Name = "Sep1"
        Me.Sep1.Size = New System.Drawing.Size(6, 25)
        '
        'cmdEditServer
        '
        Me.cmdEditServer.Image = CType(resources.GetObject("cmdEditServer.Image"), System.Drawing.Image)
        Me.cmdEditServer.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdEditServer.Name = "cmdEditServer"
        Me.cmdEditServer.Size = New System.Drawing.Size(47, 22)
        Me.cmdEditServer.Text = "&Edit"
        Me.cmdEditServer.ToolTipText = "Edit Server (Ctrl+E)"
        '
        'Sep2
        '
        Me.Sep2.Name = "Sep2"
        Me.Sep2.Size = New System.Drawing.Size(6, 25)
        '
        'cmdDeleteServer
        '
        Me.cmdDeleteServer.Image = CType(resources.GetObject("cmdDeleteServer.Image"), System.Drawing.Image)
        Me.cmdDeleteServer.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdDeleteServer.Name = "cmdDeleteServer"
        Me.cmdDeleteServer.Size = New System.Drawing.Size(60, 22)
        Me.cmdDeleteServer.Text = "&Delete"
        Me.cmdDeleteServer.ToolTipText = "Delete Server (Ctrl+D)"
        '
        'Sep3
        '
        Me.Sep3.Name = "Sep3"
        Me.Sep3.Size = New System.Drawing.Size(6, 25)
        '
        'cmdServerProperties
        '
        Me.cmdServerProperties.Image = CType(resources.GetObject("cmdServerProperties.Image"), System.Drawing.Image)
        Me.cmdServerProperties.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdServerProperties.Name = "cmdServerProperties"
        Me.cmdServerProperties.Size = New System.Drawing.Size(80, 22)
        Me.cmdServerProperties.Text = "&Properties"
        Me.cmdServerProperties.ToolTipText = "Properties (Ctrl+R)"
        '
        'dgvConnectionManager
        '
        Me.dgvConnectionManager.AllowUserToAddRows = False
        Me.dgvConnectionManager.AllowUserToDeleteRows = False
        Me.dgvConnectionManager.AllowUserToResizeColumns = False
        Me.dgvConnectionManager.AllowUserToResizeRows = False
        Me.dgvConnectionManager.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.ColumnHeader
        Me.dgvConnectionManager.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvConnectionManager.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvConnectionManager.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvConnectionManager.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvConnectionManager.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgvConnectionManager.GridColor = System.Drawing.SystemColors.Window
        Me.dgvConnectionManager.Location = New System.Drawing.Point(3, 31)
        Me.dgvConnectionManager.MultiSelect = False
        Me.dgvConnectionManager.Name = "dgvConnectionManager"
        Me.dgvConnectionManager.ReadOnly = True
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvConnectionManager.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.dgvConnectionManager.RowHeadersVisible = False
        Me.dgvConnectionManager.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvConnectionManager.Size = New System.Drawing.Size(470, 299)
        Me.dgvConnectionManager.TabIndex = 4
        '
        'AzureADReportPanel
        '
        Me.AzureADReportPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AzureADReportPanel.Controls.Add(Me.AzureServerPanel)
        Me.AzureADReportPanel.Controls.Add(Me.AzuredgvConnectionManager)
        Me.AzureADReportPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AzureADReportPanel.Location = New System.Drawing.Point(0, 0)
        Me.AzureADReportPanel.Name = "AzureADReportPanel"
        Me.AzureADReportPanel.Size = New System.Drawing.Size(478, 337)
        Me.AzureADReportPanel.TabIndex = 6
        '
        'AzureServerPanel
        '
        Me.AzureServerPanel.Controls.Add(Me.ToolStrip2)
        Me.AzureServerPanel.Location = New System.Drawing.Point(7, 3)
        Me.AzureServerPanel.Name = "AzureServerPanel"
        Me.AzureServerPanel.Size = New System.Drawing.Size(466, 25)
        Me.AzureServerPanel.TabIndex = 5
        '
        'ToolStrip2
        '
        Me.ToolStrip2.AutoSize = False
        Me.ToolStrip2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdAzureAddServer, Me.ToolStripSeparator1, Me.cmdAzureEditServer, Me.ToolStripSeparator2, Me.cmdAzureDeleteServer})
        Me.ToolStrip2.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolStrip2.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(466, 25)
        Me.ToolStrip2.TabIndex = 1
        Me.ToolStrip2.TabStop = True
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'cmdAzureAddServer
        '
        Me.cmdAzureAddServer.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdAzureAddServer.Name = "cmdAzureAddServer"
        Me.cmdAzureAddServer.Size = New System.Drawing.Size(33, 22)
        Me.cmdAzureAddServer.Text = "&Add"
        Me.cmdAzureAddServer.ToolTipText = "New Server (Ctrl+N)"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'cmdAzureEditServer
        '
        Me.cmdAzureEditServer.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdAzureEditServer.Name = "cmdAzureEditServer"
        Me.cmdAzureEditServer.Size = New System.Drawing.Size(31, 22)
        Me.cmdAzureEditServer.Text = "&Edit"
        Me.cmdAzureEditServer.ToolTipText = "Edit Server (Ctrl+E)"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'cmdAzureDeleteServer
        '
        Me.cmdAzureDeleteServer.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdAzureDeleteServer.Name = "cmdAzureDeleteServer"
        Me.cmdAzureDeleteServer.Size = New System.Drawing.Size(44, 22)
        Me.cmdAzureDeleteServer.Text = "&Delete"
        Me.cmdAzureDeleteServer.ToolTipText = "Delete Server (Ctrl+D)"
        '
        'AzuredgvConnectionManager
        '
        Me.AzuredgvConnectionManager.AllowUserToAddRows = False
        Me.AzuredgvConnectionManager.AllowUserToDeleteRows = False
        Me.AzuredgvConnectionManager.AllowUserToResizeColumns = False
        Me.AzuredgvConnectionManager.AllowUserToResizeRows = False
        Me.AzuredgvConnectionManager.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.ColumnHeader
        Me.AzuredgvConnectionManager.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.AzuredgvConnectionManager.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.AzuredgvConnectionManager.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.AzuredgvConnectionManager.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.AzuredgvConnectionManager.DefaultCellStyle = DataGridViewCellStyle5
        Me.AzuredgvConnectionManager.GridColor = System.Drawing.SystemColors.Window
        Me.AzuredgvConnectionManager.Location = New System.Drawing.Point(3, 31)
        Me.AzuredgvConnectionManager.MultiSelect = False
        Me.AzuredgvConnectionManager.Name = "AzuredgvConnectionManager"
        Me.AzuredgvConnectionManager.ReadOnly = True
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.AzuredgvConnectionManager.RowHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.AzuredgvConnectionManager.RowHeadersVisible = False
        Me.AzuredgvConnectionManager.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.AzuredgvConnectionManager.Size = New System.Drawing.Size(470, 299)
        Me.AzuredgvConnectionManager.TabIndex = 4
        '
        'ManagePasswordPanel
        '
        Me.ManagePasswordPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ManagePasswordPanel.Controls.Add(Me.ContainerToolStrip)
        Me.ManagePasswordPanel.Controls.Add(Me.lvwProfiles)
        Me.ManagePasswordPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ManagePasswordPanel.Location = New System.Drawing.Point(0, 0)
        Me.ManagePasswordPanel.Name = "ManagePasswordPanel"
        Me.ManagePasswordPanel.Size = New System.Drawing.Size(478, 337)
        Me.ManagePasswordPanel.TabIndex = 9
        '
        'ContainerToolStrip
        '
        Me.ContainerToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ContainerToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddProfileButton, Me.RemoveProfileButton})
        Me.ContainerToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ContainerToolStrip.Name = "ContainerToolStrip"
        Me.ContainerToolStrip.Size = New System.Drawing.Size(476, 25)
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
        Me.RemoveProfileButton.Size = New System.Drawing.Size(70, 22)
        Me.RemoveProfileButton.Text = "Re&move"
        '
        'lvwProfiles
        '
        Me.lvwProfiles.Location = New System.Drawing.Point(4, 32)
        Me.lvwProfiles.Name = "lvwProfiles"
        Me.lvwProfiles.Size = New System.Drawing.Size(469, 298)
        Me.lvwProfiles.TabIndex = 4
        Me.lvwProfiles.UseCompatibleStateImageBehavior = False
        '
        'EmailSettingsPanel
        '
        Me.EmailSettingsPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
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
        Me.EmailSettingsPanel.Size = New System.Drawing.Size(478, 337)
        Me.EmailSettingsPanel.TabIndex = 7
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(23, 127)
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
        Me.Label1.Location = New System.Drawing.Point(23, 53)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(374, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "SMTP server is the server used for sending e-mail. Enter a valid SMTP server"
        '
        'ExampleLabel
        '
        Me.ExampleLabel.AutoSize = True
        Me.ExampleLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExampleLabel.Location = New System.Drawing.Point(109, 193)
        Me.ExampleLabel.Name = "ExampleLabel"
        Me.ExampleLabel.Size = New System.Drawing.Size(150, 13)
        Me.ExampleLabel.TabIndex = 5
        Me.ExampleLabel.Text = "e.g., someone@example.com"
        '
        'FromAddressValue
        '
        Me.FromAddressValue.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FromAddressValue.Location = New System.Drawing.Point(112, 164)
        Me.FromAddressValue.Name = "FromAddressValue"
        Me.FromAddressValue.Size = New System.Drawing.Size(245, 21)
        Me.FromAddressValue.TabIndex = 4
        '
        'SMTPValue
        '
        Me.SMTPValue.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SMTPValue.Location = New System.Drawing.Point(112, 78)
        Me.SMTPValue.Name = "SMTPValue"
        Me.SMTPValue.Size = New System.Drawing.Size(245, 21)
        Me.SMTPValue.TabIndex = 1
        '
        'FromAddressLabel
        '
        Me.FromAddressLabel.AutoSize = True
        Me.FromAddressLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FromAddressLabel.Location = New System.Drawing.Point(32, 165)
        Me.FromAddressLabel.Name = "FromAddressLabel"
        Me.FromAddressLabel.Size = New System.Drawing.Size(77, 13)
        Me.FromAddressLabel.TabIndex = 3
        Me.FromAddressLabel.Text = "&From Address:"
        '
        'SMTPLabel
        '
        Me.SMTPLabel.AutoSize = True
        Me.SMTPLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SMTPLabel.Location = New System.Drawing.Point(32, 81)
        Me.SMTPLabel.Name = "SMTPLabel"
        Me.SMTPLabel.Size = New System.Drawing.Size(72, 13)
        Me.SMTPLabel.TabIndex = 0
        Me.SMTPLabel.Text = "S&MTP Server:"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.TvwADReportConfiguration)
        Me.Panel1.Controls.Add(Me.ReportPanel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 54)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(640, 337)
        Me.Panel1.TabIndex = 5
        '
        'frmConnectionManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(640, 433)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.fraBottom)
        Me.Controls.Add(Me.fraDescriptionBanner)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConnectionManager"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configuration Settings"
        Me.fraDescriptionBanner.ResumeLayout(False)
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraBottom.ResumeLayout(False)
        Me.ReportPanel.ResumeLayout(False)
        Me.ADReportPanel.ResumeLayout(False)
        Me.ADServerButtonPanel.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.dgvConnectionManager, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AzureADReportPanel.ResumeLayout(False)
        Me.AzureServerPanel.ResumeLayout(False)
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        CType(Me.AzuredgvConnectionManager, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ManagePasswordPanel.ResumeLayout(False)
        Me.ManagePasswordPanel.PerformLayout()
        Me.ContainerToolStrip.ResumeLayout(False)
        Me.ContainerToolStrip.PerformLayout()
        Me.EmailSettingsPanel.ResumeLayout(False)
        Me.EmailSettingsPanel.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fraDescriptionBanner As System.Windows.Forms.Panel
    Friend WithEvents fraBottom As System.Windows.Forms.Panel
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdConnect As System.Windows.Forms.Button
    Public WithEvents ImgListTools As System.Windows.Forms.ImageList
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents TvwADReportConfiguration As System.Windows.Forms.TreeView
    Friend WithEvents ReportPanel As System.Windows.Forms.Panel
    Friend WithEvents ADReportPanel As System.Windows.Forms.Panel
    Friend WithEvents ADServerButtonPanel As System.Windows.Forms.Panel
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents cmdADDServer As System.Windows.Forms.ToolStripButton
    Friend WithEvents Sep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdEditServer As System.Windows.Forms.ToolStripButton
    Friend WithEvents Sep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdDeleteServer As System.Windows.Forms.ToolStripButton
    Friend WithEvents Sep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdServerProperties As System.Windows.Forms.ToolStripButton
    Friend WithEvents dgvConnectionManager As System.Windows.Forms.DataGridView
    Friend WithEvents AzureADReportPanel As System.Windows.Forms.Panel
    Friend WithEvents AzureServerPanel As System.Windows.Forms.Panel
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents cmdAzureAddServer As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdAzureEditServer As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdAzureDeleteServer As System.Windows.Forms.ToolStripButton
    Friend WithEvents AzuredgvConnectionManager As System.Windows.Forms.DataGridView
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents EmailSettingsPanel As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ExampleLabel As System.Windows.Forms.Label
    Friend WithEvents FromAddressValue As System.Windows.Forms.TextBox
    Friend WithEvents SMTPValue As System.Windows.Forms.TextBox
    Friend WithEvents FromAddressLabel As System.Windows.Forms.Label
    Friend WithEvents SMTPLabel As System.Windows.Forms.Label
    Friend WithEvents ManagePasswordPanel As System.Windows.Forms.Panel
    Friend WithEvents ContainerToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents AddProfileButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RemoveProfileButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents lvwProfiles As System.Windows.Forms.ListView
    Friend WithEvents ShowBaloonTooltip As System.Windows.Forms.ToolTip
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
End Class
End Namespace
