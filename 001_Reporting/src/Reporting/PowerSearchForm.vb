' Collects a power search definition through a multi-step wizard and stores it as rows in the
' settings file through late-bound connection and recordset objects. OnLoad copies any passed-in
' connection details into the shared settings object and gives that object to a navigator, which
' hosts the pages in pnlContainer. The Next, Back and Finish buttons forward to the navigator, and
' its ViewActivated event refreshes the step title and button states. On Finish,
' ReadWizardSettings copies the settings object into private fields, and those fields are then
' written in either create mode or edit mode. CloseReason on the settings object records how the
' form closed: 1 for a confirmed cancel and -1 for a finish that counted as saved.
Imports System.IO
Imports System.Collections.ObjectModel

Namespace Reporting
''' <summary>
''' Wizard host form. It owns one PowerSearchSettings object that the navigator's pages fill in, and
''' on Finish it copies those values into fields and writes them to four tables in
''' EVRENOSettings.src. The caller keeps its own reference to the settings object, because FormClosed
''' clears this form's copy.
''' </summary>
Friend Class PowerSearchForm
    ''' <summary>
    ''' Prompt shown by ShowCancelConfirmation; Cancel closes the form only when the user answers
    ''' Yes.
    ''' </summary>
    Private strMessage As String = "Do you want to close Power Search Wizard ?"

    ''' <summary>
    ''' Raised only from the non-create branch of Finish, after CheckReportName has rewritten every
    ''' row for the name; it passes the report name and the settings file path.
    ''' </summary>
    Public Event OnCustomReportSave As ReportSaveHandler
    ''' <summary>
    ''' Copied into the settings object in OnLoad only when IsPreviousConnectionPresent is true; at
    ''' Finish it is read back from the settings and written to the DCInputOption column.
    ''' </summary>
    Public Property DCInputOPtion() As Short
        Get
            Return shtDCInputOption
        End Get
        Set(ByVal value As Short)
            shtDCInputOption = value
        End Set
    End Property
    Private shtDCInputOption As Short
    ''' <summary>
    ''' Assigning ModeEdit also sets IsEdit, and later assigning another mode does not clear it.
    ''' OnLoad passes IsEdit to the settings object and uses it to add the report name to the window
    ''' title.
    ''' </summary>
    Public Property WizardMode() As EVRENOManager60.Support.Common.WizardEditModeEnum
        Get
            Return WizardEditMode
        End Get
        Set(ByVal value As EVRENOManager60.Support.Common.WizardEditModeEnum)
            WizardEditMode = value
            If (WizardEditMode = EVRENOManager60.Support.Common.WizardEditModeEnum.ModeEdit) Then
                IsEdit = True
            End If
        End Set
    End Property
    Private WizardEditMode As EVRENOManager60.Support.Common.WizardEditModeEnum
    ''' <summary>
    ''' Replaces the settings object given to the constructor. It must be assigned before the form
    ''' loads, because OnLoad dereferences it at once.
    ''' </summary>
    Public WriteOnly Property WizardSettings() As EVRENOManager60.Support.PowerSearchSettings
        Set(ByVal value As EVRENOManager60.Support.PowerSearchSettings)
            _cleanupSettings = value
        End Set
    End Property
    ''' <summary>
    ''' The same instance is filled by the navigator's pages, read by ReadWizardSettings and marked
    ''' with CloseReason. Form_Unload sets it to Nothing, so nothing running after close can use it.
    ''' </summary>
    Public _cleanupSettings As EVRENOManager60.Support.PowerSearchSettings

    ''' <summary>
    ''' This id is passed to the shared connection manager's RemoveConnection when the form closes.
    ''' </summary>
    Public Property CurrentConnectionObjectID() As String
        Get
            Return strConnectionObjectID
        End Get
        Set(ByVal value As String)
            strConnectionObjectID = value
        End Set
    End Property
    Private strConnectionObjectID As String

    ''' <summary>
    ''' This value and the user name, password and domain below reach the settings object only when
    ''' IsPreviousConnectionPresent is true. ReadWizardSettings overwrites all of them from the
    ''' settings at Finish, so values the pages changed are the ones saved.
    ''' </summary>
    Public Property CurrentHostName() As String
        Get
            Return strDCName
        End Get
        Set(ByVal value As String)
            strDCName = value
        End Set
    End Property
    Public Property CurrentDomainName() As String
        Get
            Return strDomainName
        End Get
        Set(ByVal value As String)
            strDomainName = value
        End Set
    End Property
    ''' <summary>
    ''' At Finish a non-empty user name becomes the Created By value of the main row; otherwise the
    ''' current Windows user name is used.
    ''' </summary>
    Public Property UserName() As String
        Get
            Return strUserName
        End Get
        Set(ByVal value As String)
            strUserName = value
        End Set
    End Property
    Public Property Password() As String
        Get
            Return strPassword
        End Get
        Set(ByVal value As String)
            strPassword = value
        End Set
    End Property
    ''' <summary>
    ''' Gates the copy of host, domain, credentials and DC option into the settings object in
    ''' OnLoad.
    ''' </summary>
    Public Property IsPreviousConnectionPresent() As Boolean
        Get
            Return IsPrevConnectionPresent
        End Get
        Set(ByVal value As Boolean)
            IsPrevConnectionPresent = value
        End Set
    End Property
    Public Property ReportDBName() As String
        Get
            Return strReportDBName
        End Get
        Set(ByVal value As String)
            strReportDBName = value
        End Set
    End Property
    ''' <summary>
    ''' Used only to build the window title when the form loads in edit mode.
    ''' </summary>
    Public WriteOnly Property ReportNameoForEditMode() As String
        Set(ByVal value As String)
            PowersearchNameForEditMode = value
        End Set
    End Property

    ''' <summary>
    ''' Created in OnLoad. Because the field is WithEvents, the ViewActivated handler attaches as
    ''' soon as the field is assigned.
    ''' </summary>
    Friend WithEvents Navigator As Pelvera.Windows.Application.UI.NavigatorBase

    ''' <summary>
    ''' Set after the first activation so that OnActivated skips the base call on every later
    ''' activation.
    ''' </summary>
    Private firstActivated As Boolean
    Private strCurrentConnectionObjectID As String
    Private IsPrevConnectionPresent As Boolean
    Dim strDCName As String
    Dim strDomainName As String
    Dim strUserName As String
    Dim strPassword As String
    Dim strReportDBName As String
    Private PowersearchNameForEditMode As String

    ''' <summary>
    ''' Taken from the settings' IsSave flag. In create mode nothing is written to the database
    ''' while this is False.
    ''' </summary>
    Private IsForActiveDirectory As Boolean = False
    ' Our Resource Strings 
    Private ResourceStrings() As String = {"User", "OrganizationalUnit", "Group", _
    "Contact", "Computer"}
    Private strSearchScope As String
    Private strPowerSearchname As String
    Private strPowerSearchDescription As String = Nothing
    Private ObjectsToFind As List(Of String)
    Private strSearchType As String
    ''' <summary>
    ''' Nothing means SavePowerSearchOtherDetails skips the container rows and counts them as saved.
    ''' </summary>
    Private ContainerInfo As Collection(Of EVRENOManager60.Support.ContainerInfo) = Nothing
    Private strPermType As String = Nothing
    ''' <summary>
    ''' Nothing is stored as an empty Ace Type string in the main row.
    ''' </summary>
    Private SelectedAceTypeInfo As List(Of String) = Nothing
    Private PermissionAssignmentType As Int16 = 0
    Private DicPermissionInfo As List(Of EVRENOManager60.Support.CategorizedPermissionClass)
    Private FieldsList As String
    ''' <summary>
    ''' Keyed by account SID. Nothing skips the account rows and counts them as saved.
    ''' </summary>
    Private AccountsInfo As Dictionary(Of String, EVRENOManager60.Support.ContainerInfo) = Nothing
    Private IsEdit As Boolean
    Private IsShowSpecific As Boolean
    Private IsDelegaion As Boolean
    Private IsExactPermission As Boolean
    Private IsIncludeSID As Boolean
    Private strPermissionclass As String
    Private AccountTypeSelection As EVRENOManager60.Support.Common.AccountsSelectionEnum
    Private AccountStatusFilters As Integer
    Private IsIncludeGroupMemberShip As Boolean
    Private IsBuiltIn As Boolean
    Private InactiveDuration As Integer
    ''' <summary>
    ''' This and InactiveDuration are written only when the account selection is not AllAccounts.
    ''' </summary>
    Private DurationUnit As EVRENOManager60.Support.Common.DurationEnum

    Private strModuleName As String = "frmPowerSearch"

    ''' <summary>
    ''' The connection fields are copied before the navigator is built, so the first page already
    ''' sees them. MyBase.OnLoad runs in Finally, so the Load event fires even when setup threw; the
    ''' exception is only logged.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Try
            If IsPrevConnectionPresent Then
                _cleanupSettings.IsPreviousConnectionPresent = True
                _cleanupSettings.strUserName = strUserName
                _cleanupSettings.strPassWord = strPassword
                _cleanupSettings.strDCName = strDCName
                _cleanupSettings.strDomainName = strDomainName
                _cleanupSettings.DCInputOption = shtDCInputOption
            End If
            _cleanupSettings.IsEditMode = IsEdit
            If IsEdit = True Then
                Me.Text = "Power Search Wizard" + " - [" + PowersearchNameForEditMode + "]"
            End If

            ' The navigator receives this form's settings instance and the panel in which it
            ' places each page view.
            Navigator = New EVRENO.Wizards.Navigators.PowerSearchNavigator(_cleanupSettings, pnlContainer)

            ' Starts the navigation, and with it the ViewActivated events that set the title and
            ' button states.
            Me.Navigator.StartNavigation()
        Catch ex As Exception
            StartupHelpers.WriteToLog(strModuleName, "onload", ex.Message, 0, "", "")
        Finally
            MyBase.OnLoad(e)
        End Try
    End Sub
    ''' <summary>
    ''' The base OnActivated, and with it the Activated event, runs only on the first activation;
    ''' every later activation returns early.
    ''' </summary>
    Protected Overrides Sub OnActivated(ByVal e As System.EventArgs)
        If (firstActivated) Then
            Return
        End If
        MyBase.OnActivated(e)
        If (Not firstActivated) Then
            firstActivated = True
        End If
    End Sub
    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NextButton.Click
        ' The navigator decides whether the move happens.
        Navigator.Navigate("next")
    End Sub
    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackButton.Click
        Navigator.Navigate("back")
    End Sub
    ''' <summary>
    ''' e.CurrentStep is zero-based. For example, CurrentStep 0 with MaxStep 4 gives "Step 1 of 4:
    ''' ", then one more space and the page title.
    ''' </summary>
    Private Sub Navigator_ViewActivated(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ViewActivatedEventArgs) Handles Navigator.ViewActivated
        Dim strTitle As String = String.Empty
        Dim view As Pelvera.Windows.Application.UI.FormView = CType(e.View, Pelvera.Windows.Application.UI.FormView)
        strTitle = "Step " & (e.CurrentStep + 1) & " of " & e.MaxStep & ": "
        Me.TitleLabel.Text = strTitle + Space(1) + view.Title
        Me.lblDescription.Text = CType(e.BannerDescription, String)

        'ENABLE/DISABLE NAVIGATOR BUTON DYNAMICALLY
        If (Not (e.View) Is Nothing) Then
            ' Each page view must implement IWizardViewTransition, otherwise this cast throws. The
            ' page's Supports flags drive the four buttons directly.
            Dim WizView As Pelvera.Windows.Application.UI.IWizardViewTransition = CType(e.View, Pelvera.Windows.Application.UI.IWizardViewTransition)
            Me.FinishButton.Enabled = WizView.SupportsFinish
            Me.CancelButton.Enabled = WizView.SupportsCancel
            Me.BackButton.Enabled = WizView.SupportsBack
            Me.NextButton.Enabled = WizView.SupportsNext
        Else
            ' Without a view only Cancel stays usable.
            Me.BackButton.Enabled = False
            Me.NextButton.Enabled = False
            Me.FinishButton.Enabled = False
            Me.CancelButton.Enabled = True
        End If
    End Sub
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        If ShowCancelConfirmation() = True Then
            ' CloseReason 1 tells the caller that the user cancelled; answering No leaves the
            ' wizard open and unchanged.
            _cleanupSettings.CloseReason = 1
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Navigate("finish") lets the navigator reject the finish. In that case nothing is read or
    ''' saved and the form stays open.
    ''' </summary>
    Private Sub btnFinish_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FinishButton.Click
        ' Starts False, so the close reason is left untouched unless a branch below sets it.
        Dim blnClosePowerSearchWizard As Boolean
        If Me.Navigator.Navigate("finish") Then
            Try
                ' Must run first, because every save helper reads the private fields this fills
                ' from the settings object.
                ReadWizardSettings()
                Dim tblName As List(Of String)
                ' The duplicate-name check runs only outside edit mode and only when IsSave asked
                ' for a save; edit mode replaces its own rows instead.
                If WizardEditMode <> EVRENOManager60.Support.Common.WizardEditModeEnum.ModeEdit Then
                    If (IsForActiveDirectory = True) Then
                        If File.Exists(EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src")) = True Then
                            ' Table names are read from the file so that any missing power search
                            ' tables can be created before the lookup.
                            tblName = EVRENOManager60.Support.Common.GetTablesFromDataBase(EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src"))
                            'Create tables if not exist
                            ReportFunctions.CreateTablesForPowerSearchIfNot(tblName)

                            ' Check if a record with the same name as defined in the wizard already 
                            ' exists 

                            If IsPowerSearchReportExists(EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src"), strPowerSearchname) Then
                                ' A duplicate name stops before any row is written and leaves the
                                ' form open, so the user can choose another name.
                                blnClosePowerSearchWizard = False
                                MsgBox("A report called " + ReportFunctions.Quotes(strPowerSearchname) + " already exists.", MsgBoxStyle.Exclamation, "EVRENO")
                                Exit Sub
                            End If
                        Else
                            ' When the settings file is not found, the user sees a save error and
                            ' the cause goes to the log.
                            MessageBox.Show("Error occurred while saving " + ReportFunctions.Quotes(strPowerSearchname) + ".", "EVRENO", _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
                            ' Write the error information to the log file 
                            StartupHelpers.WriteToLog(strModuleName, "btnFinish_Click", "EVRENOSettings.src doesn't exists", 0, "", "")
                            blnClosePowerSearchWizard = False
                        End If
                    End If
                End If
                ' In create mode the detail rows are written first, and the main row is inserted
                ' only when all of them succeeded. The close flag is cleared only if that main
                ' insert fails.
                If WizardEditMode = EVRENOManager60.Support.Common.WizardEditModeEnum.ModeCreate Then
                    blnClosePowerSearchWizard = True
                    If IsForActiveDirectory = True Then
                        If SavePowerSearchOtherDetails() = True Then
                            If Not (SavePowersearchMain() = True) Then
                                MessageBox.Show("Error occurred while saving " + ReportFunctions.Quotes(strPowerSearchname) + ".", "EVRENO", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                blnClosePowerSearchWizard = False
                            End If
                        End If

                    End If
                Else
                    ' Any mode other than create goes through CheckReportName, which deletes and
                    ' reinserts every row for the name; only a True result raises
                    ' OnCustomReportSave.
                    If CheckReportName(strPowerSearchname) Then
                        ' Only ModeEdit counts as a successful close here; other non-create modes
                        ' raise the event but leave CloseReason as it was.
                        If WizardMode = EVRENOManager60.Support.Common.WizardEditModeEnum.ModeEdit Then
                            blnClosePowerSearchWizard = True
                        End If
                        RaiseEvent OnCustomReportSave(strPowerSearchname, EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src"))
                    End If
                End If
                If blnClosePowerSearchWizard = True Then
                    ' -1 marks a finish that counted as saved; callers tell the outcome of the
                    ' wizard from this value.
                    _cleanupSettings.CloseReason = -1
                End If
                Me.Refresh()
                ' The form closes on every path that gets this far, whatever the save result; only
                ' CloseReason differs.
                Me.Close()
            Catch ex As Exception
                ' An exception during saving is logged and the form stays open.
                StartupHelpers.WriteToLog(strModuleName, "FinishButtonClick", ex.Message, 0, "", "")
            End Try

        End If
    End Sub

#Region "Save Power Search"
    ' Reads values from the session object & calls child functions to save
    ' power search details 
    Private Function SavePowersearchMain() As Boolean
        ' The connection and recordset are late-bound objects handled only through the
        ' ReportFunctions helpers, which open and close them.
        Dim objRecordsetPowerSearchMain As Object = Nothing
        Dim ObjConnectionPowerSearchMain As Object = Nothing
        Dim commaSeperatedItems As String = Nothing
        Dim commaSeperatedAceClass As String = Nothing
        Dim strFields As String = Nothing
        Dim strCreatedBy As String = String.Empty

        Try

            'Only if search name is non-null, SP specific info can be saved
            If Not String.IsNullOrEmpty(strPowerSearchname) Then
                ' The object types from the search page are stored as a single comma-separated
                ' value.
                commaSeperatedItems = ReportFunctions.CommaSeperatedString(ObjectsToFind, False)
                'get comma seperated string of ace flags selected in frmAceTypeInfo
                If Not (SelectedAceTypeInfo Is Nothing) Then
                    commaSeperatedAceClass = ReportFunctions.CommaSeperatedString(SelectedAceTypeInfo, False)
                Else
                    commaSeperatedAceClass = String.Empty
                End If
                ' The stored field list is derived from the permission type and the delegation,
                ' exact-match, SID, show-specific and group-membership options.
                strFields = commaSeperatedfields()
                ' Created By will contain the name of the user connected
                If Not String.IsNullOrEmpty(strUserName) Then
                    strCreatedBy = strUserName
                Else
                    ' My.User.Name is the Windows identity of the running process, used when no
                    ' connection user name was given.
                    strCreatedBy = My.User.Name
                End If
                'Open ARKSEttings
                If ReportFunctions.OpenConnection(ObjConnectionPowerSearchMain, EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src")) Then
                    ' "where 1=2" matches no rows, so the recordset opens empty and is used only
                    ' to append the new row.
                    If ReportFunctions.OpenRecordSet(objRecordsetPowerSearchMain, "Select * from [tblPowerSearchMain] where 1=2", ObjConnectionPowerSearchMain, _
                    ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) Then
                        objRecordsetPowerSearchMain.Addnew()
                        objRecordsetPowerSearchMain("Power Search Name") = strPowerSearchname
                        objRecordsetPowerSearchMain("Description") = strPowerSearchDescription
                        objRecordsetPowerSearchMain("DC Name") = strDCName
                        objRecordsetPowerSearchMain("Domain Name") = strDomainName
                        objRecordsetPowerSearchMain("DCInputOption") = shtDCInputOption
                        objRecordsetPowerSearchMain("Search Scope") = strSearchScope
                        objRecordsetPowerSearchMain("Permission Type") = strPermType
                        objRecordsetPowerSearchMain("IsShowSpecific") = IsShowSpecific
                        objRecordsetPowerSearchMain("IsDelegation") = IsDelegaion
                        objRecordsetPowerSearchMain("IsExactPermissions") = IsExactPermission
                        objRecordsetPowerSearchMain("IsIncludeSID") = IsIncludeSID
                        objRecordsetPowerSearchMain("AccountSelectionType") = AccountTypeSelection
                        objRecordsetPowerSearchMain("AccountsStatusFilters") = AccountStatusFilters
                        objRecordsetPowerSearchMain("IsIncludeGroupMemberShip") = IsIncludeGroupMemberShip
                        objRecordsetPowerSearchMain("IsExcludeBSP") = IsBuiltIn
                        'Save the duration and the time denomination
                        If Not AccountTypeSelection = EVRENOManager60.Support.Common.AccountsSelectionEnum.AllAccounts Then
                            objRecordsetPowerSearchMain("Duration") = InactiveDuration
                            objRecordsetPowerSearchMain("Denomination") = DurationUnit
                        End If
                        objRecordsetPowerSearchMain("Objects To search") = commaSeperatedItems
                        objRecordsetPowerSearchMain("Ace Type") = commaSeperatedAceClass
                        objRecordsetPowerSearchMain("Permission Assignment") = PermissionAssignmentType
                        objRecordsetPowerSearchMain("Fields-list") = strFields
                        objRecordsetPowerSearchMain("Created By") = strCreatedBy
                        objRecordsetPowerSearchMain("Version") = "9.0.00"
                        objRecordsetPowerSearchMain("Created") = DateTime.Now
                        objRecordsetPowerSearchMain("Status") = "D"
                        objRecordsetPowerSearchMain.Update()
                        ' Success is set only after Update returns; a failing Update jumps to
                        ' Catch, which logs and returns False.
                        SavePowersearchMain = True
                        'Close objects 
                        ReportFunctions.CloseConnection(objRecordsetPowerSearchMain)

                    End If
                    ReportFunctions.CloseConnection(ObjConnectionPowerSearchMain)
                End If
                ' If the connection or the recordset cannot be opened, the result stays False.
                Return SavePowersearchMain
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog(strModuleName, "SavePowersearchMain", ex.Message, 0, "", "")
            Return False
        Finally
            ' Finally repeats both closes, so the objects are also released when the Catch path is
            ' taken.
            ReportFunctions.CloseRecordset(objRecordsetPowerSearchMain, True)
            ReportFunctions.CloseConnection(ObjConnectionPowerSearchMain)
        End Try

    End Function
    ''' <summary>
    ''' The container and account flags start True, so a Nothing collection counts as saved.
    ''' Permissions must save first; otherwise the other two are not attempted. Example: permissions
    ''' True, no containers and a failed account save give True And False And True, which is False.
    ''' </summary>
    Private Function SavePowerSearchOtherDetails() As Boolean
        Try
            Dim blnPermissionsSaved As Boolean
            Dim blnContainerInfoSaved As Boolean = True
            Dim blnAccountInfoSaved As Boolean = True
            ' An empty name leaves the result at the default False.
            If Not String.IsNullOrEmpty(strPowerSearchname) Then
                If SavePowerSearchPermissions() = True Then
                    blnPermissionsSaved = True
                    If Not (ContainerInfo Is Nothing) Then
                        blnContainerInfoSaved = SavePowerSearchContainerInfo()
                    End If
                    If Not (AccountsInfo Is Nothing) Then
                        blnAccountInfoSaved = SavePowerSearchAccountsInfo()
                    End If
                End If
                SavePowerSearchOtherDetails = blnPermissionsSaved And blnAccountInfoSaved And blnContainerInfoSaved
            End If
            Return SavePowerSearchOtherDetails
        Catch ex As Exception
            StartupHelpers.WriteToLog(strModuleName, "SavePowerSearchOtherDetails", ex.Message, 0, "", "")
            Return False
        End Try

    End Function
    Private Function SavePowerSearchPermissions() As Boolean
        Dim ObjConnectionPowerSearchPermissions As Object = Nothing
        Dim objRecordsetPowerSearchPermissions As Object = Nothing
        Try
            If ReportFunctions.OpenConnection(ObjConnectionPowerSearchPermissions, EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src")) Then

                ' "where 1=2" opens an empty recordset that serves only as the target for AddNew.
                If ReportFunctions.OpenRecordSet(objRecordsetPowerSearchPermissions, "Select * From tblPowerSearchPermissions where 1=2", ObjConnectionPowerSearchPermissions, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, _
                ReportConstants.CursorLocation.adUseServer, True) Then
                    'Itearate the dic and save every permission
                    For Each permissionClass As EVRENOManager60.Support.CategorizedPermissionClass In DicPermissionInfo
                        For Each kvPair As KeyValuePair(Of String, EVRENOManager60.Support.PermissonInfo) In permissionClass.colPermissionDetails
                            ' One row is written per permission string. Example: a class holding
                            ' two GUID entries with 3 and 1 permissions writes 4 rows, each with
                            ' its entry's GUID, AppliesTo, ValidAccesses and activity. The Int16
                            ' index limits each entry to 32767 permissions.
                            For i As Int16 = 0 To kvPair.Value.Permissions.Count - 1
                                objRecordsetPowerSearchPermissions.Addnew()
                                objRecordsetPowerSearchPermissions("Power Search Name") = strPowerSearchname
                                objRecordsetPowerSearchPermissions("Permissions") = kvPair.Value.Permissions(i)
                                objRecordsetPowerSearchPermissions("Object GUID") = kvPair.Key
                                objRecordsetPowerSearchPermissions("Applies To") = kvPair.Value.AppliesTo
                                objRecordsetPowerSearchPermissions("ValidAccesses") = kvPair.Value.ValidAccesses
                                objRecordsetPowerSearchPermissions("Permission Activity") = kvPair.Value.PermissionActivity
                                objRecordsetPowerSearchPermissions("Permission Type") = strPermType
                                objRecordsetPowerSearchPermissions("Permission Class") = permissionClass.PermissionType
                                objRecordsetPowerSearchPermissions.Update()
                            Next
                        Next
                    Next
                    ' Set only after every row has been updated; an exception part-way leaves the
                    ' rows already written in place.
                    SavePowerSearchPermissions = True
                    ReportFunctions.CloseRecordset(objRecordsetPowerSearchPermissions, True)
                End If
                ReportFunctions.CloseConnection(ObjConnectionPowerSearchPermissions)
            End If
            Return SavePowerSearchPermissions

        Catch ex As Exception
            StartupHelpers.WriteToLog(strModuleName, "SavePowerSearchOtherDetails", ex.Message, 0, "", "")
            Return False
        Finally
            ReportFunctions.CloseRecordset(objRecordsetPowerSearchPermissions, True)
            ReportFunctions.CloseConnection(ObjConnectionPowerSearchPermissions)
        End Try
    End Function
    ''' <summary>
    ''' Writes one tblPowerSearchContainerInfo row per selected container, all tagged with the
    ''' search name. It is called only when ContainerInfo is not Nothing.
    ''' </summary>
    Private Function SavePowerSearchContainerInfo() As Boolean
        Dim objRecordsetPowerSearchContainerInfo As Object = Nothing
        Dim objConnectionPowerSearchContainerInfo As Object = Nothing
        Try
            'Open the database
            If ReportFunctions.OpenConnection(objConnectionPowerSearchContainerInfo, EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src")) Then
                'Open the recordset
                If (ReportFunctions.OpenRecordSet(objRecordsetPowerSearchContainerInfo, "Select * From tblPowerSearchContainerInfo where 1=2", objConnectionPowerSearchContainerInfo, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True)) Then
                    ' Loop the collection and save the info to the db
                    For intColIndex As Int16 = 0 To ContainerInfo.Count - 1
                        objRecordsetPowerSearchContainerInfo.Addnew()
                        objRecordsetPowerSearchContainerInfo("Power Search Name") = strPowerSearchname
                        objRecordsetPowerSearchContainerInfo("ContainerDN") = ContainerInfo(intColIndex).DistinguishedName
                        objRecordsetPowerSearchContainerInfo("Include SubContainers") = ContainerInfo(intColIndex).IncludeSubContainers
                        'DomainName represents container type
                        objRecordsetPowerSearchContainerInfo("Container Type") = ContainerInfo(intColIndex).DomainName
                        'update the database
                        objRecordsetPowerSearchContainerInfo.Update()
                    Next
                    ReportFunctions.CloseRecordset(objRecordsetPowerSearchContainerInfo, True)
                    SavePowerSearchContainerInfo = True
                End If
                'close the database 
                ReportFunctions.CloseConnection(objConnectionPowerSearchContainerInfo)
            End If
            Return SavePowerSearchContainerInfo
        Catch ex As Exception
            StartupHelpers.WriteToLog(strModuleName, "SavePowerSearchContainerInfo", ex.Message, 0, "", "")
            Return False
        Finally
            ReportFunctions.CloseRecordset(objRecordsetPowerSearchContainerInfo, True)
            ReportFunctions.CloseConnection(objConnectionPowerSearchContainerInfo)
        End Try
    End Function
    ''' <summary>
    ''' Writes one tblPowerSearchAccountsInfo row per dictionary entry. The entry key is stored as
    ''' the account SID, and DomainName carries the account type.
    ''' </summary>
    Private Function SavePowerSearchAccountsInfo() As Boolean
        Dim objRecordsetPowerSearchContainerInfo As Object = Nothing
        Dim objConnectionPowerSearchContainerInfo As Object = Nothing
        Try
            'open the database
            If ReportFunctions.OpenConnection(objConnectionPowerSearchContainerInfo, EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src")) Then
                'open the recordset
                If ReportFunctions.OpenRecordSet(objRecordsetPowerSearchContainerInfo, "Select * From tblPowerSearchAccountsInfo where 1=2", objConnectionPowerSearchContainerInfo, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) Then
                    'loop through dictionary
                    For Each accountInfoKvPair As KeyValuePair(Of String, EVRENOManager60.Support.ContainerInfo) In AccountsInfo
                        objRecordsetPowerSearchContainerInfo.Addnew()
                        objRecordsetPowerSearchContainerInfo("Power Search Name") = strPowerSearchname
                        objRecordsetPowerSearchContainerInfo("Account Name") = accountInfoKvPair.Value.ObjectName
                        objRecordsetPowerSearchContainerInfo("Account SID") = accountInfoKvPair.Key
                        'DomainName denotes the Account Type
                        objRecordsetPowerSearchContainerInfo("Account Type") = accountInfoKvPair.Value.DomainName
                        objRecordsetPowerSearchContainerInfo("Account DN") = accountInfoKvPair.Value.DistinguishedName
                        objRecordsetPowerSearchContainerInfo.Update()
                    Next
                    ReportFunctions.CloseRecordset(objRecordsetPowerSearchContainerInfo, True)
                    SavePowerSearchAccountsInfo = True
                End If
                ReportFunctions.CloseConnection(objConnectionPowerSearchContainerInfo)

            End If
            Return SavePowerSearchAccountsInfo
        Catch ex As Exception
            StartupHelpers.WriteToLog(strModuleName, "SavePowerSearchContainerInfo", ex.Message, 0, "", "")
            Return False
        Finally
            ReportFunctions.CloseRecordset(objRecordsetPowerSearchContainerInfo, True)
            ReportFunctions.CloseConnection(objConnectionPowerSearchContainerInfo)
        End Try
    End Function
    ''' <summary>
    ''' Returns the field list from PowerSearch.CommaSeperatedFields. A null or empty result leaves
    ''' the function's default Nothing, and an exception returns String.Empty.
    ''' </summary>
    Private Function commaSeperatedfields() As String
        Dim strComma As String = Nothing
        Dim pm As EVRENOManager60.PowerSearch = Nothing
        Try
            pm = New EVRENOManager60.PowerSearch

            strComma = pm.CommaSeperatedFields(strPermType, IsDelegaion, IsExactPermission, IsIncludeSID, IsShowSpecific, IsIncludeGroupMemberShip)
            pm = Nothing
            If Not String.IsNullOrEmpty(strComma) Then commaSeperatedfields = strComma
            strComma = Nothing
            ' Exit Function inside Try still runs Finally before returning.
            Exit Function

        Catch ex As Exception
            StartupHelpers.WriteToLog(strModuleName, "commaSeperatedfields", ex.Message, 0, "", "")
            commaSeperatedfields = String.Empty

        Finally
            pm = Nothing
        End Try

    End Function

#End Region

    ''' <summary>
    ''' With this constructor _cleanupSettings stays Nothing until WizardSettings is assigned, which
    ''' must happen before the form loads.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub Form_Unload(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Releases the connection registered under this form's id, then drops the settings
        ' reference. The caller's own reference is unaffected.
        ReportConstants.gobjConnectionMGR.RemoveConnection(CurrentConnectionObjectID)

        _cleanupSettings = Nothing
    End Sub
    ''' <summary>
    ''' Returns True only for Yes; No or dismissing the box returns False, the default of bCancel.
    ''' </summary>
    Private Function ShowCancelConfirmation() As Boolean
        Dim intSelect As DialogResult
        Dim bCancel As Boolean
        intSelect = MessageBox.Show(strMessage, "Power Search", MessageBoxButtons.YesNo, MessageBoxIcon.Information)

        If intSelect = DialogResult.Yes Then
            bCancel = True
        Else
        End If
        Return bCancel
    End Function

    ''' <summary>
    ''' Keeps the caller's settings instance, so the caller sees what the pages write into it.
    ''' </summary>
    Public Sub New(ByVal Settings As EVRENOManager60.Support.PowerSearchSettings)
        MyBase.New()
        InitializeComponent()
        _cleanupSettings = Settings
    End Sub
    ''' <summary>
    ''' Copies the settings into fields at Finish and overwrites the connection values set through
    ''' the properties. The collections are reference types, so the fields refer to the same lists
    ''' and dictionaries that the settings hold.
    ''' </summary>
    Private Sub ReadWizardSettings()
        strUserName = _cleanupSettings.strUserName
        strPassword = _cleanupSettings.strPassWord
        strDomainName = _cleanupSettings.strDomainName
        strDCName = _cleanupSettings.strDCName
        shtDCInputOption = _cleanupSettings.DCInputOption
        IsForActiveDirectory = _cleanupSettings.IsSave
        IsShowSpecific = _cleanupSettings.ShowSpecific
        strPowerSearchname = _cleanupSettings.SearchName
        strPowerSearchDescription = _cleanupSettings.SearchDescription
        ObjectsToFind = _cleanupSettings.SearchInfoItems.ObjTOSearch
        strSearchType = _cleanupSettings.SearchInfoItems.SearchType
        strSearchScope = _cleanupSettings.SearchInfoItems.SearchScope
        ContainerInfo = _cleanupSettings.SearchInfoItems.SelectedContainerInfo
        SelectedAceTypeInfo = _cleanupSettings.SelectedAceTypeInfo
        PermissionAssignmentType = _cleanupSettings.PermissionAssignmentType
        DicPermissionInfo = _cleanupSettings.SelectedPermissionsInfo
        AccountsInfo = _cleanupSettings.AccountsInfo
        IsDelegaion = _cleanupSettings.IsDelegationTasksSelected
        IsExactPermission = _cleanupSettings.IsExactMatchForPermissions
        IsIncludeSID = _cleanupSettings.IncludeSID
        strPermType = _cleanupSettings.SelectedPermissionType
        AccountTypeSelection = _cleanupSettings.AccountSelectionType
        AccountStatusFilters = _cleanupSettings.AccountsStatusFilters
        IsIncludeGroupMemberShip = _cleanupSettings.IncludeGroupMemberShip
        IsBuiltIn = _cleanupSettings.ExcludeBuiltinSecurityPrincipals
        InactiveDuration = _cleanupSettings.InactiveDuration
        DurationUnit = _cleanupSettings.InactiveDenomination
    End Sub

    ''' <summary>
    ''' An empty name returns False without deleting anything. Otherwise every row for the name is
    ''' deleted from all four tables, the detail rows are reinserted, and the main row is written
    ''' last; True only when both saves succeed.
    ''' </summary>
    Private Function CheckReportName(ByRef reportName As String) As Boolean
        Dim trans As Boolean
        If Not String.IsNullOrEmpty(reportName) Then
            ReportFunctions.Zap("tblPowerSearchMain", EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src"), "[Power Search Name] = " + ReportFunctions.Quotes(reportName))
            ReportFunctions.Zap("tblPowerSearchPermissions", EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src"), "[Power Search Name] = " + ReportFunctions.Quotes(reportName))
            ReportFunctions.Zap("tblPowerSearchContainerInfo", EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src"), "[Power Search Name] = " + ReportFunctions.Quotes(reportName))
            ReportFunctions.Zap("tblPowerSearchAccountsInfo", EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src"), "[Power Search Name] = " + ReportFunctions.Quotes(reportName))

            ' The main row is inserted only when all detail rows saved, the same order that create
            ' mode uses.
            trans = SavePowerSearchOtherDetails()

            If trans = True Then
                If SavePowersearchMain() = True Then
                    CheckReportName = True
                Else
                End If
            Else
            End If
        Else
        End If
    End Function

    ''' <summary>
    ''' Starts True, so a connection or recordset that fails to open reports the name as taken and
    ''' blocks creation. An exception instead logs and returns False.
    ''' </summary>
    Private Function IsPowerSearchReportExists(ByVal dbName As String, ByVal SearchName As String) As Boolean
        Dim objRecordset As Object = Nothing

        IsPowerSearchReportExists = True

        Dim objConnection As Object = Nothing
        Try
            'Open the database
            If ReportFunctions.OpenConnection(objConnection, dbName) Then
                'Open the Recordset
                If ReportFunctions.OpenRecordSet(objRecordset, "SELECT [Power Search Name] FROM tblPowerSearchMain " + "WHERE [Power Search Name] = " + _
                ReportFunctions.Quotes(SearchName), objConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                    ' Checking record available in the recordset or not
                    If Not (objRecordset.EOF) Then
                        IsPowerSearchReportExists = True
                    Else
                        IsPowerSearchReportExists = False
                    End If
                    ReportFunctions.CloseRecordset(objRecordset, True)
                End If
                ReportFunctions.CloseConnection(objConnection)
            End If
            Return IsPowerSearchReportExists

        Catch ex As Exception
            StartupHelpers.WriteToLog(strModuleName, "IsPowerSearchReportExists", ex.Message, 0, "", "")
            Return False
        Finally
            ReportFunctions.CloseRecordset(objRecordset, True)
            ReportFunctions.CloseConnection(objConnection)
        End Try
    End Function

    ''' <summary>
    ''' Signature for OnCustomReportSave: the saved report's name and the path of the settings file
    ''' it was written to.
    ''' </summary>
    Public Delegate Sub ReportSaveHandler(ByVal strReportName As String, ByVal strReportDBPath As String)

End Class
End Namespace
