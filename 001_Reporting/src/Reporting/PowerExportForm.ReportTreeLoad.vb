' Fills the power-export form's report tree from several sources, records one scheduled report,
' and lays out rows of the export grid. Custom reports, custom queries and permission reports are
' read through forward-only, read-only recordsets opened with ReportFunctions. Built-in security
' and object reports come from an ADObjectInfoBase instance and per-class report objects, whose
' entries arrive as "name;key" strings. LoadCustomReports only adds children under existing nodes
' keyed by the lowercase object name, so those parents must already be in tvwReports. The day and
' weekday option handlers switch which schedule controls are usable, and AddReportsToNode rebuilds
' one branch while keeping its check marks.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace Reporting
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Adds each non-obsolete custom report as a child of the tree node whose key is its lowercased
    ''' object name, and returns True only when the query opened and every row was added.
    ''' </summary>
    Private Function LoadCustomReports(ByRef dbPath As String) As Boolean
        ' Any runtime error jumps to L1, which logs, forces the result to False and resumes at L0,
        ' so cleanup and cursor reset run on both paths.
        On Error GoTo L1
        Dim loaded As Boolean
        Dim objectName As String
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing

        loaded = False
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' If either the connection or the recordset cannot be opened, no nodes are added and the
        ' result stays False without an error being logged.
        If ReportFunctions.OpenConnection(connection, dbPath) Then
            ' Grouping on both columns gives one row per object and report pair, so a report
            ' stored in several rows still yields a single node.
            If ReportFunctions.OpenRecordSet(recordset, "SELECT [Custom Report Name], [Object Name] FROM tblCustomReportMain " & "WHERE [Obsolete] = 0 GROUP BY [Object Name], [Custom Report Name]", connection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then

                If Not recordset.EOF Then objectName = recordset("Object Name").Value

                Do While Not recordset.EOF
                    Dim nodeKey As String
                    Dim nodeText As String
                    objectName = recordset("Object Name").Value
                    nodeText = recordset("Custom Report Name").Value
                    nodeKey = nodeText
                    ' Find returns an empty array when no node has the object-name key, so
                    ' indexing (0) raises an error that ends the whole load through L1, leaving
                    ' the rows read so far in the tree.
                    tvwReports.Nodes.Find(LCase(objectName), True)(0).Nodes.Add(nodeKey, nodeText)
                    recordset.MoveNext()
                Loop
                loaded = True
                ReportFunctions.CloseRecordset(recordset, True)
            End If
            ReportFunctions.CloseConnection(connection)
        End If

' Reached after a normal finish or after an error, so it closes whatever recordset and connection
' are still referenced.
L0:
        If Not recordset Is Nothing Then
            ReportFunctions.CloseRecordset(recordset, True)
        End If

        If Not connection Is Nothing Then Call ReportFunctions.CloseConnection(connection)

        LoadCustomReports = loaded
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Exit Function

L1:
        ' The procedure name logged here differs from the function name, which matters when
        ' searching the log.
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmPowerExport", "LoadCustomReportsFromDB", "")
        loaded = False
        Resume L0
    End Function


    ''' <summary>
    ''' Adds each non-obsolete custom query under parentNode, with the node key built from the
    ''' lowercased query name and the object name stored in Tag for later lookup.
    ''' </summary>
    Private Function LoadCustomQueries(ByVal parentNode As System.Windows.Forms.TreeNode, ByRef dbPath As String) As Boolean
        On Error GoTo L1
        Dim loaded As Boolean
        Dim objectName As String
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        loaded = False
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        If ReportFunctions.OpenConnection(connection, dbPath) Then
            If ReportFunctions.OpenRecordSet(recordset, "SELECT [Custom Query Name], [Object Name] FROM tblCustomQueryMain " & "WHERE [Obsolete] = 0 GROUP BY [Object Name], [Custom Query Name]", connection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                If Not recordset.EOF Then objectName = recordset("Object Name").Value

                Do While Not recordset.EOF
                    Dim queryName As String
                    Dim queryNode As System.Windows.Forms.TreeNode
                    objectName = recordset("Object Name").Value
                    queryName = recordset("Custom Query Name").Value
                    ' For a query named "Sales Totals" the key becomes "QCustom-sales totals" and
                    ' the visible text "sales totals"; the prefix keeps these keys apart from
                    ' custom report keys.
                    queryNode = parentNode.Nodes.Add(String.Concat("QCustom-", LCase(queryName)), LCase(queryName))
                    queryNode.Tag = objectName
                    recordset.MoveNext()
                Loop
                loaded = True
                ReportFunctions.CloseRecordset(recordset, True)
            End If
            ReportFunctions.CloseConnection(connection)
        End If

L0:
        If Not recordset Is Nothing Then ReportFunctions.CloseRecordset(recordset, True)
        If Not connection Is Nothing Then Call ReportFunctions.CloseConnection(connection)

        LoadCustomQueries = loaded
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Exit Function

L1:
        ' The logged procedure name is the same as in LoadCustomReports, so errors from the two
        ' loaders cannot be told apart in the log.
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmPowerExport", "LoadCustomReportsFromDB", "")
        loaded = False
        Resume L0
    End Function


    ''' <summary>
    ''' Fills the top level of tvwReports with one flat node per non-obsolete permission report,
    ''' sorted by name, and returns True when the query succeeded.
    ''' </summary>
    Private Function LoadPermissionsReports(ByRef dbPath As String) As Boolean
        On Error GoTo L1
        Dim loaded As Boolean
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        loaded = False
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        If ReportFunctions.OpenConnection(connection, dbPath) Then
            If ReportFunctions.OpenRecordSet(recordset, "SELECT [Report Name] FROM [tblPermissionRptMain] WHERE [Obsolete] " & "= 0 ORDER BY [Report Name]", connection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                ' Lines, expanders and check boxes are switched off because this list has no
                ' hierarchy and is used for single selection.
                tvwReports.ShowLines = False
                tvwReports.ShowPlusMinus = False
                tvwReports.CheckBoxes = False
                ' The shared 16 by 16 image list must be attached before nodes are added with the
                ' "report" image key.
                tvwReports.ImageList = My.Forms.MainForm.img16by16

                Do While Not recordset.EOF
                    Dim reportName As String
                    Dim nodeKey As String

                    reportName = recordset("Report Name").Value
                    nodeKey = reportName
                    tvwReports.Nodes.Add(nodeKey, reportName, "report", "report")
                    recordset.MoveNext()
                Loop
                loaded = True
                ReportFunctions.CloseRecordset(recordset, True)
            End If
            ReportFunctions.CloseConnection(connection)
        End If

L0:
        ' Runs after success or error, selecting the first node when nothing is selected so the
        ' form always has a current report if the list is not empty.
        If tvwReports.SelectedNode Is Nothing AndAlso tvwReports.Nodes.Count > 0 Then tvwReports.SelectedNode = tvwReports.Nodes(0)
        If Not recordset Is Nothing Then ReportFunctions.CloseRecordset(recordset, True)
        If Not connection Is Nothing Then Call ReportFunctions.CloseConnection(connection)

        LoadPermissionsReports = loaded
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Exit Function

L1:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmPowerExport", "LoadPermissionsReportsFromDB", "")
        loaded = False
        Resume L0
    End Function


    ''' <summary>
    ''' Replaces the contents of tblScheduledReports in the temporary schedule database with a
    ''' single row describing taskName; errors are not caught here and reach the caller after the
    ''' Finally cleanup.
    ''' </summary>
    Private Sub SaveScheduledReport(ByVal taskName As String, ByVal reportType As EVRENOManager60.Support.Common.ReportTypeEnum, ByRef reportId As String)
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        Dim objectName As String
        Dim scheduleDbName As String = "EVRENOTmpScheduleInfo.ark"
        Try
        If ReportFunctions.OpenConnection(connection, EVRENOManager60.Support.Common.CurrentPath(scheduleDbName)) Then
            ' Every existing row is deleted first, so the table holds at most the row written
            ' below.
            connection.Execute("Delete from tblScheduledReports", , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
            ' The always-false condition opens an empty updatable recordset used only to append
            ' the new row.
            If ReportFunctions.OpenRecordSet(recordset, "SELECT * FROM tblScheduledReports WHERE 1=2", connection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) Then
                ' Only the terminal services and object-based permissions types get an object
                ' name; for any other type objectName is left Nothing.
                If reportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeTerminalServicesReport Then
                    objectName = "TerminalService"
                ElseIf reportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedPermissionsReport Then
                    objectName = "PermissionsReport"
                End If

                recordset.AddNew()
                recordset("Task Name") = taskName
                recordset("Report ID") = reportId
                recordset("Object Name") = objectName
                ' reportId is written to both the ID and the title columns.
                recordset("Report Title") = reportId
                recordset("Report Type") = reportType
                recordset.Update()
                ReportFunctions.CloseRecordset(recordset, True)
            End If
            ReportFunctions.CloseConnection(connection)
        End If
        Finally
            If Not recordset Is Nothing Then ReportFunctions.CloseRecordset(recordset, True)
            If Not connection Is Nothing Then Call ReportFunctions.CloseConnection(connection)
        End Try
    End Sub


    ''' <summary>
    ''' Appends one row to grid for reportNode showing its title, category, export format and, when
    ''' enabled, the export folder and mail address; nothing is added when reportNode is Nothing.
    ''' </summary>
    Private Sub FillExportGrid(ByRef grid As System.Windows.Forms.DataGridView, ByRef reportCategory As String, ByRef reportNode As Object)
        Dim rowHeight As Single
        Dim exportFolder As String
        Dim reportTitle As String
        ' With time-stamp folders on, the trimmed task name is appended as a subfolder, adding a
        ' backslash only when the path lacks one, so "C:\Exports" and "C:\Exports\" with task
        ' "Weekly" both give "C:\Exports\Weekly".
        If _exportSettings.ExportToTimeStampFolder Then
            If Strings.Right(_exportSettings.ExportPath, 1) <> "\" Then
                exportFolder = _exportSettings.ExportPath & "\" & Trim(TxtTaskName.Text)
            Else
                exportFolder = _exportSettings.ExportPath & Trim(TxtTaskName.Text)
            End If
        Else
            exportFolder = _exportSettings.ExportPath
        End If

        If Not reportNode Is Nothing Then
            reportTitle = reportNode.Text
            rowHeight = 0
            grid.RowCount = grid.RowCount + 1
            ' lblCaption serves as a measuring label: its height is set to 15 twips in pixels and
            ' read back in twips to grow rowHeight to the largest value seen.
            lblCaption.Height = VB6.TwipsToPixelsY(15)
            lblCaption.Width = grid.Columns(0).Width
            lblCaption.Text = reportTitle
            rowHeight = IIf(rowHeight < VB6.PixelsToTwipsY(lblCaption.Height), VB6.PixelsToTwipsY(lblCaption.Height), rowHeight)
            grid.Rows.Item(grid.RowCount - 1).Cells(0).Value = reportTitle
            grid.Rows.Item(grid.RowCount - 1).Cells(1).Value = reportCategory
            grid.Rows.Item(grid.RowCount - 1).Cells(2).Value = _exportSettings.ExportFormat

            If _exportSettings.ExportReport Then
                lblCaption.Height = VB6.TwipsToPixelsY(15)
                lblCaption.Width = grid.Columns(3).Width
                lblCaption.Text = exportFolder
                rowHeight = IIf(rowHeight < VB6.PixelsToTwipsY(lblCaption.Height), VB6.PixelsToTwipsY(lblCaption.Height), rowHeight)
                grid.Rows.Item(grid.RowCount - 1).Cells(3).Value = exportFolder
            End If

            If _exportSettings.EmailReport Then grid.Rows.Item(grid.RowCount - 1).Cells(4).Value = _exportSettings.EMailToAddress
            ' At 96 DPI one pixel is 15 twips, so a rowHeight of 15 twips becomes 1 pixel and the
            ' row height 1 + 4 + 30 = 35 pixels.
            grid.Rows.Item(grid.RowCount - 1).Height = CInt(VB6.TwipsToPixelsY(rowHeight) + 4 + 30)
        End If
    End Sub


    ''' <summary>
    ''' Selecting the day-of-month option refreshes the summary, disables the weekday and week
    ''' pickers and enables the day-number field.
    ''' </summary>
    Private Sub DayOptionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptDay.Click
        If OptDay.Checked Then
            UpdateSummaryLabel()
            cboday.Enabled = False
            cboday.BackColor = SystemColors.Control
            WeekComboBox.Enabled = False
            WeekComboBox.BackColor = SystemColors.Control
            UDMonthDay.Enabled = True
            UDMonthDay.BackColor = SystemColors.Window
        End If
    End Sub


    ''' <summary>
    ''' Selecting the weekday option refreshes the summary and reverses DayOptionChanged, enabling
    ''' the weekday and week pickers and disabling the day-number field.
    ''' </summary>
    Private Sub WeekdayOptionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptThe.Click
        If OptThe.Checked Then
            UpdateSummaryLabel()
            UDMonthDay.Enabled = False
            UDMonthDay.BackColor = SystemColors.Control
            cboday.Enabled = True
            cboday.BackColor = SystemColors.Window
            WeekComboBox.Enabled = True
            WeekComboBox.BackColor = SystemColors.Window
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds tree with the two fixed built-in categories and their reports, storing each
    ''' report's description in its node Tag; errors are logged and leave the tree partly filled.
    ''' </summary>
    Private Sub LoadBuiltinSecurityReports(ByRef tree As System.Windows.Forms.TreeView)
        Dim reportNode As System.Windows.Forms.TreeNode
        Dim categoryIndex, reportIndex, separatorPos As Short
        Dim objectInfo As EVRENOManager60.ADObjectInfoBase
        Dim categoryNode As System.Windows.Forms.TreeNode
        Dim categories As String() = New String() {}
        Dim reportKey, reportName As String
        Dim reportEntries As String() = New String() {}

        Try
            tree.ImageList = My.Forms.MainForm.img16by16
            tree.Nodes.Clear()

            objectInfo = New EVRENOManager60.ADObjectInfoBase()
            categories = New String() {"Security Reports", "Auditing Reports"}

            ' AppPath and the install folder are set before CheckDB, and the report names are read
            ' only after CheckDB has run.
            objectInfo.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
            objectInfo.AppInstallFolderPath = EVRENOManager60.Support.Common.CurrentPath("")

            objectInfo.CheckDB("BuiltinReports")

            tree.Nodes.Clear()
            If Not IsNothing(categories) Then
                For categoryIndex = 0 To UBound(categories)
                    ' The category node key and image key are the lowercased category name, for
                    ' example "security reports", and this key is the one searched for below.
                    categoryNode = tree.Nodes.Add(categories(categoryIndex).ToLower(), categories(categoryIndex), LCase(categories(categoryIndex)), LCase(categories(categoryIndex)))
                    reportEntries = objectInfo.GetBuiltinSecurityReportNames(categories(categoryIndex))

                    ' An empty array has an upper bound of -1, so a category with no reports gets
                    ' only its header node.
                    For reportIndex = 0 To UBound(reportEntries)
                        ' Entries are split at the first semicolon: for "Locked Accounts;R12" the
                        ' position is 16, giving name "Locked Accounts" and key "R12". An entry
                        ' without a semicolon gives position 0 and Mid then raises, which ends the
                        ' load through the Catch.
                        separatorPos = InStr(reportEntries(reportIndex), ";")
                        reportName = Mid(reportEntries(reportIndex), 1, separatorPos - 1)
                        reportKey = Mid(reportEntries(reportIndex), separatorPos + 1)

                        reportNode = tree.Nodes.Find(categoryNode.Name, True)(0).Nodes.Add(reportKey, Trim(reportName), "report", "report")
                        reportNode.Tag = objectInfo.GetBuiltinSecurityReportDescription(reportKey)
                    Next

                    If Not IsNothing(reportEntries) Then reportEntries = Nothing
                Next
            End If

            ' Expanding and selecting are skipped when no node was added.
            If Not tree.Nodes.Count < 1 Then
                tree.ExpandAll()
                tree.SelectedNode = tree.Nodes(0)
            End If

            Exit Sub
        Catch ex As Exception
            StartupHelpers.WriteToLog(0, ex.Message, "frmPowerExport", "LoadBuiltinSecurityReports", "")
            Exit Sub
        Finally
            objectInfo = Nothing
            If Not IsNothing(categories) Then categories = Nothing
            If Not IsNothing(reportEntries) Then reportEntries = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds tvwReports with one top-level node per Active Directory object type allowed by
    ''' filter, keyed by its class name, with that class's built-in reports as children.
    ''' </summary>
    Private Sub LoadBuiltinObjectReports(ByRef filter As ReportConstants.ReportListFilter)
        Dim typeIndex, reportIndex, separatorPos As Short
        Dim objectInfo As EVRENOManager60.ADObjectInfoBase
        Dim reportObject As Object
        Dim tabNode As System.Windows.Forms.TreeNode
        Dim objectNames As String() = Nothing
        Dim className, reportKey, reportName As String
        Dim reportEntries As String() = Nothing

        Try
            tvwReports.Nodes.Clear()

            objectInfo = New EVRENOManager60.ADObjectInfoBase()
            objectNames = objectInfo.GetActiveDirectoryObjectNames(filter)
            objectInfo.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
            objectInfo.AppInstallFolderPath = EVRENOManager60.Support.Common.CurrentPath("")
            objectInfo.CheckDB("BuiltinReports")

            If Not IsNothing(objectNames) Then
                For typeIndex = 0 To UBound(objectNames)
                    className = GetProgIDClassNameForTab(objectNames(typeIndex))
                    tabNode = tvwReports.Nodes.Add(className, objectNames(typeIndex))
                    ' The report object is created from the class name and called late-bound, so
                    ' any class returned here must expose GetBuiltinReportNames.
                    reportObject = ReportFunctions.CreateAppropriteClassObject(className)
                    reportEntries = reportObject.GetBuiltinReportNames()

                    For reportIndex = 0 To UBound(reportEntries)
                        separatorPos = InStr(reportEntries(reportIndex), ";")
                        ' Uses the same "name;key" split as LoadBuiltinSecurityReports, with the
                        ' part after the semicolon becoming the node key.
                        reportName = Mid(reportEntries(reportIndex), 1, separatorPos - 1)
                        reportKey = Mid(reportEntries(reportIndex), separatorPos + 1)

                        tvwReports.Nodes.Find(tabNode.Name, True)(0).Nodes.Add(reportKey, Trim(reportName))
                    Next

                    reportObject = Nothing
                    If Not IsNothing(reportEntries) Then reportEntries = Nothing
                Next
            End If

            ' If no object names were returned the tree is empty, Item(0) raises, and the Catch
            ' logs it instead of selecting a node.
            tvwReports.Nodes.Item(0).EnsureVisible()
            tvwReports.SelectedNode = tvwReports.Nodes.Item(0)

            Exit Sub
        Catch ex As Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmPowerExport", "LoadAllObjectReports", "")
            Exit Sub
        Finally
            objectInfo = Nothing
            reportObject = Nothing
            If Not IsNothing(objectNames) Then objectNames = Nothing
            If Not IsNothing(reportEntries) Then reportEntries = Nothing
        End Try
    End Sub


    Public Property GetSelectedDomainName() As String
        Get
            Return _selectedDomainName
        End Get
        Set(ByVal Value As String)
            _selectedDomainName = Value
        End Set
    End Property


    Public Property ReportDBName() As String
        Get
            Return _reportDbName
        End Get
        Set(ByVal Value As String)
            _reportDbName = Value
        End Set
    End Property


    ''' <summary>
    ''' Replaces the children of the node keyed parentKey with the reports in the array, keyed by
    ''' ReportID and tagged with the report name.
    ''' </summary>
    Private Sub AddReportsToNode(ByVal parentKey As String, ByRef reports As Object)
        Dim addReport As Boolean
        Dim index As Short
        Dim checkedNames As Object = Nothing

        ' Checked node names are captured before the branch is cleared so they can be reapplied to
        ' the rebuilt nodes.
        GetCheckedNodeNames(tvwReports, checkedNames)

        tvwReports.Nodes.Find(parentKey, False)(0).Nodes.Clear()

        Dim indent As String
        Dim parameterInfo As String
        Dim reportId As String
        Dim reportName As String
        Dim displayText As String

        If Not IsNothing(reports) Then

            ' Reading starts at index 1, so element 0 of reports is never shown.
            For index = 1 To UBound(reports)
                reportName = reports(index).ReportName
                parameterInfo = reports(index).ParameterInfo
                ' A report "Members" with parameter info "(Group)" becomes "Members (Group)", and
                ' this combined text is also what goes into the Tag.
                If Not String.IsNullOrEmpty(parameterInfo) Then reportName = reportName & Space(1) & parameterInfo
                displayText = String.Empty

                addReport = True

                If addReport Then
                    displayText = reportName
                    If reports(index).ReportType <> ReportConstants.InsightRepType.InsightRepTypeTotalItemsCount And reports(index).ReportType <> ReportConstants.InsightRepType.InsightRepTypeConditionBasedItemsCount Then
                        indent = Space(8)
                    Else
                        indent = String.Empty
                    End If
                    displayText = indent & displayText

                    reportId = reports(index).ReportID
                    tvwReports.Nodes.Find(parentKey, True)(0).Nodes.Add(reportId, Trim(displayText))
                    ' The new node is found again by its ReportID across the whole tree to set its
                    ' Tag.
                    tvwReports.Nodes.Find(reportId, True)(0).Tag = reportName
                End If
            Next index
            ' Check marks are restored only when reports is not Nothing; with Nothing the branch
            ' is left empty and the earlier checks are not reapplied.
            CheckNodesByName(tvwReports, checkedNames)
        End If
    End Sub


End Class
End Namespace
