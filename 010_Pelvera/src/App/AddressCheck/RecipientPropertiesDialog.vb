Namespace App.AddressCheck
''' <summary>
''' Shows the display name and e-mail address of the recipient selected in the Check Names or Find
''' Names dialog. Both are set by the caller before ShowDialog and are only shown, not changed.
''' </summary>
Friend Class RecipientPropertiesDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The value is kept only in the text box, so the properties work only after
    ''' InitializeComponent has created it.
    ''' </summary>
    Public Property DisplayName() As String

        Get

            Return Me.DisplayNameText.Text

        End Get

        Set(ByVal value As String)

            Me.DisplayNameText.Text = value

        End Set

    End Property

    Public Property EMail() As String

        Get

            Return Me.EMailText.Text

        End Get

        Set(ByVal value As String)

            Me.EMailText.Text = value

        End Set

    End Property

    ''' <summary>
    ''' InitializeComponent must run first, or the properties would reach text boxes that are still
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.DisplayNameLabel = New System.Windows.Forms.Label()
        Me.DisplayNameText = New System.Windows.Forms.TextBox()
        Me.EMailLabel = New System.Windows.Forms.Label()
        Me.EMailText = New System.Windows.Forms.TextBox()
        Me.OkBtn = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'DisplayNameLabel
        '
        Me.DisplayNameLabel.AutoSize = True
        Me.DisplayNameLabel.Location = New System.Drawing.Point(12, 18)
        Me.DisplayNameLabel.Name = "DisplayNameLabel"
        Me.DisplayNameLabel.Text = "Display name:"
        '
        'DisplayNameText
        '
        Me.DisplayNameText.Location = New System.Drawing.Point(100, 15)
        Me.DisplayNameText.Name = "DisplayNameText"
        Me.DisplayNameText.ReadOnly = True
        Me.DisplayNameText.Size = New System.Drawing.Size(260, 20)
        Me.DisplayNameText.TabIndex = 1
        '
        'EMailLabel
        '
        Me.EMailLabel.AutoSize = True
        Me.EMailLabel.Location = New System.Drawing.Point(12, 48)
        Me.EMailLabel.Name = "EMailLabel"
        Me.EMailLabel.Text = "E-mail:"
        '
        'EMailText
        '
        Me.EMailText.Location = New System.Drawing.Point(100, 45)
        Me.EMailText.Name = "EMailText"
        Me.EMailText.ReadOnly = True
        Me.EMailText.Size = New System.Drawing.Size(260, 20)
        Me.EMailText.TabIndex = 2
        '
        'OkBtn
        '
        Me.OkBtn.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkBtn.Location = New System.Drawing.Point(285, 80)
        Me.OkBtn.Name = "OK_Button"
        Me.OkBtn.Size = New System.Drawing.Size(75, 26)
        Me.OkBtn.TabIndex = 0
        Me.OkBtn.Text = "OK"
        '
        'RecipientPropertiesDialog
        '
        Me.AcceptButton = Me.OkBtn
        Me.CancelButton = Me.OkBtn
        Me.ClientSize = New System.Drawing.Size(374, 116)
        Me.Controls.Add(Me.DisplayNameLabel)
        Me.Controls.Add(Me.DisplayNameText)
        Me.Controls.Add(Me.EMailLabel)
        Me.Controls.Add(Me.EMailText)
        Me.Controls.Add(Me.OkBtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RecipientPropertiesDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Properties"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DisplayNameLabel As System.Windows.Forms.Label
    Friend WithEvents DisplayNameText As System.Windows.Forms.TextBox
    Friend WithEvents EMailLabel As System.Windows.Forms.Label
    Friend WithEvents EMailText As System.Windows.Forms.TextBox
    ''' <summary>
    ''' OkBtn is both the accept and the cancel button, so Enter and Esc both close the dialog with
    ''' OK.
    ''' </summary>
    Friend WithEvents OkBtn As System.Windows.Forms.Button

End Class
End Namespace
