Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ADSummaryDetails
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ADSummaryDetails))
        Me.txtObjectName = New System.Windows.Forms.TextBox()
        Me.ReportNameBox = New System.Windows.Forms.TextBox()
        Me.txtServerName = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblObject = New System.Windows.Forms.Label()
        Me.fraTools = New System.Windows.Forms.Panel()
        Me.lblServerName = New System.Windows.Forms.Label()
        Me.lblReportName = New System.Windows.Forms.Label()
        Me.grdReportData = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FindValueBox = New System.Windows.Forms.ToolStripTextBox()
        Me.FindLabelItem = New System.Windows.Forms.ToolStripLabel()
        Me.FindSeparatorItem = New System.Windows.Forms.ToolStripSeparator()
        Me.tbrsepcustomize = New System.Windows.Forms.ToolStripSeparator()
        Me.FindButtonItem = New System.Windows.Forms.ToolStripButton()
        Me.refreshdata = New System.Windows.Forms.ToolStripButton()
        Me.sep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbrReport = New System.Windows.Forms.ToolStrip()
        Me.export = New System.Windows.Forms.ToolStripButton()
        Me.sep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.preview = New System.Windows.Forms.ToolStripButton()
        Me.email = New System.Windows.Forms.ToolStripButton()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.FraDescription = New System.Windows.Forms.Panel()
        Me.FraBack = New System.Windows.Forms.Panel()
        Me.tabReportTabs = New System.Windows.Forms.TabControl()
        Me.fraTools.SuspendLayout()
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbrReport.SuspendLayout()
        Me.FraDescription.SuspendLayout()
        Me.FraBack.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtObjectName
        '
        Me.txtObjectName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtObjectName.BackColor = System.Drawing.SystemColors.Control
        Me.txtObjectName.Location = New System.Drawing.Point(485, 7)
        Me.txtObjectName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtObjectName.Name = "txtObjectName"
        Me.txtObjectName.ReadOnly = True
        Me.txtObjectName.Size = New System.Drawing.Size(185, 20)
        Me.txtObjectName.TabIndex = 3
        Me.txtObjectName.Text = "Object Name"
        '
        'ReportNameBox
        '
        Me.ReportNameBox.BackColor = System.Drawing.SystemColors.Control
        Me.ReportNameBox.Location = New System.Drawing.Point(137, 7)
        Me.ReportNameBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ReportNameBox.Name = "txtReportName"
        Me.ReportNameBox.ReadOnly = True
        Me.ReportNameBox.Size = New System.Drawing.Size(256, 20)
        Me.ReportNameBox.TabIndex = 1
        Me.ReportNameBox.Text = "Report Name"
        '
        'txtServerName
        '
        Me.txtServerName.BackColor = System.Drawing.SystemColors.Control
        Me.txtServerName.Location = New System.Drawing.Point(137, 33)
        Me.txtServerName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.ReadOnly = True
        Me.txtServerName.Size = New System.Drawing.Size(133, 20)
        Me.txtServerName.TabIndex = 5
        Me.txtServerName.Text = "DC Name"
        '
        'lblObject
        '
        Me.lblObject.AutoSize = True
        Me.lblObject.BackColor = System.Drawing.SystemColors.Control
        Me.lblObject.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblObject.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblObject.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblObject.Location = New System.Drawing.Point(403, 9)
        Me.lblObject.Name = "lblObject"
        Me.lblObject.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblObject.Size = New System.Drawing.Size(80, 14)
        Me.lblObject.TabIndex = 2
        Me.lblObject.Text = "Description:"
        '
        'fraTools
        '
        Me.fraTools.BackColor = System.Drawing.SystemColors.Control
        Me.fraTools.Controls.Add(Me.txtObjectName)
        Me.fraTools.Controls.Add(Me.ReportNameBox)
        Me.fraTools.Controls.Add(Me.txtServerName)
        Me.fraTools.Controls.Add(Me.lblObject)
        Me.fraTools.Controls.Add(Me.lblServerName)
        Me.fraTools.Controls.Add(Me.lblReportName)
        Me.fraTools.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraTools.Dock = System.Windows.Forms.DockStyle.Top
        Me.fraTools.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraTools.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraTools.Location = New System.Drawing.Point(0, 28)
        Me.fraTools.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.fraTools.Name = "fraTools"
        Me.fraTools.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraTools.Size = New System.Drawing.Size(687, 59)
        Me.fraTools.TabIndex = 1
        '
        'lblServerName
        '
        Me.lblServerName.AutoSize = True
        Me.lblServerName.BackColor = System.Drawing.SystemColors.Control
        Me.lblServerName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblServerName.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServerName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblServerName.Location = New System.Drawing.Point(8, 36)
        Me.lblServerName.Name = "lblServerName"
        Me.lblServerName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblServerName.Size = New System.Drawing.Size(122, 14)
        Me.lblServerName.TabIndex = 4
        Me.lblServerName.Text = "Domain Controller:"
        '
        'lblReportName
        '
        Me.lblReportName.AutoSize = True
        Me.lblReportName.BackColor = System.Drawing.SystemColors.Control
        Me.lblReportName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblReportName.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblReportName.Location = New System.Drawing.Point(73, 9)
        Me.lblReportName.Name = "lblReportName"
        Me.lblReportName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblReportName.Size = New System.Drawing.Size(58, 14)
        Me.lblReportName.TabIndex = 0
        Me.lblReportName.Text = "Report: "
        Me.lblReportName.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'grdReportData
        '
        Me.grdReportData.AllowUserToAddRows = False
        Me.grdReportData.AllowUserToDeleteRows = False
        Me.grdReportData.AllowUserToResizeRows = False
        Me.grdReportData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdReportData.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2})
        Me.grdReportData.Location = New System.Drawing.Point(4, 94)
        Me.grdReportData.MultiSelect = False
        Me.grdReportData.Name = "grdReportData"
        Me.grdReportData.ReadOnly = True
        Me.grdReportData.RowHeadersVisible = False
        Me.grdReportData.Size = New System.Drawing.Size(386, 74)
        Me.grdReportData.TabIndex = 1
        '
        'Column1
        '
        Me.Column1.HeaderText = "Column1"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        '
        'Column2
        '
        Me.Column2.HeaderText = "Column2"
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        '
        'FindValueBox
        '
        Me.FindValueBox.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FindValueBox.Name = "tbrFindValue"
        Me.FindValueBox.Size = New System.Drawing.Size(100, 28)
        '
        'FindLabelItem
        '
        Me.FindLabelItem.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FindLabelItem.Name = "tbrFindLabel"
        Me.FindLabelItem.Size = New System.Drawing.Size(30, 25)
        Me.FindLabelItem.Text = "Find"
        '
        'FindSeparatorItem
        '
        Me.FindSeparatorItem.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FindSeparatorItem.Name = "ToolStripSeparator3"
        Me.FindSeparatorItem.Size = New System.Drawing.Size(6, 28)
        '
        'tbrsepcustomize
        '
        Me.tbrsepcustomize.AutoSize = False
        Me.tbrsepcustomize.Name = "tbrsepcustomize"
        Me.tbrsepcustomize.Size = New System.Drawing.Size(5, 22)
        '
        'FindButtonItem
        '
        Me.FindButtonItem.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FindButtonItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FindButtonItem.Image = CType(resources.GetObject("FindData.Image"), System.Drawing.Image)
        Me.FindButtonItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.FindButtonItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FindButtonItem.Name = "FindData"
        Me.FindButtonItem.Size = New System.Drawing.Size(25, 25)
        '
        'refreshdata
        '
        Me.refreshdata.ForeColor = System.Drawing.Color.Red
        Me.refreshdata.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.refreshdata.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.refreshdata.Name = "refreshdata"
        Me.refreshdata.Size = New System.Drawing.Size(50, 25)
        Me.refreshdata.Text = "Refresh"
        Me.refreshdata.ToolTipText = "Refresh"
        '
        'sep2
        '
        Me.sep2.AutoSize = False
        Me.sep2.Name = "sep2"
        Me.sep2.Size = New System.Drawing.Size(5, 22)
        Me.sep2.Visible = False
        '
        'tbrReport
        '
        Me.tbrReport.BackColor = System.Drawing.SystemColors.Control
        Me.tbrReport.CanOverflow = False
        Me.tbrReport.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbrReport.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.export, Me.sep1, Me.preview, Me.sep2, Me.refreshdata, Me.FindButtonItem, Me.FindValueBox, Me.FindLabelItem, Me.FindSeparatorItem, Me.tbrsepcustomize, Me.email})
        Me.tbrReport.Location = New System.Drawing.Point(0, 0)
        Me.tbrReport.Name = "tbrReport"
        Me.tbrReport.Size = New System.Drawing.Size(687, 28)
        Me.tbrReport.TabIndex = 0
        '
        'export
        '
        Me.export.ForeColor = System.Drawing.Color.Red
        Me.export.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.export.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.export.Name = "export"
        Me.export.Size = New System.Drawing.Size(44, 25)
        Me.export.Text = "Export"
        Me.export.ToolTipText = "Export"
        '
        'sep1
        '
        Me.sep1.AutoSize = False
        Me.sep1.Name = "sep1"
        Me.sep1.Size = New System.Drawing.Size(5, 22)
        '
        'preview
        '
        Me.preview.ForeColor = System.Drawing.Color.Red
        Me.preview.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.preview.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.preview.Name = "preview"
        Me.preview.Size = New System.Drawing.Size(82, 25)
        Me.preview.Text = "Print/Preview"
        Me.preview.ToolTipText = "Preview"
        Me.preview.Visible = False
        '
        'email
        '
        Me.email.BackColor = System.Drawing.SystemColors.Control
        Me.email.ForeColor = System.Drawing.Color.Red
        Me.email.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.email.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.email.Name = "email"
        Me.email.Size = New System.Drawing.Size(45, 25)
        Me.email.Text = "E-mail"
        Me.email.ToolTipText = "Email"
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.SystemColors.Control
        Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDescription.Location = New System.Drawing.Point(6, 13)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDescription.Size = New System.Drawing.Size(359, 18)
        Me.lblDescription.TabIndex = 0
        Me.lblDescription.Text = "[No Data Available]"
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'FraDescription
        '
        Me.FraDescription.BackColor = System.Drawing.SystemColors.Control
        Me.FraDescription.Controls.Add(Me.lblDescription)
        Me.FraDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.FraDescription.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FraDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FraDescription.Location = New System.Drawing.Point(47, 197)
        Me.FraDescription.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.FraDescription.Name = "FraDescription"
        Me.FraDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FraDescription.Size = New System.Drawing.Size(367, 38)
        Me.FraDescription.TabIndex = 2
        '
        'FraBack
        '
        Me.FraBack.BackColor = System.Drawing.SystemColors.Control
        Me.FraBack.Controls.Add(Me.FraDescription)
        Me.FraBack.Controls.Add(Me.grdReportData)
        Me.FraBack.Controls.Add(Me.tabReportTabs)
        Me.FraBack.Cursor = System.Windows.Forms.Cursors.Default
        Me.FraBack.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FraBack.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FraBack.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FraBack.Location = New System.Drawing.Point(0, 0)
        Me.FraBack.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.FraBack.Name = "FraBack"
        Me.FraBack.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FraBack.Size = New System.Drawing.Size(687, 316)
        Me.FraBack.TabIndex = 31
        '
        'tabReportTabs
        '
        Me.tabReportTabs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabReportTabs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabReportTabs.Location = New System.Drawing.Point(0, 89)
        Me.tabReportTabs.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tabReportTabs.Name = "tabReportTabs"
        Me.tabReportTabs.SelectedIndex = 0
        Me.tabReportTabs.Size = New System.Drawing.Size(687, 227)
        Me.tabReportTabs.TabIndex = 0
        '
        'ADSummaryDetails
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(687, 316)
        Me.Controls.Add(Me.fraTools)
        Me.Controls.Add(Me.tbrReport)
        Me.Controls.Add(Me.FraBack)
        Me.Name = "ADSummaryDetails"
        Me.Text = "AD Summary Report Details"
        Me.fraTools.ResumeLayout(False)
        Me.fraTools.PerformLayout()
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbrReport.ResumeLayout(False)
        Me.tbrReport.PerformLayout()
        Me.FraDescription.ResumeLayout(False)
        Me.FraBack.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents txtObjectName As System.Windows.Forms.TextBox
    Friend WithEvents ReportNameBox As System.Windows.Forms.TextBox
    Public WithEvents txtServerName As System.Windows.Forms.TextBox
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents lblObject As System.Windows.Forms.Label
    Public WithEvents fraTools As System.Windows.Forms.Panel
    Public WithEvents lblServerName As System.Windows.Forms.Label
    Public WithEvents lblReportName As System.Windows.Forms.Label
    Public WithEvents grdReportData As System.Windows.Forms.DataGridView
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FindValueBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents FindLabelItem As System.Windows.Forms.ToolStripLabel
    Friend WithEvents FindSeparatorItem As System.Windows.Forms.ToolStripSeparator
    Public WithEvents tbrsepcustomize As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FindButtonItem As System.Windows.Forms.ToolStripButton
    Public WithEvents refreshdata As System.Windows.Forms.ToolStripButton
    Public WithEvents sep2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents tbrReport As System.Windows.Forms.ToolStrip
    Public WithEvents export As System.Windows.Forms.ToolStripButton
    Public WithEvents sep1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents preview As System.Windows.Forms.ToolStripButton
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Public WithEvents FraDescription As System.Windows.Forms.Panel
    Public WithEvents FraBack As System.Windows.Forms.Panel
    Public WithEvents tabReportTabs As System.Windows.Forms.TabControl
    Public WithEvents email As System.Windows.Forms.ToolStripButton
End Class
End Namespace
