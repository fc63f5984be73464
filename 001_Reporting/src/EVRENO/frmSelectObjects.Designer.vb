Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectObjects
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSelectObjects))
        Me.ObjectsListBox = New System.Windows.Forms.CheckedListBox
        Me.ConnectPanel = New System.Windows.Forms.Panel
        Me.lblPassword = New System.Windows.Forms.Label
        Me.lblUserName = New System.Windows.Forms.Label
        Me.chkConnectAs = New System.Windows.Forms.CheckBox
        Me.lblSelectDomainName = New System.Windows.Forms.Label
        Me.lblSpecifyDCName = New System.Windows.Forms.Label
        Me.PasswordBox = New System.Windows.Forms.TextBox
        Me.UserNameBox = New System.Windows.Forms.TextBox
        Me.DomainNameBox = New System.Windows.Forms.TextBox
        Me.DcNameBox = New System.Windows.Forms.TextBox
        Me.lblSeparator = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox
        Me.lblDescription = New System.Windows.Forms.Label
        Me.ObjectTypesGroup = New System.Windows.Forms.GroupBox
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ConnectPanel.SuspendLayout()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ObjectTypesGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'chklstboxObjects
        '
        Me.ObjectsListBox.CheckOnClick = True
        Me.ObjectsListBox.FormattingEnabled = True
        Me.ObjectsListBox.Location = New System.Drawing.Point(6, 17)
        Me.ObjectsListBox.Name = "chklstboxObjects"
        Me.ObjectsListBox.Size = New System.Drawing.Size(330, 94)
        Me.ObjectsListBox.TabIndex = 0
        '
        'Panel2
        '
        Me.ConnectPanel.Controls.Add(Me.lblPassword)
        Me.ConnectPanel.Controls.Add(Me.lblUserName)
        Me.ConnectPanel.Controls.Add(Me.chkConnectAs)
        Me.ConnectPanel.Controls.Add(Me.lblSelectDomainName)
        Me.ConnectPanel.Controls.Add(Me.lblSpecifyDCName)
        Me.ConnectPanel.Controls.Add(Me.PasswordBox)
        Me.ConnectPanel.Controls.Add(Me.UserNameBox)
        Me.ConnectPanel.Controls.Add(Me.DomainNameBox)
        Me.ConnectPanel.Controls.Add(Me.DcNameBox)
        Me.ConnectPanel.Location = New System.Drawing.Point(3, 74)
        Me.ConnectPanel.Name = "Panel2"
        Me.ConnectPanel.Size = New System.Drawing.Size(344, 145)
        Me.ConnectPanel.TabIndex = 1
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.BackColor = System.Drawing.SystemColors.Control
        Me.lblPassword.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPassword.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPassword.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPassword.Location = New System.Drawing.Point(21, 124)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPassword.Size = New System.Drawing.Size(60, 13)
        Me.lblPassword.TabIndex = 17
        Me.lblPassword.Text = "&Password: "
        '
        'lblUserName
        '
        Me.lblUserName.AutoSize = True
        Me.lblUserName.BackColor = System.Drawing.SystemColors.Control
        Me.lblUserName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUserName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUserName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUserName.Location = New System.Drawing.Point(21, 93)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUserName.Size = New System.Drawing.Size(66, 13)
        Me.lblUserName.TabIndex = 16
        Me.lblUserName.Text = "User &Name: "
        '
        'chkConnectAs
        '
        Me.chkConnectAs.AutoSize = True
        Me.chkConnectAs.BackColor = System.Drawing.SystemColors.Control
        Me.chkConnectAs.Checked = True
        Me.chkConnectAs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkConnectAs.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkConnectAs.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkConnectAs.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkConnectAs.Location = New System.Drawing.Point(2, 67)
        Me.chkConnectAs.Name = "chkConnectAs"
        Me.chkConnectAs.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkConnectAs.Size = New System.Drawing.Size(134, 17)
        Me.chkConnectAs.TabIndex = 2
        Me.chkConnectAs.Text = "Log on &as current user"
        Me.chkConnectAs.UseVisualStyleBackColor = False
        '
        'lblSelectDomainName
        '
        Me.lblSelectDomainName.AutoSize = True
        Me.lblSelectDomainName.BackColor = System.Drawing.SystemColors.Control
        Me.lblSelectDomainName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSelectDomainName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectDomainName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSelectDomainName.Location = New System.Drawing.Point(21, 10)
        Me.lblSelectDomainName.Name = "lblSelectDomainName"
        Me.lblSelectDomainName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSelectDomainName.Size = New System.Drawing.Size(76, 13)
        Me.lblSelectDomainName.TabIndex = 8
        Me.lblSelectDomainName.Text = "Do&main Name:"
        '
        'lblSpecifyDCName
        '
        Me.lblSpecifyDCName.BackColor = System.Drawing.SystemColors.Control
        Me.lblSpecifyDCName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSpecifyDCName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSpecifyDCName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSpecifyDCName.Location = New System.Drawing.Point(21, 40)
        Me.lblSpecifyDCName.Name = "lblSpecifyDCName"
        Me.lblSpecifyDCName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSpecifyDCName.Size = New System.Drawing.Size(58, 16)
        Me.lblSpecifyDCName.TabIndex = 7
        Me.lblSpecifyDCName.Text = "&DC Name:"
        '
        'txtPassword
        '
        Me.PasswordBox.Location = New System.Drawing.Point(130, 121)
        Me.PasswordBox.Name = "txtPassword"
        Me.PasswordBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordBox.Size = New System.Drawing.Size(208, 20)
        Me.PasswordBox.TabIndex = 4
        '
        'txtUserName
        '
        Me.UserNameBox.Location = New System.Drawing.Point(130, 90)
        Me.UserNameBox.Name = "txtUserName"
        Me.UserNameBox.Size = New System.Drawing.Size(208, 20)
        Me.UserNameBox.TabIndex = 3
        '
        'txtDomainName
        '
        Me.DomainNameBox.Location = New System.Drawing.Point(130, 7)
        Me.DomainNameBox.Name = "txtDomainName"
        Me.DomainNameBox.Size = New System.Drawing.Size(208, 20)
        Me.DomainNameBox.TabIndex = 0
        '
        'txtDCName
        '
        Me.DcNameBox.Location = New System.Drawing.Point(130, 37)
        Me.DcNameBox.Name = "txtDCName"
        Me.DcNameBox.Size = New System.Drawing.Size(208, 20)
        Me.DcNameBox.TabIndex = 1
        '
        'lblSeparator
        '
        Me.lblSeparator.BackColor = System.Drawing.SystemColors.Control
        Me.lblSeparator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSeparator.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSeparator.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeparator.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSeparator.Location = New System.Drawing.Point(3, 344)
        Me.lblSeparator.Name = "lblSeparator"
        Me.lblSeparator.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSeparator.Size = New System.Drawing.Size(365, 3)
        Me.lblSeparator.TabIndex = 22
        Me.lblSeparator.Text = "Separator"
        '
        'btnOK
        '
        Me.btnOK.BackColor = System.Drawing.SystemColors.Control
        Me.btnOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOK.Location = New System.Drawing.Point(196, 354)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnOK.Size = New System.Drawing.Size(73, 23)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "&OK"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCancel.Location = New System.Drawing.Point(275, 354)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnCancel.Size = New System.Drawing.Size(73, 23)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'PictureBox2
        '
        Me.LogoPictureBox.BackColor = System.Drawing.Color.White
        Me.LogoPictureBox.ErrorImage = Nothing
        Me.LogoPictureBox.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.LogoPictureBox.Location = New System.Drawing.Point(3, -1)
        Me.LogoPictureBox.Name = "PictureBox2"
        Me.LogoPictureBox.Size = New System.Drawing.Size(34, 70)
        Me.LogoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.LogoPictureBox.TabIndex = 27
        Me.LogoPictureBox.TabStop = False
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.Color.White
        Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDescription.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDescription.Location = New System.Drawing.Point(40, 1)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDescription.Size = New System.Drawing.Size(307, 70)
        Me.lblDescription.TabIndex = 26
        Me.lblDescription.Text = resources.GetString("lblDescription.Text")
        '
        'GroupBox1
        '
        Me.ObjectTypesGroup.Controls.Add(Me.ObjectsListBox)
        Me.ObjectTypesGroup.Location = New System.Drawing.Point(3, 224)
        Me.ObjectTypesGroup.Name = "GroupBox1"
        Me.ObjectTypesGroup.Size = New System.Drawing.Size(344, 117)
        Me.ObjectTypesGroup.TabIndex = 2
        Me.ObjectTypesGroup.TabStop = False
        Me.ObjectTypesGroup.Text = "Object types"
        '
        'frmSelectObjects
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(350, 383)
        Me.Controls.Add(Me.ObjectTypesGroup)
        Me.Controls.Add(Me.LogoPictureBox)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblSeparator)
        Me.Controls.Add(Me.ConnectPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSelectObjects"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select accounts from domain"
        Me.ConnectPanel.ResumeLayout(False)
        Me.ConnectPanel.PerformLayout()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ObjectTypesGroup.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ObjectsListBox As System.Windows.Forms.CheckedListBox
    Friend WithEvents ConnectPanel As System.Windows.Forms.Panel
    Friend WithEvents PasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents UserNameBox As System.Windows.Forms.TextBox
    Friend WithEvents DomainNameBox As System.Windows.Forms.TextBox
    Friend WithEvents DcNameBox As System.Windows.Forms.TextBox
    Public WithEvents lblSpecifyDCName As System.Windows.Forms.Label
    Public WithEvents lblSelectDomainName As System.Windows.Forms.Label
    Public WithEvents lblSeparator As System.Windows.Forms.Label
    Public WithEvents btnOK As System.Windows.Forms.Button
    Public WithEvents btnCancel As System.Windows.Forms.Button
    Public WithEvents lblPassword As System.Windows.Forms.Label
    Public WithEvents lblUserName As System.Windows.Forms.Label
    Public WithEvents chkConnectAs As System.Windows.Forms.CheckBox
    Friend WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents ObjectTypesGroup As System.Windows.Forms.GroupBox
    Friend WithEvents HelpToolTip As System.Windows.Forms.ToolTip
End Class
End Namespace
