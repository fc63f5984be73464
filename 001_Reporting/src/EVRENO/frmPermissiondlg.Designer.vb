Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPermissiondlg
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
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.Worker = New System.ComponentModel.BackgroundWorker
        Me.ProgressIndicator = New System.Windows.Forms.ProgressBar
        Me.SuspendLayout()
        '
        'lblDescription
        '
        Me.DescriptionLabel.Location = New System.Drawing.Point(13, 10)
        Me.DescriptionLabel.Name = "lblDescription"
        Me.DescriptionLabel.Size = New System.Drawing.Size(317, 29)
        Me.DescriptionLabel.TabIndex = 1
        Me.DescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ProgressBar1
        '
        Me.ProgressIndicator.Location = New System.Drawing.Point(4, 44)
        Me.ProgressIndicator.Name = "ProgressBar1"
        Me.ProgressIndicator.Size = New System.Drawing.Size(333, 23)
        Me.ProgressIndicator.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.ProgressIndicator.TabIndex = 2
        '
        'frmPermissiondlg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ClientSize = New System.Drawing.Size(341, 75)
        Me.ControlBox = False
        Me.Controls.Add(Me.ProgressIndicator)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmPermissiondlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents Worker As System.ComponentModel.BackgroundWorker
    Friend WithEvents ProgressIndicator As System.Windows.Forms.ProgressBar
End Class
End Namespace
