' Lets the user choose which columns a built-in report shows and keeps the form's display, layout
' and menus in step with the result. OpenCustomizeDialog loads every field the report offers and
' pre-selects the grid's current columns. After a modal dialog it rebuilds the SELECT list, keeps
' the query's existing FROM tail and refills the grid. SetDataAvailable, InvalidateMDIToolBar,
' SetCustomized and InvalidateToolBar then update the panels, menus and the "Add/Remove columns"
' item. ResizeBuiltinReportWindow positions the panels against the tab's display rectangle, and
' clicking the underlined status label opens the error dialog for this report's cached info.
Imports EVRENO
Imports EVRENOManager60

Namespace Reporting
Partial Friend Class BuiltinReportForm
    Inherits Form

#Region " Windows Form Designer generated code "
#End Region
    ''' <summary>
    ''' Holds the comma-separated field list last returned by the customize dialog; it is updated
    ''' only when the dialog reports a change.
    ''' </summary>
    Private strCustomCommaSeperatedFieldList As String

    ''' <summary>
    ''' A grid source does nothing here. A tree-view source hides the insight, new-window and
    ''' separator items, enables Refresh and opens the grid's context menu.
    ''' </summary>
    Private Sub ShowGridContextMenu(ByRef sourceControl As Support.Common.enumSourceControl, Optional ByRef node As TreeNode = Nothing, Optional ByRef x As Single = 0.0F, Optional ByRef y As Single = 0.0F)
        If sourceControl = Support.Common.enumSourceControl.SourceControlGrid Then
        ElseIf sourceControl = Support.Common.enumSourceControl.SourceControlTreeView Then
            MainForm.PopupGridInsightDetailsItem.Visible = False
            MainForm.PopupGridSeparator2.Visible = False
            MainForm.PopupGridInsightOptionsItem.Visible = False
            MainForm.PopupGridNewWindowItem.Visible = False
            MainForm.PopupGridSeparator1.Visible = False
            MainForm.PopupGridRefreshItem.Enabled = True
            MainForm.ViewSeparator.Visible = True
            MainForm.ToolsMenuItem2.Visible = True
            grdReportData.Focus()
            ' The grid takes focus first so the menu commands act on it, and x and y are read as a
            ' point in the grid's own coordinates.
            grdReportData.ContextMenuStrip.Show(grdReportData, New Point(x, y))
        End If
    End Sub
    Public Sub OpenCustomizeDialog()
        'Calls a custom selection dialog
        Dim varObjReport As Object
        Dim objCustomView As CustomSelectionInfo = Nothing
        Dim frmReportViewer As frmCustomView
        Dim ObjDataTable As Object = Nothing
        Dim SQLQuery As String = String.Empty
        Dim FromQuery As String = String.Empty
        Dim SelectQuery As String = String.Empty
        Dim CurrentReportTableName As String = String.Empty
        Try
            ' The report object is late-bound as Object, so both report kinds can share the same
            ' AppPath and GetAllFields calls. _reportTypeKind decides which class is created.
            If _reportTypeKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                varObjReport = New BuiltinReport
                varObjReport.BuiltinReportItemObject = _builtinReportItem
            Else
                varObjReport = New BuiltinSecurityReports
                varObjReport.BuiltinSecurityReportItemObject = _securityReportItem
            End If
            varObjReport.AppPath = Support.Common.CurrentPath("")
            varObjReport.AppInstallFolderPath = Support.Common.CurrentPath("")
            If _reportTypeKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                ' Object-based reports read their field list from the named file under the
                ' application path, while security reports need only the report ID.
                ObjDataTable = varObjReport.GetAllFields(CurrentReportID, Support.Common.CurrentPath("ARKADBRRpt.ark"))
            Else
                ObjDataTable = varObjReport.GetAllFields(CurrentReportID)
            End If
            objCustomView = New CustomSelectionInfo
            objCustomView.DefaultFieldList = ObjDataTable
            ' The grid's current columns become the pre-selection once brackets are removed and
            ' the text is split on commas, so "[Name],[Mail]" gives {"Name","Mail"}. When no
            ' columns come back, every available field is pre-selected.
            CurrentReportTableName = BuildColumnList(grdReportData, False)
            If Not String.IsNullOrEmpty(CurrentReportTableName) Then
                CurrentReportTableName = CurrentReportTableName.Replace("[", String.Empty)
                CurrentReportTableName = CurrentReportTableName.Replace("]", String.Empty)
                Dim WordList As String() = CurrentReportTableName.Split(",")
                objCustomView.SelectedFieldList = WordList
            Else
                objCustomView.SelectedFieldList = ObjDataTable
            End If
            ' IsDirty is cleared before the dialog opens, so the rebuild below runs only if the
            ' dialog itself marks a change.
            objCustomView.IsDirty = False
            objCustomView.ReportID = CurrentReportID
            objCustomView.ReportType = ReportType
            frmReportViewer = New frmCustomView
            frmReportViewer.CustomViewSelectionInfo = objCustomView
            ' The dialog is modal and owned by MainForm, so the code below runs only after it
            ' closes.
            frmReportViewer.ShowDialog(MainForm)
            If objCustomView.IsDirty Then
                SQLQuery = ReportViewerSQLQuery
                ' FromQuery keeps everything from the first case-insensitive "from" onward. If the
                ' query has no "from", Substring(-1) throws, the Catch block logs it and the grid
                ' is left unchanged.
                FromQuery = SQLQuery.Substring(SQLQuery.IndexOf("from", StringComparison.OrdinalIgnoreCase))
                If _reportTypeKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                    ' For these report IDs each chosen field gets the table alias from
                    ' ReportTableName added; every other object report uses the list as returned.
                    If CurrentReportID = "BRUserReportItem18" Or CurrentReportID = "BRGroupReportItem8" Or _
                       CurrentReportID = "BRGroupReportItem6" Or CurrentReportID = "BRGroupReportItem5" Or _
                        CurrentReportID = "BRorganizationalUnitReportItem6" Or CurrentReportID = "BRorganizationalUnitReportItem5" Then
                        If Not String.IsNullOrEmpty(objCustomView.CommaSeperatedSelectedFieldList) Then
                            SelectQuery = "Select " & StartupHelpers.GetFieldsWithTableAliasName(objCustomView.CommaSeperatedSelectedFieldList, CStr(ReportTableName))
                        End If
                    Else
                        If Not String.IsNullOrEmpty(objCustomView.CommaSeperatedSelectedFieldList) Then
                            SelectQuery = "Select " & objCustomView.CommaSeperatedSelectedFieldList
                        End If
                    End If
                    ' The tail is appended only if, once trimmed, it starts with "from". For
                    ' example, "Select a, b FROM Users" with Name chosen becomes "Select Name FROM
                    ' Users".
                    If (Len(Trim(FromQuery)) <> 0) Then
                        If FromQuery.Trim.Substring(0, 4).ToLower() = "from" Then
                            SelectQuery = SelectQuery & Space(1) & FromQuery
                        End If
                    End If
                Else
                    ' Security reports get a new query only when fields were chosen. Otherwise
                    ' SelectQuery stays empty and is still passed to the reload and stored below.
                    If Not String.IsNullOrEmpty(objCustomView.CommaSeperatedSelectedFieldList) Then
                        SelectQuery = "Select " & objCustomView.CommaSeperatedSelectedFieldList
                        If (Len(Trim(FromQuery)) <> 0) Then
                            If FromQuery.Trim.Substring(0, 4).ToLower() = "from" Then
                                SelectQuery = SelectQuery & Space(1) & FromQuery
                            End If
                        End If
                    End If
                End If
                ' The grid is prepared with the object-based report tab settings for both report
                ' kinds.
                ReportFunctions.SetGridPropertiesForTabType(Support.Common.ReportTypeEnum.ReportTypeObjectBasedBuiltinReport, grdReportData)
                If _reportTypeKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                    ReportFunctions.FillDGridEx(grdReportData, SelectQuery, _builtinFilterPath, SelectedTab, DataGridViewColumnSortMode.Automatic, False)
                Else
                    ' A security report is refilled from the cached _permissionsData; when that is
                    ' Nothing, the grid keeps its old rows.
                    If Not IsNothing(_permissionsData) Then
                        ReportFunctions.LoadPermissionsReportData(CurrentReportID, grdReportData, _permissionsData, SelectQuery, DataGridViewColumnSortMode.Automatic)
                    End If
                End If
                SetDataAvailable()
                InvalidateMDIToolBar(False)
                ' A Tag of "C" marks the form as customized, and SetCustomized reads that mark
                ' back two steps later.
                If objCustomView.IsCustomized Then
                    Me.Tag = "C"
                Else
                    Me.Tag = String.Empty
                End If
                _isCustomized = objCustomView.IsCustomized
                strCustomCommaSeperatedFieldList = objCustomView.CommaSeperatedSelectedFieldList
                SetCustomized(Me.Tag.Contains("C"))
                InvalidateToolBar(False)
                ' Both query fields now hold the new SELECT, so a refresh uses it and the next
                ' customization takes its FROM tail from it.
                ReportSQLQuery = SelectQuery
                ReportViewerSQLQuery = SelectQuery
            End If
        Catch excp As Exception
            ' Any failure is written to the log with Err.Number and the message, and the Finally
            ' block drops both local references either way.
            StartupHelpers.WriteToLog(Err.Number, excp.Message, "frmADReports", "OpenCustomizeDialog", "")
        Finally
            objCustomView = Nothing
            varObjReport = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' When the flag is set, the customize item is checked with "(Applied)" text in the normal
    ''' window colour. Otherwise it is unchecked with red text.
    ''' </summary>
    Public Sub SetCustomized(ByRef ABFilteredFlag As Boolean)
        If ABFilteredFlag Then
            customize.Checked = True
            customize.Text = "Add/Remove columns (Applied)"
            customize.ForeColor = System.Drawing.SystemColors.WindowText
        Else
            customize.Checked = False
            customize.Text = "Add/Remove columns"
            customize.ForeColor = Color.Red
        End If
    End Sub

    Public Sub SetDataAvailable()
        ' Redrawing of the form is suspended until the LockWindowUpdate(0) call at the end, so
        ' swapping the grid and the description panel does not flicker.
        ReportConstants.LockWindowUpdate(Me.Handle.ToInt32)
        lblDescription.Text = ""
        lblDescription.Top = 21
        ' With at least one row, the grid is shown with the filter and info panels on top. With no
        ' rows, the description frame takes the grid's bounds, shows "[No Data Available]" and the
        ' grid is hidden.
        If grdReportData.RowCount >= 1 Then
            'Hide Description panel
            grdReportData.Visible = True
            grdReportData.BringToFront()
            fraFilter.BringToFront()
            fraReportInfoDisplayPanel.Visible = True
            fraReportInfoDisplayPanel.BringToFront()
        Else
            'Show Description panel
            lblDescription.Text = "[No Data Available]"
            FraDescription.Top = grdReportData.Top
            FraDescription.Height = grdReportData.Height
            FraDescription.Left = grdReportData.Left
            FraDescription.Width = grdReportData.Width
            grdReportData.Visible = False
            FraDescription.BringToFront()
        End If
        ReportConstants.LockWindowUpdate(0)
    End Sub
    Public Sub ResizeBuiltinReportWindow(ByVal blnLockWindowUpdate As Boolean)
        Dim tab As TabControl
        With Me
            ' Any layout error is skipped, so execution still reaches the LockWindowUpdate(0)
            ' release at the end.
            On Error Resume Next
            Dim lHwnd As IntPtr
            .Refresh()
            lHwnd = .Handle
            ReportConstants.LockWindowUpdate(lHwnd.ToInt32)
            .fraTools.Width = .ClientRectangle.Width
            .fraTools.Left = 0
            .fraTools.Top = .tbrReport.Top + .tbrReport.Height
            .FraBack.Top = .fraTools.Top + .fraTools.Height
            .FraBack.Left = 0
            ' FraBack fills the space between the tool frame and the filter frame, less 4 px. A
            ' client height of 600, filter height of 40 and top of 60 give 600-(40+60)-4 = 496.
            .FraBack.Height = (.ClientRectangle.Height - (.fraFilter.Height + .FraBack.Top)) - 4
            .FraBack.Width = .ClientRectangle.Width - .FraBack.Left
            .tabReportTabs1.Top = .FraBack.ClientRectangle.Y
            .tabReportTabs1.Left = .FraBack.Left
            .tabReportTabs1.Height = .FraBack.Height
            .tabReportTabs1.Width = .FraBack.Width
            ' When the tab's display area is 7 px or less, the method releases the redraw lock and
            ' returns before sizing the grid from that area.
            If .tabReportTabs1.DisplayRectangle.Height <= 7 Then
                ReportConstants.LockWindowUpdate(0)
                Exit Sub
            End If
            tab = .tabReportTabs1
            .fraReportInfoDisplayPanel.Left = tab.DisplayRectangle.Left
            .fraReportInfoDisplayPanel.Top = tab.Top + tab.DisplayRectangle.Top + 4
            .fraReportInfoDisplayPanel.Width = tab.DisplayRectangle.Width - 4
            .fraReportInfoDisplayPanel.BringToFront()
            .grdReportData.Left = tab.DisplayRectangle.Left
            .grdReportData.Top = .fraReportInfoDisplayPanel.Top + .fraReportInfoDisplayPanel.Height
            .grdReportData.Width = tab.DisplayRectangle.Width - 4
            ' The grid fills the tab area below the info panel less 7 px, so a display height of
            ' 400 with a 20 px panel gives 373.
            .grdReportData.Height = (tab.DisplayRectangle.Height - (.fraReportInfoDisplayPanel.Height + 7))
            ' With more than one row, the description frame covers the whole tab area behind the
            ' grid. Otherwise it matches the grid's bounds.
            If .grdReportData.RowCount > 1 Then
                FraDescription.Top = tab.Top + tab.DisplayRectangle.Top
                FraDescription.Height = tab.DisplayRectangle.Height
                FraDescription.Left = tab.DisplayRectangle.Left
                FraDescription.Width = tab.DisplayRectangle.Width
                lblDescription.Width = tab.DisplayRectangle.Width
                grdReportData.BringToFront()
            Else
                FraDescription.Top = grdReportData.Top
                FraDescription.Height = grdReportData.Height
                FraDescription.Left = grdReportData.Left
                FraDescription.Width = grdReportData.Width
                lblDescription.Width = grdReportData.Width
            End If
            ' The three status labels run left to right with 2 px gaps: the timestamp is 234 px
            ' wide, the status is 167 px and the filter status takes the rest of the info panel.
            lblReportTimeStamp.Top = 1
            lblReportTimeStamp.Width = 234
            lblReportStatus.Top = 1
            lblReportStatus.Left = lblReportTimeStamp.Left + lblReportTimeStamp.Width + 2
            lblReportStatus.Width = 167
            lblReportFilterStatus.Top = 1
            lblReportFilterStatus.Left = lblReportStatus.Left + lblReportStatus.Width + 2
            lblReportFilterStatus.Width = fraReportInfoDisplayPanel.Width - lblReportFilterStatus.Left
            fraFilter.Left = FraBack.Left + 4
            ' The filter frame is kept 4 px above the bottom of the client area, which matches the
            ' 4 px left below FraBack.
            fraFilter.Top = Me.ClientRectangle.Height - fraFilter.Height - 4
            fraFilter.Width = tab.DisplayRectangle.Width
            ReportConstants.LockWindowUpdate(0)
        End With
    End Sub
    Public Sub InvalidateMDIToolBar(ByRef blnDisableAllButtons As Boolean)
        ' Any failing menu property is skipped and the remaining items are still set.
        On Error Resume Next
        Dim blnExportEnabled As Boolean
        Dim blnDomainSelected As Boolean
        Dim blnReportNode As Boolean
        Dim blnIsGeneratedReportEnabled As Boolean
        With MainForm
            ' With no active report windows, or when the caller asks for it, all six menu items
            ' are disabled.
            If ReportConstants.giActiveWindowsCount = 0 Or blnDisableAllButtons Then
                .mnuFileConnectAs.Enabled = False
                .mnuFileNewWindow.Enabled = False
                .mnuViewRefreshData.Enabled = False
                .ExitMenuItem.Enabled = False
                .mnuFileExport.Enabled = False
                .PasteMenuItem.Enabled = False
            Else
                blnIsGeneratedReportEnabled = grdReportData.RowCount >= 0
                blnExportEnabled = grdReportData.RowCount >= 1
                .mnuFileNewWindow.Enabled = False
                blnReportNode = IsReportNodeSelected
                blnDomainSelected = IsDomainSelected
                If blnDomainSelected Then
                    .mnuFileConnectAs.Enabled = True
                Else
                    .mnuFileConnectAs.Enabled = False
                End If
                ' Exit and Refresh need a selected report node, while Export and Paste also need
                ' at least one grid row. New Window stays disabled in this branch, and Connect As
                ' follows domain selection.
                .ExitMenuItem.Enabled = blnIsGeneratedReportEnabled And blnReportNode
                .mnuViewRefreshData.Enabled = blnIsGeneratedReportEnabled And blnReportNode
                .mnuFileExport.Enabled = blnExportEnabled And blnReportNode
                .PasteMenuItem.Enabled = blnExportEnabled And blnReportNode
            End If
        End With
    End Sub
    Private Sub ShowReportErrors(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblReportStatus.Click
        Dim reportInfo As ReportInfo = Nothing
        ' The key joins the connection's DC name, "-\builtin\-" and the report ID, so DC "dc1" and
        ' report "X" give "dc1-\builtin\-X", the key used to look up this report's cached info.
        Dim strKey As String = ReportConstants.gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, _connectionDomain) & "-" & "\builtin\" & "-" & CurrentReportID
        ' The label acts as a link only while its font is underlined; clicks at any other time are
        ' ignored.
        If lblReportStatus.Font.Underline Then
            If ReportConstants.gobjReportInfoMGR.GetReportInfoObject(strKey, reportInfo) Then
                ' The dialog opens only when enumeration or report errors were counted. A missing
                ' PrimaryReportID is filled from the first entry of the built-in item's list.
                If Not reportInfo.ADEnumerationErrorsCount = 0 Or Not reportInfo.ReportErrorsCount = 0 Then
                    If reportInfo.PrimaryReportID Is Nothing Then reportInfo.PrimaryReportID = _builtinReportItem.PrimaryReportID(0).ToString
                    ReportFunctions.ShowErrorDialog(reportInfo)
                Else
                End If
            End If
        End If
    End Sub
End Class
End Namespace
