' Collects a password in one of two modes fixed at construction: an export mode with a password
' and a confirmation box, or a connection mode with one directory password box beside the user
' name. The caller sets UserName and AuthInfo before showing the form, Load lays out the controls
' for the mode, and OK validates the mode's fields and copies the entry into AuthInfo. Only OK
' sets DialogResult to OK, so the caller should read AuthInfo only after that result.
Namespace Reporting
Partial Friend Class PasswordForm

#Region "Variables"
    ''' <summary>
    ''' Chooses both the layout built in Load and which fields cmdOK_Click validates.
    ''' </summary>
    Public Enum FormMode
        FrmPowerExport
        FrmConnectionMGR
    End Enum
    Private mFromwhere As FormMode
    ''' <summary>
    ''' Holds the incoming value used to prefill the export fields, then the entered password after
    ''' a successful OK.
    ''' </summary>
    Private mAuth As String
    Private mUserName As String
#End Region

#Region "Methods"

    Private Sub frmPassword_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If mFromwhere = FormMode.FrmPowerExport Then
            Me.Height = 122
            Me.Width = 346
            Me.cmdOK.Location = New Point(164, 60)
            Me.cmdcancel.Location = New Point(251, 60)
            ConnectionPanel.Visible = False
            ' A value of "." means no stored password, so both export boxes start blank; any other
            ' value fills both boxes identically so they already match.
            If mAuth = "." Then
                Me.txtPassword.Text = String.Empty
                Me.txtConfirmPassword.Text = String.Empty
            Else
                Me.txtPassword.Text = mAuth
                Me.txtConfirmPassword.Text = mAuth
            End If
        Else
            ' Connection mode, which shows the panel holding the directory password box and user
            ' label.
            ConnectionPanel.TabIndex = 1
            DirectoryPasswordBox.Focus()
            Me.Height = 180
            Me.Width = 320
            'start positioning of form
            Me.StartPosition = FormStartPosition.CenterScreen
            'end positioning of form
            ConnectionPanel.Location = New Point(0, 2)
            Me.cmdOK.Location = New Point(148, 123)
            Me.cmdcancel.Location = New Point(235, 123)
            ConnectionPanel.Visible = True
            UserLabel.Text = mUserName
        End If

    End Sub

    Private Sub cmdcancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdcancel.Click
        'Flush out any text in the password key entry fields
        Me.txtPassword.Text = String.Empty
        Me.txtConfirmPassword.Text = String.Empty
        DirectoryPasswordBox.Text = String.Empty
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        If mFromwhere = FormMode.FrmPowerExport Then

            ' If both boxes are blank or whitespace, OK does nothing and the form stays open. If
            ' only one is blank, for example "abc" and "", the mismatch check below catches it.
            If Me.txtPassword.Text.Trim.Length = 0 And Me.txtConfirmPassword.Text.Trim.Length = 0 Then
                Exit Sub
            End If

            'Compare the passwords and display a message box if they
            'don't match.
            '-------------------------------------------------------------------
            If Me.txtPassword.Text <> Me.txtConfirmPassword.Text Then
                ' The balloon is anchored to the confirmation box and stays until that box's text
                ' changes.
                ShowToolTip("The passwords do not match. Please try again", txtConfirmPassword, "EVRENO", ToolTipIcon.Warning)
                ShowToolTip("The passwords do not match. Please try again", txtConfirmPassword, "EVRENO", ToolTipIcon.Warning)
                Exit Sub
            End If
            ' Only the blank check trims, so " a " is stored with its spaces.
            mAuth = Me.txtPassword.Text
        ElseIf mFromwhere = FormMode.FrmConnectionMGR Then
            ' A whitespace-only entry leaves the dialog open with AuthInfo unchanged.
            If (DirectoryPasswordBox.Text.Trim.Length) = 0 Then
                Exit Sub
            End If
            mAuth = DirectoryPasswordBox.Text
        End If

        ' This OK result is the caller's only signal of success; cancel never sets it.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ShowToolTip(ByVal message As String, ByRef owner As IWin32Window, Optional ByVal title As String = "", Optional ByRef icon As ToolTipIcon = Nothing)
        With ToolTip1
            .ToolTipTitle = title
            ' An omitted icon is Nothing, which for this enum is its zero value, ToolTipIcon.None.
            .ToolTipIcon = icon
            .ShowAlways = False
            .IsBalloon = True
            .BackColor = Color.AliceBlue
            .Show(message, owner)
        End With
    End Sub

    Public Sub New(ByVal iFromwhere As FormMode)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The mode is stored before Load runs, so it must be given here and not changed later.
        mFromwhere = iFromwhere
    End Sub

    ''' <summary>
    ''' Shown in UserLabel only in connection mode and read once in Load, so it must be set before
    ''' the form is shown.
    ''' </summary>
    Public Property UserName() As String
        Get
            Return mUserName
        End Get
        Set(ByVal Value As String)
            mUserName = Value
        End Set
    End Property

    Public Property AuthInfo() As String
        Get
            Return mAuth
        End Get
        Set(ByVal Value As String)
            mAuth = Value
        End Set
    End Property

    ''' <summary>
    ''' Any edit to the confirmation box clears the mismatch balloon.
    ''' </summary>
    Private Sub frmPwd_HandleTextChangedEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtConfirmPassword.TextChanged
        ToolTip1.RemoveAll()
    End Sub
#End Region

End Class
End Namespace
