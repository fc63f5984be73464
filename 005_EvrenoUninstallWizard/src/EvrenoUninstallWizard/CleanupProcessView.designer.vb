Namespace EvrenoUninstallWizard
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class CleanupProcessView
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
      Me.CleanupProcessLabel = New System.Windows.Forms.Label()
      Me.CleanupProgressBar = New System.Windows.Forms.ProgressBar()
      Me.SuspendLayout()
      '
      'CleanupProcessLabel
      '
      Me.CleanupProcessLabel.Location = New System.Drawing.Point(3, 9)
      Me.CleanupProcessLabel.Name = "CleanupProcessLabel"
      Me.CleanupProcessLabel.Size = New System.Drawing.Size(576, 29)
      Me.CleanupProcessLabel.TabIndex = 0
      Me.CleanupProcessLabel.Text = "Click 'Finish' button to proceed with the cleanup process or click 'Cancel' butto" & _
          "n to terminate the uninstall wizard."
      '
      'CleanupProgressBar
      '
      Me.CleanupProgressBar.Location = New System.Drawing.Point(6, 41)
      Me.CleanupProgressBar.MarqueeAnimationSpeed = 30
      Me.CleanupProgressBar.Name = "CleanupProgress"
      Me.CleanupProgressBar.Size = New System.Drawing.Size(571, 19)
      Me.CleanupProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Marquee
      Me.CleanupProgressBar.TabIndex = 1
      Me.CleanupProgressBar.Visible = False
      '
      'CleanupProcessView
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.Controls.Add(Me.CleanupProgressBar)
      Me.Controls.Add(Me.CleanupProcessLabel)
      Me.Description = "Cleaning up the information based on your selection"
      Me.Name = "CleanupProcessView"
      Me.Size = New System.Drawing.Size(582, 247)
      Me.Title = "Cleanup Process"
      Me.ResumeLayout(False)

   End Sub
   Friend WithEvents CleanupProcessLabel As System.Windows.Forms.Label
   Friend WithEvents CleanupProgressBar As System.Windows.Forms.ProgressBar
End Class
End Namespace
