Imports Pelvera.Windows.Management
Imports Pelvera.Windows.Application.UI
Imports Pelvera.Windows.Application
Imports EVRENOManager60.Support.ProfileManagerBase
Imports System.Runtime.InteropServices
Imports EVRENOManager60.Support
Imports System.IO
Imports EVRENO

Namespace Reporting
Partial Friend Class frmConnectionManager
    ''' <summary>
    ''' Profile description file read and written by SaveProfileDescriptionSettings and
    ''' GetProfilesDescriptionFromXML, resolved through Common.ApplicationSettingsPath.
    ''' </summary>
    Private Const PROFILE_SETTINGS_FILE As String = "ProfileMGRSettings.xml"

    Private Const FORM_NAME As String = "frmConnectionManager"
    Const FORM_MODULE_NAME As String = "frmConnectionManager"
    ''' <summary>
    ''' Status texts for the grids' status cells. Cells equal to the success text, compared with
    ''' case, are colored green and all others red. The Azure code writes the same literals
    ''' directly.
    ''' </summary>
    Const CONNECTION_STATUS_CONNECTION_SUCCESS As String = "Connected"
    Const CONNECTION_STATUS_CONNECTION_FAIL As String = "Not Connected"
    ''' <summary>
    ''' Each name is used both as a dgvConnectionManager column name and as a column key in
    ''' ConnectionMGREntries. The grid, the table and the saved XML therefore stay matched only
    ''' while these strings match the table's columns.
    ''' </summary>
    Const SERVER_COLUMN_NAME As String = "Server Name"
    Const DOMAIN_COLUMN_NAME As String = "Domain Name"
    Const USER_COLUMN_NAME As String = "User Name"
    Const PASSWORD_COLUMN_NAME As String = "Password"
    Const STATUS_COLUMN_NAME As String = "Connection Status"
    Const OPTIONS_COLUMN_NAME As String = "Options"
    Const CONNECT_COLUMN_NAME As String = "ConnectAs"
    Const SAVE_COLUMN_NAME As String = "SavedProfile"

    ''' <summary>
    ''' Shared selection object set through DomainSelectionObject. cmdConnect_Click and
    ''' cmdClose_Click write their results into it, so it must be set before either button is used.
    ''' </summary>
    Dim objTempDomainSelectionInfo As DomainSelectionInfo
    'This property is used to implement auto select feature of EVRENO
    Dim boolAutoSelect As Boolean
    ''' <summary>
    ''' Set by cmdConnect_Click when it reuses an already connected DC, and exposed to callers as
    ''' ConnectionID.
    ''' </summary>
    Dim ConnectionObjectID As String
    Dim blnCancelConnection As Boolean
    ''' <summary>
    ''' True for Add and False for Edit. It is passed to DomainSelectionForm and becomes
    ''' AddOrUpdateGrid's addmode.
    ''' </summary>
    Dim IsConnectorMode As Boolean = False
    'Stores the domain controller to be selected in the grid
    Dim SelectedValue As String = String.Empty
    Const REPORT_NODE As Integer = 0
    Const RULE_NODE As Integer = 1
    Const SRM_COMPONENTS_NODE As Integer = 2
    Const COMPLIANCE_NODE As Integer = 3

    ''' <summary>
    ''' The single FrmTenant dialog used for Azure add and edit. The add path replaces it after each
    ''' use.
    ''' </summary>
    Dim objClass As New FrmTenant
    Dim SelectedRow As Integer
    Private _selectedNode As String = Nothing
    Private _connectedName As String = Nothing
    Private _connectedTenant As String = Nothing
    'Property is used for storing connection information for every connection profile in Manage Server Form
    Private _ConnectionMGREntries As DataTable
    Private _connectionMGREntriesD As DataTable
    ''' <summary>
    ''' Updater that runs the named processes handled by ProfileManagerDialog_ProcessStart. Being
    ''' WithEvents, the handler follows it when ConnectWithAzureAD assigns a new instance after
    ''' ValidateCredentails has set it to Nothing.
    ''' </summary>
    Public WithEvents process As New ProcessStatusUpdater(False)
    Public Property ConnectionMGREntries() As DataTable
        Get
            Return _ConnectionMGREntries
        End Get
        Set(ByVal value As DataTable)
            _ConnectionMGREntries = value
        End Set
    End Property

    Public Property AzureConnectedUser() As String
        Get
            Return _connectedName
        End Get
        Set(ByVal value As String)
            _connectedName = value
        End Set
    End Property

    Public Property AzureConnectedTenant() As String
        Get
            Return _connectedTenant
        End Get
        Set(ByVal value As String)
            _connectedTenant = value
        End Set
    End Property

    Public Property AzureConnectionMGREntries() As DataTable
        Get
            Return _connectionMGREntriesD
        End Get
        Set(ByVal value As DataTable)
            _connectionMGREntriesD = value
        End Set
    End Property

    Public Property SelectedNode() As String
        Get
            Return _selectedNode
        End Get
        Set(ByVal value As String)
            _selectedNode = value
        End Set
    End Property

    ''' <summary>
    ''' Inputs for ValidateCredentails. The Azure branch of cmdConnect_Click fills the user name and
    ''' password from the selected row and the stored credentials.
    ''' </summary>
    Public AzureTempUserName As String = Nothing
    Public AzureTempPassword As String = Nothing
    Public AzureTempConnectionStatus As Boolean = False
    ''' <summary>
    ''' Row index kept up to date by AzuredgvConnectionManager_RowEnter and used by the Azure
    ''' connect branch.
    ''' </summary>
    Public AzureSelectedRow As Integer = 0

    ''' <summary>
    ''' Server name to select in the grid. SelectLastConnectedDCinDGV uses it only when no last
    ''' connection can be found. The setter casts to String, so a value of another type throws.
    ''' </summary>
    Public Property SelectDCrowInGrid() As Object
        Get
            Return Me.SelectedValue
        End Get
        Set(ByVal value As Object)
            Me.SelectedValue = CType(value, String)
        End Set
    End Property

    Public Property AutoSelect() As Boolean
        Get
            Return boolAutoSelect
        End Get
        Set(ByVal value As Boolean)
            boolAutoSelect = value
        End Set
    End Property

    Public Property ConnectionID() As String
        Get
            Return ConnectionObjectID
        End Get
        Set(ByVal value As String)
            ConnectionObjectID = value
        End Set
    End Property

    ''' <summary>
    ''' The cast throws for anything that is not a DomainSelectionInfo.
    ''' </summary>
    Public WriteOnly Property DomainSelectionObject() As Object
        Set(ByVal value As Object)
            objTempDomainSelectionInfo = CType(value, DomainSelectionInfo)
        End Set
    End Property

    ''' <summary>
    ''' Second updater. The profile and e-mail helpers show their marquee and progress messages
    ''' through it, while the work itself is started on process.
    ''' </summary>
    Private WithEvents ProcessStatus As New ProcessStatusUpdater(False)

    ''' <summary>
    ''' Called after grid changes, on activation and on row removal, so these buttons are enabled
    ''' only while the directory-server grid has rows.
    ''' </summary>
    Private Sub ctrEnableDisableGridConnectionButtons(ByVal boolFlag As Boolean)
        'Parameter: Boolean
        'Return Value: Nothing
        'Purpose: For enabling or disabling Connect,Edit,Delete and Properties button on Connection Manager

        cmdConnect.Enabled = boolFlag
        cmdEditServer.Enabled = boolFlag
        cmdServerProperties.Enabled = boolFlag
        cmdDeleteServer.Enabled = boolFlag

    End Sub

    ''' <summary>
    ''' cmdConnect is shared with the directory-server panel. Disabling the Azure buttons therefore
    ''' also disables Connect there until something enables it again.
    ''' </summary>
    Private Sub ctrAzureEnableDisableGridConnectionButtons(ByVal boolFlag As Boolean)
        'Boolean flag is passed to enable or disable the Connect, Edit and Delete buttons
        'of the Azure servers list in the form.

        cmdConnect.Enabled = boolFlag
        cmdAzureEditServer.Enabled = boolFlag
        cmdAzureDeleteServer.Enabled = boolFlag

    End Sub


    ''' <summary>
    ''' Picks which directory-server row to highlight and colors every status cell. When the
    ''' connection manager still holds the last connection, its stored details are registered again
    ''' and its DC name becomes the target. Otherwise the target is SelectDCrowInGrid. If no whole
    ''' row ends up selected, the first row is selected.
    ''' </summary>
    Private Sub SelectLastConnectedDCinDGV()

        Dim strLastConnectionID As String = String.Empty
        Dim strDomainControllerName As String = String.Empty
        Dim strDomainName As String = String.Empty
        Dim strDomainUserName As String = String.Empty
        Dim strDomainFlatName As String = String.Empty
        Dim strDomainUserPassword As String = String.Empty
        Dim shtConnectionOption As Short
        Dim shtDcNameInputOption As Short

        Dim objConnectionManagerEntry As ReportPropertyStore = Nothing
        Dim strMatchDCName As String

        strLastConnectionID = ReportConstants.gobjConnectionMGR.GetLastConnectionID
        Try

            strMatchDCName = SelectDCrowInGrid
            If ReportConstants.gobjConnectionMGR.GetConnectionObject(strLastConnectionID, objConnectionManagerEntry) Then
                strDomainName = objConnectionManagerEntry.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)
                strDomainControllerName = objConnectionManagerEntry.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
                shtConnectionOption = objConnectionManagerEntry.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption)
                strDomainUserName = objConnectionManagerEntry.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName)
                strDomainUserPassword = objConnectionManagerEntry.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword)
                shtDcNameInputOption = objConnectionManagerEntry.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCNameInputOption)
                strDomainFlatName = ReportConstants.gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName, strLastConnectionID)
                ' Registers the stored domain, DC, user, password and options with the connection
                ' manager again, converting the stored Short values back to their enum types.
                strLastConnectionID = StartupHelpers.AddUserContextInfoOfDomainToConnMGR(ReportConstants.gobjConnectionMGR, strDomainName, strDomainControllerName, strDomainUserName, strDomainUserPassword, CType(shtConnectionOption, ConnectionManager.ConnectionOption), CType(shtDcNameInputOption, DomainSelectionInfo.DcNameInputOption))
                strMatchDCName = strDomainControllerName
            End If
            Dim k As Integer
            For k = 0 To dgvConnectionManager.RowCount - 1
                ' The comparison is case-sensitive, so "DC01" does not match "dc01". Only the
                ' server cell is marked selected, while the fallback below counts whole selected
                ' rows.
                If String.Compare(dgvConnectionManager.Rows(k).Cells(SERVER_COLUMN_NAME).Value, strMatchDCName) = 0 Then
                    dgvConnectionManager.Rows(k).Cells(SERVER_COLUMN_NAME).Selected = True
                Else
                    dgvConnectionManager.Rows(k).Cells(SERVER_COLUMN_NAME).Selected = False
                End If

                If String.Compare(dgvConnectionManager.Rows(k).Cells(STATUS_COLUMN_NAME).Value, CONNECTION_STATUS_CONNECTION_SUCCESS) = 0 Then
                    dgvConnectionManager.Rows(k).Cells(STATUS_COLUMN_NAME).Style.ForeColor = Color.Green
                Else
                    dgvConnectionManager.Rows(k).Cells(STATUS_COLUMN_NAME).Style.ForeColor = Color.Red
                End If
            Next

            ' Without this, Connect, Edit and Delete could be clicked with no selected row. Those
            ' handlers simply exit when nothing is selected.
            If dgvConnectionManager.RowCount > 0 AndAlso dgvConnectionManager.SelectedRows.Count = 0 Then dgvConnectionManager.Rows(0).Selected = True

        Catch ex As Exception
            StartupHelpers.WriteToLog(Err.Number, ex.Message, FORM_MODULE_NAME, "SelectLastConnectedDCinDGV", "")
        Finally
            objConnectionManagerEntry = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Marks the shared selection object as canceled before closing, so the caller can tell that
    ''' nothing was chosen. It throws if DomainSelectionObject was never set.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click

        blnCancelConnection = False
        objTempDomainSelectionInfo.IsDialogCanceled = True
        Close()

    End Sub

    ''' <summary>
    ''' One button does two jobs, chosen by its text, which TvwADReportConfiguration_NodeMouseClick
    ''' sets. "&amp;Connect" connects to the selected directory server or Azure tenant, depending on
    ''' the visible panel. "&amp;OK" validates and saves the e-mail settings.
    ''' </summary>
    Private Sub cmdConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdConnect.Click

        Dim objSelectedRow As DataGridViewRow
        Dim iActionType As Short

        Dim rowindex As Integer
        Dim struserDomain As String
        Dim strUserName As String
        Dim strPassword As String
        Dim strQualifiedUserName As String
        Dim myCon As System.Windows.Forms.DialogResult
        Dim objPasswordForm As PasswordForm

        If cmdConnect.Text = "&Connect" Then

            'If Original button was "Connect" then associate a connection 
            'object with the selected grid row and close the form

            struserDomain = String.Empty
            strQualifiedUserName = String.Empty
            strPassword = String.Empty
            strUserName = String.Empty
            Dim flag As Boolean = False

            rowindex = -1

            Try
                If ADReportPanel.Visible = True Then

                    If dgvConnectionManager.SelectedRows.Count > 0 Then
                        objSelectedRow = dgvConnectionManager.SelectedRows(0)
                    Else
                        Exit Sub
                    End If

                    'Get the domain of the user name, if specified
                    '------------------------------------------
                    Dim TempUserName As String = String.Empty
                    TempUserName = Environ("USERDOMAIN") & "\" & Environ("USERNAME")
                    strUserName = objSelectedRow.Cells(USER_COLUMN_NAME).Value.ToString()
                    If (String.Compare(strUserName, TempUserName, True) = 0) Then
                        strUserName = String.Empty
                    End If
                    '-----------------------------------------
                    iActionType = DomainSelectionInfo.DomainSelectionAction.ActionTypeGetNETBIOSNameValidateAndInitConnMGRForDC

                    If Not String.IsNullOrEmpty(strUserName) Then
                        objTempDomainSelectionInfo.UserName = Trim(objSelectedRow.Cells(USER_COLUMN_NAME).Value)
                        If Not String.IsNullOrEmpty(struserDomain) Then
                            strQualifiedUserName = struserDomain
                            strQualifiedUserName = strQualifiedUserName + "\" + Mid(Trim(objSelectedRow.Cells(2).Value), InStr((Trim(objSelectedRow.Cells(USER_COLUMN_NAME).Value)), "\") + 1)
                        End If

                        ' The real password is kept in the cell's Tag. The Value holds only the
                        ' masked text.
                        strPassword = objSelectedRow.Cells(PASSWORD_COLUMN_NAME).Tag
                        objTempDomainSelectionInfo.ConnectionOption = ConnectionManager.ConnectionOption.ConMGRConnectionOptionSpecifiedUser
                        objTempDomainSelectionInfo.UserName = objSelectedRow.Cells(USER_COLUMN_NAME).Value
                        objTempDomainSelectionInfo.Account = objSelectedRow.Cells(USER_COLUMN_NAME).Value
                        objTempDomainSelectionInfo.AuthInfo = strPassword

                    Else
                        objTempDomainSelectionInfo.ConnectionOption = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser
                    End If
                    objTempDomainSelectionInfo.DomainName = objSelectedRow.Cells(DOMAIN_COLUMN_NAME).Value
                    objTempDomainSelectionInfo.DCName = objSelectedRow.Cells(SERVER_COLUMN_NAME).Value
                    objTempDomainSelectionInfo.DCInputOption = CInt(objSelectedRow.Cells(OPTIONS_COLUMN_NAME).Value)

                    ' ActionToPerform is overwritten only when the selection object asks for it
                    ' through ResetActionType.
                    If objTempDomainSelectionInfo.ResetActionType Then
                        objTempDomainSelectionInfo.ActionToPerform = iActionType
                    End If
                    Dim intDcountInGrid As Integer
                    ' If any row with the same DC name, ignoring case, already shows "Connected",
                    ' the connection is registered directly and marked valid, skipping the
                    ' password prompt and the status dialog.
                    For intDcountInGrid = 0 To dgvConnectionManager.Rows.Count - 1
                        If String.Compare(objTempDomainSelectionInfo.DCName, dgvConnectionManager.Rows(intDcountInGrid).Cells(SERVER_COLUMN_NAME).Value, True) = 0 Then
                            If String.Compare(dgvConnectionManager.Rows(intDcountInGrid).Cells(STATUS_COLUMN_NAME).Value, CONNECTION_STATUS_CONNECTION_SUCCESS, True) = 0 Then
                                flag = True
                            End If
                        End If
                    Next
                    If flag = True Then

                        ConnectionObjectID = StartupHelpers.AddUserContextInfoOfDomainToConnMGR(ReportConstants.gobjConnectionMGR, objTempDomainSelectionInfo.DomainName, objTempDomainSelectionInfo.DCName, objTempDomainSelectionInfo.UserName, objTempDomainSelectionInfo.AuthInfo, objTempDomainSelectionInfo.ConnectionOption, objTempDomainSelectionInfo.DCInputOption)
                        objTempDomainSelectionInfo.ConnectionObjectID = ConnectionObjectID
                        objTempDomainSelectionInfo.IsDomainSelectionValid = True

                    Else

                        If objTempDomainSelectionInfo.ConnectionOption = ConnectionManager.ConnectionOption.ConMGRConnectionOptionSpecifiedUser Then

                            ' A specified user with no stored password is asked for one.
                            ' Cancelling clears the user, account and password, which makes the
                            ' check below skip the status dialog. An entered password is masked in
                            ' the grid and kept in the row's Tag for later connects.
                            If String.IsNullOrEmpty(objTempDomainSelectionInfo.AuthInfo) Then
                                objPasswordForm = New PasswordForm(PasswordForm.FormMode.FrmConnectionMGR)
                                objPasswordForm.UserName = objTempDomainSelectionInfo.UserName
                                myCon = objPasswordForm.ShowDialog()
                                If myCon = System.Windows.Forms.DialogResult.OK Then
                                    objTempDomainSelectionInfo.AuthInfo = objPasswordForm.AuthInfo
                                Else
                                    objTempDomainSelectionInfo.AuthInfo = String.Empty
                                    objTempDomainSelectionInfo.UserName = String.Empty
                                    objTempDomainSelectionInfo.Account = String.Empty
                                End If
                                objPasswordForm.Dispose()
                                If Not String.IsNullOrEmpty(objTempDomainSelectionInfo.AuthInfo) Then
                                    objSelectedRow = dgvConnectionManager.SelectedRows(0)
                                    rowindex = objSelectedRow.Index
                                    dgvConnectionManager.Rows(rowindex).Cells(PASSWORD_COLUMN_NAME).Value = "*******"
                                    dgvConnectionManager.Rows(rowindex).Cells(PASSWORD_COLUMN_NAME).Tag = objTempDomainSelectionInfo.AuthInfo
                                End If
                            End If
                        ElseIf objTempDomainSelectionInfo.ConnectionOption = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser Then
                            objTempDomainSelectionInfo.AuthInfo = String.Empty
                            objTempDomainSelectionInfo.UserName = String.Empty
                            objTempDomainSelectionInfo.Account = String.Empty
                        End If


                        ' The status dialog runs only when there is a password or the connection
                        ' is as the current user. Its outcome is read afterwards from
                        ' IsDomainSelectionValid.
                        If Not String.IsNullOrEmpty(objTempDomainSelectionInfo.AuthInfo) OrElse objTempDomainSelectionInfo.ConnectionOption = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser Then

                            'Custom:AL5022
                            My.Forms.DomainListStatusForm.DomainSelectionObject = objTempDomainSelectionInfo
                            My.Forms.DomainListStatusForm.ShowDialog()
                            ' Clearing the My.Forms default instance makes the next access create
                            ' a fresh status form.
                            My.Forms.DomainListStatusForm = Nothing
                            'End:AL5022

                        End If
                    End If

                    blnCancelConnection = True
                    Me.Refresh()


                    ' On a valid selection the row is marked "Connected". The form closes only
                    ' when a domain name came back; otherwise a warning is shown and the form
                    ' stays open.
                    If objTempDomainSelectionInfo.IsDomainSelectionValid Then
                        'By using the column name we can eliminate the column no changes
                        '----------------------------------------------------------
                        If dgvConnectionManager.SelectedRows.Count > 0 Then
                            objSelectedRow = dgvConnectionManager.SelectedRows(0)
                        End If

                        objSelectedRow.Cells(STATUS_COLUMN_NAME).Value = CONNECTION_STATUS_CONNECTION_SUCCESS


                        struserDomain = objTempDomainSelectionInfo.DomainName


                        If Not String.IsNullOrEmpty(Trim(struserDomain)) Then

                            blnCancelConnection = True
                            Close()


                        Else
                            MessageBox.Show("Unable to determine the domain to which the domain controller belongs.", "EVRENO", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning)
                        End If

                    End If
                ElseIf AzureADReportPanel.Visible = True Then

                    ' The Azure branch connects to the row last entered, AzureSelectedRow.
                    ' GetPasswordForProfile looks the password up by user name, and a missing
                    ' password is only logged.
                    AzureTempUserName = AzuredgvConnectionManager.Rows(AzureSelectedRow).Cells(1).Value.ToString.Trim
                    AzureTempPassword = GetPasswordForProfile(AzureTempUserName)
                    ' With Or both sides are evaluated, and in VB a Nothing string compares equal
                    ' to "", so either check alone would already catch a missing password.
                    If AzureTempPassword Is Nothing Or AzureTempPassword = "" Then

                        StartupHelpers.WriteToLog(0, "There is no password in credential manager", "Frm Connection manager", "connect", "")

                    End If

                    ' The status is set True here, so the branch below runs and marks the row
                    ' without ValidateCredentails being called in this method.
                    AzureTempConnectionStatus = True

                    If AzureTempConnectionStatus = True Then
                        Dim i As Integer
                        For i = 0 To AzuredgvConnectionManager.Rows.Count - 1
                            ' Every row is reset first, so at most one Azure row shows
                            ' "Connected". Cells(3) and Cells(STATUS_COLUMN_NAME) are the same
                            ' cell, because InitializeAzureGrid gives the fourth column that name.
                            AzuredgvConnectionManager.Rows(i).Cells(3).Value = "Not Connected"
                        Next
                        AzuredgvConnectionManager.Rows(AzureSelectedRow).Cells(3).Value = "Connected"
                        AzuredgvConnectionManager.Rows(AzureSelectedRow).Cells(STATUS_COLUMN_NAME).Style.ForeColor = Color.Green
                        ' The connected user and tenant are published to ReportFunctions and to
                        ' this form's properties before it closes, so callers can read them
                        ' afterwards.
                        ReportFunctions.AzureUserName = AzuredgvConnectionManager.Rows(AzureSelectedRow).Cells(1).Value.ToString.Trim
                        ReportFunctions.AzureTenantName = AzuredgvConnectionManager.Rows(AzureSelectedRow).Cells(0).Value.ToString.Trim
                        AzureConnectedUser = ReportFunctions.AzureUserName
                        AzureConnectedTenant = ReportFunctions.AzureTenantName
                        Me.Close()
                    Else
                        StartupHelpers.WriteToLog(0, "Connection failed to establish.", "Connection status", "Connection Manager", "")
                    End If

                End If


            Catch ex As Exception
                StartupHelpers.WriteToLog(Err.Number, Err.Description, FORM_MODULE_NAME, "cmdConnect_Click", "")
            End Try
        ElseIf cmdConnect.Text = "&OK" Then

            'Validate the SMTP server and From Address
            '-----------------------------------------------------------------------
            If ValidateInputs() Then
                ' Starts the e-mail settings process, whose ProcessStart case writes the SMTP
                ' server and From address, and then closes the form with OK.
                process.StartProcess(Me, "EVRENO Settings", Nothing)
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
            '-----------------------------------------------------------------------

        End If

    End Sub

    ''' <summary>
    ''' Checks the e-mail fields only while the selected tree node is tagged "EMailSettings".
    ''' Otherwise it returns True. The first failing check shows a 2000 ms balloon on its field and
    ''' returns False. With no selected node the Tag access throws, which is logged and treated as
    ''' invalid.
    ''' </summary>
    Private Function ValidateInputs() As Boolean

        'Validate the SMTP server and From Address
        '-----------------------------------------------------------------------
        Try

            If TvwADReportConfiguration.SelectedNode.Tag = "EMailSettings" Then
                If Trim(SMTPValue.Text) = "" Then
                    EmailSettingsPanel.Visible = True
                    ShowBaloonTooltip.Show("Enter SMTP server name.", SMTPValue, 2000)
                    Return False
                ElseIf (Trim(FromAddressValue.Text) = "") Then
                    EmailSettingsPanel.Visible = True
                    ShowBaloonTooltip.Show("Enter 'From' address.", FromAddressValue, 2000)
                    Return False
                Else
                    EmailSettingsPanel.Visible = True
                    If Not ReportFunctions.IsValidMailAddress(FromAddressValue.Text) Then
                        ShowBaloonTooltip.Show("Enter a valid From address in someone@example.com format.", FromAddressValue, 2000)
                        Return False
                    End If
                End If
            End If
            Return True
        Catch ex As Exception

            StartupHelpers.WriteToLog(FORM_MODULE_NAME, "ValidateInputs()", ex.Message, 0, "", "")
            Return False

        End Try


    End Function

    ''' <summary>
    ''' Re-syncs the toolbar buttons with whichever grid is visible each time the form is activated,
    ''' since dialogs opened from it may have changed the rows.
    ''' </summary>
    Private Sub frmConnectionManager_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        If dgvConnectionManager.Visible = True Then

            If dgvConnectionManager.RowCount = 0 Then
                ctrEnableDisableGridConnectionButtons(False)
            Else
                ctrEnableDisableGridConnectionButtons(True)
            End If
        End If

        If AzuredgvConnectionManager.Visible = True Then
            If AzuredgvConnectionManager.RowCount = 0 Then
                ctrAzureEnableDisableGridConnectionButtons(False)
            Else
                ctrAzureEnableDisableGridConnectionButtons(True)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Saves both grids when the form closes. Each table is rebuilt from its grid first, so
    ''' MainForm and the two XML files receive the edited rows. An empty directory-server grid also
    ''' drops the connection manager's last connection.
    ''' </summary>
    Private Sub frmConnectionManager_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        Try
            UpdateConnectionMGREntries()
            UpdateAzureConnectionMGREntries()

            'Once the connection manager form is closed the connection manager entries are stored in mdiEVRENO property
            My.Forms.MainForm.ConnectionMGRFromXMLtoDataTable = ConnectionMGREntries
            My.Forms.MainForm.ConnectionAzureMGRFromXMLtoDataTable = AzureConnectionMGREntries


            Dim CMGRPath As String = "ConnectionMGRSettings.XML"
            Dim AzureCMGRPath As String = "AzureConnectionMGRSettings.XML"
            'once the form is closed, write the connect information to xml
            ReportFunctions.WriteConnectionMGRSettingsToXML(Common.ApplicationSettingsPath(CMGRPath), ConnectionMGREntries)
            ReportFunctions.WriteAzureConnectionMGRSettingsToXML(Common.ApplicationSettingsPath(AzureCMGRPath), AzureConnectionMGREntries)

            If dgvConnectionManager.RowCount = 0 Then
                ReportConstants.gobjConnectionMGR.RemoveConnection(ReportConstants.gobjConnectionMGR.GetLastConnectionID)
            End If

        Catch ex As Exception

            StartupHelpers.WriteToLog(Err.Number, ex.Message, FORM_MODULE_NAME, "frmConnectionManager_FormClosed", "")

        End Try

    End Sub

    ''' <summary>
    ''' Chooses the starting panel from SelectedNode: empty or "ADReport" shows the directory-server
    ''' panel, "AzureADReport" shows the Azure panel, and any other value leaves the designer's
    ''' visibility as it is. Both grids are then filled from the tables MainForm holds.
    ''' </summary>
    Private Sub frmConnectionManager_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ToolStrip1.ImageList = ImgListTools
        cmdADDServer.ImageKey = "New Server"
        cmdEditServer.ImageKey = "Edit Server"
        cmdDeleteServer.ImageKey = "Delete Server"
        cmdServerProperties.ImageKey = "Properties"

        ToolStrip2.ImageList = ImgListTools
        cmdAzureAddServer.ImageKey = "New Server"
        cmdAzureEditServer.ImageKey = "Edit Server"
        cmdAzureDeleteServer.ImageKey = "Delete Server"


        Dim strConfigScreen As String

        If String.IsNullOrEmpty(SelectedNode) Then
            ADReportPanel.Visible = True
            ADReportPanel.BringToFront()
            AzureADReportPanel.SendToBack()
            AzureADReportPanel.Visible = False
        Else
            strConfigScreen = Trim(SelectedNode)
            If strConfigScreen = "ADReport" Then
                ADReportPanel.Visible = True
                ADReportPanel.BringToFront()
                AzureADReportPanel.SendToBack()
                AzureADReportPanel.Visible = False
            ElseIf strConfigScreen = "AzureADReport" Then
                AzureADReportPanel.Visible = True
                AzureADReportPanel.BringToFront()
                ADReportPanel.SendToBack()
                ADReportPanel.Visible = False
            End If
        End If

        TvwADReportConfiguration.Select()
        Try

            ConnectionMGREntries = My.Forms.MainForm.ConnectionMGRFromXMLtoDataTable
            LoadGridfromConnectionMGREntries(ConnectionMGREntries)

            AzureConnectionMGREntries = My.Forms.MainForm.ConnectionAzureMGRFromXMLtoDataTable
            AzureLoadGridfromConnectionMGREntries(AzureConnectionMGREntries)

        Catch ex As Exception

            StartupHelpers.WriteToLog(Err.Number, ex.Message, FORM_MODULE_NAME, "frmConnectionManager_Load", "")

        End Try

    End Sub

    Private Sub frmConnectionManager_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Dim tn As TreeNode
        Dim e2 As TreeNodeMouseClickEventArgs
        Dim x As Integer
        Dim y As Integer

        Try

            ' And binds more loosely than =, so each test reads as Control And (KeyCode = key).
            ' Ctrl+N, Ctrl+E and Ctrl+D pass the matching toolbar button as sender, because the
            ' shared handlers branch on the sender's Name.
            If e.Control And e.KeyCode = Keys.N Then
                If AzureADReportPanel.Visible Then
                    objClass.WizardMode = "Add"
                    cmdAzureServerAddorUpdateorView_Click(cmdAzureAddServer, e)
                ElseIf ADReportPanel.Visible Then
                    cmdServerAddorUpdateorView_Click(cmdADDServer, e)
                End If
            ElseIf e.Control And e.KeyCode = Keys.E Then
                If AzureADReportPanel.Visible Then
                    objClass.WizardMode = "Edit"
                    cmdAzureServerAddorUpdateorView_Click(cmdAzureEditServer, e)
                ElseIf ADReportPanel.Visible Then
                    If cmdEditServer.Enabled Then
                        cmdServerAddorUpdateorView_Click(cmdEditServer, e)
                    End If
                End If
            ElseIf e.Control And e.KeyCode = Keys.D Then
                If AzureADReportPanel.Visible Then
                    cmdAzureServerAddorUpdateorView_Click(cmdAzureDeleteServer, e)
                ElseIf ADReportPanel.Visible Then
                    cmdServerAddorUpdateorView_Click(cmdDeleteServer, e)
                End If
            ElseIf e.Control And e.KeyCode = Keys.R Then
                If cmdServerProperties.Enabled Then
                    cmdServerAddorUpdateorView_Click(cmdServerProperties, e)
                End If
            ElseIf e.KeyCode = Keys.Enter Then

                If dgvConnectionManager.Focused = True Then
                    cmdConnect_Click(sender, e)
                ElseIf TvwADReportConfiguration.Focused = True Then
                    tn = Me.TvwADReportConfiguration.SelectedNode

                    x = tn.Bounds.X
                    y = tn.Bounds.Y
                    ' Builds a left-click event at the node's own bounds, so Enter on the tree
                    ' reuses the same panel-switching logic as a mouse click.
                    e2 = New TreeNodeMouseClickEventArgs(tn, System.Windows.Forms.MouseButtons.Left, 1, x, y)

                    TvwADReportConfiguration_NodeMouseClick(tn, e2)
                    tn = Nothing
                    e2 = Nothing

                End If

            End If

        Catch ex As Exception

            StartupHelpers.WriteToLog(Err.Number, ex.Message, FORM_MODULE_NAME, "frmConnectionManager_KeyDown", "")

        End Try

    End Sub

    ''' <summary>
    ''' Writes one directory-server entry into the grid. In add mode, a server name that already
    ''' exists, ignoring case, asks whether to overwrite: Yes reuses that row and No leaves the grid
    ''' unchanged. In edit mode the selected row is overwritten. When no row was chosen in either
    ''' mode, a row is appended. The table is not updated here; it is rebuilt from the grid when the
    ''' form closes.
    ''' </summary>
    Private Sub AddOrUpdateGrid(ByVal Server As String, ByVal domain As String, ByVal UserName As String, ByVal strPassword As String, ByVal Options As String, ByVal ConnectAs As Boolean, ByVal blsaveasprofile As Boolean, ByVal connect As String, ByVal addmode As Boolean)

        Dim SelectedRow As DataGridViewRow
        Dim objConnectionManagerInfo As New DomainSelectionInfo
        Dim i As Integer
        i = 0

        SelectedRow = Nothing

        Dim rowindex As Integer = -1
        Try

            If addmode = True Then

                If Not dgvConnectionManager.RowCount = 0 Then
                    For i = 0 To dgvConnectionManager.RowCount - 1

                        If (dgvConnectionManager.Rows(i).Cells(SERVER_COLUMN_NAME).Value.ToString.ToLower = Server.ToLower) Then
                            Dim myCon As DialogResult
                            myCon = MessageBox.Show("Server already exists. Do you want to update the server information and reconnect?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
                            If (myCon = DialogResult.Yes) Then
                                rowindex = i
                            ElseIf (myCon = DialogResult.No) Then

                                Exit Sub

                            End If
                        End If

                    Next

                End If
            Else
                If dgvConnectionManager.SelectedRows.Count > 0 Then
                    SelectedRow = dgvConnectionManager.SelectedRows(0)
                    rowindex = SelectedRow.Index
                End If

            End If

            If rowindex = -1 Then
                dgvConnectionManager.RowCount = dgvConnectionManager.RowCount + 1
                rowindex = dgvConnectionManager.RowCount - 1
            End If

            With dgvConnectionManager.Rows(rowindex)

                .Cells(OPTIONS_COLUMN_NAME).Value = Options
                .Cells(CONNECT_COLUMN_NAME).Value = ConnectAs
                .Cells(SAVE_COLUMN_NAME).Value = blsaveasprofile
                .Cells(SERVER_COLUMN_NAME).Value = Server
                .Cells(DOMAIN_COLUMN_NAME).Value = domain
                ' ConnectAs means connecting as the current user. An empty user becomes
                ' USERDOMAIN\USERNAME with an empty password, and the password cell shows nothing.
                ' Otherwise the cell shows "*******" and the real password goes into its Tag.
                If ConnectAs Then
                    If String.IsNullOrEmpty(UserName) Then
                        UserName = Environ("USERDOMAIN") & "\" & Environ("USERNAME")
                        strPassword = String.Empty
                    End If
                    .Cells(PASSWORD_COLUMN_NAME).Value = String.Empty
                    .Cells(PASSWORD_COLUMN_NAME).Tag = strPassword
                Else
                    .Cells(PASSWORD_COLUMN_NAME).Value = "*******"
                    .Cells(PASSWORD_COLUMN_NAME).Tag = strPassword
                End If
                .Cells(USER_COLUMN_NAME).Value = UserName
                .Cells(STATUS_COLUMN_NAME).Value = connect

            End With

            ' Reselecting and recoloring after the write gives the new or changed row the correct
            ' status color and a selection.
            SelectLastConnectedDCinDGV()
            If dgvConnectionManager.RowCount = 0 Then
                ctrEnableDisableGridConnectionButtons(False)
            Else
                ctrEnableDisableGridConnectionButtons(True)
            End If

        Catch ex As Exception

            StartupHelpers.WriteToLog(Err.Number, Err.Description, FORM_MODULE_NAME, "AddOrUpdateGrid", "")

        End Try

    End Sub

    ''' <summary>
    ''' Fills the directory-server grid from the table, creating the columns on first use and
    ''' copying each value by column name. A non-empty password is shown as "*******" and kept in
    ''' the cell's Tag, so UpdateConnectionMGREntries can write it back. An empty table simply gives
    ''' an empty grid.
    ''' </summary>
    Private Sub LoadGridfromConnectionMGREntries(ByVal ConnectionMGREntrieTable As DataTable)

        Dim i As Integer

        Try
            If dgvConnectionManager.ColumnCount = 0 Then InitializeGrid()

            dgvConnectionManager.RowCount = ConnectionMGREntrieTable.Rows.Count

            For i = 0 To ConnectionMGREntrieTable.Rows.Count - 1

                dgvConnectionManager.Rows(i).Cells(SERVER_COLUMN_NAME).Value = ConnectionMGREntrieTable.Rows(i).Item(SERVER_COLUMN_NAME)
                dgvConnectionManager.Rows(i).Cells(DOMAIN_COLUMN_NAME).Value = ConnectionMGREntrieTable.Rows(i).Item(DOMAIN_COLUMN_NAME)
                dgvConnectionManager.Rows(i).Cells(USER_COLUMN_NAME).Value = ConnectionMGREntrieTable.Rows(i).Item(USER_COLUMN_NAME)
                dgvConnectionManager.Rows(i).Cells(OPTIONS_COLUMN_NAME).Value = ConnectionMGREntrieTable.Rows(i).Item(OPTIONS_COLUMN_NAME)
                dgvConnectionManager.Rows(i).Cells(CONNECT_COLUMN_NAME).Value = ConnectionMGREntrieTable.Rows(i).Item(CONNECT_COLUMN_NAME)
                dgvConnectionManager.Rows(i).Cells(SAVE_COLUMN_NAME).Value = ConnectionMGREntrieTable.Rows(i).Item(SAVE_COLUMN_NAME)
                If String.IsNullOrEmpty(ConnectionMGREntrieTable.Rows(i).Item(PASSWORD_COLUMN_NAME)) Then
                    dgvConnectionManager.Rows(i).Cells(PASSWORD_COLUMN_NAME).Value = ""
                Else
                    dgvConnectionManager.Rows(i).Cells(PASSWORD_COLUMN_NAME).Value = "*******"
                End If
                dgvConnectionManager.Rows(i).Cells(PASSWORD_COLUMN_NAME).Tag = ConnectionMGREntrieTable.Rows(i).Item(PASSWORD_COLUMN_NAME)
                dgvConnectionManager.Rows(i).Cells(STATUS_COLUMN_NAME).Value = ConnectionMGREntrieTable.Rows(i).Item(STATUS_COLUMN_NAME)

                If String.Compare(dgvConnectionManager.Rows(i).Cells(STATUS_COLUMN_NAME).Value, CONNECTION_STATUS_CONNECTION_SUCCESS) = 0 Then
                    dgvConnectionManager.Rows(i).Cells(STATUS_COLUMN_NAME).Style.ForeColor = Color.Green
                Else
                    dgvConnectionManager.Rows(i).Cells(STATUS_COLUMN_NAME).Style.ForeColor = Color.Red
                End If

            Next

            SelectLastConnectedDCinDGV()

        Catch ex As Exception

            StartupHelpers.WriteToLog(Err.Number, Err.Description, FORM_MODULE_NAME, "LoadGridfromConnectionMGREntries", "")

        End Try

    End Sub

    ''' <summary>
    ''' Fills the Azure grid from the table by column position 0 to 3, in the order
    ''' InitializeAzureGrid creates, and colors each status cell the same way as the other grid.
    ''' </summary>
    Private Sub AzureLoadGridfromConnectionMGREntries(ByVal ConnectionMGREntrieTable As DataTable)

        Dim i As Integer

        Try
            If AzuredgvConnectionManager.ColumnCount = 0 Then InitializeAzureGrid()

            AzuredgvConnectionManager.RowCount = ConnectionMGREntrieTable.Rows.Count

            For i = 0 To ConnectionMGREntrieTable.Rows.Count - 1

                AzuredgvConnectionManager.Rows(i).Cells(0).Value = ConnectionMGREntrieTable.Rows(i).Item(0)
                AzuredgvConnectionManager.Rows(i).Cells(1).Value = ConnectionMGREntrieTable.Rows(i).Item(1)
                AzuredgvConnectionManager.Rows(i).Cells(2).Value = ConnectionMGREntrieTable.Rows(i).Item(2)
                AzuredgvConnectionManager.Rows(i).Cells(3).Value = ConnectionMGREntrieTable.Rows(i).Item(3)


                If String.Compare(AzuredgvConnectionManager.Rows(i).Cells(3).Value, CONNECTION_STATUS_CONNECTION_SUCCESS) = 0 Then
                    AzuredgvConnectionManager.Rows(i).Cells(3).Style.ForeColor = Color.Green
                Else
                    AzuredgvConnectionManager.Rows(i).Cells(3).Style.ForeColor = Color.Red
                End If
            Next

        Catch ex As Exception

            StartupHelpers.WriteToLog(Err.Number, Err.Description, FORM_MODULE_NAME, "LoadGridfromConnectionMGREntries", "")

        End Try

    End Sub

    ''' <summary>
    ''' Creates the Azure grid's four columns in the positional order that the load and update code
    ''' both rely on. The status column gets STATUS_COLUMN_NAME, so code can reach it by name as
    ''' well.
    ''' </summary>
    Private Sub InitializeAzureGrid()

        Try

            With AzuredgvConnectionManager

                .Columns.Add("Tenant Name", "Tenant Name")
                .Columns.Add(USER_COLUMN_NAME, USER_COLUMN_NAME)
                .Columns.Add("Description", "Description")
                .Columns.Add(STATUS_COLUMN_NAME, STATUS_COLUMN_NAME)

                Dim i As Integer

                For i = 0 To AzuredgvConnectionManager.ColumnCount - 1
                    .Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                Next
                .Columns(AzuredgvConnectionManager.ColumnCount - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.TopLeft

            End With

        Catch ex As Exception

            StartupHelpers.WriteToLog(Err.Number, ex.Message, FORM_MODULE_NAME, "InitializeGrid()", "")

        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds ConnectionMGREntries from the directory-server grid, reading each column by name.
    ''' The password comes from the cell's Tag rather than its masked Value, so the table keeps the
    ''' real value for saving.
    ''' </summary>
    Public Sub UpdateConnectionMGREntries()

        Dim tblConnectionMGREntrieTable As New DataTable("ConnectionMGRSettingsTable")
        Dim tblRowConnectionMGREntrie As DataRow
        Dim i As Integer
        i = 0

        Try

            ReportFunctions.SetReportHeader("ConnectionMGR Settings", tblConnectionMGREntrieTable)

            For i = 0 To dgvConnectionManager.RowCount - 1

                tblRowConnectionMGREntrie = tblConnectionMGREntrieTable.NewRow

                tblRowConnectionMGREntrie.Item(SERVER_COLUMN_NAME) = dgvConnectionManager.Rows(i).Cells(SERVER_COLUMN_NAME).Value
                tblRowConnectionMGREntrie.Item(DOMAIN_COLUMN_NAME) = dgvConnectionManager.Rows(i).Cells(DOMAIN_COLUMN_NAME).Value
                tblRowConnectionMGREntrie.Item(USER_COLUMN_NAME) = dgvConnectionManager.Rows(i).Cells(USER_COLUMN_NAME).Value
                tblRowConnectionMGREntrie.Item(OPTIONS_COLUMN_NAME) = dgvConnectionManager.Rows(i).Cells(OPTIONS_COLUMN_NAME).Value
                tblRowConnectionMGREntrie.Item(CONNECT_COLUMN_NAME) = dgvConnectionManager.Rows(i).Cells(CONNECT_COLUMN_NAME).Value
                tblRowConnectionMGREntrie.Item(SAVE_COLUMN_NAME) = dgvConnectionManager.Rows(i).Cells(SAVE_COLUMN_NAME).Value
                tblRowConnectionMGREntrie.Item(PASSWORD_COLUMN_NAME) = dgvConnectionManager.Rows(i).Cells(PASSWORD_COLUMN_NAME).Tag
                tblRowConnectionMGREntrie.Item(STATUS_COLUMN_NAME) = dgvConnectionManager.Rows(i).Cells(STATUS_COLUMN_NAME).Value
                tblConnectionMGREntrieTable.Rows.Add(tblRowConnectionMGREntrie)

            Next

            ConnectionMGREntries = tblConnectionMGREntrieTable
            If dgvConnectionManager.RowCount = 0 Then
                ctrEnableDisableGridConnectionButtons(False)
            Else
                ctrEnableDisableGridConnectionButtons(True)
            End If


        Catch ex As Exception

            StartupHelpers.WriteToLog(Err.Number, Err.Description, FORM_MODULE_NAME, "UpdateConnectionMGREntries", "")
        End Try
    End Sub

    ''' <summary>
    ''' Shared handler for the directory-server toolbar, branching on the sender's Name. Add and
    ''' Edit open DomainSelectionForm, with Edit prefilled from the selected row, and write the
    ''' result through AddOrUpdateGrid unless the dialog was canceled. Properties shows the selected
    ''' entry read-only through ConnectionPropertiesForm. Delete confirms, drops the matching last
    ''' connection and removes the row.
    ''' </summary>
    Private Sub cmdServerAddorUpdateorView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdADDServer.Click, cmdEditServer.Click, cmdServerProperties.Click, cmdDeleteServer.Click

        Dim objSender As ToolStripButton

        objSender = CType(sender, ToolStripButton)

        Dim objSelectedRow As DataGridViewRow
        Dim Rowindex As Integer
        Dim objDomainSelectionInfo As New DomainSelectionInfo
        Dim objResponse As System.Windows.Forms.DialogResult

        Try
            Dim strNodeName As String

            strNodeName = objSender.Name

            If strNodeName = cmdADDServer.Name OrElse strNodeName = cmdEditServer.Name Then

                If (objSender.Name = cmdADDServer.Name) Then
                    IsConnectorMode = True
                ElseIf (objSender.Name = cmdEditServer.Name) Then
                    IsConnectorMode = False
                    GetSelectedobjectInDomainSelectionInfo(objDomainSelectionInfo)
                End If

                Dim objDCSelection As New DomainSelectionForm()
                objDCSelection.ConnectionMGRSelectOption = IsConnectorMode
                objDomainSelectionInfo.MonikerType = ReportConstants.MonikerType2.MonikerTypeLDAP
                objDCSelection.DomainSelectionObject = objDomainSelectionInfo

                objDCSelection.ShowDialog()
                objDCSelection.Dispose()
                ' Clears the My.Forms default instance as well, so a later use of
                ' DomainSelectionForm starts fresh.
                My.Forms.DomainSelectionForm = Nothing
                If Not objDomainSelectionInfo.IsDialogCanceled Then
                    AddOrUpdateGrid(objDomainSelectionInfo.DCName, objDomainSelectionInfo.DomainName, objDomainSelectionInfo.UserName, objDomainSelectionInfo.AuthInfo, objDomainSelectionInfo.DCInputOption, objDomainSelectionInfo.ConnectAs, objDomainSelectionInfo.SaveAs, objDomainSelectionInfo.ConnectionStatus, IsConnectorMode)
                End If

            ElseIf strNodeName = cmdServerProperties.Name Then

                Dim objEntryProperties As New ConnectionPropertiesForm
                GetSelectedobjectInDomainSelectionInfo(objDomainSelectionInfo)
                objEntryProperties.DomainSelectionObject = objDomainSelectionInfo
                objEntryProperties.ShowDialog()
                objEntryProperties.Dispose()

            ElseIf strNodeName = cmdDeleteServer.Name Then

                If dgvConnectionManager.SelectedRows.Count > 0 Then
                    objSelectedRow = dgvConnectionManager.SelectedRows(0)
                Else
                    Exit Sub
                End If

                objResponse = MessageBox.Show("Do you want to delete selected DC from the list?", "EVRENO", MessageBoxButtons.YesNo, MessageBoxIcon.Information)

                If objResponse = DialogResult.Yes Then

                    If ReportConstants.gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, ReportConstants.gobjConnectionMGR.GetLastConnectionID()) = objSelectedRow.Cells(SERVER_COLUMN_NAME).Value Then
                        ReportConstants.gobjConnectionMGR.RemoveConnection(ReportConstants.gobjConnectionMGR.GetLastConnectionID())
                    End If

                    Rowindex = objSelectedRow.Index
                    ' Removing the row raises RowsRemoved, which updates the buttons. The reselect
                    ' that follows gives the remaining rows a selection.
                    dgvConnectionManager.Rows.Remove(objSelectedRow)
                    SelectLastConnectedDCinDGV()

                End If


            End If


        Catch ex As Exception

            StartupHelpers.WriteToLog(Err.Number, ex.Message, FORM_MODULE_NAME, "cmdServerAddorUpdateorView_Click", "")


        End Try

    End Sub

    ''' <summary>
    ''' Copies the selected row into the given DomainSelectionInfo. It is a reference type, so the
    ''' caller sees the changes even though it is passed ByVal. A password stored for the user name
    ''' takes priority over the one in the row's Tag, and a DBNull Tag becomes an empty password.
    ''' With no selection the object is left untouched.
    ''' </summary>
    Private Sub GetSelectedobjectInDomainSelectionInfo(ByVal objDCinfo As DomainSelectionInfo)

        Dim objSelectedRow As DataGridViewRow
        Dim blnSaveasprofile, blnConnectAsInfo As Boolean
        Dim strDomainName, strDomainControllerName, strUserName, strPassword, strConnect As String
        strDomainName = String.Empty
        strDomainControllerName = String.Empty
        strUserName = String.Empty
        strPassword = String.Empty
        strConnect = String.Empty

        Dim intDCInputOption As Integer = 0
        blnConnectAsInfo = False
        blnSaveasprofile = False

        Dim objDomainControllerSelection As ReportPropertyStore = Nothing
        Try

            If dgvConnectionManager.SelectedRows.Count > 0 Then
                objSelectedRow = dgvConnectionManager.SelectedRows(0)
            Else
                Exit Sub
            End If
            objDCinfo.MonikerType = ReportConstants.MonikerType2.MonikerTypeLDAP

            strDomainName = CType(objSelectedRow.Cells(DOMAIN_COLUMN_NAME).Value, String)
            strDomainControllerName = CType(objSelectedRow.Cells(SERVER_COLUMN_NAME).Value, String)
            strUserName = CType(objSelectedRow.Cells(USER_COLUMN_NAME).Value, String)

            Dim strExistingPassword As String = GetPasswordForProfile(strUserName)
            If String.IsNullOrEmpty(strExistingPassword) Then
                strPassword = String.Empty
                If Not IsDBNull(objSelectedRow.Cells(PASSWORD_COLUMN_NAME).Tag) Then
                    strPassword = CType(objSelectedRow.Cells(PASSWORD_COLUMN_NAME).Tag, String)
                Else
                    strPassword = String.Empty
                End If
            Else
                strPassword = strExistingPassword
            End If

            intDCInputOption = CType(objSelectedRow.Cells(OPTIONS_COLUMN_NAME).Value, Integer)
            blnSaveasprofile = CType(objSelectedRow.Cells(SAVE_COLUMN_NAME).Value, Boolean)
            blnConnectAsInfo = CType(objSelectedRow.Cells(CONNECT_COLUMN_NAME).Value, Boolean)
            strConnect = CType(objSelectedRow.Cells(STATUS_COLUMN_NAME).Value, String)

            With objDCinfo

                .SelectedDomainName = strDomainName
                .SelectedHostName = strDomainControllerName

                .DCName = strDomainControllerName
                .DomainName = strDomainName
                .UserName = strUserName
                .AuthInfo = strPassword
                .DCInputOption = CType(intDCInputOption, DomainSelectionInfo.DcNameInputOption)
                .ConnectAs = blnConnectAsInfo
                .ConnectionStatus = strConnect
                .SaveAs = blnSaveasprofile

            End With

        Catch ex As Exception
            StartupHelpers.WriteToLog(Err.Number, ex.Message, FORM_MODULE_NAME, "GetSelectedobjectInDomainSelectionInfo", "")
        End Try

    End Sub
    ''' <summary>
    ''' Creates the directory-server columns. Options, ConnectAs and SavedProfile are hidden but
    ''' still carry their values through load, edit and save. Only the status column sizes to all
    ''' cells; the rest size to the displayed cells.
    ''' </summary>
    Private Sub InitializeGrid()

        Try
            With dgvConnectionManager

                .Columns.Add(OPTIONS_COLUMN_NAME, OPTIONS_COLUMN_NAME)
                .Columns.Add(CONNECT_COLUMN_NAME, CONNECT_COLUMN_NAME)
                .Columns.Add(SAVE_COLUMN_NAME, SAVE_COLUMN_NAME)
                .Columns.Add(SERVER_COLUMN_NAME, SERVER_COLUMN_NAME)
                .Columns.Add(DOMAIN_COLUMN_NAME, DOMAIN_COLUMN_NAME)
                .Columns.Add(USER_COLUMN_NAME, USER_COLUMN_NAME)
                .Columns.Add(PASSWORD_COLUMN_NAME, PASSWORD_COLUMN_NAME)
                .Columns.Add(STATUS_COLUMN_NAME, STATUS_COLUMN_NAME)

                Dim i As Integer

                For i = 0 To dgvConnectionManager.ColumnCount - 1
                    .Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                Next
                .Columns(dgvConnectionManager.ColumnCount - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.TopLeft
                .Columns(OPTIONS_COLUMN_NAME).Visible = False
                .Columns(CONNECT_COLUMN_NAME).Visible = False
                .Columns(SAVE_COLUMN_NAME).Visible = False

            End With

        Catch ex As Exception

            StartupHelpers.WriteToLog(Err.Number, ex.Message, FORM_MODULE_NAME, "InitializeGrid()", "")

        End Try

    End Sub

    ''' <summary>
    ''' A double-click on a row connects to it. RowIndex -1 is the column header, which is ignored.
    ''' </summary>
    Private Sub dgvConnectionManager_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvConnectionManager.CellDoubleClick

        If dgvConnectionManager.SelectedRows.Count <= 0 Then Exit Sub

        If e.RowIndex = -1 Then Exit Sub
        cmdConnect_Click(sender, e)

    End Sub

    ''' <summary>
    ''' The Delete key goes through the same confirmation path as the toolbar Delete button.
    ''' </summary>
    Private Sub dgvConnectionManager_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgvConnectionManager.KeyDown

        If (e.KeyCode = Keys.Delete) Then
            cmdServerAddorUpdateorView_Click(cmdDeleteServer, e)
        End If

    End Sub

    ''' <summary>
    ''' Keeps the buttons in step with the row count after any removal, including removal of the
    ''' last row.
    ''' </summary>
    Private Sub dgvConnectionManager_RowsRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs) Handles dgvConnectionManager.RowsRemoved

        If dgvConnectionManager.RowCount = 0 Then
            ctrEnableDisableGridConnectionButtons(False)
        Else
            ctrEnableDisableGridConnectionButtons(True)
        End If

    End Sub

    ''' <summary>
    ''' Switches the right-hand panel by the clicked node's Tag and sets cmdConnect's text, which
    ''' decides what cmdConnect_Click does. Nodes without a Tag leave everything as it is. The
    ''' e-mail node loads the saved SMTP settings, and the profile node starts "Load Profiles" on
    ''' process.
    ''' </summary>
    Private Sub TvwADReportConfiguration_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TvwADReportConfiguration.NodeMouseClick

        TvwADReportConfiguration.SelectedNode = e.Node
        Dim strFromAddress As String
        Dim strSMTPServer As String

        Try
            Dim strNodeTag As String

            If Not TvwADReportConfiguration.SelectedNode.Tag Is Nothing Then

                ADReportPanel.Visible = False
                AzureADReportPanel.Visible = False
                EmailSettingsPanel.Visible = False
                ManagePasswordPanel.Visible = False

                strNodeTag = Trim(CStr(TvwADReportConfiguration.SelectedNode.Tag))

                If strNodeTag = "ADReport" Then

                    lblDescription.Text = "Use this Configuration Settings to manage Directory Servers through EVRENO. Click Add to add a new Directory Server. Select a Directory Server in the list to Edit/Delete/Verify connection and connect to the Directory Server."
                    ADReportPanel.Visible = True
                    If Not dgvConnectionManager Is Nothing Then
                        If dgvConnectionManager.Rows.Count > 0 Then
                            cmdConnect.Enabled = True
                        Else
                            cmdConnect.Enabled = False
                        End If
                    Else
                        cmdConnect.Enabled = False
                    End If
                    cmdConnect.Text = "&Connect"

                ElseIf strNodeTag = "AzureADReport" Then

                    lblDescription.Text = "Use this Configuration Settings to manage Azure AD through EVRENO. Click Add to add a new Azure AD Tenant. Select an Azure AD Tenant in the list to Edit/Delete connection and connect to Azure AD."
                    AzureADReportPanel.Visible = True
                    If Not AzuredgvConnectionManager Is Nothing Then
                        If AzuredgvConnectionManager.Rows.Count > 0 Then
                            cmdConnect.Enabled = True
                        Else
                            ' With an empty Azure grid, Edit and Delete are disabled together with
                            ' Connect.
                            ctrAzureEnableDisableGridConnectionButtons(False)
                            cmdConnect.Enabled = False
                        End If
                    Else
                        cmdConnect.Enabled = False
                    End If
                    cmdConnect.Text = "&Connect"

                ElseIf strNodeTag = "EMailSettings" Then

                    strSMTPServer = ""
                    strFromAddress = ""
                    EmailSettingsPanel.Visible = True
                    lblDescription.Text = "Specify the SMTP Server name and Sender (From) e-mail address to send the generated reports to users through e-mail."
                    cmdConnect.Text = "&OK"
                    ' The fields are filled only when reading ServerSettings.XML succeeds.
                    ' Otherwise they keep their previous text.
                    If ReportFunctions.GetSMTPServerSettingsFromXML(Common.ApplicationSettingsPath("ServerSettings.XML"), strSMTPServer, strFromAddress) Then
                        FromAddressValue.Text = strFromAddress
                        SMTPValue.Text = strSMTPServer
                    End If

                ElseIf strNodeTag = "ProfileManager" Then

                    ManagePasswordPanel.Visible = True
                    lblDescription.Text = "EVRENO can store user credential information as user profiles Directory Servers using Windows Stored User Names and Passwords applet. To add a user profile, click Add. To delete a user profile, click Remove."
                    cmdConnect.Text = "&OK"
                    Try
                        Me.Refresh()
                        process.StartProcess(Me, "Load Profiles", Nothing)
                        Me.Invalidate()
                    Catch exLoad As Exception
                        StartupHelpers.WriteToLog("frmConnectionManager", "ProfileManagerDialog - Load Profiles", exLoad.Message, 0, "", "")
                    End Try

                End If
            End If

        Catch ex As Exception

            StartupHelpers.WriteToLog(0, ex.Message, FORM_MODULE_NAME, "TvwADReportConfiguration", "")

        End Try

    End Sub
End Class
End Namespace
