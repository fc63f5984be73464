Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLastLogonThresh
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
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.CustomPanel = New System.Windows.Forms.Panel()
        Me.ValueTextBox = New System.Windows.Forms.TextBox()
        Me.DurationComboBox = New System.Windows.Forms.ComboBox()
        Me.DurationLabel = New System.Windows.Forms.Label()
        Me.DefaultComboBox = New System.Windows.Forms.ComboBox()
        Me.SeparatorLabel = New System.Windows.Forms.Label()
        Me.CustomPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(122, 71)
        Me.OkButton.Name = "cmdOK"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 1
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(198, 71)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 2
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'CustomPanel
        '
        Me.CustomPanel.Controls.Add(Me.ValueTextBox)
        Me.CustomPanel.Controls.Add(Me.DurationComboBox)
        Me.CustomPanel.Location = New System.Drawing.Point(75, 34)
        Me.CustomPanel.Name = "pnlCustom"
        Me.CustomPanel.Size = New System.Drawing.Size(200, 24)
        Me.CustomPanel.TabIndex = 8
        '
        'ValueTextBox
        '
        Me.ValueTextBox.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ValueTextBox.Location = New System.Drawing.Point(34, 2)
        Me.ValueTextBox.Name = "txtValue"
        Me.ValueTextBox.Size = New System.Drawing.Size(79, 20)
        Me.ValueTextBox.TabIndex = 0
        '
        'DurationComboBox
        '
        Me.DurationComboBox.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.DurationComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DurationComboBox.FormattingEnabled = True
        Me.DurationComboBox.Location = New System.Drawing.Point(118, 2)
        Me.DurationComboBox.Name = "cboDuration"
        Me.DurationComboBox.Size = New System.Drawing.Size(79, 21)
        Me.DurationComboBox.TabIndex = 1
        '
        'DurationLabel
        '
        Me.DurationLabel.AutoSize = True
        Me.DurationLabel.Location = New System.Drawing.Point(4, 11)
        Me.DurationLabel.Name = "Label1"
        Me.DurationLabel.Size = New System.Drawing.Size(101, 13)
        Me.DurationLabel.TabIndex = 9
        Me.DurationLabel.Text = "Last logon less than"
        '
        'DefaultComboBox
        '
        Me.DefaultComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DefaultComboBox.FormattingEnabled = True
        Me.DefaultComboBox.Location = New System.Drawing.Point(109, 9)
        Me.DefaultComboBox.Name = "cboDefault"
        Me.DefaultComboBox.Size = New System.Drawing.Size(79, 21)
        Me.DefaultComboBox.TabIndex = 2
        '
        'SeparatorLabel
        '
        Me.SeparatorLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SeparatorLabel.Location = New System.Drawing.Point(-1, 65)
        Me.SeparatorLabel.Name = "lblSeperator"
        Me.SeparatorLabel.Size = New System.Drawing.Size(279, 2)
        Me.SeparatorLabel.TabIndex = 10
        '
        'frmLastLogonThresh
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(275, 97)
        Me.Controls.Add(Me.SeparatorLabel)
        Me.Controls.Add(Me.DefaultComboBox)
        Me.Controls.Add(Me.DurationLabel)
        Me.Controls.Add(Me.CustomPanel)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLastLogonThresh"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.CustomPanel.ResumeLayout(False)
        Me.CustomPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents DurationComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ValueTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CustomPanel As System.Windows.Forms.Panel
    Friend WithEvents DurationLabel As System.Windows.Forms.Label
    Friend WithEvents DefaultComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents SeparatorLabel As System.Windows.Forms.Label
End Class
End Namespace
