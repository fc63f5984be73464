Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MonthSelectionForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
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
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents chkmonths11 As System.Windows.Forms.CheckBox
    Public WithEvents chkmonths10 As System.Windows.Forms.CheckBox
    Public WithEvents chkmonths9 As System.Windows.Forms.CheckBox
    Public WithEvents chkmonths8 As System.Windows.Forms.CheckBox
    Public WithEvents chkmonths7 As System.Windows.Forms.CheckBox
    Public WithEvents chkmonths6 As System.Windows.Forms.CheckBox
    Public WithEvents chkmonths5 As System.Windows.Forms.CheckBox
    Public WithEvents chkmonths4 As System.Windows.Forms.CheckBox
    Public WithEvents chkmonths3 As System.Windows.Forms.CheckBox
    Public WithEvents chkmonths2 As System.Windows.Forms.CheckBox
    Public WithEvents chkmonths1 As System.Windows.Forms.CheckBox
    Public WithEvents chkmonths0 As System.Windows.Forms.CheckBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.chkmonths11 = New System.Windows.Forms.CheckBox
        Me.chkmonths10 = New System.Windows.Forms.CheckBox
        Me.chkmonths9 = New System.Windows.Forms.CheckBox
        Me.chkmonths8 = New System.Windows.Forms.CheckBox
        Me.chkmonths7 = New System.Windows.Forms.CheckBox
        Me.chkmonths6 = New System.Windows.Forms.CheckBox
        Me.chkmonths5 = New System.Windows.Forms.CheckBox
        Me.chkmonths4 = New System.Windows.Forms.CheckBox
        Me.chkmonths3 = New System.Windows.Forms.CheckBox
        Me.chkmonths2 = New System.Windows.Forms.CheckBox
        Me.chkmonths1 = New System.Windows.Forms.CheckBox
        Me.chkmonths0 = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(142, 223)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 23)
        Me.cmdCancel.TabIndex = 14
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(48, 223)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(73, 23)
        Me.cmdOk.TabIndex = 13
        Me.cmdOk.Text = "OK"
        Me.cmdOk.UseVisualStyleBackColor = False
        '
        'chkmonths11
        '
        Me.chkmonths11.AutoSize = True
        Me.chkmonths11.BackColor = System.Drawing.SystemColors.Control
        Me.chkmonths11.Checked = True
        Me.chkmonths11.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkmonths11.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkmonths11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkmonths11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkmonths11.Location = New System.Drawing.Point(181, 193)
        Me.chkmonths11.Name = "chkmonths11"
        Me.chkmonths11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkmonths11.Size = New System.Drawing.Size(75, 17)
        Me.chkmonths11.TabIndex = 12
        Me.chkmonths11.Text = "&December"
        Me.chkmonths11.UseVisualStyleBackColor = False
        '
        'chkmonths10
        '
        Me.chkmonths10.AutoSize = True
        Me.chkmonths10.BackColor = System.Drawing.SystemColors.Control
        Me.chkmonths10.Checked = True
        Me.chkmonths10.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkmonths10.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkmonths10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkmonths10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkmonths10.Location = New System.Drawing.Point(181, 163)
        Me.chkmonths10.Name = "chkmonths10"
        Me.chkmonths10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkmonths10.Size = New System.Drawing.Size(75, 17)
        Me.chkmonths10.TabIndex = 11
        Me.chkmonths10.Text = "&November"
        Me.chkmonths10.UseVisualStyleBackColor = False
        '
        'chkmonths9
        '
        Me.chkmonths9.AutoSize = True
        Me.chkmonths9.BackColor = System.Drawing.SystemColors.Control
        Me.chkmonths9.Checked = True
        Me.chkmonths9.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkmonths9.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkmonths9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkmonths9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkmonths9.Location = New System.Drawing.Point(181, 134)
        Me.chkmonths9.Name = "chkmonths9"
        Me.chkmonths9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkmonths9.Size = New System.Drawing.Size(64, 17)
        Me.chkmonths9.TabIndex = 10
        Me.chkmonths9.Text = "&October"
        Me.chkmonths9.UseVisualStyleBackColor = False
        '
        'chkmonths8
        '
        Me.chkmonths8.AutoSize = True
        Me.chkmonths8.BackColor = System.Drawing.SystemColors.Control
        Me.chkmonths8.Checked = True
        Me.chkmonths8.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkmonths8.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkmonths8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkmonths8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkmonths8.Location = New System.Drawing.Point(181, 104)
        Me.chkmonths8.Name = "chkmonths8"
        Me.chkmonths8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkmonths8.Size = New System.Drawing.Size(77, 17)
        Me.chkmonths8.TabIndex = 9
        Me.chkmonths8.Text = "&September"
        Me.chkmonths8.UseVisualStyleBackColor = False
        '
        'chkmonths7
        '
        Me.chkmonths7.AutoSize = True
        Me.chkmonths7.BackColor = System.Drawing.SystemColors.Control
        Me.chkmonths7.Checked = True
        Me.chkmonths7.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkmonths7.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkmonths7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkmonths7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkmonths7.Location = New System.Drawing.Point(181, 74)
        Me.chkmonths7.Name = "chkmonths7"
        Me.chkmonths7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkmonths7.Size = New System.Drawing.Size(59, 17)
        Me.chkmonths7.TabIndex = 8
        Me.chkmonths7.Text = "Au&gust"
        Me.chkmonths7.UseVisualStyleBackColor = False
        '
        'chkmonths6
        '
        Me.chkmonths6.AutoSize = True
        Me.chkmonths6.BackColor = System.Drawing.SystemColors.Control
        Me.chkmonths6.Checked = True
        Me.chkmonths6.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkmonths6.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkmonths6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkmonths6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkmonths6.Location = New System.Drawing.Point(181, 45)
        Me.chkmonths6.Name = "chkmonths6"
        Me.chkmonths6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkmonths6.Size = New System.Drawing.Size(44, 17)
        Me.chkmonths6.TabIndex = 7
        Me.chkmonths6.Text = "Ju&ly"
        Me.chkmonths6.UseVisualStyleBackColor = False
        '
        'chkmonths5
        '
        Me.chkmonths5.AutoSize = True
        Me.chkmonths5.BackColor = System.Drawing.SystemColors.Control
        Me.chkmonths5.Checked = True
        Me.chkmonths5.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkmonths5.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkmonths5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkmonths5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkmonths5.Location = New System.Drawing.Point(16, 193)
        Me.chkmonths5.Name = "chkmonths5"
        Me.chkmonths5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkmonths5.Size = New System.Drawing.Size(49, 17)
        Me.chkmonths5.TabIndex = 6
        Me.chkmonths5.Text = "J&une"
        Me.chkmonths5.UseVisualStyleBackColor = False
        '
        'chkmonths4
        '
        Me.chkmonths4.AutoSize = True
        Me.chkmonths4.BackColor = System.Drawing.SystemColors.Control
        Me.chkmonths4.Checked = True
        Me.chkmonths4.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkmonths4.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkmonths4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkmonths4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkmonths4.Location = New System.Drawing.Point(16, 163)
        Me.chkmonths4.Name = "chkmonths4"
        Me.chkmonths4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkmonths4.Size = New System.Drawing.Size(46, 17)
        Me.chkmonths4.TabIndex = 5
        Me.chkmonths4.Text = "Ma&y"
        Me.chkmonths4.UseVisualStyleBackColor = False
        '
        'chkmonths3
        '
        Me.chkmonths3.AutoSize = True
        Me.chkmonths3.BackColor = System.Drawing.SystemColors.Control
        Me.chkmonths3.Checked = True
        Me.chkmonths3.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkmonths3.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkmonths3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkmonths3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkmonths3.Location = New System.Drawing.Point(16, 134)
        Me.chkmonths3.Name = "chkmonths3"
        Me.chkmonths3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkmonths3.Size = New System.Drawing.Size(46, 17)
        Me.chkmonths3.TabIndex = 4
        Me.chkmonths3.Text = "&April"
        Me.chkmonths3.UseVisualStyleBackColor = False
        '
        'chkmonths2
        '
        Me.chkmonths2.AutoSize = True
        Me.chkmonths2.BackColor = System.Drawing.SystemColors.Control
        Me.chkmonths2.Checked = True
        Me.chkmonths2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkmonths2.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkmonths2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkmonths2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkmonths2.Location = New System.Drawing.Point(16, 104)
        Me.chkmonths2.Name = "chkmonths2"
        Me.chkmonths2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkmonths2.Size = New System.Drawing.Size(56, 17)
        Me.chkmonths2.TabIndex = 3
        Me.chkmonths2.Text = "&March"
        Me.chkmonths2.UseVisualStyleBackColor = False
        '
        'chkmonths1
        '
        Me.chkmonths1.AutoSize = True
        Me.chkmonths1.BackColor = System.Drawing.SystemColors.Control
        Me.chkmonths1.Checked = True
        Me.chkmonths1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkmonths1.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkmonths1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkmonths1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkmonths1.Location = New System.Drawing.Point(16, 74)
        Me.chkmonths1.Name = "chkmonths1"
        Me.chkmonths1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkmonths1.Size = New System.Drawing.Size(67, 17)
        Me.chkmonths1.TabIndex = 2
        Me.chkmonths1.Text = "&February"
        Me.chkmonths1.UseVisualStyleBackColor = False
        '
        'chkmonths0
        '
        Me.chkmonths0.AutoSize = True
        Me.chkmonths0.BackColor = System.Drawing.SystemColors.Control
        Me.chkmonths0.Checked = True
        Me.chkmonths0.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkmonths0.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkmonths0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkmonths0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkmonths0.Location = New System.Drawing.Point(16, 45)
        Me.chkmonths0.Name = "chkmonths0"
        Me.chkmonths0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkmonths0.Size = New System.Drawing.Size(63, 17)
        Me.chkmonths0.TabIndex = 1
        Me.chkmonths0.Text = "&January"
        Me.chkmonths0.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(8, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(266, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Please select the months you would like the task to run"
        '
        'frmMonths
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(277, 255)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.chkmonths11)
        Me.Controls.Add(Me.chkmonths10)
        Me.Controls.Add(Me.chkmonths9)
        Me.Controls.Add(Me.chkmonths8)
        Me.Controls.Add(Me.chkmonths7)
        Me.Controls.Add(Me.chkmonths6)
        Me.Controls.Add(Me.chkmonths5)
        Me.Controls.Add(Me.chkmonths4)
        Me.Controls.Add(Me.chkmonths3)
        Me.Controls.Add(Me.chkmonths2)
        Me.Controls.Add(Me.chkmonths1)
        Me.Controls.Add(Me.chkmonths0)
        Me.Controls.Add(Me.Label1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMonths"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Months"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
