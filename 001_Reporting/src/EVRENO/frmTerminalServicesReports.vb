' Shows a Terminal Services report for one domain and host in a grid, with quick filters, saved
' (advanced) filters, column customization, find, export and e-mail. CollectData drives the main
' path: it gathers data through TerminalServices into the report database, builds the select
' query, fills grdReportData, reloads the field and filter combo boxes, and then re-applies any
' remembered filter through SetReportProperty and UpdateMapFiltersOnFormLoad, which call the
' filter click handlers directly. Every grid fill stores its query in m_strSelectAudienceQuery,
' which export and e-mail read later. The filter state for the report lives in
' m_colCurrentAdvancedFiltersList as ReportFilter objects keyed by the lowercased report ID. The
' last where clause is kept in m_strCustomizedFromClause so that a column change keeps the active
' filter.
Imports EVRENOManager60
Imports EVRENOManager60.Support
Imports Reporting
Imports App.Hosting
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace EVRENO
''' <summary>
''' Pairs with a shared counter in ReportConstants.giActiveWindowsCount: OnLoad adds one and the
''' FormClosed handler subtracts one. InvalidateMDIToolBar disables the main form's menu items
''' whenever that counter is zero.
''' </summary>
Public Class frmTerminalServicesReports
#Region "Constants..."
    ''' <summary>
    ''' Module name written to the log by CollectData and OpenCustomizeDialog when they catch an
    ''' exception.
    ''' </summary>
    Const c_ModuleName As String = "frmTerminalServicesReports"
    ''' <summary>
    ''' Used as the window title prefix (followed by the upper-cased domain), as the report name
    ''' given to TerminalServices, and as the title passed to the export and e-mail dialogs.
    ''' </summary>
    Const c_WindowCaption As String = "Terminal Services Reports"
#End Region
#Region "Variables..."
    ''' <summary>
    ''' The host, domain, user and password from the constructor are passed unchanged to each new
    ''' TerminalServices object that CollectData, OpenCustomizeDialog and cmdNewFilter_Click create.
    ''' </summary>
    Private m_strHostName As String
    Private m_strDomainName As String
    Private m_UserName As String
    Private m_Password As String
    ''' <summary>
    ''' Reset in OnLoad and set by the first OnActivated, so the cursor reset in OnActivated happens
    ''' only once per load.
    ''' </summary>
    Private m_blnWindowMaximized As Boolean
    Private m_strFromClause As String = String.Empty
    ''' <summary>
    ''' Created in OnLoad and set to Nothing on close. It builds quick-filter criteria and fills the
    ''' field and operator combo boxes, so CollectData and the quick filter need OnLoad to have run
    ''' first.
    ''' </summary>
    Private m_clsReportFilters As ReportDataSource
    ''' <summary>
    ''' Holds ReportFilter objects keyed by the lowercased report ID; this form only uses the key
    ''' "tsreports". Each entry records either a saved filter name or a quick filter's field,
    ''' operator and value, which CollectData uses to re-apply the filter.
    ''' </summary>
    Private m_colCurrentAdvancedFiltersList As Collection
    ''' <summary>
    ''' A bracketed, comma-separated list of the grid's column headers built by
    ''' GetCustomSelectedFields, for example "[A],[B]". The quick filter uses it as its select list,
    ''' so it must be rebuilt whenever the columns change.
    ''' </summary>
    Private m_strSelectedFields As String
    ''' <summary>
    ''' Receives the final query after each successful quick or advanced filter.
    ''' </summary>
    Private m_strReportQuery As String = String.Empty
    ''' <summary>
    ''' The query behind the grid as it now appears. It is reassigned by every path that refills the
    ''' grid, and ExportOrEmailCurrentReport reads it.
    ''' </summary>
    Private m_strSelectAudienceQuery As String = ""
    ''' <summary>
    ''' Set together with m_blnIsCustomized from the customize dialog. When m_blnIsCustomized is
    ''' True, cmdApplyAdvancedFilter_Click uses this field list in place of the stored custom view.
    ''' </summary>
    Private m_strCustomizedSelectedFields As String
    ''' <summary>
    ''' Despite its name, this holds only a where part such as " where(x)". The quick and advanced
    ''' filters set it, and OpenCustomizeDialog appends it so a column change keeps the active
    ''' filter. Deleting a filter or choosing a quick filter field with item data 0 clears it.
    ''' </summary>
    Private m_strCustomizedFromClause As String = String.Empty
    Private m_blnIsCustomized As Boolean
    ''' <summary>
    ''' Cache behind ReportDatabaseName. Export and e-mail also pass it, so it is empty until
    ''' ReportDatabaseName has been read at least once.
    ''' </summary>
    Private m_strAppPath As String = String.Empty
    ''' <summary>
    ''' Receives TerminalServices.TableName in CollectData and is then used as the FROM target for
    ''' the quick filter and customize queries, and as the table name given to the filter helpers.
    ''' </summary>
    Private m_strCurrentTerminalServicesReportSelectQuery As String
    ''' <summary>
    ''' Written by the caller through CurrentConnectionID. It is passed to IsSavedFilterValid and
    ''' removed from the shared connection manager when the form closes.
    ''' </summary>
    Private m_CurrentConnectionID As String
#End Region

#Region "Properties..."
    ''' <summary>
    ''' Lazily resolved. While m_strAppPath is empty, each read passes it to GetReportDatabaseName
    ''' and then through Common.CurrentPath and stores the result. Later reads return the cached
    ''' value, so the lookup repeats only if the result stays empty.
    ''' </summary>
    Private ReadOnly Property ReportDatabaseName() As String
        Get
            If String.IsNullOrEmpty(m_strAppPath) Then
                ReportFunctions.GetReportDatabaseName(m_strHostName, Common.ReportTypeEnum.ReportTypeTerminalServicesReport, "tsreports", "tsreports", m_strAppPath)
                m_strAppPath = Common.CurrentPath(m_strAppPath)
            End If
            Return m_strAppPath
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Only stores the connection details. No data is read until CollectData is called.
    ''' </summary>
    Public Sub New(ByVal HostName As String, ByVal DomainName As String, ByVal UserName As String, ByVal Password As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_strHostName = HostName
        m_strDomainName = DomainName
        m_UserName = UserName
        m_Password = Password
    End Sub

    ''' <summary>
    ''' Write-only, so the form only consumes the ID. Set it before CollectData so that saved-filter
    ''' validation receives it.
    ''' </summary>
    Public WriteOnly Property CurrentConnectionID As String
        Set(value As String)
            m_CurrentConnectionID = value
        End Set
    End Property

    ''' <summary>
    ''' Puts the form into its empty starting state: the grid is hidden with no columns, the labels
    ''' are cleared, the toolbars get their images from the main form's shared image lists, and the
    ''' filter objects are created. CollectData must run after this because it uses
    ''' m_clsReportFilters.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        m_blnWindowMaximized = False
        Me.Size = New Size(750, 365)
        Dim bm As Bitmap = CType(My.Forms.MainForm.img16by16.Images("reportwindow"), Bitmap)
        Me.Icon = ReportFunctions.IconFromBitmap(bm)
        grdReportData.ContextMenuStrip = My.Forms.MainForm.mnuContextMenuGrid
        Me.Text = c_WindowCaption & " - " & m_strDomainName.ToUpper
        ' Balanced by the decrement in the FormClosed handler. InvalidateMDIToolBar tests this
        ' count for zero.
        ReportConstants.giActiveWindowsCount = ReportConstants.giActiveWindowsCount + 1
        MainToolStrip.ImageList = My.Forms.MainForm.img16by16
        Refreshdata.ImageKey = "Refreshdata"
        Export.ImageKey = "export"
        Preview.ImageKey = "preview"
        Email.ImageKey = "email"
        tbrAdvFilter.ImageList = My.Forms.MainForm.ImgFilter
        newfilter.ImageKey = "newfilter"
        editfilter.ImageKey = "editfilter"
        deletefilter.ImageKey = "deletefilter"
        grdReportData.Visible = False
        lblReportTimeStamp.Text = String.Empty
        lblReportStatus.Text = String.Empty
        lblReportFilterStatus.Text = String.Empty
        lblReportStatus.Cursor = System.Windows.Forms.Cursors.Default
        ' TwipsToPixelsY converts the 225-twip label height to pixels for the current screen.
        lblReportFilterStatus.Height = VB6.TwipsToPixelsY(225)
        lblReportStatus.Height = VB6.TwipsToPixelsY(225)
        lblReportTimeStamp.Height = VB6.TwipsToPixelsY(225)
        lblReportTimeStamp.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000018)
        lblReportStatus.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000018)
        lblReportFilterStatus.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000018)
        lblReportStatus.Cursor = System.Windows.Forms.Cursors.Default
        ReportFunctions.SetToolBarButtonsImage(tbrAdvFilter, My.Forms.MainForm.ImgFilter)
        grdReportData.Columns.Clear()
        grdReportData.ColumnCount = 0
        HelpToolTip.SetToolTip(txtValue, "Example 1: *Servers Example 2: AD?User*")
        ' The order matters: EnableAdvancedFilterButtons reads cboField.Enabled, so
        ' UpdateFilterControls has to run first. With an empty grid, every quick-filter control
        ' ends up disabled. EnableControls(False) then enables Refreshdata, because RowCount 0
        ' satisfies ">= 0", and disables the actions that need at least one row.
        UpdateFilterControls(True)
        EnableAdvancedFilterButtons(True)
        EnableControls(False)
        m_clsReportFilters = New ReportDataSource
        ' Keeps an existing collection so that filter entries stored on it survive a reload of the
        ' form.
        If m_colCurrentAdvancedFiltersList Is Nothing Then m_colCurrentAdvancedFiltersList = New Collection
        ' Standard licenses hide the Email button. EnableControls also enables it only for the
        ' Advanced license.
        If StartupHelpers.gLicenseTypeValue = Common.LicenseTypeEnum.LicenseTypeStandard Then
            Me.Email.Visible = False
        Else
            Me.Email.Visible = True
        End If
    End Sub
    Protected Overrides Sub OnActivated(ByVal e As System.EventArgs)
        MyBase.OnActivated(e)
        ' Runs once per load because the flag stays True afterwards.
        If m_blnWindowMaximized = False Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            m_blnWindowMaximized = True
        End If

    End Sub
    ''' <summary>
    ''' Rebuilds the whole report. It locks the UI, collects data, fills the grid from the default
    ''' or customized query, reloads the filter lists, and then re-applies the remembered saved or
    ''' quick filter. Invalid remembered filters are cleared before re-application and reported
    ''' afterwards. On any exception it logs the error, restores the controls and hides the
    ''' description panel, leaving the previous grid contents in place.
    ''' </summary>
    Public Sub CollectData(ByVal IsRefresh As Boolean)
        Dim objRecords As TerminalServices
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Dim objAdvancedFilter As ReportFilter = Nothing
            Dim strAppliedFilterName As String = ""
            Dim strQuickFilterCondition As String = ""
            Dim strErrorMessage As String = String.Empty
            Dim objReportErrorRecord As ReportInfo = Nothing
            Dim strCommaSeperatedFields As String = String.Empty
            Dim strFromClause As String = String.Empty
            Dim strReportQuery As String
            Dim blnSavedFilterApplied As Boolean
            Dim blnSavedFilterValid As Boolean = False
            Dim intFieldIndex As Short = 0
            Dim intOperatorIndex As Short = 0
            ' Because ReleaseGroupsAdvancedFilters takes the collection ByRef, the field itself
            ' becomes Nothing here. Later lookups then return False and no remembered filter is
            ' re-applied on this pass.
            If Me.AdvancedFilterPanel.Visible = False Then
                Me.ReleaseGroupsAdvancedFilters(m_colCurrentAdvancedFiltersList)
            End If
            ' Disables the main menu items and this form's controls while collecting, so the user
            ' cannot start a second action in the meantime.
            InvalidateMDIToolBar(True)
            SetCustomized(False)
            EnableControls(True)
            UpdateFilterControls(False)
            EnableAdvancedFilterButtons(False)
            Me.lblDescription.Text = String.Empty
            Me.fraDescriptionPanel.Visible = True
            Me.fraDescriptionPanel.BringToFront()
            Me.fraDescriptionPanel.Refresh()
            objRecords = New TerminalServices(m_strHostName, m_strDomainName, m_UserName, m_Password)
            With objRecords
                ' The table name is read before collection starts, because the validation and
                ' filter calls below need it.
                m_strCurrentTerminalServicesReportSelectQuery = .TableName
                .CheckDB(Me.ReportDatabaseName)
                .AppPath = Common.CurrentPath("")
                .DatabasePath = Me.ReportDatabaseName
                .ReportID = "tsreports"
                .ReportName = c_WindowCaption
                ' Errors are returned through strErrorMessage rather than thrown. IsRefresh passes
                ' the caller's request for fresh data.
                .CollectData(strErrorMessage, False, IsRefresh)
            End With

            strReportQuery = objRecords.DefaultQuery

            ' Counts error rows stored in the report database for this host and domain. Any
            ' nonzero count opens the error dialog before the grid is filled.
            Dim ErrorCount As Long = ReportFunctions.GetReportCollectionErrorRecordCount("tblError", Me.ReportDatabaseName, m_strHostName, m_strDomainName, "tsreports")

            ReportFunctions.UpdateReportInfoObject(m_strHostName, m_strDomainName, "tsreports", Me.ReportDatabaseName, strErrorMessage, CType(ErrorCount, Integer), CType(ErrorCount, Integer), "tsreports", Common.ReportTypeEnum.ReportTypeTerminalServicesReport, Nothing)
            If ErrorCount <> 0 Then
                If ReportConstants.gobjReportInfoMGR.GetReportInfoObject("tsreports", objReportErrorRecord) Then
                    ReportFunctions.ShowErrorDialog(objReportErrorRecord)
                End If
            End If

            ' For a customized view, the select list is replaced and the FROM part is kept. For
            ' example, "Select a, b from T" with custom fields "[a]" becomes "Select distinct [a]
            ' from T". If GetCustomViewSelectedFields fails, the default query is used unchanged.
            If ReportFunctions.ISCustomized("tsreports", Common.ReportTypeEnum.ReportTypeTerminalServicesReport) = True Then
                Me.Tag = "C"
                strFromClause = Mid(strReportQuery, InStr(strReportQuery, "from"))
                If ReportFunctions.GetCustomViewSelectedFields("tsreports", Common.ReportTypeEnum.ReportTypeTerminalServicesReport, strCommaSeperatedFields) Then
                    strReportQuery = "Select distinct " & strCommaSeperatedFields & Space(1) & strFromClause
                End If
            Else
                Me.Tag = String.Empty
            End If

            ReportFunctions.FillDGridEx(grdReportData, strReportQuery, Me.ReportDatabaseName, Nothing, DataGridViewColumnSortMode.Automatic, False)

            'Export and Email
            m_strSelectAudienceQuery = ""
            ' Export and e-mail will use exactly this query until another fill replaces it.
            m_strSelectAudienceQuery = strReportQuery

            RefreshReportView()

            grdReportData.Visible = True
            cboField.Items.Clear()
            cboOperator.Items.Clear()
            txtValue.Text = String.Empty
            ' Reloading the saved-filter list resets its selection to the placeholder, or to the
            ' first entry if there is one.
            LoadCurrentAdvancedFiltersList(cboAdvancedFilters)

            txtValue.Text = String.Empty

            'Apply Saved or Quick Filter.
            blnSavedFilterApplied = True

            m_clsReportFilters.ReportDatabaseName = Me.ReportDatabaseName
            m_clsReportFilters.ReportTableName = Me.m_strCurrentTerminalServicesReportSelectQuery
            ' The field list comes from the grid's actual headers, so with no rows the field combo
            ' stays empty and every quick-filter control remains disabled.
            If grdReportData.RowCount > 0 Then
                m_strSelectedFields = GetCustomSelectedFields(grdReportData)
                m_clsReportFilters.LoadFieldsToCombo(cboField, m_strSelectedFields)
                ' LoadFilterOperatorsToCombo gets a fixed type code here. Selecting the first
                ' field below fires cboField_SelectedIndexChanged, which reloads the operators
                ' with that field's own code.
                m_clsReportFilters.LoadFilterOperatorsToCombo(cboOperator, 130)
                SetCustomized(Me.Tag.Contains("C"))
            End If
            ' Re-enables the controls in the same order as OnLoad, now that the row count and
            ' combo contents are known.
            UpdateFilterControls(True)
            EnableAdvancedFilterButtons(True)
            InvalidateMDIToolBar(False)
            EnableControls(False)

            Me.fraFilter.Visible = True
            Me.fraFilter.BringToFront()
            If cboField.Items.Count > 0 Then cboField.SelectedIndex = 0

            Dim blnIsQuickFilterValid As Boolean = False

            ' Checks the remembered filter before it is re-applied. An invalid saved filter name
            ' or an unmatched quick-filter field or operator is blanked in the stored object, so
            ' UpdateMapFiltersOnFormLoad will skip it. The local copies keep the original values
            ' for the warning shown further down.
            If LoadSavedFilterInfoFromCollection(m_colCurrentAdvancedFiltersList, "tsreports", objAdvancedFilter) Then
                strAppliedFilterName = objAdvancedFilter.SavedFilterName
                If Not String.IsNullOrEmpty(strAppliedFilterName) Then
                    blnSavedFilterValid = ReportFunctions.IsSavedFilterValid(strAppliedFilterName, Common.ReportTypeEnum.ReportTypeTerminalServicesReport, Me.ReportDatabaseName, Me.m_strCurrentTerminalServicesReportSelectQuery, Me.m_strDomainName, Me.m_CurrentConnectionID, "tsreports")
                    If Not blnSavedFilterValid Then objAdvancedFilter.SavedFilterName = String.Empty
                Else
                    strQuickFilterCondition = objAdvancedFilter.QuickFilterCondition
                    If Not String.IsNullOrEmpty(strQuickFilterCondition) Then
                        ReportFunctions.IsItemPresentInList(cboField, objAdvancedFilter.QuickFilterFieldName, intFieldIndex)
                        ReportFunctions.IsItemPresentInList(cboOperator, objAdvancedFilter.QuickFilterOperator, intOperatorIndex)
                        ' A negative index from either lookup means the stored field or operator
                        ' is not in the current lists, for example after columns were removed.
                        If intFieldIndex >= 0 And intOperatorIndex >= 0 Then blnIsQuickFilterValid = True
                        If Not blnIsQuickFilterValid Then
                            objAdvancedFilter.QuickFilterCondition = String.Empty
                            objAdvancedFilter.QuickFilterFieldName = String.Empty
                            objAdvancedFilter.QuickFilterOperator = String.Empty
                        End If
                    End If
                End If
            End If
            ' SetReportProperty updates the labels and then calls UpdateMapFiltersOnFormLoad,
            ' which runs the saved or quick filter click handler. The filter therefore runs after
            ' the grid is filled and the combo boxes are loaded.
            Me.SetReportProperty("tsreports", blnSavedFilterApplied, Common.ReportTypeEnum.ReportTypeTerminalServicesReport)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            ' The warning appears after the filter is re-applied, so the user sees the unfiltered
            ' grid together with the message.
            If Not String.IsNullOrEmpty(strAppliedFilterName) Then
                If Not blnSavedFilterValid Then
                    MsgBox("An error occurred while applying the filter " & ReportFunctions.Quotes(strAppliedFilterName) & ". The filter is invalid and has not been applied. This is likely to happen if the fields in the filter do not match with the report.", MsgBoxStyle.Exclamation, "EVRENO")
                End If
            Else
                If Not String.IsNullOrEmpty(strQuickFilterCondition) And Not blnIsQuickFilterValid = True Then
                    MsgBox("An error occurred while applying the filter condition specified by using Quick Filter. The filter condition is invalid and has not been applied. This is likely to happen if the fields in the filter condition do not match with the report.", MsgBoxStyle.Exclamation, "EVRENO")
                End If
            End If

        Catch ex As Exception
            ' Undoes the UI lock from the start of the method so the form stays usable after a
            ' failure.
            StartupHelpers.WriteToLog(c_ModuleName, "CollectData", ex.Message, 0L, "", "")
            UpdateFilterControls(True)
            EnableAdvancedFilterButtons(True)
            InvalidateMDIToolBar(False)
            EnableControls(False)
            Me.fraDescriptionPanel.Visible = False
        End Try
    End Sub
    ''' <summary>
    ''' Empties the collection and then sets the caller's variable to Nothing through ByRef. When
    ''' the argument is Nothing it does nothing.
    ''' </summary>
    Private Sub ReleaseGroupsAdvancedFilters(ByRef colGroupsAdvancedFilters As Collection) 'Releases the stored filter objects
        If colGroupsAdvancedFilters Is Nothing Then Exit Sub
        Do While colGroupsAdvancedFilters.Count > 0
            colGroupsAdvancedFilters.Remove(1)
        Loop
        colGroupsAdvancedFilters = Nothing
    End Sub

    ''' <summary>
    ''' Updates menu items on the shared main form. When no report windows remain or the caller asks
    ''' for it, all six items are disabled. Otherwise New Window and Connect As stay disabled, Exit
    ''' and Refresh follow a non-negative row count, and Export and Paste need at least one row. On
    ''' Error Resume Next skips any failing assignment and continues with the rest.
    ''' </summary>
    Public Sub InvalidateMDIToolBar(ByRef blnDisableAllButtons As Boolean)
        On Error Resume Next
        Dim blnRefreshData As Boolean
        Dim blnEnable As Boolean
        Dim objMDIForm As MainForm = My.Forms.MainForm
        If ReportConstants.giActiveWindowsCount = 0 Or blnDisableAllButtons = True Then
            With objMDIForm
                .mnuFileConnectAs.Enabled = False
                .mnuFileNewWindow.Enabled = False
                .mnuViewRefreshData.Enabled = False
                .ExitMenuItem.Enabled = False
                .mnuFileExport.Enabled = False
                .PasteMenuItem.Enabled = False
            End With
        Else
            blnRefreshData = Me.grdReportData.RowCount >= 0
            blnEnable = Me.grdReportData.RowCount >= 1
            With objMDIForm
                .mnuFileNewWindow.Enabled = False
                .mnuFileConnectAs.Enabled = False
                .ExitMenuItem.Enabled = blnRefreshData
                .mnuViewRefreshData.Enabled = blnRefreshData
                .mnuFileExport.Enabled = blnEnable
                .PasteMenuItem.Enabled = blnEnable
            End With
        End If
        objMDIForm = Nothing
    End Sub

    ''' <summary>
    ''' Shows on the customize button whether a custom column set is in effect. Callers pass
    ''' Tag.Contains("C"), where "C" marks a customized view.
    ''' </summary>
    Public Sub SetCustomized(ByRef ABFilteredFlag As Boolean)
        If ABFilteredFlag Then
            Me.customize.Checked = True
            Me.customize.Text = "Add/Remove columns (Applied)"
            Me.customize.ForeColor = System.Drawing.SystemColors.WindowText
        Else
            customize.Checked = False
            Me.customize.Text = "Add/Remove columns"
            Me.customize.ForeColor = System.Drawing.Color.Red
        End If
    End Sub

    ''' <summary>
    ''' LockWindowUpdate suppresses redrawing while controls are reordered, and passing 0 releases
    ''' it. With no rows, the description panel is given the grid's bounds and brought to the front
    ''' showing "[No Data Available]" in place of the hidden grid.
    ''' </summary>
    Private Sub RefreshReportView()
        ReportConstants.LockWindowUpdate(Me.Handle.ToInt32())
        lblDescription.Text = ""
        lblDescription.Top = 21
        If Not grdReportData.RowCount < 1 Then
            grdReportData.Visible = True
            grdReportData.BringToFront()
            fraFilter.BringToFront()
            ReportInfoLayout.Visible = True
            ReportInfoLayout.BringToFront()
        Else
            lblDescription.Text = "[No Data Available]"
            fraDescriptionPanel.Top = grdReportData.Top
            fraDescriptionPanel.Height = grdReportData.Height
            fraDescriptionPanel.Left = grdReportData.Left
            fraDescriptionPanel.Width = grdReportData.Width
            ReportInfoLayout.Visible = True
            ReportInfoLayout.BringToFront()
            grdReportData.Visible = False
            fraDescriptionPanel.BringToFront()
        End If
        ReportConstants.LockWindowUpdate(0)
    End Sub

    ''' <summary>
    ''' Fills the saved-filter combo. The first item is the placeholder with item data -1 and every
    ''' saved filter carries item data 0, which is how the apply, edit and delete handlers tell a
    ''' real filter from "no filter". If GetSavedFilters fails or returns nothing, the combo stays
    ''' empty.
    ''' </summary>
    Private Sub LoadCurrentAdvancedFiltersList(ByRef cboAdvancedFilters As System.Windows.Forms.ComboBox)
        Dim i As Short
        Dim j As Short
        Dim objAdvancedFilterControl As SavedFilterManager
        Dim arrAdvancedFiltersList As Object = Nothing
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            cboAdvancedFilters.Items.Clear()
            objAdvancedFilterControl = New SavedFilterManager
            objAdvancedFilterControl.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, Common.CurrentPath(""))
            If objAdvancedFilterControl.GetSavedFilters("tsreports", SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, Common.ReportTypeEnum.ReportTypeTerminalServicesReport, arrAdvancedFiltersList) Then
                If Not IsNothing(arrAdvancedFiltersList) Then
                    i = cboAdvancedFilters.Items.Add("--No Filter Applied--")
                    VB6.SetItemData(cboAdvancedFilters, 0, -1)
                    For j = 0 To UBound(arrAdvancedFiltersList)
                        cboAdvancedFilters.Items.Add(New VB6.ListBoxItem(CStr(arrAdvancedFiltersList(j)), 0))
                    Next
                End If
            End If
            ' Selects the placeholder, or the first entry, so that a new list never keeps an old
            ' selection.
            If cboAdvancedFilters.Items.Count > 0 Then cboAdvancedFilters.SelectedItem = cboAdvancedFilters.Items(0)
        Catch ex As Exception
            ' Errors are logged and swallowed, so a failed load leaves whatever items were added
            ' before the failure.
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmADReports", "LoadSavedFilters", "")
        Finally
            objAdvancedFilterControl = Nothing
            If Not IsNothing(arrAdvancedFiltersList) Then arrAdvancedFiltersList = Nothing
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Builds a bracketed list from the grid headers in display order. For headers Name, User and
    ''' Server the result is "[Name],[User],[Server]", and with no columns it is an empty string.
    ''' The object is late-bound, so any control exposing ColumnCount and Columns works.
    ''' </summary>
    Private Function GetCustomSelectedFields(ByRef objDataGrid As Object) As String
        Dim intFieldCounter As Short = 0
        Dim strFieldNames As String = String.Empty
        If objDataGrid.ColumnCount > 0 Then
            strFieldNames = strFieldNames & "["
            strFieldNames = strFieldNames & objDataGrid.Columns(0).HeaderText & "]"
            For intFieldCounter = 1 To objDataGrid.columnCount - 1
                strFieldNames = strFieldNames & "," & "["
                strFieldNames = strFieldNames & objDataGrid.Columns(intFieldCounter).HeaderText & "]"
            Next
        End If
        GetCustomSelectedFields = strFieldNames
    End Function

    ''' <summary>
    ''' Shows the time stamp and status from the stored ReportInfo and then triggers re-application
    ''' of the remembered filter. If no ReportInfo exists for strFilename, nothing changes,
    ''' including the filter.
    ''' </summary>
    Private Sub SetReportProperty(ByVal strFilename As String, ByVal blnUsingSavedFilter As Boolean, ByVal intReportType As Short)
        Dim objReportCollector As ReportInfo = Nothing
        Dim strReportStatus As String
        If ReportConstants.gobjReportInfoMGR.GetReportInfoObject(strFilename, objReportCollector) Then
            Me.lblReportTimeStamp.Text = "Generated on: " & objReportCollector.ReportGeneratedTimeStamp
            strReportStatus = objReportCollector.ReportCollectionStatus
            ' If there are any enumeration or report errors, the status reads "Completed with
            ' errors" and is underlined when blnUsingSavedFilter is True. lblStatus_Click opens
            ' the error dialog only for an underlined label, so this flag decides whether the
            ' label can be clicked.
            If Not objReportCollector.ADEnumerationErrorsCount = 0 Or Not objReportCollector.ReportErrorsCount = 0 Then
                lblReportStatus.Font = VB6.FontChangeUnderline(Me.lblReportStatus.Font, blnUsingSavedFilter)
                lblReportStatus.ForeColor = Color.Blue
                lblReportStatus.Cursor = System.Windows.Forms.Cursors.Hand
                strReportStatus = "Completed with errors"
            Else
                lblReportStatus.Font = VB6.FontChangeUnderline(Me.lblReportStatus.Font, False)
                lblReportStatus.ForeColor = System.Drawing.SystemColors.WindowText
                lblReportStatus.Cursor = System.Windows.Forms.Cursors.Default
            End If
            Me.lblReportStatus.Text = "Status: " & strReportStatus
            ' The report ID is fixed here and ignores strFilename. Only the report type is passed
            ' through.
            UpdateMapFiltersOnFormLoad(m_colCurrentAdvancedFiltersList, "tsreports", CType(intReportType, Common.ReportTypeEnum))
        End If
    End Sub

    ''' <summary>
    ''' Re-applies a remembered filter by driving the UI: it sets the combo texts and calls the same
    ''' click handlers the user would. A saved filter name takes precedence over a quick filter.
    ''' Without an entry, the label reads "Filter: Not Applied".
    ''' </summary>
    Private Sub UpdateMapFiltersOnFormLoad(ByRef colAdvancedFilters As Collection, ByVal strReportID As String, ByVal enmReportType As Common.ReportTypeEnum)
        Dim objAdvancedFilter As ReportFilter = Nothing
        Dim strQuickFilterCondition As String
        Dim strSavedFilterName As String
        If enmReportType = Common.ReportTypeEnum.ReportTypeTerminalServicesReport Then
            If LoadSavedFilterInfoFromCollection(colAdvancedFilters, strReportID, objAdvancedFilter) Then
                strSavedFilterName = objAdvancedFilter.SavedFilterName
                UpdateFilterStatusCaption(objAdvancedFilter)
                If Not String.IsNullOrEmpty(strSavedFilterName) Then
                    ' Setting Text selects the matching saved-filter item, and the apply handler
                    ' then reads its item data.
                    cboAdvancedFilters.Text = strSavedFilterName
                    cmdApplyAdvancedFilter_Click(cmdApplyAdvFilter, New System.EventArgs())
                Else
                    strQuickFilterCondition = objAdvancedFilter.QuickFilterCondition
                    If Not String.IsNullOrEmpty(strQuickFilterCondition) Then
                        ' The quick filter is replayed only if the field combo has items, that is
                        ' only when the grid has rows.
                        If Not cboField.Items.Count = 0 Then
                            cboField.Text = objAdvancedFilter.QuickFilterFieldName
                            cboOperator.Text = objAdvancedFilter.QuickFilterOperator
                            txtValue.Text = objAdvancedFilter.QuickFilterCondition
                            cmdQuickFilter_Click(cmdApplyQuickFilter, New System.EventArgs())
                        End If
                    End If
                End If
            Else
                lblReportFilterStatus.Text = "Filter: Not Applied"
            End If
        End If
    End Sub

    ''' <summary>
    ''' The caption counts a filter as applied when either a saved filter name or a quick-filter
    ''' value is present.
    ''' </summary>
    Private Sub UpdateFilterStatusCaption(ByRef objAdvancedFilter As ReportFilter)
        Dim strQuickFilterCondition As String
        Dim strSavedFilterName As String = objAdvancedFilter.SavedFilterName
        strQuickFilterCondition = objAdvancedFilter.QuickFilterCondition
        If Not String.IsNullOrEmpty(strSavedFilterName) Or Not String.IsNullOrEmpty(strQuickFilterCondition) Then
            lblReportFilterStatus.Text = "Filter: Applied"
        Else
            lblReportFilterStatus.Text = "Filter: Not Applied"
        End If
    End Sub

    ''' <summary>
    ''' Returns False when the report ID is blank, the collection is Nothing or empty, or the key is
    ''' missing. A missing key raises an error that On Error Resume Next absorbs, and Err.Number
    ''' then tells the cases apart. The report ID is lowercased to match how
    ''' AddLoadedFilterToCollection stores keys.
    ''' </summary>
    Private Function LoadSavedFilterInfoFromCollection(ByRef colAdvancedFilters As Collection, ByRef strReportID As String, ByRef objAdvancedFilter As ReportFilter) As Boolean
        On Error Resume Next
        objAdvancedFilter = Nothing
        LoadSavedFilterInfoFromCollection = False
        If Len(Trim(strReportID)) = 0 Then Exit Function
        If Not IsCollectionValid(colAdvancedFilters) Then Exit Function
        Err.Clear()
        Dim objFoundFilter As ReportFilter
        objFoundFilter = CType(colAdvancedFilters(LCase(strReportID)), ReportFilter)
        If Err.Number = 0 Then
            objAdvancedFilter = objFoundFilter
            LoadSavedFilterInfoFromCollection = True
        End If
        Err.Clear()
    End Function

    ''' <summary>
    ''' False for Nothing or for an empty collection, so lookups never index an empty collection.
    ''' </summary>
    Private Function IsCollectionValid(ByRef colAdvancedFilters As Collection) As Boolean
        IsCollectionValid = False
        If colAdvancedFilters Is Nothing Then Exit Function
        If colAdvancedFilters.Count = 0 Then Exit Function
        IsCollectionValid = True
    End Function

    ''' <summary>
    ''' Adds the filter under its lowercased ReportIdentifier only when that key is absent, and
    ''' returns True in that case. A duplicate key leaves the existing entry in place and returns
    ''' False, as do a Nothing collection or filter.
    ''' </summary>
    Private Function AddLoadedFilterToCollection(ByRef colAdvancedFilters As Collection, ByRef objAdvancedFilter As ReportFilter) As Boolean
        On Error Resume Next
        AddLoadedFilterToCollection = False
        If colAdvancedFilters Is Nothing Then Exit Function
        If objAdvancedFilter Is Nothing Then Exit Function
        Dim objExistingFilter As ReportFilter
        Dim strKey As String = LCase(objAdvancedFilter.ReportIdentifier)
        Err.Clear()
        objExistingFilter = CType(colAdvancedFilters(strKey), ReportFilter)
        If Err.Number <> 0 Then
            Err.Clear()
            colAdvancedFilters.Add(objAdvancedFilter, strKey)
            AddLoadedFilterToCollection = True
        End If
    End Function

    ''' <summary>
    ''' The controls are enabled only if the grid has rows, blnEnable is True and the field combo
    ''' has items. For example, with 5 rows, blnEnable True and 3 fields, all are enabled. With 0
    ''' rows all are disabled whatever the argument. Enabled inputs get the window background and
    ''' disabled ones the control background.
    ''' </summary>
    Private Sub UpdateFilterControls(Optional ByVal blnEnable As Boolean = True)
        Dim blnIsEnabled As Boolean
        If Me.grdReportData.RowCount = 0 Then blnIsEnabled = False Else blnIsEnabled = True
        blnIsEnabled = blnIsEnabled And blnEnable
        Me.cboField.Enabled = (Not cboField.Items.Count = 0) And blnIsEnabled
        Me.cboOperator.Enabled = (Not cboField.Items.Count = 0) And blnIsEnabled
        Me.txtValue.Enabled = (Not cboField.Items.Count = 0) And blnIsEnabled
        Me.cmdApplyQuickFilter.Enabled = (Not cboField.Items.Count = 0) And blnIsEnabled
        Me.cmdClearQuickFilter.Enabled = (Not cboField.Items.Count = 0) And blnIsEnabled
        Me.cboField.BackColor = System.Drawing.ColorTranslator.FromOle(IIf(Me.cboField.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))
        Me.cboOperator.BackColor = System.Drawing.ColorTranslator.FromOle(IIf(Me.cboOperator.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))
        Me.txtValue.BackColor = System.Drawing.ColorTranslator.FromOle(IIf(Me.txtValue.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))
    End Sub

    ''' <summary>
    ''' Depends on cboField.Enabled, so it must run after UpdateFilterControls. New needs only that,
    ''' while edit, delete, apply and the combo itself also need at least one item in the
    ''' saved-filter list.
    ''' </summary>
    Private Sub EnableAdvancedFilterButtons(Optional ByVal blnEnable As Boolean = True)
        Me.cboAdvancedFilters.Enabled = False
        Me.tbrAdvFilter.Items("newfilter").Enabled = False
        If cboAdvancedFilters.Items.Count > 0 Then Me.cboAdvancedFilters.Enabled = blnEnable And Me.cboField.Enabled
        If Me.cboAdvancedFilters.Enabled Then Me.cboAdvancedFilters.BackColor = System.Drawing.SystemColors.Window Else Me.cboAdvancedFilters.BackColor = System.Drawing.SystemColors.Control
        Me.tbrAdvFilter.Items("newfilter").Enabled = blnEnable And Me.cboField.Enabled
        Me.tbrAdvFilter.Items("editfilter").Enabled = (Not cboAdvancedFilters.Items.Count = 0) And blnEnable And Me.cboField.Enabled
        Me.tbrAdvFilter.Items("deletefilter").Enabled = (Not cboAdvancedFilters.Items.Count = 0) And blnEnable And Me.cboField.Enabled
        Me.cmdApplyAdvFilter.Enabled = (Not cboAdvancedFilters.Items.Count = 0) And blnEnable And Me.cboField.Enabled
    End Sub

    ''' <summary>
    ''' True disables every action. False enables each one by the row count: Refresh always, and
    ''' customize, preview, export, find and (for the Advanced license only) e-mail when at least
    ''' one row is shown.
    ''' </summary>
    Private Sub EnableControls(Optional ByRef blnDisable As Boolean = False)
        Dim blnAllowEmailAndExport As Boolean
        If blnDisable Then
            Me.Refreshdata.Enabled = False
            customize.Enabled = False
            Preview.Enabled = False
            Export.Enabled = False
            Email.Enabled = False
            Me.FindTextBox.Enabled = False
            FindDataButton.Enabled = False
            Me.FindLabel.Enabled = False
        Else
            blnAllowEmailAndExport = (Me.grdReportData.RowCount >= 1)
            Refreshdata.Enabled = (Me.grdReportData.RowCount >= 0)
            customize.Enabled = blnAllowEmailAndExport
            Preview.Enabled = blnAllowEmailAndExport
            Export.Enabled = blnAllowEmailAndExport
            If StartupHelpers.gLicenseTypeValue = Common.LicenseTypeEnum.LicenseTypeAdvanced Then Email.Enabled = blnAllowEmailAndExport Else Me.Email.Enabled = False
            Me.FindTextBox.Enabled = blnAllowEmailAndExport
            FindDataButton.Enabled = blnAllowEmailAndExport
            Me.FindLabel.Enabled = blnAllowEmailAndExport
        End If
        If Me.FindTextBox.Enabled Then Me.FindTextBox.BackColor = System.Drawing.SystemColors.Window Else Me.FindTextBox.BackColor = System.Drawing.SystemColors.Control
    End Sub

    ''' <summary>
    ''' The counter is decremented before InvalidateMDIToolBar runs, so closing the last report
    ''' window leaves the count at zero and disables the main form's menu items.
    ''' </summary>
    Private Sub frmADReports_Closed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            Me.m_clsReportFilters = Nothing
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            My.Forms.MainForm.sbrMain.Items("msg").Text = "Performing cleanup..."
            ReportConstants.gobjConnectionMGR.RemoveConnection(Me.m_CurrentConnectionID)
            ReleaseGroupsAdvancedFilters(m_colCurrentAdvancedFiltersList)
            ReportConstants.giActiveWindowsCount = ReportConstants.giActiveWindowsCount - 1
            InvalidateMDIToolBar(False)
            My.Forms.MainForm.sbrMain.Items("msg").Text = String.Empty
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Catch ex As Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmTerminalServiceReports", "FormClosed", "")
        End Try

    End Sub
    ''' <summary>
    ''' Applies the field/operator/value filter. It validates the input, resets the saved-filter
    ''' combo to its placeholder, builds criteria through m_clsReportFilters, records the quick
    ''' filter in the collection, and refills the grid from the current columns and table. Fields
    ''' with item data 7 need a value that IsDate accepts.
    ''' </summary>
    Private Sub cmdQuickFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApplyQuickFilter.Click
        Dim objAdvancedFilterColl As ReportFilter
        Dim strFilter As String = ""
        Dim strReportID As String
        objAdvancedFilterColl = Nothing
        grdReportData.Focus()
        Dim strSelect As String
        If Me.cboField.Items.Count > 0 Then
            ' Item data -1 marks a placeholder entry, so the user must choose a real field and
            ' operator.
            If VB6.GetItemData(Me.cboField, cboField.SelectedIndex) = -1 Then MsgBox("Select a field.", MsgBoxStyle.Exclamation, "EVRENO") : Exit Sub
            If Me.cboOperator.Items.Count = 0 Or VB6.GetItemData(Me.cboOperator, cboOperator.SelectedIndex) = -1 Then MsgBox("Select an operator.", MsgBoxStyle.Exclamation, "EVRENO") : Exit Sub
            If Not Len(Trim(txtValue.Text)) = 0 Then
                If VB6.GetItemData(Me.cboField, cboField.SelectedIndex) = 7 Then
                    If Not IsDate(Trim(txtValue.Text)) Then MsgBox("The specified date is invalid.", MsgBoxStyle.Exclamation, "EVRENO") : Exit Sub
                End If
            End If
            If cboAdvancedFilters.Items.Count > 0 Then cboAdvancedFilters.SelectedIndex = 0
            ' When the field's item data is 0, the field combo itself is passed to
            ' GetFilterCriteria and any stored where part is cleared first.
            If VB6.GetItemData(Me.cboField, cboField.SelectedIndex) <> 0 Then
                strFilter = m_clsReportFilters.GetFilterCriteria(cboField.Text, CType(VB6.GetItemData(Me.cboField, cboField.SelectedIndex), Short), cboOperator.Text, Trim(txtValue.Text), Nothing)
            Else
                strFilter = m_clsReportFilters.GetFilterCriteria(cboField.Text, CType(VB6.GetItemData(Me.cboField, cboField.SelectedIndex), Short), cboOperator.Text, Trim(txtValue.Text), cboField)
                m_strCustomizedFromClause = String.Empty
            End If
            strReportID = "tsreports"
            ' An existing entry becomes a quick filter, and its saved filter name is cleared. A
            ' new entry is created only when a value was typed, so clearing the value with no
            ' prior entry stores nothing.
            If LoadSavedFilterInfoFromCollection(m_colCurrentAdvancedFiltersList, strReportID, objAdvancedFilterColl) Then
                objAdvancedFilterColl.SavedFilterName = String.Empty
                objAdvancedFilterColl.QuickFilterFieldName = cboField.Text
                objAdvancedFilterColl.QuickFilterOperator = cboOperator.Text
                objAdvancedFilterColl.QuickFilterCondition = Trim(txtValue.Text)
            Else
                If Not String.IsNullOrEmpty(Trim(txtValue.Text)) Then
                    objAdvancedFilterColl = New ReportFilter
                    objAdvancedFilterColl.ReportIdentifier = strReportID
                    objAdvancedFilterColl.QuickFilterFieldName = cboField.Text
                    objAdvancedFilterColl.QuickFilterOperator = cboOperator.Text
                    objAdvancedFilterColl.QuickFilterCondition = Trim(txtValue.Text)
                    AddLoadedFilterToCollection(m_colCurrentAdvancedFiltersList, objAdvancedFilterColl)
                End If
            End If
            If Not objAdvancedFilterColl Is Nothing Then UpdateFilterStatusCaption(objAdvancedFilterColl)
            ' For example, with m_strSelectedFields "[A],[B]", table T and criteria "x=1", the
            ' query is "Select distinct [A],[B] from T where(x=1)". The same where part is kept
            ' for OpenCustomizeDialog.
            strSelect = "Select distinct " & m_strSelectedFields & " from " & m_strCurrentTerminalServicesReportSelectQuery
            If Len(strFilter) > 0 Then
                strSelect = strSelect & " where" & "(" & strFilter & ")"
                m_strCustomizedFromClause = " where" & "(" & strFilter & ")"
            End If

            ReportFunctions.SetGridPropertiesForTabType(Common.ReportTypeEnum.ReportTypeTerminalServicesReport, grdReportData)
            ReportFunctions.FillDGridEx(grdReportData, strSelect, ReportDatabaseName, Nothing, DataGridViewColumnSortMode.Automatic, False)

            'Export and Email
            m_strSelectAudienceQuery = ""
            m_strSelectAudienceQuery = strSelect

            RefreshReportView()
            InvalidateMDIToolBar(False)

            EnableControls(False)
            m_strReportQuery = strSelect
        End If
        objAdvancedFilterColl = Nothing
        cmdApplyQuickFilter.Focus()
    End Sub

    ''' <summary>
    ''' Applies the saved filter selected in the combo. A real filter (item data 0) has its SQL
    ''' fetched for this domain and host, is validated against the database and then fills the grid.
    ''' Choosing the placeholder clears the stored saved filter name and refreshes the whole report.
    ''' </summary>
    Private Sub cmdApplyAdvancedFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApplyAdvFilter.Click
        Dim blnValidFilter As Boolean = False
        Dim objConnection As Object
        Dim objSelectedAdvancedFilter As ReportFilter
        Dim objRecordset As Object
        Dim objAdvancedFilterHandler As SavedFilterManager
        Dim strFields As String = Nothing
        Dim strNewFilterName, strFilterSQL As String
        Dim strFilterSQLQuery As String = String.Empty
        objSelectedAdvancedFilter = Nothing
        objConnection = Nothing
        objRecordset = Nothing
        Dim strRptIDentifier, strHostName, strDomainName, strFilterClause, strApplieFilterCriteria As String
        If cboAdvancedFilters.Items.Count > 0 Then
            strRptIDentifier = "tsreports"
            If VB6.GetItemData(Me.cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then
                objAdvancedFilterHandler = New SavedFilterManager
                objAdvancedFilterHandler.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, Common.CurrentPath(""))
                objAdvancedFilterHandler.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyReportTableName, Me.m_strCurrentTerminalServicesReportSelectQuery)
                strDomainName = m_strDomainName
                strHostName = m_strHostName
                ' These criteria restrict the saved filter's SQL to rows for this form's domain
                ' and host.
                strApplieFilterCriteria = " where [DomainName]=" & ReportFunctions.Quotes(strDomainName) & " And [HostName]=" & ReportFunctions.Quotes(strHostName)
                objAdvancedFilterHandler.SetInfo(SavedFilterManager.FilterProperty.FilterPropertySQLWhereClause, strApplieFilterCriteria)
                If objAdvancedFilterHandler.GetSQLQueryOfFilter(cboAdvancedFilters.Text, "tsreports", SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, Common.ReportTypeEnum.ReportTypeTerminalServicesReport, strFilterSQLQuery, True) Then
                    ' Keeps everything from "where" onward, so a later column change in
                    ' OpenCustomizeDialog can reuse the same condition.
                    m_strCustomizedFromClause = Mid(strFilterSQLQuery, InStr(strFilterSQLQuery, "where"))
                    ' "AND 1=2" can never be true, so opening the recordset checks that the query
                    ' and its fields are accepted without reading any rows. If the connection
                    ' cannot be opened, the filter is treated as invalid.
                    strFilterSQL = strFilterSQLQuery & " AND 1=2"
                    If ReportFunctions.OpenConnection(objConnection, Me.ReportDatabaseName) Then
                        If ReportFunctions.OpenRecordSet(objRecordset, strFilterSQL, objConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, False) Then
                            blnValidFilter = True
                        Else
                            blnValidFilter = False
                        End If
                        ReportFunctions.CloseRecordset(objRecordset, True)
                        ReportFunctions.CloseConnection(objConnection)
                    End If
                    If blnValidFilter = True Then
                        ' Resets the quick-filter inputs, because a saved filter replaces any
                        ' quick filter.
                        If cboField.Items.Count > 0 Then cboField.SelectedIndex = 0
                        If cboOperator.Items.Count > 0 Then cboOperator.SelectedIndex = 0
                        txtValue.Text = String.Empty
                        ReportFunctions.SetGridPropertiesForTabType(Common.ReportTypeEnum.ReportTypeTerminalServicesReport, grdReportData)
                        ' A customization made in this session takes priority over the stored
                        ' custom view. In either case only the select list changes and the
                        ' FROM/WHERE part is kept.
                        If m_blnIsCustomized = True Then
                            Me.Tag = "C"
                            strFilterClause = Mid(strFilterSQLQuery, InStr(strFilterSQLQuery, "from"))
                            If Not String.IsNullOrEmpty(m_strCustomizedSelectedFields) Then strFilterSQLQuery = "Select distinct " & m_strCustomizedSelectedFields & Space(1) & strFilterClause
                        Else
                            If ReportFunctions.ISCustomized("tsreports", Common.ReportTypeEnum.ReportTypeTerminalServicesReport) = True Then
                                Me.Tag = "C"
                                strFilterClause = Mid(strFilterSQLQuery, InStr(strFilterSQLQuery, "from"))
                                If ReportFunctions.GetCustomViewSelectedFields("tsreports", Common.ReportTypeEnum.ReportTypeTerminalServicesReport, strFields) = True Then
                                    strFilterSQLQuery = "Select distinct " & strFields & Space(1) & strFilterClause
                                End If
                            Else
                                Me.Tag = String.Empty
                            End If
                        End If

                        ReportFunctions.FillDGridEx(Me.grdReportData, strFilterSQLQuery, Me.ReportDatabaseName, Nothing, DataGridViewColumnSortMode.Automatic, False)
                        m_strSelectAudienceQuery = "" 'Export and Email
                        m_strSelectAudienceQuery = strFilterSQLQuery

                        RefreshReportView()
                        InvalidateMDIToolBar(False)
                        SetCustomized(Me.Tag.Contains("C"))
                        EnableControls(False)
                        strNewFilterName = cboAdvancedFilters.Text
                        ' Stores the saved filter name and clears the quick condition, so
                        ' CollectData re-applies this filter next time.
                        If LoadSavedFilterInfoFromCollection(m_colCurrentAdvancedFiltersList, strRptIDentifier, objSelectedAdvancedFilter) Then
                            objSelectedAdvancedFilter.SavedFilterName = strNewFilterName
                            objSelectedAdvancedFilter.QuickFilterCondition = String.Empty
                        Else
                            objSelectedAdvancedFilter = New ReportFilter
                            objSelectedAdvancedFilter.ReportIdentifier = strRptIDentifier
                            objSelectedAdvancedFilter.SavedFilterName = strNewFilterName
                            Call AddLoadedFilterToCollection(m_colCurrentAdvancedFiltersList, objSelectedAdvancedFilter)
                        End If
                        m_strReportQuery = strFilterSQLQuery
                    Else
                        MsgBox("An error occurred while applying the filter " & ReportFunctions.Quotes((cboAdvancedFilters.Text)) & ". The filter is invalid and has not been applied. This is likely to happen if the fields in the filter do not match with the report.", MsgBoxStyle.Exclamation, "EVRENO")
                    End If
                End If
            Else
                strNewFilterName = String.Empty
                If LoadSavedFilterInfoFromCollection(m_colCurrentAdvancedFiltersList, strRptIDentifier, objSelectedAdvancedFilter) Then
                    objSelectedAdvancedFilter.SavedFilterName = strNewFilterName
                End If
                ' Calls the shared toolbar handler with the Refreshdata item as sender, which runs
                ' CollectData(True).
                cmdRefreshData_Click(Me.Refreshdata, New System.EventArgs())
            End If
            If Not objSelectedAdvancedFilter Is Nothing Then
                UpdateFilterStatusCaption(objSelectedAdvancedFilter)
                objSelectedAdvancedFilter = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' Dispatches on the clicked ToolStripItem's Name. Only the names matched in the Select Case do
    ''' anything beyond Me.Refresh.
    ''' </summary>
    Private Sub cmdRefreshData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Export.Click, Preview.Click, Email.Click, Refreshdata.Click, customize.Click
        Dim objTSButtons As System.Windows.Forms.ToolStripItem
        objTSButtons = CType(sender, System.Windows.Forms.ToolStripItem)
        Me.Refresh()
        Select Case objTSButtons.Name
            Case "Refreshdata"
                Me.CollectData(True)
            Case "Export"
                ExportOrEmailCurrentReport(objTSButtons.Name)
            Case "Email"
                ExportOrEmailCurrentReport(objTSButtons.Name)
            Case "customize"
                OpenCustomizeDialog()
        End Select
    End Sub
    ''' <summary>
    ''' Appends "ORDER BY [Object Name]" unless the query already contains "ORDER BY" or "order by".
    ''' Both checks are case-sensitive, so a mixed-case "Order By" still gets a second clause. For
    ''' example, "Select distinct [A] from T" becomes "Select distinct [A] from T ORDER BY [Object
    ''' Name]". The action is matched without regard to case, and an empty query is only logged.
    ''' </summary>
    Public Sub ExportOrEmailCurrentReport(ByVal strAction As String)
        Me.Refresh()
        Dim strSelect As String = Me.m_strSelectAudienceQuery
        'E-mail and export keep the report sort order
        If Not String.IsNullOrEmpty(strSelect) Then
            Dim iTest As Integer = 0
            If Not strSelect.Contains("ORDER BY") Then
                If Not strSelect.Contains("order by") Then iTest = 0 Else iTest = 1
            Else
                iTest = 1
            End If

            If iTest = 0 Then
                strSelect = strSelect & Space(1) & "ORDER BY" &
                    " " & "[Object" & " " &
                    "Name]"
            End If
        End If

        If Not String.IsNullOrEmpty(strSelect) Then
            If String.Compare(strAction, "Export", True) = 0 Then
                ReportFunctions.ShowExportViewer(strSelect, ReportConstants.ExportOrViewAction.ShowExportDialog, m_strAppPath, c_WindowCaption, m_strDomainName & "(" & m_strHostName & ")", "", False)
            ElseIf String.Compare(strAction, "email", True) = 0 Then
                ReportFunctions.ShowNewEmailDialog(c_WindowCaption, m_strDomainName & "(" & m_strHostName & ")", strSelect, m_strAppPath, True, False, grdReportData.Rows.Count)
            End If
        Else
            StartupHelpers.WriteToLog("frmTerminalServiceReports", "ExportOrEmailCurrentReport", "Unable to Export/E-mail Report. ExportQuery is empty for RS", 0L, "", "")
        End If
    End Sub
    ''' <summary>
    ''' Opens the column chooser with every available field and the current grid columns
    ''' preselected. If the selection changes, it rebuilds the query from the chosen fields, the
    ''' table and the last where part, refills the grid, reloads the field list, restores the
    ''' quick-filter inputs and records the customization state. Exceptions are logged.
    ''' </summary>
    Public Sub OpenCustomizeDialog()
        Dim rptTerminalServicesReport As TerminalServices
        Dim objCustomizeDialog As CustomSelectionInfo
        Dim objCustomViewForm As frmCustomView
        Dim strNewView As String = String.Empty
        Dim strFieldOrder As String = String.Empty
        Dim colAllFields As Object
        Try
            rptTerminalServicesReport = New TerminalServices(m_strHostName, m_strDomainName, m_UserName, m_Password)
            colAllFields = rptTerminalServicesReport.GetAllFields
            rptTerminalServicesReport = Nothing
            objCustomizeDialog = New CustomSelectionInfo
            objCustomizeDialog.DefaultFieldList = colAllFields
            ' Preselection follows the grid's current header order with the brackets removed. For
            ' example, "[A],[B]" becomes the array {"A","B"}. With no columns, all fields are
            ' preselected.
            strFieldOrder = GetCustomSelectedFields(Me.grdReportData)
            If Not String.IsNullOrEmpty(strFieldOrder) Then
                strFieldOrder = strFieldOrder.Replace("[", String.Empty)
                strFieldOrder = strFieldOrder.Replace("]", String.Empty)
                Dim var As Object = strFieldOrder.Split(New Char() {","c})
                objCustomizeDialog.SelectedFieldList = var
            Else
                objCustomizeDialog.SelectedFieldList = colAllFields
            End If
            objCustomizeDialog.IsDirty = False
            objCustomizeDialog.ReportID = "tsreports"
            objCustomizeDialog.ReportType = Common.ReportTypeEnum.ReportTypeTerminalServicesReport
            objCustomViewForm = New frmCustomView
            objCustomViewForm.CustomViewSelectionInfo = objCustomizeDialog
            objCustomViewForm.ShowDialog(My.Forms.MainForm)
            If objCustomizeDialog.IsDirty = True Then
                ' For example, fields "[A],[B]" with table T and the kept where part " where(x=1)"
                ' give "Select distinct [A],[B] from T  where(x=1)".
                If Not String.IsNullOrEmpty(objCustomizeDialog.CommaSeperatedSelectedFieldList) Then strNewView = "Select distinct " & objCustomizeDialog.CommaSeperatedSelectedFieldList & " from " & m_strCurrentTerminalServicesReportSelectQuery
                If Not String.IsNullOrEmpty(m_strCustomizedFromClause) Then strNewView = strNewView & " " & m_strCustomizedFromClause
                ReportFunctions.SetGridPropertiesForTabType(Common.ReportTypeEnum.ReportTypeTerminalServicesReport, grdReportData)
                ReportFunctions.FillDGridEx(grdReportData, strNewView, ReportDatabaseName, Nothing, DataGridViewColumnSortMode.Automatic, False)
                'Retain the quick filter selection
                Dim strSavedFilterField, strSavedFilterfilter, strSavedFiltervalue As String
                ' The quick-filter selection is read before the combos are cleared, so it can be
                ' written back once the field list reflects the new columns.
                strSavedFilterField = cboField.Items(Me.cboField.SelectedIndex).ToString
                strSavedFilterfilter = cboOperator.Items(Me.cboOperator.SelectedIndex).ToString
                strSavedFiltervalue = txtValue.Text
                cboField.Items.Clear()
                cboOperator.Items.Clear()
                txtValue.Text = String.Empty

                If Me.grdReportData.RowCount > 0 Then
                    m_strSelectedFields = GetCustomSelectedFields(Me.grdReportData)
                    m_clsReportFilters.LoadFieldsToCombo(cboField, m_strSelectedFields)
                End If
                UpdateFilterControls(True)
                EnableAdvancedFilterButtons(True)
                If cboField.Items.Count > 0 AndAlso Not String.IsNullOrEmpty(strSavedFilterField) Then
                    ' Setting Text selects the matching field, and its SelectedIndexChanged
                    ' handler reloads the operators before the old operator text is written back.
                    cboField.Text = strSavedFilterField
                    cboOperator.SelectedText = strSavedFilterfilter
                    txtValue.Text = strSavedFiltervalue
                End If
                RefreshReportView()
                InvalidateMDIToolBar(False)
                If objCustomizeDialog.IsCustomized = True Then
                    Me.Tag = "C"
                Else
                    Me.Tag = String.Empty
                End If
                ' Recorded so that a later advanced filter keeps this column selection.
                m_blnIsCustomized = objCustomizeDialog.IsCustomized
                m_strCustomizedSelectedFields = objCustomizeDialog.CommaSeperatedSelectedFieldList
                SetCustomized(Me.Tag.Contains("C"))
                EnableControls(False)
                m_strSelectAudienceQuery = String.Empty
                m_strSelectAudienceQuery = strNewView
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog(c_ModuleName, "OpenCustomizeDialog", ex.Message, 0L, "", "")
        Finally
            objCustomizeDialog = Nothing
            rptTerminalServicesReport = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Clears earlier highlighting first, then searches only when the text is not blank and the
    ''' grid has rows.
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FindDataButton.Click
        grdReportData.Focus()
        Dim objFindDataReports As ReportSearcher
        With grdReportData
            .DefaultCellStyle.BackColor = ReportConstants.CELL_DEFAULT_BACK_COLOR
            ReportFunctions.ClearGridDefaultBackColor(grdReportData, ReportConstants.CELL_DEFAULT_BACK_COLOR)
            If Not Len(Trim(Me.FindTextBox.Text)) = 0 Then
                If .RowCount >= 1 Then
                    Dim strTextToFind As String
                    strTextToFind = Trim(Me.FindTextBox.Text)
                    objFindDataReports = New ReportSearcher
                    objFindDataReports.FindDataInReport(grdReportData, strTextToFind)
                    objFindDataReports = Nothing
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Enter (code 13) runs the find and returns focus to the text box. The key character is
    ''' written back unchanged, and the event is marked handled only for a null character.
    ''' </summary>
    Private Sub FindTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FindTextBox.KeyPress
        Dim KeyAscii As Integer = AscW(e.KeyChar)
        If KeyAscii = 13 Then
            Me.grdReportData.Focus()
            cmdFind_Click(Me.FindDataButton, New System.EventArgs())
            Me.FindTextBox.Focus()
        End If
        e.KeyChar = ChrW(KeyAscii)
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Maps the status "Done" to "Success", stamps the current local time and resets the filter
    ''' label to "Not Applied".
    ''' </summary>
    Private Sub SetReportStatusCaption(ByRef strnewstatus As String)
        If strnewstatus = "Done" Then
            lblReportStatus.Text = "Status: " & "Success"
        Else
            lblReportStatus.Text = "Status: " & strnewstatus
        End If
        lblReportTimeStamp.Text = "Generated on: " & Date.Now.ToString

        lblReportFilterStatus.Text = "Filter: Not Applied"
    End Sub

    ''' <summary>
    ''' Calls MergeSelectedRow once per column index for every cell painted, so its cost grows with
    ''' cells multiplied by columns.
    ''' </summary>
    Private Sub grdReportData_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles grdReportData.CellPainting
        Dim intColumnIndex As Integer
        For intColumnIndex = 0 To grdReportData.ColumnCount
            ReportFunctions.MergeSelectedRow(Me.grdReportData, intColumnIndex, e)
        Next
    End Sub

    Private Sub grdReportData_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdReportData.KeyUp
        ' The Apps (menu) key opens the grid menu at the grid's top-left corner, and a right click
        ' opens it at the mouse position.
        If e.KeyCode = Keys.Apps Then
            ShowContextMenuForControl(Common.enumSourceControl.SourceControlGrid, Nothing, 0, 0)
        End If
    End Sub

    Private Sub MSHGrid1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grdReportData.MouseDown
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            ShowContextMenuForControl(Common.enumSourceControl.SourceControlGrid, Nothing, e.X, e.Y)
        End If
    End Sub

    ''' <summary>
    ''' The tree view branch does nothing. For the grid it hides and shows items on the menu strip
    ''' shared with the main form, so these visibility changes stay on that menu after it closes.
    ''' </summary>
    Private Sub ShowContextMenuForControl(ByRef objControlType As Common.enumSourceControl, Optional ByRef trNode As System.Windows.Forms.TreeNode = Nothing, Optional ByRef i As Single = 0, Optional ByRef j As Single = 0)
        Dim pt As System.Drawing.Point
        If objControlType = Common.enumSourceControl.SourceControlTreeView Then
        ElseIf objControlType = Common.enumSourceControl.SourceControlGrid Then
            My.Forms.MainForm.PopupGridInsightDetailsItem.Visible = False
            My.Forms.MainForm.PopupGridSeparator2.Visible = False
            My.Forms.MainForm.PopupGridInsightOptionsItem.Visible = False
            My.Forms.MainForm.PopupGridNewWindowItem.Visible = False
            My.Forms.MainForm.PopupGridSeparator1.Visible = False
            My.Forms.MainForm.PopupGridRefreshItem.Enabled = True
            My.Forms.MainForm.ViewSeparator.Visible = True
            My.Forms.MainForm.ToolsMenuItem2.Visible = True
            grdReportData.Focus()
            pt = New System.Drawing.Point(CInt(i), CInt(j))
            Me.grdReportData.ContextMenuStrip.Show(Me.grdReportData, pt)
        End If
    End Sub

    ''' <summary>
    ''' Handles new, edit and delete in two passes. The first pass decides whether the action may go
    ''' ahead. New and edit need the report database file to exist, edit also needs a real filter
    ''' that still validates, and delete needs a real filter selected. A valid action then gets a
    ''' ReportSettings object describing the report, and the second pass runs the editor or the
    ''' deletion.
    ''' </summary>
    Private Sub cmdNewFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles newfilter.Click, editfilter.Click, deletefilter.Click
        Dim blnActiveFilterValid As Boolean = False
        Dim objClickedButton As System.Windows.Forms.ToolStripItem = CType(sender, System.Windows.Forms.ToolStripItem)
        Dim enmFilterType As SavedFilterManager.FilterCategory
        Dim objUserTerminalServicesADReport As TerminalServices = Nothing
        Dim objAdvancedFilterInfo As ReportSettings = Nothing
        Dim objAdavncedFilter As FilterEditorForm
        Dim objSelectedAdvancedFilter As ReportFilter = Nothing
        Dim objAdvancedFilterControl As SavedFilterManager
        Dim colAllFields As Object
        'Advanced filter implementation.
        Select Case objClickedButton.Name
            Case "deletefilter"
                If cboAdvancedFilters.Items.Count > 0 Then
                    If VB6.GetItemData(Me.cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then blnActiveFilterValid = True
                End If
            Case "editfilter"
                If cboAdvancedFilters.Items.Count > 0 Then
                    If VB6.GetItemData(Me.cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then
                        If Not Len(Trim(ReportDatabaseName)) = 0 Then
                            ' Dir returns an empty string when no file matches, so this checks
                            ' that the database file exists. The attribute flags also let files
                            ' marked read-only, hidden or system count as found.
                            If Not Len(Dir(ReportDatabaseName, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then
                                If ReportFunctions.IsSavedFilterValid(cboAdvancedFilters.Text, Common.ReportTypeEnum.ReportTypeTerminalServicesReport, Me.ReportDatabaseName, Me.m_strCurrentTerminalServicesReportSelectQuery, Me.m_strDomainName, Me.m_CurrentConnectionID, "tsreports") Then
                                    blnActiveFilterValid = True
                                Else
                                    MsgBox("The filter " & ReportFunctions.Quotes(cboAdvancedFilters.Text) & " is no longer valid for this report. The filter cannot be edited. Delete this filter and create a new filter.", MsgBoxStyle.Exclamation, "EVRENO")
                                End If
                            End If
                        End If
                    End If
                End If
            Case "newfilter"
                If Not Len(Trim(ReportDatabaseName)) = 0 Then
                    If Not Len(Dir(ReportDatabaseName, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then blnActiveFilterValid = True
                End If
        End Select
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If blnActiveFilterValid Then
            'Setting AF Details
            objAdvancedFilterInfo = New ReportSettings
            Dim strDomainName As String = Me.m_strDomainName
            Dim strHostName As String = Me.m_strHostName
            objAdvancedFilterInfo.DomainName = strDomainName
            objAdvancedFilterInfo.HostName = strHostName
            objAdvancedFilterInfo.ReportID = "tsreports"
            objAdvancedFilterInfo.ReportType = Common.ReportTypeEnum.ReportTypeTerminalServicesReport
            objUserTerminalServicesADReport = New TerminalServices(m_strHostName, m_strDomainName, m_UserName, m_Password)
            objAdvancedFilterInfo.ReportDatabaseName = ReportDatabaseName
            objAdvancedFilterInfo.ReportID = "tsreports"
            objAdvancedFilterInfo.CommaSeparatedFieldsList = objUserTerminalServicesADReport.CommaSeperatedFields
            objAdvancedFilterInfo.ReportTableName = Me.m_strCurrentTerminalServicesReportSelectQuery
            colAllFields = objUserTerminalServicesADReport.GetAllFields
            objAdvancedFilterInfo.FieldsList = colAllFields
            objUserTerminalServicesADReport = Nothing
        End If

        Select Case objClickedButton.Name
            Case "newfilter"
                If blnActiveFilterValid Then
                    objAdvancedFilterInfo.Mode = SavedFilterManager.FilterEditMode.SavedFilterModeNew
                    objAdvancedFilterInfo.FilterType = SavedFilterManager.FilterCategory.FilterTypeUserDefinedObjectReportFilter
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                    If Not IsNothing(objAdvancedFilterInfo.FieldsList) Then
                        objAdavncedFilter = New FilterEditorForm
                        objAdavncedFilter.gAdvFilterInfo = objAdvancedFilterInfo
                        objAdavncedFilter.ShowDialog()
                        If objAdvancedFilterInfo.IsDirty = True Then
                            ' The combo is reloaded and set to the new name unless the filter
                            ' carries that special name. The apply handler runs in either case
                            ' using the combo's current text.
                            If Not LCase(objAdvancedFilterInfo.FilterName) = LCase("__@EVRENOVolatileFilter@__") Then
                                LoadCurrentAdvancedFiltersList(cboAdvancedFilters)
                                cboAdvancedFilters.Text = objAdvancedFilterInfo.FilterName
                            End If
                            cmdApplyAdvancedFilter_Click(cmdApplyAdvFilter, New System.EventArgs())
                            EnableAdvancedFilterButtons(True)
                        End If
                    End If
                End If
            Case "editfilter"
                If blnActiveFilterValid Then
                    If cboAdvancedFilters.Items.Count > 0 Then
                        If VB6.GetItemData(Me.cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then
                            objAdvancedFilterInfo.FilterName = cboAdvancedFilters.Text
                            objAdvancedFilterInfo.Mode = SavedFilterManager.FilterEditMode.SavedFilterModeEdit
                            objAdvancedFilterControl = New SavedFilterManager
                            objAdvancedFilterControl.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, Common.CurrentPath(""))
                            objAdvancedFilterControl.GetSavedFilterType(cboAdvancedFilters.Text, objAdvancedFilterInfo.ReportID, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, Common.ReportTypeEnum.ReportTypeTerminalServicesReport, enmFilterType)
                            If Not enmFilterType = SavedFilterManager.FilterCategory.FilterTypeUnknown Then
                                objAdvancedFilterInfo.FilterType = enmFilterType
                                objAdvancedFilterControl = Nothing
                                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                                objAdavncedFilter = New FilterEditorForm(True)
                                objAdavncedFilter.gAdvFilterInfo = objAdvancedFilterInfo
                                objAdavncedFilter.ShowDialog()
                                If objAdvancedFilterInfo.IsDirty = True Then
                                    ' The list is reloaded only when the edit renamed the filter,
                                    ' and the edited filter is always re-applied.
                                    If Not LCase(cboAdvancedFilters.Text) = LCase(objAdvancedFilterInfo.FilterName) Then
                                        LoadCurrentAdvancedFiltersList(cboAdvancedFilters)
                                        cboAdvancedFilters.Text = objAdvancedFilterInfo.FilterName
                                    End If
                                    cmdApplyAdvancedFilter_Click(cmdApplyAdvFilter, New System.EventArgs())
                                End If
                            Else
                                MsgBox("Unable to find the filter " & ReportFunctions.Quotes(cboAdvancedFilters.Text) & ".", MsgBoxStyle.Exclamation, "EVRENO")
                            End If
                        Else
                            MsgBox("Select a filter to edit.", MsgBoxStyle.Exclamation, "EVRENO")
                        End If
                    End If
                End If
            Case "deletefilter"

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                ' This condition matches the one that set blnActiveFilterValid in the first pass,
                ' so objAdvancedFilterInfo has been built whenever its ReportID is read here.
                If cboAdvancedFilters.Items.Count > 0 AndAlso VB6.GetItemData(Me.cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then
                    objAdvancedFilterControl = New SavedFilterManager
                    objAdvancedFilterControl.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, Common.CurrentPath(""))
                    objAdvancedFilterControl.GetSavedFilterType(cboAdvancedFilters.Text, objAdvancedFilterInfo.ReportID, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, Common.ReportTypeEnum.ReportTypeTerminalServicesReport, enmFilterType)
                    ' Only user-defined filters can be deleted. Built-in filters get an
                    ' information message and unknown ones an error.
                    If enmFilterType = SavedFilterManager.FilterCategory.FilterTypeUserDefinedObjectReportFilter Then
                        If MsgBox("Do you want to delete the filter " & ReportFunctions.Quotes(cboAdvancedFilters.Text) & "?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            objAdvancedFilterControl.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, Common.CurrentPath(""))
                            If objAdvancedFilterControl.DeleteFilter(cboAdvancedFilters.Text, "tsreports", SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, Common.ReportTypeEnum.ReportTypeTerminalServicesReport) Then
                                LoadCurrentAdvancedFiltersList(cboAdvancedFilters)
                                m_strCustomizedFromClause = String.Empty
                            End If
                            ' The stored saved filter name is cleared and the report is collected
                            ' again once the user confirms, even if DeleteFilter returned False.
                            If LoadSavedFilterInfoFromCollection(m_colCurrentAdvancedFiltersList, "tsreports", objSelectedAdvancedFilter) Then
                                objSelectedAdvancedFilter.SavedFilterName = String.Empty
                                UpdateFilterStatusCaption(objSelectedAdvancedFilter)
                            End If
                            EnableAdvancedFilterButtons(True)
                            CollectData(True)
                        End If
                    ElseIf enmFilterType = SavedFilterManager.FilterCategory.FilterTypeAppDefinedObjectReportFilter Then
                        MsgBox(ReportFunctions.Quotes(cboAdvancedFilters.Text) & " is a built-in filter. A built-in filter cannot be deleted.", MsgBoxStyle.Information, "EVRENO")
                    ElseIf enmFilterType = SavedFilterManager.FilterCategory.FilterTypeUnknown Then
                        MsgBox("Unable to find the filter " & ReportFunctions.Quotes(cboAdvancedFilters.Text) & ".", MsgBoxStyle.Exclamation, "EVRENO")
                    End If
                Else
                    MsgBox("Select a filter to delete.", MsgBoxStyle.Exclamation, "EVRENO")
                End If
                objAdvancedFilterControl = Nothing

        End Select
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        objAdvancedFilterInfo = Nothing
        objUserTerminalServicesADReport = Nothing
    End Sub

    ''' <summary>
    ''' Each field's item data is its type code, which decides the operator list. The first operator
    ''' is selected so that the quick filter never sees a missing selection.
    ''' </summary>
    Private Sub cboField_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboField.SelectedIndexChanged
        If cboField.SelectedIndex < 0 Then Exit Sub
        m_clsReportFilters.LoadFilterOperatorsToCombo(cboOperator, CShort(VB6.GetItemData(Me.cboField, cboField.SelectedIndex)))
        If cboOperator.Items.Count > 0 Then cboOperator.SelectedIndex = 0
    End Sub

    Private Sub lblStatus_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblReportStatus.Click
        Dim objReportErrorRecord As ReportInfo = Nothing
        ' The underline set by SetReportProperty acts as the gate, so a plain status label ignores
        ' clicks.
        If lblReportStatus.Font.Underline = False Then Exit Sub
        If ReportConstants.gobjReportInfoMGR.GetReportInfoObject("tsreports", objReportErrorRecord) = False Then Exit Sub
        If objReportErrorRecord.ADEnumerationErrorsCount = 0 And objReportErrorRecord.ReportErrorsCount = 0 Then Exit Sub
        ReportFunctions.ShowErrorDialog(objReportErrorRecord)
    End Sub

    ''' <summary>
    ''' Does nothing when the value is already blank. Otherwise it reruns the quick filter with an
    ''' empty value, which empties the stored condition and shows "Filter: Not Applied". If
    ''' GetFilterCriteria returns nothing for an empty value, no where clause is added.
    ''' </summary>
    Private Sub cmdClearQuickFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClearQuickFilter.Click
        If Len(Trim(txtValue.Text)) = 0 Then Exit Sub
        txtValue.Text = String.Empty
        cmdQuickFilter_Click(cmdApplyQuickFilter, New System.EventArgs())
    End Sub

End Class
End Namespace
