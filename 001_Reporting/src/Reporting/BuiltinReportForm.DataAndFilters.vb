' Drives a built-in report window: it rebuilds the report data, reloads the saved advanced filters
' and reapplies any filter stored for the report. CollectData first disables the toolbar and
' filter controls and covers the grid with the description panel. It then asks ReportFunctions to
' prepare an object or a security report, and fills the quick-filter field list from the grid's
' column headers. Next it looks up a stored ReportFilter under a key built from the domain
' controller name and report ID, and clears whatever part of it fails validation. ShowReportInfo
' and ApplyStoredFilter then update the status labels and replay what is left. Stored filters live
' in a Collection keyed by lowercased text, and lookups detect a missing key by suppressing the
' error the Collection raises.
Imports EVRENOManager60.Support.Common
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace Reporting
Partial Friend Class BuiltinReportForm
    Inherits System.Windows.Forms.Form

#Region "DECLARATIONS"

    'Built-In Report variables

    Public WithEvents tabReportTabs1 As System.Windows.Forms.TabControl
    Public WithEvents cmdApplyQuickFilter As System.Windows.Forms.Button
    Public WithEvents cmdApplyAdvFilter As System.Windows.Forms.Button
    Public WithEvents cmdClearQuickFilter As System.Windows.Forms.Button
    Public WithEvents fraReportInfoDisplayPanel As System.Windows.Forms.Panel
    Public WithEvents lblReportTimeStamp As System.Windows.Forms.Label
    Public WithEvents lblReportStatus As System.Windows.Forms.Label
    Public WithEvents lblReportFilterStatus As System.Windows.Forms.Label
    Public WithEvents fraTools As System.Windows.Forms.Panel
    Public WithEvents tbrReport As System.Windows.Forms.ToolStrip
    Public WithEvents refreshdata As System.Windows.Forms.ToolStripButton
    Public WithEvents export As System.Windows.Forms.ToolStripButton
    Public WithEvents preview As System.Windows.Forms.ToolStripButton
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Public WithEvents FraDescription As System.Windows.Forms.Panel
    Public WithEvents deletefilter As System.Windows.Forms.ToolStripButton
    Public WithEvents editfilter As System.Windows.Forms.ToolStripButton
    Public WithEvents cboAdvancedFilters As System.Windows.Forms.ComboBox
    Public WithEvents tbrAdvFilter As System.Windows.Forms.ToolStrip
    Public WithEvents newfilter As System.Windows.Forms.ToolStripButton
    Public WithEvents fraFilter As System.Windows.Forms.Panel
    Public WithEvents cboField As System.Windows.Forms.ComboBox
    Public WithEvents cboOperator As System.Windows.Forms.ComboBox
    Public WithEvents txtValue As System.Windows.Forms.TextBox
    Public WithEvents FraBack As System.Windows.Forms.Panel
    ''' <summary>
    ''' The grid's row count is the main input to the enable state of the toolbar buttons and the
    ''' quick-filter controls, and its column headers become the quick-filter field list.
    ''' </summary>
    Public WithEvents grdReportData As System.Windows.Forms.DataGridView
    Public WithEvents customize As System.Windows.Forms.ToolStripButton
    Public WithEvents email As System.Windows.Forms.ToolStripButton

#End Region

#Region "PRIVATE FUNCTION"

    ''' <summary>
    ''' Refreshes the report in a fixed order: hide the grid, disable the controls, prepare the
    ''' data, reload the filter lists, re-enable the controls, then restore and validate the stored
    ''' filter for this report. blnRefreshData is passed through to the prepare call unchanged. If
    ''' CurrentHostName is blank, nothing is prepared; only the cursor is reset, and no message
    ''' appears because both filter strings are still empty.
    ''' </summary>
    Public Sub CollectData(ByVal blnRefreshData As Boolean)
        Dim blnIsQuickFilterValid As Boolean
        Dim blnIsSavedFilterValid As Boolean
        Dim blnCheckSavedFilter As Boolean
        Dim blnIsNewFilterValid As Boolean
        Dim iPosField As Short
        Dim iPosOperator As Short
        Dim objCustRep As Object
        Dim objReportInfo As ReportFilter = Nothing
        Dim objSavedFilters As Object
        Dim strFilterList As String
        Dim strFilter As String
        Dim strCustomReportClass As String
        Dim strQuickFilterDesc As String
        Dim strNewFilterName As String
        Dim strSavedFilterName As String = String.Empty
        Dim strKey As String
        Dim strTempFilterName As String
        Dim strCorrectDomainName As String
        strQuickFilterDesc = String.Empty
        objCustRep = Nothing
        objSavedFilters = Nothing

        Try
            If Not String.IsNullOrEmpty(Trim(CurrentHostName)) Then

                SetCaption()
                ResizeBuiltinReportWindow(False)
                'Show the description label form and hide the report panel, so that 
                'data in grid is not visible or editable as report is getting refreshed.
                Me.lblDescription.Text = String.Empty
                ' Bringing the description panel to the front hides the grid, so stale rows cannot
                ' be seen or edited while the data is rebuilt.
                FraDescription.BringToFront()
                FraDescription.Refresh()
                fraReportInfoDisplayPanel.Visible = False
                fraReportInfoDisplayPanel.Refresh()

                Me.Refresh()

                'Refresh the caption and button enabled status before starting actual refresh
                InvalidateMDIToolBar(True)
                ' Passing True disables every report toolbar button, whatever the row count or
                ' node selection.
                InvalidateToolBar(True)

                ' Passing False disables the quick and advanced filter controls however many rows
                ' the grid holds, so no filter can be started halfway through the refresh.
                UpdateQuickFilterControls(False)
                UpdateAdvFilterControls(False)

                ' The display name is copied to a local variable, passed to the call and written
                ' back afterwards, so any change the call makes to its argument reaches the
                ' property.
                strTempFilterName = CurrentADObjectDisplayName
                strKey = ReportFunctions.GetProgIDClassNameForTab(strTempFilterName)
                CurrentADObjectDisplayName = strTempFilterName
                strCustomReportClass = strKey
                strFilter = CurrentFilterName

                'Show the description label form and hide the report panel, so that data in grid is not visible or
                'editable as report is getting refreshed.
                lblDescription.Text = String.Empty
                FraDescription.BringToFront()
                FraDescription.Refresh()

                blnIsNewFilterValid = True
                ' Object reports and security reports use different prepare routines; only the
                ' object path passes and writes back the AD class name.
                If _reportTypeKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                    strTempFilterName = CurrentReportName
                    strKey = CurrentADObjectClassName
                    ReportFunctions.PrepareBuiltinObjectReport(strTempFilterName,
                                             strKey,
                                             Me,
                                             blnRefreshData,
                                             blnIsNewFilterValid,
                                             BuiltinReportItemObject)
                    CurrentADObjectClassName = strKey
                Else
                    strTempFilterName = CurrentReportName
                    ReportFunctions.PrepareBuiltinSecurityReport(strTempFilterName,
                                           Me,
                                           blnRefreshData,
                                           blnIsNewFilterValid,
                                           BuiltinSecurityReportItemObject)
                End If

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                ' The quick-filter lists are emptied here; below, the field list is refilled only
                ' when the refreshed grid has rows.
                cboField.Items.Clear()
                cboOperator.Items.Clear()
                txtValue.Text = String.Empty

                ' reload the saved filters
                LoadSavedFilters(cboAdvancedFilters)
                txtValue.Text = String.Empty
                blnCheckSavedFilter = True

                ' for builtin reports specify the database name saved for the report
                ' else use the report's connection object to get the database name for filter
                If _reportTypeKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                    ' For object reports the database name comes from the stored built-in filter
                    ' path; for security reports it comes from the first element of
                    ' _permissionsData.
                    _filterBuilder.ReportDatabaseName = _builtinFilterPath

                Else
                    ' When _permissionsData is Nothing, ReportDatabaseName keeps whatever value it
                    ' held before.
                    If Not IsNothing(_permissionsData) Then _filterBuilder.ReportDatabaseName = _permissionsData(0)
                End If

                ' The filter builder receives _sortExpression as its table name.
                _filterBuilder.ReportTableName = _sortExpression

                ' With an empty grid the field combo stays empty, and that empty list later keeps
                ' every quick and advanced filter control disabled.
                If grdReportData.RowCount > 0 Then
                    ' Passing False puts each header in brackets: headers Name and Type give
                    ' "[Name],[Type]".
                    strFilterList = BuildColumnList(grdReportData, False)
                    _filterBuilder.LoadFieldsToCombo(cboField, strFilterList)
                End If


                ' This re-enable runs after the lists are refilled, because both routines read the
                ' item counts. The quick-filter routine must run first, since the advanced one
                ' reads cboField.Enabled.
                UpdateQuickFilterControls(True)
                UpdateAdvFilterControls(True)

                fraFilter.Visible = True
                fraFilter.BringToFront()

                ' Select the first field if FilterCriteria is empty (No filter is applied)
                If cboField.Items.Count > 0 Then
                    ' Selecting the first field gives the quick filter a default when no filter
                    ' has been applied yet.
                    cboField.SelectedIndex = 0
                End If


                ' The stored-filter key joins the domain controller name and the report ID: DC
                ' name dc1 with report ID 42 gives "dc1-\builtin\-42". TryGetSavedFilter
                ' lowercases the key before the lookup.
                strCorrectDomainName = ReportConstants.gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, _connectionDomain)
                strNewFilterName = strCorrectDomainName & "-\builtin\-" & CurrentReportID
                blnIsQuickFilterValid = False
                ' A saved advanced filter takes precedence. The stored quick-filter condition is
                ' examined only when the saved filter name is empty.
                If TryGetSavedFilter(_savedFilters, strNewFilterName, objReportInfo) Then
                    strSavedFilterName = objReportInfo.SavedFilterName
                    If Not String.IsNullOrEmpty(strSavedFilterName) Then
                        If _reportTypeKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                            ' The check runs against the report's own database and table names,
                            ' the selected domain, the connection and the report ID, so a filter
                            ' whose fields no longer match is rejected.
                            blnIsSavedFilterValid = ReportFunctions.IsSavedFilterValid(strSavedFilterName,
                                                                     _reportType,
                                                                     ReportDBName,
                                                                     ReportTableName,
                                                                     GetSelectedDomainName,
                                                                     CurrentConnectionObjectID,
                                                                     CurrentReportID)
                        Else
                            ' If _permissionsData is Nothing, no check is made and
                            ' blnIsSavedFilterValid stays False, so the name is cleared below and
                            ' the invalid-filter message is shown.
                            If Not IsNothing(_permissionsData) Then
                                blnIsSavedFilterValid = ReportFunctions.IsSavedFilterValid(strSavedFilterName,
                                                                         _reportType,
                                                                         _permissionsData(0),
                                                                         ReportTableName,
                                                                         GetSelectedDomainName,
                                                                         CurrentConnectionObjectID,
                                                                         CurrentReportID)
                            End If
                        End If
                        ' Clearing the name on the stored object stops ApplyStoredFilter from
                        ' replaying it. The local strSavedFilterName still holds the name, and it
                        ' drives the warning after the refresh.
                        If Not blnIsSavedFilterValid Then objReportInfo.SavedFilterName = String.Empty
                    Else
                        strQuickFilterDesc = objReportInfo.QuickFilterCondition
                        If Not String.IsNullOrEmpty(strQuickFilterDesc) Then
                            'Identify the Quick Filter Condition to the Fields in combo to set the Value in the TextBox
                            ReportFunctions.IsItemPresentInList(cboField, objReportInfo.QuickFilterFieldName, iPosField)
                            ReportFunctions.IsItemPresentInList(cboOperator, objReportInfo.QuickFilterOperator, iPosOperator)

                            If iPosField >= 0 And iPosOperator >= 0 Then
                                blnIsQuickFilterValid = True
                            End If

                            ' All three quick-filter parts are blanked together, so
                            ' ApplyStoredFilter and UpdateFilterStatus see no quick filter at all.
                            If Not blnIsQuickFilterValid Then
                                objReportInfo.QuickFilterCondition = String.Empty
                                objReportInfo.QuickFilterFieldName = String.Empty
                                objReportInfo.QuickFilterOperator = String.Empty
                            End If

                        End If

                    End If
                End If
                ' Show the report info and apply the stored filter
                ShowReportInfo(strNewFilterName, blnCheckSavedFilter, 5)
                'Show the report and hide the description label form
                fraReportInfoDisplayPanel.Visible = True
                ' The report panel returns to the front only after ShowReportInfo has reapplied
                ' the filter, so the user never sees the unfiltered grid.
                fraReportInfoDisplayPanel.BringToFront()
                ' The flag is reset after the filter replay, so the replayed filter does not count
                ' as a user change.
                HasReportInfoChanged = False
                ' The state is set under the same domain-and-report key that was used for the
                ' filter lookup.
                ReportConstants.gobjReportInfoMGR.SetReportState(strNewFilterName, ReportInfo.ReportStatus.ReportStateOpen)
            End If

            ' The cursor is reset and the warnings are shown only after the refreshed report is
            ' visible.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            ' When a saved filter name was found, only its validity is reported. The quick-filter
            ' warning is reached only when no saved name existed.
            If Not String.IsNullOrEmpty(strSavedFilterName) Then
                If Not blnIsSavedFilterValid Then
                    MsgBox("An error occurred while applying the filter " & ReportFunctions.Quotes(strSavedFilterName) & ". " &
                           "The filter is invalid and has not been applied. " &
                            "This is likely to happen if the custom report has been edited and the fields in the filter do not match with the custom report.", MsgBoxStyle.Exclamation, "EVRENO")
                End If
            ElseIf Not String.IsNullOrEmpty(strQuickFilterDesc) And Not blnIsQuickFilterValid Then
                MsgBox("An error occurred while applying the filter condition specified by using Quick Filter. " &
                        "The filter condition is invalid and has not been applied. " &
                        "This is likely to happen if the custom report has been edited and the fields in the filter condition do not match with the custom report.", MsgBoxStyle.Exclamation, "EVRENO")
            End If
        Catch ex As Exception
            ' Exceptions are logged and not rethrown. A failure partway through can leave the
            ' filter controls and toolbar in their disabled state.
            StartupHelpers.WriteToLog("frmBuiltinReports", "CollectData", ex.Message, 0, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a caption such as "Users - Locked Accounts (Sales (sales-dns))" from the AD object
    ''' display name, the report name, the domain display name and the DNS domain name. Any part
    ''' that is empty is left out along with its separator.
    ''' </summary>
    Public Sub SetCaption()

        ' With Resume Next, a failing property read skips only that step, and the caption is built
        ' from whatever was read.
        On Error Resume Next

        Dim strDisplayTitle As String
        Dim strFullDomainName As String

        strDisplayTitle = Trim$(CurrentADObjectDisplayName)

        If Not String.IsNullOrEmpty(strDisplayTitle) Then
            strDisplayTitle = strDisplayTitle & " - " & Trim$(CurrentReportName)
        Else
            strDisplayTitle = Trim$(CurrentReportName)
        End If

        Me.Text = strDisplayTitle

        strFullDomainName = CurrentDomainDisplayName

        ' Combine the domain display name with the DNS domain name
        If Not String.IsNullOrEmpty(strFullDomainName) Then
            strFullDomainName = strFullDomainName & " (" & CurrentDomainName & ")"
        Else
            ' With no domain display name, the suffix is the DNS name alone. With both names
            ' empty, no domain suffix is added.
            strFullDomainName = strFullDomainName & CurrentDomainName
        End If

        If Not String.IsNullOrEmpty(strFullDomainName) Then

            Me.Text = Me.Text & " (" & strFullDomainName & ")"

        End If

    End Sub

    ''' <summary>
    ''' Lays out a CustomReportForm from top to bottom: toolbar, tools panel, a back panel filled by
    ''' the tab control, the report info strip and the grid inside the tab area, and the filter
    ''' panel at the bottom. Window redraw is locked during layout and released with a zero handle
    ''' on both exit paths. Resume Next lets layout go on past a failing line, so the unlock at the
    ''' end is still reached.
    ''' </summary>
    Public Sub ResizeCustomReportWindow(ByRef objFrm As CustomReportForm,
                                        ByVal blnLockWindowUpdate As Boolean)
        On Error Resume Next
        With objFrm
            Dim objReportTabs As System.Windows.Forms.TabControl

            objFrm.Refresh()
            ReportConstants.LockWindowUpdate(objFrm.Handle.ToInt32)

            .fraTools.Width = objFrm.ClientRectangle.Width
            .fraTools.Left = 0
            .fraTools.Top = .tbrReport.Top + .tbrReport.Height

            .FraBack.Top = .fraTools.Top + .fraTools.Height
            .FraBack.Left = 0

            ' The back panel's height leaves room for the filter panel plus a 4-pixel margin: a
            ' client height of 600, a filter height of 40 and a top of 60 give 600 - 100 - 4 =
            ' 496.
            .FraBack.Height = objFrm.ClientRectangle.Height - (.fraFilter.Height + .FraBack.Top) - 4
            .FraBack.Width = objFrm.ClientRectangle.Width - .FraBack.Left
            .tabReportTabs1.Top = .FraBack.ClientRectangle.Y
            .tabReportTabs1.Left = .FraBack.Left
            .tabReportTabs1.Height = .FraBack.Height
            .tabReportTabs1.Width = .FraBack.Width

            'Set the position of report info tab according to Tab Pane
            If .tabReportTabs1.DisplayRectangle.Height <= 7 Then
                ReportConstants.LockWindowUpdate(0)
                Exit Sub
            End If

            objReportTabs = .tabReportTabs1

            .fraReportInfoDisplayPanel.Left = objReportTabs.DisplayRectangle.Left
            .fraReportInfoDisplayPanel.Top = objReportTabs.Top + objReportTabs.DisplayRectangle.Top + 4
            .fraReportInfoDisplayPanel.Width = objReportTabs.DisplayRectangle.Width - 4
            .fraReportInfoDisplayPanel.BringToFront()

            .grdReportData.Left = objReportTabs.DisplayRectangle.Left
            .grdReportData.Top = .fraReportInfoDisplayPanel.Top + .fraReportInfoDisplayPanel.Height

            .grdReportData.Width = objReportTabs.DisplayRectangle.Width - 4
            ' The grid fills the tab area below the info strip, keeping a 7-pixel margin.
            .grdReportData.Height = objReportTabs.DisplayRectangle.Height - (.fraReportInfoDisplayPanel.Height + 7)

            ' With more than one row, the description panel spans the whole tab area but the grid
            ' is brought in front of it. Otherwise the panel exactly covers the grid's rectangle.
            If .grdReportData.RowCount > 1 Then
                objFrm.FraDescription.Top = objReportTabs.Top + objReportTabs.DisplayRectangle.Top
                objFrm.FraDescription.Height = objReportTabs.DisplayRectangle.Height
                objFrm.FraDescription.Left = objReportTabs.DisplayRectangle.Left
                objFrm.FraDescription.Width = objReportTabs.DisplayRectangle.Width
                objFrm.lblDescription.Width = objReportTabs.DisplayRectangle.Width
                objFrm.grdReportData.BringToFront()

            Else
                objFrm.FraDescription.Top = objFrm.grdReportData.Top
                objFrm.FraDescription.Height = objFrm.grdReportData.Height
                objFrm.FraDescription.Left = objFrm.grdReportData.Left
                objFrm.FraDescription.Width = objFrm.grdReportData.Width
                objFrm.lblDescription.Width = objFrm.grdReportData.Width
            End If

            ' The three status labels sit in a row with 2-pixel gaps. With the timestamp at left
            ' 0, the status starts at 236 and the filter status at 405, and the filter status
            ' takes the rest of the panel width.
            objFrm.lblReportTimeStamp.Top = 1
            objFrm.lblReportTimeStamp.Width = 234
            objFrm.lblReportStatus.Top = 1
            objFrm.lblReportStatus.Left = objFrm.lblReportTimeStamp.Left + objFrm.lblReportTimeStamp.Width + 2
            objFrm.lblReportStatus.Width = 167
            objFrm.lblReportFilterStatus.Top = 1
            objFrm.lblReportFilterStatus.Left = objFrm.lblReportStatus.Left + objFrm.lblReportStatus.Width + 2
            objFrm.lblReportFilterStatus.Width = objFrm.fraReportInfoDisplayPanel.Width - objFrm.lblReportFilterStatus.Left

            objFrm.fraFilter.Left = objFrm.FraBack.Left + 4
            ' The filter panel is pinned 4 pixels above the bottom of the client area.
            objFrm.fraFilter.Top = objFrm.ClientRectangle.Height - objFrm.fraFilter.Height - 4
            objFrm.fraFilter.Width = objReportTabs.DisplayRectangle.Width

            ReportConstants.LockWindowUpdate(0)
        End With
    End Sub
#End Region

#Region "MISC. ROUTINES"
    ''' <summary>
    ''' With blnDisableAllButtons True, every report toolbar control is switched off. Otherwise
    ''' Refresh needs only a selected report node, because RowCount is never negative, while the
    ''' other buttons and the find controls also need at least one grid row.
    ''' </summary>
    Public Sub InvalidateToolBar(Optional ByRef blnDisableAllButtons As Boolean = False)
        Dim blnRowCountGreaterThanOne As Boolean
        Dim blnEnableButton As Boolean
        'Disable all the buttons for error condition
        If blnDisableAllButtons Then
            Me.refreshdata.Enabled = False
            Me.customize.Enabled = False
            Me.preview.Enabled = False
            Me.export.Enabled = False
            Me.email.Enabled = False
            Me.tbrFindValue.Enabled = False
            Me.tbrFindLabel.Enabled = False
            Me.FindData.Enabled = False
        Else
            'Set flags in one go for subsequent use
            blnRowCountGreaterThanOne = IsReportNodeSelected
            blnEnableButton = ((Me.grdReportData.RowCount >= 1) And blnRowCountGreaterThanOne)

            'Enable/disable the Refresh button.
            Me.refreshdata.Enabled = (Me.grdReportData.RowCount >= 0) And blnRowCountGreaterThanOne

            'Enable/disable remaining buttons based on number of rows
            Me.customize.Enabled = blnEnableButton
            Me.preview.Enabled = blnEnableButton
            Me.export.Enabled = blnEnableButton
            Me.email.Enabled = blnEnableButton
            Me.tbrFindValue.Enabled = blnEnableButton
            Me.tbrFindLabel.Enabled = blnEnableButton
            Me.FindData.Enabled = blnEnableButton
        End If
        'Set the background color to match the enabled state
        If tbrFindValue.Enabled Then
            tbrFindValue.BackColor = SystemColors.Window
        Else
            tbrFindValue.BackColor = SystemColors.Control
        End If

    End Sub

#End Region

#Region "FILTER FUNCTIONS"
    ''' <summary>
    ''' The row count is converted to a Boolean, so any nonzero count counts as data. All five
    ''' quick-filter controls also need a non-empty field list: a grid with 10 rows but no loaded
    ''' fields still disables them all.
    ''' </summary>
    Private Sub UpdateQuickFilterControls(Optional ByVal blnEnable As Boolean = True)
        Dim enableState As Boolean
        If Me.grdReportData.RowCount Then
            enableState = True
        Else
            enableState = False
        End If
        enableState = enableState And blnEnable

        'Buttons to apply and clear quick filter
        Me.cboField.Enabled = (cboField.Items.Count <> 0) And enableState
        Me.cboOperator.Enabled = (cboField.Items.Count <> 0) And enableState
        Me.txtValue.Enabled = (cboField.Items.Count <> 0) And enableState
        Me.cmdApplyQuickFilter.Enabled = (cboField.Items.Count <> 0) And enableState
        Me.cmdClearQuickFilter.Enabled = (cboField.Items.Count <> 0) And enableState

        'set the color to match the window color
        cboField.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(IIf(cboField.Enabled,
                System.Drawing.ColorTranslator.ToOle(SystemColors.Window), System.Drawing.ColorTranslator.ToOle(SystemColors.Control))))
        cboOperator.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(IIf(cboOperator.Enabled,
               System.Drawing.ColorTranslator.ToOle(SystemColors.Window), System.Drawing.ColorTranslator.ToOle(SystemColors.Control))))
        txtValue.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(IIf(txtValue.Enabled,
              System.Drawing.ColorTranslator.ToOle(SystemColors.Window), System.Drawing.ColorTranslator.ToOle(SystemColors.Control))))

    End Sub

    ''' <summary>
    ''' Every result here depends on cboField.Enabled, so this must run after
    ''' UpdateQuickFilterControls. The saved-filter combo also needs a nonblank report name, and
    ''' edit, delete and apply need at least one saved-filter entry.
    ''' </summary>
    Private Sub UpdateAdvFilterControls(Optional ByVal blnEnable As Boolean = True)
        Me.cboAdvancedFilters.Enabled = False
        Me.tbrAdvFilter.Items("newfilter").Enabled = False
        If cboAdvancedFilters.Items.Count > 0 Then
            If Not String.IsNullOrEmpty(Trim(CurrentReportName)) Then
                Me.cboAdvancedFilters.Enabled = blnEnable And cboField.Enabled
            Else
                Me.tbrAdvFilter.Items("newfilter").Enabled = False
            End If
        End If
        'set the color to match the window color
        If cboAdvancedFilters.Enabled Then
            cboAdvancedFilters.BackColor = SystemColors.Window
        Else
            cboAdvancedFilters.BackColor = SystemColors.Control
        End If
        ' New filter does not require any saved filters to exist, only a selected report node, the
        ' blnEnable flag and an enabled field combo.
        Me.tbrAdvFilter.Items("newfilter").Enabled = blnEnable And IsReportNodeSelected And cboField.Enabled
        Me.tbrAdvFilter.Items("editfilter").Enabled = ((Me.cboAdvancedFilters.Items.Count <> 0) And blnEnable) And cboField.Enabled
        Me.tbrAdvFilter.Items("deletefilter").Enabled = ((Me.cboAdvancedFilters.Items.Count <> 0) And blnEnable) And cboField.Enabled
        Me.cmdApplyAdvFilter.Enabled = ((Me.cboAdvancedFilters.Items.Count <> 0) And blnEnable) And cboField.Enabled
    End Sub

    ''' <summary>
    ''' Asks a new SavedFilterManager, given the application path, for the filters saved under this
    ''' report ID and type. When any are returned, the combo gets a "--No Filter Applied--"
    ''' placeholder at index 0 with item data -1, followed by each filter name with item data 0.
    ''' When none are returned the combo stays empty, which later disables the advanced filter
    ''' controls.
    ''' </summary>
    Private Sub LoadSavedFilters(ByRef cboCombo As System.Windows.Forms.ComboBox)
        'Load saved filters into Advanced Filter Combo
        On Error GoTo ErrHandler

        Const mlngDontCheckObjectTypeInfo As Integer = 0 'Do not check ObjectTypeInfo when loading saved filters for report
        Dim iCtr As Short
        Dim objFilterMGR As SavedFilterManager
        Dim strSavedFilterItems As Object = Nothing

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        cboCombo.Items.Clear()

        objFilterMGR = New SavedFilterManager
        objFilterMGR.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, CurrentPath(""))
        If objFilterMGR.GetSavedFilters(CurrentReportID,
                                        SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID,
                                        _reportType,
                                        strSavedFilterItems) Then
            If Not IsNothing(strSavedFilterItems) Then
                cboCombo.Items.Add("--No Filter Applied--")
                VB6.SetItemData(cboCombo, 0, -1)
                ' The returned value is treated as an array from 0 to its upper bound; entries are
                ' added in the order returned.
                For iCtr = 0 To UBound(strSavedFilterItems)
                    cboCombo.Items.Add(New VB6.ListBoxItem(strSavedFilterItems(iCtr), mlngDontCheckObjectTypeInfo))
                Next
            End If
        End If
        ' Selecting index 0 shows the placeholder entry whenever the list is non-empty.
        If cboCombo.Items.Count > 0 Then cboCombo.SelectedIndex = 0
CleanUp:
        objFilterMGR = Nothing

        If Not IsNothing(strSavedFilterItems) Then
            strSavedFilterItems = Nothing
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
' Errors are logged, and execution resumes at CleanUp so the wait cursor is always reset.
ErrHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmBuiltinReport", "LoadSavedFilters", "")
        Resume CleanUp
    End Sub

    ''' <summary>
    ''' Joins the grid's column headers with commas, in column order, bracketing each one unless
    ''' blnAddSpace is True. A grid with no columns gives an empty string.
    ''' </summary>
    Private Function BuildColumnList(ByRef objGrid As System.Windows.Forms.DataGridView,
                                     Optional ByVal blnAddSpace As Boolean = False) As String
        Dim iCtr As Short
        Dim filterstr As String = String.Empty
        Dim headerText As String = String.Empty
        If objGrid.ColumnCount > 0 Then
            If Not blnAddSpace Then
                headerText = headerText & "[" & objGrid.Columns(0).HeaderText & "]"
                For iCtr = 1 To objGrid.ColumnCount - 1
                    headerText = headerText & ",[" & objGrid.Columns(iCtr).HeaderText & "]"
                Next
            Else
                headerText = headerText & objGrid.Columns(0).HeaderText
                For iCtr = 1 To objGrid.ColumnCount - 1
                    headerText = headerText & "," & objGrid.Columns(iCtr).HeaderText
                Next
            End If
        End If
        filterstr = headerText
        BuildColumnList = filterstr
    End Function

    ''' <summary>
    ''' Returns True and the stored ReportFilter when the lowercased key exists. A blank key or an
    ''' empty collection returns False with objFilter set to Nothing.
    ''' </summary>
    Private Function TryGetSavedFilter(ByRef colFilter As Collection,
                                       ByRef strKey As String,
                                       ByRef objFilter As ReportFilter) As Boolean
        'Check for existence of this filter criteria and get it if exists

        On Error Resume Next

        objFilter = Nothing
        TryGetSavedFilter = False
        If Len(Trim$(strKey)) = 0 Then Exit Function

        ' Check for existence
        If Not HasItems(colFilter) Then Exit Function

        'Do not shoot the err when value could not be found
        Err.Clear()
        ' A missing key makes the Collection raise an error, which Resume Next suppresses. Err is
        ' cleared just before, so the number tested next reflects only this lookup.
        Dim oUserFilter As ReportFilter = colFilter(LCase$(strKey))
        'check the err number
        If Err.Number = 0 Then
            'Got the filter
            objFilter = oUserFilter
            TryGetSavedFilter = True
        End If
        'Clear the error
        Err.Clear()
    End Function

    ''' <summary>
    ''' Returns False both for a Nothing collection and for one with no items.
    ''' </summary>
    Private Function HasItems(ByRef colFilter As Collection) As Boolean
        HasItems = False
        If colFilter Is Nothing Then
        ElseIf colFilter.Count = 0 Then
        Else
            HasItems = True
        End If
    End Function
#End Region

#Region "REPORT INFO"
    ''' <summary>
    ''' Updates the timestamp and status labels and replays the stored filter, but only when the
    ''' report info manager holds an entry for the key. Otherwise the labels and filters are left
    ''' unchanged.
    ''' </summary>
    Private Sub ShowReportInfo(ByVal strTempKey As String,
                               ByVal blnCheckFilter As Boolean,
                               ByVal intFilterType As Short)

        Dim objReportInfoObject As ReportInfo = Nothing
        Dim strStatus As String
        If ReportConstants.gobjReportInfoMGR.GetReportInfoObject(strTempKey,
            objReportInfoObject) Then
            lblReportTimeStamp.Text = "Generated on: " & objReportInfoObject.ReportGeneratedTimeStamp
            strStatus = objReportInfoObject.ReportCollectionStatus
            ' A nonzero AD enumeration error count or report error count replaces the collected
            ' status with "Completed with errors". The label is shown as a hand-cursor link,
            ' underlined only when blnCheckFilter is True.
            If (objReportInfoObject.ADEnumerationErrorsCount <> 0 Or
                objReportInfoObject.ReportErrorsCount <> 0) Then
                lblReportStatus.Font = VB6.FontChangeUnderline(lblReportStatus.Font, blnCheckFilter)
                lblReportStatus.ForeColor = Color.Blue
                lblReportStatus.Cursor = System.Windows.Forms.Cursors.Hand
                strStatus = "Completed with errors"
            Else
                lblReportStatus.Font = VB6.FontChangeUnderline(lblReportStatus.Font, False)
                lblReportStatus.ForeColor = SystemColors.WindowText
                lblReportStatus.Cursor = System.Windows.Forms.Cursors.Default
            End If
            ' The filter replay follows the status update, so the filter status label is written
            ' last.
            lblReportStatus.Text = "Status: " & strStatus
            'Check if the report view has any filter applied
            ApplyStoredFilter(_savedFilters, strTempKey, intFilterType)
        End If
    End Sub

    ''' <summary>
    ''' Acts only when intFilterType is 5, the value CollectData passes. A saved advanced filter
    ''' name wins: it is put in the combo and the selection handler is called directly. Otherwise a
    ''' stored quick-filter condition is copied into the field, operator and value controls, and the
    ''' apply handler is called, provided the field list is not empty. Parts that failed validation
    ''' were already blanked by CollectData, so they are skipped here.
    ''' </summary>
    Private Sub ApplyStoredFilter(ByRef colFilter As Collection,
                                  ByVal strTempKey As String,
                                  ByVal intFilterType As Short)
        Dim objFilter As ReportFilter = Nothing
        Dim strQuickFilter As String
        Dim strSeqFilterValue As String
        If intFilterType = 5 Then
            If TryGetSavedFilter(colFilter, strTempKey, objFilter) Then

                strSeqFilterValue = objFilter.SavedFilterName
                If Not String.IsNullOrEmpty(strSeqFilterValue) Then
                    cboAdvancedFilters.Text = strSeqFilterValue
                    cboAdvancedFilters_SelectedIndexChanged(cmdApplyAdvFilter, New System.EventArgs())
                Else
                    strQuickFilter = objFilter.QuickFilterCondition
                    If Not String.IsNullOrEmpty(strQuickFilter) Then
                        If cboField.Items.Count <> 0 Then
                            cboField.Text = objFilter.QuickFilterFieldName
                            cboOperator.Text = objFilter.QuickFilterOperator
                            txtValue.Text = objFilter.QuickFilterCondition
                            cmdApplyQuickFilter_Click(cmdApplyQuickFilter, New System.EventArgs())
                        End If
                    End If
                End If

                ' update the report filter status
                UpdateFilterStatus(objFilter)
            Else
                ' With no stored entry for the key, the status label is reset explicitly so an
                ' earlier value is not left showing.
                lblReportFilterStatus.Text = "Filter: Not Applied"
            End If
        End If
    End Sub

    ''' <summary>
    ''' The filter counts as applied when either the saved filter name or the quick-filter condition
    ''' is non-empty.
    ''' </summary>
    Private Sub UpdateFilterStatus(ByRef objFilter As ReportFilter)
        Dim strSeqFilterValue As String
        Dim strQuickFilter As String
        'update the filter status label
        strSeqFilterValue = objFilter.SavedFilterName
        strQuickFilter = objFilter.QuickFilterCondition
        If Not String.IsNullOrEmpty(strSeqFilterValue) Or
           Not String.IsNullOrEmpty(strQuickFilter) Then
            lblReportFilterStatus.Text = "Filter: Applied"
        Else
            lblReportFilterStatus.Text = "Filter: Not Applied"
        End If
    End Sub

    ''' <summary>
    ''' Adds objFilter under its lowercased ReportIdentifier, the same key form TryGetSavedFilter
    ''' uses. An existing entry is kept and not replaced. The function returns True only when an
    ''' item was actually added, and False for a Nothing collection, a Nothing filter or a duplicate
    ''' key.
    ''' </summary>
    Private Function AddReportIfMissing(ByRef colFilter As Collection,
                                        ByRef objFilter As ReportFilter) As Boolean
        On Error Resume Next
        'Add the filter criteria to the collection
        AddReportIfMissing = False
        If colFilter Is Nothing Then Exit Function
        'Check the filter object 
        If objFilter Is Nothing Then Exit Function
        Dim strKey As String

        'Build the key
        strKey = LCase$(objFilter.ReportIdentifier)
        'Check for existing filter for this report
        Err.Clear()
        ' The lookup exists only to raise an error when the key is absent; that error is what
        ' triggers the Add below.
        Dim objReportValue As ReportFilter = colFilter(strKey)

        If Not Err.Number = 0 Then
            'Key not in collection, add it 
            Err.Clear()
            colFilter.Add(objFilter, strKey, Nothing, Nothing)
            'add the new saved filter
            AddReportIfMissing = True
        End If

    End Function
#End Region

#Region "EVENTS"


    ''' <summary>
    ''' Marks the window as activated and repaints it. The Finally block updates the main toolbar
    ''' even on the early Exit Sub.
    ''' </summary>
    Private Sub HandleActivated(ByVal eventSender As System.Object,
                                ByVal eventArgs As System.EventArgs) Handles Me.Activated
        Try
            _isActivated = True
            Me.Refresh()
            Exit Sub
        Catch ex As Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmBuiltinReport", "Form_Activate", "")
        Finally
            InvalidateMDIToolBar(False)
        End Try
    End Sub

    ''' <summary>
    ''' Each close decrements the global active-window count once and clears the "msg" item of the
    ''' main form's status bar.
    ''' </summary>
    Private Sub HandleFormClosed(ByVal eventSender As System.Object,
                                 ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ' The count is shared with the main window through ReportConstants, so the decrement
            ' must happen exactly once per closed form.
            ReportConstants.giActiveWindowsCount = ReportConstants.giActiveWindowsCount - 1

            InvalidateMDIToolBar(False)

            ' Clear the Message in the main status bar
            My.Forms.MainForm.sbrMain.Items("msg").Text = String.Empty

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Catch ex As Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "MODULE_NAME", "Unload", "")
            Exit Sub
        End Try
    End Sub


#End Region

End Class
End Namespace
