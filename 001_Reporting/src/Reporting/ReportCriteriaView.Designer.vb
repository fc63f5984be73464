Namespace Reporting

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class ReportCriteriaView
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
            Me.components = New System.ComponentModel.Container
            Me.AvailableObjectsLabel = New System.Windows.Forms.Label
            Me.AvailableObjectsCombo = New System.Windows.Forms.ComboBox
            Me.CriteriaTabControl = New System.Windows.Forms.TabControl
            Me.EditQueryTab = New System.Windows.Forms.TabPage
            Me.ConditionsListBox = New System.Windows.Forms.ListBox
            Me.EditCriteriaButton = New System.Windows.Forms.Button
            Me.AdvancedQueryTab = New System.Windows.Forms.TabPage
            Me.ManualQueryTextBox = New System.Windows.Forms.TextBox
            Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me.components)
            Me.CriteriaTabControl.SuspendLayout()
            Me.EditQueryTab.SuspendLayout()
            Me.AdvancedQueryTab.SuspendLayout()
            Me.SuspendLayout()
            '
            'AvailableObjectsLabel
            '
            Me.AvailableObjectsLabel.AutoSize = True
            Me.AvailableObjectsLabel.Location = New System.Drawing.Point(8, 16)
            Me.AvailableObjectsLabel.Name = "lblAvailableObjects"
            Me.AvailableObjectsLabel.Size = New System.Drawing.Size(71, 13)
            Me.AvailableObjectsLabel.TabIndex = 0
            Me.AvailableObjectsLabel.Text = "&Object Class:"
            '
            'AvailableObjectsCombo
            '
            Me.AvailableObjectsCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.AvailableObjectsCombo.FormattingEnabled = True
            Me.AvailableObjectsCombo.Location = New System.Drawing.Point(111, 11)
            Me.AvailableObjectsCombo.Name = "cboAvailableObjects"
            Me.AvailableObjectsCombo.Size = New System.Drawing.Size(196, 21)
            Me.AvailableObjectsCombo.TabIndex = 1
            '
            'CriteriaTabControl
            '
            Me.CriteriaTabControl.Controls.Add(Me.EditQueryTab)
            Me.CriteriaTabControl.Controls.Add(Me.AdvancedQueryTab)
            Me.CriteriaTabControl.Location = New System.Drawing.Point(8, 50)
            Me.CriteriaTabControl.Name = "TabControl1"
            Me.CriteriaTabControl.SelectedIndex = 0
            Me.CriteriaTabControl.Size = New System.Drawing.Size(450, 194)
            Me.CriteriaTabControl.TabIndex = 2
            '
            'EditQueryTab
            '
            Me.EditQueryTab.Controls.Add(Me.ConditionsListBox)
            Me.EditQueryTab.Controls.Add(Me.EditCriteriaButton)
            Me.EditQueryTab.Location = New System.Drawing.Point(4, 22)
            Me.EditQueryTab.Name = "TabPage1"
            Me.EditQueryTab.Padding = New System.Windows.Forms.Padding(3)
            Me.EditQueryTab.Size = New System.Drawing.Size(442, 168)
            Me.EditQueryTab.TabIndex = 0
            Me.EditQueryTab.Text = "Edit Query"
            Me.EditQueryTab.UseVisualStyleBackColor = True
            '
            'ConditionsListBox
            '
            Me.ConditionsListBox.FormattingEnabled = True
            Me.ConditionsListBox.Location = New System.Drawing.Point(4, 9)
            Me.ConditionsListBox.Name = "lstConditions"
            Me.ConditionsListBox.Size = New System.Drawing.Size(432, 121)
            Me.ConditionsListBox.TabIndex = 12
            '
            'EditCriteriaButton
            '
            Me.EditCriteriaButton.Location = New System.Drawing.Point(361, 139)
            Me.EditCriteriaButton.Name = "cmdEdit"
            Me.EditCriteriaButton.Size = New System.Drawing.Size(75, 23)
            Me.EditCriteriaButton.TabIndex = 11
            Me.EditCriteriaButton.Text = "&Edit Criteria"
            Me.EditCriteriaButton.UseVisualStyleBackColor = True
            '
            'AdvancedQueryTab
            '
            Me.AdvancedQueryTab.Controls.Add(Me.ManualQueryTextBox)
            Me.AdvancedQueryTab.Location = New System.Drawing.Point(4, 22)
            Me.AdvancedQueryTab.Name = "TabPage2"
            Me.AdvancedQueryTab.Padding = New System.Windows.Forms.Padding(3)
            Me.AdvancedQueryTab.Size = New System.Drawing.Size(442, 168)
            Me.AdvancedQueryTab.TabIndex = 1
            Me.AdvancedQueryTab.Text = "Advanced Query"
            Me.AdvancedQueryTab.UseVisualStyleBackColor = True
            '
            'ManualQueryTextBox
            '
            Me.ManualQueryTextBox.Location = New System.Drawing.Point(5, 6)
            Me.ManualQueryTextBox.Multiline = True
            Me.ManualQueryTextBox.Name = "txtManualQuery"
            Me.ManualQueryTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
            Me.ManualQueryTextBox.Size = New System.Drawing.Size(431, 156)
            Me.ManualQueryTextBox.TabIndex = 9
            '
            'ReportCriteriaView
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.CriteriaTabControl)
            Me.Controls.Add(Me.AvailableObjectsCombo)
            Me.Controls.Add(Me.AvailableObjectsLabel)
            Me.Description = "You may specify a criteria for the report to filter data. Click Edit Criteria to sp" & _
                "ecify a criteria. Click Advanced Query tab to specify your own LDAP query."
            Me.Name = "ReportCriteria"
            Me.Size = New System.Drawing.Size(465, 247)
            Me.Tag = ""
            Me.Title = "Report criteria (Optional)"
            Me.CriteriaTabControl.ResumeLayout(False)
            Me.EditQueryTab.ResumeLayout(False)
            Me.AdvancedQueryTab.ResumeLayout(False)
            Me.AdvancedQueryTab.PerformLayout()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
        Friend WithEvents AvailableObjectsLabel As System.Windows.Forms.Label
        Friend WithEvents AvailableObjectsCombo As System.Windows.Forms.ComboBox
        Friend WithEvents CriteriaTabControl As System.Windows.Forms.TabControl
        Friend WithEvents AdvancedQueryTab As System.Windows.Forms.TabPage
        Friend WithEvents ManualQueryTextBox As System.Windows.Forms.TextBox
        Friend WithEvents EditQueryTab As System.Windows.Forms.TabPage
        Friend WithEvents ConditionsListBox As System.Windows.Forms.ListBox
        Friend WithEvents EditCriteriaButton As System.Windows.Forms.Button
        Friend WithEvents HelpToolTip As System.Windows.Forms.ToolTip

    End Class

End Namespace
