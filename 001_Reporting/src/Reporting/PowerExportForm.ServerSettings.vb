' Restores and saves per-task settings kept in the "tblConnectionMGRSettings" table of
' ServerSettings.XML, and fills the form's report trees. In Edit mode the Collect routines find
' the row whose "Task Name" equals TxtTaskName.Text and copy its day selection, dates, user name
' and "|"-separated permission list into controls and into shared state
' (ReportFunctions.AzureUserName, ListofusersforPermissionreport). In Create mode they set
' defaults or open the connection manager instead. WriteAzureConnectionSettingsToXML writes the
' same table from _azureSelection, which keeps the two sides in step on column names and on the ""
' stored for unset values. The tree routines build or check nodes and then call the tree's action
' handlers, and most routines log errors through WriteToLog rather than raising them.
Imports System.IO
Imports EVRENOManager60.Support

Namespace Reporting
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

#Region "Declarations"
#End Region
    ''' <summary>
    ''' Does nothing once a frequency is selected, so only the first call with no selection changes
    ''' the combo. Create mode picks the first item; any other mode reloads the saved values for the
    ''' task named in TxtTaskName.
    ''' </summary>
    Public Sub CollectForDaySelection()

        If gTaskSettings.Mode = "Create" Then
            If FrequencyComboBox.SelectedIndex <> -1 Then
                Return
            End If
            Me.FrequencyComboBox.SelectedIndex = 0
        Else
            If FrequencyComboBox.SelectedIndex <> -1 Then
                Return
            End If
            Dim dt As New DataTable()
            Dim strDayselection As String
            Dim strFileName As String
            Dim dtmTo As DateTime
            Dim dtmFrom As DateTime
            Dim i As Integer
            strDayselection = Nothing
            strFileName = "ServerSettings.XML"
            ' When no row matches, strDayselection stays Nothing and both dates keep the DateTime
            ' default, Date.MinValue.
            Common.GetDataFromXML(Common.CurrentPath(strFileName), dt, "tblConnectionMGRSettings")
            If dt.Rows.Count > 0 Then
                ' The loop does not stop at a match, so if several rows share the task name the
                ' last one's values are used.
                For i = 0 To dt.Rows.Count - 1
                    If dt.Rows(i)("Task Name") = TxtTaskName.Text Then
                        If IsDBNull(dt.Rows(i)("Day selection")) Then
                            strDayselection = Nothing
                        Else
                            strDayselection = CStr(dt.Rows(i)("Day selection"))
                        End If
                        ' A null or empty cell becomes Nothing, which for a DateTime is
                        ' Date.MinValue. The writer stores "" for an unset date, so this is how
                        ' such a date reads back.
                        If IsDBNull(dt.Rows(i)("From Date")) OrElse CStr(dt.Rows(i)("From Date")) = "" Then
                            dtmFrom = Nothing
                        Else
                            dtmFrom = CDate(dt.Rows(i)("From Date"))
                        End If

                        If IsDBNull(dt.Rows(i)("To Date")) OrElse CStr(dt.Rows(i)("To Date")) = "" Then
                            dtmTo = Nothing
                        Else
                            dtmTo = CDate(dt.Rows(i)("To Date"))
                        End If
                    End If
                Next


                ' Only "On" and "Between" carry dates. A date still at Date.MinValue leaves its
                ' picker unchanged, and .Date drops any time part before it is assigned.
                If strDayselection = "On" Or strDayselection = "Between" Then
                    Me.FrequencyComboBox.SelectedItem = strDayselection
                    If dtmFrom <> Date.MinValue Then
                        StartDatePicker.Value = dtmFrom.Date
                    End If
                    If dtmTo <> Date.MinValue Then
                        EndDatePicker.Value = dtmTo.Date
                    End If

                Else

                    Me.FrequencyComboBox.SelectedItem = strDayselection
                End If
            End If
            dt = Nothing

        End If
    End Sub
    ''' <summary>
    ''' Enables the schedule checkbox only when RecipientsGrid has rows. In Create mode it makes
    ''' sure an Azure user is known, opening the connection manager if needed. In Edit mode with an
    ''' empty grid it reloads the saved user and permission list for the task, then shows
    ''' DisplayDialog.
    ''' </summary>
    Public Sub CollectForUserPermissionReport()
        Dim DS As DomainSelectionInfo
        Dim objConnectionManager As frmConnectionManager
        Dim Str As String
        Dim arr As String()
        Dim objDatatable As DataTable
        Dim listofUser As String = Nothing
        Dim strFilepath As String = Nothing
        Dim intCounter As Integer
        Dim seperator(0) As Char

        If Not RecipientsGrid Is Nothing Then


            If RecipientsGrid.Rows.Count > 0 Then
                EnableScheduleCheckBox.Enabled = True
            Else
                EnableScheduleCheckBox.Enabled = False
            End If
        End If

        If gTaskSettings.Mode = "Create" Then
            ' The connection manager is shown only while no Azure user is cached, so it appears at
            ' most until a connection succeeds.
            If ReportFunctions.AzureUserName Is Nothing Then
                If String.IsNullOrEmpty(ReportFunctions.AzureUserName) Then
                    DS = New DomainSelectionInfo()
                    objConnectionManager = New frmConnectionManager
                    objConnectionManager.lblDescription.Text = String.Empty
                    objConnectionManager.lblDescription.Text = "Use this Configuration Settings to manage Azure AD through EVRENO. Click Add to add a new Azure AD Tenant. Select an Azure AD Tenant in the list to Edit/Delete connection and connect to Azure AD."
                    objConnectionManager.DomainSelectionObject = DS
                    ' Removing the three other top-level nodes by key leaves only the Azure
                    ' configuration branch in the dialog's tree.
                    objConnectionManager.TvwADReportConfiguration.Nodes.Remove(objConnectionManager.TvwADReportConfiguration.Nodes("ADReport"))
                    objConnectionManager.TvwADReportConfiguration.Nodes.Remove(objConnectionManager.TvwADReportConfiguration.Nodes("EMailSettings"))
                    objConnectionManager.TvwADReportConfiguration.Nodes.Remove(objConnectionManager.TvwADReportConfiguration.Nodes("ProfileManager"))
                    objConnectionManager.SelectedNode = "AzureADReport"
                    objConnectionManager.TvwADReportConfiguration.Select()
                    objConnectionManager.ShowDialog()
                    'check that a user and a tenant were connected
                    If String.IsNullOrEmpty(objConnectionManager.AzureConnectedUser) Or String.IsNullOrEmpty(objConnectionManager.AzureConnectedTenant) Then
                        MessageBox.Show("No users found. Check the tenant connection", "User Permission", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Else
                        ReportFunctions.AzureUserName = objConnectionManager.AzureConnectedUser
                    End If
                End If
            End If

            If Not RecipientsGrid Is Nothing Then
                If RecipientsGrid.Rows.Count = 0 Then
                    cmdNext.Enabled = False
                    If RecipientsGrid Is Nothing Then
                        RemoveHandler EnableScheduleCheckBox.CheckedChanged, AddressOf SelectAllUsersChanged
                        EnableScheduleCheckBox.Checked = True
                        AddHandler EnableScheduleCheckBox.CheckedChanged, AddressOf SelectAllUsersChanged
                        DisplayDialog()

                    ElseIf RecipientsGrid.Rows.Count > 0 Then
                        cmdNext.Enabled = True
                    Else
                        ' SelectAllUsersChanged is detached around the assignment so the
                        ' programmatic Checked = True does not run it. It is then reattached so
                        ' later user clicks still reach it.
                        RemoveHandler EnableScheduleCheckBox.CheckedChanged, AddressOf SelectAllUsersChanged
                        EnableScheduleCheckBox.Checked = True
                        AddHandler EnableScheduleCheckBox.CheckedChanged, AddressOf SelectAllUsersChanged
                        DisplayDialog()
                    End If
                End If
            End If
        Else

            If Not RecipientsGrid Is Nothing Then
                If RecipientsGrid.Rows.Count = 0 Then
                    objDatatable = New DataTable()
                    ' In Edit mode the user comes from the saved settings, so the connect button
                    ' is disabled.
                    cmdConnecttoServer.Enabled = False
                    strFilepath = "ServerSettings.XML"

                    Common.GetDataFromXML(Common.CurrentPath(strFilepath), objDatatable, "tblConnectionMGRSettings")
                    If objDatatable.Rows.Count > 0 Then
                        For intCounter = 0 To objDatatable.Rows.Count - 1
                            If objDatatable.Rows(intCounter)("Task Name") = TxtTaskName.Text Then
                                ' ToString turns a DBNull cell into "", and the trimmed value also
                                ' becomes the cached AzureUserName used by later Azure calls.
                                txtServerName.Text = objDatatable.Rows(intCounter)("User Name").ToString.Trim
                                'to set the Username
                                ReportFunctions.AzureUserName = txtServerName.Text
                                If IsDBNull(objDatatable.Rows(intCounter)("User Permission")) Then
                                    listofUser = Nothing
                                Else
                                    listofUser = CStr(objDatatable.Rows(intCounter)("User Permission"))
                                End If
                            End If
                        Next
                    End If


                    objDatatable = Nothing
                    If Not listofUser Is Nothing Then
                        ' Permissions are stored as one "|"-separated string. For example,
                        ' "u1|u2|" splits into "u1", "u2" and "", and only "u1" and "u2" are
                        ' added. Entries are appended to any existing list, which is created only
                        ' when it is Nothing.
                        seperator(0) = "|"c
                        arr = listofUser.Split(seperator)
                        If ListofusersforPermissionreport Is Nothing Then
                            ListofusersforPermissionreport = New List(Of String)()
                        End If

                        For Each Str In arr
                            If Str = "" Then
                            Else
                                ListofusersforPermissionreport.Add(Str)
                            End If
                        Next
                    End If
                    ' Next is enabled only when the grid has rows; otherwise DisplayDialog is
                    ' shown.
                    cmdNext.Enabled = False
                    If RecipientsGrid Is Nothing Then
                        DisplayDialog()
                    ElseIf RecipientsGrid.Rows.Count > 0 Then
                        cmdNext.Enabled = True
                    Else
                        DisplayDialog()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Loads the whole file into a DataSet, or uses a fresh table prepared by SetReportHeader when
    ''' the file or table is missing. It then applies the mode. "Edit" deletes the first row
    ''' matching _azureSelection.TaskName and falls through to append a new row, which replaces it.
    ''' "Delete" removes the first row matching TaskNametoDelete and saves at once. Any other mode
    ''' only appends.
    ''' </summary>
    Public Sub WriteAzureConnectionSettingsToXML(ByVal XMLFilePath As String, ByVal ExistingValues As DataTable, ByVal ObjMode As String, ByVal TaskNametoDelete As String)
        Dim DTGroup As DataTable
        Dim DRGroup As DataRow
        Dim Dset As DataSet
        Dim count As Integer
        Dset = New DataSet()
        DTGroup = New DataTable("tblConnectionMGRSettings")
        SetReportHeader("AzureConnectionSettings", DTGroup)
        Try
            If File.Exists(XMLFilePath) Then
                Dset.ReadXml(XMLFilePath)
                If Dset.Tables.Contains("tblConnectionMGRSettings") Then
                    DTGroup = Dset.Tables("tblConnectionMGRSettings")
                Else : Dset.Tables.Add(DTGroup)
                End If
            Else
                Dset.Tables.Add(DTGroup)
            End If

            If ObjMode = "Edit" Then
                For count = 0 To DTGroup.Rows.Count - 1
                    If _azureSelection.TaskName = DTGroup.Rows(count)("Task Name") Then
                        ' Only the first matching row is marked deleted (Exit For). AcceptChanges
                        ' before WriteXml then removes it from the table that is written.
                        Dset.Tables("tblConnectionMGRSettings").Rows(count).Delete()
                        DTGroup = Dset.Tables("tblConnectionMGRSettings")
                        Exit For
                    End If
                Next
            ElseIf ObjMode = "Delete" Then
                For count = 0 To DTGroup.Rows.Count - 1
                    If TaskNametoDelete = DTGroup.Rows(count)("Task Name") Then
                        Dset.Tables("tblConnectionMGRSettings").Rows(count).Delete()
                        DTGroup = Dset.Tables("tblConnectionMGRSettings")
                        Exit For
                    End If
                Next
                Dset.AcceptChanges()

                ' The Delete branch saves and returns here, so it never reaches the row-building
                ' code below.
                Dset.WriteXml(XMLFilePath)
                Return
            End If

            DRGroup = DTGroup.NewRow()

            DRGroup("Task Name") = _azureSelection.TaskName
            DRGroup("User Name") = _azureSelection.UserName
            DRGroup("Tenant Name") = _azureSelection.TenantName
            DRGroup("Report TableName") = _azureSelection.SelectedReportTableName
            DRGroup("Report Name") = _azureSelection.SelectedReportName
            DRGroup("Report Text") = _azureSelection.SelectedReportText
            DRGroup("Parent TableName") = _azureSelection.ParentTableName
            DRGroup("Parent Name") = _azureSelection.ParentName
            DRGroup("Parent Text") = _azureSelection.ParentText
            DRGroup("IsCustomReport") = _azureSelection.IsCustomReport

            If _azureSelection.UserPermissions Is Nothing Then
                DRGroup("User Permission") = ""
            Else
                DRGroup("User Permission") = _azureSelection.UserPermissions
            End If
            ' A time-only literal converts to 1/1/0001 midnight, which equals Date.MinValue. An
            ' unset date is therefore stored as "", which CollectForDaySelection reads back as
            ' Nothing.
            If Date.Compare(_azureSelection.FromDate, CDate("12:00:00 AM")) = 0 Then
                DRGroup("From Date") = ""
            Else
                ' ToShortDateString uses the current culture, and CDate parses it back with the
                ' current culture when the settings are reloaded.
                DRGroup("From Date") = _azureSelection.FromDate.ToShortDateString
            End If

            If Date.Compare(_azureSelection.ToDate, CDate("12:00:00 AM")) = 0 Then
                DRGroup("To Date") = ""
            Else : DRGroup("To Date") = _azureSelection.ToDate.ToShortDateString
            End If

            If _azureSelection.DateRangeType Is Nothing Then
                ' Column lookup in a DataTable ignores case when no other column differs only by
                ' case, so "Day Selection" here is the column read as "Day selection" in
                ' CollectForDaySelection.
                DRGroup("Day Selection") = ""
            Else
                DRGroup("Day Selection") = _azureSelection.DateRangeType
            End If

            DTGroup.Rows.Add(DRGroup)
            DRGroup = Nothing

            Dset.AcceptChanges()
            Dset.WriteXml(XMLFilePath)
        Catch ex As Exception
            ' Any failure is only logged, so the caller gets no signal and the file may be left as
            ' it was.
            WriteToLog("frmPowerExport", "WriteAzureConnectionSettingsToXML", ex.Message, 0L, "", "")
        Finally
            DTGroup = Nothing
            DTGroup = Nothing
            DRGroup = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Treats objRptindices as an array of node keys. Each key is searched across all levels of
    ''' CheckedFolderTree, and the found node is checked. OnTreeNodeAction is then called with a
    ''' ByMouse event so the same logic as a user click runs.
    ''' </summary>
    Private Sub CheckTreeNodes(ByVal objRptindices As Object)

        On Error Resume Next
        Dim inti As Short
        Dim trv As TreeNode
        If CheckedFolderTree.Nodes.Count > 0 Then
            For inti = 0 To UBound(objRptindices)
                trv = Nothing
                ' Under On Error Resume Next, a key with no match makes the (0) index fail. trv
                ' then stays Nothing from the line above, and execution continues with the next
                ' statement.
                trv = CheckedFolderTree.Nodes.Find(objRptindices(inti), True)(0)
                If Not trv Is Nothing Then trv.Checked = True
                Call OnTreeNodeAction(CheckedFolderTree, New System.Windows.Forms.TreeViewEventArgs(trv, TreeViewAction.ByMouse))
            Next
        End If
        If Not IsNothing(objRptindices) Then
            objRptindices = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Adds one row to tblScheduleMain in the EVRENOSettings.src store through a late-bound ADODB
    ''' connection. Errors are logged and the connection is closed on the way out.
    ''' </summary>
    Private Sub InsertScheduleTask(ByRef p_strTaskName As String, ByRef p_lngReportType As Common.ReportTypeEnum)
        On Error GoTo ErrHandler
        Dim objConn As Object = Nothing

        objConn = CreateObject("ADODB.Connection")

        If OpenConnection(objConn, Common.CurrentPath("EVRENOSettings.src")) = True Then
            ' The task name is passed through Quotes before it is concatenated into the SQL. The
            ' enum is concatenated as its numeric value. adExecuteNoRecords tells ADO that no rows
            ' are returned.
            objConn.Execute("Insert Into tblScheduleMain ([Task Name], [Report Type]) Values (" & Quotes(p_strTaskName) & "," & p_lngReportType & ")", , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
            CloseConnection(objConn)
        End If
ExitProc:
        If Not objConn Is Nothing Then
            CloseConnection(objConn)
        End If
        Exit Sub

' Errors are logged here; the handler then jumps to ExitProc, which closes the connection.
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "frmPowerExport", "InsertScheduleTask", "")
        Resume ExitProc
    End Sub

    ''' <summary>
    ''' Runs on FormClosed, dropping the form's cached profile credentials, export settings and
    ''' parameter cache so they do not outlive the form.
    ''' </summary>
    Private Sub ClearCachedReferences(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ProfileCredentials = Nothing
        _exportSettings = Nothing
        _parameterCache = Nothing
    End Sub

    ''' <summary>
    ''' Rebuilds tvwReports with one top node per object name, keyed by its ProgID class name. The
    ''' report list comes from GetADSummaryReportTabNames for the summary filter. Quick reports come
    ''' from the class object, and ComputerAccount passes the host and credentials; other filters
    ''' use GetTabNames.
    ''' </summary>
    Private Sub LoadAllObjectReports(ByRef tmpobjectType As ReportConstants.ReportListFilter)
        On Error GoTo ErrHandler
        Dim objADRoot As Object
        Dim objADGenericRoot As Object
        Dim Counter1 As Short
        Dim Counter2 As Short
        Dim Counter3 As Short
        Dim objnewnode As TreeNode
        Dim strProgIDClass As String
        Dim strReportName As String
        Dim strMenu As String
        Dim strReportNames() As String = Nothing
        Dim strObjectNames() As String

        tvwReports.Nodes.Clear()
        objADRoot = New EVRENOManager60.ADObjectInfoBase()
        strObjectNames = objADRoot.GetActiveDirectoryObjectNames(tmpobjectType)

        If Not IsNothing(strObjectNames) Then
            For Counter1 = 0 To UBound(strObjectNames)
                strProgIDClass = GetProgIDClassNameForTab(strObjectNames(Counter1))
                objnewnode = tvwReports.Nodes.Add(strProgIDClass, strObjectNames(Counter1))

                If tmpobjectType = ReportConstants.ReportListFilter.ListForObjectADSummary Then
                    strReportNames = GetADSummaryReportTabNames(strProgIDClass)
                Else
                    objADGenericRoot = CreateAppropriteClassObject(strProgIDClass)
                    If tmpobjectType = ReportConstants.ReportListFilter.ListForObjectQuickReports Then
                        If strProgIDClass = "ComputerAccount" Then
                            strReportNames = objADGenericRoot.GetQuickReportNames(HostName, UserName, DomainName, Password)
                        Else
                            strReportNames = objADGenericRoot.GetQuickReportNames()
                        End If
                    Else
                        strReportNames = objADGenericRoot.GetTabNames(tmpobjectType)
                    End If
                End If
                If Not (strReportNames Is Nothing) Then
                    For Counter2 = 0 To UBound(strReportNames)
                        If Not String.IsNullOrEmpty(strReportNames(Counter2)) Then
                            ' Each entry has the form "menu;key", split at the first ";". For
                            ' example, "Account Status;AcctStatus" gives a child with key
                            ' "AcctStatus" and text "Account Status", or "Account Status Summary"
                            ' for the summary filter.
                            Counter3 = InStr(strReportNames(Counter2), ";")
                            strMenu = Mid(strReportNames(Counter2), 1, Counter3 - 1)
                            strReportName = Mid(strReportNames(Counter2), Counter3 + 1)
                            If tmpobjectType = ReportConstants.ReportListFilter.ListForObjectADSummary Then
                                ' The new child is added under the object node just created, found
                                ' again by its key across the whole tree.
                                tvwReports.Nodes.Find(objnewnode.Name, True)(0).Nodes.Add(strReportName, Trim(strMenu) & " Summary")
                            Else
                                tvwReports.Nodes.Find(objnewnode.Name, True)(0).Nodes.Add(strReportName, Trim(strMenu))
                            End If
                        End If
                    Next
                    strReportNames = Nothing
                End If
                objADGenericRoot = Nothing
            Next
        End If

        ' Only the forest-report filter expands the top-level nodes.
        If tmpobjectType = ReportConstants.ReportListFilter.ListForObjectBasedForestReports Then
            Dim n As TreeNode
            For Each n In tvwReports.Nodes
                n.Expand()
            Next
        End If

        ' An empty tree makes Nodes(0) raise an error, which goes to ErrHandler, is logged, and
        ' then the references are released.
        tvwReports.Nodes(0).EnsureVisible()
        tvwReports.SelectedNode = tvwReports.Nodes(0)
ExitProc:
        objADRoot = Nothing
        objADGenericRoot = Nothing
        If Not IsNothing(strObjectNames) Then
            strObjectNames = Nothing
        End If
        If Not IsNothing(strReportNames) Then
            strReportNames = Nothing
        End If
        Exit Sub
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "frmPowerExport", "LoadAllObjectReports", "")

        Resume ExitProc

    End Sub

    ''' <summary>
    ''' Adds one child under the given head node for each saved custom query. The key is "QCustom-"
    ''' plus the query name, so it cannot clash with report keys that lack that prefix, and the text
    ''' is the trimmed name. Errors are logged.
    ''' </summary>
    Private Sub AddCustomQueriesToTree(ByVal p_NodeCustomQueryhead As TreeNode)
        Dim objInfo As TreeNode
        Dim dtExistingVals As DataTable
        Dim i As Integer
        Try
            dtExistingVals = GetAllCustomQueriesFromXML()
            If Not dtExistingVals Is Nothing AndAlso dtExistingVals.Rows.Count > 0 Then
                If dtExistingVals.Rows.Count > 0 Then
                    For i = 0 To dtExistingVals.Rows.Count - 1
                        objInfo = p_NodeCustomQueryhead.Nodes.Add("QCustom-" + dtExistingVals.Rows(i)("Name").ToString, Trim(dtExistingVals.Rows(i)("Name").ToString))
                    Next
                End If
                dtExistingVals.Dispose()
            End If
            ' The head is expanded when it has any children, including ones that were there before
            ' this call.
            If p_NodeCustomQueryhead.Nodes.Count > 0 Then
                p_NodeCustomQueryhead.Expand()
            End If
            dtExistingVals = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "frmPowerExport", "AddCustomQueriestoTree", "")
        End Try


    End Sub

    ''' <summary>
    ''' Reads every "Report ID" from tblScheduledReports in EVRENOTmpScheduleInfo.ark with a
    ''' forward-only, read-only recordset. The matching tvwReports node is checked only when
    ''' pstrAction is exactly "checked" and unchecked otherwise. HandleReportNodeChecked then runs
    ''' the same handling as a mouse click.
    ''' </summary>
    Private Sub SelectReportsInTree(ByRef pstrAction As String)
        On Error GoTo ErrHandler
        Dim objConn As Object = Nothing
        Dim objRS As Object = Nothing
        Dim strFileName As String
        Dim trv As TreeNode

        strFileName = "EVRENOTmpScheduleInfo.ark"

        If OpenConnection(objConn, Common.CurrentPath(strFileName)) = True Then
            If OpenRecordSet(objRS, "Select * from tblScheduledReports", objConn, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) = True Then
                Do While Not objRS.EOF
                    ' A Report ID with no node makes the (0) index fail, which jumps to ErrHandler
                    ' and stops processing the remaining rows.
                    trv = tvwReports.Nodes.Find(objRS("Report ID").Value, True)(0)

                    If pstrAction = "checked" Then
                        trv.Checked = True
                    Else
                        trv.Checked = False
                    End If
                    Call HandleReportNodeChecked(tvwReports, New System.Windows.Forms.TreeViewEventArgs(trv, TreeViewAction.ByMouse))
                    objRS.MoveNext()
                Loop

                CloseRecordset(objRS, True)
            End If

            CloseConnection(objConn)
        End If
' Both the normal path and the error path end here, releasing the recordset and then the
' connection if either is still set.
ExitProc:
        If Not objRS Is Nothing Then
            CloseRecordset(objRS, True)
        End If
        If Not objConn Is Nothing Then
            CloseConnection(objConn)
        End If
        Exit Sub
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "frmPowerExport", "SelectReportsInTree", "")
        Resume ExitProc
    End Sub
End Class
End Namespace
