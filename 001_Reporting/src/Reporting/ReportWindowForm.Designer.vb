Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportWindowForm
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
        Me.FraBack = New System.Windows.Forms.Panel
        Me.grdReportData = New System.Windows.Forms.DataGridView
        Me.FraDescription = New System.Windows.Forms.Panel
        Me.lblDescription = New System.Windows.Forms.Label
        Me.SplitPanel = New System.Windows.Forms.Panel
        Me.lblReportStatus = New System.Windows.Forms.Label
        Me.tabReportTabs1 = New System.Windows.Forms.TabControl
        Me.tbrReport = New System.Windows.Forms.ToolStrip
        Me.refreshdata = New System.Windows.Forms.ToolStripButton
        Me.sep1 = New System.Windows.Forms.ToolStripSeparator
        Me.export = New System.Windows.Forms.ToolStripButton
        Me.preview = New System.Windows.Forms.ToolStripButton
        Me.email = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.customize = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.tbrFindLabel = New System.Windows.Forms.ToolStripLabel
        Me.tbrFindValue = New System.Windows.Forms.ToolStripTextBox
        Me.FindData = New System.Windows.Forms.ToolStripButton
        Me.FraBack.SuspendLayout()
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FraDescription.SuspendLayout()
        Me.SplitPanel.SuspendLayout()
        Me.tbrReport.SuspendLayout()
        Me.SuspendLayout()
        '
        'FraBack
        '
        Me.FraBack.Controls.Add(Me.grdReportData)
        Me.FraBack.Controls.Add(Me.FraDescription)
        Me.FraBack.Controls.Add(Me.SplitPanel)
        Me.FraBack.Controls.Add(Me.tabReportTabs1)
        Me.FraBack.Controls.Add(Me.tbrReport)
        Me.FraBack.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FraBack.Location = New System.Drawing.Point(0, 0)
        Me.FraBack.Name = "FraBack"
        Me.FraBack.Size = New System.Drawing.Size(750, 365)
        Me.FraBack.TabIndex = 2
        '
        'grdReportData
        '
        Me.grdReportData.AllowUserToAddRows = False
        Me.grdReportData.AllowUserToDeleteRows = False
        Me.grdReportData.BackgroundColor = System.Drawing.SystemColors.Window
        Me.grdReportData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdReportData.Location = New System.Drawing.Point(0, 47)
        Me.grdReportData.Name = "grdReportData"
        Me.grdReportData.ReadOnly = True
        Me.grdReportData.RowHeadersVisible = False
        Me.grdReportData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdReportData.Size = New System.Drawing.Size(547, 296)
        Me.grdReportData.TabIndex = 3
        '
        'FraDescription
        '
        Me.FraDescription.BackColor = System.Drawing.SystemColors.Window
        Me.FraDescription.Controls.Add(Me.lblDescription)
        Me.FraDescription.Location = New System.Drawing.Point(0, 47)
        Me.FraDescription.Name = "FraDescription"
        Me.FraDescription.Size = New System.Drawing.Size(547, 296)
        Me.FraDescription.TabIndex = 4
        '
        'lblDescription
        '
        Me.lblDescription.Anchor = CType(System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblDescription.Location = New System.Drawing.Point(0, 21)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(547, 40)
        Me.lblDescription.TabIndex = 0
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SplitPanel
        '
        Me.SplitPanel.Controls.Add(Me.lblReportStatus)
        Me.SplitPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SplitPanel.Location = New System.Drawing.Point(0, 343)
        Me.SplitPanel.Name = "SplitPanel"
        Me.SplitPanel.Size = New System.Drawing.Size(547, 22)
        Me.SplitPanel.TabIndex = 5
        '
        'lblReportStatus
        '
        Me.lblReportStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblReportStatus.Name = "lblReportStatus"
        Me.lblReportStatus.TabIndex = 0
        Me.lblReportStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tabReportTabs1
        '
        Me.tabReportTabs1.Dock = System.Windows.Forms.DockStyle.Top
        Me.tabReportTabs1.Location = New System.Drawing.Point(0, 25)
        Me.tabReportTabs1.Name = "tabReportTabs1"
        Me.tabReportTabs1.SelectedIndex = 0
        Me.tabReportTabs1.Size = New System.Drawing.Size(547, 22)
        Me.tabReportTabs1.TabIndex = 2
        '
        'tbrReport
        '
        Me.tbrReport.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.refreshdata, Me.sep1, Me.export, Me.preview, Me.email, Me.ToolStripSeparator4, Me.customize, Me.ToolStripSeparator3, Me.tbrFindLabel, Me.tbrFindValue, Me.FindData})
        Me.tbrReport.Location = New System.Drawing.Point(0, 0)
        Me.tbrReport.Name = "tbrReport"
        Me.tbrReport.Size = New System.Drawing.Size(547, 25)
        Me.tbrReport.TabIndex = 1
        '
        'refreshdata
        '
        Me.refreshdata.Name = "refreshdata"
        Me.refreshdata.Text = "Refresh"
        Me.refreshdata.ToolTipText = "Refresh the report data"
        '
        'sep1
        '
        Me.sep1.Name = "sep1"
        '
        'export
        '
        Me.export.Name = "export"
        Me.export.Text = "Export"
        Me.export.ToolTipText = "Export the report"
        '
        'preview
        '
        Me.preview.Name = "preview"
        Me.preview.Text = "Preview"
        Me.preview.ToolTipText = "Preview the report"
        Me.preview.Visible = False
        '
        'email
        '
        Me.email.Name = "email"
        Me.email.Text = "E-mail"
        Me.email.ToolTipText = "E-mail the report"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        '
        'customize
        '
        Me.customize.Name = "customize"
        Me.customize.Text = "Add/Remove columns"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        '
        'tbrFindLabel
        '
        Me.tbrFindLabel.Name = "tbrFindLabel"
        Me.tbrFindLabel.Text = "Find:"
        '
        'tbrFindValue
        '
        Me.tbrFindValue.Name = "tbrFindValue"
        Me.tbrFindValue.Size = New System.Drawing.Size(100, 25)
        '
        'FindData
        '
        Me.FindData.Name = "FindData"
        Me.FindData.Text = "Find"
        '
        'ReportWindowForm: each window sets its AutoScaleMode last, so that all its controls scale once
        '
        Me.ClientSize = New System.Drawing.Size(750, 365)
        Me.Controls.Add(Me.FraBack)
        Me.FraBack.ResumeLayout(False)
        Me.FraBack.PerformLayout()
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FraDescription.ResumeLayout(False)
        Me.SplitPanel.ResumeLayout(False)
        Me.tbrReport.ResumeLayout(False)
        Me.tbrReport.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FraBack As System.Windows.Forms.Panel
    Friend WithEvents grdReportData As System.Windows.Forms.DataGridView
    Friend WithEvents FraDescription As System.Windows.Forms.Panel
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents SplitPanel As System.Windows.Forms.Panel
    Friend WithEvents lblReportStatus As System.Windows.Forms.Label
    Friend WithEvents tabReportTabs1 As System.Windows.Forms.TabControl
    Friend WithEvents tbrReport As System.Windows.Forms.ToolStrip
    Friend WithEvents refreshdata As System.Windows.Forms.ToolStripButton
    Friend WithEvents sep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents export As System.Windows.Forms.ToolStripButton
    Friend WithEvents preview As System.Windows.Forms.ToolStripButton
    Friend WithEvents email As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents customize As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbrFindLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tbrFindValue As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents FindData As System.Windows.Forms.ToolStripButton
End Class
End Namespace
