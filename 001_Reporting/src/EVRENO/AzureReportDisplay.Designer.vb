Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AzureReportDisplay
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AzureReportDisplay))
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me._tbrReport_Button6 = New System.Windows.Forms.ToolStripSeparator()
        Me.email = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.fraFilter = New System.Windows.Forms.Panel()
        Me.FilterGroupBox = New System.Windows.Forms.GroupBox()
        Me.clrFilter = New System.Windows.Forms.Button()
        Me.ValueLabel = New System.Windows.Forms.Label()
        Me.BasicFilterRefresh = New System.Windows.Forms.Button()
        Me.ColumnLabel = New System.Windows.Forms.Label()
        Me.ValuesCombo = New System.Windows.Forms.ComboBox()
        Me.ColumnCombo = New System.Windows.Forms.ComboBox()
        Me.grdReportData = New System.Windows.Forms.DataGridView()
        Me.FindLabel = New System.Windows.Forms.ToolStripLabel()
        Me.FindValue = New System.Windows.Forms.ToolStripTextBox()
        Me.FraBack = New System.Windows.Forms.Panel()
        Me.LstNumberofDays = New System.Windows.Forms.Panel()
        Me.LoadingLabel = New System.Windows.Forms.Label()
        Me.CollectionProgressBar = New System.Windows.Forms.ProgressBar()
        Me.ReportNameLabel = New System.Windows.Forms.Label()
        Me.NumberOfDaysCombo = New System.Windows.Forms.ComboBox()
        Me.DaysLabel = New System.Windows.Forms.Label()
        Me.GridPanel = New System.Windows.Forms.Panel()
        Me.FraDescription = New System.Windows.Forms.Panel()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tbrReport = New System.Windows.Forms.ToolStrip()
        Me.export = New System.Windows.Forms.ToolStripButton()
        Me.sep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.refreshdata = New System.Windows.Forms.ToolStripButton()
        Me.FindData = New System.Windows.Forms.ToolStripButton()
        Me.FilterButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.customize = New System.Windows.Forms.ToolStripButton()
        Me.fraFilter.SuspendLayout()
        Me.FilterGroupBox.SuspendLayout()
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FraBack.SuspendLayout()
        Me.LstNumberofDays.SuspendLayout()
        Me.GridPanel.SuspendLayout()
        Me.FraDescription.SuspendLayout()
        Me.tbrReport.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 28)
        '
        '_tbrReport_Button6
        '
        Me._tbrReport_Button6.AutoSize = False
        Me._tbrReport_Button6.Name = "_tbrReport_Button6"
        Me._tbrReport_Button6.Size = New System.Drawing.Size(5, 22)
        '
        'email
        '
        Me.email.BackColor = System.Drawing.SystemColors.Control
        Me.email.ForeColor = System.Drawing.Color.Red
        Me.email.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.email.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.email.Name = "email"
        Me.email.Size = New System.Drawing.Size(45, 25)
        Me.email.Text = "E-&mail"
        Me.email.ToolTipText = "E-mail"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.AutoSize = False
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(5, 22)
        '
        'fraFilter
        '
        Me.fraFilter.BackColor = System.Drawing.SystemColors.Control
        Me.fraFilter.Controls.Add(Me.FilterGroupBox)
        Me.fraFilter.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraFilter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.fraFilter.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraFilter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraFilter.Location = New System.Drawing.Point(0, 430)
        Me.fraFilter.Name = "fraFilter"
        Me.fraFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraFilter.Size = New System.Drawing.Size(802, 48)
        Me.fraFilter.TabIndex = 35
        '
        'FilterGroupBox
        '
        Me.FilterGroupBox.Controls.Add(Me.clrFilter)
        Me.FilterGroupBox.Controls.Add(Me.ValueLabel)
        Me.FilterGroupBox.Controls.Add(Me.BasicFilterRefresh)
        Me.FilterGroupBox.Controls.Add(Me.ColumnLabel)
        Me.FilterGroupBox.Controls.Add(Me.ValuesCombo)
        Me.FilterGroupBox.Controls.Add(Me.ColumnCombo)
        Me.FilterGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilterGroupBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FilterGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.FilterGroupBox.Name = "GroupBox1"
        Me.FilterGroupBox.Size = New System.Drawing.Size(802, 48)
        Me.FilterGroupBox.TabIndex = 0
        Me.FilterGroupBox.TabStop = False
        Me.FilterGroupBox.Text = "Quick Filter"
        '
        'clrFilter
        '
        Me.clrFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.clrFilter.BackColor = System.Drawing.SystemColors.Control
        Me.clrFilter.Cursor = System.Windows.Forms.Cursors.Default
        Me.clrFilter.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.clrFilter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.clrFilter.Location = New System.Drawing.Point(678, 17)
        Me.clrFilter.Name = "clrFilter"
        Me.clrFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.clrFilter.Size = New System.Drawing.Size(106, 21)
        Me.clrFilter.TabIndex = 3
        Me.clrFilter.Text = "Clear all filters..."
        Me.clrFilter.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.clrFilter, "Clear")
        Me.clrFilter.UseVisualStyleBackColor = False
        '
        'ValueLabel
        '
        Me.ValueLabel.AutoSize = True
        Me.ValueLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ValueLabel.Location = New System.Drawing.Point(367, 20)
        Me.ValueLabel.Name = "Label2"
        Me.ValueLabel.Size = New System.Drawing.Size(37, 13)
        Me.ValueLabel.TabIndex = 50
        Me.ValueLabel.Text = "Value:"
        '
        'BasicFilterRefresh
        '
        Me.BasicFilterRefresh.BackColor = System.Drawing.SystemColors.Control
        Me.BasicFilterRefresh.Cursor = System.Windows.Forms.Cursors.Default
        Me.BasicFilterRefresh.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BasicFilterRefresh.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BasicFilterRefresh.Image = CType(resources.GetObject("BasicFilterRefresh.Image"), System.Drawing.Image)
        Me.BasicFilterRefresh.Location = New System.Drawing.Point(585, 17)
        Me.BasicFilterRefresh.Name = "BasicFilterRefresh"
        Me.BasicFilterRefresh.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BasicFilterRefresh.Size = New System.Drawing.Size(24, 21)
        Me.BasicFilterRefresh.TabIndex = 2
        Me.BasicFilterRefresh.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.BasicFilterRefresh, "Go")
        Me.BasicFilterRefresh.UseVisualStyleBackColor = False
        '
        'ColumnLabel
        '
        Me.ColumnLabel.AutoSize = True
        Me.ColumnLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ColumnLabel.Location = New System.Drawing.Point(104, 20)
        Me.ColumnLabel.Name = "Label1"
        Me.ColumnLabel.Size = New System.Drawing.Size(46, 13)
        Me.ColumnLabel.TabIndex = 47
        Me.ColumnLabel.Text = "Column:"
        '
        'ValuesCombo
        '
        Me.ValuesCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ValuesCombo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ValuesCombo.FormattingEnabled = True
        Me.ValuesCombo.Location = New System.Drawing.Point(404, 17)
        Me.ValuesCombo.Name = "CmboValues"
        Me.ValuesCombo.Size = New System.Drawing.Size(171, 21)
        Me.ValuesCombo.TabIndex = 1
        '
        'ColumnCombo
        '
        Me.ColumnCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ColumnCombo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ColumnCombo.FormattingEnabled = True
        Me.ColumnCombo.Location = New System.Drawing.Point(153, 17)
        Me.ColumnCombo.Name = "CmboColumn"
        Me.ColumnCombo.Size = New System.Drawing.Size(177, 21)
        Me.ColumnCombo.TabIndex = 0
        '
        'grdReportData
        '
        Me.grdReportData.AllowUserToAddRows = False
        Me.grdReportData.AllowUserToDeleteRows = False
        Me.grdReportData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdReportData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdReportData.Location = New System.Drawing.Point(0, 0)
        Me.grdReportData.Name = "grdReportData"
        Me.grdReportData.ReadOnly = True
        Me.grdReportData.RowHeadersVisible = False
        Me.grdReportData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdReportData.Size = New System.Drawing.Size(792, 355)
        Me.grdReportData.TabIndex = 0
        '
        'FindLabel
        '
        Me.FindLabel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FindLabel.Name = "tbrFindLabel"
        Me.FindLabel.Size = New System.Drawing.Size(30, 25)
        Me.FindLabel.Text = "Find"
        '
        'FindValue
        '
        Me.FindValue.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FindValue.Name = "tbrFindValue"
        Me.FindValue.Size = New System.Drawing.Size(100, 28)
        '
        'FraBack
        '
        Me.FraBack.BackColor = System.Drawing.SystemColors.Control
        Me.FraBack.Controls.Add(Me.LstNumberofDays)
        Me.FraBack.Controls.Add(Me.GridPanel)
        Me.FraBack.Cursor = System.Windows.Forms.Cursors.Default
        Me.FraBack.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FraBack.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FraBack.Location = New System.Drawing.Point(0, 28)
        Me.FraBack.Name = "FraBack"
        Me.FraBack.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FraBack.Size = New System.Drawing.Size(802, 450)
        Me.FraBack.TabIndex = 34
        '
        'LstNumberofDays
        '
        Me.LstNumberofDays.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LstNumberofDays.BackColor = System.Drawing.SystemColors.Control
        Me.LstNumberofDays.Controls.Add(Me.LoadingLabel)
        Me.LstNumberofDays.Controls.Add(Me.CollectionProgressBar)
        Me.LstNumberofDays.Controls.Add(Me.ReportNameLabel)
        Me.LstNumberofDays.Controls.Add(Me.NumberOfDaysCombo)
        Me.LstNumberofDays.Controls.Add(Me.DaysLabel)
        Me.LstNumberofDays.Cursor = System.Windows.Forms.Cursors.Default
        Me.LstNumberofDays.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LstNumberofDays.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LstNumberofDays.Location = New System.Drawing.Point(0, 3)
        Me.LstNumberofDays.Name = "LstNumberofDays"
        Me.LstNumberofDays.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LstNumberofDays.Size = New System.Drawing.Size(802, 34)
        Me.LstNumberofDays.TabIndex = 0
        '
        'LoadingLabel
        '
        Me.LoadingLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LoadingLabel.AutoSize = True
        Me.LoadingLabel.Location = New System.Drawing.Point(639, 10)
        Me.LoadingLabel.Name = "LblLoading"
        Me.LoadingLabel.Size = New System.Drawing.Size(45, 14)
        Me.LoadingLabel.TabIndex = 8
        Me.LoadingLabel.Text = "Loading"
        Me.LoadingLabel.Visible = False
        '
        'CollectionProgressBar
        '
        Me.CollectionProgressBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CollectionProgressBar.Location = New System.Drawing.Point(690, 8)
        Me.CollectionProgressBar.Name = "CollectionProgressBar"
        Me.CollectionProgressBar.Size = New System.Drawing.Size(100, 18)
        Me.CollectionProgressBar.TabIndex = 7
        Me.CollectionProgressBar.Visible = False
        '
        'ReportNameLabel
        '
        Me.ReportNameLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ReportNameLabel.AutoSize = True
        Me.ReportNameLabel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReportNameLabel.Location = New System.Drawing.Point(7, 8)
        Me.ReportNameLabel.Name = "TxtReportNameBox"
        Me.ReportNameLabel.Size = New System.Drawing.Size(50, 16)
        Me.ReportNameLabel.TabIndex = 6
        Me.ReportNameLabel.Text = "Report"
        '
        'NumberOfDaysCombo
        '
        Me.NumberOfDaysCombo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.NumberOfDaysCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.NumberOfDaysCombo.Items.AddRange(New Object() {"Today", "Yesterday", "Last 7 Days", "This Week", "Last Week", "This Month", "Last Month", "Last 90 Days"})
        Me.NumberOfDaysCombo.Location = New System.Drawing.Point(320, 6)
        Me.NumberOfDaysCombo.Name = "cmboNumberofDays"
        Me.NumberOfDaysCombo.Size = New System.Drawing.Size(98, 22)
        Me.NumberOfDaysCombo.TabIndex = 3
        Me.NumberOfDaysCombo.Visible = False
        '
        'DaysLabel
        '
        Me.DaysLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DaysLabel.AutoSize = True
        Me.DaysLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DaysLabel.Location = New System.Drawing.Point(216, 9)
        Me.DaysLabel.Name = "LblDays"
        Me.DaysLabel.Size = New System.Drawing.Size(99, 13)
        Me.DaysLabel.TabIndex = 2
        Me.DaysLabel.Text = "Number of Days:"
        Me.DaysLabel.Visible = False
        '
        'GridPanel
        '
        Me.GridPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridPanel.Controls.Add(Me.FraDescription)
        Me.GridPanel.Controls.Add(Me.grdReportData)
        Me.GridPanel.Location = New System.Drawing.Point(4, 41)
        Me.GridPanel.Name = "GrdPanel"
        Me.GridPanel.Size = New System.Drawing.Size(792, 355)
        Me.GridPanel.TabIndex = 31
        '
        'FraDescription
        '
        Me.FraDescription.BackColor = System.Drawing.SystemColors.Control
        Me.FraDescription.Controls.Add(Me.lblDescription)
        Me.FraDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.FraDescription.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FraDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FraDescription.Location = New System.Drawing.Point(162, 131)
        Me.FraDescription.Name = "FraDescription"
        Me.FraDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FraDescription.Size = New System.Drawing.Size(367, 38)
        Me.FraDescription.TabIndex = 29
        Me.FraDescription.Visible = False
        '
        'lblDescription
        '
        Me.lblDescription.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDescription.BackColor = System.Drawing.SystemColors.Control
        Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDescription.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDescription.Location = New System.Drawing.Point(9, 16)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDescription.Size = New System.Drawing.Size(349, 19)
        Me.lblDescription.TabIndex = 29
        Me.lblDescription.Text = "[No Data Available]"
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'tbrReport
        '
        Me.tbrReport.BackColor = System.Drawing.SystemColors.Control
        Me.tbrReport.CanOverflow = False
        Me.tbrReport.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbrReport.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.export, Me.sep1, Me.refreshdata, Me.FindData, Me.FindValue, Me.FindLabel, Me.ToolStripSeparator3, Me._tbrReport_Button6, Me.email, Me.ToolStripSeparator4, Me.FilterButton, Me.ToolStripSeparator1, Me.customize})
        Me.tbrReport.Location = New System.Drawing.Point(0, 0)
        Me.tbrReport.Name = "tbrReport"
        Me.tbrReport.Size = New System.Drawing.Size(802, 28)
        Me.tbrReport.TabIndex = 1
        '
        'export
        '
        Me.export.ForeColor = System.Drawing.Color.Red
        Me.export.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.export.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.export.Name = "export"
        Me.export.Size = New System.Drawing.Size(44, 25)
        Me.export.Text = "&Export"
        Me.export.ToolTipText = "Export"
        '
        'sep1
        '
        Me.sep1.AutoSize = False
        Me.sep1.Name = "sep1"
        Me.sep1.Size = New System.Drawing.Size(5, 22)
        '
        'refreshdata
        '
        Me.refreshdata.ForeColor = System.Drawing.Color.Red
        Me.refreshdata.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.refreshdata.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.refreshdata.Name = "refreshdata"
        Me.refreshdata.Size = New System.Drawing.Size(50, 25)
        Me.refreshdata.Text = "&Refresh"
        Me.refreshdata.ToolTipText = "Refresh"
        '
        'FindData
        '
        Me.FindData.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FindData.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FindData.Image = CType(resources.GetObject("FindData.Image"), System.Drawing.Image)
        Me.FindData.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.FindData.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FindData.Name = "FindData"
        Me.FindData.Size = New System.Drawing.Size(25, 25)
        '
        'FilterButton
        '
        Me.FilterButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.FilterButton.ForeColor = System.Drawing.Color.Red
        Me.FilterButton.Image = CType(resources.GetObject("btnFilter.Image"), System.Drawing.Image)
        Me.FilterButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FilterButton.Name = "btnFilter"
        Me.FilterButton.Size = New System.Drawing.Size(37, 25)
        Me.FilterButton.Text = "&Filter"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 28)
        '
        'customize
        '
        Me.customize.BackColor = System.Drawing.SystemColors.Control
        Me.customize.ForeColor = System.Drawing.Color.Red
        Me.customize.Image = CType(resources.GetObject("customize.Image"), System.Drawing.Image)
        Me.customize.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.customize.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.customize.Name = "customize"
        Me.customize.Size = New System.Drawing.Size(146, 25)
        Me.customize.Text = "Add/Remove &columns"
        Me.customize.ToolTipText = "Add/Remove columns"
        '
        'AzureReportDisplay
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(802, 478)
        Me.Controls.Add(Me.tbrReport)
        Me.Controls.Add(Me.fraFilter)
        Me.Controls.Add(Me.FraBack)
        Me.Location = New System.Drawing.Point(4, 16)
        Me.Name = "AzureReportDisplay"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ReportName"
        Me.fraFilter.ResumeLayout(False)
        Me.FilterGroupBox.ResumeLayout(False)
        Me.FilterGroupBox.PerformLayout()
        CType(Me.grdReportData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FraBack.ResumeLayout(False)
        Me.LstNumberofDays.ResumeLayout(False)
        Me.LstNumberofDays.PerformLayout()
        Me.GridPanel.ResumeLayout(False)
        Me.FraDescription.ResumeLayout(False)
        Me.tbrReport.ResumeLayout(False)
        Me.tbrReport.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents _tbrReport_Button6 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents email As System.Windows.Forms.ToolStripButton
    Public WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents customize As System.Windows.Forms.ToolStripButton
    Public WithEvents fraFilter As System.Windows.Forms.Panel
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents grdReportData As System.Windows.Forms.DataGridView
    Friend WithEvents FindLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents FindValue As System.Windows.Forms.ToolStripTextBox
    Public WithEvents FraBack As System.Windows.Forms.Panel
    Public WithEvents tbrReport As System.Windows.Forms.ToolStrip
    Public WithEvents sep1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents refreshdata As System.Windows.Forms.ToolStripButton
    Friend WithEvents FindData As System.Windows.Forms.ToolStripButton
    Public WithEvents LstNumberofDays As System.Windows.Forms.Panel
    Friend WithEvents NumberOfDaysCombo As System.Windows.Forms.ComboBox
    Friend WithEvents DaysLabel As System.Windows.Forms.Label
    Friend WithEvents GridPanel As System.Windows.Forms.Panel
    Public WithEvents FraDescription As System.Windows.Forms.Panel
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents ReportNameLabel As System.Windows.Forms.Label
    Public WithEvents export As System.Windows.Forms.ToolStripButton
    Friend WithEvents FilterButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CollectionProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents LoadingLabel As System.Windows.Forms.Label
    Friend WithEvents FilterGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents clrFilter As System.Windows.Forms.Button
    Friend WithEvents ValueLabel As System.Windows.Forms.Label
    Public WithEvents BasicFilterRefresh As System.Windows.Forms.Button
    Friend WithEvents ColumnLabel As System.Windows.Forms.Label
    Friend WithEvents ValuesCombo As System.Windows.Forms.ComboBox
    Friend WithEvents ColumnCombo As System.Windows.Forms.ComboBox
End Class
End Namespace
