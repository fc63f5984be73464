' Compares two report files and shows their differences in a grid, filtered by change type through
' four tabs. OnLoad fills the file-name boxes, resolves the report database path and builds the
' tabs, then calls Form_Activate, which runs the tab handler; that handler builds a query for the
' tab and calls CollectData. CollectData runs the comparison only while mblnDataCollected is False
' and keeps the result in resultantDataTable, so tab switches only re-filter that table.
' FillGridwithTable binds the filtered rows, and the binding-complete handler colours them. Export
' and e-mail send the stored query against the report database, not the grid contents.
Imports System.IO
Imports System.Data
Imports System.ComponentModel
Imports Pelvera.CompareReports
Imports EVRENOManager60
Imports EVRENOManager60.Support.Common
Imports Reporting
Imports App.Hosting
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace EVRENO
Public Class frmCompareReports
    ''' <summary>
    ''' Source name written into this form's log entries.
    ''' </summary>
    Dim THIS_FORM As String = "frmCompareReports"

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The two report file paths. They must be set before Show, because OnLoad and
    ''' CollectReportData read them.
    ''' </summary>
    Dim m_baseFile As String = String.Empty
    Dim m_compareFile As String = String.Empty
    ''' <summary>
    ''' Database file name. OnLoad resolves it once into reportDBpath, and CollectReportData passes
    ''' it to the comparer as is.
    ''' </summary>
    Dim m_reportDbName As String = String.Empty
    ''' <summary>
    ''' Rewritten on each tab change and data collection; ExportOrEmailCurrentReport reads it
    ''' through ReportExportQuery.
    ''' </summary>
    Dim m_reportExportQuery As String = String.Empty

    ''' <summary>
    ''' mblnFormActivated lets Form_Activate run its body once. mblnDataCollected marks that
    ''' resultantDataTable holds comparison results, so CollectData skips the comparison until a
    ''' refresh clears it.
    ''' </summary>
    Dim mblnFormActivated, mblnDataCollected, cancelFetchData As Boolean
    ''' <summary>
    ''' Comparison result shared by all four tabs. FillGridwithTable filters it per tab, and a
    ''' refresh disposes it and sets it to Nothing.
    ''' </summary>
    Private resultantDataTable As DataTable
    Private reportDBpath As String = ""
    ''' <summary>
    ''' Set by CollectData on refresh. ReportControlActions reads it through RefreshReport to
    ''' restamp the time and then clears it.
    ''' </summary>
    Private refreshReportData As Boolean
    Public Property ReportDBName() As String
        Get
            ReportDBName = m_reportDbName

        End Get

        Set(ByVal value As String)
            m_reportDbName = value
        End Set
    End Property
    Public Property BaseFile() As String
        Get
            BaseFile = m_baseFile

        End Get

        Set(ByVal value As String)
            m_baseFile = value
        End Set
    End Property
    Public Property CompareFile() As String
        Get
            CompareFile = m_compareFile

        End Get

        Set(ByVal value As String)
            m_compareFile = value
        End Set
    End Property
    Public Property ReportExportQuery() As String
        Get

            ReportExportQuery = m_reportExportQuery

        End Get

        Set(ByVal value As String)
            m_reportExportQuery = value

        End Set

    End Property

    ''' <summary>
    ''' The tab captions start with a space, so trimming makes the text equal the Case labels in
    ''' getCompareResultsReportQuery and FillGridwithTable. Returns an empty string when no tab is
    ''' selected, and callers then skip loading.
    ''' </summary>
    Public ReadOnly Property SelectedTab() As String
        Get
            Dim tabname As String = String.Empty
            If tabReportTabs1.SelectedTab IsNot Nothing Then
                tabname = Trim(tabReportTabs1.SelectedTab.Text)
            End If
            Return tabname
        End Get

    End Property

    Public Property RefreshReport() As Boolean
        Get
            Return refreshReportData

        End Get
        Set(ByVal value As Boolean)
            refreshReportData = value
        End Set

    End Property
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        If Not String.IsNullOrEmpty(BaseFile) AndAlso Not String.IsNullOrEmpty(CompareFile) Then
            txtReportName.Text = Path.GetFileName(BaseFile).Trim
            txtServerName.Text = Path.GetFileName(CompareFile).Trim
        End If
        Text = "Compare Reports"

        ' Resolved only here, so the refresh step in CollectData and the export and e-mail calls
        ' use the name set before load.
        reportDBpath = Support.Common.CurrentPath(ReportDBName)
        grdReportData.Columns.Clear()
        grdReportData.ColumnCount = 0
        grdReportData.ContextMenuStrip = My.Forms.MainForm.mnuContextMenuGrid
        grdReportData.Visible = False


        ' InvalidateMDIToolBar disables the main-window menu items while this shared count is
        ' zero, so it is raised before those calls run.
        ReportConstants.giActiveWindowsCount = ReportConstants.giActiveWindowsCount + 1
        Me.ReportToolStrip.ImageList = My.Forms.MainForm.img16by16
        Refreshdata.ImageKey = "Refreshdata"
        Export.ImageKey = "export"
        Email.ImageKey = "email"

        lblReportTimeStamp.Text = String.Empty
        lblReportStatus.Text = String.Empty
        ObjectCountLabel.Text = String.Empty

        ' 225 twips is 15 pixels at 96 dots per inch (1440 twips per inch), giving the three
        ' status labels the same height.
        ObjectCountLabel.Height = VB6.TwipsToPixelsY(225)
        lblReportStatus.Height = VB6.TwipsToPixelsY(225)
        lblReportTimeStamp.Height = VB6.TwipsToPixelsY(225)

        lblReportTimeStamp.BackColor = System.Drawing.ColorTranslator.FromOle(-2147483624)
        lblReportStatus.BackColor = System.Drawing.ColorTranslator.FromOle(-2147483624)
        ObjectCountLabel.BackColor = System.Drawing.ColorTranslator.FromOle(-2147483624)

        Me.lblReportStatus.Cursor = System.Windows.Forms.Cursors.Default

        ' Every toolbar button starts disabled; they are enabled from the grid's row count once
        ' data is bound.
        InvalidateToolBar(True)
        InvalidateMDIToolBar(True)
        AddTabsToTabControl()

        If gLicenseTypeValue = 0 Then 'if free version dont show e-mail button
            Email.Visible = False
        Else
            Email.Visible = True
        End If
        ' Called directly so data loads during OnLoad. The mblnFormActivated flag stops the later
        ' Activated event from loading it a second time.
        Form_Activate(Me, New System.EventArgs)
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' Makes the grid read-only and single-select, with fixed row heights, no row headers and no
    ''' user-added or deleted rows. Does nothing when given Nothing. The reference is taken ByRef
    ''' but never replaced.
    ''' </summary>
    Public Sub SetGridProperties(ByRef objDataGrid As DataGridView)
        If objDataGrid IsNot Nothing Then
            objDataGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            objDataGrid.AllowUserToAddRows = False
            objDataGrid.AllowUserToResizeColumns = True
            objDataGrid.AllowUserToResizeRows = False
            objDataGrid.AllowUserToDeleteRows = False
            objDataGrid.AllowUserToAddRows = False
            objDataGrid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
            objDataGrid.ReadOnly = True
            objDataGrid.RowHeadersVisible = False
            objDataGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
            objDataGrid.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            objDataGrid.RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            objDataGrid.MultiSelect = False
        End If
    End Sub

    ''' <summary>
    ''' Body runs once per form instance. It loads data through the tab handler only when a tab is
    ''' selected. Any error is logged and control jumps to ExitSub, so the menu state is still
    ''' refreshed.
    ''' </summary>
    Private Sub Form_Activate(ByVal sender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        On Error GoTo SetErrorHandler
        Dim strErrSource As String = String.Empty
        If mblnFormActivated = True Then Exit Sub
        mblnFormActivated = True
        ' Passing False recomputes the menu states from the grid's current row count instead of
        ' disabling them all.
        InvalidateMDIToolBar(False)
        If Not String.IsNullOrEmpty(SelectedTab) Then
            tabReportTabs1_SelectedIndexChanged(tabReportTabs1, New System.EventArgs)
        End If
ExitSub:

        InvalidateMDIToolBar(False)

        Exit Sub

SetErrorHandler:
        WriteToLog(Err.Number, Err.Description, "frmCompareReports", "Form_Activate", "")
        Resume ExitSub
    End Sub


    ''' <summary>
    ''' Rebuilds the four filter tabs on the main window's shared image list; the numbers are image
    ''' indexes into that list. The trimmed captions select the filter, and any caption outside the
    ''' three "Show Only" labels shows every row.
    ''' </summary>
    Private Sub AddTabsToTabControl()

        Try
            LockWindowUpdate(tabReportTabs1.FindForm.Handle.ToInt32) ' So that the Update do not occur till the grid property is set
            tabReportTabs1.ImageList = My.Forms.MainForm.img16by16
            With tabReportTabs1
                .TabPages.Clear()
                .TabPages.Add("all", Space(1) & "Show All Changes")
                .TabPages.Add("Added", Space(1) & "Show Only Added", 90)
                .TabPages.Add("Modified", Space(1) & "Show Only Modified", 94)
                .TabPages.Add("Deleted", Space(1) & "Show Only Deleted", 91)
            End With


        Catch ex As Exception
            StartupHelpers.WriteToLog(THIS_FORM, "AddTabsToTabControl", ex.Message, 0, "", "")
        Finally
            ' Placed in Finally so window drawing is unlocked even when building the tabs fails.
            LockWindowUpdate(0)
        End Try
    End Sub

    ''' <summary>
    ''' True disables every button and the find box. Otherwise Export and Find need at least one
    ''' row, and Email also needs license type 1. Refresh compares RowCount with 0, which is never
    ''' negative, so it stays enabled even on an empty grid. Example: 0 rows leaves only Refresh
    ''' enabled.
    ''' </summary>
    Public Sub InvalidateToolBar(Optional ByRef blnDisableAllButtons As Boolean = False)
        If blnDisableAllButtons Then
            Refreshdata.Enabled = False
            Export.Enabled = False
            Email.Enabled = False
            FindDataButton.Enabled = False
            FindValueTextBox.Enabled = False
            FindLabel.Enabled = False
        Else
            Dim boolEnableToolBarButtons As Boolean
            boolEnableToolBarButtons = grdReportData.RowCount >= 1
            Refreshdata.Enabled = grdReportData.RowCount >= 0
            Export.Enabled = boolEnableToolBarButtons
            If gLicenseTypeValue = 1 Then
                Email.Enabled = boolEnableToolBarButtons
            Else
                Email.Enabled = False
            End If
            FindValueTextBox.Enabled = boolEnableToolBarButtons
            FindDataButton.Enabled = boolEnableToolBarButtons
            FindLabel.Enabled = boolEnableToolBarButtons
        End If
        ' The find box looks greyed out whenever it is disabled, whichever branch ran.
        If FindValueTextBox.Enabled Then
            FindValueTextBox.BackColor = System.Drawing.SystemColors.Window
        Else
            FindValueTextBox.BackColor = System.Drawing.SystemColors.Control
        End If

    End Sub

    ''' <summary>
    ''' Sets the main-window menu items. When no report windows are counted or the flag is True, all
    ''' six are disabled. Otherwise New Window is enabled, Refresh follows RowCount &gt;= 0, and the
    ''' rest need a row. mnuFileConnectAs is only changed in the disabling branch. On Error Resume
    ''' Next skips any item that fails and goes on to the next.
    ''' </summary>
    Public Sub InvalidateMDIToolBar(ByRef blnDisableAllButtons As Boolean)

        On Error Resume Next
        Dim returnVal As Boolean
        Dim enableToolbarButtons As Boolean
        With My.Forms.MainForm
            If ReportConstants.giActiveWindowsCount = 0 Or blnDisableAllButtons = True Then
                .mnuFileConnectAs.Enabled = False
                .mnuFileNewWindow.Enabled = False
                .mnuViewRefreshData.Enabled = False
                .ExitMenuItem.Enabled = False
                .mnuFileExport.Enabled = False
                .PasteMenuItem.Enabled = False
            Else
                returnVal = grdReportData.RowCount >= 0
                enableToolbarButtons = grdReportData.RowCount >= 1
                .mnuFileNewWindow.Enabled = True
                .ExitMenuItem.Enabled = enableToolbarButtons
                .mnuViewRefreshData.Enabled = returnVal
                .mnuFileExport.Enabled = enableToolbarButtons
                .PasteMenuItem.Enabled = enableToolbarButtons
            End If
        End With

    End Sub


    ''' <summary>
    ''' The query built here uses the cached table, or SELECT * when none exists yet. CollectData
    ''' rebuilds it after collecting so the column list matches the data.
    ''' </summary>
    Private Sub tabReportTabs1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabReportTabs1.SelectedIndexChanged
        If Not String.IsNullOrEmpty(SelectedTab) Then
            Me.m_reportExportQuery = getCompareResultsReportQuery(SelectedTab, resultantDataTable)
            CollectData()
        End If
    End Sub

    ''' <summary>
    ''' blnRefreshData discards the cached result and forces a new comparison. ReportCollected=True
    ''' skips the comparison even when nothing is cached and only rebinds. Every button is disabled
    ''' for the duration and re-enabled at the end, and the Finally block always restores the
    ''' cursor.
    ''' </summary>
    Public Sub CollectData(Optional ByVal blnRefreshData As Boolean = False, Optional ByVal ReportCollected As Boolean = False)
        Try
            Me.Cursor = Cursors.WaitCursor
            grdReportData.DataSource = Nothing

            InvalidateMDIToolBar(True)
            InvalidateToolBar(True)

            If blnRefreshData Then
                Me.refreshReportData = True
                ' On refresh, the result table name and database path go to ReportFunctions.Zap,
                ' and the cached table and flag are cleared, so the comparison below runs again.
                ReportFunctions.Zap("Resultant_Table", reportDBpath, "")
                If Not resultantDataTable Is Nothing Then
                    resultantDataTable.Dispose()
                    resultantDataTable = Nothing
                End If
                mblnDataCollected = False

            End If
            If Not mblnDataCollected AndAlso Not ReportCollected Then
                CollectReportData()
            End If

            SetGridProperties(grdReportData)


            ' Rebuilt after collection so the bracketed column list comes from the table just
            ' produced.
            Me.m_reportExportQuery = getCompareResultsReportQuery(SelectedTab, resultantDataTable)
            FillGridwithTable(grdReportData, resultantDataTable)
            ReportControlActions()
            InvalidateMDIToolBar(False)
            InvalidateToolBar()
        Catch ex As Exception
            ' Errors are logged and shown to the user, not rethrown.
            Call WriteToLog(Err.Number, ex.Message, THIS_FORM, "Collect Data", "")
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Collect Data")
        Finally
            Me.Cursor = Cursors.Default
        End Try


    End Sub

    ''' <summary>
    ''' Runs the comparison of BaseFile against CompareFile and reads the result table back from the
    ''' report database. The rest runs only when errorInfo is not Nothing after the comparer is
    ''' built. mblnDataCollected becomes True only if a table is returned. Exceptions are logged and
    ''' swallowed, so CollectData goes on with whatever resultantDataTable then holds.
    ''' </summary>
    Private Sub CollectReportData()
        Dim objCompare As Pelvera.CompareReports.ReportComparer = Nothing
        Dim errorInfo As Object = Nothing
        Try
            ' The three column names handed to the comparer along with the two files.
            Dim ColumnNames As New System.Collections.Generic.List(Of String)
            With ColumnNames
                .Add("Report Name")
                .Add("Source")
                .Add("Description")
            End With
            ' Arguments are application and version strings, the program folder, the log file
            ' path, both report files, the column list and errorInfo.
            objCompare = New Pelvera.CompareReports.ReportComparer("ARK for Active Directory", "EVRENO", "9.0", Support.Common.CurrentPath(""), Support.Common.CurrentPath("EVRENOErrorLog.Log"), BaseFile, CompareFile, ColumnNames, errorInfo)

            If Not errorInfo Is Nothing Then
                objCompare.CompareReportsUsingMDB(errorInfo, ReportDBName)
                resultantDataTable = objCompare.CollectResultDataFromMDB()
                If Not resultantDataTable Is Nothing Then
                    mblnDataCollected = True
                End If

            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, ex.Message, THIS_FORM, "CollectReportData", "")

        Finally
            If Not objCompare Is Nothing Then
                objCompare = Nothing
            End If
            If Not errorInfo Is Nothing Then
                errorInfo = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Colours rows by the change type in column 0. Deleted rows turn red and Added rows light
    ''' green. In a Modified row, only the cells whose column header appears in the bracketed field
    ''' list turn pink. FindData_Click also calls this directly, with a Reset argument, to put the
    ''' colours back after clearing them.
    ''' </summary>
    Private Sub grdReportData_BindingComplete(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles grdReportData.DataBindingComplete
        Dim row As DataGridViewRow
        Dim strModifiedLabel As String = ""
        Dim modifiedFields As String()
        Dim i As Integer
        Dim arrSplitBy As Char() = {"["c, "]"c}

        If Not grdReportData Is Nothing Then
            If grdReportData.RowCount > 0 Then
                For Each row In grdReportData.Rows
                    ' Checked before the exact matches, so any value containing "Modified" is
                    ' handled here and never reaches the Deleted or Added tests.
                    If row.Cells(0).Value.ToString.Contains("Modified") Then
                        strModifiedLabel = row.Cells(0).Value.ToString.Trim(New Char() {"]"c})
                        ' Drops the first 10 characters, the length of a "Modified [" prefix,
                        ' which leaves the field list. For example, "Modified [Title], [Phone]"
                        ' becomes "Modified [Title], [Phone" after the trim and then "Title], [Phone",
                        ' whose names are split at the commas and stripped of spaces and brackets.
                        strModifiedLabel = strModifiedLabel.Remove(0, 10)
                        modifiedFields = Array.ConvertAll(strModifiedLabel.Split(","c), Function(f As String) f.Trim().Trim(arrSplitBy))

                        For i = 1 To grdReportData.Columns.Count - 1

                            ' This tests whether the header text equals one of the listed field
                            ' names. Column 0 is never coloured because the loop starts at 1.
                            If Array.IndexOf(modifiedFields, grdReportData.Columns(i).HeaderText.ToString) >= 0 Then
                                row.Cells(grdReportData.Columns(i).HeaderText).Style.BackColor = Color.Pink
                            End If
                        Next

                    ElseIf row.Cells(0).Value = "Deleted" Then
                        grdReportData.Rows(row.Index).DefaultCellStyle.BackColor = System.Drawing.ColorTranslator.FromHtml("#FF6A6A")
                    ElseIf row.Cells(0).Value = "Added" Then
                        grdReportData.Rows(row.Index).DefaultCellStyle.BackColor = Color.LightGreen
                    End If

                Next


            End If
        End If
    End Sub

    ''' <summary>
    ''' The Apps (context menu) key opens the grid menu at the grid's top-left corner, because the
    ''' position arguments default to 0.
    ''' </summary>
    Private Sub grdReportData_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdReportData.KeyUp
        If e.KeyCode = Keys.Apps Then
            ShowPopUpMenu(enumSourceControl.SourceControlGrid)

        End If

    End Sub
    ''' <summary>
    ''' A right click opens the menu at the mouse point, in grid coordinates.
    ''' </summary>
    Private Sub grdReportData_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grdReportData.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ShowPopUpMenu(enumSourceControl.SourceControlGrid, , e.X, e.Y)
        End If
    End Sub

    ''' <summary>
    ''' Runs for each added column and sets every column to NotSortable, so header clicks never
    ''' reorder the rows from their bound order.
    ''' </summary>
    Private Sub grdReportData_ColumnAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles grdReportData.ColumnAdded
        Dim col As DataGridViewColumn
        For Each col In grdReportData.Columns
            col.SortMode = DataGridViewColumnSortMode.NotSortable
        Next col
    End Sub

    ''' <summary>
    ''' Only the grid case does anything; the tree view case returns at once. The menu items belong
    ''' to the main window and are shared, so they are hidden or shown again on each call. View and
    ''' Reports appear only when the grid has rows, and the menu then opens at the given point.
    ''' </summary>
    Private Sub ShowPopUpMenu(ByRef nControlId As enumSourceControl, Optional ByRef ParentNode As TreeNode = Nothing _
                              , Optional ByRef mouseposX As Single = 0, Optional ByRef mouseposY As Single = 0)

        If nControlId = enumSourceControl.SourceControlTreeView Then
            Exit Sub

        ElseIf nControlId = enumSourceControl.SourceControlGrid Then
            My.Forms.MainForm.PopupGridInsightDetailsItem.Visible = False
            My.Forms.MainForm.PopupGridSeparator2.Visible = False
            My.Forms.MainForm.PopupGridInsightOptionsItem.Visible = False
            My.Forms.MainForm.PopupGridNewWindowItem.Visible = False
            My.Forms.MainForm.PopupGridSeparator1.Visible = False
            My.Forms.MainForm.PopupGridRefreshItem.Enabled = True
            If grdReportData.RowCount = 0 Then
                My.Forms.MainForm.ViewMenuItem2.Visible = False
                My.Forms.MainForm.ReportsMenuItem2.Visible = False
            Else
                My.Forms.MainForm.ViewMenuItem2.Visible = True
                My.Forms.MainForm.ReportsMenuItem2.Visible = True
            End If
            My.Forms.MainForm.ViewSeparator.Visible = False
            My.Forms.MainForm.ToolsMenuItem2.Visible = False
            grdReportData.Focus()
            grdReportData.ContextMenuStrip.Show(grdReportData, New Point(mouseposX, mouseposY))
        End If



    End Sub
    ''' <summary>
    ''' Clears every selection as it happens and empties the selection colour, so the change-type
    ''' colours are never covered by a highlight.
    ''' </summary>
    Private Sub grdReportData_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdReportData.SelectionChanged
        grdReportData.ClearSelection()
        DirectCast(grdReportData.DefaultCellStyle, DataGridViewCellStyle).SelectionBackColor = Color.Empty
    End Sub

    ''' <summary>
    ''' Skips the header row (index -1). For rows whose type is neither Added nor Deleted,
    ''' ReportFunctions.MergeSelectedRow is called for columns 0 and 1.
    ''' </summary>
    Private Sub grdReportData_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles grdReportData.CellPainting

        If Not e.RowIndex = -1 Then
            If Not (grdReportData.Rows(e.RowIndex).Cells(0).Value.ToString() = "Added" OrElse grdReportData.Rows(e.RowIndex).Cells(0).Value.ToString() = "Deleted") Then
                ReportFunctions.MergeSelectedRow(grdReportData, 0, e)
                ReportFunctions.MergeSelectedRow(grdReportData, 1, e)
            End If
        End If

    End Sub

#Region "ToolStrip"

    ''' <summary>
    ''' Resets all cell colours, reapplies the change-type colours through the binding handler, then
    ''' searches when the trimmed text is not empty and the grid has rows. Blank text only restores
    ''' the colours.
    ''' </summary>
    Private Sub FindData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FindDataButton.Click
        grdReportData.Focus()
        grdReportData.DefaultCellStyle.BackColor = CELL_DEFAULT_BACK_COLOR
        ClearGridDefaultBackColor(grdReportData, CELL_DEFAULT_BACK_COLOR, True)
        grdReportData_BindingComplete(grdReportData, New System.Windows.Forms.DataGridViewBindingCompleteEventArgs(ListChangedType.Reset))
        If Len(Trim(FindValueTextBox.Text)) = 0 Then
        ElseIf grdReportData.RowCount >= 1 Then
            Dim strFindThis As String = Trim(FindValueTextBox.Text)
            Dim objFindReportData As ReportSearcher = New ReportSearcher
            objFindReportData.FindDataInReport(grdReportData, strFindThis)
            objFindReportData = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Enter runs the same search as the button and then puts focus back in the box for the next
    ''' search. KeyChar is written back unchanged, and only a null character (code 0) is marked
    ''' handled.
    ''' </summary>
    Private Sub tbrfindvalue_Keypress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles FindValueTextBox.KeyPress
        Dim KeyAscii As Integer = AscW(eventArgs.KeyChar)
        If KeyAscii = System.Windows.Forms.Keys.Return Then
            grdReportData.Focus()
            FindData_Click(FindDataButton, New System.EventArgs)
            FindValueTextBox.Focus()
        End If
        eventArgs.KeyChar = ChrW(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If

    End Sub
    ''' <summary>
    ''' One handler serves all three buttons and branches on the clicked item's Name, so a renamed
    ''' button no longer matches any Case.
    ''' </summary>
    Private Sub ToolBarButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Export.Click, _
                                                     Refreshdata.Click, _
                                                     Email.Click

        Dim tbrButton As ToolStripItem = CType(sender, ToolStripItem)
        Dim tbrselItem As String = tbrButton.Name

        Select Case tbrselItem

            Case "Refreshdata"
                ' Passing True discards the cached result and reruns the comparison.
                CollectData(True)
            Case "Export"
                ExportOrEmailCurrentReport(tbrButton.Name)
            Case "Email"
                ExportOrEmailCurrentReport(tbrButton.Name)

        End Select

    End Sub

#End Region

#Region "Report Operations"
    ''' <summary>
    ''' Uses the stored tab query, adding " ORDER BY [Change Type]" when it has no ORDER BY. For
    ''' example, "SELECT * FROM [Resultant_Table]" gets that clause appended. The action is matched
    ''' without regard to case, and the subtitle is "(base - compare)" built from the two file
    ''' names. An empty query is only logged.
    ''' </summary>
    Public Sub ExportOrEmailCurrentReport(ByVal strAction As String)
        ' Repaints the form before a dialog opens over it.
        Me.Refresh()
        Dim reportQuery As String = ReportExportQuery
        Dim showODBc As Boolean = True
        If Not String.IsNullOrEmpty(reportQuery) Then
            If Not reportQuery.Contains("ORDER BY") Then
                reportQuery = reportQuery & Space(1) & "ORDER BY [Change Type]"
            End If
        End If
        If Not String.IsNullOrEmpty(reportQuery) Then
            If String.Compare(strAction, "Export", True) = 0 Then
                ShowExportViewer(reportQuery, ExportOrViewAction.ShowExportDialog, reportDBpath, "Compare Reports", "(" & Path.GetFileName(BaseFile) & " - " & Path.GetFileName(CompareFile) & ")", "", showODBc)

            ElseIf String.Compare(strAction, "email", True) = 0 Then
                ShowNewEmailDialog("Compare Reports", "(" & Path.GetFileName(BaseFile) & " - " & Path.GetFileName(CompareFile) & ")", reportQuery, reportDBpath, True, showODBc, grdReportData.Rows.Count)
            End If


        Else
            StartupHelpers.WriteToLog(THIS_FORM, "ExportOrEmailCurrentReport", "Unable to Export/E-mail Report. ExportQuery is empty for RS", 0, "", "")

        End If


    End Sub
    ''' <summary>
    ''' Builds the SQL for the selected tab's rows in Resultant_Table. Column names come from
    ''' dtResult, each bracketed and joined with ", ", so columns "Change Type" and "Name" give
    ''' "[Change Type], [Name]". When dtResult is Nothing, SELECT * is used. Modified rows are
    ''' matched with LIKE 'Modified%' because their type carries the field list after the word. Any
    ''' other tab text selects every row.
    ''' </summary>
    Private Function getCompareResultsReportQuery(ByVal tabname As String, ByVal dtResult As DataTable) As String
        Dim resultQuery As String = ""
        Dim columncollection As String = ""
        If dtResult IsNot Nothing Then
            For Each col As DataColumn In dtResult.Columns
                If String.IsNullOrEmpty(columncollection) Then
                    columncollection = "[" & col.ColumnName & "]"
                Else
                    columncollection = columncollection & ", [" & col.ColumnName & "]"
                End If


            Next

        End If

        Select Case tabname


            Case "Show Only Added"
                If Not String.IsNullOrEmpty(columncollection) Then
                    resultQuery = "SELECT " & columncollection & "FROM [Resultant_Table] Where [Change Type] = 'Added' "
                Else
                    resultQuery = "SELECT * FROM [Resultant_Table] Where [Change Type] = 'Added'"
                End If
                Return resultQuery
            Case "Show Only Modified"

                If Not String.IsNullOrEmpty(columncollection) Then
                    resultQuery = "SELECT " & columncollection & "FROM [Resultant_Table] Where [Change Type] like 'Modified%'"
                Else
                    resultQuery = "SELECT * FROM [Resultant_Table] Where [Change Type] like 'Modified%'"
                End If
                Return resultQuery

            Case "Show Only Deleted"
                If Not String.IsNullOrEmpty(columncollection) Then
                    resultQuery = "SELECT " & columncollection & "FROM [Resultant_Table] Where [Change Type]  = 'Deleted'"
                Else
                    resultQuery = "SELECT * FROM [Resultant_Table] Where [Change Type]  = 'Deleted'"
                End If
                Return resultQuery

            Case Else

                If Not String.IsNullOrEmpty(columncollection) Then
                    resultQuery = "SELECT " & columncollection & "FROM [Resultant_Table]"
                Else
                    resultQuery = "SELECT * FROM [Resultant_Table]"
                End If
                Return resultQuery


        End Select
        Return resultQuery

    End Function
    ''' <summary>
    ''' Status reads "Completed" only when a comparison succeeded and the grid has columns. The
    ''' timestamp is set the first time or after a refresh, so tab switches keep the time of the
    ''' last collection.
    ''' </summary>
    Private Sub ReportControlActions()
        Dim i As Integer
        If mblnDataCollected AndAlso grdReportData.ColumnCount > 0 Then
            i = 1
        End If
        If i <> 0 Then
            lblReportStatus.Text = "Status: Completed"
        Else
            lblReportStatus.Text = "Completed with errors"
        End If
        If lblReportTimeStamp.Text = String.Empty Or RefreshReport Then
            lblReportTimeStamp.Text = "Generated on: " & Now.ToString("dd MMM, yyyy hh:mm:ss tt")
            RefreshReport = False
        End If


    End Sub

    ''' <summary>
    ''' Binds grdReportData, whichever grid is passed in, to the rows of dt that match the selected
    ''' tab, using the same filters as the tab queries. Any other tab binds the whole table. Errors
    ''' are logged and leave the grid without data.
    ''' </summary>
    Private Sub FillGridwithTable(ByVal gridName As DataGridView, ByVal dt As DataTable)
        Dim foundRows() As DataRow = Nothing
        Dim resultgridDataView As New DataTable
        Try
            grdReportData.DataSource = Nothing
            grdReportData.Visible = True

            If Not dt Is Nothing Then

                Select Case SelectedTab

                    Case "Show Only Added"
                        foundRows = dt.Select("[Change Type]= 'Added'")
                        If foundRows.Length > 0 Then
                            resultgridDataView = foundRows.CopyToDataTable()
                            grdReportData.DataSource = resultgridDataView
                        Else
                            ' CopyToDataTable fails on an empty array, so an empty filter binds a
                            ' row-less copy of the schema and the column headers still show.
                            resultgridDataView = dt.Clone()
                            grdReportData.DataSource = resultgridDataView
                        End If
                    Case "Show Only Modified"
                        foundRows = dt.Select("[Change Type] Like 'Modified%'")
                        If foundRows.Length > 0 Then
                            resultgridDataView = foundRows.CopyToDataTable()
                            grdReportData.DataSource = resultgridDataView
                        Else
                            resultgridDataView = dt.Clone()
                            grdReportData.DataSource = resultgridDataView
                        End If
                    Case "Show Only Deleted"
                        foundRows = dt.Select("[Change Type]= 'Deleted'")
                        If foundRows.Length > 0 Then
                            resultgridDataView = foundRows.CopyToDataTable()
                            grdReportData.DataSource = resultgridDataView
                        Else
                            resultgridDataView = dt.Clone()
                            grdReportData.DataSource = resultgridDataView
                        End If

                    Case Else
                        grdReportData.DataSource = dt
                End Select

            End If


        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, THIS_FORM, "FillGridwithTable", "")

        Finally
            If Not resultgridDataView Is Nothing Then
                resultgridDataView.Dispose()
                resultgridDataView = Nothing

            End If
            If Not dt Is Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
            If Not foundRows Is Nothing Then
                foundRows = Nothing

            End If
        End Try

    End Sub
#End Region

#Region "Report Collection Form "
    ''' <summary>
    ''' Opens the selection dialog modally with a new settings object, then disposes it and clears
    ''' the default instance so a later call builds a new one. When CloseReason is -1, a new
    ''' comparison window opens as a child of the main window. Its files and database name are set
    ''' before Show, because OnLoad reads them.
    ''' </summary>
    Private Sub btnNewCompare_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles NewCompareButton.Click
        Dim objCompareReportSettings As CompareReportSettings = Nothing
        Dim compareform As New EVRENO.frmCompareReports
        Try
            objCompareReportSettings = New CompareReportSettings()
            My.Forms.frmCompareRptSelection.ReportSettings = objCompareReportSettings
            My.Forms.frmCompareRptSelection.ShowDialog()

            My.Forms.frmCompareRptSelection.Dispose()
            My.Forms.frmCompareRptSelection = Nothing
            ' Lets pending window messages run after the dialog closes, before the new form is
            ' built and shown.
            Application.DoEvents()
            If objCompareReportSettings.CloseReason = -1 Then
                compareform.MdiParent = My.Forms.MainForm
                compareform.BaseFile = objCompareReportSettings.BaseFile
                compareform.CompareFile = objCompareReportSettings.CompareFile
                compareform.ReportDBName = objCompareReportSettings.ReportDBName
                compareform.Show()
            End If


        Catch ex As Exception
            StartupHelpers.WriteToLog(THIS_FORM, "btnNewCompare_Click", ex.Message, 0, "", "")
        Finally
            If Not objCompareReportSettings Is Nothing Then
                objCompareReportSettings = Nothing
            End If
            If Not compareform Is Nothing Then
                compareform = Nothing
            End If


        End Try
    End Sub

#End Region
End Class
End Namespace
