Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmCustomView
	Inherits System.Windows.Forms.Form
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
	Public WithEvents CmdOk As System.Windows.Forms.Button
	Public WithEvents CmdCancel As System.Windows.Forms.Button
	Public WithEvents LstFields As System.Windows.Forms.CheckedListBox
	Public WithEvents CmdSelectAll As System.Windows.Forms.Button
	Public WithEvents CmdClearAll As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCustomView))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CmdOk = New System.Windows.Forms.Button
        Me.CmdCancel = New System.Windows.Forms.Button
        Me.LstFields = New System.Windows.Forms.CheckedListBox
        Me.CmdSelectAll = New System.Windows.Forms.Button
        Me.CmdClearAll = New System.Windows.Forms.Button
        Me.cmdMoveFieldDown = New System.Windows.Forms.Button
        Me.cmdMoveFieldUp = New System.Windows.Forms.Button
        Me.SaveSettingsCheckBox = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'CmdOk
        '
        Me.CmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.CmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdOk.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdOk.Location = New System.Drawing.Point(162, 200)
        Me.CmdOk.Name = "CmdOk"
        Me.CmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdOk.Size = New System.Drawing.Size(65, 21)
        Me.CmdOk.TabIndex = 3
        Me.CmdOk.Text = "&OK"
        Me.CmdOk.UseVisualStyleBackColor = False
        '
        'CmdCancel
        '
        Me.CmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.CmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdCancel.Location = New System.Drawing.Point(228, 200)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdCancel.Size = New System.Drawing.Size(65, 21)
        Me.CmdCancel.TabIndex = 4
        Me.CmdCancel.Text = "&Cancel"
        Me.CmdCancel.UseVisualStyleBackColor = False
        '
        'LstFields
        '
        Me.LstFields.BackColor = System.Drawing.SystemColors.Window
        Me.LstFields.CheckOnClick = True
        Me.LstFields.Cursor = System.Windows.Forms.Cursors.Default
        Me.LstFields.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LstFields.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LstFields.Location = New System.Drawing.Point(2, 5)
        Me.LstFields.Name = "LstFields"
        Me.LstFields.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LstFields.Size = New System.Drawing.Size(257, 164)
        Me.LstFields.TabIndex = 0
        '
        'CmdSelectAll
        '
        Me.CmdSelectAll.BackColor = System.Drawing.SystemColors.Control
        Me.CmdSelectAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdSelectAll.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdSelectAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdSelectAll.Location = New System.Drawing.Point(2, 200)
        Me.CmdSelectAll.Name = "CmdSelectAll"
        Me.CmdSelectAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdSelectAll.Size = New System.Drawing.Size(65, 21)
        Me.CmdSelectAll.TabIndex = 1
        Me.CmdSelectAll.Text = "&Select All"
        Me.CmdSelectAll.UseVisualStyleBackColor = False
        '
        'CmdClearAll
        '
        Me.CmdClearAll.BackColor = System.Drawing.SystemColors.Control
        Me.CmdClearAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdClearAll.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdClearAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdClearAll.Location = New System.Drawing.Point(68, 200)
        Me.CmdClearAll.Name = "CmdClearAll"
        Me.CmdClearAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdClearAll.Size = New System.Drawing.Size(65, 21)
        Me.CmdClearAll.TabIndex = 2
        Me.CmdClearAll.Text = "Clear &All"
        Me.CmdClearAll.UseVisualStyleBackColor = False
        '
        'cmdMoveFieldDown
        '
        Me.cmdMoveFieldDown.BackColor = System.Drawing.SystemColors.Control
        Me.cmdMoveFieldDown.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdMoveFieldDown.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMoveFieldDown.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdMoveFieldDown.Image = CType(resources.GetObject("cmdMoveFieldDown.Image"), System.Drawing.Image)
        Me.cmdMoveFieldDown.Location = New System.Drawing.Point(263, 89)
        Me.cmdMoveFieldDown.Name = "cmdMoveFieldDown"
        Me.cmdMoveFieldDown.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdMoveFieldDown.Size = New System.Drawing.Size(30, 25)
        Me.cmdMoveFieldDown.TabIndex = 14
        Me.cmdMoveFieldDown.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdMoveFieldDown.UseVisualStyleBackColor = False
        '
        'cmdMoveFieldUp
        '
        Me.cmdMoveFieldUp.BackColor = System.Drawing.SystemColors.Control
        Me.cmdMoveFieldUp.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdMoveFieldUp.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMoveFieldUp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdMoveFieldUp.Image = CType(resources.GetObject("cmdMoveFieldUp.Image"), System.Drawing.Image)
        Me.cmdMoveFieldUp.Location = New System.Drawing.Point(263, 48)
        Me.cmdMoveFieldUp.Name = "cmdMoveFieldUp"
        Me.cmdMoveFieldUp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdMoveFieldUp.Size = New System.Drawing.Size(30, 25)
        Me.cmdMoveFieldUp.TabIndex = 13
        Me.cmdMoveFieldUp.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdMoveFieldUp.UseVisualStyleBackColor = False
        '
        'SaveSettingsCheckBox
        '
        Me.SaveSettingsCheckBox.AutoSize = True
        Me.SaveSettingsCheckBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SaveSettingsCheckBox.Location = New System.Drawing.Point(6, 177)
        Me.SaveSettingsCheckBox.Name = "chkSaveSettings"
        Me.SaveSettingsCheckBox.Size = New System.Drawing.Size(178, 17)
        Me.SaveSettingsCheckBox.TabIndex = 15
        Me.SaveSettingsCheckBox.Text = "Use this settings for future use "
        Me.SaveSettingsCheckBox.UseVisualStyleBackColor = True
        '
        'frmCustomView
        '
        Me.AcceptButton = Me.CmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.CmdCancel
        Me.ClientSize = New System.Drawing.Size(296, 225)
        Me.Controls.Add(Me.SaveSettingsCheckBox)
        Me.Controls.Add(Me.cmdMoveFieldDown)
        Me.Controls.Add(Me.cmdMoveFieldUp)
        Me.Controls.Add(Me.CmdOk)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me.LstFields)
        Me.Controls.Add(Me.CmdSelectAll)
        Me.Controls.Add(Me.CmdClearAll)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCustomView"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Add/Remove columns"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents cmdMoveFieldDown As System.Windows.Forms.Button
    Public WithEvents cmdMoveFieldUp As System.Windows.Forms.Button
#End Region
    Friend WithEvents SaveSettingsCheckBox As System.Windows.Forms.CheckBox
End Class
End Namespace
