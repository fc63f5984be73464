' Loads the connection-manager settings tables and runs the main form's built-in report, quick
' report, AD summary and export entry points. Most of these paths first turn the connection
' manager's last connection ID into a connection ID, domain and host before opening a form or
' dialog. The object and security report paths share one pattern: a selection object is handed to
' a modal dialog and read back after it closes. Its fields are then checked one by one, and only
' if all pass is a BuiltinReportForm opened as an MDI child that collects its data. The action
' pane tree passes the chosen node to those dialogs through _actionPaneNodeKey, which the built-in
' and quick report paths clear after use, and the pane slides open or shut through a timer driven
' by _actionPaneShown and _actionPaneActive.
Imports EVRENOManager60.Support.Common
Imports System.Threading
Imports EVRENOManager60
Imports System.Data.SqlClient

Namespace Reporting
Partial Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Private Declarations :"

#End Region

#Region "MDIMain Form Load - LoadSettingsTables()"
    ''' <summary>
    ''' This is for getting connection manager value and password from local env
    ''' by using ProfileManagar class
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadSettingsTables()

        ' Both tables are read from XML files under the application settings path, but the saved
        ' passwords are not kept: each row's Password is replaced by the profile manager's
        ' password for that row's User Name. When a file yields Nothing, an empty table with
        ' report headers is made instead, so neither field is Nothing after this method.
        ' TempPassword is reused across both loops.
        Dim TempPassword = String.Empty

        'ConnectionMgrSettings
        _connectionSettingsTable = ReportFunctions.GetConnectionMGRSettingsFromXML(ApplicationSettingsPath("ConnectionMGRSettings.XML"))
        _azureConnectionSettingsTable = ReportFunctions.GetAzureConnectionMGRSettingsFromXML(ApplicationSettingsPath("AzureConnectionMGRSettings.XML"))

        If (IsNothing(_connectionSettingsTable)) Then
            _connectionSettingsTable = New DataTable()
            ReportFunctions.SetReportHeader("ConnectionMGR Settings", _connectionSettingsTable)
        Else
            'Get password from Profile manager
            For mintRowIndex As Integer = 0 To _connectionSettingsTable.Rows.Count - 1
                TempPassword = EVRENOManager60.Support.ProfileManagerBase.GetPasswordForProfile(CStr(_connectionSettingsTable.Rows(mintRowIndex).Item("User Name")))
                _connectionSettingsTable.Rows(mintRowIndex).Item("Password") = TempPassword
                ' Every row starts as Not Connected whatever status was saved in the XML.
                _connectionSettingsTable.Rows(mintRowIndex).Item("Connection Status") = "Not Connected"
            Next
        End If

        ' The Azure table gets the same handling, with its own header title when empty.
        If (IsNothing(_azureConnectionSettingsTable)) Then
            _azureConnectionSettingsTable = New DataTable()
            ReportFunctions.SetReportHeader("AzureConnectionMGR Settings", _azureConnectionSettingsTable)
        Else
            'Get password from Profile manager
            For mintRowIndex As Integer = 0 To _azureConnectionSettingsTable.Rows.Count - 1
                TempPassword = EVRENOManager60.Support.ProfileManagerBase.GetPasswordForProfile(CStr(_azureConnectionSettingsTable.Rows(mintRowIndex).Item("User Name")))
                _azureConnectionSettingsTable.Rows(mintRowIndex).Item("Password") = TempPassword

                _azureConnectionSettingsTable.Rows(mintRowIndex).Item("Connection Status") = "Not Connected"
            Next
        End If
    End Sub
#End Region

#Region "Object Reports :"
    ''' <summary>
    ''' Create new instance of the Object related builtin report
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OpenBuiltinObjectReport(sender As System.Object, e As System.EventArgs) Handles NewMenuItem.Click

        ' Opens a built-in object report. The last connection seeds a BuiltinReportSelInfo,
        ' BuiltinReportWindowForm fills that object while shown modally, and the filled values
        ' decide whether a BuiltinReportForm is opened. lblnIsError starts False, and any empty
        ' required value sets it, which keeps the report form from being shown. Exceptions are
        ' logged rather than raised.
        Dim lblnIsError As Boolean
        Dim last_added_connection_GUID As String
        Dim vConnectionObjectId As String = String.Empty
        Dim domainName As String = String.Empty
        Dim strParameter As String
        Dim strText As String

        Dim hostName As String = String.Empty
        Dim builtinReportSelInfoObj As EVRENO.BuiltinReportSelInfo
        Dim activeDirReportObj As DomainSelectionInfo
        Dim objBuiltinReportForm As BuiltinReportForm

        Dim dlgSel As New BuiltinReportWindowForm

        Try

            ' Repaints the main window before the connection lookup and the modal dialog.
            Me.Refresh()

            ' KCS 3262 - Now we have added the connectionID column in GUI Connection Manager. So, get the AD object name using objConnectionMGR. 
            last_added_connection_GUID = ReportConstants.gobjConnectionMGR.GetLastConnectionID()
            ' domainName, hostName and vConnectionObjectId are passed in to be filled from the
            ' last connection ID. If no object ID comes back, the GUID itself is used, and then
            ' the cancel branch below finds the two equal and removes nothing.
            ReportFunctions.AddNewConnectionFromConnectionID(last_added_connection_GUID, domainName, hostName, vConnectionObjectId)
            If String.IsNullOrEmpty(vConnectionObjectId) Then
                vConnectionObjectId = last_added_connection_GUID
            End If

            builtinReportSelInfoObj = New EVRENO.BuiltinReportSelInfo()
            builtinReportSelInfoObj.ConnectionObjectID = vConnectionObjectId
            builtinReportSelInfoObj.TargetServerName = hostName

            ' The dialog writes its results back into this same object, which is why it is read
            ' after ShowDialog returns: the cancel flag, domain selection, chosen report item,
            ' target server and AD object names.
            dlgSel.ReportSelectionInfoObject = builtinReportSelInfoObj

            ' A node key set by the action pane tree is handed to the dialog. The key is cleared
            ' right after the dialog closes, so it applies to this one dialog only.
            If Not String.IsNullOrEmpty(_actionPaneNodeKey) Then
                dlgSel.ActionPaneNodeKey = _actionPaneNodeKey
            Else
                dlgSel.ActionPaneNodeKey = String.Empty
            End If

            dlgSel.ShowDialog()
            dlgSel = Nothing
            _actionPaneNodeKey = String.Empty
            If (builtinReportSelInfoObj.IsDialogCanceled = False) Then
                activeDirReportObj = builtinReportSelInfoObj.DomainSelectionInfoObject
                If activeDirReportObj IsNot Nothing Then
                    ' When the dialog reports a valid domain selection, its connection ID and
                    ' domain name replace the ones taken from the last connection, and an empty
                    ' value for either is logged and blocks the report. When the selection is not
                    ' valid, the values from the last connection are kept.
                    If activeDirReportObj.IsDomainSelectionValid = True Then
                        last_added_connection_GUID = String.Empty
                        vConnectionObjectId = activeDirReportObj.ConnectionObjectID
                        If String.IsNullOrEmpty(vConnectionObjectId) Then
                            StartupHelpers.WriteToLog(0, "ConnectionObjectID is empty", "mdiEVRENO", "mnuFileNewCustomReport_Click", "")
                            lblnIsError = True
                        End If

                        domainName = String.Empty
                        domainName = activeDirReportObj.DomainName
                        If String.IsNullOrEmpty(domainName) Then
                            StartupHelpers.WriteToLog(0, "Domain Name is empty", "mdiEVRENO", "mnuFileNewCustomReport_Click", "")
                            lblnIsError = True
                        End If
                    End If
                Else
                    lblnIsError = False
                End If

                If Not lblnIsError Then

                    ' The form is created and filled even if a later check fails, but it is only
                    ' parented and shown when every check passes.
                    objBuiltinReportForm = New BuiltinReportForm
                    objBuiltinReportForm.CurrentConnectionObjectID = vConnectionObjectId

                    objBuiltinReportForm.BuiltinReportType = ReportConstants.BuiltinReportType.BuiltinReportTypeObject

                    objBuiltinReportForm.BuiltinReportItemObject = builtinReportSelInfoObj.BuiltReportItemObject
                    objBuiltinReportForm.CurrentReportID = builtinReportSelInfoObj.BuiltReportItemObject.ReportID
                    objBuiltinReportForm.CurrentDomainName = domainName

                    strText = String.Empty
                    strText = builtinReportSelInfoObj.BuiltReportItemObject.ReportName

                    strParameter = builtinReportSelInfoObj.BuiltReportItemObject.ParameterInfo

                    ' Parameter text is appended after one space; for example, ReportName Users
                    ' with ParameterInfo (Disabled) gives Users (Disabled).
                    If Not String.IsNullOrEmpty(strParameter) Then
                        strText += Space(1) + strParameter
                    End If

                    objBuiltinReportForm.CurrentReportName = strText

                    If String.IsNullOrEmpty(strText) Then
                        StartupHelpers.WriteToLog(0, "Built-inReportName is empty", "mdiEVRENO", "mnuFileNewCustomReport_Click", "")
                        lblnIsError = True
                    End If

                    strText = String.Empty
                    strText = builtinReportSelInfoObj.TargetServerName
                    objBuiltinReportForm.CurrentHostName = strText

                    ' An empty target server, AD object display name or class name each log their
                    ' own message and block showing. All three come from what the dialog wrote
                    ' back into the selection object.
                    If String.IsNullOrEmpty(strText) Then
                        StartupHelpers.WriteToLog(0, "TargetServerName is empty", "mdiEVRENO", "mnuFileNewCustomReport_Click", "")
                        lblnIsError = True
                    End If

                    strText = String.Empty
                    strText = builtinReportSelInfoObj.ADObjectDisplayName
                    objBuiltinReportForm.CurrentADObjectDisplayName = strText

                    If String.IsNullOrEmpty(strText) Then
                        StartupHelpers.WriteToLog(0, "ADObjectDisplayName is empty", "mdiEVRENO", "mnuFileNewCustomReport_Click", "")
                        lblnIsError = True
                    End If

                    strText = String.Empty
                    strText = builtinReportSelInfoObj.ADObjectClassName

                    objBuiltinReportForm.CurrentADObjectClassName = strText

                    If String.IsNullOrEmpty(strText) Then
                        StartupHelpers.WriteToLog(0, "ADObjectClassName is empty", "mdiEVRENO", "mnuFileNewCustomReport_Click", "")
                        lblnIsError = True
                    End If

                    If Not lblnIsError Then
                        ' MdiParent is set before Show so the report opens as a child window of
                        ' this form. CollectData is then called with False here, while the
                        ' security path passes True.
                        objBuiltinReportForm.MdiParent = Me

                        objBuiltinReportForm.Show()
                        objBuiltinReportForm.Refresh()
                        objBuiltinReportForm.CollectData(False)

                    End If

                End If
            Else
                ' If user cancel the operation, remove the connection object added for it
                If vConnectionObjectId <> last_added_connection_GUID Then
                    ' Reached only on cancel. An object ID that differs from the last connection
                    ' ID came from AddNewConnectionFromConnectionID and is removed; when the ID
                    ' fell back to the GUID, the two are equal and nothing is removed.
                    ReportConstants.gobjConnectionMGR.RemoveConnection(vConnectionObjectId)
                End If
            End If

        Catch ex As Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "mdiEVRENO", "mnuFileNewCustomReport_Click", "")
        Finally
            ' Setting the default instance to Nothing makes the next use of
            ' My.Forms.DomainSelectionForm create a new form instead of reusing this one.
            My.Forms.DomainSelectionForm = Nothing

            activeDirReportObj = Nothing
            builtinReportSelInfoObj = Nothing

        End Try

    End Sub
#End Region

#Region "Security Reports :"
    ''' <summary>
    ''' Create new instance of the Object related builtin report from the menu
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnBuiltinObjectReportMenuClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RefreshMenuItem2.Click
        ' Hides the flicker panel before opening the dialog. The sender passed on is not read by
        ' OpenBuiltinObjectReport.
        TempPanelToAvoidFlicker.Visible = False
        OpenBuiltinObjectReport(RefreshMenuItem2, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Same as the menu handler above, wired to a different menu item.
    ''' </summary>
    Private Sub OnBuiltinObjectReportButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CloseMenuItem2.Click
        TempPanelToAvoidFlicker.Visible = False
        OpenBuiltinObjectReport(CloseMenuItem2, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' To implement the security related built-in report functionality.
    ''' 1. Built-in security report dialog box should be present thr.
    ''' 2. Based on user selection build-in security report should be invoked.
    ''' </summary>
    Private Sub OpenBuiltinSecurityReport(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenMenuItem.Click

        ' Follows the same steps as OpenBuiltinObjectReport but uses frmViewBuiltinReport and a
        ' BuiltinSecurityReportSelInfo. Before showing the form it checks only the report name and
        ' target server, not the AD object names.
        Dim lblnIsError As Boolean
        Dim vConnectionObjectId As String = String.Empty
        Dim domainName As String = String.Empty
        Dim secReportSelInfoObj As EVRENOManager60.BuiltinSecurityReportSelInfo

        Dim strText As String
        Dim hostName As String = String.Empty
        Dim activeDirReportObj As DomainSelectionInfo
        Dim objBuiltinReportForm As BuiltinReportForm
        Dim last_added_connection_GUID As String

        Dim dlgSel As New EVRENO.frmViewBuiltinReport

        Try

            Me.Refresh()

            last_added_connection_GUID = ReportConstants.gobjConnectionMGR.GetLastConnectionID()
            ReportFunctions.AddNewConnectionFromConnectionID(last_added_connection_GUID, domainName, hostName, vConnectionObjectId)

            If String.IsNullOrEmpty(vConnectionObjectId) Then
                vConnectionObjectId = last_added_connection_GUID
            End If

            secReportSelInfoObj = New EVRENOManager60.BuiltinSecurityReportSelInfo()
            secReportSelInfoObj.ConnectionObjectID = vConnectionObjectId
            secReportSelInfoObj.TargetServerName = hostName

            dlgSel.ReportSelectionInfoObject = secReportSelInfoObj

            If Not String.IsNullOrEmpty(_actionPaneNodeKey) Then
                dlgSel.ActionPaneNodeKey = _actionPaneNodeKey
            Else
                dlgSel.ActionPaneNodeKey = String.Empty
            End If

            dlgSel.ShowDialog()
            dlgSel = Nothing
            _actionPaneNodeKey = String.Empty
            If (secReportSelInfoObj.IsDialogCanceled = False) Then
                ' The value is cast through Object, so a DomainSelectionInfoObject that is not a
                ' DomainSelectionInfo throws InvalidCastException at run time, which the Catch
                ' below logs.
                activeDirReportObj = CType(CObj(secReportSelInfoObj.DomainSelectionInfoObject), DomainSelectionInfo)
                If activeDirReportObj IsNot Nothing Then
                    If activeDirReportObj.IsDomainSelectionValid = True Then
                        last_added_connection_GUID = String.Empty
                        vConnectionObjectId = activeDirReportObj.ConnectionObjectID
                        If String.IsNullOrEmpty(vConnectionObjectId) Then
                            StartupHelpers.WriteToLog(0, "ConnectionObjectID is empty", "mdiEVRENO", "mnuFileNewCustomReport_Click", "")
                            lblnIsError = True
                        End If
                        domainName = String.Empty
                        domainName = activeDirReportObj.DomainName
                        If String.IsNullOrEmpty(domainName) Then
                            StartupHelpers.WriteToLog(0, "Domain Name is empty", "mdiEVRENO", "mnuFileNewCustomReport_Click", "")
                            lblnIsError = True
                        End If

                    End If
                Else
                    lblnIsError = False
                End If

                If Not lblnIsError Then

                    objBuiltinReportForm = New BuiltinReportForm
                    objBuiltinReportForm.CurrentConnectionObjectID = vConnectionObjectId

                    objBuiltinReportForm.BuiltinReportType = ReportConstants.BuiltinReportType.BuiltinReportTypeSecurity
                    ' The whole selection object is passed as the security report item, so the
                    ' report ID and name are read from the same object the dialog filled.
                    objBuiltinReportForm.BuiltinSecurityReportItemObject = secReportSelInfoObj
                    objBuiltinReportForm.CurrentReportID = secReportSelInfoObj.ReportID
                    objBuiltinReportForm.CurrentDomainName = domainName

                    strText = String.Empty
                    strText = secReportSelInfoObj.ReportName
                    objBuiltinReportForm.CurrentReportName = strText

                    If String.IsNullOrEmpty(strText) Then
                        StartupHelpers.WriteToLog(0, "Built-inReportName is empty", "mdiEVRENO", "mnuFileNewCustomReport_Click", "")
                        lblnIsError = True
                    End If

                    strText = String.Empty
                    strText = secReportSelInfoObj.TargetServerName
                    objBuiltinReportForm.CurrentHostName = strText

                    If String.IsNullOrEmpty(strText) Then
                        StartupHelpers.WriteToLog(0, "TargetServerName is empty", "mdiEVRENO", "mnuFileNewCustomReport_Click", "")
                        lblnIsError = True
                    End If

                    If Not lblnIsError Then

                        objBuiltinReportForm.MdiParent = Me
                        objBuiltinReportForm.Show()
                        objBuiltinReportForm.Refresh()
                        objBuiltinReportForm.CollectData(True)

                    End If

                End If
            Else
                ' If user cancel the operation, remove the connection object added for it
                If vConnectionObjectId <> last_added_connection_GUID Then
                    ' Same cancel rule as the object report: only an object ID that differs from
                    ' the last connection ID is removed.
                    ReportConstants.gobjConnectionMGR.RemoveConnection(vConnectionObjectId)
                End If
            End If

        Catch ex As Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "mdiEVRENO", "mnuFileNewCustomReport_Click", "")
        Finally
            My.Forms.DomainSelectionForm = Nothing

            activeDirReportObj = Nothing
            secReportSelInfoObj = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Both security handlers pass RefreshMenuItem2 as sender. OpenBuiltinSecurityReport does not
    ''' read its sender, so which item is passed has no effect.
    ''' </summary>
    Private Sub OnBuiltinSecurityReportButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ManageMenuItem.Click
        TempPanelToAvoidFlicker.Visible = False
        OpenBuiltinSecurityReport(RefreshMenuItem2, New System.EventArgs())
    End Sub

    Private Sub OnBuiltinSecurityReportMenuClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterMenuItem.Click
        TempPanelToAvoidFlicker.Visible = False
        OpenBuiltinSecurityReport(RefreshMenuItem2, New System.EventArgs())
    End Sub
#End Region

#Region "ActionPane :"
    Private Sub OnShowActionPaneChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuActionPane.Click
        ' Persists the menu's checked state as the ShowActionPane startup setting in the shared
        ' startup table.
        ReportFunctions.WriteApplicationStartUpSettingsValueToTable("ShowActionPane", mnuActionPane.Checked, ReportConstants.gdtStartUpTable)
    End Sub
    Private Sub OnActionPaneToggleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ActionToolbarButton.Click
        ' Flips the target state and starts the timer, which changes fraActionPane's width on each
        ' tick until the target is reached. Nothing happens while _actionPaneActive is False.
        If _actionPaneActive Then
            If _actionPaneShown Then
                _actionPaneShown = False
                tmrAction.Start()
            Else
                _actionPaneShown = True
                tmrAction.Start()
            End If
        End If
    End Sub
    Private Sub OnActionPaneSlideTick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrAction.Tick
        Dim MySender As System.Windows.Forms.Panel
        If _actionPaneActive Then
            If _actionPaneShown Then
                ' The pane moves in steps of 250. Showing from width 0 reaches 250 in one tick,
                ' and the next tick stops the timer because 250 is not below 250. Hiding from 250
                ' reaches 0 in one tick, and the following tick stops it.
                If fraActionPane.Width < 250 Then
                    MySender = fraActionPane
                    MySender.Width = MySender.Width + 250
                Else
                    tmrAction.Stop()
                End If
            Else
                If fraActionPane.Width > 0 Then
                    MySender = fraActionPane
                    MySender.Width = MySender.Width - 250
                Else
                    tmrAction.Stop()
                End If
            End If
        End If
    End Sub
    Private Sub mnuAutoHideActionPane_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreviewPictureBox.Click
        ' Toggles _actionPaneActive, swaps the picture box image and shows or hides the toolbar,
        ' then saves the new value as the AutoHideMode startup setting. While the value is False,
        ' the toggle button and the slide timer do nothing.
        If _actionPaneActive Then
            _actionPaneActive = False
            PreviewPictureBox.Image = CollapsePictureBox.Image
            ReportToolBar.Visible = False
        Else
            _actionPaneActive = True
            ReportToolBar.Visible = True
            PreviewPictureBox.Image = ThumbnailPictureBox.Image
        End If
        ReportFunctions.WriteApplicationStartUpSettingsValueToTable("AutoHideMode", _actionPaneActive, ReportConstants.gdtStartUpTable)

    End Sub
    Private Sub OnActionPaneMenuCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuActionPane.CheckStateChanged
        ' The toolbar is shown only when the menu is checked and _actionPaneActive is True.
        ' Unchecking hides both the pane and the toolbar.
        If mnuActionPane.Checked Then
            If _actionPaneActive Then
                ReportToolBar.Visible = True
            End If
            Me.fraActionPane.Visible = True
        Else
            Me.fraActionPane.Visible = False
            ReportToolBar.Visible = False
        End If
    End Sub
    Private Sub LoadBuiltinReportsInActionPane()

        Dim _activeDirReportObj As EVRENOManager60.ADObjectInfoBase
        Dim sender As Object
        Dim builtInReportNames() As String = New String() {}
        Dim activeReportNames() As String = New String() {}

        Try
            ' Both paths are set to the current application path before the AD object names are
            ' read and CheckDB runs for BuiltinReports. The Return inside Try still runs Finally,
            ' which releases the references.
            _activeDirReportObj = New EVRENOManager60.ADObjectInfoBase()
            _activeDirReportObj.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
            _activeDirReportObj.AppInstallFolderPath = EVRENOManager60.Support.Common.CurrentPath("")

            builtInReportNames = _activeDirReportObj.GetActiveDirectoryObjectNames(5)
            _activeDirReportObj.CheckDB("BuiltinReports")
            Return

        Catch ex As Exception
            StartupHelpers.WriteToLog(0, ex.Message, "mdiEVRENO", "LoadBuiltinReportsinActionPane", "")
        Finally
            _activeDirReportObj = Nothing
            sender = Nothing

            If Not IsNothing(builtInReportNames) Then builtInReportNames = Nothing
            If Not IsNothing(activeReportNames) Then activeReportNames = Nothing
        End Try

    End Sub
    Private Sub OnActionTreeKeyDown(sender As Object, e As KeyEventArgs) Handles TvwActionStandard.KeyDown
        If e.KeyData = Keys.Enter Then
            ' Enter is turned into a single left click on the selected node, so the keyboard
            ' reaches the same handler as a double click.
            OnActionTreeNodeClick(sender, New TreeNodeMouseClickEventArgs(TvwActionStandard.SelectedNode, MouseButtons.Left, 1, 0, 0))
        End If
    End Sub
    Private Sub OnActionTreeNodeClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TvwActionStandard.NodeMouseDoubleClick
        ' The clicked node becomes the selection before dispatch, so OnActionTreeNodeSelected acts
        ' on the node under the mouse rather than one selected earlier.
        TvwActionStandard.SelectedNode = e.Node
        If Not TvwActionStandard.SelectedNode Is Nothing Then
            OnActionTreeNodeSelected(ActionButton, New System.EventArgs())
        End If
    End Sub
    Private Sub OnActionTreeNodeSelected(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ActionButton.Click
        Dim _nodeName As String
        ' The key is cleared first so a key from an earlier selection never reaches a dialog
        ' opened here. Branches that need a key set it before calling the dialog method.
        _actionPaneNodeKey = String.Empty
        If TvwActionStandard.SelectedNode Is Nothing Then
            Exit Sub
        Else
            ' _actionPaneShown is set False without starting the timer, so the next toolbar toggle
            ' starts sliding the pane open.
            _actionPaneShown = False
            Try
                If TvwActionStandard.SelectedNode.Parent IsNot Nothing Then
                    ' Child nodes are dispatched by their parent's name and their own name.
                    ' PowerSearch children other than Newsearch and Accounts all go to
                    ' SavePowerSearchReport, with the node name as the key.
                    Select Case Trim(TvwActionStandard.SelectedNode.Parent.Name)
                        Case "BuiltinReports"
                            If TvwActionStandard.SelectedNode.Name = "BuiltinObjectReports" Then
                                OpenBuiltinObjectReport(RefreshMenuItem2, New System.EventArgs())
                            ElseIf TvwActionStandard.SelectedNode.Name = "BuiltinSecurityReports" Then
                                OpenBuiltinSecurityReport(RefreshMenuItem2, New System.EventArgs())
                            End If
                        Case "Custom"
                            If TvwActionStandard.SelectedNode.Name = "CustomReports" Then
                                NewCustomReportWizard(ImportMenuItem, New System.EventArgs())
                            ElseIf TvwActionStandard.SelectedNode.Name = "Customqueries" Then
                                NewQuickReport(ImportMenuItem, New System.EventArgs())
                            End If
                        Case "PowerSearch"
                            _actionPaneNodeKey = TvwActionStandard.SelectedNode.Name
                            If String.Equals(_actionPaneNodeKey, "Newsearch") Then
                                mnuFileNewPowersearch_Click(PrintMenuItem2, New System.EventArgs())
                            ElseIf String.Equals(_actionPaneNodeKey, "Accounts") Then
                                RunAccountSearch(SaveMenuItem2, New System.EventArgs())
                            Else
                                SavePowerSearchReport(PreviewMenuItem, New System.EventArgs())
                            End If
                        Case "Custom"
                            _actionPaneNodeKey = TvwActionStandard.SelectedNode.Name
                            If String.Equals(_actionPaneNodeKey, "CustomReports") Then
                                NewCustomReportWizard(ImportMenuItem, New System.EventArgs())
                            Else
                                NewQuickReport(SettingsMenuItem, New System.EventArgs())
                            End If

                        Case Else

                    End Select
                ElseIf TvwActionStandard.SelectedNode.GetNodeCount(True) = 0 And TvwActionStandard.SelectedNode.ImageKey <> "BRReport" And TvwActionStandard.SelectedNode.ImageKey <> "BRReport" Then
                    ' Top-level leaf nodes are dispatched by name. Insight and Object reports pass
                    ' the node's lower-cased text as the key, while Forest reports pass its name.
                    Select Case TvwActionStandard.SelectedNode.Name
                        Case "ADSummaryReports"
                            OpenADSummaryReport(CopyMenuItem, New System.EventArgs())
                        Case "QuickReports"
                            OpenQuickReports(DeleteMenuItem, New System.EventArgs())
                        Case "TerminalServices"
                            RunTerminalServicesReport(sender, New System.EventArgs())
                        Case "PermissionReports"
                            mnuFileNewPermissionsReport_Click(mnuFileNewPermissionsReport, New System.EventArgs())
                        Case "CompareReports"
                            RunCompareReports(sender, e)
                        Case "InsightReports"
                            _actionPaneNodeKey = TvwActionStandard.SelectedNode.Text.ToLower
                            mnuFileNewInsightReport_Click(mnuFileNewInsightReport, New System.EventArgs())
                        Case "ObjectReports"
                            _actionPaneNodeKey = TvwActionStandard.SelectedNode.Text.ToLower
                            mnuFileNewReport_Click(mnuFileNewReport, New System.EventArgs())
                        Case "ForestReports"
                            _actionPaneNodeKey = TvwActionStandard.SelectedNode.Name
                            mnuFileNewForestReport_Click(mnuFileNewForestReport, New System.EventArgs())
                    End Select
                ElseIf TvwActionStandard.SelectedNode.GetNodeCount(True) > 0 Then

                    ' A top-level node that has children triggers no action.
                    _nodeName = TvwActionStandard.SelectedNode.Name
                    If _nodeName = "BuiltinObjectReports" Then
                    ElseIf _nodeName = "BuiltinSecurityReports" Then
                    Else

                    End If
                ElseIf TvwActionStandard.SelectedNode.Parent.Parent.Name = "BuiltinObjectReports" Then
                    _actionPaneNodeKey = TvwActionStandard.SelectedNode.Name
                    OpenBuiltinObjectReport(RefreshMenuItem2, New System.EventArgs())
                ElseIf TvwActionStandard.SelectedNode.Parent.Parent.Name = "BuiltinSecurityReports" Then
                    _actionPaneNodeKey = TvwActionStandard.SelectedNode.Name
                    OpenBuiltinSecurityReport(RefreshMenuItem2, New System.EventArgs())
                Else
                End If

            Catch ex As Exception
                StartupHelpers.WriteToLog(0, ex.Message, "mdiEVRENO", "OnActionTreeNodeSelected", "")
            End Try
        End If
    End Sub
    Private Sub OpenBuiltinReportWizard(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintSetupMenuItem.Click, PrintPreviewMenuItem.Click
        ' Prepares a new object-based built-in report task, stores its settings in the temporary
        ' database, then opens PowerExportForm modally with a ReportSelectionInfo built from the
        ' last connection. The report type given to the form depends only on the sender's Name: a
        ' sender named BuiltinSecurityReportsWizard gives the security type, and any other name
        ' gives the object type.
        TempPanelToAvoidFlicker.Visible = False

        Dim objADReportTaskData As ReportPropertyStore

        Dim objTaskSettings As ReportTaskState
        Dim miADSelInfo As DomainSelectionInfo
        Dim objPowerExportForm As PowerExportForm

        objPowerExportForm = New PowerExportForm()

        Me.Refresh()

        objTaskSettings = New ReportTaskState()

        objTaskSettings.Mode = "Create"
        objTaskSettings.ReportType = ReportTypeEnum.ReportTypeObjectBasedBuiltinReport
        'For Azure
        objTaskSettings.IsAzureReport = CStr(False)

        ' MoveDataForTask runs after Mode, ReportType and IsAzureReport are set, so the moved
        ' settings describe a new non-Azure report. IsAzureReport holds the string form of False.
        ReportFunctions.MoveDataForTask(ReportConstants.TaskDataMoveTarget.MoveTaskDataToTempDatabase, objTaskSettings)

        Dim strDomainName As String
        Dim vConnectionObjectID As String
        Dim hostName As String = String.Empty

        strDomainName = String.Empty
        vConnectionObjectID = String.Empty

        objADReportTaskData = Nothing
        miADSelInfo = Nothing

        Dim last_added_connection_GUID As String = ReportConstants.gobjConnectionMGR.GetLastConnectionID()
        ReportFunctions.AddNewConnectionFromConnectionID(last_added_connection_GUID, strDomainName, hostName, vConnectionObjectID)

        If String.IsNullOrEmpty(vConnectionObjectID) Then
            vConnectionObjectID = last_added_connection_GUID
        End If

        Dim dlgsel As New ReportSelectionInfo
        dlgsel.ConnectionObjectID = vConnectionObjectID
        dlgsel.TargetServerName = hostName
        objPowerExportForm.ReportSelectionInfoObject = dlgsel
        objPowerExportForm.gTaskSettings = objTaskSettings

        ' sender is typed Object, so Name is resolved at run time.
        If sender.Name <> "BuiltinSecurityReportsWizard" Then
            objPowerExportForm.BuiltinReportType = ReportConstants.BuiltinReportType.BuiltinReportTypeObject
        Else
            objPowerExportForm.BuiltinReportType = ReportConstants.BuiltinReportType.BuiltinReportTypeSecurity
        End If

        objPowerExportForm.ShowDialog()
        ' A form shown with ShowDialog is not disposed on close, so it is disposed here.
        objPowerExportForm.Dispose()
        objPowerExportForm = Nothing
    End Sub
    Private Sub OnBuiltinObjectWizardClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveMenuItem.Click
        ' Passes PrintSetupMenuItem as sender, whose Name then decides the report type in
        ' OpenBuiltinReportWizard.
        OpenBuiltinReportWizard(PrintSetupMenuItem, New System.EventArgs())
    End Sub
    Private Sub OnBuiltinSecurityWizardClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintMenuItem.Click
        ' Passes PrintPreviewMenuItem, whose Name decides the report type in
        ' OpenBuiltinReportWizard.
        OpenBuiltinReportWizard(PrintPreviewMenuItem, New System.EventArgs())
    End Sub
    Public Sub SetCustomized(ByRef ABFilteredFlag As Boolean)

        ' The flag is passed ByRef but only read, to set the custom control's visibility.
        custom.Visible = ABFilteredFlag

    End Sub
    Private Sub OpenADSummaryReport(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyMenuItem.Click
        Dim objADSummary As New EVRENO.frmADSummary
        Dim vConnectionObjectId As String = String.Empty
        Dim lastAddedConnectionGUID As String

        Dim hostName As String = String.Empty

        Dim domainName As String
        domainName = String.Empty

        Try
            ' The summary form is parented to this form and given the connection, host and domain
            ' from the last connection. No dialog is shown, so there is no cancel cleanup.
            objADSummary.MdiParent = Me

            Me.Refresh()

            lastAddedConnectionGUID = ReportConstants.gobjConnectionMGR.GetLastConnectionID()
            ReportFunctions.AddNewConnectionFromConnectionID(lastAddedConnectionGUID, domainName, hostName, vConnectionObjectId)

            If String.IsNullOrEmpty(vConnectionObjectId) Then
                vConnectionObjectId = lastAddedConnectionGUID
            End If

            objADSummary.CurrentConnectionObjectID = vConnectionObjectId
            objADSummary.CurrentHostName = hostName
            objADSummary.CurrentDomainName = domainName

            objADSummary.Show()
        Catch ex As Exception
            StartupHelpers.WriteToLog("mdiEVRENO", "mnuFileNewADSummary_Click", ex.Message, 0, "", "")
        End Try
    End Sub
    Private Sub OpenQuickReports(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteMenuItem.Click
        ' Any error below jumps to ErrorHandler, which logs and resumes at CleanUp, so the cleanup
        ' and key reset run on both the normal and the error path.
        On Error GoTo ErrorHandler
        Dim objQuickReports As EVRENO.frmQuickReports
        Dim objADSelectionObject As New DomainSelectionInfo
        Dim objFrmDomainSelection As New frmConnectionManager

        ' Three nodes are removed from the connection manager's configuration tree before it is
        ' shown, so only the remaining entries are offered for this selection.
        objFrmDomainSelection.TvwADReportConfiguration.Nodes.Remove(objFrmDomainSelection.TvwADReportConfiguration.Nodes.Item("AzureADReport"))
        objFrmDomainSelection.TvwADReportConfiguration.Nodes.Remove(objFrmDomainSelection.TvwADReportConfiguration.Nodes.Item("EMailSettings"))
        objFrmDomainSelection.TvwADReportConfiguration.Nodes.Remove(objFrmDomainSelection.TvwADReportConfiguration.Nodes.Item("ProfileManager"))
        objADSelectionObject.MonikerType = ReportConstants.MonikerType2.MonikerTypeLDAP
        objFrmDomainSelection.DomainSelectionObject = objADSelectionObject
        objFrmDomainSelection.ShowDialog()

        ' The quick report form opens only when the dialog was not canceled and the domain
        ' selection is valid. It receives the connection, domain, DC name and credentials from the
        ' selection object.
        If objADSelectionObject.IsDialogCanceled = False AndAlso objADSelectionObject.IsDomainSelectionValid = True Then
            objQuickReports = New EVRENO.frmQuickReports
            objQuickReports.MdiParent = Me

            objQuickReports.CurrentConnectionObjectID = objADSelectionObject.ConnectionObjectID
            objQuickReports.CurrentDomainName = objADSelectionObject.DomainName
            objQuickReports.CurrentHostName = objADSelectionObject.DCName
            objQuickReports.PasswordValue = objADSelectionObject.AuthInfo
            objQuickReports.UserNameValue = objADSelectionObject.UserName

            objQuickReports.Show()

        End If

CleanUp:
        My.Forms.DomainSelectionForm = Nothing
        objADSelectionObject = Nothing
        objFrmDomainSelection = Nothing
        _actionPaneNodeKey = String.Empty

        Return

ErrorHandler:

        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mdiEVRENO", "mnuFileNewReport_Click", "")
        Resume CleanUp

    End Sub
    Private Sub OpenPowerExport(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HelpMenuItem2.Click

        ' Unlike OpenBuiltinReportWizard, this path uses the My.Forms default instance.
        ' SetPowerExportSelection stores the selection on that instance, so it must run before
        ' ShowDialog is called on it. The instance is set to Nothing afterwards, so the next use
        ' creates a fresh form.
        Dim objTaskSettings As ReportTaskState
        Dim objPowerExportForm As PowerExportForm

        objPowerExportForm = New PowerExportForm()

        Me.Refresh()

        objTaskSettings = New ReportTaskState()

        objTaskSettings.Mode = "Create"
        objTaskSettings.ReportType = ReportTypeEnum.ReportTypeObjectQuickReports
        'For Azure
        objTaskSettings.IsAzureReport = CStr(False)

        ' The task is created with the quick-reports report type, and its settings go to the
        ' temporary database before the form is shown.
        ReportFunctions.MoveDataForTask(ReportConstants.TaskDataMoveTarget.MoveTaskDataToTempDatabase, objTaskSettings)

        SetPowerExportSelection()

        My.Forms.PowerExportForm.gTaskSettings = objTaskSettings
        My.Forms.PowerExportForm.ShowDialog()

        My.Forms.PowerExportForm = Nothing

    End Sub
    ''' <summary>
    ''' Has no Handles clause; it opens the AD summary with CopyMenuItem as sender.
    ''' </summary>
    Private Sub OnADSummaryMenuClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        OpenADSummaryReport(CopyMenuItem, New System.EventArgs())
    End Sub
    Friend Sub SetPowerExportSelection()

        ' Resolves the last connection the same way as the report paths and stores its object ID
        ' and host on My.Forms.PowerExportForm. Reading that property creates the default instance
        ' if none exists.
        Dim strDomainName As String
        Dim vConnectionObjectID As String
        Dim hostName As String = String.Empty
        vConnectionObjectID = String.Empty
        strDomainName = String.Empty
        Dim objMainReportForm As ReportPropertyStore = Nothing
        Dim adSelectionInfoObject As DomainSelectionInfo = Nothing

        Dim last_added_connection_GUID As String = ReportConstants.gobjConnectionMGR.GetLastConnectionID()
        ReportFunctions.AddNewConnectionFromConnectionID(last_added_connection_GUID, strDomainName, hostName, vConnectionObjectID)

        If String.IsNullOrEmpty(vConnectionObjectID) Then
            vConnectionObjectID = last_added_connection_GUID
        End If

        Dim dlgSel As New ReportSelectionInfo
        dlgSel.ConnectionObjectID = vConnectionObjectID
        dlgSel.TargetServerName = hostName
        My.Forms.PowerExportForm.ReportSelectionInfoObject = dlgSel

    End Sub

    Private Sub OpenDomainSelection(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutMenuItem.Click
        ' Uses a new DomainSelectionForm instance rather than the My.Forms default, and disposes
        ' it once the modal call returns.
        Dim dlgSel As DomainSelectionForm
        Dim activeDirObj As DomainSelectionInfo = New DomainSelectionInfo
        dlgSel = New DomainSelectionForm
        dlgSel.DomainSelectionObject = activeDirObj
        dlgSel.ShowDialog()
        dlgSel.Dispose()
    End Sub
#End Region

End Class
End Namespace
