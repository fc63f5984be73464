' Drives a seven-step wizard that creates or edits an object-based permissions report: category,
' AD objects, containers and scan scope, accounts, fields, filter criteria, then save. The Load
' handler resets the state flags, prepares the list views and routes the first display through
' GoToNextStep. ShowCurrentStep hides every frame and shows the one for _currentStep. It loads
' each step's data once, guarded by flags such as _isFieldSelected, _isCriteriaSet, _isScanAll,
' _isNameValid, _isSearching and _isPageInitialized. In edit mode those loads pull the stored
' report's selections. When cmdNext reads "&Finish", the same method validates the inputs, runs a
' chain of saves, raises OnPermissionsReportSave and closes the form with _isNavigating set, so
' the closing prompt is skipped.
Imports EVRENOManager60
Imports EVRENOManager60.Support
Imports EVRENOManager60.Support.Common

Namespace Reporting
Partial Friend Class PermissionsReportWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on Load. The order matters: flags and step counters are set before UpdateActionLabel
    ''' and UpdateDescriptionLabel read _currentStep, and the list views are configured before
    ''' GoToNextStep leads into the first step's display.
    ''' </summary>
    Private Sub InitializeWizard(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strTemp As String = String.Empty

        ' While _isNavigating stays False, ConfirmClose may ask before closing; only a successful
        ' Finish sets it True.
        _isNavigating = False
        _containerWarningShown = False

        ' Category nodes use the "report" image key added in LoadReportCategories, which must
        ' exist in this shared image list.
        tvwReportCategory.ImageList = My.Forms.MainForm.img16by16

        Dim mybmp As Bitmap = Picture1.Image
        ' The form icon is built from the banner picture, whose background is then matched to the
        ' banner frame.
        Me.Icon = ReportFunctions.IconFromBitmap(mybmp)
        Picture1.BackColor = fraBanner.BackColor

        Me.txtPermissionsReportName.MaxLength = 50
        Me.txtPermissionsReportDesc.MaxLength = 200

        ' _pageNavigator carries the field list, field type list, filter criteria name and
        ' criteria between the filter step and Finish; _containerInfoManager holds the container
        ' entries that step 3 fills and Finish saves.
        _pageNavigator = New ReportDefinition
        _containerInfoManager = New ContainerInfoCache

        _isCriteriaSet = False
        _isEditing = False
        mFormActivated = False
        _isSearching = False
        _fieldsChanged = False
        _isDomainSelected = False
        _criteriaDirty = False
        _isPageInitialized = False
        _isAccountSelected = False

        ' _currentStepIndex is the last step number, 7; reaching it switches Next to Finish. With
        ' _currentStep at 0 the info label reads "Step 0 of 7", and the action and description
        ' updates below match no case, so those labels keep their designer text.
        _currentStepIndex = 7
        _currentStep = 0

        '/ Save the property name field names
        _mandatoryFieldName = Mid("[Object Name]", 2, Len("[Object Name]") - 2)
        ' Mid drops the first and last character: "[Object Type]" has length 13, so Mid(s, 2, 11)
        ' gives "Object Type"; the line above does the same for "Object Name".
        _mandatoryFieldTwo = Mid("[Object Type]", 2, Len("[Object Type]") - 2)
        ' ShowCurrentStep compares cmdNext.Text with "&Finish", so button captions, ampersands
        ' included, must match those literals exactly.
        cmdNext.Text = "&Next>"
        cmdBack.Text = "<&Back"
        cmdBack.Visible = True
        cmdClose.Text = "C&lose"
        _currentStepIndex = 7
        lblInfo.Text = ("Step " & _currentStep & " of " & _currentStepIndex)

        ' Places the action title immediately right of the step counter so both read as one line.
        lblAction.Left = lblInfo.Left + lblInfo.Width + 1

        UpdateActionLabel()
        UpdateDescriptionLabel()
        PopulateOperatorList()

        Me.Text = "Permissions Reports Wizard"

        ' In edit mode the category cannot change and the name is read-only, because the name is
        ' the key passed to every save call at Finish.
        If _editMode = WizardEditModeEnum.ModeEdit Then

            Me.tvwReportCategory.Enabled = False

            Me.txtPermissionsReportName.ReadOnly = True
            Me.txtPermissionsReportName.Text = PermissionsReportName

            Me.txtPermissionsReportDesc.Text = PermissionReportDescription

            Me.Text = Me.Text & " - " & Me.txtPermissionsReportName.Text

            'Update previous criteria information.
            _isDomainSelected = ReportFunctions.GetReportCriteriaInfo(String.Empty, Trim(txtPermissionsReportName.Text), EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedPermissionsReport, strTemp)
            If _isDomainSelected = True Then
                _pageNavigator.FilterCriteriaName = strTemp
            End If
        End If

        ' Option 0 is the default; Finish saves scan option 0 unless optScanOption1 is checked, in
        ' which case it saves 1.
        Me.optScanOption0.Checked = True

        'Load the list view
        SetupFieldListView(Me.lvwAvailableFields)

        'Load the list view
        SetupFieldListView(Me.lvwSelectedFields)

        ConfigureAccountListView()
        ConfigureContainerListView()

        'Refresh object selection for the selected report category.
        GoToNextStep(cmdNext, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Every error jumps to ErrHand, is logged, and resumes at LEAVE_SUB, so window painting is
    ''' still unfrozen and the cursor restored after a failure.
    ''' </summary>
    Private Sub ShowCurrentStep()
        On Error GoTo ErrHand
        Dim colPermissionRptContainers As Collection
        Dim lngDomainScanOption As Short
        Dim intCriteriaType As Short
        Dim mintCategoryIndex As Short
        Dim strFilterCriteriaName As String
        Dim strId As String
        Dim varADODRangeArray As Object 'variant to store multidimensional array
        Dim objField As Object
        Dim objFieldNameList As Object
        Dim objFieldList As Object = Nothing
        objFieldNameList = Nothing
        Dim objFilterConditions As Object = Nothing
        objField = Nothing
        strId = String.Empty
        varADODRangeArray = Nothing
        mFormActivated = False

        ' Freezes redraw while frames are swapped; every way out of this method calls
        ' LockWindowUpdate(0) again.
        ReportConstants.LockWindowUpdate(Me.Handle.ToInt32) 'freeze control

        UpdateActionLabel()
        UpdateDescriptionLabel()

        '/ First hide all the frames
        fraReportCategorySelection.Visible = False
        ' All frames are hidden first so that exactly one step frame is shown at the end.
        fraObjectSelection.Visible = False
        fraAccountSelection.Visible = False
        fraContainerSelection.Visible = False
        fraFieldsSelection.Visible = False
        fraReportCriteria.Visible = False
        fraSaveReport.Visible = False

        If _currentStep = _currentStepIndex Then
            fraSaveReport.Visible = True
        Else
            fraSaveReport.Visible = False
        End If

        ' The branch is chosen by the Next button's caption, not by the step number: "&Finish"
        ' means save, anything else means show the step for _currentStep.
        Select Case cmdNext.Text
            Case "&Finish"
                Dim strReportName As String
                Dim strReportDescription As String
                Dim blnSaved As Boolean

                strReportName = Trim(Me.txtPermissionsReportName.Text)
                strReportDescription = Trim(Me.txtPermissionsReportDesc.Text)

                ' Painting is unfrozen before any message box so the dialogs and the focused text
                ' box redraw properly.
                ReportConstants.LockWindowUpdate(0) 'unfreeze

                'Checking for error conditions.
                If Len(Trim(txtPermissionsReportName.Text)) = 0 Then
                    MsgBox("Specify a name for the report.", MsgBoxStyle.Exclamation, "EVRENO")
                    If txtPermissionsReportName.Enabled Then txtPermissionsReportName.Focus()
                    Exit Sub
                End If

                If IsNumeric(Trim(txtPermissionsReportName.Text)) Then
                    MsgBox("Report name cannot be numeric.", MsgBoxStyle.Exclamation, "EVRENO")
                    If txtPermissionsReportName.Enabled Then txtPermissionsReportName.Focus()
                    Exit Sub
                End If

                If Len(Trim(txtPermissionsReportDesc.Text)) = 0 Then
                    MsgBox("Specify a description for the report.", MsgBoxStyle.Exclamation, "EVRENO")
                    If txtPermissionsReportDesc.Enabled Then txtPermissionsReportDesc.Focus()
                    Exit Sub
                End If

                ' Existence and reserved-name checks apply only when creating, since an edited
                ' report keeps its existing, read-only name.
                If WizardMode = WizardEditModeEnum.ModeCreate Then
                    'Checking for report name existance and valid characters are used.

                    If ReportFunctions.IsPermissionsReportExists(CurrentPath("EVRENOPermissionsRpt.src"), strReportName) Then
                        MsgBox("A permissions report called " & ReportFunctions.Quotes(strReportName) & " already exists.", MsgBoxStyle.Exclamation, "EVRENO")
                        If txtPermissionsReportName.Enabled Then txtPermissionsReportName.Focus()
                        Exit Sub
                    End If

                    If (ReportFunctions.IsReservedReportName(strReportName)) Then
                        MsgBox("The specified report name is reserved for EVRENO use. Specify a different name for the cermission report.", MsgBoxStyle.Exclamation, "EVRENO")
                        If txtPermissionsReportName.Enabled Then txtPermissionsReportName.Focus()
                        Exit Sub
                    End If

                    If (ReportFunctions.IsWindowsReservedReportName(strReportName)) Then
                        MsgBox("The Permission report name cannot be named with con,lpt0,lpt1,lpt2,lpt3,lpt4,lpt5,lpt6,lpt7,lpt8,lpt9." & vbCrLf & "Enter a different report name.", MsgBoxStyle.Exclamation, "EVRENO")
                        If txtPermissionsReportName.Enabled Then txtPermissionsReportName.Focus()
                        Exit Sub
                    End If
                End If

                'get the filter condition for reports that support period filtering
                strFilterCriteriaName = _pageNavigator.FilterCriteriaName

                ' The placeholder token is replaced by the report name everywhere it occurs (count
                ' -1, case-sensitive); for example "X__@EVRENOVolatileFilter@__" with report
                ' "Audit" becomes "XAudit".
                If InStr(strFilterCriteriaName, "__@EVRENOVolatileFilter@__") > 0 Then
                    strFilterCriteriaName = Replace(strFilterCriteriaName, "__@EVRENOVolatileFilter@__", strReportName, 1, -1, vbBinaryCompare)
                End If

                ' The definition gets the final criteria name and the report name as both id and
                ' display name before the saves; SaveReportCriteria later receives this same
                ' object.
                PopulateReportDefinition(_pageNavigator, _pageNavigator.IsDirty, _pageNavigator.ReportCriteria, strFilterCriteriaName, _pageNavigator.FieldList, _pageNavigator.FieldDataTypeList, strReportName, strReportName, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedPermissionsReport)

                ReportConstants.LockWindowUpdate(Me.Handle.ToInt32) 'freeze control

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                ' Zero marks "no category". The node name is wrapped in parentheses, which in VB
                ' passes it by value, so only mintCategoryIndex can come back changed.
                mintCategoryIndex = 0

                'Get Category Index
                If Not tvwReportCategory.SelectedNode Is Nothing Then
                    ReportFunctions.GetPermissionsReportTypeFromCategoryId((tvwReportCategory.SelectedNode.Name), mintCategoryIndex)
                End If

                ' A category index of 0 means no node is selected or the lookup found none. The
                ' whole save chain is then skipped, but the cursor reset below still runs and
                ' the wizard stays open.
                If mintCategoryIndex <> 0 Then

                    ' If the cache has been released, the collection variable stays Nothing and is
                    ' passed to the container save as it is.
                    If Not (_containerInfoManager Is Nothing) Then
                        colPermissionRptContainers = _containerInfoManager.GetContainerInfoCollection()
                    End If

                    ' The scan option saved is 1 only for optScanOption1; any other state saves 0.
                    If Me.optScanOption1.Checked = True Then
                        lngDomainScanOption = 1
                    Else
                        lngDomainScanOption = 0
                    End If

                    ' Each save runs only when the previous one returned True. At the first False,
                    ' the later saves, the criteria update, the message and the event are all
                    ' skipped, and the wizard stays open below.
                    If WizardMode = WizardEditModeEnum.ModeCreate Then
                        'Saving selected objects
                        If (SaveReportObjectList(strReportName, mintCategoryIndex, tvwADObjects)) Then
                            'Adding selected fields to the database.
                            If SaveReportFieldDetails(strReportName, mintCategoryIndex, lvwSelectedFields) Then
                                'Add Container Info
                                If (SaveReportDomainScanOption(strReportName, mintCategoryIndex, _domainName, _containerPath, lngDomainScanOption)) Then
                                    ' Containers come from the cache filled in step 3, so they are
                                    ' saved even if step 3 was never visited in this session.
                                    If SavePermissionsReportContainerList(strReportName, mintCategoryIndex, colPermissionRptContainers) Then
                                        ''Updation of account details in the report
                                        If (SavePermissionsReportAccountList(strReportName, mintCategoryIndex, lvwAccountList)) Then
                                            ' Only the create path calls SavePermissionsReport
                                            ' with the description; the edit path below updates
                                            ' the description through
                                            ' SetPermissinsReportDescription instead.
                                            If SavePermissionsReport(strReportName, mintCategoryIndex, strReportDescription, "9.0.00") Then

                                                ' Criteria are saved only when a non-blank name
                                                ' remains, but the criteria link below is written in
                                                ' either case, possibly with an empty name.
                                                If Not String.IsNullOrEmpty(Trim(strFilterCriteriaName)) Then
                                                    ReportFunctions.SaveReportCriteria(_pageNavigator)
                                                End If

                                                ReportFunctions.SetReportCriteriaInfo(String.Empty, strReportName, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedPermissionsReport, strFilterCriteriaName)

                                                MsgBox("Permissions report created successfully.", MsgBoxStyle.Information, "EVRENO")

                                                RaiseEvent OnPermissionsReportSave(strReportName, mintCategoryIndex)
                                                ' blnSaved becomes True only at the end of the full
                                                ' chain, so any earlier False leads to the failure
                                                ' message below.
                                                blnSaved = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        'Saving selected objects
                        If (SaveReportObjectList(strReportName, mintCategoryIndex, tvwADObjects)) Then
                            'Adding selected fields to the database.
                            If SaveReportFieldDetails(strReportName, mintCategoryIndex, lvwSelectedFields) Then
                                'Add Container Info
                                If (SaveReportDomainScanOption(strReportName, mintCategoryIndex, _domainName, _containerPath, lngDomainScanOption)) Then
                                    ' The edit chain repeats the create chain's saves up to the
                                    ' account list, then diverges.
                                    If SavePermissionsReportContainerList(strReportName, mintCategoryIndex, colPermissionRptContainers) Then
                                        ''Updation of account details in the report
                                        If (SavePermissionsReportAccountList(strReportName, mintCategoryIndex, lvwAccountList)) Then
                                            'Next update the Description Information in the database.
                                            ReportFunctions.SetPermissinsReportDescription(strReportName, mintCategoryIndex, Trim(txtPermissionsReportDesc.Text))

                                            If Not String.IsNullOrEmpty(Trim(strFilterCriteriaName)) Then
                                                ReportFunctions.SaveReportCriteria(_pageNavigator)
                                            End If

                                            ' If the criteria text box is empty, the stored link
                                            ' is cleared, so an edited report whose criteria
                                            ' display was emptied is saved with no criteria name.
                                            If String.IsNullOrEmpty(txtReportCriteria.Text) Then
                                                strFilterCriteriaName = String.Empty
                                            End If
                                            ReportFunctions.SetReportCriteriaInfo(String.Empty, strReportName, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedPermissionsReport, strFilterCriteriaName)

                                            MsgBox(ReportFunctions.Quotes(strReportName) & " has been updated.", MsgBoxStyle.Information, "EVRENO")

                                            RaiseEvent OnPermissionsReportSave(strReportName, mintCategoryIndex)
                                            blnSaved = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                End If
                ' Cursor and painting are restored before the outcome is reported.
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                ReportConstants.LockWindowUpdate(0) 'unfreeze control
                ' A zero category or any save returning False ends here; the wizard stays open on
                ' the save step so the user can try again.
                If Not blnSaved Then
                    MsgBox("The permissions report could not be saved.", MsgBoxStyle.Exclamation, "EVRENO")
                    Exit Sub
                End If

                ' Setting _isNavigating first lets ConfirmClose let the close through without a
                ' prompt.
                _isNavigating = True
                Me.Close()
                Exit Sub

            Case Else
                '/ If one of the intermediate frames then display next step frames
                Select Case _currentStep
                    ' Categories are loaded once per wizard session. In edit mode the stored
                    ' category's node is found by its key, which LoadReportCategories set to the
                    ' category id.
                    Case 1 'Report Category Selection
                        If WizardMode = WizardEditModeEnum.ModeCreate Then
                            If _isFieldSelected = False Then
                                LoadReportCategories()
                                _isFieldSelected = True
                            End If
                        Else
                            If _isFieldSelected = False Then
                                LoadReportCategories()

                                If ReportFunctions.GetPermissionsReportCategoryIdFromType(_permissionsReportType, strId) Then
                                    tvwReportCategory.SelectedNode = tvwReportCategory.Nodes(strId)

                                    ' The tree is enabled only while the selection and colour are
                                    ' applied, then disabled again so the category stays fixed in
                                    ' edit mode.
                                    tvwReportCategory.Enabled = True
                                    tvwReportCategory.HideSelection = True
                                    tvwReportCategory.SelectedNode.ForeColor = Color.Black
                                    tvwReportCategory.Enabled = False
                                End If

                                _isFieldSelected = True
                            End If
                        End If

                        ' Back is disabled on the first step.
                        cmdBack.Enabled = False

                        UpdateNextButtonState()

                        fraReportCategorySelection.Visible = True
                        fraReportCategorySelection.BringToFront()

                    ' AD objects are loaded once; in edit mode the stored report's objects are
                    ' then selected in the tree.
                    Case 2 'Object Selection
                        If WizardMode = WizardEditModeEnum.ModeCreate Then
                            If _isCriteriaSet = False Then
                                LoadADObjects()
                                _isCriteriaSet = True
                            End If
                        Else
                            If _isCriteriaSet = False Then
                                LoadADObjects()
                                SelectPermissionsObjects(_permissionsReportName)
                                _isCriteriaSet = True
                            End If
                        End If

                        ' At this step Next is enabled only when the object tree has a selected
                        ' node.
                        UpdateNextButtonState()

                        fraObjectSelection.Visible = True
                        fraObjectSelection.BringToFront()

                    ' Stored containers and the scan scope are read once, and only in edit mode;
                    ' create mode starts from whatever the cache and controls already hold.
                    Case 3 'Container Selection
                        If WizardMode = WizardEditModeEnum.ModeEdit Then
                            If _isScanAll = False Then
                                'Load the domain and container information into the structure
                                LoadContainersFromDatabase(_permissionsReportName)

                                'Bind the list information to the objects collection
                                colPermissionRptContainers = _containerInfoManager.GetContainerInfoCollection()

                                'Load the containers list view
                                LoadContainerListFromCollection(colPermissionRptContainers)

                                'To Get Domain Scan Option Changes.
                                ReportFunctions.GetPermissionsReportDomainScanOption(CurrentPath("EVRENOPermissionsRpt.src"), _permissionsReportName, _domainName, _containerPath, lngDomainScanOption)

                                'Setting the domain scan option to selected option
                                If lngDomainScanOption = 0 Or lngDomainScanOption = 1 Then
                                    If lngDomainScanOption = 0 Then
                                        optScanOption0.Checked = True
                                    ElseIf lngDomainScanOption = 1 Then
                                        optScanOption1.Checked = True
                                    End If
                                End If

                                Me.txtServerName.Text = _containerPath
                                Me.txtDomainName.Text = _domainName

                                _isScanAll = True
                            End If
                        End If

                        'check to see if any items are in the list already
                        If lvwContainerList.Items.Count > 0 Then
                            Me.cmdRemoveContainer.Enabled = True
                            Me.cmdEditContainerOptions.Enabled = True
                        Else
                            Me.cmdRemoveContainer.Enabled = False
                            Me.cmdEditContainerOptions.Enabled = False
                        End If

                        UpdateNextButtonState()

                        ' Container controls are usable only when the specific-containers option
                        ' (optScanOption1) is chosen.
                        If optScanOption1.Checked = True Then
                            SetContainerControlsEnabled(True)
                        Else
                            SetContainerControlsEnabled(False)
                        End If

                        fraContainerSelection.Visible = True
                        fraContainerSelection.BringToFront()
                        ' Focus goes to Browse when a server path is already known, otherwise to
                        ' the connect button.
                        If Not String.IsNullOrEmpty(_containerPath) Then
                            If Me.cmdBrowseContainer.Enabled Then Me.cmdBrowseContainer.Focus()
                        Else
                            If Me.cmdConnecttoServer.Enabled Then Me.cmdConnecttoServer.Focus()
                        End If

                    ' Accounts are optional; in edit mode the stored accounts are loaded once,
                    ' guarded by _isNameValid.
                    Case 4 'Account Selection
                        If WizardMode = WizardEditModeEnum.ModeEdit Then
                            If _isNameValid = False Then
                                'Load the account information.
                                LoadAccountList(_permissionsReportName)
                                _isNameValid = True
                            End If
                        End If

                        'check to see if any items are in the list already
                        If lvwAccountList.Items.Count > 0 Then
                            Me.cmdRemoveAccount.Enabled = True
                        Else
                            Me.cmdRemoveAccount.Enabled = False
                        End If

                        UpdateNextButtonState()

                        fraAccountSelection.Visible = True
                        fraAccountSelection.BringToFront()
                        If Me.txtAccountName.Enabled Then Me.txtAccountName.Focus()

                    Case 5 'Field Selection

                        ' The field catalogue and the available list are built only on the first
                        ' visit; later visits keep the user's current choices.
                        If _isSearching = False Then
                            'Loading all the fields for particular object item.
                            Call FetchDefaultFieldList(_selectedFieldList)

                            ' to Load Available Fields on the form.
                            Call LoadFieldItems(Me.lvwAvailableFields, _selectedFieldList)
                        End If

                        ' On the first visit, create mode picks the default fields while edit mode
                        ' loads the report's stored fields; then _isSearching stops both loads
                        ' from running again.
                        If WizardMode = WizardEditModeEnum.ModeCreate Then
                            'Loads the field for the new report
                            If _isSearching = False Then
                                SelectAndAddFields()
                                _isSearching = True
                            End If
                        Else
                            If _isSearching = False Then
                                'Load the field information.
                                AddFieldsFromDatabase(_permissionsReportName, CurrentPath("EVRENOPermissionsRpt.src"))
                                _isSearching = True
                            End If
                        End If

                        SetButtonsEnabled(False)

                        UpdateNextButtonState()

                        ' mFormActivated is reset to False on every entry to this method and set
                        ' True only once the field step is built.
                        mFormActivated = True

                        fraFieldsSelection.Visible = True
                        fraFieldsSelection.BringToFront()
                        If Me.lvwAvailableFields.Enabled Then Me.lvwAvailableFields.Focus()

                    ' When the selected fields changed since the last visit (for example through
                    ' MoveFieldDownClick), the field and type lists in _pageNavigator are rebuilt
                    ' and the criteria are marked dirty.
                    Case 6 'Filter Selection
                        If _fieldsChanged = True Then
                            _fieldsChanged = False
                            _criteriaDirty = True

                            GetSelectedFieldList(objFieldList)

                            ' The definition's lists are replaced only when a field list came back
                            ' and type preparation succeeded; otherwise the previous lists stay.
                            If IsNothing(objFieldList) = False Then
                                If ReportFunctions.PrepareFieldDataTypeList(objFieldList, objFieldNameList, Nothing) Then
                                    ''Transfer info to the selection criteria form
                                    _pageNavigator.FieldDataTypeList = objFieldNameList
                                    _pageNavigator.FieldList = objFieldList
                                End If
                            End If
                        End If

                        ' In edit mode the stored criteria are loaded once, guarded by
                        ' _isPageInitialized, and only when a criteria name was found at Load.
                        If WizardMode = WizardEditModeEnum.ModeEdit Then
                            If _isPageInitialized = False Then

                                _isPageInitialized = True

                                'Retrieve the filter criteria name for the permissions report.
                                strFilterCriteriaName = _pageNavigator.FilterCriteriaName

                                'Retrieve filter conditions
                                If Not String.IsNullOrEmpty(strFilterCriteriaName) Then

                                    intCriteriaType = 9
                                    ReportFunctions.GetReportFilterCriteria(strFilterCriteriaName, SavedFilterManager.ConditionOutputFormat.FilterConditionOutputFormatArray, intCriteriaType, objFilterConditions)

                                    ' The loaded criteria are stored with IsDirty False, so they
                                    ' do not count as a user change; name, id, display name, type
                                    ' and field lists are carried over unchanged.
                                    PopulateReportDefinition(_pageNavigator, False, objFilterConditions, _pageNavigator.FilterCriteriaName, _pageNavigator.FieldList, _pageNavigator.FieldDataTypeList, _pageNavigator.ReportID, _pageNavigator.ReportDisplayName, _pageNavigator.ReportType)

                                    'Displays the filter condition in human readable format.
                                    DisplayReportCriteria(objFilterConditions)

                                    _criteriaDirty = True

                                End If
                            End If
                        End If

                        fraReportCriteria.Visible = True

                    ' In create mode the name is focused; in edit mode the name is read-only, so
                    ' the description gets focus.
                    Case 7 'Save Form
                        If WizardMode = WizardEditModeEnum.ModeCreate Then
                            If txtPermissionsReportName.Enabled Then txtPermissionsReportName.Focus()
                        Else
                            If txtPermissionsReportDesc.Enabled Then txtPermissionsReportDesc.Focus()
                        End If

                        UpdateNextButtonState()

                        fraSaveReport.Visible = True
                        fraSaveReport.BringToFront()

                End Select
        End Select

' Reached after a normal pass and, through Resume, after an error.
LEAVE_SUB:

        'If on the last page, show Finish instead of Next
        If _currentStep = _currentStepIndex Then
            cmdNext.Text = "&Finish"
        End If

        If Not IsNothing(varADODRangeArray) Then varADODRangeArray = Nothing

        ReportConstants.LockWindowUpdate(0) 'unfreeze
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Exit Sub
ErrHand:
        ' Errors are logged with the number and description and the names given here; the user
        ' sees no message.
        Call StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmNewPermissionsReportWizard", "ToggleFrames", "")
        Resume LEAVE_SUB
    End Sub

    ''/=========================================================================================
    ''/ PURPOSE: Loads the report categories on the category tree view.
    ''/=========================================================================================
    Private Sub LoadReportCategories()
        On Error GoTo ErrHand

        tvwReportCategory.Nodes.Clear()

        Dim intCount As Short
        Dim objPermissionsReport As Object = New EVRENOManager60.PermissionsReport
        Dim strParameter() As String
        Dim strPermissionsReportArray As Object = objPermissionsReport.GetReportCategories()
        'loop through the info array returned by the function
        For intCount = 0 To UBound(strPermissionsReportArray)
            'split to extract the name and id values from the return array
            strParameter = Split(strPermissionsReportArray(intCount), ";", , CompareMethod.Binary)
            ' The id becomes the node key, which step 1 uses in edit mode to select the stored
            ' category.
            tvwReportCategory.Nodes.Add(strParameter(1), strParameter(0), "report", "report")
            If Not IsNothing(strParameter) Then
                strParameter = Nothing
            End If
        Next

LEAVE_SUB:
        objPermissionsReport = Nothing
        If Not IsNothing(strPermissionsReportArray) Then
            strPermissionsReportArray = Nothing
        End If

        'Select the first node in the collection
        If tvwReportCategory.Nodes.Count > 0 Then tvwReportCategory.SelectedNode = tvwReportCategory.Nodes(0)

        Exit Sub
ErrHand:
        Call StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmNewPermissionsReportWizard", "LoadReportCategories", "")
        Resume LEAVE_SUB
    End Sub

    ''/=========================================================================================
    ''/ PURPOSE: Loads the Active directory object on the Object selection tree view.
    ''/=========================================================================================
    Private Sub LoadADObjects()
        On Error GoTo ErrHand

        tvwADObjects.Nodes.Clear()

        Dim intCount As Short
        '/ Get the objects and convert them into object classes
        Dim objADObjectInfoBase As New EVRENOManager60.ADObjectInfoBase
        Dim strObjectClassName As String
        Dim strADObjectArray As Object = objADObjectInfoBase.GetActiveDirectoryObjectNames(4)

        For intCount = 0 To UBound(strADObjectArray)
            'get class name for the object for eg: ADS_USER
            strObjectClassName = ReportFunctions.GetClassNameFromObjectName(strADObjectArray(intCount))
            'add it into the treeview
            Me.tvwADObjects.Nodes.Add(LCase(strObjectClassName), strADObjectArray(intCount))
        Next

LEAVE_SUB:
        If Not IsNothing(strADObjectArray) Then
            strADObjectArray = Nothing
        End If
        objADObjectInfoBase = Nothing

        Exit Sub

ErrHand:
        Call StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmNewPermissionsReportWizard", "LoadADObjects", "")
        Resume LEAVE_SUB
    End Sub

    '/=========================================================================================
    '/ PURPOSE: Load descriptive information for the wizard steps
    '/=========================================================================================
    Private Sub UpdateActionLabel()
        Select Case _currentStep
            Case 1 'Report Category Selection
                lblAction.Text = CategoryStepTitle

            Case 2 'Object Selection
                lblAction.Text = ": Object Selection"

            Case 3 'Container Selection
                lblAction.Text = DomainStepTitle

            Case 4 'Account Selection
                lblAction.Text = ": Specify User/Group Accounts (Optional)"

            Case 5 'Field Selection
                lblAction.Text = ": Field Selection"

            Case 6 'General Report Filter Condition
                lblAction.Text = CriteriaStepTitle

            Case 7 'Save Form
                lblAction.Text = SaveStepTitle
        End Select
    End Sub

    ''' <summary>
    ''' Steps 1 and 7 choose their help text by mode; the other steps use one text for both modes.
    ''' </summary>
    Private Sub UpdateDescriptionLabel()
        Select Case _currentStep
            Case 1 'Report Category Selection
                If WizardMode = WizardEditModeEnum.ModeCreate Then
                    lblDescription.Text = CategoryStepHelp
                Else
                    lblDescription.Text = CategoryEditHelp
                End If

            Case 2 'Object selection
                lblDescription.Text = "Select the objects for which you would like to view permissions."

            Case 3 'Container Selection
                lblDescription.Text = "Click Select to specify a domain controller. Click Next if you would like to scan ENTIRE domain. If you would like to restrict the domain scope and scan SPECIFIC containers, you may use this step to select containers in a domain. Click Browse to browse for containers in the domain."

            Case 4 'Account Selection
                lblDescription.Text = AccountStepHelp

            Case 5 'Field Selection
                lblDescription.Text = "Select the desired fields for the report. You can order the selected fields using the arrow buttons."

            Case 6 'General Report Filter Condition
                lblDescription.Text = "You may specify a criteria for the report to filter data. Click Edit Criteria to specify a criteria."

            Case 7 'Save Form
                If WizardMode = WizardEditModeEnum.ModeCreate Then
                    lblDescription.Text = SaveStepHelp
                Else
                    lblDescription.Text = "You cannot modify the report name during edit operation. However, you can modify the description."
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Next is always enabled except at step 2, where it needs a selected object node.
    ''' </summary>
    Private Sub UpdateNextButtonState()
        Select Case _currentStep
            Case 1 'Report Category Selection
                Me.cmdNext.Enabled = True

            Case 2 'Object Selection
                Me.cmdNext.Enabled = IsNodeSelectedInTree(Me.tvwADObjects)

            Case 3 'Container Selection
                Me.cmdNext.Enabled = True

            Case 4 'Account Selection
                Me.cmdNext.Enabled = True

            Case 5, 6, 7 'Field Selection
                Me.cmdNext.Enabled = True

            Case 8 ' Save Form
                Me.cmdNext.Enabled = True

        End Select
    End Sub

    ''' <summary>
    ''' Asks for confirmation unless a save is closing the form: always in edit mode, and in create
    ''' mode from step 2 on. Answering No, the default button, cancels the close; for example
    ''' closing at step 1 of a new report needs no confirmation.
    ''' </summary>
    Private Sub ConfirmClose(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim blnCancel As Boolean
        Dim intCloseReason As System.Windows.Forms.CloseReason
        Dim blnCancelformClosing As Boolean
        ' Starts from the incoming e.Cancel so a cancel set earlier is never undone here.
        blnCancel = e.Cancel
        intCloseReason = e.CloseReason

        If Not _isNavigating Then
            If WizardMode = WizardEditModeEnum.ModeCreate Then
                If _currentStep >= 2 Then
                    blnCancelformClosing = True
                Else
                    blnCancelformClosing = False
                End If
            Else
                blnCancelformClosing = True
            End If

            If blnCancelformClosing = True Then
                If (MsgBox("Are you sure you want to close the Permissions Reports Wizard?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "EVRENO") = MsgBoxResult.No) Then
                    blnCancel = True
                End If
            End If
        End If
        e.Cancel = blnCancel
    End Sub

    Private Sub OnFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Releases the container cache once the form has closed.
        _containerInfoManager = Nothing
    End Sub

    Private Sub AddFieldButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwAvailableFields.DoubleClick
        ' A double-click on the available list works like the Add button, and is ignored when the
        ' list is empty.
        If lvwAvailableFields.Items.Count > 0 Then AddFieldToReport(cmdAddField, New System.EventArgs())
    End Sub

    Private Sub RemoveFieldButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwSelectedFields.DoubleClick
        ' A double-click on the selected list works like the Remove button, and is ignored when
        ' the list is empty.
        If lvwSelectedFields.Items.Count > 0 Then RemoveSelectedField(cmdRemoveField, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler; only the one becoming checked acts. The button with
    ''' TabIndex 14 enables the container controls; any other disables them.
    ''' </summary>
    Private Sub ScanOptionCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optScanOption0.CheckedChanged, optScanOption1.CheckedChanged
        Dim blnEnableFlag As Boolean
        Dim lngTabIndex As Short

        If CBool(sender.Checked) Then
            lngTabIndex = CShort(sender.TabIndex)
            If lngTabIndex = 14 Then
                blnEnableFlag = True
            End If
            SetContainerControlsEnabled(blnEnableFlag)
        End If
    End Sub

    Private Sub ObjectTreeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwADObjects.KeyDown
        Dim intKeyCode As Short
        Dim intShiftModifier As Short
        intKeyCode = CShort(e.KeyCode)
        ' Integer division by 65536 moves the modifier bits of KeyData into the low range, so
        ' Shift gives 1, Control 2 and Alt 4.
        intShiftModifier = CShort(e.KeyData \ 65536)

        ' When the helper returns False, the key counts as a node selection and is forwarded to
        ' the check handler with a ByMouse action, so it passes that handler's Unknown-action
        ' guard.
        _isDirty = ReportFunctions.IgnoreKeyboardInputForNodeSelection(intKeyCode)

        If Not _isDirty Then
            'Reset the value from keyboard input
            intKeyCode = 0

            'Toggle the value of the key code
            ObjectTreeAfterSelect(Me.tvwADObjects, New System.Windows.Forms.TreeViewEventArgs(Me.tvwADObjects.SelectedNode, System.Windows.Forms.TreeViewAction.ByMouse))
        End If
    End Sub

    ''' <summary>
    ''' Handles AfterCheck. Checks made by code report TreeViewAction.Unknown and are ignored, so
    ''' loading stored selections does not count as a user edit.
    ''' </summary>
    Private Sub ObjectTreeAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwADObjects.AfterCheck
        Dim objNode As System.Windows.Forms.TreeNode

        ''var for node check
        objNode = e.Node

        'Raise this event only if user interaction is detected
        If e.Action = TreeViewAction.Unknown Then Exit Sub

        'As soon as the use selects a node the following properties are changed.
        tvwADObjects.SelectedNode = e.Node
        tvwADObjects.Refresh()

        ' A manual change to one node clears Select All, so the box no longer claims every object
        ' is chosen.
        If chkSelectAllObjects.Checked Then
            Me.chkSelectAllObjects.Checked = False
        End If

        UpdateNextButtonState()

        _isEditing = True

        _isDirty = False

    End Sub

    '/Purpose: Format and setup up all listviews
    Private Sub SetupFieldListView(ByRef lvListView As System.Windows.Forms.ListView)
        If Not lvListView Is Nothing Then

            '/ Set the view to show details.
            lvListView.Items.Clear()
            lvListView.View = View.Details
            lvListView.FullRowSelect = True
            lvListView.LabelEdit = False

            lvListView.HideSelection = False
            lvListView.MultiSelect = False
            lvListView.Columns.Add("")
            lvListView.Columns(0).Width = Me.lvwAvailableFields.Width - 20
            lvListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None

        End If

    End Sub

    Private Sub MoveFieldDownClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMoveFieldDown.Click
        If lvwSelectedFields.Items.Count > 0 Then
            ' Acts only on the first selected item, and only when the list has rows.
            If lvwSelectedFields.SelectedItems.Count > 0 Then MoveSelectedField(Me.lvwSelectedFields, FieldMoveDirection.MoveFieldDown, lvwSelectedFields.SelectedItems(0).Index)
        End If
        ' Set even when nothing moved, so the next visit to step 6 rebuilds the field lists.
        _fieldsChanged = True
    End Sub

    ''' <summary>
    ''' The list item's key is the second argument and its displayed text the third. An index beyond
    ''' the item count raises an error, which is logged, and no item is added.
    ''' </summary>
    Private Sub AddFieldToListView(ByRef lvwField As System.Windows.Forms.ListView, ByVal strProperty As String, ByVal strPropertyKey As String, ByVal intIndex As Short)
        On Error GoTo ErrHand
        Dim objItem As System.Windows.Forms.ListViewItem

        If lvwField Is Nothing Then
            GoTo LEAVE_SUB
        End If

        objItem = lvwField.Items.Insert(intIndex, strProperty, strPropertyKey, "")

        ' When the first item goes into an empty list, it is selected so the list starts with a
        ' current item.
        If intIndex = 0 And lvwField.Items.Count = 1 Then
            lvwField.Items(0).Selected = True
        End If

LEAVE_SUB:
        Exit Sub
ErrHand:
        'write the exception message to log and resume error.
        Call StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmNewPermissionsReportWizard", "AddFieldToListView", "")
        Resume LEAVE_SUB
    End Sub
End Class
End Namespace
