' These are menu and toolbar click handlers for the main MDI window. Most of them refresh the
' window and then open a modal wizard or connection dialog. Each flow creates a settings or
' selection object, passes it to the dialog, and reads the same object back once ShowDialog
' returns. Only when that object shows the dialog was completed does the handler build a result
' form, make it an MDI child, show it and start its data collection. Many handlers are thin
' aliases that forward to a shared routine, so several menu items run the same flow. The file ends
' with a routine that deletes a scheduled task's rows from the settings database.
Imports System.ComponentModel
Imports System.DirectoryServices
Imports Microsoft.Win32
Imports App.Hosting
Imports EVRENO
Imports EVRENOManager60
Imports EVRENOManager60.Support
Imports System.Security.Principal
Imports MelteRio

Namespace Reporting
Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form


#Region " Declarations: Popup Menu handle for Grid Click "

    ''' <summary>
    ''' The preview item only repaints the main window, and only while an MDI child is active. With
    ''' no child open, the click does nothing.
    ''' </summary>
    Public Sub mnuPopupGridPreview_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PopupGridPreviewItem.Click, mnuFilePreview.Click

        If Not (ActiveMdiChild Is Nothing) Then
            Me.Refresh()
        End If

    End Sub

    'UPGRADE_WARNING: Event mnuPopupGridExportXLS.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub RefreshAndExportActiveChild(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ReportsMenuItem2.Click

        ' The export runs only while an MDI child is open, because mnuFileExport_Click is given no
        ' report of its own and works on whatever child is active.
        If Not (ActiveMdiChild Is Nothing) Then
            Me.Refresh()
            mnuFileExport_Click(eventSender, eventArgs)
        End If

    End Sub

    Private Sub RefreshAndRunActiveChildAction(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ViewMenuItem2.Click

        ' This mirrors the export handler: with no active child, no email is attempted.
        If Not (ActiveMdiChild Is Nothing) Then
            Me.Refresh()
            EmailActiveReport(eventSender, eventArgs)
        End If

    End Sub

    Private Sub RefreshAndRunSecondaryAction(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ToolsMenuItem2.Click

        ' OpenActiveReportCustomize runs only with an active child, after the main window has
        ' repainted.
        If Not (ActiveMdiChild Is Nothing) Then
            Me.Refresh()
            OpenActiveReportCustomize(eventSender, eventArgs)
        End If

    End Sub


#End Region

#Region " Declarations: Menubar Items click Savings & Etc "

    Private Sub RefreshAndNewPowerSearch(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintMenuItem2.Click
        ' mnuFileNewPowersearch_Click repaints again itself, so this extra refresh only affects
        ' painting before the handler runs.
        Me.Refresh()
        mnuFileNewPowersearch_Click(sender, e)
    End Sub

    ''' <summary>
    ''' This is an alias for SavePowerSearchReport; PreviewMenuItem and HelpMenuItem run the same
    ''' routine.
    ''' </summary>
    Private Sub SavePowerSearchHandler(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportMenuItem.Click
        SavePowerSearchReport(sender, e)
    End Sub

    ''' <summary>
    ''' This starts a new power search. It seeds the wizard with the last-used connection, runs the
    ''' wizard modally, and opens a results window only if the wizard reports completion. Failures
    ''' are logged and also shown in a message box.
    ''' </summary>
    Public Sub mnuFileNewPowersearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewPowersearchMenuItem.Click

        Dim lstrDomainName As String = String.Empty
        Dim lstrDCName As String = String.Empty
        Dim lstrConnectionObjectID As String = String.Empty
        Dim lstrUserName As String = String.Empty
        Dim lstrPassword As String = String.Empty
        Dim lobjConnectionObject As ReportPropertyStore
        Dim eConnectionOption As ConnectionManager.ConnectionOption
        Dim DCNameOPtion As DomainSelectionInfo.DcNameInputOption
        Dim blnIsPreviousConnectionPresent As Boolean
        Dim objWizardSettings As PowerSearchSettings = Nothing

        Try

            Me.Refresh()

            ' An empty or missing last-connection ID skips the whole seeding block, so the wizard
            ' opens with empty strings and default enum values.
            Dim lstrLastConnectionID As String = ReportConstants.gobjConnectionMGR.GetLastConnectionID

            If Not String.IsNullOrEmpty(lstrLastConnectionID) Then

                blnIsPreviousConnectionPresent = True
                ' A new connection is derived from the last one. If no new object ID comes back,
                ' the old ID itself is used for the lookup below.
                ReportFunctions.AddNewConnectionFromConnectionID(lstrLastConnectionID, lstrDomainName, lstrDCName, lstrConnectionObjectID)
                If String.IsNullOrEmpty(lstrConnectionObjectID) Then
                    lstrConnectionObjectID = lstrLastConnectionID
                End If
                ' When the lookup succeeds, the stored connection's properties replace the domain
                ' and DC names filled in above. A failed lookup keeps those names and leaves user
                ' name and password empty.
                If ReportConstants.gobjConnectionMGR.GetConnectionObject(lstrConnectionObjectID, lobjConnectionObject) Then
                    lstrDomainName = CStr(lobjConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName))
                    lstrDCName = CStr(lobjConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName))
                    lstrUserName = CStr(lobjConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName))
                    eConnectionOption = CType(lobjConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption), ConnectionManager.ConnectionOption)
                    DCNameOPtion = CType(lobjConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCNameInputOption), DomainSelectionInfo.DcNameInputOption)
                    lstrPassword = CStr(lobjConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword))
                    ' Only the local reference is cleared; the connection manager still holds the
                    ' stored object.
                    lobjConnectionObject = Nothing
                End If
            End If

            ' This settings object is the channel between wizard and results window: the wizard
            ' fills it, and the code after ShowDialog reads from it.
            objWizardSettings = New PowerSearchSettings
            objWizardSettings.WizardMode = EVRENOManager60.Support.Common.WizardEditModeEnum.ModeCreate

            ' Wizard mode is set both here and on the form, so the form and its settings object
            ' both start in create mode.
            My.Forms.PowerSearchForm.CurrentConnectionObjectID = lstrConnectionObjectID
            My.Forms.PowerSearchForm.IsPreviousConnectionPresent = blnIsPreviousConnectionPresent
            My.Forms.PowerSearchForm.DCInputOPtion = DCNameOPtion
            My.Forms.PowerSearchForm.UserName = lstrUserName
            My.Forms.PowerSearchForm.Password = lstrPassword
            My.Forms.PowerSearchForm.CurrentHostName = lstrDCName
            My.Forms.PowerSearchForm.CurrentDomainName = lstrDomainName
            My.Forms.PowerSearchForm.WizardSettings = objWizardSettings
            My.Forms.PowerSearchForm.WizardMode = EVRENOManager60.Support.Common.WizardEditModeEnum.ModeCreate
            My.Forms.PowerSearchForm.ShowDialog()
            ' Assigning Nothing to a My.Forms default instance disposes it, so the next run gets a
            ' fresh form and no values carry over from this one.
            My.Forms.PowerSearchForm = Nothing

            ' Only -1 opens a results window. Any other value, for example 0, ends the flow with
            ' nothing opened.
            If objWizardSettings.CloseReason = -1 Then
                Dim objfrmPowerSearchReports As New frmPowerSearchReports()
                objfrmPowerSearchReports.MdiParent = Me
                objfrmPowerSearchReports.WizardSettings = objWizardSettings
                ' For a new search the window title comes from SearchName. SavePowerSearchReport
                ' uses ReportName for this and shows SearchName as the description instead.
                objfrmPowerSearchReports.CurrentReportName = objWizardSettings.SearchName
                objfrmPowerSearchReports.UserName = objWizardSettings.strUserName
                objfrmPowerSearchReports.PassWord = objWizardSettings.strPassWord
                objfrmPowerSearchReports.DCName = objWizardSettings.strDCName
                objfrmPowerSearchReports.DomainName = objWizardSettings.strDomainName
                objfrmPowerSearchReports.SelectedAceTypeInfo = objWizardSettings.SelectedAceTypeInfo
                objfrmPowerSearchReports.SelectedPermissionsInfo = objWizardSettings.SelectedPermissionsInfo
                objfrmPowerSearchReports.SearchInfoItems = objWizardSettings.SearchInfoItems
                objfrmPowerSearchReports.Show()
                ' CollectData runs after Show, so the child window is already visible inside the
                ' MDI parent while data is gathered.
                objfrmPowerSearchReports.CollectData(False, False)
                objWizardSettings = Nothing
            End If

        Catch ex As Exception
            ' The error is logged and also shown in a message box, so the user sees why no window
            ' opened.
            StartupHelpers.WriteToLog("mdiEVRENO", " mnuFileNewPowersearch_Click", ex.Message, 0L, "", "")
            MsgBox(ex.Message)
        Finally
            ' The Finally block clears the local on every path, including the success path that
            ' already cleared it.
            objWizardSettings = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' This opens a saved or custom power search through frmCustomPowerSearch. The dialog picks
    ''' everything, including credentials and target, so no last connection is read first. Errors
    ''' are only logged, with no message box.
    ''' </summary>
    Private Sub SavePowerSearchReport(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpMenuItem.Click

        Dim objWizardSettings As PowerSearchSettings = Nothing
        Dim objfrmPowerSearchReports As frmPowerSearchReports = Nothing

        Try

            objWizardSettings = New PowerSearchSettings
            My.Forms.frmCustomPowerSearch.WizardSettings = objWizardSettings
            ' The dialog is disposed explicitly and then its default instance is cleared, so the
            ' next run starts from a fresh form.
            My.Forms.frmCustomPowerSearch.ShowDialog()
            My.Forms.frmCustomPowerSearch.Dispose()
            My.Forms.frmCustomPowerSearch = Nothing
            ' DoEvents processes pending window messages, such as repainting where the closed
            ' dialog was, before the results window is created.
            System.Windows.Forms.Application.DoEvents()
            ' As with a new power search, only a CloseReason of -1 opens the results window.
            If objWizardSettings.CloseReason = -1 Then
                objfrmPowerSearchReports = New frmPowerSearchReports()
                objfrmPowerSearchReports.MdiParent = Me
                objfrmPowerSearchReports.WizardSettings = objWizardSettings
                ' Here the window title uses ReportName, and SearchName becomes the description.
                objfrmPowerSearchReports.CurrentReportName = objWizardSettings.ReportName
                objfrmPowerSearchReports.SearchDescription = objWizardSettings.SearchName
                objfrmPowerSearchReports.UserName = objWizardSettings.strUserName
                objfrmPowerSearchReports.PassWord = objWizardSettings.strPassWord
                objfrmPowerSearchReports.DCName = objWizardSettings.strDCName
                objfrmPowerSearchReports.DomainName = objWizardSettings.strDomainName
                objfrmPowerSearchReports.SelectedAceTypeInfo = objWizardSettings.SelectedAceTypeInfo
                objfrmPowerSearchReports.SelectedPermissionsInfo = objWizardSettings.SelectedPermissionsInfo
                objfrmPowerSearchReports.SearchInfoItems = objWizardSettings.SearchInfoItems
                objfrmPowerSearchReports.Show()
                objfrmPowerSearchReports.CollectData(False, False)
                objWizardSettings = Nothing
            End If

        Catch ex As Exception
            ' A failure here is only written to the log; the user gets no message.
            StartupHelpers.WriteToLog("mdiEVRENO", "mnuFileSavePowersearch_Click", ex.Message, 0L, "", "")
        Finally
            objWizardSettings = Nothing
        End Try

    End Sub

    Private Sub SavePowerSearchMenuHandler(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreviewMenuItem.Click
        SavePowerSearchReport(sender, e)
    End Sub

    Private Sub NewPowerSearchMenuHandler(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem3.Click
        mnuFileNewPowersearch_Click(sender, e)
    End Sub

    Private Sub NewCustomReportMenuHandler(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScheduleMenuItem2.Click
        NewCustomReportWizard(sender, e)
    End Sub

    ''' <summary>
    ''' This runs the custom reports wizard, checks every value it returns, and opens a
    ''' CustomReportForm only if no required value is empty. It uses classic On Error handling, so
    ''' any runtime error jumps to ErrHandler, is logged, and resumes at ExitHandler for cleanup.
    ''' </summary>
    Private Sub NewCustomReportWizard(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportMenuItem.Click

        Dim lblnReturn As Boolean

        On Error GoTo ErrHandler

        Dim lobjViewCustomReportsWizard As ReportSelectionInfo
        Dim lobjDomainSelectionObject As DomainSelectionInfo
        Dim lobjBaseForm As CustomReportForm
        Dim lstrDomainName As String = ""
        Dim lstrConnectionObjectID As String = ""

        Dim lstrPrevHostName As String = ""
        ' Unlike the power search flow, this path does not check the last connection ID before
        ' deriving a new connection from it.
        Dim lstrLastConnectionID As String = ReportConstants.gobjConnectionMGR.GetLastConnectionID

        ' This adds a connection based on the last one. Its ID is what the cancel branch later
        ' compares against to decide whether to remove it.
        ReportFunctions.AddNewConnectionFromConnectionID(lstrLastConnectionID, lstrDomainName, lstrPrevHostName, lstrConnectionObjectID)

        If String.IsNullOrEmpty(lstrConnectionObjectID) Then
            lstrConnectionObjectID = lstrLastConnectionID
        End If

        ' The wizard reads ConnectionObjectID and TargetServerName from this object, and the code
        ' after ShowDialog reads its results back from the same object.
        lobjViewCustomReportsWizard = New ReportSelectionInfo

        lobjViewCustomReportsWizard.ConnectionObjectID = lstrConnectionObjectID
        lobjViewCustomReportsWizard.TargetServerName = lstrPrevHostName

        My.Forms.CustomReportsWizardForm.ReportSelectionInfoObject = lobjViewCustomReportsWizard
        My.Forms.CustomReportsWizardForm.ShowDialog()
        My.Forms.CustomReportsWizardForm = Nothing

        ' On completion the wizard may return a new domain selection. If that selection is valid,
        ' its connection ID and domain name replace the ones prepared above.
        If lobjViewCustomReportsWizard.IsDialogCanceled = False Then

            lobjDomainSelectionObject = lobjViewCustomReportsWizard.DomainSelectionInfoObject

            If lobjDomainSelectionObject IsNot Nothing Then

                If lobjDomainSelectionObject.IsDomainSelectionValid = True Then

                    ' The last ID is cleared only on this valid-selection path.
                    lstrLastConnectionID = String.Empty

                    lstrConnectionObjectID = lobjDomainSelectionObject.ConnectionObjectID()

                    ' An empty ID or domain name does not stop processing at once. It sets
                    ' lblnReturn, which blocks the form from opening at the next check.
                    If String.IsNullOrEmpty(lstrConnectionObjectID) Then
                        StartupHelpers.WriteToLog(0, "ConnectionObjectID is empty", "mdiEVRENO", "mnuFileNewCustomReport_Click", "")
                        lblnReturn = True
                    End If

                    lstrDomainName = String.Empty
                    lstrDomainName = lobjDomainSelectionObject.DomainName()

                    If String.IsNullOrEmpty(lstrDomainName) Then
                        StartupHelpers.WriteToLog(0, "Domain Name is empty", "mdiEVRENO", "mnuFileNewCustomReport_Click", "")
                        lblnReturn = True
                    End If

                End If

            Else

                ' With no domain selection object, the flag is reset to False, so the form opens
                ' with the connection and domain derived from the last connection.
                lblnReturn = False

            End If

            ' If the domain selection exists but is not valid, the flag stays at its initial False
            ' and the same fallback values are used.
            If lblnReturn = False Then

                ' The form is created before validation so each wizard value can be assigned and
                ' checked in the same step. It is shown only if every check below passes.
                lobjBaseForm = New CustomReportForm

                lobjBaseForm.CurrentConnectionObjectID = lstrConnectionObjectID
                lobjBaseForm.CurrentDomainName = lstrDomainName

                Dim lstrInternalSearchInfo As String

                'Start: Custom Reports
                lstrInternalSearchInfo = String.Empty
                ' Each of the four fields below follows the same pattern: copy it to the form,
                ' then log and set the flag if it is empty. So with two empty fields, both are
                ' logged, not just the first.
                lstrInternalSearchInfo = lobjViewCustomReportsWizard.CustomReportName
                lobjBaseForm.CurrentReportName = lstrInternalSearchInfo

                If String.IsNullOrEmpty(lstrInternalSearchInfo) Then
                    StartupHelpers.WriteToLog(0, "CustomReportName is empty", "mdiEVRENO", "mnuFileNewCustomReport_Click", "")
                    lblnReturn = True
                End If

                lstrInternalSearchInfo = String.Empty
                lstrInternalSearchInfo = lobjViewCustomReportsWizard.TargetServerName
                lobjBaseForm.CurrentHostName = lstrInternalSearchInfo

                If String.IsNullOrEmpty(lstrInternalSearchInfo) Then
                    StartupHelpers.WriteToLog(0, "TargetServerName is empty", "mdiEVRENO", "mnuFileNewCustomReport_Click", "")
                    lblnReturn = True
                End If

                lstrInternalSearchInfo = String.Empty
                lstrInternalSearchInfo = lobjViewCustomReportsWizard.ADObjectDisplayName
                lobjBaseForm.CurrentADObjectDisplayName = lstrInternalSearchInfo

                If String.IsNullOrEmpty(lstrInternalSearchInfo) Then
                    StartupHelpers.WriteToLog(0, "ADObjectDisplayName is empty", "mdiEVRENO", "mnuFileNewCustomReport_Click", "")
                    lblnReturn = True
                End If

                lstrInternalSearchInfo = String.Empty
                lstrInternalSearchInfo = lobjViewCustomReportsWizard.ADObjectClassName
                lobjBaseForm.CurrentADObjectClassName = lstrInternalSearchInfo

                If String.IsNullOrEmpty(lstrInternalSearchInfo) Then
                    StartupHelpers.WriteToLog(0, "ADObjectClassName is empty", "mdiEVRENO", "mnuFileNewCustomReport_Click", "")
                    lblnReturn = True
                End If

                ' If any check failed, lobjBaseForm is never shown. The user sees nothing, and the
                ' reason is only in the log.
                If lblnReturn = False Then

                    lobjBaseForm.Show()
                    lobjBaseForm.Refresh()

                    ' CollectData runs after Show and Refresh, so the form is visible and painted
                    ' before data collection starts.
                    lobjBaseForm.CollectData(False)

                End If

            End If

        Else

            ' Cancelling removes the connection added at the start under
            ' lstrConnectionObjectID, not the last connection it fell back to. The other paths
            ' never remove it.
            If lstrConnectionObjectID <> lstrLastConnectionID Then
                ReportConstants.gobjConnectionMGR.RemoveConnection(lstrConnectionObjectID)
            End If

        End If

' Both the normal path and the error path end here, so the wizard references and the domain
' selection dialog's default instance are cleared in every case.
ExitHandler:
        My.Forms.DomainSelectionForm = Nothing
        lobjDomainSelectionObject = Nothing
        lobjViewCustomReportsWizard = Nothing

        Exit Sub

ErrHandler:

        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mdiEVRENO", "mnuFileNewCustomReport_Click", "")

        ' Resume ExitHandler clears the error state and continues at the cleanup block instead of
        ' returning to the line that failed.
        Resume ExitHandler

    End Sub

    ''' <summary>
    ''' This lets the user pick an LDAP connection and then opens frmQuickReports in
    ''' custom-queries-only mode. Errors are logged and execution resumes at the shared cleanup.
    ''' </summary>
    Private Sub NewQuickReport(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingsMenuItem.Click

        On Error GoTo ErrHandler
        Dim lobjForm As frmQuickReports
        Dim lobjDomainSelectionObject As DomainSelectionInfo = New DomainSelectionInfo
        Dim lobjDomainSelectionForm As frmConnectionManager = New frmConnectionManager

        ' Removing the Azure, email settings and profile manager nodes limits this connection
        ' manager instance to directory connection setup. The same three removals are repeated in
        ' the account search, terminal services and action pane flows.
        lobjDomainSelectionForm.TvwADReportConfiguration.Nodes.Remove(lobjDomainSelectionForm.TvwADReportConfiguration.Nodes("AzureADReport"))
        lobjDomainSelectionForm.TvwADReportConfiguration.Nodes.Remove(lobjDomainSelectionForm.TvwADReportConfiguration.Nodes("EMailSettings"))
        lobjDomainSelectionForm.TvwADReportConfiguration.Nodes.Remove(lobjDomainSelectionForm.TvwADReportConfiguration.Nodes("ProfileManager"))
        ' The moniker type is set before the dialog opens so that the selection it produces uses
        ' an LDAP connection.
        lobjDomainSelectionObject.MonikerType = ReportConstants.MonikerType2.MonikerTypeLDAP
        lobjDomainSelectionForm.DomainSelectionObject = lobjDomainSelectionObject
        lobjDomainSelectionForm.ShowDialog()

        ' A cancelled dialog or an invalid selection opens nothing, but the ExitHandler cleanup
        ' still runs.
        If lobjDomainSelectionObject.IsDialogCanceled = False Then

            If lobjDomainSelectionObject.IsDomainSelectionValid Then
                lobjForm = New frmQuickReports()
                lobjForm.MdiParent = Me
                lobjForm.CurrentConnectionObjectID = lobjDomainSelectionObject.ConnectionObjectID
                lobjForm.CurrentDomainName = lobjDomainSelectionObject.DomainName
                lobjForm.CurrentHostName = lobjDomainSelectionObject.DCName
                ' ShowCustomQueriesOnly is set before Show, so the form is told to list only
                ' custom queries before it is displayed.
                lobjForm.ShowCustomQueriesOnly = True
                lobjForm.Show()
            End If

        End If


ExitHandler:
        My.Forms.DomainSelectionForm = Nothing
        lobjDomainSelectionObject = Nothing
        lobjDomainSelectionForm = Nothing

        ' The shared action-pane node key is reset on every exit, including after an error, so a
        ' later action pane click does not reuse a stale key.
        _actionPaneNodeKey = String.Empty

        Exit Sub

ErrHandler:

        ' The error goes to the log only, under the name mnuFileNewReport_Click rather than this
        ' routine's name.
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mdiEVRENO", "mnuFileNewReport_Click", "")

        Resume ExitHandler

    End Sub

    Private Sub NewCustomReportShortcut(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScheduleMenuItem.Click
        NewCustomReportWizard(sender, e)
    End Sub

    Private Sub NewQuickReportMenuHandler(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReportsMenuItem.Click
        NewQuickReport(sender, e)
    End Sub

    Private Sub NewQuickReportShortcut(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EmailMenuItem.Click
        NewQuickReport(sender, e)
    End Sub

    ''' <summary>
    ''' This opens the power export dialog for custom reports. It first checks that at least one
    ''' non-obsolete custom report exists, then stages the task data in the temporary database
    ''' before the dialog opens.
    ''' </summary>
    Public Sub mnuPowerExportCustomReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportCustomReportsMenuItem.Click

        Me.Refresh()

        Dim lngRecCount As Long
        Dim lobjTaskSettings As ReportTaskState
        Dim strTableName As String = "tblCustomReportMain"
        Dim strDBName As String = "EVRENOCustom.src"
        Dim lstrDBPath As String = EVRENOManager60.Support.Common.CurrentPath(strDBName)

        ' Only rows whose [Obsolete] column is 0 are counted. A table where every report is
        ' obsolete gives 0 and stops here with a message.
        lngRecCount = ReportFunctions.GetRecordCount(strTableName, lstrDBPath, "[Obsolete] = 0")

        If lngRecCount = 0 Then
            MsgBox("There are no Custom Reports available. Use the Custom Reports Wizard to create a new custom report. ", MsgBoxStyle.Information, "EVRENO")
            Exit Sub
        End If

        ' The task state is created only after the count check, so the empty case never touches
        ' the temporary database.
        lobjTaskSettings = New ReportTaskState
        lobjTaskSettings.Mode = "Create"

        lobjTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedCustomReport
        lobjTaskSettings.IsAzureReport = False

        ' The task data is moved into the temporary database before the dialog opens, which lets
        ' the dialog work on a staged copy for this task.
        ReportFunctions.MoveDataForTask(ReportConstants.TaskDataMoveTarget.MoveTaskDataToTempDatabase, lobjTaskSettings)

        ' SetPowerExportSelection runs on the default PowerExportForm instance before the task
        ' settings are assigned. Clearing that instance afterwards means the next export starts
        ' from a new form.
        SetPowerExportSelection()
        My.Forms.PowerExportForm.gTaskSettings = lobjTaskSettings
        My.Forms.PowerExportForm.ShowDialog()

        My.Forms.PowerExportForm = Nothing

    End Sub

    Private Sub PowerExportCustomReportsHandler(ByVal sender As Object, ByVal e As EventArgs) Handles ImportMenuItem2.Click
        ' The forwarded sender is mnuPowerExportCustom, not the clicked item, so the routine
        ' always sees the same source control whichever menu item triggered it.
        mnuPowerExportCustomReports_Click(mnuPowerExportCustom, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' This mirrors the custom reports export, but for custom LDAP queries.
    ''' </summary>
    Private Sub PowerExportCustomQueries(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshMenuItem.Click

        Dim lngRecCount As Integer
        Dim lobjCustomLDAP As PowerExportForm = New PowerExportForm

        Me.Refresh()

        Dim lobjTaskSettings As ReportTaskState
        Dim strTableName As String = "tblCustomQueryMain"
        Dim strDBName As String = "EVRENOSettings.src"

        Dim lstrDBPath As String = EVRENOManager60.Support.Common.CurrentPath(strDBName)

        ' Same rule as for custom reports, but counted over tblCustomQueryMain in
        ' EVRENOSettings.src.
        lngRecCount = ReportFunctions.GetRecordCount(strTableName, lstrDBPath, "[Obsolete] = 0")

        If lngRecCount = 0 Then
            MsgBox("There are no Custom LDAP Queries available. Use the Custom LDAP Queries Wizard to create a new report. ", MsgBoxStyle.Information, "EVRENO")
            Exit Sub
        End If

        ' The only differences from the custom reports path are the report type and the table the
        ' count came from. The staging and dialog steps are the same.
        lobjTaskSettings = New ReportTaskState
        lobjTaskSettings.Mode = "Create"
        lobjTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeCustomLDAPQueries
        lobjTaskSettings.IsAzureReport = False

        ReportFunctions.MoveDataForTask(ReportConstants.TaskDataMoveTarget.MoveTaskDataToTempDatabase, lobjTaskSettings)

        SetPowerExportSelection()
        My.Forms.PowerExportForm.gTaskSettings = lobjTaskSettings

        My.Forms.PowerExportForm.ShowDialog()
        My.Forms.PowerExportForm = Nothing

    End Sub

    Private Sub RefreshAndAccountSearch(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutMenuItem2.Click
        ' The account search flow runs after the main window repaints.
        Me.Refresh()
        RunAccountSearch(sender, e)
    End Sub

    'UPGRADE_WARNING: Event mnuAccountSearchReports.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub AccountSearchHandler(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveMenuItem2.Click
        ' This is an alias: SaveMenuItem2 and ServerMenuItem both run the same account search.
        RunAccountSearch(sender, e)
    End Sub

    'UPGRADE_WARNING: Event MenuItemAccountSearchReports.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub RunAccountSearch(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ServerMenuItem.Click

        ' This account search picks a connection, runs the AccountSearchForm wizard with a shared
        ' AccountSearchSettings object, and opens a results window only on completion. It has no
        ' error handler, so exceptions propagate to the caller.
        Dim lobjConnectionObject As ReportPropertyStore = Nothing

        Dim lobjSearchSettings As AccountSearchSettings
        Dim lobjDomainSelectionForm As frmConnectionManager
        Dim lobjDomainSelectionObject As DomainSelectionInfo
        Dim lobjfrmAccountSearchResults As frmAccountSearchReports


        lobjSearchSettings = Nothing
        lobjDomainSelectionForm = Nothing
        lobjDomainSelectionObject = Nothing


        lobjDomainSelectionObject = New DomainSelectionInfo
        lobjDomainSelectionForm = New frmConnectionManager

        lobjDomainSelectionForm.TvwADReportConfiguration.Nodes.Remove(lobjDomainSelectionForm.TvwADReportConfiguration.Nodes("AzureADReport"))
        lobjDomainSelectionForm.TvwADReportConfiguration.Nodes.Remove(lobjDomainSelectionForm.TvwADReportConfiguration.Nodes("EMailSettings"))
        lobjDomainSelectionForm.TvwADReportConfiguration.Nodes.Remove(lobjDomainSelectionForm.TvwADReportConfiguration.Nodes("ProfileManager"))


        lobjDomainSelectionForm.DomainSelectionObject = lobjDomainSelectionObject
        lobjDomainSelectionForm.ShowDialog()

        ' A cancelled dialog or an invalid selection skips the search entirely and falls through
        ' to disposing the connection dialog.
        If lobjDomainSelectionObject.IsDialogCanceled = False Then

            If lobjDomainSelectionObject.IsDomainSelectionValid Then

                lobjSearchSettings = New AccountSearchSettings

                My.Forms.AccountSearchForm.CurrentConnectionObjectID = lobjDomainSelectionObject.ConnectionObjectID
                My.Forms.AccountSearchForm.CurrentDomainName = lobjDomainSelectionObject.DomainName
                My.Forms.AccountSearchForm.CurrentHostName = lobjDomainSelectionObject.DCName
                My.Forms.AccountSearchForm.DCInputOPtion = lobjDomainSelectionObject.DCInputOption

                ' Explicit credentials are passed only for the specified-user option. The
                ' current-user option clears them. Any other option leaves whatever the form
                ' already holds.
                If lobjDomainSelectionObject.ConnectionOption = ConnectionManager.ConnectionOption.ConMGRConnectionOptionSpecifiedUser Then
                    My.Forms.AccountSearchForm.UserName = lobjDomainSelectionObject.UserName
                    My.Forms.AccountSearchForm.Password = lobjDomainSelectionObject.AuthInfo
                ElseIf lobjDomainSelectionObject.ConnectionOption = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser Then
                    My.Forms.AccountSearchForm.UserName = String.Empty
                    My.Forms.AccountSearchForm.Password = String.Empty
                End If

                My.Forms.AccountSearchForm.SearchSettings = lobjSearchSettings
                My.Forms.AccountSearchForm.ShowDialog()
                ' The search form's default instance is cleared after the dialog, so its user name
                ' and password are not kept for the next search.
                My.Forms.AccountSearchForm = Nothing

                ' As in the power search flows, -1 is the only close reason that opens the results
                ' window. The report name is left empty because an account search has no saved
                ' name.
                If lobjSearchSettings.CloseReason = -1 Then
                    lobjfrmAccountSearchResults = New frmAccountSearchReports()
                    lobjfrmAccountSearchResults.MdiParent = Me
                    lobjfrmAccountSearchResults.SearchSettings = lobjSearchSettings
                    lobjfrmAccountSearchResults.CurrentReportName = String.Empty
                    lobjfrmAccountSearchResults.UserName = lobjSearchSettings.strUserName
                    lobjfrmAccountSearchResults.PassWord = lobjSearchSettings.strPassWord
                    lobjfrmAccountSearchResults.DCName = lobjSearchSettings.strDCName
                    lobjfrmAccountSearchResults.DomainName = lobjSearchSettings.strDomainName
                    lobjfrmAccountSearchResults.SearchFilter = lobjSearchSettings.CurrentFilterList
                    lobjfrmAccountSearchResults.SelectedAccount = lobjSearchSettings.SelectedAccount
                    lobjfrmAccountSearchResults.Show()
                    lobjfrmAccountSearchResults.CollectData(False, False)
                End If

            End If

        End If


        ' The connection dialog is disposed on every path through this routine, including cancel.
        If Not (lobjDomainSelectionForm Is Nothing) Then
            lobjDomainSelectionForm.Dispose()
            lobjDomainSelectionForm = Nothing
        End If

        lobjDomainSelectionObject = Nothing

    End Sub

    ''' <summary>
    ''' This runs the terminal services report. It picks a connection, turns its credentials into a
    ''' user name and password, and passes them to the report form's constructor. Errors are logged
    ''' without a message box.
    ''' </summary>
    Private Sub RunTerminalServicesReport(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LogMenuItem2.Click

        Dim lobjfrmTSReports As frmTerminalServicesReports = Nothing
        Dim lobjDomainSelectionForm As frmConnectionManager = Nothing
        Dim lobjDomainSelectionObject As DomainSelectionInfo

        Dim lstrUserName As String
        Dim lstrPassword As String


        Try

            lobjDomainSelectionObject = New DomainSelectionInfo
            lobjDomainSelectionForm = New frmConnectionManager

            lobjDomainSelectionForm.DomainSelectionObject = lobjDomainSelectionObject

            lobjDomainSelectionForm.TvwADReportConfiguration.Nodes.Remove(lobjDomainSelectionForm.TvwADReportConfiguration.Nodes("AzureADReport"))
            lobjDomainSelectionForm.TvwADReportConfiguration.Nodes.Remove(lobjDomainSelectionForm.TvwADReportConfiguration.Nodes("EMailSettings"))
            lobjDomainSelectionForm.TvwADReportConfiguration.Nodes.Remove(lobjDomainSelectionForm.TvwADReportConfiguration.Nodes("ProfileManager"))

            lobjDomainSelectionForm.ShowDialog()
            ' The dialog is disposed right after use and its variable cleared, so the Finally
            ' block only disposes it if an exception is raised before this point.
            lobjDomainSelectionForm.Dispose()

            lobjDomainSelectionForm = Nothing
            If lobjDomainSelectionObject.IsDialogCanceled = False Then
                If lobjDomainSelectionObject.IsDomainSelectionValid Then

                    lstrUserName = String.Empty
                    lstrPassword = String.Empty

                    ' The strings are already empty, so only the specified-user option changes
                    ' them. This gives the constructor blank credentials for current-user and any
                    ' other option.
                    If lobjDomainSelectionObject.ConnectionOption = ConnectionManager.ConnectionOption.ConMGRConnectionOptionSpecifiedUser Then
                        lstrUserName = lobjDomainSelectionObject.UserName
                        lstrPassword = lobjDomainSelectionObject.AuthInfo
                    ElseIf lobjDomainSelectionObject.ConnectionOption = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser Then
                        lstrUserName = String.Empty
                        lstrPassword = String.Empty
                    End If

                    ' The DC name, domain and credentials go to the constructor, while the
                    ' connection ID is set afterwards as a property.
                    lobjfrmTSReports = New frmTerminalServicesReports(lobjDomainSelectionObject.DCName, lobjDomainSelectionObject.DomainName, lstrUserName, lstrPassword)
                    lobjfrmTSReports.CurrentConnectionID = lobjDomainSelectionObject.ConnectionObjectID
                    lobjfrmTSReports.MdiParent = Me
                    lobjfrmTSReports.Show()
                    lobjfrmTSReports.CollectData(False)

                End If
            End If

        Catch ex As Exception

            ' Failures only reach the log; the user sees no message.
            StartupHelpers.WriteToLog("mdiEVRENO", "mnuTerminalServicesReports_Click", ex.Message, 0L, "", "")

        Finally

            ' This Dispose runs only when an exception was raised before the dialog's explicit
            ' disposal, because that path already cleared the variable.
            If Not (lobjDomainSelectionForm Is Nothing) Then
                lobjDomainSelectionForm.Dispose()
            End If

        End Try

    End Sub

    'UPGRADE_WARNING: Event TerminalService.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub TerminalServicesHandler(ByVal sender As Object, ByVal e As EventArgs) Handles TerminalService.Click
        ' TerminalService and LogMenuItem2 both start the same terminal services flow.
        RunTerminalServicesReport(sender, e)
    End Sub

    'UPGRADE_WARNING: Event MenuItemTerminalServicesReports.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub TerminalServicesMenuHandler(ByVal sender As Object, ByVal e As EventArgs) Handles OpenMenuItem2.Click
        ' OpenMenuItem2 is a third entry point into RunTerminalServicesReport.
        RunTerminalServicesReport(sender, e)
    End Sub

    ''' <summary>
    ''' This compares two report files. The selection dialog fills CompareReportSettings with the
    ''' base file, the compare file and a report database name, and the comparison window is shown
    ''' only if the dialog closed with -1.
    ''' </summary>
    Private Sub RunCompareReports(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitButton.Click

        Dim lobjReportSettings As CompareReportSettings = Nothing
        ' The comparison form is created before the dialog runs but is set up and shown only on
        ' the completion path.
        Dim lobjfrmCompareReports As New frmCompareReports
        Try

            lobjReportSettings = New CompareReportSettings
            My.Forms.frmCompareRptSelection.ReportSettings = lobjReportSettings
            My.Forms.frmCompareRptSelection.ShowDialog()
            My.Forms.frmCompareRptSelection.Dispose()
            ' The selection dialog is disposed and its default instance cleared, so the next
            ' comparison starts with a fresh dialog.
            My.Forms.frmCompareRptSelection = Nothing
            System.Windows.Forms.Application.DoEvents()
            ' The three values are copied from the settings object before Show, so the comparison
            ' window has both files and the database name when it first loads.
            If lobjReportSettings.CloseReason = -1 Then

                lobjfrmCompareReports.MdiParent = Me
                lobjfrmCompareReports.BaseFile = lobjReportSettings.BaseFile
                lobjfrmCompareReports.CompareFile = lobjReportSettings.CompareFile
                lobjfrmCompareReports.ReportDBName = lobjReportSettings.ReportDBName
                lobjfrmCompareReports.Show()
            End If

        Catch ex As Exception
            ' Errors are logged only; no message box is shown.
            StartupHelpers.WriteToLog("mdiEVRENO", "CompareReports_Click", ex.Message, 0L, "", "")
        Finally
            ' These only clear local references. A comparison window that was already shown stays
            ' open as an MDI child.
            If Not (lobjReportSettings Is Nothing) Then lobjReportSettings = Nothing
            If Not (lobjfrmCompareReports Is Nothing) Then lobjfrmCompareReports = Nothing
        End Try

    End Sub

    'UPGRADE_WARNING: Event MenuItemCompareReports.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub CompareReportsHandler(ByVal sender As Object, ByVal e As EventArgs) Handles CloseMenuItem.Click
        ' CloseMenuItem and QuitMenuItem, despite their names, both open report comparison here.
        RunCompareReports(sender, e)
    End Sub

    'UPGRADE_WARNING: Event mnuCompareReports.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub CompareReportsMenuHandler(ByVal sender As Object, ByVal e As EventArgs) Handles QuitMenuItem.Click
        RunCompareReports(sender, e)
    End Sub

    ''' <summary>
    ''' This shows the action pane with the built-in reports and makes sure a connection is
    ''' available. If a last connection exists, a new connection is derived from it. If the last ID
    ''' is an empty string, the connection manager dialog is shown instead.
    ''' </summary>
    Private Sub ShowActionPaneForConnection(ByVal sender As Object,
                                       ByVal e As EventArgs) _
                                       Handles RunButton.Click

        Dim lobjDomainSelectionObject As DomainSelectionInfo = New DomainSelectionInfo
        Dim lstrDomainName As String
        Dim lstrLastConnectionID As String
        Dim lstrFirstConnectionID As String = String.Empty
        lstrDomainName = String.Empty
        Dim lstrHostName As String = String.Empty
        lstrLastConnectionID = ReportConstants.gobjConnectionMGR.GetLastConnectionID
        Dim lobjDomainSelectionForm As frmConnectionManager
        Dim lobjSearchSettings As AccountSearchSettings

        ' When the toolbar and pane are already visible and shown, the standard pane is brought
        ' forward here first. The steps below bring it forward again in every case.
        If ReportToolBar.Visible And fraActionPane.Visible And _actionPaneShown Then
            fraStandardAction.BringToFront()
        End If

        ' The built-in reports are loaded before the pane is marked active and made visible, so
        ' the pane never appears active with a stale list.
        LoadBuiltinReportsInActionPane()
        _actionPaneActive = True
        fraStandardAction.BringToFront()
        ' Sending the Azure pane back keeps the standard action frame on top in the shared area.
        AzurefraStandardAction.SendToBack()
        ReportToolBar.Visible = True
        fraActionPane.Visible = True

        ' The toggle handler runs only when the pane is not yet shown, so a pane that is already
        ' open is not closed by this click.
        If Not _actionPaneShown Then
            OnActionPaneToggleClick(sender, New System.EventArgs)
        End If

        ' A Nothing ID skips both branches. A non-empty ID derives a new connection. An empty
        ' string opens the connection manager.
        If lstrLastConnectionID IsNot Nothing Then
            If lstrLastConnectionID <> "" Then
                'Adding New Connection to the Connection Manager
                'Using the Previously selected connection's Information
                ReportFunctions.AddNewConnectionFromConnectionID(lstrLastConnectionID, lstrDomainName, lstrHostName, lstrFirstConnectionID)
            Else
                ' This is the first-run case with no stored last connection. The user is asked to
                ' define one in a connection manager that has the three non-directory nodes
                ' removed.
                lobjDomainSelectionForm = New frmConnectionManager
                lobjSearchSettings = Nothing
                lobjDomainSelectionForm.TvwADReportConfiguration.Nodes.Remove(lobjDomainSelectionForm.TvwADReportConfiguration.Nodes("AzureADReport"))
                lobjDomainSelectionForm.TvwADReportConfiguration.Nodes.Remove(lobjDomainSelectionForm.TvwADReportConfiguration.Nodes("EMailSettings"))
                lobjDomainSelectionForm.TvwADReportConfiguration.Nodes.Remove(lobjDomainSelectionForm.TvwADReportConfiguration.Nodes("ProfileManager"))
                lobjDomainSelectionForm.DomainSelectionObject = lobjDomainSelectionObject
                lobjDomainSelectionForm.ShowDialog()

                ' Cancel leaves the routine at once. The pane is already shown, but no connection
                ' is created.
                If lobjDomainSelectionObject.IsDialogCanceled Then
                    Exit Sub
                End If

                ' The last connection ID is read again after the dialog, so the value now reflects
                ' any connection the user just added.
                lstrLastConnectionID = ReportConstants.gobjConnectionMGR.GetLastConnectionID
            End If
        End If

    End Sub

    ''' <summary>
    ''' Deletes a scheduled task's rows from three tables in EVRENOSettings.src, matched by [Task
    ''' Name].
    ''' </summary>
    Public Sub DeleteTaskFromDB(ByVal TaskName As String)
        ' The routine uses late-bound ADO objects created by ProgID, so member calls such as Open,
        ' Execute and State are resolved at run time.
        Dim lstrDBPath As String = String.Empty
        Dim lstrDBName As String
        Dim lstrTableName As String = ""
        Dim conADO As Object
        Dim rs As Object

        conADO = Nothing
        rs = Nothing

        Try

            lstrDBName = "EVRENOSettings.src"
            lstrDBPath = EVRENOManager60.Support.Common.CurrentPath(lstrDBName)

            conADO = CreateObject("ADODB.Connection")
            ' The database path comes from CurrentPath for the settings file and is opened through
            ' the Jet 4.0 OLE DB provider.
            conADO.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & lstrDBPath)

            ' ADO's State is 0 when closed, so a connection that failed to open skips all deletes.
            If conADO.State Then
                ' An empty or missing task name opens and closes the connection without deleting
                ' anything.
                If Not String.IsNullOrEmpty(TaskName) Then
                    ' 128 is ADO's adExecuteNoRecords, so no recordset is built for these deletes.
                    ' The four statements run one after another without a transaction, so a
                    ' failure after the first leaves the earlier deletes in place.
                    conADO.Execute("Delete * from [tblScheduleMain] where [Task Name] = " & ReportFunctions.Quotes(TaskName), , 128)
                    conADO.Execute("Delete * from [tblScheduledReports] where [Task Name] = " & ReportFunctions.Quotes(TaskName), , 128)
                    conADO.Execute("Delete * from [tblScheduledHosts] where [Task Name] = " & ReportFunctions.Quotes(TaskName), , 128)
                    ' Unlike the three deletes above, this one passes the task name as a parameter
                    ' through ExecuteWithParameters instead of building it into the SQL text.
                    ReportFunctions.ExecuteWithParameters(conADO, "Delete * from [tblExportSettings] where [Task Name] = ?", TaskName)
                End If
                ' The connection is closed here on the success path, so the State check in the
                ' cleanup below finds it closed and only clears the reference.
                conADO.Close()
            End If

            ' rs is never assigned in this routine, so this block only clears a variable that is
            ' already Nothing.
            If Not (rs Is Nothing) Then
                If rs.State Then
                    rs.Close()
                End If
                rs = Nothing
            End If

            ' This covers the case where the open failed or State reported closed, and it releases
            ' the COM reference in every case.
            If Not (conADO Is Nothing) Then
                If conADO.State Then
                    conADO.Close()
                End If
                conADO = Nothing
            End If

        Catch ex As Exception
            ' Errors are logged and swallowed, so the caller cannot tell whether any of the task's
            ' rows were removed.
            StartupHelpers.WriteToLog("mdiEVRENO", "DeleteTaskFromDB", ex.Message, 0L, "", "")
        End Try
    End Sub

#End Region


End Class
End Namespace
