' Runs a multi-step wizard that builds or edits a scheduled report task, once per call, for the
' step held in CurrentStep. Every call hides all step panels and then either commits the task
' (when the Next button reads "&Finish") or shows the panel for the current step. Azure reports
' and all other report types follow separate step sequences. The steps share state through
' gTaskSettings, _azureSelection, ProfileCredentials and the loaded flags, so a panel's data is
' built on its first visit and kept on later ones. Reaching TotalSteps relabels Next to "&Finish",
' so the following call saves everything and closes the form with DialogResult.OK.
#Region "Imports"

Imports System.Text
Imports EVRENOManager60.Support
Imports System.Windows.Forms
Imports EVRENOManager60
Imports MelteRio

#End Region

Namespace Reporting
Partial Class PowerExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Called on each wizard move, so the caller must update CurrentStep first; this method only
    ''' reads it and never changes it.
    ''' </summary>
    Private Sub NavigateWizard()
        Dim objCol As Collection
        Dim strReportName As String = vbNullString
        Dim blnStatus As Boolean
        Dim strCred As String = String.Empty
        Dim strSourceCredential As String = String.Empty
        Dim strMachineName As String
        Dim strConnectionId As String = String.Empty
        Dim strSelectionMode As String = String.Empty
        Dim strCredential As String = vbNullString
        Dim strTaskReportName As String
        Dim strTaskComputer As String
        Dim dt1 As DataTable
        Dim ds As StringBuilder
        Dim Credential As String
        Dim dt2 As DataTable
        Dim dt3 As DataTable
        Dim i As Integer
        Dim f As Integer
        Dim Temp1 As String

        Dim hwnd As IntPtr

        ' The wait cursor is set before any work only on the commit path, because saving to the
        ' database and XML can take noticeable time.
        If cmdNext.Text = "&Finish" Then
            Cursor.Current = Cursors.WaitCursor
        End If
        ' Task-name validation is switched off on every move and switched back on only by the
        ' schedule step, so it is active only while that step is showing.
        ValidateTaskName = False
        hwnd = Handle
        ' Window repainting is frozen while panels are hidden and shown, to avoid flicker; both
        ' the commit path and the step path later pass 0 to unfreeze it.
        ReportConstants.LockWindowUpdate(hwnd.ToInt32)
        UpdateActionLabel()

        UpdateDescriptionLabel()

        ' All step frames are hidden first, so after the Select Case only the frame for the
        ' current step is visible.
        fraReportSelection.Visible = False
        fraDomainSelection.Visible = False
        fraExportSettings.Visible = False
        fraScheduleSettings.Visible = False
        fraSummary.Visible = False
        fraBuiltinReportEdit.Visible = False
        fraBuiltinSecurityReportEdit.Visible = False

        ' The commit path: the previous call reached the last step and relabelled Next, so this
        ' click saves the task instead of moving forward.
        If cmdNext.Text = "&Finish" Then
            fraSummary.Visible = True

            gTaskSettings.IsDirty = True

            ' The trimmed task name is the key for every save below, so it is copied into both the
            ' task settings and the Azure selection before anything is written.
            gTaskSettings.TaskName = Trim$(TxtTaskName.Text)

            _azureSelection.TaskName = Trim$(TxtTaskName.Text)

            ' Only the User Permissions report carries a user list. Users are joined with "||" and
            ' the trailing pipes are trimmed, for example ["ann","bob"] becomes "ann||bob||" and
            ' then "ann||bob". A null or empty list stores Nothing.
            If _azureSelection.SelectedReportText = "User Permissions" Then
                ds = New StringBuilder()
                Credential = Nothing

                If ListofusersforPermissionreport Is Nothing Then
                    _azureSelection.UserPermissions = Nothing
                Else
                    If ListofusersforPermissionreport.Count = 0 Then
                        _azureSelection.UserPermissions = Nothing
                    Else
                        If ListofusersforPermissionreport.Count > 0 Then
                            For Each S1 As String In ListofusersforPermissionreport
                                ds.Append(S1 + "||")
                            Next

                            Credential = ds.ToString()
                            Credential = Credential.TrimEnd(CChar("|"))

                            _azureSelection.UserPermissions = Credential
                        Else
                            _azureSelection.UserPermissions = Nothing
                        End If
                    End If
                End If

                Credential = Nothing
                ds = Nothing
            Else
                ' Any other report clears UserPermissions, so a list left over from an earlier
                ' selection is not saved with a different report.
                _azureSelection.UserPermissions = Nothing
            End If

            ProfileCredentials.TaskName = Trim$(TxtTaskName.Text)
            ' TaskParameters holds the task name wrapped by DoubleQuotes, while TaskName holds it
            ' bare.
            ProfileCredentials.TaskParameters = ReportFunctions.DoubleQuotes(Trim$(TxtTaskName.Text))

            MainForm.sbrMain.Items("msg").Text = "Saving task details..."

            ' The result of the scheduler save is kept, but the database saves below run whether
            ' it succeeded or not; it only decides TaskError and whether a success message
            ' appears.
            blnStatus = TrySaveTask(gTaskSettings.Mode, ProfileCredentials)

            gTaskSettings.TaskError = blnStatus = False

            ' A task-schedule row is inserted only for a new task; in edit mode the existing row
            ' is kept.
            If gTaskSettings.Mode = "Create" Then

                InsertScheduleTask(Trim$(TxtTaskName.Text), gTaskSettings.ReportType)
            End If

            ' In edit mode the current task's name is passed to the prune call, and in create mode
            ' an empty name is passed.
            If gTaskSettings.Mode <> "Create" Then
                PruneScheduledReports(cboReports, Trim(TxtTaskName.Text))
            Else
                PruneScheduledReports(cboReports, "")
            End If

            ' Azure tasks keep their connection settings in ServerSettings.XML. The table is read
            ' and rewritten with the mode passed through, and both branches make the same two
            ' calls.
            If gTaskSettings.IsAzureReport Then
                dt1 = New DataTable()

                If gTaskSettings.Mode = "Create" Then
                    EVRENOManager60.Support.Common.GetDataFromXML(EVRENOManager60.Support.Common.CurrentPath("ServerSettings.XML"), dt1, "tblConnectionMGRSettings")
                    WriteAzureConnectionSettingsToXML(EVRENOManager60.Support.Common.CurrentPath("ServerSettings.XML"), dt1, gTaskSettings.Mode, Nothing)
                Else
                    EVRENOManager60.Support.Common.GetDataFromXML(EVRENOManager60.Support.Common.CurrentPath("ServerSettings.XML"), dt1, "tblConnectionMGRSettings")
                    WriteAzureConnectionSettingsToXML(EVRENOManager60.Support.Common.CurrentPath("ServerSettings.XML"), dt1, gTaskSettings.Mode, Nothing)
                End If
            Else

                ' Non-Azure tasks store the domain, controller, profile index and connected user
                ' against the task name.
                SaveHostsListInDB(Trim$(TxtTaskName.Text), DomainName, DomainControllerName, CStr(ProfileIndex), _connectedUserName)

                ' How the selection is stored depends on the report type. Multi-select (checkbox)
                ' types save every checked report. Permissions and Terminal Services save only the
                ' selected node, and Terminal Services always uses the fixed name "tsreports".
                ' Built-in reports decide by ReportObjectKind.
                If gTaskSettings.ReportType <> EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedPermissionsReport And gTaskSettings.ReportType <> EVRENOManager60.Support.Common.ReportTypeEnum.BuiltinReportTypeObject And gTaskSettings.ReportType <> EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeTerminalServicesReport Then
                    SaveSelectedReportsToDb(Trim$(TxtTaskName.Text), gTaskSettings.ReportType, tvwReports)
                ElseIf gTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedPermissionsReport Or gTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeTerminalServicesReport Then
                    ' With no selected node, nothing is saved for these single-selection types.
                    If tvwReports.SelectedNode IsNot Nothing Then
                        SaveScheduledReport(Trim$(TxtTaskName.Text), gTaskSettings.ReportType, If(gTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeTerminalServicesReport, "tsreports", tvwReports.SelectedNode.Text))
                    End If
                ElseIf gTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.BuiltinReportTypeObject Then
                    If ReportObjectKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                        SaveSelectedReportsToDb(Trim$(TxtTaskName.Text), gTaskSettings.ReportType, tvwReports)
                    Else
                        If tvwReports.SelectedNode IsNot Nothing Then
                            SaveScheduledReport(Trim$(TxtTaskName.Text), gTaskSettings.ReportType, tvwReports.SelectedNode.Text, tvwReports.SelectedNode.Name)
                        End If
                    End If
                End If
            End If

            ' Export settings are saved for every task, Azure or not, with False as the final
            ' argument.
            SaveExportSettingsInDB(_exportSettings, Trim$(TxtTaskName.Text), False)

            ' Built-in reports need extra rows. Object reports store parameter and field settings.
            ' Security-style reports store main details, the account list and the container list
            ' for the selected node.
            If gTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.BuiltinReportTypeObject Then
                If ReportObjectKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                    SaveParameterSettings(Trim$(TxtTaskName.Text), EVRENOManager60.Support.Common.ReportTypeEnum.BuiltinReportTypeObject)
                    SaveFieldSettings(Trim$(TxtTaskName.Text))
                Else
                    ' The category is chosen by comparing the parent node's Name with the
                    ' lowercase string "security reports". A match gives Security and anything
                    ' else gives Auditing. This assumes the selected node has a parent.
                    Dim intBuiltinReportType As ReportConstants.BuiltinReportType = IIf(tvwReports.SelectedNode.Parent.Name = "Security Reports".ToLower, ReportConstants.BuiltinSecurityReportType.BuiltinSecurityReportTypeSecurity, ReportConstants.BuiltinSecurityReportType.BuiltinSecurityReportTypeAuditing)
                    SaveMainDetails(Trim$(TxtTaskName.Text), tvwReports.SelectedNode.Text, tvwReports.SelectedNode.Name, intBuiltinReportType, DomainControllerName, DomainName, CStr(_reportInfo.DomainScanOption), _reportInfo.FieldName)
                    SaveReportAccountList(Trim$(TxtTaskName.Text), tvwReports.SelectedNode.Text, tvwReports.SelectedNode.Name, CShort(intBuiltinReportType), _reportInfo.AccountName)
                    ' objCol stays Nothing when no container manager exists and is still passed to
                    ' the container-list save.
                    If Not _containerManager Is Nothing Then objCol = _containerManager.GetContainerInfoCollection
                    SaveBRSecurityReportContainerList(Trim$(TxtTaskName.Text), tvwReports.SelectedNode.Text, tvwReports.SelectedNode.Name, CShort(intBuiltinReportType), objCol)
                End If
            End If

            ' Runs after every table above has been written, so the task's data is moved into the
            ' settings database in its final form.
            ReportFunctions.MoveDataForTask(ReportConstants.TaskDataMoveTarget.MoveTaskDataToSettingsDatabase, gTaskSettings)

            MainForm.sbrMain.Items("msg").Text = ""

            ' The confirmation message is shown only when the scheduler save succeeded. Create
            ' mode gets a generic message and edit mode names the quoted task.
            If blnStatus = True Then
                If gTaskSettings.Mode = "Create" Then
                    MsgBox("Task created successfully.", MsgBoxStyle.Information, "EVRENO")
                Else
                    MsgBox(ReportFunctions.Quotes(Trim$(TxtTaskName.Text)) + " has been updated.", MsgBoxStyle.Information, "EVRENO")
                End If
            End If
            ReportConstants.LockWindowUpdate(0)

            ' The dialog returns OK and closes even when blnStatus is False; the failure is
            ' recorded only in gTaskSettings.TaskError.
            Me.DialogResult = DialogResult.OK

            Me.Close()

        Else
            ' Azure flow: 1 report, 2 filter, 3 tenant, 4 export, 5 schedule, 6 summary.
            If gTaskSettings.IsAzureReport Then
                Select Case CurrentStep
                    Case 1
                        lblDescription.Text = "Select the desired report to proceed. Only one report can be selected in this category."
                        ' The report tree is filled once from clones of SelectedNodeTreeview's
                        ' nodes, so the source tree is left untouched. Later visits keep the same
                        ' nodes and selection.
                        If _reportsLoaded = False Then
                            tvwReports.Nodes.Clear()
                            For Each S1 As TreeNode In SelectedNodeTreeview.Nodes
                                tvwReports.Nodes.Add(S1.Clone)

                            Next
                            ' Nodes(0) requires the copied tree to have at least one root node;
                            ' the root text is padded with trailing spaces.
                            Temp1 = tvwReports.Nodes(0).Text

                            tvwReports.Nodes(0).Text = Temp1 + "        "
                        Else

                        End If

                        ' Azure reports allow only one report, so checkboxes are off and the first
                        ' node selected is the choice. Back is disabled because this is the first
                        ' step.
                        tvwReports.CheckBoxes = False
                        cmdBack.Enabled = False
                        _reportsLoaded = True
                        tvwReports.ExpandAll()
                        fraReportSelection.Visible = True
                        fraReportSelection.BringToFront()

                        tvwReports.Select()
                        If gTaskSettings.Mode = "Create" Then

                        Else

                            ' In edit mode with nothing selected yet, the saved report is
                            ' restored. The first XML row whose "Task Name" equals the unchecked
                            ' textbox text selects the child of the root keyed by that row's
                            ' trimmed "Report Name". If no key matches, the selection stays
                            ' Nothing.
                            If tvwReports.SelectedNode Is Nothing Then
                                dt2 = New DataTable
                                ' Connecting to a different server is blocked while editing an
                                ' existing task.
                                cmdConnecttoServer.Enabled = False
                                EVRENOManager60.Support.Common.GetDataFromXML(EVRENOManager60.Support.Common.CurrentPath("ServerSettings.XML"), dt2, "tblConnectionMGRSettings")

                                If dt2.Rows.Count > 0 Then
                                    For i = 0 To dt2.Rows.Count - 1
                                        If dt2.Rows(i)("Task Name") = TxtTaskName.Text Then
                                            tvwReports.SelectedNode = tvwReports.Nodes(0).Nodes(dt2.Rows(i)("Report Name").ToString.Trim)
                                            tvwReports.Select()
                                            Exit For
                                        End If
                                    Next
                                End If
                                dt2 = Nothing
                            End If

                        End If
                    ' The filter panel shown depends on the chosen report. User Permissions
                    ' collects users, and the recently created or deleted reports collect a date
                    ' range. Any other report shows only the AzureFilter frame.
                    Case 2
                        AzureFilter.Visible = True
                        AzureFilter.BringToFront()
                        If _azureSelection.SelectedNodeText = "User Permissions" Then
                            lblDescription.Text = "Select any number of user to display their permissions."
                            OptionsPanel.BringToFront()

                            CollectForUserPermissionReport()
                        ElseIf _azureSelection.SelectedNodeText = "Recently Created Users" Or _azureSelection.SelectedNodeText = "Recently Deleted Users" Or _azureSelection.SelectedReportText = "Recently Created Groups" Then
                            lblDescription.Text = "Select the date range from which the report is to be generated."
                            DetailsPanel.BringToFront()
                            CollectForDaySelection()
                        End If
                    ' Tenant step. In create mode the textbox is filled from the user name already
                    ' held in _azureSelection, if any. In edit mode the user and tenant are read
                    ' back from ServerSettings.XML.
                    Case 3
                        lblServers.Text = "User Name: "
                        lblAction.Text = "Tenant selection"
                        lblDescription.Text = "Select a tenant for which you would like to generate the report."
                        fraDomainSelection.Visible = True
                        fraDomainSelection.BringToFront()

                        If gTaskSettings.Mode = "Create" Then
                            cmdConnecttoServer.Enabled = True

                            If String.IsNullOrEmpty(_azureSelection.UserName) Then
                                txtServerName.Text = ""
                            Else
                                txtServerName.Text = _azureSelection.UserName
                            End If

                        Else
                            dt3 = New DataTable
                            cmdConnecttoServer.Enabled = False
                            EVRENOManager60.Support.Common.GetDataFromXML(EVRENOManager60.Support.Common.CurrentPath("ServerSettings.XML"), dt3, "tblConnectionMGRSettings")

                            If dt3.Rows.Count > 0 Then
                                ' The loop has no Exit For, so if several rows carry the same task
                                ' name the last one wins. For example, rows 2 and 5 matching leave
                                ' row 5's user and tenant.
                                For f = 0 To dt3.Rows.Count - 1
                                    If dt3.Rows(f)("Task Name") = TxtTaskName.Text Then
                                        txtServerName.Text = dt3.Rows(f)("User Name").ToString.Trim()

                                        _azureSelection.UserName = txtServerName.Text
                                        _azureSelection.TenantName = dt3.Rows(f)("Tenant Name")
                                    End If
                                Next

                            End If
                            dt3 = Nothing
                        End If

                        ' The Next button's enabled state is recalculated once the user name box
                        ' has been filled.
                        UpdateNextButtonState()

                    Case 4

                        ' Export settings are applied to the controls only on the first visit, so
                        ' going Back and then Next again keeps the user's edits.
                        If _exportSettingsLoaded = False Then

                            ApplyExportSettings(_exportSettings)

                            _exportSettingsLoaded = True
                        End If
                        fraExportSettings.Visible = True
                        fraExportSettings.BringToFront()
                        Me.UserLabel.Visible = ReportConstants.gblnIsEvalVersion
                        ChkExport.Focus()
                        ' Leaving this step with DeliveryRequired set marks that delivery options
                        ' are in play for this task.
                        DeliveryRequired = True
                    Case 5

                        ' A schedule object is created only if none exists, so values entered on
                        ' an earlier visit survive.
                        If Not ProfileCredentials Is Nothing Then

                        Else
                            ProfileCredentials = New TaskSchedule()
                        End If

                        ' In create mode defaults load only while no password is set on the
                        ' schedule. In edit mode the stored task is re-read into the form on every
                        ' visit.
                        If gTaskSettings.Mode = "Create" Then

                            If String.IsNullOrEmpty(ProfileCredentials.Password) Then
                                LoadScheduleDefaults(ProfileCredentials, strCred, strSourceCredential)
                            End If

                        Else
                            PopulateFormFromTask(Trim$(TxtTaskName.Text), ProfileCredentials, strCred, strSourceCredential)
                        End If

                        UpdateSummaryLabel()
                        fraScheduleSettings.Visible = True
                        fraScheduleSettings.BringToFront()

                        TxtTaskName.Focus()
                        ' From here until the next move, the task name typed by the user is
                        ' subject to validation.
                        ValidateTaskName = True
                    ' Summary step. For a one-time schedule, the start date comes from DtpOnce and
                    ' the time of day from RunDatePicker, copied into the schedule before the
                    ' summary is shown.
                    Case 6
                        UpdateReportSelection(gTaskSettings.ReportType)
                        If cboScheduleTask.Text = "Once" Then
                            ProfileCredentials.StartDate = DtpOnce.Value.Date
                            ProfileCredentials.StartTime = RunDatePicker.Value.TimeOfDay.ToString
                        End If
                        fraSummary.Visible = True
                        fraSummary.BringToFront()
                        txtSchedule.Focus()

                End Select
            Else

                ' Non-Azure flow: 1 report tree, 2 parameters or AD objects, 3 server, 4 export, 5
                ' schedule, 6 summary.
                Select Case CurrentStep
                    Case 1
                        ' The report tree is built once per wizard instance, with the loader
                        ' chosen by report type. Checkboxes are on by default.
                        If _reportsLoaded = False Then
                            tvwReports.CheckBoxes = True
                            If gTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectReport Then
                                LoadAllObjectReports(ReportConstants.ReportListFilter.ListAll)
                            ElseIf gTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedCustomReport Then
                                LoadAdObjectsToTree(tvwReports)
                                LoadCustomReports(EVRENOManager60.Support.Common.CurrentPath("EVRENOCustom.src"))
                            ElseIf gTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedForestReport Then
                                LoadAllObjectReports(ReportConstants.ReportListFilter.ListForObjectBasedForestReports)
                            ElseIf gTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedADSummary Then
                                LoadAllObjectReports(ReportConstants.ReportListFilter.ListForObjectADSummary)
                            ElseIf gTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectQuickReports Then
                                LoadAllObjectReports(ReportConstants.ReportListFilter.ListForObjectQuickReports)
                            ElseIf gTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeCustomLDAPQueries Then
                                ' Custom LDAP queries hang under one folder root tagged with the
                                ' selected domain. Queries load only for non-standard licences,
                                ' and the root is removed again when it ends up with no
                                ' descendants.
                                Dim objadRoot As TreeNode = tvwReports.Nodes.Add("Custom Queries", "Custom LDAP Queries", "folder", "folder")

                                objadRoot.Tag = _selectedDomainName

                                If StartupHelpers.gLicenseTypeValue <> EVRENOManager60.Support.Common.LicenseTypeEnum.LicenseTypeStandard Then

                                    LoadCustomQueries(objadRoot, EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src"))

                                End If
                                If objadRoot.GetNodeCount(True) <= 0 Then
                                    tvwReports.Nodes.Remove(objadRoot)
                                End If
                            ElseIf gTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedPermissionsReport Then
                                LoadPermissionsReports(EVRENOManager60.Support.Common.CurrentPath("EVRENOPermissionsRpt.src"))
                            ElseIf gTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.BuiltinReportTypeObject Then
                                If ReportObjectKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                                    LoadBuiltinObjectReports(ReportConstants.ReportListFilter.ListForObjectBasedBuiltinReports)
                                Else
                                    LoadBuiltinSecurityReports(tvwReports)
                                End If
                                UpdateDescriptionLabel()
                            ElseIf gTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeTerminalServicesReport Then
                                ' Terminal Services has a single fixed report node, which is
                                ' pre-selected so the step can pass without user input.
                                tvwReports.Nodes.Add("Terminal Services Reports", "Terminal Services Reports", "report", "report")
                                tvwReports.SelectedNode = tvwReports.Nodes("Terminal Services Reports")

                            End If

                            ' "checked" restores a multi-selection through checkboxes, and
                            ' "report" restores a single selected node. Permissions reports and
                            ' built-in security-style reports use "report"; every other type uses
                            ' "checked".
                            If gTaskSettings.ReportType <> EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedPermissionsReport And gTaskSettings.ReportType <> EVRENOManager60.Support.Common.ReportTypeEnum.BuiltinReportTypeObject Then
                                strSelectionMode = "checked"
                            ElseIf gTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.BuiltinReportTypeObject Then
                                If ReportObjectKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                                    strSelectionMode = "checked"
                                Else
                                    strSelectionMode = "report"
                                End If
                            Else
                                strSelectionMode = "report"
                            End If
                            SelectReportsInTree(strSelectionMode)
                            UpdateNextButtonState()
                            _reportsLoaded = True
                        End If
                        ' Back is disabled on the first step whether or not the tree was just
                        ' loaded.
                        cmdBack.Enabled = False
                        fraReportSelection.Visible = True
                        fraReportSelection.BringToFront()
                    Case 2
                        Cursor.Current = Cursors.WaitCursor

                        ' Built-in object reports show the parameter editor. Its tree is rebuilt
                        ' when it has never been loaded or when _isDirty signals that the report
                        ' selection changed.
                        If ReportObjectKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                            If _parametersTreeLoaded = False OrElse _isDirty = True Then
                                If gTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.BuiltinReportTypeObject Then
                                    Me.FolderTree.ImageList = MainForm.img16by16
                                    LoadSelectedReportsIntoParametersTree()
                                    _parametersTreeLoaded = True
                                End If
                            End If

                            cmdBack.Enabled = True

                            fraBuiltinReportEdit.Visible = True
                            fraBuiltinReportEdit.BringToFront()
                        Else
                            fraBuiltinSecurityReportEdit.Visible = True
                            fraBuiltinSecurityReportEdit.BringToFront()
                            If gTaskSettings.Mode = "Create" Then
                                If _adObjectsLoaded = False Then
                                    LoadAdObjects()
                                    _adObjectsLoaded = True
                                End If
                            Else
                                If _adObjectsLoaded = False Then
                                    LoadAdObjects()
                                    CheckTreeNodes(_reportInfo.ADObjectName)
                                    _adObjectsLoaded = True
                                End If
                            End If
                        End If
                        UpdateNextButtonState()
                        Cursor.Current = Cursors.Default
                    ' Server step. Create mode starts from the last used connection and falls back
                    ' to the machine name when no connection id comes back. Edit mode reads the
                    ' host stored for the task, which fills DomainControllerName.
                    Case 3
                        fraDomainSelection.Visible = True
                        If gTaskSettings.Mode = "Create" Then
                            strMachineName = ReportConstants.gobjConnectionMGR.GetLastConnectionID()
                            cmdConnecttoServer.Enabled = True
                            ReportFunctions.AddNewConnectionFromConnectionID(strMachineName, DomainName, DomainControllerName, strConnectionId)
                            If String.IsNullOrEmpty(strConnectionId) Then
                                strConnectionId = strMachineName
                            End If
                        Else
                            cmdConnecttoServer.Enabled = False

                            TryGetHostInfoForTask(gTaskSettings.TaskName, strReportName, DomainControllerName, ProfileIndex, _connectedUserName)
                        End If
                        ' The server box always shows DomainControllerName, as set by whichever
                        ' branch ran above.
                        txtServerName.Text = DomainControllerName
                        UpdateNextButtonState()
                    Case 4

                        If _exportSettingsLoaded = False Then

                            ApplyExportSettings(_exportSettings)

                            _exportSettingsLoaded = True
                        End If
                        fraExportSettings.Visible = True

                        Me.UserLabel.Visible = ReportConstants.gblnIsEvalVersion
                        ChkExport.Focus()
                        DeliveryRequired = True
                    Case 5

                        ' Credentials are read from the current connection. In edit mode the
                        ' task's stored host info replaces _connectedUserName, and the password is
                        ' then taken from that user's profile.
                        strCredential = String.Empty
                        strTaskReportName = String.Empty
                        strTaskComputer = String.Empty
                        If gTaskSettings.Mode = "Create" Then
                            ReadConnectionProperties(Nothing, Nothing, Nothing, Nothing, _connectedUserName, Nothing, strCredential)

                        Else
                            ReadConnectionProperties(Nothing, Nothing, Nothing, Nothing, _connectedUserName, Nothing, strCredential)

                            TryGetHostInfoForTask(gTaskSettings.TaskName, strTaskReportName, strTaskComputer, ProfileIndex, _connectedUserName)

                            strCredential = ProfileManagerBase.GetPasswordForProfile(_connectedUserName)

                        End If

                        ' The connected user name becomes the credential seed passed to the
                        ' schedule loaders below.
                        strCred = _connectedUserName

                        If Not ProfileCredentials Is Nothing Then

                        Else
                            ProfileCredentials = New TaskSchedule()
                        End If

                        ' Same rule as the Azure schedule step: defaults apply in create mode only
                        ' while no password is set, and edit mode always reloads the stored task.
                        If gTaskSettings.Mode = "Create" Then

                            If String.IsNullOrEmpty(ProfileCredentials.Password) Then
                                LoadScheduleDefaults(ProfileCredentials, strCred, strSourceCredential)
                            End If

                        Else
                            PopulateFormFromTask(Trim$(TxtTaskName.Text), ProfileCredentials, strCred, strSourceCredential)
                        End If

                        UpdateSummaryLabel()
                        fraScheduleSettings.Visible = True
                        TxtTaskName.Focus()
                        ValidateTaskName = True
                    ' Summary step; for a one-time schedule the chosen date and time are copied
                    ' into the schedule before display.
                    Case 6
                        UpdateReportSelection(gTaskSettings.ReportType)
                        If cboScheduleTask.Text = "Once" Then
                            ProfileCredentials.StartDate = DtpOnce.Value.Date
                            ProfileCredentials.StartTime = RunDatePicker.Value.TimeOfDay.ToString
                        End If
                        fraSummary.Visible = True
                        txtSchedule.Focus()
                End Select
            End If
            ' On the last step Next becomes Finish, and the next call then takes the commit path
            ' at the top.
            If CurrentStep = TotalSteps Then
                cmdNext.Text = "&Finish"
            End If
            ' The cursor set by step 2 or the commit path is restored, and repainting is unfrozen
            ' so the newly shown panel is drawn.
            Cursor.Current = Cursors.Default

            ReportConstants.LockWindowUpdate(0)
        End If

    End Sub
End Class
End Namespace
