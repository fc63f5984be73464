' Collects the SMTP server, From and To addresses, subject and body for sending a report by
' e-mail. The caller sets the properties before showing the form, and Load copies any non-empty
' values into the text boxes. The first activation runs validation once, so missing required
' values are flagged as soon as the form appears. OK copies the boxes back into the fields,
' validates, and closes with DialogResult.OK only when validation passes. The caller then reads
' the results through the same properties.
Imports Reporting

Namespace EVRENO
Public Class frmAdditionalEMailSettings

    ''' <summary>
    ''' Backing fields shared by the properties, PopulateEmailSettings and ValidateEntries; the
    ''' boxes are copied into them only in OkButton_Click.
    ''' </summary>
    Private SMTPServer As String
    Private FromAddr As String
    Private ToAddr As String
    Private EmailSub As String
    Private BodyText As String

    ''' <summary>
    ''' The fields are filled before validation because ValidateEntries checks the fields, not the
    ''' boxes, for emptiness.
    ''' </summary>
    Private Sub OkButton_Click(sender As Object, e As System.EventArgs) Handles OkButton.Click
        BodyText = EmailBodyBox.Text
        EmailSub = EmailSubjectBox.Text
        FromAddr = FromAddressBox.Text
        ToAddr = ToAddressBox.Text
        SMTPServer = SmtpServerNameBox.Text

        ' Pressing OK always enforces the required SMTP and From checks, whatever the caller set
        ' SMTPServerAlert to.
        _SMTPServerAlert = True
        'Validate and stop here
        If ValidateEntries() = False Then Exit Sub
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As System.EventArgs) Handles CancelButton.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    ''' <summary>
    ''' When True, an empty SMTP server or From address fails validation; when False, only a
    ''' non-empty From address is checked.
    ''' </summary>
    Private _SMTPServerAlert As Boolean
    Public Property SMTPServerAlert() As Boolean
        Get
            Return _SMTPServerAlert
        End Get
        Set(value As Boolean)
            _SMTPServerAlert = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this before the form loads pre-fills the box and makes it read-only.
    ''' </summary>
    Public Property SMTPServerName() As String
        Get
            Return SMTPServer
        End Get
        Set(value As String)
            SMTPServer = value
        End Set
    End Property

    Public Property FromAddress() As String
        Get
            Return FromAddr
        End Get
        Set(value As String)
            FromAddr = value
        End Set
    End Property

    Public Property ToAddress() As String
        Get
            Return ToAddr
        End Get
        Set(value As String)
            ToAddr = value
        End Set
    End Property

    Public Property EmailSubject() As String
        Get
            Return EmailSub
        End Get
        Set(value As String)
            EmailSub = value
        End Set
    End Property

    Public Property EmailBodyText() As String
        Get
            Return BodyText
        End Get
        Set(value As String)
            BodyText = value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Private LOADED_STATE As Boolean   'A flag that used to determine whether the Form is first time loaded
    Private Sub frmEmailDetails_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        If LOADED_STATE Then Exit Sub  'If already activated, exit
        LOADED_STATE = True  'Raise a flag because this is first time activated

        ' Runs only once after each Load, so a missing value the caller was required to supply is
        ' flagged without the user pressing OK.
        ValidateEntries()

    End Sub

    ''' <summary>
    ''' Checks run in order and stop at the first failure. For example, with the alert on, SMTP
    ''' "mail" and From empty, the second branch shows its hint and returns False. The To address,
    ''' subject and body are not checked.
    ''' </summary>
    Private Function ValidateEntries() As Boolean

        'Validate entries
        If _SMTPServerAlert = True And String.IsNullOrEmpty(SMTPServer) Then
            ShowBalloonToolTip("Enter SMTP server name.", SmtpServerNameBox, "E-mail", ToolTipIcon.Info)
            Return False
        ElseIf _SMTPServerAlert = True And String.IsNullOrEmpty(FromAddr) Then
            ShowBalloonToolTip("Enter a value for From address.", FromAddressBox, "E-mail", ToolTipIcon.Info)
            Return False
        ElseIf Not String.IsNullOrEmpty(FromAddr) Then
            If Not ReportFunctions.IsValidMailAddress(FromAddressBox.Text) Then
                ShowBalloonToolTip("Enter a valid From address in someone@example.com format.", FromAddressBox, "E-mail", ToolTipIcon.Warning)
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Any open hint is removed as soon as the user clicks into or edits either checked box.
    ''' </summary>
    Private Sub txt_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles SmtpServerNameBox.MouseDown, FromAddressBox.MouseDown
        Me.HintToolTip.RemoveAll()
    End Sub

    Private Sub txt_TextChanged(sender As Object, e As System.EventArgs) Handles SmtpServerNameBox.Validated, FromAddressBox.Validated, SmtpServerNameBox.TextChanged, FromAddressBox.TextChanged
        Me.HintToolTip.RemoveAll()
    End Sub

    Private Sub frmEmailDetails_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' Resetting here lets the next Activated event validate once again.
        LOADED_STATE = False
        PopulateEmailSettings()
    End Sub

    ''' <summary>
    ''' A pre-supplied server or address is locked against editing, while the subject and body stay
    ''' editable.
    ''' </summary>
    Private Sub PopulateEmailSettings()

        If Not String.IsNullOrEmpty(SMTPServer) Then
            SmtpServerNameBox.Text = SMTPServer
            SmtpServerNameBox.ReadOnly = True
        End If


        If Not String.IsNullOrEmpty(FromAddr) Then
            FromAddressBox.Text = FromAddr
            FromAddressBox.ReadOnly = True
        End If


        If Not String.IsNullOrEmpty(ToAddr) Then
            ToAddressBox.Text = ToAddr
            ToAddressBox.ReadOnly = True
        End If


        If Not String.IsNullOrEmpty(EmailSub) Then
            EmailSubjectBox.Text = EmailSub
        End If

        If Not String.IsNullOrEmpty(BodyText) Then
            EmailBodyBox.Text = BodyText
        End If

    End Sub

    Private Sub ShowBalloonToolTip(message As String, ByRef sender As IWin32Window, Optional ToolTipTitle As String = "", Optional ByRef Icon As ToolTipIcon = ToolTipIcon.None)
        With HintToolTip
            .ToolTipTitle = ToolTipTitle
            .ToolTipIcon = Icon
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            ' The hint stays visible for 10000 ms, that is 10 seconds, next to the given control.
            .Show(message, sender, 10000)
        End With
    End Sub

End Class
End Namespace
