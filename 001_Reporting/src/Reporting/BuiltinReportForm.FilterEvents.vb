' Applies saved and quick filters to a built-in report grid, searches the grid for text, and
' exports permission rows to a temporary database file for printing. Both filter handlers start
' from ReportSQLQuery and add conditions to it. They then refill grdReportData through FillDGridEx
' for object reports or LoadPermissionsReportData for permission reports, and refresh the
' toolbars. Each filter handler records the active filter as a ReportFilter in _savedFilters under
' a key built from the DC host name, then passes it to UpdateFilterStatus. The quick filter path
' resets the advanced filter combo to its first entry, so the two kinds of filter are not
' combined.
Imports EVRENOManager60.Support.Common
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports EVRENOManager60.Support
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace Reporting
Partial Friend Class BuiltinReportForm
    Inherits System.Windows.Forms.Form

#Region "Variable declaration"
    ''' <summary>
    ''' Column list that replaces the resolved filter's SELECT list when the report is customized;
    ''' an empty or Nothing value keeps the filter's own columns.
    ''' </summary>
    Private _selectedFields As String
#End Region

    ''' <summary>
    ''' Despite its name, runs on cmdApplyAdvFilter.Click. An entry with ItemData 0 takes the
    ''' saved-filter path: it builds a where clause, resolves the filter SQL, test-opens it, then
    ''' fills the grid. Any other entry clears the saved filter name and reloads the data
    ''' unfiltered.
    ''' </summary>
    Private Sub cboAdvancedFilters_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApplyAdvFilter.Click
        Dim strWhereCondition As String = ""
        Dim strResolvedSQL As String = ""
        Dim strQuery As String = ""
        Dim strFields As String = Nothing
        Dim lngCount As Integer

        Dim strDomain As String
        Dim strDBName As String
        Dim strSQL As String
        Dim strHostName As String
        Dim objSavedFilter As ReportFilter = Nothing
        Dim objCon As Object = Nothing
        Dim rs As Object = Nothing
        Dim bRecordFound As Boolean
        Dim strSelectedFilterName As String

        strDBName = String.Empty

        ' An empty combo has no filter to apply, so nothing else runs, not even the status update
        ' at the end.
        If cboAdvancedFilters.Items.Count <= 0 Then
            Exit Sub
        End If

        Dim strReportRegKey As String
        strHostName = gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, _connectionDomain)
        ' Key shape example: host "HOST" and report "BRUserReportItem5" give
        ' "HOST-\builtin\-BRUserReportItem5".
        strReportRegKey = strHostName & "-\builtin\-" & CurrentReportID

        If VB6.GetItemData(cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then
            Dim objReportFilter As New SavedFilterManager

            objReportFilter.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, CurrentPath(""))
            objReportFilter.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyReportTableName, ReportTableName)
            strDomain = GetSelectedDomainName()
            strSQL = ReportSQLQuery
            If _reportTypeKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                ' These six report IDs keep the text from the first comma after the first FROM in
                ' _baseQuery rather than from WHERE, e.g. "SELECT a FROM T1 x, T2 y WHERE ..."
                ' yields ", T2 y WHERE ...".
                If CurrentReportID = "BRUserReportItem18" Or CurrentReportID = "BRGroupReportItem8" Or CurrentReportID = "BRGroupReportItem6" Or CurrentReportID = "BRGroupReportItem5" Or CurrentReportID = "BRorganizationalUnitReportItem6" Or CurrentReportID = "BRorganizationalUnitReportItem5" Then

                    strWhereCondition = _baseQuery.Substring(_baseQuery.IndexOf("FROM", StringComparison.OrdinalIgnoreCase))
                    strWhereCondition = strWhereCondition.Substring(strWhereCondition.IndexOf(",", StringComparison.OrdinalIgnoreCase))
                Else
                    ' InStr is 1-based and case-insensitive here, so Mid keeps "where" onward; the
                    ' ORDER BY tail is then cut with a case-sensitive search. Example: "SELECT *
                    ' FROM T where A=1 ORDER BY B" gives "where A=1 ".
                    lngCount = InStr(1, strSQL, "where", CompareMethod.Text)
                    If lngCount > 0 Then
                        strWhereCondition = Mid(strSQL, lngCount)
                        lngCount = strWhereCondition.IndexOf("ORDER BY", 0)
                        If lngCount > 0 Then
                            strWhereCondition = strWhereCondition.Remove(lngCount)
                        End If
                    Else
                        ' When the report query has no WHERE, the clause falls back to restricting
                        ' rows to the selected domain and the DC host.
                        strWhereCondition = " where [DomainName]=" & Quotes(strDomain) & " And [HostName]=" & Quotes(strHostName)
                    End If
                End If
            Else
                lngCount = InStr(1, strSQL, "where", CompareMethod.Text)
                If lngCount > 0 Then
                    strWhereCondition = Mid(strSQL, lngCount)
                    lngCount = strWhereCondition.IndexOf("ORDER BY", 0)
                    If lngCount > 0 Then
                        strWhereCondition = strWhereCondition.Remove(lngCount)
                    End If
                Else
                    strWhereCondition = " where [DomainName]=" & Quotes(strDomain) & " And [HostName]=" & Quotes(strHostName)
                End If
            End If
            ' The where clause is set on the filter manager before GetSQLQueryOfFilter is called
            ' with the filter name shown in the combo.
            objReportFilter.SetInfo(SavedFilterManager.FilterProperty.FilterPropertySQLWhereClause, strWhereCondition)

            If objReportFilter.GetSQLQueryOfFilter(cboAdvancedFilters.Text, CurrentReportID, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, _reportType, strResolvedSQL, False) = True Then
                ' "AND 1=2" makes the query return no rows, so opening it only tests that the
                ' resolved SQL runs against the database.
                strQuery = strResolvedSQL & " " & "AND 1=2"

                If _reportTypeKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                    ' Object reports use ReportDBName, and permission reports use the first
                    ' element of _permissionsData. If _permissionsData is Nothing, the name stays
                    ' empty.
                    strDBName = ReportDBName
                Else
                    If Not _permissionsData Is Nothing Then
                        strDBName = CStr(_permissionsData(0))
                    End If
                End If

                ' bRecordFound means the test query opened, not that rows exist. If the connection
                ' fails it stays False and the invalid-filter message is shown.
                If OpenConnection(objCon, strDBName) = True Then
                    If OpenRecordSet(rs, strQuery, objCon, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, False) = True Then
                        bRecordFound = True
                    Else
                        bRecordFound = False
                    End If
                    CloseRecordset(rs, True)
                    CloseConnection(objCon)
                End If
                ' Resets the quick filter controls to their first entries and an empty value,
                ' because the saved filter replaces any quick filter.
                If bRecordFound = True Then
                    If cboField.Items.Count > 0 Then
                        cboField.SelectedIndex = 0
                    End If
                    If cboOperator.Items.Count > 0 Then
                        cboOperator.SelectedIndex = 0
                    End If
                    txtValue.Text = String.Empty
                    SetGridPropertiesForTabType(ReportTypeEnum.ReportTypeObjectBasedBuiltinReport, grdReportData)

                    ' Tag "C" marks the grid as showing a customized column set. rtemp keeps the
                    ' SQL from the first lowercase "from" onward, because the comparison is
                    ' binary, so only the SELECT list is swapped.
                    If _isCustomized = True Then
                        Me.Tag = "C"
                        Dim rtemp As String
                        rtemp = Mid(strResolvedSQL, InStr(strResolvedSQL, "from", CompareMethod.Binary))
                        If Not String.IsNullOrEmpty(_selectedFields) Then
                            strResolvedSQL = "Select " & _selectedFields & Space(1) & rtemp
                        End If
                        If _reportTypeKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                            ' For the six joined-table reports, the selected columns are prefixed
                            ' with table aliases by GetFieldsWithTableAliasName, which also
                            ' receives _sortExpression.
                            If CurrentReportID = "BRUserReportItem18" Or CurrentReportID = "BRGroupReportItem8" Or CurrentReportID = "BRGroupReportItem6" Or CurrentReportID = "BRGroupReportItem5" Or CurrentReportID = "BRorganizationalUnitReportItem6" Or CurrentReportID = "BRorganizationalUnitReportItem5" Then
                                If Not String.IsNullOrEmpty(_selectedFields) Then
                                    strResolvedSQL = "Select " & GetFieldsWithTableAliasName(_selectedFields, _sortExpression) & Space(1) & rtemp
                                End If
                            Else
                                If Not String.IsNullOrEmpty(_selectedFields) Then
                                    strResolvedSQL = "Select " & _selectedFields & Space(1) & rtemp
                                End If
                            End If
                        Else

                        End If
                    Else
                        ' When the form itself is not flagged customized,
                        ' ReportFunctions.ISCustomized decides. Stored custom-view fields from
                        ' GetCustomViewSelectedFields are assigned last, so they override
                        ' _selectedFields.
                        If ReportFunctions.ISCustomized(CurrentReportID, ReportType) Then
                            Me.Tag = "C"
                            Dim rtemp As String
                            rtemp = Mid(strResolvedSQL, InStr(strResolvedSQL, "from", CompareMethod.Binary))
                            If _reportTypeKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                                If CurrentReportID = "BRUserReportItem18" Or CurrentReportID = "BRGroupReportItem8" Or CurrentReportID = "BRGroupReportItem6" Or CurrentReportID = "BRGroupReportItem5" Or CurrentReportID = "BRorganizationalUnitReportItem6" Or CurrentReportID = "BRorganizationalUnitReportItem5" Then
                                    If Not String.IsNullOrEmpty(_selectedFields) Then
                                        strResolvedSQL = "Select " & GetFieldsWithTableAliasName(_selectedFields, _sortExpression) & Space(1) & rtemp
                                    End If
                                    If GetCustomViewSelectedFields(CurrentReportID, ReportType, strFields) Then
                                        strResolvedSQL = "Select " & GetFieldsWithTableAliasName(strFields, _sortExpression) & Space(1) & rtemp
                                    End If
                                Else
                                    If Not String.IsNullOrEmpty(_selectedFields) Then
                                        strResolvedSQL = "Select " & _selectedFields & Space(1) & rtemp
                                    End If
                                End If
                            Else
                                ' Other report kinds use only the stored custom-view fields; if
                                ' none are returned, the filter's own SELECT list stays.
                                If GetCustomViewSelectedFields(CurrentReportID, ReportType, strFields) Then
                                    strResolvedSQL = "Select " & strFields & Space(1) & rtemp
                                End If
                            End If
                        Else
                            ' A report that is not customized clears Tag, so a "C" left by an
                            ' earlier filter does not persist.
                            Me.Tag = String.Empty
                        End If
                    End If
                    ' The grid is filled with the resolved SQL, not the "AND 1=2" test query.
                    ' Permission reports load only when _permissionsData exists.
                    If _reportTypeKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                        FillDGridEx(grdReportData, strResolvedSQL, _builtinFilterPath, SelectedTab, DataGridViewColumnSortMode.Automatic, False)
                    Else
                        If Not IsNothing(_permissionsData) Then
                            LoadPermissionsReportData(CurrentReportID, grdReportData, _permissionsData, strResolvedSQL, DataGridViewColumnSortMode.Automatic)
                        End If
                    End If

                    SetDataAvailable()
                    InvalidateMDIToolBar(False)
                    InvalidateToolBar(False)

                    strSelectedFilterName = cboAdvancedFilters.Text

                    ' Records the chosen filter name for this report key and clears any quick
                    ' filter condition, so only the advanced filter shows as active.
                    If TryGetSavedFilter(_savedFilters, strReportRegKey, objSavedFilter) = True Then
                        objSavedFilter.SavedFilterName = strSelectedFilterName
                        objSavedFilter.QuickFilterCondition = String.Empty
                    Else
                        objSavedFilter = New ReportFilter
                        objSavedFilter.ReportIdentifier = strReportRegKey
                        objSavedFilter.SavedFilterName = strSelectedFilterName
                        AddReportIfMissing(_savedFilters, objSavedFilter)
                    End If
                    ' ReportViewerSQLQuery keeps the applied query for the report viewer.
                    ReportViewerSQLQuery = strResolvedSQL
                Else
                    MsgBox("An error occurred while applying the filter " & Quotes(cboAdvancedFilters.Text) & ". The filter is invalid and has not been applied. This is likely to happen if the custom report has been edited and the fields in the filter do not match with the custom report.", MsgBoxStyle.Exclamation, "EVRENO")
                End If
            End If
        Else
            ' A non-zero ItemData entry clears the stored filter name and reloads the report
            ' through CollectData(False).
            strSelectedFilterName = String.Empty
            If TryGetSavedFilter(_savedFilters, strReportRegKey, objSavedFilter) = True Then
                objSavedFilter.SavedFilterName = strSelectedFilterName
            End If
            CollectData(False)
        End If
        ' The status is refreshed only when a filter record was found or created on one of the
        ' paths above.
        If Not objSavedFilter Is Nothing Then
            UpdateFilterStatus(objSavedFilter)
            objSavedFilter = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Validates the field, operator and value, then builds a criteria string through
    ''' _filterBuilder and ANDs it into ReportSQLQuery. It then refills the grid and keeps the query
    ''' in _lastReportQuery. Nothing happens when cboField is empty.
    ''' </summary>
    Private Sub cmdApplyQuickFilter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApplyQuickFilter.Click

        Dim strFilterCriteria As String
        Dim objSavedFilter As ReportFilter = Nothing
        grdReportData.Focus()
        If cboField.Items.Count > 0 Then
            ' ItemData -1 marks a placeholder entry that is not a real field or operator.
            If VB6.GetItemData(cboField, cboField.SelectedIndex) = -1 Then
                MsgBox("Select a field.", MsgBoxStyle.Exclamation, "EVRENO")
                Exit Sub
            End If

            If cboOperator.Items.Count = 0 Or VB6.GetItemData(cboOperator, cboOperator.SelectedIndex) = -1 Then
                MsgBox("Select an operator.", MsgBoxStyle.Exclamation, "EVRENO")
                Exit Sub
            End If

            If Len(Trim(txtValue.Text)) <> 0 Then
                ' Fields with ItemData 7 require a value that IsDate accepts; an empty value skips
                ' this check.
                If VB6.GetItemData(cboField, cboField.SelectedIndex) = 7 Then
                    If IsDate(Trim(txtValue.Text)) = False Then
                        MsgBox("The specified date is invalid.", MsgBoxStyle.Exclamation, "EVRENO")
                        Exit Sub
                    End If
                End If
            End If
            ' Selecting index 0 resets the advanced filter choice. It does not apply a filter,
            ' because the advanced handler runs only on its button click.
            If cboAdvancedFilters.Items.Count > 0 Then
                cboAdvancedFilters.SelectedIndex = 0
            End If

            ' Fields with ItemData 0 pass the field combo itself to GetFilterCriteria; other
            ' fields pass Nothing.
            If VB6.GetItemData(cboField, cboField.SelectedIndex) <> 0 Then

                strFilterCriteria = _filterBuilder.GetFilterCriteria(cboField.Text, CShort(VB6.GetItemData(cboField, cboField.SelectedIndex)), cboOperator.Text, Trim(txtValue.Text), Nothing)
            Else
                strFilterCriteria = _filterBuilder.GetFilterCriteria(cboField.Text, CShort(VB6.GetItemData(cboField, cboField.SelectedIndex)), cboOperator.Text, Trim(txtValue.Text), cboField)
            End If

            Dim strSelectedDomain As String
            Dim strReportRegKey As String
            strSelectedDomain = GetSelectedDomainName()
            ' Unlike the advanced path's "\builtin\" key with the report ID, this key uses
            ' "\custom\" and SelectedTab, e.g. "HOST-\custom\-" followed by the tab.
            strReportRegKey = gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, _connectionDomain) & "-" & "\custom\" & "-" & SelectedTab
            If TryGetSavedFilter(_savedFilters, strReportRegKey, objSavedFilter) = True Then
                objSavedFilter.SavedFilterName = String.Empty
                objSavedFilter.QuickFilterFieldName = cboField.Text
                objSavedFilter.QuickFilterOperator = cboOperator.Text
                objSavedFilter.QuickFilterCondition = Trim(txtValue.Text)
            Else
                ' With no existing record and an empty value, no record is created, so clearing a
                ' filter adds no entry.
                If Not String.IsNullOrEmpty(Trim(txtValue.Text)) Then
                    objSavedFilter = New ReportFilter
                    objSavedFilter.ReportIdentifier = strReportRegKey
                    objSavedFilter.QuickFilterFieldName = cboField.Text
                    objSavedFilter.QuickFilterOperator = cboOperator.Text
                    objSavedFilter.QuickFilterCondition = Trim(txtValue.Text)
                    AddReportIfMissing(_savedFilters, objSavedFilter)
                End If
            End If
            If Not objSavedFilter Is Nothing Then
                UpdateFilterStatus(objSavedFilter)
            End If

            Dim strReportHostName As String
            strReportHostName = gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, _connectionDomain)
            Dim strSQL As String
            strSQL = ReportSQLQuery
            ' Empty criteria leave ReportSQLQuery unchanged, so the grid reloads unfiltered.
            If Len(strFilterCriteria) > 0 Then
                If Me.BuiltinReportType = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                    If CurrentReportID = "BRUserReportItem18" Or CurrentReportID = "BRGroupReportItem8" Or CurrentReportID = "BRGroupReportItem6" Or CurrentReportID = "BRGroupReportItem5" Or CurrentReportID = "BRorganizationalUnitReportItem6" Or CurrentReportID = "BRorganizationalUnitReportItem5" Then
                        ' For the six joined-table reports, the criteria columns are prefixed with
                        ' the ReportTableName alias before insertion.
                        strFilterCriteria = GetSQLConditionsWithTableAliasName(strFilterCriteria, CStr(ReportTableName))
                    End If
                    ' The insert point is one before the case-sensitive "ORDER BY", i.e. the space
                    ' before it. Example: "...WHERE A=1 ORDER BY B" with "X='y'" becomes "...WHERE
                    ' A=1 And (X='y') ORDER BY B". Appending " And" assumes the query already has
                    ' a WHERE.
                    If strSQL.Contains("ORDER BY") Then
                        strSQL = strSQL.Insert((strSQL.IndexOf("ORDER BY") - 1), (" And " & "(" & strFilterCriteria & ")"))
                    Else
                        strSQL = strSQL & (" And " & "(" & strFilterCriteria & ")")
                    End If
                Else
                    If strSQL.Contains("ORDER BY") Then
                        strSQL = strSQL.Insert((strSQL.IndexOf("ORDER BY") - 1), (" And " & "(" & strFilterCriteria & ")"))
                    Else
                        strSQL = strSQL & (" And " & "(" & strFilterCriteria & ")")
                    End If
                End If
            End If
            SetGridPropertiesForTabType(ReportTypeEnum.ReportTypeObjectBasedBuiltinReport, grdReportData)
            If _reportTypeKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                FillDGridEx(grdReportData, strSQL, _builtinFilterPath, SelectedTab, DataGridViewColumnSortMode.Automatic, False)
            Else
                If Not IsNothing(_permissionsData) Then
                    LoadPermissionsReportData(CurrentReportID, grdReportData, _permissionsData, strSQL, DataGridViewColumnSortMode.Automatic)
                End If
            End If
            SetDataAvailable()
            InvalidateMDIToolBar(False)
            InvalidateToolBar(False)

            ' Unlike the advanced path, which sets ReportViewerSQLQuery, the quick filter stores
            ' its query in _lastReportQuery.
            _lastReportQuery = strSQL
        End If
        objSavedFilter = Nothing
        cmdApplyQuickFilter.Focus()
    End Sub
    ''' <summary>
    ''' Reloads the operators allowed for the field's ItemData type and selects the first, so the
    ''' operator always matches the current field.
    ''' </summary>
    Private Sub cboField_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboField.SelectedIndexChanged

        If cboField.SelectedIndex >= 0 Then
            _filterBuilder.LoadFilterOperatorsToCombo(cboOperator, CShort(VB6.GetItemData(cboField, cboField.SelectedIndex)))
            If cboOperator.Items.Count > 0 Then
                cboOperator.SelectedIndex = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs only when a value is present. It empties the value and re-runs the quick filter, which
    ''' rebuilds the grid from ReportSQLQuery and updates any existing quick filter record.
    ''' </summary>
    Private Sub lblClearFilter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClearQuickFilter.Click
        If Len(Trim(txtValue.Text)) <> 0 Then
            txtValue.Text = String.Empty
            cmdApplyQuickFilter_Click(cmdApplyQuickFilter, New System.EventArgs())
        End If
    End Sub


    ''' <summary>
    ''' Enter (13) applies the quick filter. Focus moves to the grid first, as the button handler
    ''' does, and then returns to the text box for further typing.
    ''' </summary>
    Private Sub txtValue_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtValue.KeyPress
        Dim KeyAscii As Integer = AscW(eventArgs.KeyChar)
        If KeyAscii = 13 Then
            grdReportData.Focus()
            cmdApplyQuickFilter_Click(cmdApplyQuickFilter, New System.EventArgs())
            txtValue.Focus()
        End If
        eventArgs.KeyChar = ChrW(KeyAscii)
        ' A character code of 0 is marked handled so it is not passed on to the text box.
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Enter in the find box runs the same search as the Find button, then returns focus to the
    ''' box.
    ''' </summary>
    Private Sub Find_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles tbrFindValue.KeyPress
        Dim KeyAscii As Integer = AscW(eventArgs.KeyChar)
        If KeyAscii = 13 Then
            grdReportData.Focus()
            FindCmd_Click(FindData, New System.EventArgs())
            tbrFindValue.Focus()
        End If
        eventArgs.KeyChar = ChrW(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Grid backgrounds are reset before searching, so earlier highlights disappear. Empty search
    ''' text only clears them, and an empty grid skips the search.
    ''' </summary>
    Private Sub FindCmd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FindData.Click
        Dim objTableView As DataGridView

        grdReportData.Focus()
        objTableView = grdReportData
        With objTableView
            .DefaultCellStyle.BackColor = CELL_DEFAULT_BACK_COLOR
            ClearGridDefaultBackColor(objTableView, CELL_DEFAULT_BACK_COLOR)
            If Len(Trim(tbrFindValue.Text)) = 0 Then
            Else
                If .RowCount >= 1 Then
                    Dim strFindText As String = Trim(tbrFindValue.Text)
                    Dim objSearcher As ReportSearcher = New ReportSearcher()
                    objSearcher.FindDataInReport(objTableView, strFindText)
                    objSearcher = Nothing
                End If
            End If
        End With
    End Sub


    ''' <summary>
    ''' Recreates a temporary database file holding a tblPermissions table and copies each grid row
    ''' into it with the form's domain and host names, for the report viewer to print. It returns
    ''' False when file creation, connection or recordset opening fails, or when an exception
    ''' reaches the Catch.
    ''' </summary>
    Public Function SavePermissionDataInMDBForReportViwer(ByVal objGrid As DataGridView) As Boolean
        Dim intRow As Integer
        Dim intColumn As Integer
        Dim Connection As Object = Nothing
        Dim rs As Object = Nothing
        Const cnFileName As String = "TempPermissionForPrint.ark"
        Dim strFileName As String
        strFileName = CurrentPath(cnFileName)
        SavePermissionDataInMDBForReportViwer = False
        Try
            ' Dir returns an empty string when the file is missing, so a non-zero length means an
            ' old file exists and is deleted first.
            If Len(Dir(strFileName, FileAttribute.Normal)) Then
                Kill(strFileName)
            End If
            Dim Datafile As Object
            Dim strsql As String
            Dim strColName As String

            strColName = BuildColumnList(objGrid, True)
            ' Grid column i is written to the i-th name from BuildColumnList. The names must
            ' therefore match tblPermissions columns in number and order.
            Datafile = strColName.Split(","c)

            strsql = "Create table [tblPermissions] ([DomainName] Text(25), [HostName] Text(255),[Object Name] Text(255),  [Object Type] Text(255),[Fully qualified domain name of object] Text(255), [Owner] Text(255),[Name] Text(255), [Type] Text(25), [Permissions] Text(255), [Inherited] Text(6), [Apply To] Text(50))"

            If CreateMDB(strFileName) = True Then
                If OpenConnection(Connection, strFileName) = True Then

                    Connection.execute(strsql, , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)

                    ' "WHERE 1=2" opens an empty recordset with optimistic locking, used only to
                    ' add new rows.
                    If OpenRecordSet(rs, "SELECT * FROM [tblPermissions] WHERE 1=2", Connection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) = True Then
                        For intRow = 0 To objGrid.RowCount() - 1
                            Err.Clear()
                            rs.AddNew()
                            rs("DomainName") = _domainName
                            rs("HostName") = _hostName
                            For intColumn = 0 To objGrid.ColumnCount - 1
                                rs(Trim(Datafile(intColumn))) = objGrid.Rows(intRow).Cells(intColumn).Value.ToString()
                            Next intColumn
                            rs.Update()
                            If Err.Number <> 0 Then
                                SavePermissionDataInMDBForReportViwer = False
                                WriteToLog(Err.Number, Err.Description, "frmInsightReports", "SaveInsightDataInMDBForReportViwer", "")
                                Exit For
                            End If
                        Next
                        SavePermissionDataInMDBForReportViwer = True
                    End If
                End If
            End If
        Catch
            WriteToLog(Err.Number, Err.Description, "frmInsightReports", "SavePermissionDataInMDBForReportViwer", "")
            SavePermissionDataInMDBForReportViwer = False
        Finally
            ' Finally closes the connection and recordset on every path, including early failures
            ' where they were never opened.
            CloseConnection(Connection)
            CloseRecordset(rs, True)
        End Try

    End Function
#Region "GridPainting-MergerCell"

    ''' <summary>
    ''' Has no Handles clause, so it runs only if attached at run time; it passes each painted cell
    ''' to MergeDataGridColumn for the selected tab.
    ''' </summary>
    Private Sub mshPermissions_CellPainting(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellPaintingEventArgs)
        MergeDataGridColumn(grdReportData, eventArgs, SelectedTab)

    End Sub


#End Region
#Region "=========================Right click Code ================================="

    ''' <summary>
    ''' Only the right button opens the grid context menu, at the mouse coordinates from the event.
    ''' </summary>
    Private Sub cmnuFilterReport_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs)

        If eventArgs.Button = System.Windows.Forms.MouseButtons.Right Then
            Me.ShowGridContextMenu(enumSourceControl.SourceControlGrid, Nothing, eventArgs.X, eventArgs.Y)
        End If

    End Sub
#End Region


End Class
End Namespace
