' Drives the Azure AD side of the main form: showing the Azure action pane, opening reports from
' the Azure tree, scheduling reports, and keeping audit log report definitions. Report choices are
' kept in shared fields (SelectedReport, SelectedReportTableName, SelectedReportNode and the
' audit/saved flags), which tree clicks and the audit wizard fill in. AzureReportsOpen then reads
' those fields and runs a fixed sequence: locate the tenant database, create the database or table
' if needed, collect data, and show the display form. Audit log definitions live in the
' tblAuditLogSettings table of ServerSettings.XML. The tree's Audit Log children are rebuilt from
' that table, and the edit, delete and schedule actions all read it back.
Imports VB = Microsoft.VisualBasic
#Region "Imports Directives"
Imports System
Imports System.Linq
Imports System.Data.SqlClient
#End Region

Namespace Reporting
Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shows the Azure action frame. If the toolbar, pane and shown flag are all already set, it
    ''' only brings that frame to the front. Otherwise it puts the Azure frame over the standard one
    ''' and makes the pane visible, and toggles the pane only when it is not yet shown. If there is
    ''' no tenant or user yet, it asks for a connection and then repeats the same pane steps.
    ''' </summary>
    Private Sub OnAzureActionPaneClick(ByVal e As Object, ByVal o As System.EventArgs) Handles StopButton.Click
        If ReportToolBar.Visible = True And fraActionPane.Visible = True And _actionPaneShown = True Then
            AzurefraStandardAction.BringToFront()
        Else
            _actionPaneActive = True
            fraStandardAction.SendToBack()
            AzurefraStandardAction.BringToFront()
            ReportToolBar.Visible = True
            fraActionPane.Visible = True
            ' Calling the toggle handler only while _actionPaneShown is False keeps a pane that is
            ' already open from being toggled shut.
            If _actionPaneShown = False Then
                OnActionPaneToggleClick(e, New System.EventArgs)
            End If
        End If

        ' Either value missing counts as not connected, so the connection dialog opens if the
        ' tenant or the user name is empty.
        If String.IsNullOrEmpty(ReportFunctions.AzureTenantName) = True Or String.IsNullOrEmpty(ReportFunctions.AzureUserName) = True Then
            Dim AzureDomainSelection As New DomainSelectionInfo()

            Dim SelectedAzureTenantProperty As New frmConnectionManager

            SelectedAzureTenantProperty.lblDescription.Text = String.Empty
            SelectedAzureTenantProperty.lblDescription.Text = "Use this Configuration Settings to manage Azure AD through EVRENO. Click Add to add a new Azure AD Tenant. Select an Azure AD Tenant in the list to Edit/Delete connection and connect to Azure AD."
            SelectedAzureTenantProperty.DomainSelectionObject = AzureDomainSelection
            ' Removes the non-Azure configuration nodes and preselects AzureADReport, so this
            ' dialog shows only the Azure tenant settings.
            SelectedAzureTenantProperty.TvwADReportConfiguration.Nodes.Remove(SelectedAzureTenantProperty.TvwADReportConfiguration.Nodes("ADReport"))
            SelectedAzureTenantProperty.TvwADReportConfiguration.Nodes.Remove(SelectedAzureTenantProperty.TvwADReportConfiguration.Nodes("EMailSettings"))
            SelectedAzureTenantProperty.TvwADReportConfiguration.Nodes.Remove(SelectedAzureTenantProperty.TvwADReportConfiguration.Nodes("ProfileManager"))
            SelectedAzureTenantProperty.SelectedNode = "AzureADReport"
            SelectedAzureTenantProperty.TvwADReportConfiguration.Select()
            SelectedAzureTenantProperty.ShowDialog()

            ' Both values are checked again after the modal dialog closes; if either is still
            ' empty, the pane setup stops here.
            If String.IsNullOrEmpty(ReportFunctions.AzureUserName) = True Or String.IsNullOrEmpty(ReportFunctions.AzureTenantName) = True Then
                Exit Sub
            End If

            If ReportToolBar.Visible = True And fraActionPane.Visible = True And _actionPaneShown = True Then
                AzurefraStandardAction.BringToFront()
            Else
                _actionPaneActive = True
                fraStandardAction.SendToBack()
                AzurefraStandardAction.BringToFront()
                ReportToolBar.Visible = True
                fraActionPane.Visible = True

                If _actionPaneShown = False Then
                    OnActionPaneToggleClick(e, New System.EventArgs)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles every mouse click in the Azure report tree. A right click on a saved audit report
    ''' opens the Edit/Delete menu. A click on the Audit Log root or its "Add New Activity Report"
    ''' child opens the audit wizard. Any other child becomes the selected report and is opened,
    ''' after asking for a connection first if none exists.
    ''' </summary>
    Private Sub OnAzureTreeNodeClick(ByVal e As Object, ByVal o As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles AzureTvwActionStandard.NodeMouseClick
        If o.Node.Parent IsNot Nothing Then
            ' The context menu is offered only for children of Audit Log, on a right click, and
            ' never for the "Add New Activity Report" entry.
            If o.Node.Parent.Text = "Audit Log" Then
                If o.Button = Windows.Forms.MouseButtons.Right Then
                    If o.Node.Text = "Add New Activity Report" Then
                    Else
                        ToolStripContextMenu.Items.Clear()
                        ToolStripContextMenu.Items.Add("Edit Report...")
                        ToolStripContextMenu.Items.Add("Delete Report...")
                        ' The node text is kept in _contextNodeText because
                        ' OnAuditReportMenuItemClicked uses it later to find the row to edit or
                        ' delete.
                        _contextNodeText = Nothing
                        _contextNodeText = o.Node.Text
                        ToolStripContextMenu.Show(Me.AzureTvwActionStandard, Me.AzureTvwActionStandard.PointToClient(System.Windows.Forms.Cursor.Position))
                        Exit Sub
                    End If
                End If
            End If
        End If
        ' strRootNodeText stays Nothing for ordinary report nodes; the branch near the end uses
        ' that to choose between the wizard and the report.
        Dim strRootNodeText As String = Nothing

        If o.Node.Parent Is Nothing Then
            strRootNodeText = o.Node.Text
            If strRootNodeText = "Audit Log" Then
                ' _auditLogCollapsed is set by the expand and collapse handlers below. The first
                ' root click after such a change only clears the flag and returns, so expanding or
                ' collapsing Audit Log does not also open the wizard.
                If _auditLogCollapsed = True Then
                    _auditLogCollapsed = False
                    Exit Sub
                End If
            Else
                ' Root nodes other than Audit Log do nothing when clicked.
                Exit Sub
            End If
        Else
            ' Setting the root name here makes strRootNodeText non-Nothing, so the steps below
            ' open the audit-log wizard instead of a report.
            If o.Node.Text = "Add New Activity Report" Then
                strRootNodeText = "Audit Log"
            ElseIf o.Node.Parent.Text = "Audit Log" Then
                Dim dtReportsTable As New DataTable

                Dim strXMLPath As String = "ServerSettings.XML"
                ' Reads the stored audit report definitions so the clicked child can be matched to
                ' a saved report by its Report Name column.
                Call EVRENOManager60.Support.Common.GetDataFromXML(EVRENOManager60.Support.Common.CurrentPath(strXMLPath), dtReportsTable, "tblAuditLogSettings")

                If dtReportsTable.Rows.Count > 0 Then
                    For i As Integer = 0 To dtReportsTable.Rows.Count - 1
                        ' On a match, only the audit flag is set; the table and report fields are
                        ' filled in further down from the node text.
                        If o.Node.Text = dtReportsTable.Rows(i).Item("Report Name") Then
                            _isAuditLogReport = True
                            Exit For
                        End If
                    Next
                End If
            Else
                ' A standard report gets its table from the node Tag, its parent table from the
                ' parent Tag, and its key from the node Name, all before any connection check.
                _isAuditLogReport = False
                SelectedReport = o.Node.Name
                SelectedReportTableName = o.Node.Tag
                SelectedReportNode = o.Node.Parent.Name
                SelectedReportNodeTableName = o.Node.Parent.Tag
                SelectedReportNameToDisplay = o.Node.Text
            End If
        End If

        ' The node is selected in code because AzureReportsOpen reads
        ' AzureTvwActionStandard.SelectedNode, not the node from the event.
        AzureTvwActionStandard.SelectedNode = o.Node

        If AzureTvwActionStandard.SelectedNode IsNot Nothing Then
            ' The same connection check as in the pane handler. Unless both tenant and user are
            ' set after the dialog, nothing opens.
            If String.IsNullOrEmpty(ReportFunctions.AzureTenantName) = True Or String.IsNullOrEmpty(ReportFunctions.AzureUserName) = True Then
                Dim AzureDomainSelection As New DomainSelectionInfo()

                Dim SelectedAzureTenantProperty As New frmConnectionManager

                SelectedAzureTenantProperty.lblDescription.Text = String.Empty
                SelectedAzureTenantProperty.lblDescription.Text = "Use this Configuration Settings to manage Azure AD through EVRENO. Click Add to add a new Azure AD Tenant. Select an Azure AD Tenant in the list to Edit/Delete connection and connect to Azure AD."
                SelectedAzureTenantProperty.DomainSelectionObject = AzureDomainSelection
                SelectedAzureTenantProperty.TvwADReportConfiguration.Nodes.Remove(SelectedAzureTenantProperty.TvwADReportConfiguration.Nodes("ADReport"))
                SelectedAzureTenantProperty.TvwADReportConfiguration.Nodes.Remove(SelectedAzureTenantProperty.TvwADReportConfiguration.Nodes("EMailSettings"))
                SelectedAzureTenantProperty.TvwADReportConfiguration.Nodes.Remove(SelectedAzureTenantProperty.TvwADReportConfiguration.Nodes("ProfileManager"))
                SelectedAzureTenantProperty.SelectedNode = "AzureADReport"
                SelectedAzureTenantProperty.TvwADReportConfiguration.Select()
                SelectedAzureTenantProperty.ShowDialog()

                If String.IsNullOrEmpty(ReportFunctions.AzureUserName) = True Or String.IsNullOrEmpty(ReportFunctions.AzureTenantName) = True Then
                    Exit Sub
                End If

                ' strRootNodeText is set only for the Audit Log root or the "Add New Activity
                ' Report" entry. Every other node opens a report.
                If strRootNodeText IsNot Nothing Then
                    OpenAzureAuditReports()
                Else
                    If _isAuditLogReport Then
                        ' An audit report's table name is "tbl" plus the node text. For example,
                        ' the node "Weekly Signins" gives table "tblWeekly Signins", and the text
                        ' is also used as report key and display name.
                        SelectedReportTableName = "tbl" + o.Node.Text
                        SelectedReportNode = o.Node.Parent.Name
                        SelectedReport = o.Node.Text
                        SelectedReportNameToDisplay = o.Node.Text
                    End If

                    AzureReportsOpen()
                End If

            Else
                ' If already connected, the same choice is made without the dialog: wizard for the
                ' Audit Log root or the add entry, report for any other child.
                If strRootNodeText IsNot Nothing Then
                    OpenAzureAuditReports()
                Else
                    If _isAuditLogReport Then
                        SelectedReportTableName = "tbl" + o.Node.Text
                        SelectedReportNode = o.Node.Parent.Name
                        SelectedReport = o.Node.Text
                        SelectedReportNameToDisplay = o.Node.Text
                    End If

                    AzureReportsOpen()
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Standard (non-Azure) tree clicks select the node and pass on to OnActionTreeNodeSelected,
    ''' with ActionButton as the sender.
    ''' </summary>
    Private Sub OnStandardTreeNodeClick(ByVal e As Object, ByVal o As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TvwActionStandard.NodeMouseClick
        TvwActionStandard.SelectedNode = o.Node
        If TvwActionStandard.SelectedNode IsNot Nothing Then Call OnActionTreeNodeSelected(ActionButton, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' Opens the currently selected Azure report, in order: path, database and table, collection,
    ''' display. It relies on the selection fields and on a selected tree node being present.
    ''' </summary>
    Public Sub AzureReportsOpen()
        Dim dataBasePath As String = Nothing
        Dim dtReports As New DataTable
        If AzureTvwActionStandard.SelectedNode.Name IsNot Nothing Then
            ' Builds the tenant's database path from the tenant name;
            ' CheckandCreateDatabaseandTable needs this path before any data is collected.
            GetdataBasePath(ReportFunctions.AzureTenantName, dataBasePath)
            CheckandCreateDatabaseandTable(dataBasePath, SelectedReportTableName, ReportFunctions.AzureTenantName, SelectedReportNode)
            CollectionandStoreValues()

            ' UserPermissions opens only if the user-pick dialog in CollectionandStoreValues set
            ' IsCollected; an empty pick shows nothing. Other reports always go on to display.
            If SelectedReport = "UserPermissions" Then
                If IsCollected = True Then
                    DisplayValues()
                Else
                    Exit Sub
                End If
            Else
                DisplayValues()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Makes sure the report table exists before collection. If the database file and table both
    ''' exist, nothing is done. If the file exists without the table, the tenant database is built
    ''' for the report node. If the file is missing, it is created first and then built.
    ''' </summary>
    Public Sub CheckandCreateDatabaseandTable(ByVal path As String, ByVal TableName As String, ByVal SelectedTenantName As String, ByVal AccessReportNode As String)

        Try
            If EVRENOManager60.Support.Common.CheckDBName(path) = True Then
                If EVRENOManager60.Support.Common.TableExists(path, TableName) = True Then
                Else
                    ' CreateDataBase is given the tenant and the report node, not the table name,
                    ' so what it builds depends on the report node.
                    Call EVRENOManager60.ADObjectInfoBase.CreateDataBase(SelectedTenantName, path, AccessReportNode)
                End If
            Else
                ' A missing file is created with CreateMDB before CreateDataBase fills it.
                ReportFunctions.CreateMDB(path)
                Call EVRENOManager60.ADObjectInfoBase.CreateDataBase(SelectedTenantName, path, AccessReportNode)
            End If
        Catch ex As Exception
            ' Errors are logged and not raised again, so AzureReportsOpen still goes on to
            ' collection and display.
            StartupHelpers.WriteToLog(0, ex.Message, "mdiEVRENO", "CheckandCreateDatabaseandTable", "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the tenant database path through the ByRef Path argument. It joins the application
    ''' path, a backslash, the tenant name and ".ark"; for example, tenant "TenantA" gives "&lt;app
    ''' path&gt;\TenantA.ark".
    ''' </summary>
    Public Sub GetdataBasePath(ByVal TenantName As String, ByRef Path As String)
        Dim AzureStrAppPath As String = Nothing
        If String.IsNullOrEmpty(AzureStrAppPath) = True Then Dim ResetPath As String = "" : AzureStrAppPath = EVRENOManager60.Support.Common.CurrentPath(ResetPath)
        Path = AzureStrAppPath + "\" + TenantName + ".ark"
    End Sub

    ''' <summary>
    ''' Fills a report collection object from the form's selection state and decides whether fresh
    ''' data must be collected. Some reports reuse rows already stored in the tenant database.
    ''' </summary>
    Public Sub CollectionandStoreValues()

        Dim objAzureReportCollection As New MelteRio.AzureReportCollection
        Try
            Dim AzuredataBasePath As String = Nothing
            With objAzureReportCollection
                .AppPath = EVRENOManager60.Support.Common.CurrentPath("")
                .SettingsPath = EVRENOManager60.Support.Common.CurrentPath("ServerSettings.XML")
                ' The audit flag and saved flag are passed along, so CollectUnmanagedAuditReport
                ' and OpenAzureAuditReports must set them before this runs.
                .IsCustomReport = _isAuditLogReport
                .SelectedReportTableName = Me.SelectedReportTableName
                .SelectedReportParentTableName = Me.SelectedReportNodeTableName
                .TenantName = ReportFunctions.AzureTenantName
                .ReportNodeName = Me.SelectedReportNode
                .ReportNodeValue = Me.SelectedReport
                .UserName = ReportFunctions.AzureUserName
                .SavedReport = _isSavedReport
                ' AzuredataBasePath is passed to GetDataBaseLocation and then used below for the
                ' table-exists and row checks.
                .GetDataBaseLocation(AzuredataBasePath)
            End With

            ' For UserPermissions the user must pick accounts first. The wait cursor covers
            ' DisplayDialog's setup, and ShowDialog then blocks until the pick is done.
            If SelectedReport = "UserPermissions" Then
                Me.Cursor = Cursors.WaitCursor
                Dim objFilterCriteria As New EVRENO.AzureFilterCriteria
                objFilterCriteria.UserName = ReportFunctions.AzureUserName
                objFilterCriteria.DisplayDialog()
                Me.Cursor = Cursors.Default
                objFilterCriteria.ShowDialog()

                objAzureReportCollection.selectedUser = objFilterCriteria.ListofSelectedUser

                ' No selected users means IsCollected is False and the method returns before any
                ' collection; AzureReportsOpen then shows nothing.
                If objAzureReportCollection.selectedUser.Count > 0 Then
                    IsCollected = True
                Else
                    IsCollected = False
                    Exit Sub
                End If
            End If

            ' Collection runs when the table is missing or empty. When the table has rows, only
            ' the four time-sensitive reports listed below are collected again; all others show
            ' their stored rows.
            If EVRENOManager60.Support.Common.TableExists(AzuredataBasePath, SelectedReportTableName) = True Then
                If objAzureReportCollection.CheckTableContainsRows(AzuredataBasePath, SelectedReportTableName) = True Then
                    If SelectedReport = "RecentlyCreatedUsers" Or SelectedReport = "RecentlyCreatedGroups" Or SelectedReport = "RecentUserLogon" Or SelectedReport = "UserPermissions" Then
                        objAzureReportCollection.CollectData()
                    End If
                Else
                    objAzureReportCollection.CollectData()
                End If
            Else
                objAzureReportCollection.CollectData()
            End If
            ' Runs only if no exception occurred, so one saved-report open does not carry the flag
            ' into the next collection.
            _isSavedReport = False

        Catch ex As Exception
            StartupHelpers.WriteToLog(0, ex.Message, "Azure Report", "Collection and Store Values", "")
        Finally
            If objAzureReportCollection IsNot Nothing Then
                objAzureReportCollection = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Opens the report viewer as an MDI child of this form, maximized, and copies every selection
    ''' field into it. Errors are logged, not raised.
    ''' </summary>
    Public Sub DisplayValues()
        Dim AzureReportDisplay As New EVRENO.AzureReportDisplay
        Try
            AzureReportDisplay.MdiParent = Me
            AzureReportDisplay.TenantName = ReportFunctions.AzureTenantName
            AzureReportDisplay.UserName = ReportFunctions.AzureUserName
            AzureReportDisplay.SelectedReportNodeTableName = SelectedReportNodeTableName
            AzureReportDisplay.SelectedReportNode = Me.SelectedReportNode
            AzureReportDisplay.SavedReport = _isSavedReport
            AzureReportDisplay.SelectedReport = Me.SelectedReport
            AzureReportDisplay.SelectedReportParent = Me.SelectedReportNode
            AzureReportDisplay.SelectedReportTablename = Me.SelectedReportTableName
            AzureReportDisplay.SelectedReportTableParent = Me.SelectedReportNodeTableName
            AzureReportDisplay.SelectedReportnametoDisplay = Me.SelectedReportNameToDisplay
            AzureReportDisplay.IsCustomReport = _isAuditLogReport

            If SelectedReportNameToDisplay IsNot Nothing Then
                ' This test uses the display names with spaces, unlike the node keys tested in
                ' CollectionandStoreValues. Only these three reports get the days selector.
                If SelectedReportNameToDisplay = "Recently Created Users" Or SelectedReportNameToDisplay = "Recently Deleted Users" Or SelectedReportNameToDisplay = "Recently Created Groups" Then
                    AzureReportDisplay.DaysLabel.Visible = True
                    AzureReportDisplay.NumberOfDaysCombo.Visible = True
                    AzureReportDisplay.refreshdays = True
                    ' Setting index 0 after refreshdays is True starts the combo on its first
                    ' entry.
                    AzureReportDisplay.NumberOfDaysCombo.SelectedIndex = 0

                End If
            End If
            AzureReportDisplay.WindowState = FormWindowState.Maximized
            AzureReportDisplay.BringToFront()
            AzureReportDisplay.Show()
        Catch ex As Exception
            StartupHelpers.WriteToLog(0, ex.Message, "Main form", "Display Values", "")
        End Try
    End Sub

#Region "Scheduling Reports - Azure Reports"

    ''' <summary>
    ''' Each schedule menu handler passes an Azure tree root node name and its report type to
    ''' ScheduleReportforAzureAD.
    ''' </summary>
    Private Sub OnScheduleAzureUsersClick(ByVal e As Object, ByVal o As System.EventArgs) Handles StatusMenuItem.Click
        Call ScheduleReportforAzureAD("AzureUsers", EVRENOManager60.Support.Common.ReportTypeEnum.AzureUserReport)
    End Sub
    Private Sub OnScheduleAzureGroupsClick(ByVal e As Object, ByVal o As System.EventArgs) Handles HistoryMenuItem.Click
        Call ScheduleReportforAzureAD("AzureGroups", EVRENOManager60.Support.Common.ReportTypeEnum.AzureGroupReport)
    End Sub

    Private Sub OnScheduleAzureContactsClick(ByVal e As Object, ByVal o As System.EventArgs) Handles FavoritesMenuItem.Click
        Call ScheduleReportforAzureAD("AzureContacts", EVRENOManager60.Support.Common.ReportTypeEnum.AzureContactReport)
    End Sub
    Private Sub OnScheduleAzureDomainsClick(ByVal e As Object, ByVal o As System.EventArgs) Handles NotificationsMenuItem.Click
        Call ScheduleReportforAzureAD("AzureDomains", EVRENOManager60.Support.Common.ReportTypeEnum.AzureDomainReport)
    End Sub

    Private Sub OnScheduleAzureRolesClick(ByVal e As Object, ByVal o As System.EventArgs) Handles ConfigMenuItem.Click
        Call ScheduleReportforAzureAD("AzureRoles", EVRENOManager60.Support.Common.ReportTypeEnum.AzureRolesReport)
    End Sub
    Private Sub OnScheduleTenantInformationClick(ByVal e As Object, ByVal o As System.EventArgs) Handles ThemeMenuItem.Click
        Call ScheduleReportforAzureAD("TenantInformation", EVRENOManager60.Support.Common.ReportTypeEnum.AzureTenantInfoReport)
    End Sub

    ''' <summary>
    ''' An audit log schedule is offered only when tblAuditLogSettings has at least one row;
    ''' otherwise a message explains how to create one.
    ''' </summary>
    Private Sub OnScheduleAuditLogClick(ByVal e As Object, ByVal o As System.EventArgs) Handles ReportMenuItem.Click
        Dim dtReportsTable As New DataTable

        Dim strXMLPath As String = "ServerSettings.XML"
        Call EVRENOManager60.Support.Common.GetDataFromXML(EVRENOManager60.Support.Common.CurrentPath(strXMLPath), dtReportsTable, "tblAuditLogSettings")

        If dtReportsTable.Rows.Count > 0 Then
            Call ScheduleReportforAzureAD("AuditLog", EVRENOManager60.Support.Common.ReportTypeEnum.AzureAuditLogReport)
        Else
            MessageBox.Show("There are no reports stored under Audit Log. Use Audit Log Under Azure AD Reports to create a new Audit Log report.", "Audit Log Report", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub
    ''' <summary>
    ''' Opens the export dialog in Create mode for one Azure report type. It copies the matching
    ''' root node of the Azure tree into the dialog's tree and moves task data to the temp database
    ''' first.
    ''' </summary>
    Public Sub ScheduleReportforAzureAD(ByVal SelectedReport As String, ByVal ReportType As EVRENOManager60.Support.Common.ReportTypeEnum)
        Dim objReportProperty_Click As New PowerExportForm
        Me.Refresh()
        Dim taskSettings As New ReportTaskState
        ' These task settings are handed to the dialog below after MoveDataForTask has used them.
        taskSettings.Mode = "Create"
        taskSettings.ReportType = ReportType
        taskSettings.IsAzureReport = True
        Dim objAzureNode As TreeNode
        ' Only root nodes are checked; a root whose Name matches the key is cloned with all its
        ' children.
        For Each objAzureNode In AzureTvwActionStandard.Nodes
            If objAzureNode.Name = SelectedReport Then
                PowerExportForm.SelectedNodeTreeview.Nodes.Add(objAzureNode.Clone)
            End If
        Next
        ' UpdateAzureTvwActionStandard always adds "Add New Activity Report" as the last Audit Log
        ' child. Removing the last child of the copy leaves only the saved audit reports to
        ' schedule.
        If SelectedReport = "AuditLog" Then
            Dim objCopiedRootNode As TreeNode
            Dim intLastChildIndex As Integer
            For Each objCopiedRootNode In PowerExportForm.SelectedNodeTreeview.Nodes
                intLastChildIndex = objCopiedRootNode.Nodes.Count - 1
                objCopiedRootNode.Nodes.RemoveAt(intLastChildIndex)
            Next
        End If
        ' Task data goes to the temporary database before the dialog opens, since the dialog works
        ' on that task.
        ReportFunctions.MoveDataForTask(ReportConstants.TaskDataMoveTarget.MoveTaskDataToTempDatabase, taskSettings)
        SetPowerExportSelection()
        PowerExportForm.gTaskSettings = taskSettings
        PowerExportForm.ShowDialog()
        ' The export form reference is cleared once the modal dialog returns.
        PowerExportForm = Nothing
    End Sub

#End Region

#Region "Azure Audit Log Report"

    ''' <summary>Represents a function to open AuditLog Report from Settings file.
    ''' </summary>
    Public Sub OpenAzureAuditReports()
        ' Runs the audit log wizard and stores its result in ServerSettings.XML. An unsaved report
        ' runs once through CollectUnmanagedAuditReport. A saved report is added to the tree and
        ' opened as a saved audit report.
        Dim dtReportsTable As New DataTable
        Dim objAuditReports As New EVRENO.AuditLogReports
        Dim objAzureAuditLogReportWizard As New EVRENO.AzureAuditLogReportWizard

        objAzureAuditLogReportWizard.ShowDialog()

        objAuditReports = objAzureAuditLogReportWizard.Report

        ' An empty report name from the wizard means there is no report to store or open, so
        ' nothing is written.
        If String.IsNullOrEmpty(objAuditReports.ReportName) Then
            Exit Sub
        End If

        ' Both branches write the definition to the settings table. Entries marked "Save Report"
        ' False are left out of the tree and can be removed by DeleteUnmanagedAuditReport.
        If Not objAuditReports.saveReport Then
            Dim strXMLPath As String = "ServerSettings.XML"
            Call EVRENOManager60.Support.Common.GetDataFromXML(EVRENOManager60.Support.Common.CurrentPath(strXMLPath), dtReportsTable, "tblAuditLogSettings")

            strXMLPath = "ServerSettings.XML"
            Call ReportFunctions.WriteAuditLogReportToXML(EVRENOManager60.Support.Common.CurrentPath(strXMLPath), dtReportsTable, objAuditReports, False)

            ' The unsaved report runs at once; the flags it sets are cleared again when that call
            ' returns.
            Call CollectUnmanagedAuditReport(objAuditReports)
        Else

            Dim strXMLPath As String = "ServerSettings.XML"
            Call EVRENOManager60.Support.Common.GetDataFromXML(EVRENOManager60.Support.Common.CurrentPath(strXMLPath), dtReportsTable, "tblAuditLogSettings")

            strXMLPath = "ServerSettings.XML"
            Call ReportFunctions.WriteAuditLogReportToXML(EVRENOManager60.Support.Common.CurrentPath(strXMLPath), dtReportsTable, objAuditReports, False)

            ' The tree is rebuilt before the report opens so the new saved report appears under
            ' Audit Log. Mono leaves no node selected once the clicked node is removed; Windows
            ' selects its parent, which AzureReportsOpen reads.
            Call UpdateAzureTvwActionStandard()
            AzureTvwActionStandard.SelectedNode = AzureTvwActionStandard.Nodes("AuditLog")

            ' Both flags stay True after the report opens; CollectionandStoreValues clears only
            ' _isSavedReport.
            _isAuditLogReport = True
            _isSavedReport = True
            SelectedReportTableName = "tbl" + objAuditReports.ReportName
            SelectedReportNode = "Audit Log"
            SelectedReport = objAuditReports.ReportName
            SelectedReportNameToDisplay = objAuditReports.ReportName

            ' Expanding Audit Log shows the new entry; the expand handler also sets
            ' _auditLogCollapsed.
            AzureTvwActionStandard.Nodes("AuditLog").Expand()


            Call AzureReportsOpen()

        End If
    End Sub

    ''' <summary>
    ''' Opens an audit report under a generic display name with both audit and saved flags set. The
    ''' Finally block always clears both flags, even on error, so later standard reports are not
    ''' handled as audit reports.
    ''' </summary>
    Public Sub CollectUnmanagedAuditReport(ByVal AuditLogSettings As EVRENO.AuditLogReports)
        Try
            SelectedReportTableName = "tbl" + AuditLogSettings.ReportName
            SelectedReportNode = "Audit Log"
            SelectedReport = AuditLogSettings.ReportName
            ' Unlike the saved path, the display name here is the fixed text "Audit Log Report"
            ' and not the report's own name.
            SelectedReportNameToDisplay = "Audit Log Report"
            _isAuditLogReport = True
            _isSavedReport = True
            Call AzureReportsOpen()
        Catch ex As Exception
            StartupHelpers.WriteToLog(0, ex.Message, "MDIARKAD", "CollectUnManagedAuditReport", "")
        Finally
            ' Both flags are cleared here even after a successful open, which undoes anything
            ' CollectionandStoreValues left set.
            _isSavedReport = False
            _isAuditLogReport = False
        End Try
    End Sub

    ''' <summary>Represents a function to delete unmanaged AuditLog Reports.
    ''' </summary>

    Public Sub DeleteUnmanagedAuditReport()

        ' Rows are gathered in a list first and removed afterwards, so the table is not changed
        ' while the query over it is still being enumerated.
        Dim rowsToRemove As New List(Of DataRow)
        Dim auditLogTable As New DataTable


        Dim strXMLPath As String = "ServerSettings.XML"
        Call EVRENOManager60.Support.Common.GetDataFromXML(EVRENOManager60.Support.Common.CurrentPath(strXMLPath), auditLogTable, "tblAuditLogSettings")

        If auditLogTable.Rows.Count > 0 Then

            ' Matches rows whose "Save Report" column compares equal to the text "False", which
            ' are the ones written by the unsaved path of OpenAzureAuditReports.
            Dim unsavedReports = From s In auditLogTable Where s.Item("Save Report") = "False" Select s

            If unsavedReports IsNot Nothing Then
                For Each unsavedRow As DataRow In unsavedReports
                    rowsToRemove.Add(unsavedRow)
                Next
            End If

            For Each rowToRemove As DataRow In rowsToRemove
                auditLogTable.Rows.Remove(rowToRemove)
            Next
        End If

        '' Write Back Records on Update
        strXMLPath = "ServerSettings.XML"
        ' The filtered table is written back even when it was empty or nothing was removed; no new
        ' report is passed.
        Call ReportFunctions.WriteAuditLogReportToXML(EVRENOManager60.Support.Common.CurrentPath(strXMLPath), auditLogTable, Nothing, False)
    End Sub

    ''' <summary>
    ''' Rebuilds the Audit Log children from the settings table. For example, rows A (saved), B
    ''' ("False") and C (saved) give children A, C, then "Add New Activity Report".
    ''' </summary>
    Public Sub UpdateAzureTvwActionStandard()
        Dim settingsTable As New DataTable
        Dim reportNames As New List(Of String)

        Dim strXMLPath As String = "ServerSettings.XML"
        Call EVRENOManager60.Support.Common.GetDataFromXML(EVRENOManager60.Support.Common.CurrentPath(strXMLPath), settingsTable, "tblAuditLogSettings")

        If settingsTable.Rows.Count > 0 Then
            For i As Integer = 0 To settingsTable.Rows.Count - 1
                ' Unsaved entries are skipped so only saved reports appear as tree nodes.
                If settingsTable.Rows(i).Item("Save Report") = "False" Then
                    Continue For
                Else : reportNames.Add(settingsTable.Rows(i).Item("Report Name").ToString)

                End If
            Next
        End If

        ' All existing children are cleared first, so repeated calls never duplicate nodes.
        AzureTvwActionStandard.Nodes("AuditLog").Nodes.Clear()
        If reportNames.Count > 0 Then
            For Each reportName As String In reportNames
                AzureTvwActionStandard.Nodes("AuditLog").Nodes.Add(reportName)
                AzureTvwActionStandard.ImageIndex = 7
                AzureTvwActionStandard.SelectedImageIndex = 7
            Next
        End If
        ' The add entry is always added last, with the key equal to its text so it can be looked
        ' up by name. ScheduleReportforAzureAD depends on it being the last child.
        AzureTvwActionStandard.Nodes("AuditLog").Nodes.Add("Add New Activity Report", "Add New Activity Report")
        AzureTvwActionStandard.Nodes("AuditLog").Nodes("Add New Activity Report").ImageIndex = 9
        AzureTvwActionStandard.Nodes("AuditLog").Nodes("Add New Activity Report").SelectedImageIndex = 9

    End Sub

    ''' <summary>
    ''' Runs before any node expands; for the Audit Log root it sets the flag that makes the next
    ''' root click do nothing.
    ''' </summary>
    Private Sub OnAuditLogNodeCollapsing(ByVal e As Object, ByVal o As System.Windows.Forms.TreeViewCancelEventArgs) Handles AzureTvwActionStandard.BeforeExpand
        If o.Node.Text = "Audit Log" Then
            _auditLogCollapsed = True
        End If
    End Sub

    ''' <summary>
    ''' Runs after a collapse of the Audit Log root and sets the same flag as the expand handler.
    ''' </summary>
    Private Sub OnAuditLogNodeSelected(ByVal e As Object, ByVal o As System.Windows.Forms.TreeViewEventArgs) Handles AzureTvwActionStandard.AfterCollapse
        If o.Node.Text = "Audit Log" Then
            _auditLogCollapsed = True
        End If
    End Sub

    ''' <summary>
    ''' Handles the Edit and Delete items of the audit report context menu. Both use the node text
    ''' saved in _contextNodeText to find the row by its Report Name, then write the table back and
    ''' rebuild the tree.
    ''' </summary>
    Private Sub OnAuditReportMenuItemClicked(ByVal e As Object, ByVal o As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ToolStripContextMenu.ItemClicked
        If o.ClickedItem.Text = "Edit Report..." Then
            Dim dtReportsTable As New DataTable
            Dim objAuditReports As New EVRENO.AuditLogReports

            Dim strXMLPath As String = "ServerSettings.XML"
            Call EVRENOManager60.Support.Common.GetDataFromXML(EVRENOManager60.Support.Common.CurrentPath(strXMLPath), dtReportsTable, "tblAuditLogSettings")

            Dim AzureAuditLogReportWizard As New EVRENO.AzureAuditLogReportWizard
            ' The wizard gets the full settings table and the report name so it can load the
            ' current definition in edit mode.
            AzureAuditLogReportWizard.EditTable = dtReportsTable
            AzureAuditLogReportWizard.EditReportName = _contextNodeText
            AzureAuditLogReportWizard.IsEdit = True
            AzureAuditLogReportWizard.ShowDialog()

            objAuditReports = AzureAuditLogReportWizard.Report

            If String.IsNullOrEmpty(objAuditReports.ReportName) Then
                Exit Sub
            Else

                Dim strXMLPath1 As String = "ServerSettings.XML"
                ' The settings are read again after the wizard closes, so the row search works on
                ' data loaded after any change the wizard made.
                Call EVRENOManager60.Support.Common.GetDataFromXML(EVRENOManager60.Support.Common.CurrentPath(strXMLPath1), dtReportsTable, "tblAuditLogSettings")

                Dim i As Integer
                For i = 0 To dtReportsTable.Rows.Count - 1
                    If dtReportsTable.Rows(i).Item("Report Name") = _contextNodeText Then
                        Exit For
                    End If
                Next
                ' The loop leaves i at the matching row's index; that row is removed before the
                ' edited definition is written.
                dtReportsTable.Rows.RemoveAt(i)

                strXMLPath1 = "ServerSettings.XML"
                ' The edited report is written with the last argument True, unlike the add and
                ' delete calls, which pass False.
                Call ReportFunctions.WriteAuditLogReportToXML(EVRENOManager60.Support.Common.CurrentPath(strXMLPath1), dtReportsTable, objAuditReports, True)

                UpdateAzureTvwActionStandard()
            End If


        ElseIf o.ClickedItem.Text = "Delete Report..." Then
            ' Chr(34) puts double quotes around the report name in the confirmation text.
            If MessageBox.Show("Are you sure you want to delete " & Chr(34) & _contextNodeText & Chr(34), "Delete Report", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                Dim dtAuditLogConfiguration As New DataTable
                Dim strXMLPath1 As String = "ServerSettings.XML"
                Call EVRENOManager60.Support.Common.GetDataFromXML(EVRENOManager60.Support.Common.CurrentPath(strXMLPath1), dtAuditLogConfiguration, "tblAuditLogSettings")

                Dim i As Integer
                For i = 0 To dtAuditLogConfiguration.Rows.Count - 1
                    If dtAuditLogConfiguration.Rows(i).Item("Report Name") = _contextNodeText Then
                        Exit For
                    End If
                Next
                ' The row found by name is removed, and the table is written back with no report
                ' object.
                dtAuditLogConfiguration.Rows.RemoveAt(i)

                strXMLPath1 = "ServerSettings.XML"
                ' The tree is rebuilt after writing so the deleted report's node disappears at
                ' once.
                Call ReportFunctions.WriteAuditLogReportToXML(EVRENOManager60.Support.Common.CurrentPath(strXMLPath1), dtAuditLogConfiguration, Nothing, False)
                UpdateAzureTvwActionStandard()
            End If

        End If
    End Sub

#End Region

#Region "Azure Domain Selection"
    ''' <summary>
    ''' The Azure settings menu item passes on to PowerExportCustomQueries with itself as the
    ''' sender.
    ''' </summary>
    Private Sub OnAzureSettingsClick(ByVal e As Object, ByVal o As System.EventArgs) Handles ReportOptionsMenuItem.Click
        PowerExportCustomQueries(ReportOptionsMenuItem, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' Opens the full connection manager; unlike the click handlers above, no configuration nodes
    ''' are removed and none is preselected.
    ''' </summary>
    Private Sub OnDomainSelectionClick(ByVal e As Object, ByVal o As System.EventArgs) Handles UndoMenuItem.Click, WindowMenuItem3.Click
        Dim AzureDomainSelection As New DomainSelectionInfo()
        Dim SelectedAzureTenantProperty As New frmConnectionManager
        SelectedAzureTenantProperty.DomainSelectionObject = AzureDomainSelection
        SelectedAzureTenantProperty.ShowDialog()
    End Sub

#End Region

    ''' <summary>
    ''' Pressing Enter in the Azure tree acts like a single left click on the selected node.
    ''' </summary>
    Private Sub OnAzureTreeKeyDown(ByVal e As Object, ByVal o As System.Windows.Forms.KeyEventArgs) Handles AzureTvwActionStandard.KeyDown
        If o.KeyData = Keys.Enter Then
            ' A left button is used, so the right-click context menu branch never runs for Enter.
            OnAzureTreeNodeClick(e, New TreeNodeMouseClickEventArgs(AzureTvwActionStandard.SelectedNode, Windows.Forms.MouseButtons.Left, 1, 0, 0))
        End If
    End Sub

End Class
End Namespace
