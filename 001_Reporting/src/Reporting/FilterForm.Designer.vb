Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FilterForm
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdOR As System.Windows.Forms.Button
    Public WithEvents cmdAdd As System.Windows.Forms.Button
    Public WithEvents cboOperatorField As System.Windows.Forms.ComboBox
    Public WithEvents cboColumnField As System.Windows.Forms.ComboBox
    Public WithEvents lblBanner As System.Windows.Forms.Label
    Public WithEvents fraBanner As System.Windows.Forms.Panel
    Public WithEvents imgToolbar As System.Windows.Forms.ImageList
    Public WithEvents Line7 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents LblValues As System.Windows.Forms.Label
    Public WithEvents Line2 As System.Windows.Forms.Label
    Public WithEvents Line3 As System.Windows.Forms.Label
    Public WithEvents Line4 As System.Windows.Forms.Label
    Public WithEvents Line5 As System.Windows.Forms.Label
    Public WithEvents Line6 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FilterForm))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdOR = New System.Windows.Forms.Button()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.ConditionsList = New System.Windows.Forms.ListBox()
        Me.ValueBox = New System.Windows.Forms.ComboBox()
        Me.cboOperatorField = New System.Windows.Forms.ComboBox()
        Me.cboColumnField = New System.Windows.Forms.ComboBox()
        Me.imgToolbar = New System.Windows.Forms.ImageList(Me.components)
        Me.Line7 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LblValues = New System.Windows.Forms.Label()
        Me.Line2 = New System.Windows.Forms.Label()
        Me.Line3 = New System.Windows.Forms.Label()
        Me.Line4 = New System.Windows.Forms.Label()
        Me.Line5 = New System.Windows.Forms.Label()
        Me.Line6 = New System.Windows.Forms.Label()
        Me.fraBanner = New System.Windows.Forms.Panel()
        Me.lblBanner = New System.Windows.Forms.Label()
        Me.tbrFilter = New System.Windows.Forms.ToolStrip()
        Me.open = New System.Windows.Forms.ToolStripButton()
        Me.OpenSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.closeFilter = New System.Windows.Forms.ToolStripButton()
        Me.CloseSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.delopen = New System.Windows.Forms.ToolStripButton()
        Me.DelOpenSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.delclose = New System.Windows.Forms.ToolStripButton()
        Me.DelCloseSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.delete = New System.Windows.Forms.ToolStripButton()
        Me.DeleteSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.clear = New System.Windows.Forms.ToolStripButton()
        Me.FilterLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.fraBanner.SuspendLayout()
        Me.tbrFilter.SuspendLayout()
        Me.FilterLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(407, 277)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 21)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(330, 277)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 22)
        Me.cmdOK.TabIndex = 6
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdOR
        '
        '
        Me.cmdOR.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOR.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOR.Enabled = False
        Me.cmdOR.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOR.ForeColor = System.Drawing.Color.Black
        Me.cmdOR.Location = New System.Drawing.Point(284, 106)
        Me.cmdOR.Name = "cmdOR"
        Me.cmdOR.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOR.Size = New System.Drawing.Size(196, 22)
        Me.cmdOR.TabIndex = 4
        Me.cmdOR.Text = "'O&R' to Filter"
        Me.cmdOR.UseVisualStyleBackColor = False
        '
        'cmdAdd
        '
        '
        Me.cmdAdd.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAdd.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAdd.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAdd.ForeColor = System.Drawing.Color.Black
        Me.cmdAdd.Location = New System.Drawing.Point(4, 106)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAdd.Size = New System.Drawing.Size(186, 22)
        Me.cmdAdd.TabIndex = 3
        Me.cmdAdd.Tag = ""
        Me.cmdAdd.Text = "&Add to Filter"
        Me.cmdAdd.UseVisualStyleBackColor = False
        '
        'ConditionsList
        '
        Me.ConditionsList.BackColor = System.Drawing.SystemColors.Window
        Me.ConditionsList.Cursor = System.Windows.Forms.Cursors.Default
        Me.ConditionsList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ConditionsList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ConditionsList.Location = New System.Drawing.Point(4, 166)
        Me.ConditionsList.Name = "lstConditions"
        Me.ConditionsList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ConditionsList.Size = New System.Drawing.Size(476, 95)
        Me.ConditionsList.TabIndex = 5
        '
        'ValueBox
        '
        Me.ValueBox.BackColor = System.Drawing.SystemColors.Window
        Me.ValueBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.ValueBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ValueBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ValueBox.Location = New System.Drawing.Point(284, 77)
        Me.ValueBox.Name = "cboValueField"
        Me.ValueBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ValueBox.Size = New System.Drawing.Size(197, 21)
        Me.ValueBox.TabIndex = 2
        '
        'cboOperatorField
        '
        Me.cboOperatorField.BackColor = System.Drawing.SystemColors.Window
        Me.cboOperatorField.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboOperatorField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOperatorField.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboOperatorField.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboOperatorField.Location = New System.Drawing.Point(172, 77)
        Me.cboOperatorField.Name = "cboOperatorField"
        Me.cboOperatorField.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboOperatorField.Size = New System.Drawing.Size(109, 21)
        Me.cboOperatorField.TabIndex = 1
        '
        'cboColumnField
        '
        Me.cboColumnField.BackColor = System.Drawing.SystemColors.Window
        Me.cboColumnField.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboColumnField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboColumnField.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboColumnField.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboColumnField.Location = New System.Drawing.Point(4, 77)
        Me.cboColumnField.Name = "cboColumnField"
        Me.cboColumnField.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboColumnField.Size = New System.Drawing.Size(165, 21)
        Me.cboColumnField.TabIndex = 0
        '
        'imgToolbar
        '
        Me.imgToolbar.ImageStream = CType(resources.GetObject("imgToolbar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgToolbar.TransparentColor = System.Drawing.Color.Transparent
        Me.imgToolbar.Images.SetKeyName(0, "open")
        Me.imgToolbar.Images.SetKeyName(1, "clear")
        Me.imgToolbar.Images.SetKeyName(2, "close")
        Me.imgToolbar.Images.SetKeyName(3, "delopen")
        Me.imgToolbar.Images.SetKeyName(4, "delclose")
        Me.imgToolbar.Images.SetKeyName(5, "delcondition")
        '
        'Line7
        '
        Me.Line7.BackColor = System.Drawing.SystemColors.Window
        Me.Line7.Location = New System.Drawing.Point(-4, 55)
        Me.Line7.Name = "Line7"
        Me.Line7.Size = New System.Drawing.Size(504, 1)
        Me.Line7.TabIndex = 20
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(175, 59)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(48, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Operator"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(5, 59)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(30, 14)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Field"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(3, 172)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(30, 14)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Fil&ter"
        '
        'LblValues
        '
        Me.LblValues.AutoSize = True
        Me.LblValues.BackColor = System.Drawing.SystemColors.Control
        Me.LblValues.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblValues.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblValues.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblValues.Location = New System.Drawing.Point(284, 59)
        Me.LblValues.Name = "LblValues"
        Me.LblValues.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblValues.Size = New System.Drawing.Size(39, 13)
        Me.LblValues.TabIndex = 7
        Me.LblValues.Text = "Values"
        '
        'Line2
        '
        Me.Line2.BackColor = System.Drawing.SystemColors.Window
        Me.Line2.Location = New System.Drawing.Point(2, 133)
        Me.Line2.Name = "Line2"
        Me.Line2.Size = New System.Drawing.Size(438, 1)
        Me.Line2.TabIndex = 22
        '
        'Line3
        '
        Me.Line3.BackColor = System.Drawing.SystemColors.Window
        Me.Line3.Location = New System.Drawing.Point(-4, 55)
        Me.Line3.Name = "Line3"
        Me.Line3.Size = New System.Drawing.Size(505, 1)
        Me.Line3.TabIndex = 23
        '
        'Line4
        '
        Me.Line4.BackColor = System.Drawing.SystemColors.WindowText
        Me.Line4.Location = New System.Drawing.Point(-4, 52)
        Me.Line4.Name = "Line4"
        Me.Line4.Size = New System.Drawing.Size(505, 1)
        Me.Line4.TabIndex = 24
        '
        'Line5
        '
        Me.Line5.BackColor = System.Drawing.SystemColors.Window
        Me.Line5.Location = New System.Drawing.Point(-4, 273)
        Me.Line5.Name = "Line5"
        Me.Line5.Size = New System.Drawing.Size(503, 1)
        Me.Line5.TabIndex = 25
        '
        'Line6
        '
        Me.Line6.BackColor = System.Drawing.SystemColors.WindowText
        Me.Line6.Location = New System.Drawing.Point(-4, 272)
        Me.Line6.Name = "Line6"
        Me.Line6.Size = New System.Drawing.Size(503, 1)
        Me.Line6.TabIndex = 26
        '
        'fraBanner
        '
        Me.fraBanner.BackColor = System.Drawing.Color.Transparent
        Me.fraBanner.BackgroundImage = CType(resources.GetObject("fraBanner.BackgroundImage"), System.Drawing.Image)
        Me.fraBanner.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.fraBanner.Controls.Add(Me.lblBanner)
        Me.fraBanner.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraBanner.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraBanner.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraBanner.Location = New System.Drawing.Point(0, 0)
        Me.fraBanner.Name = "fraBanner"
        Me.fraBanner.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraBanner.Size = New System.Drawing.Size(483, 50)
        Me.fraBanner.TabIndex = 15
        Me.fraBanner.Text = "Frame1"
        '
        'lblBanner
        '
        Me.lblBanner.BackColor = System.Drawing.Color.Transparent
        Me.lblBanner.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBanner.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBanner.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBanner.Location = New System.Drawing.Point(-1, 0)
        Me.lblBanner.Name = "lblBanner"
        Me.lblBanner.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBanner.Size = New System.Drawing.Size(480, 53)
        Me.lblBanner.TabIndex = 16
        Me.lblBanner.Text = resources.GetString("lblBanner.Text")
        '
        'tbrFilter
        '
        Me.tbrFilter.Dock = System.Windows.Forms.DockStyle.None
        Me.tbrFilter.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbrFilter.ImageList = Me.imgToolbar
        Me.tbrFilter.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.open, Me.OpenSeparator, Me.closeFilter, Me.CloseSeparator, Me.delopen, Me.DelOpenSeparator, Me.delclose, Me.DelCloseSeparator, Me.delete, Me.DeleteSeparator, Me.clear})
        Me.tbrFilter.Location = New System.Drawing.Point(2, 2)
        Me.tbrFilter.Name = "tbrFilter"
        Me.tbrFilter.Size = New System.Drawing.Size(175, 24)
        Me.tbrFilter.TabIndex = 0
        '
        'open
        '
        Me.open.AutoSize = False
        Me.open.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.open.Enabled = False
        Me.open.ImageKey = "open"
        Me.open.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.open.Name = "open"
        Me.open.Size = New System.Drawing.Size(24, 22)
        Me.open.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'OpenSeparator
        '
        Me.OpenSeparator.Name = "Separator1"
        Me.OpenSeparator.Size = New System.Drawing.Size(6, 24)
        '
        'closeFilter
        '
        Me.closeFilter.AutoSize = False
        Me.closeFilter.Enabled = False
        Me.closeFilter.ImageKey = "close"
        Me.closeFilter.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.closeFilter.Name = "closeFilter"
        Me.closeFilter.Size = New System.Drawing.Size(24, 22)
        Me.closeFilter.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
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
        'DelOpenSeparator
        '
        Me.DelOpenSeparator.Name = "Separator3"
        Me.DelOpenSeparator.Size = New System.Drawing.Size(6, 24)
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
        'DelCloseSeparator
        '
        Me.DelCloseSeparator.Name = "Separator4"
        Me.DelCloseSeparator.Size = New System.Drawing.Size(6, 24)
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
        'FilterLayout
        '
        Me.FilterLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Inset
        Me.FilterLayout.ColumnCount = 1
        Me.FilterLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FilterLayout.Controls.Add(Me.tbrFilter, 0, 0)
        Me.FilterLayout.Location = New System.Drawing.Point(300, 134)
        Me.FilterLayout.Name = "TableLayoutPanel1"
        Me.FilterLayout.RowCount = 1
        Me.FilterLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FilterLayout.Size = New System.Drawing.Size(179, 28)
        Me.FilterLayout.TabIndex = 27
        '
        'FilterForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(485, 301)
        Me.Controls.Add(Me.FilterLayout)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdOR)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.ConditionsList)
        Me.Controls.Add(Me.ValueBox)
        Me.Controls.Add(Me.cboOperatorField)
        Me.Controls.Add(Me.cboColumnField)
        Me.Controls.Add(Me.fraBanner)
        Me.Controls.Add(Me.Line7)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LblValues)
        Me.Controls.Add(Me.Line2)
        Me.Controls.Add(Me.Line3)
        Me.Controls.Add(Me.Line4)
        Me.Controls.Add(Me.Line5)
        Me.Controls.Add(Me.Line6)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AzurefrmFilter"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Filter"
        Me.fraBanner.ResumeLayout(False)
        Me.tbrFilter.ResumeLayout(False)
        Me.tbrFilter.PerformLayout()
        Me.FilterLayout.ResumeLayout(False)
        Me.FilterLayout.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ConditionsList As System.Windows.Forms.ListBox
    Friend WithEvents ValueBox As System.Windows.Forms.ComboBox
    Public WithEvents tbrFilter As System.Windows.Forms.ToolStrip
    Public WithEvents open As System.Windows.Forms.ToolStripButton
    Friend WithEvents OpenSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents closeFilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents CloseSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents delopen As System.Windows.Forms.ToolStripButton
    Friend WithEvents DelOpenSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents delclose As System.Windows.Forms.ToolStripButton
    Friend WithEvents DelCloseSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents delete As System.Windows.Forms.ToolStripButton
    Friend WithEvents DeleteSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents clear As System.Windows.Forms.ToolStripButton
    Friend WithEvents FilterLayout As System.Windows.Forms.TableLayoutPanel
End Class
End Namespace
