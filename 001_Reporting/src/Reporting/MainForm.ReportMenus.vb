' Handles the main MDI window's menu, popup, toolbar and action-pane clicks for reporting. Many
' handlers forward to another handler with a new EventArgs. The wizard handlers build a
' ReportTaskState with Mode "Create" and a report type, move temp task data with
' ReportFunctions.MoveDataForTask, and open PowerExportForm modally. Handlers that need a domain
' take the last connection ID from the shared ReportConstants.gobjConnectionMGR and pass it to
' ReportFunctions.AddNewConnectionFromConnectionID. When no new ID or host comes back, they fall
' back to the original ID. Active MDI children are recognised by their Name string before being
' cast to their concrete form type, so a child form whose Name is not listed is ignored by every
' such Select Case here.
Option Strict Off
Option Explicit On
Imports App.Hosting
Namespace Reporting
Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form


#Region "Menu"
    ''' <summary>
    ''' Repaints the main form, then delegates to the View menu's Refresh Data handler with that
    ''' menu item as sender, so both entry points share one implementation.
    ''' </summary>
    Public Sub mnuPopupGridRefreshData_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PopupGridRefreshItem.Click
        Me.Refresh()
        Call mnuViewRefreshData_Click(mnuViewRefreshData, New System.EventArgs())
    End Sub
    ''' <summary>
    ''' Acts only when the active MDI child is named "frmInsightReports". The Name check guards the
    ''' cast to InsightReportForm, so any other child, or no child at all, makes the click do
    ''' nothing.
    ''' </summary>
    Public Sub mnuPopupGridViewInsightItemDetails_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PopupGridInsightDetailsItem.Click
        If Not ActiveMdiChild Is Nothing Then
            If ActiveMdiChild.Name = "frmInsightReports" Then
                Call CType(ActiveMdiChild, InsightReportForm).ShowDetailsForInsightItemSelectedInGrid()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same Name-guarded pattern as the details item, but asks the insight form for the options of
    ''' the item selected in its grid.
    ''' </summary>
    Public Sub mnuPopupGridViewInsightItemOptions_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PopupGridInsightOptionsItem.Click
        If Not ActiveMdiChild Is Nothing Then
            If ActiveMdiChild.Name = "frmInsightReports" Then
                Call CType(ActiveMdiChild, InsightReportForm).ShowOptionsForInsightItemSelectedInGrid()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Forwards to the File menu's New Window handler with that menu item as sender.
    ''' </summary>
    Public Sub mnuPopupNewWindow_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PopupNewWindowItem.Click
        Me.Refresh()
        Call mnuFileNewWindow_Click(mnuFileNewWindow, New System.EventArgs())
    End Sub
    ''' <summary>
    ''' Opens its own new PowerExportForm instance rather than the My.Forms default, for report type
    ''' value 6. Before showing it, this moves temp task data and resolves the last connection into
    ''' a ReportSelectionInfo. Because the instance was created with New, it is disposed here once
    ''' the modal dialog returns.
    ''' </summary>
    Private Sub ShowNewReportDialog(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RedoMenuItem.Click
        Dim objReportSelectionInfo As ReportSelectionInfo
        Dim objDomainSelectionInfo As DomainSelectionInfo
        Dim objFrmPowerExport As PowerExportForm
        objFrmPowerExport = New PowerExportForm
        Me.Refresh()
        Dim objUserContextInfoEx As ReportPropertyStore
        Dim gTaskSettings As ReportTaskState
        '' Fill in the TaskSettings Structure
        gTaskSettings = New ReportTaskState
        gTaskSettings.Mode = "Create"
        gTaskSettings.ReportType = CType(6, EVRENOManager60.Support.Common.ReportTypeEnum)
        gTaskSettings.IsAzureReport = "False"
        '' Move the Temp. report data from repositiory before executing the task.
        ReportFunctions.MoveDataForTask(ReportConstants.TaskDataMoveTarget.MoveTaskDataToTempDatabase, gTaskSettings)
        Dim strDomainName As String
        Dim strConnectionObjectID As String
        Dim strHostName As String = String.Empty
        strDomainName = String.Empty
        Dim strTargetserverName As String = String.Empty
        objUserContextInfoEx = Nothing
        objDomainSelectionInfo = Nothing
        '' Get Connection object id on which the Current Selection Report is pointed.
        strConnectionObjectID = ReportConstants.gobjConnectionMGR.GetLastConnectionID()
        ReportFunctions.AddNewConnectionFromConnectionID(strConnectionObjectID, strDomainName, strTargetserverName, strHostName)
        ' For example, if the last ID is "C1" and the call leaves strHostName empty,
        ' ConnectionObjectID becomes "C1". If it returns "C2", the dialog works on "C2".
        If String.IsNullOrEmpty(strHostName) = True Then
            strHostName = strConnectionObjectID
        End If
        objReportSelectionInfo = New ReportSelectionInfo
        ' ConnectionObjectID is set from the resolved host value, which is either what the lookup
        ' returned or the fallback connection ID.
        objReportSelectionInfo.ConnectionObjectID = strHostName
        objReportSelectionInfo.TargetServerName = strTargetserverName
        objFrmPowerExport.ReportSelectionInfoObject = objReportSelectionInfo
        objFrmPowerExport.gTaskSettings = gTaskSettings
        ' ShowDialog blocks until the wizard closes. Disposing afterwards releases this per-call
        ' instance, which is not shared through My.Forms.
        objFrmPowerExport.ShowDialog()
        objFrmPowerExport.Dispose()
        objFrmPowerExport = Nothing
    End Sub
    ''' <summary>
    ''' Object report wizard. After moving the temp task data, SetPowerExportSelection prepares the
    ''' selection, and then the My.Forms default PowerExportForm is shown with these task settings.
    ''' </summary>
    Public Sub mnuPowerExportObjectReports_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPowerExportObjectReports.Click
        Dim objFrmPowerExport As PowerExportForm
        Dim gTaskSettings As ReportTaskState
        objFrmPowerExport = New PowerExportForm
        Me.Refresh()
        '' Fill in the TaskSettings Structure     
        gTaskSettings = New ReportTaskState
        gTaskSettings.Mode = "Create"
        gTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectReport
        gTaskSettings.IsAzureReport = "False"
        '' Move the Temp. report data from repositiory before executing the task.
        ReportFunctions.MoveDataForTask(ReportConstants.TaskDataMoveTarget.MoveTaskDataToTempDatabase, gTaskSettings)
        'Code to open Power Export page
        SetPowerExportSelection()
        ' Assigned before ShowDialog so the modal dialog has this task's mode, type and flag when
        ' it opens.
        My.Forms.PowerExportForm.gTaskSettings = gTaskSettings
        My.Forms.PowerExportForm.ShowDialog()
        ' Setting a My.Forms default form to Nothing disposes it, so the next access creates a new
        ' PowerExportForm instead of reusing one that holds this task's state.
        My.Forms.PowerExportForm = Nothing
    End Sub
    ''' <summary>
    ''' Forest report wizard. It follows the same sequence as the object report wizard but uses the
    ''' object-based forest report type.
    ''' </summary>
    Public Sub mnuPowerExportForestReports_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPowerExportForestReports.Click
        Dim gTaskSettings As ReportTaskState
        Me.Refresh()
        '' Fill in the TaskSettings Structure.
        gTaskSettings = New ReportTaskState
        gTaskSettings.Mode = "Create"
        gTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedForestReport
        gTaskSettings.IsAzureReport = "False"
        '' Move the Temp report data from repositiory before executing the task.
        ReportFunctions.MoveDataForTask(ReportConstants.TaskDataMoveTarget.MoveTaskDataToTempDatabase, gTaskSettings)

        'Code to open Power Export page
        SetPowerExportSelection()
        My.Forms.PowerExportForm.gTaskSettings = gTaskSettings
        My.Forms.PowerExportForm.ShowDialog()
        My.Forms.PowerExportForm = Nothing
    End Sub
    ''' <summary>
    ''' Permissions report wizard. Before any task setup, it counts non-obsolete rows in
    ''' tblPermissionRptMain in the permissions source file. When the count is 0, it only shows an
    ''' information message and returns, so no task data is moved and no connection is resolved.
    ''' </summary>
    Public Sub mnuPowerExportPermissionsReports_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPowerExportPermissionsReports.Click
        Me.Refresh()
        Dim objReportSelectionInfo As ReportSelectionInfo
        Dim objDomainSelectionInfo As DomainSelectionInfo
        Dim objUserContextInfoEx As ReportPropertyStore
        Dim strConnectionObjectID As String
        Dim strTargetserverName As String
        Dim strDomainName As String
        Dim strHostName As String
        Dim strTableName As String
        Dim strFileName As String
        Dim strFullFileName As String
        Dim lngRecordCount As Long
        strTableName = "tblPermissionRptMain"
        strFileName = "EVRENOPermissionsRpt.src"
        strFullFileName = EVRENOManager60.Support.Common.CurrentPath(strFileName)
        ' The "[Obsolete] = 0" filter counts only rows not marked obsolete. For example, three
        ' rows with two obsolete give 1, and the wizard continues. Three rows all obsolete give 0,
        ' and the message is shown.
        lngRecordCount = ReportFunctions.GetRecordCount(strTableName, strFullFileName, "[Obsolete] = 0")
        If lngRecordCount = 0 Then
            MsgBox("There are no Permissions Reports available. Use the Permissions Reports Wizard to create a new permissions report. ", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "EVRENO")
            Exit Sub
        End If
        Dim gPermissionRptTaskSettings As ReportTaskState
        gPermissionRptTaskSettings = New ReportTaskState
        gPermissionRptTaskSettings.Mode = "Create"
        gPermissionRptTaskSettings.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedPermissionsReport
        gPermissionRptTaskSettings.IsAzureReport = "False"
        '' Move the Temp. report data from repositiory before executing the task.
        ReportFunctions.MoveDataForTask(ReportConstants.TaskDataMoveTarget.MoveTaskDataToTempDatabase, gPermissionRptTaskSettings)
        ' The three lookup outputs are reset to empty before the connection lookup, so the host
        ' fallback below depends only on what AddNewConnectionFromConnectionID fills in.
        strHostName = String.Empty
        strDomainName = String.Empty
        strTargetserverName = String.Empty

        objUserContextInfoEx = Nothing
        objDomainSelectionInfo = Nothing

        '' Get Connection object id on which the Current Permissions Selection Report is pointed.
        strConnectionObjectID = ReportConstants.gobjConnectionMGR.GetLastConnectionID()
        ReportFunctions.AddNewConnectionFromConnectionID(strConnectionObjectID, strDomainName, strTargetserverName, strHostName)

        ' Same fallback as the other wizards: an empty host means the last connection ID itself is
        ' handed to the dialog.
        If String.IsNullOrEmpty(strHostName) = True Then
            strHostName = strConnectionObjectID
        End If

        objReportSelectionInfo = New ReportSelectionInfo

        objReportSelectionInfo.ConnectionObjectID = strHostName
        objReportSelectionInfo.TargetServerName = strTargetserverName

        ' The default instance receives the selection info and the permissions task settings
        ' before it is shown modally. It is then cleared, which disposes it.
        My.Forms.PowerExportForm.ReportSelectionInfoObject = objReportSelectionInfo
        My.Forms.PowerExportForm.gTaskSettings = gPermissionRptTaskSettings
        My.Forms.PowerExportForm.ShowDialog()
        My.Forms.PowerExportForm = Nothing

    End Sub
    ''' <summary>
    ''' Custom report wizard, reached from ReportTypeMenuItem and, through
    ''' HandleExportCustomReportsClick, from DebugMenuItem. It uses report type value 12 and the
    ''' same SetPowerExportSelection path as the object and forest wizards.
    ''' </summary>
    Private Sub ShowCustomReportsWizard(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ReportTypeMenuItem.Click
        Dim objFrmPowerExport As PowerExportForm
        Dim gTaskSettings As ReportTaskState
        objFrmPowerExport = New PowerExportForm
        Me.Refresh()
        '' Fill in the TaskSettings Structure
        gTaskSettings = New ReportTaskState
        gTaskSettings.Mode = "Create"
        gTaskSettings.ReportType = CType(12, EVRENOManager60.Support.Common.ReportTypeEnum)
        gTaskSettings.IsAzureReport = "False"
        '' Move the Temp. report data from repositiory before executing the task.
        ReportFunctions.MoveDataForTask(ReportConstants.TaskDataMoveTarget.MoveTaskDataToTempDatabase, gTaskSettings)
        'Code to open Power Export page
        SetPowerExportSelection()
        My.Forms.PowerExportForm.gTaskSettings = gTaskSettings
        My.Forms.PowerExportForm.ShowDialog()
        My.Forms.PowerExportForm = Nothing
    End Sub
    ''' <summary>
    ''' Gives the schedule dialog its own TreeView, filled with copies of the top-level nodes of
    ''' AzureTvwActionStandard.
    ''' </summary>
    Public Sub mnuPowerExportScheduledTasks_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPowerExportScheduledTasks.Click
        Me.Refresh()
        My.Forms.frmSchedule.Azuretreeview = New System.Windows.Forms.TreeView
        For Each myNode As System.Windows.Forms.TreeNode In AzureTvwActionStandard.Nodes
            ' A TreeNode can belong to only one TreeView at a time, so each node is cloned (Clone
            ' copies its child nodes too) rather than moved out of the main form's tree.
            My.Forms.frmSchedule.Azuretreeview.Nodes.Add(myNode.Clone)
        Next

        My.Forms.frmSchedule.ShowDialog()
        ' The dialog's tree reference is dropped once the modal dialog closes, so the cloned nodes
        ' are not carried over to the next opening.
        My.Forms.frmSchedule.Azuretreeview = Nothing
    End Sub
    'Start of Window menu handlers
    Public Sub mnuWindowArrange_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuWindowArrange.Click
        ' ArrangeIcons rearranges only the icons of minimized child windows; open children keep
        ' their positions.
        Me.LayoutMdi(System.Windows.Forms.MdiLayout.ArrangeIcons)
    End Sub
    Public Sub mnuWindowCascade_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuWindowCascade.Click
        Me.LayoutMdi(System.Windows.Forms.MdiLayout.Cascade)
    End Sub
    Public Sub mnuWindowTileHoriz_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuWindowTileHoriz.Click
        Me.LayoutMdi(System.Windows.Forms.MdiLayout.TileHorizontal)
    End Sub
    Public Sub mnuWindowTileVert_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuWindowTileVert.Click
        Me.LayoutMdi(System.Windows.Forms.MdiLayout.TileVertical)
    End Sub
    'End of Window menu handlers

#End Region

    ''' <summary>
    ''' Maps a form to its concrete report-form type by the form's Name and returns it typed as
    ''' Object. An unlisted name falls through the empty Case Else and yields Nothing. A form that
    ''' carries a listed Name but is of another type makes CType throw InvalidCastException.
    ''' </summary>
    Private Function GetReportFormByName(ByVal aForm As System.Windows.Forms.Form) As Object
        Select Case aForm.Name
            Case "frmADReports"
                Return CType(aForm, ADReportsForm)
            Case "frmForestReports"
                Return CType(aForm, ForestReportForm)
            Case "frmCustomReports"
                Return CType(aForm, CustomReportForm)
            Case "frmPermissionsReports"
                Return CType(aForm, PermissionsReportForm)
            Case "frmBuiltinReport"
                Return CType(aForm, BuiltinReportForm)
            Case "frmInsightReports"
                Return CType(aForm, InsightReportForm)
            Case "frmADSummary"
                Return CType(aForm, EVRENO.frmADSummary)
            Case "ADSummaryDetails"
                Return CType(aForm, EVRENO.ADSummaryDetails)
            Case "frmQuickReports"
                Return CType(aForm, EVRENO.frmQuickReports)
            Case Else
        End Select
        Return Nothing
    End Function
#Region "Functions to setup UI"

    ''' <summary>
    ''' Disables six File and Edit menu items when no report window is counted (giActiveWindowsCount
    ''' is 0) or when the caller passes True. It only ever sets Enabled to False, so these items
    ''' keep whatever state they had when neither condition holds.
    ''' </summary>
    Private Sub UpdateMenuEnabledState(ByRef blnNoActiveChildWnd As Boolean)
        ' With Resume Next, a failure on one item does not stop the remaining items from being
        ' disabled.
        On Error Resume Next
        If ReportConstants.giActiveWindowsCount = 0 Or blnNoActiveChildWnd Then
            mnuFileConnectAs.Enabled = False
            mnuFileNewWindow.Enabled = False
            mnuViewRefreshData.Enabled = False
            ExitMenuItem.Enabled = False
            mnuFileExport.Enabled = False
            PasteMenuItem.Enabled = False
        End If
    End Sub
#End Region
#Region "Action Pane Events Calling Reports"

    ''' <summary>
    ''' Routes action-pane toolbar clicks to the matching menu handler by the clicked item's Name.
    ''' The wizard entries use names with spaces ("object reports wizard"), the report entries do
    ''' not ("objectreports"). A name not listed does nothing.
    ''' </summary>
    Private Sub ToolBarItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs)
        Dim ButtonName As String = ""
        ButtonName = e.ClickedItem.Name

        Select Case ButtonName

            Case "objectreports"
                Call mnuFileNewReport_Click(mnuFileNewReport, New System.EventArgs())
            Case "insightreports"
                Call mnuFileNewInsightReport_Click(mnuFileNewInsightReport, New System.EventArgs())
            Case "object reports wizard"
                Call mnuPowerExportObjectReports_Click(mnuPowerExportObjectReports, New System.EventArgs())
            Case "custom reports wizard"
                ' The custom wizard entry calls mnuPowerExportCustomReports_Click with the
                ' mnuPowerExportCustom item, not ShowCustomReportsWizard.
                Call mnuPowerExportCustomReports_Click(mnuPowerExportCustom, New System.EventArgs())
            Case "scheduledtasks"
                Call mnuPowerExportScheduledTasks_Click(mnuPowerExportScheduledTasks, New System.EventArgs())
            Case "customreports"
                ' The "customreports" entry goes to NewCustomReportWizard with ImportMenuItem as
                ' sender.
                Call NewCustomReportWizard(ImportMenuItem, New System.EventArgs())
            Case "forest reports wizard"
                Call mnuPowerExportForestReports_Click(mnuPowerExportForestReports, New System.EventArgs())
            Case "forestreports"
                Call mnuFileNewForestReport_Click(mnuFileNewForestReport, New System.EventArgs())
            Case "permissions reports wizard"
                Call mnuPowerExportPermissionsReports_Click(mnuPowerExportPermissionsReports, New System.EventArgs())
            Case "permissionsreports"
                Call mnuFileNewPermissionsReport_Click(mnuFileNewPermissionsReport, New System.EventArgs())
        End Select
    End Sub
#End Region
#Region "Standard Edition - Connect as and Create New window for the selected DOMAIN in tvwActionStandard"
    ''' <summary>
    ''' Looks up an existing connection by ID in gobjConnectionMGR. If the lookup succeeds, it
    ''' registers another connection with the same domain, DC name, connect option, user name,
    ''' password and DC-name input option, and returns the ID of the added connection. When the
    ''' lookup fails, it returns an empty string.
    ''' </summary>
    Private Function GetDomainContextInfo(ByVal strConnectionObjectID As String) As String
        Dim objUserContextInfoEx As ReportPropertyStore

        Dim strDomainName As String
        Dim strTargetserverName As String
        Dim strUserName As String
        Dim strPassword As String
        Dim eConnectOption As ConnectionManager.ConnectionOption
        Dim eDCNameOption As DomainSelectionInfo.DcNameInputOption
        Dim strConnectionIDAdded As String
        strConnectionIDAdded = String.Empty
        objUserContextInfoEx = Nothing

        If ReportConstants.gobjConnectionMGR.GetConnectionObject(strConnectionObjectID, objUserContextInfoEx) Then
            strDomainName = CStr(objUserContextInfoEx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName))

            strTargetserverName = CStr(objUserContextInfoEx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName))

            ' Stored option values are narrowed with CShort and then converted to the enum types
            ' implicitly, which Option Strict Off allows.
            eConnectOption = CShort(objUserContextInfoEx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption))

            strUserName = CStr(objUserContextInfoEx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName))

            strPassword = CStr(objUserContextInfoEx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword))

            eDCNameOption = CShort(objUserContextInfoEx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCNameInputOption))

            strConnectionIDAdded = StartupHelpers.AddUserContextInfoOfDomainToConnMGR(ReportConstants.gobjConnectionMGR, strDomainName, strTargetserverName, strUserName, strPassword, eConnectOption, eDCNameOption)
        End If
        Return strConnectionIDAdded
    End Function

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Copies every filter item from a source report window into a target one. This happens only
    ''' when both forms exist and both have WindowType StandardReportWindow; otherwise nothing is
    ''' copied. OpenFilterEnum starts the enumeration, and each GetNextFilterItem call sets the
    ''' count argument, with -1 marking the end.
    ''' </summary>
    Private Sub CopyFilterItems(ByRef objNewTargetMdiChildForm As ADReportsForm, ByRef objCurrentSourceMdiChildForm As ADReportsForm)
        Dim lngAvailableCount As Short
        Dim enumResult As Boolean
        Dim obJTempReportFileItemEx As ReportFilter
        If (Not objCurrentSourceMdiChildForm Is Nothing) And (Not objNewTargetMdiChildForm Is Nothing) Then
            If (objCurrentSourceMdiChildForm.WindowType = ReportConstants.ReportWindowKind.StandardReportWindow) Then
                If (objNewTargetMdiChildForm.WindowType = ReportConstants.ReportWindowKind.StandardReportWindow) Then
                    ' If OpenFilterEnum returns False, the loop is skipped entirely and the
                    ' target's filter list is left as it was.
                    enumResult = objCurrentSourceMdiChildForm.OpenFilterEnum(lngAvailableCount)
                    If enumResult Then
                        Do
                            obJTempReportFileItemEx = objCurrentSourceMdiChildForm.GetNextFilterItem(lngAvailableCount)
                            ' Each call whose count is not -1 adds its item. The first call that
                            ' leaves -1 ends the loop without adding, so a source whose first call
                            ' reports -1 copies nothing.
                            If lngAvailableCount <> -1 Then
                                objNewTargetMdiChildForm.AddFilterItemToFilterList(obJTempReportFileItemEx)
                            End If
                            obJTempReportFileItemEx = Nothing
                        Loop While lngAvailableCount <> -1
                    End If
                End If
            End If
        End If
    End Sub
#End Region
#Region "Reports Call"
#Region "New Forest Report"
    ''' <summary>
    ''' Resolves the last connection as the other handlers do, then runs ForestReportsWizard modally
    ''' with the current action-pane node key. Unless the wizard is canceled, it builds a
    ''' ForestReportForm from the wizard's selection and shows it only when every required value is
    ''' non-empty. Any runtime error is logged and jumps to the exit label.
    ''' </summary>
    Public Sub mnuFileNewForestReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileNewForestReport.Click
        Dim blnErrorExit As Boolean
        ' An error anywhere below jumps to NewForestReport_Error, which logs Err.Number and
        ' Err.Description and resumes at the exit label.
        On Error GoTo NewForestReport_Error

        Dim objReportSelectionInfo As ReportSelectionInfo
        Dim objDomainSelectionInfo As DomainSelectionInfo
        Dim frmForestReportForm As ForestReportForm
        Dim strConnectionObjectID As String
        Dim strDomainName As String
        Dim strConnectionIDAdded As String
        Dim strTargetServerName As String
        Dim strCustomReportName As String

        strConnectionIDAdded = String.Empty
        strDomainName = String.Empty
        strTargetServerName = String.Empty
        Me.Refresh()
        '' Get Connection object id on which the Current  Selection Report is pointed.
        strConnectionObjectID = ReportConstants.gobjConnectionMGR.GetLastConnectionID()
        ' strConnectionIDAdded receives the ID of any connection added from the last one, with the
        ' last ID as fallback. The same value is compared with strConnectionObjectID on cancel to
        ' decide whether an added connection should be removed.
        ReportFunctions.AddNewConnectionFromConnectionID(strConnectionObjectID, strDomainName, strTargetServerName, strConnectionIDAdded)
        If String.IsNullOrEmpty(strConnectionIDAdded) = True Then
            strConnectionIDAdded = strConnectionObjectID
        End If
        objReportSelectionInfo = New ReportSelectionInfo
        objReportSelectionInfo.ConnectionObjectID = strConnectionIDAdded
        objReportSelectionInfo.TargetServerName = strTargetServerName

        My.Forms.ForestReportsWizard.ReportSelectionInfoObject = objReportSelectionInfo
        ' The action-pane node key is passed to the wizard once and reset to empty after the
        ' wizard closes. As a result, a later plain menu click does not carry over a key left by
        ' an action-pane selection.
        If String.IsNullOrEmpty(_actionPaneNodeKey) = False Then
            My.Forms.ForestReportsWizard.ActionPaneNodeKey = _actionPaneNodeKey
        Else
            My.Forms.ForestReportsWizard.ActionPaneNodeKey = String.Empty
        End If
        My.Forms.ForestReportsWizard.ShowDialog()
        ' Disposes the default wizard instance, so the next forest report starts with a new
        ' wizard.
        My.Forms.ForestReportsWizard = Nothing
        _actionPaneNodeKey = String.Empty
        ' IsDialogCanceled and the other results are read from objReportSelectionInfo. That is a
        ' separate object handed to the wizard, so it is still usable after the wizard has been
        ' disposed.
        If Not objReportSelectionInfo.IsDialogCanceled Then
            ''Show forest report grid.
            objDomainSelectionInfo = objReportSelectionInfo.DomainSelectionInfoObject
            ' With no DomainSelectionInfo, or with one that is not valid, blnErrorExit stays
            ' False. The connection ID and domain name then keep the values from the lookup above.
            If Not objDomainSelectionInfo Is Nothing Then
                If objDomainSelectionInfo.IsDomainSelectionValid Then
                    strConnectionIDAdded = String.Empty
                    strConnectionIDAdded = objDomainSelectionInfo.ConnectionObjectID
                    ' An empty connection ID or domain name from the wizard is logged and sets
                    ' blnErrorExit, which stops the report form from being created.
                    If String.IsNullOrEmpty(strConnectionIDAdded) = True Then
                        StartupHelpers.WriteToLog(0, "ConnectionObjectID is empty", "mdiEVRENO", "mnuFileNewForestReport_Click", "")
                        blnErrorExit = True
                    End If
                    strDomainName = String.Empty
                    strDomainName = objDomainSelectionInfo.DomainName
                    If String.IsNullOrEmpty(strDomainName) = True Then
                        StartupHelpers.WriteToLog(0, "Domain Name is empty", "mdiEVRENO", "mnuFileNewForestReport_Click", "")
                        blnErrorExit = True
                    End If
                End If
            Else
                blnErrorExit = False
            End If

            If Not blnErrorExit Then
                ' All five wizard outputs below are assigned to the form before each is checked.
                ' Any empty value is logged and sets blnErrorExit, and the form is then not shown.
                frmForestReportForm = New ForestReportForm
                frmForestReportForm.CurrentConnectionObjectID = strConnectionIDAdded
                frmForestReportForm.CurrentDomainName = strDomainName

                ' strCustomReportName is reused as a scratch variable for each of the five wizard
                ' outputs checked below, not only for the report name.
                strCustomReportName = ""
                strCustomReportName = objReportSelectionInfo.CustomReportName
                frmForestReportForm.CurrentReportName = strCustomReportName
                If String.IsNullOrEmpty(strCustomReportName) = True Then
                    StartupHelpers.WriteToLog(0, "CustomReportName is empty", "mdiEVRENO", "mnuFileNewForestReport_Click", "")
                    blnErrorExit = True
                End If

                strCustomReportName = ""
                strCustomReportName = objReportSelectionInfo.ReportID
                frmForestReportForm.CurrentReportID = strCustomReportName
                If String.IsNullOrEmpty(strCustomReportName) = True Then
                    StartupHelpers.WriteToLog(0, "ReportID is empty", "mdiEVRENO", "mnuFileNewForestReport_Click", "")
                    blnErrorExit = True
                End If

                strCustomReportName = ""
                strCustomReportName = objReportSelectionInfo.TargetServerName
                frmForestReportForm.CurrentHostName = strCustomReportName
                If String.IsNullOrEmpty(strCustomReportName) = True Then
                    StartupHelpers.WriteToLog(0, "TargetServerName is empty", "mdiEVRENO", "mnuFileNewForestReport_Click", "")
                    blnErrorExit = True
                End If

                strCustomReportName = ""
                strCustomReportName = objReportSelectionInfo.ADObjectDisplayName
                frmForestReportForm.CurrentADObjectDisplayName = strCustomReportName
                If String.IsNullOrEmpty(strCustomReportName) = True Then
                    StartupHelpers.WriteToLog(0, "ADObjectDisplayName is empty", "mdiEVRENO", "mnuFileNewForestReport_Click", "")
                    blnErrorExit = True
                End If

                strCustomReportName = ""
                strCustomReportName = objReportSelectionInfo.ADObjectClassName
                frmForestReportForm.CurrentADObjectClassName = strCustomReportName
                If String.IsNullOrEmpty(strCustomReportName) = True Then
                    StartupHelpers.WriteToLog(0, "ADObjectClassName is empty", "mdiEVRENO", "mnuFileNewForestReport_Click", "")
                    blnErrorExit = True
                End If


                ' Reached with blnErrorExit False only when none of the five checks above logged
                ' an empty value.
                If Not blnErrorExit Then
                    '' MDI change - To avoid flicker, show the child form first and do the filling of UI and grid later.
                    frmForestReportForm.Show()
                    frmForestReportForm.Refresh()
                    frmForestReportForm.CollectData(False)
                End If
            End If
        Else
            ''If user clicks cancel on report selection form, then remove the connection clicking on 'New Window' button.
            If strConnectionIDAdded <> strConnectionObjectID Then
                ' For example, if the last ID is "C1" and the lookup added "C2", canceling removes
                ' "C2". If nothing was added, both are "C1", and the existing connection is kept.
                ReportConstants.gobjConnectionMGR.RemoveConnection(strConnectionIDAdded)
            End If
        End If

' Shared exit for the normal path and the error handler; both clear the two selection references
' here before leaving.
NewForestReport_Exit:
        objDomainSelectionInfo = Nothing
        objReportSelectionInfo = Nothing
        Exit Sub
NewForestReport_Error:
        ' Logs the error number and description with this handler's name. Resume then clears the
        ' error and continues at the exit label.
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mdiEVRENO", "mnuFileNewForestReport_Click", "")
        Resume NewForestReport_Exit
    End Sub
#End Region
    ''' <summary>
    ''' The click handlers below forward to other handlers with a fixed menu item as sender and a
    ''' new EventArgs. What each one opens is given by its call, not by its own name.
    ''' </summary>
    Private Sub HandleNewReportClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles objectreports.Click
        Call mnuFileNewReport_Click(mnuFileNewReport, New System.EventArgs())
    End Sub
    Private Sub HandleNewInsightReportClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles insightreports.Click
        Call mnuFileNewInsightReport_Click(mnuFileNewInsightReport, New System.EventArgs())
    End Sub
    Private Sub HandleNewCustomReportClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DaosMenuItem.Click
        ' Opens the AD summary report through OpenADSummaryReport, with CopyMenuItem as sender.
        Call OpenADSummaryReport(CopyMenuItem, New System.EventArgs())
    End Sub
    Private Sub HandleEditCustomReportClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewMenuItem.Click
        ' Opens the quick reports view through OpenQuickReports, the same call that the
        ' Quickreport item makes.
        Call OpenQuickReports(CopyMenuItem, New System.EventArgs())
    End Sub
    Private Sub HandleNewForestReportClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles forestreports.Click
        Call mnuFileNewForestReport_Click(mnuFileNewForestReport, New System.EventArgs())
    End Sub
    Private Sub HandleNewPermissionsReportClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles permissionsreports.Click
        Call mnuFileNewPermissionsReport_Click(mnuFileNewPermissionsReport, New System.EventArgs())
    End Sub
    ''' <summary>
    ''' Clicking customreportsmanagerbig runs this empty handler, so the click has no effect.
    ''' </summary>
    Private Sub HandleNoOpClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles customreportsmanagerbig.Click
    End Sub
    Private Sub HandleEditCustomReportFromMenu(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Quickreport.Click
        Call OpenQuickReports(CopyMenuItem, New System.EventArgs())
    End Sub
    Private Sub HandleExportObjectReportsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZoomMenuItem.Click
        Call mnuPowerExportObjectReports_Click(mnuPowerExportObjectReports, New System.EventArgs())
    End Sub
    Private Sub HandleNewReportWizardClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserMenuItem.Click
        Call ShowNewReportDialog(RedoMenuItem, New System.EventArgs())
    End Sub
    Private Sub HandleOpenReportClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LogMenuItem.Click
        ' Calls OpenPowerExport with RedoMenuItem as sender.
        Call OpenPowerExport(RedoMenuItem, New System.EventArgs())
    End Sub
    Private Sub HandleExportForestReportsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LayoutMenuItem.Click
        Call mnuPowerExportForestReports_Click(mnuPowerExportForestReports, New System.EventArgs())
    End Sub
    Private Sub HandleExportPermissionsReportsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportPdfMenuItem.Click
        Call mnuPowerExportPermissionsReports_Click(mnuPowerExportPermissionsReports, New System.EventArgs())
    End Sub
    Private Sub HandleExportCustomReportsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DebugMenuItem.Click
        ' Passes its own sender and EventArgs through unchanged, unlike the other forwarders.
        Call ShowCustomReportsWizard(sender, e)
    End Sub
    Private Sub HandleExportScheduledTasksClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScheduledTasks.Click
        Call mnuPowerExportScheduledTasks_Click(mnuPowerExportScheduledTasks, New System.EventArgs())
    End Sub
#End Region
#Region "Connect As"
    ''' <summary>
    ''' Connect As for the active report window. It finds the child's current connection ID by form
    ''' Name and cast, and shows ConnectAsForm for that connection's context. Unless the login was
    ''' canceled, it then pushes the context's DNS domain name into the child. frmADSummary and
    ''' ADSummaryDetails supply an ID but are not in the second Select Case, so their DNS name is
    ''' not set here.
    ''' </summary>
    Private Sub ConnectActiveReportAs(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PopupGridExtraItem.Click
        Dim objUserContextInfoEx As ReportPropertyStore = Nothing
        Dim strConnectionObjectID As String = ""
        Me.Refresh()
        Dim strDNSDomainName As String
        Dim strFormName As String
        If Not ActiveMdiChild Is Nothing Then
            strFormName = ActiveMdiChild.Name
            ' A child whose Name is not listed leaves the ID as "", and that empty ID is what
            ' GetConnectionObject is then given.
            Select Case strFormName
                Case "frmADReports"
                    strConnectionObjectID = CType(ActiveMdiChild, ADReportsForm).CurrentConnectionObjectID
                Case "frmForestReports"
                    strConnectionObjectID = CType(ActiveMdiChild, ForestReportForm).CurrentConnectionObjectID
                Case "frmCustomReports"
                    strConnectionObjectID = CType(ActiveMdiChild, CustomReportForm).CurrentConnectionObjectID
                Case "frmPermissionsReports"
                    strConnectionObjectID = CType(ActiveMdiChild, PermissionsReportForm).CurrentConnectionObjectID
                Case "frmBuiltinReport"
                    strConnectionObjectID = CType(ActiveMdiChild, BuiltinReportForm).CurrentConnectionObjectID
                Case "frmInsightReports"
                    strConnectionObjectID = CType(ActiveMdiChild, InsightReportForm).CurrentConnectionObjectID
                Case "frmADSummary"
                    strConnectionObjectID = CType(ActiveMdiChild, EVRENO.frmADSummary).CurrentConnectionObjectID
                Case "ADSummaryDetails"
                    strConnectionObjectID = CType(ActiveMdiChild, EVRENO.ADSummaryDetails).CurrentConnectionObjectID
                Case "frmQuickReports"
                    strConnectionObjectID = CType(ActiveMdiChild, EVRENO.frmQuickReports).CurrentConnectionObjectID
            End Select
            ' The dialog is shown only when the lookup succeeds. The canceled flag and the DNS
            ' domain name are then read back from objUserContextInfoEx after it closes.
            If ReportConstants.gobjConnectionMGR.GetConnectionObject(strConnectionObjectID, objUserContextInfoEx) Then
                My.Forms.ConnectAsForm.gUserContextInfoEx = objUserContextInfoEx
                My.Forms.ConnectAsForm.ShowDialog()
            End If
            ' When objUserContextInfoEx is Nothing, AndAlso skips the GetInfo call. The canceled
            ' flag is turned into a Boolean by late conversion under Option Strict Off.
            If objUserContextInfoEx IsNot Nothing AndAlso Not objUserContextInfoEx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled) Then
                strDNSDomainName = CStr(objUserContextInfoEx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName))
                ' An empty DNS domain name leaves the child's current setting untouched.
                If Not String.IsNullOrEmpty(strDNSDomainName) Then
                    Select Case strFormName
                        Case "frmADReports"
                            CType(ActiveMdiChild, ADReportsForm).SetDNSNameforSelectedDomain = strDNSDomainName
                        Case "frmForestReports"
                            CType(ActiveMdiChild, ForestReportForm).SetDNSNameforSelectedDomain = strDNSDomainName
                        Case "frmCustomReports"
                            CType(ActiveMdiChild, CustomReportForm).SetDNSNameforSelectedDomain = strDNSDomainName
                        Case "frmPermissionsReports"
                            CType(ActiveMdiChild, PermissionsReportForm).SetDNSNameforSelectedDomain = strDNSDomainName
                        Case "frmBuiltinReport"
                            CType(ActiveMdiChild, BuiltinReportForm).SetDNSNameforSelectedDomain = strDNSDomainName
                        Case "frmInsightReports"
                            CType(ActiveMdiChild, InsightReportForm).SetDNSNameforSelectedDomain = strDNSDomainName
                        Case "frmQuickReports"
                            CType(ActiveMdiChild, EVRENO.frmQuickReports).SetDNSNameforSelectedDomain = strDNSDomainName
                    End Select
                End If
            End If
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Runs once when the main form loads. It hides the toolbar and action pane, closes the splash
    ''' form, points context help at the program's help file, and resets the pane flags. It then
    ''' applies edition and license settings, disables menus when no report window is counted, and
    ''' sets pane visibility from the saved AutoHideMode value. Finally it loads the tree, the tips
    ''' and the settings tables.
    ''' </summary>
    Private Sub InitializeMainForm(ByVal eventsender As System.Object, ByVal eventargs As System.EventArgs) Handles MyBase.Load
        ' With Resume Next, a step that fails during start-up is skipped and the remaining steps
        ' still run.
        On Error Resume Next
        ReportToolBar.Visible = False
        fraActionPane.Visible = False
        My.Forms.frmSplash.Close()
        ContextHelp.HelpNamespace = StartupHelpers.ProgramFilePath("EVRENO.CHM", True)

        _isActionPaneVisible = False
        _isGridLoaded = False
        _isAutoHideEnabled = True
        ' Assigning MdiWindowListItem makes the Window menu list the open MDI children
        ' automatically.
        Me.MainMenu1.MdiWindowListItem = Me.mnuWindow
        Me.HoverMenuItem.Text = "Switch to Standard Edition"
        Me.HoverMenuItem.Tag = "1"
        Me.TerminalService.Text = "Terminal Services" & vbCrLf & "Reports"
        ReportFunctions.InitializeAppStartUpTable(ReportConstants.gdtStartUpTable)

        RefreshEditionMenu()
        ' The items of the edition that the start read, and the built-in reports' store.
        ApplyLicenseVisibility(StartupHelpers.gLicenseTypeValue)
        ReportFunctions.SetToolBarButtonsImage(tbrMain, ImgToolBar)
        ' Passing False means the menu items are disabled only when giActiveWindowsCount is 0.
        UpdateMenuEnabledState(False)

        ' With the action-pane menu item checked, an AutoHideMode of True runs the auto-hide
        ' handler and keeps both the pane and the toolbar hidden, with _actionPaneShown False;
        ' otherwise only the toolbar is hidden. With it unchecked, the pane is hidden and
        ' _actionPaneActive takes the AutoHideMode value.
        If mnuActionPane.Checked = True Then
            If ReportFunctions.ApplicationSettingsValue("AutoHideMode") = True Then
                mnuAutoHideActionPane_Click(Me.PreviewPictureBox, New System.EventArgs())
                ReportToolBar.Visible = False
                fraActionPane.Visible = False
                _actionPaneShown = False
            Else
                ReportToolBar.Visible = False
            End If
        Else
            fraActionPane.Visible = False
            _actionPaneActive = ReportFunctions.ApplicationSettingsValue("AutoHideMode")
        End If
        ' Repaints the form before the tree update, the tips check and the settings-table load
        ' run.
        Me.Refresh()
        UpdateAzureTvwActionStandard()
        CheckLicenseAndShowTips(Me, New System.EventArgs())
        LoadSettingsTables()
    End Sub
End Class
End Namespace
