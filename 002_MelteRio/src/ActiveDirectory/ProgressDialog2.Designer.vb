Namespace ActiveDirectory
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class ProgressDialog2
        Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
            If Disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(Disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer


        Public ToolTip1 As System.Windows.Forms.ToolTip
        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
            Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker
            Me.cmdCancel = New System.Windows.Forms.Button
            Me.lblCurrentProcessDescription = New System.Windows.Forms.Label
            Me.OverAllProcessDescription = New System.Windows.Forms.Label
            Me.ProgressBarControl = New System.Windows.Forms.ProgressBar
            Me.SuspendLayout()
            '
            'BackgroundWorker1
            '
            Me.BackgroundWorker1.WorkerReportsProgress = True
            Me.BackgroundWorker1.WorkerSupportsCancellation = True
            '
            'cmdCancel
            '
            Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
            Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
            Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
            Me.cmdCancel.Location = New System.Drawing.Point(109, 95)
            Me.cmdCancel.Name = "cmdCancel"
            Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.cmdCancel.Size = New System.Drawing.Size(97, 25)
            Me.cmdCancel.TabIndex = 6
            Me.cmdCancel.Text = "&Cancel"
            Me.cmdCancel.UseVisualStyleBackColor = False
            '
            'lblCurrentProcessDescription
            '
            Me.lblCurrentProcessDescription.BackColor = System.Drawing.SystemColors.Control
            Me.lblCurrentProcessDescription.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblCurrentProcessDescription.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblCurrentProcessDescription.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblCurrentProcessDescription.Location = New System.Drawing.Point(8, 46)
            Me.lblCurrentProcessDescription.Name = "lblCurrentProcessDescription"
            Me.lblCurrentProcessDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.lblCurrentProcessDescription.Size = New System.Drawing.Size(315, 23)
            Me.lblCurrentProcessDescription.TabIndex = 7
            '
            'OverAllProcessDescription
            '
            Me.OverAllProcessDescription.BackColor = System.Drawing.SystemColors.Control
            Me.OverAllProcessDescription.Cursor = System.Windows.Forms.Cursors.Default
            Me.OverAllProcessDescription.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.OverAllProcessDescription.ForeColor = System.Drawing.SystemColors.ControlText
            Me.OverAllProcessDescription.Location = New System.Drawing.Point(10, 5)
            Me.OverAllProcessDescription.Name = "lblOverAllProcessDescription"
            Me.OverAllProcessDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.OverAllProcessDescription.Size = New System.Drawing.Size(313, 23)
            Me.OverAllProcessDescription.TabIndex = 8
            '
            'ProgressBarControl
            '
            Me.ProgressBarControl.Location = New System.Drawing.Point(0, 71)
            Me.ProgressBarControl.Maximum = 0
            Me.ProgressBarControl.Name = "ProgressBar1"
            Me.ProgressBarControl.Size = New System.Drawing.Size(330, 21)
            Me.ProgressBarControl.Step = 1
            Me.ProgressBarControl.Style = System.Windows.Forms.ProgressBarStyle.Marquee
            Me.ProgressBarControl.TabIndex = 9
            Me.ProgressBarControl.Visible = False
            '
            'ProgressDialog2
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.BackColor = System.Drawing.SystemColors.Control
            Me.ClientSize = New System.Drawing.Size(330, 123)
            Me.ControlBox = False
            Me.Controls.Add(Me.ProgressBarControl)
            Me.Controls.Add(Me.cmdCancel)
            Me.Controls.Add(Me.OverAllProcessDescription)
            Me.Controls.Add(Me.lblCurrentProcessDescription)
            Me.Cursor = System.Windows.Forms.Cursors.Default
            Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.Location = New System.Drawing.Point(3, 22)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "frmProgressDialog1"
            Me.RightToLeft = System.Windows.Forms.RightToLeft.No
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Collecting data..."
            Me.ResumeLayout(False)

        End Sub
        Public WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
        Public WithEvents cmdCancel As System.Windows.Forms.Button
        Public WithEvents lblCurrentProcessDescription As System.Windows.Forms.Label
        Friend WithEvents OverAllProcessDescription As System.Windows.Forms.Label
        Friend WithEvents ProgressBarControl As System.Windows.Forms.ProgressBar
    End Class
End Namespace
