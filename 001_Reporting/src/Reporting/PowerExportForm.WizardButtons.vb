' Drives the report wizard's buttons. Next checks the input on the current step and moves
' CurrentStep forward, Back moves it back, and Cancel closes the form with a Cancel result. Step 2
' is skipped in both directions except for report type 5 and four named Azure reports, and the
' step counter is then shortened so the skipped step is hidden. After moving, both buttons call
' NavigateWizard, and Back also calls UpdateNextButtonState. UpdateActionLabel and
' UpdateDescriptionLabel map CurrentStep values 1 to 6 to header texts, and all of these members
' share CurrentStep, gTaskSettings and _azureSelection as form-wide state.
#Region "Imports namespaces"
Imports VB = Microsoft.VisualBasic
#End Region

Namespace Reporting
Partial Friend Class PowerExportForm
	Inherits System.Windows.Forms.Form

#Region "constant values"
#End Region

#Region "declaration"
#End Region

	''' <summary>
	''' Sets the header action text for CurrentStep, and values outside 1 to 6 leave the label
	''' unchanged. Step 2 is shown as required only for the GPO migration and GPO settings report
	''' types, and as optional for every other type.
	''' </summary>
	Private Sub UpdateActionLabel()

		If CurrentStep = 1 Then
			lblAction.Text = ReportSelectionTitle
		ElseIf CurrentStep = 2 Then
			If gTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.GPOMigrationReportType Or gTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.GPOSettingsReportType Then
				lblAction.Text = ": Specify Report parameters"
			Else
				lblAction.Text = ": Specify Report parameters (Optional)"
			End If
		ElseIf CurrentStep = 3 Then
			lblAction.Text = DomainControllerTitle
		ElseIf CurrentStep = 4 Then
			lblAction.Text = ": Delivery Options"
		ElseIf CurrentStep = 5 Then
			lblAction.Text = ": Schedule Settings"
		ElseIf CurrentStep = 6 Then
			lblAction.Text = ": Summary"
		End If
	End Sub

	''' <summary>
	''' Sets the instruction text for CurrentStep. Step 1 asks for a single report when ReportType
	''' is 4 or 12 and for one or more reports otherwise. Step 2 uses CriteriaDescription only for
	''' builtin object reports.
	''' </summary>
	Private Sub UpdateDescriptionLabel()

		If CurrentStep = 1 Then
			If gTaskSettings.ReportType <> 4 And gTaskSettings.ReportType <> 12 Then
				lblDescription.Text = "Select the desired report(s) using the checkboxes given below."
			Else
				lblDescription.Text = "Select the desired report to proceed."
			End If
		ElseIf CurrentStep = 2 Then
			If ReportObjectKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
				lblDescription.Text = CriteriaDescription
			Else
				lblDescription.Text = "Select the objects for which you would like to view permissions. You may also specify the optional parameters for the selected reports by Clicking Edit Optional parameters."
			End If
		ElseIf CurrentStep = 3 Then
			lblDescription.Text = DomainControllerDescription
		ElseIf CurrentStep = 4 Then
			lblDescription.Text = "Specify Export and/or E-mail settings. These settings will apply to all the selected report(s)."
		ElseIf CurrentStep = 5 Then
			lblDescription.Text = "Enter a unique task name and specify its schedule settings."
		ElseIf CurrentStep = 6 Then
			lblDescription.Text = FinishDescription
		End If
	End Sub

#Region "button events"
	''' <summary>
	''' Clears IsDirty before closing, so the caller gets a Cancel result with the task settings not
	''' flagged as changed.
	''' </summary>
	Private Sub OnCancelClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
		gTaskSettings.IsDirty = False
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.Close()

	End Sub

	Private Sub OnBackClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBack.Click

		' The user cannot leave the delivery step backward until Export or E-mail is checked,
		' which is the same rule Next applies. Tooltips that are still showing are removed first.
		If CurrentStep = 4 Then
			ToolTip1.RemoveAll()
			If ChkExport.CheckState = Windows.Forms.CheckState.Unchecked And chkEmail.CheckState = Windows.Forms.CheckState.Unchecked Then
				MsgBox("Select atleast one delivery option.", MsgBoxStyle.Exclamation, "EVRENO")
				Return
			End If
		End If

		' From step 3, reports that skip step 2 jump straight back to step 1. Azure reports decide
		' this by the selected report text, and other reports by whether ReportType is 5. Step 1
		' is never decremented.
		If gTaskSettings.IsAzureReport Then
			If CurrentStep > 1 Then
				If CurrentStep = 3 And _azureSelection.SelectedReportText <> "User Permissions" And _azureSelection.SelectedReportText <> "Recently Created Users" And _azureSelection.SelectedReportText <> "Recently Deleted Users" And _azureSelection.SelectedReportText <> "Recently Created Groups" Then
					CurrentStep = CurrentStep - 2
				Else
					CurrentStep = CurrentStep - 1
				End If
			End If
		Else
			If CurrentStep > 1 Then
				If CurrentStep = 3 And gTaskSettings.ReportType <> 5 Then
					CurrentStep = CurrentStep - 2
				Else
					CurrentStep = CurrentStep - 1
				End If
			End If
		End If

		' For reports that skip step 2, the counter shows one step fewer and steps after 2 are
		' shown one lower. With TotalSteps 6 and CurrentStep 4 the label reads Step 3 of 5, while
		' report type 5 at the same step reads Step 4 of 6.
		If gTaskSettings.IsAzureReport Then
			If (_azureSelection.SelectedReportText <> "User Permissions") And (_azureSelection.SelectedReportText <> "Recently Created Users") And (_azureSelection.SelectedReportText <> "Recently Deleted Users") And (_azureSelection.SelectedReportText <> "Recently Created Groups") Then
				If CurrentStep > 2 Then
					lblInfo.Text = "Step " & CurrentStep - 1 & " of " & TotalSteps - 1
				Else
					lblInfo.Text = "Step " & CurrentStep & " of " & TotalSteps - 1
				End If
			Else
				lblInfo.Text = "Step " & CurrentStep & " of " & TotalSteps
			End If
		Else
			If gTaskSettings.ReportType <> 5 Then
				If CurrentStep > 2 Then
					lblInfo.Text = "Step " & CurrentStep - 1 & " of " & TotalSteps - 1
				Else
					lblInfo.Text = "Step " & CurrentStep & " of " & TotalSteps - 1
				End If
			Else
				lblInfo.Text = "Step " & CurrentStep & " of " & TotalSteps
			End If
		End If

		' Restores the Next caption, then refreshes the button state and the visible panel for the
		' new step.
		cmdNext.Text = "&Next>"
		UpdateNextButtonState()
		NavigateWizard()

	End Sub

	Private Sub OnNextClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNext.Click
		' Any runtime error below jumps to ErrorHandler, which logs it and ends the handler.
		' Changes already made to CurrentStep or to the settings remain in place.
		On Error GoTo ErrorHandler
		Dim strDCName As String = String.Empty
		Dim strDomainName As String = String.Empty
		Dim strUserName As String = String.Empty
		Dim sPassword As String = String.Empty
		Dim PassEncBase64Str As String = String.Empty
		Dim iActionType As Short
		Dim strAccount As String = String.Empty
		Dim strAuthInfo As String = String.Empty

		' An OK caption on Next is switched back to the normal wizard captions before the step is
		' processed.
		If cmdNext.Text = "OK" Then
			cmdNext.Text = "&Next>"
			cmdBack.Visible = True
			cmdClose.Text = "C&lose"
		End If
		If CurrentStep = 2 Then
			If gTaskSettings.IsAzureReport Then
				' Each grid row whose first cell is checked adds the value of its third cell. The
				' list is rebuilt on every click, and an empty list keeps the wizard on step 2.
				If _azureSelection.SelectedReportText = "User Permissions" Then
					ListofusersforPermissionreport = New List(Of String)
					For Count As Integer = 0 To RecipientsGrid.Rows.Count - 1
						If RecipientsGrid.Rows(Count).Cells(0).Value = True Then
							ListofusersforPermissionreport.Add(RecipientsGrid.Rows(Count).Cells(2).Value)
						Else
							Continue For
						End If
					Next
					If ListofusersforPermissionreport.Count > 0 Then
					Else
						ToolTip1.IsBalloon = False
						MsgBox("Check any user to generate report", MsgBoxStyle.Information, "User Selection")
						Exit Sub
					End If
				ElseIf _azureSelection.SelectedReportText = "Recently Created Users" Or _azureSelection.SelectedReportText = "Recently Deleted Users" Or _azureSelection.SelectedReportText = "Recently Created Users" Or _azureSelection.SelectedReportText = "Recently Created Groups" Then
					' For the date-based Azure reports, the start and end dates are stored without
					' their time part, together with the selected frequency item.
					_azureSelection.FromDate = StartDatePicker.Value.Date
					_azureSelection.ToDate = EndDatePicker.Value.Date
					_azureSelection.DateRangeType = FrequencyComboBox.SelectedItem
				End If
			End If
		End If
		If CurrentStep = 3 Then
			' On Select Domain Controller step
			If gTaskSettings.IsAzureReport Then
				'nothing needs to be here
			Else
				' Both modes read the entered connection properties. Outside Create mode the
				' values are then passed to TryGetHostInfoForTask with the task name, and the auth
				' info is replaced by the profile password for the account.
				If gTaskSettings.Mode = "Create" Then
					ReadConnectionProperties(strDomainName, strDCName, sPassword, strUserName, strAccount, PassEncBase64Str, strAuthInfo)
				Else
					ReadConnectionProperties(strDomainName, strDCName, sPassword, strUserName, strAccount, PassEncBase64Str, strAuthInfo)

					TryGetHostInfoForTask(gTaskSettings.TaskName, strDomainName, strDCName, ProfileIndex, strAccount)
					strAuthInfo = EVRENOManager60.Support.ProfileManagerBase.GetPasswordForProfile(strAccount)
				End If

				' The selection object is set to validate the connection for the given DC and does
				' not allow a domain change. Forest-wide object reports use the global catalog
				' moniker and all others use LDAP. The account fills both UserName and Account.
				iActionType = DomainSelectionInfo.DomainSelectionAction.ActionTypeValidateAndInitConnMGRForDC
				Dim oDirSearchForm As New DomainSelectionInfo()
				oDirSearchForm.DomainName = strDomainName
				oDirSearchForm.DCName = strDCName
				oDirSearchForm.ActionToPerform = CType(iActionType, DomainSelectionInfo.DomainSelectionAction)
				If gTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedForestReport Then
					oDirSearchForm.MonikerType = ReportConstants.MonikerType2.MonikerTypeGC
				Else
					oDirSearchForm.MonikerType = ReportConstants.MonikerType2.MonikerTypeLDAP
				End If
				oDirSearchForm.UserName = strAccount
				oDirSearchForm.Account = strAccount
				oDirSearchForm.AuthInfo = strAuthInfo

				oDirSearchForm.SelectedDomainName = strDomainName
				oDirSearchForm.SelectedHostName = strDCName
				oDirSearchForm.CanChangeDomain = False
				oDirSearchForm.AlertType = DomainSelectionInfo.AlertKind.AlertTypeReportTargetDomainImmutable
				My.Forms.DomainListStatusForm.DomainSelectionObject = oDirSearchForm
				' The status form runs modally with the prepared object. Setting the My.Forms
				' instance to Nothing afterwards disposes it, so the next access creates a new
				' form.
				My.Forms.DomainListStatusForm.ShowDialog()
				My.Forms.DomainListStatusForm = Nothing
				' The domain name is read back from the search form. If the domain controller did
				' not validate, or the name is empty or only whitespace, the wizard stays on step 3
				' and DomainName and DomainControllerName keep their earlier values.
				strDomainName = oDirSearchForm.DomainName
				If oDirSearchForm.IsDomainSelectionValid AndAlso Not String.IsNullOrEmpty(VB.Trim(strDomainName)) Then
					DomainName = oDirSearchForm.DomainName
					DomainControllerName = oDirSearchForm.DCName
				Else
					MsgBox("Unable to determine the domain to which the domain controller belongs.", MsgBoxStyle.Exclamation, "EVRENO")
					Exit Sub
				End If
			End If
		End If


		' When DeliveryRequired is set, step 4 needs at least one delivery option, a valid To
		' address if e-mail is checked, and an SMTP server and From address. Any missing item
		' keeps the wizard on this step.
		If CurrentStep = 4 Then
			' On Delivery Setting Option Screen Executed
			If DeliveryRequired = True Then
				If ChkExport.CheckState = Windows.Forms.CheckState.Unchecked And chkEmail.CheckState = Windows.Forms.CheckState.Unchecked Then
					MsgBox("Select atleast one delivery option.", MsgBoxStyle.Exclamation, "EVRENO")
					Return
				End If

				'If e-mail is selected, validate address. 
				If chkEmail.Checked Then
					If String.IsNullOrEmpty(NotesRichTextBox.Text) Then
						ShowToolTip("Enter a value for To address.", NotesRichTextBox, "E-mail Feature", ToolTipIcon.Info)
						ShowToolTip("Enter a value for To address.", NotesRichTextBox, "E-mail Feature", ToolTipIcon.Info)
						Return
					Else
						If Not String.IsNullOrEmpty(NotesRichTextBox.Text) Then
							Dim BuildToAddress As String = ""
							Dim blnIsEmailAddressValid As Boolean = ReportFunctions.GetAndValidateEmailAddress(NotesRichTextBox, BuildToAddress)
							If blnIsEmailAddressValid = False Then
								ShowToolTip("Enter a valid To address in someone@example.com format.", NotesRichTextBox, "E-mail Validateion", ToolTipIcon.Info)
								ShowToolTip("Enter a valid To address in someone@example.com format.", NotesRichTextBox, "E-mail Validation", ToolTipIcon.Info)
								Return
							End If
						End If
					End If
					'Check if SMTP server is specified, if not, display advanced settings dialog. UI provides user friendly way of accepting the values. 
					If String.IsNullOrEmpty(_exportSettings.SMTPServerName) Or String.IsNullOrEmpty(_exportSettings.EMailFromAddress) Then
						' The e-mail settings dialog is opened through its button handler, and
						' IsOpeningEmailSettings is true only for the length of that call. Both
						' values are checked again afterwards, and if either is still empty the
						' wizard stays put.
						IsOpeningEmailSettings = True
						Me.EditAdditionalEmailSettings(cmdAdditionalEmailSettings, New System.EventArgs())
						IsOpeningEmailSettings = False
						If String.IsNullOrEmpty(_exportSettings.SMTPServerName) Or String.IsNullOrEmpty(_exportSettings.EMailFromAddress) Then
							Return
						End If
					End If
				End If
				' Export settings are gathered only after every delivery check has passed.
				CollectExportSettings(_exportSettings)
			End If
		End If

		' In Create mode the trimmed task name is checked in order: it must not be blank, must
		' have no characters that are invalid in file names, and must not be a reserved device
		' name. Each failure shows a message and stays on the step. ValidateTaskInput then runs in
		' every mode on the trimmed name.
		If ValidateTaskName = True Then
			If gTaskSettings.Mode = "Create" Then
				If VB.Len(VB.Trim(TxtTaskName.Text)) = 0 Then
					MsgBox("Task name cannot be empty.", MsgBoxStyle.Exclamation, "EVRENO")
					Exit Sub
				End If
				If Not ReportFunctions.IsValidFileName(VB.Trim(TxtTaskName.Text)) Then
					MsgBox("Task name cannot contain any of the following characters: " & VB.Chr(13) & VB.Chr(10) & "\ / : * ? "" < > |", MsgBoxStyle.Exclamation, "EVRENO")
					If TxtTaskName.Enabled = True Then
						TxtTaskName.Focus()
					End If
					Exit Sub
				Else
					If ReportFunctions.IsWindowsReservedReportName(VB.Trim(TxtTaskName.Text)) Then
						MsgBox("The task name cannot be named with con,lpt0,lpt1,lpt2,lpt3,lpt4,lpt5,lpt6,lpt7,lpt8,lpt9." & VB.Chr(13) & VB.Chr(10) & "Enter a different task name.", MsgBoxStyle.Exclamation, "EVRENO")
						If TxtTaskName.Enabled = True Then
							TxtTaskName.Focus()
						End If
						Exit Sub
					End If
				End If
			End If
			If ValidateTaskInput(VB.Trim(TxtTaskName.Text), gTaskSettings.Mode) = False Then
				'Task Name is duplicate, so get out
				If TxtTaskName.Enabled = True Then
					TxtTaskName.Focus()
				End If
				Return
			Else
				' A password of "." means none has been entered yet. If a user name is given, the
				' password dialog opens and Next stops if the password is still ".". If no user
				' name is given, the password is set to empty.
				If ProfileCredentials.Password = "." Then
					' User must Enter a Password
					If Not UserNameTextBox.Text = "" Then
						ChangePassword(cmdSetpassword, New System.EventArgs()) 'Get Password
						If ProfileCredentials.Password = "." Then
							Return
						End If
					Else
						ProfileCredentials.Password = ""
					End If
				End If
			End If
		End If

		' Next from step 1 skips step 2 for the same reports that Back skips it for. For example,
		' a non-Azure ReportType 3 goes from step 1 to step 3, while ReportType 5 goes to step 2.
		' On the last step CurrentStep does not change.
		If CurrentStep < TotalSteps Then
			If gTaskSettings.IsAzureReport Then
				If CurrentStep = 1 And _azureSelection.SelectedReportText <> "User Permissions" And _azureSelection.SelectedReportText <> "Recently Created Users" And _azureSelection.SelectedReportText <> "Recently Deleted Users" And _azureSelection.SelectedReportText <> "Recently Created Groups" Then
					CurrentStep = CurrentStep + 2
				Else
					CurrentStep = CurrentStep + 1
				End If
			Else
				If CurrentStep = 1 And gTaskSettings.ReportType <> 5 Then
					CurrentStep = CurrentStep + 2
				Else
					CurrentStep = CurrentStep + 1
				End If
			End If
		End If

		' Uses the same counter rule as OnBackClicked, so both buttons show the same numbers for a
		' given step.
		If gTaskSettings.IsAzureReport Then
			If (_azureSelection.SelectedReportText <> "User Permissions") And (_azureSelection.SelectedReportText <> "Recently Created Users") And (_azureSelection.SelectedReportText <> "Recently Deleted Users") And (_azureSelection.SelectedReportText <> "Recently Created Groups") Then
				If CurrentStep > 2 Then
					lblInfo.Text = "Step " & CurrentStep - 1 & " of " & TotalSteps - 1
				Else
					lblInfo.Text = "Step " & CurrentStep & " of " & TotalSteps - 1
				End If
			Else
				lblInfo.Text = "Step " & CurrentStep & " of " & TotalSteps
			End If
		Else

			If gTaskSettings.ReportType <> 5 Then
				If CurrentStep > 2 Then
					lblInfo.Text = "Step " & CurrentStep - 1 & " of " & TotalSteps - 1
				Else
					lblInfo.Text = "Step " & CurrentStep & " of " & TotalSteps - 1
				End If
			Else
				lblInfo.Text = "Step " & CurrentStep & " of " & TotalSteps
			End If

		End If

		' Back becomes available once Next has passed all of its checks.
		cmdBack.Enabled = True

		NavigateWizard()

		Exit Sub

ErrorHandler:
		' Only the error number and description are logged, under the names frmPowerExport and
		' cmdNext_Click. The user sees no message.
		StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmPowerExport", "cmdNext_Click", "")

	End Sub

#End Region

End Class
End Namespace
