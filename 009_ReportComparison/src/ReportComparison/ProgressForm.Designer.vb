Namespace ReportComparison
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class ProgressForm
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
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ProgressForm))
            Me.ProcessDescriptionLabel = New System.Windows.Forms.Label()
            Me.RotationPictureBox = New System.Windows.Forms.PictureBox()
            Me.Worker = New System.ComponentModel.BackgroundWorker()
            CType(Me.RotationPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'ProcessDescriptionLabel
            '
            Me.ProcessDescriptionLabel.BackColor = System.Drawing.SystemColors.Control
            Me.ProcessDescriptionLabel.Location = New System.Drawing.Point(59, 9)
            Me.ProcessDescriptionLabel.Name = "lblProcessDescription"
            Me.ProcessDescriptionLabel.Size = New System.Drawing.Size(293, 39)
            Me.ProcessDescriptionLabel.TabIndex = 10
            '
            'RotationPictureBox
            '
            Me.RotationPictureBox.Image = CType(resources.GetObject("rbRotation.Image"), System.Drawing.Image)
            Me.RotationPictureBox.Location = New System.Drawing.Point(5, 8)
            Me.RotationPictureBox.Name = "rbRotation"
            Me.RotationPictureBox.Size = New System.Drawing.Size(48, 48)
            Me.RotationPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
            Me.RotationPictureBox.TabIndex = 9
            Me.RotationPictureBox.TabStop = False
            '
            'ProgressForm
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(364, 95)
            Me.Controls.Add(Me.ProcessDescriptionLabel)
            Me.Controls.Add(Me.RotationPictureBox)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "frmProgressupdater"
            Me.ShowIcon = False
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "frmProgressupdater"
            CType(Me.RotationPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
        Friend WithEvents ProcessDescriptionLabel As System.Windows.Forms.Label
        Friend WithEvents RotationPictureBox As System.Windows.Forms.PictureBox
        Friend WithEvents Worker As System.ComponentModel.BackgroundWorker
    End Class
End Namespace
