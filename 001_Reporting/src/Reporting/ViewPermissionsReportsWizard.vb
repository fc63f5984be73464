' Runs a two-step wizard dialog for picking a saved permissions report and then the domain
' controller it should run against. Step 1 lists reports from the permissions report store and
' lets the user create, edit, delete or view them, and step 2 reads the chosen report's stored
' domain scan option and asks for a server. The caller must assign ReportSelectionInfoObject
' before the form loads, because that PermissionsReportOptions object is both the input (a report
' to preselect, an existing connection ID) and the output (report name, type, server, connection,
' cancel flag). miCurrentStep drives ToggleFrames, DisplayInfoLabels, DisplayInfoText and
' UpdateNextButton. The child PermissionsReportWizard reports saves through an event that sets
' fields, and these are read only after its modal dialog returns.
Option Strict Off
Option Explicit On
Namespace Reporting
Friend Class ViewPermissionsReportsWizard
    Inherits System.Windows.Forms.Form
    '=========================================================================
    'Constants used in the form
    '=========================================================================
    Private Const mc_ModuleName As String = "frmViewPermissionsReportsWizard"
    ''' <summary>
    ''' Step numbers that DisplayInfoLabels and DisplayInfoText compare with miCurrentStep to pick
    ''' the caption and help text, so they must match the values 1 and 2 that the step counter
    ''' takes.
    ''' </summary>
    Private Const miNoHelpFirstSetup As Short = 1
    Private Const miNoHelpSecondSetup As Short = 2
    ''' <summary>
    ''' Shown in lblAction, which Load places just to the right of lblInfo, so the header reads like
    ''' "Step 1 of 2: Report Selection".
    ''' </summary>
    Private Const mc_strSTEP_ONE = ": Report Selection"
    Private Const mc_strSTEP_TWO = ": Domain Controller Selection"
    Private Const mc_strInfo_STEP_ONE = "Select any report from the list of reports to proceed. This window shows the list of permissions reports available. Click New to create a new permissions report. Click Edit to modify the selected report. Click Delete to delete any selected permissions report. Select a permissions report, and then click View Details to view settings of the selected report."
    Private Const mc_strInfo_STEP_TWO = "Select a domain controller for which you would like to generate the permissions report. Click 'Select' button to specify a domain controller."
    Private Const mc_strDOMAIN_NA_CONSTANT As String = "Not Applicable"

    '=========================================================================
    'private variables used in the form
    '=========================================================================
    Private mblnDoNotReentrantActivate As Boolean
    ''' <summary>
    ''' Starts at 0 in Load and is moved to 1 at once by the programmatic Next click. After that,
    ''' Back and Next keep it within 1 to miTotalSteps.
    ''' </summary>
    Private miCurrentStep As Short
    ''' <summary>
    ''' Set to 2 in Load. When miCurrentStep reaches this value, ToggleFrames relabels Next as
    ''' Finish.
    ''' </summary>
    Private miTotalSteps As Short
    ''' <summary>
    ''' Caller-owned options object that is read for preselection and connection reuse and written
    ''' with the final choice. Load dereferences it without a check, so it must be set first.
    ''' </summary>
    Private mobjReportSelectionInfo As PermissionsReportOptions
    ''' <summary>
    ''' Declared WithEvents so OnPermissionsReportSave is handled while the child dialog is modal.
    ''' Setting it to Nothing after ShowDialog also detaches the handler.
    ''' </summary>
    Private WithEvents mobjfrmNewPRWizard As PermissionsReportWizard
    ''' <summary>
    ''' Name of the report saved by the child wizard. After a reload it is lowercased and used as
    ''' the list item key to reselect that report.
    ''' </summary>
    Private mstrLastValidPermissionsReportName As String
    ''' <summary>
    ''' Receives the report type value passed by the save event.
    ''' </summary>
    Private miLastValidPermissionsReportSaveID As Short
    ''' <summary>
    ''' Filled from the stored domain scan option of the selected report when step 2 is shown.
    ''' </summary>
    Private miPermissionsReportType As Short
    ''' <summary>
    ''' Target domain read from the selected report's scan option. A stored connection is reused
    ''' only when its domain matches this name, compared case-insensitively.
    ''' </summary>
    Private mstrDomainName As String
    ''' <summary>
    ''' Read with the domain in step 2. It pre-fills txtServerName and serves as the DC name
    ''' whenever the current user's credentials are used instead of a stored connection.
    ''' </summary>
    Private mstrEnterpriseName As String
    ''' <summary>
    ''' Set True only by the save event. New and Edit check it after the child dialog closes and
    ''' reset it, so the list is reloaded only when something was actually saved.
    ''' </summary>
    Private mblnPermissionsReportSaved As Boolean
    '===============================================================================
    'Handles the Click Event of the cmdDeletePermissionsReport control.
    '===============================================================================
    Private Sub cmdDeletePermissionsReport_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdDeletePermissionsReport.Click
        ' Any runtime error is logged at SubError and then resumes at Failure. That path always
        ' refreshes the buttons and releases the window update lock, so the form is never left
        ' frozen.
        On Error GoTo SubError


        Dim sReportName As String = ""
        Dim blnReportLocked As Boolean
        Dim objReportState As ReportInfo.ReportStatus = ReportInfo.ReportStatus.ReportStateUnknown
        Dim lsiReportSelected As System.Windows.Forms.ListViewItem
        Dim sReportID As String = ""
        Dim _FilterInfo As SavedFilterManager


        ' With no selection there is nothing to delete, and the buttons are left as they are.
        If (Me.lvwPermissionsReports.SelectedItems.Count = 0) Then
            Exit Sub
        End If

        lsiReportSelected = Me.lvwPermissionsReports.SelectedItems.Item(0)

        If (Not lsiReportSelected Is Nothing) Then
            ' Only items with the "report" image key yield a name. Any other item leaves
            ' sReportName empty, and the whole delete is skipped.
            If (lsiReportSelected.ImageKey = "report") Then
                sReportName = lsiReportSelected.Text
            End If
        End If


        If Not String.IsNullOrEmpty(sReportName) Then
            ' DefaultButton2 makes No the default, so pressing Enter on the prompt does not
            ' delete.
            If (MsgBox("Are you sure you want to delete the report " & ReportFunctions.Quotes(sReportName) & "?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "EVRENO") = MsgBoxResult.Yes) Then

                ' Asks the report info manager whether this report is currently open. The returned
                ' lock flag and the state it reports decide below whether deletion may go ahead.
                blnReportLocked = ReportConstants.gobjReportInfoMGR.GetReportState(sReportName, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedPermissionsReport, objReportState)

                ' Deletion proceeds when the report is not locked or its state is unknown.
                ' Otherwise the user is told that the report is in use, and nothing is removed.
                If ((Not blnReportLocked) Or (objReportState = ReportInfo.ReportStatus.ReportStateUnknown) Or _
                                          (objReportState = ReportInfo.ReportStatus.ReportStateUnknown)) Then

                    ' Each Zap call removes the rows matching the quoted report name from one
                    ' table of the permissions report store. The six calls clear the main row,
                    ' field details, object list, domain scan option, user list and container
                    ' list.
                    Call ReportFunctions.Zap("tblPermissionRptMain", EVRENOManager60.Support.Common.CurrentPath("EVRENOPermissionsRpt.src"), "[Report Name] = " & ReportFunctions.Quotes(sReportName))
                    Call ReportFunctions.Zap("tblPermissionRptFieldDetails", EVRENOManager60.Support.Common.CurrentPath("EVRENOPermissionsRpt.src"), "[Report Name] = " & ReportFunctions.Quotes(sReportName))
                    Call ReportFunctions.Zap("tblPermissionRptObjectList", EVRENOManager60.Support.Common.CurrentPath("EVRENOPermissionsRpt.src"), "[Report Name] = " & ReportFunctions.Quotes(sReportName))
                    Call ReportFunctions.Zap("tblPermissionRptDomainScanOption", EVRENOManager60.Support.Common.CurrentPath("EVRENOPermissionsRpt.src"), "[Report Name] = " & ReportFunctions.Quotes(sReportName))
                    Call ReportFunctions.Zap("tblPermissionRptADUserList", EVRENOManager60.Support.Common.CurrentPath("EVRENOPermissionsRpt.src"), "[Report Name] = " & ReportFunctions.Quotes(sReportName))
                    Call ReportFunctions.Zap("tblPermissionRptADContainerList", EVRENOManager60.Support.Common.CurrentPath("EVRENOPermissionsRpt.src"), "[Report Name] = " & ReportFunctions.Quotes(sReportName))

                    ' The filter manager is given the application path before
                    ' DeleteFilterForReport, which removes the saved filter for this report name
                    ' and type.
                    _FilterInfo = New SavedFilterManager
                    _FilterInfo.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, _
                                        EVRENOManager60.Support.Common.CurrentPath(""))


                    _FilterInfo.DeleteFilterForReport(sReportName, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedPermissionsReport)

                    ' Removes scheduled entries from the settings store whose Report ID equals the
                    ' report name and whose Report Type equals the object-based permissions type
                    ' value.
                    Call ReportFunctions.Zap("tblScheduledReports", EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src"), "[Report ID] = " & ReportFunctions.Quotes(sReportName) & " AND [Report Type] = " & EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedPermissionsReport)

                    ' Criteria are deleted only when a criteria record exists for this report. The
                    ' lookup also supplies the sReportID passed to DeleteReportFilterCriteria.
                    If (ReportFunctions.GetReportCriteriaInfo(String.Empty, sReportName, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedPermissionsReport, sReportID) = True) Then
                        Call ReportFunctions.DeleteReportFilterCriteria(sReportID)
                        Call ReportFunctions.Zap("[tblReportFilterCriteria]", EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src"), "[Report ID] = " & ReportFunctions.Quotes(sReportName))
                    End If

                    ' Locks repainting while the list is cleared and reloaded to avoid flicker.
                    ' The matching LockWindowUpdate(0) comes right after the reload and again at
                    ' Failure, in case an error interrupts the reload.
                    ReportConstants.LockWindowUpdate(Me.Handle.ToInt32)

                    ' The list is reset and then filled again from the store, so the deleted
                    ' report disappears.
                    Call ReportFunctions.InitializePermissionsReportsListView(Me.lvwPermissionsReports)
                    Call ReportFunctions.LoadPermissionsReportsFromDB(EVRENOManager60.Support.Common.CurrentPath("EVRENOPermissionsRpt.src"), Me.lvwPermissionsReports)

                    ' An empty list is handed to InvalidatePermissionsReportsListView instead of
                    ' being left blank.
                    If (Me.lvwPermissionsReports.Items.Count = 0) Then
                        Call ReportFunctions.InvalidatePermissionsReportsListView(Me.lvwPermissionsReports)
                    End If

                    ReportConstants.LockWindowUpdate(0)

                    ' Selecting the first remaining item and routing it through the selection
                    ' handler keeps Next and the report buttons in step with the new list.
                    If (Me.lvwPermissionsReports.Items.Count > 0) Then
                        Me.lvwPermissionsReports.Items.Item(0).Selected = True
                        Call frmViewPermissionsReportsWizard_SelectReportFromList(Me.lvwPermissionsReports.SelectedItems.Item(0))
                    End If
                Else
                    Call MsgBox("The report " & ReportFunctions.Quotes(sReportName) & Space(1) & "is currently in use. Please close the report window and try again.", MsgBoxStyle.Exclamation, "EVRENO")
                End If
            End If
        End If

Failure:

        ' Reached after a delete, a No answer, a locked report or an error, so button states
        ' always reflect the final list.
        Call UpdatePermissionsReportsButtons()

        Call UpdateNextButton()

        _FilterInfo = Nothing

        ReportConstants.LockWindowUpdate(0)

        Exit Sub

SubError:
        Call StartupHelpers.WriteToLog(Err.Number, Err.Description, mc_ModuleName, "cmdDeletePermissionsReport_Click", "")
        Resume Failure
    End Sub
    '===============================================================================
    'Handles the Click Event of the cmdEditPermissionsReport control.
    '===============================================================================
    Private Sub cmdEditPermissionsReport_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdEditPermissionsReport.Click
        ' Filled from the category column by GetPermissionsReportTypeFromCategoryName and handed
        ' to the child wizard.
        Dim iReportType As Short = 0
        On Error GoTo SubError

        Dim lsiReportSelected As System.Windows.Forms.ListViewItem
        Dim sSelectedReportName As String
        Dim sReportDescription As String
        Dim sCategoryName As String


        If (Me.lvwPermissionsReports.SelectedItems.Count = 0) Then
            Exit Sub
        End If

        lsiReportSelected = Me.lvwPermissionsReports.SelectedItems.Item(0)

        ' These are cleared before the child wizard opens, so only a save made in this session can
        ' trigger the reload and reselection below.
        mstrLastValidPermissionsReportName = String.Empty
        miLastValidPermissionsReportSaveID = 0
        mblnPermissionsReportSaved = False


        If (Not lsiReportSelected Is Nothing) Then
            If (lsiReportSelected.ImageKey = "report") Then
                sSelectedReportName = lsiReportSelected.Text
                ' Column layout assumed throughout the form: the item text is the name, subitem 1
                ' is the category and subitem 2 is the description.
                sReportDescription = lsiReportSelected.SubItems.Item(2).Text
                sCategoryName = lsiReportSelected.SubItems.Item(1).Text

                ' The editor opens only when the category maps to a known report type. Otherwise
                ' the click does nothing beyond the selection refresh at Failure.
                If (ReportFunctions.GetPermissionsReportTypeFromCategoryName(sCategoryName, iReportType)) Then

                    mobjfrmNewPRWizard = New PermissionsReportWizard

                    mobjfrmNewPRWizard.PermissionsReportName = sSelectedReportName
                    mobjfrmNewPRWizard.PermissionReportDescription = sReportDescription
                    mobjfrmNewPRWizard.PermissionsReportType = iReportType
                    ' Edit mode with the name, description and type preset, so the child wizard
                    ' loads the existing report instead of starting blank.
                    mobjfrmNewPRWizard.WizardMode = EVRENOManager60.Support.Common.WizardEditModeEnum.ModeEdit

                    ' Modal call. While it runs, OnPermissionsReportSave may set
                    ' mblnPermissionsReportSaved and the last saved name.
                    Call mobjfrmNewPRWizard.ShowDialog()

                    ' Dropping the reference detaches the WithEvents handler until the next New or
                    ' Edit.
                    mobjfrmNewPRWizard = Nothing

                    Me.Refresh()

                End If
            End If
        End If


        ' The list is reloaded only when the child wizard reported a save. Cancelling leaves the
        ' list and its selection untouched.
        If (mblnPermissionsReportSaved = True) Then

            mblnPermissionsReportSaved = False

            ReportConstants.LockWindowUpdate(Me.Handle.ToInt32)

            Call ReportFunctions.InitializePermissionsReportsListView(Me.lvwPermissionsReports)
            Call ReportFunctions.LoadPermissionsReportsFromDB(EVRENOManager60.Support.Common.CurrentPath("EVRENOPermissionsRpt.src"), Me.lvwPermissionsReports)

            If (Me.lvwPermissionsReports.Items.Count > 0) Then
                ' The first item is selected as a fallback. The saved report is then selected by
                ' its lowercased name as the item key, so a report saved as "Admins" is found
                ' under the key "admins".
                Me.lvwPermissionsReports.Items.Item(0).Selected = True

                If Not String.IsNullOrEmpty(mstrLastValidPermissionsReportName) Then
                    Me.lvwPermissionsReports.Items.Item(LCase(mstrLastValidPermissionsReportName)).Selected = True
                End If
            End If
        End If

' The normal path also falls through here, so the selected item always updates the buttons and is
' scrolled into view.
Failure:
        If (Me.lvwPermissionsReports.SelectedItems.Count > 0) Then
            Call frmViewPermissionsReportsWizard_SelectReportFromList(Me.lvwPermissionsReports.SelectedItems.Item(0))
            Me.lvwPermissionsReports.SelectedItems.Item(0).EnsureVisible()
        End If

        ' Releases the lock taken before the reload. This is harmless when no lock was taken.
        ReportConstants.LockWindowUpdate(0)

        Exit Sub

SubError:
        Call StartupHelpers.WriteToLog(Err.Number, Err.Description, mc_ModuleName, "cmdEditPermissionsReport_Click", "")

        Resume Failure
    End Sub
    '===============================================================================
    'Handles the Click Event of the cmdNewPermissionsReport control.
    '===============================================================================
    Private Sub cmdNewPermissionsReport_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdNewPermissionsReport.Click
        ' Same error pattern as Edit: log the error, then run the Failure block, which restores
        ' selection, buttons, focus and repainting.
        On Error GoTo SubError

        Dim lsiReportSelected As System.Windows.Forms.ListViewItem

        ' Cleared so that a name left from an earlier save cannot drive the reselection below.
        mstrLastValidPermissionsReportName = String.Empty
        miLastValidPermissionsReportSaveID = 0

        mobjfrmNewPRWizard = New PermissionsReportWizard
        ' Create mode starts the child wizard with no preset report.
        mobjfrmNewPRWizard.WizardMode = EVRENOManager60.Support.Common.WizardEditModeEnum.ModeCreate

        Call mobjfrmNewPRWizard.ShowDialog()
        mobjfrmNewPRWizard = Nothing

        Me.Refresh()

        ' The list is reloaded only after the child wizard reports a save. The flag is reset so
        ' the next dialog starts clean.
        If (mblnPermissionsReportSaved = True) Then

            mblnPermissionsReportSaved = False
            ReportConstants.LockWindowUpdate(Me.Handle.ToInt32)

            Call ReportFunctions.InitializePermissionsReportsListView(Me.lvwPermissionsReports)
            Call ReportFunctions.LoadPermissionsReportsFromDB(EVRENOManager60.Support.Common.CurrentPath("EVRENOPermissionsRpt.src"), Me.lvwPermissionsReports)
        End If


        ' Runs whether or not a reload happened: the first item is selected, and a just-saved
        ' report is then selected by its lowercased name key.
        If (Me.lvwPermissionsReports.Items.Count > 0) Then
            Me.lvwPermissionsReports.Items.Item(0).Selected = True

            If Not String.IsNullOrEmpty(mstrLastValidPermissionsReportName) Then
                Me.lvwPermissionsReports.Items.Item(LCase(mstrLastValidPermissionsReportName)).Selected = True
            End If
        Else
            ' An empty list is handed to InvalidatePermissionsReportsListView, as in Delete.
            Call ReportFunctions.InvalidatePermissionsReportsListView(Me.lvwPermissionsReports)
        End If

Failure:
        If (Me.lvwPermissionsReports.SelectedItems.Count > 0) Then

            Call frmViewPermissionsReportsWizard_SelectReportFromList(Me.lvwPermissionsReports.SelectedItems.Item(0))

            lsiReportSelected = Me.lvwPermissionsReports.SelectedItems.Item(0)

            lsiReportSelected.EnsureVisible()
        End If

        ' A second release of the child wizard reference, which also covers the error path.
        mobjfrmNewPRWizard = Nothing

        Call UpdatePermissionsReportsButtons()
        Call UpdateNextButton()

        ' The saved name is cleared after use so later clicks start from an empty state.
        mstrLastValidPermissionsReportName = String.Empty
        miLastValidPermissionsReportSaveID = 0

        ' Focus is returned to the list only when it is enabled, since focusing a disabled control
        ' does nothing useful.
        If (Me.lvwPermissionsReports.Enabled = True) Then
            Me.lvwPermissionsReports.Focus()
        End If

        ReportConstants.LockWindowUpdate(0)

        Exit Sub

SubError:
        Call StartupHelpers.WriteToLog(Err.Number, Err.Description, mc_ModuleName, "cmdNewPermissionsReport_Click", "")
        Resume Failure

    End Sub

#Region "ReportSelectionInfoObject"

    '===============================================================================
    'Write only property ReportSelectionInfoObject
    '===============================================================================
    Public WriteOnly Property ReportSelectionInfoObject() As PermissionsReportOptions
        Set(ByVal Value As PermissionsReportOptions)
            ' Only the reference is stored. Load and ToggleFrames later read from this object and
            ' write results back into it.
            mobjReportSelectionInfo = Value
        End Set
    End Property
#End Region

    '===============================================================================
    'Subroutine to handle the user clicking on the back button
    '===============================================================================
    Private Sub cmdBack_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdBack.Click
        ' Never goes below step 1, so Back on the first step leaves the counter unchanged.
        If (miCurrentStep > 1) Then
            miCurrentStep = (miCurrentStep - 1)
        End If

        ' Produces text such as "Step 1 of 2" after stepping back from step 2.
        Me.lblInfo.Text = ("Step " _
                    & (miCurrentStep _
                    & (" of " & miTotalSteps)))
        ' Finish applies only at the last step, so going back restores the Next caption.
        ' ToggleFrames sets Finish again when the last step is reached.
        cmdNext.Text = "&Next>"

        Call UpdateNextButton()


        'now handle the toggle frames
        Call ToggleFrames()
    End Sub
    '===============================================================================
    'Subroutine to display the appropriate frame depending on the value of the
    'miCurrentStep variable
    '===============================================================================
    Private Sub ToggleFrames()
        ' True only when no matching stored connection exists and current-user credentials are
        ' used. In that case the connection must also be validated and registered through the
        ' domain status dialog.
        Dim blnCurrentUser As Boolean
        Dim iReportTypeValue As Short
        On Error GoTo SubError

        Dim conTempInfo As ReportPropertyStore = Nothing
        Dim conSelectedDomain As DomainSelectionInfo

        Dim sTempDomainName As String = ""
        Dim sTempDCName As String = ""
        Dim sTempUsername As String = ""
        Dim strConnectionObjID As String = ""
        Dim sTempPassword As String = ""
        Dim objTempRootDSE As Object = Nothing

        ' Repainting stays locked while frames are swapped. Every exit path below calls
        ' LockWindowUpdate(0) before leaving.
        Call ReportConstants.LockWindowUpdate(Me.Handle.ToInt32)

        Call DisplayInfoLabels()
        Call DisplayInfoText()

        ' Both frames are hidden first, and then exactly one is shown for the current step, or
        ' none when the dialog is finishing.
        Me.fraReportSelection.Visible = False

        Me.fraServerSelection.Visible = False

        ' The Finish caption is how a completing click is recognised. At step 2 the previous
        ' ToggleFrames call set "&Finish" at Failure, and cmdNext_Click does not move past
        ' miTotalSteps, so the next click arrives here with the step still at 2.
        If (Me.cmdNext.Text = "&Finish") Then

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ' A stored connection is considered only when the options object already carries a
            ' connection ID.
            If (Not String.IsNullOrEmpty(Me.mobjReportSelectionInfo.ConnectionObjectID)) Then
                strConnectionObjID = Me.mobjReportSelectionInfo.ConnectionObjectID

                If (ReportConstants.gobjConnectionMGR.GetConnectionObject(strConnectionObjID, conTempInfo)) Then
                    'Set the target domain name
                    'validate connection to the new domain only if the target domain is changed.
                    sTempDomainName = conTempInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)

                    ' A stored connection for a different domain is discarded so its credentials
                    ' are not used against this report's domain. Comparing in lowercase makes
                    ' "CORP" and "corp" match.
                    If Not LCase(sTempDomainName) = LCase(mstrDomainName) Then
                        conTempInfo = Nothing
                    Else
                        sTempDCName = conTempInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
                        sTempUsername = conTempInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName)
                        sTempPassword = conTempInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword)
                    End If
                End If
            End If

            ' Falls back to the report's own domain, with the enterprise name as the DC and empty
            ' user name and password, meaning the current user.
            If (conTempInfo Is Nothing) Then
                sTempDomainName = mstrDomainName
                sTempDCName = mstrEnterpriseName
                sTempUsername = String.Empty
                sTempPassword = String.Empty
                blnCurrentUser = True
            End If


            ' Tries an LDAP bind with the chosen credentials. On failure the server frame stays
            ' visible, so the user remains on step 2.
            If Not (ReportFunctions.ADsOpenObject(sTempDomainName, sTempDCName, sTempUsername, sTempPassword, ReportConstants.MonikerType2.MonikerTypeLDAP, False, True, objTempRootDSE)) Then
                Me.fraServerSelection.Visible = True

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                ReportConstants.LockWindowUpdate(0)

                ' On failure the out object carries error details. The element at index 1 is shown
                ' as the message, and then the connection dialog is opened so a different DC can
                ' be picked.
                If Not (IsNothing(objTempRootDSE)) Then
                    'Display error information.
                    MsgBox("The following error occurred connecting to " & ReportFunctions.Quotes(sTempDCName) & ":" & vbCrLf & objTempRootDSE(1), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "EVRENO")
                    objTempRootDSE = Nothing

                    Call cmdConnecttoServer_Click(Me.cmdConnecttoServer, New System.EventArgs())

                End If

                ' Leaves the wizard open on step 2. Cursor and lock were already reset above, and
                ' the Finish caption stays, so the next Finish click retries.
                Exit Sub
            Else 'If no errors, update the connection object
                ' A stored connection was already validated when it was created. Only the
                ' current-user path needs this extra validate-and-initialise pass.
                If blnCurrentUser Then
                    conSelectedDomain = New DomainSelectionInfo
                    conSelectedDomain.UserName = sTempUsername
                    conSelectedDomain.Account = sTempUsername
                    conSelectedDomain.AuthInfo = sTempPassword
                    conSelectedDomain.MonikerType = ReportConstants.MonikerType2.MonikerTypeLDAP
                    conSelectedDomain.DomainName = sTempDomainName
                    conSelectedDomain.DCName = sTempDCName
                    conSelectedDomain.DCInputOption = DomainSelectionInfo.DcNameInputOption.DCNameInputOptionSpecifiedDC
                    conSelectedDomain.ActionToPerform = DomainSelectionInfo.DomainSelectionAction.ActionTypeValidateAndInitConnMGRForDC

                    ' The default form instance is set to Nothing after use so the next access
                    ' gets a fresh form.
                    My.Forms.DomainListStatusForm.DomainSelectionObject = conSelectedDomain
                    My.Forms.DomainListStatusForm.ShowDialog()
                    My.Forms.DomainListStatusForm = Nothing

                    ' A valid selection replaces any earlier DomainSelectionInfo and copies its
                    ' connection ID and DC name into the options object. An invalid one keeps the
                    ' wizard open on step 2.
                    If conSelectedDomain.IsDomainSelectionValid Then
                        If Not (Me.mobjReportSelectionInfo Is Nothing) Then
                            If Not (Me.mobjReportSelectionInfo.DomainSelectionInfoObject Is Nothing) Then
                                Me.mobjReportSelectionInfo.DomainSelectionInfoObject = Nothing
                            End If

                            Me.mobjReportSelectionInfo.DomainSelectionInfoObject = conSelectedDomain
                            Me.mobjReportSelectionInfo.ConnectionObjectID = conSelectedDomain.ConnectionObjectID
                            Me.mobjReportSelectionInfo.TargetServerName = conSelectedDomain.DCName
                        End If
                    Else
                        Me.fraServerSelection.Visible = True
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                        ReportConstants.LockWindowUpdate(0)
                        Exit Sub
                    End If
                End If
            End If 'End of validation for selected domain controller.


            ' Records the report that is selected at finish time. The type is resolved from the
            ' category column, and the server name is taken from the text box, which overwrites
            ' the DC name stored just above.
            If Not (Me.mobjReportSelectionInfo Is Nothing) Then
                Dim lviItem As System.Windows.Forms.ListViewItem

                If (Me.lvwPermissionsReports.SelectedItems.Count > 0) Then
                    lviItem = Me.lvwPermissionsReports.SelectedItems.Item(0)
                    Me.mobjReportSelectionInfo.PermissionsReportName = lviItem.Text

                    Call ReportFunctions.GetPermissionsReportTypeFromCategoryName(lviItem.SubItems.Item(1).Text, iReportTypeValue)

                    Me.mobjReportSelectionInfo.PermissionsReportType = iReportTypeValue
                    Me.mobjReportSelectionInfo.TargetServerName = Trim(Me.txtServerName.Text)
                End If
            End If


            Call ReportConstants.LockWindowUpdate(0)

            conTempInfo = Nothing
            conSelectedDomain = Nothing
            ' This is the only place that sets IsDialogCanceled to False. Load and Close both set
            ' it True, so any other way of closing the form counts as cancelled.
            Me.mobjReportSelectionInfo.IsDialogCanceled = False
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Me.Close()
            Me.Refresh()

            Exit Sub
        End If

        ' Steps other than 1 and 2, such as 0 during Load, show no frame.
        Select Case (miCurrentStep)
            Case 1
                ' Back is disabled on the first step, and cmdNext_Click enables it again.
                Me.cmdBack.Enabled = False
                Me.fraReportSelection.Visible = True
                Call UpdateNextButton()
            Case 2
                ' Reads the stored domain, enterprise name and type for the selected report. This
                ' assumes a selection exists, which UpdateNextButton enforces on step 1 by keeping
                ' Next disabled otherwise.
                Call ReportFunctions.GetPermissionsReportDomainScanOption(EVRENOManager60.Support.Common.CurrentPath("EVRENOPermissionsRpt.src"), Me.lvwPermissionsReports.SelectedItems.Item(0).Text, mstrDomainName, mstrEnterpriseName, miPermissionsReportType)
                Me.txtServerName.Text = mstrEnterpriseName
                Me.fraServerSelection.Visible = True
                Call UpdateNextButton()
                If (Me.txtServerName.Enabled = True) Then
                    Me.txtServerName.Focus()
                End If
        End Select

' Reached on every normal pass too. Reaching the last step relabels Next to Finish, which arms the
' completion branch for the next click.
Failure:
        If (miCurrentStep = miTotalSteps) Then
            Me.cmdNext.Text = "&Finish"
        End If
        conTempInfo = Nothing
        conSelectedDomain = Nothing
        If Not (IsNothing(objTempRootDSE)) Then
            objTempRootDSE = Nothing
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        ReportConstants.LockWindowUpdate(0)

        Exit Sub

SubError:
        Call StartupHelpers.WriteToLog(Err.Number, Err.Description, mc_ModuleName, "ToggleFrames", "")
        Resume Failure
    End Sub

    ''' <summary>
    ''' Marks the result as cancelled before closing, so the caller ignores any partial selection.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        If Not (Me.mobjReportSelectionInfo Is Nothing) Then
            Me.mobjReportSelectionInfo.IsDialogCanceled = True
        End If

        Me.Close()

    End Sub
    '===============================================================================
    'Subroutine to handle the click event of Connect to server button.
    '===============================================================================
    Private Sub cmdConnecttoServer_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdConnecttoServer.Click

        ' True when the stored connection's domain matches the report's domain. Only then is the
        ' existing connection ID handed to the connection dialog for auto-selection.
        Dim blnRefreshSelection As Boolean
        Dim sSelectedDomain As String
        Dim sSelectedHost As String
        Dim sTempUserID As String
        Dim sConnectionObjectID As String
        Dim conTempInfo As ReportPropertyStore
        ' A new connection dialog is created for each click and disposed after it closes.
        Dim conSelectionForm As New frmConnectionManager
        Dim conSelectedDomain As DomainSelectionInfo
        Dim conMGRConnOption As ConnectionManager.ConnectionOption

        sSelectedDomain = String.Empty
        sSelectedHost = String.Empty
        sTempUserID = String.Empty
        sConnectionObjectID = ""
        conTempInfo = Nothing

        'Copy source domain information for existing connection object for previous wizard selection
        If Not (String.IsNullOrEmpty(Me.mobjReportSelectionInfo.ConnectionObjectID)) Then
            ' The previous connection ID is kept so it can be removed from the connection manager
            ' if the user picks a new connection.
            sConnectionObjectID = Me.mobjReportSelectionInfo.ConnectionObjectID

            If (ReportConstants.gobjConnectionMGR.GetConnectionObject(sConnectionObjectID, conTempInfo)) Then

                sSelectedDomain = conTempInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)
                sSelectedHost = conTempInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
                sTempUserID = conTempInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName)
                conMGRConnOption = conTempInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption)

                conTempInfo = Nothing
            End If
        End If
        'Initialize Source Domain Information
        'Update the Authentication Inforation only if source is changed
        conSelectedDomain = New DomainSelectionInfo

        If Not (conSelectedDomain Is Nothing) Then
            ' When the stored connection belongs to another domain or none exists, the selection
            ' is reset to the report's domain and enterprise name with current-user credentials.
            If Not (LCase(mstrDomainName) = LCase(sSelectedDomain)) Then
                sSelectedDomain = mstrDomainName
                sSelectedHost = mstrEnterpriseName
                sTempUserID = String.Empty
                conMGRConnOption = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser

                conSelectedDomain.DomainName = sSelectedDomain
                conSelectedDomain.DCName = sSelectedHost
                blnRefreshSelection = False
            Else
                blnRefreshSelection = True
            End If
            'Update the connection information in DomainSelectionInfo object from connection manger object
            If blnRefreshSelection Then
                If Not (String.IsNullOrEmpty(Me.mobjReportSelectionInfo.ConnectionObjectID)) Then
                    ' Passing the current connection ID with AutoSelect makes the dialog highlight
                    ' the DC already in use.
                    conSelectedDomain.ConnectionObjectID = Me.mobjReportSelectionInfo.ConnectionObjectID

                    'Refresh the selected DC in the wizard
                    conSelectionForm.AutoSelect = True
                    conSelectionForm.ConnectionID = Me.mobjReportSelectionInfo.ConnectionObjectID
                End If
            End If

            ' The report's own domain and host are always passed as the intended selection,
            ' whichever branch ran above.
            conSelectedDomain.SelectedDomainName = mstrDomainName
            conSelectedDomain.SelectedHostName = mstrEnterpriseName

            'Disable connection information change
            conSelectedDomain.CanChangeDomain = False
            ' The domain cannot be changed in the dialog, because the report's target domain is
            ' fixed, and the alert kind matches that rule.
            conSelectedDomain.AlertType = DomainSelectionInfo.AlertKind.AlertTypeReportTargetDomainImmutable
            'Specify the Domain Controller row selection base on the text
            conSelectionForm.SelectDCrowInGrid = Me.txtServerName.Text

            ' The dialog works on this object and returns its result through it, including the
            ' cancel and validity flags checked below.
            conSelectionForm.DomainSelectionObject = conSelectedDomain

            ' Removes three configuration pages from the dialog's tree so that only connection
            ' settings are offered from this wizard.
            conSelectionForm.TvwADReportConfiguration.Nodes.Remove(conSelectionForm.TvwADReportConfiguration.Nodes("AzureADReport"))
            conSelectionForm.TvwADReportConfiguration.Nodes.Remove(conSelectionForm.TvwADReportConfiguration.Nodes("EMailSettings"))
            conSelectionForm.TvwADReportConfiguration.Nodes.Remove(conSelectionForm.TvwADReportConfiguration.Nodes("ProfileManager"))

            conSelectionForm.ShowDialog()

            conSelectionForm.Dispose()
            conSelectionForm = Nothing


            Dim blnDomainSelected As Boolean = False

            ' Only a dialog that was not cancelled and returned a valid selection changes the
            ' server text and the options object.
            If (conSelectedDomain.IsDialogCanceled = False) Then
                If (conSelectedDomain.IsDomainSelectionValid) Then
                    Me.txtServerName.Text = conSelectedDomain.DCName

                    If Not Me.mobjReportSelectionInfo Is Nothing Then
                        If Not Me.mobjReportSelectionInfo.DomainSelectionInfoObject Is Nothing Then
                            Me.mobjReportSelectionInfo.DomainSelectionInfoObject = Nothing
                        End If

                        Me.mobjReportSelectionInfo.DomainSelectionInfoObject = conSelectedDomain
                    End If
                    ' The old connection is removed before the new ID is stored, so the replaced
                    ' connection does not stay registered.
                    Call ReportConstants.gobjConnectionMGR.RemoveConnection(sConnectionObjectID)
                    Me.mobjReportSelectionInfo.ConnectionObjectID = conSelectedDomain.ConnectionObjectID
                    Me.mobjReportSelectionInfo.TargetServerName = conSelectedDomain.DCName

                End If

            End If
        End If
        ' A DC name may have just been filled in, which is what enables Next (Finish) on step 2.
        Call UpdateNextButton()
        conSelectedDomain = Nothing
    End Sub
    '===============================================================================
    'Subroutine to handle the user clicking on the next button
    '===============================================================================

    Private Sub cmdNext_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdNext.Click
        ' "OK" is the caption Load sets, so only the first call, the programmatic one from Load,
        ' switches to wizard captions and shows Back.
        If (cmdNext.Text = "OK") Then
            cmdNext.Text = "&Next>"

            Me.cmdBack.Visible = True
            Me.cmdClose.Text = "C&lose"
        End If

        ' Capped at miTotalSteps. A click at step 2 leaves the step at 2 and lets ToggleFrames
        ' handle Finish.
        If (miCurrentStep < miTotalSteps) Then
            miCurrentStep = (miCurrentStep + 1)
        End If

        Me.lblInfo.Text = ("Step " _
                    & (miCurrentStep _
                    & (" of " & miTotalSteps)))

        ' Back is enabled unconditionally here. ToggleFrames disables it again when the step is 1.
        Me.cmdBack.Enabled = True
        'now handle the toggle frames
        Call ToggleFrames()
    End Sub
    '===============================================================================
    'Subroutine to handle the click event of a view details button.
    '===============================================================================
    Private Sub cmdViewDetails_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdViewDetails.Click
        Dim lviSelectedItem As System.Windows.Forms.ListViewItem
        If (Me.lvwPermissionsReports.SelectedItems.Count = 0) Then
            Exit Sub
        End If

        lviSelectedItem = Me.lvwPermissionsReports.SelectedItems.Item(0)

        If (lviSelectedItem Is Nothing) Then
            Exit Sub
        End If
        ' Details are shown only for report items, and the description comes from subitem 2.
        If (lviSelectedItem.ImageKey = "report") Then
            My.Forms.PermissionReportDetailsForm.ReportDescription = lviSelectedItem.SubItems.Item(2).Text
            My.Forms.PermissionReportDetailsForm.ReportName = lviSelectedItem.Text

            Call My.Forms.PermissionReportDetailsForm.ShowDialog()

            If Not (Me.lvwPermissionsReports.Enabled = False) Then
                Me.lvwPermissionsReports.Focus()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Activated fires every time the form regains focus, for example after each child dialog
    ''' closes. The flag limits loading and preselection to the first activation so later selections
    ''' are not reset.
    ''' </summary>
    Private Sub frmViewPermissionsReportsWizard_Activate(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        On Error GoTo SubError


        If (Me.mblnDoNotReentrantActivate = True) Then
            Exit Sub
        End If

        Me.mblnDoNotReentrantActivate = True

        Me.Refresh()

        ReportConstants.LockWindowUpdate(Me.Handle.ToInt32)

        ' No Initialize call is made here, because Load has already prepared the list columns.
        Call ReportFunctions.LoadPermissionsReportsFromDB(EVRENOManager60.Support.Common.CurrentPath("EVRENOPermissionsRpt.src"), Me.lvwPermissionsReports)

        If (Me.lvwPermissionsReports.Items.Count > 0) Then
            Me.lvwPermissionsReports.Items.Item(0).Selected = True
        Else
            Call ReportFunctions.InvalidatePermissionsReportsListView(Me.lvwPermissionsReports)
        End If

        If Not (Me.mobjReportSelectionInfo Is Nothing) Then

            Dim sPermissionsReportName As String
            Dim iPermissionsReportType As Short
            Dim lviTempItem As System.Windows.Forms.ListViewItem

            sPermissionsReportName = Me.mobjReportSelectionInfo.PermissionsReportName
            iPermissionsReportType = CShort(Me.mobjReportSelectionInfo.PermissionsReportType)

            ' Preselects the report named in the options object only when the name is not blank
            ' and its type is not 0.
            If (Not String.IsNullOrEmpty(Trim(sPermissionsReportName)) And (Not (iPermissionsReportType = 0))) Then

                ' The list is keyed by lowercased report name. A missing key yields Nothing, which
                ' the check below skips.
                lviTempItem = Me.lvwPermissionsReports.Items.Item(LCase(sPermissionsReportName))

                If Not (lviTempItem Is Nothing) Then
                    lviTempItem.Selected = True
                    Me.lvwPermissionsReports.FocusedItem = lviTempItem
                    lviTempItem.EnsureVisible()
                End If
            End If
        End If


' The selection handler and button refresh run whether or not preselection succeeded, so the step
' 1 buttons match the list.
Failure:
        If (Me.lvwPermissionsReports.SelectedItems.Count > 0) Then
            Call frmViewPermissionsReportsWizard_SelectReportFromList(Me.lvwPermissionsReports.SelectedItems.Item(0))
        End If
        Call UpdatePermissionsReportsButtons()

        ' Focus goes to Next so Enter advances once a report is selected.
        Me.cmdNext.Focus()
        ReportConstants.LockWindowUpdate(0)

        Exit Sub
SubError:
        Call StartupHelpers.WriteToLog(Err.Number, Err.Description, mc_ModuleName, "Form_Activate", "")
        Resume Failure
    End Sub
    '===============================================================================
    'Subroutine to handle the load event of the form
    '===============================================================================
    Private Sub frmViewPermissionsReportsWizard_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Clears the activation guard so the first Activated event loads the list.
        Me.mblnDoNotReentrantActivate = False

        ' The picture takes the banner's colour so it blends into the header.
        Picture1.BackColor = fraBanner.BackColor

        cmdViewDetails.Enabled = False

        'set the total number of steps
        miTotalSteps = 2

        ' Sets up the list once. Activate then fills it from the store.
        Call ReportFunctions.InitializePermissionsReportsListView(Me.lvwPermissionsReports)

        ' Starts one step before the first, because the cmdNext_Click call at the end of Load
        ' advances to step 1.
        miCurrentStep = 0

        Me.lblInfo.Text = ("Step " _
        & (miCurrentStep & (" of " & miTotalSteps)))


        'Position the Action Label Accordingly
        lblAction.Left = lblInfo.Left + lblInfo.Width + 1

        DisplayInfoLabels()
        DisplayInfoText()

        cmdBack.Text = "<&Back"

        cmdClose.Text = "Cancel"
        ' The "OK" caption is a marker that tells cmdNext_Click it is making its first call.
        cmdNext.Text = "OK"

        cmdNext.Enabled = False
        cmdBack.Enabled = False


        cmdDeletePermissionsReport.Enabled = False
        cmdEditPermissionsReport.Enabled = False
        cmdViewDetails.Enabled = False

        'Default IsDialogCanceled to True
        mobjReportSelectionInfo.IsDialogCanceled = True

        ' Caption for the form window.
        Me.Text = "Permissions Reports"

        ' Simulates a Next click, which moves the step from 0 to 1, sets wizard captions and shows
        ' the report selection frame.
        Call cmdNext_Click(Me.cmdNext, New System.EventArgs())


    End Sub
    ''' <summary>
    ''' A step that is neither 1 nor 2 leaves the caption unchanged.
    ''' </summary>
    Private Sub DisplayInfoLabels()

        If (miCurrentStep = miNoHelpFirstSetup) Then
            Me.lblAction.Text = mc_strSTEP_ONE
        ElseIf (miCurrentStep = miNoHelpSecondSetup) Then
            Me.lblAction.Text = mc_strSTEP_TWO
        End If
    End Sub


    ''' <summary>
    ''' Same step matching as DisplayInfoLabels, applied to the help text.
    ''' </summary>
    Private Sub DisplayInfoText()

        If (miCurrentStep = miNoHelpFirstSetup) Then
            Me.lblDescription.Text = mc_strInfo_STEP_ONE
        ElseIf (miCurrentStep = miNoHelpSecondSetup) Then
            Me.lblDescription.Text = mc_strInfo_STEP_TWO
        End If
    End Sub

    ''' <summary>
    ''' Enables Next from the state of the current step. On step 1 a report item must be selected
    ''' whose description and category are both non-empty. On step 2 the trimmed server name must
    ''' not be blank, so "   " keeps it disabled. Other step values leave the button unchanged.
    ''' </summary>
    Private Sub UpdateNextButton()
        Dim blnEnableNext As Boolean
        Select Case (miCurrentStep)
            Case 1
                Dim lsiReportItem As System.Windows.Forms.ListViewItem

                If (Me.lvwPermissionsReports.Items.Count > 0) Then
                    If (Me.lvwPermissionsReports.SelectedItems.Count = 0) Then
                        lsiReportItem = Nothing
                    Else
                        lsiReportItem = Me.lvwPermissionsReports.SelectedItems.Item(0)

                    End If

                    If (Not lsiReportItem Is Nothing) Then
                        If (lsiReportItem.ImageKey = "report") Then
                            ' A report with an empty description or category cannot be chosen,
                            ' because Next stays disabled.
                            If Not String.IsNullOrEmpty(lsiReportItem.SubItems.Item(2).Text) And _
                                Not (String.IsNullOrEmpty(lsiReportItem.SubItems.Item(1).Text)) Then
                                blnEnableNext = True
                            End If
                        End If
                    End If
                End If

                Me.cmdNext.Enabled = blnEnableNext
            Case 2
                blnEnableNext = False

                If Not (Len(Trim(txtServerName.Text)) = 0) Then
                    blnEnableNext = True
                End If
                Me.cmdNext.Enabled = blnEnableNext
        End Select
    End Sub
    '===============================================================================
    'Handles the ItemClick Event of the lvwPermissionsReports control.
    '===============================================================================
    Private Sub lvwPermissionsReports_ItemClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles lvwPermissionsReports.Click
        ' Click handler that refreshes Next and the report buttons for the current selection.
        If (Me.lvwPermissionsReports.SelectedItems.Count > 0) Then
            Call frmViewPermissionsReportsWizard_SelectReportFromList(Me.lvwPermissionsReports.SelectedItems.Item(0))
        End If
    End Sub

    ''' <summary>
    ''' Shared refresh point called after any change to the selection or the list.
    ''' </summary>
    Private Sub frmViewPermissionsReportsWizard_SelectReportFromList(ByVal lviSelectedReport As System.Windows.Forms.ListViewItem)
        Call UpdateNextButton()
        Call UpdatePermissionsReportsButtons()
    End Sub

    ''' <summary>
    ''' Passing True disables all four report buttons, whatever is selected.
    ''' </summary>
    Private Sub UpdatePermissionsReportsButtons(Optional ByVal blnDisableButtons As Boolean = False)

        Dim iItemCount As Integer = Me.lvwPermissionsReports.Items.Count
        Dim lsiReportSelected As System.Windows.Forms.ListViewItem

        If (Me.lvwPermissionsReports.SelectedItems.Count = 0) Then


            lsiReportSelected = Nothing
        Else
            lsiReportSelected = Me.lvwPermissionsReports.SelectedItems.Item(0)
        End If

        ' With an empty list or no selection, New is disabled along with Edit, Delete and View
        ' Details.
        If (blnDisableButtons) Or (iItemCount = 0) Or (lsiReportSelected Is Nothing) Then
            Me.cmdNewPermissionsReport.Enabled = False
            Me.cmdEditPermissionsReport.Enabled = False
            Me.cmdDeletePermissionsReport.Enabled = False
            Me.cmdViewDetails.Enabled = False


        Else

            If Not (lsiReportSelected Is Nothing) Then
                Me.cmdNewPermissionsReport.Enabled = True
                ' Edit, Delete and View Details require a report item, while New only needs some
                ' item to be selected.
                Me.cmdEditPermissionsReport.Enabled = (lsiReportSelected.ImageKey = "report")
                Me.cmdDeletePermissionsReport.Enabled = (lsiReportSelected.ImageKey = "report")
                Me.cmdViewDetails.Enabled = (lsiReportSelected.ImageKey = "report")
            End If

        End If

    End Sub
    ''' <summary>
    ''' Raised by the child wizard when it saves. It only records the name and type, and the reload
    ''' happens in New or Edit after the dialog returns.
    ''' </summary>
    Public Sub mobjfrmNewPRWizard_OnPermissionsReportSave(ByVal strReportName As String, ByRef iPermissionsReportType As Short) Handles mobjfrmNewPRWizard.OnPermissionsReportSave
        mblnPermissionsReportSaved = True
        mstrLastValidPermissionsReportName = strReportName
        miLastValidPermissionsReportSaveID = iPermissionsReportType

    End Sub

    ''' <summary>
    ''' Clicking empty space would clear the selection, so the focused item is reselected. With no
    ''' focused item, the buttons and Next are refreshed to their disabled state.
    ''' </summary>
    Private Sub lvwPermissionsReports_MouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lvwPermissionsReports.MouseDown
        If Not (Me.lvwPermissionsReports.SelectedItems.Count > 0) Then
            If (Me.lvwPermissionsReports.FocusedItem Is Nothing = False) Then
                Me.lvwPermissionsReports.FocusedItem.Selected = True
            Else
                Call UpdatePermissionsReportsButtons()
                Call UpdateNextButton()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same reselection rule on mouse up, covering selection changes that complete after the button
    ''' is released.
    ''' </summary>
    Private Sub lvwPermissionsReports_MouseUp(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lvwPermissionsReports.MouseUp
        If (Me.lvwPermissionsReports.SelectedItems.Count = 0) Then
            If (Me.lvwPermissionsReports.FocusedItem Is Nothing = False) Then
                Me.lvwPermissionsReports.FocusedItem.Selected = True
            Else
                Call UpdatePermissionsReportsButtons()
                Call UpdateNextButton()
            End If

        End If
    End Sub
End Class
End Namespace
