Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DomainSelection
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
        Me.DomainLabel = New System.Windows.Forms.Label
        Me.SelectButton = New System.Windows.Forms.Button
        Me.DomainTextBox = New System.Windows.Forms.TextBox
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblDomain
        '
        Me.DomainLabel.AutoSize = True
        Me.DomainLabel.Location = New System.Drawing.Point(15, 16)
        Me.DomainLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.DomainLabel.Name = "lblDomain"
        Me.DomainLabel.Size = New System.Drawing.Size(46, 13)
        Me.DomainLabel.TabIndex = 33
        Me.DomainLabel.Text = "Domain:"
        '
        'btnSelect
        '
        Me.SelectButton.Location = New System.Drawing.Point(212, 11)
        Me.SelectButton.Margin = New System.Windows.Forms.Padding(2)
        Me.SelectButton.Name = "btnSelect"
        Me.SelectButton.Size = New System.Drawing.Size(75, 23)
        Me.SelectButton.TabIndex = 32
        Me.SelectButton.Text = "&Select..."
        Me.SelectButton.UseVisualStyleBackColor = True
        '
        'txtDomainSelect
        '
        Me.DomainTextBox.Enabled = False
        Me.DomainTextBox.Location = New System.Drawing.Point(77, 12)
        Me.DomainTextBox.Margin = New System.Windows.Forms.Padding(2)
        Me.DomainTextBox.Name = "txtDomainSelect"
        Me.DomainTextBox.Size = New System.Drawing.Size(131, 20)
        Me.DomainTextBox.TabIndex = 34
        '
        'DomainSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DomainLabel)
        Me.Controls.Add(Me.SelectButton)
        Me.Controls.Add(Me.DomainTextBox)
        Me.Description = "Select a domain in which objects have to be searched for permissions."
        Me.Name = "DomainSelection"
        Me.Size = New System.Drawing.Size(661, 318)
        Me.Title = "Domain selection"
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DomainLabel As System.Windows.Forms.Label
    Friend WithEvents SelectButton As System.Windows.Forms.Button
    Friend WithEvents DomainTextBox As System.Windows.Forms.TextBox
End Class
End Namespace
