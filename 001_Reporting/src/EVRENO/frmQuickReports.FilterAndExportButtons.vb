Imports Microsoft.VisualBasic.Compatibility.VB6
Imports EVRENOManager60
Imports EVRENOManager60.Support.Common
Imports Reporting

Namespace EVRENO
Partial Public Class frmQuickReports
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Serves the new, edit and delete filter buttons in two passes. The first Select decides
    ''' whether the filter editor may be used, the shared block then fills a ReportSettings object
    ''' for the current report, and the second Select acts on the pressed button. Both passes
    ''' dispatch on the ToolStripItem's Name, so each button's Name must match these strings.
    ''' </summary>
    Private Sub OnFilterButtonClick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles _
    newfilter.Click, editfilter.Click, deletefilter.Click
        Dim tsItem As ToolStripItem = CType(eventSender, ToolStripItem)
        Dim udObjectFilterType As SavedFilterManager.FilterCategory
        Dim objReportsClass As EVRENOManager60.QuickReports
        Dim udUserDefinedFilterInfoClass As ReportSettings = Nothing
        Dim strFilterCriteria As String = ""
        Dim strProgID As String
        Dim strConnectionObjectID As String = ""
        Dim objReportFilter As ReportFilter = Nothing
        Dim strSelectedDomain As String = ""
        Dim strLoggedOnHostName As String = ""
        Dim strDomainName As String = ""
        Dim strReportID As String = ""
        Dim polFilter As FilterEditorForm = Nothing
        Dim aryTemp() As String = Nothing
        Dim blnEnableAdvancedFilter As Boolean = False
        Dim vTableNames() As String
        Dim vAllFields As Object
        Dim objSavedFilter As SavedFilterManager
        Dim blnValidFilter As Boolean

        ' Deleting needs a selected entry whose item data is 0. Editing also needs the report
        ' database file to exist and the filter to still pass IsSavedFilterValid. A new filter
        ' needs only the database file.
        Select Case tsItem.Name
            Case "deletefilter"
                If cboAdvancedFilters.Items.Count > 0 Then
                    If GetItemData(cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then
                        blnEnableAdvancedFilter = True
                    End If
                End If
            Case "editfilter"
                If cboAdvancedFilters.Items.Count > 0 Then
                    If GetItemData(cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then 'Volatile Filter
                        If Len(Trim(_reportDBName)) <> 0 Then
                            ' Dir returns the file name when the file exists, and the extra
                            ' attribute flags let read-only, hidden and system files match as
                            ' well, so a non-empty result means the database is on disk.
                            If Len(Dir(_reportDBName, vbReadOnly Or vbHidden Or vbSystem)) Then
                                blnValidFilter = ReportFunctions.IsSavedFilterValid(cboAdvancedFilters.Text, _reportType, ReportDBName, ReportTableName, GetSelectedDomainName, CurrentConnectionObjectID, CurrentReportID)
                                If blnValidFilter = True Then
                                    blnEnableAdvancedFilter = True
                                Else
                                    MsgBox("The filter " & ReportFunctions.Quotes(cboAdvancedFilters.Text) & " is no longer valid for this report. The filter cannot be edited. Delete this filter and create a new filter.", vbExclamation, "EVRENO")
                                End If
                            End If
                        End If
                    End If
                End If
            Case "newfilter"
                If Len(Trim(_reportDBName)) <> 0 Then
                    If Len(Dir(_reportDBName, vbReadOnly Or vbHidden Or vbSystem)) Then
                        blnEnableAdvancedFilter = True
                    End If
                End If
        End Select

        ' The wait cursor covers the settings build below and is put back before each dialog opens
        ' and again at the end.
        Cursor.Current = Cursors.WaitCursor

        ' The settings object exists only when a branch above set this flag, so the new and edit
        ' branches below test the same flag before using it.
        If blnEnableAdvancedFilter Then
            udUserDefinedFilterInfoClass = New ReportSettings
            strDomainName = GetSelectedDomainName
            strLoggedOnHostName = ReportConstants.gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, ConnectionId)
            strReportID = CurrentReportID
            udUserDefinedFilterInfoClass.DomainName = strDomainName
            udUserDefinedFilterInfoClass.HostName = strLoggedOnHostName
            udUserDefinedFilterInfoClass.ReportID = strReportID
            udUserDefinedFilterInfoClass.ReportType = ReportTypeEnum.ReportTypeObjectQuickReports
            ' The parent node's text picks the class name used by every non-custom lookup below.
            strProgID = ReportFunctions.GetProgIDClassNameForTab(tvwEnterprise.SelectedNode.Parent.Text)
            objReportsClass = New EVRENOManager60.QuickReports
            objReportsClass.AppPath = CurrentPath("")
            objReportsClass.AppInstallFolderPath = CurrentPath("")
            objReportsClass.HostName = strLoggedOnHostName
            objReportsClass.TargetHostName = strLoggedOnHostName
            objReportsClass.DomainName = strDomainName
            udUserDefinedFilterInfoClass.ReportDatabaseName = ReportDBName

            ' Reports under the "Custom Queries" parent are looked up by the second
            ' hyphen-separated part of the report ID instead. For example "x-Q1" gives "Q1", and
            ' the same part, wrapped in brackets as "[Q1]", names the table below.
            If tvwEnterprise.SelectedNode.Parent.Text <> "Custom Queries" Then
                strFilterCriteria = objReportsClass.DefaultQuery(strReportID, strProgID)
            Else
                aryTemp = strReportID.Split("-"c)
                strFilterCriteria = objReportsClass.DefaultQuery(aryTemp(1))
            End If
            udUserDefinedFilterInfoClass.DefaultSQLQuery = strFilterCriteria
            ' Keeps the default query from its first lowercase "where" onward, so "Select a from t
            ' where x=1" leaves "where x=1" as the where clause handed to the editor.
            strFilterCriteria = Mid(strFilterCriteria, InStr(strFilterCriteria, "where"))
            udUserDefinedFilterInfoClass.SQLWhereClause = strFilterCriteria

            If tvwEnterprise.SelectedNode.Parent.Text <> "Custom Queries" Then
                strFilterCriteria = objReportsClass.Fields(strReportID, strProgID)
            Else
                strFilterCriteria = objReportsClass.Fields(aryTemp(1))
            End If
            udUserDefinedFilterInfoClass.CommaSeparatedFieldsList = strFilterCriteria

            If tvwEnterprise.SelectedNode.Parent.Text <> "Custom Queries" Then
                vTableNames = objReportsClass.GetTableName(strReportID, strProgID)
            Else
                vTableNames = New String() {"[" & aryTemp(1) & "]"}
            End If
            ' Only the first table name returned is used.
            udUserDefinedFilterInfoClass.ReportTableName = vTableNames(0)

            If tvwEnterprise.SelectedNode.Parent.Text <> "Custom Queries" Then
                vAllFields = objReportsClass.GetAllFields(strReportID, strProgID)
            Else
                vAllFields = objReportsClass.GetAllFields(aryTemp(1))
            End If
            udUserDefinedFilterInfoClass.FieldsList = vAllFields
            objReportsClass = Nothing
        End If

        Select Case tsItem.Name
            Case "newfilter"
                If blnEnableAdvancedFilter Then
                    udUserDefinedFilterInfoClass.Mode = SavedFilterManager.FilterEditMode.SavedFilterModeNew
                    udUserDefinedFilterInfoClass.FilterType = SavedFilterManager.FilterCategory.FilterTypeUserDefinedObjectReportFilter
                    ' The cursor is reset first so the modal editor does not open under the wait
                    ' cursor.
                    Cursor.Current = Cursors.Default
                    polFilter = New FilterEditorForm
                    polFilter.gAdvFilterInfo = udUserDefinedFilterInfoClass
                    polFilter.ShowDialog()
                    polFilter.Dispose()
                    ' Only a dirty result is acted on. A filter saved under the volatile name is
                    ' applied without being listed or selected in the combo. Any other name is
                    ' reloaded into the combo and selected before being applied through the apply
                    ' button's handler. LCase makes the name check case-insensitive.
                    If udUserDefinedFilterInfoClass.IsDirty Then
                        If LCase(udUserDefinedFilterInfoClass.FilterName) <> LCase("__@EVRENOVolatileFilter@__") Then
                            LoadSavedFilters(cboAdvancedFilters)
                            cboAdvancedFilters.Text = udUserDefinedFilterInfoClass.FilterName
                        End If
                        ApplySelectedFilter(cmdApplyAdvFilter, New EventArgs())
                        UpdateAdvancedFilterState(True)
                    End If
                End If

            Case "editfilter"
                If blnEnableAdvancedFilter Then
                    If cboAdvancedFilters.Items.Count > 0 Then
                        If GetItemData(cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then
                            udUserDefinedFilterInfoClass.FilterName = cboAdvancedFilters.Text
                            udUserDefinedFilterInfoClass.Mode = SavedFilterManager.FilterEditMode.SavedFilterModeEdit
                            objSavedFilter = New SavedFilterManager
                            objSavedFilter.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, CurrentPath(""))
                            ' The stored type is looked up by filter name and report ID.
                            ' FilterTypeUnknown means no such filter, and the editor is then not
                            ' opened.
                            objSavedFilter.GetSavedFilterType(cboAdvancedFilters.Text, udUserDefinedFilterInfoClass.ReportID, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, ReportTypeEnum.ReportTypeObjectQuickReports, udObjectFilterType)
                            If udObjectFilterType <> SavedFilterManager.FilterCategory.FilterTypeUnknown Then
                                udUserDefinedFilterInfoClass.FilterType = udObjectFilterType
                                objSavedFilter = Nothing
                                Cursor.Current = Cursors.Default
                                polFilter = New FilterEditorForm
                                polFilter.gAdvFilterInfo = udUserDefinedFilterInfoClass
                                polFilter.ShowDialog()
                                polFilter.Dispose()
                                If udUserDefinedFilterInfoClass.IsDirty Then
                                    ' The combo is reloaded only when the name changed, compared
                                    ' case-insensitively, so a renamed filter shows up in the list
                                    ' under its new name.
                                    If LCase(cboAdvancedFilters.Text) <> LCase(udUserDefinedFilterInfoClass.FilterName) Then
                                        LoadSavedFilters(cboAdvancedFilters)
                                        cboAdvancedFilters.Text = udUserDefinedFilterInfoClass.FilterName
                                    End If
                                    ApplySelectedFilter(cmdApplyAdvFilter, New EventArgs())
                                End If
                            Else
                                MsgBox("Unable to find the filter " & ReportFunctions.Quotes(cboAdvancedFilters.Text) & ".", vbExclamation, "EVRENO")
                            End If
                        Else
                            MsgBox("Select a filter to edit.", vbExclamation, "EVRENO")
                        End If
                    End If
                End If

            Case "deletefilter"
                Cursor.Current = Cursors.Default
                ' This is the same condition that enabled the settings object above, so its
                ' ReportID is already set when the type is looked up next.
                If cboAdvancedFilters.Items.Count > 0 AndAlso GetItemData(cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then
                    objSavedFilter = New SavedFilterManager
                    objSavedFilter.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, CurrentPath(""))
                    objSavedFilter.GetSavedFilterType(cboAdvancedFilters.Text, udUserDefinedFilterInfoClass.ReportID, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, ReportTypeEnum.ReportTypeObjectQuickReports, udObjectFilterType)
                    ' Only user-defined filters can be deleted. Built-in and unknown types each
                    ' get their own message.
                    If udObjectFilterType = SavedFilterManager.FilterCategory.FilterTypeUserDefinedObjectReportFilter Then
                        If MsgBox("Do you want to delete the filter " & ReportFunctions.Quotes(cboAdvancedFilters.Text) & "?", vbYesNo Or vbQuestion) = vbYes Then
                            objSavedFilter.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, CurrentPath(""))
                            If objSavedFilter.DeleteFilter(cboAdvancedFilters.Text, CurrentReportID, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, _reportType) Then
                                LoadSavedFilters(cboAdvancedFilters)
                            End If
                            ' After a confirmed delete, the stored filter for this window and tab
                            ' loses its saved-filter name, its status is refreshed and the data is
                            ' collected again. This happens even when DeleteFilter returned False.
                            strSelectedDomain = GetSelectedDomainName
                            ' The key is the DC name, a hyphen and the tab, for example
                            ' "dc1-Users". ApplyQuickFilter builds the same key.
                            strConnectionObjectID = ReportConstants.gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, ConnectionId) & "-" & SelectedTab
                            If TryGetSavedFilter(_savedFilters, strConnectionObjectID, objReportFilter) Then
                                objReportFilter.SavedFilterName = String.Empty
                                UpdateFilterStatus(objReportFilter)
                            End If
                            UpdateAdvancedFilterState(True)
                            CollectData(False)
                        End If
                    ElseIf udObjectFilterType = SavedFilterManager.FilterCategory.FilterTypeAppDefinedObjectReportFilter Then
                        MsgBox(ReportFunctions.Quotes(cboAdvancedFilters.Text) & " is a built-in filter. A built-in filter cannot be deleted.", vbInformation, "EVRENO")
                    ElseIf udObjectFilterType = SavedFilterManager.FilterCategory.FilterTypeUnknown Then
                        MsgBox("Unable to find the filter " & ReportFunctions.Quotes(cboAdvancedFilters.Text) & ".", vbExclamation, "EVRENO")
                    End If
                Else
                    MsgBox("Select a filter to delete.", vbExclamation, "EVRENO")
                End If
                objSavedFilter = Nothing
        End Select

        Cursor.Current = Cursors.Default
        udUserDefinedFilterInfoClass = Nothing
        objReportsClass = Nothing
    End Sub

    ''' <summary>
    ''' Builds and runs a query from the field, operator and value boxes. Nothing happens when the
    ''' field combo is empty, and a message stops the run when no field or operator is chosen. One
    ''' ReportFilter per window-and-tab key is kept in _savedFilters, so the filter status reflects
    ''' the quick filter.
    ''' </summary>
    Private Sub ApplyQuickFilter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApplyQuickFilter.Click
        Dim strDomainName As String
        Dim strHostName As String
        Dim strConnectionObjectID As String
        Dim strQuickReportQuery As String
        Dim objQuickReportsFilter As ReportFilter = Nothing

        grdReportData.Focus()
        If cboField.Items.Count > 0 Then
            ' Item data -1 marks the no-selection state in both combos. Otherwise the field's item
            ' data is its type code, which selects the operator list and the criteria format.
            If GetItemData(cboField, cboField.SelectedIndex) = -1 Then
                MsgBox("Select a field.", vbExclamation, "EVRENO")
                Exit Sub
            End If
            If cboOperator.Items.Count = 0 Or GetItemData(cboOperator, cboOperator.SelectedIndex) = -1 Then
                MsgBox("Select an operator.", vbExclamation, "EVRENO")
                Exit Sub
            End If
            If Len(Trim(txtValue.Text)) <> 0 Then
                ' A value for a field of type 7 must parse with IsDate. A blank value skips this
                ' check.
                If GetItemData(cboField, cboField.SelectedIndex) = 7 Then
                    If Not IsDate(Trim(txtValue.Text)) Then
                        MsgBox("The specified date is invalid.", vbExclamation, "EVRENO")
                        Exit Sub
                    End If
                End If
            End If

            ' Selecting the first advanced-filter entry lets the quick filter take over from any
            ' saved filter shown in that combo.
            If cboAdvancedFilters.Items.Count > 0 Then cboAdvancedFilters.SelectedIndex = 0

            ' For a type 0 field, the field combo itself is also passed to GetFilterCriteria.
            If GetItemData(cboField, cboField.SelectedIndex) <> 0 Then
                strQuickReportQuery = FieldLoader.GetFilterCriteria(cboField.Text, GetItemData(cboField, cboField.SelectedIndex), cboOperator.Text, Trim(txtValue.Text))
            Else
                strQuickReportQuery = FieldLoader.GetFilterCriteria(cboField.Text, GetItemData(cboField, cboField.SelectedIndex), cboOperator.Text, Trim(txtValue.Text), cboField)
            End If

            strDomainName = GetSelectedDomainName

            strConnectionObjectID = ReportConstants.gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, ConnectionId) & "-" & SelectedTab

            ' An existing entry is updated in place and its saved-filter name cleared. A new entry
            ' is created only for a non-blank value. With a blank value and no entry there is
            ' nothing to update, and UpdateFilterStatus is skipped.
            If TryGetSavedFilter(_savedFilters, strConnectionObjectID, objQuickReportsFilter) = True Then
                objQuickReportsFilter.SavedFilterName = String.Empty
                objQuickReportsFilter.QuickFilterFieldName = cboField.Text
                objQuickReportsFilter.QuickFilterOperator = cboOperator.Text
                objQuickReportsFilter.QuickFilterCondition = Trim(txtValue.Text)
            Else
                If Not String.IsNullOrEmpty(Trim(txtValue.Text)) Then
                    objQuickReportsFilter = New ReportFilter
                    objQuickReportsFilter.ReportIdentifier = strConnectionObjectID
                    objQuickReportsFilter.QuickFilterFieldName = cboField.Text
                    objQuickReportsFilter.QuickFilterOperator = cboOperator.Text
                    objQuickReportsFilter.QuickFilterCondition = Trim(txtValue.Text)
                    AddQuickFilterToCollection(_savedFilters, objQuickReportsFilter)
                End If
            End If

            If Not (objQuickReportsFilter Is Nothing) Then
                UpdateFilterStatus(objQuickReportsFilter)
            End If

            strHostName = ReportConstants.gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, ConnectionId)

            ' The base query is limited to the current domain and DC host name. The criteria go
            ' inside parentheses, so "A Or B" is added as " And (A Or B)" and cannot widen the
            ' result past the domain and host conditions.
            Dim strQuery As String = "Select distinct " & FieldList & " from " & _reportTableName & " where [DomainName]=" & ReportFunctions.Quotes(strDomainName) & " And [HostName]=" & ReportFunctions.Quotes(strHostName)

            If Len(strQuickReportQuery) > 0 Then
                strQuery = strQuery & " And (" & strQuickReportQuery & ")"
            End If

            ReportFunctions.SetGridPropertiesForTabType(ReportTypeEnum.ReportTypeObjectQuickReports, grdReportData)
            ReportFunctions.FillDGridEx(grdReportData, strQuery, _reportDBName, SelectedTab, DataGridViewColumnSortMode.Automatic, False)

            ShowDataOrNoDataMessage()
            InvalidateMDIToolBar(False)
            InvalidateToolBar(False)
            ' Both queries are replaced after loading, so export, e-mail and the customize dialog
            ' start from this query.
            ReportSQLQuery = strQuery
            ReportViewerSQLQuery = strQuery
        End If
        objQuickReportsFilter = Nothing

        cmdApplyQuickFilter.Focus()

    End Sub

    ''' <summary>
    ''' Only a non-blank value is cleared, and the quick filter is then run again with the empty
    ''' value.
    ''' </summary>
    Private Sub ClearQuickFilterValue(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClearQuickFilter.Click
        If Not Len(Trim(txtValue.Text)) = 0 Then
            txtValue.Text = String.Empty
            ApplyQuickFilter(cmdApplyQuickFilter, New System.EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' When the field changes, the operator list is reloaded for that field's type and its first
    ''' operator is selected.
    ''' </summary>
    Private Sub RefreshFilterOperators(sender As Object, e As EventArgs) Handles cboField.SelectedIndexChanged
        Dim shtFieldType As Short

        If cboField.SelectedIndex >= 0 Then
            ' The selected field's item data is its type code.
            shtFieldType = CShort(GetItemData(cboField, cboField.SelectedIndex))

            FieldLoader.LoadFilterOperatorsToCombo(cboOperator, shtFieldType)

            If cboOperator.Items.Count > 0 Then
                cboOperator.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub OnFilterKeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtValue.KeyPress
        ' Uses the same Enter handling as the find box. Key 13 runs the quick filter with focus on
        ' the grid, then focus returns here. A NUL character is marked handled.
        Dim KeyAscii As Integer = AscW(eventArgs.KeyChar)
        If KeyAscii = 13 Then
            grdReportData.Focus()
            ApplyQuickFilter(cmdApplyQuickFilter, New System.EventArgs())
            txtValue.Focus()
        End If
        eventArgs.KeyChar = ChrW(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ' Our Event Handler for all the Tool Strip Buttons and Menu Items' Click
    Private Sub OnToolbarButtonClick(ByVal eventSender As System.Object,
                                  ByVal eventArgs As System.EventArgs) _
                                  Handles email.Click,
                                          Refreshdata.Click,
                                          Preview.Click,
                                          Export.Click,
                                          customize.Click
        ' One handler serves all five toolbar items and dispatches on the item's Name. Me.Refresh
        ' repaints the form before the slower work starts.
        Dim tsButton As ToolStripItem = CType(eventSender, ToolStripItem)
        Me.Refresh()
        Select Case tsButton.Name

            Case "Refreshdata"

                CollectData(True)

            ' Preview builds its output from the rows now in the grid, while Export and email
            ' rerun the SQL query.
            Case "Preview"
                ExportOrPrintCurrentReport(tsButton.Name)

            Case "Export"
                ExportOrEmailCurrentReport(tsButton.Name)
            Case "email"
                ExportOrEmailCurrentReport(tsButton.Name)

            Case "customize"

                OpenCustomizeDialog()
        End Select

    End Sub

    ''' <summary>
    ''' Exports or e-mails the report by rerunning ReportViewerSQLQuery, which ApplyQuickFilter and
    ''' OpenCustomizeDialog keep current. An empty query is only logged, and the user sees nothing.
    ''' </summary>
    Public Sub ExportOrEmailCurrentReport(ByVal strAction As String)
        Me.Refresh()
        Dim strExportQuery As String = Me.ReportViewerSQLQuery
        Dim strDefaultSortColumn As String = ""

        If Not String.IsNullOrEmpty(strExportQuery) Then
            ' Only all-upper or all-lower "order by" is detected. Without one, the header of the
            ' grid's sorted column is appended as the sort key: a grid sorted on "Name" adds "
            ' ORDER BY [Name]". With no sorted column, "[Object Name]" is used. Only the column is
            ' carried over, so the sort is ascending by SQL default.
            If Not (strExportQuery.Contains("ORDER BY") OrElse
                    strExportQuery.Contains("order by")) Then
                If Not IsNothing(Me.grdReportData.SortedColumn) Then
                    strDefaultSortColumn = Me.grdReportData.SortedColumn.HeaderText.Trim()
                    strExportQuery &= Space(1) & "ORDER BY [" & strDefaultSortColumn & "]"
                Else
                    strExportQuery &= Space(1) & "ORDER BY [Object Name]"
                End If
            End If
        End If

        If Not String.IsNullOrEmpty(strExportQuery) Then
            'Determine which action is being performed.
            If String.Compare(strAction, "Export", True) = 0 Then
                ' The node text titles the output. The server label joins the default domain and
                ' the directory server, for example "corp" and "dc1" give "corp(dc1)".
                ReportFunctions.ShowExportViewer(strExportQuery, ReportConstants.ExportOrViewAction.ShowExportDialog, Me.ReportDBName, tvwEnterprise.SelectedNode.Text, DefaultDomain & "(" & DirectoryServer & ")", "", False)

            ElseIf String.Compare(strAction, "email", True) = 0 Then
                'If action is email then email the current report.
                ReportFunctions.ShowNewEmailDialog(tvwEnterprise.SelectedNode.Text, DefaultDomain & "(" & DirectoryServer & ")", strExportQuery, Me.ReportDBName, True, False, Me.grdReportData.Rows.Count)
            End If
        Else
            StartupHelpers.WriteToLog("frmQuickReports",
                       "ExportOrEmailCurrentReport",
                       "Unable to Export/E-mail Report. ExportQuery is empty for RS", 0, "", "")
        End If
    End Sub

    ''' <summary>
    ''' Works from the rows currently in the grid, copied into a DataTable, instead of from a query.
    ''' The action name is compared case-insensitively, an unmatched name does nothing, and a failed
    ''' copy is only logged.
    ''' </summary>
    Public Sub ExportOrPrintCurrentReport(ByVal strAction As String)
        Dim ds As DataTable = Nothing
        Me.Refresh()
        ' The copy must both report success and leave a table in ds before either is used.
        If ReportFunctions.LoadDataFromGridToDataTable(Me.grdReportData, ds) Then
            If Not ds Is Nothing Then
                If String.Compare(strAction, "Preview", True) = 0 Then
                    ReportFunctions.ShowReportViewerByDataTable(ds, ReportConstants.ExportOrViewAction.ShowReportViewWindow, tvwEnterprise.SelectedNode.Text, DefaultDomain & "(" & DirectoryServer & ")", "")

                ElseIf String.Compare(strAction, "Export", True) = 0 Then
                    ReportFunctions.ShowReportViewerByDataTable(ds, ReportConstants.ExportOrViewAction.ShowExportDialog, tvwEnterprise.SelectedNode.Text, DefaultDomain & "(" & DirectoryServer & ")", "")

                ElseIf String.Compare(strAction, "email", True) = 0 Then
                    ReportFunctions.SendEMailReport(tvwEnterprise.SelectedNode.Text, DefaultDomain & "(" & DirectoryServer & ")", ds, True)
                End If
            End If
        Else
            StartupHelpers.WriteToLog("frmQuickReports",
                       "tbrReport_ButtonClick",
                       "Unable to Export/Print/E-mail. DataSet is Empty for RVM", 0, "", "")
        End If
    End Sub

    ''' <summary>
    ''' Adds the filter under its lowercased ReportIdentifier unless that key is already present.
    ''' Returns True only when the filter was added. A Nothing collection or filter, or an existing
    ''' key, returns False and leaves the collection unchanged.
    ''' </summary>
    Private Function AddQuickFilterToCollection(ByRef colFilters As Collection, ByRef objFilter As ReportFilter) As Boolean
        On Error Resume Next
        AddQuickFilterToCollection = False
        If colFilters Is Nothing Then
            Exit Function
        End If
        If objFilter Is Nothing Then
            Exit Function
        End If
        Dim objExisting As ReportFilter
        Dim strKey As String = LCase(objFilter.ReportIdentifier)
        Err.Clear()
        ' Reading a missing key from a VB Collection raises an error, which On Error Resume Next
        ' turns into a nonzero Err.Number. That is how the code detects that the key is absent.
        objExisting = colFilters(strKey)
        If Err.Number <> 0 Then
            Err.Clear()
            colFilters.Add(objFilter, strKey)
            AddQuickFilterToCollection = True
        End If
    End Function

    ''' <summary>
    ''' Shows the grid when it has at least one row, or else a "[No Data Available]" panel over the
    ''' grid's area. The filter panel is shown in both cases, so the user can change a filter that
    ''' returned nothing.
    ''' </summary>
    Private Sub ShowDataOrNoDataMessage()
        ' LockWindowUpdate stops the form from repainting while the layout changes, and passing 0
        ' at the end releases it, so the two calls must stay paired.
        ReportConstants.LockWindowUpdate(Me.Handle.ToInt32())
        lblDescription.Text = ""
        lblDescription.Top = 21
        If Not (grdReportData.RowCount < 1) Then
            grdReportData.Visible = True
            grdReportData.BringToFront()
            fraFilter.BringToFront()
            FilterLayoutPanel.Visible = True
            FilterLayoutPanel.BringToFront()
        Else
            lblDescription.Text = "[No Data Available]"
            ' The panel takes the grid's position and size, so it covers exactly the area the
            ' hidden grid leaves.
            fraDescriptionPanel.Top = grdReportData.Top
            fraDescriptionPanel.Height = grdReportData.Height
            fraDescriptionPanel.Left = grdReportData.Left
            fraDescriptionPanel.Width = grdReportData.Width
            FilterLayoutPanel.Visible = True
            FilterLayoutPanel.BringToFront()
            grdReportData.Visible = False
            fraDescriptionPanel.BringToFront()
        End If
        ReportConstants.LockWindowUpdate(0)
    End Sub
End Class
End Namespace
