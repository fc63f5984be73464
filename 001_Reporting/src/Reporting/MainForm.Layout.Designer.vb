Namespace Reporting
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me._components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
		Dim ListofUsers As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List of Users", 0, 0)
		Dim DisabledAccounts As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Disabled Accounts", 0, 0)
		Dim ListofExternalUsers As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List of External Users", 0, 0)
		Dim ListofUsersWithAdminRoles As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List of Users with Admin Roles", 0, 0)
		Dim RecentlyCreatedUsers As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Recently Created Users", 0, 0)
		Dim RecentlyDeletedUsers As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Recently Deleted Users", 0, 0)
		Dim RecentUserLogon As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Recent User Logon", 0, 0)
		Dim RecentPasswordChanges As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Recent Password Changes", 0, 0)
		Dim Users_Whose_Password_Never_Expire As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Users whose password never expire", 0, 0)
		Dim UserPermissions As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("User Permissions", 0, 0)
		Dim AzureUsers As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Azure AD Users", New System.Windows.Forms.TreeNode() {ListofUsers, DisabledAccounts, ListofExternalUsers, ListofUsersWithAdminRoles, RecentlyCreatedUsers, RecentlyDeletedUsers, RecentUserLogon, RecentPasswordChanges, Users_Whose_Password_Never_Expire, UserPermissions})
		Dim ListofGroups As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List of Groups", 1, 1)
		Dim RecentlyCreatedGroups As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Recently Created Groups", 1, 1)
		Dim Group_that_have_no_members As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Group that have no members", 1, 1)
		Dim Group_that_are_not_a_member_of_anyother_group As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Group that are not a member of any other group", 1, 1)
		Dim ListofDistributionGroups As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List of Distribution Groups", 1, 1)
		Dim ListofSecurityGroups As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List of Security Groups", 1, 1)
		Dim ListofOfficeGroups As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List of Office 365 Groups", 1, 1)
		Dim AzureGroups As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Azure AD Groups", New System.Windows.Forms.TreeNode() {ListofGroups, RecentlyCreatedGroups, Group_that_have_no_members, Group_that_are_not_a_member_of_anyother_group, ListofDistributionGroups, ListofSecurityGroups, ListofOfficeGroups})
		Dim ListofContacts As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List of Contacts", 2, 2)
		Dim AzureContacts As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Azure AD Contacts", 2, 2, New System.Windows.Forms.TreeNode() {ListofContacts})
		Dim ListofDomains As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List of domains", 4, 4)
		Dim DomainSummary As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Domain Summary", 4, 4)
		Dim AzureDomains As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Azure AD Domains", 4, 4, New System.Windows.Forms.TreeNode() {ListofDomains, DomainSummary})
		Dim ListofRoles As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List of Roles", 6, 6)
		Dim ListofUsersandtheirRoles As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("List of Users and their Roles", 6, 6)
		Dim AzureRoles As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Azure AD Roles", 6, 6, New System.Windows.Forms.TreeNode() {ListofRoles, ListofUsersandtheirRoles})
		Dim CompanyInformations As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Company Information", 8, 8)
		Dim PartnerInformation As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Partner Information", 8, 8)
		Dim TenantInformation As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Tenant Information", 8, 8, New System.Windows.Forms.TreeNode() {CompanyInformations, PartnerInformation})
		Dim AuditLog As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Audit Log", 7, 7)
		Dim ADSummaryReports As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("AD Summary Reports     ")
		Dim QuickReports As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Quick Reports     ")
		Dim TerminalServices As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Terminal Services Reports")
		Dim PermissionReports As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Permissions Reports         ")
		Dim CompareReports As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Compare Reports")
		Dim ObjectReportsNode As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Object Reports    ")
		Dim InsightReportsNode As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Insight Reports     ")
		Dim ForestReportsNode As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Forest Reports    ")
		Dim BuiltinObjectReports As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Built-in Object Reports           ")
		Dim BuiltinSecurityReports As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Built-in Security Reports          ")
		Dim BuiltinReports As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Built-in Reports", New System.Windows.Forms.TreeNode() {BuiltinObjectReports, BuiltinSecurityReports})
		Dim CustomReports As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Custom Reports")
		Dim Customqueries As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Custom LDAP Queries")
		Dim CustomNode As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Custom Reports    ", New System.Windows.Forms.TreeNode() {CustomReports, Customqueries})
		Dim Newsearch As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("New search")
		Dim Savedsearch As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Saved search")
		Dim Accounts As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Accounts")
		Dim PowerSearchNode As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Power Search", New System.Windows.Forms.TreeNode() {Newsearch, Savedsearch, Accounts})
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me._components)
		Me.ImgToolBar = New System.Windows.Forms.ImageList(Me._components)
		Me.img16by16_org = New System.Windows.Forms.ImageList(Me._components)
		Me.img16by16 = New System.Windows.Forms.ImageList(Me._components)
		Me.ContextHelp = New System.Windows.Forms.HelpProvider()
		Me.mnuContextMenuGrid = New System.Windows.Forms.ContextMenuStrip(Me._components)
		Me.PopupGridNewWindowItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.PopupGridSeparator1 = New System.Windows.Forms.ToolStripSeparator()
		Me.PopupGridInsightDetailsItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.PopupGridInsightOptionsItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.PopupGridSeparator2 = New System.Windows.Forms.ToolStripSeparator()
		Me.PopupGridRefreshItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.PopupGridSeparator3 = New System.Windows.Forms.ToolStripSeparator()
		Me.PopupGridPreviewItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ReportsMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.ViewMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.ViewSeparator = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolsMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuContextMenuTreeView = New System.Windows.Forms.ContextMenuStrip(Me._components)
		Me.PopupGridExtraItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.PopupGridSeparator4 = New System.Windows.Forms.ToolStripSeparator()
		Me.PopupNewWindowItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.tbrMain = New System.Windows.Forms.ToolStrip()
		Me.RunButton = New System.Windows.Forms.ToolStripButton()
		Me.RunSeparator = New System.Windows.Forms.ToolStripSeparator()
		Me.StopButton = New System.Windows.Forms.ToolStripButton()
		Me.QuitSeparator = New System.Windows.Forms.ToolStripSeparator()
		Me.powerexport = New System.Windows.Forms.ToolStripDropDownButton()
		Me.ShowGridMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ZoomMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.PageSetupMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.PrintSetupMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.PrintPreviewMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.LayoutMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ExportPdfMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ExportExcelMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ImportMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.ReportOptionsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.UserMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.LogMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.DebugMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.WindowMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.StatusMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.HistoryMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.FavoritesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.NotificationsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ConfigMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ThemeMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ReportMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.tbrSep8 = New System.Windows.Forms.ToolStripSeparator()
		Me.ScheduledTasks = New System.Windows.Forms.ToolStripMenuItem()
		Me.StopSeparator = New System.Windows.Forms.ToolStripSeparator()
		Me.newreport = New System.Windows.Forms.ToolStripDropDownButton()
		Me.objectreports = New System.Windows.Forms.ToolStripMenuItem()
		Me.TreeMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.CloseMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.ManageMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.forestreports = New System.Windows.Forms.ToolStripMenuItem()
		Me.permissionsreports = New System.Windows.Forms.ToolStripMenuItem()
		Me.customreportsmanager = New System.Windows.Forms.ToolStripMenuItem()
		Me.ScheduleMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.ReportsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.insightreports = New System.Windows.Forms.ToolStripMenuItem()
		Me.DaosMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ViewMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ExportMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.PrintMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.PreviewMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.FileSeparator = New System.Windows.Forms.ToolStripSeparator()
		Me.SaveMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.OpenMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.CloseMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.CloseSeparator = New System.Windows.Forms.ToolStripSeparator()
		Me.Quickreport = New System.Windows.Forms.ToolStripButton()
		Me.ToolbarSeparatorTwo = New System.Windows.Forms.ToolStripSeparator()
		Me.builtinreport = New System.Windows.Forms.ToolStripDropDownButton()
		Me.RefreshMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.FilterMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolbarSeparatorThree = New System.Windows.Forms.ToolStripSeparator()
		Me.customreportsmanagerbig = New System.Windows.Forms.ToolStripDropDownButton()
		Me.ScheduleMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.EmailMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolbarSeparatorFour = New System.Windows.Forms.ToolStripSeparator()
		Me.Powersearch = New System.Windows.Forms.ToolStripDropDownButton()
		Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
		Me.HelpMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.HelpSeparator = New System.Windows.Forms.ToolStripSeparator()
		Me.AboutMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.TerminalService = New System.Windows.Forms.ToolStripButton()
		Me.TerminalSeparator = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolsSeparator = New System.Windows.Forms.ToolStripSeparator()
		Me.ExitButton = New System.Windows.Forms.ToolStripButton()
		Me.MainMenu1 = New System.Windows.Forms.MenuStrip()
		Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuFileNewReport = New System.Windows.Forms.ToolStripMenuItem()
		Me.ForestMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.NewMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.OpenMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuFileNewForestReport = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuFileNewPermissionsReport = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuFileNewCustomReportsManager = New System.Windows.Forms.ToolStripMenuItem()
		Me.ImportMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.SettingsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuFileNewInsightReport = New System.Windows.Forms.ToolStripMenuItem()
		Me.CopyMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.DeleteMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.WindowMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.NewPowersearchMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ExportMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.RefreshSeparator = New System.Windows.Forms.ToolStripSeparator()
		Me.ServerMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.LogMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.QuitMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuFileSep1 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuFileNewWindow = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuFileSep2 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuFileConnectAs = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuFileSep4 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuFileExport = New System.Windows.Forms.ToolStripMenuItem()
		Me.PasteMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuFileSep5 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuFilePreview = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuFileSep6 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuFileExit = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuView = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuViewRefreshData = New System.Windows.Forms.ToolStripMenuItem()
		Me.ExitMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuActionPane = New System.Windows.Forms.ToolStripMenuItem()
		Me.WindowMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuToolsPowerExport = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuPowerExportObjectReports = New System.Windows.Forms.ToolStripMenuItem()
		Me.CustomReportsItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.SaveMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.PrintMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuPowerExportForestReports = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuPowerExportPermissionsReports = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuPowerExportCustom = New System.Windows.Forms.ToolStripMenuItem()
		Me.ExportCustomReportsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.RefreshMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.RedoMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.HelpMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
		Me.ReportTypeMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuPowerExportSep1 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuPowerExportScheduledTasks = New System.Windows.Forms.ToolStripMenuItem()
		Me.UndoMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.AboutMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuWindow = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuWindowTileHoriz = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuWindowTileVert = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuWindowCascade = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuWindowArrange = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuHelpContents = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuHelpSep1 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuHelpTips = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuHelpSep2 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuHelpReadMe = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuHelpSep3 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
		Me.HoverMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.sbrMain = New System.Windows.Forms.StatusStrip()
		Me.custom = New System.Windows.Forms.ToolStripStatusLabel()
		Me.msg = New System.Windows.Forms.ToolStripStatusLabel()
		Me.ReportToolBar = New System.Windows.Forms.ToolStrip()
		Me.ReportToolBarSeparator = New System.Windows.Forms.ToolStripSeparator()
		Me.ActionToolbarButton = New System.Windows.Forms.ToolStripButton()
		Me.ActionSeparator = New System.Windows.Forms.ToolStripSeparator()
		Me.fraActionPane = New System.Windows.Forms.Panel()
		Me.pbDown = New System.Windows.Forms.PictureBox()
		Me.UpPictureBox = New System.Windows.Forms.PictureBox()
		Me.AzurefraStandardAction = New System.Windows.Forms.Panel()
		Me.AzureTvwActionStandard = New System.Windows.Forms.TreeView()
		Me.AzureImageList = New System.Windows.Forms.ImageList(Me._components)
		Me.ActionButton2 = New System.Windows.Forms.Button()
		Me.ActionPictureBox = New System.Windows.Forms.PictureBox()
		Me.fraStandardAction = New System.Windows.Forms.Panel()
		Me.TvwActionStandard = New System.Windows.Forms.TreeView()
		Me.ActionButton = New System.Windows.Forms.Button()
		Me.PreviewPictureBox = New System.Windows.Forms.PictureBox()
		Me.CollapsePictureBox = New System.Windows.Forms.PictureBox()
		Me.ThumbnailPictureBox = New System.Windows.Forms.PictureBox()
		Me.tmrAction = New System.Windows.Forms.Timer(Me._components)
		Me.ImgFilter = New System.Windows.Forms.ImageList(Me._components)
		Me.TempPanelToAvoidFlicker = New System.Windows.Forms.Panel()
		Me.HintToolTip = New System.Windows.Forms.ToolTip(Me._components)
		Me.ColorPickerDialog = New System.Windows.Forms.ColorDialog()
		Me.ReportWorker = New System.ComponentModel.BackgroundWorker()
		Me.ToolStripContextMenu = New System.Windows.Forms.ContextMenuStrip(Me._components)
		Me.pbLogo = New System.Windows.Forms.PictureBox()
		Me.mnuContextMenuGrid.SuspendLayout()
		Me.mnuContextMenuTreeView.SuspendLayout()
		Me.tbrMain.SuspendLayout()
		Me.MainMenu1.SuspendLayout()
		Me.sbrMain.SuspendLayout()
		Me.ReportToolBar.SuspendLayout()
		Me.fraActionPane.SuspendLayout()
		CType(Me.pbDown, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.UpPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.AzurefraStandardAction.SuspendLayout()
		CType(Me.ActionPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.fraStandardAction.SuspendLayout()
		CType(Me.PreviewPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.CollapsePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.ThumbnailPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.pbLogo, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'ImgToolBar
		'
		Me.ImgToolBar.ImageStream = CType(resources.GetObject("ImgToolBar.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.ImgToolBar.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.ImgToolBar.Images.SetKeyName(0, "newreport")
		Me.ImgToolBar.Images.SetKeyName(1, "customreports")
		Me.ImgToolBar.Images.SetKeyName(2, "preview")
		Me.ImgToolBar.Images.SetKeyName(3, "powerexport")
		Me.ImgToolBar.Images.SetKeyName(4, "export")
		Me.ImgToolBar.Images.SetKeyName(5, "insightreport")
		Me.ImgToolBar.Images.SetKeyName(6, "refreshdata")
		Me.ImgToolBar.Images.SetKeyName(7, "export_org")
		Me.ImgToolBar.Images.SetKeyName(8, "export_old")
		Me.ImgToolBar.Images.SetKeyName(9, "preview_old")
		Me.ImgToolBar.Images.SetKeyName(10, "print")
		Me.ImgToolBar.Images.SetKeyName(11, "help")
		Me.ImgToolBar.Images.SetKeyName(12, "builtinreport")
		Me.ImgToolBar.Images.SetKeyName(13, "powerexport_new")
		Me.ImgToolBar.Images.SetKeyName(14, "Quickreport")
		Me.ImgToolBar.Images.SetKeyName(15, "TerminalService")
		'
		'img16by16_org
		'
		Me.img16by16_org.ImageStream = CType(resources.GetObject("img16by16_org.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.img16by16_org.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.img16by16_org.Images.SetKeyName(0, "notconnected")
		Me.img16by16_org.Images.SetKeyName(1, "organizational units")
		Me.img16by16_org.Images.SetKeyName(2, "connected")
		Me.img16by16_org.Images.SetKeyName(3, "report")
		Me.img16by16_org.Images.SetKeyName(4, "password")
		Me.img16by16_org.Images.SetKeyName(5, "lockout")
		Me.img16by16_org.Images.SetKeyName(6, "domains")
		Me.img16by16_org.Images.SetKeyName(7, "computer accounts1")
		Me.img16by16_org.Images.SetKeyName(8, "sites")
		Me.img16by16_org.Images.SetKeyName(9, "users")
		Me.img16by16_org.Images.SetKeyName(10, "groups")
		Me.img16by16_org.Images.SetKeyName(11, "contacts")
		Me.img16by16_org.Images.SetKeyName(12, "rsop reports")
		Me.img16by16_org.Images.SetKeyName(13, "computers")
		Me.img16by16_org.Images.SetKeyName(14, "net1")
		Me.img16by16_org.Images.SetKeyName(15, "event")
		Me.img16by16_org.Images.SetKeyName(16, "net")
		Me.img16by16_org.Images.SetKeyName(17, "computer accounts")
		Me.img16by16_org.Images.SetKeyName(18, "user")
		Me.img16by16_org.Images.SetKeyName(19, "share")
		Me.img16by16_org.Images.SetKeyName(20, "share1")
		Me.img16by16_org.Images.SetKeyName(21, "close_all")
		Me.img16by16_org.Images.SetKeyName(22, "minimize_all")
		Me.img16by16_org.Images.SetKeyName(23, "service")
		Me.img16by16_org.Images.SetKeyName(24, "restore_all")
		Me.img16by16_org.Images.SetKeyName(25, "print_setup")
		Me.img16by16_org.Images.SetKeyName(26, "props1")
		Me.img16by16_org.Images.SetKeyName(27, "torch")
		Me.img16by16_org.Images.SetKeyName(28, "computererror")
		Me.img16by16_org.Images.SetKeyName(29, "stand")
		Me.img16by16_org.Images.SetKeyName(30, "domainerror")
		Me.img16by16_org.Images.SetKeyName(31, "custom")
		Me.img16by16_org.Images.SetKeyName(32, "filter")
		Me.img16by16_org.Images.SetKeyName(33, "favorites")
		Me.img16by16_org.Images.SetKeyName(34, "warn")
		Me.img16by16_org.Images.SetKeyName(35, "clock")
		Me.img16by16_org.Images.SetKeyName(36, "unchecked")
		Me.img16by16_org.Images.SetKeyName(37, "checked")
		Me.img16by16_org.Images.SetKeyName(38, "greencomputersel")
		Me.img16by16_org.Images.SetKeyName(39, "greencomputer")
		Me.img16by16_org.Images.SetKeyName(40, "dots")
		Me.img16by16_org.Images.SetKeyName(41, "dotsexp")
		Me.img16by16_org.Images.SetKeyName(42, "branch")
		Me.img16by16_org.Images.SetKeyName(43, "value")
		Me.img16by16_org.Images.SetKeyName(44, "error")
		Me.img16by16_org.Images.SetKeyName(45, "cancelled")
		'
		'img16by16
		'
		Me.img16by16.ImageStream = CType(resources.GetObject("img16by16.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.img16by16.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.img16by16.Images.SetKeyName(0, "new")
		Me.img16by16.Images.SetKeyName(1, "starter gpos")
		Me.img16by16.Images.SetKeyName(2, "reportwindow")
		Me.img16by16.Images.SetKeyName(3, "report")
		Me.img16by16.Images.SetKeyName(4, "ipsecurity")
		Me.img16by16.Images.SetKeyName(5, "password")
		Me.img16by16.Images.SetKeyName(6, "lockout")
		Me.img16by16.Images.SetKeyName(7, "saasanam")
		Me.img16by16.Images.SetKeyName(8, "key")
		Me.img16by16.Images.SetKeyName(9, "props")
		Me.img16by16.Images.SetKeyName(10, "net1")
		Me.img16by16.Images.SetKeyName(11, "event")
		Me.img16by16.Images.SetKeyName(12, "net")
		Me.img16by16.Images.SetKeyName(13, "user")
		Me.img16by16.Images.SetKeyName(14, "share")
		Me.img16by16.Images.SetKeyName(15, "share1")
		Me.img16by16.Images.SetKeyName(16, "close_all")
		Me.img16by16.Images.SetKeyName(17, "minimize_all")
		Me.img16by16.Images.SetKeyName(18, "service")
		Me.img16by16.Images.SetKeyName(19, "restore_all")
		Me.img16by16.Images.SetKeyName(20, "print_setup")
		Me.img16by16.Images.SetKeyName(21, "props1")
		Me.img16by16.Images.SetKeyName(22, "torch")
		Me.img16by16.Images.SetKeyName(23, "computererror")
		Me.img16by16.Images.SetKeyName(24, "stand")
		Me.img16by16.Images.SetKeyName(25, "domainerror")
		Me.img16by16.Images.SetKeyName(26, "filter_old")
		Me.img16by16.Images.SetKeyName(27, "favorites")
		Me.img16by16.Images.SetKeyName(28, "warn")
		Me.img16by16.Images.SetKeyName(29, "clock_old")
		Me.img16by16.Images.SetKeyName(30, "greencomputersel")
		Me.img16by16.Images.SetKeyName(31, "checked")
		Me.img16by16.Images.SetKeyName(32, "unchecked")
		Me.img16by16.Images.SetKeyName(33, "greencomputer")
		Me.img16by16.Images.SetKeyName(34, "dots")
		Me.img16by16.Images.SetKeyName(35, "dotsexp")
		Me.img16by16.Images.SetKeyName(36, "value")
		Me.img16by16.Images.SetKeyName(37, "error")
		Me.img16by16.Images.SetKeyName(38, "print")
		Me.img16by16.Images.SetKeyName(39, "organizational units")
		Me.img16by16.Images.SetKeyName(40, "preview")
		Me.img16by16.Images.SetKeyName(41, "message")
		Me.img16by16.Images.SetKeyName(42, "field")
		Me.img16by16.Images.SetKeyName(43, "BRreport")
		Me.img16by16.Images.SetKeyName(44, "computers")
		Me.img16by16.Images.SetKeyName(45, "sites")
		Me.img16by16.Images.SetKeyName(46, "users")
		Me.img16by16.Images.SetKeyName(47, "groups")
		Me.img16by16.Images.SetKeyName(48, "foreign security principals")
		Me.img16by16.Images.SetKeyName(49, "computer accounts")
		Me.img16by16.Images.SetKeyName(50, "rsop")
		Me.img16by16.Images.SetKeyName(51, "wmi filters")
		Me.img16by16.Images.SetKeyName(52, "domain")
		Me.img16by16.Images.SetKeyName(53, "clock")
		Me.img16by16.Images.SetKeyName(54, "image12.ico")
		Me.img16by16.Images.SetKeyName(55, "filter")
		Me.img16by16.Images.SetKeyName(56, "export")
		Me.img16by16.Images.SetKeyName(57, "refreshdata")
		Me.img16by16.Images.SetKeyName(58, "image16.ico")
		Me.img16by16.Images.SetKeyName(59, "image17.ico")
		Me.img16by16.Images.SetKeyName(60, "group policy objects")
		Me.img16by16.Images.SetKeyName(61, "contacts")
		Me.img16by16.Images.SetKeyName(62, "password settings objects")
		Me.img16by16.Images.SetKeyName(63, "document.ico")
		Me.img16by16.Images.SetKeyName(64, "user rights.ico")
		Me.img16by16.Images.SetKeyName(65, "Built.ico")
		Me.img16by16.Images.SetKeyName(66, "insight_24_new.ico")
		Me.img16by16.Images.SetKeyName(67, "custom report 24x24_old.ico")
		Me.img16by16.Images.SetKeyName(68, "security reports")
		Me.img16by16.Images.SetKeyName(69, "auditing reports")
		Me.img16by16.Images.SetKeyName(70, "FindData")
		Me.img16by16.Images.SetKeyName(71, "customize")
		Me.img16by16.Images.SetKeyName(72, "email")
		Me.img16by16.Images.SetKeyName(73, "adsummary")
		Me.img16by16.Images.SetKeyName(74, "quickreport")
		Me.img16by16.Images.SetKeyName(75, "folder")
		Me.img16by16.Images.SetKeyName(76, "dsquery")
		Me.img16by16.Images.SetKeyName(77, "Custom")
		Me.img16by16.Images.SetKeyName(78, "Powersearch")
		Me.img16by16.Images.SetKeyName(79, "New search")
		Me.img16by16.Images.SetKeyName(80, "Saved search")
		Me.img16by16.Images.SetKeyName(81, "Custom LDAP Queries")
		Me.img16by16.Images.SetKeyName(82, "Custom Reports")
		Me.img16by16.Images.SetKeyName(83, "Cross_Black")
		Me.img16by16.Images.SetKeyName(84, "Collapse")
		Me.img16by16.Images.SetKeyName(85, "Expand")
		Me.img16by16.Images.SetKeyName(86, "Collapse1")
		Me.img16by16.Images.SetKeyName(87, "Expand1")
		Me.img16by16.Images.SetKeyName(88, "TerminalService")
		Me.img16by16.Images.SetKeyName(89, "BuiltInPS")
		Me.img16by16.Images.SetKeyName(90, "add")
		Me.img16by16.Images.SetKeyName(91, "Remove")
		Me.img16by16.Images.SetKeyName(92, "CompareReport")
		Me.img16by16.Images.SetKeyName(93, "modified")
		Me.img16by16.Images.SetKeyName(94, "edit")
		'
		'mnuContextMenuGrid
		'
		Me.mnuContextMenuGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PopupGridNewWindowItem, Me.PopupGridSeparator1, Me.PopupGridInsightDetailsItem, Me.PopupGridInsightOptionsItem, Me.PopupGridSeparator2, Me.PopupGridRefreshItem, Me.PopupGridSeparator3, Me.PopupGridPreviewItem, Me.ReportsMenuItem2, Me.ViewMenuItem2, Me.ViewSeparator, Me.ToolsMenuItem2})
		Me.mnuContextMenuGrid.Name = "mnuContextMenuGrid"
		Me.mnuContextMenuGrid.Size = New System.Drawing.Size(194, 204)
		'
		'PopupGridNewWindowItem
		'
		Me.PopupGridNewWindowItem.Name = "mnuPopupGridNewWindow"
		Me.PopupGridNewWindowItem.Size = New System.Drawing.Size(193, 22)
		Me.PopupGridNewWindowItem.Text = "New &Window"
		'
		'PopupGridSeparator1
		'
		Me.PopupGridSeparator1.Name = "mnuPopupSep2"
		Me.PopupGridSeparator1.Size = New System.Drawing.Size(190, 6)
		'
		'PopupGridInsightDetailsItem
		'
		Me.PopupGridInsightDetailsItem.Name = "mnuPopupGridViewInsightItemDetails"
		Me.PopupGridInsightDetailsItem.Size = New System.Drawing.Size(193, 22)
		Me.PopupGridInsightDetailsItem.Text = "View &Details"
		'
		'PopupGridInsightOptionsItem
		'
		Me.PopupGridInsightOptionsItem.Name = "mnuPopupGridViewInsightItemOptions"
		Me.PopupGridInsightOptionsItem.Size = New System.Drawing.Size(193, 22)
		Me.PopupGridInsightOptionsItem.Text = "View &Options"
		'
		'PopupGridSeparator2
		'
		Me.PopupGridSeparator2.Name = "mnuPopupSep3"
		Me.PopupGridSeparator2.Size = New System.Drawing.Size(190, 6)
		'
		'PopupGridRefreshItem
		'
		Me.PopupGridRefreshItem.Name = "mnuPopupGridRefreshData"
		Me.PopupGridRefreshItem.Size = New System.Drawing.Size(193, 22)
		Me.PopupGridRefreshItem.Text = "&Refresh Data"
		'
		'PopupGridSeparator3
		'
		Me.PopupGridSeparator3.Name = "mnuPopupSep4"
		Me.PopupGridSeparator3.Size = New System.Drawing.Size(190, 6)
		'
		'PopupGridPreviewItem
		'
		Me.PopupGridPreviewItem.Name = "mnuPopupGridPreview"
		Me.PopupGridPreviewItem.Size = New System.Drawing.Size(193, 22)
		Me.PopupGridPreviewItem.Text = "Print/Pre&view"
		Me.PopupGridPreviewItem.Visible = False
		'
		'ReportsMenuItem2
		'
		Me.ReportsMenuItem2.Name = "mnuPopupGridExport"
		Me.ReportsMenuItem2.Size = New System.Drawing.Size(193, 22)
		Me.ReportsMenuItem2.Text = "Export"
		'
		'ViewMenuItem2
		'
		Me.ViewMenuItem2.Name = "mnuPopupGridEmail"
		Me.ViewMenuItem2.Size = New System.Drawing.Size(193, 22)
		Me.ViewMenuItem2.Text = "E-mail"
		'
		'ViewSeparator
		'
		Me.ViewSeparator.Name = "mnuPopupSep5"
		Me.ViewSeparator.Size = New System.Drawing.Size(190, 6)
		'
		'ToolsMenuItem2
		'
		Me.ToolsMenuItem2.Name = "mnuPopupGridAddorRemoveCol"
		Me.ToolsMenuItem2.Size = New System.Drawing.Size(193, 22)
		Me.ToolsMenuItem2.Text = "Add/Remove columns"
		'
		'mnuContextMenuTreeView
		'
		Me.mnuContextMenuTreeView.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PopupGridExtraItem, Me.PopupGridSeparator4, Me.PopupNewWindowItem})
		Me.mnuContextMenuTreeView.Name = "mnuContextMenuTreeView"
		Me.mnuContextMenuTreeView.Size = New System.Drawing.Size(146, 54)
		'
		'PopupGridExtraItem
		'
		Me.PopupGridExtraItem.Name = "mnuPopupConnectAs"
		Me.PopupGridExtraItem.Size = New System.Drawing.Size(145, 22)
		Me.PopupGridExtraItem.Text = "&Connect As..."
		'
		'PopupGridSeparator4
		'
		Me.PopupGridSeparator4.Name = "mnuPopupSep1"
		Me.PopupGridSeparator4.Size = New System.Drawing.Size(142, 6)
		'
		'PopupNewWindowItem
		'
		Me.PopupNewWindowItem.Name = "mnuPopupNewWindow"
		Me.PopupNewWindowItem.Size = New System.Drawing.Size(145, 22)
		Me.PopupNewWindowItem.Text = "New &Window"
		'
		'tbrMain
		'
		Me.tbrMain.AutoSize = False
		Me.tbrMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.tbrMain.ImageScalingSize = New System.Drawing.Size(24, 24)
		Me.tbrMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RunButton, Me.RunSeparator, Me.StopButton, Me.QuitSeparator, Me.powerexport, Me.StopSeparator, Me.newreport, Me.CloseSeparator, Me.Quickreport, Me.ToolbarSeparatorTwo, Me.builtinreport, Me.ToolbarSeparatorThree, Me.customreportsmanagerbig, Me.ToolbarSeparatorFour, Me.Powersearch, Me.TerminalService, Me.TerminalSeparator, Me.ToolsSeparator, Me.ExitButton})
		Me.tbrMain.Location = New System.Drawing.Point(0, 24)
		Me.tbrMain.Name = "tbrMain"
		Me.tbrMain.Size = New System.Drawing.Size(860, 54)
		Me.tbrMain.TabIndex = 1
		'
		'RunButton
		'
		Me.RunButton.Image = CType(Global.EVRENO.Resources.Active_Directory_png24, System.Drawing.Image)
		Me.RunButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.RunButton.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.RunButton.Name = "ADReports"
		Me.RunButton.Size = New System.Drawing.Size(70, 51)
		Me.RunButton.Text = "&AD Reports"
		Me.RunButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'RunSeparator
		'
		Me.RunSeparator.Name = "ToolStripSeparator3"
		Me.RunSeparator.Size = New System.Drawing.Size(6, 54)
		'
		'StopButton
		'
		Me.StopButton.Image = CType(Global.EVRENO.Resources.Azure_AD, System.Drawing.Image)
		Me.StopButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.StopButton.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.StopButton.Name = "AzureADReports"
		Me.StopButton.Size = New System.Drawing.Size(103, 51)
		Me.StopButton.Text = "A&zure AD Reports"
		Me.StopButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'QuitSeparator
		'
		Me.QuitSeparator.Name = "ToolStripSeparator7"
		Me.QuitSeparator.Size = New System.Drawing.Size(6, 54)
		'
		'powerexport
		'
		Me.powerexport.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowGridMenuItem, Me.WindowMenuItem, Me.tbrSep8, Me.ScheduledTasks})
		Me.powerexport.Image = CType(Global.EVRENO.Resources.Power_Report2, System.Drawing.Image)
		Me.powerexport.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.powerexport.Name = "powerexport"
		Me.powerexport.Size = New System.Drawing.Size(89, 51)
		Me.powerexport.Text = "&Power Export"
		Me.powerexport.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.powerexport.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'ShowGridMenuItem
		'
		Me.ShowGridMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ZoomMenuItem, Me.PageSetupMenuItem, Me.LayoutMenuItem, Me.ExportPdfMenuItem, Me.ExportExcelMenuItem, Me.UserMenuItem, Me.LogMenuItem, Me.DebugMenuItem})
		Me.ShowGridMenuItem.Image = CType(Global.EVRENO.Resources.Active_Directory_png16, System.Drawing.Image)
		Me.ShowGridMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.ShowGridMenuItem.Name = "ADReportsToolStripMenuItem"
		Me.ShowGridMenuItem.Size = New System.Drawing.Size(242, 22)
		Me.ShowGridMenuItem.Text = "AD Reports"
		'
		'ZoomMenuItem
		'
		Me.ZoomMenuItem.Name = "ObjectReportsWizard"
		Me.ZoomMenuItem.Size = New System.Drawing.Size(218, 22)
		Me.ZoomMenuItem.Text = "Object Reports..."
		'
		'PageSetupMenuItem
		'
		Me.PageSetupMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PrintSetupMenuItem, Me.PrintPreviewMenuItem})
		Me.PageSetupMenuItem.Name = "BuiltinReportsWizard"
		Me.PageSetupMenuItem.Size = New System.Drawing.Size(218, 22)
		Me.PageSetupMenuItem.Text = "Built-in Reports"
		'
		'PrintSetupMenuItem
		'
		Me.PrintSetupMenuItem.Name = "BuiltinObjectReportsWizard"
		Me.PrintSetupMenuItem.Size = New System.Drawing.Size(210, 22)
		Me.PrintSetupMenuItem.Text = "Built-in Object Reports..."
		'
		'PrintPreviewMenuItem
		'
		Me.PrintPreviewMenuItem.Name = "BuiltinSecurityReportsWizard"
		Me.PrintPreviewMenuItem.Size = New System.Drawing.Size(210, 22)
		Me.PrintPreviewMenuItem.Text = "Built-in Security Reports..."
		'
		'LayoutMenuItem
		'
		Me.LayoutMenuItem.Name = "ForestReportsWizard"
		Me.LayoutMenuItem.Size = New System.Drawing.Size(218, 22)
		Me.LayoutMenuItem.Text = "Forest Reports..."
		'
		'ExportPdfMenuItem
		'
		Me.ExportPdfMenuItem.Name = "PermissionsReportsWizard"
		Me.ExportPdfMenuItem.Size = New System.Drawing.Size(218, 22)
		Me.ExportPdfMenuItem.Text = "Permission Reports..."
		'
		'ExportExcelMenuItem
		'
		Me.ExportExcelMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImportMenuItem2, Me.ReportOptionsMenuItem})
		Me.ExportExcelMenuItem.Name = "CustomDD"
		Me.ExportExcelMenuItem.Size = New System.Drawing.Size(218, 22)
		Me.ExportExcelMenuItem.Text = "Custom"
		'
		'ImportMenuItem2
		'
		Me.ImportMenuItem2.Name = "CustomReportsToolStripMenuItem1"
		Me.ImportMenuItem2.Size = New System.Drawing.Size(191, 22)
		Me.ImportMenuItem2.Text = "Custom Reports..."
		'
		'ReportOptionsMenuItem
		'
		Me.ReportOptionsMenuItem.Name = "CustomLDAPQuerisToolStripMenuItem"
		Me.ReportOptionsMenuItem.Size = New System.Drawing.Size(191, 22)
		Me.ReportOptionsMenuItem.Text = "Custom LDAP Queries"
		'
		'UserMenuItem
		'
		Me.UserMenuItem.Name = "ADSummaryReportsWizard"
		Me.UserMenuItem.Size = New System.Drawing.Size(218, 22)
		Me.UserMenuItem.Text = "AD Summary Reports..."
		'
		'LogMenuItem
		'
		Me.LogMenuItem.Name = "ToolStripMenuItem2"
		Me.LogMenuItem.Size = New System.Drawing.Size(218, 22)
		Me.LogMenuItem.Text = "Quick Reports..."
		'
		'DebugMenuItem
		'
		Me.DebugMenuItem.Name = "TerminalServicesReportsWizard"
		Me.DebugMenuItem.Size = New System.Drawing.Size(218, 22)
		Me.DebugMenuItem.Text = "Terminal Services Reports..."
		'
		'WindowMenuItem
		'
		Me.WindowMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusMenuItem, Me.HistoryMenuItem, Me.FavoritesMenuItem, Me.NotificationsMenuItem, Me.ConfigMenuItem, Me.ThemeMenuItem, Me.ReportMenuItem})
		Me.WindowMenuItem.Image = CType(Global.EVRENO.Resources.Azure_AD16, System.Drawing.Image)
		Me.WindowMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.WindowMenuItem.Name = "AzureADReportsToolStripMenuItem"
		Me.WindowMenuItem.Size = New System.Drawing.Size(242, 22)
		Me.WindowMenuItem.Text = "Azure AD Reports"
		'
		'StatusMenuItem
		'
		Me.StatusMenuItem.Name = "AzureUsersWizard"
		Me.StatusMenuItem.Size = New System.Drawing.Size(177, 22)
		Me.StatusMenuItem.Text = "Azure Users"
		'
		'HistoryMenuItem
		'
		Me.HistoryMenuItem.Name = "AzrueGroupsWizard"
		Me.HistoryMenuItem.Size = New System.Drawing.Size(177, 22)
		Me.HistoryMenuItem.Text = "Azure Groups"
		'
		'FavoritesMenuItem
		'
		Me.FavoritesMenuItem.Name = "AzureContactsWizard"
		Me.FavoritesMenuItem.Size = New System.Drawing.Size(177, 22)
		Me.FavoritesMenuItem.Text = "Azure Contacts"
		'
		'NotificationsMenuItem
		'
		Me.NotificationsMenuItem.Name = "AzureDomainsWizard"
		Me.NotificationsMenuItem.Size = New System.Drawing.Size(177, 22)
		Me.NotificationsMenuItem.Text = "Azure Domains"
		'
		'ConfigMenuItem
		'
		Me.ConfigMenuItem.Name = "AzureRolesWizard"
		Me.ConfigMenuItem.Size = New System.Drawing.Size(177, 22)
		Me.ConfigMenuItem.Text = "Azure Roles"
		'
		'ThemeMenuItem
		'
		Me.ThemeMenuItem.Name = "TenantInformationWizard"
		Me.ThemeMenuItem.Size = New System.Drawing.Size(177, 22)
		Me.ThemeMenuItem.Text = "Tenant Information"
		'
		'ReportMenuItem
		'
		Me.ReportMenuItem.Name = "AuditLogWizard"
		Me.ReportMenuItem.Size = New System.Drawing.Size(177, 22)
		Me.ReportMenuItem.Text = "Audit Log"
		'
		'tbrSep8
		'
		Me.tbrSep8.Name = "tbrSep8"
		Me.tbrSep8.Size = New System.Drawing.Size(239, 6)
		'
		'ScheduledTasks
		'
		Me.ScheduledTasks.Image = CType(resources.GetObject("ScheduledTasks.Image"), System.Drawing.Image)
		Me.ScheduledTasks.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.ScheduledTasks.Name = "ScheduledTasks"
		Me.ScheduledTasks.Size = New System.Drawing.Size(242, 22)
		Me.ScheduledTasks.Text = "Power Export Scheduled Tasks..."
		'
		'StopSeparator
		'
		Me.StopSeparator.Name = "tbrSep5"
		Me.StopSeparator.Size = New System.Drawing.Size(6, 54)
		Me.StopSeparator.Visible = False
		'
		'newreport
		'
		Me.newreport.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.objectreports, Me.TreeMenuItem, Me.forestreports, Me.permissionsreports, Me.customreportsmanager, Me.insightreports, Me.DaosMenuItem, Me.ViewMenuItem, Me.ExportMenuItem2, Me.OpenMenuItem2, Me.CloseMenuItem})
		Me.newreport.Name = "newreport"
		Me.newreport.Size = New System.Drawing.Size(87, 51)
		Me.newreport.Text = "New Reports"
		Me.newreport.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.newreport.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.newreport.Visible = False
		'
		'objectreports
		'
		Me.objectreports.Name = "objectreports"
		Me.objectreports.Size = New System.Drawing.Size(218, 22)
		Me.objectreports.Text = "Object Reports..."
		'
		'TreeMenuItem
		'
		Me.TreeMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CloseMenuItem2, Me.ManageMenuItem})
		Me.TreeMenuItem.Image = CType(resources.GetObject("BuiltInReportsToolStripMenuItem.Image"), System.Drawing.Image)
		Me.TreeMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.TreeMenuItem.Name = "BuiltInReportsToolStripMenuItem"
		Me.TreeMenuItem.Size = New System.Drawing.Size(218, 22)
		Me.TreeMenuItem.Text = "Built-in Reports..."
		'
		'CloseMenuItem2
		'
		Me.CloseMenuItem2.Name = "BuiltinObjectReportsToolStripMenuItem"
		Me.CloseMenuItem2.Size = New System.Drawing.Size(201, 22)
		Me.CloseMenuItem2.Text = "Built-in Object Reports"
		'
		'ManageMenuItem
		'
		Me.ManageMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.ManageMenuItem.Name = "BuiltinSecurityReportsToolStripMenuItem"
		Me.ManageMenuItem.Size = New System.Drawing.Size(201, 22)
		Me.ManageMenuItem.Text = "Built-in Security Reports"
		'
		'forestreports
		'
		Me.forestreports.Image = CType(resources.GetObject("forestreports.Image"), System.Drawing.Image)
		Me.forestreports.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.forestreports.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.forestreports.Name = "forestreports"
		Me.forestreports.Size = New System.Drawing.Size(218, 22)
		Me.forestreports.Text = "Forest Reports..."
		'
		'permissionsreports
		'
		Me.permissionsreports.Image = CType(resources.GetObject("permissionsreports.Image"), System.Drawing.Image)
		Me.permissionsreports.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.permissionsreports.Name = "permissionsreports"
		Me.permissionsreports.Size = New System.Drawing.Size(218, 22)
		Me.permissionsreports.Text = "Permissions Reports..."
		'
		'customreportsmanager
		'
		Me.customreportsmanager.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ScheduleMenuItem2, Me.ReportsMenuItem})
		Me.customreportsmanager.Image = CType(resources.GetObject("customreportsmanager.Image"), System.Drawing.Image)
		Me.customreportsmanager.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.customreportsmanager.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.customreportsmanager.Name = "customreportsmanager"
		Me.customreportsmanager.Size = New System.Drawing.Size(218, 22)
		Me.customreportsmanager.Text = "Custom"
		Me.customreportsmanager.TextDirection = System.Windows.Forms.ToolStripTextDirection.Horizontal
		'
		'ScheduleMenuItem2
		'
		Me.ScheduleMenuItem2.Name = "CustomReportsToolStripMenuItem"
		Me.ScheduleMenuItem2.Size = New System.Drawing.Size(200, 22)
		Me.ScheduleMenuItem2.Text = "C&ustom Reports"
		'
		'ReportsMenuItem
		'
		Me.ReportsMenuItem.Name = "CustomLDAPToolStripMenuItem"
		Me.ReportsMenuItem.Size = New System.Drawing.Size(200, 22)
		Me.ReportsMenuItem.Text = "Custom LDAP Queries..."
		'
		'insightreports
		'
		Me.insightreports.Image = CType(resources.GetObject("insightreports.Image"), System.Drawing.Image)
		Me.insightreports.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.insightreports.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.insightreports.Name = "insightreports"
		Me.insightreports.Size = New System.Drawing.Size(218, 22)
		Me.insightreports.Text = "Insight Reports..."
		'
		'DaosMenuItem
		'
		Me.DaosMenuItem.Image = CType(resources.GetObject("ADSummaryreports.Image"), System.Drawing.Image)
		Me.DaosMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.DaosMenuItem.Name = "ADSummaryreports"
		Me.DaosMenuItem.Size = New System.Drawing.Size(218, 22)
		Me.DaosMenuItem.Text = "AD &Summary Reports..."
		'
		'ViewMenuItem
		'
		Me.ViewMenuItem.Image = CType(resources.GetObject("ToolStripMenuItem1.Image"), System.Drawing.Image)
		Me.ViewMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.ViewMenuItem.Name = "ToolStripMenuItem1"
		Me.ViewMenuItem.Size = New System.Drawing.Size(218, 22)
		Me.ViewMenuItem.Text = "&Quick Reports..."
		'
		'ExportMenuItem2
		'
		Me.ExportMenuItem2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PrintMenuItem2, Me.PreviewMenuItem, Me.FileSeparator, Me.SaveMenuItem2})
		Me.ExportMenuItem2.Name = "PowerSearchToolStripMenuItem"
		Me.ExportMenuItem2.Size = New System.Drawing.Size(218, 22)
		Me.ExportMenuItem2.Text = "P&ower Search..."
		'
		'PrintMenuItem2
		'
		Me.PrintMenuItem2.Name = "NewSearchToolStripMenuItem"
		Me.PrintMenuItem2.Size = New System.Drawing.Size(178, 22)
		Me.PrintMenuItem2.Text = "Permissions (DACL)"
		'
		'PreviewMenuItem
		'
		Me.PreviewMenuItem.Name = "SavedSearchToolStripMenuItem"
		Me.PreviewMenuItem.Size = New System.Drawing.Size(178, 22)
		Me.PreviewMenuItem.Text = "Saved search"
		'
		'FileSeparator
		'
		Me.FileSeparator.Name = "ToolStripSeparator5"
		Me.FileSeparator.Size = New System.Drawing.Size(175, 6)
		'
		'SaveMenuItem2
		'
		Me.SaveMenuItem2.Name = "AccountSearchToolStripMenuItem"
		Me.SaveMenuItem2.Size = New System.Drawing.Size(178, 22)
		Me.SaveMenuItem2.Text = "Accounts"
		'
		'OpenMenuItem2
		'
		Me.OpenMenuItem2.Name = "NewTerminalServicesReports"
		Me.OpenMenuItem2.Size = New System.Drawing.Size(218, 22)
		Me.OpenMenuItem2.Text = "Terminal Services Reports..."
		'
		'CloseMenuItem
		'
		Me.CloseMenuItem.Name = "NewCompareReports"
		Me.CloseMenuItem.Size = New System.Drawing.Size(218, 22)
		Me.CloseMenuItem.Text = "Compare..."
		'
		'CloseSeparator
		'
		Me.CloseSeparator.Name = "tbrSep1"
		Me.CloseSeparator.Size = New System.Drawing.Size(6, 54)
		Me.CloseSeparator.Visible = False
		'
		'Quickreport
		'
		Me.Quickreport.Image = CType(resources.GetObject("Quickreport.Image"), System.Drawing.Image)
		Me.Quickreport.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.Quickreport.Name = "Quickreport"
		Me.Quickreport.Size = New System.Drawing.Size(85, 51)
		Me.Quickreport.Text = "Quick Reports"
		Me.Quickreport.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.Quickreport.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.Quickreport.Visible = False
		'
		'ToolbarSeparatorTwo
		'
		Me.ToolbarSeparatorTwo.Name = "tbrSep2"
		Me.ToolbarSeparatorTwo.Size = New System.Drawing.Size(6, 54)
		Me.ToolbarSeparatorTwo.Visible = False
		'
		'builtinreport
		'
		Me.builtinreport.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
		Me.builtinreport.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RefreshMenuItem2, Me.FilterMenuItem})
		Me.builtinreport.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.builtinreport.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.builtinreport.Name = "builtinreport"
		Me.builtinreport.Size = New System.Drawing.Size(102, 51)
		Me.builtinreport.Text = "Built-in Reports"
		Me.builtinreport.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.builtinreport.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.builtinreport.Visible = False
		'
		'RefreshMenuItem2
		'
		Me.RefreshMenuItem2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.RefreshMenuItem2.Name = "BuiltinObjectReports"
		Me.RefreshMenuItem2.Size = New System.Drawing.Size(201, 22)
		Me.RefreshMenuItem2.Text = "Built-in Object Reports"
		'
		'FilterMenuItem
		'
		Me.FilterMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.FilterMenuItem.Name = "BuiltinSecurityReports"
		Me.FilterMenuItem.Size = New System.Drawing.Size(201, 22)
		Me.FilterMenuItem.Text = "Built-in Security Reports"
		'
		'ToolbarSeparatorThree
		'
		Me.ToolbarSeparatorThree.Name = "tbrSep3"
		Me.ToolbarSeparatorThree.Size = New System.Drawing.Size(6, 54)
		Me.ToolbarSeparatorThree.Visible = False
		'
		'customreportsmanagerbig
		'
		Me.customreportsmanagerbig.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ScheduleMenuItem, Me.EmailMenuItem})
		Me.customreportsmanagerbig.Image = CType(resources.GetObject("customreportsmanagerbig.Image"), System.Drawing.Image)
		Me.customreportsmanagerbig.Name = "customreportsmanagerbig"
		Me.customreportsmanagerbig.Size = New System.Drawing.Size(92, 51)
		Me.customreportsmanagerbig.Text = "     Custom     "
		Me.customreportsmanagerbig.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.customreportsmanagerbig.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.customreportsmanagerbig.Visible = False
		'
		'ScheduleMenuItem
		'
		Me.ScheduleMenuItem.Name = "CustomReports"
		Me.ScheduleMenuItem.Size = New System.Drawing.Size(251, 22)
		Me.ScheduleMenuItem.Text = "Custom Reports...            CTRL+U"
		'
		'EmailMenuItem
		'
		Me.EmailMenuItem.Name = "CustomLDAPQueries"
		Me.EmailMenuItem.Size = New System.Drawing.Size(251, 22)
		Me.EmailMenuItem.Text = "Custom LDAP Queries...   CTRL+L"
		'
		'ToolbarSeparatorFour
		'
		Me.ToolbarSeparatorFour.Name = "tbrSep4"
		Me.ToolbarSeparatorFour.Size = New System.Drawing.Size(6, 54)
		Me.ToolbarSeparatorFour.Visible = False
		'
		'Powersearch
		'
		Me.Powersearch.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem3, Me.HelpMenuItem, Me.HelpSeparator, Me.AboutMenuItem2})
		Me.Powersearch.Image = CType(resources.GetObject("Powersearch.Image"), System.Drawing.Image)
		Me.Powersearch.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.Powersearch.Name = "Powersearch"
		Me.Powersearch.Size = New System.Drawing.Size(91, 51)
		Me.Powersearch.Text = "Power Search"
		Me.Powersearch.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.Powersearch.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.Powersearch.Visible = False
		'
		'ToolStripMenuItem3
		'
		Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
		Me.ToolStripMenuItem3.Size = New System.Drawing.Size(247, 22)
		Me.ToolStripMenuItem3.Text = "Permissions (DACL)        CTRL+H"
		'
		'HelpMenuItem
		'
		Me.HelpMenuItem.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.HelpMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.HelpMenuItem.Name = "ToolStripMenuItem4"
		Me.HelpMenuItem.Size = New System.Drawing.Size(247, 22)
		Me.HelpMenuItem.Text = "Saved search...             CTRL+J"
		'
		'HelpSeparator
		'
		Me.HelpSeparator.Name = "ToolStripSeparator4"
		Me.HelpSeparator.Size = New System.Drawing.Size(244, 6)
		'
		'AboutMenuItem2
		'
		Me.AboutMenuItem2.Name = "PowerSearchAccounts"
		Me.AboutMenuItem2.Size = New System.Drawing.Size(247, 22)
		Me.AboutMenuItem2.Text = "Accounts                        CTRL+A"
		'
		'TerminalService
		'
		Me.TerminalService.Image = CType(resources.GetObject("TerminalService.Image"), System.Drawing.Image)
		Me.TerminalService.ImageAlign = System.Drawing.ContentAlignment.TopCenter
		Me.TerminalService.ImageTransparentColor = System.Drawing.Color.Transparent
		Me.TerminalService.Name = "TerminalService"
		Me.TerminalService.Size = New System.Drawing.Size(146, 51)
		Me.TerminalService.Text = "Terminal Services Reports"
		Me.TerminalService.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.TerminalService.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.TerminalService.Visible = False
		'
		'TerminalSeparator
		'
		Me.TerminalSeparator.Name = "tbrSep6"
		Me.TerminalSeparator.Size = New System.Drawing.Size(6, 54)
		Me.TerminalSeparator.Visible = False
		'
		'ToolsSeparator
		'
		Me.ToolsSeparator.Name = "tbpSep7"
		Me.ToolsSeparator.Size = New System.Drawing.Size(6, 54)
		Me.ToolsSeparator.Visible = False
		'
		'ExitButton
		'
		Me.ExitButton.Image = CType(resources.GetObject("CompareReports.Image"), System.Drawing.Image)
		Me.ExitButton.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ExitButton.Name = "CompareReports"
		Me.ExitButton.Size = New System.Drawing.Size(60, 51)
		Me.ExitButton.Text = "Compare"
		Me.ExitButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.ExitButton.ToolTipText = "Compare"
		Me.ExitButton.Visible = False
		'
		'MainMenu1
		'
		Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuView, Me.WindowMenuItem3, Me.ToolsMenuItem, Me.mnuWindow, Me.mnuHelp, Me.HoverMenuItem})
		Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
		Me.MainMenu1.MdiWindowListItem = Me.mnuWindow
		Me.MainMenu1.Name = "MainMenu1"
		Me.MainMenu1.Size = New System.Drawing.Size(860, 24)
		Me.MainMenu1.TabIndex = 0
		'
		'mnuFile
		'
		Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileNewReport, Me.ForestMenuItem, Me.mnuFileNewForestReport, Me.mnuFileNewPermissionsReport, Me.mnuFileNewCustomReportsManager, Me.mnuFileNewInsightReport, Me.CopyMenuItem, Me.DeleteMenuItem, Me.WindowMenuItem2, Me.LogMenuItem2, Me.QuitMenuItem, Me.mnuFileSep1, Me.mnuFileNewWindow, Me.mnuFileSep2, Me.mnuFileConnectAs, Me.mnuFileSep4, Me.mnuFileExport, Me.PasteMenuItem, Me.mnuFileSep5, Me.mnuFilePreview, Me.mnuFileSep6, Me.mnuFileExit})
		Me.mnuFile.MergeAction = System.Windows.Forms.MergeAction.Remove
		Me.mnuFile.Name = "mnuFile"
		Me.mnuFile.Size = New System.Drawing.Size(37, 20)
		Me.mnuFile.Text = "&File"
		'
		'mnuFileNewReport
		'
		Me.mnuFileNewReport.Name = "mnuFileNewReport"
		Me.mnuFileNewReport.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
		Me.mnuFileNewReport.Size = New System.Drawing.Size(268, 22)
		Me.mnuFileNewReport.Text = "&Object Reports..."
		Me.mnuFileNewReport.Visible = False
		'
		'ForestMenuItem
		'
		Me.ForestMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewMenuItem, Me.OpenMenuItem})
		Me.ForestMenuItem.Image = CType(resources.GetObject("mnuFileNewBuiltinReport.Image"), System.Drawing.Image)
		Me.ForestMenuItem.Name = "mnuFileNewBuiltinReport"
		Me.ForestMenuItem.Size = New System.Drawing.Size(268, 22)
		Me.ForestMenuItem.Text = "Built-in Reports..."
		Me.ForestMenuItem.Visible = False
		'
		'NewMenuItem
		'
		Me.NewMenuItem.Name = "mnuBuiltinObjectReportsToolStripMenuItem"
		Me.NewMenuItem.ShortcutKeyDisplayString = ""
		Me.NewMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.B), System.Windows.Forms.Keys)
		Me.NewMenuItem.Size = New System.Drawing.Size(250, 22)
		Me.NewMenuItem.Text = "Built-in Object Reports..."
		'
		'OpenMenuItem
		'
		Me.OpenMenuItem.Image = CType(resources.GetObject("mnuBuiltinSecurityReportsToolStripMenuItem.Image"), System.Drawing.Image)
		Me.OpenMenuItem.Name = "mnuBuiltinSecurityReportsToolStripMenuItem"
		Me.OpenMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.E), System.Windows.Forms.Keys)
		Me.OpenMenuItem.Size = New System.Drawing.Size(250, 22)
		Me.OpenMenuItem.Text = "Built-in Security Reports..."
		'
		'mnuFileNewForestReport
		'
		Me.mnuFileNewForestReport.Image = CType(resources.GetObject("mnuFileNewForestReport.Image"), System.Drawing.Image)
		Me.mnuFileNewForestReport.Name = "mnuFileNewForestReport"
		Me.mnuFileNewForestReport.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
		Me.mnuFileNewForestReport.Size = New System.Drawing.Size(268, 22)
		Me.mnuFileNewForestReport.Text = "&Forest Reports..."
		Me.mnuFileNewForestReport.Visible = False
		'
		'mnuFileNewPermissionsReport
		'
		Me.mnuFileNewPermissionsReport.Image = CType(resources.GetObject("mnuFileNewPermissionsReport.Image"), System.Drawing.Image)
		Me.mnuFileNewPermissionsReport.Name = "mnuFileNewPermissionsReport"
		Me.mnuFileNewPermissionsReport.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.M), System.Windows.Forms.Keys)
		Me.mnuFileNewPermissionsReport.Size = New System.Drawing.Size(268, 22)
		Me.mnuFileNewPermissionsReport.Text = "Per&missions Reports..."
		Me.mnuFileNewPermissionsReport.Visible = False
		'
		'mnuFileNewCustomReportsManager
		'
		Me.mnuFileNewCustomReportsManager.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImportMenuItem, Me.SettingsMenuItem})
		Me.mnuFileNewCustomReportsManager.Image = CType(resources.GetObject("mnuFileNewCustomReportsManager.Image"), System.Drawing.Image)
		Me.mnuFileNewCustomReportsManager.Name = "mnuFileNewCustomReportsManager"
		Me.mnuFileNewCustomReportsManager.Size = New System.Drawing.Size(268, 22)
		Me.mnuFileNewCustomReportsManager.Text = "Custom"
		Me.mnuFileNewCustomReportsManager.Visible = False
		'
		'ImportMenuItem
		'
		Me.ImportMenuItem.Name = "mnuCustomReportsToolStripMenuItem"
		Me.ImportMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.U), System.Windows.Forms.Keys)
		Me.ImportMenuItem.Size = New System.Drawing.Size(240, 22)
		Me.ImportMenuItem.Text = "C&ustom Reports"
		'
		'SettingsMenuItem
		'
		Me.SettingsMenuItem.Name = "mnuCustomLDAPToolStripMenuItem"
		Me.SettingsMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.L), System.Windows.Forms.Keys)
		Me.SettingsMenuItem.Size = New System.Drawing.Size(240, 22)
		Me.SettingsMenuItem.Text = "Custom &LDAP Queries..."
		'
		'mnuFileNewInsightReport
		'
		Me.mnuFileNewInsightReport.Image = CType(resources.GetObject("mnuFileNewInsightReport.Image"), System.Drawing.Image)
		Me.mnuFileNewInsightReport.Name = "mnuFileNewInsightReport"
		Me.mnuFileNewInsightReport.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.I), System.Windows.Forms.Keys)
		Me.mnuFileNewInsightReport.Size = New System.Drawing.Size(268, 22)
		Me.mnuFileNewInsightReport.Text = "&Insight Reports..."
		Me.mnuFileNewInsightReport.Visible = False
		'
		'CopyMenuItem
		'
		Me.CopyMenuItem.Image = CType(resources.GetObject("mnuFileNewADSummary.Image"), System.Drawing.Image)
		Me.CopyMenuItem.Name = "mnuFileNewADSummary"
		Me.CopyMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
		Me.CopyMenuItem.Size = New System.Drawing.Size(268, 22)
		Me.CopyMenuItem.Text = "AD &Summary Reports..."
		Me.CopyMenuItem.Visible = False
		'
		'DeleteMenuItem
		'
		Me.DeleteMenuItem.Image = CType(resources.GetObject("mnuFileNewQuickReports.Image"), System.Drawing.Image)
		Me.DeleteMenuItem.Name = "mnuFileNewQuickReports"
		Me.DeleteMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Q), System.Windows.Forms.Keys)
		Me.DeleteMenuItem.Size = New System.Drawing.Size(268, 22)
		Me.DeleteMenuItem.Text = "&Quick Reports..."
		Me.DeleteMenuItem.Visible = False
		'
		'WindowMenuItem2
		'
		Me.WindowMenuItem2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewPowersearchMenuItem, Me.ExportMenuItem, Me.RefreshSeparator, Me.ServerMenuItem})
		Me.WindowMenuItem2.Image = CType(resources.GetObject("mnuFilePowerSearch.Image"), System.Drawing.Image)
		Me.WindowMenuItem2.Name = "mnuFilePowerSearch"
		Me.WindowMenuItem2.Size = New System.Drawing.Size(268, 22)
		Me.WindowMenuItem2.Text = "PowerSearch...                                       "
		Me.WindowMenuItem2.Visible = False
		'
		'NewPowersearchMenuItem
		'
		Me.NewPowersearchMenuItem.Name = "mnuFileNewPowersearch"
		Me.NewPowersearchMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.H), System.Windows.Forms.Keys)
		Me.NewPowersearchMenuItem.Size = New System.Drawing.Size(203, 22)
		Me.NewPowersearchMenuItem.Text = "New searc&h..."
		'
		'ExportMenuItem
		'
		Me.ExportMenuItem.Name = "mnuFileSavePowersearch"
		Me.ExportMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.J), System.Windows.Forms.Keys)
		Me.ExportMenuItem.Size = New System.Drawing.Size(203, 22)
		Me.ExportMenuItem.Text = "Saved search..."
		'
		'RefreshSeparator
		'
		Me.RefreshSeparator.Name = "ToolStripSeparator6"
		Me.RefreshSeparator.Size = New System.Drawing.Size(200, 6)
		'
		'ServerMenuItem
		'
		Me.ServerMenuItem.Name = "mnuFileAccounts"
		Me.ServerMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
		Me.ServerMenuItem.Size = New System.Drawing.Size(203, 22)
		Me.ServerMenuItem.Text = "Accounts search"
		'
		'LogMenuItem2
		'
		Me.LogMenuItem2.Image = CType(resources.GetObject("mnuTerminalServicesReports.Image"), System.Drawing.Image)
		Me.LogMenuItem2.Name = "mnuTerminalServicesReports"
		Me.LogMenuItem2.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
		Me.LogMenuItem2.Size = New System.Drawing.Size(268, 22)
		Me.LogMenuItem2.Text = "Terminal Services Reports..."
		Me.LogMenuItem2.Visible = False
		'
		'QuitMenuItem
		'
		Me.QuitMenuItem.Image = CType(resources.GetObject("mnuCompareReports.Image"), System.Drawing.Image)
		Me.QuitMenuItem.Name = "mnuCompareReports"
		Me.QuitMenuItem.Size = New System.Drawing.Size(268, 22)
		Me.QuitMenuItem.Text = "Compare..."
		Me.QuitMenuItem.Visible = False
		'
		'mnuFileSep1
		'
		Me.mnuFileSep1.Name = "mnuFileSep1"
		Me.mnuFileSep1.Size = New System.Drawing.Size(265, 6)
		'
		'mnuFileNewWindow
		'
		Me.mnuFileNewWindow.Name = "mnuFileNewWindow"
		Me.mnuFileNewWindow.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.W), System.Windows.Forms.Keys)
		Me.mnuFileNewWindow.Size = New System.Drawing.Size(268, 22)
		Me.mnuFileNewWindow.Text = "New &Window"
		'
		'mnuFileSep2
		'
		Me.mnuFileSep2.Name = "mnuFileSep2"
		Me.mnuFileSep2.Size = New System.Drawing.Size(265, 6)
		'
		'mnuFileConnectAs
		'
		Me.mnuFileConnectAs.Image = CType(resources.GetObject("mnuFileConnectAs.Image"), System.Drawing.Image)
		Me.mnuFileConnectAs.Name = "mnuFileConnectAs"
		Me.mnuFileConnectAs.Size = New System.Drawing.Size(268, 22)
		Me.mnuFileConnectAs.Text = "&Connect As"
		'
		'mnuFileSep4
		'
		Me.mnuFileSep4.Name = "mnuFileSep4"
		Me.mnuFileSep4.Size = New System.Drawing.Size(265, 6)
		'
		'mnuFileExport
		'
		Me.mnuFileExport.Image = CType(resources.GetObject("mnuFileExport.Image"), System.Drawing.Image)
		Me.mnuFileExport.Name = "mnuFileExport"
		Me.mnuFileExport.ShortcutKeys = System.Windows.Forms.Keys.F7
		Me.mnuFileExport.Size = New System.Drawing.Size(268, 22)
		Me.mnuFileExport.Text = "&Export"
		'
		'PasteMenuItem
		'
		Me.PasteMenuItem.Image = CType(resources.GetObject("mnuFileEmail.Image"), System.Drawing.Image)
		Me.PasteMenuItem.Name = "mnuFileEmail"
		Me.PasteMenuItem.Size = New System.Drawing.Size(268, 22)
		Me.PasteMenuItem.Text = "E-m&ail"
		'
		'mnuFileSep5
		'
		Me.mnuFileSep5.Name = "mnuFileSep5"
		Me.mnuFileSep5.Size = New System.Drawing.Size(265, 6)
		'
		'mnuFilePreview
		'
		Me.mnuFilePreview.Image = CType(resources.GetObject("mnuFilePreview.Image"), System.Drawing.Image)
		Me.mnuFilePreview.Name = "mnuFilePreview"
		Me.mnuFilePreview.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
		Me.mnuFilePreview.Size = New System.Drawing.Size(268, 22)
		Me.mnuFilePreview.Text = "&Print/Preview"
		Me.mnuFilePreview.Visible = False
		'
		'mnuFileSep6
		'
		Me.mnuFileSep6.Name = "mnuFileSep6"
		Me.mnuFileSep6.Size = New System.Drawing.Size(265, 6)
		Me.mnuFileSep6.Visible = False
		'
		'mnuFileExit
		'
		Me.mnuFileExit.Name = "mnuFileExit"
		Me.mnuFileExit.Size = New System.Drawing.Size(268, 22)
		Me.mnuFileExit.Text = "E&xit"
		'
		'mnuView
		'
		Me.mnuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuViewRefreshData, Me.ExitMenuItem, Me.mnuActionPane})
		Me.mnuView.MergeAction = System.Windows.Forms.MergeAction.Remove
		Me.mnuView.Name = "mnuView"
		Me.mnuView.Size = New System.Drawing.Size(44, 20)
		Me.mnuView.Text = "&View"
		'
		'mnuViewRefreshData
		'
		Me.mnuViewRefreshData.Image = CType(resources.GetObject("mnuViewRefreshData.Image"), System.Drawing.Image)
		Me.mnuViewRefreshData.Name = "mnuViewRefreshData"
		Me.mnuViewRefreshData.ShortcutKeys = System.Windows.Forms.Keys.F5
		Me.mnuViewRefreshData.Size = New System.Drawing.Size(202, 22)
		Me.mnuViewRefreshData.Text = "Refresh &Data"
		'
		'ExitMenuItem
		'
		Me.ExitMenuItem.Image = CType(resources.GetObject("mnuViewCustomize.Image"), System.Drawing.Image)
		Me.ExitMenuItem.Name = "mnuViewCustomize"
		Me.ExitMenuItem.Size = New System.Drawing.Size(202, 22)
		Me.ExitMenuItem.Text = "Add/Remove columns..."
		'
		'mnuActionPane
		'
		Me.mnuActionPane.Checked = True
		Me.mnuActionPane.CheckOnClick = True
		Me.mnuActionPane.CheckState = System.Windows.Forms.CheckState.Checked
		Me.mnuActionPane.Name = "mnuActionPane"
		Me.mnuActionPane.Size = New System.Drawing.Size(202, 22)
		Me.mnuActionPane.Text = "&Reports Pane"
		Me.mnuActionPane.Visible = False
		'
		'WindowMenuItem3
		'
		Me.WindowMenuItem3.Name = "SettingsToolStripMenuItem"
		Me.WindowMenuItem3.Size = New System.Drawing.Size(61, 20)
		Me.WindowMenuItem3.Text = "&Settings"
		'
		'ToolsMenuItem
		'
		Me.ToolsMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuToolsPowerExport, Me.UndoMenuItem, Me.AboutMenuItem})
		Me.ToolsMenuItem.Name = "mnuTools"
		Me.ToolsMenuItem.Size = New System.Drawing.Size(48, 20)
		Me.ToolsMenuItem.Text = "&Tools"
		Me.ToolsMenuItem.Visible = False
		'
		'mnuToolsPowerExport
		'
		Me.mnuToolsPowerExport.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPowerExportObjectReports, Me.CustomReportsItem, Me.mnuPowerExportForestReports, Me.mnuPowerExportPermissionsReports, Me.mnuPowerExportCustom, Me.RedoMenuItem, Me.HelpMenuItem2, Me.ReportTypeMenuItem, Me.mnuPowerExportSep1, Me.mnuPowerExportScheduledTasks})
		Me.mnuToolsPowerExport.Image = CType(resources.GetObject("mnuToolsPowerExport.Image"), System.Drawing.Image)
		Me.mnuToolsPowerExport.Name = "mnuToolsPowerExport"
		Me.mnuToolsPowerExport.Size = New System.Drawing.Size(227, 22)
		Me.mnuToolsPowerExport.Text = "&Power Export"
		Me.mnuToolsPowerExport.Visible = False
		'
		'mnuPowerExportObjectReports
		'
		Me.mnuPowerExportObjectReports.Name = "mnuPowerExportObjectReports"
		Me.mnuPowerExportObjectReports.Size = New System.Drawing.Size(233, 22)
		Me.mnuPowerExportObjectReports.Text = "&Object Reports..."
		'
		'CustomReportsItem
		'
		Me.CustomReportsItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SaveMenuItem, Me.PrintMenuItem})
		Me.CustomReportsItem.Image = CType(resources.GetObject("mnuPowerExportBuiltinReports.Image"), System.Drawing.Image)
		Me.CustomReportsItem.Name = "mnuPowerExportBuiltinReports"
		Me.CustomReportsItem.Size = New System.Drawing.Size(233, 22)
		Me.CustomReportsItem.Text = "Built-in Reports..."
		'
		'SaveMenuItem
		'
		Me.SaveMenuItem.Name = "mnuPowerExportBRObjectReports"
		Me.SaveMenuItem.Size = New System.Drawing.Size(210, 22)
		Me.SaveMenuItem.Text = "Built-in Object Reports..."
		'
		'PrintMenuItem
		'
		Me.PrintMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.PrintMenuItem.Name = "mnuPowerExportBRScurityReports"
		Me.PrintMenuItem.Size = New System.Drawing.Size(210, 22)
		Me.PrintMenuItem.Text = "Built-in Security Reports..."
		'
		'mnuPowerExportForestReports
		'
		Me.mnuPowerExportForestReports.Image = CType(resources.GetObject("mnuPowerExportForestReports.Image"), System.Drawing.Image)
		Me.mnuPowerExportForestReports.Name = "mnuPowerExportForestReports"
		Me.mnuPowerExportForestReports.Size = New System.Drawing.Size(233, 22)
		Me.mnuPowerExportForestReports.Text = "&Forest Reports..."
		'
		'mnuPowerExportPermissionsReports
		'
		Me.mnuPowerExportPermissionsReports.Image = CType(resources.GetObject("mnuPowerExportPermissionsReports.Image"), System.Drawing.Image)
		Me.mnuPowerExportPermissionsReports.Name = "mnuPowerExportPermissionsReports"
		Me.mnuPowerExportPermissionsReports.Size = New System.Drawing.Size(233, 22)
		Me.mnuPowerExportPermissionsReports.Text = "Per&missions Reports..."
		'
		'mnuPowerExportCustom
		'
		Me.mnuPowerExportCustom.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExportCustomReportsMenuItem, Me.RefreshMenuItem})
		Me.mnuPowerExportCustom.Image = CType(resources.GetObject("mnuPowerExportCustom.Image"), System.Drawing.Image)
		Me.mnuPowerExportCustom.Name = "mnuPowerExportCustom"
		Me.mnuPowerExportCustom.Size = New System.Drawing.Size(233, 22)
		Me.mnuPowerExportCustom.Text = "Custom "
		'
		'ExportCustomReportsMenuItem
		'
		Me.ExportCustomReportsMenuItem.Name = "mnuPowerExportCustomReports"
		Me.ExportCustomReportsMenuItem.Size = New System.Drawing.Size(200, 22)
		Me.ExportCustomReportsMenuItem.Text = "Custom Reports..."
		'
		'RefreshMenuItem
		'
		Me.RefreshMenuItem.Name = "mnuPowerExportCustomLDAPQueries"
		Me.RefreshMenuItem.Size = New System.Drawing.Size(200, 22)
		Me.RefreshMenuItem.Text = "Custom LDAP Queries..."
		'
		'RedoMenuItem
		'
		Me.RedoMenuItem.Image = CType(resources.GetObject("mnuPowerExportADSummaryReports.Image"), System.Drawing.Image)
		Me.RedoMenuItem.Name = "mnuPowerExportADSummaryReports"
		Me.RedoMenuItem.Size = New System.Drawing.Size(233, 22)
		Me.RedoMenuItem.Text = "AD &Summary Reports..."
		'
		'HelpMenuItem2
		'
		Me.HelpMenuItem2.Image = CType(resources.GetObject("mnuPowerExportQuickReports.Image"), System.Drawing.Image)
		Me.HelpMenuItem2.Name = "mnuPowerExportQuickReports"
		Me.HelpMenuItem2.Size = New System.Drawing.Size(233, 22)
		Me.HelpMenuItem2.Text = "&Quick Reports..."
		'
		'ReportTypeMenuItem
		'
		Me.ReportTypeMenuItem.Name = "mnuPowerExportTerminalServicesReports"
		Me.ReportTypeMenuItem.Size = New System.Drawing.Size(233, 22)
		Me.ReportTypeMenuItem.Text = "Terminal Services Reports..."
		'
		'mnuPowerExportSep1
		'
		Me.mnuPowerExportSep1.Name = "mnuPowerExportSep1"
		Me.mnuPowerExportSep1.Size = New System.Drawing.Size(230, 6)
		'
		'mnuPowerExportScheduledTasks
		'
		Me.mnuPowerExportScheduledTasks.Image = CType(resources.GetObject("mnuPowerExportScheduledTasks.Image"), System.Drawing.Image)
		Me.mnuPowerExportScheduledTasks.Name = "mnuPowerExportScheduledTasks"
		Me.mnuPowerExportScheduledTasks.Size = New System.Drawing.Size(233, 22)
		Me.mnuPowerExportScheduledTasks.Text = "Power Export Scheduled &Tasks"
		'
		'UndoMenuItem
		'
		Me.UndoMenuItem.Image = CType(resources.GetObject("OptionsToolStripMenuItem.Image"), System.Drawing.Image)
		Me.UndoMenuItem.Name = "OptionsToolStripMenuItem"
		Me.UndoMenuItem.Size = New System.Drawing.Size(227, 22)
		Me.UndoMenuItem.Text = "&Configuration Settings..."
		'
		'AboutMenuItem
		'
		Me.AboutMenuItem.Image = CType(resources.GetObject("mnuFileNewConnectionMGR.Image"), System.Drawing.Image)
		Me.AboutMenuItem.Name = "mnuFileNewConnectionMGR"
		Me.AboutMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.T), System.Windows.Forms.Keys)
		Me.AboutMenuItem.Size = New System.Drawing.Size(227, 22)
		Me.AboutMenuItem.Text = "Connec&tion Manager"
		'
		'mnuWindow
		'
		Me.mnuWindow.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuWindowTileHoriz, Me.mnuWindowTileVert, Me.mnuWindowCascade, Me.mnuWindowArrange})
		Me.mnuWindow.Name = "mnuWindow"
		Me.mnuWindow.Size = New System.Drawing.Size(63, 20)
		Me.mnuWindow.Text = "&Window"
		'
		'mnuWindowTileHoriz
		'
		Me.mnuWindowTileHoriz.Name = "mnuWindowTileHoriz"
		Me.mnuWindowTileHoriz.Size = New System.Drawing.Size(160, 22)
		Me.mnuWindowTileHoriz.Text = "Tile &Horizontally"
		'
		'mnuWindowTileVert
		'
		Me.mnuWindowTileVert.Name = "mnuWindowTileVert"
		Me.mnuWindowTileVert.Size = New System.Drawing.Size(160, 22)
		Me.mnuWindowTileVert.Text = "Tile &Vertically"
		'
		'mnuWindowCascade
		'
		Me.mnuWindowCascade.Name = "mnuWindowCascade"
		Me.mnuWindowCascade.Size = New System.Drawing.Size(160, 22)
		Me.mnuWindowCascade.Text = "&Cascade"
		'
		'mnuWindowArrange
		'
		Me.mnuWindowArrange.Name = "mnuWindowArrange"
		Me.mnuWindowArrange.Size = New System.Drawing.Size(160, 22)
		Me.mnuWindowArrange.Text = "Arrange &Icons"
		'
		'mnuHelp
		'
		Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpContents, Me.mnuHelpSep1, Me.mnuHelpTips, Me.mnuHelpSep2, Me.mnuHelpReadMe, Me.mnuHelpSep3, Me.mnuHelpAbout})
		Me.mnuHelp.MergeAction = System.Windows.Forms.MergeAction.Remove
		Me.mnuHelp.Name = "mnuHelp"
		Me.mnuHelp.Size = New System.Drawing.Size(44, 20)
		Me.mnuHelp.Text = "&Help"
		'
		'mnuHelpContents
		'
		Me.mnuHelpContents.Image = CType(resources.GetObject("mnuHelpContents.Image"), System.Drawing.Image)
		Me.mnuHelpContents.Name = "mnuHelpContents"
		Me.mnuHelpContents.Size = New System.Drawing.Size(237, 22)
		Me.mnuHelpContents.Text = "&Contents"
		'
		'mnuHelpSep1
		'
		Me.mnuHelpSep1.Name = "mnuHelpSep1"
		Me.mnuHelpSep1.Size = New System.Drawing.Size(234, 6)
		'
		'mnuHelpTips
		'
		Me.mnuHelpTips.Name = "mnuHelpTips"
		Me.mnuHelpTips.Size = New System.Drawing.Size(237, 22)
		Me.mnuHelpTips.Text = "&Tips"
		'
		'mnuHelpSep2
		'
		Me.mnuHelpSep2.Name = "mnuHelpSep2"
		Me.mnuHelpSep2.Size = New System.Drawing.Size(234, 6)
		'
		'mnuHelpReadMe
		'
		Me.mnuHelpReadMe.Name = "mnuHelpReadMe"
		Me.mnuHelpReadMe.Size = New System.Drawing.Size(237, 22)
		Me.mnuHelpReadMe.Text = "&Readme"
		'
		'mnuHelpSep3
		'
		Me.mnuHelpSep3.Name = "mnuHelpSep3"
		Me.mnuHelpSep3.Size = New System.Drawing.Size(234, 6)
		'
		'mnuHelpAbout
		'
		Me.mnuHelpAbout.Name = "mnuHelpAbout"
		Me.mnuHelpAbout.Size = New System.Drawing.Size(237, 22)
		Me.mnuHelpAbout.Text = "&About ARK for Active Directory"
		'
		'HoverMenuItem
		'
		Me.HoverMenuItem.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
		Me.HoverMenuItem.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.HoverMenuItem.ForeColor = System.Drawing.Color.MediumBlue
		Me.HoverMenuItem.Image = CType(resources.GetObject("tspMenuItemShiftingEditionTypes.Image"), System.Drawing.Image)
		Me.HoverMenuItem.Name = "tspMenuItemShiftingEditionTypes"
		Me.HoverMenuItem.Size = New System.Drawing.Size(156, 20)
		Me.HoverMenuItem.Text = "Shift to Advanced Edition"
		Me.HoverMenuItem.Visible = False
		'
		'sbrMain
		'
		Me.sbrMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.custom, Me.msg})
		Me.sbrMain.Location = New System.Drawing.Point(0, 378)
		Me.sbrMain.Name = "sbrMain"
		Me.sbrMain.Size = New System.Drawing.Size(860, 22)
		Me.sbrMain.TabIndex = 15
		Me.sbrMain.Text = "StatusStrip1"
		'
		'custom
		'
		Me.custom.AutoSize = False
		Me.custom.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.custom.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
		Me.custom.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner
		Me.custom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.custom.Image = CType(resources.GetObject("custom.Image"), System.Drawing.Image)
		Me.custom.Margin = New System.Windows.Forms.Padding(0)
		Me.custom.Name = "custom"
		Me.custom.Size = New System.Drawing.Size(100, 22)
		Me.custom.Tag = "custom"
		Me.custom.Text = "  Customized  "
		Me.custom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.custom.Visible = False
		'
		'msg
		'
		Me.msg.BackColor = System.Drawing.SystemColors.Control
		Me.msg.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.msg.ForeColor = System.Drawing.SystemColors.ControlText
		Me.msg.Name = "msg"
		Me.msg.Size = New System.Drawing.Size(845, 17)
		Me.msg.Spring = True
		Me.msg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'ReportToolBar
		'
		Me.ReportToolBar.BackColor = System.Drawing.SystemColors.Control
		Me.ReportToolBar.Dock = System.Windows.Forms.DockStyle.Left
		Me.ReportToolBar.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ReportToolBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.ReportToolBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReportToolBarSeparator, Me.ActionToolbarButton, Me.ActionSeparator})
		Me.ReportToolBar.Location = New System.Drawing.Point(0, 78)
		Me.ReportToolBar.Name = "tbAction"
		Me.ReportToolBar.Size = New System.Drawing.Size(32, 300)
		Me.ReportToolBar.TabIndex = 18
		Me.ReportToolBar.Text = "ToolStrip1"
		Me.ReportToolBar.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical270
		Me.ReportToolBar.Visible = False
		'
		'ReportToolBarSeparator
		'
		Me.ReportToolBarSeparator.Name = "ToolStripSeparator1"
		Me.ReportToolBarSeparator.Size = New System.Drawing.Size(21, 6)
		Me.ReportToolBarSeparator.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical270
		'
		'ActionToolbarButton
		'
		Me.ActionToolbarButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ActionToolbarButton.Image = CType(resources.GetObject("tlpShowActionFrame.Image"), System.Drawing.Image)
		Me.ActionToolbarButton.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ActionToolbarButton.Name = "tlpShowActionFrame"
		Me.ActionToolbarButton.Size = New System.Drawing.Size(21, 109)
		Me.ActionToolbarButton.Text = "List of Reports"
		Me.ActionToolbarButton.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical270
		Me.ActionToolbarButton.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
		'
		'ActionSeparator
		'
		Me.ActionSeparator.Name = "ToolStripSeparator2"
		Me.ActionSeparator.Size = New System.Drawing.Size(21, 6)
		Me.ActionSeparator.TextDirection = System.Windows.Forms.ToolStripTextDirection.Vertical270
		'
		'fraActionPane
		'
		Me.fraActionPane.BackColor = System.Drawing.SystemColors.Window
		Me.fraActionPane.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.fraActionPane.Controls.Add(Me.pbDown)
		Me.fraActionPane.Controls.Add(Me.UpPictureBox)
		Me.fraActionPane.Controls.Add(Me.AzurefraStandardAction)
		Me.fraActionPane.Controls.Add(Me.fraStandardAction)
		Me.fraActionPane.Controls.Add(Me.CollapsePictureBox)
		Me.fraActionPane.Controls.Add(Me.ThumbnailPictureBox)
		Me.fraActionPane.Dock = System.Windows.Forms.DockStyle.Left
		Me.fraActionPane.Location = New System.Drawing.Point(0, 78)
		Me.fraActionPane.Name = "fraActionPane"
		Me.fraActionPane.Size = New System.Drawing.Size(250, 300)
		Me.fraActionPane.TabIndex = 20
		'
		'pbDown
		'
		Me.pbDown.Image = CType(resources.GetObject("pbDown.Image"), System.Drawing.Image)
		Me.pbDown.Location = New System.Drawing.Point(126, 502)
		Me.pbDown.Name = "pbDown"
		Me.pbDown.Size = New System.Drawing.Size(16, 16)
		Me.pbDown.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.pbDown.TabIndex = 9
		Me.pbDown.TabStop = False
		Me.pbDown.Visible = False
		'
		'UpPictureBox
		'
		Me.UpPictureBox.Image = CType(resources.GetObject("pbUP.Image"), System.Drawing.Image)
		Me.UpPictureBox.Location = New System.Drawing.Point(104, 502)
		Me.UpPictureBox.Name = "pbUP"
		Me.UpPictureBox.Size = New System.Drawing.Size(16, 16)
		Me.UpPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.UpPictureBox.TabIndex = 8
		Me.UpPictureBox.TabStop = False
		Me.UpPictureBox.Visible = False
		'
		'AzurefraStandardAction
		'
		Me.AzurefraStandardAction.BackColor = System.Drawing.SystemColors.Control
		Me.AzurefraStandardAction.Controls.Add(Me.AzureTvwActionStandard)
		Me.AzurefraStandardAction.Controls.Add(Me.ActionButton2)
		Me.AzurefraStandardAction.Controls.Add(Me.ActionPictureBox)
		Me.AzurefraStandardAction.Dock = System.Windows.Forms.DockStyle.Fill
		Me.AzurefraStandardAction.Location = New System.Drawing.Point(0, 0)
		Me.AzurefraStandardAction.Name = "AzurefraStandardAction"
		Me.AzurefraStandardAction.Size = New System.Drawing.Size(248, 298)
		Me.AzurefraStandardAction.TabIndex = 14
		'
		'AzureTvwActionStandard
		'
		Me.AzureTvwActionStandard.Cursor = System.Windows.Forms.Cursors.Default
		Me.AzureTvwActionStandard.Dock = System.Windows.Forms.DockStyle.Fill
		Me.AzureTvwActionStandard.Font = New System.Drawing.Font("Tahoma", 10.0!)
		Me.AzureTvwActionStandard.HideSelection = False
		Me.AzureTvwActionStandard.ImageIndex = 0
		Me.AzureTvwActionStandard.ImageList = Me.AzureImageList
		Me.AzureTvwActionStandard.Indent = 20
		Me.AzureTvwActionStandard.ItemHeight = 25
		Me.AzureTvwActionStandard.Location = New System.Drawing.Point(0, 0)
		Me.AzureTvwActionStandard.Name = "AzureTvwActionStandard"
		ListofUsers.ImageIndex = 0
		ListofUsers.Name = "ListofUsers"
		ListofUsers.SelectedImageIndex = 0
		ListofUsers.Tag = "tblListofUsers"
		ListofUsers.Text = "List of Users"
		DisabledAccounts.ImageIndex = 0
		DisabledAccounts.Name = "DisabledAccounts"
		DisabledAccounts.SelectedImageIndex = 0
		DisabledAccounts.Tag = "tblDisabledAccounts"
		DisabledAccounts.Text = "Disabled Accounts"
		ListofExternalUsers.ImageIndex = 0
		ListofExternalUsers.Name = "ListofExternalUsers"
		ListofExternalUsers.SelectedImageIndex = 0
		ListofExternalUsers.Tag = "tblListofExternalUsers"
		ListofExternalUsers.Text = "List of External Users"
		ListofUsersWithAdminRoles.ImageIndex = 0
		ListofUsersWithAdminRoles.Name = "ListofUsersWithAdminRoles"
		ListofUsersWithAdminRoles.SelectedImageIndex = 0
		ListofUsersWithAdminRoles.Tag = "tblListofUserswithAdminRoles"
		ListofUsersWithAdminRoles.Text = "List of Users with Admin Roles"
		RecentlyCreatedUsers.ImageIndex = 0
		RecentlyCreatedUsers.Name = "RecentlyCreatedUsers"
		RecentlyCreatedUsers.SelectedImageIndex = 0
		RecentlyCreatedUsers.Tag = "tblRecentlyAddedUsers"
		RecentlyCreatedUsers.Text = "Recently Created Users"
		RecentlyDeletedUsers.ImageIndex = 0
		RecentlyDeletedUsers.Name = "RecentlyDeletedUsers"
		RecentlyDeletedUsers.SelectedImageIndex = 0
		RecentlyDeletedUsers.Tag = "tblRecentlyDeletedUSers"
		RecentlyDeletedUsers.Text = "Recently Deleted Users"
		RecentUserLogon.ImageIndex = 0
		RecentUserLogon.Name = "RecentUserLogon"
		RecentUserLogon.SelectedImageIndex = 0
		RecentUserLogon.Tag = "tblRecentUserLogon"
		RecentUserLogon.Text = "Recent User Logon"
		RecentPasswordChanges.ImageIndex = 0
		RecentPasswordChanges.Name = "RecentPasswordChanges"
		RecentPasswordChanges.SelectedImageIndex = 0
		RecentPasswordChanges.Tag = "tblRecentPasswordChanges"
		RecentPasswordChanges.Text = "Recent Password Changes"
		Users_Whose_Password_Never_Expire.ImageIndex = 0
		Users_Whose_Password_Never_Expire.Name = "Users_Whose_Password_Never_Expire"
		Users_Whose_Password_Never_Expire.SelectedImageIndex = 0
		Users_Whose_Password_Never_Expire.Tag = "tblUsers_Whose_Password_Never_Expire"
		Users_Whose_Password_Never_Expire.Text = "Users whose password never expire"
		UserPermissions.ImageIndex = 0
		UserPermissions.Name = "UserPermissions"
		UserPermissions.SelectedImageIndex = 0
		UserPermissions.Tag = "tblUserPermissions"
		UserPermissions.Text = "User Permissions"
		AzureUsers.ImageKey = "User.png"
		AzureUsers.Name = "AzureUsers"
		AzureUsers.NodeFont = New System.Drawing.Font("Tahoma", 10.0!)
		AzureUsers.SelectedImageKey = "User.png"
		AzureUsers.Tag = "tblUser"
		AzureUsers.Text = "Azure AD Users"
		ListofGroups.ImageIndex = 1
		ListofGroups.Name = "ListofGroups"
		ListofGroups.SelectedImageIndex = 1
		ListofGroups.Tag = "tblListofGroups"
		ListofGroups.Text = "List of Groups"
		RecentlyCreatedGroups.ImageIndex = 1
		RecentlyCreatedGroups.Name = "RecentlyCreatedGroups"
		RecentlyCreatedGroups.SelectedImageIndex = 1
		RecentlyCreatedGroups.Tag = "tblRecentlyCreatedGroups"
		RecentlyCreatedGroups.Text = "Recently Created Groups"
		Group_that_have_no_members.ImageIndex = 1
		Group_that_have_no_members.Name = "Group_that_have_no_members"
		Group_that_have_no_members.SelectedImageIndex = 1
		Group_that_have_no_members.Tag = "tblGroupthathavenomembers"
		Group_that_have_no_members.Text = "Group that have no members"
		Group_that_are_not_a_member_of_anyother_group.ImageIndex = 1
		Group_that_are_not_a_member_of_anyother_group.Name = "Group_that_are_not_a_member_of_anyother_group"
		Group_that_are_not_a_member_of_anyother_group.SelectedImageIndex = 1
		Group_that_are_not_a_member_of_anyother_group.Tag = "tblGroup_that_are_not_a_member_of_anyother_group"
		Group_that_are_not_a_member_of_anyother_group.Text = "Group that are not a member of any other group"
		ListofDistributionGroups.ImageIndex = 1
		ListofDistributionGroups.Name = "ListofDistributionGroups"
		ListofDistributionGroups.SelectedImageIndex = 1
		ListofDistributionGroups.Tag = "tblDistributionGroups"
		ListofDistributionGroups.Text = "List of Distribution Groups"
		ListofSecurityGroups.ImageIndex = 1
		ListofSecurityGroups.Name = "ListofSecurityGroup"
		ListofSecurityGroups.SelectedImageIndex = 1
		ListofSecurityGroups.Tag = "tblSecurityGroups"
		ListofSecurityGroups.Text = "List of Security Groups"
		ListofOfficeGroups.ImageIndex = 1
		ListofOfficeGroups.Name = "ListofOfficeGroups"
		ListofOfficeGroups.SelectedImageIndex = 1
		ListofOfficeGroups.Tag = "tblOfficeGroups"
		ListofOfficeGroups.Text = "List of Office 365 Groups"
		AzureGroups.ImageKey = "Group.png"
		AzureGroups.Name = "AzureGroups"
		AzureGroups.NodeFont = New System.Drawing.Font("Tahoma", 10.0!)
		AzureGroups.SelectedImageKey = "Group.png"
		AzureGroups.Tag = "tblGroup"
		AzureGroups.Text = "Azure AD Groups"
		ListofContacts.ImageIndex = 2
		ListofContacts.Name = "ListofContacts"
		ListofContacts.SelectedImageIndex = 2
		ListofContacts.Tag = "tblListofContacts"
		ListofContacts.Text = "List of Contacts"
		AzureContacts.ImageIndex = 2
		AzureContacts.Name = "AzureContacts"
		AzureContacts.SelectedImageIndex = 2
		AzureContacts.Tag = "tblContacts"
		AzureContacts.Text = "Azure AD Contacts"
		ListofDomains.ImageIndex = 4
		ListofDomains.Name = "ListofDomains"
		ListofDomains.SelectedImageIndex = 4
		ListofDomains.Tag = "tblListofDomains"
		ListofDomains.Text = "List of domains"
		DomainSummary.ImageIndex = 4
		DomainSummary.Name = "DomainSummary"
		DomainSummary.SelectedImageIndex = 4
		DomainSummary.Tag = "tblDomainSummary"
		DomainSummary.Text = "Domain Summary"
		AzureDomains.ImageIndex = 4
		AzureDomains.Name = "AzureDomains"
		AzureDomains.SelectedImageIndex = 4
		AzureDomains.Tag = "tblDomains"
		AzureDomains.Text = "Azure AD Domains"
		ListofRoles.ImageIndex = 6
		ListofRoles.Name = "ListofRoles"
		ListofRoles.SelectedImageIndex = 6
		ListofRoles.Tag = "tblListofRoles"
		ListofRoles.Text = "List of Roles"
		ListofUsersandtheirRoles.ImageIndex = 6
		ListofUsersandtheirRoles.Name = "ListofUsersandtheirRoles"
		ListofUsersandtheirRoles.SelectedImageIndex = 6
		ListofUsersandtheirRoles.Tag = "tblListofUsersandtheirRoles"
		ListofUsersandtheirRoles.Text = "List of Users and their Roles"
		AzureRoles.ImageIndex = 6
		AzureRoles.Name = "AzureRoles"
		AzureRoles.SelectedImageIndex = 6
		AzureRoles.Tag = "tblAzureRoles"
		AzureRoles.Text = "Azure AD Roles"
		CompanyInformations.ImageIndex = 8
		CompanyInformations.Name = "CompanyInformations"
		CompanyInformations.SelectedImageIndex = 8
		CompanyInformations.Tag = "tblCompanyInformations"
		CompanyInformations.Text = "Company Information"
		PartnerInformation.ImageIndex = 8
		PartnerInformation.Name = "PartnerInformation"
		PartnerInformation.SelectedImageIndex = 8
		PartnerInformation.Tag = "tblPartnerInformation"
		PartnerInformation.Text = "Partner Information"
		TenantInformation.ImageIndex = 8
		TenantInformation.Name = "TenantInformation"
		TenantInformation.SelectedImageIndex = 8
		TenantInformation.Tag = "tblTenantInformation"
		TenantInformation.Text = "Tenant Information"
		AuditLog.ImageIndex = 7
		AuditLog.Name = "AuditLog"
		AuditLog.SelectedImageIndex = 7
		AuditLog.Tag = "tblAuditLog"
		AuditLog.Text = "Audit Log"
		Me.AzureTvwActionStandard.Nodes.AddRange(New System.Windows.Forms.TreeNode() {AzureUsers, AzureGroups, AzureContacts, AzureDomains, AzureRoles, TenantInformation, AuditLog})
		Me.AzureTvwActionStandard.SelectedImageIndex = 0
		Me.AzureTvwActionStandard.ShowLines = False
		Me.AzureTvwActionStandard.Size = New System.Drawing.Size(248, 298)
		Me.AzureTvwActionStandard.TabIndex = 0
		'
		'AzureImageList
		'
		Me.AzureImageList.ImageStream = CType(resources.GetObject("AzureImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.AzureImageList.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.AzureImageList.Images.SetKeyName(0, "User.png")
		Me.AzureImageList.Images.SetKeyName(1, "Group.png")
		Me.AzureImageList.Images.SetKeyName(2, "Contacts.png")
		Me.AzureImageList.Images.SetKeyName(3, "Azure_Domain_Report.png")
		Me.AzureImageList.Images.SetKeyName(4, "Azure_Domain.png")
		Me.AzureImageList.Images.SetKeyName(5, "License_Report.png")
		Me.AzureImageList.Images.SetKeyName(6, "Azure_Roles.png")
		Me.AzureImageList.Images.SetKeyName(7, "Azure_Log.png")
		Me.AzureImageList.Images.SetKeyName(8, "Azure_Tenant.png")
		Me.AzureImageList.Images.SetKeyName(9, "AddAlternate.png")
		'
		'ActionButton2
		'
		Me.ActionButton2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.ActionButton2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ActionButton2.Location = New System.Drawing.Point(172, 269)
		Me.ActionButton2.Name = "Button1"
		Me.ActionButton2.Size = New System.Drawing.Size(72, 26)
		Me.ActionButton2.TabIndex = 9
		Me.ActionButton2.Text = "Open"
		Me.ActionButton2.UseVisualStyleBackColor = True
		Me.ActionButton2.Visible = False
		'
		'ActionPictureBox
		'
		Me.ActionPictureBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.ActionPictureBox.BackColor = System.Drawing.SystemColors.Control
		Me.ActionPictureBox.Location = New System.Drawing.Point(186, 206)
		Me.ActionPictureBox.Name = "PictureBox1"
		Me.ActionPictureBox.Size = New System.Drawing.Size(16, 39)
		Me.ActionPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.ActionPictureBox.TabIndex = 1
		Me.ActionPictureBox.TabStop = False
		Me.ActionPictureBox.Visible = False
		'
		'fraStandardAction
		'
		Me.fraStandardAction.BackColor = System.Drawing.SystemColors.Control
		Me.fraStandardAction.Controls.Add(Me.TvwActionStandard)
		Me.fraStandardAction.Controls.Add(Me.ActionButton)
		Me.fraStandardAction.Controls.Add(Me.PreviewPictureBox)
		Me.fraStandardAction.Dock = System.Windows.Forms.DockStyle.Fill
		Me.fraStandardAction.Location = New System.Drawing.Point(0, 0)
		Me.fraStandardAction.Name = "fraStandardAction"
		Me.fraStandardAction.Size = New System.Drawing.Size(248, 298)
		Me.fraStandardAction.TabIndex = 13
		'
		'TvwActionStandard
		'
		Me.TvwActionStandard.Cursor = System.Windows.Forms.Cursors.Default
		Me.TvwActionStandard.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TvwActionStandard.Font = New System.Drawing.Font("Tahoma", 10.0!)
		Me.TvwActionStandard.FullRowSelect = True
		Me.TvwActionStandard.HideSelection = False
		Me.TvwActionStandard.ImageIndex = 0
		Me.TvwActionStandard.ImageList = Me.img16by16
		Me.TvwActionStandard.Indent = 20
		Me.TvwActionStandard.ItemHeight = 25
		Me.TvwActionStandard.Location = New System.Drawing.Point(0, 0)
		Me.TvwActionStandard.Name = "TvwActionStandard"
		ADSummaryReports.ImageKey = "adsummary"
		ADSummaryReports.Name = "ADSummaryReports"
		ADSummaryReports.NodeFont = New System.Drawing.Font("Tahoma", 10.0!)
		ADSummaryReports.SelectedImageKey = "adsummary"
		ADSummaryReports.Text = "AD Summary Reports     "
		QuickReports.ImageKey = "quickreport"
		QuickReports.Name = "QuickReports"
		QuickReports.NodeFont = New System.Drawing.Font("Tahoma", 10.0!)
		QuickReports.SelectedImageKey = "quickreport"
		QuickReports.Text = "Quick Reports     "
		TerminalServices.ImageKey = "TerminalService"
		TerminalServices.Name = "TerminalServices"
		TerminalServices.NodeFont = New System.Drawing.Font("Tahoma", 10.0!)
		TerminalServices.SelectedImageKey = "TerminalService"
		TerminalServices.Text = "Terminal Services Reports"
		PermissionReports.ImageKey = "user rights.ico"
		PermissionReports.Name = "PermissionReports"
		PermissionReports.NodeFont = New System.Drawing.Font("Tahoma", 10.0!)
		PermissionReports.SelectedImageKey = "user rights.ico"
		PermissionReports.Tag = "SR"
		PermissionReports.Text = "Permissions Reports         "
		CompareReports.ImageKey = "CompareReport"
		CompareReports.Name = "CompareReports"
		CompareReports.NodeFont = New System.Drawing.Font("Tahoma", 10.0!)
		CompareReports.SelectedImageKey = "CompareReport"
		CompareReports.Text = "Compare Reports"
		ObjectReportsNode.ImageKey = "document.ico"
		ObjectReportsNode.Name = "ObjectReports"
		ObjectReportsNode.NodeFont = New System.Drawing.Font("Tahoma", 10.0!)
		ObjectReportsNode.SelectedImageKey = "document.ico"
		ObjectReportsNode.Tag = "SR"
		ObjectReportsNode.Text = "Object Reports    "
		InsightReportsNode.ImageKey = "insight_24_new.ico"
		InsightReportsNode.Name = "InsightReports"
		InsightReportsNode.NodeFont = New System.Drawing.Font("Tahoma", 10.0!)
		InsightReportsNode.SelectedImageKey = "insight_24_new.ico"
		InsightReportsNode.Text = "Insight Reports     "
		ForestReportsNode.ImageKey = "image17.ico"
		ForestReportsNode.Name = "ForestReports"
		ForestReportsNode.NodeFont = New System.Drawing.Font("Tahoma", 10.0!)
		ForestReportsNode.SelectedImageKey = "image17.ico"
		ForestReportsNode.Text = "Forest Reports    "
		BuiltinObjectReports.ImageKey = "Built.ico"
		BuiltinObjectReports.Name = "BuiltinObjectReports"
		BuiltinObjectReports.NodeFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		BuiltinObjectReports.SelectedImageKey = "Built.ico"
		BuiltinObjectReports.Tag = "BR"
		BuiltinObjectReports.Text = "Built-in Object Reports           "
		BuiltinSecurityReports.ImageKey = "Built.ico"
		BuiltinSecurityReports.Name = "BuiltinSecurityReports"
		BuiltinSecurityReports.NodeFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		BuiltinSecurityReports.SelectedImageKey = "Built.ico"
		BuiltinSecurityReports.Text = "Built-in Security Reports          "
		BuiltinReports.ImageKey = "Built.ico"
		BuiltinReports.Name = "BuiltinReports"
		BuiltinReports.NodeFont = New System.Drawing.Font("Tahoma", 10.0!)
		BuiltinReports.SelectedImageIndex = 65
		BuiltinReports.Text = "Built-in Reports"
		CustomReports.ImageKey = "Custom Reports"
		CustomReports.Name = "CustomReports"
		CustomReports.SelectedImageKey = "Custom Reports"
		CustomReports.Text = "Custom Reports"
		Customqueries.ImageKey = "Custom LDAP Queries"
		Customqueries.Name = "Customqueries"
		Customqueries.SelectedImageKey = "Custom LDAP Queries"
		Customqueries.Text = "Custom LDAP Queries"
		CustomNode.ImageKey = "custom report 24x24_old.ico"
		CustomNode.Name = "Custom"
		CustomNode.NodeFont = New System.Drawing.Font("Tahoma", 10.0!)
		CustomNode.SelectedImageKey = "custom report 24x24_old.ico"
		CustomNode.Text = "Custom Reports    "
		Newsearch.Name = "Newsearch"
		Newsearch.Text = "New search"
		Savedsearch.Name = "Savedsearch"
		Savedsearch.Text = "Saved search"
		Accounts.Name = "Accounts"
		Accounts.Text = "Accounts"
		PowerSearchNode.ImageKey = "Powersearch"
		PowerSearchNode.Name = "PowerSearch"
		PowerSearchNode.NodeFont = New System.Drawing.Font("Tahoma", 10.0!)
		PowerSearchNode.SelectedImageKey = "Powersearch"
		PowerSearchNode.Text = "Power Search"
		Me.TvwActionStandard.Nodes.AddRange(New System.Windows.Forms.TreeNode() {ADSummaryReports, QuickReports, TerminalServices, PermissionReports, CompareReports, ObjectReportsNode, InsightReportsNode, ForestReportsNode, BuiltinReports, CustomNode, PowerSearchNode})
		Me.TvwActionStandard.SelectedImageIndex = 0
		Me.TvwActionStandard.ShowLines = False
		Me.TvwActionStandard.Size = New System.Drawing.Size(248, 298)
		Me.TvwActionStandard.TabIndex = 7
		'
		'ActionButton
		'
		Me.ActionButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.ActionButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ActionButton.Location = New System.Drawing.Point(172, 269)
		Me.ActionButton.Name = "cmdOpen"
		Me.ActionButton.Size = New System.Drawing.Size(72, 26)
		Me.ActionButton.TabIndex = 9
		Me.ActionButton.Text = "Open"
		Me.ActionButton.UseVisualStyleBackColor = True
		Me.ActionButton.Visible = False
		'
		'PreviewPictureBox
		'
		Me.PreviewPictureBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.PreviewPictureBox.BackColor = System.Drawing.SystemColors.Control
		Me.PreviewPictureBox.Location = New System.Drawing.Point(186, 206)
		Me.PreviewPictureBox.Name = "pbAutoHide"
		Me.PreviewPictureBox.Size = New System.Drawing.Size(16, 39)
		Me.PreviewPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.PreviewPictureBox.TabIndex = 1
		Me.PreviewPictureBox.TabStop = False
		Me.PreviewPictureBox.Visible = False
		'
		'CollapsePictureBox
		'
		Me.CollapsePictureBox.Image = CType(resources.GetObject("pbHideOFF.Image"), System.Drawing.Image)
		Me.CollapsePictureBox.Location = New System.Drawing.Point(15, 503)
		Me.CollapsePictureBox.Name = "pbHideOFF"
		Me.CollapsePictureBox.Size = New System.Drawing.Size(16, 16)
		Me.CollapsePictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.CollapsePictureBox.TabIndex = 0
		Me.CollapsePictureBox.TabStop = False
		Me.CollapsePictureBox.Visible = False
		'
		'ThumbnailPictureBox
		'
		Me.ThumbnailPictureBox.Image = CType(resources.GetObject("pbHideON.Image"), System.Drawing.Image)
		Me.ThumbnailPictureBox.Location = New System.Drawing.Point(37, 503)
		Me.ThumbnailPictureBox.Name = "pbHideON"
		Me.ThumbnailPictureBox.Size = New System.Drawing.Size(16, 16)
		Me.ThumbnailPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.ThumbnailPictureBox.TabIndex = 1
		Me.ThumbnailPictureBox.TabStop = False
		Me.ThumbnailPictureBox.Visible = False
		'
		'tmrAction
		'
		Me.tmrAction.Interval = 10
		'
		'ImgFilter
		'
		Me.ImgFilter.ImageStream = CType(resources.GetObject("ImgFilter.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.ImgFilter.TransparentColor = System.Drawing.Color.Transparent
		Me.ImgFilter.Images.SetKeyName(0, "Find")
		Me.ImgFilter.Images.SetKeyName(1, "newfilter")
		Me.ImgFilter.Images.SetKeyName(2, "editfilter")
		Me.ImgFilter.Images.SetKeyName(3, "deletefilter")
		Me.ImgFilter.Images.SetKeyName(4, "Go")
		'
		'TempPanelToAvoidFlicker
		'
		Me.TempPanelToAvoidFlicker.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TempPanelToAvoidFlicker.Location = New System.Drawing.Point(250, 78)
		Me.TempPanelToAvoidFlicker.Name = "TempPanelToAvoidFlicker"
		Me.TempPanelToAvoidFlicker.Size = New System.Drawing.Size(610, 300)
		Me.TempPanelToAvoidFlicker.TabIndex = 24
		'
		'ToolStripContextMenu
		'
		Me.ToolStripContextMenu.Name = "PaneMenuGrid"
		Me.ToolStripContextMenu.Size = New System.Drawing.Size(61, 4)
		'
		'pbLogo
		'
		Me.pbLogo.BackColor = System.Drawing.SystemColors.Control
		Me.pbLogo.Cursor = System.Windows.Forms.Cursors.Default
		Me.pbLogo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.pbLogo.ForeColor = System.Drawing.SystemColors.WindowText
		Me.pbLogo.Image = CType(Global.EVRENO.Resources.Active_Dir_Splash_1, System.Drawing.Image)
		Me.pbLogo.Location = New System.Drawing.Point(295, 132)
		Me.pbLogo.Name = "pbLogo"
		Me.pbLogo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.pbLogo.Size = New System.Drawing.Size(96, 96)
		Me.pbLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.pbLogo.TabIndex = 26
		Me.pbLogo.TabStop = False
		Me.pbLogo.Visible = False
		'
		'MainForm
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.AppWorkspace
		Me.ClientSize = New System.Drawing.Size(860, 400)
		Me.Controls.Add(Me.pbLogo)
		Me.Controls.Add(Me.TempPanelToAvoidFlicker)
		Me.Controls.Add(Me.fraActionPane)
		Me.Controls.Add(Me.ReportToolBar)
		Me.Controls.Add(Me.sbrMain)
		Me.Controls.Add(Me.tbrMain)
		Me.Controls.Add(Me.MainMenu1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ContextHelp.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.IsMdiContainer = True
		Me.Location = New System.Drawing.Point(11, 49)
		Me.MainMenuStrip = Me.MainMenu1
		Me.Name = "mdiEVRENO"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ContextHelp.SetShowHelp(Me, True)
		Me.Text = "ARK for Active Directory"
		Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
		Me.mnuContextMenuGrid.ResumeLayout(False)
		Me.mnuContextMenuTreeView.ResumeLayout(False)
		Me.tbrMain.ResumeLayout(False)
		Me.tbrMain.PerformLayout()
		Me.MainMenu1.ResumeLayout(False)
		Me.MainMenu1.PerformLayout()
		Me.sbrMain.ResumeLayout(False)
		Me.sbrMain.PerformLayout()
		Me.ReportToolBar.ResumeLayout(False)
		Me.ReportToolBar.PerformLayout()
		Me.fraActionPane.ResumeLayout(False)
		Me.fraActionPane.PerformLayout()
		CType(Me.pbDown, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.UpPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
		Me.AzurefraStandardAction.ResumeLayout(False)
		Me.AzurefraStandardAction.PerformLayout()
		CType(Me.ActionPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
		Me.fraStandardAction.ResumeLayout(False)
		Me.fraStandardAction.PerformLayout()
		CType(Me.PreviewPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.CollapsePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.ThumbnailPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.pbLogo, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
End Class
End Namespace
