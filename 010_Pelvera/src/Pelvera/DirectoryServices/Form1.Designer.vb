Namespace Pelvera.DirectoryServices
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.DcNameLabel = New System.Windows.Forms.Label()
        Me.DcNameTextBox = New System.Windows.Forms.TextBox()
        Me.UserNameLabel = New System.Windows.Forms.Label()
        Me.PasswordLabel = New System.Windows.Forms.Label()
        Me.UserNameTextBox = New System.Windows.Forms.TextBox()
        Me.PasswordTextBox = New System.Windows.Forms.TextBox()
        Me.CheckButton = New System.Windows.Forms.Button()
        Me.MailButton = New System.Windows.Forms.Button()
        Me.SmtpTextBox = New System.Windows.Forms.TextBox()
        Me.FromAddressTextBox = New System.Windows.Forms.TextBox()
        Me.FromAddressLabel = New System.Windows.Forms.Label()
        Me.SmtpLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'DcNameLabel
        '
        Me.DcNameLabel.AutoSize = True
        Me.DcNameLabel.Location = New System.Drawing.Point(41, 35)
        Me.DcNameLabel.Name = "Label1"
        Me.DcNameLabel.Size = New System.Drawing.Size(53, 13)
        Me.DcNameLabel.TabIndex = 0
        Me.DcNameLabel.Text = "DC Name"
        '
        'DcNameTextBox
        '
        Me.DcNameTextBox.Location = New System.Drawing.Point(134, 32)
        Me.DcNameTextBox.Name = "txtDcName"
        Me.DcNameTextBox.Size = New System.Drawing.Size(157, 20)
        Me.DcNameTextBox.TabIndex = 1
        Me.DcNameTextBox.Text = "dc01.corp.example"
        '
        'UserNameLabel
        '
        Me.UserNameLabel.AutoSize = True
        Me.UserNameLabel.Location = New System.Drawing.Point(41, 74)
        Me.UserNameLabel.Name = "Label2"
        Me.UserNameLabel.Size = New System.Drawing.Size(57, 13)
        Me.UserNameLabel.TabIndex = 2
        Me.UserNameLabel.Text = "UserName"
        '
        'PasswordLabel
        '
        Me.PasswordLabel.AutoSize = True
        Me.PasswordLabel.Location = New System.Drawing.Point(41, 114)
        Me.PasswordLabel.Name = "Label3"
        Me.PasswordLabel.Size = New System.Drawing.Size(53, 13)
        Me.PasswordLabel.TabIndex = 3
        Me.PasswordLabel.Text = "Password"
        '
        'UserNameTextBox
        '
        Me.UserNameTextBox.Location = New System.Drawing.Point(134, 71)
        Me.UserNameTextBox.Name = "txtUN"
        Me.UserNameTextBox.Size = New System.Drawing.Size(157, 20)
        Me.UserNameTextBox.TabIndex = 4
        Me.UserNameTextBox.Text = "adminuser"
        '
        'PasswordTextBox
        '
        Me.PasswordTextBox.Location = New System.Drawing.Point(134, 114)
        Me.PasswordTextBox.Name = "txtPW"
        Me.PasswordTextBox.Size = New System.Drawing.Size(157, 20)
        Me.PasswordTextBox.TabIndex = 5
        Me.PasswordTextBox.Text = "YOUR_PASSWORD"
        '
        'CheckButton
        '
        Me.CheckButton.Location = New System.Drawing.Point(44, 176)
        Me.CheckButton.Name = "btnCheck"
        Me.CheckButton.Size = New System.Drawing.Size(75, 23)
        Me.CheckButton.TabIndex = 6
        Me.CheckButton.Text = "Check"
        Me.CheckButton.UseVisualStyleBackColor = True
        '
        'MailButton
        '
        Me.MailButton.Location = New System.Drawing.Point(44, 338)
        Me.MailButton.Name = "Button1"
        Me.MailButton.Size = New System.Drawing.Size(75, 23)
        Me.MailButton.TabIndex = 7
        Me.MailButton.Text = "Mail"
        Me.MailButton.UseVisualStyleBackColor = True
        '
        'SmtpTextBox
        '
        Me.SmtpTextBox.Location = New System.Drawing.Point(134, 241)
        Me.SmtpTextBox.Name = "txtSmtp"
        Me.SmtpTextBox.Size = New System.Drawing.Size(157, 20)
        Me.SmtpTextBox.TabIndex = 8
        '
        'FromAddressTextBox
        '
        Me.FromAddressTextBox.Location = New System.Drawing.Point(134, 277)
        Me.FromAddressTextBox.Name = "txtFrom"
        Me.FromAddressTextBox.Size = New System.Drawing.Size(157, 20)
        Me.FromAddressTextBox.TabIndex = 9
        '
        'FromAddressLabel
        '
        Me.FromAddressLabel.AutoSize = True
        Me.FromAddressLabel.Location = New System.Drawing.Point(40, 277)
        Me.FromAddressLabel.Name = "Label4"
        Me.FromAddressLabel.Size = New System.Drawing.Size(54, 13)
        Me.FromAddressLabel.TabIndex = 10
        Me.FromAddressLabel.Text = "From addr"
        '
        'SmtpLabel
        '
        Me.SmtpLabel.AutoSize = True
        Me.SmtpLabel.Location = New System.Drawing.Point(41, 241)
        Me.SmtpLabel.Name = "SMTP"
        Me.SmtpLabel.Size = New System.Drawing.Size(37, 13)
        Me.SmtpLabel.TabIndex = 11
        Me.SmtpLabel.Text = "SMTP"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(340, 373)
        Me.Controls.Add(Me.SmtpLabel)
        Me.Controls.Add(Me.FromAddressLabel)
        Me.Controls.Add(Me.FromAddressTextBox)
        Me.Controls.Add(Me.SmtpTextBox)
        Me.Controls.Add(Me.MailButton)
        Me.Controls.Add(Me.CheckButton)
        Me.Controls.Add(Me.PasswordTextBox)
        Me.Controls.Add(Me.UserNameTextBox)
        Me.Controls.Add(Me.PasswordLabel)
        Me.Controls.Add(Me.UserNameLabel)
        Me.Controls.Add(Me.DcNameTextBox)
        Me.Controls.Add(Me.DcNameLabel)
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DcNameLabel As System.Windows.Forms.Label
    Friend WithEvents DcNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents UserNameLabel As System.Windows.Forms.Label
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents UserNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CheckButton As System.Windows.Forms.Button
    Friend WithEvents MailButton As System.Windows.Forms.Button
    Friend WithEvents SmtpTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FromAddressTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FromAddressLabel As System.Windows.Forms.Label
    Friend WithEvents SmtpLabel As System.Windows.Forms.Label

End Class
End Namespace
