Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BuiltinReportWindowForm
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
        Me.lblDescription = New System.Windows.Forms.Label
        Me.tvwReports = New System.Windows.Forms.TreeView
        Me.fraBottom = New System.Windows.Forms.Panel
        Me.lblServerName = New System.Windows.Forms.Label
        Me.txtServerName = New System.Windows.Forms.TextBox
        Me.cmdConnect = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.fraBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDescription
        '
        Me.lblDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Padding = New System.Windows.Forms.Padding(4)
        Me.lblDescription.Size = New System.Drawing.Size(434, 36)
        Me.lblDescription.TabIndex = 0
        Me.lblDescription.Text = "Select a built-in report and the domain controller to generate it against."
        '
        'tvwReports
        '
        Me.tvwReports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvwReports.HideSelection = False
        Me.tvwReports.Name = "tvwReports"
        Me.tvwReports.TabIndex = 1
        '
        'fraBottom
        '
        Me.fraBottom.Controls.Add(Me.lblServerName)
        Me.fraBottom.Controls.Add(Me.txtServerName)
        Me.fraBottom.Controls.Add(Me.cmdConnect)
        Me.fraBottom.Controls.Add(Me.cmdOK)
        Me.fraBottom.Controls.Add(Me.cmdCancel)
        Me.fraBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.fraBottom.Name = "fraBottom"
        Me.fraBottom.Size = New System.Drawing.Size(434, 70)
        Me.fraBottom.TabIndex = 2
        '
        'lblServerName
        '
        Me.lblServerName.Location = New System.Drawing.Point(6, 10)
        Me.lblServerName.Name = "lblServerName"
        Me.lblServerName.Size = New System.Drawing.Size(110, 16)
        Me.lblServerName.TabIndex = 0
        Me.lblServerName.Text = "Domain controller:"
        '
        'txtServerName
        '
        Me.txtServerName.Location = New System.Drawing.Point(118, 7)
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.ReadOnly = True
        Me.txtServerName.Size = New System.Drawing.Size(220, 20)
        Me.txtServerName.TabIndex = 1
        '
        'cmdConnect
        '
        Me.cmdConnect.Location = New System.Drawing.Point(344, 5)
        Me.cmdConnect.Name = "cmdConnect"
        Me.cmdConnect.Size = New System.Drawing.Size(84, 23)
        Me.cmdConnect.TabIndex = 2
        Me.cmdConnect.Text = "C&hange..."
        Me.cmdConnect.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(254, 38)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(84, 23)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(344, 38)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(84, 23)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'BuiltinReportWindowForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(434, 420)
        Me.Controls.Add(Me.tvwReports)
        Me.Controls.Add(Me.fraBottom)
        Me.Controls.Add(Me.lblDescription)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmViewBuiltinObjectReport"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Built-in Object Reports"
        Me.fraBottom.ResumeLayout(False)
        Me.fraBottom.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents tvwReports As System.Windows.Forms.TreeView
    Friend WithEvents fraBottom As System.Windows.Forms.Panel
    Friend WithEvents lblServerName As System.Windows.Forms.Label
    Friend WithEvents txtServerName As System.Windows.Forms.TextBox
    Friend WithEvents cmdConnect As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
End Namespace
