' Runs a two-step modal dialog in which the user picks an object-based custom report from a list
' view and then a domain controller, and writes both choices into a ReportSelectionInfo supplied
' by the caller. The caller must assign ReportSelectionInfoObject before the form loads. Load
' marks the result as canceled, and only the Finish branch of ShowCurrentStep clears that flag.
' m_currentStep drives SetActionText, SetDescriptionText, FormatToolbar and ShowCurrentStep, while
' UpdateReportButtons ties the New, Edit, Delete and View Details buttons to the current list
' selection. New and Edit open a CustomReportWizard whose save event records the saved report, so
' the list can be reloaded with that report selected again.
Imports Microsoft.VisualBasic.Compatibility

Namespace Reporting
Friend Class CustomReportsWizardForm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Lowest step number. Back never goes below it, and it is also passed to the list-view init
	''' and invalidate helpers.
	''' </summary>
	Private Const FIRST_STEP As Short = 1

	''' <summary>
	''' Copied into m_totalSteps on Load. Reaching this step turns the Next button into Finish.
	''' </summary>
	Private Const TOTAL_STEPS As Short = 2

	Private Const NOT_APPLICABLE As String = "Not Applicable"

	''' <summary>
	''' Suffixes shown in lblAction after the step label: the first for step 1 and the second for
	''' step 2.
	''' </summary>
	Private Const TITLE_REPORT_SELECTION As String = ": Report Selection"

	Private Const TITLE_DC_SELECTION As String = ": Domain Controller Selection"

	Private Const DESCRIPTION_REPORT_SELECTION As String = "Select any report from the list of custom reports to proceed. This window shows the list of custom reports available. Click New to create a new custom report. Click Edit to modify the selected report. Click Delete to delete any selected custom report. Select a custom report, and then click View Details to view the list of fields defined for the selected report. "

	Private Const DESCRIPTION_DC_SELECTION As String = "Select a domain controller for which you would like to generate the custom report. Click 'Select' button to specify a domain controller."

	''' <summary>
	''' Makes the Activated handler do its list loading only once, because Activated fires each time
	''' the form regains focus.
	''' </summary>
	Private m_isActivated As Boolean

	Private m_totalSteps As Short

	''' <summary>
	''' Starts at 0 on Load and becomes 1 at once through the simulated Next click. Code that maps a
	''' step to a case subtracts 1, so step 1 is case 0 and step 2 is case 1.
	''' </summary>
	Private m_currentStep As Short

	Private m_isInitialized As Boolean

	''' <summary>
	''' Caller-owned object that receives the result. Load and cmdConnecttoServer use it without a
	''' null check, so it must be set before the form is shown.
	''' </summary>
	Private m_reportSelectionInfo As ReportSelectionInfo

	''' <summary>
	''' Declared WithEvents so that OnCustomReportSave, raised while the wizard is shown modally,
	''' reaches objfrmNewCRWizard_OnCustomReportSave.
	''' </summary>
	Private WithEvents objfrmNewCRWizard As CustomReportWizard

	''' <summary>
	''' The three saved-name fields and m_reportSaved are filled only by the wizard's save event.
	''' After the wizard closes, New and Edit read them to decide whether to reload the list and
	''' which key to reselect.
	''' </summary>
	Private m_savedReportName As String

	Private m_savedClassName As String

	Private m_savedDisplayName As String

	Private m_reportSaved As Boolean

	''' <summary>
	''' Deletes the selected custom report and everything tied to it, then reloads the list and
	''' selects its first item.
	''' </summary>
	Private Sub cmdDeleteCustomReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDeleteCustomReport.Click
		On Error GoTo ErrorHandler
		Dim gotState As Boolean
		Dim selectedItem As ListViewItem
		Dim filterManager As SavedFilterManager
		Dim reportName As String = String.Empty
		Dim criteriaInfo As String = ""
		Dim reportState As ReportInfo.ReportStatus = ReportInfo.ReportStatus.ReportStateUnknown
		' With MultiSelect off, at most one item is selected, so index 0 is the only candidate.
		If lvwCustomReports.SelectedItems.Count = 0 Then
			Exit Sub
		End If
		selectedItem = lvwCustomReports.SelectedItems.Item(0)
		If Not (selectedItem Is Nothing) Then
			If selectedItem.ImageKey = "report" Then
				reportName = selectedItem.Text
			End If
		End If
		' reportName stays empty unless the selected item carries the "report" image key, so no
		' other kind of item can be deleted.
		If Not String.IsNullOrEmpty(reportName) Then
			If MsgBox("Are you sure you want to delete the report " & ReportFunctions.Quotes(reportName) & "?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "EVRENO") = MsgBoxResult.Yes Then
				' Deletion goes ahead only when the state lookup fails or returns unknown. Any
				' known state takes the Else branch and shows the in-use message instead.
				gotState = ReportConstants.gobjReportInfoMGR.GetReportState(reportName, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedCustomReport, reportState)
				If gotState = False Or reportState = ReportInfo.ReportStatus.ReportStateUnknown Or reportState = ReportInfo.ReportStatus.ReportStateUnknown Then
					' Each Zap call removes the rows matching the filter from the named table.
					' These four tables in the custom-report data file are all keyed on the quoted
					' report name.
					Call ReportFunctions.Zap("tblCustomReportMain", EVRENOManager60.Support.Common.CurrentPath("EVRENOCustom.src"), "[Custom Report Name] = " & ReportFunctions.Quotes(reportName))
					Call ReportFunctions.Zap("tblCustomReportDetails", EVRENOManager60.Support.Common.CurrentPath("EVRENOCustom.src"), "[Custom Report Name] = " & ReportFunctions.Quotes(reportName))
					Call ReportFunctions.Zap("tblCustomReportFieldsList", EVRENOManager60.Support.Common.CurrentPath("EVRENOCustom.src"), "[Custom Report Name] = " & ReportFunctions.Quotes(reportName))
					Call ReportFunctions.Zap("tblCustomReportDynamicAttributesInfo", EVRENOManager60.Support.Common.CurrentPath("EVRENOCustom.src"), "[Custom Report Name] = " & ReportFunctions.Quotes(reportName))
					' The custom-view and scheduled-report rows live in the settings file. They
					' are filtered on both ID and report type, so a report of another type that
					' shares the name is left alone.
					Call ReportFunctions.Zap("tblCustomView", EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src"), "[ReportID] = " & ReportFunctions.Quotes(reportName) & " AND [ReportType] = " & CStr(EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedCustomReport))
					' The filter manager needs its application path set before
					' DeleteFilterForReport can find the stored filters.
					filterManager = New SavedFilterManager
					Call filterManager.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, EVRENOManager60.Support.Common.CurrentPath(""))
					Call filterManager.DeleteFilterForReport(reportName, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedCustomReport)
					Call ReportFunctions.Zap("tblScheduledReports", EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src"), "[Report ID] = " & ReportFunctions.Quotes(reportName) & " AND [Report Type] = " & CStr(EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedCustomReport))
					' Filter criteria are removed only when criteria info is found for this
					' report. The criteria rows themselves are then zapped by report ID alone.
					If ReportFunctions.GetReportCriteriaInfo(String.Empty, reportName, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedCustomReport, criteriaInfo) = True Then
						Call ReportFunctions.DeleteReportFilterCriteria(criteriaInfo)
						Call ReportFunctions.Zap("[tblReportFilterCriteria]", EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src"), "[Report ID] = " & ReportFunctions.Quotes(reportName))
					End If
					' Freezes redraw of the form while the list is cleared and refilled, so the
					' user does not see it flicker. Finish releases the lock even if an error
					' jumps there.
					ReportConstants.LockWindowUpdate(Me.Handle.ToInt32())
					Call ReportFunctions.InitializeCustomReportsListView(lvwCustomReports, FIRST_STEP)
					Call ReportFunctions.LoadCustomReportsFromDBEx(EVRENOManager60.Support.Common.CurrentPath("EVRENOCustom.src"), lvwCustomReports)
					' An empty list is invalidated so it shows its empty state rather than stale
					' columns.
					If lvwCustomReports.Items.Count = 0 Then
						Call ReportFunctions.InvalidateCustomReportsListView(lvwCustomReports, FIRST_STEP)
					End If
					ReportConstants.LockWindowUpdate(0)
					' Selecting the first item and calling OnReportItemSelected re-enables the
					' toolbar and buttons for that item.
					If lvwCustomReports.Items.Count > 0 Then
						lvwCustomReports.Items.Item(0).Selected = True
						Call OnReportItemSelected(lvwCustomReports.SelectedItems.Item(0))
					End If
				Else
					MsgBox("The report " & ReportFunctions.Quotes(reportName) & Strings.Space(1) & "is currently in use. Please close the report window and try again.", MsgBoxStyle.Exclamation, "EVRENO")
				End If
			End If
		End If
' Reached both normally and through Resume, so the buttons are always refreshed and the redraw
' lock is always released.
Finish:
		Call UpdateReportButtons()

		Call FormatToolbar()
		filterManager = Nothing
		ReportConstants.LockWindowUpdate(0)
		Exit Sub
ErrorHandler:
		Call StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmViewCustomReportsWizard", "cmdDeleteCustomReport_Click", "")
		Resume Finish
	End Sub

	''' <summary>
	''' Opens the wizard in edit mode for the selected report. If the wizard saved it, the list is
	''' reloaded and the edited report is reselected.
	''' </summary>
	Private Sub cmdEditCustomReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEditCustomReport.Click
		On Error GoTo ErrorHandler
		Dim separatorPos As Short
		Dim selectedItem As ListViewItem
		Dim description As String
		Dim displayName As String = String.Empty
		Dim className As String = String.Empty
		If lvwCustomReports.SelectedItems.Count = 0 Then
			Exit Sub
		End If
		selectedItem = lvwCustomReports.SelectedItems.Item(0)
		' Cleared before the dialog so that only a save raised during this ShowDialog can trigger
		' the reload below.
		m_savedReportName = String.Empty
		Me.m_reportSaved = False
		If Not (selectedItem Is Nothing) Then
			If selectedItem.ImageKey = "report" Then
				Dim reportName As String = selectedItem.Text
				displayName = selectedItem.SubItems.Item(1).Text
				description = selectedItem.SubItems.Item(2).Text
				' The item Name is "class\report", so the class is everything before the first
				' backslash. For example, Name "user\sales" gives InStr 5 and Mid(…, 1, 4) =
				' "user". With no backslash, InStr is 0 and className stays empty.
				separatorPos = CShort(InStr(selectedItem.Name, "\"))
				If separatorPos Then
					className = Mid(selectedItem.Name, 1, separatorPos - 1)
				End If
				Me.objfrmNewCRWizard = New CustomReportWizard
				objfrmNewCRWizard.CustomReportName = reportName
				objfrmNewCRWizard.CustomReportDescription = description
				objfrmNewCRWizard.ADObjectClassName = className
				objfrmNewCRWizard.ADObjectDisplayName = displayName
				objfrmNewCRWizard.WizardMode = EVRENOManager60.Support.Common.WizardEditModeEnum.ModeEdit
				objfrmNewCRWizard.ShowDialog()
				' ShowDialog blocks until the wizard closes, so by this line any save event has
				' already set m_reportSaved and the saved names.
				objfrmNewCRWizard = Nothing
				Me.Refresh()
			End If
		End If
		If Me.m_reportSaved = True Then
			Me.m_reportSaved = False
			ReportConstants.LockWindowUpdate(Me.Handle.ToInt32())
			Call ReportFunctions.InitializeCustomReportsListView(lvwCustomReports, FIRST_STEP)
			Call ReportFunctions.LoadCustomReportsFromDBEx(EVRENOManager60.Support.Common.CurrentPath("EVRENOCustom.src"), lvwCustomReports)
			' The first item is selected as a fallback. Because only one item can be selected,
			' selecting the saved key then moves the selection to the saved report.
			If lvwCustomReports.Items.Count > 0 Then
				lvwCustomReports.Items.Item(0).Selected = True
				' Item keys are lowercased class\report strings, which is why the lookup key is
				' built with LCase.
				If Not String.IsNullOrEmpty(Me.m_savedClassName) And Not String.IsNullOrEmpty(Me.m_savedReportName) Then
					lvwCustomReports.Items.Item(LCase(Me.m_savedClassName & "\" & Me.m_savedReportName)).Selected = True
				End If
			End If
		End If
' Runs after an error too, so the toolbar reflects whatever is selected and the redraw lock set
' during the reload is released.
Finish:
		If lvwCustomReports.SelectedItems.Count > 0 Then
			Call OnReportItemSelected(lvwCustomReports.SelectedItems.Item(0))
			lvwCustomReports.SelectedItems.Item(0).EnsureVisible()
		End If
		ReportConstants.LockWindowUpdate(0)
		Exit Sub
ErrorHandler:
		Call StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmViewCustomReportsMGR", "cmdEditCustomReport_Click", "")
		Resume Finish
	End Sub

	''' <summary>
	''' Opens the wizard in create mode and, after a save, reloads the list and selects the newly
	''' saved report.
	''' </summary>
	Private Sub cmdNewCustomReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNewCustomReport.Click
		On Error GoTo ErrorHandler
		Dim selectedItem As ListViewItem
		' Cleared first so that leftover names from an earlier wizard run cannot steer the
		' selection below.
		Me.m_savedReportName = String.Empty
		Me.m_savedClassName = String.Empty
		Me.m_savedDisplayName = String.Empty
		Me.objfrmNewCRWizard = New CustomReportWizard
		objfrmNewCRWizard.WizardMode = EVRENOManager60.Support.Common.WizardEditModeEnum.ModeCreate
		objfrmNewCRWizard.ShowDialog()
		objfrmNewCRWizard = Nothing
		Me.Refresh()
		' The list is rebuilt only when the wizard raised its save event. Otherwise the existing
		' items are kept.
		If Me.m_reportSaved = True Then
			Me.m_reportSaved = False
			ReportConstants.LockWindowUpdate(Me.Handle.ToInt32())
			Call ReportFunctions.InitializeCustomReportsListView(lvwCustomReports, FIRST_STEP)
			Call ReportFunctions.LoadCustomReportsFromDBEx(EVRENOManager60.Support.Common.CurrentPath("EVRENOCustom.src"), lvwCustomReports)
		End If
		' Runs whether or not a save happened. The first item is selected, or the list is
		' invalidated when it has no items.
		If lvwCustomReports.Items.Count > 0 Then
			lvwCustomReports.Items.Item(0).Selected = True
			If Not String.IsNullOrEmpty(Me.m_savedClassName) And Not String.IsNullOrEmpty(Me.m_savedReportName) Then
				lvwCustomReports.Items.Item(LCase(Me.m_savedClassName & "\" & Me.m_savedReportName)).Selected = True
			End If
		Else
			Call ReportFunctions.InvalidateCustomReportsListView(lvwCustomReports, FIRST_STEP)
		End If
Finish:
		If lvwCustomReports.SelectedItems.Count > 0 Then
			Call OnReportItemSelected(lvwCustomReports.SelectedItems.Item(0))
			selectedItem = lvwCustomReports.SelectedItems.Item(0)
			selectedItem.EnsureVisible()
		End If
		objfrmNewCRWizard = Nothing
		Call UpdateReportButtons()
		' The saved names are cleared again so the next New or Edit starts from a blank state.
		Me.m_savedClassName = String.Empty
		Me.m_savedDisplayName = String.Empty
		Me.m_savedReportName = String.Empty
		If lvwCustomReports.Enabled = True Then lvwCustomReports.Focus()

		ReportConstants.LockWindowUpdate(0)
		Exit Sub
ErrorHandler:
		Call StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmViewCustomReportsWizard", "cmdNewCustomReport_Click", "")
		Resume Finish
	End Sub

	''' <summary>
	''' Raised by the wizard during ShowDialog. It records that a save happened and which report was
	''' saved, for the New and Edit handlers to read afterward.
	''' </summary>
	Private Sub objfrmNewCRWizard_OnCustomReportSave(ByVal objectClassName As String, ByVal objectDisplayName As String, ByVal reportName As String) Handles objfrmNewCRWizard.OnCustomReportSave
		Me.m_reportSaved = True
		Me.m_savedReportName = reportName
		Me.m_savedClassName = objectClassName
		Me.m_savedDisplayName = objectDisplayName
	End Sub

	''' <summary>
	''' Stores the caller's result object. Both the preselection in Activated and every outcome of
	''' the dialog go through it.
	''' </summary>
	Public WriteOnly Property ReportSelectionInfoObject() As ReportSelectionInfo
		Set(ByVal Value As ReportSelectionInfo)
			m_reportSelectionInfo = Value
		End Set
	End Property

	''' <summary>
	''' Moves back one step, but never below FIRST_STEP. The Next text is reset before
	''' ShowCurrentStep runs, because a leftover "&amp;Finish" would make it close the dialog
	''' instead of showing step 1.
	''' </summary>
	Private Sub cmdBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBack.Click
		If m_currentStep > FIRST_STEP Then m_currentStep = CShort(m_currentStep - 1)
		lblInfo.Text = "Step " & CStr(m_currentStep) & " of " & CStr(m_totalSteps)
		cmdNext.Text = "&Next>"
		Call FormatToolbar()
		Call ShowCurrentStep()
	End Sub

	''' <summary>
	''' Shows the frame for the current step. If Next already reads "&amp;Finish", it copies the
	''' selection into the result and closes the form instead.
	''' </summary>
	Private Sub ShowCurrentStep()
		Dim separatorPos As Short
		Dim selectedItem As ListViewItem
		Dim className As String = ""
		' Redraw is locked while frames are hidden and shown, and both branches unlock it with a
		' zero handle.
		ReportConstants.LockWindowUpdate(Me.Handle.ToInt32())
		Call SetActionText()
		Call SetDescriptionText()
		' Both frames are hidden first so that only the frame for the current step ends up
		' visible.
		fraReportSelection.Visible = False
		fraServerSelection.Visible = False
		' The text reads "&Finish" only after step 2 was shown by an earlier Next click, so a
		' second Next on step 2 lands here.
		If cmdNext.Text = "&Finish" Then
			Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
			If Not m_reportSelectionInfo Is Nothing Then
				If lvwCustomReports.SelectedItems.Count > 0 Then
					selectedItem = lvwCustomReports.SelectedItems.Item(0)
					m_reportSelectionInfo.CustomReportName = selectedItem.Text
					m_reportSelectionInfo.ADObjectDisplayName = selectedItem.SubItems.Item(1).Text
					' The class name comes from the item Name in the same way as in Edit: the text
					' before the first backslash, or empty when there is none.
					separatorPos = CShort(InStr(selectedItem.Name, "\"))
					If separatorPos Then className = Mid(selectedItem.Name, 1, separatorPos - 1)
					m_reportSelectionInfo.ADObjectClassName = className
					m_reportSelectionInfo.TargetServerName = Trim(txtServerName.Text)
				End If
			End If
			ReportConstants.LockWindowUpdate(0)
			Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
			' Clears the canceled flag set in Load. Closing through any other path leaves it True.
			m_reportSelectionInfo.IsDialogCanceled = False
			Me.Close()
			Me.Refresh()
		Else
			' Step 1 (case 0) shows the report list with Back disabled. Step 2 (case 1) fills the
			' server box from the result and focuses it.
			Select Case CShort(m_currentStep - 1)
				Case 0
					cmdBack.Enabled = False
					fraReportSelection.Visible = True
					Call FormatToolbar()
				Case 1
					If Not m_reportSelectionInfo Is Nothing Then txtServerName.Text = m_reportSelectionInfo.TargetServerName
					fraServerSelection.Visible = True
					Call FormatToolbar()
					If txtServerName.Enabled = True Then txtServerName.Focus()
			End Select
			' On the last step the Next button becomes Finish, which the next call recognizes.
			If m_currentStep = m_totalSteps Then
				cmdNext.Text = "&Finish"
			End If
			Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
			ReportConstants.LockWindowUpdate(0)
		End If
	End Sub

	''' <summary>
	''' Closing here reports a cancel to the caller.
	''' </summary>
	Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
		If Not m_reportSelectionInfo Is Nothing Then
			m_reportSelectionInfo.IsDialogCanceled = True
		End If
		Me.Close()

	End Sub

	''' <summary>
	''' Opens the connection manager to pick a domain controller. If any connection setting changed,
	''' it replaces the stored connection and updates the target server.
	''' </summary>
	Private Sub cmdConnecttoServer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdConnecttoServer.Click
		Dim settingsChanged As Boolean
		Dim oldConnectOption As ConnectionManager.ConnectionOption
		Dim oldDcNameInputOption As DomainSelectionInfo.DcNameInputOption
		Dim selectionDialog As New frmConnectionManager
		Dim domainSelection As DomainSelectionInfo
		Dim oldDomainName As String = String.Empty
		Dim oldDcName As String = String.Empty
		Dim oldUserName As String = String.Empty
		Dim connectionId As String = String.Empty
		Dim connection As ReportPropertyStore = Nothing
		Dim connProperty As ConnectionManager.ConnectionProperty
		' The settings of the existing connection, if there is one, are captured so they can be
		' compared with the user's new choice after the dialog closes.
		If Not String.IsNullOrEmpty(Me.m_reportSelectionInfo.ConnectionObjectID) Then
			connectionId = Me.m_reportSelectionInfo.ConnectionObjectID
			If ReportConstants.gobjConnectionMGR.GetConnectionObject(connectionId, connection) Then
				With connection
					connProperty = ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName
					oldDomainName = CStr(.GetInfo(connProperty))
					connProperty = ConnectionManager.ConnectionProperty.ConMGRPropertyDCName
					oldDcName = CStr(.GetInfo(connProperty))
					connProperty = ConnectionManager.ConnectionProperty.ConMGRPropertyUserName
					oldUserName = CStr(.GetInfo(connProperty))
					connProperty = ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption
					oldConnectOption = CType(.GetInfo(connProperty), ConnectionManager.ConnectionOption)
					connProperty = ConnectionManager.ConnectionProperty.ConMGRPropertyDCNameInputOption
					oldDcNameInputOption = CType(.GetInfo(connProperty), DomainSelectionInfo.DcNameInputOption)
				End With
				connection = Nothing
			End If
		End If
		' The selection object both configures the dialog and receives its result. It asks for the
		' NetBIOS name and DC validation, and ResetActionType is turned off.
		domainSelection = New DomainSelectionInfo
		If Not (domainSelection Is Nothing) Then
			domainSelection.ActionToPerform = DomainSelectionInfo.DomainSelectionAction.ActionTypeGetNETBIOSNameAndValidateDC
			domainSelection.ResetActionType = False
			selectionDialog.DomainSelectionObject = domainSelection
			' With an existing connection, the dialog auto-selects it by ID.
			If Not String.IsNullOrEmpty(Me.m_reportSelectionInfo.ConnectionObjectID) Then
				domainSelection.ConnectionObjectID = Me.m_reportSelectionInfo.ConnectionObjectID
				selectionDialog.AutoSelect = True
				selectionDialog.ConnectionID = Me.m_reportSelectionInfo.ConnectionObjectID
			End If
			' Preselects the previously used DC row in the dialog grid.
			selectionDialog.SelectDCrowInGrid = oldDcName
			' Removes three configuration nodes from the dialog's tree before showing it.
			selectionDialog.TvwADReportConfiguration.Nodes.Remove(selectionDialog.TvwADReportConfiguration.Nodes("AzureADReport"))
			selectionDialog.TvwADReportConfiguration.Nodes.Remove(selectionDialog.TvwADReportConfiguration.Nodes("EMailSettings"))
			selectionDialog.TvwADReportConfiguration.Nodes.Remove(selectionDialog.TvwADReportConfiguration.Nodes("ProfileManager"))
			selectionDialog.ShowDialog()
			selectionDialog.Dispose()
			selectionDialog = Nothing
			' settingsChanged is set only when the user confirmed a valid selection that differs
			' from the old connection.
			settingsChanged = False
			If Not domainSelection.IsDialogCanceled Then
				If domainSelection.IsDomainSelectionValid Then
					' The chosen DC fills the server box even when nothing else changed, so
					' FormatToolbar can enable Finish.
					txtServerName.Text = domainSelection.DCName
					If Not (Me.m_reportSelectionInfo Is Nothing) Then
						If Not (Me.m_reportSelectionInfo.DomainSelectionInfoObject Is Nothing) Then
							Me.m_reportSelectionInfo.DomainSelectionInfoObject = Nothing
						End If
						Me.m_reportSelectionInfo.DomainSelectionInfoObject = domainSelection
						' Domain, DC and user names are compared case-insensitively, and the two
						' option values are compared directly. The first difference found is
						' enough to mark a change.
						If LCase(oldDomainName) <> LCase(domainSelection.DomainName) Then
							settingsChanged = True
						ElseIf LCase(oldDcName) <> LCase(domainSelection.DCName) Then
							settingsChanged = True
						ElseIf LCase(oldUserName) <> LCase(domainSelection.UserName) Then
							settingsChanged = True
						ElseIf oldConnectOption <> domainSelection.ConnectionOption Then
							settingsChanged = True
						ElseIf oldDcNameInputOption <> domainSelection.DCInputOption Then
							settingsChanged = True
						End If
					End If
					' A change drops the old connection by its ID and builds a new one from the
					' selection. The result then takes the new connection ID and DC name.
					If settingsChanged = True Then
						Call ReportConstants.gobjConnectionMGR.RemoveConnection(connectionId)
						Call ReportFunctions.InitializeConnectionObjectForCustomReport(domainSelection)
						Me.m_reportSelectionInfo.ConnectionObjectID = domainSelection.ConnectionObjectID
						Me.m_reportSelectionInfo.TargetServerName = domainSelection.DCName
					End If
				End If
			End If
		End If

		Call FormatToolbar()
		domainSelection = Nothing
	End Sub

	''' <summary>
	''' Advances one step, never past m_totalSteps. On step 2 this keeps the step at 2, so
	''' ShowCurrentStep, seeing "&amp;Finish", completes the dialog.
	''' </summary>
	Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNext.Click
		' "OK" is the text Load assigns, so this block runs only on the simulated first click. It
		' switches the buttons to wizard wording and shows Back.
		If cmdNext.Text = "OK" Then
			cmdNext.Text = "&Next>"
			cmdBack.Visible = True
			cmdClose.Text = "C&lose"
		End If
		If m_currentStep < m_totalSteps Then
			m_currentStep = CShort(m_currentStep + 1)
		End If
		lblInfo.Text = "Step " & CStr(m_currentStep) & " of " & CStr(m_totalSteps)
		cmdBack.Enabled = True
		Call ShowCurrentStep()
	End Sub

	''' <summary>
	''' Shows the details dialog for the selected report, passing its name, its description from
	''' sub-item 2 and the dynamic-attribute table name.
	''' </summary>
	Private Sub cmdViewDetails_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdViewDetails.Click
		Dim selectedItem As ListViewItem
		If lvwCustomReports.SelectedItems.Count = 0 Then
			Exit Sub
		End If
		selectedItem = lvwCustomReports.SelectedItems.Item(0)
		If Not selectedItem Is Nothing Then
			If selectedItem.ImageKey = "report" Then
				CustomReportDetailsForm.CustomReportDescription = selectedItem.SubItems.Item(2).Text
				CustomReportDetailsForm.CustomReportName = selectedItem.Text
				CustomReportDetailsForm._DynamicAttributeTableName = "tblCustomReportDynamicAttributesInfo"
				Call CustomReportDetailsForm.ShowDialog()
				If lvwCustomReports.Enabled = True Then lvwCustomReports.Focus()
			End If
		End If
	End Sub

	''' <summary>
	''' On the first activation, loads the report list, selects the first item, and then selects the
	''' report already named in the result object if there is one.
	''' </summary>
	Private Sub CustomReportsWizardForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
		On Error GoTo ErrorHandler
		' Later activations exit here, so returning focus to the form does not reload the list or
		' reset the selection.
		If Me.m_isActivated = True Then Exit Sub
		Me.m_isActivated = True
		Me.Refresh()
		Dim matchingItem As ListViewItem
		Dim className, reportName As String
		ReportConstants.LockWindowUpdate(Me.Handle.ToInt32())
		Call SetupListView(lvwCustomReports)
		Call ReportFunctions.LoadCustomReportsFromDBEx(EVRENOManager60.Support.Common.CurrentPath("EVRENOCustom.src"), lvwCustomReports)
		If lvwCustomReports.Items.Count > 0 Then
			lvwCustomReports.Items.Item(0).Selected = True
		Else
			Call ReportFunctions.InvalidateCustomReportsListView(lvwCustomReports, FIRST_STEP)
		End If
		' Preselection needs both the report name and the class name to be non-blank after Trim,
		' because the item key is built from both.
		If Not m_reportSelectionInfo Is Nothing Then
			reportName = m_reportSelectionInfo.CustomReportName
			className = m_reportSelectionInfo.ADObjectClassName
			If Not String.IsNullOrEmpty(Trim(reportName)) And Not String.IsNullOrEmpty(Trim(className)) Then
				' The lookup uses the same lowercased "class\report" key form that the list items
				' carry.
				matchingItem = lvwCustomReports.Items.Item(LCase(className & "\" & reportName))
				If Not matchingItem Is Nothing Then
					matchingItem.Selected = True
					lvwCustomReports.FocusedItem = matchingItem
					matchingItem.EnsureVisible()
				End If
			End If
		End If
' Reached on success and on error, so buttons are synced to the selection, Next gets focus and the
' redraw lock is released.
Finish:
		If lvwCustomReports.SelectedItems.Count > 0 Then
			Call OnReportItemSelected(lvwCustomReports.SelectedItems.Item(0))
		End If
		Call UpdateReportButtons()
		cmdNext.Focus()
		ReportConstants.LockWindowUpdate(0)
		Exit Sub
ErrorHandler:
		Call StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmViewCustomReportsWizard", "Form_Activate", "")
		Resume Finish
	End Sub

	''' <summary>
	''' Sets up the initial state, then simulates a Next click to move from step 0 to step 1 and
	''' show the report list.
	''' </summary>
	Private Sub CustomReportsWizardForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		Me.m_isActivated = False
		Me.Picture1.BackColor = Me.fraBanner.BackColor
		Me.cmdViewDetails.Enabled = False
		Me.m_totalSteps = TOTAL_STEPS
		Call ReportFunctions.InitializeCustomReportsListView(lvwCustomReports, FIRST_STEP)
		Me.m_currentStep = 0
		lblInfo.Text = "Step " & CStr(m_currentStep) & " of " & CStr(m_totalSteps)
		' Places lblAction 10 twips to the right of lblInfo's right edge. The positions are
		' converted to twips, added and converted back to pixels.
		lblAction.Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lblInfo.Left) + VB6.PixelsToTwipsX(lblInfo.Width) + 10)
		Call SetActionText()
		Call SetDescriptionText()
		cmdBack.Text = "<&Back"
		cmdClose.Text = "Cancel"
		cmdNext.Text = "OK"
		cmdNext.Enabled = False
		cmdBack.Enabled = False
		cmdDeleteCustomReport.Enabled = False
		cmdEditCustomReport.Enabled = False
		cmdViewDetails.Enabled = False
		' The result starts out canceled, and only the Finish path clears it. This line
		' dereferences the result object, so ReportSelectionInfoObject must already be set.
		Me.m_reportSelectionInfo.IsDialogCanceled = True
		Me.Text = "Custom Reports"
		Call cmdNext_Click(Me.cmdNext, New System.EventArgs())
	End Sub

	''' <summary>
	''' Sets the step suffix in lblAction. For any step other than 1 or 2, the label is left
	''' unchanged.
	''' </summary>
	Private Sub SetActionText()
		If m_currentStep = 1 Then
			lblAction.Text = TITLE_REPORT_SELECTION
		ElseIf m_currentStep = 2 Then
			lblAction.Text = TITLE_DC_SELECTION
		End If
	End Sub

	''' <summary>
	''' Sets the help text for the step. As in SetActionText, any other step leaves the label
	''' unchanged.
	''' </summary>
	Private Sub SetDescriptionText()
		If m_currentStep = 1 Then
			lblDescription.Text = "Select any report from the list of custom reports to proceed. This window shows the list of custom reports available. Click New to create a new custom report. Click Edit to modify the selected report. Click Delete to delete any selected custom report. Select a custom report, and then click View Details to view the list of fields defined for the selected report. "
		ElseIf m_currentStep = 2 Then
			lblDescription.Text = DESCRIPTION_DC_SELECTION
		End If
	End Sub

	''' <summary>
	''' Enables Next according to the step. Step 1 needs a valid report selection, and step 2 needs
	''' a non-blank server name.
	''' </summary>
	Private Sub FormatToolbar()
		Dim enableNext As Boolean
		Dim selectedItem As ListViewItem
		Dim hasDetails As Boolean
		Dim isReport, hasSelection As Boolean
		Select Case CShort(m_currentStep - 1)
			Case 0
				' An empty list leaves enableNext False. Below, hasSelection briefly means that
				' nothing is selected, and is then reassigned to whether an item was found.
				isReport = lvwCustomReports.Items.Count > 0
				If isReport Then
					hasSelection = (lvwCustomReports.SelectedItems.Count = 0)
					If hasSelection Then
						selectedItem = Nothing
					Else
						selectedItem = lvwCustomReports.SelectedItems.Item(0)
					End If

					hasSelection = Not (selectedItem Is Nothing)
					If hasSelection Then
						isReport = selectedItem.ImageKey = "report"
						If isReport Then
							' Next is enabled only for a "report" item whose description (sub-item
							' 2) and display name (sub-item 1) are both non-empty.
							hasDetails = Not String.IsNullOrEmpty(selectedItem.SubItems.Item(2).Text) And Not String.IsNullOrEmpty(selectedItem.SubItems.Item(1).Text)
							If (hasDetails) Then
								enableNext = True
							End If
						End If
					End If
				End If
				cmdNext.Enabled = enableNext
			' On step 2, a server name that is only spaces still counts as empty because of Trim.
			Case 1
				enableNext = False
				hasDetails = (Len(Trim(txtServerName.Text)) <> 0)
				If (hasDetails) Then
					enableNext = True
				End If
				cmdNext.Enabled = enableNext
		End Select
	End Sub

	''' <summary>
	''' Refreshes the toolbar and report buttons after a click. The item passed in is not used by
	''' OnReportItemSelected.
	''' </summary>
	Private Sub lvwCustomReports_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwCustomReports.Click
		Call OnReportItemSelected(lvwCustomReports.SelectedItems.Item(0))
	End Sub

	''' <summary>
	''' Shared refresh after the selection changes: Next state first, then the report buttons.
	''' </summary>
	Private Sub OnReportItemSelected(ByVal item As ListViewItem)
		Call FormatToolbar()
		Call UpdateReportButtons()
	End Sub

	''' <summary>
	''' New stays enabled in every case. Edit, Delete and View Details are enabled only when a
	''' selected item carries the "report" image key, and forceDisable turns them all off.
	''' </summary>
	Private Sub UpdateReportButtons(Optional ByVal forceDisable As Boolean = False)
		Dim itemCount As Integer
		Dim selectedItem As ListViewItem
		itemCount = lvwCustomReports.Items.Count
		If lvwCustomReports.SelectedItems.Count = 0 Then
			selectedItem = Nothing
		Else
			selectedItem = lvwCustomReports.SelectedItems.Item(0)
		End If
		' Any one of forceDisable, an empty list or no selection disables the three
		' report-specific buttons.
		If forceDisable Or itemCount = 0 Or selectedItem Is Nothing Then
			cmdNewCustomReport.Enabled = True
			cmdEditCustomReport.Enabled = False
			cmdDeleteCustomReport.Enabled = False
			cmdViewDetails.Enabled = False
		Else
			If Not (selectedItem Is Nothing) Then
				cmdNewCustomReport.Enabled = True
				cmdEditCustomReport.Enabled = (selectedItem.ImageKey = "report")
				cmdDeleteCustomReport.Enabled = (selectedItem.ImageKey = "report")
				cmdViewDetails.Enabled = (selectedItem.ImageKey = "report")
			End If
		End If
	End Sub

	''' <summary>
	''' Puts the list into single-selection detail mode with full-row selection, no label editing,
	''' and a selection that stays visible when focus moves.
	''' </summary>
	Private Sub SetupListView(ByRef lvw As ListView)
		lvw.View = View.Details
		lvw.FullRowSelect = True
		lvw.LabelEdit = False
		lvw.HideSelection = False
		lvw.MultiSelect = False
	End Sub

	''' <summary>
	''' Clicking empty space can clear the selection. The focused item is reselected so a report
	''' stays chosen, and if there is no focused item the buttons are synced to the empty selection.
	''' </summary>
	Private Sub lvwCustomReports_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwCustomReports.MouseDown
		If Not (lvwCustomReports.SelectedItems.Count > 0) Then
			If Not lvwCustomReports.FocusedItem Is Nothing Then
				lvwCustomReports.FocusedItem.Selected = True
			Else
				Call FormatToolbar()
				Call UpdateReportButtons()
			End If
		End If
	End Sub

	''' <summary>
	''' Repeats the MouseDown check after the button is released, so a selection cleared during the
	''' click is restored the same way.
	''' </summary>
	Private Sub lvwCustomReports_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwCustomReports.MouseUp
		If Not (lvwCustomReports.SelectedItems.Count > 0) Then
			If Not lvwCustomReports.FocusedItem Is Nothing Then
				lvwCustomReports.FocusedItem.Selected = True
			Else
				Call FormatToolbar()
				Call UpdateReportButtons()
			End If
		End If
	End Sub
End Class
End Namespace
