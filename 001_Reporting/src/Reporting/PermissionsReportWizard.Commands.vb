' Handles the clicks and check-box changes of a multi-step wizard that defines a permissions
' report: object types, a domain controller, a whole-domain or container scope, accounts, report
' fields and filter criteria. Navigation uses _currentStep, which GoToNextStep and
' GoToPreviousStep keep between 1 and _currentStepIndex before calling ShowCurrentStep, and
' GoToNextStep's checks for steps 3, 5 and 6 can block the move. SelectDomainController fills the
' shared connection fields (_connectionId, _domainName, _containerPath, _reportCriteria,
' _password, _namingContext). BrowseContainer reads those fields and calls SelectDomainController
' itself when it cannot get a naming context. Containers live both in lvwContainerList and in
' _containerInfoManager, so adding or removing one touches both.
Imports System.Data
Imports EVRENOManager60.Support
Imports EVRENOManager60.Support.Common


Namespace Reporting
Partial Friend Class PermissionsReportWizard
    Inherits System.Windows.Forms.Form


    Public Event OnPermissionsReportSave As ReportSavedEventHandler

    Public WithEvents PictureBox1 As System.Windows.Forms.PictureBox

    ''' <summary>
    ''' When True, GoToNextStep will not leave step 5 unless both _mandatoryFieldName and
    ''' _mandatoryFieldTwo are still in lvwSelectedFields.
    ''' </summary>
    Private _checkMandatoryFields As Boolean

    Public WithEvents lblInfo As System.Windows.Forms.Label
    Public WithEvents cmdNext As System.Windows.Forms.Button
    Public WithEvents cmdBack As System.Windows.Forms.Button


#Region "WIZARD PROPS"


    ''' <summary>
    ''' Backed by _editMode. EditReportCriteria uses the mode to pick the filter name and dialog
    ''' disposition, and SelectDomainController checks the report state only in ModeEdit.
    ''' </summary>
    Public Property WizardMode() As Common.WizardEditModeEnum
        Get
            Return _editMode
        End Get
        Set(ByVal Value As Common.WizardEditModeEnum)
            _editMode = Value
        End Set
    End Property

    Public Property PermissionsReportType() As ReportConstants.PermissionsReportType2
        Get
            Return _permissionsReportType
        End Get
        Set(ByVal Value As ReportConstants.PermissionsReportType2)
            _permissionsReportType = Value
        End Set
    End Property

    ''' <summary>
    ''' SelectDomainController passes this name to GetReportState in edit mode to decide whether the
    ''' domain may still change.
    ''' </summary>
    Public Property PermissionsReportName() As String
        Get
            Return _permissionsReportName
        End Get
        Set(ByVal Value As String)
            _permissionsReportName = Value
        End Set
    End Property

    Public Property PermissionReportDescription() As String
        Get
            Return _permissionsReportDescription
        End Get
        Set(ByVal Value As String)
            _permissionsReportDescription = Value
        End Set
    End Property

#End Region


#Region "Control Events"


    ''' <summary>
    ''' Counts the checked top-level nodes before acting on the box's new state. Checking the box
    ''' checks every top-level node. Unchecking it clears them only when exactly 11 nodes were
    ''' checked, so unchecking while some nodes are already off leaves the tree as it is. The Next
    ''' button state is refreshed in every case.
    ''' </summary>
    Private Sub SyncSelectAllObjects(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSelectAllObjects.CheckedChanged

        Dim blnAllChildObjectsSelected As Boolean
        Dim lngTotalNodesSelected As Integer = 0
        Dim nodX As TreeNode

        For Each nodX In tvwADObjects.Nodes
            If nodX.Checked Then
                lngTotalNodesSelected = lngTotalNodesSelected + 1
            End If
        Next

        If chkSelectAllObjects.CheckState = CheckState.Checked Then
            blnAllChildObjectsSelected = True
            SetAllObjectsChecked(blnAllChildObjectsSelected)
        ElseIf (lngTotalNodesSelected = 11) And (chkSelectAllObjects.CheckState = CheckState.Unchecked) Then
            blnAllChildObjectsSelected = False
            SetAllObjectsChecked(blnAllChildObjectsSelected)
        End If

        UpdateNextButtonState()

    End Sub

    ''' <summary>
    ''' Only the root collection of tvwADObjects is walked. The flag is passed ByRef but is only
    ''' read here.
    ''' </summary>
    Private Sub SetAllObjectsChecked(ByRef pblnChecked As Boolean)

        Dim nodX As TreeNode

        For Each nodX In tvwADObjects.Nodes
            nodX.Checked = pblnChecked
        Next

    End Sub

    ''' <summary>
    ''' For example, operator "&lt;&gt;" and input " corp\jdoe " gives the trimmed name corp\jdoe.
    ''' It is checked by IsValidAccountName, stored under the key "corp\jdoe" in lower case, and
    ''' shown as the operator, a space, and the name passed through Quotes.
    ''' </summary>
    Private Sub AddAccount(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddAccount.Click

        Dim lstrACLTTLList As String
        Dim lstrAccountName As String = Trim(txtAccountName.Text)
        Dim lblnIsValidAccount As Boolean

        ' A blank name leaves lblnIsValidAccount at its default False, which sends control to one
        ' of the messages below.
        If Not String.IsNullOrEmpty(lstrAccountName) Then
            ' Only the "=" and "<>" operators require the Domain\Account form; any other operator
            ' accepts any non-empty text.
            If (((cboOperator.Text = "=") Or (cboOperator.Text = "<>"))) Then
                lblnIsValidAccount = ReportFunctions.IsValidAccountName(lstrAccountName)
            Else
                lblnIsValidAccount = True
            End If
        End If

        If lblnIsValidAccount Then
            ' The duplicate test passes the trimmed name to ListItemPresent, while the new item's
            ' key is the lower-cased name.
            If Not ListItemPresent(lvwAccountList, lstrAccountName) Then
                lstrACLTTLList = (cboOperator.Text & Space(1)) & ReportFunctions.Quotes(lstrAccountName)
                lvwAccountList.Items.Add(LCase(lstrAccountName), lstrACLTTLList, "")
                txtAccountName.Text = String.Empty
            Else
                lstrACLTTLList = (cboOperator.Text & Space(1)) & lstrAccountName
                MsgBox(ReportFunctions.Quotes(lstrACLTTLList) & " already exists in the list.", MsgBoxStyle.Exclamation, "EVRENO")
            End If
        Else
            If (((cboOperator.Text = "=") Or (cboOperator.Text = "<>"))) Then
                MsgBox("Specify a valid account name in Domain\Account format.", MsgBoxStyle.Exclamation, "EVRENO")
            Else
                MsgBox("Specify an account name.", MsgBoxStyle.Exclamation, "EVRENO")
            End If
        End If


        ' This runs after every attempt, successful or not, so the Remove button and the
        ' first-item selection always match the list contents.
        If lvwAccountList.Items.Count > 0 Then
            cmdRemoveAccount.Enabled = True
            lvwAccountList.Items(0).Selected = True
        Else
            cmdRemoveAccount.Enabled = False
        End If


        ' Focus goes back to the name box so several accounts can be entered in a row. The call is
        ' skipped while the box is disabled, since Focus would have no effect there.
        If (txtAccountName.Enabled) Then
            txtAccountName.Focus()
        End If

    End Sub

    Private Sub BrowseContainer(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBrowseContainer.Click

        Dim lintSupportedObjectClasses As Short

        ' Any runtime error jumps to the log label at the end and leaves without the container
        ' button update below.
        On Error GoTo err_cmdBrowseContainer_Click

        Dim objContainerInfo As ContainerInfo
        Dim objContainerSelection As Object
        Dim lstrObjectClass As String
        Dim lstrDistinguishedName As String
        Dim lvntError As Object = Nothing

        ' Created before the checks so that ShowContainerPicker can fill in its DistinguishedName
        ' and ObjectClass after a pick.
        objContainerSelection = CreateObject("VSSADOBJSEL.ContainerSelectionInfo", "")

        ' A False result means the checked object types cannot be limited to containers. The scan
        ' option is switched back to optScanOption0 and nothing else runs.
        If Not CheckSelectedObjectTypes(lintSupportedObjectClasses) Then

            MsgBox("Container selection does not apply to the following:" & vbNewLine & Space(6) & "Domain" & vbNewLine & Space(6) & "Sites" & vbNewLine & Space(6) & "Group Policy Objects" & vbNewLine & Space(6) & "WMI Filters" & vbNewLine & Space(6) & "Password Settings Objects" & vbNewLine & Space(6) & "Foreign Security Principals" & vbNewLine & vbNewLine & "Select any other object.", MsgBoxStyle.Exclamation, "EVRENO")
            Me.optScanOption0.Checked = True
            Exit Sub

        End If

        ' Browsing needs both a server and a domain. SelectDomainController sets these from the
        ' dialog.
        If (Not String.IsNullOrEmpty(Trim(_containerPath))) And (Not String.IsNullOrEmpty(Trim(_domainName))) Then

            ' With no user name and no password held, the saved connection settings are searched
            ' by domain and server name. If several rows match, the last one wins, because each
            ' pass overwrites the previous values.
            If String.IsNullOrEmpty(_reportCriteria) And (String.IsNullOrEmpty(_password)) Then
                'credentials are not available, check with the Connection Mgr XML file
                Dim ldtConnectionSettings As DataTable
                Dim lstrFilter As String = "[Domain Name] = " & ReportFunctions.Quotes(_domainName) & "AND [Server Name] =" & ReportFunctions.Quotes(_containerPath)
                Dim larrRows As DataRow()
                Dim lobjRow As DataRow
                Dim lstrFileName As String = "ConnectionMGRSettings.XML"

                ldtConnectionSettings = ReportFunctions.GetConnectionMGRSettingsFromXML(Common.ApplicationSettingsPath(lstrFileName))

                If (ldtConnectionSettings IsNot Nothing) AndAlso (ldtConnectionSettings.Rows.Count > 0) Then
                    larrRows = ldtConnectionSettings.Select(lstrFilter)

                    If (larrRows IsNot Nothing) AndAlso (larrRows.Length > 0) Then
                        For Each lobjRow In larrRows
                            ' The third column of the matching row is used as the profile whose
                            ' password is then fetched.
                            _reportCriteria = CStr(lobjRow.ItemArray(2))
                            _password = ProfileManagerBase.GetPasswordForProfile(_reportCriteria)
                        Next
                    End If

                    ldtConnectionSettings.Dispose()
                End If
            End If

            ' The naming context is fetched once and kept in _namingContext. On failure the error
            ' text is element 1 of lvntError, and the domain controller dialog opens so another
            ' connection can be chosen.
            If String.IsNullOrEmpty(Trim(_namingContext)) Then
                If Not ReportFunctions.GetDefaultNamingContext(_containerPath, _reportCriteria, _password, _namingContext, lvntError) Then
                    If Not IsNothing(lvntError) Then
                        MsgBox("The following error occurred connecting to " & ReportFunctions.Quotes(_containerPath) & ":" & vbNewLine & lvntError(1), MsgBoxStyle.Exclamation, "EVRENO")
                        lvntError = Nothing
                    End If
                    Call SelectDomainController(cmdConnecttoServer, New System.EventArgs)
                End If
            End If

            ' Checked again because the failed lookup, or the dialog it opened, may have left the
            ' context empty. In that case no picker is shown.
            If Not String.IsNullOrEmpty(Trim(_namingContext)) Then

                ' The form's window handle is passed so the picker opens over this wizard.
                If ReportFunctions.ShowContainerPicker(_namingContext, _reportCriteria, _password, Me.Handle.ToInt32, _domainName, "", objContainerSelection) Then

                    lstrDistinguishedName = objContainerSelection.DistinguishedName
                    lstrObjectClass = objContainerSelection.ObjectClass

                    ' Duplicates are judged by distinguished name. A new container always starts
                    ' with IncludeSubContainers True and joins the list only if the manager
                    ' accepted it.
                    If Not ListItemPresent(lvwContainerList, lstrDistinguishedName) Then

                        objContainerInfo = New ContainerInfo
                        objContainerInfo.DistinguishedName = lstrDistinguishedName
                        objContainerInfo.DomainName = _domainName
                        objContainerInfo.IncludeSubContainers = True

                        If _containerInfoManager.AddContainerInfo(objContainerInfo) Then
                            AddContainerToList(objContainerInfo)
                        End If

                    Else
                        MsgBox("The selected container is already present in the list.", MsgBoxStyle.Exclamation, "EVRENO")
                    End If
                End If
            End If

        Else
            MsgBox("Click Select to specify a domain controller to browse for containers in a domain.", MsgBoxStyle.Exclamation, "EVRENO")
        End If


        ' Keeps Remove and Edit Options enabled only while containers exist, and selects the first
        ' one so those buttons have a target.
        If lvwContainerList.Items.Count > 0 Then
            Me.cmdRemoveContainer.Enabled = True
            Me.cmdEditContainerOptions.Enabled = True
            lvwContainerList.Items(0).Selected = True
        Else
            Me.cmdRemoveContainer.Enabled = False
            Me.cmdEditContainerOptions.Enabled = False
        End If

        Exit Sub

' Logs the error under the handler's name and ends the sub; the error is not raised to the caller.
err_cmdBrowseContainer_Click:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmNewPermissionsReportWizard", "cmdBrowseContainer_Click", "")

    End Sub

    ''' <summary>
    ''' Moves the selected available field to the end of lvwSelectedFields, then selects a neighbour
    ''' in lvwAvailableFields. With 5 fields and index 4 removed, the removed item was last, so item
    ''' 0 is selected. With index 2 removed, the former index 3 slides down to 2 and is selected.
    ''' </summary>
    Private Sub AddFieldToReport(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddField.Click

        Dim lintListItemsCount As Short
        Dim lintCurrentLstVwIndex As Short

        If lvwAvailableFields.SelectedItems.Count > 0 Then

            ' The count is taken before the removal so the test below can tell whether the removed
            ' item was the last one.
            lintListItemsCount = lvwAvailableFields.Items.Count

            Call AddFieldToListView(lvwSelectedFields, lvwAvailableFields.SelectedItems.Item(0).Name, lvwAvailableFields.SelectedItems.Item(0).Text, lvwSelectedFields.Items.Count)

            lvwSelectedFields.Items(lvwSelectedFields.Items.Count - 1).Selected = True

            lintCurrentLstVwIndex = lvwAvailableFields.SelectedItems.Item(0).Index
            lvwAvailableFields.Items.RemoveAt(lintCurrentLstVwIndex)

            If (lintCurrentLstVwIndex = lintListItemsCount - 1) Then
                If lvwAvailableFields.Items.Count <> 0 Then
                    lvwAvailableFields.Items.Item(0).Selected = True
                    lvwAvailableFields.SelectedItems.Item(0).EnsureVisible()
                End If


            ElseIf lintCurrentLstVwIndex <= lvwAvailableFields.Items.Count Then
                lvwAvailableFields.Items(lintCurrentLstVwIndex).Selected = True
                lvwAvailableFields.SelectedItems.Item(0).EnsureVisible()
            End If

        End If

        ' These steps run even when no field was selected, so _fieldsChanged also becomes True
        ' after a click that moved nothing.
        SetButtonsEnabled(False)
        Call UpdateNextButtonState()

        _fieldsChanged = True

    End Sub

    ''' <summary>
    ''' The step never drops below 1. The label shows the step over _currentStepIndex, for example
    ''' "Step 3 of 7" after going back from step 4 of 7.
    ''' </summary>
    Private Sub GoToPreviousStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBack.Click

        If _currentStep > 1 Then
            _currentStep = _currentStep - 1
        End If
        Me.lblInfo.Text = "Step " & _currentStep & " of " & _currentStepIndex
        Me.cmdNext.Text = "&Next>"
        Call UpdateNextButtonState()
        Call ShowCurrentStep()

    End Sub

    Private Sub CloseWizard(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub SelectDomainController(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdConnecttoServer.Click

        '-----------------------------------------------------------------------
        ' PURPOSE:
        'This routine displays the Connection Manager form and returns domain controller
        'information to be used by the permissions report.
        '-----------------------------------------------------------------------
        '
        Dim lblnIsValidSelection As Boolean
        Dim objFrmConnection As frmConnectionManager
        Dim CSI As DomainSelectionInfo
        Dim lenuReportState As ReportInfo.ReportStatus
        Dim lvntSchemaNamingContext As Object = Nothing


        objFrmConnection = New frmConnectionManager
        CSI = New DomainSelectionInfo
        objFrmConnection.DomainSelectionObject = CSI

        ' With a stored connection id, the dialog is told to preselect that connection.
        If Not String.IsNullOrEmpty(Trim(_connectionId)) Then
            CSI.ConnectionObjectID = _connectionId
            objFrmConnection.AutoSelect = True
            objFrmConnection.ConnectionID = _connectionId
        End If

        CSI.SelectedDomainName = _domainName
        CSI.SelectedHostName = _containerPath

        ' Once any container is listed, the domain is locked, since each listed ContainerInfo
        ' carries the current _domainName. In edit mode with no containers, the domain may change
        ' only when GetReportState fails or reports an unknown state.
        If Me.lvwContainerList.Items.Count > 0 Then

            CSI.CanChangeDomain = False
            CSI.AlertType = DomainSelectionInfo.AlertKind.AlertTypeContainerSelectionDomainImmutable

        Else
            If Me.WizardMode = Common.WizardEditModeEnum.ModeEdit Then

                lblnIsValidSelection = ReportConstants.gobjReportInfoMGR.GetReportState(_permissionsReportName, Common.ReportTypeEnum.ReportTypeObjectBasedPermissionsReport, lenuReportState)

                If (Not lblnIsValidSelection) Or (lenuReportState = ReportInfo.ReportStatus.ReportStateUnknown) Or (lenuReportState = ReportInfo.ReportStatus.ReportStateUnknown) Then

                    CSI.CanChangeDomain = True

                Else
                    CSI.CanChangeDomain = False
                    CSI.AlertType = DomainSelectionInfo.AlertKind.AlertTypeReportInUseDomainImmutable

                End If
            End If
        End If

        ' The nodes are looked up by key and removed only from this dialog instance, which is
        ' disposed below.
        objFrmConnection.TvwADReportConfiguration.Nodes.Remove(objFrmConnection.TvwADReportConfiguration.Nodes("AzureADReport"))
        objFrmConnection.TvwADReportConfiguration.Nodes.Remove(objFrmConnection.TvwADReportConfiguration.Nodes("EMailSettings"))
        objFrmConnection.TvwADReportConfiguration.Nodes.Remove(objFrmConnection.TvwADReportConfiguration.Nodes("ProfileManager"))

        objFrmConnection.ShowDialog()

        ' Only a confirmed and valid selection replaces the state. The previous connection is
        ' removed from the shared connection manager first, then the id, domain, server, user name
        ' and password come from the selection.
        If Not CSI.IsDialogCanceled Then

            If CSI.IsDomainSelectionValid Then

                ReportConstants.gobjConnectionMGR.RemoveConnection(_connectionId)
                _connectionId = CSI.ConnectionObjectID
                _domainName = CSI.DomainName
                _containerPath = CSI.DCName

                _reportCriteria = CSI.UserName
                _password = CSI.AuthInfo

                ' The Boolean result is not checked here. If _namingContext ends up empty,
                ' BrowseContainer tries to fetch it again before browsing.
                Call ReportFunctions.GetDefaultNamingContext(_containerPath, _reportCriteria, _password, _namingContext, lvntSchemaNamingContext)

                Me.txtServerName.Text = _containerPath
                Me.txtDomainName.Text = _domainName

            End If
        End If

        CSI = Nothing
        objFrmConnection.Dispose()
        objFrmConnection = Nothing

        If Not IsNothing(lvntSchemaNamingContext) Then
            lvntSchemaNamingContext = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Finds the ContainerInfo keyed by the selected item's Name and lets the options dialog edit
    ''' it. The same object is then passed to UpdateContainerSettings. Nothing happens when no item
    ''' is selected or the manager has no entry for it.
    ''' </summary>
    Private Sub EditContainerOptions(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEditContainerOptions.Click

        On Error GoTo err_cmdEditContainerOptions_Click

        Dim lobjContainerInfo As ContainerInfo = Nothing
        Dim lstrContainerName As String

        If lvwContainerList.Items.Count > 0 Then
            If lvwContainerList.SelectedItems.Count > 0 Then
                lstrContainerName = lvwContainerList.SelectedItems.Item(0).Name
                If _containerInfoManager IsNot Nothing Then
                    If _containerInfoManager.GetContainerInfoObject(lstrContainerName, lobjContainerInfo) Then
                        ContainerOptionsForm.ContainerInfoObject = lobjContainerInfo
                        ContainerOptionsForm.ShowDialog()
                        ContainerOptionsForm = Nothing
                        Call UpdateContainerSettings(lobjContainerInfo)
                    End If
                End If
            End If
        End If


' Reached both on normal completion and through Resume after a logged error, so the local
' reference is always cleared.
err_exit:
        lobjContainerInfo = Nothing
        Exit Sub

err_cmdEditContainerOptions_Click:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmNewPermissionsReportWizard", "cmdEditContainerOptions_Click", "")
        Resume err_exit

    End Sub

    Private Sub EditReportCriteria(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEditReportCriteria.Click

        Dim menuResult As ReportConstants.RfcDisposition

        On Error GoTo err_cmdEditReportCriteria_Click

        Dim lblnIsDirty As Boolean
        Dim leDialogResult As ReportConstants.RfcDialogResult
        Dim lstrFilterCriteriaName As String
        Dim lstrReportName As String
        Dim lvntFieldDataTypeArray As Object
        Dim lvntFilteredFieldArray As Object
        Dim lvntFilteredQuery As Object
        Dim lvntLogInvalidCriteria As Object = Nothing

        lvntFieldDataTypeArray = Nothing
        lvntFilteredQuery = Nothing

        Dim lvntReportCriteria As Object = Nothing

        lstrFilterCriteriaName = _pageNavigator.FilterCriteriaName
        lvntFilteredFieldArray = _pageNavigator.FieldList
        lvntFieldDataTypeArray = _pageNavigator.FieldDataTypeList

        lvntReportCriteria = _pageNavigator.ReportCriteria

        ' In create mode the report has no name yet, so a fixed placeholder name is passed to the
        ' filter dialog instead.
        If WizardMode = WizardEditModeEnum.ModeCreate Then
            lstrReportName = "__@EVRENOVolatileFilter@__"
        Else
            lstrReportName = Trim(txtPermissionsReportName.Text)
        End If

        ' Empty criteria text means "create new", except in edit mode with an existing filter
        ' name, which rebuilds from the navigator's arrays. Any existing criteria text always
        ' takes the array path. If the mode is neither create nor edit, menuResult keeps its
        ' default value.
        If String.IsNullOrEmpty(txtReportCriteria.Text) Then

            If WizardMode = WizardEditModeEnum.ModeCreate Then
                menuResult = ReportConstants.RfcDisposition.rfcDispositionCreateNew

            ElseIf WizardMode = WizardEditModeEnum.ModeEdit Then
                If String.IsNullOrEmpty(Trim(lstrFilterCriteriaName)) Then
                    menuResult = ReportConstants.RfcDisposition.rfcDispositionCreateNew
                Else
                    menuResult = ReportConstants.RfcDisposition.rfcDispositionCreateNewFromArray
                End If
            End If
        Else
            menuResult = ReportConstants.RfcDisposition.rfcDispositionCreateNewFromArray
        End If


        leDialogResult = ReportFunctions.ShowFilterCriteriaDialog(menuResult, lstrFilterCriteriaName, lstrReportName, lvntFilteredFieldArray, lvntFieldDataTypeArray, lvntReportCriteria, lvntLogInvalidCriteria)

        ' Changes apply only when the dialog returns OK and reports IsDirty. The dirty flag is
        ' stored in _criteriaDirty so that GoToNextStep validates the criteria when leaving step
        ' 6.
        If leDialogResult = ReportConstants.RfcDialogResult.rfcDialogResultOK Then
            If Not lvntLogInvalidCriteria Is Nothing Then

                lblnIsDirty = lvntLogInvalidCriteria.IsDirty
                _criteriaDirty = lblnIsDirty

                If lblnIsDirty Then

                    lvntFilteredQuery = lvntLogInvalidCriteria.ReportCriteria
                    ' The field list, field types, report id, display name and type are passed
                    ' back unchanged from _pageNavigator; only the criteria and the filter name
                    ' come from the dialog.
                    Call PopulateReportDefinition(_pageNavigator, lblnIsDirty, lvntFilteredQuery, lvntLogInvalidCriteria.FilterCriteriaName, _pageNavigator.FieldList, _pageNavigator.FieldDataTypeList, _pageNavigator.ReportID, _pageNavigator.ReportDisplayName, _pageNavigator.ReportType)

                    Call DisplayReportCriteria(lvntFilteredQuery)

                End If
            End If
        End If

' Reached after success and after a logged error alike; it releases the late-bound objects used
' above.
err_exit:
        If Not IsNothing(lvntFilteredQuery) Then
            lvntFilteredQuery = Nothing
        End If

        If Not IsNothing(lvntReportCriteria) Then
            lvntReportCriteria = Nothing
        End If

        lvntLogInvalidCriteria = Nothing
        Exit Sub


err_cmdEditReportCriteria_Click:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmNewPermissionsReportWizard", "cmdEditReportCriteria_Click", "")
        Resume err_exit

    End Sub

    ''' <summary>
    ''' Moves only the first selected item. _fieldsChanged is set even when the list was empty or
    ''' nothing was selected.
    ''' </summary>
    Private Sub MoveFieldUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdMoveFieldUp.Click

        If lvwSelectedFields.Items.Count > 0 Then
            If lvwSelectedFields.SelectedItems.Count > 0 Then
                MoveSelectedField(lvwSelectedFields, FieldMoveDirection.MoveFieldUP, lvwSelectedFields.SelectedItems.Item(0).Index)
            End If
        End If

        _fieldsChanged = True

    End Sub

    Private Sub GoToNextStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNext.Click

        Dim llngWorkingStatus As Short
        Dim lvntReason As Object = Nothing

        Dim objControl As Object
        Dim lblnIsValidCriteria As Boolean

        Dim lvntReportCriteria As Object
        Dim lvntFilteredFieldArray As Object

        ' After the form has been activated, clicking Next while the account name box has focus
        ' adds the account and does not advance.
        If _initialized Then
            objControl = Me.ActiveControl

            If LCase(objControl.Name) = "txtaccountname" Then
                Call AddAccount(cmdAddAccount, New System.EventArgs())
                Exit Sub
            End If
        End If

        ' Step 3 needs a domain controller. When scanning containers (optScanOption1), it also
        ' needs at least one container.
        If _currentStep = 3 Then

            If String.IsNullOrEmpty(Trim(_containerPath)) Or String.IsNullOrEmpty(Trim(_domainName)) Then
                MsgBox("Select a domain controller.", MsgBoxStyle.Exclamation, "EVRENO")

                If Me.cmdConnecttoServer.Enabled Then
                    Me.cmdConnecttoServer.Focus()
                End If
                Exit Sub

            ElseIf Me.optScanOption1.Checked Then

                If lvwContainerList.Items.Count = 0 Then
                    MsgBox("Select a container.", MsgBoxStyle.Exclamation, "EVRENO")

                    If Me.cmdBrowseContainer.Enabled Then
                        Me.cmdBrowseContainer.Focus()
                    End If
                    Exit Sub

                Else
                    ' The notice is shown at most once per wizard instance. It appears when the
                    ' status from CheckSelectedObjectTypes has bit value 2 set; for example, a
                    ' status of 3 gives 3 And 2 = 2.
                    If Not _containerWarningShown Then
                        Call CheckSelectedObjectTypes(llngWorkingStatus)

                        If ((llngWorkingStatus And 2) = 2) Then
                            MsgBox("Container selection does not apply to the following:" & vbNewLine & Space(6) & "Domain" & vbNewLine & Space(6) & "Sites" & vbNewLine & Space(6) & "Group Policy Objects" & vbNewLine & Space(6) & "WMI Filters" & vbNewLine & Space(6) & "Password Settings Objects" & vbNewLine & Space(6) & "Foreign Security Principals" & vbNewLine & vbNewLine & "Permissions for the aforesaid objects will be collected by using the 'Scan Entire Domain' option.", MsgBoxStyle.Information, "EVRENO")
                            _containerWarningShown = True
                        End If
                    End If
                End If
            End If
        End If

        If _currentStep = 5 Then

            ' Both mandatory fields are checked in turn, and the first one missing stops the move
            ' with its own message.
            If _checkMandatoryFields Then
                If Not ListItemPresent(lvwSelectedFields, _mandatoryFieldName) Then
                    MsgBox(ReportFunctions.Quotes(_mandatoryFieldName) & " is a mandatory field and cannot be removed from the report.", MsgBoxStyle.Exclamation, "EVRENO")
                    If lvwAvailableFields.Enabled Then
                        lvwAvailableFields.Focus()
                    End If
                    Exit Sub
                End If

                If Not ListItemPresent(lvwSelectedFields, _mandatoryFieldTwo) Then
                    MsgBox(ReportFunctions.Quotes(_mandatoryFieldTwo) & " is a mandatory field and cannot be removed from the report.", MsgBoxStyle.Exclamation, "EVRENO")
                    If lvwAvailableFields.Enabled Then
                        lvwAvailableFields.Focus()
                    End If
                    Exit Sub
                End If
            End If

        End If


        ' Validation runs only when criteria text exists and has changed since the last pass.
        ' lblnIsValidCriteria holds the negation of IsValidReportCriteria's result. When that
        ' negation is True and a reason array came back, element 1 is shown and the step stays.
        ' When the negation is True but no reason came back, the wizard advances. When it is
        ' False, _criteriaDirty is cleared so the check is not repeated.
        If _currentStep = 6 Then
            If (Not String.IsNullOrEmpty(Trim(txtReportCriteria.Text))) And (_criteriaDirty) Then

                lvntReportCriteria = _pageNavigator.ReportCriteria
                lvntFilteredFieldArray = _pageNavigator.FieldList

                lblnIsValidCriteria = Not ReportFunctions.IsValidReportCriteria(lvntReportCriteria, lvntFilteredFieldArray, lvntReason)

                If lblnIsValidCriteria Then
                    If Not IsNothing(lvntReason) Then

                        MsgBox(lvntReason(1), MsgBoxStyle.Exclamation, "EVRENO")

                        lvntReason = Nothing

                        Exit Sub
                    End If
                Else
                    _criteriaDirty = False
                End If
            End If
        End If


        ' Capped at _currentStepIndex. Back is enabled after any Next that gets this far, even if
        ' the step did not change.
        If _currentStep < _currentStepIndex Then
            _currentStep = _currentStep + 1
        End If

        Me.lblInfo.Text = "Step " & _currentStep & " of " & _currentStepIndex
        Me.cmdBack.Enabled = True
        Call ShowCurrentStep()

    End Sub

    ''' <summary>
    ''' Selects the item now at the removed index, or the one before it. With 3 items and index 2
    ''' removed, the count becomes 2 and the highest index is 1, so index 1 is selected. With no
    ''' selection, the index stays 0 and item 0 is selected if the list is not empty.
    ''' </summary>
    Private Sub RemoveAccount(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRemoveAccount.Click

        Dim lintCurrentLstVwIndex As Short

        If lvwAccountList.Items.Count > 0 Then

            If lvwAccountList.SelectedItems.Count > 0 Then

                lintCurrentLstVwIndex = lvwAccountList.SelectedItems.Item(0).Index
                lvwAccountList.Items.RemoveAt(lintCurrentLstVwIndex)

            End If

            If lvwAccountList.Items.Count > 0 Then

                If lintCurrentLstVwIndex <= lvwAccountList.Items.Count - 1 Then
                    lvwAccountList.Items(lintCurrentLstVwIndex).Selected = True
                    lvwAccountList.SelectedItems.Item(0).EnsureVisible()

                ElseIf (lintCurrentLstVwIndex > 0) Then
                    lvwAccountList.Items(lintCurrentLstVwIndex - 1).Selected = True
                    lvwAccountList.SelectedItems.Item(0).EnsureVisible()
                End If

            End If
        End If

        If lvwAccountList.Items.Count > 0 Then
            Me.cmdRemoveAccount.Enabled = True
        Else
            Me.cmdRemoveAccount.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Removes the entry from _containerInfoManager by the item's Name key before deleting the list
    ''' item, so both stores stay in step. The neighbour is chosen by the same rule as in
    ''' RemoveAccount.
    ''' </summary>
    Private Sub RemoveContainer(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRemoveContainer.Click

        Dim lintCurrentLstVwIndex As Short

        If lvwContainerList.Items.Count > 0 Then

            If lvwContainerList.SelectedItems.Count > 0 Then

                If _containerInfoManager IsNot Nothing Then
                    _containerInfoManager.RemoveContainerInfo(lvwContainerList.SelectedItems.Item(0).Name)
                End If

                lintCurrentLstVwIndex = lvwContainerList.SelectedItems.Item(0).Index
                lvwContainerList.Items.RemoveAt(lintCurrentLstVwIndex)

                If lintCurrentLstVwIndex <= lvwContainerList.Items.Count - 1 Then
                    lvwContainerList.Items(lintCurrentLstVwIndex).Selected = True
                    lvwContainerList.SelectedItems.Item(0).EnsureVisible()

                ElseIf (lintCurrentLstVwIndex > 0) Then
                    lvwContainerList.Items(lintCurrentLstVwIndex - 1).Selected = True
                    lvwContainerList.SelectedItems.Item(0).EnsureVisible()
                End If

            End If
        End If


        If lvwContainerList.Items.Count > 0 Then
            Me.cmdRemoveContainer.Enabled = True
            Me.cmdEditContainerOptions.Enabled = True
        Else
            Me.cmdRemoveContainer.Enabled = False
            Me.cmdEditContainerOptions.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Activated fires each time the form gains focus; the flag is set on the first one and stays
    ''' True. GoToNextStep reads ActiveControl only once this flag is set.
    ''' </summary>
    Private Sub MarkInitialized(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Me._initialized = True
    End Sub


#End Region

End Class
End Namespace
