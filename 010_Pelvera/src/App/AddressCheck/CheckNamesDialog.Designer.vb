Namespace App.AddressCheck
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CheckNamesDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CheckNamesDialog))
        Me.SuggestionTree = New System.Windows.Forms.TreeView()
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.OkBtn = New System.Windows.Forms.Button()
        Me.ChangeToOption = New System.Windows.Forms.RadioButton()
        Me.DeleteOption = New System.Windows.Forms.RadioButton()
        Me.PromptLabel = New System.Windows.Forms.Label()
        Me.IconList = New System.Windows.Forms.ImageList(Me.components)
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.PropertiesBtn = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'SuggestionTree
        '
        Me.SuggestionTree.FullRowSelect = True
        Me.SuggestionTree.HideSelection = False
        Me.SuggestionTree.ItemHeight = 18
        Me.SuggestionTree.Location = New System.Drawing.Point(39, 110)
        Me.SuggestionTree.Name = "tvwUser"
        Me.SuggestionTree.ShowLines = False
        Me.SuggestionTree.ShowPlusMinus = False
        Me.SuggestionTree.ShowRootLines = False
        Me.SuggestionTree.Size = New System.Drawing.Size(374, 145)
        Me.SuggestionTree.TabIndex = 4
        '
        'CancelBtn
        '
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.Location = New System.Drawing.Point(419, 77)
        Me.CancelBtn.Name = "Cancel_Button"
        Me.CancelBtn.Size = New System.Drawing.Size(99, 26)
        Me.CancelBtn.TabIndex = 6
        Me.CancelBtn.Text = "Cancel"
        '
        'OkBtn
        '
        Me.OkBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.OkBtn.Location = New System.Drawing.Point(419, 45)
        Me.OkBtn.Name = "OK_Button"
        Me.OkBtn.Size = New System.Drawing.Size(99, 26)
        Me.OkBtn.TabIndex = 5
        Me.OkBtn.Text = "OK"
        '
        'ChangeToOption
        '
        Me.ChangeToOption.AutoSize = True
        Me.ChangeToOption.Checked = True
        Me.ChangeToOption.Location = New System.Drawing.Point(25, 87)
        Me.ChangeToOption.Name = "optChangeTo"
        Me.ChangeToOption.Size = New System.Drawing.Size(74, 17)
        Me.ChangeToOption.TabIndex = 3
        Me.ChangeToOption.TabStop = True
        Me.ChangeToOption.Text = "Change to"
        Me.ChangeToOption.UseVisualStyleBackColor = True
        '
        'DeleteOption
        '
        Me.DeleteOption.AutoSize = True
        Me.DeleteOption.Location = New System.Drawing.Point(25, 64)
        Me.DeleteOption.Name = "optDeleteThisList"
        Me.DeleteOption.Size = New System.Drawing.Size(174, 17)
        Me.DeleteOption.TabIndex = 2
        Me.DeleteOption.Text = "Delete this recipient from the list"
        Me.DeleteOption.UseVisualStyleBackColor = True
        '
        'PromptLabel
        '
        Me.PromptLabel.AutoSize = True
        Me.PromptLabel.Location = New System.Drawing.Point(4, 42)
        Me.PromptLabel.Name = "Label1"
        Me.PromptLabel.Size = New System.Drawing.Size(82, 13)
        Me.PromptLabel.TabIndex = 1
        Me.PromptLabel.Text = "Do you want to:"
        '
        'IconList
        '
        Me.IconList.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IconList.TransparentColor = System.Drawing.Color.Transparent
        Me.IconList.Images.SetKeyName(0, "Contact")
        Me.IconList.Images.SetKeyName(1, "User")
        Me.IconList.Images.SetKeyName(2, "Group")
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.Location = New System.Drawing.Point(4, 15)
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Size = New System.Drawing.Size(298, 13)
        Me.DescriptionLabel.TabIndex = 0
        Me.DescriptionLabel.Text = "Admin Report Kit for Exchange Server Founds more than one "
        '
        'PropertiesBtn
        '
        Me.PropertiesBtn.Image = CType(resources.GetObject("PropertiesButton.Image"), System.Drawing.Image)
        Me.PropertiesBtn.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.PropertiesBtn.Location = New System.Drawing.Point(419, 110)
        Me.PropertiesBtn.Name = "PropertiesButton"
        Me.PropertiesBtn.Size = New System.Drawing.Size(99, 26)
        Me.PropertiesBtn.TabIndex = 7
        Me.PropertiesBtn.Text = "Properties..."
        Me.PropertiesBtn.UseVisualStyleBackColor = True
        '
        'CheckNamesDialog
        '
        Me.AcceptButton = Me.OkBtn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelBtn
        Me.ClientSize = New System.Drawing.Size(522, 267)
        Me.Controls.Add(Me.SuggestionTree)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.OkBtn)
        Me.Controls.Add(Me.ChangeToOption)
        Me.Controls.Add(Me.DeleteOption)
        Me.Controls.Add(Me.PromptLabel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.PropertiesBtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CheckNamesDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Check Names"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SuggestionTree As System.Windows.Forms.TreeView
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents OkBtn As System.Windows.Forms.Button
    Friend WithEvents ChangeToOption As System.Windows.Forms.RadioButton
    Friend WithEvents DeleteOption As System.Windows.Forms.RadioButton
    Friend WithEvents PromptLabel As System.Windows.Forms.Label
    Friend WithEvents IconList As System.Windows.Forms.ImageList
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents PropertiesBtn As System.Windows.Forms.Button

End Class
End Namespace
