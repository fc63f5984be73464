' Drives the parameter pages of the export form: it fills a two-column report grid, copies the
' checked reports from tvwReports into FolderTree, and lets the user view and edit each report's
' parameters. LoadSelectedReportsIntoParametersTree rebuilds FolderTree and _parameterCache
' together, both keyed by child node Name. The AfterSelect and Confirm handlers then read and
' replace entries in that cache, so the load must run before either handler is used. Grid rows are
' appended by AddParameterRows and styled by FormatGridRow, which works on the grid's last row.
' Parameter rows and scheduled report IDs are read through the ReportFunctions connection and
' recordset helpers.
Namespace Reporting
Partial Friend Class PowerExportForm
	Inherits System.Windows.Forms.Form

    '-- Builtin Reports Parameters variables

    '*************************************************************************
    'PURPOSE: To populate parameters information for builtin reports

    'PARMETERS: Variant (Parameters value array)
    '           String (Report ID)
    '           Integer (Array element index)

    'RETURNS: True or False
    '*************************************************************************
    Private Function GetSelectedReportParameterValues(ByVal pvdata As Object, ByVal ReportId As String, ByVal pintIndex As Short, ByRef ParameterName As String, ByRef ParameterType As Short, ByRef ParameterValue As String, Optional ByVal FilterParameterName As String = "") As Boolean
        Dim bysSQL As String
        Dim strSourceDBName As String
        Dim adoConnection As Object = Nothing
        Dim adoRecordSet As Object = Nothing

        Try


            ' The index must lie within the array bounds. Outside that range nothing is read and
            ' the function ends without a Return, giving the Boolean default False. Inside it,
            ' True is returned whether or not any row was found or the connection opened.
            If pintIndex >= 0 And pintIndex <= UBound(pvdata) Then
                If pvdata(pintIndex).IsParameterized Then

                    ' Parameters are read from the database named by the array element itself, so
                    ' different reports can use different sources.
                    strSourceDBName = pvdata(pintIndex).SourceDBName

                    ' With no filter, every parameter row for the report is selected; with a
                    ' filter, only the row whose name matches. Both values pass through
                    ' ReportFunctions.Quotes before being joined into the SQL text.
                    If String.IsNullOrEmpty(FilterParameterName) Then
                        bysSQL = "SELECT [Parameter Name],[Parameter Type],[Parameter Value] FROM [tblInsightParameters] WHERE [Report ID] = " & ReportFunctions.Quotes(ReportId)
                    Else
                        bysSQL = "SELECT [Parameter Name],[Parameter Type],[Parameter Value] FROM [tblInsightParameters] WHERE [Report ID] = " & ReportFunctions.Quotes(ReportId) & " AND [Parameter Name] = " & ReportFunctions.Quotes(FilterParameterName)
                    End If

                    If ReportFunctions.OpenConnection(adoConnection, strSourceDBName) Then

                        ' A forward-only, read-only server cursor is enough because the rows are
                        ' read once, in a single pass.
                        If ReportFunctions.OpenRecordSet(adoRecordSet, bysSQL, adoConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then

                            ' Each row overwrites the three ByRef outputs. With no filter and
                            ' three stored parameters, only the third row's name, type and value
                            ' reach the caller.
                            Do While Not adoRecordSet.EOF
                                ParameterName = adoRecordSet("Parameter Name").Value
                                ParameterType = adoRecordSet("Parameter Type").Value
                                ParameterValue = adoRecordSet("Parameter Value").Value
                                adoRecordSet.MoveNext()
                            Loop

                            ReportFunctions.CloseRecordset(adoRecordSet, True)
                        End If

                        ReportFunctions.CloseConnection(adoConnection)
                    End If
                Else
                    ' Reports that are not parameterized get "No Value" and type -1, so callers
                    ' can tell them apart from stored rows.
                    ParameterName = "No Value"
                    ParameterType = -1
                    ParameterValue = "No Value"
                End If
                Return True
            End If

        Catch ex As Exception
            ' A failure is logged and returned as False. The ByRef outputs keep whatever was
            ' assigned before the error.
            StartupHelpers.WriteToLog(Err.Number, ex.Message, "frmPowerExport", "GetParameterValuesofSelectedReportFromDB", "")
            Return False
        Finally
            ' Runs on success and on failure alike, handing any reference that is still set to the
            ' close helpers.
            If adoRecordSet IsNot Nothing Then ReportFunctions.CloseRecordset(adoRecordSet, True)
            If adoConnection IsNot Nothing Then ReportFunctions.CloseConnection(adoConnection)
        End Try
    End Function

    ''' <summary>
    ''' Appends rows to the grid. Column 0 holds the report name plus its ParameterInfo; column 1
    ''' shows "Edit" in blue underline for parameterized reports, or "&lt;None&gt;" in gray. With
    ''' IsLastElement False, only pvdata(item) is added, indented by seven spaces. With True, the
    ''' whole array is added without indent and item is ignored.
    ''' </summary>
    Private Sub AddParameterRows(ByVal grid As Windows.Forms.DataGridView, ByVal pvdata As Object, _
                                                        ByVal item As Short, Optional ByRef IsLastElement As Boolean = False)

        ' A Nothing array adds no rows.
        If Not IsNothing(pvdata) Then


            Dim ReportName As String
            Dim ParameterInfo As String
            Dim i As Short
            Dim errStr As String

            If IsLastElement = False Then

                ReportName = pvdata(item).ReportName
                ParameterInfo = pvdata(item).ParameterInfo

                ' For example, name "Users" with ParameterInfo "(Dept=Sales)" becomes "Users
                ' (Dept=Sales)".
                If Not String.IsNullOrEmpty(ParameterInfo) Then ReportName = ReportName & Space(1) & ParameterInfo
                If pvdata(item).IsParameterized Then
                    ' RowCount grows by one before any cell is written, so RowCount - 1 addresses
                    ' the new row; FormatGridRow relies on that same index.
                    grid.RowCount = grid.RowCount + 1
                    grid.Rows(grid.RowCount - 1).Cells(0).Value = "       " & ReportName
                    grid.Rows(grid.RowCount - 1).Cells(1).Value = "Edit"
                    FormatGridRow(grid, False, Drawing.Color.Blue, 400, True)
                Else
                    grid.RowCount = grid.RowCount + 1
                    grid.Rows(grid.RowCount - 1).Cells(0).Value = "       " & ReportName
                    grid.Rows(grid.RowCount - 1).Cells(1).Value = "<None>"
                    FormatGridRow(grid, False, System.Drawing.Color.Gray, 400)
                End If
            Else

                ' Error trapping is armed only in the bulk branch. An error jumps to ErrHandler,
                ' which shows a message and resumes at RefreshCursor.
                On Error GoTo ErrHandler
                System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
                ' The parent is repainted first and then locked against window updates, so the new
                ' rows appear together. LockWindowUpdate(0) at RefreshCursor releases the lock.
                grid.Parent.Refresh()
                ReportConstants.LockWindowUpdate(grid.Parent.Handle.ToInt32)

                ' The loop starts at 1, so element 0 of the array is not added in this branch.
                For i = 1 To UBound(pvdata)
                    ReportName = pvdata(i).ReportName
                    ParameterInfo = pvdata(i).ParameterInfo
                    If Not String.IsNullOrEmpty(ParameterInfo) Then ReportName = ReportName & Space(1) & ParameterInfo
                    If pvdata(i).IsParameterized Then

                        grid.RowCount = grid.RowCount + 1
                        grid.Rows(grid.RowCount - 1).Cells(0).Value = ReportName
                        grid.Rows(grid.RowCount - 1).Cells(1).Value = "Edit"
                        FormatGridRow(grid, False, System.Drawing.Color.Blue, 400, True)
                    Else

                        grid.RowCount = grid.RowCount + 1
                        grid.Rows(grid.RowCount - 1).Cells(0).Value = ReportName
                        grid.Rows(grid.RowCount - 1).Cells(1).Value = "<None>"
                        FormatGridRow(grid, False, System.Drawing.Color.Gray, 400)

                    End If
                Next

            End If

' Both the normal path and the error handler reach this point, which restores the default cursor
' and unlocks window updates. Resume Next keeps this cleanup from raising a second error.
RefreshCursor:
            On Error Resume Next
            Err.Clear()
            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
            ReportConstants.LockWindowUpdate(0)
            Exit Sub
ErrHandler:
            errStr = "The following error occurred while displaying information:" & vbCrLf & Err.Description
            MsgBox(errStr, vbOKOnly, "EVRENO InsightReport")
            ' Resume clears the error state and continues at the cleanup label, so the wait cursor
            ' and the window lock are undone.
            Resume RefreshCursor
        End If
    End Sub

    ''' <summary>
    ''' Resets the grid to an empty, read-only, single-selection list with two columns and bold
    ''' headers, ready for AddParameterRows.
    ''' </summary>
    Private Sub ConfigureReportGrid(ByRef grid As Windows.Forms.DataGridView)

        With grid
            'Clear it
            ReportFunctions.ClearDataGridViewContents(grid)

            'Default properties
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False
            .ReadOnly = True

            'Default style
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

            'Initilize Columns
            .ColumnCount = 2

            .Columns(0).HeaderText = "Report Name"
            .Columns(1).HeaderText = "Report Options"

            .Columns(1).Width = 67

            'Change the font color
            .ColumnHeadersDefaultCellStyle.Font = New Drawing.Font(Control.DefaultFont, Drawing.FontStyle.Bold)

            Dim c As DataGridViewColumn
            ' Sorting is turned off on every column, so rows keep the order in which
            ' AddParameterRows appended them.
            For Each c In grid.Columns
                c.SortMode = DataGridViewColumnSortMode.NotSortable
            Next
        End With

    End Sub

    ''' <summary>
    ''' Styles the grid's last row: column 0 in the window text colour, left aligned; column 1 in
    ''' pForeColor, centred. Setting CurrentCell to each cell also moves the grid's current cell to
    ''' that row.
    ''' </summary>
    Private Sub FormatGridRow(ByRef grid As Windows.Forms.DataGridView, _
                                            ByRef blnDefaultFontStyle As Boolean, _
                                            ByRef pForeColor As Drawing.Color, _
                                            ByRef pintRowHeight As Short, _
                                            Optional ByRef blnUndeline As Boolean = False)

        If grid Is Nothing = False Then
            With grid
                .CurrentCell = grid.Item(0, grid.RowCount - 1)

                ' A blnDefaultFontStyle of True selects bold and False selects regular.
                .CurrentCell.Style.Font = New Drawing.Font(Control.DefaultFont, IIf(blnDefaultFontStyle = True, Drawing.FontStyle.Bold, Drawing.FontStyle.Regular))
                .CurrentCell.Style.ForeColor = System.Drawing.SystemColors.WindowText
                .CurrentCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

                .CurrentCell = grid.Item(1, grid.RowCount - 1)

                .CurrentCell.Style.Font = New Drawing.Font(Control.DefaultFont, IIf(blnDefaultFontStyle = True, Drawing.FontStyle.Bold, Drawing.FontStyle.Regular))
                ' This assignment replaces the one above. Column 1's font is therefore underlined
                ' when blnUndeline is True and regular otherwise.
                .CurrentCell.Style.Font = New Drawing.Font(Control.DefaultFont, IIf(blnUndeline = True, Drawing.FontStyle.Underline, Drawing.FontStyle.Regular))
                .CurrentCell.Style.ForeColor = pForeColor
                .CurrentCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

                ' A height of zero or less leaves the row's auto-sized height. The callers in this
                ' class pass 400.
                If pintRowHeight > 0 Then .Rows(grid.RowCount - 1).Height = pintRowHeight
            End With
        End If

    End Sub

    ''' <summary>
    ''' Checks every node, at any depth, whose Name equals an element of pvdata. Find(...)(0) takes
    ''' the first match, so an element with no matching node fails on the index and raises an
    ''' exception.
    ''' </summary>
    Private Sub CheckNodesByName(ByRef tree As Windows.Forms.TreeView, ByVal pvdata As Object)

        'check the text for The Node(s)
        Dim item As Short
        For item = 0 To UBound(pvdata)
            tree.Nodes.Find(pvdata(item), True)(0).Checked = True
        Next

    End Sub

    'Purpose: Selectes nodes which has been scheduled before
    Private Sub SelectBuiltinReportsInTree(ByVal Checked As Object)

        ' Any error, including a Report ID with no node in tvwReports, is logged and jumps to
        ' CleanUp, which ends the loop early.
        On Error GoTo ErrorHandler
        Dim adoScheduleInfo As Object = Nothing
        Dim adoRecordSet As Object = Nothing
        Dim trNode As TreeNode
        Dim sDBPath As String

        sDBPath = "EVRENOTmpScheduleInfo.ark"
        ' Opens a schedule database file resolved under the application's current path and reads
        ' each distinct Report ID in its builtin report settings.
        If ReportFunctions.OpenConnection(adoScheduleInfo, EVRENOManager60.Support.Common.CurrentPath(sDBPath)) Then

            If ReportFunctions.OpenRecordSet(adoRecordSet, "Select Distinct [Report ID] from tblBuiltinReportSettings", adoScheduleInfo, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then

                Do While Not adoRecordSet.EOF
                    trNode = tvwReports.Nodes.Find(adoRecordSet("Report ID").Value, True)(0)
                    ' Only the exact string "checked" checks the nodes; any other value unchecks
                    ' them.
                    If Checked = "checked" Then
                        trNode.Checked = True
                    Else
                        trNode.Checked = False
                    End If
                    ' HandleReportNodeChecked is called after each change with a ByMouse action,
                    ' so it receives the node the same way a user click would pass it.
                    HandleReportNodeChecked(tvwReports, New TreeViewEventArgs(trNode, TreeViewAction.ByMouse))
                    adoRecordSet.MoveNext()
                Loop

                ReportFunctions.CloseRecordset(adoRecordSet, True)
            End If

            ReportFunctions.CloseConnection(adoScheduleInfo)
        End If

' Closes whatever is still open, on both the normal path and the error path.
CleanUp:
        If adoRecordSet IsNot Nothing Then ReportFunctions.CloseRecordset(adoRecordSet, True)
        If adoScheduleInfo IsNot Nothing Then ReportFunctions.CloseConnection(adoScheduleInfo)
        Exit Sub
ErrorHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmPowerExport", "SelectBuiltinReportsInTree", "")
        Resume CleanUp
    End Sub

    'Purpose: Gets list of selected elements in tree.
    'Parameters: Treeview control and Reference Parameter which returns the selected elements ot an array
    Private Sub GetCheckedNodeNames(ByVal treectrl As Windows.Forms.TreeView, ByRef rarrReportList As Object)

        Dim lstrList As String = String.Empty
        Dim m As Short
        Dim p As Short

        ' Only second-level nodes are examined. Checked roots and deeper nodes are not listed.
        For m = 0 To treectrl.Nodes.Count - 1
            For p = 0 To treectrl.Nodes(m).Nodes.Count - 1
                If treectrl.Nodes(m).Nodes(p).Checked Then
                    ' A comma is written only between names, so checked A and C give "A,C".
                    If String.IsNullOrEmpty(lstrList) Then
                        lstrList = lstrList & treectrl.Nodes(m).Nodes(p).Name
                    Else
                        lstrList = lstrList & "," & treectrl.Nodes(m).Nodes(p).Name
                    End If
                End If
            Next
        Next

        ' With nothing checked, Split returns one empty string rather than an empty array. A name
        ' that contains a comma is split in two.
        rarrReportList = lstrList.Split(","c)
    End Sub

    Private Sub ClearWeekdayChecks()

        ' Unchecks all seven weekday boxes, chkday0 through chkday6.
        chkday0.CheckState = Windows.Forms.CheckState.Unchecked
        chkday1.CheckState = Windows.Forms.CheckState.Unchecked
        chkday2.CheckState = Windows.Forms.CheckState.Unchecked
        chkday3.CheckState = Windows.Forms.CheckState.Unchecked
        chkday4.CheckState = Windows.Forms.CheckState.Unchecked
        chkday5.CheckState = Windows.Forms.CheckState.Unchecked
        chkday6.CheckState = Windows.Forms.CheckState.Unchecked

    End Sub

    'Purpose: Gets the selected builtin report items and assigns them to the treeview
    '         on second login page.
    Private Sub LoadSelectedReportsIntoParametersTree()

        Dim p As Integer, i As Short, m As Integer
        Dim parentnode As TreeNode
        Dim sParentNodeName As String
        Dim objBuiltinReportobject As Object
        Dim oAppSettings As EVRENOManager60.BuiltinReport

        Try
            oAppSettings = New EVRENOManager60.BuiltinReport
            objBuiltinReportobject = Nothing

            ' The report settings object is pointed at the application's current folder before any
            ' item objects are requested.
            oAppSettings.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
            oAppSettings.AppInstallFolderPath = EVRENOManager60.Support.Common.CurrentPath("")
            ' The tree and the cache are rebuilt from scratch together so their keys stay in step.
            ' Every child node added below gets a cache entry under the same Name.
            FolderTree.Nodes.Clear()
            _parameterCache = Nothing
            _parameterCache = New Collection

            For i = 0 To tvwReports.Nodes.Count - 1
                If tvwReports.Nodes(i).Checked Then
                    sParentNodeName = tvwReports.Nodes(i).Name
                    ' A checked root is copied across with all of its direct children. Its
                    ' lowercase text is used as both image keys.
                    FolderTree.Nodes.Add(sParentNodeName, tvwReports.Nodes(i).Text, tvwReports.Nodes(i).Text.ToLower, tvwReports.Nodes(i).Text.ToLower)

                    'Add all the child nodes to the treeview
                    For m = 0 To tvwReports.Nodes(i).GetNodeCount(False) - 1
                        ' GetNodeCount(False) counts direct children only, matching what Nodes(m)
                        ' indexes.
                        FolderTree.Nodes(sParentNodeName).Nodes.Add(tvwReports.Nodes(i).Nodes(m).Name, tvwReports.Nodes(i).Nodes(m).Text, "BRReport", "BRReport")
                        ' Reset before each lookup so the previous report's object is not carried
                        ' into this entry.
                        objBuiltinReportobject = Nothing

                        'Get the builtin report object of the selected item
                        oAppSettings.GetBuiltinReportItemObject(sParentNodeName, tvwReports.Nodes(i).Nodes(m).Name, objBuiltinReportobject)

                        ' In any mode other than "Create", the stored parameter info is applied to
                        ' the object before it is cached.
                        If gTaskSettings.Mode <> "Create" Then
                            SetReportParameterInfo(objBuiltinReportobject, sParentNodeName)
                        End If

                        ' Collection keys must be unique. A second report with the same Name
                        ' raises an error, which the Catch logs, leaving the tree partly built.
                        _parameterCache.Add(objBuiltinReportobject, tvwReports.Nodes(i).Nodes(m).Name)

                    Next
                End If

                'Here Reordering and adding checked nodes which has no child Nodes
                For p = 0 To tvwReports.Nodes(i).GetNodeCount(False) - 1
                    ' Children of a checked root were already added above, so this pass exits at
                    ' once for that root. It only picks up checked leaf children under an
                    ' unchecked root.
                    If tvwReports.Nodes(i).Checked = True Then Exit For
                    If tvwReports.Nodes(i).Nodes(p).GetNodeCount(False) = 0 And tvwReports.Nodes(i).Nodes(p).Checked = True Then
                        sParentNodeName = tvwReports.Nodes(i).Name
                        Dim arrt() As TreeNode = Nothing
                        ' The parent is looked up first so several checked children share one
                        ' parent node. For example, two checked reports under an unchecked folder
                        ' produce one folder node with two children.
                        arrt = FolderTree.Nodes.Find(sParentNodeName, False)
                        If arrt.Length = 0 Then
                            parentnode = FolderTree.Nodes.Add(sParentNodeName, tvwReports.Nodes(i).Text, tvwReports.Nodes(i).Text.ToLower, tvwReports.Nodes(i).Text.ToLower)

                        Else
                            parentnode = arrt(0)
                        End If
                        FolderTree.Nodes(parentnode.Name).Nodes.Add(tvwReports.Nodes(i).Nodes(p).Name, tvwReports.Nodes(i).Nodes(p).Text, "BRReport", "BRReport")
                        objBuiltinReportobject = Nothing

                        'Get the builtin report object of the selected item
                        oAppSettings.GetBuiltinReportItemObject(sParentNodeName, tvwReports.Nodes(i).Nodes(p).Name, objBuiltinReportobject)

                        If gTaskSettings.Mode <> "Create" Then SetReportParameterInfo(objBuiltinReportobject, sParentNodeName)
                        _parameterCache.Add(objBuiltinReportobject, tvwReports.Nodes(i).Nodes(p).Name)
                    End If
                Next
            Next

            ' Selecting the first root raises AfterSelect. UpdateParameterDetails then disables
            ' editing, because a root has no parent.
            If FolderTree.Nodes.Count > 0 Then
                FolderTree.ExpandAll()
                FolderTree.SelectedNode = FolderTree.Nodes(0)
            End If

        Catch ex As Exception
            StartupHelpers.WriteToLog(0, ex.Message, "frmPowerExport", "LoadSelectedBRReportsinParametersTreeView", "")
        Finally
            oAppSettings = Nothing
            objBuiltinReportobject = Nothing
        End Try

    End Sub

    Private Sub UpdateParameterDetails(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles FolderTree.AfterSelect
        'It is a child node, so just enable the parameters
        Dim objBuiltinReportobject As Object
        ' Only child nodes have cache entries. With a root selected, or nothing selected, editing
        ' is disabled and " Not Applicable" is shown.
        If ((FolderTree.SelectedNode Is Nothing = False) And (FolderTree.SelectedNode.Parent Is Nothing = False)) Then
            ' The lookup uses the node's Name, which is the key used when the cache was filled.
            objBuiltinReportobject = _parameterCache.Item(FolderTree.SelectedNode.Name)
            If objBuiltinReportobject Is Nothing = False Then
                ' Parameterized reports enable ConfirmButton and show their current ParameterInfo
                ' in the text box.
                If objBuiltinReportobject.IsParameterized Then
                    ConfirmButton.Enabled = True
                    PathTextBox.Text = String.Empty
                    PathTextBox.Text = objBuiltinReportobject.ParameterInfo
                Else
                    ConfirmButton.Enabled = False
                    PathTextBox.Text = String.Empty
                    PathTextBox.Text = " Not Applicable"
                End If
            End If
        Else
            ConfirmButton.Enabled = False
            PathTextBox.Text = String.Empty
            PathTextBox.Text = " Not Applicable"
        End If
        objBuiltinReportobject = Nothing
    End Sub

    Private Sub EditSelectedParameter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConfirmButton.Click
        Dim objBuiltinReportobject As Object
        Dim NTPath As String
        Dim strLastConnectionID As String
        Dim objEditPar As ReportCriteriaForm
        Dim strConnectionObjectID As String = String.Empty
        NTPath = String.Empty
        Dim TargetServername As String = String.Empty

        ' ConfirmButton is enabled by UpdateParameterDetails only for a parameterized child node,
        ' so Parent and the cache entry are expected to exist here.
        If FolderTree.SelectedNode Is Nothing = False Then
            objBuiltinReportobject = _parameterCache.Item(FolderTree.SelectedNode.Name)
            objEditPar = New ReportCriteriaForm
            objEditPar.BuiltinReportItemObject = objBuiltinReportobject
            ' The parent folder node's Name is passed as the object class name.
            objEditPar.ADObjectClassName = FolderTree.SelectedNode.Parent.Name
            ' The last used connection ID is resolved into a path, a server name and a connection
            ' object ID. When no object ID comes back, the raw ID is used instead.
            strLastConnectionID = ReportConstants.gobjConnectionMGR.GetLastConnectionID()
            ReportFunctions.AddNewConnectionFromConnectionID(strLastConnectionID, NTPath, TargetServername, strConnectionObjectID)
            If String.IsNullOrEmpty(strConnectionObjectID) Then
                strConnectionObjectID = strLastConnectionID
            End If
            objEditPar.ConnectionObjectID = strConnectionObjectID
            objEditPar.TargetServerName = TargetServername
            objEditPar.BuiltinReporttype = ReportConstants.BuiltinReportType.BuiltinReportTypeObject
            ' The dialog is modal, so the code below runs only after it closes.
            objEditPar.ShowDialog(Me)
            objEditPar.Dispose()
            objEditPar = Nothing

            ' ParameterInfo is read back from the same object that was given to the dialog, so
            ' edits made there show in the text box.
            PathTextBox.Text = objBuiltinReportobject.ParameterInfo
            ' Removing and then adding stores the object again under the same key. The entry moves
            ' to the end of the collection's order.
            _parameterCache.Remove(FolderTree.SelectedNode.Name)
            _parameterCache.Add(objBuiltinReportobject, FolderTree.SelectedNode.Name)

        End If
    End Sub

    Private Sub OnSelectAllCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnabledCheckBox.CheckedChanged
        Dim IsChecked As Boolean

        ' Any state other than Checked, including Indeterminate, clears the nodes.
        If EnabledCheckBox.CheckState = CheckState.Checked Then
            IsChecked = True
        Else
            IsChecked = False
        End If
        ' The tree is updated before UpdateNextButtonState runs, so the Next button is evaluated
        ' against the new check states.
        SetAllTreeNodesChecked(IsChecked)
        UpdateNextButtonState()

    End Sub

    Private Sub SetAllTreeNodesChecked(ByRef MarkAs As Boolean)
        Dim p As TreeNode
        ' Only the root nodes of CheckedFolderTree are set directly by this loop.
        For Each p In CheckedFolderTree.Nodes
            p.Checked = MarkAs
        Next
    End Sub

End Class
End Namespace
