Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AzureAuditLogReportWizard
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
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Added User")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Deleted User")
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Set License Property")
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Reset Password")
        Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Changed User Password")
        Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Changed User License")
        Dim TreeNode7 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Updated User")
        Dim TreeNode8 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Set Property that forces user to change password")
        Dim TreeNode9 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("User login activity")
        Dim TreeNode10 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Failed logins")
        Dim TreeNode11 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Accounts locked activity due to failed logins")
        Dim TreeNode12 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("User administration activities", New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3, TreeNode4, TreeNode5, TreeNode6, TreeNode7, TreeNode8, TreeNode9, TreeNode10, TreeNode11})
        Dim TreeNode13 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Added Group")
        Dim TreeNode14 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Updated Group")
        Dim TreeNode15 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Deleted Group")
        Dim TreeNode16 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Added member to Group")
        Dim TreeNode17 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Removed member from group")
        Dim TreeNode18 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Group administration activities", New System.Windows.Forms.TreeNode() {TreeNode13, TreeNode14, TreeNode15, TreeNode16, TreeNode17})
        Dim TreeNode19 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Added Service Principal")
        Dim TreeNode20 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Remove a service principal from the directory")
        Dim TreeNode21 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Set Delegation Entry")
        Dim TreeNode22 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Removed Credential from a service principal")
        Dim TreeNode23 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Added Delegation Entry")
        Dim TreeNode24 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Added credentials to a service principal")
        Dim TreeNode25 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Removed Delegation Entry")
        Dim TreeNode26 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Application administration activities", New System.Windows.Forms.TreeNode() {TreeNode19, TreeNode20, TreeNode21, TreeNode22, TreeNode23, TreeNode24, TreeNode25})
        Dim TreeNode27 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Added Member to Role")
        Dim TreeNode28 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Removed a user from a Directory Role")
        Dim TreeNode29 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Set Company Contact Information")
        Dim TreeNode30 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Role administration activities", New System.Windows.Forms.TreeNode() {TreeNode27, TreeNode28, TreeNode29})
        Dim TreeNode31 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Added a partner to the directory")
        Dim TreeNode32 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Removed a partner from the directory")
        Dim TreeNode33 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Added Domain to Company")
        Dim TreeNode34 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Removed Domain from Company")
        Dim TreeNode35 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Updated Domain")
        Dim TreeNode36 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Set Domain Authentication")
        Dim TreeNode37 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Verified Domain")
        Dim TreeNode38 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Updated the Federation Settings for a domain")
        Dim TreeNode39 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Verified Email Verified Domain")
        Dim TreeNode40 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Turned On Azure AD Sync")
        Dim TreeNode41 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Set Password Policy")
        Dim TreeNode42 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Set Company Information")
        Dim TreeNode43 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Directory administration activities", New System.Windows.Forms.TreeNode() {TreeNode31, TreeNode32, TreeNode33, TreeNode34, TreeNode35, TreeNode36, TreeNode37, TreeNode38, TreeNode39, TreeNode40, TreeNode41, TreeNode42})
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AzureAuditLogReportWizard))
        Me.ParentPanel = New System.Windows.Forms.Panel()
        Me.ReportSelectionPanel = New System.Windows.Forms.Panel()
        Me.SaveReportCheckBox = New System.Windows.Forms.CheckBox()
        Me.ReportNameTextBox = New System.Windows.Forms.TextBox()
        Me.ReportNameLabel = New System.Windows.Forms.Label()
        Me.UserSelectionGroup = New System.Windows.Forms.GroupBox()
        Me.ShowEventsLabel = New System.Windows.Forms.Label()
        Me.AllUsersRadio = New System.Windows.Forms.RadioButton()
        Me.ShowUsersButton = New System.Windows.Forms.Button()
        Me.SpecificUsersRadio = New System.Windows.Forms.RadioButton()
        Me.DateRangeGroup = New System.Windows.Forms.GroupBox()
        Me.DateRangeLabel = New System.Windows.Forms.Label()
        Me.DayRangeComboBox = New System.Windows.Forms.ComboBox()
        Me.FromLabel = New System.Windows.Forms.Label()
        Me.ToLabel = New System.Windows.Forms.Label()
        Me.FromDatePicker = New System.Windows.Forms.DateTimePicker()
        Me.ToDatePicker = New System.Windows.Forms.DateTimePicker()
        Me.ReportSelectionTree = New System.Windows.Forms.TreeView()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.NextButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.BalloonTipHelper = New System.Windows.Forms.ToolTip(Me.components)
        Me.HeaderPanel = New System.Windows.Forms.Panel()
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
        Me.HeaderSeparator = New System.Windows.Forms.GroupBox()
        Me.BodyPanel = New System.Windows.Forms.Panel()
        Me.FooterPanel = New System.Windows.Forms.Panel()
        Me.FooterSeparator = New System.Windows.Forms.GroupBox()
        Me.ParentPanel.SuspendLayout()
        Me.ReportSelectionPanel.SuspendLayout()
        Me.UserSelectionGroup.SuspendLayout()
        Me.DateRangeGroup.SuspendLayout()
        Me.HeaderPanel.SuspendLayout()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BodyPanel.SuspendLayout()
        Me.FooterPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ParentPanel
        '
        Me.ParentPanel.Controls.Add(Me.ReportSelectionPanel)
        Me.ParentPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ParentPanel.Location = New System.Drawing.Point(0, 0)
        Me.ParentPanel.Name = "ParentPanel"
        Me.ParentPanel.Size = New System.Drawing.Size(708, 365)
        Me.ParentPanel.TabIndex = 1
        '
        'ReportSelectionPanel
        '
        Me.ReportSelectionPanel.Controls.Add(Me.SaveReportCheckBox)
        Me.ReportSelectionPanel.Controls.Add(Me.ReportNameTextBox)
        Me.ReportSelectionPanel.Controls.Add(Me.ReportNameLabel)
        Me.ReportSelectionPanel.Controls.Add(Me.UserSelectionGroup)
        Me.ReportSelectionPanel.Controls.Add(Me.DateRangeGroup)
        Me.ReportSelectionPanel.Controls.Add(Me.ReportSelectionTree)
        Me.ReportSelectionPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportSelectionPanel.Location = New System.Drawing.Point(0, 0)
        Me.ReportSelectionPanel.Name = "ReportSelection"
        Me.ReportSelectionPanel.Size = New System.Drawing.Size(708, 365)
        Me.ReportSelectionPanel.TabIndex = 0
        Me.ReportSelectionPanel.Tag = "1"
        '
        'SaveReportCheckBox
        '
        Me.SaveReportCheckBox.Location = New System.Drawing.Point(271, 275)
        Me.SaveReportCheckBox.Name = "ChkSaveReport"
        Me.SaveReportCheckBox.Size = New System.Drawing.Size(333, 31)
        Me.SaveReportCheckBox.TabIndex = 17
        Me.SaveReportCheckBox.Text = "Save this Report under Audit log report for future use (Optional)."
        Me.SaveReportCheckBox.UseVisualStyleBackColor = True
        '
        'ReportNameTextBox
        '
        Me.ReportNameTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ReportNameTextBox.Location = New System.Drawing.Point(356, 314)
        Me.ReportNameTextBox.Name = "TxtReportName"
        Me.ReportNameTextBox.Size = New System.Drawing.Size(207, 20)
        Me.ReportNameTextBox.TabIndex = 18
        '
        'ReportNameLabel
        '
        Me.ReportNameLabel.AutoSize = True
        Me.ReportNameLabel.Location = New System.Drawing.Point(277, 317)
        Me.ReportNameLabel.Name = "ReportName"
        Me.ReportNameLabel.Size = New System.Drawing.Size(76, 13)
        Me.ReportNameLabel.TabIndex = 19
        Me.ReportNameLabel.Text = "Report Name: "
        '
        'UserSelectionGroup
        '
        Me.UserSelectionGroup.Controls.Add(Me.ShowEventsLabel)
        Me.UserSelectionGroup.Controls.Add(Me.AllUsersRadio)
        Me.UserSelectionGroup.Controls.Add(Me.ShowUsersButton)
        Me.UserSelectionGroup.Controls.Add(Me.SpecificUsersRadio)
        Me.UserSelectionGroup.Location = New System.Drawing.Point(250, 153)
        Me.UserSelectionGroup.Name = "GroupBox6"
        Me.UserSelectionGroup.Size = New System.Drawing.Size(450, 98)
        Me.UserSelectionGroup.TabIndex = 12
        Me.UserSelectionGroup.TabStop = False
        Me.UserSelectionGroup.Text = "User Selection"
        '
        'ShowEventsLabel
        '
        Me.ShowEventsLabel.AutoSize = True
        Me.ShowEventsLabel.Location = New System.Drawing.Point(18, 34)
        Me.ShowEventsLabel.Name = "Label4"
        Me.ShowEventsLabel.Size = New System.Drawing.Size(91, 13)
        Me.ShowEventsLabel.TabIndex = 6
        Me.ShowEventsLabel.Text = "Show Events for: "
        '
        'AllUsersRadio
        '
        Me.AllUsersRadio.AutoSize = True
        Me.AllUsersRadio.Checked = True
        Me.AllUsersRadio.Location = New System.Drawing.Point(115, 34)
        Me.AllUsersRadio.Name = "RBAllUser"
        Me.AllUsersRadio.Size = New System.Drawing.Size(66, 17)
        Me.AllUsersRadio.TabIndex = 0
        Me.AllUsersRadio.TabStop = True
        Me.AllUsersRadio.Text = "All Users"
        Me.AllUsersRadio.UseVisualStyleBackColor = True
        '
        'ShowUsersButton
        '
        Me.ShowUsersButton.Location = New System.Drawing.Point(219, 64)
        Me.ShowUsersButton.Name = "BtnShowUsers"
        Me.ShowUsersButton.Size = New System.Drawing.Size(112, 22)
        Me.ShowUsersButton.TabIndex = 2
        Me.ShowUsersButton.Text = "Show List of Users"
        Me.ShowUsersButton.UseVisualStyleBackColor = True
        '
        'SpecificUsersRadio
        '
        Me.SpecificUsersRadio.AutoSize = True
        Me.SpecificUsersRadio.Location = New System.Drawing.Point(115, 67)
        Me.SpecificUsersRadio.Name = "RBSpecificUser"
        Me.SpecificUsersRadio.Size = New System.Drawing.Size(93, 17)
        Me.SpecificUsersRadio.TabIndex = 1
        Me.SpecificUsersRadio.Text = "Specific Users"
        Me.SpecificUsersRadio.UseVisualStyleBackColor = True
        '
        'DateRangeGroup
        '
        Me.DateRangeGroup.Controls.Add(Me.DateRangeLabel)
        Me.DateRangeGroup.Controls.Add(Me.DayRangeComboBox)
        Me.DateRangeGroup.Controls.Add(Me.FromLabel)
        Me.DateRangeGroup.Controls.Add(Me.ToLabel)
        Me.DateRangeGroup.Controls.Add(Me.FromDatePicker)
        Me.DateRangeGroup.Controls.Add(Me.ToDatePicker)
        Me.DateRangeGroup.Location = New System.Drawing.Point(250, 22)
        Me.DateRangeGroup.Name = "GroupBox4"
        Me.DateRangeGroup.Size = New System.Drawing.Size(450, 107)
        Me.DateRangeGroup.TabIndex = 11
        Me.DateRangeGroup.TabStop = False
        Me.DateRangeGroup.Text = "Date Range Filter"
        '
        'DateRangeLabel
        '
        Me.DateRangeLabel.AutoSize = True
        Me.DateRangeLabel.Location = New System.Drawing.Point(38, 33)
        Me.DateRangeLabel.Name = "Label1"
        Me.DateRangeLabel.Size = New System.Drawing.Size(71, 13)
        Me.DateRangeLabel.TabIndex = 0
        Me.DateRangeLabel.Text = "Date Range: "
        '
        'DayRangeComboBox
        '
        Me.DayRangeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DayRangeComboBox.FormattingEnabled = True
        Me.DayRangeComboBox.Items.AddRange(New Object() {"Today", "Yesterday", "Last 7 Days", "This Week", "Last Week", "This Month", "Last Month", "On", "Between"})
        Me.DayRangeComboBox.Location = New System.Drawing.Point(110, 30)
        Me.DayRangeComboBox.Name = "CmboDayRange"
        Me.DayRangeComboBox.Size = New System.Drawing.Size(226, 21)
        Me.DayRangeComboBox.TabIndex = 0
        '
        'FromLabel
        '
        Me.FromLabel.AutoSize = True
        Me.FromLabel.Location = New System.Drawing.Point(73, 76)
        Me.FromLabel.Name = "Label2"
        Me.FromLabel.Size = New System.Drawing.Size(36, 13)
        Me.FromLabel.TabIndex = 2
        Me.FromLabel.Text = "From: "
        '
        'ToLabel
        '
        Me.ToLabel.AutoSize = True
        Me.ToLabel.Location = New System.Drawing.Point(217, 76)
        Me.ToLabel.Name = "Label3"
        Me.ToLabel.Size = New System.Drawing.Size(26, 13)
        Me.ToLabel.TabIndex = 3
        Me.ToLabel.Text = "To: "
        '
        'FromDatePicker
        '
        Me.FromDatePicker.Enabled = False
        Me.FromDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.FromDatePicker.Location = New System.Drawing.Point(110, 76)
        Me.FromDatePicker.Name = "DTPFrom"
        Me.FromDatePicker.Size = New System.Drawing.Size(85, 20)
        Me.FromDatePicker.TabIndex = 1
        '
        'ToDatePicker
        '
        Me.ToDatePicker.Enabled = False
        Me.ToDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.ToDatePicker.Location = New System.Drawing.Point(249, 76)
        Me.ToDatePicker.Name = "DTPTo"
        Me.ToDatePicker.Size = New System.Drawing.Size(87, 20)
        Me.ToDatePicker.TabIndex = 2
        '
        'ReportSelectionTree
        '
        Me.ReportSelectionTree.CheckBoxes = True
        Me.ReportSelectionTree.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReportSelectionTree.ItemHeight = 21
        Me.ReportSelectionTree.Location = New System.Drawing.Point(0, 0)
        Me.ReportSelectionTree.Name = "TvwReportSelection"
        TreeNode1.Name = "AddedUser"
        TreeNode1.Tag = "Add user"
        TreeNode1.Text = "Added User"
        TreeNode2.Name = "DeletedUser"
        TreeNode2.Tag = "Delete user"
        TreeNode2.Text = "Deleted User"
        TreeNode3.Name = "SetLicenseProperty"
        TreeNode3.Tag = "Set license properties"
        TreeNode3.Text = "Set License Property"
        TreeNode4.Name = "ResetPassword"
        TreeNode4.Tag = "Reset user password"
        TreeNode4.Text = "Reset Password"
        TreeNode5.Name = "ChangedUserPassword"
        TreeNode5.Tag = "Change user password"
        TreeNode5.Text = "Changed User Password"
        TreeNode6.Name = "ChangedUserLicense"
        TreeNode6.Tag = "Change user license"
        TreeNode6.Text = "Changed User License"
        TreeNode7.Name = "UpdatedUser"
        TreeNode7.Tag = "Update user"
        TreeNode7.Text = "Updated User"
        TreeNode8.Name = "Set_Property_that_forces_userto_change_password"
        TreeNode8.Tag = "Set force change user password"
        TreeNode8.Text = "Set Property that forces user to change password"
        TreeNode9.Name = "Userloginactivity"
        TreeNode9.Tag = "UserLoggedIn"
        TreeNode9.Text = "User login activity"
        TreeNode10.Name = "Failedlogins"
        TreeNode10.Tag = "UserLoginFailed"
        TreeNode10.Text = "Failed logins"
        TreeNode11.Name = "Accountslockedactivityduetofailedlogins"
        TreeNode11.Tag = "PasswordLogonInitialAuthUsingPassword"
        TreeNode11.Text = "Accounts locked activity due to failed logins"
        TreeNode12.Name = "Useradministrationactivities"
        TreeNode12.Text = "User administration activities"
        TreeNode13.Name = "AddedGroup"
        TreeNode13.Tag = "Add group"
        TreeNode13.Text = "Added Group"
        TreeNode14.Name = "UpdatedGroup"
        TreeNode14.Tag = "Update group"
        TreeNode14.Text = "Updated Group"
        TreeNode15.Name = "DeletedGroup"
        TreeNode15.Tag = "Delete group"
        TreeNode15.Text = "Deleted Group"
        TreeNode16.Name = "AddedmembertoGroup"
        TreeNode16.Tag = "Add member to group"
        TreeNode16.Text = "Added member to Group"
        TreeNode17.Name = "Removedmemberfromgroup"
        TreeNode17.Tag = "Remove member from group"
        TreeNode17.Text = "Removed member from group"
        TreeNode18.Name = "Groupadministrationactivities"
        TreeNode18.Text = "Group administration activities"
        TreeNode19.Name = "AddedServicePrincipal"
        TreeNode19.Tag = "Add service principal"
        TreeNode19.Text = "Added Service Principal"
        TreeNode20.Name = "Remove_a_service_principal _fromthedirectory"
        TreeNode20.Tag = "Remove service principal"
        TreeNode20.Text = "Remove a service principal from the directory"
        TreeNode21.Name = "SetDelegationEntry"
        TreeNode21.Tag = "Set delegation entry"
        TreeNode21.Text = "Set Delegation Entry"
        TreeNode22.Name = "Removed_Credential_from_a_service_principal"
        TreeNode22.Tag = "Remove service principal credentials"
        TreeNode22.Text = "Removed Credential from a service principal"
        TreeNode23.Name = "AddedDelegationEntry"
        TreeNode23.Tag = "Add delegation entry"
        TreeNode23.Text = "Added Delegation Entry"
        TreeNode24.Name = "Added_Credential_to_a_service_principal"
        TreeNode24.Tag = "Add service principal credentials"
        TreeNode24.Text = "Added credentials to a service principal"
        TreeNode25.Name = "RemovedDelegationEntry"
        TreeNode25.Tag = "Remove delegation entry"
        TreeNode25.Text = "Removed Delegation Entry"
        TreeNode26.Name = "Applicationadministrationactivities"
        TreeNode26.Text = "Application administration activities"
        TreeNode27.Name = "AddedMember_to_Role"
        TreeNode27.Tag = "Add role member to role"
        TreeNode27.Text = "Added Member to Role"
        TreeNode28.Name = "Removed_a_user_from_a_Directory_Role"
        TreeNode28.Tag = "Remove role member from role"
        TreeNode28.Text = "Removed a user from a Directory Role"
        TreeNode29.Name = "SetCompanyContactInformation"
        TreeNode29.Tag = "Set company contact information"
        TreeNode29.Text = "Set Company Contact Information"
        TreeNode30.Name = "Roleadministrationactivities"
        TreeNode30.Text = "Role administration activities"
        TreeNode31.Name = "Added_a_Partner_to_theDirectory"
        TreeNode31.Tag = "Add partner to company"
        TreeNode31.Text = "Added a partner to the directory"
        TreeNode32.Name = "Removed_a_partner_from_the_directory"
        TreeNode32.Tag = "Remove partner from company"
        TreeNode32.Text = "Removed a partner from the directory"
        TreeNode33.Name = "Added_Domain_to_Company"
        TreeNode33.Tag = "Add domain to company"
        TreeNode33.Text = "Added Domain to Company"
        TreeNode34.Name = "RemovedDomainfromCompany"
        TreeNode34.Tag = "Remove domain from company"
        TreeNode34.Text = "Removed Domain from Company"
        TreeNode35.Name = "UpdatedDomain"
        TreeNode35.Tag = "Update domain"
        TreeNode35.Text = "Updated Domain"
        TreeNode36.Name = "SetDomainAuthentication"
        TreeNode36.Tag = "Set domain authentication"
        TreeNode36.Text = "Set Domain Authentication"
        TreeNode37.Name = "VerifiedDomain"
        TreeNode37.Tag = "Verify domain"
        TreeNode37.Text = "Verified Domain"
        TreeNode38.Name = "Updated_the_Federation_Settings_for_a_domain"
        TreeNode38.Tag = "Set federation settings on domain"
        TreeNode38.Text = "Updated the Federation Settings for a domain"
        TreeNode39.Name = "VerifiedEmail_VerifiedDomain"
        TreeNode39.Tag = "Verify email verified domain"
        TreeNode39.Text = "Verified Email Verified Domain"
        TreeNode40.Name = "Turned_On_Azure_AD_Sync"
        TreeNode40.Tag = "Set DirSyncEnabled flag on company"
        TreeNode40.Text = "Turned On Azure AD Sync"
        TreeNode41.Name = "Set_Password_Policy"
        TreeNode41.Tag = "Set password policy"
        TreeNode41.Text = "Set Password Policy"
        TreeNode42.Name = "Set_Company_Information"
        TreeNode42.Tag = "Set company information"
        TreeNode42.Text = "Set Company Information"
        TreeNode43.Name = "Directoryadministrationactivities"
        TreeNode43.Text = "Directory administration activities"
        Me.ReportSelectionTree.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode12, TreeNode18, TreeNode26, TreeNode30, TreeNode43})
        Me.ReportSelectionTree.Size = New System.Drawing.Size(240, 365)
        Me.ReportSelectionTree.TabIndex = 0
        '
        'TitleLabel
        '
        Me.TitleLabel.BackColor = System.Drawing.SystemColors.Control
        Me.TitleLabel.Dock = System.Windows.Forms.DockStyle.Right
        Me.TitleLabel.Location = New System.Drawing.Point(55, 0)
        Me.TitleLabel.Name = "lblTitle"
        Me.TitleLabel.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.TitleLabel.Size = New System.Drawing.Size(653, 52)
        Me.TitleLabel.TabIndex = 2
        Me.TitleLabel.Text = resources.GetString("lblTitle.Text")
        '
        'NextButton
        '
        Me.NextButton.Location = New System.Drawing.Point(520, 9)
        Me.NextButton.Name = "btnNext"
        Me.NextButton.Size = New System.Drawing.Size(75, 23)
        Me.NextButton.TabIndex = 0
        Me.NextButton.Text = "&OK"
        Me.NextButton.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        Me.CloseButton.Location = New System.Drawing.Point(610, 9)
        Me.CloseButton.Name = "btnClose"
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.TabIndex = 1
        Me.CloseButton.Text = "&Cancel"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'HeaderPanel
        '
        Me.HeaderPanel.Controls.Add(Me.LogoPictureBox)
        Me.HeaderPanel.Controls.Add(Me.TitleLabel)
        Me.HeaderPanel.Controls.Add(Me.HeaderSeparator)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Name = "HeaderPanel"
        Me.HeaderPanel.Size = New System.Drawing.Size(708, 54)
        Me.HeaderPanel.TabIndex = 4
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.BackColor = System.Drawing.SystemColors.Control
        Me.LogoPictureBox.Dock = System.Windows.Forms.DockStyle.Left
        Me.LogoPictureBox.Image = Global.EVRENO.Resources.Log1
        Me.LogoPictureBox.Location = New System.Drawing.Point(0, 0)
        Me.LogoPictureBox.Name = "PictureBox1"
        Me.LogoPictureBox.Size = New System.Drawing.Size(49, 52)
        Me.LogoPictureBox.TabIndex = 4
        Me.LogoPictureBox.TabStop = False
        '
        'HeaderSeparator
        '
        Me.HeaderSeparator.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.HeaderSeparator.Location = New System.Drawing.Point(0, 52)
        Me.HeaderSeparator.Name = "GroupBox3"
        Me.HeaderSeparator.Size = New System.Drawing.Size(708, 2)
        Me.HeaderSeparator.TabIndex = 3
        Me.HeaderSeparator.TabStop = False
        '
        'BodyPanel
        '
        Me.BodyPanel.Controls.Add(Me.ParentPanel)
        Me.BodyPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.BodyPanel.Location = New System.Drawing.Point(0, 54)
        Me.BodyPanel.Name = "BodyPanel"
        Me.BodyPanel.Size = New System.Drawing.Size(708, 365)
        Me.BodyPanel.TabIndex = 5
        '
        'FooterPanel
        '
        Me.FooterPanel.BackColor = System.Drawing.SystemColors.Control
        Me.FooterPanel.Controls.Add(Me.FooterSeparator)
        Me.FooterPanel.Controls.Add(Me.NextButton)
        Me.FooterPanel.Controls.Add(Me.CloseButton)
        Me.FooterPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.FooterPanel.Location = New System.Drawing.Point(0, 419)
        Me.FooterPanel.Name = "FooterPanel"
        Me.FooterPanel.Size = New System.Drawing.Size(708, 40)
        Me.FooterPanel.TabIndex = 6
        '
        'FooterSeparator
        '
        Me.FooterSeparator.Dock = System.Windows.Forms.DockStyle.Top
        Me.FooterSeparator.Location = New System.Drawing.Point(0, 0)
        Me.FooterSeparator.Name = "GroupBox5"
        Me.FooterSeparator.Size = New System.Drawing.Size(708, 2)
        Me.FooterSeparator.TabIndex = 4
        Me.FooterSeparator.TabStop = False
        '
        'AzureAuditLogReportWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(708, 459)
        Me.Controls.Add(Me.FooterPanel)
        Me.Controls.Add(Me.BodyPanel)
        Me.Controls.Add(Me.HeaderPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AzureAuditLogReportWizard"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Audit Log"
        Me.ParentPanel.ResumeLayout(False)
        Me.ReportSelectionPanel.ResumeLayout(False)
        Me.ReportSelectionPanel.PerformLayout()
        Me.UserSelectionGroup.ResumeLayout(False)
        Me.UserSelectionGroup.PerformLayout()
        Me.DateRangeGroup.ResumeLayout(False)
        Me.DateRangeGroup.PerformLayout()
        Me.HeaderPanel.ResumeLayout(False)
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BodyPanel.ResumeLayout(False)
        Me.FooterPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ParentPanel As System.Windows.Forms.Panel
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents ReportSelectionPanel As System.Windows.Forms.Panel
    Friend WithEvents NextButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents ReportSelectionTree As System.Windows.Forms.TreeView
    Friend WithEvents BalloonTipHelper As System.Windows.Forms.ToolTip
    Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents BodyPanel As System.Windows.Forms.Panel
    Friend WithEvents FooterPanel As System.Windows.Forms.Panel
    Friend WithEvents FooterSeparator As System.Windows.Forms.GroupBox
    Friend WithEvents HeaderSeparator As System.Windows.Forms.GroupBox
    Friend WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents UserSelectionGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ShowEventsLabel As System.Windows.Forms.Label
    Friend WithEvents AllUsersRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ShowUsersButton As System.Windows.Forms.Button
    Friend WithEvents SpecificUsersRadio As System.Windows.Forms.RadioButton
    Friend WithEvents DateRangeGroup As System.Windows.Forms.GroupBox
    Friend WithEvents DateRangeLabel As System.Windows.Forms.Label
    Friend WithEvents DayRangeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents FromLabel As System.Windows.Forms.Label
    Friend WithEvents ToLabel As System.Windows.Forms.Label
    Friend WithEvents FromDatePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents ToDatePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents SaveReportCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ReportNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ReportNameLabel As System.Windows.Forms.Label
End Class
End Namespace
