Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AccountSearchForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AccountSearchForm))
        Me.BannerPanel = New System.Windows.Forms.Panel()
        Me.TaskLogo = New System.Windows.Forms.PictureBox()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.ComputersOption = New System.Windows.Forms.RadioButton()
        Me.UsersOption = New System.Windows.Forms.RadioButton()
        Me.FiltersGroup = New System.Windows.Forms.GroupBox()
        Me.ValueComboBox = New System.Windows.Forms.ComboBox()
        Me.AttributeDescriptionLabel = New System.Windows.Forms.Label()
        Me.DescriptionTitleLabel = New System.Windows.Forms.Label()
        Me.DateValuePicker = New System.Windows.Forms.DateTimePicker()
        Me.ValueTextBox = New System.Windows.Forms.TextBox()
        Me.OperatorsComboBox = New System.Windows.Forms.ComboBox()
        Me.RemoveFilterButton = New System.Windows.Forms.Button()
        Me.AttributesComboBox = New System.Windows.Forms.ComboBox()
        Me.FilterCriteriaList = New System.Windows.Forms.ListView()
        Me.AddFilterButton = New System.Windows.Forms.Button()
        Me.FieldLabel = New System.Windows.Forms.Label()
        Me.OperatorLabel = New System.Windows.Forms.Label()
        Me.ValueLabel = New System.Windows.Forms.Label()
        Me.InfoToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupsOption = New System.Windows.Forms.RadioButton()
        Me.SearchCaptionLabel = New System.Windows.Forms.Label()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.BannerPanel.SuspendLayout()
        CType(Me.TaskLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FiltersGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'BannerPanel
        '
        Me.BannerPanel.BackColor = System.Drawing.SystemColors.Window
        Me.BannerPanel.Controls.Add(Me.TaskLogo)
        Me.BannerPanel.Controls.Add(Me.TitleLabel)
        Me.BannerPanel.Controls.Add(Me.DescriptionLabel)
        Me.BannerPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.BannerPanel.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.BannerPanel.Location = New System.Drawing.Point(0, 0)
        Me.BannerPanel.Name = "BannerPanel"
        Me.BannerPanel.Size = New System.Drawing.Size(529, 84)
        Me.BannerPanel.TabIndex = 0
        '
        'TaskLogo
        '
        Me.TaskLogo.Image = CType(resources.GetObject("TaskLogo.Image"), System.Drawing.Image)
        Me.TaskLogo.Location = New System.Drawing.Point(484, 29)
        Me.TaskLogo.Name = "TaskLogo"
        Me.TaskLogo.Size = New System.Drawing.Size(32, 32)
        Me.TaskLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.TaskLogo.TabIndex = 24
        Me.TaskLogo.TabStop = False
        '
        'TitleLabel
        '
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.Font = New System.Drawing.Font("Tahoma", 10.5!, System.Drawing.FontStyle.Bold)
        Me.TitleLabel.Location = New System.Drawing.Point(4, 5)
        Me.TitleLabel.Name = "lblTitle"
        Me.TitleLabel.Size = New System.Drawing.Size(120, 17)
        Me.TitleLabel.TabIndex = 23
        Me.TitleLabel.Text = "Object Selection"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.BackColor = System.Drawing.SystemColors.Window
        Me.DescriptionLabel.Location = New System.Drawing.Point(19, 25)
        Me.DescriptionLabel.Name = "lblDescription"
        Me.DescriptionLabel.Size = New System.Drawing.Size(461, 56)
        Me.DescriptionLabel.TabIndex = 30
        Me.DescriptionLabel.Text = resources.GetString("lblDescription.Text")
        '
        'ComputersOption
        '
        Me.ComputersOption.AutoSize = True
        Me.ComputersOption.Location = New System.Drawing.Point(236, 91)
        Me.ComputersOption.Name = "optComputers"
        Me.ComputersOption.Size = New System.Drawing.Size(77, 18)
        Me.ComputersOption.TabIndex = 2
        Me.ComputersOption.Text = "Co&mputers"
        Me.ComputersOption.UseVisualStyleBackColor = True
        '
        'UsersOption
        '
        Me.UsersOption.AutoSize = True
        Me.UsersOption.Location = New System.Drawing.Point(80, 91)
        Me.UsersOption.Name = "optUsers"
        Me.UsersOption.Size = New System.Drawing.Size(54, 18)
        Me.UsersOption.TabIndex = 0
        Me.UsersOption.TabStop = True
        Me.UsersOption.Text = "&Users"
        Me.UsersOption.UseVisualStyleBackColor = True
        '
        'FiltersGroup
        '
        Me.FiltersGroup.Controls.Add(Me.ValueComboBox)
        Me.FiltersGroup.Controls.Add(Me.AttributeDescriptionLabel)
        Me.FiltersGroup.Controls.Add(Me.DescriptionTitleLabel)
        Me.FiltersGroup.Controls.Add(Me.DateValuePicker)
        Me.FiltersGroup.Controls.Add(Me.ValueTextBox)
        Me.FiltersGroup.Controls.Add(Me.OperatorsComboBox)
        Me.FiltersGroup.Controls.Add(Me.RemoveFilterButton)
        Me.FiltersGroup.Controls.Add(Me.AttributesComboBox)
        Me.FiltersGroup.Controls.Add(Me.FilterCriteriaList)
        Me.FiltersGroup.Controls.Add(Me.AddFilterButton)
        Me.FiltersGroup.Controls.Add(Me.FieldLabel)
        Me.FiltersGroup.Controls.Add(Me.OperatorLabel)
        Me.FiltersGroup.Controls.Add(Me.ValueLabel)
        Me.FiltersGroup.Location = New System.Drawing.Point(6, 111)
        Me.FiltersGroup.Name = "grpBoxFilters"
        Me.FiltersGroup.Size = New System.Drawing.Size(516, 237)
        Me.FiltersGroup.TabIndex = 20
        Me.FiltersGroup.TabStop = False
        Me.FiltersGroup.Text = "Filters"
        '
        'ValueComboBox
        '
        Me.ValueComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ValueComboBox.FormattingEnabled = True
        Me.ValueComboBox.Location = New System.Drawing.Point(286, 38)
        Me.ValueComboBox.Name = "cboValue"
        Me.ValueComboBox.Size = New System.Drawing.Size(147, 22)
        Me.ValueComboBox.TabIndex = 5
        '
        'AttributeDescriptionLabel
        '
        Me.AttributeDescriptionLabel.Location = New System.Drawing.Point(43, 67)
        Me.AttributeDescriptionLabel.Name = "lblAttributeDescription"
        Me.AttributeDescriptionLabel.Size = New System.Drawing.Size(465, 32)
        Me.AttributeDescriptionLabel.TabIndex = 32
        Me.AttributeDescriptionLabel.Text = "lblAttributeDesc"
        Me.AttributeDescriptionLabel.Visible = False
        '
        'DescriptionTitleLabel
        '
        Me.DescriptionTitleLabel.AutoSize = True
        Me.DescriptionTitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DescriptionTitleLabel.Location = New System.Drawing.Point(3, 65)
        Me.DescriptionTitleLabel.Name = "lblDescriptionTitle"
        Me.DescriptionTitleLabel.Size = New System.Drawing.Size(41, 15)
        Me.DescriptionTitleLabel.TabIndex = 32
        Me.DescriptionTitleLabel.Text = "Note:"
        Me.DescriptionTitleLabel.Visible = False
        '
        'DateValuePicker
        '
        Me.DateValuePicker.CustomFormat = ""
        Me.DateValuePicker.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DateValuePicker.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateValuePicker.Location = New System.Drawing.Point(286, 38)
        Me.DateValuePicker.Name = "dtAttributesDateValue"
        Me.DateValuePicker.Size = New System.Drawing.Size(147, 20)
        Me.DateValuePicker.TabIndex = 5
        Me.DateValuePicker.Visible = False
        '
        'ValueTextBox
        '
        Me.ValueTextBox.Location = New System.Drawing.Point(286, 38)
        Me.ValueTextBox.Multiline = True
        Me.ValueTextBox.Name = "txtAttributesValue"
        Me.ValueTextBox.Size = New System.Drawing.Size(147, 22)
        Me.ValueTextBox.TabIndex = 5
        '
        'OperatorsComboBox
        '
        Me.OperatorsComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.OperatorsComboBox.FormattingEnabled = True
        Me.OperatorsComboBox.Location = New System.Drawing.Point(180, 38)
        Me.OperatorsComboBox.Name = "cboOperators"
        Me.OperatorsComboBox.Size = New System.Drawing.Size(100, 22)
        Me.OperatorsComboBox.TabIndex = 4
        '
        'RemoveFilterButton
        '
        Me.RemoveFilterButton.Location = New System.Drawing.Point(430, 128)
        Me.RemoveFilterButton.Name = "cmdRemoveFilterFrmLst"
        Me.RemoveFilterButton.Size = New System.Drawing.Size(84, 25)
        Me.RemoveFilterButton.TabIndex = 8
        Me.RemoveFilterButton.Text = "&Remove Filter"
        Me.RemoveFilterButton.UseVisualStyleBackColor = True
        '
        'AttributesComboBox
        '
        Me.AttributesComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.AttributesComboBox.Location = New System.Drawing.Point(6, 38)
        Me.AttributesComboBox.Name = "cboAttributes"
        Me.AttributesComboBox.Size = New System.Drawing.Size(168, 22)
        Me.AttributesComboBox.TabIndex = 3
        '
        'FilterCriteriaList
        '
        Me.FilterCriteriaList.FullRowSelect = True
        Me.FilterCriteriaList.HideSelection = False
        Me.FilterCriteriaList.Location = New System.Drawing.Point(6, 106)
        Me.FilterCriteriaList.MultiSelect = False
        Me.FilterCriteriaList.Name = "lsvFilterCriteria"
        Me.FilterCriteriaList.Size = New System.Drawing.Size(422, 126)
        Me.FilterCriteriaList.TabIndex = 7
        Me.FilterCriteriaList.UseCompatibleStateImageBehavior = False
        Me.FilterCriteriaList.View = System.Windows.Forms.View.Details
        '
        'AddFilterButton
        '
        Me.AddFilterButton.Location = New System.Drawing.Point(438, 36)
        Me.AddFilterButton.Name = "cmdAddFilterToList"
        Me.AddFilterButton.Size = New System.Drawing.Size(69, 25)
        Me.AddFilterButton.TabIndex = 6
        Me.AddFilterButton.Text = "&Add Filter"
        Me.AddFilterButton.UseVisualStyleBackColor = True
        '
        'FieldLabel
        '
        Me.FieldLabel.AutoSize = True
        Me.FieldLabel.Location = New System.Drawing.Point(6, 17)
        Me.FieldLabel.Name = "Label3"
        Me.FieldLabel.Size = New System.Drawing.Size(29, 14)
        Me.FieldLabel.TabIndex = 20
        Me.FieldLabel.Text = "Field"
        '
        'OperatorLabel
        '
        Me.OperatorLabel.AutoSize = True
        Me.OperatorLabel.Location = New System.Drawing.Point(184, 17)
        Me.OperatorLabel.Name = "Label4"
        Me.OperatorLabel.Size = New System.Drawing.Size(50, 14)
        Me.OperatorLabel.TabIndex = 21
        Me.OperatorLabel.Text = "Operator"
        '
        'ValueLabel
        '
        Me.ValueLabel.AutoSize = True
        Me.ValueLabel.Location = New System.Drawing.Point(290, 17)
        Me.ValueLabel.Name = "Label5"
        Me.ValueLabel.Size = New System.Drawing.Size(35, 14)
        Me.ValueLabel.TabIndex = 22
        Me.ValueLabel.Text = "Value"
        '
        'GroupsOption
        '
        Me.GroupsOption.AutoSize = True
        Me.GroupsOption.Location = New System.Drawing.Point(155, 91)
        Me.GroupsOption.Name = "optGroups"
        Me.GroupsOption.Size = New System.Drawing.Size(61, 18)
        Me.GroupsOption.TabIndex = 1
        Me.GroupsOption.Text = "&Groups"
        Me.GroupsOption.UseVisualStyleBackColor = True
        '
        'SearchCaptionLabel
        '
        Me.SearchCaptionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SearchCaptionLabel.Location = New System.Drawing.Point(3, 91)
        Me.SearchCaptionLabel.Name = "lblSearchCaption"
        Me.SearchCaptionLabel.Size = New System.Drawing.Size(73, 13)
        Me.SearchCaptionLabel.TabIndex = 31
        Me.SearchCaptionLabel.Text = "Search For:"
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(368, 351)
        Me.OkButton.Name = "cmdOK"
        Me.OkButton.Size = New System.Drawing.Size(75, 25)
        Me.OkButton.TabIndex = 9
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(448, 351)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 25)
        Me.CancelButton.TabIndex = 10
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'frmAccountSearch
        '
        Me.AcceptButton = Me.OkButton
        MyBase.CancelButton = Me.CancelButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(529, 379)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.SearchCaptionLabel)
        Me.Controls.Add(Me.GroupsOption)
        Me.Controls.Add(Me.ComputersOption)
        Me.Controls.Add(Me.UsersOption)
        Me.Controls.Add(Me.FiltersGroup)
        Me.Controls.Add(Me.BannerPanel)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAccountSearch"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Accounts Search"
        Me.BannerPanel.ResumeLayout(False)
        Me.BannerPanel.PerformLayout()
        CType(Me.TaskLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FiltersGroup.ResumeLayout(False)
        Me.FiltersGroup.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BannerPanel As System.Windows.Forms.Panel
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents ComputersOption As System.Windows.Forms.RadioButton
    Friend WithEvents UsersOption As System.Windows.Forms.RadioButton
    Friend WithEvents FiltersGroup As System.Windows.Forms.GroupBox
    Friend WithEvents DateValuePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents ValueTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OperatorsComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents RemoveFilterButton As System.Windows.Forms.Button
    Friend WithEvents AttributesComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents AddFilterButton As System.Windows.Forms.Button
    Friend WithEvents FieldLabel As System.Windows.Forms.Label
    Friend WithEvents OperatorLabel As System.Windows.Forms.Label
    Friend WithEvents ValueLabel As System.Windows.Forms.Label
    Friend WithEvents FilterCriteriaList As System.Windows.Forms.ListView
    Friend WithEvents InfoToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents TaskLogo As System.Windows.Forms.PictureBox
    Friend WithEvents GroupsOption As System.Windows.Forms.RadioButton
    Friend WithEvents SearchCaptionLabel As System.Windows.Forms.Label
    Friend WithEvents AttributeDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionTitleLabel As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents ValueComboBox As System.Windows.Forms.ComboBox
End Class
End Namespace
