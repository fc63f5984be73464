Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InsightReportForm
    Inherits TreeReportWindowForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.fraInsightItemDetail = New System.Windows.Forms.Panel
        Me.lblInsightItem = New System.Windows.Forms.Label
        Me.txtInsightItem = New System.Windows.Forms.TextBox
        Me.lblViewDetails = New System.Windows.Forms.Label
        Me.lblViewOptions = New System.Windows.Forms.Label
        Me.cmdInsightItemDetail = New System.Windows.Forms.Button
        Me.cmdOptions = New System.Windows.Forms.Button
        Me.FraBack.SuspendLayout()
        Me.SuspendLayout()
        '
        'FraBack
        '
        Me.FraBack.Controls.Add(Me.fraInsightItemDetail)
        Me.FraBack.Controls.SetChildIndex(Me.fraInsightItemDetail, 2)
        '
        'fraInsightItemDetail
        '
        Me.fraInsightItemDetail.Controls.Add(Me.lblInsightItem)
        Me.fraInsightItemDetail.Controls.Add(Me.txtInsightItem)
        Me.fraInsightItemDetail.Controls.Add(Me.lblViewOptions)
        Me.fraInsightItemDetail.Controls.Add(Me.lblViewDetails)
        Me.fraInsightItemDetail.Controls.Add(Me.cmdOptions)
        Me.fraInsightItemDetail.Controls.Add(Me.cmdInsightItemDetail)
        Me.fraInsightItemDetail.Dock = System.Windows.Forms.DockStyle.Top
        Me.fraInsightItemDetail.Name = "fraInsightItemDetail"
        Me.fraInsightItemDetail.Size = New System.Drawing.Size(547, 52)
        Me.fraInsightItemDetail.TabIndex = 6
        Me.fraInsightItemDetail.Visible = False
        '
        'lblInsightItem
        '
        Me.lblInsightItem.Location = New System.Drawing.Point(4, 4)
        Me.lblInsightItem.Name = "lblInsightItem"
        Me.lblInsightItem.Size = New System.Drawing.Size(300, 16)
        Me.lblInsightItem.TabIndex = 0
        Me.lblInsightItem.Text = "Selected insight item:"
        '
        'txtInsightItem
        '
        Me.txtInsightItem.Location = New System.Drawing.Point(4, 24)
        Me.txtInsightItem.Name = "txtInsightItem"
        Me.txtInsightItem.ReadOnly = True
        Me.txtInsightItem.Size = New System.Drawing.Size(300, 20)
        Me.txtInsightItem.TabIndex = 1
        '
        'lblViewOptions
        '
        Me.lblViewOptions.Location = New System.Drawing.Point(310, 4)
        Me.lblViewOptions.Name = "lblViewOptions"
        Me.lblViewOptions.Size = New System.Drawing.Size(110, 16)
        Me.lblViewOptions.TabIndex = 2
        Me.lblViewOptions.Text = "Parameters of the item"
        '
        'lblViewDetails
        '
        Me.lblViewDetails.Location = New System.Drawing.Point(426, 4)
        Me.lblViewDetails.Name = "lblViewDetails"
        Me.lblViewDetails.Size = New System.Drawing.Size(110, 16)
        Me.lblViewDetails.TabIndex = 3
        Me.lblViewDetails.Text = "Objects of the item"
        '
        'cmdOptions
        '
        Me.cmdOptions.Enabled = False
        Me.cmdOptions.Location = New System.Drawing.Point(310, 22)
        Me.cmdOptions.Name = "cmdOptions"
        Me.cmdOptions.Size = New System.Drawing.Size(110, 23)
        Me.cmdOptions.TabIndex = 4
        Me.cmdOptions.Text = "&Options..."
        Me.cmdOptions.UseVisualStyleBackColor = True
        '
        'cmdInsightItemDetail
        '
        Me.cmdInsightItemDetail.Enabled = False
        Me.cmdInsightItemDetail.Location = New System.Drawing.Point(426, 22)
        Me.cmdInsightItemDetail.Name = "cmdInsightItemDetail"
        Me.cmdInsightItemDetail.Size = New System.Drawing.Size(110, 23)
        Me.cmdInsightItemDetail.TabIndex = 5
        Me.cmdInsightItemDetail.Text = "View &Details..."
        Me.cmdInsightItemDetail.UseVisualStyleBackColor = True
        '
        'tbrReport: an insight summary has no column choice
        '
        Me.tbrReport.Items.Remove(Me.customize)
        '
        'InsightReportForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "frmInsightReports"
        Me.Text = "Insight Reports"
        Me.FraBack.ResumeLayout(False)
        Me.FraBack.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fraInsightItemDetail As System.Windows.Forms.Panel
    Friend WithEvents lblInsightItem As System.Windows.Forms.Label
    Friend WithEvents txtInsightItem As System.Windows.Forms.TextBox
    Friend WithEvents lblViewDetails As System.Windows.Forms.Label
    Friend WithEvents lblViewOptions As System.Windows.Forms.Label
    Friend WithEvents cmdInsightItemDetail As System.Windows.Forms.Button
    Friend WithEvents cmdOptions As System.Windows.Forms.Button
End Class
End Namespace
