Imports EVRENOManager60
Namespace Global.EvrenoReporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StatusUpdaterForm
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
    Friend WithEvents _lblDescription As System.Windows.Forms.Label
    Friend WithEvents _lblCurrentProgress As System.Windows.Forms.Label
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents _pgBar As System.Windows.Forms.ProgressBar

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._lblDescription = New System.Windows.Forms.Label()
        Me._lblCurrentProgress = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me._pgBar = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        '
        'lblDescription
        '
        Me._lblDescription.Location = New System.Drawing.Point(8, 4)
        Me._lblDescription.Name = "lblDescription"
        Me._lblDescription.Size = New System.Drawing.Size(315, 30)
        Me._lblDescription.TabIndex = 1
        Me._lblDescription.Text = "Label1"
        '
        'lblCurrentProgress
        '
        Me._lblCurrentProgress.Location = New System.Drawing.Point(8, 42)
        Me._lblCurrentProgress.Name = "lblCurrentProgress"
        Me._lblCurrentProgress.Size = New System.Drawing.Size(315, 23)
        Me._lblCurrentProgress.TabIndex = 2
        Me._lblCurrentProgress.Text = "Label2"
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(112, 95)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(83, 25)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'pgBar
        '
        Me._pgBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._pgBar.Location = New System.Drawing.Point(6, 68)
        Me._pgBar.Name = "pgBar"
        Me._pgBar.Size = New System.Drawing.Size(317, 23)
        Me._pgBar.TabIndex = 8
        '
        'frmstatusUpdater
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(328, 120)
        Me.ControlBox = False
        Me.Controls.Add(Me._pgBar)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me._lblCurrentProgress)
        Me.Controls.Add(Me._lblDescription)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmstatusUpdater"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)

    End Sub

End Class


End Namespace
