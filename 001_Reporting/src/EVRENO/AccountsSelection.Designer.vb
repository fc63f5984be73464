Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AccountsSelection
    Inherits Pelvera.Windows.Application.UI.FormView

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AccountsSelection))
        Me.AllAccountsRadio = New System.Windows.Forms.RadioButton()
        Me.SpecificAccountsRadio = New System.Windows.Forms.RadioButton()
        Me.lvwAccountsSelection = New System.Windows.Forms.ListView()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SidCheckBox = New System.Windows.Forms.CheckBox()
        Me.AccountsPanel = New System.Windows.Forms.Panel()
        Me.AddRemoveStrip = New System.Windows.Forms.ToolStrip()
        Me.BrowseAccounts = New System.Windows.Forms.ToolStripButton()
        Me.RemoveAccounts = New System.Windows.Forms.ToolStripButton()
        Me.GroupMembershipCheckBox = New System.Windows.Forms.CheckBox()
        Me.BspRadio = New System.Windows.Forms.RadioButton()
        Me.UnknownCheckBox = New System.Windows.Forms.CheckBox()
        Me.ExpiredCheckBox = New System.Windows.Forms.CheckBox()
        Me.InactiveCheckBox = New System.Windows.Forms.CheckBox()
        Me.DisabledCheckBox = New System.Windows.Forms.CheckBox()
        Me.AccountOptionsGroup = New System.Windows.Forms.GroupBox()
        Me.ExcludeBspCheckBox = New System.Windows.Forms.CheckBox()
        Me.FilterGroup = New System.Windows.Forms.GroupBox()
        Me.LastLogonLink = New System.Windows.Forms.LinkLabel()
        Me.BrowseDummyButton = New System.Windows.Forms.Button()
        Me.RemoveDummyButton = New System.Windows.Forms.Button()
        Me.InactiveLabel = New System.Windows.Forms.Label()
        Me.HidePanel = New System.Windows.Forms.Panel()
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.AccountsPanel.SuspendLayout()
        Me.AddRemoveStrip.SuspendLayout()
        Me.AccountOptionsGroup.SuspendLayout()
        Me.FilterGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'AllAccountsRadio
        '
        Me.AllAccountsRadio.AutoSize = True
        Me.AllAccountsRadio.Checked = True
        Me.AllAccountsRadio.Location = New System.Drawing.Point(35, 9)
        Me.AllAccountsRadio.Name = "rbAllAccounts"
        Me.AllAccountsRadio.Size = New System.Drawing.Size(86, 17)
        Me.AllAccountsRadio.TabIndex = 0
        Me.AllAccountsRadio.TabStop = True
        Me.AllAccountsRadio.Text = "&All accounts "
        Me.AllAccountsRadio.UseVisualStyleBackColor = True
        '
        'SpecificAccountsRadio
        '
        Me.SpecificAccountsRadio.AutoSize = True
        Me.SpecificAccountsRadio.Location = New System.Drawing.Point(35, 59)
        Me.SpecificAccountsRadio.Name = "rbSpecificAccounts"
        Me.SpecificAccountsRadio.Size = New System.Drawing.Size(113, 17)
        Me.SpecificAccountsRadio.TabIndex = 2
        Me.SpecificAccountsRadio.TabStop = True
        Me.SpecificAccountsRadio.Text = "&Specific accounts "
        Me.SpecificAccountsRadio.UseVisualStyleBackColor = True
        '
        'lvwAccountsSelection
        '
        Me.lvwAccountsSelection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lvwAccountsSelection.FullRowSelect = True
        Me.lvwAccountsSelection.HideSelection = False
        Me.lvwAccountsSelection.Location = New System.Drawing.Point(4, 3)
        Me.lvwAccountsSelection.MultiSelect = False
        Me.lvwAccountsSelection.Name = "lvwAccountsSelection"
        Me.lvwAccountsSelection.Size = New System.Drawing.Size(567, 130)
        Me.lvwAccountsSelection.TabIndex = 1
        Me.lvwAccountsSelection.UseCompatibleStateImageBehavior = False
        Me.lvwAccountsSelection.View = System.Windows.Forms.View.Details
        '
        'SidCheckBox
        '
        Me.SidCheckBox.AutoSize = True
        Me.SidCheckBox.Checked = True
        Me.SidCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.SidCheckBox.Location = New System.Drawing.Point(26, 19)
        Me.SidCheckBox.Name = "chkSID"
        Me.SidCheckBox.Size = New System.Drawing.Size(175, 17)
        Me.SidCheckBox.TabIndex = 0
        Me.SidCheckBox.Text = "Inclu&de Security Identifier (SID) "
        Me.SidCheckBox.UseVisualStyleBackColor = True
        '
        'AccountsPanel
        '
        Me.AccountsPanel.Controls.Add(Me.AddRemoveStrip)
        Me.AccountsPanel.Controls.Add(Me.lvwAccountsSelection)
        Me.AccountsPanel.Location = New System.Drawing.Point(52, 78)
        Me.AccountsPanel.Name = "pnlAccounts"
        Me.AccountsPanel.Size = New System.Drawing.Size(609, 137)
        Me.AccountsPanel.TabIndex = 5
        '
        'AddRemoveStrip
        '
        Me.AddRemoveStrip.AutoSize = False
        Me.AddRemoveStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.AddRemoveStrip.Enabled = False
        Me.AddRemoveStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BrowseAccounts, Me.RemoveAccounts})
        Me.AddRemoveStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.AddRemoveStrip.Location = New System.Drawing.Point(573, 24)
        Me.AddRemoveStrip.Name = "tlStripAddRemove"
        Me.AddRemoveStrip.Size = New System.Drawing.Size(36, 73)
        Me.AddRemoveStrip.TabIndex = 51
        Me.AddRemoveStrip.TabStop = True
        Me.AddRemoveStrip.Text = "ToolStripAll"
        '
        'BrowseAccounts
        '
        Me.BrowseAccounts.AutoSize = False
        Me.BrowseAccounts.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BrowseAccounts.Image = Global.EVRENO.Resources._200_add
        Me.BrowseAccounts.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BrowseAccounts.Name = "BrowseAccounts"
        Me.BrowseAccounts.Size = New System.Drawing.Size(35, 35)
        Me.BrowseAccounts.ToolTipText = "Browse (Alt+O)"
        '
        'RemoveAccounts
        '
        Me.RemoveAccounts.AutoSize = False
        Me.RemoveAccounts.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RemoveAccounts.Image = CType(resources.GetObject("RemoveAccounts.Image"), System.Drawing.Image)
        Me.RemoveAccounts.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RemoveAccounts.Name = "RemoveAccounts"
        Me.RemoveAccounts.Size = New System.Drawing.Size(35, 35)
        Me.RemoveAccounts.ToolTipText = "Remove (Alt+ R)"
        '
        'GroupMembershipCheckBox
        '
        Me.GroupMembershipCheckBox.AutoSize = True
        Me.GroupMembershipCheckBox.Location = New System.Drawing.Point(462, 19)
        Me.GroupMembershipCheckBox.Name = "chkGroupMemberShip"
        Me.GroupMembershipCheckBox.Size = New System.Drawing.Size(153, 17)
        Me.GroupMembershipCheckBox.TabIndex = 2
        Me.GroupMembershipCheckBox.Text = "Include &group membership "
        Me.GroupMembershipCheckBox.UseVisualStyleBackColor = True
        '
        'BspRadio
        '
        Me.BspRadio.AutoSize = True
        Me.BspRadio.Location = New System.Drawing.Point(35, 35)
        Me.BspRadio.Name = "rbBSP"
        Me.BspRadio.Size = New System.Drawing.Size(168, 17)
        Me.BspRadio.TabIndex = 1
        Me.BspRadio.TabStop = True
        Me.BspRadio.Text = "Only built-in security &principals "
        Me.BspRadio.UseVisualStyleBackColor = True
        '
        'UnknownCheckBox
        '
        Me.UnknownCheckBox.AutoSize = True
        Me.UnknownCheckBox.Location = New System.Drawing.Point(198, 19)
        Me.UnknownCheckBox.Name = "chkUnknown"
        Me.UnknownCheckBox.Size = New System.Drawing.Size(72, 17)
        Me.UnknownCheckBox.TabIndex = 1
        Me.UnknownCheckBox.Text = "&Unknown"
        Me.UnknownCheckBox.UseVisualStyleBackColor = True
        '
        'ExpiredCheckBox
        '
        Me.ExpiredCheckBox.AutoSize = True
        Me.ExpiredCheckBox.Location = New System.Drawing.Point(375, 20)
        Me.ExpiredCheckBox.Name = "chkExpired"
        Me.ExpiredCheckBox.Size = New System.Drawing.Size(64, 17)
        Me.ExpiredCheckBox.TabIndex = 2
        Me.ExpiredCheckBox.Text = "&Expired "
        Me.ExpiredCheckBox.UseVisualStyleBackColor = True
        '
        'InactiveCheckBox
        '
        Me.InactiveCheckBox.AutoSize = True
        Me.InactiveCheckBox.Location = New System.Drawing.Point(26, 19)
        Me.InactiveCheckBox.Name = "chkInactive"
        Me.InactiveCheckBox.Size = New System.Drawing.Size(67, 17)
        Me.InactiveCheckBox.TabIndex = 0
        Me.InactiveCheckBox.Text = "&Inactive "
        Me.InactiveCheckBox.UseVisualStyleBackColor = True
        '
        'DisabledCheckBox
        '
        Me.DisabledCheckBox.AutoSize = True
        Me.DisabledCheckBox.Location = New System.Drawing.Point(544, 19)
        Me.DisabledCheckBox.Name = "chkDisabled"
        Me.DisabledCheckBox.Size = New System.Drawing.Size(70, 17)
        Me.DisabledCheckBox.TabIndex = 3
        Me.DisabledCheckBox.Text = "Disab&led "
        Me.DisabledCheckBox.UseVisualStyleBackColor = True
        '
        'AccountOptionsGroup
        '
        Me.AccountOptionsGroup.Controls.Add(Me.ExcludeBspCheckBox)
        Me.AccountOptionsGroup.Controls.Add(Me.GroupMembershipCheckBox)
        Me.AccountOptionsGroup.Controls.Add(Me.SidCheckBox)
        Me.AccountOptionsGroup.Location = New System.Drawing.Point(35, 221)
        Me.AccountOptionsGroup.Name = "gpboxAccountOptions"
        Me.AccountOptionsGroup.Size = New System.Drawing.Size(623, 45)
        Me.AccountOptionsGroup.TabIndex = 6
        Me.AccountOptionsGroup.TabStop = False
        Me.AccountOptionsGroup.Text = "Report options"
        '
        'ExcludeBspCheckBox
        '
        Me.ExcludeBspCheckBox.AutoSize = True
        Me.ExcludeBspCheckBox.Location = New System.Drawing.Point(252, 19)
        Me.ExcludeBspCheckBox.Name = "chkExcludeBSP"
        Me.ExcludeBspCheckBox.Size = New System.Drawing.Size(186, 17)
        Me.ExcludeBspCheckBox.TabIndex = 1
        Me.ExcludeBspCheckBox.Text = "E&xclude built-in security principals "
        Me.ExcludeBspCheckBox.UseVisualStyleBackColor = True
        '
        'FilterGroup
        '
        Me.FilterGroup.Controls.Add(Me.DisabledCheckBox)
        Me.FilterGroup.Controls.Add(Me.UnknownCheckBox)
        Me.FilterGroup.Controls.Add(Me.InactiveCheckBox)
        Me.FilterGroup.Controls.Add(Me.ExpiredCheckBox)
        Me.FilterGroup.Location = New System.Drawing.Point(35, 271)
        Me.FilterGroup.Name = "gpBoxFilter"
        Me.FilterGroup.Size = New System.Drawing.Size(623, 42)
        Me.FilterGroup.TabIndex = 7
        Me.FilterGroup.TabStop = False
        Me.FilterGroup.Text = "Show Only the accounts"
        '
        'LastLogonLink
        '
        Me.LastLogonLink.AutoSize = True
        Me.LastLogonLink.Location = New System.Drawing.Point(512, 63)
        Me.LastLogonLink.Name = "lnkLastLogon"
        Me.LastLogonLink.Size = New System.Drawing.Size(111, 13)
        Me.LastLogonLink.TabIndex = 3
        Me.LastLogonLink.TabStop = True
        Me.LastLogonLink.Text = "Last logon < 30 day(s)"
        '
        'BrowseDummyButton
        '
        Me.BrowseDummyButton.Location = New System.Drawing.Point(629, 16)
        Me.BrowseDummyButton.Name = "btnDummyBrowse"
        Me.BrowseDummyButton.Size = New System.Drawing.Size(10, 10)
        Me.BrowseDummyButton.TabIndex = 46
        Me.BrowseDummyButton.TabStop = False
        Me.BrowseDummyButton.Text = "&o"
        Me.BrowseDummyButton.UseVisualStyleBackColor = True
        '
        'RemoveDummyButton
        '
        Me.RemoveDummyButton.Location = New System.Drawing.Point(615, 16)
        Me.RemoveDummyButton.Name = "btnDummyRemove"
        Me.RemoveDummyButton.Size = New System.Drawing.Size(10, 10)
        Me.RemoveDummyButton.TabIndex = 45
        Me.RemoveDummyButton.TabStop = False
        Me.RemoveDummyButton.Text = "&r"
        Me.RemoveDummyButton.UseVisualStyleBackColor = True
        '
        'InactiveLabel
        '
        Me.InactiveLabel.AutoSize = True
        Me.InactiveLabel.Location = New System.Drawing.Point(371, 63)
        Me.InactiveLabel.Name = "lblInactive"
        Me.InactiveLabel.Size = New System.Drawing.Size(139, 13)
        Me.InactiveLabel.TabIndex = 49
        Me.InactiveLabel.Text = "Inactive account threshold :"
        '
        'HidePanel
        '
        Me.HidePanel.Location = New System.Drawing.Point(614, 16)
        Me.HidePanel.Name = "pnlHide"
        Me.HidePanel.Size = New System.Drawing.Size(33, 10)
        Me.HidePanel.TabIndex = 50
        '
        'AccountsSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.HidePanel)
        Me.Controls.Add(Me.LastLogonLink)
        Me.Controls.Add(Me.InactiveLabel)
        Me.Controls.Add(Me.RemoveDummyButton)
        Me.Controls.Add(Me.BrowseDummyButton)
        Me.Controls.Add(Me.FilterGroup)
        Me.Controls.Add(Me.AccountOptionsGroup)
        Me.Controls.Add(Me.BspRadio)
        Me.Controls.Add(Me.AccountsPanel)
        Me.Controls.Add(Me.SpecificAccountsRadio)
        Me.Controls.Add(Me.AllAccountsRadio)
        Me.Description = resources.GetString("$this.Description")
        Me.Name = "AccountsSelection"
        Me.Size = New System.Drawing.Size(661, 318)
        Me.Title = "Accounts Selection "
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AccountsPanel.ResumeLayout(False)
        Me.AddRemoveStrip.ResumeLayout(False)
        Me.AddRemoveStrip.PerformLayout()
        Me.AccountOptionsGroup.ResumeLayout(False)
        Me.AccountOptionsGroup.PerformLayout()
        Me.FilterGroup.ResumeLayout(False)
        Me.FilterGroup.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents AllAccountsRadio As System.Windows.Forms.RadioButton
    Friend WithEvents SpecificAccountsRadio As System.Windows.Forms.RadioButton
    Friend WithEvents lvwAccountsSelection As System.Windows.Forms.ListView
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents SidCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents AccountsPanel As System.Windows.Forms.Panel
    Friend WithEvents GroupMembershipCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents BspRadio As System.Windows.Forms.RadioButton
    Friend WithEvents UnknownCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ExpiredCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents InactiveCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DisabledCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents AccountOptionsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents FilterGroup As System.Windows.Forms.GroupBox
    Friend WithEvents BrowseDummyButton As System.Windows.Forms.Button
    Friend WithEvents RemoveDummyButton As System.Windows.Forms.Button
    Friend WithEvents ExcludeBspCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents LastLogonLink As System.Windows.Forms.LinkLabel
    Friend WithEvents InactiveLabel As System.Windows.Forms.Label
    Friend WithEvents HidePanel As System.Windows.Forms.Panel
    Friend WithEvents AddRemoveStrip As System.Windows.Forms.ToolStrip
    Private WithEvents BrowseAccounts As System.Windows.Forms.ToolStripButton
    Private WithEvents RemoveAccounts As System.Windows.Forms.ToolStripButton

End Class
End Namespace
