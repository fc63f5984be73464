Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Rightsselection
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
        Me.DenyCheckBox = New System.Windows.Forms.CheckBox()
        Me.AllowCheckBox = New System.Windows.Forms.CheckBox()
        Me.AceTypeGroupBox = New System.Windows.Forms.GroupBox()
        Me.ExplicitRadioButton = New System.Windows.Forms.RadioButton()
        Me.InheritedRadioButton = New System.Windows.Forms.RadioButton()
        Me.BothRadioButton = New System.Windows.Forms.RadioButton()
        Me.treGeneralPermissions = New System.Windows.Forms.TreeView()
        Me.SpecialRadioButton = New System.Windows.Forms.RadioButton()
        Me.ExtendedRadioButton = New System.Windows.Forms.RadioButton()
        Me.GeneralPanel = New System.Windows.Forms.Panel()
        Me.ExtendedPanel = New System.Windows.Forms.Panel()
        Me.ExtendedTree = New System.Windows.Forms.TreeView()
        Me.CommonTasksTree = New System.Windows.Forms.TreeView()
        Me.ExactMatchCheckBox = New System.Windows.Forms.CheckBox()
        Me.PermissionsPanel = New System.Windows.Forms.Panel()
        Me.CommonTasksRadioButton = New System.Windows.Forms.RadioButton()
        Me.AdvancedRadioButton = New System.Windows.Forms.RadioButton()
        Me.PermissionsGroupBox = New System.Windows.Forms.GroupBox()
        Me.TaskDetailsLink = New System.Windows.Forms.LinkLabel()
        Me.ShowSpecificCheckBox = New System.Windows.Forms.CheckBox()
        Me.BasicRadioButton = New System.Windows.Forms.RadioButton()
        Me.BasicPanel = New System.Windows.Forms.Panel()
        Me.treBasicPermissions = New System.Windows.Forms.TreeView()
        Me.DescriptionTextBox = New System.Windows.Forms.TextBox()
        Me.CommonTasksPanel = New System.Windows.Forms.Panel()
        Me.AdvancedPanel = New System.Windows.Forms.Panel()
        Me.AdvancedTree = New System.Windows.Forms.TreeView()
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.AceTypeGroupBox.SuspendLayout()
        Me.GeneralPanel.SuspendLayout()
        Me.ExtendedPanel.SuspendLayout()
        Me.PermissionsGroupBox.SuspendLayout()
        Me.BasicPanel.SuspendLayout()
        Me.CommonTasksPanel.SuspendLayout()
        Me.AdvancedPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'DenyCheckBox
        '
        Me.DenyCheckBox.AutoSize = True
        Me.DenyCheckBox.Location = New System.Drawing.Point(94, 19)
        Me.DenyCheckBox.Margin = New System.Windows.Forms.Padding(2)
        Me.DenyCheckBox.Name = "chkboxDeny"
        Me.DenyCheckBox.Size = New System.Drawing.Size(51, 17)
        Me.DenyCheckBox.TabIndex = 10
        Me.DenyCheckBox.Tag = "Deny"
        Me.DenyCheckBox.Text = "&Deny"
        Me.DenyCheckBox.UseVisualStyleBackColor = True
        '
        'AllowCheckBox
        '
        Me.AllowCheckBox.AutoSize = True
        Me.AllowCheckBox.Location = New System.Drawing.Point(30, 19)
        Me.AllowCheckBox.Margin = New System.Windows.Forms.Padding(2)
        Me.AllowCheckBox.Name = "chkboxAllow"
        Me.AllowCheckBox.Size = New System.Drawing.Size(51, 17)
        Me.AllowCheckBox.TabIndex = 9
        Me.AllowCheckBox.Tag = "Allow"
        Me.AllowCheckBox.Text = "A&llow"
        Me.AllowCheckBox.UseVisualStyleBackColor = True
        '
        'AceTypeGroupBox
        '
        Me.AceTypeGroupBox.Controls.Add(Me.ExplicitRadioButton)
        Me.AceTypeGroupBox.Controls.Add(Me.InheritedRadioButton)
        Me.AceTypeGroupBox.Controls.Add(Me.BothRadioButton)
        Me.AceTypeGroupBox.Controls.Add(Me.AllowCheckBox)
        Me.AceTypeGroupBox.Controls.Add(Me.DenyCheckBox)
        Me.AceTypeGroupBox.Location = New System.Drawing.Point(3, 244)
        Me.AceTypeGroupBox.Name = "gpBoxAce"
        Me.AceTypeGroupBox.Size = New System.Drawing.Size(655, 68)
        Me.AceTypeGroupBox.TabIndex = 17
        Me.AceTypeGroupBox.TabStop = False
        Me.AceTypeGroupBox.Text = "ACE type"
        '
        'ExplicitRadioButton
        '
        Me.ExplicitRadioButton.AutoSize = True
        Me.ExplicitRadioButton.Location = New System.Drawing.Point(523, 44)
        Me.ExplicitRadioButton.Name = "rbExplicit"
        Me.ExplicitRadioButton.Size = New System.Drawing.Size(109, 17)
        Me.ExplicitRadioButton.TabIndex = 13
        Me.ExplicitRadioButton.TabStop = True
        Me.ExplicitRadioButton.Text = "Show &explicit only"
        Me.ExplicitRadioButton.UseVisualStyleBackColor = True
        '
        'InheritedRadioButton
        '
        Me.InheritedRadioButton.AutoSize = True
        Me.InheritedRadioButton.Location = New System.Drawing.Point(335, 44)
        Me.InheritedRadioButton.Name = "rbInherited"
        Me.InheritedRadioButton.Size = New System.Drawing.Size(120, 17)
        Me.InheritedRadioButton.TabIndex = 12
        Me.InheritedRadioButton.TabStop = True
        Me.InheritedRadioButton.Text = "Show &inherited only "
        Me.InheritedRadioButton.UseVisualStyleBackColor = True
        '
        'BothRadioButton
        '
        Me.BothRadioButton.AutoSize = True
        Me.BothRadioButton.Checked = True
        Me.BothRadioButton.Location = New System.Drawing.Point(29, 44)
        Me.BothRadioButton.Name = "rbBoth"
        Me.BothRadioButton.Size = New System.Drawing.Size(230, 17)
        Me.BothRadioButton.TabIndex = 11
        Me.BothRadioButton.TabStop = True
        Me.BothRadioButton.Text = "Show b&oth inherited and explicitly assigned "
        Me.BothRadioButton.UseVisualStyleBackColor = True
        '
        'treGeneralPermissions
        '
        Me.treGeneralPermissions.CheckBoxes = True
        Me.treGeneralPermissions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treGeneralPermissions.HideSelection = False
        Me.treGeneralPermissions.Location = New System.Drawing.Point(0, 0)
        Me.treGeneralPermissions.Name = "treGeneralPermissions"
        Me.treGeneralPermissions.Size = New System.Drawing.Size(10, 13)
        Me.treGeneralPermissions.TabIndex = 0
        Me.treGeneralPermissions.Tag = "General permissions"
        '
        'SpecialRadioButton
        '
        Me.SpecialRadioButton.AutoSize = True
        Me.SpecialRadioButton.Location = New System.Drawing.Point(128, 18)
        Me.SpecialRadioButton.Name = "rbGeneral"
        Me.SpecialRadioButton.Size = New System.Drawing.Size(60, 17)
        Me.SpecialRadioButton.TabIndex = 2
        Me.SpecialRadioButton.TabStop = True
        Me.SpecialRadioButton.Text = "&Special"
        Me.SpecialRadioButton.UseVisualStyleBackColor = True
        '
        'ExtendedRadioButton
        '
        Me.ExtendedRadioButton.AutoSize = True
        Me.ExtendedRadioButton.Location = New System.Drawing.Point(400, 18)
        Me.ExtendedRadioButton.Name = "rbExtended"
        Me.ExtendedRadioButton.Size = New System.Drawing.Size(103, 17)
        Me.ExtendedRadioButton.TabIndex = 4
        Me.ExtendedRadioButton.TabStop = True
        Me.ExtendedRadioButton.Text = "E&xtended-Rights"
        Me.ExtendedRadioButton.UseVisualStyleBackColor = True
        '
        'GeneralPanel
        '
        Me.GeneralPanel.Controls.Add(Me.treGeneralPermissions)
        Me.GeneralPanel.Location = New System.Drawing.Point(283, 188)
        Me.GeneralPanel.Name = "pnlGeneral"
        Me.GeneralPanel.Size = New System.Drawing.Size(10, 13)
        Me.GeneralPanel.TabIndex = 8
        '
        'ExtendedPanel
        '
        Me.ExtendedPanel.Controls.Add(Me.ExtendedTree)
        Me.ExtendedPanel.Location = New System.Drawing.Point(376, 188)
        Me.ExtendedPanel.Name = "pnlExtended"
        Me.ExtendedPanel.Size = New System.Drawing.Size(11, 11)
        Me.ExtendedPanel.TabIndex = 10
        '
        'ExtendedTree
        '
        Me.ExtendedTree.CheckBoxes = True
        Me.ExtendedTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExtendedTree.HideSelection = False
        Me.ExtendedTree.Location = New System.Drawing.Point(0, 0)
        Me.ExtendedTree.Name = "treExtended"
        Me.ExtendedTree.Size = New System.Drawing.Size(11, 11)
        Me.ExtendedTree.TabIndex = 0
        Me.ExtendedTree.Tag = "Extended-Rights"
        '
        'CommonTasksTree
        '
        Me.CommonTasksTree.CheckBoxes = True
        Me.CommonTasksTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CommonTasksTree.HideSelection = False
        Me.CommonTasksTree.Location = New System.Drawing.Point(0, 0)
        Me.CommonTasksTree.Name = "treCommonTasks"
        Me.CommonTasksTree.Size = New System.Drawing.Size(20, 11)
        Me.CommonTasksTree.TabIndex = 0
        Me.CommonTasksTree.Tag = "Common Tasks"
        '
        'ExactMatchCheckBox
        '
        Me.ExactMatchCheckBox.AutoSize = True
        Me.ExactMatchCheckBox.Location = New System.Drawing.Point(21, 186)
        Me.ExactMatchCheckBox.Name = "chkExact"
        Me.ExactMatchCheckBox.Size = New System.Drawing.Size(221, 17)
        Me.ExactMatchCheckBox.TabIndex = 12
        Me.ExactMatchCheckBox.Text = "Show exact &match on these permission(s)"
        Me.ExactMatchCheckBox.UseVisualStyleBackColor = True
        '
        'PermissionsPanel
        '
        Me.PermissionsPanel.Location = New System.Drawing.Point(21, 84)
        Me.PermissionsPanel.Name = "pnlPermissions"
        Me.PermissionsPanel.Size = New System.Drawing.Size(625, 96)
        Me.PermissionsPanel.TabIndex = 9
        '
        'CommonTasksRadioButton
        '
        Me.CommonTasksRadioButton.AutoSize = True
        Me.CommonTasksRadioButton.Location = New System.Drawing.Point(550, 18)
        Me.CommonTasksRadioButton.Name = "rbCommontasks"
        Me.CommonTasksRadioButton.Size = New System.Drawing.Size(94, 17)
        Me.CommonTasksRadioButton.TabIndex = 5
        Me.CommonTasksRadioButton.TabStop = True
        Me.CommonTasksRadioButton.Text = "Common &tasks"
        Me.CommonTasksRadioButton.UseVisualStyleBackColor = True
        '
        'AdvancedRadioButton
        '
        Me.AdvancedRadioButton.AutoSize = True
        Me.AdvancedRadioButton.Location = New System.Drawing.Point(235, 18)
        Me.AdvancedRadioButton.Name = "rbAdvanced"
        Me.AdvancedRadioButton.Size = New System.Drawing.Size(118, 17)
        Me.AdvancedRadioButton.TabIndex = 3
        Me.AdvancedRadioButton.TabStop = True
        Me.AdvancedRadioButton.Text = "Special (&Advanced)"
        Me.AdvancedRadioButton.UseVisualStyleBackColor = True
        '
        'PermissionsGroupBox
        '
        Me.PermissionsGroupBox.Controls.Add(Me.TaskDetailsLink)
        Me.PermissionsGroupBox.Controls.Add(Me.ShowSpecificCheckBox)
        Me.PermissionsGroupBox.Controls.Add(Me.BasicRadioButton)
        Me.PermissionsGroupBox.Controls.Add(Me.BasicPanel)
        Me.PermissionsGroupBox.Controls.Add(Me.DescriptionTextBox)
        Me.PermissionsGroupBox.Controls.Add(Me.CommonTasksPanel)
        Me.PermissionsGroupBox.Controls.Add(Me.ExtendedPanel)
        Me.PermissionsGroupBox.Controls.Add(Me.AdvancedPanel)
        Me.PermissionsGroupBox.Controls.Add(Me.SpecialRadioButton)
        Me.PermissionsGroupBox.Controls.Add(Me.CommonTasksRadioButton)
        Me.PermissionsGroupBox.Controls.Add(Me.AdvancedRadioButton)
        Me.PermissionsGroupBox.Controls.Add(Me.ExactMatchCheckBox)
        Me.PermissionsGroupBox.Controls.Add(Me.GeneralPanel)
        Me.PermissionsGroupBox.Controls.Add(Me.PermissionsPanel)
        Me.PermissionsGroupBox.Controls.Add(Me.ExtendedRadioButton)
        Me.PermissionsGroupBox.Location = New System.Drawing.Point(3, 2)
        Me.PermissionsGroupBox.Name = "gpboxPermissions"
        Me.PermissionsGroupBox.Size = New System.Drawing.Size(655, 239)
        Me.PermissionsGroupBox.TabIndex = 0
        Me.PermissionsGroupBox.TabStop = False
        Me.PermissionsGroupBox.Text = "Permissions"
        '
        'TaskDetailsLink
        '
        Me.TaskDetailsLink.AutoSize = True
        Me.TaskDetailsLink.Location = New System.Drawing.Point(508, 184)
        Me.TaskDetailsLink.Name = "lnkTaskDetails"
        Me.TaskDetailsLink.Size = New System.Drawing.Size(137, 13)
        Me.TaskDetailsLink.TabIndex = 13
        Me.TaskDetailsLink.TabStop = True
        Me.TaskDetailsLink.Text = "Click here for task details>>"
        '
        'ShowSpecificCheckBox
        '
        Me.ShowSpecificCheckBox.Location = New System.Drawing.Point(21, 205)
        Me.ShowSpecificCheckBox.Name = "chkShowSpecific"
        Me.ShowSpecificCheckBox.Size = New System.Drawing.Size(623, 32)
        Me.ShowSpecificCheckBox.TabIndex = 14
        Me.ShowSpecificCheckBox.Text = "Show only matching permission ACEs that were specifically assigned (e.g. Exclude " & _
            "Reset Password permission that was set because of All Extended Rights or Full Con" & _
            "trol)"
        Me.ShowSpecificCheckBox.UseVisualStyleBackColor = True
        '
        'BasicRadioButton
        '
        Me.BasicRadioButton.AutoSize = True
        Me.BasicRadioButton.Location = New System.Drawing.Point(19, 18)
        Me.BasicRadioButton.Name = "rbBasic"
        Me.BasicRadioButton.Size = New System.Drawing.Size(62, 17)
        Me.BasicRadioButton.TabIndex = 1
        Me.BasicRadioButton.TabStop = True
        Me.BasicRadioButton.Text = "&General"
        Me.BasicRadioButton.UseVisualStyleBackColor = True
        '
        'BasicPanel
        '
        Me.BasicPanel.Controls.Add(Me.treBasicPermissions)
        Me.BasicPanel.Location = New System.Drawing.Point(248, 187)
        Me.BasicPanel.Name = "pnlBasicPermissions"
        Me.BasicPanel.Size = New System.Drawing.Size(10, 10)
        Me.BasicPanel.TabIndex = 7
        '
        'treBasicPermissions
        '
        Me.treBasicPermissions.CheckBoxes = True
        Me.treBasicPermissions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treBasicPermissions.HideSelection = False
        Me.treBasicPermissions.Location = New System.Drawing.Point(0, 0)
        Me.treBasicPermissions.Name = "treBasicPermissions"
        Me.treBasicPermissions.Size = New System.Drawing.Size(10, 10)
        Me.treBasicPermissions.TabIndex = 0
        Me.treBasicPermissions.Tag = "Basic permissions"
        '
        'DescriptionTextBox
        '
        Me.DescriptionTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.DescriptionTextBox.Location = New System.Drawing.Point(21, 41)
        Me.DescriptionTextBox.Multiline = True
        Me.DescriptionTextBox.Name = "DescControl"
        Me.DescriptionTextBox.ReadOnly = True
        Me.DescriptionTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DescriptionTextBox.Size = New System.Drawing.Size(625, 39)
        Me.DescriptionTextBox.TabIndex = 6
        '
        'CommonTasksPanel
        '
        Me.CommonTasksPanel.Controls.Add(Me.CommonTasksTree)
        Me.CommonTasksPanel.Location = New System.Drawing.Point(444, 189)
        Me.CommonTasksPanel.Name = "pnlCommonTasks"
        Me.CommonTasksPanel.Size = New System.Drawing.Size(20, 11)
        Me.CommonTasksPanel.TabIndex = 11
        '
        'AdvancedPanel
        '
        Me.AdvancedPanel.Controls.Add(Me.AdvancedTree)
        Me.AdvancedPanel.Location = New System.Drawing.Point(319, 188)
        Me.AdvancedPanel.Name = "pnlAdvanced"
        Me.AdvancedPanel.Size = New System.Drawing.Size(13, 13)
        Me.AdvancedPanel.TabIndex = 9
        '
        'AdvancedTree
        '
        Me.AdvancedTree.CheckBoxes = True
        Me.AdvancedTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AdvancedTree.HideSelection = False
        Me.AdvancedTree.Location = New System.Drawing.Point(0, 0)
        Me.AdvancedTree.Name = "treAdvanced"
        Me.AdvancedTree.Size = New System.Drawing.Size(13, 13)
        Me.AdvancedTree.TabIndex = 0
        Me.AdvancedTree.Tag = "Advanced Permissions"
        '
        'Rightsselection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.AceTypeGroupBox)
        Me.Controls.Add(Me.PermissionsGroupBox)
        Me.Description = "Select the permissions available under different permissions category. Also, selec" & _
            "t the desired ACE type, ACE inheritance type associated with the permissions."
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "Rightsselection"
        Me.Size = New System.Drawing.Size(661, 318)
        Me.Title = "Permission selection"
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AceTypeGroupBox.ResumeLayout(False)
        Me.AceTypeGroupBox.PerformLayout()
        Me.GeneralPanel.ResumeLayout(False)
        Me.ExtendedPanel.ResumeLayout(False)
        Me.PermissionsGroupBox.ResumeLayout(False)
        Me.PermissionsGroupBox.PerformLayout()
        Me.BasicPanel.ResumeLayout(False)
        Me.CommonTasksPanel.ResumeLayout(False)
        Me.AdvancedPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DenyCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents AllowCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents AceTypeGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ExplicitRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents InheritedRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents BothRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents SpecialRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ExtendedRadioButton As System.Windows.Forms.RadioButton
    Public WithEvents treGeneralPermissions As System.Windows.Forms.TreeView
    Friend WithEvents GeneralPanel As System.Windows.Forms.Panel
    Friend WithEvents ExtendedPanel As System.Windows.Forms.Panel
    Friend WithEvents ExtendedTree As System.Windows.Forms.TreeView
    Friend WithEvents CommonTasksTree As System.Windows.Forms.TreeView
    Friend WithEvents ExactMatchCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents PermissionsPanel As System.Windows.Forms.Panel
    Friend WithEvents PermissionsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents AdvancedRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents CommonTasksRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents AdvancedPanel As System.Windows.Forms.Panel
    Friend WithEvents AdvancedTree As System.Windows.Forms.TreeView
    Friend WithEvents CommonTasksPanel As System.Windows.Forms.Panel
    Friend WithEvents DescriptionTextBox As System.Windows.Forms.TextBox
    Friend WithEvents BasicRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents BasicPanel As System.Windows.Forms.Panel
    Public WithEvents treBasicPermissions As System.Windows.Forms.TreeView
    Friend WithEvents ShowSpecificCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents TaskDetailsLink As System.Windows.Forms.LinkLabel

End Class
End Namespace
