Namespace EVRENO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmTenant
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTenant))
        Me.toolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ConfigImages = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlbottom = New System.Windows.Forms.Panel
        Me.btnfinish = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.pnlmain = New System.Windows.Forms.Panel
        Me.pnlAdd = New System.Windows.Forms.Panel
        Me.pnlcredset = New System.Windows.Forms.Panel
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.label9 = New System.Windows.Forms.Label
        Me.UserNameHintLabel = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.txtUserName = New System.Windows.Forms.TextBox
        Me.label1 = New System.Windows.Forms.Label
        Me.label2 = New System.Windows.Forms.Label
        Me.panel3 = New System.Windows.Forms.Panel
        Me.pictureBox1 = New System.Windows.Forms.PictureBox
        Me.pictureBox3 = New System.Windows.Forms.PictureBox
        Me.panel2 = New System.Windows.Forms.Panel
        Me.LblDescription = New System.Windows.Forms.Label
        Me.groupBox1 = New System.Windows.Forms.GroupBox
        Me.label10 = New System.Windows.Forms.Label
        Me.txtTenantName = New System.Windows.Forms.TextBox
        Me.lbltntname = New System.Windows.Forms.Label
        Me.pnlbottom.SuspendLayout()
        Me.pnlmain.SuspendLayout()
        Me.pnlAdd.SuspendLayout()
        Me.pnlcredset.SuspendLayout()
        Me.panel3.SuspendLayout()
        CType(Me.pictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ConfigImages
        '
        Me.ConfigImages.ImageStream = CType(resources.GetObject("ImgConfigsettings.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ConfigImages.TransparentColor = System.Drawing.Color.Transparent
        Me.ConfigImages.Images.SetKeyName(0, "enumeration")
        Me.ConfigImages.Images.SetKeyName(1, "sqlnode")
        Me.ConfigImages.Images.SetKeyName(2, "domainnode1")
        '
        'pnlbottom
        '
        Me.pnlbottom.Controls.Add(Me.groupBox1)
        Me.pnlbottom.Controls.Add(Me.btnfinish)
        Me.pnlbottom.Controls.Add(Me.btnCancel)
        Me.pnlbottom.Location = New System.Drawing.Point(0, 274)
        Me.pnlbottom.Name = "pnlbottom"
        Me.pnlbottom.Size = New System.Drawing.Size(428, 33)
        Me.pnlbottom.TabIndex = 0
        '
        'btnfinish
        '
        Me.btnfinish.Location = New System.Drawing.Point(258, 6)
        Me.btnfinish.Name = "btnfinish"
        Me.btnfinish.Size = New System.Drawing.Size(75, 23)
        Me.btnfinish.TabIndex = 4
        Me.btnfinish.Text = "&OK"
        Me.btnfinish.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(339, 6)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'pnlmain
        '
        Me.pnlmain.Controls.Add(Me.pnlbottom)
        Me.pnlmain.Controls.Add(Me.pnlAdd)
        Me.pnlmain.Controls.Add(Me.panel3)
        Me.pnlmain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlmain.Location = New System.Drawing.Point(0, 0)
        Me.pnlmain.Name = "pnlmain"
        Me.pnlmain.Size = New System.Drawing.Size(429, 307)
        Me.pnlmain.TabIndex = 1
        '
        'pnlAdd
        '
        Me.pnlAdd.Controls.Add(Me.pnlcredset)
        Me.pnlAdd.Location = New System.Drawing.Point(0, 64)
        Me.pnlAdd.Name = "pnlAdd"
        Me.pnlAdd.Size = New System.Drawing.Size(428, 210)
        Me.pnlAdd.TabIndex = 0
        '
        'pnlcredset
        '
        Me.pnlcredset.Controls.Add(Me.label10)
        Me.pnlcredset.Controls.Add(Me.txtDescription)
        Me.pnlcredset.Controls.Add(Me.label9)
        Me.pnlcredset.Controls.Add(Me.txtTenantName)
        Me.pnlcredset.Controls.Add(Me.lbltntname)
        Me.pnlcredset.Controls.Add(Me.UserNameHintLabel)
        Me.pnlcredset.Controls.Add(Me.txtPassword)
        Me.pnlcredset.Controls.Add(Me.txtUserName)
        Me.pnlcredset.Controls.Add(Me.label1)
        Me.pnlcredset.Controls.Add(Me.label2)
        Me.pnlcredset.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlcredset.Location = New System.Drawing.Point(0, 0)
        Me.pnlcredset.Name = "pnlcredset"
        Me.pnlcredset.Size = New System.Drawing.Size(428, 210)
        Me.pnlcredset.TabIndex = 10
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(87, 77)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(319, 20)
        Me.txtDescription.TabIndex = 1
        '
        'label9
        '
        Me.label9.AutoSize = True
        Me.label9.Location = New System.Drawing.Point(18, 80)
        Me.label9.Name = "label9"
        Me.label9.Size = New System.Drawing.Size(63, 13)
        Me.label9.TabIndex = 214
        Me.label9.Text = "Description:"
        '
        'UserNameHintLabel
        '
        Me.UserNameHintLabel.AutoSize = True
        Me.UserNameHintLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.UserNameHintLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserNameHintLabel.ForeColor = System.Drawing.Color.Black
        Me.UserNameHintLabel.Location = New System.Drawing.Point(87, 139)
        Me.UserNameHintLabel.Name = "label4"
        Me.UserNameHintLabel.Size = New System.Drawing.Size(209, 13)
        Me.UserNameHintLabel.TabIndex = 212
        Me.UserNameHintLabel.Text = "e.g., Username@domain.onmicrosoft.com"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(87, 174)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(319, 20)
        Me.txtPassword.TabIndex = 3
        '
        'txtUserName
        '
        Me.txtUserName.Location = New System.Drawing.Point(87, 114)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(319, 20)
        Me.txtUserName.TabIndex = 2
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(18, 117)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(63, 13)
        Me.label1.TabIndex = 206
        Me.label1.Text = "User Name:"
        '
        'label2
        '
        Me.label2.AutoSize = True
        Me.label2.Location = New System.Drawing.Point(25, 177)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(56, 13)
        Me.label2.TabIndex = 207
        Me.label2.Text = "Password:"
        '
        'panel3
        '
        Me.panel3.BackgroundImage = CType(resources.GetObject("panel3.BackgroundImage"), System.Drawing.Image)
        Me.panel3.Controls.Add(Me.pictureBox1)
        Me.panel3.Controls.Add(Me.pictureBox3)
        Me.panel3.Controls.Add(Me.panel2)
        Me.panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panel3.Location = New System.Drawing.Point(0, 0)
        Me.panel3.Name = "panel3"
        Me.panel3.Size = New System.Drawing.Size(429, 307)
        Me.panel3.TabIndex = 0
        '
        'pictureBox1
        '
        Me.pictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.pictureBox1.Image = CType(resources.GetObject("pictureBox1.Image"), System.Drawing.Image)
        Me.pictureBox1.Location = New System.Drawing.Point(3, 3)
        Me.pictureBox1.Name = "pictureBox1"
        Me.pictureBox1.Size = New System.Drawing.Size(52, 50)
        Me.pictureBox1.TabIndex = 2
        Me.pictureBox1.TabStop = False
        '
        'pictureBox3
        '
        Me.pictureBox3.BackColor = System.Drawing.Color.Transparent
        Me.pictureBox3.Image = CType(resources.GetObject("pictureBox3.Image"), System.Drawing.Image)
        Me.pictureBox3.Location = New System.Drawing.Point(0, 3)
        Me.pictureBox3.Name = "pictureBox3"
        Me.pictureBox3.Size = New System.Drawing.Size(52, 50)
        Me.pictureBox3.TabIndex = 215
        Me.pictureBox3.TabStop = False
        '
        'panel2
        '
        Me.panel2.BackColor = System.Drawing.Color.Transparent
        Me.panel2.Controls.Add(Me.LblDescription)
        Me.panel2.Location = New System.Drawing.Point(56, 3)
        Me.panel2.Name = "panel2"
        Me.panel2.Size = New System.Drawing.Size(370, 50)
        Me.panel2.TabIndex = 1
        '
        'LblDescription
        '
        Me.LblDescription.Location = New System.Drawing.Point(5, 3)
        Me.LblDescription.Name = "LblDescription"
        Me.LblDescription.Size = New System.Drawing.Size(350, 39)
        Me.LblDescription.TabIndex = 0
        '
        'groupBox1
        '
        Me.groupBox1.Location = New System.Drawing.Point(0, -8)
        Me.groupBox1.Name = "groupBox1"
        Me.groupBox1.Size = New System.Drawing.Size(528, 10)
        Me.groupBox1.TabIndex = 3
        Me.groupBox1.TabStop = False
        '
        'label10
        '
        Me.label10.AutoSize = True
        Me.label10.Location = New System.Drawing.Point(91, 41)
        Me.label10.Name = "label10"
        Me.label10.Size = New System.Drawing.Size(296, 26)
        Me.label10.TabIndex = 215
        Me.label10.Text = "* Enter any unique name for your tenant. Entered name need " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "not be your ex" & _
            "act tenant name."
        '
        'txtTenantName
        '
        Me.txtTenantName.Location = New System.Drawing.Point(87, 18)
        Me.txtTenantName.Name = "txtTenantName"
        Me.txtTenantName.Size = New System.Drawing.Size(319, 20)
        Me.txtTenantName.TabIndex = 0
        '
        'lbltntname
        '
        Me.lbltntname.AutoSize = True
        Me.lbltntname.Location = New System.Drawing.Point(6, 20)
        Me.lbltntname.Name = "lbltntname"
        Me.lbltntname.Size = New System.Drawing.Size(75, 13)
        Me.lbltntname.TabIndex = 213
        Me.lbltntname.Text = "Tenant Name:"
        '
        'FrmTenant
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(429, 307)
        Me.Controls.Add(Me.pnlmain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmTenant"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Add New Tenant"
        Me.pnlbottom.ResumeLayout(False)
        Me.pnlmain.ResumeLayout(False)
        Me.pnlAdd.ResumeLayout(False)
        Me.pnlcredset.ResumeLayout(False)
        Me.pnlcredset.PerformLayout()
        Me.panel3.ResumeLayout(False)
        CType(Me.pictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents toolTip1 As System.Windows.Forms.ToolTip
    Private WithEvents panel3 As System.Windows.Forms.Panel
    Private WithEvents pictureBox1 As System.Windows.Forms.PictureBox
    Private WithEvents pictureBox3 As System.Windows.Forms.PictureBox
    Private WithEvents panel2 As System.Windows.Forms.Panel
    Private WithEvents LblDescription As System.Windows.Forms.Label
    Friend WithEvents ConfigImages As System.Windows.Forms.ImageList
    Private WithEvents pnlbottom As System.Windows.Forms.Panel
    Private WithEvents btnfinish As System.Windows.Forms.Button
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents pnlmain As System.Windows.Forms.Panel
    Private WithEvents pnlAdd As System.Windows.Forms.Panel
    Private WithEvents pnlcredset As System.Windows.Forms.Panel
    Private WithEvents txtDescription As System.Windows.Forms.TextBox
    Private WithEvents label9 As System.Windows.Forms.Label
    Friend WithEvents UserNameHintLabel As System.Windows.Forms.Label
    Private WithEvents txtPassword As System.Windows.Forms.TextBox
    Private WithEvents txtUserName As System.Windows.Forms.TextBox
    Private WithEvents label1 As System.Windows.Forms.Label
    Private WithEvents label2 As System.Windows.Forms.Label
    Private WithEvents groupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents label10 As System.Windows.Forms.Label
    Private WithEvents txtTenantName As System.Windows.Forms.TextBox
    Private WithEvents lbltntname As System.Windows.Forms.Label
End Class
End Namespace
