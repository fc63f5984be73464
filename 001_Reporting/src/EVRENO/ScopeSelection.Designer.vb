Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ScopeSelection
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ScopeSelection))
        Me.tbctrlAll = New System.Windows.Forms.TabControl()
        Me.ObjectsTab = New System.Windows.Forms.TabPage()
        Me.DomainControllersCheckBox = New System.Windows.Forms.CheckBox()
        Me.OrganizationalUnitsCheckBox = New System.Windows.Forms.CheckBox()
        Me.ComputersCheckBox = New System.Windows.Forms.CheckBox()
        Me.ContactsCheckBox = New System.Windows.Forms.CheckBox()
        Me.UsersCheckBox = New System.Windows.Forms.CheckBox()
        Me.GroupsCheckBox = New System.Windows.Forms.CheckBox()
        Me.ContainerTab = New System.Windows.Forms.TabPage()
        Me.ButtonPanel = New System.Windows.Forms.Panel()
        Me.EditDummyButton = New System.Windows.Forms.Button()
        Me.DownDummyButton = New System.Windows.Forms.Button()
        Me.UpDummyButton = New System.Windows.Forms.Button()
        Me.RemoveDummyButton = New System.Windows.Forms.Button()
        Me.BrowseDummyButton = New System.Windows.Forms.Button()
        Me.ActionToolStrip = New System.Windows.Forms.ToolStrip()
        Me.tlstripbtnRemove = New System.Windows.Forms.ToolStripButton()
        Me.tlstripbtnEdit = New System.Windows.Forms.ToolStripButton()
        Me.SearchOptionLabel = New System.Windows.Forms.Label()
        Me.SelectedContainersOnly = New System.Windows.Forms.RadioButton()
        Me.EntireDomain = New System.Windows.Forms.RadioButton()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.ContainerListView = New System.Windows.Forms.ListView()
        Me.AddContainerButton = New System.Windows.Forms.ToolStripButton()
        Me.BrowseContainerButton = New System.Windows.Forms.ToolStripButton()
        Me.RemoveContainerButton = New System.Windows.Forms.ToolStripButton()
        Me.ButtonToolTip = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbctrlAll.SuspendLayout()
        Me.ObjectsTab.SuspendLayout()
        Me.ContainerTab.SuspendLayout()
        Me.ActionToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbctrlAll
        '
        Me.tbctrlAll.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbctrlAll.Controls.Add(Me.ObjectsTab)
        Me.tbctrlAll.Controls.Add(Me.ContainerTab)
        Me.tbctrlAll.Location = New System.Drawing.Point(2, 4)
        Me.tbctrlAll.Margin = New System.Windows.Forms.Padding(2)
        Me.tbctrlAll.Name = "tbctrlAll"
        Me.tbctrlAll.SelectedIndex = 0
        Me.tbctrlAll.Size = New System.Drawing.Size(661, 312)
        Me.tbctrlAll.TabIndex = 8
        '
        'ObjectsTab
        '
        Me.ObjectsTab.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.ObjectsTab.Controls.Add(Me.DomainControllersCheckBox)
        Me.ObjectsTab.Controls.Add(Me.OrganizationalUnitsCheckBox)
        Me.ObjectsTab.Controls.Add(Me.ComputersCheckBox)
        Me.ObjectsTab.Controls.Add(Me.ContactsCheckBox)
        Me.ObjectsTab.Controls.Add(Me.UsersCheckBox)
        Me.ObjectsTab.Controls.Add(Me.GroupsCheckBox)
        Me.ObjectsTab.Location = New System.Drawing.Point(4, 22)
        Me.ObjectsTab.Margin = New System.Windows.Forms.Padding(2)
        Me.ObjectsTab.Name = "tbpgallObjectSelection"
        Me.ObjectsTab.Size = New System.Drawing.Size(653, 286)
        Me.ObjectsTab.TabIndex = 1
        Me.ObjectsTab.Text = "Objects to search"
        Me.ObjectsTab.UseVisualStyleBackColor = True
        '
        'DomainControllersCheckBox
        '
        Me.DomainControllersCheckBox.AutoSize = True
        Me.DomainControllersCheckBox.Location = New System.Drawing.Point(14, 255)
        Me.DomainControllersCheckBox.Margin = New System.Windows.Forms.Padding(2)
        Me.DomainControllersCheckBox.Name = "chkboxAllDCs"
        Me.DomainControllersCheckBox.Size = New System.Drawing.Size(114, 17)
        Me.DomainControllersCheckBox.TabIndex = 5
        Me.DomainControllersCheckBox.Tag = "DomainController"
        Me.DomainControllersCheckBox.Text = "&Domain Controllers"
        Me.DomainControllersCheckBox.UseVisualStyleBackColor = True
        '
        'OrganizationalUnitsCheckBox
        '
        Me.OrganizationalUnitsCheckBox.AutoSize = True
        Me.OrganizationalUnitsCheckBox.Location = New System.Drawing.Point(14, 208)
        Me.OrganizationalUnitsCheckBox.Margin = New System.Windows.Forms.Padding(2)
        Me.OrganizationalUnitsCheckBox.Name = "chkboxAllOUs"
        Me.OrganizationalUnitsCheckBox.Size = New System.Drawing.Size(120, 17)
        Me.OrganizationalUnitsCheckBox.TabIndex = 4
        Me.OrganizationalUnitsCheckBox.Tag = "OrganizationalUnit"
        Me.OrganizationalUnitsCheckBox.Text = "&Organizational Units"
        Me.OrganizationalUnitsCheckBox.UseVisualStyleBackColor = True
        '
        'ComputersCheckBox
        '
        Me.ComputersCheckBox.AutoSize = True
        Me.ComputersCheckBox.Location = New System.Drawing.Point(14, 161)
        Me.ComputersCheckBox.Margin = New System.Windows.Forms.Padding(2)
        Me.ComputersCheckBox.Name = "chkboxAllComputers"
        Me.ComputersCheckBox.Size = New System.Drawing.Size(76, 17)
        Me.ComputersCheckBox.TabIndex = 3
        Me.ComputersCheckBox.Tag = "Computer"
        Me.ComputersCheckBox.Text = "Co&mputers"
        Me.ComputersCheckBox.UseVisualStyleBackColor = True
        '
        'ContactsCheckBox
        '
        Me.ContactsCheckBox.AutoSize = True
        Me.ContactsCheckBox.Location = New System.Drawing.Point(14, 114)
        Me.ContactsCheckBox.Margin = New System.Windows.Forms.Padding(2)
        Me.ContactsCheckBox.Name = "chkboxAllContacts"
        Me.ContactsCheckBox.Size = New System.Drawing.Size(68, 17)
        Me.ContactsCheckBox.TabIndex = 2
        Me.ContactsCheckBox.Tag = "Contact"
        Me.ContactsCheckBox.Text = "Co&ntacts"
        Me.ContactsCheckBox.UseVisualStyleBackColor = True
        '
        'UsersCheckBox
        '
        Me.UsersCheckBox.AutoSize = True
        Me.UsersCheckBox.Location = New System.Drawing.Point(14, 20)
        Me.UsersCheckBox.Margin = New System.Windows.Forms.Padding(2)
        Me.UsersCheckBox.Name = "chkboxAllUsers"
        Me.UsersCheckBox.Size = New System.Drawing.Size(53, 17)
        Me.UsersCheckBox.TabIndex = 0
        Me.UsersCheckBox.Tag = "User"
        Me.UsersCheckBox.Text = "&Users"
        Me.UsersCheckBox.UseVisualStyleBackColor = True
        '
        'GroupsCheckBox
        '
        Me.GroupsCheckBox.AutoSize = True
        Me.GroupsCheckBox.Location = New System.Drawing.Point(14, 67)
        Me.GroupsCheckBox.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupsCheckBox.Name = "chkboxAllGroups"
        Me.GroupsCheckBox.Size = New System.Drawing.Size(60, 17)
        Me.GroupsCheckBox.TabIndex = 1
        Me.GroupsCheckBox.Tag = "Group"
        Me.GroupsCheckBox.Text = "&Groups"
        Me.GroupsCheckBox.UseVisualStyleBackColor = True
        '
        'ContainerTab
        '
        Me.ContainerTab.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.ContainerTab.Controls.Add(Me.ButtonPanel)
        Me.ContainerTab.Controls.Add(Me.EditDummyButton)
        Me.ContainerTab.Controls.Add(Me.DownDummyButton)
        Me.ContainerTab.Controls.Add(Me.UpDummyButton)
        Me.ContainerTab.Controls.Add(Me.RemoveDummyButton)
        Me.ContainerTab.Controls.Add(Me.BrowseDummyButton)
        Me.ContainerTab.Controls.Add(Me.ActionToolStrip)
        Me.ContainerTab.Controls.Add(Me.SearchOptionLabel)
        Me.ContainerTab.Controls.Add(Me.SelectedContainersOnly)
        Me.ContainerTab.Controls.Add(Me.EntireDomain)
        Me.ContainerTab.Controls.Add(Me.BrowseButton)
        Me.ContainerTab.Controls.Add(Me.ContainerListView)
        Me.ContainerTab.Cursor = System.Windows.Forms.Cursors.Default
        Me.ContainerTab.Location = New System.Drawing.Point(4, 22)
        Me.ContainerTab.Margin = New System.Windows.Forms.Padding(2)
        Me.ContainerTab.Name = "tbpgContainerSelect"
        Me.ContainerTab.Padding = New System.Windows.Forms.Padding(2)
        Me.ContainerTab.Size = New System.Drawing.Size(653, 286)
        Me.ContainerTab.TabIndex = 0
        Me.ContainerTab.Text = "Containers to search"
        Me.ContainerTab.UseVisualStyleBackColor = True
        '
        'ButtonPanel
        '
        Me.ButtonPanel.Location = New System.Drawing.Point(548, 21)
        Me.ButtonPanel.Name = "Panel1"
        Me.ButtonPanel.Size = New System.Drawing.Size(74, 23)
        Me.ButtonPanel.TabIndex = 22
        '
        'EditDummyButton
        '
        Me.EditDummyButton.Location = New System.Drawing.Point(612, 21)
        Me.EditDummyButton.Name = "btnDummyEdit"
        Me.EditDummyButton.Size = New System.Drawing.Size(10, 23)
        Me.EditDummyButton.TabIndex = 21
        Me.EditDummyButton.TabStop = False
        Me.EditDummyButton.Text = "&e"
        Me.EditDummyButton.UseVisualStyleBackColor = True
        '
        'DownDummyButton
        '
        Me.DownDummyButton.Location = New System.Drawing.Point(596, 21)
        Me.DownDummyButton.Name = "btnDummyDown"
        Me.DownDummyButton.Size = New System.Drawing.Size(10, 23)
        Me.DownDummyButton.TabIndex = 20
        Me.DownDummyButton.TabStop = False
        Me.DownDummyButton.Text = "&d"
        Me.DownDummyButton.UseVisualStyleBackColor = True
        '
        'UpDummyButton
        '
        Me.UpDummyButton.Location = New System.Drawing.Point(580, 21)
        Me.UpDummyButton.Name = "btnDummyUp"
        Me.UpDummyButton.Size = New System.Drawing.Size(10, 23)
        Me.UpDummyButton.TabIndex = 19
        Me.UpDummyButton.TabStop = False
        Me.UpDummyButton.Text = "&u"
        Me.UpDummyButton.UseVisualStyleBackColor = True
        '
        'RemoveDummyButton
        '
        Me.RemoveDummyButton.Location = New System.Drawing.Point(564, 21)
        Me.RemoveDummyButton.Name = "btnDummyRemove"
        Me.RemoveDummyButton.Size = New System.Drawing.Size(10, 23)
        Me.RemoveDummyButton.TabIndex = 18
        Me.RemoveDummyButton.TabStop = False
        Me.RemoveDummyButton.Text = "&r"
        Me.RemoveDummyButton.UseVisualStyleBackColor = True
        '
        'BrowseDummyButton
        '
        Me.BrowseDummyButton.Location = New System.Drawing.Point(548, 21)
        Me.BrowseDummyButton.Name = "btnDummyBrowse"
        Me.BrowseDummyButton.Size = New System.Drawing.Size(10, 23)
        Me.BrowseDummyButton.TabIndex = 17
        Me.BrowseDummyButton.Text = "&o"
        Me.BrowseDummyButton.UseVisualStyleBackColor = True
        '
        'ActionToolStrip
        '
        Me.ActionToolStrip.AutoSize = False
        Me.ActionToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.ActionToolStrip.Enabled = False
        Me.ActionToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tlstripbtnRemove, Me.tlstripbtnEdit})
        Me.ActionToolStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.ActionToolStrip.Location = New System.Drawing.Point(612, 106)
        Me.ActionToolStrip.Name = "ToolStrip1"
        Me.ActionToolStrip.Size = New System.Drawing.Size(36, 73)
        Me.ActionToolStrip.TabIndex = 10
        Me.ActionToolStrip.TabStop = True
        Me.ActionToolStrip.Text = "ToolStripAll"
        '
        'tlstripbtnRemove
        '
        Me.tlstripbtnRemove.AutoSize = False
        Me.tlstripbtnRemove.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tlstripbtnRemove.Image = CType(resources.GetObject("tlstripbtnRemove.Image"), System.Drawing.Image)
        Me.tlstripbtnRemove.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tlstripbtnRemove.Name = "tlstripbtnRemove"
        Me.tlstripbtnRemove.Size = New System.Drawing.Size(35, 35)
        Me.tlstripbtnRemove.ToolTipText = "Remove (Alt+ R)"
        '
        'tlstripbtnEdit
        '
        Me.tlstripbtnEdit.AutoSize = False
        Me.tlstripbtnEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tlstripbtnEdit.Image = CType(resources.GetObject("tlstripbtnEdit.Image"), System.Drawing.Image)
        Me.tlstripbtnEdit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tlstripbtnEdit.Name = "tlstripbtnEdit"
        Me.tlstripbtnEdit.Size = New System.Drawing.Size(35, 35)
        Me.tlstripbtnEdit.ToolTipText = "Edit (Alt+E)"
        '
        'SearchOptionLabel
        '
        Me.SearchOptionLabel.AutoSize = True
        Me.SearchOptionLabel.Location = New System.Drawing.Point(7, 5)
        Me.SearchOptionLabel.Name = "Label1"
        Me.SearchOptionLabel.Size = New System.Drawing.Size(76, 13)
        Me.SearchOptionLabel.TabIndex = 15
        Me.SearchOptionLabel.Text = "Search option:"
        '
        'SelectedContainersOnly
        '
        Me.SelectedContainersOnly.AutoSize = True
        Me.SelectedContainersOnly.Location = New System.Drawing.Point(32, 54)
        Me.SelectedContainersOnly.Margin = New System.Windows.Forms.Padding(2)
        Me.SelectedContainersOnly.Name = "rbAllContainer"
        Me.SelectedContainersOnly.Size = New System.Drawing.Size(141, 17)
        Me.SelectedContainersOnly.TabIndex = 7
        Me.SelectedContainersOnly.Text = "&Selected containers only"
        Me.SelectedContainersOnly.UseVisualStyleBackColor = True
        '
        'EntireDomain
        '
        Me.EntireDomain.AutoSize = True
        Me.EntireDomain.Checked = True
        Me.EntireDomain.Location = New System.Drawing.Point(32, 27)
        Me.EntireDomain.Margin = New System.Windows.Forms.Padding(2)
        Me.EntireDomain.Name = "rbAllDomain"
        Me.EntireDomain.Size = New System.Drawing.Size(89, 17)
        Me.EntireDomain.TabIndex = 6
        Me.EntireDomain.TabStop = True
        Me.EntireDomain.Text = "&Entire domain"
        Me.EntireDomain.UseVisualStyleBackColor = True
        '
        'BrowseButton
        '
        Me.BrowseButton.Enabled = False
        Me.BrowseButton.Image = CType(resources.GetObject("btnAddAll.Image"), System.Drawing.Image)
        Me.BrowseButton.Location = New System.Drawing.Point(176, 46)
        Me.BrowseButton.Name = "btnAddAll"
        Me.BrowseButton.Size = New System.Drawing.Size(35, 30)
        Me.BrowseButton.TabIndex = 8
        Me.ButtonToolTip.SetToolTip(Me.BrowseButton, "Browse... (Alt+O)")
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'ContainerListView
        '
        Me.ContainerListView.Enabled = False
        Me.ContainerListView.FullRowSelect = True
        Me.ContainerListView.HideSelection = False
        Me.ContainerListView.Location = New System.Drawing.Point(51, 81)
        Me.ContainerListView.Margin = New System.Windows.Forms.Padding(2)
        Me.ContainerListView.MultiSelect = False
        Me.ContainerListView.Name = "lvwAllContainer"
        Me.ContainerListView.Size = New System.Drawing.Size(559, 201)
        Me.ContainerListView.TabIndex = 9
        Me.ContainerListView.UseCompatibleStateImageBehavior = False
        Me.ContainerListView.View = System.Windows.Forms.View.Details
        '
        'AddContainerButton
        '
        Me.AddContainerButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AddContainerButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AddContainerButton.Name = "ToolStripButton1"
        Me.AddContainerButton.Size = New System.Drawing.Size(23, 22)
        '
        'BrowseContainerButton
        '
        Me.BrowseContainerButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BrowseContainerButton.Image = CType(resources.GetObject("cmdBrowseContainer.Image"), System.Drawing.Image)
        Me.BrowseContainerButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BrowseContainerButton.Name = "cmdBrowseContainer"
        Me.BrowseContainerButton.Size = New System.Drawing.Size(23, 22)
        Me.BrowseContainerButton.Text = "ToolStripButton2"
        '
        'RemoveContainerButton
        '
        Me.RemoveContainerButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RemoveContainerButton.Image = CType(resources.GetObject("cmdRemoveContainer.Image"), System.Drawing.Image)
        Me.RemoveContainerButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RemoveContainerButton.Name = "cmdRemoveContainer"
        Me.RemoveContainerButton.Size = New System.Drawing.Size(23, 22)
        Me.RemoveContainerButton.Text = "ToolStripButton2"
        '
        'ScopeSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tbctrlAll)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "ScopeSelection"
        Me.Size = New System.Drawing.Size(661, 316)
        Me.Title = "Scope selection"
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbctrlAll.ResumeLayout(False)
        Me.ObjectsTab.ResumeLayout(False)
        Me.ObjectsTab.PerformLayout()
        Me.ContainerTab.ResumeLayout(False)
        Me.ContainerTab.PerformLayout()
        Me.ActionToolStrip.ResumeLayout(False)
        Me.ActionToolStrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tbctrlAll As System.Windows.Forms.TabControl
    Friend WithEvents ContainerTab As System.Windows.Forms.TabPage
    Friend WithEvents SelectedContainersOnly As System.Windows.Forms.RadioButton
    Friend WithEvents EntireDomain As System.Windows.Forms.RadioButton
    Friend WithEvents ObjectsTab As System.Windows.Forms.TabPage
    Friend WithEvents ContactsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents GroupsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ComputersCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents OrganizationalUnitsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents UsersCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ContainerListView As System.Windows.Forms.ListView
    Friend WithEvents AddContainerButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents BrowseContainerButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RemoveContainerButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents SearchOptionLabel As System.Windows.Forms.Label
    Friend WithEvents ActionToolStrip As System.Windows.Forms.ToolStrip
    Private WithEvents tlstripbtnRemove As System.Windows.Forms.ToolStripButton
    Private WithEvents tlstripbtnEdit As System.Windows.Forms.ToolStripButton
    Friend WithEvents DomainControllersCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents BrowseDummyButton As System.Windows.Forms.Button
    Friend WithEvents DownDummyButton As System.Windows.Forms.Button
    Friend WithEvents UpDummyButton As System.Windows.Forms.Button
    Friend WithEvents RemoveDummyButton As System.Windows.Forms.Button
    Friend WithEvents EditDummyButton As System.Windows.Forms.Button
    Friend WithEvents ButtonPanel As System.Windows.Forms.Panel
End Class
End Namespace
