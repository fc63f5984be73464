Namespace Database
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportCriteriaForm
#Region "Windows Form Designer generated code "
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
    Public WithEvents cmdOR As System.Windows.Forms.Button
    Public WithEvents cmdAdd As System.Windows.Forms.Button
	Public WithEvents txtValue As System.Windows.Forms.TextBox
	Public WithEvents cboSelectedFields As System.Windows.Forms.ComboBox
	Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents lstConditions As System.Windows.Forms.ListBox
	Public WithEvents cboOperator As System.Windows.Forms.ComboBox
	Public WithEvents cboField As System.Windows.Forms.ComboBox
	Public WithEvents lblBanner As System.Windows.Forms.Label
	Public WithEvents fraBanner As System.Windows.Forms.Panel
	Public WithEvents ImgToolbar As System.Windows.Forms.ImageList
	Public WithEvents Label3 As System.Windows.Forms.Label
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents LblValues As System.Windows.Forms.Label
	Public WithEvents Line1 As System.Windows.Forms.Label
	Public WithEvents Line2 As System.Windows.Forms.Label
	Public WithEvents Line3 As System.Windows.Forms.Label
	Public WithEvents Line4 As System.Windows.Forms.Label
	Public WithEvents Line5 As System.Windows.Forms.Label
	Public WithEvents Line6 As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportCriteriaForm))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdOR = New System.Windows.Forms.Button()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.txtValue = New System.Windows.Forms.TextBox()
        Me.cboSelectedFields = New System.Windows.Forms.ComboBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.lstConditions = New System.Windows.Forms.ListBox()
        Me.cboOperator = New System.Windows.Forms.ComboBox()
        Me.cboField = New System.Windows.Forms.ComboBox()
        Me.fraBanner = New System.Windows.Forms.Panel()
        Me.lblBanner = New System.Windows.Forms.Label()
        Me.ImgToolbar = New System.Windows.Forms.ImageList(Me.components)
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LblValues = New System.Windows.Forms.Label()
        Me.Line1 = New System.Windows.Forms.Label()
        Me.Line2 = New System.Windows.Forms.Label()
        Me.Line3 = New System.Windows.Forms.Label()
        Me.Line4 = New System.Windows.Forms.Label()
        Me.Line5 = New System.Windows.Forms.Label()
        Me.Line6 = New System.Windows.Forms.Label()
        Me.FilterLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.tbrFilter = New System.Windows.Forms.ToolStrip()
        Me.OpenButton = New System.Windows.Forms.ToolStripButton()
        Me.OpenSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.closefilter = New System.Windows.Forms.ToolStripButton()
        Me.CloseSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.delopen = New System.Windows.Forms.ToolStripButton()
        Me.DeleteOpenSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.delclose = New System.Windows.Forms.ToolStripButton()
        Me.DeleteCloseSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.delete = New System.Windows.Forms.ToolStripButton()
        Me.DeleteSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.clear = New System.Windows.Forms.ToolStripButton()
        Me.TimeSpanValueTextBox = New System.Windows.Forms.TextBox()
        Me.TimeSpanDurationComboBox = New System.Windows.Forms.ComboBox()
        Me.TimeSpanPanel = New System.Windows.Forms.Panel()
        Me.lblHiddenTimeUnits = New System.Windows.Forms.Label()
        Me.NullComboBox = New System.Windows.Forms.ComboBox()
        Me.fraBanner.SuspendLayout()
        Me.FilterLayoutPanel.SuspendLayout()
        Me.tbrFilter.SuspendLayout()
        Me.TimeSpanPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOR
        '
        Me.cmdOR.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOR.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOR.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOR.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOR.Location = New System.Drawing.Point(384, 96)
        Me.cmdOR.Name = "cmdOR"
        Me.cmdOR.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOR.Size = New System.Drawing.Size(94, 24)
        Me.cmdOR.TabIndex = 7
        Me.cmdOR.Text = "&OR to Filter"
        Me.cmdOR.UseVisualStyleBackColor = False
        '
        'cmdAdd
        '
        Me.cmdAdd.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAdd.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAdd.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAdd.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAdd.Location = New System.Drawing.Point(280, 96)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAdd.Size = New System.Drawing.Size(94, 24)
        Me.cmdAdd.TabIndex = 6
        Me.cmdAdd.Text = "&Add to Filter"
        Me.cmdAdd.UseVisualStyleBackColor = False
        '
        'txtValue
        '
        Me.txtValue.AcceptsReturn = True
        Me.txtValue.BackColor = System.Drawing.SystemColors.Window
        Me.txtValue.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtValue.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtValue.Location = New System.Drawing.Point(284, 68)
        Me.txtValue.MaxLength = 0
        Me.txtValue.Name = "txtValue"
        Me.txtValue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtValue.Size = New System.Drawing.Size(197, 20)
        Me.txtValue.TabIndex = 5
        '
        'cboSelectedFields
        '
        Me.cboSelectedFields.BackColor = System.Drawing.SystemColors.Window
        Me.cboSelectedFields.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboSelectedFields.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSelectedFields.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboSelectedFields.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboSelectedFields.Location = New System.Drawing.Point(6, 278)
        Me.cboSelectedFields.Name = "cboSelectedFields"
        Me.cboSelectedFields.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboSelectedFields.Size = New System.Drawing.Size(165, 21)
        Me.cboSelectedFields.TabIndex = 15
        Me.cboSelectedFields.Visible = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(408, 280)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 23)
        Me.cmdCancel.TabIndex = 11
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(330, 280)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 23)
        Me.cmdOK.TabIndex = 10
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'lstConditions
        '
        Me.lstConditions.BackColor = System.Drawing.SystemColors.Window
        Me.lstConditions.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstConditions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstConditions.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstConditions.Location = New System.Drawing.Point(4, 159)
        Me.lstConditions.Name = "lstConditions"
        Me.lstConditions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstConditions.Size = New System.Drawing.Size(476, 108)
        Me.lstConditions.TabIndex = 9
        '
        'cboOperator
        '
        Me.cboOperator.BackColor = System.Drawing.SystemColors.Window
        Me.cboOperator.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOperator.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboOperator.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboOperator.Location = New System.Drawing.Point(172, 68)
        Me.cboOperator.Name = "cboOperator"
        Me.cboOperator.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboOperator.Size = New System.Drawing.Size(109, 21)
        Me.cboOperator.TabIndex = 3
        '
        'cboField
        '
        Me.cboField.BackColor = System.Drawing.SystemColors.Window
        Me.cboField.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboField.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboField.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboField.Location = New System.Drawing.Point(4, 68)
        Me.cboField.Name = "cboField"
        Me.cboField.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboField.Size = New System.Drawing.Size(165, 21)
        Me.cboField.TabIndex = 1
        '
        'fraBanner
        '
        Me.fraBanner.BackColor = System.Drawing.SystemColors.Control
        Me.fraBanner.Controls.Add(Me.lblBanner)
        Me.fraBanner.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraBanner.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraBanner.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraBanner.Location = New System.Drawing.Point(0, 0)
        Me.fraBanner.Name = "fraBanner"
        Me.fraBanner.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraBanner.Size = New System.Drawing.Size(483, 44)
        Me.fraBanner.TabIndex = 12
        Me.fraBanner.Text = "Frame1"
        '
        'lblBanner
        '
        Me.lblBanner.BackColor = System.Drawing.Color.Transparent
        Me.lblBanner.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBanner.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBanner.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBanner.Location = New System.Drawing.Point(0, 2)
        Me.lblBanner.Name = "lblBanner"
        Me.lblBanner.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBanner.Size = New System.Drawing.Size(477, 33)
        Me.lblBanner.TabIndex = 13
        Me.lblBanner.Text = "Descriptive Text"
        '
        'ImgToolbar
        '
        Me.ImgToolbar.ImageStream = CType(resources.GetObject("ImgToolbar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgToolbar.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ImgToolbar.Images.SetKeyName(0, "open")
        Me.ImgToolbar.Images.SetKeyName(1, "filter")
        Me.ImgToolbar.Images.SetKeyName(2, "clear")
        Me.ImgToolbar.Images.SetKeyName(3, "close")
        Me.ImgToolbar.Images.SetKeyName(4, "delopen")
        Me.ImgToolbar.Images.SetKeyName(5, "delclose")
        Me.ImgToolbar.Images.SetKeyName(6, "delcondition")
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(175, 49)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(48, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Opera&tor"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(5, 49)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(29, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "&Field"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(3, 165)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(30, 14)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "Fil&ter"
        '
        'LblValues
        '
        Me.LblValues.AutoSize = True
        Me.LblValues.BackColor = System.Drawing.SystemColors.Control
        Me.LblValues.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblValues.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblValues.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblValues.Location = New System.Drawing.Point(284, 49)
        Me.LblValues.Name = "LblValues"
        Me.LblValues.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblValues.Size = New System.Drawing.Size(34, 13)
        Me.LblValues.TabIndex = 4
        Me.LblValues.Text = "&Value"
        '
        'Line1
        '
        Me.Line1.BackColor = System.Drawing.SystemColors.WindowText
        Me.Line1.Location = New System.Drawing.Point(2, 122)
        Me.Line1.Name = "Line1"
        Me.Line1.Size = New System.Drawing.Size(478, 1)
        Me.Line1.TabIndex = 16
        '
        'Line2
        '
        Me.Line2.BackColor = System.Drawing.SystemColors.Window
        Me.Line2.Location = New System.Drawing.Point(2, 123)
        Me.Line2.Name = "Line2"
        Me.Line2.Size = New System.Drawing.Size(438, 1)
        Me.Line2.TabIndex = 17
        '
        'Line3
        '
        Me.Line3.BackColor = System.Drawing.SystemColors.Window
        Me.Line3.Location = New System.Drawing.Point(-4, 47)
        Me.Line3.Name = "Line3"
        Me.Line3.Size = New System.Drawing.Size(505, 1)
        Me.Line3.TabIndex = 18
        '
        'Line4
        '
        Me.Line4.BackColor = System.Drawing.SystemColors.WindowText
        Me.Line4.Location = New System.Drawing.Point(-4, 44)
        Me.Line4.Name = "Line4"
        Me.Line4.Size = New System.Drawing.Size(505, 1)
        Me.Line4.TabIndex = 19
        '
        'Line5
        '
        Me.Line5.BackColor = System.Drawing.SystemColors.Window
        Me.Line5.Location = New System.Drawing.Point(-4, 273)
        Me.Line5.Name = "Line5"
        Me.Line5.Size = New System.Drawing.Size(503, 1)
        Me.Line5.TabIndex = 20
        '
        'Line6
        '
        Me.Line6.BackColor = System.Drawing.SystemColors.WindowText
        Me.Line6.Location = New System.Drawing.Point(-4, 272)
        Me.Line6.Name = "Line6"
        Me.Line6.Size = New System.Drawing.Size(503, 1)
        Me.Line6.TabIndex = 21
        '
        'FilterLayoutPanel
        '
        Me.FilterLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Inset
        Me.FilterLayoutPanel.ColumnCount = 1
        Me.FilterLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FilterLayoutPanel.Controls.Add(Me.tbrFilter, 0, 0)
        Me.FilterLayoutPanel.Location = New System.Drawing.Point(300, 127)
        Me.FilterLayoutPanel.Name = "TableLayoutPanel1"
        Me.FilterLayoutPanel.RowCount = 1
        Me.FilterLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FilterLayoutPanel.Size = New System.Drawing.Size(179, 28)
        Me.FilterLayoutPanel.TabIndex = 23
        '
        'tbrFilter
        '
        Me.tbrFilter.Dock = System.Windows.Forms.DockStyle.None
        Me.tbrFilter.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbrFilter.ImageList = Me.ImgToolbar
        Me.tbrFilter.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenButton, Me.OpenSeparator, Me.closefilter, Me.CloseSeparator, Me.delopen, Me.DeleteOpenSeparator, Me.delclose, Me.DeleteCloseSeparator, Me.delete, Me.DeleteSeparator, Me.clear})
        Me.tbrFilter.Location = New System.Drawing.Point(2, 2)
        Me.tbrFilter.Name = "tbrFilter"
        Me.tbrFilter.Size = New System.Drawing.Size(175, 24)
        Me.tbrFilter.TabIndex = 23
        '
        'OpenButton
        '
        Me.OpenButton.AutoSize = False
        Me.OpenButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.OpenButton.Enabled = False
        Me.OpenButton.ImageKey = "open"
        Me.OpenButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.OpenButton.Name = "open"
        Me.OpenButton.Size = New System.Drawing.Size(24, 22)
        Me.OpenButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'OpenSeparator
        '
        Me.OpenSeparator.Name = "Separator1"
        Me.OpenSeparator.Size = New System.Drawing.Size(6, 24)
        '
        'closefilter
        '
        Me.closefilter.AutoSize = False
        Me.closefilter.Enabled = False
        Me.closefilter.ImageKey = "close"
        Me.closefilter.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.closefilter.Name = "closefilter"
        Me.closefilter.Size = New System.Drawing.Size(24, 22)
        Me.closefilter.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'CloseSeparator
        '
        Me.CloseSeparator.Name = "Separator2"
        Me.CloseSeparator.Size = New System.Drawing.Size(6, 24)
        '
        'delopen
        '
        Me.delopen.AutoSize = False
        Me.delopen.Enabled = False
        Me.delopen.ImageKey = "delopen"
        Me.delopen.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.delopen.Name = "delopen"
        Me.delopen.Size = New System.Drawing.Size(24, 22)
        Me.delopen.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'DeleteOpenSeparator
        '
        Me.DeleteOpenSeparator.Name = "Separator3"
        Me.DeleteOpenSeparator.Size = New System.Drawing.Size(6, 24)
        '
        'delclose
        '
        Me.delclose.AutoSize = False
        Me.delclose.Enabled = False
        Me.delclose.ImageKey = "delclose"
        Me.delclose.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.delclose.Name = "delclose"
        Me.delclose.Size = New System.Drawing.Size(24, 22)
        Me.delclose.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'DeleteCloseSeparator
        '
        Me.DeleteCloseSeparator.Name = "Separator4"
        Me.DeleteCloseSeparator.Size = New System.Drawing.Size(6, 24)
        '
        'delete
        '
        Me.delete.AutoSize = False
        Me.delete.Enabled = False
        Me.delete.ImageKey = "delcondition"
        Me.delete.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.delete.Name = "delete"
        Me.delete.Size = New System.Drawing.Size(24, 22)
        Me.delete.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'DeleteSeparator
        '
        Me.DeleteSeparator.Name = "Separator5"
        Me.DeleteSeparator.Size = New System.Drawing.Size(6, 24)
        '
        'clear
        '
        Me.clear.AutoSize = False
        Me.clear.Enabled = False
        Me.clear.ImageKey = "clear"
        Me.clear.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.clear.Name = "clear"
        Me.clear.Size = New System.Drawing.Size(24, 22)
        Me.clear.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'TimeSpanValueTextBox
        '
        Me.TimeSpanValueTextBox.Location = New System.Drawing.Point(2, 2)
        Me.TimeSpanValueTextBox.Name = "txtTimeSpanValue"
        Me.TimeSpanValueTextBox.Size = New System.Drawing.Size(86, 20)
        Me.TimeSpanValueTextBox.TabIndex = 0
        '
        'TimeSpanDurationComboBox
        '
        Me.TimeSpanDurationComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TimeSpanDurationComboBox.Location = New System.Drawing.Point(94, 2)
        Me.TimeSpanDurationComboBox.Name = "cboTimespanDuration"
        Me.TimeSpanDurationComboBox.Size = New System.Drawing.Size(99, 22)
        Me.TimeSpanDurationComboBox.TabIndex = 24
        '
        'TimeSpanPanel
        '
        Me.TimeSpanPanel.Controls.Add(Me.TimeSpanDurationComboBox)
        Me.TimeSpanPanel.Controls.Add(Me.TimeSpanValueTextBox)
        Me.TimeSpanPanel.Location = New System.Drawing.Point(13, 128)
        Me.TimeSpanPanel.Name = "pnlTimeSpan"
        Me.TimeSpanPanel.Size = New System.Drawing.Size(197, 25)
        Me.TimeSpanPanel.TabIndex = 25
        '
        'lblHiddenTimeUnits
        '
        Me.lblHiddenTimeUnits.AutoSize = True
        Me.lblHiddenTimeUnits.BackColor = System.Drawing.SystemColors.Control
        Me.lblHiddenTimeUnits.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblHiddenTimeUnits.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHiddenTimeUnits.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHiddenTimeUnits.Location = New System.Drawing.Point(373, 49)
        Me.lblHiddenTimeUnits.Name = "lblHiddenTimeUnits"
        Me.lblHiddenTimeUnits.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblHiddenTimeUnits.Size = New System.Drawing.Size(50, 13)
        Me.lblHiddenTimeUnits.TabIndex = 26
        Me.lblHiddenTimeUnits.Text = "&Time unit"
        '
        'NullComboBox
        '
        Me.NullComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.NullComboBox.Location = New System.Drawing.Point(6, 95)
        Me.NullComboBox.Name = "cboNull"
        Me.NullComboBox.Size = New System.Drawing.Size(99, 22)
        Me.NullComboBox.TabIndex = 27
        '
        'ReportCriteriaForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(485, 305)
        Me.Controls.Add(Me.NullComboBox)
        Me.Controls.Add(Me.lblHiddenTimeUnits)
        Me.Controls.Add(Me.TimeSpanPanel)
        Me.Controls.Add(Me.FilterLayoutPanel)
        Me.Controls.Add(Me.cmdOR)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.txtValue)
        Me.Controls.Add(Me.cboSelectedFields)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lstConditions)
        Me.Controls.Add(Me.cboOperator)
        Me.Controls.Add(Me.cboField)
        Me.Controls.Add(Me.fraBanner)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LblValues)
        Me.Controls.Add(Me.Line1)
        Me.Controls.Add(Me.Line2)
        Me.Controls.Add(Me.Line3)
        Me.Controls.Add(Me.Line4)
        Me.Controls.Add(Me.Line5)
        Me.Controls.Add(Me.Line6)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReportCriteria"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Filter"
        Me.fraBanner.ResumeLayout(False)
        Me.FilterLayoutPanel.ResumeLayout(False)
        Me.FilterLayoutPanel.PerformLayout()
        Me.tbrFilter.ResumeLayout(False)
        Me.tbrFilter.PerformLayout()
        Me.TimeSpanPanel.ResumeLayout(False)
        Me.TimeSpanPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
	Friend WithEvents FilterLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Public WithEvents tbrFilter As System.Windows.Forms.ToolStrip
    Public WithEvents OpenButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents OpenSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents closefilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents CloseSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents delopen As System.Windows.Forms.ToolStripButton
    Friend WithEvents DeleteOpenSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents delclose As System.Windows.Forms.ToolStripButton
    Friend WithEvents DeleteCloseSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents delete As System.Windows.Forms.ToolStripButton
    Friend WithEvents DeleteSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents clear As System.Windows.Forms.ToolStripButton
    Friend WithEvents TimeSpanValueTextBox As System.Windows.Forms.TextBox
    Friend WithEvents TimeSpanDurationComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents TimeSpanPanel As System.Windows.Forms.Panel
    Public WithEvents lblHiddenTimeUnits As System.Windows.Forms.Label
    Friend WithEvents NullComboBox As System.Windows.Forms.ComboBox
End Class
End Namespace
