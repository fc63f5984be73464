' Shows one Azure report in a window. On load it reads the report's stored table through
' MelteRio.AzureReportCollection, shapes the grid for the report type, and fills the quick-filter
' combos from the bound columns. Toolbar clicks lead to re-collection (CollectData, which then
' reruns the load handler), export or e-mail (PrepareQuery builds a select over the visible
' columns) and column customization (RefreshView re-queries only the chosen columns);
' SelectedRowID runs the advanced filter dialog. Both filters store their condition in strQuery
' and set isfilterApplied, which RefreshView appends so that a column change keeps the filter. The
' load handler is re-entered by collection, days-combo changes and filter clears, so it resets the
' combos, progress bar and grid each time.
Imports System.Text
Imports System.ComponentModel
Imports System.Globalization
Imports Reporting

Imports CMN = EVRENOManager60.Support.Common
Imports TSK = System.Threading.Tasks

Namespace EVRENO
Public Class AzureReportDisplay
    Inherits System.Windows.Forms.Form

    Private mReportDataSource As ReportDataSource

    ''' <summary>
    ''' Report key compared against fixed names such as "RecentlyDeletedUsers" and "DomainSummary"
    ''' in the load handler, RefreshView and the days-combo handler to pick the grid layout and
    ''' query shape.
    ''' </summary>
    Public SelectedReport As String = Nothing
    ''' <summary>
    ''' Parent node name; the load handler treats both "AuditLog" and "Audit Log" as the audit
    ''' layout, and CollectData passes it on as ReportNodeName.
    ''' </summary>
    Public SelectedReportParent As String = Nothing
    ''' <summary>
    ''' Name of the local table that every query in this form selects from, always wrapped in square
    ''' brackets.
    ''' </summary>
    Public SelectedReportTablename As String = Nothing
    Public SelectedReportTableParent As String = Nothing
    ''' <summary>
    ''' Caption text used for the window title and the report label; CollectData also compares it to
    ''' pick the two reports that receive a day selection.
    ''' </summary>
    Public SelectedReportnametoDisplay As String = Nothing
    ''' <summary>
    ''' Advanced filter dialog, created on first use and then reused so that its earlier conditions
    ''' stay in place; ClrFilter_Click replaces it with a new instance to drop them.
    ''' </summary>
    Private ReportFilter As FilterForm
    Public SelectedReportNodeTableName As String = Nothing
    Public SelectedReportNode As String = Nothing
    Public SavedReport As Boolean = False
    Public IsCollected As Boolean = False
    ''' <summary>
    ''' Last item the user committed in the days combo, handed to the collector as DaySelection for
    ''' the "Recently Created" reports only.
    ''' </summary>
    Dim strSelectedDate As String = Nothing
    'Used for Incremental collection
    Public refreshdays As Boolean = False
    Public UserName As String = Nothing
    Public TenantName As String = Nothing
    Public IsCustomReport As Boolean = False
    ''' <summary>
    ''' The condition of the advanced or quick filter, reused by RefreshView while isfilterApplied
    ''' is True.
    ''' </summary>
    Private strQuery As String = Nothing
    ''' <summary>
    ''' True while a quick or advanced filter condition is stored in strQuery; RefreshView only
    ''' appends strQuery when this is set.
    ''' </summary>
    Private isfilterApplied As Boolean = False
    Private m_IsInitializing As Boolean
    ''' <summary>
    ''' Full set of column names captured by the load handler, offered by the customize dialog even
    ''' after RefreshView has narrowed the grid to fewer columns.
    ''' </summary>
    Dim listofColumns As List(Of String) = New List(Of String)

    ''' <summary>
    ''' While True, the Resize handler skips the layout pass.
    ''' </summary>
    Public Property IsInitializing() As Boolean
        Get
            Return m_IsInitializing
        End Get
        Set(ByVal value As Boolean)
            m_IsInitializing = value
        End Set
    End Property

    ''' <summary>
    ''' An empty or null input returns Nothing, which for a DateTime is its default value, not a
    ''' null reference; other text is parsed with the current culture and throws if it does not
    ''' parse.
    ''' </summary>
    Function ConvertoDateTime(ByVal DateinString As String) As DateTime
        If (String.IsNullOrEmpty(DateinString)) Then
            Return Nothing
        Else
            Return Convert.ToDateTime(DateinString, CultureInfo.CurrentCulture)
        End If
    End Function

    Private Sub FindData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindData.Click
        ' Previous match highlights are cleared before the blank-text check, so pressing Find with
        ' an empty box still removes the old highlighting.
        Me.grdReportData.Focus()
        Me.grdReportData.DefaultCellStyle.BackColor = ReportConstants.CELL_DEFAULT_BACK_COLOR
        ReportFunctions.ClearGridDefaultBackColor(Me.grdReportData, ReportConstants.CELL_DEFAULT_BACK_COLOR)
        If Len(Trim(FindValue.Text)) = 0 Then
            Exit Sub
        End If

        ' Searching is skipped on an empty grid; ReportSearcher marks the matches inside
        ' grdReportData itself.
        If Me.grdReportData.RowCount >= 1 Then
            Dim strFindValue        As String
            Dim objFindData  As ReportSearcher
            strFindValue = Trim(FindValue.Text)
            objFindData = New ReportSearcher

            objFindData.FindDataInReport(Me.grdReportData, strFindValue)
            objFindData = Nothing
        End If
    End Sub

    ''' <summary>
    ''' One handler serves five toolbar items and dispatches on the clicked item's Name, so renaming
    ''' a control in the designer silently stops its case from running.
    ''' </summary>
    Private Sub Click_Event(ByVal sender As Object, ByVal e As System.EventArgs) Handles export.Click, email.Click, refreshdata.Click, customize.Click, FilterButton.Click
        Dim Item As ToolStripItem = DirectCast(sender, ToolStripItem)
        Select Case Item.Name
            Case "refreshdata"
                ' True asks the collector for a full refresh, unlike the days-combo path, which
                ' passes False.
                CollectData(True)
            Case "export", "email"
                ExportOrEmailCurrentReport(Item.Name)

            Case "customize"
                OpenCustomizeDialog()

            Case "btnFilter"
                SelectedRowID()
        End Select
    End Sub
    ''' <summary>
    ''' Runs the advanced filter: the dialog returns a condition string in ListofOperations, which
    ''' is stored in strQuery so that later column customization in RefreshView keeps the same where
    ''' clause.
    ''' </summary>
    Private Sub SelectedRowID()
        Dim dtReportData As System.Data.DataTable = New System.Data.DataTable()
        Dim azCollection As MelteRio.AzureReportCollection = New MelteRio.AzureReportCollection()
        Dim QueryStr As String = Nothing
        Dim listofcolumnname As List(Of String) = New List(Of String)()

        If Me.ReportFilter Is Nothing Then
            Me.ReportFilter = New FilterForm()
        End If
        Me.ReportFilter.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
        Me.ReportFilter.TenantName = ReportFunctions.AzureTenantName
        Me.ReportFilter.UserName = ReportFunctions.AzureUserName
        Me.ReportFilter.TableName = Me.SelectedReportTablename
        Me.ReportFilter.BringToFront()
        ' Modal call; execution resumes only after the user closes the filter dialog.
        Me.ReportFilter.ShowDialog()

        ' Cancelling the dialog clears isfilterApplied, so a following RefreshView queries without
        ' a condition even if strQuery still holds an old one.
        If Me.ReportFilter.Filter = False Then
            isfilterApplied = False
            Exit Sub
        Else
            isfilterApplied = True
        End If

        If Me.ReportFilter.ConditionsList.Items.Count > 0 Then
            For index = 0 To ReportFilter.ConditionsList.Items.Count - 1
                listofcolumnname.Add(CStr(Me.ReportFilter.ConditionsList.Items.Item(index)))
            Next
        End If

        If Me.ReportFilter.ListofOperations IsNot Nothing Then
            strQuery = Me.ReportFilter.ListofOperations
        Else
            Exit Sub
        End If

        ' The condition is concatenated as given, so the text produced by the filter dialog
        ' decides the where clause.
        QueryStr = "Select * from [" + Me.SelectedReportTablename + "] where" + strQuery

        azCollection.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
        azCollection.TenantName = Me.TenantName
        azCollection.UserName = Me.UserName
        azCollection.GetTableUsingQuery(Me.SelectedReportTablename, QueryStr, dtReportData)

        If Not dtReportData Is Nothing Then
            Me.grdReportData.DataSource = dtReportData
        End If

        ' The query selects every column, so the "(Applied)" marker from an earlier customization
        ' no longer matches the grid and is reset.
        If Me.customize.Text = "Add/Remove columns (Applied)" Then
            Me.customize.Text = "Add/Remove columns"
        End If
    End Sub

    Private Sub AzureReportDisplay_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            Cursor.Current = Cursors.WaitCursor
            ' If a form is closing, then the active windows count should decrease.
            ReportConstants.giActiveWindowsCount = CShort(ReportConstants.giActiveWindowsCount - 1)

            Call Me.InvalidateMDIToolBar(False)

            My.Forms.MainForm.sbrMain.Items.Item("msg").Text = String.Empty
            Cursor.Current = Cursors.Default
        Catch exp As Exception
            Call StartupHelpers.WriteToLog(Err.Number, Err.Description, "MODULE_NAME", "Unload", "")
        End Try
    End Sub
    ''' <summary>
    ''' Enables or disables main-window menu items from the active-window count and this form's grid
    ''' row count; On Error Resume Next lets a missing menu item or form skip that line instead of
    ''' aborting the rest.
    ''' </summary>
    Public Sub InvalidateMDIToolBar(ByRef blnDisableAllButtons As Boolean)
        On Error Resume Next

        Dim blnSRExists As Boolean
        Dim blnReportUnavailable As Boolean
        Dim blnRecordsExists As Boolean
        Dim blnAccessible As Boolean

        With My.Forms.MainForm

            ' Either no report window is left open or the caller forces every item off; both cases
            ' disable the whole set.
            If ReportConstants.giActiveWindowsCount = 0 Or blnDisableAllButtons = True Then
                ' If no user object is displayed
                .mnuFileConnectAs.Enabled = False
                .mnuFileNewWindow.Enabled = False
                .mnuViewRefreshData.Enabled = False
                .ExitMenuItem.Enabled = False
                .mnuFileExport.Enabled = False
                .PasteMenuItem.Enabled = False
            Else
                blnSRExists = (Me.grdReportData.RowCount >= 0)
                ' Export and paste need at least one row, while the refresh and exit items only
                ' use blnSRExists.
                blnRecordsExists = (Me.grdReportData.RowCount >= 1)
                blnAccessible = True

                .mnuFileNewWindow.Enabled = False
                If blnAccessible Then

                    ' if the connect as is NOT disabled and does have feature permission
                    ' then enable it.

                    .mnuFileConnectAs.Enabled = True
                Else
                    ' disable Connect As
                    .mnuFileConnectAs.Enabled = False
                End If

                .ExitMenuItem.Enabled = blnSRExists And blnAccessible

                .mnuViewRefreshData.Enabled = blnSRExists And blnAccessible
                .mnuFileExport.Enabled = blnRecordsExists And blnAccessible
                .PasteMenuItem.Enabled = blnRecordsExists And blnAccessible
            End If

        End With
    End Sub
    ''' <summary>
    ''' Offers the user a column subset through frmAzureCustomView and then re-queries only the
    ''' chosen columns via RefreshView.
    ''' </summary>
    Public Sub OpenCustomizeDialog()
        Dim lstofColumns As List(Of String) = New List(Of String)()
        For index = 0 To Me.grdReportData.ColumnCount - 1
            lstofColumns.Add(Me.grdReportData.Columns.Item(index).Name)
        Next

        Dim SelectedColumns As List(Of String) = New List(Of String)()
        Dim customAzureReport As New frmAzureCustomView()
        customAzureReport.CurrentColumn = lstofColumns
        ' Two saved columns including "Fields" means the load handler drew the one-row summary
        ' layout, whose grid columns are not table columns, so the current grid columns are
        ' offered instead.
        If Me.listofColumns.Count = 2 Then
            If Me.listofColumns.Contains("Fields") = True Then
                customAzureReport.ListofColumns = lstofColumns
            Else
                customAzureReport.ListofColumns = Me.listofColumns
            End If
        Else
            customAzureReport.ListofColumns = Me.listofColumns
        End If
        customAzureReport.ShowDialog()

        SelectedColumns = customAzureReport.SelectedListofColumns

        If SelectedColumns.Count > 0 Then
            ' Selecting as many columns as the full list, for example 8 of 8, shows the plain
            ' label; any smaller set, say 5 of 8, marks it "(Applied)".
            If Me.listofColumns.Count = SelectedColumns.Count Then
                Me.customize.Text = "Add/Remove columns"
            Else
                Me.customize.Text = "Add/Remove columns (Applied)"
            End If
            ' An empty selection, for example a cancelled dialog, leaves the grid unchanged.
            RefreshView(SelectedColumns)
        End If
    End Sub
    Private Sub AzureReportDisplay_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Errors during layout are ignored so that a resize can never raise from this event
        ' handler.
        On Error Resume Next
        If IsInitializing Then
            Exit Sub
        End If

        Call ResizeBuiltinReportWindow(True)

    End Sub

    ''' <summary>
    ''' Loads or reloads the whole view; CollectData, the days combo and both filter-clear handlers
    ''' call it directly, so every step here must be safe to run again on an already populated form.
    ''' </summary>
    Private Sub AzureReportDisplay_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Me.customize.Text = "Add/Remove columns (Applied)" Then
            Me.customize.Text = "Add/Remove columns"
        End If
        Me.LoadingLabel.Visible = True
        Me.CollectionProgressBar.Visible = True
        ' The steps below add 2 each; the audit, recent-logon, generic and empty-result paths make
        ' five steps and reach exactly 10, while the domain-summary, password-change and
        ' deleted-user paths reach 8.
        Me.CollectionProgressBar.Maximum = 10
        Call Me.InitializeDataGridView(Me.grdReportData)
        Me.FilterButton.Enabled = True
        Me.customize.Enabled = True
        Me.fraFilter.Enabled = True
        Try
            Me.FraDescription.SendToBack()
            Me.FraDescription.Dock = DockStyle.None
            Me.FraDescription.Visible = False
            ' The data view is assumed first; the empty-result branches below swap back to the
            ' FraDescription panel.
            Call SetDisplayState(True)
            Dim TempTable As System.Data.DataTable = New System.Data.DataTable
            ' Quick-filter combos restart with only their placeholder at index 0, which later
            ' handlers treat as "nothing selected".
            Me.ColumnCombo.Items.Clear()
            Me.ColumnCombo.Items.Add("--Select Column Name--")
            Me.ColumnCombo.SelectedIndex = 0
            Me.ValuesCombo.Items.Clear()
            Me.ValuesCombo.Items.Add("--Select Value--")
            Me.ValuesCombo.SelectedIndex = 0
            Me.Text = Nothing
            Me.Text = "Azure Report - " + Me.SelectedReportnametoDisplay
            ReportNameLabel.Text = Me.SelectedReportnametoDisplay
            Me.CollectionProgressBar.Value = Me.CollectionProgressBar.Value + 2
            Call FillGridfromdataBase(TempTable)
            Me.CollectionProgressBar.Value = Me.CollectionProgressBar.Value + 2
            If Not TempTable Is Nothing Then
                If TempTable.Rows.Count > 0 Then
                    ' Audit results carry ResultIndex and ResultCount columns that are removed
                    ' before binding so they never show in the grid, the customize list or the
                    ' export query.
                    If Me.SelectedReportParent = "AuditLog" Or Me.SelectedReportParent = "Audit Log" Then
                        If TempTable.Columns.Contains("ResultIndex") = True Then
                            Dim index As Integer = TempTable.Columns.IndexOf("ResultIndex")
                            TempTable.Columns.RemoveAt(index)
                        End If
                        If TempTable.Columns.Contains("ResultCount") Then
                            TempTable.Columns.Remove("ResultCount")
                        End If
                        Me.grdReportData.ColumnHeadersVisible = True
                        ' The grid is unbound and its columns cleared before each rebind so
                        ' columns from a previously shown table do not linger.
                        Me.grdReportData.DataSource = Nothing
                        Me.grdReportData.Columns.Clear()
                        Me.grdReportData.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
                        Me.grdReportData.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                        Me.grdReportData.RowsDefaultCellStyle.WrapMode = DataGridViewTriState.True
                        Me.grdReportData.DataSource = TempTable

                        Me.CollectionProgressBar.Value = Me.CollectionProgressBar.Value + 2

                    ElseIf Me.SelectedReport = "RecentUserLogon" Then
                        Me.grdReportData.ColumnHeadersVisible = True
                        Me.grdReportData.DataSource = Nothing
                        Me.grdReportData.Columns.Clear()
                        Me.grdReportData.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
                        Me.grdReportData.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                        Me.grdReportData.RowsDefaultCellStyle.WrapMode = DataGridViewTriState.True
                        Me.grdReportData.DataSource = TempTable

                        Me.CollectionProgressBar.Value = Me.CollectionProgressBar.Value + 2

                    ElseIf Me.SelectedReport = "DomainSummary" Then
                        Me.grdReportData.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                        Me.grdReportData.ColumnHeadersVisible = True
                        Me.grdReportData.DataSource = Nothing
                        Me.grdReportData.Columns.Clear()
                        Me.grdReportData.DataSource = TempTable
                    ElseIf Me.SelectedReport = "RecentPasswordChanges" Then
                        Me.grdReportData.ColumnHeadersVisible = True
                        Me.grdReportData.DataSource = Nothing
                        Me.grdReportData.Columns.Clear()
                        Me.grdReportData.DataSource = TempTable
                        If Not Me.grdReportData Is Nothing Then
                            If Me.grdReportData.Rows.Count > 0 Then
                                If Me.grdReportData.Columns.Contains("Password Changed DateTime") Then
                                    ' Newest password changes are listed first whenever the table
                                    ' has that column.
                                    grdReportData.Sort(grdReportData.Columns.Item("Password Changed DateTime"), ListSortDirection.Descending)
                                End If
                            End If
                        End If
                    ElseIf Me.SelectedReport = "RecentlyDeletedUsers" Then
                        Dim Fromdatetime As DateTime
                        Dim TODateTime As DateTime
                        ' The day range comes from the days combo text; rows outside it are hidden
                        ' through the view's RowFilter instead of a new query.
                        MelteRio.AzureReportCollection.GetFromDateandToDate(NumberOfDaysCombo.SelectedItem.ToString(), Fromdatetime, TODateTime)
                        Me.grdReportData.ColumnHeadersVisible = True
                        Me.grdReportData.DataSource = Nothing
                        Me.grdReportData.Columns.Clear()
                        ' DataView expressions read #...# date literals in month/day/year form,
                        ' hence the invariant culture format; both bounds are inclusive here.
                        TempTable.DefaultView.RowFilter = "[Deletion DateTime] >= #" & Fromdatetime.ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture) & "# and [Deletion DateTime] <= #" & TODateTime.ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture) & "#"
                        If TempTable Is Nothing = True Then
                            Me.FraDescription.BringToFront()
                            Me.FraDescription.Dock = DockStyle.Fill
                            Me.FraDescription.Visible = True
                            Call SetDisplayState(False)
                        ElseIf TempTable.DefaultView.Count > 0 Then
                            Me.grdReportData.DataSource = TempTable.DefaultView
                        Else
                            Me.FraDescription.BringToFront()
                            Me.FraDescription.Dock = DockStyle.Fill
                            Me.FraDescription.Visible = True
                            Call SetDisplayState(False)
                        End If

                    Else
                        ' A single-row result is turned on its side: each source column becomes a
                        ' grid row with its caption under "Fields" and its value under "Values",
                        ' so a row with columns Name and Count and values "A" and 5 gives two
                        ' rows, Name | A and Count | 5. Filtering and customizing are turned off
                        ' because these grid columns are not table columns.
                        If TempTable.Rows.Count = 1 Then
                            Me.FilterButton.Enabled = False
                            Me.customize.Enabled = False
                            Me.grdReportData.ColumnHeadersVisible = False
                            Me.grdReportData.DataSource = Nothing
                            Me.grdReportData.Columns.Clear()
                            Me.grdReportData.Columns.Add("Fields", "Fields")
                            Me.grdReportData.Columns.Add("Values", "Values")
                            Dim columnheadersFontStyle As DataGridViewCellStyle = New DataGridViewCellStyle
                            For index As Integer = 0 To TempTable.Columns.Count - 1
                                Me.grdReportData.Rows.Add()
                                Me.grdReportData.Rows(index).Cells("Fields").Value = TempTable.Columns(index).Caption
                                Me.grdReportData.Rows(index).Cells("Fields").Style.Font = New Font("Arial", 8, FontStyle.Bold)
                                Me.grdReportData.Rows(index).Cells("Values").Value = TempTable.Rows(0)(index)
                            Next

                            Me.fraFilter.Enabled = False
                            Me.grdReportData.Columns("Fields").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                            Me.grdReportData.Columns.Item("Values").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                        Else
                            Me.grdReportData.ColumnHeadersVisible = True
                            Me.grdReportData.DataSource = Nothing
                            Me.grdReportData.Columns.Clear()
                            Me.grdReportData.DataSource = TempTable
                        End If

                        Me.CollectionProgressBar.Value = Me.CollectionProgressBar.Value + 2
                    End If
                Else
                    Me.FraDescription.BringToFront()
                    Me.FraDescription.Dock = DockStyle.Fill
                    Me.FraDescription.Visible = True
                    Call SetDisplayState(False)
                    Me.CollectionProgressBar.Value = Me.CollectionProgressBar.Value + 2
                End If
            Else
                Exit Sub
            End If
            ' The column list is rebuilt only when it is empty or holds exactly two entries (the
            ' summary layout); otherwise the list from an earlier load is kept, so a reload after
            ' customization still knows every column.
            If listofColumns.Count > 0 And Not listofColumns.Count = 2 Then
            Else
                listofColumns = New List(Of String)()
                If Me.grdReportData.ColumnCount > 0 Then
                    For index = 0 To Me.grdReportData.ColumnCount - 1
                        listofColumns.Add(Me.grdReportData.Columns.Item(index).Name.ToString())
                        Me.ColumnCombo.Items.Add(Me.grdReportData.Columns.Item(index).Name.ToString().Trim())
                    Next
                End If
            End If
            Me.CollectionProgressBar.Value = Me.CollectionProgressBar.Value + 2

            ' The combo has more than its placeholder only if the loop above ran; otherwise it is
            ' refilled from the kept column list.
            If Me.ColumnCombo.Items.Count > 1 Then
            Else
                For Each CurrentColumn In Me.listofColumns
                    Me.ColumnCombo.Items.Add(CurrentColumn)
                Next
            End If
            For index = 0 To Me.grdReportData.ColumnCount - 1
                ' Explicit None makes each column stop following the grid-level mode and keep its
                ' current width, so the user can resize it.
                Me.grdReportData.Columns(index).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            Next
            Me.CollectionProgressBar.Value = Me.CollectionProgressBar.Value + 2
        Catch ex As Exception
            StartupHelpers.WriteToLog(0, ex.Message, "AzureReportDisplay", "AzureReportDisplay_Load", "")
        Finally
            ' Resetting the bar here matters because this handler runs repeatedly; without
            ' returning Value to 0 the next run's +2 steps would pass Maximum and throw.
            Me.CollectionProgressBar.Visible = False
            Me.CollectionProgressBar.Value = 0
            Me.LoadingLabel.Visible = False
        End Try
    End Sub
    ''' <summary>
    ''' Re-queries the report table for only the given columns; the local strQuery below hides the
    ''' field of the same name, so the field is reached only as Me.strQuery.
    ''' </summary>
    Public Sub RefreshView(ByVal listofSelectedFields As List(Of String))
        '## Get the fields user has selected
        Dim qfilter As New StringBuilder
        Dim qfields As String = Nothing
        Dim strQuery As String = Nothing
        Dim CustomAzureReportData As DataTable = New DataTable
        If Not listofSelectedFields Is Nothing Then
            For Each ColumnName In listofSelectedFields
                ' Each name is bracketed and comma-joined, so "Name" and "Mail" become
                ' "[Name],[Mail]" after the trailing comma is trimmed.
                qfilter.Append("[" + ColumnName + "],")
            Next
        End If
        qfields = qfilter.ToString()
        qfields = qfields.TrimEnd(CChar(","))

        ' The deleted-users day range takes precedence: when it applies, a stored filter condition
        ' is not added to the query.
        If Me.SelectedReport = "RecentlyDeletedUsers" Then
            Dim Fromdatetime As DateTime
            Dim TODateTime As DateTime
            Dim Selecteditem As String
            Selecteditem = Me.NumberOfDaysCombo.SelectedItem.ToString
            MelteRio.AzureReportCollection.GetFromDateandToDate(Selecteditem, Fromdatetime, TODateTime)
            strQuery = "Select " & qfields & " from [" + Me.SelectedReportTablename & "] where [Deletion DateTime] > #" & Fromdatetime.ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture) & "# and [Deletion DateTime] < #" & TODateTime.ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture) & "#"
        ElseIf Me.isfilterApplied = True Then
            If Me.strQuery IsNot Nothing Then
                strQuery = "Select " & qfields & " from [" + Me.SelectedReportTablename & "] where " + Me.strQuery
            Else
                strQuery = "Select " & qfields & " from [" + Me.SelectedReportTablename & "]"
            End If
        Else
            strQuery = "Select " & qfields & " from [" + Me.SelectedReportTablename & "]"
        End If
        Dim collection As MelteRio.AzureReportCollection = New MelteRio.AzureReportCollection
        Try
            collection.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
            collection.TenantName = Me.TenantName
            collection.UserName = Me.UserName
            collection.GetTableUsingQuery(Me.SelectedReportTablename, strQuery, CustomAzureReportData)
            If Not CustomAzureReportData Is Nothing Then
                ' Old columns are cleared before binding so a narrower column set does not leave
                ' stale columns from the wider table.
                Me.grdReportData.Columns.Clear()
                ' A result with no columns or no rows switches to the empty-result panel and
                ' disables the toolbar and quick filter through SetDisplayState(False).
                If CustomAzureReportData.Columns.Count > 0 Then
                    If CustomAzureReportData.Rows.Count > 0 Then
                        Me.FraDescription.SendToBack()
                        Me.FraDescription.Dock = DockStyle.None
                        Me.FraDescription.Visible = False
                        Call SetDisplayState(True)
                        Me.grdReportData.DataSource = CustomAzureReportData
                    Else
                        Me.FraDescription.BringToFront()
                        Me.FraDescription.Dock = DockStyle.Fill
                        Me.FraDescription.Visible = True
                        Call SetDisplayState(False)
                    End If
                Else
                    Me.FraDescription.BringToFront()
                    Me.FraDescription.Dock = DockStyle.Fill
                    Me.FraDescription.Visible = True
                    Call SetDisplayState(False)
                End If
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog(0, ex.Message, "Azure Report Display", "Fill Grid From Database", "")
        Finally
            collection = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Loads the whole report table into the caller's DataTable; on any exception it only logs, so
    ''' the caller gets whatever the table held, often still empty.
    ''' </summary>
    Public Sub FillGridfromdataBase(ByRef temptable As System.Data.DataTable)
        Dim azureReportCollection As MelteRio.AzureReportCollection = New MelteRio.AzureReportCollection
        Try
            azureReportCollection.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
            azureReportCollection.TenantName = Me.TenantName
            azureReportCollection.UserName = Me.UserName
            azureReportCollection.GetResultedTable(Me.SelectedReportTablename, temptable)
        Catch ex As Exception
            StartupHelpers.WriteToLog(0, ex.Message, "Azure Report Display", "Fill Grid From Database", "")
        Finally
            azureReportCollection = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Builds the tenant's data file path: with CurrentPath("") returning "C:\App" and TenantName
    ''' "TenantA" the result is "C:\App\TenantA.ark".
    ''' </summary>
    Public Sub GetDataBaseLocation(ByRef DataBaseLocation As String)
        DataBaseLocation = Nothing

        Dim AppPath As String = Nothing
        If String.IsNullOrEmpty(Trim(AppPath)) Then
            AppPath = CMN.CurrentPath("")
        End If

        DataBaseLocation = AppPath + "\" + TenantName + ".ark"
    End Sub
    ''' <summary>
    ''' The action name is compared case-insensitively, so the toolbar item names "export" and
    ''' "email" reach the matching dialogs; any other text does nothing.
    ''' </summary>
    Public Sub ExportOrEmailCurrentReport(ByVal strAction As String)
        Dim DataBaseLocation As String = Nothing
        GetDataBaseLocation(DataBaseLocation)

        Dim Query As String = Nothing
        PrepareQuery(Query)

        Dim blnExport As String = ""

        If Not String.IsNullOrEmpty(Query) Then
            If String.Compare(strAction, "Export", True) = 0 Then
                ' Export and e-mail both receive the query text and the data file path rather than
                ' the grid itself, so what they produce follows PrepareQuery's column list.
                ReportFunctions.ShowExportViewer(Query, ReportConstants.ExportOrViewAction.ShowExportDialog, DataBaseLocation, Me.ReportNameLabel.Text, "Azure AD Reports", "", False)

            ElseIf String.Compare(strAction, "email", True) = 0 Then
                ReportFunctions.ShowNewEmailDialog(Me.ReportNameLabel.Text, "Azure AD Reports", Query, DataBaseLocation, True, False, Me.grdReportData.Rows.Count)
            End If
        Else
            StartupHelpers.WriteToLog("frmBulitinReport", "ExportOrEmailCurrentReport", "Unable to Export/E-mail Report. ExportQuery is empty for RS", 0L, "", "")
        End If
    End Sub

    ''' <summary>
    ''' Builds the export query from the columns the grid shows, so with grid columns Name and Mail
    ''' it gives "select [Name],[Mail] from [table]".
    ''' </summary>
    Public Sub PrepareQuery(ByRef Query As String)
        Dim lstDBColumnNames As StringBuilder = New StringBuilder()
        Dim qfields As String = Nothing
        Dim CheckForSummaryReport As Boolean

        ' This local list hides the form-level listofColumns, so the field is neither read nor
        ' changed here.
        Dim listofColumns As List(Of String) = New List(Of String)()
        CheckForSummaryReport = False
        If Not grdReportData Is Nothing Then
            If Me.grdReportData.ColumnCount > 0 Then
                For index = 0 To Me.grdReportData.ColumnCount - 1
                    listofColumns.Add(grdReportData.Columns(index).Name)
                Next
            End If
        End If
        If Not listofColumns Is Nothing Then
            For Each item As String In listofColumns
                lstDBColumnNames.Append("[" + item + "],")
            Next
        End If
        ' The two-column summary layout with a "Fields" column has no matching table columns, so
        ' every column of the table is selected instead.
        If listofColumns.Count = 2 Then
            If listofColumns.Contains("Fields") Then
                CheckForSummaryReport = True
            End If
        Else
            CheckForSummaryReport = False
        End If
        qfields = lstDBColumnNames.ToString()
        qfields = qfields.TrimEnd(CChar(","))
        If CheckForSummaryReport = True Then
            Query = "select * from [" + Me.SelectedReportTablename + "]"
        Else
            Query = "select " & qfields + " from [" + Me.SelectedReportTablename + "]"
        End If
    End Sub
    ''' <summary>
    ''' Runs a collection into the local store through MelteRio.AzureReportCollection and then
    ''' reruns the load handler to show the new data; blnrefreshVal is passed through as BlnRefresh.
    ''' </summary>
    Public Sub CollectData(ByVal blnrefreshVal As Boolean)
        Dim calcTask As TSK.Task = Nothing
        Try
            Dim DataBaseLocation As String = Nothing
            Dim TempTable As System.Data.DataTable = New System.Data.DataTable
            Dim azurerepcoll As MelteRio.AzureReportCollection = New MelteRio.AzureReportCollection
            azurerepcoll.AppPath = CMN.CurrentPath("")
            azurerepcoll.SettingsPath = CMN.CurrentPath("ServerSettings.XML")
            azurerepcoll.SelectedReportTableName = Me.SelectedReportTablename
            azurerepcoll.SelectedReportParentTableName = Me.SelectedReportTableParent
            ' Tenant and user come from ReportFunctions here, while the read paths in this form
            ' use the form's TenantName and UserName.
            azurerepcoll.TenantName = ReportFunctions.AzureTenantName
            azurerepcoll.ReportNodeName = Me.SelectedReportParent
            azurerepcoll.ReportNodeValue = Me.SelectedReport
            azurerepcoll.UserName = ReportFunctions.AzureUserName
            azurerepcoll.BlnRefresh = blnrefreshVal
            azurerepcoll.IsCustomReport = Me.IsCustomReport
            ' Only these two report captions send the saved day selection to the collector.
            If (Me.SelectedReportnametoDisplay = "Recently Created Groups" Or Me.SelectedReportnametoDisplay = "Recently Created Users") Then
                azurerepcoll.DaySelection = strSelectedDate
            End If
            azurerepcoll.GetDataBaseLocation(DataBaseLocation)
            ' The call returns before the reload, so the grid shows the data only after collection
            ' has finished on this thread.
            azurerepcoll.CollectData()
            Me.AzureReportDisplay_Load(Nothing, New System.EventArgs)
        Catch ex As Exception
            StartupHelpers.WriteToLog(0, ex.Message, "Collect Data", "Azure Report Display", "")
        Finally
            If Not calcTask Is Nothing Then
                Call calcTask.Dispose()
            End If
        End Try
    End Sub

    Private Sub cmboNumberofDays_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumberOfDaysCombo.SelectedValueChanged
        ' Only committed user selections go through, because refreshdays is set by
        ' SelectionChangeCommitted; value changes made in code leave it False and are ignored.
        If Me.refreshdays = True Then
            Dim ItemSelected As String
            If Me.SelectedReport = "RecentlyDeletedUsers" Then
                ' Only reload the grid
                If Me.customize.Text = "Add/Remove columns (Applied)" Then
                    Me.customize.Text = "Add/Remove columns"
                End If
                ' Deleted users are filtered by date inside the load handler, so no new collection
                ' is needed; refreshdays stays True on this path.
                AzureReportDisplay_Load(Nothing, New System.EventArgs)
            Else
                If Me.customize.Text = "Add/Remove columns (Applied)" Then
                    Me.customize.Text = "Add/Remove columns"
                End If

                ItemSelected = Me.NumberOfDaysCombo.SelectedItem.ToString
                strSelectedDate = ItemSelected
                ' Other reports need a new collection for the chosen day range; the flag is
                ' cleared afterwards so the next change must be committed again.
                Call CollectData(False)
                Me.refreshdays = False
            End If

        End If
    End Sub
    Private Sub cmboNumberofDays_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumberOfDaysCombo.SelectionChangeCommitted
        Me.refreshdays = True
    End Sub

    Private Sub CmboColumn_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ColumnCombo.SelectedIndexChanged
        ' Index 0 is the placeholder, so choosing it leaves the value list as it is.
        If Not Me.ColumnCombo.SelectedIndex = 0 Then
            Dim TableContainer As System.Data.DataTable = New System.Data.DataTable
            ' The full table is read again from the store, so the value list reflects stored data
            ' rather than the grid's current filter.
            FillGridfromdataBase(TableContainer)
            If TableContainer.Rows.Count > 0 Then
                ' The two date columns are collected as DateTime values so that duplicates compare
                ' by date; all other columns are compared as text.
                If Me.ColumnCombo.SelectedItem <> "Created Date" And Me.ColumnCombo.SelectedItem <> "Modified Date" Then
                    Dim ColumnListVallues As List(Of String) = New List(Of String)()
                    Dim ColumnIndex As Integer = TableContainer.Columns.IndexOf(TableContainer.Columns(Me.ColumnCombo.SelectedItem))
                    For i As Integer = 0 To TableContainer.Rows.Count - 1
                        ' Null, duplicate and empty-text values are skipped, so values "A", "",
                        ' "A", "B" give the list "A", "B".
                        If IsDBNull(TableContainer.Rows(i)(ColumnIndex)) Then
                        ElseIf ColumnListVallues.Contains(CStr(TableContainer.Rows(i)(ColumnIndex))) Then
                        ElseIf TableContainer.Rows(i)(ColumnIndex) = "" Then
                        Else
                            ColumnListVallues.Add(CStr(TableContainer.Rows(i)(ColumnIndex)))
                        End If

                    Next
                    ' With no usable values the value combo keeps its previous items.
                    If ColumnListVallues.Count > 0 Then
                        Me.ValuesCombo.Items.Clear()
                        Me.ValuesCombo.Items.Add("--Select Value--")
                        Me.ValuesCombo.SelectedIndex = 0
                        For Each Current As String In ColumnListVallues
                            Me.ValuesCombo.Items.Add(Current)
                        Next
                    Else
                    End If
                Else
                    Dim ColumnDateValues As List(Of DateTime) = New List(Of DateTime)()
                    Dim ColumnIndex As Integer = TableContainer.Columns.IndexOf(TableContainer.Columns(Me.ColumnCombo.SelectedItem))
                    For i As Integer = 0 To TableContainer.Rows.Count - 1
                        If IsDBNull(TableContainer.Rows(i)(ColumnIndex)) Then
                        ElseIf ColumnDateValues.Contains(CDate(TableContainer.Rows(i)(ColumnIndex))) Then
                        Else
                            ColumnDateValues.Add(CDate(TableContainer.Rows(i)(ColumnIndex)))
                        End If
                    Next
                    If ColumnDateValues.Count > 0 Then
                        Me.ValuesCombo.Items.Clear()
                        Me.ValuesCombo.Items.Add("--Select Value--")
                        Me.ValuesCombo.SelectedIndex = 0
                        ' Each DateTime is converted to its string form for the combo;
                        ' BasicFilterRefresh later puts that text between # signs.
                        For Each Current As String In ColumnDateValues
                            Me.ValuesCombo.Items.Add(Current)
                        Next
                    Else
                    End If
                End If
            Else
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets both quick-filter combos to their placeholders and reloads the view; unlike
    ''' ClrFilter_Click it leaves isfilterApplied and the filter dialog unchanged.
    ''' </summary>
    Private Sub Clear_CmboFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.ColumnCombo.Items.Clear()
        Me.ColumnCombo.Items.Add("--Select Column Name--")
        Me.ColumnCombo.SelectedIndex = 0
        Me.ValuesCombo.Items.Clear()
        Me.ValuesCombo.Items.Add("--Select Value--")
        Me.ValuesCombo.SelectedIndex = 0
        Me.grdReportData.DataSource = Nothing
        AzureReportDisplay_Load(sender, New System.EventArgs)
    End Sub

    Private Sub BasicFilterRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BasicFilterRefresh.Click
        Try
            ' Both a column and a value must be chosen; each missing choice shows a tooltip on its
            ' combo and returns without a query.
            If Not Me.ColumnCombo.SelectedIndex = 0 Then
                If Me.ValuesCombo.SelectedItem = "--Select Value--" Then
                    Me.ToolTip1.Show("Select any Value", Me.ValuesCombo)
                    Exit Sub
                End If
                Dim Modified_Date As DateTime
                Dim FilteredData As DataTable = New DataTable
                Dim query As String = Nothing
                Dim strEndDate As String = Nothing
                Dim condition As String = Nothing
                Dim selectedColumnName As String = ColumnCombo.SelectedItem.ToString()
                Dim collection As MelteRio.AzureReportCollection = New MelteRio.AzureReportCollection()
                collection.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
                collection.TenantName = Me.TenantName
                If selectedColumnName = "Created Date" Or selectedColumnName = "Modified Date" Then
                    Modified_Date = ValuesCombo.SelectedItem
                    ' Date columns are matched with a #...# date literal built from the combo
                    ' text.
                    condition = "[" + ColumnCombo.SelectedItem.ToString + "] = #" & ValuesCombo.SelectedItem & "#"
                    query = "Select * from [" + Me.SelectedReportTablename + "] where " + condition
                    Modified_Date = Nothing
                Else
                    ' Text values are quoted with single quotes, and quotes inside the value are
                    ' doubled, so O'Neil becomes 'O''Neil'.
                    condition = "[" + ColumnCombo.SelectedItem.ToString + "] = '" + ValuesCombo.SelectedItem.ToString().Replace("'", "''") + "'"
                    query = "Select * from [" + Me.SelectedReportTablename + "] where " + condition
                End If
                collection.GetTableUsingQuery(Me.SelectedReportTablename, query, FilteredData)
                If Not FilteredData Is Nothing AndAlso FilteredData.Rows.Count > 0 Then
                    Me.FraDescription.SendToBack()
                    Me.FraDescription.Dock = DockStyle.None
                    Me.FraDescription.Visible = False
                    Call SetDisplayState(True)

                    ' Only a non-empty result stores the condition; a customize dialog opened
                    ' afterwards re-queries with the same condition through RefreshView.
                    Me.grdReportData.DataSource = FilteredData
                    Me.customize.Text = "Add/Remove columns"
                    Me.strQuery = condition
                    Me.isfilterApplied = True

                Else
                    ' An empty result shows the empty-result panel but leaves any earlier stored
                    ' condition and isfilterApplied as they were.
                    Me.FraDescription.BringToFront()
                    Me.FraDescription.Dock = DockStyle.Fill
                    Me.FraDescription.Visible = True
                    Call SetDisplayState(False)
                    Me.customize.Text = "Add/Remove columns"
                End If
            Else
                ToolTip1.Show("Select Column Name", ColumnCombo)
                Exit Sub
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog(0, ex.Message, "Collect Data", "Azure Report Display", "")
        End Try
    End Sub
    ''' <summary>
    ''' Sets the grid to read-only, full-row selection with no add or delete rows; row headers show
    ''' only when the caller asks for them.
    ''' </summary>
    Public Sub InitializeDataGridView(ByRef objDataGrid As DataGridView, Optional ByVal blnShowRowHeader As Boolean = False)
        objDataGrid.AllowUserToAddRows = False
        objDataGrid.AllowUserToResizeRows = True
        objDataGrid.AllowUserToDeleteRows = False
        objDataGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        objDataGrid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None

        objDataGrid.ReadOnly = True
        objDataGrid.RowHeadersVisible = blnShowRowHeader
        objDataGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        objDataGrid.SelectionMode = DataGridViewSelectionMode.FullRowSelect

    End Sub
    ''' <summary>
    ''' Stacks the toolbar, the data frame and the filter frame: with client height 500, a toolbar
    ''' at 0 with height 25 and a filter frame of height 60, FraBack gets top 25 and height 500 -
    ''' (60 + 25) - 4 = 411, and fraFilter gets top 500 - 60 - 4 = 436.
    ''' </summary>
    Public Sub ResizeBuiltinReportWindow(ByVal blnLockWindowUpdate As Boolean)
        With Me

            .FraBack.Width = Me.ClientRectangle.Width
            .FraBack.Left = 0

            .FraBack.Top = .tbrReport.Top + .tbrReport.Height
            .tbrReport.Width = .ClientRectangle.Width
            .FraBack.Left = 0
            .FraBack.Height = Me.ClientRectangle.Height - (.fraFilter.Height + .FraBack.Top) - 4
            .FraBack.Width = Me.ClientRectangle.Width - .FraBack.Left
            .grdReportData.Left = Me.DisplayRectangle.Left
            .grdReportData.Width = .DisplayRectangle.Width - 4
            fraFilter.Left = FraBack.Left + 4
            fraFilter.Top = Me.ClientRectangle.Height - fraFilter.Height - 4
            fraFilter.Width = .DisplayRectangle.Width
        End With

    End Sub
    ''' <summary>
    ''' A new FilterForm discards the advanced filter's earlier conditions, and clearing
    ''' isfilterApplied stops RefreshView from reusing the stored condition before the view is
    ''' reloaded.
    ''' </summary>
    Private Sub ClrFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles clrFilter.Click
        ReportFilter = New FilterForm()
        Me.ColumnCombo.Items.Clear()
        Me.ColumnCombo.Items.Add("--Select Column Name--")
        Me.ColumnCombo.SelectedIndex = 0
        Me.ValuesCombo.Items.Clear()
        Me.ValuesCombo.Items.Add("--Select Value--")
        Me.ValuesCombo.SelectedIndex = 0

        Me.grdReportData.DataSource = Nothing
        Me.isfilterApplied = False
        AzureReportDisplay_Load(sender, New System.EventArgs)
    End Sub


    ''' <summary>
    ''' Turns the toolbar actions and the quick-filter controls on or off together; the form passes
    ''' False whenever FraDescription replaces the grid for an empty result.
    ''' </summary>
    Public Sub SetDisplayState(ByVal State As Boolean)

        FilterButton.Enabled = State

        export.Enabled = State
        email.Enabled = State
        customize.Enabled = State
        ColumnCombo.Enabled = State
        ValuesCombo.Enabled = State
        BasicFilterRefresh.Enabled = State


    End Sub

End Class
End Namespace
