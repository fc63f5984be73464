' Collects a tenant name, user name, description and password in a dialog that runs in Add or Edit
' mode, checks the input, then proves the credentials against Exchange Online and Azure AD through
' PowerShell. Clicking finish runs ValidateInput and then starts the "Tenant Settings" process on
' the status updater. Its ProcessStart handler calls ValidateCredentails, which copies the text
' boxes into the public fields and calls ConnectToPowershell. That method opens a remote session,
' then runs Connect-MsolService in a local session with the MSOnline module. Callers set
' ServerMode, and for Edit also TenantName, UserName and Description, before the form loads, and
' fill ListofTenantName to block duplicates.
Imports System.Management.Automation
Imports System.Management.Automation.Runspaces
Imports System.Security
Imports System.Management.Automation.Remoting
Imports Reporting

Namespace EVRENO
Public Class FrmTenant

    ''' <summary>
    ''' Holds "Add" or "Edit" through ServerMode. Load compares it case-sensitively, so any other
    ''' value, or Nothing, keeps the designer's title and description text.
    ''' </summary>
    Public WizardMode As String = Nothing


    ''' <summary>
    ''' Status window whose ProcessStart event drives the connection check. ValidateCredentails sets
    ''' it to Nothing after a successful connection. Assigning a new instance to this WithEvents
    ''' field re-attaches Process_ProcessStart, which is why btnfinish_Click can recreate it.
    ''' </summary>
    Public WithEvents Process As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)

    ''' <summary>
    ''' Backing fields for UserName, TenantName and Description. ValidateCredentails overwrites them
    ''' from the text boxes before connecting, so they end up holding the untrimmed typed values.
    ''' </summary>
    Public TempUserName As String = Nothing
    Public TempTenantName As String = Nothing
    Public TempDescription As String = Nothing
    ''' <summary>
    ''' Plain-text password, copied from txtPassword both at finish and again in
    ''' ValidateCredentails.
    ''' </summary>
    Public Password As String = Nothing
    ''' <summary>
    ''' Set by the ProcessStart handler once the credentials are accepted and cleared on every Load.
    ''' btnfinish_Click reads it through Processstate to decide whether to close.
    ''' </summary>
    Public ProcessStatus As String = False
    ''' <summary>
    ''' Names already in use. ValidateInput looks up the trimmed, lower-cased entry with a
    ''' case-sensitive Contains, so only entries stored in lower case can match.
    ''' </summary>
    Public ListofTenantName As New List(Of String)

    ''' <summary>
    ''' Remote endpoint for the PowerShell session, trimmed before ConnectToPowershell turns it into
    ''' a Uri.
    ''' </summary>
    Public URL As String = "https://outlook.office365.com/powershell-liveid/"

    Public Property ServerMode As String
        Get
            Return WizardMode
        End Get
        Set(ByVal value As String)
            WizardMode = value
        End Set
    End Property

    Public Property Processstate As Boolean
        Get
            Return ProcessStatus
        End Get
        Set(ByVal value As Boolean)
            ProcessStatus = value
        End Set
    End Property


    Public Property TenantName() As String
        Get
            Return TempTenantName
        End Get
        Set(ByVal value As String)
            TempTenantName = value
        End Set
    End Property

    Public Property UserName() As String

        Get
            Return TempUserName
        End Get
        Set(ByVal value As String)
            TempUserName = value
        End Set
    End Property

    Public Property Description() As String

        Get
            Return TempDescription
        End Get
        Set(ByVal value As String)
            TempDescription = value
        End Set
    End Property

    ''' <summary>
    ''' Clears every box and re-enables the name boxes on each load, so a reused form does not keep
    ''' the last entry. Edit mode then fills the boxes from the properties and locks the tenant and
    ''' user names. It trims all three values, so they must not be Nothing.
    ''' </summary>
    Private Sub frmCredential_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        txtTenantName.Text = String.Empty
        txtDescription.Text = String.Empty
        txtPassword.Text = String.Empty
        txtUserName.Text = String.Empty

        ProcessStatus = False

        txtTenantName.Enabled = True
        txtUserName.Enabled = True

        If WizardMode IsNot Nothing Then

            If WizardMode = "Add" Then
                Me.Text = "Add New Tenant"

                LblDescription.Text = "Enter Tenant name, User name and Password to connect with Azure AD. Tenant name will be used to create unique database for each tenant."
                txtTenantName.Focus()

            ElseIf WizardMode = "Edit" Then
                Me.Text = "Edit Tenant"
                LblDescription.Text = "Edit the description or the password used to connect with Azure AD User. The entered tenant name and User name cannot be changed"
                txtUserName.Text = Me.UserName.Trim()
                txtTenantName.Text = Me.TenantName.Trim()
                txtDescription.Text = Me.Description.Trim()
                txtUserName.Enabled = False
                txtTenantName.Enabled = False

            End If

        End If
    End Sub


    ''' <summary>
    ''' A failed check shows its own message and leaves the dialog open. Otherwise the user name and
    ''' password are captured and the "Tenant Settings" process is started. The dialog closes here
    ''' only if the handler has already set ProcessStatus.
    ''' </summary>
    Private Sub btnfinish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnfinish.Click

        Dim res As Boolean = Me.ValidateInput()


        If res = True Then
            Me.UserName = txtUserName.Text
            Me.Password = txtPassword.Text

            ' A successful connection leaves Process as Nothing, so the next attempt needs a fresh
            ' updater.
            If Process Is Nothing Then
                Process = New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)
                Process.StartProcess(Me, "Tenant Settings", Nothing)
            Else
                Process.StartProcess(Me, "Tenant Settings", Nothing)
            End If
            ' Mono ignores the Close of the handler while the status window is open over this dialog.
            If Processstate Then Me.Close()

        End If

    End Sub

    ''' <summary>
    ''' Runs the credential check for the "Tenant Settings" process and, on success, clears the
    ''' boxes and sets ProcessStatus. Off the UI thread the work is marshalled with Invoke and the
    ''' form closes itself there. On the UI thread it only sets the flag, and btnfinish_Click does
    ''' the closing.
    ''' </summary>
    Private Sub Process_ProcessStart(ByVal sender As Object, ByVal arguments As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles Process.ProcessStart

        Select Case arguments.ProcessName
            Case "Tenant Settings"
                If Me.ValidateCredentails() = True Then

                    If Me.InvokeRequired Then
                        Me.Invoke(New MethodInvoker(Sub()
                                                        txtUserName.Text = String.Empty
                                                        txtDescription.Text = String.Empty
                                                        txtTenantName.Text = String.Empty


                                                        ProcessStatus = True
                                                        Me.Close()

                                                    End Sub))

                    Else

                        txtUserName.Text = String.Empty
                        txtDescription.Text = String.Empty
                        txtTenantName.Text = String.Empty

                        ProcessStatus = True

                    End If


                End If

        End Select
    End Sub


    ''' <summary>
    ''' Returns True only when ConnectToPowershell succeeds. The connection is attempted only when
    ''' InvokeRequired is True, meaning a call from a thread other than the form's. On the form's
    ''' own thread it returns False without connecting. Any exception is swallowed and also gives
    ''' False.
    ''' </summary>
    Public Function ValidateCredentails() As Boolean
        Dim _Success = False

        Try

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            ' Fresh copies of the boxes, so the values used match what is on screen at this
            ' moment, not what finish captured.
            TempUserName = txtUserName.Text
            TempTenantName = txtTenantName.Text
            TempDescription = txtDescription.Text
            Password = txtPassword.Text

            If Me.InvokeRequired Then
                Me.Invoke(New MethodInvoker(Sub()
                                                Process.OnProcessStatusUpdate("Connecting to '" & txtUserName.Text & "'...")
                                            End Sub))
                If Me.InvokeRequired Then
                    Me.Invoke(New MethodInvoker(Sub()

                                                    ' A marquee bar is shown because the connection time
                                                    ' is unknown.
                                                    Process.ShowProgressBar = True
                                                    Process.MarqueeStyle = True
                                                End Sub))

                Else
                    Process.ShowProgressBar = True
                    Process.MarqueeStyle = True
                End If

                ' Runs on the calling thread. ConnectToPowershell marshals its own status updates
                ' and shows its own error messages.
                _Success = ConnectToPowershell(TempUserName, Password)

                If _Success Then
                    If Me.InvokeRequired Then
                        ' The success message is posted before Process is dropped, because nothing
                        ' in this run uses the updater after that point.
                        Me.Invoke(New MethodInvoker(Sub()

                                                        Process.OnProcessStatusUpdate("Successfully connected to '" & txtUserName.Text & "'...")
                                                        Process.CanCancel = True

                                                        Process = Nothing
                                                        _Success = True
                                                    End Sub))

                        ' The saved user name is trimmed; the password is saved as typed, as the
                        ' connection used it.
                        My.Forms.DomainSelectionForm.SaveCredentials(txtUserName.Text.Trim(), txtPassword.Text)

                    Else

                        Process.OnProcessStatusUpdate("Successfully connected to '" & txtUserName.Text & "'...")
                        Process.CanCancel = True

                        Process = Nothing
                        _Success = True
                        My.Forms.DomainSelectionForm.SaveCredentials(txtUserName.Text.Trim(), txtPassword.Text)

                    End If
                End If
            End If

        Catch Exception As Exception
        End Try

        Return _Success

    End Function

    ''' <summary>
    ''' Returns True only if the remote session opens and Connect-MsolService runs without throwing
    ''' in a local session that imports MSOnline. Each caught failure type shows and logs its own
    ''' message. The outer Finally logs the final state for every outcome.
    ''' </summary>
    Public Function ConnectToPowershell(ByVal AzureTempUsername As String, ByVal AzurePassword As String) As Boolean

        Dim _Success As Boolean = False

        Try
            ' PSCredential needs a SecureString, so the password is copied into one character by
            ' character. An empty password gives an empty SecureString.
            Dim SecurePassword As New SecureString
            For Each c As Char In AzurePassword
                SecurePassword.AppendChar(c)
            Next c

            Dim Credential As New PSCredential(AzureTempUsername, SecurePassword)
            Dim ConnectionInfo As New System.Management.Automation.Runspaces.WSManConnectionInfo(New Uri(URL.Trim()),
                "http://schemas.microsoft.com/powershell/Microsoft.Exchange", Credential)

            ' Basic authentication is used. The Internet Explorer proxy settings are used only
            ' when getproxy finds a system default proxy address; otherwise the connection info
            ' keeps its default proxy setting.
            ConnectionInfo.AuthenticationMechanism = Runspaces.AuthenticationMechanism.Basic
            If getproxy() = True Then
                ConnectionInfo.ProxyAccessType = ProxyAccessType.IEConfig
            Else


            End If

            ' Certificate authority, revocation and name checks all stay on, and at most four
            ' redirections are followed.
            ConnectionInfo.SkipCACheck = False
            ConnectionInfo.SkipRevocationCheck = False
            ConnectionInfo.SkipCNCheck = False
            ConnectionInfo.MaximumConnectionRedirectionCount = 4

            If Me.InvokeRequired Then
                Me.Invoke(New MethodInvoker(Sub()
                                                Process.OnProcessStatusUpdate("Validating '" & AzureTempUsername & "'...")
                                            End Sub))
            Else

                Process.OnProcessStatusUpdate("Validating '" & AzureTempUsername & "'...")
            End If

            ' Creating the runspace does not connect. Transport and credential errors surface at
            ' Open.
            Dim Runspace As Runspaces.Runspace = System.Management.Automation.Runspaces.RunspaceFactory.CreateRunspace(ConnectionInfo)

            Dim PowershellCommand As PowerShell = Nothing



            Try


                If Me.InvokeRequired Then
                    Me.Invoke(New MethodInvoker(Sub()

                                                    Process.OnProcessStatusUpdate("Validating '" & AzureTempUsername & "'...")
                                                End Sub))
                Else

                    Process.OnProcessStatusUpdate("Validating '" & AzureTempUsername & "'...")
                End If


                ' If Open succeeds, the remote endpoint has accepted the credentials. _Success is
                ' then True before the MSOnline step runs.
                Runspace.Open()

                _Success = True

                If Me.InvokeRequired Then
                    Me.Invoke(New MethodInvoker(Sub()
                                                    Process.OnProcessStatusUpdate("Validating Microsoft Online Services Sign-in is installed in current machine...")
                                                End Sub))
                Else
                    Process.OnProcessStatusUpdate("Validating Microsoft Online Services Sign-in is installed in current machine...")
                End If


                ' Local session state with the default commands plus MSOnline, built before the
                ' remote runspace is released.
                Dim config As Runspaces.InitialSessionState = Runspaces.InitialSessionState.CreateDefault()
                config.ImportPSModule(New String() {"MSOnline"})
                ' The remote session has done its check: it is closed before the local one takes its place.
                Runspace.Close()
                Runspace.Dispose()
                Runspace = System.Management.Automation.Runspaces.RunspaceFactory.CreateRunspace(config)
                Runspace.Open()

                ' The same PSCredential used for the remote session is passed to
                ' Connect-MsolService.
                PowershellCommand = System.Management.Automation.PowerShell.Create
                Dim commands As New PSCommand()
                commands.AddCommand("Connect-MsolService")
                commands.AddParameter("Credential", Credential)
                PowershellCommand.Commands = commands
                PowershellCommand.Runspace = Runspace
                ' The output is discarded; only whether Invoke throws decides the result. Errors
                ' the cmdlet reports without throwing leave _Success True.
                PowershellCommand.Invoke()

                _Success = True

            Catch ex As CommandNotFoundException


                _Success = False
                StartupHelpers.WriteToLog(0, ex.Message, "FrmTenant", "Failed to connect with Powershell", "")
                Dim err As String = "EVRENO cannot find Windows Azure Active Directory Module for Windows PowerShell in current system. To generate Azure AD Report, EVRENO requires Windows Azure Active Directory Module for Windows PowerShell to be installed in current system."
                MessageBox.Show(err, "Prerequisites", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Catch ex As CmdletInvocationException


                _Success = False
                StartupHelpers.WriteToLog(0, ex.Message, "FrmTenant", "Failed to connect with Microsoft Online services", "")
                Dim err As String = "EVRENO cannot find Microsoft Online Services Sign-in Assistant in current system. To generate Azure AD Report, EVRENO requires Microsoft Online Services Sign-in Assistant to be installed in current system."
                MessageBox.Show(err, "Prerequisites", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Catch ex As PSRemotingTransportException

                Dim err As String = Nothing
                Dim errormessage As String
                ' Drops the last two characters of the transport text; a 10-character message
                ' keeps its first 8. If that throws, for example on text shorter than two
                ' characters, the exception's Message is used instead.
                Try
                    errormessage = ex.TransportMessage.Substring(0, ex.TransportMessage.Length - 2)
                Catch
                    errormessage = ex.Message
                End Try


                ' Codes 1326, -2144108175 and -2144108477 add a user name and password hint, and
                ' code 5 adds a privileges hint. Any other code shows the transport text alone.
                Select Case ex.ErrorCode

                    Case 5
                        err = "Unable to connect to '" & AzureTempUsername & "'" & Environment.NewLine & _
                            errormessage & Environment.NewLine & "Ensure the given user has sufficient privileges to collect data from target Active Directory."

                    Case 1326, -2144108175
                        err = "Unable to connect to '" & AzureTempUsername & "'" & Environment.NewLine & _
                            errormessage & Environment.NewLine & "Ensure the given user name and password is valid."

                    Case "-2141974624"
                        err = "Unable to connect to '" & AzureTempUsername & "'" & Environment.NewLine & _
                           "EVRENO failed to make connection with Azure AD."

                    Case -2144108477
                        err = "Unable to connect to '" & AzureTempUsername & "'" & Environment.NewLine & _
                            errormessage & Environment.NewLine & "Ensure the given user name and password is valid."

                    Case Else
                        err = "Unable to connect to '" & AzureTempUsername & "'" & Environment.NewLine & _
                            errormessage

                End Select

                Dim macherr As String = err
                If macherr Is Nothing Then
                    System.Windows.Forms.MessageBox.Show(ex.Message, "Connection Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    StartupHelpers.WriteToLog(0, ex.Message, "FrmTenant", "ConnectToPowerShell", "")
                Else
                    System.Windows.Forms.MessageBox.Show(macherr, "Connection Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' Both the raw transport text and the composed message go to the log.
                    StartupHelpers.WriteToLog(0, errormessage, "FrmTenant", "ConnectToPowerShell", "")
                    StartupHelpers.WriteToLog(0, macherr, "FrmTenant", "ConnectToPowerShell", "")
                End If


                ' Setting Runspace to Nothing stops the Finally block from closing it a second
                ' time.
                Runspace.Close()
                Runspace.Dispose()
                Runspace = Nothing
            Finally
                ' Runs on success and after every inner catch. It closes whichever runspace is
                ' current, remote or local, and disposes the PowerShell object.
                If Runspace IsNot Nothing Then
                    Runspace.Close()
                    Runspace.Dispose()
                    Runspace = Nothing
                End If

                If PowershellCommand IsNot Nothing Then
                    PowershellCommand.Dispose()
                    PowershellCommand = Nothing
                End If
            End Try


        Catch Exception As Exception

            ' Catches anything the inner block does not, including errors from building the
            ' credential or the connection info, and shows a generic message.
            _Success = False
            Dim err As String = "Unable to connect to '" & AzureTempUsername & "'" & Environment.NewLine & _
                            "Failed to make connection with Azure AD."
            System.Windows.Forms.MessageBox.Show(err, "Connection Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            StartupHelpers.WriteToLog(0, Exception.Message, "FrmTentnat", "ConnectToPowerShell", "")
        Finally
            ' Logs "Connection State : True" or "False" for every attempt.
            StartupHelpers.WriteToLog(0, "Connection State : " & _Success, "FrmTenant", "Performed connection with " & AzureTempUsername, "")
        End Try

        Return _Success

    End Function

    ''' <summary>
    ''' Returns True only when the system default proxy has an address. With no proxy, Address is
    ''' Nothing, and the exception from reading AbsoluteUri lands in the Catch and gives False.
    ''' </summary>
    Public Function getproxy() As Boolean
        Dim _success As Boolean = False

        Try
            Dim IEproxy As New System.Net.WebProxy

            IEproxy = System.Net.WebProxy.GetDefaultProxy


            If String.IsNullOrEmpty(IEproxy.Address.AbsoluteUri) Then
                _success = False
            Else
                _success = True
            End If

        Catch ex As Exception
            _success = False
        End Try
        Return _success

    End Function
    ''' <summary>
    ''' Checks in this order: tenant name not empty, tenant name without dots or invalid file or
    ''' path characters, not a duplicate, user name not empty, user name without empty dot-separated
    ''' parts, password not empty. The first failure shows a message, focuses the box and returns
    ''' False.
    ''' </summary>
    Public Function ValidateInput() As Boolean
        Dim _Success As Boolean = False

        If String.IsNullOrEmpty(txtTenantName.Text) Then
            MessageBox.Show("Tenant Name cannot be empty.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtTenantName.Focus()
            Return False
        End If

        ' Each test uses the trimmed name: "my.tenant" fails on the dot, and a name containing a
        ' character such as a slash fails the invalid-character test.
        If txtTenantName.Text.Trim().Contains(".") Or
            txtTenantName.Text.Trim().IndexOfAny(System.IO.Path.GetInvalidFileNameChars()) <> -1 Or
            txtTenantName.Text.Trim().IndexOfAny(System.IO.Path.GetInvalidPathChars()) <> -1 Then

            MessageBox.Show("Tenant name contains some special characters. Remove them and click OK to save the tenant settings.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtTenantName.Focus()
            Return False
        End If

        ' " Contoso " is looked up as "contoso".
        If ListofTenantName.Contains(txtTenantName.Text.Trim().ToString().ToLowerInvariant()) Then
            MessageBox.Show("Tenant Name already exist.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtTenantName.Focus()
            Return False
        End If
        _Success = True

        If String.IsNullOrEmpty(txtUserName.Text) Then
            MessageBox.Show("User Name Name cannot be empty.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtUserName.Focus()
            Return False
        End If
        If txtUserName.Text.Trim().Contains(".") Then
            Dim strTextonly() As String = txtUserName.Text.Split(".")
            Dim UsernameValidation As Boolean = False
            For Each obj As String In strTextonly
                If String.IsNullOrEmpty(obj) Then
                    UsernameValidation = True

                    Exit For
                End If

            Next
            If UsernameValidation Then
                MessageBox.Show("Enter User Name in Username@domain.onmicrosoft.com format.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                txtUserName.Focus()
                Return False
            End If

            _Success = True

        End If


        If String.IsNullOrEmpty(txtPassword.Text) Then
            MessageBox.Show("Password cannot be empty.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtPassword.Focus()
            Return False
        End If


        Return _Success
    End Function

End Class
End Namespace
