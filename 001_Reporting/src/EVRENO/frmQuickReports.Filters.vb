' Reports on a form: this code resets the grid and tab view according to the node selected in the
' tree, and it loads saved filters into a combo box. It also shows the generation status of a
' report and restores the filter last used for it. When a report is shown, UpdateReportStatus
' calls ApplyStoredFilter, which reapplies a stored saved filter through ApplySelectedFilter, or
' otherwise a stored quick filter. ApplySelectedFilter test-runs the filter's SQL before filling
' the grid, then records the filter name in _savedFilters. UpdateFilterStatus keeps the filter
' status label in step with that entry.
Imports Reporting
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace EVRENO
Partial Public Class frmQuickReports
  Inherits System.Windows.Forms.Form

#Region " Class Variables "
  ''' <summary>
  ''' When not empty, this replaces the select list of an advanced filter's SQL while the view is
  ''' customized; when empty, the filter's own select list is kept.
  ''' </summary>
  Private mstrQuickFilterFieldNames As String
#End Region

  ''' <summary>
  ''' The tabs and grid are always cleared first; with no tree node selected, nothing else happens.
  ''' On Error Resume Next means a failing step is skipped and the next one still runs.
  ''' </summary>
  Private Sub RefreshReportView(ByRef IsMultiDomainreport As Boolean)

    On Error Resume Next

    tabReportTabs1.SelectedIndex = -1
    tabReportTabs1.TabPages.Clear()
    grdReportData.DataSource = Nothing
    grdReportData.RowCount = 0

    If Not tvwEnterprise.SelectedNode Is Nothing Then

      ' Container nodes (image key computers, net or folder) and any node with children get an
      ' explanatory message instead of data, and the filter panel is hidden.
      If tvwEnterprise.SelectedNode.ImageKey = "computers" OrElse tvwEnterprise.SelectedNode.ImageKey = "net" OrElse tvwEnterprise.SelectedNode.ImageKey = "folder" OrElse tvwEnterprise.SelectedNode.GetNodeCount(True) <> 0 Then

        fraDescriptionPanel.Visible = True
        fraDescriptionPanel.BringToFront()
        lblDescription.Text = "There are no items to show in this view." & vbCrLf & "Select a domain and select any of the child objects under the selected domain."
        lblDescription.Width = grdReportData.Width
        FilterLayoutPanel.Visible = False

      Else
        lblDescription.Text = ""
        If IsMultiDomainreport Then
          fraDescriptionPanel.Visible = False
          grdReportData.Visible = True
          FilterLayoutPanel.Visible = True
          FilterLayoutPanel.BringToFront()
          Refresh()
        Else
          fraDescriptionPanel.Visible = True
          ' In the single-domain layout, the filter frame is pinned to the bottom of the client
          ' area with a 4-pixel margin, and the grid is hidden.
          fraFilter.Top = ClientRectangle.Height - fraFilter.Height - 4
          fraFilter.Left = MainPanel.Left + 4
          grdReportData.Visible = False
          FilterLayoutPanel.Visible = False
          FilterLayoutPanel.SendToBack()
          Refresh()
        End If
      End If

    End If

  End Sub

  ''' <summary>
  ''' Fills the combo with a placeholder entry followed by every saved filter name for the current
  ''' report, then selects the first item. If the lookup fails or returns Nothing, the combo stays
  ''' empty. Exceptions are logged rather than raised, and the cursor is always restored.
  ''' </summary>
  Private Sub LoadSavedFilters(ByRef oCtrl As ComboBox)
    Dim I As Short, iRCount As Short
    Dim objReportFilters As SavedFilterManager
    Dim ReportFilters As Object = Nothing

    Try

      Windows.Forms.Cursor.Current = Cursors.WaitCursor

      oCtrl.Items.Clear()

      objReportFilters = New SavedFilterManager

      objReportFilters.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, EVRENOManager60.Support.Common.CurrentPath(""))

      If objReportFilters.GetSavedFilters(CurrentReportID, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, EVRENOManager60.Support.Common.ReportTypeEnum.IIS_GrpByDocs, ReportFilters) Then

        If Not IsNothing(ReportFilters) Then
          iRCount = oCtrl.Items.Add("--No Filter Applied--")
          ' Item data -1 marks the placeholder; real filters get 0. ApplySelectedFilter treats 0
          ' as a saved filter and anything else as a request to clear the filter.
          VB6.SetItemData(oCtrl, 0, -1)

          ' ReportFilters is late-bound and is indexed as a zero-based array of filter names.
          For I = 0 To UBound(ReportFilters)
            oCtrl.Items.Add(New VB6.ListBoxItem(ReportFilters(I), 0))
          Next
        End If

      End If

      If oCtrl.Items.Count > 0 Then oCtrl.SelectedItem = oCtrl.Items.Item(0)

    Catch ex As Exception
      Call StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmADReports", "LoadSavedFilters", "")

    Finally
      objReportFilters = Nothing
      If IsNothing(ReportFilters) = False Then ReportFilters = Nothing
      Windows.Forms.Cursor.Current = Cursors.Default
    End Try

  End Sub

  ''' <summary>
  ''' Joins the grid's header texts in brackets, separated by commas; headers Name and Size give
  ''' "[Name],[Size]". Zero columns yield an empty string. The argument is late-bound, so it must
  ''' expose ColumnCount and Columns.
  ''' </summary>
  Private Function BuildColumnHeaderString(ByRef rptFieldCollection As Object) As String
    Dim SortString As String = String.Empty
    Dim SortString1 As String = String.Empty

    Dim iCounter As Short


    If rptFieldCollection.ColumnCount > 0 Then
      SortString1 = SortString1 & "[" & rptFieldCollection.Columns(0).HeaderText & "]"

      For iCounter = 1 To rptFieldCollection.columnCount - 1
        SortString1 = String.Concat(SortString1 & ",", "[") & rptFieldCollection.Columns(iCounter).HeaderText & "]"
      Next
    End If
    SortString = SortString1

    Return SortString
  End Function

  ''' <summary>
  ''' Shows the timestamp and collection status of the report, then reapplies its stored filter. If
  ''' the report info lookup fails, the labels are left as they were and no filter is applied.
  ''' </summary>
  Private Sub UpdateReportStatus(ByVal ReportID As String, ByVal SvFlg As Boolean, ByVal rptType As EVRENOManager60.Support.Common.ReportTypeEnum)
    Dim objReportInfoDB As ReportInfo = Nothing
    Dim iRet As Boolean
    Dim strReportCollectionStatus As String

    iRet = ReportConstants.gobjReportInfoMGR.GetReportInfoObject(ReportID, objReportInfoDB)

    If iRet Then
      lblReportTimeStamp.Text = "Generated on: " & objReportInfoDB.ReportGeneratedTimeStamp
      strReportCollectionStatus = objReportInfoDB.ReportCollectionStatus
      ' Any nonzero error count overrides the stored status text and styles the label as a link;
      ' the underline appears only when SvFlg is True.
      If (objReportInfoDB.ADEnumerationErrorsCount <> 0) Or (objReportInfoDB.ReportErrorsCount <> 0) Then
        lblReportStatus.Font = VB6.FontChangeUnderline(lblReportStatus.Font, SvFlg)
        lblReportStatus.ForeColor = Color.Blue
        lblReportStatus.Cursor = Cursors.Hand
        strReportCollectionStatus = "Completed with errors"
      Else
        lblReportStatus.Font = VB6.FontChangeUnderline(lblReportStatus.Font, False)
        lblReportStatus.ForeColor = SystemColors.WindowText
        lblReportStatus.Cursor = Cursors.Default
      End If
      lblReportStatus.Text = "Status: " & strReportCollectionStatus
      ApplyStoredFilter(_savedFilters, ReportID, rptType)
    End If
  End Sub

  ''' <summary>
  ''' Returns False for a Nothing or an empty collection, and True otherwise.
  ''' </summary>
  Private Function HasSavedFilters(ByRef colReportFilters As Collection) As Boolean
    HasSavedFilters = False

    If colReportFilters Is Nothing Then Exit Function
    If colReportFilters.Count = 0 Then Exit Function

    HasSavedFilters = True
  End Function

  ''' <summary>
  ''' Acts only on the two grouped-by-documents report types; for other types it returns without
  ''' touching the filter status label. A stored saved-filter name takes precedence, and the quick
  ''' filter is then skipped entirely.
  ''' </summary>
  Private Sub ApplyStoredFilter(ByRef colReportFilters As Collection, ByVal sReportID As String, _
       ByVal iReportType As EVRENOManager60.Support.Common.ReportTypeEnum)

    Dim objReportFilter As ReportFilter = Nothing

    Select Case iReportType
      Case EVRENOManager60.Support.Common.ReportTypeEnum.IIS_GrpByDocs, EVRENOManager60.Support.Common.ReportTypeEnum.SQL_GrpByDocs
      Case Else
        Exit Sub
    End Select

    Dim extTabIndex As String

    'Exit if filters not enumerated
    If Not TryGetSavedFilter(colReportFilters, sReportID, objReportFilter) Then
      lblReportFilterStatus.Text = "Filter: Not Applied"
      Exit Sub
    End If
    ' Despite its name, extTabIndex holds the saved filter's name, which is also written to the
    ' combo text.
    extTabIndex = objReportFilter.SavedFilterName
    UpdateFilterStatus(objReportFilter)

    'Apply the saved filter first.
    'Apply the quick filter if exists

    If Not String.IsNullOrEmpty(extTabIndex) Then
      cboAdvancedFilters.Text = extTabIndex
      ApplySelectedFilter(cmdApplyAdvFilter, New System.EventArgs())
      Exit Sub
    End If

    '    Apply quick filters
    Dim sFieldValue As String

    sFieldValue = objReportFilter.QuickFilterCondition

    If Not String.IsNullOrEmpty(sFieldValue) Then
      ' Without loaded fields, the quick filter cannot be restored, so the method exits. The
      ' status label still reads Applied, as UpdateFilterStatus already set it.
      If cboField.Items.Count = 0 Then Exit Sub

      cboField.Text = objReportFilter.QuickFilterFieldName
      cboOperator.Text = objReportFilter.QuickFilterOperator
      txtValue.Text = objReportFilter.QuickFilterCondition
      ApplyQuickFilter(cmdApplyQuickFilter, New System.EventArgs())
    End If

  End Sub

  Private Sub UpdateFilterStatus(ByRef oReportFilter As ReportFilter)

    Dim sAdvFilter As String
    Dim sQuickFilterCondition As String

    sAdvFilter = oReportFilter.SavedFilterName
    sQuickFilterCondition = oReportFilter.QuickFilterCondition

    ' The label reads Applied when either the saved filter name or the quick filter condition is
    ' non-empty.
    If Not String.IsNullOrEmpty(sAdvFilter) Or Not String.IsNullOrEmpty(sQuickFilterCondition) Then
      lblReportFilterStatus.Text = "Filter: Applied"
    Else
      lblReportFilterStatus.Text = "Filter: Not Applied"
    End If

  End Sub

  ''' <summary>
  ''' Click handler, also invoked directly by ApplyStoredFilter. Item data 0 means a real saved
  ''' filter: it is validated, the grid is refilled, and the choice is recorded. The placeholder
  ''' instead clears the stored filter name and refreshes the data.
  ''' </summary>
  Private Sub ApplySelectedFilter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApplyAdvFilter.Click
    Dim rstAdo As Object = Nothing
    Dim IsFilterValid As Boolean
    Dim cnGroupColo As Object = Nothing
    Dim sql As String = String.Empty
    Dim sValidateSql As String
    Dim sTabCaption As String
    Dim cusSelectedFields As String

    Dim objReportFilter As ReportFilter = Nothing
    Dim objFilterManager As SavedFilterManager

    Dim sReportIdentifier As String

    If cboAdvancedFilters.Items.Count > 0 Then

      ' Key of the entry in _savedFilters: the connection's DC name, a hyphen, then the selected
      ' tab.
      sReportIdentifier = ReportConstants.gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, ConnectionId) & "-" & SelectedTab

      If VB6.GetItemData(cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then

        objFilterManager = New SavedFilterManager

        objFilterManager.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, EVRENOManager60.Support.Common.CurrentPath(""))
        objFilterManager.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyReportTableName, ReportTableName)
        ' Restricts the filter's query to the selected domain and the connection's host.
        objFilterManager.SetInfo(SavedFilterManager.FilterProperty.FilterPropertySQLWhereClause, " where [DomainName]=" & ReportFunctions.Quotes(GetSelectedDomainName) & " And [HostName]=" & ReportFunctions.Quotes(ReportConstants.gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, ConnectionId)))

        IsFilterValid = objFilterManager.GetSQLQueryOfFilter(cboAdvancedFilters.Text, CurrentReportID, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, _reportType, sql, False)

        If IsFilterValid Then

          ' Appending a false condition makes the query return no rows. Opening it therefore only
          ' checks that the SQL runs against the report table, for example that the filter's
          ' fields exist. This relies on the generated SQL already carrying the where clause
          ' supplied above.
          sValidateSql = sql & " AND 1=2"
          IsFilterValid = False
          ' If the connection cannot be opened, IsFilterValid stays False and the error message is
          ' shown.
          If ReportFunctions.OpenConnection(cnGroupColo, ReportDBName) = True Then
            If ReportFunctions.OpenRecordSet(rstAdo, sValidateSql, cnGroupColo, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, False) = True Then
              IsFilterValid = True
            Else
              IsFilterValid = False
            End If
            ReportFunctions.CloseRecordset(rstAdo, True)
            ReportFunctions.CloseConnection(cnGroupColo)
          End If
          If IsFilterValid Then
            ' The quick filter controls are reset because the advanced filter replaces any quick
            ' filter.
            If cboField.Items.Count > 0 Then cboField.SelectedIndex = 0
            If cboOperator.Items.Count > 0 Then cboOperator.SelectedIndex = 0
            txtValue.Text = String.Empty

            ReportFunctions.SetGridPropertiesForTabType(EVRENOManager60.Support.Common.ReportTypeEnum.IIS_GrpByDocs, grdReportData)

            If IsCustomized Then
              Me.Tag = "C"

              ' Keeps the text from "from" onward. For example, "Select a,b from T where x" with
              ' field names "[Name]" becomes "Select distinct [Name] from T where x".
              Dim selectString As String = Mid(sql, InStr(sql, "from"))
              If Not String.IsNullOrEmpty(mstrQuickFilterFieldNames) Then
                sql = "Select distinct " & mstrQuickFilterFieldNames & Strings.Space(1) & selectString

              End If
            Else
              'set the correct group by tab
              If ReportFunctions.ISCustomized(CurrentReportID, 7) Then
                ' Tag "C" marks the view as customized; it is read back below through
                ' Me.Tag.Contains("C") for SetCustomized.
                Me.Tag = "C"
                Dim sSubstring As String = Mid(sql, InStr(sql, "from"))

                If ReportFunctions.GetCustomViewSelectedFields(CurrentReportID, 7, cusSelectedFields) Then
                  sql = "Select distinct " & cusSelectedFields & Strings.Space(1) & sSubstring
                End If
              Else
                Me.Tag = String.Empty
              End If

            End If

            ReportFunctions.FillDGridEx(grdReportData, sql, ReportDBName, SelectedTab, DataGridViewColumnSortMode.Automatic, False)

            ShowDataOrNoDataMessage()

            InvalidateMDIToolBar(False)

            SetCustomized(Me.Tag.Contains("C"))
            InvalidateToolBar(False)
            sTabCaption = cboAdvancedFilters.Text
            ' An existing entry gets the new name and has its quick condition cleared, so
            ' ApplyStoredFilter later restores this advanced filter rather than the quick one.
            ' Otherwise a new entry is added.
            If TryGetSavedFilter(_savedFilters, sReportIdentifier, objReportFilter) Then
              objReportFilter.SavedFilterName = sTabCaption
              objReportFilter.QuickFilterCondition = String.Empty
            Else
              objReportFilter = New ReportFilter
              objReportFilter.ReportIdentifier = sReportIdentifier
              objReportFilter.SavedFilterName = sTabCaption
              AddQuickFilterToCollection(_savedFilters, objReportFilter)
            End If
            ' The final SQL, including any replaced select list, is kept for later use by the
            ' report.
            ReportSQLQuery = sql
            ReportViewerSQLQuery = sql
          Else
            MsgBox("An error occurred while applying the filter " & ReportFunctions.Quotes(cboAdvancedFilters.Text) & ". The filter is invalid and has not been applied. This is likely to happen if the fields in the filter do not match with the report.", MsgBoxStyle.Exclamation, "EVRENO")
          End If
        End If

      Else
        ' Only the saved filter name is cleared; any stored quick filter condition on the entry is
        ' left as it was.
        Dim sEmpty As String = String.Empty

        If TryGetSavedFilter(_savedFilters, sReportIdentifier, objReportFilter) Then
          objReportFilter.SavedFilterName = sEmpty
        End If

        OnToolbarButtonClick(Refreshdata, New System.EventArgs())
      End If

      ' objReportFilter is set only when an entry was found or created. After an invalid filter it
      ' stays Nothing, and the status label is left unchanged.
      If Not objReportFilter Is Nothing Then
        UpdateFilterStatus(objReportFilter)
        objReportFilter = Nothing
      End If

    End If

  End Sub
End Class
End Namespace
