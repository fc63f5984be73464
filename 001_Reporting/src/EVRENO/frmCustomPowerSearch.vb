' Manages saved Power Search definitions kept in the EVRENOSettings.src database, where each
' search spans four tables keyed by [Power Search Name], alongside built-in templates supplied by
' EVRENOManager60.PowerSearch. Load makes sure the tables exist, and the first Activated fills
' both list views. Running a saved search checks credentials, then reads main settings,
' permissions, containers and accounts into form fields, and OpenFrmPowerSearch copies them into
' the caller's settings object. Built-in templates take their domain and credentials from the
' connection manager dialog instead. New and Edit open a modal PowerSearchForm whose save event
' reloads the saved list, and each database reader here opens and closes its own connection and
' logs exceptions rather than passing them on.
Imports System.Collections.ObjectModel
Imports EVRENOManager60.Support
Imports EVRENOManager60.Support.Common
Imports Reporting

Namespace EVRENO
''' <summary>
''' Dialog behind the Power Search Manager. It lists built-in templates and the saved searches in
''' EVRENOSettings.src. On Run it fills the PowerSearchSettings object the caller supplied through
''' WizardSettings, then closes itself. Most fields are filled by GetMainSettings and only read back
''' in OpenFrmPowerSearch.
''' </summary>
Public Class frmCustomPowerSearch
    Dim m_strModule As String = "frmCustomPowerSearch" 'Holds the name of the module (Project->Form) for error logging purposes
    ''' <summary>
    ''' Account the run uses; both Run paths set it to empty when the chosen name matches
    ''' My.User.Name, so an empty value means the current Windows login.
    ''' </summary>
    Dim m_strNewUserName As String
    ''' <summary>
    ''' Credential for the run: CheckAuthentication receives it for saved searches, and
    ''' RunBuiltinReports takes it from the connection dialog's AuthInfo. It is blanked together
    ''' with the user name when the current login is used.
    ''' </summary>
    Dim m_newStrPassword As String
    Dim m_newStrDCName As String
    Dim m_newStrDomainName As String
    ''' <summary>
    ''' Name the wizard reported in OnCustomReportSave. After the New dialog closes, the list item
    ''' with this key is selected. It is never cleared, so a later New that saves nothing reselects
    ''' the previously saved name.
    ''' </summary>
    Dim m_sPowerSearchReportName As String
    Dim m_strNewReportName As String
    Dim m_newStrReportDescription As String
    ''' <summary>
    ''' Search scope text from the main settings; the value "Entire domain" makes
    ''' RunUserSavedReports skip loading containers.
    ''' </summary>
    Dim m_newStrBaseInfo As String
    Dim m_newArrayForSelectedAccounts As List(Of String)
    ''' <summary>
    ''' Permission groups built by GetPermissions. The list holds the group for the first permission
    ''' class read and, when present, one more group for all other classes.
    ''' </summary>
    Dim m_NewarrayValidAccess As List(Of CategorizedPermissionClass)
    Dim m_objReportInfo As Object
    Dim m_newArrayUserGroupMemberSelected As List(Of String) = Nothing
    Dim m_newArrayUserGroupMemberObjectGuid As List(Of String) = Nothing
    Dim m_newArrayUserGroupMemberResultantObjectGuid As List(Of String) = Nothing
    Dim m_newColContainerInfo As Collection(Of ContainerInfo) = Nothing
    Dim m_newPermissionAssignmentType As Short
    Dim m_strChildNodeFullPath As String
    Dim m_strSelectedReportName As String
    Dim m_newblnContainer As Short
    Dim m_newDic_SelectedContainsInformation As Dictionary(Of String, ContainerInfo)
    Dim m_permissionTypeForEdit As String
    ''' <summary>
    ''' Several fields from here down are filled only through GetMainSettings' positional ByRef
    ''' arguments and are read back only in OpenFrmPowerSearch.
    ''' </summary>
    Dim m_blnIsFilterActivated As Boolean
    Dim m_blnShowAllPermission As Boolean
    Dim m_blnBlankGuid As Boolean
    ''' <summary>
    ''' Guard for CustomReportForm_Activated. Load resets it to False so that the first activation
    ''' loads both lists and later activations do nothing.
    ''' </summary>
    Dim m_isCustomReports As Boolean
    Dim accountMode As AccountsSelectionEnum
    ''' <summary>
    ''' Account status filter value from the main settings; OpenFrmPowerSearch casts it to
    ''' AccountsStatus.
    ''' </summary>
    Dim DurationMode As Integer
    ''' <summary>
    ''' Late-bound object: OpenFrmPowerSearch reads .Duration and .Denomination from it, and only
    ''' when it is not Nothing.
    ''' </summary>
    Dim InactiveObj As Object
    Dim m_blnDisplayGroup As Boolean
    ''' <summary>
    ''' Filled in the argument slot that edit mode calls blnExcludeBuiltin, and copied to
    ''' ExcludeBuiltinSecurityPrincipals, not to group membership.
    ''' </summary>
    Dim bGroupMembers As Boolean
    Dim CheckActivityIfAny As Boolean
    ''' <summary>
    ''' Set to -1 just before a run and copied to the caller's CloseReason by OpenFrmPowerSearch.
    ''' </summary>
    Dim m_CloseReason As Short
    ''' <summary>
    ''' The caller's settings object from WizardSettings. OpenFrmPowerSearch writes into it without
    ''' a Nothing check, so it must be assigned before Run is clicked; otherwise the run is logged
    ''' as an exception and the dialog stays open.
    ''' </summary>
    Dim m_objWizardSettings As PowerSearchSettings
    Dim m_WizardMode As WizardEditModeEnum
    ''' <summary>
    ''' Declared WithEvents so that OnCustomReportSave reaches this form while the wizard is open.
    ''' New and Edit each create a fresh wizard and release it after ShowDialog returns.
    ''' </summary>
    Private WithEvents objFrmPowerSearch As PowerSearchForm
    Dim m_blnIsCustomPowerSearchPresent As Boolean
    ''' <summary>
    ''' Help text placed in lblDescription on Load.
    ''' </summary>
    Dim m_strNewDescription As String = "Power Search Manager shows the list of Built-in Templates and all saved Power Search reports. You can run any of the Built-in Templates by clicking 'Run' and by giving valid credeantials for a domain. In Saved Reports, click New to create a new Power Search report. Select any one of the reports and click Edit, Run, Delete, View Details buttons to edit the report settings of, run, delete and view the report settings of the selected report."

    ''' <summary>
    ''' Shows the stored details of the selected saved search in the shared default instance of
    ''' CustomReportDetailsForm. The placeholder row has image key "warn", so nothing opens when no
    ''' searches exist.
    ''' </summary>
    Private Sub btnViewDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewDetails.Click

        Dim lstItem As ListViewItem
        Try
            If lvwCustomPSReports.SelectedItems.Count = 0 Then Exit Sub
            lstItem = lvwCustomPSReports.SelectedItems(0)

            If lstItem IsNot Nothing Then
                If lstItem.ImageKey = "report" Then
                    ' SubItems follow the load order in LoadDataFromSavedReportDatabase: 1 is DC
                    ' name, 2 is description, 3 is created.
                    CustomReportDetailsForm.CustomReportDescription = lstItem.SubItems(2).Text
                    CustomReportDetailsForm.CustomReportName = lstItem.Text
                    CustomReportDetailsForm.ReportType = ReportTypeEnum.ReportTypePowerSearch
                    CustomReportDetailsForm.CustomDBName = "EVRENOSettings.src"
                    CustomReportDetailsForm.ShowDialog()
                    'Close the form
                    CustomReportDetailsForm.Dispose()
                    If lvwCustomPSReports.Enabled Then lvwCustomPSReports.Focus()
                End If
            End If

            lstItem = Nothing

        Catch ex As Exception
            StartupHelpers.WriteToLog(m_strModule, "cmdviewdetails_click", ex.Message, 0, "", "")
        Finally
            lstItem = Nothing
            ' Checks the My.Forms backing field instead of the default-instance property, so the
            ' check itself does not create a new form. Setting the property to Nothing clears the
            ' default instance, so the next use starts from a fresh form.
            If My.Forms.m_CustomReportDetailsForm IsNot Nothing Then
                CustomReportDetailsForm.Dispose()
                CustomReportDetailsForm = Nothing
            End If

        End Try


    End Sub

    ''' <summary>
    ''' Acts only on the Saved Reports tab. It prefills the creation wizard with the domain, DC,
    ''' user, password and DC input option of the last connection. With no previous connection these
    ''' values stay empty and IsPreviousConnectionPresent is False.
    ''' </summary>
    Private Sub btnNewCustomReportClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnNewCustomReport.Click
        Dim strUserName As String
        Dim strMachineName As String = String.Empty
        Dim strObjectID As String = String.Empty
        Dim isPreviousConnection As Boolean
        Dim objSettingsNewFocus As PowerSearchSettings = Nothing
        Dim objConnection As ReportPropertyStore = Nothing 'Used to get the username and DC name from the current connection.     
        Dim strCurrentDomainName As String = String.Empty
        Dim strConnectionID As String
        Dim strconPassword As String
        Dim ObjAuthMode As DomainSelectionInfo.DcNameInputOption
        Dim enm As ConnectionManager.ConnectionOption
        Try
            If SavedSearchTabs.SelectedTab Is SavedReportsTab Then
                Me.Refresh()

                strConnectionID = ReportConstants.gobjConnectionMGR.GetLastConnectionID
                If Not String.IsNullOrEmpty(strConnectionID) Then
                    isPreviousConnection = True
                    ' The helper may return an object ID for the connection. When it leaves the ID
                    ' empty, the connection ID itself is used as the key for GetConnectionObject
                    ' below.
                    ReportFunctions.AddNewConnectionFromConnectionID(strConnectionID, strCurrentDomainName, strMachineName, strObjectID)

                    If String.IsNullOrEmpty(strObjectID) Then
                        strObjectID = strConnectionID
                    End If
                    If ReportConstants.gobjConnectionMGR.GetConnectionObject(strObjectID, objConnection) Then
                        strCurrentDomainName = objConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)
                        strMachineName = objConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
                        strUserName = objConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName)
                        enm = objConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption) 'we donot use it to close it because it is connection manager owned Connection object
                        ObjAuthMode = objConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCNameInputOption)
                        strconPassword = objConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword)
                        objConnection = Nothing
                    End If
                End If
                objFrmPowerSearch = New PowerSearchForm()
                objSettingsNewFocus = New PowerSearchSettings
                ' A new settings object in ModeCreate tells the wizard it is creating a search,
                ' not editing one.
                objSettingsNewFocus.WizardMode = WizardEditModeEnum.ModeCreate
                objFrmPowerSearch.CurrentConnectionObjectID = strObjectID
                objFrmPowerSearch.IsPreviousConnectionPresent = isPreviousConnection
                objFrmPowerSearch.DCInputOPtion = ObjAuthMode
                objFrmPowerSearch.UserName = strUserName
                objFrmPowerSearch.Password = strconPassword
                objFrmPowerSearch.CurrentHostName = strMachineName
                objFrmPowerSearch.CurrentDomainName = strCurrentDomainName
                objFrmPowerSearch.WizardSettings = objSettingsNewFocus
                ' ShowDialog blocks until the wizard closes. Any save made meanwhile raises
                ' OnCustomReportSave, which rebuilds the list and sets m_sPowerSearchReportName
                ' before the selection below runs.
                objFrmPowerSearch.ShowDialog()
                objFrmPowerSearch.Dispose()
                objFrmPowerSearch = Nothing
                objSettingsNewFocus = Nothing

                ' Item 0 is selected first so a row stays selected even when no name was saved.
                ' The name lookup uses the item key, which equals the report name. If no item has
                ' that key, the lookup yields Nothing, and the exception from setting Selected is
                ' logged by the Catch.
                If lvwCustomPSReports.Items.Count > 0 Then
                    lvwCustomPSReports.Items.Item(0).Selected = True
                    If Not String.IsNullOrEmpty(m_sPowerSearchReportName) Then
                        lvwCustomPSReports.Items.Item(m_sPowerSearchReportName).Selected = True
                    End If
                End If
            End If


        Catch ex As Exception
            StartupHelpers.WriteToLog(m_strModule, "btnNewCustomReportClick", ex.Message, 0, "", "")
        Finally
            ' Covers an exception thrown while the wizard was open: the form is still disposed and
            ' the field cleared.
            If objFrmPowerSearch IsNot Nothing Then
                objFrmPowerSearch.Dispose()
                objFrmPowerSearch = Nothing
            End If
            objSettingsNewFocus = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Run follows the visible tab: saved searches read from the database, templates from the
    ''' built-in manager.
    ''' </summary>
    Private Sub btnRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRun.Click
        If SavedSearchTabs.SelectedTab Is SavedReportsTab Then
            RunUserSavedReports()
        ElseIf SavedSearchTabs.SelectedTab Is BuiltinTab Then
            RunBuiltinReports()
        End If
    End Sub
    ''' <summary>
    ''' Loads every part of the selected saved search into form fields in this order: main settings,
    ''' permissions, containers, accounts. Each step runs only if the previous one succeeded, and
    ''' the dialog closes only when both result flags are True. Example: main and permissions
    ''' succeed, scope is "Selected container", but no container rows exist, so GetContainerInfo
    ''' returns False, nothing is opened and the form stays.
    ''' </summary>
    Private Sub RunUserSavedReports()
        Dim lstItem As ListViewItem = Nothing
        Dim strDCName As String
        Dim ObjAuthMode As DomainSelectionInfo.DcNameInputOption
        Dim strDescription As String
        Dim strUserName As String
        Dim strReportName As String
        Dim lblnValueReturned2 As Boolean
        Dim lcolContainsInfo As Collection(Of ContainerInfo) = Nothing
        Dim lDic_SelectedAccounts As Dictionary(Of String, ContainerInfo) = Nothing
        Dim lblnValueReturned1 As Boolean

        Try

            'set the wait cursor
            lblnValueReturned2 = True
            If lvwCustomPSReports.SelectedItems.Count >= 1 Then
                Cursor.Current = Cursors.WaitCursor

                lstItem = lvwCustomPSReports.SelectedItems(0)
                If lstItem.ImageKey = "report" Then

                    strDCName = lstItem.SubItems(1).Text
                    strDescription = lstItem.SubItems(2).Text
                    ' Tag holds the row's Domain name column, so strUserName here carries the
                    ' domain name into CheckAuthentication.
                    If lstItem.Tag IsNot Nothing Then strUserName = CType(lstItem.Tag, String)
                    strReportName = lstItem.Text

                    ' Created By and the DC input option each come from a separate query on
                    ' tblPowerSearchMain. If the credential check fails, the method returns with
                    ' no field changed except what CheckAuthentication wrote.
                    Dim strCreatedBy As String = Me.UserName(strReportName)
                    ObjAuthMode = Me.DCNameInputOption(strReportName)
                    If Not ReportFunctions.CheckAuthentication(strDCName, strUserName, strCreatedBy, m_newStrPassword, ObjAuthMode) Then Exit Sub
                    ' A search created by the current Windows user runs with an empty user name,
                    ' that is, under the current login.
                    If String.Compare(strCreatedBy, My.User.Name, True) = 0 Then strCreatedBy = String.Empty
                    Me.m_strNewUserName = strCreatedBy


                    lstItem = Nothing

                    ' Fills most form fields positionally from tblPowerSearchMain; the argument
                    ' mapping is described at GetMainSettings.
                    lblnValueReturned1 = GetMainSettings(strReportName, False)
                    If lblnValueReturned1 Then
                        lblnValueReturned2 = GetPermissions(strReportName, m_NewarrayValidAccess, False)
                        If lblnValueReturned2 Then
                            ' Containers are fetched for every scope except "Entire domain",
                            ' compared without regard to case. Accounts are fetched only for
                            ' account selection mode 2, and only while the container result in
                            ' lblnValueReturned2 is still True.
                            If String.Compare(m_newStrBaseInfo, "Entire domain", True) <> 0 Then
                                lblnValueReturned2 = GetContainerInfo(strReportName, lcolContainsInfo)
                            End If
                            If lblnValueReturned2 AndAlso accountMode = AccountsSelectionEnum.SpecificAccounts Then
                                lblnValueReturned2 = GetAccountInfo(strReportName, lDic_SelectedAccounts)
                            End If
                        End If
                        ' Both are assigned even when a lookup failed or was skipped, so values
                        ' left from an earlier attempt are replaced, possibly with Nothing.
                        Me.m_newColContainerInfo = lcolContainsInfo
                        Me.m_newDic_SelectedContainsInformation = lDic_SelectedAccounts
                        lDic_SelectedAccounts = Nothing
                        lcolContainsInfo = Nothing
                        'assigning to close reason to -1 so that no other reason is there
                        m_CloseReason = -1
                    Else
                        ' Only a failure of the main settings shows a message; permission,
                        ' container and account failures end the method without one.
                        MsgBox("Problem occured while retreiving reports", MsgBoxStyle.OkOnly, "EVRENO")
                    End If
                Else
                    Return
                End If

                ' Both flags must be True. lblnValueReturned2 starts True, but when the main
                ' settings fail, lblnValueReturned1 alone keeps the dialog open.
                If lblnValueReturned1 And lblnValueReturned2 Then
                    ' OpenFrmPowerSearch copies the loaded fields into the caller's object before
                    ' Close ends this modal dialog and returns control to the caller.
                    OpenFrmPowerSearch(strReportName, strDescription)
                    Me.Close()
                End If
            End If

        Catch ex As Exception
            StartupHelpers.WriteToLog(m_strModule, "RunUserSavedReports", ex.Message, 0, "", "")
        Finally
            lstItem = Nothing
            lDic_SelectedAccounts = Nothing

            lcolContainsInfo = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Resets a list view to empty: details view, full-row select and the shared 16x16 image list.
    ''' The column set is chosen by reference identity: four columns for saved searches, one wide
    ''' column for templates. It clears columns first, so calling it before each reload never
    ''' duplicates them.
    ''' </summary>
    Private Sub LoadCustomReports(ByRef lvwLVw As ListView)
        With lvwLVw
            .Items.Clear()
            .Columns.Clear()
            .HeaderStyle = ColumnHeaderStyle.Clickable
            .LabelEdit = False
            .View = View.Details
            .FullRowSelect = True
            .HideSelection = False
            .LargeImageList = MainForm.img16by16
            .SmallImageList = MainForm.img16by16

            If lvwLVw Is lvwCustomPSReports Then
                .Columns.Add("Report name", 110)
                .Columns.Add("DC name", 115)
                .Columns.Add("Report description", 210)
                .Columns.Add("Created", 157)
            ElseIf lvwLVw Is lvwTemplates Then
                .Columns.Add("Report name", 405)
            End If
        End With

    End Sub
    ''' <summary>
    ''' Replaces the saved-search rows with a single placeholder row whose image key is "warn", and
    ''' hides the header. The first column is widened to 435 so the message fits. Buttons are
    ''' disabled here directly, and CheckListItemSelected keeps treating the "warn" row as no
    ''' selection afterwards.
    ''' </summary>
    Private Sub LoadCustomReportsFromDB(ByRef lvwLVw As ListView)
        With lvwLVw
            .Items.Clear()
            .Columns.Clear()
            .HeaderStyle = ColumnHeaderStyle.Clickable
            .LabelEdit = False
            .View = View.Details
            .FullRowSelect = True
            .HideSelection = False
            .LargeImageList = MainForm.img16by16
            .SmallImageList = MainForm.img16by16

            .Columns.Add("Report name", 435)
            .Columns.Add("DC name", 115)
            .Columns.Add("Report description", 210)
            .Columns.Add("Created", 157)
            ' Arguments are key, text and image key; the placeholder's key is "No items".
            .Items.Add("No items", "No reports configured, Please click New to create a Power search report.", "warn")
            .HeaderStyle = ColumnHeaderStyle.None

            .Items.Item(0).Selected = True
            SetstateOfButtonsOnCustomReports(False)



        End With
    End Sub
    ''' <summary>
    ''' Activated fires every time the dialog regains focus, so the data load is limited to the
    ''' first activation.
    ''' </summary>
    Private Sub CustomReportForm_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated

        'The saved reports and the built-in templates are loaded only the first time the form is activated
        If m_isCustomReports Then
            Exit Sub
        End If
        m_isCustomReports = True
        LoadDataFromSavedReportDatabase(CurrentPath("EVRENOSettings.src"), "tblPowerSearchMain", lvwCustomPSReports)
        LoadBuiltInReports()

    End Sub
    ''' <summary>
    ''' Runs before the first Activated: it sets up empty columns and makes sure the Power Search
    ''' tables exist, so the first read in Activated finds them.
    ''' </summary>
    Private Sub CustomReportForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        m_isCustomReports = False
        lblDescription.Text = m_strNewDescription
        LoadCustomReports(lvwCustomPSReports)
        LoadCustomReports(lvwTemplates)

        Dim strDBPath As String = CurrentPath("EVRENOSettings.src")
        ' The existing table names go to CreateTablesForPowerSearchIfNot, which adds the ones that
        ' are missing; CheckDB then runs the built-in manager's own database check.
        Dim lstTables As List(Of String) = GetTablesFromDataBase(strDBPath)
        ReportFunctions.CreateTablesForPowerSearchIfNot(lstTables)

        Dim iBuiltInPowerSearchMGRn As IBuiltInPowerSearchMGR = New EVRENOManager60.PowerSearch()
        iBuiltInPowerSearchMGRn.CheckDB()

        ' Sets button states for whichever tab is selected when the form opens.
        TogglebtnCustomReports()
    End Sub
    ''' <summary>
    ''' Rebuilds a list from the given table. Each row becomes an item keyed and labelled by its
    ''' name, with subitems DC name, description and created, and its domain name in Tag. Returns
    ''' True whenever the recordset opened, even when it was empty. Returns False when the
    ''' connection or the recordset could not open or an exception occurred. A failed connection
    ''' shows the placeholder; a failed recordset leaves only empty columns.
    ''' </summary>
    Private Function LoadDataFromSavedReportDatabase(ByRef strDBpath As String, ByRef tableName As String, ByRef lvwLVw As ListView) As Boolean
        Dim objRecordset As Object = Nothing
        Dim mcolFields As String = String.Empty
        Dim newItem As ListViewItem = Nothing
        Dim lblnValueReturned As Boolean
        Dim newItemKey As String = Nothing
        Dim lobjConnection As Object = Nothing
        Try
            LoadCustomReports(lvwLVw)
            If ReportFunctions.OpenConnection(lobjConnection, strDBpath) Then
                ' Column names are bracketed because they contain spaces.
                mcolFields = "Select [Power Search Name],[Description],[DC name],[Domain name],[Created] from " & tableName
                'open the recordset
                If ReportFunctions.OpenRecordSet(objRecordset, mcolFields, lobjConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                    If Not objRecordset.EOF Then
                        m_blnIsCustomPowerSearchPresent = True
                        'There are some reports
                        Do While Not objRecordset.EOF
                            newItemKey = CType(objRecordset("Power Search Name").Value, String)
                            ' The item key is the search name, so later lookups through
                            ' Items.Item(name) find this row.
                            newItem = lvwLVw.Items.Add(newItemKey, newItemKey, "report")
                            newItem.SubItems.Add(objRecordset("DC Name").Value)
                            newItem.SubItems.Add(objRecordset("Description").Value)
                            newItem.SubItems.Add(objRecordset("Created").Value)
                            newItem.Tag = objRecordset("Domain name").Value
                            objRecordset.MoveNext()
                        Loop
                        ReportFunctions.CloseRecordset(objRecordset, True)
                        ' Selecting the first row raises SelectedIndexChanged, which enables the
                        ' buttons for it.
                        lvwLVw.Items.Item(0).Selected = True
                    Else 'There are no records
                        'for clearing the data from the area in case there are no reports
                        m_blnIsCustomPowerSearchPresent = False
                        LoadCustomReportsFromDB(lvwLVw)
                    End If
                    lblnValueReturned = True
                    ReportFunctions.CloseConnection(lobjConnection)
                End If
            Else
                LoadCustomReportsFromDB(lvwLVw)
            End If



            Return lblnValueReturned
        Catch ex As Exception
            StartupHelpers.WriteToLog(m_strModule, "LoadCustomReportsFromDB", ex.Message, 0, "", "")
            m_blnIsCustomPowerSearchPresent = False
            Return False
        Finally
            mcolFields = String.Empty
            ReportFunctions.CloseRecordset(objRecordset, True)
            ReportFunctions.CloseConnection(lobjConnection)
            newItem = Nothing
        End Try


    End Function
    ''' <summary>
    ''' Returns the Created By value stored for a saved search, with DBNull turned into an empty
    ''' string. An exception returns Nothing. Each call opens and closes its own connection.
    ''' </summary>
    Private ReadOnly Property UserName(ByVal ReportName As String) As String
        Get
            Dim objCreatedBy As Object = Nothing
            Dim lobjConnection As Object = Nothing
            Dim objRecordset As Object = Nothing
            Try
                If ReportFunctions.OpenConnection(lobjConnection, CurrentPath("EVRENOSettings.src")) Then
                    If ReportFunctions.OpenRecordSet(objRecordset, "Select [Created By] from tblPowerSearchMain Where [Power Search Name]= " & ReportFunctions.Quotes(ReportName), lobjConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                        ' DBNull is tested by type because CStr cannot convert it.
                        If objRecordset("Created By").Value.GetType() Is GetType(DBNull) Then
                            objCreatedBy = String.Empty
                        Else
                            objCreatedBy = objRecordset("Created By").Value
                        End If
                    End If
                    ReportFunctions.CloseRecordset(objRecordset, True)
                    ReportFunctions.CloseConnection(lobjConnection)
                End If
                Return CStr(objCreatedBy)
            Catch ex As Exception
                StartupHelpers.WriteToLog(m_strModule, "UserName(Property)", ex.Message, 0, "", "")
                Return Nothing
            Finally
                ReportFunctions.CloseRecordset(objRecordset, True)
                ReportFunctions.CloseConnection(lobjConnection)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Returns the stored DCInputOption for a saved search as a Short. CShort turns a value left at
    ''' Nothing into 0. A missing row or a DBNull value throws, and the Catch also returns 0, so
    ''' every path without a readable value gives 0.
    ''' </summary>
    Private ReadOnly Property DCNameInputOption(ByVal ReportName As String) As Short
        Get
            Dim objInputOption As Object = Nothing
            Dim lobjConnection As Object = Nothing
            Dim objRecordset As Object = Nothing
            Try
                If ReportFunctions.OpenConnection(lobjConnection, CurrentPath("EVRENOSettings.src")) Then
                    If ReportFunctions.OpenRecordSet(objRecordset, "Select [DCInputOption] from tblPowerSearchMain Where [Power Search Name]= " & ReportFunctions.Quotes(ReportName), lobjConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                        objInputOption = objRecordset("DCInputOption").Value
                    End If
                    ReportFunctions.CloseRecordset(objRecordset, True)
                    ReportFunctions.CloseConnection(lobjConnection)
                End If
                Return CShort(objInputOption)
            Catch ex As Exception
                StartupHelpers.WriteToLog(m_strModule, "DCNameInputOption(Property)", ex.Message, 0, "", "")
                Return 0
            Finally
                ReportFunctions.CloseRecordset(objRecordset, True)
                ReportFunctions.CloseConnection(lobjConnection)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' A single call to GetMainSettingsForPowerSearch fills form fields through ByRef arguments by
    ''' position. Edit mode uses the same slots, which gives this mapping: CheckActivityIfAny is
    ''' ShowSpecific, m_blnBlankGuid is IncludeSID, DurationMode is the status filter, bGroupMembers
    ''' is the exclude-builtin flag. Reordering the arguments would silently swap settings. With
    ''' blnIsBuiltin True, ReportName is a template key.
    ''' </summary>
    Private Function GetMainSettings(ByRef ReportName As String, Optional ByVal blnIsBuiltin As Boolean = False) As Boolean
        Dim blnValueReturned As Boolean
        Try
            blnValueReturned = ReportFunctions.GetMainSettingsForPowerSearch(ReportName, CurrentPath("EVRENOSettings.src"), m_newStrDCName, m_newStrDomainName, m_permissionTypeForEdit, m_newStrBaseInfo, m_newPermissionAssignmentType, CheckActivityIfAny, m_blnIsFilterActivated, m_blnShowAllPermission, m_blnBlankGuid, accountMode, DurationMode, InactiveObj, bGroupMembers, m_blnDisplayGroup, True, "", "", m_newArrayUserGroupMemberSelected, m_newArrayUserGroupMemberObjectGuid, blnIsBuiltin)
            Return blnValueReturned
        Catch ex As Exception
            StartupHelpers.WriteToLog(m_strModule, "GetMainSettings", ex.Message, 0, "", "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads a search's permission rows and groups them by permission class into at most two
    ''' CategorizedPermissionClass objects. Example: rows with classes X, x, Y, Z give group one
    ''' with both X rows (compared ignoring case) and group two with the Y and Z rows. Returns True
    ''' and replaces lstValidAccess only when at least one row exists.
    ''' </summary>
    Private Function GetPermissions(ByRef ReportName As String, ByRef lstValidAccess As List(Of CategorizedPermissionClass), Optional ByVal blnIsBuiltin As Boolean = False) As Boolean
        Dim objSecondClass As CategorizedPermissionClass = Nothing
        Dim objPermissionInfo As PermissonInfo = Nothing
        Dim objFirstClass As CategorizedPermissionClass = Nothing
        Dim lstPermissions As List(Of CategorizedPermissionClass) = Nothing
        Dim lobjConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim strFirstPermissionClass As String = String.Empty
        Dim strSQL As String = String.Empty
        Try
            If ReportFunctions.OpenConnection(lobjConnection, CurrentPath("EVRENOSettings.src")) Then
                If blnIsBuiltin Then
                    ' Built-in templates keep their permissions in tblBuiltinPSPermissions, keyed
                    ' by BRID, which holds the template key.
                    strSQL = "Select [Permissions],[Object GUID],[Applies To],[ValidAccesses],[Permission Activity],[Permission Type],[Permission Class] from tblBuiltinPSPermissions where [BRID] = " & ReportFunctions.Quotes(ReportName)
                Else
                    strSQL = "Select [Permissions],[Object GUID],[Applies To],[ValidAccesses],[Permission Activity],[Permission Type],[Permission Class] from tblPowerSearchPermissions where [Power Search Name] = " & ReportFunctions.Quotes(ReportName)
                End If
                If ReportFunctions.OpenRecordSet(objRecordset, strSQL, lobjConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                    If Not objRecordset.EOF Then
                        lstPermissions = New List(Of CategorizedPermissionClass)
                        objFirstClass = New CategorizedPermissionClass
                        objSecondClass = New CategorizedPermissionClass
                        Do While Not objRecordset.EOF
                            ' The first row's class becomes the reference; each later row is
                            ' compared with it ignoring case.
                            If String.IsNullOrEmpty(strFirstPermissionClass) Then
                                strFirstPermissionClass = CStr(objRecordset("Permission Class").Value)
                            End If
                            If String.Compare(strFirstPermissionClass, CStr(objRecordset("Permission Class").Value), True) = 0 Then
                                FillPermissionInfo(objPermissionInfo, objRecordset, objFirstClass)
                            Else
                                ' Any class other than the first, however many different ones
                                ' appear, goes into objSecondClass.
                                FillPermissionInfo(objPermissionInfo, objRecordset, objSecondClass)
                            End If
                            objRecordset.MoveNext()
                        Loop
                        ReportFunctions.CloseConnection(objRecordset)
                        lstPermissions.Add(objFirstClass)
                        ' PermissionType is set by FillPermissionInfo only when a row is stored,
                        ' so an unused second group is left out.
                        If objSecondClass.PermissionType IsNot Nothing Then lstPermissions.Add(objSecondClass)
                        lstValidAccess = lstPermissions
                        lstPermissions = Nothing
                        ' The Finally below clears only local references; lstValidAccess already
                        ' points at the list, and the list keeps its groups.
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog(m_strModule, "GetPermissions", ex.Message, 0, "", "")
            Return False
        Finally
            ReportFunctions.CloseRecordset(objRecordset, True)
            ReportFunctions.CloseConnection(lobjConnection)
            lstPermissions = Nothing
            objFirstClass = Nothing
            objSecondClass = Nothing
            objPermissionInfo = Nothing
        End Try
        ' Reached when the connection or recordset did not open or had no rows; lstValidAccess is
        ' then left as it was.
        Return False
    End Function
    ''' <summary>
    ''' Stores one recordset row in a permission group, merging rows by their trimmed Object GUID.
    ''' Example: rows (" g1", P1) and ("g1", P2) produce one PermissonInfo under "g1" with
    ''' Permissions P1 and P2. Activity, applies-to and valid accesses come from the first of these
    ''' rows.
    ''' </summary>
    Private Sub FillPermissionInfo(ByRef objPermissionInfo As PermissonInfo, ByRef objRecordset As Object, ByRef objPermissionClass As CategorizedPermissionClass)
        Dim strObjectGuid, strPermission As String
        Dim strPermissionClass As String = String.Empty
        objPermissionInfo = New PermissonInfo
        strObjectGuid = CStr(objRecordset("Object GUID").Value)
        strObjectGuid = strObjectGuid.Trim()
        strPermissionClass = CStr(objRecordset("Permission Class").Value)
        strPermission = CStr(objRecordset("Permissions").Value)
        ' Only the first row for a GUID creates the entry and sets its details and the group's
        ' PermissionType; later rows only append their permission text.
        If Not objPermissionClass.colPermissionDetails.ContainsKey(strObjectGuid) Then
            objPermissionClass.colPermissionDetails.Add(strObjectGuid, objPermissionInfo)
            objPermissionInfo.Permissions.Add(strPermission)
            objPermissionInfo.PermissionActivity = CInt(objRecordset("Permission Activity").Value)
            objPermissionInfo.AppliesTo = CStr(objRecordset("Applies To").Value)
            objPermissionInfo.ValidAccesses = CInt(objRecordset("ValidAccesses").Value)
            objPermissionClass.PermissionType = strPermissionClass
            objPermissionInfo = Nothing
        Else
            objPermissionClass.colPermissionDetails(strObjectGuid).Permissions.Add(strPermission)
            objPermissionInfo = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Loads the chosen accounts of a saved search into a dictionary keyed by Account SID, with
    ''' Account Type stored in DomainName. Returns True whenever the recordset opened; with zero
    ''' rows the dictionary is not created and the caller's reference stays as passed. A repeated
    ''' SID makes Dictionary.Add throw, and the method returns False.
    ''' </summary>
    Private Function GetAccountInfo(ByRef ReportName As String, ByRef dicSelectedAccounts As Dictionary(Of String, ContainerInfo)) As Boolean
        Dim blnValueReturned As Boolean
        Dim objContainerInfo As ContainerInfo = Nothing
        Dim lobjConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim strAccountSID As String = String.Empty
        Dim strSQL As String = String.Empty
        Try
            If ReportFunctions.OpenConnection(lobjConnection, CurrentPath("EVRENOSettings.src")) Then
                strSQL = "Select [Account Name],[Account SID],[Account Type],[Account DN] from tblPowerSearchAccountsInfo where [Power Search Name] = " & ReportFunctions.Quotes(ReportName)
                If ReportFunctions.OpenRecordSet(objRecordset, strSQL, lobjConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                    If Not objRecordset.EOF Then
                        dicSelectedAccounts = New Dictionary(Of String, ContainerInfo)
                        Do While Not objRecordset.EOF
                            objContainerInfo = New ContainerInfo
                            objContainerInfo.ObjectName = CStr(objRecordset("Account Name").value)
                            objContainerInfo.DistinguishedName = CStr(objRecordset("Account DN").Value)
                            objContainerInfo.DomainName = CStr(objRecordset("Account Type").Value)
                            strAccountSID = CStr(objRecordset("Account SID").Value)
                            ' All four fields are already read, so advancing before the Add loses
                            ' nothing.
                            objRecordset.MoveNext()
                            dicSelectedAccounts.Add(strAccountSID, objContainerInfo)
                            objContainerInfo = Nothing
                        Loop
                    End If
                    ReportFunctions.CloseRecordset(objRecordset, True)
                    blnValueReturned = True
                End If
                ReportFunctions.CloseConnection(lobjConnection)
            End If
            Return blnValueReturned
        Catch ex As Exception
            StartupHelpers.WriteToLog(m_strModule, "GetAccountInfo", ex.Message, 0, "", "")
            Return False
        Finally
            ReportFunctions.CloseRecordset(objRecordset, True)
            ReportFunctions.CloseConnection(lobjConnection)
            objContainerInfo = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads a saved search's containers: DN, the Include SubContainers flag via CBool, and
    ''' Container Type stored in DomainName. Unlike GetAccountInfo, it returns True only when at
    ''' least one row exists. An exception sets the collection to Nothing.
    ''' </summary>
    Private Function GetContainerInfo(ByRef ReportName As String, ByRef colContainerInfo As Collection(Of ContainerInfo)) As Boolean
        Dim blnValueReturned As Boolean
        Dim objContainerInfo As ContainerInfo = Nothing
        Dim lobjConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim strSQL As String = String.Empty
        Try
            If ReportFunctions.OpenConnection(lobjConnection, CurrentPath("EVRENOSettings.src")) Then
                strSQL = "Select [ContainerDN],[Container Type],[Include SubContainers] from tblPowerSearchContainerInfo where [Power Search Name] = " & ReportFunctions.Quotes(ReportName)
                If ReportFunctions.OpenRecordSet(objRecordset, strSQL, lobjConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                    strSQL = String.Empty
                    If Not objRecordset.EOF Then
                        colContainerInfo = New Collection(Of ContainerInfo)
                        Do While Not objRecordset.EOF
                            objContainerInfo = New ContainerInfo
                            objContainerInfo.DistinguishedName = CStr(objRecordset("ContainerDN").value)
                            objContainerInfo.IncludeSubContainers = CBool(objRecordset("Include SubContainers").Value)
                            objContainerInfo.DomainName = CStr(objRecordset("Container Type").Value)
                            colContainerInfo.Add(objContainerInfo)
                            objContainerInfo = Nothing
                            objRecordset.MoveNext()
                        Loop
                        objContainerInfo = Nothing
                        blnValueReturned = True
                    End If
                    ReportFunctions.CloseRecordset(objRecordset, True)
                End If
                ReportFunctions.CloseConnection(lobjConnection)
            End If
            Return blnValueReturned
        Catch ex As Exception
            StartupHelpers.WriteToLog(m_strModule, "GetContainerInfo", ex.Message, 0, "", "")
            colContainerInfo = Nothing
            Return False
        Finally
            ReportFunctions.CloseRecordset(objRecordset, True)
            ReportFunctions.CloseConnection(lobjConnection)
            objContainerInfo = Nothing
            strSQL = String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Deletes the selected saved search after a Yes/No prompt that defaults to No. Rows are
    ''' removed from the main, container, accounts and permissions tables in turn, and the list is
    ''' then rebuilt with window drawing locked.
    ''' </summary>
    Private Sub btnDeleteCustomReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteCustomReport.Click
        Dim lblnReportState As Boolean
        Dim objReportState As ReportInfo.ReportStatus = ReportInfo.ReportStatus.ReportStateUnknown
        Dim lstrReportname As String = String.Empty
        Dim lstrPath2, lstrtableName As String
        Dim HWND As IntPtr
        Dim current_item As ListViewItem

        Try

            If SavedSearchTabs.SelectedTab Is SavedReportsTab Then
                If lvwCustomPSReports.SelectedItems.Count = 0 Then Exit Sub
                current_item = lvwCustomPSReports.SelectedItems.Item(0)
                If current_item IsNot Nothing Then
                    If current_item.ImageKey = "report" Then
                        lstrReportname = current_item.Text
                    End If
                End If

                If Not String.IsNullOrEmpty(lstrReportname) Then
                    'GetReportState returns its result in inverted logic.
                    If MsgBox("Are you sure you want to delete the report " & ReportFunctions.Quotes(lstrReportname) & "?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "EVRENO") = MsgBoxResult.Yes Then
                        lblnReportState = ReportConstants.gobjReportInfoMGR.GetReportState(lstrReportname, CType(2, ReportTypeEnum), objReportState)
                        ' Because Not applies to the comparison, deletion goes ahead when
                        ' GetReportState returns False or leaves the status at ReportStateUnknown;
                        ' any other outcome shows the in-use message.
                        If Not lblnReportState = True Or objReportState = ReportInfo.ReportStatus.ReportStateUnknown Or objReportState = ReportInfo.ReportStatus.ReportStateUnknown Then
                            lstrtableName = "tblPowerSearchMain"
                            lstrPath2 = "EVRENOSettings.src"
                            ' Each Zap call removes the rows matching the quoted search name from
                            ' one table, leaving the other three tables to their own calls.
                            ReportFunctions.Zap(lstrtableName, CurrentPath(lstrPath2), "[Power Search Name] = " & ReportFunctions.Quotes(lstrReportname))

                            lstrtableName = "tblPowerSearchContainerInfo"
                            lstrPath2 = "EVRENOSettings.src"
                            ReportFunctions.Zap(lstrtableName, CurrentPath(lstrPath2), "[Power Search Name] = " & ReportFunctions.Quotes(lstrReportname))

                            lstrtableName = "tblPowerSearchAccountsInfo"
                            lstrPath2 = "EVRENOSettings.src"
                            ReportFunctions.Zap(lstrtableName, CurrentPath(lstrPath2), "[Power Search Name] = " & ReportFunctions.Quotes(lstrReportname))

                            lstrtableName = "tblPowerSearchPermissions"
                            lstrPath2 = "EVRENOSettings.src"
                            ReportFunctions.Zap(lstrtableName, CurrentPath(lstrPath2), "[Power Search Name] = " & ReportFunctions.Quotes(lstrReportname))

                            HWND = Me.Handle
                            'Lock the window so that the listview is refreshed in one go instead of showing the items one by one.
                            ReportConstants.LockWindowUpdate(HWND.ToInt32)
                            LoadCustomReports(lvwCustomPSReports)
                            LoadDataFromSavedReportDatabase(CurrentPath("EVRENOSettings.src"), "tblPowerSearchMain", lvwCustomPSReports)
                            ' LoadDataFromSavedReportDatabase already shows the placeholder when
                            ' the table is empty; this check covers a recordset that failed to
                            ' open and left no rows.
                            If lvwCustomPSReports.Items.Count = 0 Then

                                LoadCustomReportsFromDB(lvwCustomPSReports)
                            End If
                            ' Passing 0 to the Win32 LockWindowUpdate releases the lock so the
                            ' rebuilt list is drawn.
                            ReportConstants.LockWindowUpdate(0)
                            If lvwCustomPSReports.Items.Count > 0 Then
                                lvwCustomPSReports.Items.Item(0).Selected = True
                            End If

                        Else
                            MsgBox("The report " & ReportFunctions.Quotes(lstrReportname) & Space(1) & "is currently in use. Please close the report window and try again.", MsgBoxStyle.Exclamation, "EVRENO")
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            StartupHelpers.WriteToLog(m_strModule, " btnDeleteCustomReport_Click", ex.Message, 0, "", "")
        End Try


    End Sub
    ''' <summary>
    ''' Edits the selected saved search. It uses the same credential steps as a run, builds a fresh
    ''' settings object with GetsettingsFilledForEditMode and opens the wizard in ModeEdit with the
    ''' search name. When the wizard closes, the item is selected again by key.
    ''' </summary>
    Private Sub btnEditClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnEditCustomReport.Click
        Dim objCustomPS As PowerSearchSettings = Nothing
        Dim current_item As ListViewItem = Nothing
        Dim strDCName As String
        Dim ObjAuthMode As DomainSelectionInfo.DcNameInputOption
        Dim strDescription As String
        Dim strUserName As String
        Dim strReportName As String
        Dim strReportData As String
        Dim bteVal As Boolean = True
        Try
            If SavedSearchTabs.SelectedTab Is SavedReportsTab Then
                If lvwCustomPSReports.SelectedItems.Count >= 1 Then
                    Cursor.Current = Cursors.WaitCursor
                    current_item = lvwCustomPSReports.SelectedItems.Item(0)

                    If current_item.ImageKey = "report" Then

                        strDCName = current_item.SubItems(1).Text
                        strDescription = current_item.SubItems(2).Text
                        If current_item.Tag IsNot Nothing Then strUserName = CType(current_item.Tag, String)
                        strReportName = current_item.Text
                        Dim strCreatedBy As String = UserName(strReportName)
                        ObjAuthMode = DCNameInputOption(strReportName)
                        current_item = Nothing
                        ' strReportData is handed to CheckAuthentication and then to
                        ' GetsettingsFilledForEditMode, which stores it as strPassWord.
                        If Not ReportFunctions.CheckAuthentication(strDCName, strUserName, strCreatedBy, strReportData, ObjAuthMode) Then Exit Sub
                        If String.Compare(strCreatedBy, My.User.Name, True) = 0 Then strCreatedBy = String.Empty
                        If GetsettingsFilledForEditMode(objCustomPS, strReportName, strDescription, strCreatedBy, strReportData) Then
                            ' Set here because GetsettingsFilledForEditMode does not set the DC
                            ' input option.
                            objCustomPS.DCInputOption = ObjAuthMode
                            If bteVal Then
                                objFrmPowerSearch = New PowerSearchForm
                                objFrmPowerSearch.WizardSettings = objCustomPS
                                objFrmPowerSearch.WizardMode = WizardEditModeEnum.ModeEdit
                                objFrmPowerSearch.ReportNameoForEditMode = strReportName
                                objFrmPowerSearch.ShowDialog()
                                objFrmPowerSearch.Dispose()
                                objFrmPowerSearch = Nothing
                                objCustomPS = Nothing
                                ' OnCustomReportSave may have rebuilt the list while the wizard
                                ' was open, so the item is found again by its key.
                                lvwCustomPSReports.Items.Item(strReportName).Selected = True
                            End If

                        End If
                    Else
                        Exit Sub
                    End If
                End If
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog(m_strModule, "btnEditClick", ex.Message, 0, "", "")
            ' Unlike the other handlers, Edit also shows the exception text to the user.
            MsgBox(ex.Message)

        Finally
            If objFrmPowerSearch IsNot Nothing Then
                objFrmPowerSearch = Nothing
            End If
            objCustomPS = Nothing
            current_item = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Builds edit-mode settings from the database into local variables only. The locals named like
    ''' form fields hide those fields, so a later Run's state is not disturbed. Returns True when
    ''' both the main settings and the permissions loaded; a failed container or account lookup
    ''' leaves those parts unset without failing the edit.
    ''' </summary>
    Private Function GetsettingsFilledForEditMode(ByRef objCustomPS As PowerSearchSettings, ByRef ReportName As String, ByRef strDescription As String, ByVal strCreatedBy As String, ByRef strReportData As String) As Boolean
        Dim blnValueReturned As Boolean
        Dim lblnValueReturned1 As Boolean
        Dim lObjlblnIncludeSID, lObjlblnIsFilterActivated, llblnShowAllPermission, lblnDisplayGroup, blnPermissiontype, blnShowSpecific, blnExcludeBuiltin As Boolean
        Dim lintPermissionAssignmentType As Short
        Dim lAccountSelectionType As AccountsSelectionEnum
        Dim lintStatusFilters As Integer
        Dim lInactiveObj As Object
        Dim lstrDCName, lstrDomainName, lstrStrBaseInfo, strPermissionType As String
        Dim strSavedReportName As String = ""
        Dim ReportDescription As String = ""
        Dim m_newArrayUserGroupMemberSelected As List(Of String) = Nothing
        Dim m_newArrayUserGroupMemberObjectGuid As List(Of String) = Nothing
        Dim m_NewarrayValidAccess As List(Of CategorizedPermissionClass) = Nothing
        Dim lcolNewContainerInfo As Collection(Of ContainerInfo) = Nothing
        Dim lDic_SelectedAccountsToIgnore As Dictionary(Of String, ContainerInfo) = Nothing

        Try
            ' A new object is created only when the caller passes Nothing, which btnEditClick
            ' always does.
            If objCustomPS Is Nothing Then objCustomPS = New PowerSearchSettings

            blnValueReturned = ReportFunctions.GetMainSettingsForPowerSearch(ReportName, CurrentPath("EVRENOSettings.src"), lstrDCName, lstrDomainName, strPermissionType, lstrStrBaseInfo, lintPermissionAssignmentType, blnShowSpecific, lObjlblnIsFilterActivated, llblnShowAllPermission, lObjlblnIncludeSID, lAccountSelectionType, lintStatusFilters, lInactiveObj, blnExcludeBuiltin, lblnDisplayGroup, True, strSavedReportName, ReportDescription, m_newArrayUserGroupMemberSelected, m_newArrayUserGroupMemberObjectGuid, False)
            ' Permissions are read even when the main settings failed; the non-short-circuit And
            ' below needs both results.
            blnPermissiontype = GetPermissions(ReportName, m_NewarrayValidAccess, False)

            If blnPermissiontype And blnValueReturned Then
                objCustomPS.strUserName = strCreatedBy
                objCustomPS.strPassWord = strReportData
                objCustomPS.strDCName = lstrDCName
                objCustomPS.strDomainName = lstrDomainName
                objCustomPS.ShowSpecific = blnShowSpecific
                objCustomPS.IsDelegationTasksSelected = lObjlblnIsFilterActivated
                objCustomPS.IsExactMatchForPermissions = llblnShowAllPermission
                objCustomPS.IncludeSID = lObjlblnIncludeSID
                objCustomPS.AccountSelectionType = lAccountSelectionType
                objCustomPS.AccountsStatusFilters = CType(lintStatusFilters, AccountsStatus)
                objCustomPS.IncludeGroupMemberShip = lblnDisplayGroup
                objCustomPS.ExcludeBuiltinSecurityPrincipals = blnExcludeBuiltin
                ' lInactiveObj is late-bound; its Denomination and Duration are read only when it
                ' exists.
                If Not lInactiveObj Is Nothing Then
                    objCustomPS.InactiveDenomination = lInactiveObj.Denomination
                    objCustomPS.InactiveDuration = lInactiveObj.Duration
                End If
                objCustomPS.PermissionAssignmentType = lintPermissionAssignmentType
                objCustomPS.SelectedPermissionsInfo = m_NewarrayValidAccess
                'assign the values from the arrays into the class.
                objCustomPS.SearchInfoItems.ObjTOSearch = m_newArrayUserGroupMemberObjectGuid
                objCustomPS.SearchInfoItems.SearchScope = lstrStrBaseInfo
                objCustomPS.SelectedPermissionType = strPermissionType
                objCustomPS.SelectedAceTypeInfo = m_newArrayUserGroupMemberSelected

                'Set the name of the report.
                objCustomPS.SearchName = ReportName
                objCustomPS.SearchDescription = strDescription

                ' Compared with case, and only this exact scope loads containers in edit mode,
                ' whereas the Run path loads them for any scope other than "Entire domain"
                ' ignoring case.
                If String.Compare(lstrStrBaseInfo, "Selected container", False) = 0 Then
                    lblnValueReturned1 = GetContainerInfo(ReportName, lcolNewContainerInfo)
                    If lblnValueReturned1 Then
                        If lcolNewContainerInfo IsNot Nothing Then objCustomPS.SearchInfoItems.SelectedContainerInfo = lcolNewContainerInfo
                    End If
                End If
                ' An empty account table leaves the dictionary Nothing, so AccountsInfo keeps its
                ' default.
                If lAccountSelectionType = AccountsSelectionEnum.SpecificAccounts Then
                    lblnValueReturned1 = GetAccountInfo(ReportName, lDic_SelectedAccountsToIgnore)
                    If lblnValueReturned1 Then
                        If lDic_SelectedAccountsToIgnore IsNot Nothing Then objCustomPS.AccountsInfo = lDic_SelectedAccountsToIgnore
                    End If
                End If

                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            StartupHelpers.WriteToLog(m_strModule, "GetsettingsFilledForEditMode", ex.Message, 0, "", "")
            Return False
        Finally
            ' Only the local references are cleared here; objCustomPS still holds the collections
            ' assigned to it.
            lcolNewContainerInfo = Nothing
            lDic_SelectedAccountsToIgnore = Nothing
            m_newArrayUserGroupMemberSelected = Nothing
            m_newArrayUserGroupMemberObjectGuid = Nothing
            m_NewarrayValidAccess = Nothing
        End Try
    End Function
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' The caller assigns its settings object before showing the dialog and reads the run results
    ''' from it after the dialog closes.
    ''' </summary>
    Public WriteOnly Property WizardSettings() As PowerSearchSettings
        Set(ByVal Value As PowerSearchSettings)
            m_objWizardSettings = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies the fields loaded by a successful run into the caller's settings object. Fields left
    ''' Nothing, such as containers and accounts for built-in templates, overwrite what the object
    ''' held.
    ''' </summary>
    Private Sub OpenFrmPowerSearch(ByRef strReportname As String, ByRef strReportDetails As String)


        m_objWizardSettings.ReportName = strReportname
        m_objWizardSettings.SearchDescription = strReportDetails
        m_objWizardSettings.IncludeSID = Me.m_blnBlankGuid
        m_objWizardSettings.IsDelegationTasksSelected = Me.m_blnIsFilterActivated
        m_objWizardSettings.IsExactMatchForPermissions = Me.m_blnShowAllPermission
        m_objWizardSettings.AccountSelectionType = accountMode
        ' The stored integer is cast straight to the AccountsStatus enumeration.
        m_objWizardSettings.AccountsStatusFilters = CType(DurationMode, AccountsStatus)
        If Not InactiveObj Is Nothing Then
            m_objWizardSettings.InactiveDuration = InactiveObj.Duration
            m_objWizardSettings.InactiveDenomination = InactiveObj.Denomination
        End If
        m_objWizardSettings.IncludeGroupMemberShip = Me.m_blnDisplayGroup
        m_objWizardSettings.ExcludeBuiltinSecurityPrincipals = Me.bGroupMembers
        m_objWizardSettings.ShowSpecific = Me.CheckActivityIfAny
        m_objWizardSettings.PermissionAssignmentType = Me.m_newPermissionAssignmentType
        m_objWizardSettings.SearchInfoItems.ObjTOSearch = Me.m_newArrayUserGroupMemberObjectGuid
        ' The search type is fixed to "All objects" for every run from this dialog.
        m_objWizardSettings.SearchInfoItems.SearchType = "All objects"
        m_objWizardSettings.SearchInfoItems.SearchScope = Me.m_newStrBaseInfo
        m_objWizardSettings.SearchInfoItems.SelectedContainerInfo = Me.m_newColContainerInfo
        m_objWizardSettings.SelectedAceTypeInfo = Me.m_newArrayUserGroupMemberSelected
        m_objWizardSettings.strDCName = Me.m_newStrDCName
        m_objWizardSettings.strDomainName = Me.m_newStrDomainName
        ' Empty user and password here mean the run uses the current Windows login.
        m_objWizardSettings.strUserName = m_strNewUserName
        m_objWizardSettings.strPassWord = m_newStrPassword
        m_objWizardSettings.CloseReason = m_CloseReason
        m_objWizardSettings.AccountsInfo = m_newDic_SelectedContainsInformation
        m_objWizardSettings.SelectedPermissionType = m_permissionTypeForEdit
        m_objWizardSettings.SelectedPermissionsInfo = m_NewarrayValidAccess
    End Sub

    ''' <summary>
    ''' Raised by the open wizard when it saves: the list is rebuilt from the database path it
    ''' reports, and the name is kept so it can be selected after the wizard closes.
    ''' </summary>
    Private Sub objFrmPowerSearch_OnCustomReportSave(ByVal ReportName As String, ByVal strDBPath As String) Handles objFrmPowerSearch.OnCustomReportSave
        LoadDataFromSavedReportDatabase(strDBPath, "tblPowerSearchMain", lvwCustomPSReports)
        m_sPowerSearchReportName = ReportName
    End Sub

    ''' <summary>
    ''' Shared by both lists. The button state follows whether a real row is selected, and the
    ''' details box is refreshed only while the Built-in tab is active, using the item Name, which
    ''' is the template key.
    ''' </summary>
    Private Sub lvwCustomPSReports_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwCustomPSReports.SelectedIndexChanged, lvwTemplates.SelectedIndexChanged
        Dim lvwSender As ListView = TryCast(sender, ListView)
        If lvwSender IsNot Nothing Then
            Dim state As Boolean = CheckListItemSelected(lvwSender)
            SetstateOfButtonsOnCustomReports(state)
            If SavedSearchTabs.SelectedTab Is BuiltinTab Then
                If lvwSender.SelectedItems.Count > 0 Then
                    LoadPermissionDetailsForSelectedBPS(lvwSender.SelectedItems.Item(0).Name, state)
                Else
                    LoadPermissionDetailsForSelectedBPS("", False)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each template's key becomes the item Name, later used as the BRID for settings and
    ''' permission lookups, and its value becomes the display text.
    ''' </summary>
    Private Sub LoadBuiltInReports()
        Dim iBuiltInPowerSearchMGRn As IBuiltInPowerSearchMGR = New EVRENOManager60.PowerSearch()
        Dim lstrItem As ListViewItem
        Dim kpReport As KeyValuePair(Of String, String)
        For Each kpReport In iBuiltInPowerSearchMGRn.BuiltinPowerSearchReports
            lstrItem = lvwTemplates.Items.Add(kpReport.Key, kpReport.Value, "report")
        Next
    End Sub



    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SavedSearchTabs.SelectedIndexChanged
        TogglebtnCustomReports()
    End Sub
    ''' <summary>
    ''' On the Built-in tab, New, Edit, Delete and View Details are disabled and only Run follows
    ''' the selection. On the Saved Reports tab, New is enabled and the other buttons follow the
    ''' saved list's selection.
    ''' </summary>
    Private Sub TogglebtnCustomReports()
        Dim state As Boolean
        Dim blnItemSelected As Boolean
        If SavedSearchTabs.SelectedTab Is BuiltinTab Then


            btnNewCustomReport.Enabled = False
            btnEditCustomReport.Enabled = False
            btnDeleteCustomReport.Enabled = False
            btnViewDetails.Enabled = False
            state = CheckListItemSelected(lvwTemplates)
            SetstateOfButtonsOnCustomReports(state)
        ElseIf SavedSearchTabs.SelectedTab Is SavedReportsTab Then

            btnNewCustomReport.Enabled = True
            blnItemSelected = CheckListItemSelected(lvwCustomPSReports)
            SetstateOfButtonsOnCustomReports(blnItemSelected)
        End If
    End Sub

    ''' <summary>
    ''' Applies the selection state to the buttons of the active tab; btnNewCustomReport is never
    ''' changed here.
    ''' </summary>
    Private Sub SetstateOfButtonsOnCustomReports(ByVal state As Boolean)
        If SavedSearchTabs.SelectedTab Is SavedReportsTab Then
            btnEditCustomReport.Enabled = state
            btnRun.Enabled = state
            btnViewDetails.Enabled = state
            btnDeleteCustomReport.Enabled = state
        ElseIf SavedSearchTabs.SelectedTab Is BuiltinTab Then
            btnRun.Enabled = state
        End If
    End Sub

    ''' <summary>
    ''' Declared without a return type, so it returns Object. It returns True only for a selected
    ''' row that is not the "warn" placeholder, and otherwise falls through to Nothing, which the
    ''' Boolean callers read as False.
    ''' </summary>
    Private Function CheckListItemSelected(ByVal curlistview As ListView)
        If curlistview.SelectedItems.Count > 0 Then
            If Not String.Equals(curlistview.SelectedItems.Item(0).ImageKey, "warn") Then
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Runs a built-in template. Domain, DC and credentials come from the connection manager
    ''' dialog, and the main settings and permissions are read by template key with the built-in
    ''' flag set. Containers and accounts are always stored as Nothing because these locals are
    ''' never filled, and the description is empty.
    ''' </summary>
    Private Sub RunBuiltinReports()
        Dim lblnValueReturned1 As Boolean
        Dim lblnValueReturned As Boolean
        Dim strUserName As String
        Dim strReportName As String
        Dim strReportKey As String
        Dim strDescription As String
        Dim lcolContainsInfo As Collection(Of ContainerInfo) = Nothing
        Dim lDic_SelectedAccounts As Dictionary(Of String, ContainerInfo) = Nothing
        Dim lstItem As ListViewItem = Nothing

        Try
            'set the wait cursor
            If lvwTemplates.SelectedItems.Count > 0 Then
                Cursor.Current = Cursors.WaitCursor
                lstItem = lvwTemplates.SelectedItems.Item(0)
                strReportName = lstItem.Text
                strReportKey = lstItem.Name
                Dim objConnection As DomainSelectionInfo = ReportFunctions.ShowConnectionManagerDialog()
                ' When the dialog returns an invalid selection, both flags stay False, nothing is
                ' opened and the form stays.
                If objConnection.IsDomainSelectionValid Then
                    With objConnection
                        m_newStrDCName = .DCName
                        m_newStrDomainName = .DomainName
                        strUserName = .UserName
                        ' Choosing the current Windows user clears both credentials so the run
                        ' uses the current login.
                        If String.Compare(strUserName, My.User.Name, True) = 0 Then
                            m_strNewUserName = String.Empty
                            m_newStrPassword = String.Empty
                        Else
                            m_strNewUserName = strUserName
                            m_newStrPassword = .AuthInfo
                        End If
                    End With
                    strDescription = String.Empty
                    ' The item Name (template key), not its display text, identifies the template
                    ' in the built-in tables.
                    lblnValueReturned1 = Me.GetMainSettings(strReportKey, True)
                    If lblnValueReturned1 Then
                        lblnValueReturned = GetPermissions(strReportKey, m_NewarrayValidAccess, True)
                    End If
                    Me.m_newColContainerInfo = lcolContainsInfo
                    Me.m_newDic_SelectedContainsInformation = lDic_SelectedAccounts
                    lDic_SelectedAccounts = Nothing
                    lcolContainsInfo = Nothing
                    m_CloseReason = -1
                End If
            Else
                Return
            End If

            ' Both the main settings and the permissions must have loaded before the caller's
            ' object is filled and the dialog closes.
            If lblnValueReturned1 And lblnValueReturned Then
                OpenFrmPowerSearch(strReportName, strDescription)
                'form will be closed automatically as its Modal
                Me.Close()
            End If


        Catch ex As Exception
            StartupHelpers.WriteToLog(m_strModule, "RunBuiltinReports", ex.Message, 0, "", "")
        Finally
            lstItem = Nothing
            lDic_SelectedAccounts = Nothing
            lcolContainsInfo = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Clears the details box, then either renders the template's permissions or shows a
    ''' placeholder. With setstate True, the built-in manager returns the template's settings for
    ''' reportKey, and InitializeRichTextBoxForPowerSearch draws them in the permissions-only mode
    ''' for built-in searches.
    ''' </summary>
    Private Sub LoadPermissionDetailsForSelectedBPS(ByVal reportKey As String, ByVal setstate As Boolean)
        Dim objBuildinReportMGRn As IBuiltInPowerSearchMGR
        Dim objPowerSearchsettings As PowerSearchSettings
        Try
            PermissionDetailsBox.Text = String.Empty
            If setstate Then
                objBuildinReportMGRn = New EVRENOManager60.PowerSearch
                objPowerSearchsettings = objBuildinReportMGRn.GetReportDetails(reportKey)
                ReportFunctions.InitializeRichTextBoxForPowerSearch(objPowerSearchsettings, PermissionDetailsBox, Nothing, ReportConstants.PermissionsDisplayMode.ShowPermissionsOnlyForBSP)
            Else

                ReportConstants.SetAsNormalText(PermissionDetailsBox, "             [No details available]")

            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog(0, ex.Message, m_strModule, "LoadPermissionDetailsForSelectedBPS", "")
        End Try

    End Sub

End Class
End Namespace
