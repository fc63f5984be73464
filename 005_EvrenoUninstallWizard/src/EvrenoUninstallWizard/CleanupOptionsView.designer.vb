Namespace EvrenoUninstallWizard
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class CleanupOptionsView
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
        Me.FullCleanupLabel = New System.Windows.Forms.Label()
        Me.UninstallLabel = New System.Windows.Forms.Label()
        Me.UninstallOption = New System.Windows.Forms.RadioButton()
        Me.CleanupOption = New System.Windows.Forms.RadioButton()
        Me.SuspendLayout()
        '
        'FullCleanupLabel
        '
        Me.FullCleanupLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.FullCleanupLabel.Location = New System.Drawing.Point(60, 107)
        Me.FullCleanupLabel.Name = "Label1"
        Me.FullCleanupLabel.Size = New System.Drawing.Size(510, 31)
        Me.FullCleanupLabel.TabIndex = 1
        Me.FullCleanupLabel.Text = "Remove all application files and uninstall EVRENO application from the machine.  " & _
            "Also cleanup all scheduled tasks, log file, exported files and other reports sett" & _
            "ings."
        '
        'UninstallLabel
        '
        Me.UninstallLabel.AutoSize = True
        Me.UninstallLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.UninstallLabel.Location = New System.Drawing.Point(63, 55)
        Me.UninstallLabel.Name = "Label2"
        Me.UninstallLabel.Size = New System.Drawing.Size(379, 13)
        Me.UninstallLabel.TabIndex = 7
        Me.UninstallLabel.Text = "Remove all application files and uninstall EVRENO application from the machine."
        '
        'UninstallOption
        '
        Me.UninstallOption.AutoSize = True
        Me.UninstallOption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UninstallOption.Location = New System.Drawing.Point(26, 35)
        Me.UninstallOption.Name = "UninstallEVRENOOption"
        Me.UninstallOption.Size = New System.Drawing.Size(181, 17)
        Me.UninstallOption.TabIndex = 8
        Me.UninstallOption.TabStop = True
        Me.UninstallOption.Text = "Uninstall EVRENO application"
        Me.UninstallOption.UseVisualStyleBackColor = True
        '
        'CleanupOption
        '
        Me.CleanupOption.AutoSize = True
        Me.CleanupOption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CleanupOption.Location = New System.Drawing.Point(26, 87)
        Me.CleanupOption.Name = "CleanupWorkerFilesOption"
        Me.CleanupOption.Size = New System.Drawing.Size(366, 17)
        Me.CleanupOption.TabIndex = 9
        Me.CleanupOption.TabStop = True
        Me.CleanupOption.Text = "Uninstall EVRENO application and cleanup application settings"
        Me.CleanupOption.UseVisualStyleBackColor = True
        '
        'CleanupOptionsView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CleanupOption)
        Me.Controls.Add(Me.UninstallOption)
        Me.Controls.Add(Me.UninstallLabel)
        Me.Controls.Add(Me.FullCleanupLabel)
        Me.Description = "Cleaning up the information based on your selection"
        Me.Name = "d"
        Me.Size = New System.Drawing.Size(582, 247)
        Me.Title = "Cleanup Options"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FullCleanupLabel As System.Windows.Forms.Label
    Friend WithEvents UninstallLabel As System.Windows.Forms.Label
    Friend WithEvents UninstallOption As System.Windows.Forms.RadioButton
    Friend WithEvents CleanupOption As System.Windows.Forms.RadioButton
End Class
End Namespace
