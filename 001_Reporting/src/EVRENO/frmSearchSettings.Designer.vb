Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSearchSettings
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
        Me.ResultsBox = New System.Windows.Forms.RichTextBox
        Me.CloseButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'ResultsBox
        '
        Me.ResultsBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ResultsBox.Location = New System.Drawing.Point(9, 10)
        Me.ResultsBox.Name = "rtxtSearchSettings"
        Me.ResultsBox.ReadOnly = True
        Me.ResultsBox.Size = New System.Drawing.Size(468, 244)
        Me.ResultsBox.TabIndex = 0
        Me.ResultsBox.Text = ""
        '
        'CloseButton
        '
        Me.CloseButton.Location = New System.Drawing.Point(403, 262)
        Me.CloseButton.Name = "btnClose"
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.TabIndex = 1
        Me.CloseButton.Text = "C&lose"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'frmSearchSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(489, 289)
        Me.ControlBox = False
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.ResultsBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSearchSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmSearchSettings"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ResultsBox As System.Windows.Forms.RichTextBox
    Friend WithEvents CloseButton As System.Windows.Forms.Button
End Class
End Namespace
