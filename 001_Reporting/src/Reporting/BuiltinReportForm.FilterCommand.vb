' Handles the new, edit and delete filter menu commands on the built-in report form by making two
' passes over the clicked item's name. The first pass decides whether the command may go ahead.
' For new and edit, that requires an existing filter definition file: the built-in filter path for
' object reports, otherwise the first permissions entry. When the command may go ahead, a
' ReportSettings object is filled from a late-bound report object with the default query, its
' WHERE clause, the field lists, the domain, the host and the table. The second pass either opens
' the filter editor or deletes the saved filter, then reloads the filter combo box and reapplies
' the selection.
#Region "Imports Directives"
Imports Microsoft.VisualBasic.Compatibility
#End Region

Namespace Reporting
Partial Friend Class BuiltinReportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Item object handed to the report object as BuiltinReportItemObject when the form shows an
    ''' object report; the security branch passes _securityReportItem instead.
    ''' </summary>
    Private _builtinReportItem As Object

#Region "Menu Event Handler"
    ''' <summary>
    ''' One handler serves three menu items, and the item's Name, not its text, picks the branch, so
    ''' renaming a menu item in the designer makes it fall through both Select blocks.
    ''' </summary>
    Private Sub HandleFilterCommand(sender As Object, e As EventArgs) Handles newfilter.Click, editfilter.Click, deletefilter.Click
        Dim filterSettings As ReportSettings = Nothing
        Dim canProceed As Boolean = False
        Dim domainName As String
        Dim filterKey As String
        Dim hostName As String
        Dim filterCategory As SavedFilterManager.FilterCategory
        Dim reportId As String
        Dim report As Object
        Dim allFields As Object
        Dim progIdClassName As String
        Dim sqlText As String = ""
        Dim tableName As String
        Dim savedFilter As ReportFilter = Nothing

        ' The DirectCast throws if the handler is wired to a sender that is not a ToolStripItem.
        Dim menuItem As ToolStripItem = DirectCast(sender, ToolStripItem)
        Select Case menuItem.Name
            ' Delete only needs a selected entry whose item data is 0; whether the filter may
            ' really be deleted is decided later from its saved category.
            Case "deletefilter"
                If cboAdvancedFilters.Items.Count > 0 Then
                    If Compatibility.VB6.GetItemData(cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then
                        canProceed = True
                    End If
                End If
                Exit Select

            Case "editfilter"
                ' Edit chooses the file the same way as new; an empty path or a missing file
                ' leaves canProceed False without any message.
                Dim filterFilePath As String = String.Empty
                If (cboAdvancedFilters.Items.Count > 0) Then
                    If Compatibility.VB6.GetItemData(cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then
                        If _reportTypeKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                            filterFilePath = _builtinFilterPath
                        Else
                            If Not IsNothing(_permissionsData) Then
                                filterFilePath = _permissionsData(0)
                            End If
                        End If

                        If Len(Trim(filterFilePath)) <> 0 Then
                            ' Dir returns the matching file name, or an empty string when nothing
                            ' matches; the attribute mask lets read-only, hidden and system files
                            ' count as present.
                            If Len(Dir(filterFilePath, FileAttribute.Normal Or FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) <> 0 Then
                                ' The saved filter is checked against the current report type,
                                ' table, domain, connection and report ID; a filter that no longer
                                ' matches is reported, and editing stops here.
                                If ReportFunctions.IsSavedFilterValid(cboAdvancedFilters.Text, _reportType, filterFilePath, ReportTableName, GetSelectedDomainName, CurrentConnectionObjectID, CurrentReportID) Then
                                    canProceed = True
                                Else
                                    Dim message As String = "The filter " + ReportFunctions.Quotes(cboAdvancedFilters.Text) + " is no longer valid for this report. The filter cannot be edited. Delete this filter and create a new filter."
                                    MsgBox(message, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "EVRENO")
                                End If
                            End If
                        End If
                    End If
                End If
                Exit Select

            Case "newfilter"

                ' New needs no combo box selection, only an existing filter file.
                If _reportTypeKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                    If Len(Trim(_builtinFilterPath)) <> 0 Then
                        If Len(Dir(_builtinFilterPath, FileAttribute.Normal Or FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) <> 0 Then
                            canProceed = True
                        End If
                    End If
                Else
                    If Not IsNothing(_permissionsData) Then
                        If Len(Trim(_permissionsData(0))) <> 0 Then
                            If Len(Dir(_permissionsData(0), FileAttribute.Normal Or FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) <> 0 Then
                                canProceed = True
                            End If
                        End If
                    End If
                End If
                Exit Select
        End Select

        ' The wait cursor covers building the settings, which calls into the report object; each
        ' dialog branch restores the default cursor before ShowDialog.
        Cursor.Current = Cursors.WaitCursor
        ' When canProceed is False, filterSettings stays Nothing and no report object is created.
        If canProceed Then
            filterSettings = New ReportSettings()
            domainName = GetSelectedDomainName
            ' The host is the domain controller name that the connection manager reports for
            ' _connectionDomain.
            hostName = ReportConstants.gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, _connectionDomain)
            reportId = CurrentReportID
            filterSettings.DomainName = domainName
            filterSettings.HostName = hostName
            filterSettings.ReportID = reportId
            filterSettings.ReportType = _reportType

            progIdClassName = ReportProgIDClassName
            ' report is declared As Object, so its members are bound at run time; the two classes
            ' are called with different Query, Fields and GetAllFields argument lists, hence the
            ' repeated kind checks below.
            If _reportTypeKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                report = New EVRENOManager60.BuiltinReport()
            Else
                report = New EVRENOManager60.BuiltinSecurityReports()
            End If

            ' Both paths are the application's current folder, which is what CurrentPath returns
            ' for an empty name.
            report.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
            report.AppInstallFolderPath = EVRENOManager60.Support.Common.CurrentPath("")
            report.HostName = hostName
            report.TargetHostName = hostName
            report.DomainName = domainName
            ' Object reports read the query, fields and all-fields lists using the data file path
            ' from CurrentPath and the AD class name; security reports pass only the report ID and
            ' use the first security database name.
            If _reportTypeKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                report.BuiltinReportItemObject = _builtinReportItem
                filterSettings.ReportDatabaseName = ReportDBName
                sqlText = report.Query(reportId, CurrentADObjectClassName, EVRENOManager60.Support.Common.CurrentPath("ARKADBRRpt.ark"))
            Else
                report.BuiltinSecurityReportItemObject = _securityReportItem
                filterSettings.ReportDatabaseName = SecurityReportDBName(0)
                sqlText = report.Query(reportId)
            End If

            ' The full query is stored as the default before sqlText is reused for the WHERE
            ' clause.
            filterSettings.DefaultSQLQuery = sqlText

            ' For these six report IDs, the WHERE clause is built from the freshly read domain and
            ' host instead of being cut from the query: [DomainName] and [HostName] are each
            ' compared with the value wrapped by ReportFunctions.Quotes and joined with And.
            If CurrentReportID = "BRUserReportItem18" Or CurrentReportID = "BRGroupReportItem8" Or CurrentReportID = "BRGroupReportItem6" Or CurrentReportID = "BRGroupReportItem5" Or CurrentReportID = "BRorganizationalUnitReportItem6" Or CurrentReportID = "BRorganizationalUnitReportItem5" Then
                hostName = ReportConstants.gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, _connectionDomain)
                domainName = GetSelectedDomainName
                sqlText = "WHERE " & "[DomainName]=" & ReportFunctions.Quotes(domainName) & " And " & "[HostName]=" & ReportFunctions.Quotes(hostName)
                filterSettings.SQLWhereClause = sqlText
            Else
                ' Keeps everything from the first "WHERE", matched without regard to case, to the
                ' end; for "SELECT a FROM t where x=1 ORDER BY a" the clause becomes "where x=1
                ' ORDER BY a".
                sqlText = sqlText.Substring(sqlText.IndexOf("WHERE", StringComparison.OrdinalIgnoreCase))
                filterSettings.SQLWhereClause = sqlText
            End If

            If _reportTypeKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                sqlText = report.Fields(reportId, EVRENOManager60.Support.Common.CurrentPath("ARKADBRRpt.ark"))
            Else
                sqlText = report.Fields(reportId)
            End If
            ' sqlText is reused a third time, now for the comma-separated field list.
            filterSettings.CommaSeparatedFieldsList = sqlText

            tableName = ReportTableName
            filterSettings.ReportTableName = tableName
            If _reportTypeKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                allFields = report.GetAllFields(reportId, EVRENOManager60.Support.Common.CurrentPath("ARKADBRRpt.ark"))
            Else
                allFields = report.GetAllFields(reportId)
            End If
            filterSettings.FieldsList = allFields

            ' Releases the late-bound report object once every value it supplied has been copied
            ' into filterSettings.
            report = Nothing
        End If

        Select Case menuItem.Name
            Case "newfilter"
                If canProceed Then
                    ' A filter created here is always typed as a user-defined built-in report
                    ' filter.
                    filterSettings.Mode = SavedFilterManager.FilterEditMode.SavedFilterModeNew
                    filterSettings.FilterType = SavedFilterManager.FilterCategory.FilterTypeUserDefinedBuiltInReportFilter

                    Cursor.Current = Cursors.Default
                    Dim editor As New FilterEditorForm()
                    editor.gAdvFilterInfo = filterSettings
                    editor.ShowDialog()

                    ' Nothing is refreshed unless IsDirty is set once the modal editor has closed.
                    If filterSettings.IsDirty Then
                        ' The name comparison ignores case; a filter saved under the volatile name
                        ' is neither listed nor selected, but the selection handler below still
                        ' runs for it.
                        If LCase(filterSettings.FilterName) <> LCase("__@EVRENOVolatileFilter@__") Then
                            LoadSavedFilters(cboAdvancedFilters)
                            cboAdvancedFilters.Text = filterSettings.FilterName
                        End If

                        ' The selection handler is called directly with the apply button as
                        ' sender, so the filter takes effect without the user reselecting it.
                        cboAdvancedFilters_SelectedIndexChanged(cmdApplyAdvFilter, New System.EventArgs())
                        UpdateAdvFilterControls(True)
                    End If

                End If
                Exit Select

            Case "editfilter"

                If canProceed Then
                    If (cboAdvancedFilters.Items.Count > 0) Then
                        If Compatibility.VB6.GetItemData(cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then
                            filterSettings.FilterName = cboAdvancedFilters.Text
                            filterSettings.Mode = SavedFilterManager.FilterEditMode.SavedFilterModeEdit

                            Dim filterManager As New SavedFilterManager()
                            filterManager.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, EVRENOManager60.Support.Common.CurrentPath(""))

                            ' GetSavedFilterType sets filterCategory for this name, report ID and
                            ' report type; FilterTypeUnknown is treated as filter not found.
                            filterManager.GetSavedFilterType(cboAdvancedFilters.Text, filterSettings.ReportID, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, _reportType, filterCategory)
                            ' An edited filter keeps its stored category, whereas a new one is
                            ' always user-defined.
                            If filterCategory <> SavedFilterManager.FilterCategory.FilterTypeUnknown Then
                                filterSettings.FilterType = filterCategory

                                filterManager = Nothing
                                Cursor.Current = Cursors.Default

                                Dim editor As New FilterEditorForm()
                                editor.gAdvFilterInfo = filterSettings
                                editor.ShowDialog()

                                If filterSettings.IsDirty Then

                                    ' The list is reloaded only if the filter's name changed,
                                    ' compared case-insensitively; the selection is reapplied in
                                    ' either case.
                                    If LCase(cboAdvancedFilters.Text) <> LCase(filterSettings.FilterName) Then
                                        LoadSavedFilters(cboAdvancedFilters)
                                        cboAdvancedFilters.Text = filterSettings.FilterName
                                    End If

                                    cboAdvancedFilters_SelectedIndexChanged(cmdApplyAdvFilter, New System.EventArgs())
                                End If
                            Else
                                MsgBox("Unable to find the filter " + ReportFunctions.Quotes(cboAdvancedFilters.Text) + ".", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "EVRENO")
                            End If

                        Else
                            MsgBox("Select a filter to edit.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "EVRENO")
                        End If
                    End If
                End If
                Exit Select

            Case "deletefilter"

                ' Delete opens no editor, so the cursor is reset right away.
                Cursor.Current = Cursors.Default
                Dim filterManager As SavedFilterManager
                If cboAdvancedFilters.Items.Count > 0 AndAlso (Compatibility.VB6.GetItemData(cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0) Then
                    filterManager = New SavedFilterManager()
                    filterManager.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, EVRENOManager60.Support.Common.CurrentPath(""))

                    filterManager.GetSavedFilterType(cboAdvancedFilters.Text, filterSettings.ReportID, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, _reportType, filterCategory)
                    ' The category decides the outcome: user-defined built-in report filters may
                    ' be deleted after a Yes answer, app-defined filters get an information
                    ' message, unknown ones get a not-found message, and any other category does
                    ' nothing.
                    If filterCategory = SavedFilterManager.FilterCategory.FilterTypeUserDefinedBuiltInReportFilter Then
                        If MsgBox("Do you want to delete the filter " + ReportFunctions.Quotes(cboAdvancedFilters.Text) + "?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then

                            filterManager.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, EVRENOManager60.Support.Common.CurrentPath(""))
                            ' The list is reloaded only when DeleteFilter reports success, but the
                            ' status and data refresh below run either way.
                            If filterManager.DeleteFilter(cboAdvancedFilters.Text, CurrentReportID, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, _reportType) Then
                                LoadSavedFilters(cboAdvancedFilters)
                            End If

                            domainName = GetSelectedDomainName
                            ' The key joins the domain controller name, "-\builtin\-" and the
                            ' report ID; for controller "dc1" and report "R7" it is
                            ' "dc1-\builtin\-R7". A matching entry has its SavedFilterName cleared
                            ' and is passed to UpdateFilterStatus.
                            filterKey = ReportConstants.gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, _connectionDomain) & "-" & "\builtin\" & "-" & CurrentReportID
                            If TryGetSavedFilter(_savedFilters, filterKey, savedFilter) Then
                                savedFilter.SavedFilterName = String.Empty
                                UpdateFilterStatus(savedFilter)
                            End If

                            ' Refreshes the filter controls and collects the report data again,
                            ' passing False.
                            UpdateAdvFilterControls(True)
                            CollectData(False)
                        End If
                    ElseIf filterCategory = SavedFilterManager.FilterCategory.FilterTypeAppDefinedCustomReportFilter Then
                        MsgBox(ReportFunctions.Quotes(cboAdvancedFilters.Text) + " is a built-in filter. A built-in filter cannot be deleted.", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, "EVRENO")
                    ElseIf filterCategory = SavedFilterManager.FilterCategory.FilterTypeUnknown Then
                        MsgBox("Unable to find the filter " + ReportFunctions.Quotes(cboAdvancedFilters.Text) + ".", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "EVRENO")
                    End If

                Else
                    MsgBox("Select a filter to delete.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "EVRENO")
                End If
                filterManager = Nothing
                Exit Select
        End Select

        ' Restores the cursor for paths that never reached a dialog branch, such as a new or edit
        ' command that could not go ahead.
        Cursor.Current = Cursors.Default
        filterSettings = Nothing
        report = Nothing
    End Sub
#End Region

End Class
End Namespace
