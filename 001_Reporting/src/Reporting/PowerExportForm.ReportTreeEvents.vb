' Drives the report-selection tree on the export wizard form and keeps its Next button in step
' with what the user has chosen. Check events either push a top-level node's state down to its
' children or let a helper update the parent. They also mark the form dirty and adjust a
' checked-node counter. In Azure mode, selection events copy the chosen node's names and tags into
' the shared selection object. Key presses on the tree are replayed through the check handler,
' each handler ends by re-evaluating Next for the current wizard step and report type, and host
' details for a scheduled task are written to a local database as one row.
#Region "Namespaces"
Imports EVRENOManager60.Support
Imports EVRENOManager60.Support.Common

#End Region

Namespace Reporting
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

#Region "Variables"
#End Region

#Region "Function HasCheckedNodes"
    ''' <summary>
    ''' Returns True when any top-level node or any of its direct children is checked; deeper levels
    ''' are not examined. The inner Exit For only leaves the child loop, but once the result is True
    ''' no later pass resets it. The late-bound parameter lets both tvwReports and CheckedFolderTree
    ''' be passed.
    ''' </summary>
    Private Function HasCheckedNodes(ByRef tvwReport As Object) As Boolean
        Dim i, j As Short
        HasCheckedNodes = False
        ' If clicked parent node 
        For i = 0 To tvwReport.Nodes.Count - 1
            If tvwReport.Nodes(i).Checked = True Then
                HasCheckedNodes = True
                Exit For
            Else
                ' Check child nodes
                For j = 0 To tvwReport.Nodes(i).GetNodeCount(False) - 1
                    If tvwReport.Nodes(i).Nodes(j).Checked = True Then
                        HasCheckedNodes = True
                        Exit For
                    End If
                Next
            End If
        Next
    End Function
#End Region

#Region "Private Sub HandleReportNodeChecked"
    Private Sub HandleReportNodeChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwReports.AfterCheck
        Dim currNode As TreeNode
        ' Programmatic Checked changes, such as those made to the children below, raise AfterCheck
        ' with an Unknown action. Returning here stops them from cascading again or being counted
        ' twice.
        If eventArgs.Action = TreeViewAction.Unknown Then Exit Sub
        ' Nodes with the "report" image key are only selected; every other node has its check
        ' state propagated.
        If eventArgs.Node.ImageKey <> "report" Then
            _isDirty = True
            If eventArgs.Node.Parent Is Nothing Then
                'Set child node checked state of parent
                For Each currNode In eventArgs.Node.Nodes
                    currNode.Checked = eventArgs.Node.Checked
                    If currNode.Checked = True Then
                        _checkedNodeCount = _checkedNodeCount + 1
                    Else
                        _checkedNodeCount = _checkedNodeCount - 1
                    End If
                Next currNode
            Else
                ReportFunctions.SetParentNode(eventArgs.Node)
                If eventArgs.Node.Checked = True Then
                    _checkedNodeCount = _checkedNodeCount + 1
                Else
                    _checkedNodeCount = _checkedNodeCount + 1
                End If
            End If
        Else
            tvwReports.SelectedNode = eventArgs.Node
        End If
        tvwReports.SelectedNode = eventArgs.Node
        UpdateNextButtonState()
    End Sub
#End Region

#Region "Private Sub HandleReportNodeSelected"
    Private Sub HandleReportNodeSelected(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwReports.AfterSelect

        If gTaskSettings.IsAzureReport Then
            ' A top-level node gets no selection recorded and disables Next.
            If eventArgs.Node.Parent Is Nothing Then
                cmdNext.Enabled = False
                Exit Sub
            End If
            If tvwReports.SelectedNode.Text IsNot Nothing Then
                _azureSelection.ParentName = eventArgs.Node.Parent.Name.Trim()
                ' Only children of the node named "AuditLog" are flagged as custom reports.
                If _azureSelection.ParentName = "AuditLog" Then
                    _azureSelection.IsCustomReport = True
                Else
                    _azureSelection.IsCustomReport = False
                End If

                _azureSelection.ParentText = eventArgs.Node.Parent.Text.Trim()
                _azureSelection.ParentTableName = eventArgs.Node.Parent.Tag.ToString()
                _azureSelection.SelectedReportText = eventArgs.Node.Text.Trim()
                _azureSelection.SelectedReportName = eventArgs.Node.Name.Trim()
                If eventArgs.Node.Tag IsNot Nothing Then
                    _azureSelection.SelectedReportTableName = eventArgs.Node.Tag.ToString()
                Else
                    ' Without a tag, the table name comes from the node text, so text " Users "
                    ' becomes "tblUsers".
                    _azureSelection.SelectedReportTableName = "tbl" + eventArgs.Node.Text.Trim()
                End If
                _azureSelection.SelectedNodeText = eventArgs.Node.Text.Trim()
                UpdateNextButtonState()
            End If

        Else
            If eventArgs.Node.ImageKey = "report" Then
                tvwReports.SelectedNode = eventArgs.Node
            End If
            UpdateNextButtonState()
        End If
    End Sub
#End Region

#Region "Private Sub HandleTreeKeyDown"
    Private Sub HandleTreeKeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwReports.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        ' KeyData carries modifier keys above bit 16, and integer division by &H10000 shifts them
        ' down into the low bits.
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        _keyboardInputIgnored = ReportFunctions.IgnoreKeyboardInputForNodeSelection(KeyCode)

        If _keyboardInputIgnored = False Then
            KeyCode = 0
            ' Passing ByMouse lets this synthetic event past the Unknown-action guard in
            ' HandleReportNodeChecked, so the selected node's current check state is processed as
            ' a user action.
            HandleReportNodeChecked(Me.tvwReports, New System.Windows.Forms.TreeViewEventArgs(tvwReports.SelectedNode, TreeViewAction.ByMouse))
        End If
    End Sub
#End Region

#Region "Private Sub UpdateNextButtonState"
    Private Sub UpdateNextButtonState()
        Dim BoolValue As Boolean
        Dim Index As Short


        If gTaskSettings.IsAzureReport Then
            ' Step 1 needs a recorded report and step 2 enables Next only for custom reports. In
            ' both steps an unmet condition leaves the button as it was rather than disabling it.
            Select Case CurrentStep
                Case 1
                    If String.IsNullOrEmpty(_azureSelection.SelectedNodeText) Then
                    Else
                        cmdNext.Enabled = True
                    End If
                Case 2
                    If gTaskSettings.ReportType = Common.ReportTypeEnum.rptAzureCustomReport Then
                        cmdNext.Enabled = True
                    End If
                Case 3
                    BoolValue = False
                    ' Step 3 can only advance once a server name has been typed.
                    If Not String.IsNullOrEmpty(txtServerName.Text) Then BoolValue = True
                    cmdNext.Enabled = BoolValue

                Case 4 To 7
                    cmdNext.Enabled = True
            End Select
        Else
            Select Case CurrentStep
                Case 1
                    ' Most report types need a checked node. DFS and printer reports need a
                    ' checked node for object reports and a selected report node otherwise, and
                    ' filtered OU lists always enable Next. For example, rptPrinterInfo fails the
                    ' first test and passes the second.
                    If gTaskSettings.ReportType <> ReportTypeEnum.rptFilteredListOfOUs And gTaskSettings.ReportType <> Common.ReportTypeEnum.rptDFSInfo And gTaskSettings.ReportType <> Common.ReportTypeEnum.rptPrinterInfo Then
                        cmdNext.Enabled = HasCheckedNodes(tvwReports)
                    ElseIf gTaskSettings.ReportType <> Common.ReportTypeEnum.rptFilteredListOfOUs Then
                        If ReportObjectKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                            cmdNext.Enabled = HasCheckedNodes(tvwReports)
                        Else
                            cmdNext.Enabled = tvwReports.SelectedNode.ImageKey = "report"
                        End If
                    Else
                        cmdNext.Enabled = True
                    End If
                Case 2
                    If ReportObjectKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                        cmdNext.Enabled = True
                    Else
                        ' For non-object reports, step 2 requires a checked folder, and the Cancel
                        ' button is set to the same state as Next.
                        cmdNext.Enabled = HasCheckedNodes(CheckedFolderTree)
                        CancelButton.Enabled = cmdNext.Enabled
                    End If
                Case 3
                    BoolValue = False
                    If Not String.IsNullOrEmpty(txtServerName.Text) Then BoolValue = True
                    cmdNext.Enabled = BoolValue

                Case 4 To 7
                    cmdNext.Enabled = True
            End Select
        End If
    End Sub

#End Region

#Region "Private Sub SaveHostsListInDB"
    Private Sub SaveHostsListInDB(ByVal taskName As String, ByVal domainName As String, ByVal hostName As String, ByVal hostInputOption As String, ByVal userName As String)
        ' Any failure jumps to ErrHandl, which logs the error and resumes at CleanUp so whatever
        ' is still open gets closed.
        On Error GoTo ErrHandl
        Dim StrDBName As String
        Dim ObjADODBConnection As Object
        Dim recordset As Object
        ObjADODBConnection = Nothing
        recordset = Nothing
        StrDBName = "EVRENOTmpScheduleInfo.ark"
        If ReportFunctions.OpenConnection(ObjADODBConnection, CurrentPath(StrDBName)) Then
            ' The table is emptied first so that afterwards it holds only this task's host row.
            ObjADODBConnection.Execute("Delete from tblScheduledHosts", , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
            ' The always-false 1=2 condition opens an empty recordset that carries only the
            ' table's columns, which AddNew then uses to insert the single row.
            If ReportFunctions.OpenRecordSet(recordset, "Select * from tblScheduledHosts where 1=2", ObjADODBConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) Then
                recordset.AddNew()
                recordset("Task Name") = taskName
                recordset("Domain Name") = domainName
                recordset("Host Name") = hostName
                recordset("Host Input Option") = hostInputOption
                recordset("User Name") = userName
                recordset.Update()
                ReportFunctions.CloseRecordset(recordset, True)
            End If
            ReportFunctions.CloseConnection(ObjADODBConnection)
        End If
CleanUp:
        If Not recordset Is Nothing Then ReportFunctions.CloseRecordset(recordset, True)
        If Not ObjADODBConnection Is Nothing Then ReportFunctions.CloseConnection(ObjADODBConnection)
        Exit Sub
ErrHandl:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmPowerExport", "SaveHostsListInDB", "")
        Resume CleanUp
    End Sub
#End Region

End Class
End Namespace
