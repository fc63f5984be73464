Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportOptionsForm
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
        InitializeComponent()

	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents fraSep As System.Windows.Forms.GroupBox
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents lblTo As System.Windows.Forms.Label
	Public WithEvents lblFrom As System.Windows.Forms.Label
	Public WithEvents fraDateRangeParam As System.Windows.Forms.GroupBox
	Public WithEvents Label5 As System.Windows.Forms.Label
	Public WithEvents fraCountParam As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.fraSep = New System.Windows.Forms.GroupBox
        Me.fraDateRangeParam = New System.Windows.Forms.GroupBox
        Me.ToDate = New System.Windows.Forms.DateTimePicker
        Me.FromDate = New System.Windows.Forms.DateTimePicker
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblTo = New System.Windows.Forms.Label
        Me.lblFrom = New System.Windows.Forms.Label
        Me.fraCountParam = New System.Windows.Forms.GroupBox
        Me.CountValue = New System.Windows.Forms.NumericUpDown
        Me.Label5 = New System.Windows.Forms.Label
        Me.ReportsText = New System.Windows.Forms.TextBox
        Me.fraDateRangeParam.SuspendLayout()
        Me.fraCountParam.SuspendLayout()
        CType(Me.CountValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(239, 185)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(79, 25)
        Me.cmdCancel.TabIndex = 13
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(155, 185)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(79, 25)
        Me.cmdOK.TabIndex = 12
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'fraSep
        '
        Me.fraSep.BackColor = System.Drawing.SystemColors.Control
        Me.fraSep.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraSep.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraSep.Location = New System.Drawing.Point(0, 177)
        Me.fraSep.Name = "fraSep"
        Me.fraSep.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraSep.Size = New System.Drawing.Size(337, 2)
        Me.fraSep.TabIndex = 14
        Me.fraSep.TabStop = False
        '
        'fraDateRangeParam
        '
        Me.fraDateRangeParam.BackColor = System.Drawing.SystemColors.Control
        Me.fraDateRangeParam.Controls.Add(Me.ToDate)
        Me.fraDateRangeParam.Controls.Add(Me.FromDate)
        Me.fraDateRangeParam.Controls.Add(Me.Label1)
        Me.fraDateRangeParam.Controls.Add(Me.lblTo)
        Me.fraDateRangeParam.Controls.Add(Me.lblFrom)
        Me.fraDateRangeParam.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraDateRangeParam.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraDateRangeParam.Location = New System.Drawing.Point(12, 50)
        Me.fraDateRangeParam.Name = "fraDateRangeParam"
        Me.fraDateRangeParam.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraDateRangeParam.Size = New System.Drawing.Size(162, 110)
        Me.fraDateRangeParam.TabIndex = 6
        Me.fraDateRangeParam.TabStop = False
        Me.fraDateRangeParam.Text = "Parameters"
        '
        'ToDate
        '
        Me.ToDate.CustomFormat = "M/d/yyy"
        Me.ToDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.ToDate.Location = New System.Drawing.Point(54, 83)
        Me.ToDate.Name = "dtpToDate1"
        Me.ToDate.Size = New System.Drawing.Size(90, 20)
        Me.ToDate.TabIndex = 11
        '
        'FromDate
        '
        Me.FromDate.CustomFormat = "M/d/yyyy"
        Me.FromDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.FromDate.Location = New System.Drawing.Point(53, 57)
        Me.FromDate.Name = "dtpFromDate1"
        Me.FromDate.Size = New System.Drawing.Size(91, 20)
        Me.FromDate.TabIndex = 9
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(6, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(79, 15)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Specify dates:"
        '
        'lblTo
        '
        Me.lblTo.BackColor = System.Drawing.SystemColors.Control
        Me.lblTo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTo.Location = New System.Drawing.Point(6, 85)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTo.Size = New System.Drawing.Size(36, 17)
        Me.lblTo.TabIndex = 10
        Me.lblTo.Text = "To:"
        '
        'lblFrom
        '
        Me.lblFrom.BackColor = System.Drawing.SystemColors.Control
        Me.lblFrom.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFrom.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFrom.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFrom.Location = New System.Drawing.Point(6, 57)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFrom.Size = New System.Drawing.Size(41, 17)
        Me.lblFrom.TabIndex = 8
        Me.lblFrom.Text = "From:"
        '
        'fraCountParam
        '
        Me.fraCountParam.BackColor = System.Drawing.SystemColors.Control
        Me.fraCountParam.Controls.Add(Me.CountValue)
        Me.fraCountParam.Controls.Add(Me.Label5)
        Me.fraCountParam.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraCountParam.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraCountParam.Location = New System.Drawing.Point(12, 50)
        Me.fraCountParam.Name = "fraCountParam"
        Me.fraCountParam.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraCountParam.Size = New System.Drawing.Size(162, 110)
        Me.fraCountParam.TabIndex = 2
        Me.fraCountParam.TabStop = False
        Me.fraCountParam.Text = "Parameters"
        '
        'CountValue
        '
        Me.CountValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CountValue.Location = New System.Drawing.Point(84, 32)
        Me.CountValue.Maximum = New Decimal(New Integer() {32767, 0, 0, 0})
        Me.CountValue.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.CountValue.Name = "udCountValue"
        Me.CountValue.Size = New System.Drawing.Size(67, 20)
        Me.CountValue.TabIndex = 4
        Me.CountValue.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(5, 34)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(77, 15)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "Specify value:"
        '
        'ReportsText
        '
        Me.ReportsText.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ReportsText.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReportsText.Location = New System.Drawing.Point(5, 12)
        Me.ReportsText.Multiline = True
        Me.ReportsText.Name = "txtReports"
        Me.ReportsText.ReadOnly = True
        Me.ReportsText.Size = New System.Drawing.Size(313, 32)
        Me.ReportsText.TabIndex = 15
        '
        'ReportOptionsForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(327, 217)
        Me.Controls.Add(Me.ReportsText)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.fraSep)
        Me.Controls.Add(Me.fraDateRangeParam)
        Me.Controls.Add(Me.fraCountParam)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInsightReportOptions"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Form1"
        Me.fraDateRangeParam.ResumeLayout(False)
        Me.fraCountParam.ResumeLayout(False)
        CType(Me.CountValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CountValue As System.Windows.Forms.NumericUpDown
    Friend WithEvents ReportsText As System.Windows.Forms.TextBox
    Friend WithEvents FromDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents ToDate As System.Windows.Forms.DateTimePicker
#End Region 
End Class
End Namespace
