Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CustomReportForm
    Inherits SingleReportWindowForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.fraTools = New System.Windows.Forms.Panel
        Me.fraFilter = New System.Windows.Forms.Panel
        Me.fraReportInfoDisplayPanel = New System.Windows.Forms.Panel
        Me.lblReportTimeStamp = New System.Windows.Forms.Label
        Me.lblReportFilterStatus = New System.Windows.Forms.Label
        Me.FraBack.SuspendLayout()
        Me.SplitPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'FraBack
        '
        Me.FraBack.Controls.Add(Me.fraReportInfoDisplayPanel)
        Me.FraBack.Controls.SetChildIndex(Me.fraReportInfoDisplayPanel, 2)
        Me.FraBack.Controls.Add(Me.fraTools)
        Me.FraBack.Controls.SetChildIndex(Me.fraTools, 5)
        '
        'SplitPanel
        '
        Me.SplitPanel.Controls.Add(Me.fraFilter)
        '
        'fraFilter
        '
        Me.fraFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraFilter.Name = "fraFilter"
        Me.fraFilter.TabIndex = 0
        '
        'fraTools
        '
        Me.fraTools.Dock = System.Windows.Forms.DockStyle.Top
        Me.fraTools.Name = "fraTools"
        Me.fraTools.Size = New System.Drawing.Size(750, 4)
        Me.fraTools.TabIndex = 6
        '
        'fraReportInfoDisplayPanel
        '
        Me.fraReportInfoDisplayPanel.Controls.Add(Me.lblReportFilterStatus)
        Me.fraReportInfoDisplayPanel.Controls.Add(Me.lblReportStatus)
        Me.fraReportInfoDisplayPanel.Controls.Add(Me.lblReportTimeStamp)
        Me.fraReportInfoDisplayPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.fraReportInfoDisplayPanel.Name = "fraReportInfoDisplayPanel"
        Me.fraReportInfoDisplayPanel.Size = New System.Drawing.Size(750, 18)
        Me.fraReportInfoDisplayPanel.TabIndex = 7
        '
        'lblReportTimeStamp
        '
        Me.lblReportTimeStamp.Location = New System.Drawing.Point(0, 1)
        Me.lblReportTimeStamp.Name = "lblReportTimeStamp"
        Me.lblReportTimeStamp.Size = New System.Drawing.Size(234, 16)
        Me.lblReportTimeStamp.TabIndex = 0
        '
        'lblReportStatus
        '
        Me.lblReportStatus.Dock = System.Windows.Forms.DockStyle.None
        Me.lblReportStatus.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.lblReportStatus.Location = New System.Drawing.Point(236, 1)
        Me.lblReportStatus.Size = New System.Drawing.Size(167, 16)
        Me.lblReportStatus.TabIndex = 1
        '
        'lblReportFilterStatus
        '
        Me.lblReportFilterStatus.Location = New System.Drawing.Point(405, 1)
        Me.lblReportFilterStatus.Name = "lblReportFilterStatus"
        Me.lblReportFilterStatus.Size = New System.Drawing.Size(340, 16)
        Me.lblReportFilterStatus.TabIndex = 2
        '
        'CustomReportForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "frmCustomReports"
        Me.Text = "Custom Reports"
        Me.FraBack.ResumeLayout(False)
        Me.FraBack.PerformLayout()
        Me.SplitPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fraTools As System.Windows.Forms.Panel
    Friend WithEvents fraFilter As System.Windows.Forms.Panel
    Friend WithEvents fraReportInfoDisplayPanel As System.Windows.Forms.Panel
    Friend WithEvents lblReportTimeStamp As System.Windows.Forms.Label
    Friend WithEvents lblReportFilterStatus As System.Windows.Forms.Label
End Class
End Namespace
