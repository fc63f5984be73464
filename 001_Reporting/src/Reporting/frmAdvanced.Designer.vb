Namespace Reporting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAdvanced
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
        Me.chkEndDate = New System.Windows.Forms.CheckBox
        Me.dtpEndDate = New System.Windows.Forms.DateTimePicker
        Me.chkRepeat = New System.Windows.Forms.CheckBox
        Me.lblEvery = New System.Windows.Forms.Label
        Me.udRepeatEvery = New System.Windows.Forms.NumericUpDown
        Me.cboEveryUnit = New System.Windows.Forms.ComboBox
        Me.lblFor = New System.Windows.Forms.Label
        Me.udRepeatFor = New System.Windows.Forms.NumericUpDown
        Me.cboForUnit = New System.Windows.Forms.ComboBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        CType(Me.udRepeatEvery, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udRepeatFor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chkEndDate
        '
        Me.chkEndDate.Location = New System.Drawing.Point(12, 12)
        Me.chkEndDate.Name = "chkEndDate"
        Me.chkEndDate.Size = New System.Drawing.Size(90, 20)
        Me.chkEndDate.TabIndex = 0
        Me.chkEndDate.Text = "&End date:"
        '
        'dtpEndDate
        '
        Me.dtpEndDate.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpEndDate.Location = New System.Drawing.Point(108, 12)
        Me.dtpEndDate.Name = "dtpEndDate"
        Me.dtpEndDate.Size = New System.Drawing.Size(120, 20)
        Me.dtpEndDate.TabIndex = 1
        '
        'chkRepeat
        '
        Me.chkRepeat.Location = New System.Drawing.Point(12, 44)
        Me.chkRepeat.Name = "chkRepeat"
        Me.chkRepeat.Size = New System.Drawing.Size(200, 20)
        Me.chkRepeat.TabIndex = 2
        Me.chkRepeat.Text = "&Repeat task"
        '
        'lblEvery
        '
        Me.lblEvery.Location = New System.Drawing.Point(30, 72)
        Me.lblEvery.Name = "lblEvery"
        Me.lblEvery.Size = New System.Drawing.Size(72, 16)
        Me.lblEvery.TabIndex = 3
        Me.lblEvery.Text = "Every:"
        '
        'udRepeatEvery
        '
        Me.udRepeatEvery.Location = New System.Drawing.Point(108, 70)
        Me.udRepeatEvery.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.udRepeatEvery.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.udRepeatEvery.Name = "udRepeatEvery"
        Me.udRepeatEvery.Size = New System.Drawing.Size(60, 20)
        Me.udRepeatEvery.TabIndex = 4
        Me.udRepeatEvery.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'cboEveryUnit
        '
        Me.cboEveryUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEveryUnit.Location = New System.Drawing.Point(174, 70)
        Me.cboEveryUnit.Name = "cboEveryUnit"
        Me.cboEveryUnit.Size = New System.Drawing.Size(90, 21)
        Me.cboEveryUnit.TabIndex = 5
        '
        'lblFor
        '
        Me.lblFor.Location = New System.Drawing.Point(30, 100)
        Me.lblFor.Name = "lblFor"
        Me.lblFor.Size = New System.Drawing.Size(72, 16)
        Me.lblFor.TabIndex = 6
        Me.lblFor.Text = "Duration:"
        '
        'udRepeatFor
        '
        Me.udRepeatFor.Location = New System.Drawing.Point(108, 98)
        Me.udRepeatFor.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.udRepeatFor.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.udRepeatFor.Name = "udRepeatFor"
        Me.udRepeatFor.Size = New System.Drawing.Size(60, 20)
        Me.udRepeatFor.TabIndex = 7
        Me.udRepeatFor.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'cboForUnit
        '
        Me.cboForUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboForUnit.Location = New System.Drawing.Point(174, 98)
        Me.cboForUnit.Name = "cboForUnit"
        Me.cboForUnit.Size = New System.Drawing.Size(90, 21)
        Me.cboForUnit.TabIndex = 8
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(108, 136)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 9
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(189, 136)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 10
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'frmAdvanced
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(280, 172)
        Me.Controls.Add(Me.chkEndDate)
        Me.Controls.Add(Me.dtpEndDate)
        Me.Controls.Add(Me.chkRepeat)
        Me.Controls.Add(Me.lblEvery)
        Me.Controls.Add(Me.udRepeatEvery)
        Me.Controls.Add(Me.cboEveryUnit)
        Me.Controls.Add(Me.lblFor)
        Me.Controls.Add(Me.udRepeatFor)
        Me.Controls.Add(Me.cboForUnit)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAdvanced"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Advanced Schedule Options"
        CType(Me.udRepeatEvery, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udRepeatFor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents chkEndDate As System.Windows.Forms.CheckBox
    Friend WithEvents dtpEndDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents chkRepeat As System.Windows.Forms.CheckBox
    Friend WithEvents lblEvery As System.Windows.Forms.Label
    Friend WithEvents udRepeatEvery As System.Windows.Forms.NumericUpDown
    Friend WithEvents cboEveryUnit As System.Windows.Forms.ComboBox
    Friend WithEvents lblFor As System.Windows.Forms.Label
    Friend WithEvents udRepeatFor As System.Windows.Forms.NumericUpDown
    Friend WithEvents cboForUnit As System.Windows.Forms.ComboBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
End Namespace
