' Shows one forest report in a grid inside an MDI child window. The user can narrow the rows with
' a quick filter (field, operator, value) or a saved filter, choose columns, search the grid, and
' export, preview or e-mail the result. The caller pushes the selection (report, target host,
' object class, connection) in through property setters that raise HasReportInfoChanged.
' CollectData then rebuilds the grid through PrepareForestReport, reloads the filter combos and
' replays the last filter used for that report. Per-report filter state lives in
' marrSelectedADObjects, a Collection of ReportFilter objects keyed by the lowercased string "<DC
' name>-\forest\-<SelectedTab>", which the apply handlers write and SetReportFilterStatus reads
' back. Call SetEnabilityOfAdvFilterControls before SetEnabilityOfQuickFilterControls, because the
' second one reads the cboField.Enabled value that the first one sets.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports EVRENOManager60.Support.Common

Namespace Reporting
''' <summary>
''' Each instance adds itself to giActiveWindowsCount on Load and removes itself on FormClosed. It
''' also holds one connection in gobjConnectionMGR (CurrentConnectionObjectID), which FormClosed
''' removes.
''' </summary>
Friend Class ForestReportForm
Inherits System.Windows.Forms.Form

#Region "Constant Declaration"
    Private Const mcnsMAX_TOOLTIP_TEXTCONACTENATION As Short = 3
    ''' <summary>
    ''' Passed as the module argument of most WriteToLog calls in this form; the Activated and
    ''' cmdChangeReport_Click handlers pass the literal text "MODULE_NAME" instead.
    ''' </summary>
    Private Const mcnsMODULE_NAME As String = "frmForestReports"
#End Region

#Region "Variable Definition"

    Private msngLeftOffset As Single
    Private mblnBlocked As Boolean
    Private mblnIsFormLoaded As Boolean
    Private mblnIsExportEmailOperation As Boolean

    Private mstrSortedColumnName As String
    Private mstrSortedColumnOrder As String

    'Variable to store the current AD object name which is selected in the tree
    Private mstrcurrentADObjectName As String

    Private mstrBuiltInQueriesCollectionIndex As String

    Private mstrReportDBName As String
    Private mstrReportTableName As String

    ''' <summary>
    ''' Bracketed, comma-separated list of the grid's column headers, for example "[Object
    ''' Name],[Created]". CollectData refreshes it only when the loaded grid has rows.
    ''' cmdApplyQuickFilter_Click uses it as the select list, so it reflects the last load that
    ''' returned data.
    ''' </summary>
    Private mstrfieldslist As String

    ''' <summary>
    ''' Created in Load and released in FormClosed. It fills the quick-filter field and operator
    ''' combos and turns the chosen field, operator and value into a SQL condition.
    ''' </summary>
    Private mclsHTMLPresentation As ReportDataSource

    'Variable to store the current Domain Name
    Private mstrCurrentDomainName As String

    'Store the Connection Object ID
    Private mstrConnectionObjectID As String

    ''' <summary>
    ''' ReportFilter objects keyed by the lowercased tab key, each recording either a saved filter
    ''' name or a quick filter field, operator and condition for one report. CollectData replays
    ''' these entries after every reload.
    ''' </summary>
    Private marrSelectedADObjects As Collection

    ''' <summary>
    ''' Set here only by OpenCustomizeDialog; the grid and the export path read ReportViewerSQLQuery
    ''' instead.
    ''' </summary>
    Private mstrReportSQLQuery As String
    ''' <summary>
    ''' The query behind the rows now in the grid. Both apply handlers and OpenCustomizeDialog
    ''' update it, and ExportOrEmailCurrentReport and OpenCustomizeDialog read it back.
    ''' </summary>
    Private mstrReportViewerSQLQuery As String

    Private mstrpubReportType As Short
    Private mstrObjectclassTag As String

    'Variable to store the current AD object display class name which is selected in the tree
    Private mstrCurrentADObjectTabName As String

    Private mblnIsShellBeingInvoked As Boolean
    Private mintReportWindowType As Short

    Private mystrCurrentReportName As String
    Private mstrCurrentReportID As String

    'Variable to store the current AD object display name which is selected in the tree
    Private mstrCurrentADObjectDisplayName As String

    'Variable to store the current AD object class name which is selected in the tree
    Private mstrCurrentADObjectClassName As String

    'Variable to store the current Host Name
    Private mstrCurrentHostName As String

    ''' <summary>
    ''' Written by OpenCustomizeDialog. While it is True, cmdApplyAdvFilter_Click swaps the saved
    ''' filter's select list for mstrCustomFieldList, so the chosen columns survive a filter change.
    ''' </summary>
    Private mblnIsCustomReport As Boolean
    Private mstrCustomFieldList As String

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        ' IsInitializing stays True while InitializeComponent runs, so the Resize handler returns
        ' early instead of laying out controls during designer setup.
        Me.IsInitializing = True
        InitializeComponent()
        Me.IsInitializing = False
        ' The MDI parent is set before the parent is shown; Load assigns it again.
        Me.MdiParent = MainForm
        MainForm.Show()
    End Sub

    Public ReadOnly Property ReportType As Short
        Get
            ' Fixed value 3. It is passed to ISCustomized, GetCustomViewSelectedFields and the
            ' customize dialog, and it is the only type that SetReportFilterStatus acts on.
            Return 3
        End Get
    End Property

    Public ReadOnly Property WindowType() As Short
        Get
            Return 3
        End Get

    End Property


    ''' <summary>
    ''' Auto-implemented; the constructor sets it and the Resize handler reads it.
    ''' </summary>
    Public Property IsInitializing As Boolean

    ''' <summary>
    ''' Raised by the CurrentClassName, ReportName, ReportID and ConnectionObjectID setters when a
    ''' value really changes. cmdChangeReport_Click tests it to decide whether to collect data
    ''' again, and CollectData clears it after a load.
    ''' </summary>
    Public Property HasReportInfoChanged As Boolean

    Public Property CurrentHostName As String
        Get
            Return mstrCurrentHostName
        End Get
        Set(ByVal Value As String)
            mstrCurrentHostName = Value
        End Set
    End Property

    Public Property CurrentADObjectDisplayName As String
        Get
            Return mstrCurrentADObjectDisplayName
        End Get
        Set(ByVal Value As String)
            mstrCurrentADObjectDisplayName = Value
        End Set
    End Property


    Public Property CurrentADObjectClassName As String
        Get
            Return mstrCurrentADObjectClassName
        End Get

        Set(ByVal Value As String)
            ' A null or empty assignment is ignored and keeps the old value, so callers cannot
            ' clear this property. Only a different non-empty value raises HasReportInfoChanged;
            ' assigning the same value again does not trigger a reload.
            If Not String.IsNullOrEmpty(Value) Then
                If mstrCurrentADObjectClassName <> Value Then
                    mstrCurrentADObjectClassName = Value
                    HasReportInfoChanged = True
                End If
            End If
        End Set
    End Property

    Public Property CurrentReportName As String
        Get
            Return mystrCurrentReportName
        End Get
        Set(ByVal Value As String)
            ' Same rule as CurrentADObjectClassName: empty input is ignored and only a change
            ' raises HasReportInfoChanged.
            If Not String.IsNullOrEmpty(Value) Then
                If mystrCurrentReportName <> Value Then
                    mystrCurrentReportName = Value
                    HasReportInfoChanged = True
                End If
            End If
        End Set
    End Property

    Public Property CurrentReportID As String
        Get
            Return mstrCurrentReportID
        End Get
        Set(ByVal Value As String)
            ' Same rule: empty input is ignored and only a change raises HasReportInfoChanged. The
            ' report ID selects which saved filters LoadSavedFilters lists.
            If Not String.IsNullOrEmpty(Value) Then
                If mstrCurrentReportID <> Value Then
                    mstrCurrentReportID = Value
                    HasReportInfoChanged = True
                End If
            End If
        End Set
    End Property


    Public Property ReportDBName As String
        Get
            Return mstrReportDBName
        End Get
        Set(ByVal Value As String)
            mstrReportDBName = Value
        End Set
    End Property

    Public Property CurrentConnectionObjectID As String
        Get
            Return mstrConnectionObjectID
        End Get
        Set(ByVal Value As String)
            ' Same rule. A changed connection ID also changes the DC name that every tab key is
            ' built from, so filter state stored under the old key is no longer found.
            If Not String.IsNullOrEmpty(Value) Then
                If mstrConnectionObjectID <> Value Then
                    mstrConnectionObjectID = Value
                    HasReportInfoChanged = True
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the report setters, changing the domain name alone does not raise
    ''' HasReportInfoChanged.
    ''' </summary>
    Public Property CurrentDomainName As String
        Get
            Return mstrCurrentDomainName
        End Get
        Set(ByVal Value As String)
            mstrCurrentDomainName = Value
        End Set
    End Property

    ''' <summary>
    ''' Filled in Load and cmdChangeReport_Click from the connection's DNS domain name, or through
    ''' SetDNSNameforSelectedDomain. SetCaption reads it.
    ''' </summary>
    Private Property mstrDNSDomainName As String

    ''' <summary>
    ''' Declared as Object, but the setter stores it through CStr, so readers always get a string
    ''' back and callers CStr it again.
    ''' </summary>
    Public Property ReportTableName As Object
        Get
            Return mstrReportTableName
        End Get
        Set(ByVal Value As Object)
            mstrReportTableName = CStr(Value)
        End Set
    End Property


    Public Property ReportSQLQuery As String
        Get
            Return mstrReportSQLQuery
        End Get
        Set(ByVal Value As String)
            mstrReportSQLQuery = Value
        End Set
    End Property


    Public Property ReportViewerSQLQuery As String
        Get
            Return mstrReportViewerSQLQuery
        End Get
        Set(ByVal Value As String)
            mstrReportViewerSQLQuery = Value
        End Set
    End Property

    Public Property CurrentFilterName As String
        Get
            Dim strFilterName As String
            strFilterName = String.Empty
            ' Returns the combo text only when the selected item has item data 0, which
            ' LoadSavedFilters gives every saved filter. The "--No Filter Applied--" entry (item
            ' data -1) and an empty combo both yield an empty string. The setter writes
            ' mstrBuiltInQueriesCollectionIndex and does not change what the getter returns.
            If cboAdvancedFilters.Items.Count > 0 Then
                If VB6.GetItemData(cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then
                    strFilterName = cboAdvancedFilters.Text
                End If

            End If

            Return strFilterName
        End Get

        Set(ByVal Value As String)
            mstrBuiltInQueriesCollectionIndex = Value
        End Set
    End Property

    Public WriteOnly Property SetDNSNameforSelectedDomain As String
        Set(ByVal Value As String)
            mstrDNSDomainName = Value
        End Set
    End Property

    Public ReadOnly Property GetSelectedDomainName As String
        'Returns the report domain name
        Get
            Dim strDomainName As String
            strDomainName = String.Empty

            ' Simply CurrentDomainName; the empty-string initialisation is overwritten.
            strDomainName = CurrentDomainName
            Return strDomainName
        End Get
    End Property

    Public ReadOnly Property IsReportNodeSelected As Boolean
        Get
            ' Always True, so IsReportNodeSelected never blocks the toolbar and menu enabling
            ' rules; row counts decide them.
            Return True
        End Get
    End Property

    Public ReadOnly Property IsDomainSelected As Boolean
        Get
            ' Always False, so InvalidateMDIToolBar keeps the Connect As menu item disabled.
            Return False
        End Get
    End Property

    Public ReadOnly Property SelectedTab As String
        Get
            Dim strTab As String
            strTab = String.Empty
            ' Both text boxes must be non-blank, but the result comes from the properties. Display
            ' name "Users" and report "Inactive Accounts" give "Users-Inactive Accounts". A blank
            ' box gives an empty string, and then tab keys end in "-\forest\-".
            If Not String.IsNullOrEmpty(Trim(txtObjectName.Text)) And Not String.IsNullOrEmpty(Trim(txtReportName.Text)) Then
                strTab = CurrentADObjectDisplayName & "-" & CurrentReportName
            End If
            Return strTab
        End Get
    End Property

    Public ReadOnly Property ReportProgIDClassName As String
        Get
            ' Used by OpenCustomizeDialog to create the late-bound report class for the current
            ' object display name.
            Return GetProgIDClassNameForTab(CurrentADObjectDisplayName)
        End Get
    End Property

#End Region

#Region "ComboBox Events"

    Private Sub cboField_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboField.SelectedIndexChanged

        ' Guarded because clearing the combo raises this event with SelectedIndex -1. The selected
        ' field's item data is passed to pick its operators, and the first operator is then
        ' preselected.
        If cboField.SelectedIndex >= 0 Then
            Call mclsHTMLPresentation.LoadFilterOperatorsToCombo(cboOperator, CShort(VB6.GetItemData(cboField, cboField.SelectedIndex)))
            If cboOperator.Items.Count > 0 Then
                cboOperator.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub cmdApplyAdvFilter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApplyAdvFilter.Click
        'Get the filter query and run it on the underlying view to get
        'the desired report
        Dim blnIsConditionValid As Boolean
        Dim Con As Object = Nothing
        Dim objReportsList As ReportFilter = Nothing
        Dim rst As Object = Nothing
        Dim advFilterobj As SavedFilterManager
        Dim strfields As String = Nothing
        Dim strFilterName As String
        Dim strSQL As String
        Dim strFilterClause As String = String.Empty
        Dim strTabKey As String
        Dim strHostName As String
        Dim fromPortion As String
        Dim SQLWhereClause As String

        ' Verify a filter has been selected
        If cboAdvancedFilters.Items.Count > 0 Then

            ' The DC name of this form's connection. It is used both for the tab key and for the
            ' HostName condition that limits rows to this host.
            strHostName = gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, mstrConnectionObjectID)

            strTabKey = strHostName & "-\forest\-" & SelectedTab

            'If an advanced filter is selected then...
            If VB6.GetItemData(cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then
                ' The manager is given the application path, the report table and a where clause
                ' limited to this host; GetSQLQueryOfFilter then returns the saved filter's
                ' complete select statement in strFilterClause.
                advFilterobj = New SavedFilterManager
                advFilterobj.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, CurrentPath(""))
                advFilterobj.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyReportTableName, ReportTableName)

                SQLWhereClause = " where [HostName]=" & Quotes(strHostName)
                advFilterobj.SetInfo(SavedFilterManager.FilterProperty.FilterPropertySQLWhereClause, SQLWhereClause)

                If advFilterobj.GetSQLQueryOfFilter(cboAdvancedFilters.Text, CurrentReportID, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, ReportTypeEnum.ReportTypeObjectBasedForestReport, strFilterClause, False) Then

                    ' Appending "AND 1=2" returns no rows but still makes the database parse the
                    ' statement against the table. The filter counts as valid only if the
                    ' recordset opens, which catches fields that no longer exist in the report.
                    strSQL = strFilterClause & " AND 1=2" 'do not return anything, get the recordset for field names
                    ' If the connection cannot be opened, blnIsConditionValid keeps its default
                    ' False and the invalid-filter message is shown.
                    If OpenConnection(Con, ReportDBName) Then
                        If OpenRecordSet(rst, strSQL, Con, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, False) Then
                            blnIsConditionValid = True
                        Else
                            blnIsConditionValid = False
                        End If
                        CloseRecordset(rst, True)
                        CloseConnection(Con)
                    End If

                    If blnIsConditionValid Then
                        'Clear the combo boxes
                        If cboField.Items.Count > 0 Then
                            cboField.SelectedIndex = 0
                        End If
                        If cboOperator.Items.Count > 0 Then
                            cboOperator.SelectedIndex = 0
                        End If
                        txtValue.Text = String.Empty

                        SetGridPropertiesForTabType(ReportTypeEnum.ReportTypeObjectBasedForestReport, grdReportData)

                        ' With custom columns, everything from "from" onwards is kept and the
                        ' select list is replaced. For example, "Select [A],[B] from T where x"
                        ' with custom list "[A]" becomes "Select [A] from T where x". InStr here
                        ' is case-sensitive, so it matches only a lowercase "from".
                        If mblnIsCustomReport Then
                            Me.Tag = "C"
                            fromPortion = Mid(strFilterClause, InStr(strFilterClause, "from"))
                            If Not String.IsNullOrEmpty(mstrCustomFieldList) Then
                                strFilterClause = "Select " & mstrCustomFieldList & Space(1) & fromPortion
                            End If
                        Else
                            ' Without columns chosen in this session, a stored customization for
                            ' this report ID and type is looked up and its fields are spliced in
                            ' the same way.
                            If ISCustomized(CurrentReportID, ReportType) Then
                                Me.Tag = "C"

                                fromPortion = Mid(strFilterClause, InStr(strFilterClause, "from"))

                                If GetCustomViewSelectedFields(CurrentReportID, ReportType, strfields) Then
                                    strFilterClause = "Select " & strfields & Space(1) & fromPortion
                                End If
                            Else
                                Me.Tag = String.Empty
                            End If

                        End If


                        'Fill the grid
                        FillDGridEx(grdReportData, strFilterClause, ReportDBName, SelectedTab, DataGridViewColumnSortMode.Automatic, False)

                        'Sets current Report Data
                        Call SetDataAvailable()

                        Call InvalidateMDIToolBar(False)

                        ' Tag "C" marks custom columns; SetCustomized turns it into the checked
                        ' state of the customize button.
                        SetCustomized(Me.Tag.Contains("C"))

                        Call InvalidateToolBar(False)

                        strFilterName = cboAdvancedFilters.Text

                        ' The saved filter name is recorded for this report and any quick
                        ' condition is cleared, so a later CollectData replays only the saved
                        ' filter.
                        If CollectionContainsKey(marrSelectedADObjects, strTabKey, objReportsList) Then
                            objReportsList.SavedFilterName = strFilterName
                            objReportsList.QuickFilterCondition = String.Empty
                        Else
                            objReportsList = New ReportFilter
                            objReportsList.ReportIdentifier = strTabKey
                            objReportsList.SavedFilterName = strFilterName
                            Call UpdateCollectionofReportFilters(marrSelectedADObjects, objReportsList)
                        End If

                        ' Export and customize later work from this query, including any swapped
                        ' column list.
                        ReportViewerSQLQuery = strFilterClause
                    Else
                        MsgBox("An error occurred while applying the filter " & Quotes(cboAdvancedFilters.Text) & ". The filter is invalid and has not been applied. This is likely to happen if the fields in the filter do not match with the report.", MsgBoxStyle.Exclamation, "EVRENO")
                    End If
                End If

            Else

                ' "--No Filter Applied--" is selected. The stored saved filter name is cleared
                ' before CollectData, so SetReportFilterStatus does not call this handler again
                ' with the same filter.
                strFilterName = String.Empty

                If CollectionContainsKey(marrSelectedADObjects, strTabKey, objReportsList) Then
                    objReportsList.SavedFilterName = strFilterName
                End If

                CollectData(False)

            End If

            ' objReportsList is set only when an entry was found or created, so the status label
            ' changes only for reports with stored filter state.
            If Not objReportsList Is Nothing Then
                Call mthUpdateReportFilterStatus(objReportsList)
                objReportsList = Nothing
            End If

        End If

    End Sub

    Private Sub cmdApplyQuickFilter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApplyQuickFilter.Click
        Dim objReportsList As ReportFilter = Nothing

        'Shift the focus to the grid before processing, so that the user is not confused as to what the enter key does.
        grdReportData.Focus()

        Dim strSQLQuery As String
        Dim strTabKey As String
        Dim strDomainName As String
        Dim strFilterClause As String

        ' With an empty field combo (the grid had no rows when it was loaded), nothing is filtered
        ' and only the focus moves.
        If cboField.Items.Count > 0 Then
            ' Item data -1 on the field or operator combo is treated as "nothing chosen". An empty
            ' operator combo is rejected first through Or, but Or still evaluates GetItemData on
            ' the empty combo.
            If VB6.GetItemData(cboField, cboField.SelectedIndex) = -1 Then
                MsgBox("Select a field.", MsgBoxStyle.Exclamation, "EVRENO")
                Exit Sub
            ElseIf (cboOperator.Items.Count = 0) Or (VB6.GetItemData(cboOperator, cboOperator.SelectedIndex) = -1) Then
                MsgBox("Select an operator.", MsgBoxStyle.Exclamation, "EVRENO")
                Exit Sub
            End If

            If Not VB.Len(VB.Trim(txtValue.Text)) = 0 Then
                ' A field whose item data is 7 must have a value that IsDate accepts. A blank
                ' value skips this check.
                If VB6.GetItemData(cboField, cboField.SelectedIndex) = 7 Then
                    If Not IsDate(VB.Trim(txtValue.Text)) Then
                        MsgBox("The specified date is invalid.", MsgBoxStyle.Exclamation, "EVRENO")
                        Exit Sub
                    End If
                End If
            End If

            'Remove the value in AdvancedFilter dropdown
            If Me.cboAdvancedFilters.Items.Count > 0 Then
                ' Index 0 is the "--No Filter Applied--" entry, so applying a quick filter clears
                ' the saved filter selection; the two are never combined.
                Me.cboAdvancedFilters.SelectedIndex = 0
            End If

            ' GetFilterCriteria also receives the field combo itself when the field's item data is
            ' 0, and Nothing otherwise.
            If Not VB6.GetItemData(cboField, cboField.SelectedIndex) = 0 Then
                strSQLQuery = mclsHTMLPresentation.GetFilterCriteria(cboField.Text, CShort(VB6.GetItemData(cboField, cboField.SelectedIndex)), cboOperator.Text, VB.Trim(txtValue.Text), Nothing)
            Else
                strSQLQuery = mclsHTMLPresentation.GetFilterCriteria(cboField.Text, CShort(VB6.GetItemData(cboField, cboField.SelectedIndex)), cboOperator.Text, VB.Trim(txtValue.Text), cboField)
            End If

            strTabKey = gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, mstrConnectionObjectID) & _
                        "-" & "\forest\" & "-" & SelectedTab

            ' An existing entry is always overwritten, even with a blank value, which records that
            ' no quick filter is active, and its saved filter name is cleared. A new entry is
            ' created only for a non-blank value.
            If CollectionContainsKey(marrSelectedADObjects, strTabKey, objReportsList) Then
                objReportsList.SavedFilterName = String.Empty
                objReportsList.QuickFilterFieldName = cboField.Text
                objReportsList.QuickFilterOperator = cboOperator.Text
                objReportsList.QuickFilterCondition = VB.Trim(txtValue.Text)
            Else
                If Not String.IsNullOrEmpty(Trim(txtValue.Text)) Then
                    objReportsList = New ReportFilter
                    objReportsList.ReportIdentifier = strTabKey
                    objReportsList.QuickFilterFieldName = cboField.Text
                    objReportsList.QuickFilterOperator = cboOperator.Text
                    objReportsList.QuickFilterCondition = VB.Trim(txtValue.Text)
                    Call UpdateCollectionofReportFilters(marrSelectedADObjects, objReportsList)
                End If
            End If

            If Not objReportsList Is Nothing Then
                'On quick filter change update the report filter status
                Call mthUpdateReportFilterStatus(objReportsList)
            End If

            strDomainName = gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, mstrConnectionObjectID)
            ' Example: with fields "[Object Name],[Created]", table Objects and DC "DC1", the
            ' statement is "Select [Object Name],[Created] from Objects where [HostName]="
            ' followed by DC1 as quoted by Quotes. The criteria are appended inside "And ( … )"
            ' only when GetFilterCriteria returned text.
            strFilterClause = "Select " & mstrfieldslist & " from " & mstrReportTableName & " where [HostName]=" & Quotes(strDomainName)
            If Len(strSQLQuery) > 0 Then
                strFilterClause = strFilterClause & " And (" & strSQLQuery & ")" 'requery with filter only if there is a valid filter condition
            End If
            'Set the properties for the grid
            SetGridPropertiesForTabType(ReportTypeEnum.ReportTypeObjectBasedForestReport, grdReportData)

            'Fill the grid
            FillDGridEx(grdReportData, strFilterClause, mstrReportDBName, SelectedTab, DataGridViewColumnSortMode.Automatic, False)

            'Sets current Report Data
            Call SetDataAvailable()

            Call InvalidateMDIToolBar(False)

            Call SetCustomized(False)
            Call InvalidateToolBar(False)

            ' Stored so that export, e-mail and customize start from the filtered query.
            mstrReportViewerSQLQuery = strFilterClause
        End If

        objReportsList = Nothing
        cmdApplyQuickFilter.Focus()

    End Sub

    ''' <summary>
    ''' Builds the select list from the header texts. Headers "Object Name" and "Created" give
    ''' "[Object Name],[Created]", and a grid without columns gives an empty string. The Short loop
    ''' index limits this to 32767 columns.
    ''' </summary>
    Private Function GetSelectedFieldsFromGrid(ByRef GDFieldsList As DataGridView) As String

        Dim strFields As String
        strFields = String.Empty


        Dim lngFieldIndex As Short
        Dim strColumnNames As String
        strColumnNames = String.Empty


        'Selected from the List
        If GDFieldsList.ColumnCount > 0 Then
            strColumnNames = strColumnNames & "[" & GDFieldsList.Columns(0).HeaderText & "]"
            For lngFieldIndex = 1 To GDFieldsList.ColumnCount - 1
                strColumnNames = strColumnNames & ",[" & GDFieldsList.Columns(lngFieldIndex).HeaderText & "]"
            Next
        End If

        strFields = strColumnNames

        Return strFields
    End Function

    Private Sub cmdClearQuickFilter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClearQuickFilter.Click
        ' Only acts when there is a value to clear. Applying with an empty value stores the
        ' cleared state and reloads the unfiltered host query.
        If Len(VB.Trim(txtValue.Text)) <> 0 Then
            txtValue.Text = String.Empty
            Call cmdApplyQuickFilter_Click(cmdApplyQuickFilter, New System.EventArgs())
        End If
    End Sub

#End Region

#Region "ToolBar ButtonEvent"

    Private Sub FindData_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FindData.Click

        grdReportData.Focus()

        Dim objGrid As ReportSearcher
        Dim tblGridControl As System.Windows.Forms.DataGridView = grdReportData

        ' Highlighting from the previous search is removed before anything else, including when
        ' the search box is blank.
        tblGridControl.DefaultCellStyle.BackColor = CELL_DEFAULT_BACK_COLOR
        Call ClearGridDefaultBackColor(tblGridControl, CELL_DEFAULT_BACK_COLOR)

        Dim strSearchValue As String

        'Removes the extra space before and after the value entered by the user for finding in the grid.
        If VB.Len(VB.Trim(tbrFindValue.Text)) = 0 Then Exit Sub

        ' ReportSearcher is only called when the grid has at least one row.
        If tblGridControl.RowCount >= 1 Then

            strSearchValue = VB.Trim(tbrFindValue.Text)

            objGrid = New ReportSearcher

            objGrid.FindDataInReport(tblGridControl, strSearchValue)

            objGrid = Nothing
        End If
    End Sub

    Private Sub tbrFindValue_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles tbrFindValue.KeyPress
        Dim intKeyAscii As Integer

        intKeyAscii = AscW(eventArgs.KeyChar)
        ' Character 13 is Enter. Focus is set on the grid before the search so the found cell is
        ' scrolled into view, and returned to the search box afterwards.
        If intKeyAscii = 13 Then
            'When Enter is pressed on the find value box, focus is moved back to it only after the grid loads the found value,
            'so that the highlighted grid value is visible
            grdReportData.Focus()
            Call FindData_Click(FindData, New System.EventArgs())
            tbrFindValue.Focus()
        End If
        ' The key character is written back unchanged; the key is marked handled only if its code
        ' is 0.
        eventArgs.KeyChar = ChrW(intKeyAscii)
        If intKeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub txtValue_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtValue.KeyPress
        Dim intKeyAscii As Integer

        intKeyAscii = AscW(eventArgs.KeyChar)
        ' Enter applies the quick filter, with the same grid focus round-trip as the find box.
        If intKeyAscii = 13 Then
            'When Enter is pressed on the value box, focus is moved back to it only after the grid loads the filtered data,
            'so that the highlighted grid value is visible
            grdReportData.Focus()
            Call cmdApplyQuickFilter_Click(cmdApplyQuickFilter, New EventArgs())
            txtValue.Focus()
        End If
        eventArgs.KeyChar = ChrW(intKeyAscii)
        If intKeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Runs in two passes: the first Select Case checks whether the pressed button may act and
    ''' builds the filter settings, and the second opens the dialog or deletes.
    ''' </summary>
    Private Sub tbrAdvFilter_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles newfilter.Click, editfilter.Click, deletefilter.Click
        Dim blnProceed As Boolean
        Dim objButton As System.Windows.Forms.ToolStripItem = CType(eventSender, System.Windows.Forms.ToolStripItem)
        Dim enumFilterType As SavedFilterManager.FilterCategory = Nothing
        Dim objForestReport As Object
        Dim objAdvFilterInfo As ReportSettings = Nothing
        Dim frmFilterEditor As FilterEditorForm
        Dim objReportsList As ReportFilter
        Dim objFilterHelper As SavedFilterManager
        Dim strSQLQuery As String = ""
        objReportsList = Nothing
        frmFilterEditor = Nothing
        Dim strDomainName, strHostName, strProgIDClassName As String
        Dim strReportID As String = ""
        blnProceed = False
        Dim strTabKey, strSelectedDomainName, strTableName As String
        Dim varFieldsList As Object

        'Verify whether the selected action can be performed
        Select Case objButton.Name
            ' Delete needs a saved filter selected (item data 0), not the placeholder entry.
            Case "deletefilter"
                If cboAdvancedFilters.Items.Count > 0 Then
                    If VB6.GetItemData(cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then
                        blnProceed = True
                    End If
                End If
            ' Edit also needs an existing report database file and a filter that
            ' IsSavedFilterValid still accepts for this report, table, domain and connection.
            Case "editfilter"
                If cboAdvancedFilters.Items.Count > 0 Then
                    If VB6.GetItemData(cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then
                        If Not Len(Trim(mstrReportDBName)) = 0 Then
                            ' Dir returns an empty string when no file matches; the attribute mask
                            ' lets read-only, hidden and system files count as present.
                            If Not Len(Dir(mstrReportDBName, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then
                                If IsSavedFilterValid(cboAdvancedFilters.Text, ReportTypeEnum.ReportTypeObjectBasedForestReport, ReportDBName, CStr(ReportTableName), GetSelectedDomainName, CurrentConnectionObjectID, CurrentReportID) Then
                                    blnProceed = True
                                Else
                                    MsgBox("The filter " & Quotes(cboAdvancedFilters.Text) & " is no longer valid for this report. The filter cannot be edited. Delete this filter and create a new filter.", MsgBoxStyle.Exclamation, "EVRENO")
                                End If
                            End If
                        End If
                    End If
                End If
            ' A new filter only needs the report database file to exist.
            Case "newfilter"
                If Not Len(Trim(mstrReportDBName)) = 0 Then
                    If Not Len(Dir(mstrReportDBName, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then
                        blnProceed = True
                    End If
                End If
        End Select

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        If blnProceed Then
            'Prepare the filter information for the filter dialog
            objAdvFilterInfo = New ReportSettings
            strDomainName = GetSelectedDomainName
            strHostName = gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, mstrConnectionObjectID)
            strReportID = CurrentReportID
            objAdvFilterInfo.DomainName = strDomainName
            objAdvFilterInfo.HostName = strHostName
            objAdvFilterInfo.ReportID = strReportID
            objAdvFilterInfo.ReportType = ReportTypeEnum.ReportTypeObjectBasedForestReport
            strProgIDClassName = ReportProgIDClassName

            ' Late-bound through Object, so its members are resolved at run time.
            objForestReport = New EVRENOManager60.ForestReport()
            objForestReport.AppPath = CurrentPath("")
            objForestReport.AppInstallFolderPath = CurrentPath("")
            objForestReport.HostName = strHostName
            objForestReport.TargetHostName = strHostName
            objForestReport.DomainName = strDomainName
            objAdvFilterInfo.ReportDatabaseName = ReportDBName

            ' The default query becomes the dialog's base statement, and its where clause is cut
            ' from the first lowercase "where" to the end.
            strSQLQuery = objForestReport.DefaultQuery(strReportID, 3S, CurrentADObjectClassName)
            objAdvFilterInfo.DefaultSQLQuery = strSQLQuery
            strSQLQuery = Mid(strSQLQuery, InStr(strSQLQuery, "where"))
            objAdvFilterInfo.SQLWhereClause = strSQLQuery

            strSQLQuery = objForestReport.Fields(strReportID, 3S, CurrentADObjectClassName)
            objAdvFilterInfo.CommaSeparatedFieldsList = strSQLQuery

            strTableName = CStr(ReportTableName)
            objAdvFilterInfo.ReportTableName = strTableName

            varFieldsList = objForestReport.GetAllFields(strReportID, 3S, CurrentADObjectClassName)
            objAdvFilterInfo.FieldsList = varFieldsList

            objForestReport = Nothing
        End If

        Select Case objButton.Name
            Case "newfilter"
                If blnProceed Then
                    objAdvFilterInfo.Mode = SavedFilterManager.FilterEditMode.SavedFilterModeNew
                    objAdvFilterInfo.FilterType = SavedFilterManager.FilterCategory.FilterTypeUserDefinedObjectBasedForestReportFilter
                    System.Windows.Forms.Cursor.Current = Cursors.Default
                    frmFilterEditor = New FilterEditorForm
                    frmFilterEditor.gAdvFilterInfo = objAdvFilterInfo
                    frmFilterEditor.ShowDialog()

                    ' IsDirty shows that the dialog saved something. The combo is reloaded and the
                    ' new name selected unless the name matches the volatile name (compared
                    ' case-insensitively); the filter is applied either way.
                    If objAdvFilterInfo.IsDirty Then
                        If LCase(objAdvFilterInfo.FilterName) <> LCase("__@EVRENOVolatileFilter@__") Then
                            LoadSavedFilters(cboAdvancedFilters)
                            cboAdvancedFilters.Text = objAdvFilterInfo.FilterName
                        End If
                        cmdApplyAdvFilter_Click(cmdApplyAdvFilter, New System.EventArgs())
                        SetEnabilityOfQuickFilterControls(True)
                    End If
                End If

            Case "editfilter"
                If blnProceed Then
                    If cboAdvancedFilters.Items.Count > 0 Then
                        If VB6.GetItemData(cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then
                            objAdvFilterInfo.FilterName = cboAdvancedFilters.Text
                            objAdvFilterInfo.Mode = SavedFilterManager.FilterEditMode.SavedFilterModeEdit

                            objFilterHelper = New SavedFilterManager
                            objFilterHelper.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, CurrentPath(""))
                            ' GetSavedFilterType returns the category through its last argument.
                            ' FilterTypeUnknown means no stored filter with this name was found
                            ' for the report.
                            objFilterHelper.GetSavedFilterType(cboAdvancedFilters.Text, objAdvFilterInfo.ReportID, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, ReportTypeEnum.ReportTypeObjectBasedForestReport, enumFilterType)

                            If enumFilterType <> SavedFilterManager.FilterCategory.FilterTypeUnknown Then
                                objAdvFilterInfo.FilterType = enumFilterType
                                objFilterHelper = Nothing

                                System.Windows.Forms.Cursor.Current = Cursors.Default
                                frmFilterEditor = New FilterEditorForm
                                frmFilterEditor.gAdvFilterInfo = objAdvFilterInfo
                                frmFilterEditor.ShowDialog()

                                If objAdvFilterInfo.IsDirty Then
                                    ' Only a rename requires reloading the combo; the edited
                                    ' filter is applied in both cases.
                                    If LCase(cboAdvancedFilters.Text) <> LCase(objAdvFilterInfo.FilterName) Then
                                        LoadSavedFilters(cboAdvancedFilters)
                                        cboAdvancedFilters.Text = objAdvFilterInfo.FilterName
                                    End If
                                    cmdApplyAdvFilter_Click(cmdApplyAdvFilter, New System.EventArgs())
                                End If
                            Else
                                MsgBox("Unable to find the filter " & Quotes(cboAdvancedFilters.Text) & ".", MsgBoxStyle.Exclamation, "EVRENO")
                            End If
                        Else
                            MsgBox("Select a filter to edit.", MsgBoxStyle.Exclamation, "EVRENO")
                        End If
                    End If
                End If

            Case "deletefilter"
                System.Windows.Forms.Cursor.Current = Cursors.Default
                If cboAdvancedFilters.Items.Count > 0 AndAlso VB6.GetItemData(cboAdvancedFilters, cboAdvancedFilters.SelectedIndex) = 0 Then
                    objFilterHelper = New SavedFilterManager
                    objFilterHelper.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, CurrentPath(""))
                    objFilterHelper.GetSavedFilterType(cboAdvancedFilters.Text, objAdvFilterInfo.ReportID, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, ReportTypeEnum.ReportTypeObjectBasedForestReport, enumFilterType)

                    ' Only user-defined filters can be deleted. Built-in ones get an information
                    ' message, and unknown names get the not-found message.
                    If enumFilterType = SavedFilterManager.FilterCategory.FilterTypeUserDefinedObjectBasedForestReportFilter Then
                        If MsgBox("Do you want to delete the filter " & Quotes(cboAdvancedFilters.Text) & "?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                            objFilterHelper.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, CurrentPath(""))
                            ' The combo is reloaded only if the delete succeeded; the stored name,
                            ' filter controls and grid are reset either way.
                            If objFilterHelper.DeleteFilter(cboAdvancedFilters.Text, CurrentReportID, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, ReportTypeEnum.ReportTypeObjectBasedForestReport) Then
                                LoadSavedFilters(cboAdvancedFilters)
                            End If

                            strSelectedDomainName = GetSelectedDomainName
                            strTabKey = gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, mstrConnectionObjectID) & _
                                        "-" & "\forest\" & "-" & SelectedTab

                            ' The deleted filter's name is cleared from this report's stored state
                            ' so CollectData does not try to replay it.
                            If CollectionContainsKey(marrSelectedADObjects, strTabKey, objReportsList) Then
                                objReportsList.SavedFilterName = String.Empty
                                mthUpdateReportFilterStatus(objReportsList)
                            End If

                            SetEnabilityOfQuickFilterControls(True)
                            CollectData(False)
                        End If
                    ElseIf enumFilterType = SavedFilterManager.FilterCategory.FilterTypeAppDefinedCustomReportFilter Then
                        MsgBox(Quotes(cboAdvancedFilters.Text) & " is a built-in filter. A built-in filter cannot be deleted.", MsgBoxStyle.Information, "EVRENO")
                    ElseIf enumFilterType = SavedFilterManager.FilterCategory.FilterTypeUnknown Then
                        MsgBox("Unable to find the filter " & Quotes(cboAdvancedFilters.Text) & ".", MsgBoxStyle.Exclamation, "EVRENO")
                    End If
                Else
                    MsgBox("Select a filter to delete.", MsgBoxStyle.Exclamation, "EVRENO")
                End If
                objFilterHelper = Nothing
        End Select

        System.Windows.Forms.Cursor.Current = Cursors.Default
        objAdvFilterInfo = Nothing
        objForestReport = Nothing
    End Sub

#End Region

#Region "Form Events"

    Private Sub ForestReportForm_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        On Error GoTo ErrorHandler

        ' Activated sets the flag to True after Load has set it to False.
        mblnIsFormLoaded = True
        Call Me.Refresh()

ResumeLabel:
        Call InvalidateMDIToolBar(False)
        Exit Sub
ErrorHandler:
        ' Errors are logged and the MDI toolbar is still refreshed through the resume label.
        Call WriteToLog(Err.Number, Err.Description, "MODULE_NAME", "Form_Activate", "")
        Resume ResumeLabel

    End Sub

    Private Sub ForestReportForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        mblnIsFormLoaded = False

        'set the parent to the current instance of the main form
        MdiParent = MainForm

        Dim objImage As Bitmap

        If Not HasReportInfoChanged Then HasReportInfoChanged = False

        ' Each loaded instance is counted; FormClosed subtracts it again, and InvalidateMDIToolBar
        ' disables the menu items when the count is 0.
        giActiveWindowsCount = giActiveWindowsCount + 1

        objImage = MainForm.img16by16.Images.Item("reportwindow")
        Icon = ReportFunctions.IconFromBitmap(objImage)

        ' Pixel size; Reposition_Window runs through the Resize handler once IsInitializing is
        ' False.
        Size = New System.Drawing.Size(750, 365)

        grdReportData.ContextMenuStrip = MainForm.mnuContextMenuGrid
        lblReportTimeStamp.Text = ""
        lblReportStatus.Text = ""
        lblReportFilterStatus.Text = ""
        ' TwipsToPixelsY converts using the screen resolution; at 96 DPI one pixel is 15 twips, so
        ' 225 twips gives 15 pixels and the 400 twips below give 27 after CInt.
        lblReportFilterStatus.Height = CInt(VB6.TwipsToPixelsY(225))
        lblReportStatus.Height = CInt(VB6.TwipsToPixelsY(225))
        lblReportTimeStamp.Height = CInt(VB6.TwipsToPixelsY(225))
        lblReportTimeStamp.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000018)
        lblReportStatus.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000018)
        lblReportFilterStatus.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000018)
        lblReportStatus.Cursor = System.Windows.Forms.Cursors.Default
        mblnIsExportEmailOperation = False

        'Assign the Group by and Order by field
        mstrSortedColumnName = "."
        mstrSortedColumnOrder = "."

        lblDescription.Height = CInt(VB6.TwipsToPixelsY(400))

        SetToolBarButtonsImage(tbrAdvFilter, MainForm.ImgFilter)

        SetToolBarButtonsImage(tbrReport, MainForm.img16by16)
        ' The tab pages are removed and the tab control is used as a frame: the layout routines
        ' place the panel and grid inside its display rectangle.
        tabReportTabs1.TabPages.Clear()
        tabReportTabs1.DrawMode = TabDrawMode.OwnerDrawFixed

        ' With no columns and rows, the enabling routines that follow disable the filter and data
        ' buttons until CollectData fills the grid.
        grdReportData.Columns.Clear()
        grdReportData.ColumnCount = 0

        'Following is done for implementing tooltip for value field so
        'that on hover user understands how to specify wild cards
        Me.ToolTip1.SetToolTip(Me.txtValue, "Example 1: *Servers Example 2: AD?User*")

        ' This call must come first because SetEnabilityOfQuickFilterControls reads
        ' cboField.Enabled, which it sets.
        SetEnabilityOfAdvFilterControls(True)

        SetEnabilityOfQuickFilterControls(True)

        Call InvalidateToolBar(False)

        'Initialize the HTML presentation class
        mclsHTMLPresentation = New ReportDataSource()

        ' Created once; it keeps filter state across reloads of this window until FormClosed
        ' deletes it.
        If marrSelectedADObjects Is Nothing Then marrSelectedADObjects = New Collection

        ' The text boxes are filled from properties, so the caller must set them before the form
        ' loads; SelectedTab returns an empty string until both boxes are filled.
        txtReportName.Text = CurrentReportName

        txtServerName.Text = CurrentHostName
        txtObjectName.Text = CurrentADObjectDisplayName
        mstrDNSDomainName = gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName, CurrentConnectionObjectID)

    End Sub

    Private Sub ForestReportForm_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize

        ' suppress error while closing the form
        On Error Resume Next

        'If form is being initialized, then exit sub
        If Me.IsInitializing Then Exit Sub

        'Sets the position of labels,text and frames on window
        Call Reposition_Window(True)

    End Sub

    Private Sub ForestReportForm_FormClosed(ByVal eventSender As Object, ByVal eventArgs As FormClosedEventArgs) Handles MyBase.FormClosed

        Try
            mclsHTMLPresentation = Nothing
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            MainForm.sbrMain.Items.Item("msg").Text = "Performing cleanup..."

            ' The connection belongs to this window, so closing the form removes it from the
            ' global manager.
            gobjConnectionMGR.RemoveConnection(CurrentConnectionObjectID)

            ' DeleteCollection also sets the field to Nothing because the parameter is ByRef.
            Call DeleteCollection(marrSelectedADObjects)

            giActiveWindowsCount = giActiveWindowsCount - 1

            Call InvalidateMDIToolBar(False)

            MainForm.sbrMain.Items.Item("msg").Text = String.Empty
            System.Windows.Forms.Cursor.Current = Cursors.Default

        Catch excep As Exception

            WriteToLog(Err.Number, Err.Description, mcnsMODULE_NAME, "Unload", "")

        End Try

    End Sub

#End Region

#Region "Methods"

    Private Sub ResizeFrameAndPicture(ByRef Control As System.Windows.Forms.Control, ByRef lngButtonTopOffset As Single, ByRef lngButtonLeftOffset As Single)
        'resizes the components in response to design mode changes, move and resize events

        Call ResizeLeft(CSng(VB6.PixelsToTwipsX(FraBack.Left) + lngButtonTopOffset))

    End Sub

    Private Sub ResizeFrame(ByRef Control As System.Windows.Forms.Control, ByRef lngButtonTopOffset As Single, ByRef lngButtonLeftOffset As Single)
        'resizes the components in response to design mode changes, move and resize events

        Call ResizeLeft(CSng(VB6.PixelsToTwipsX(FraBack.Left) + lngButtonTopOffset))
    End Sub

    Private Sub LoadSavedFilters(ByRef cboFilters As System.Windows.Forms.ComboBox)

        On Error GoTo ErrorHandler

        Dim lngIndex As Short
        Dim clsFilterObj As SavedFilterManager
        Dim varFilters As Object = Nothing

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' The combo is always cleared. If GetSavedFilters fails or returns Nothing, it stays
        ' empty, and the enabling routines disable every saved-filter control.
        cboFilters.Items.Clear()
        clsFilterObj = New SavedFilterManager
        Call clsFilterObj.SetInfo(SavedFilterManager.FilterProperty.FilterPropertyAppPath, CurrentPath(""))
        If clsFilterObj.GetSavedFilters(CurrentReportID, SavedFilterManager.LookupField2.SavedFilterLookupFieldReportID, ReportTypeEnum.ReportTypeObjectBasedForestReport, varFilters) Then
            If Not IsNothing(varFilters) Then
                ' Index 0 is always the placeholder with item data -1; every saved filter added
                ' below has item data 0. The rest of the form relies on these values to tell the
                ' two apart.
                cboFilters.Items.Add("--No Filter Applied--")

                VB6.SetItemData(cboFilters, 0, -1)
                ' varFilters is a late-bound array, and UBound returns its last index.
                For lngIndex = 0 To UBound(varFilters)
                    cboFilters.Items.Add(New VB6.ListBoxItem(varFilters(lngIndex), 0))
                Next
            End If
        End If

        ' After any reload the placeholder is selected, so no saved filter is active until one is
        ' chosen or replayed.
        If cboFilters.Items.Count > 0 Then
            cboFilters.SelectedIndex = 0
        End If

CleanUp:
        clsFilterObj = Nothing

        If Not IsNothing(varFilters) Then
            varFilters = Nothing
        End If

        System.Windows.Forms.Cursor.Current = Cursors.Default
        Exit Sub
ErrorHandler:
        WriteToLog(Err.Number, Err.Description, mcnsMODULE_NAME, "LoadSavedFilters", "")
        ' On error the method logs and jumps to cleanup, which still restores the cursor; the
        ' combo may then be partly filled.
        Resume CleanUp

    End Sub

    Private Sub grdReportData_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles grdReportData.CellPainting
        ' Called for every painted cell; MergeDataGridColumn gets the current tab name with each
        ' event.
        Dim strSelectedTab As String = SelectedTab
        MergeDataGridColumn(grdReportData, e, strSelectedTab)
    End Sub

    Private Sub tbrReport_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles refreshdata.Click, export.Click, preview.Click, customize.Click, email.Click

        'Toolbar handler invokes different actions based on the clicked button

        Dim objButton As System.Windows.Forms.ToolStripItem = CType(eventSender, System.Windows.Forms.ToolStripItem)

        ' Export and e-mail re-run the stored SQL query, while preview uses the rows already in
        ' the grid.
        Select Case objButton.Name
            Case "refreshdata"
                Call CollectData(True)
            Case "export"
                Call ExportOrEmailCurrentReport(objButton.Name)
            Case "email"
                Call ExportOrEmailCurrentReport(objButton.Name)
            Case "customize"
                Call Me.OpenCustomizeDialog()
            Case "preview"
                Call ExportOrPrintCurrentReport(objButton.Name)
        End Select

    End Sub

    Public Sub ExportOrEmailCurrentReport(ByVal strAction As String)

        Call Me.Refresh()

        ' Starts from the query behind the current grid; an empty query is only logged.
        Dim strSQL As String = ReportViewerSQLQuery
        Dim strSortOrder As String = ""

        If Not String.IsNullOrEmpty(strSQL) Then
            Dim intSortClauseExists As Integer
            ' Only all-uppercase or all-lowercase "ORDER BY" counts as an existing sort clause.
            If strSQL.Contains("ORDER BY") OrElse strSQL.Contains("order by") Then
                intSortClauseExists = 1
            Else
                intSortClauseExists = 0
            End If
            ' Existing clause: nothing is added. Grid sorted by "Last Logon": " ORDER BY [Last
            ' Logon]" is appended. No grid sort: rows are ordered by [Object Name].
            If intSortClauseExists Then
                'the query already has a sort clause
            ElseIf Not IsNothing(grdReportData.SortedColumn) Then
                'there is no sort clause, there is a grid sort order applied, append the grid sort order to the select statement
                strSortOrder = grdReportData.SortedColumn.HeaderText.Trim()
                strSQL = strSQL & Space(1) & "ORDER BY [" & strSortOrder & "]"
            Else
                strSQL += Space(1) & "ORDER BY [Object Name]"
            End If
        End If


        If Not String.IsNullOrEmpty(strSQL) Then
            ' Compared case-insensitively, so the toolbar button names "export" and "email" match.
            If String.Compare(strAction, "Export", True) = 0 Then
                Call ShowExportViewer(strSQL, ReportConstants.ExportOrViewAction.ShowExportDialog, ReportDBName, "Forest Report-" & SelectedTab, mstrCurrentDomainName & "(" & mstrCurrentHostName & ")", "", False)
            ElseIf String.Compare(strAction, "email", True) = 0 Then
                Call ShowNewEmailDialog("Forest Report-" & SelectedTab, mstrCurrentDomainName & "(" & mstrCurrentHostName & ")", strSQL, ReportDBName, True, False, grdReportData.Rows.Count)
            End If
        Else
            WriteToLog(mcnsMODULE_NAME, "ExportOrEmailCurrentReport", "Unable to Export/E-mail Report. ExportQuery is empty for RS", 0, "", "")
        End If
    End Sub

    Public Sub ExportOrPrintCurrentReport(ByVal strAction As String)
        Dim dtReport As DataTable = Nothing
        Call Me.Refresh()

        ' The DataTable is copied from the grid, so previews show exactly the visible columns and
        ' rows, including the customized column set.
        If LoadDataFromGridToDataTable(grdReportData, dtReport) Then
            If Not dtReport Is Nothing Then
                If String.Compare(strAction, "Preview", True) = 0 Then
                    Call ShowReportViewerByDataTable(dtReport, ReportConstants.ExportOrViewAction.ShowReportViewWindow, "Forest Report-" & SelectedTab, mstrCurrentDomainName & "(" & mstrCurrentHostName & ")", "")
                ElseIf String.Compare(strAction, "Export", True) = 0 Then
                    Call ShowReportViewerByDataTable(dtReport, ReportConstants.ExportOrViewAction.ShowExportDialog, "Forest Report-" & SelectedTab, mstrCurrentDomainName & "(" & mstrCurrentHostName & ")", "")
                ElseIf String.Compare(strAction, "email", True) = 0 Then
                    Call SendEMailReport("Forest Report-" & SelectedTab, mstrCurrentDomainName & "(" & mstrCurrentHostName & ")", dtReport, True)
                End If
            End If
        Else
            WriteToLog("frmQuickReports", "tbrReport_ButtonClick", "Unable to Export/Print/E-mail. DataSet is Empty for RVM", 0, "", "")
        End If

    End Sub

    ''' <summary>
    ''' Called from the mouse (right-click coordinates) and from the Apps key, where X and Y default
    ''' to 0 and the menu opens at the grid's top-left corner.
    ''' </summary>
    Private Sub gridContextMenuAction(ByRef eblnContextMenuInvokedFrom As enumSourceControl, Optional ByRef MenuNode As System.Windows.Forms.TreeNode = Nothing, Optional ByRef X As Single = 0, Optional ByRef Y As Single = 0)

        ' Items unrelated to this report window are hidden or shown on MainForm's shared grid menu
        ' before it opens.
        If eblnContextMenuInvokedFrom = enumSourceControl.SourceControlGrid Then
            MainForm.PopupGridInsightDetailsItem.Visible = False
            MainForm.PopupGridSeparator2.Visible = False
            MainForm.PopupGridInsightOptionsItem.Visible = False
            MainForm.PopupGridNewWindowItem.Visible = False
            MainForm.PopupGridSeparator1.Visible = False
            MainForm.PopupGridRefreshItem.Enabled = True

            MainForm.ViewSeparator.Visible = True
            MainForm.ToolsMenuItem2.Visible = True

            grdReportData.Focus()
            grdReportData.ContextMenuStrip.Show(grdReportData, New Point(CInt(X), CInt(Y)))

        End If
    End Sub

    Private Sub SetEnabilityOfAdvFilterControls(Optional ByVal blnEnabled As Boolean = True)
        ' Enables the quick-filter row (field, operator, value and both buttons).
        Dim blnReportSelected As Boolean
        Dim blnIsGridPopulated As Boolean

        'Check if the grid has any data
        blnIsGridPopulated = (grdReportData.RowCount <> 0)

        ' Every control needs the flag, at least one grid row and a non-empty field combo. With an
        ' empty grid, all of them stay disabled whatever is passed.
        blnReportSelected = ((blnIsGridPopulated) And blnEnabled)

        'Dropdown and buttons related to quick filters
        Me.cboField.Enabled = ((Me.cboField.Items.Count <> 0) And blnReportSelected)
        Me.cboOperator.Enabled = ((Me.cboField.Items.Count <> 0) And blnReportSelected)
        Me.txtValue.Enabled = ((Me.cboField.Items.Count <> 0) And blnReportSelected)
        Me.cmdApplyQuickFilter.Enabled = ((Me.cboField.Items.Count <> 0) And blnReportSelected)
        Me.cmdClearQuickFilter.Enabled = ((Me.cboField.Items.Count <> 0) And blnReportSelected)

        ' IIf returns Object, so the colours go through OLE values: Window when enabled, Control
        ' when disabled.
        Me.cboField.BackColor = System.Drawing.ColorTranslator.FromOle(VB.IIf(Me.cboField.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))
        Me.cboOperator.BackColor = System.Drawing.ColorTranslator.FromOle(VB.IIf(Me.cboOperator.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))
        Me.txtValue.BackColor = System.Drawing.ColorTranslator.FromOle(VB.IIf(Me.txtValue.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))

    End Sub

    Private Sub SetEnabilityOfQuickFilterControls(Optional ByVal blnEnabled As Boolean = True)

        ' Manages the saved-filter combo and toolbar. It starts from disabled and depends on
        ' cboField.Enabled, so it must run after SetEnabilityOfAdvFilterControls.
        cboAdvancedFilters.Enabled = False
        tbrAdvFilter.Items.Item("newfilter").Enabled = False

        ' The combo is enabled only when it has entries, an object display name and a report name
        ' are set, and the quick-filter field combo is enabled.
        If cboAdvancedFilters.Items.Count > 0 Then
            If Not String.IsNullOrEmpty(Trim(CurrentADObjectDisplayName)) Then

                If Not String.IsNullOrEmpty(Trim(CurrentReportName)) Then
                    cboAdvancedFilters.Enabled = ((blnEnabled) And (Me.cboField.Enabled))
                Else
                    tbrAdvFilter.Items.Item("newfilter").Enabled = False
                End If
            End If
        End If

        If cboAdvancedFilters.Enabled Then
            cboAdvancedFilters.BackColor = System.Drawing.SystemColors.Window
        Else
            cboAdvancedFilters.BackColor = System.Drawing.SystemColors.Control
        End If

        ' These assignments replace whatever the two assignments above set for newfilter. All four
        ' saved-filter controls need the quick filter field combo to be enabled, so they stay
        ' disabled while the grid has no rows.
        tbrAdvFilter.Items.Item("newfilter").Enabled = ((blnEnabled) And (IsReportNodeSelected) And (Me.cboField.Enabled))
        ' Edit, delete and apply all need a non-empty saved filter combo, the flag and an enabled
        ' field combo.
        tbrAdvFilter.Items.Item("editfilter").Enabled = ((Me.cboAdvancedFilters.Items.Count <> 0) And blnEnabled) And (Me.cboField.Enabled)
        tbrAdvFilter.Items.Item("deletefilter").Enabled = ((Me.cboAdvancedFilters.Items.Count <> 0) And blnEnabled) And (Me.cboField.Enabled)
        Me.cmdApplyAdvFilter.Enabled = ((Me.cboAdvancedFilters.Items.Count <> 0) And blnEnabled) And Me.cboField.Enabled

    End Sub

    ''' <summary>
    ''' Adds the entry only if no entry already uses its lowercased key, and returns True only when
    ''' it did. An existing entry stays in place and is not replaced by the new object.
    ''' </summary>
    Private Function UpdateCollectionofReportFilters(ByRef ARReportsWithFiltersApplied As Collection, ByRef ARobjReportsFilterList As ReportFilter) As Boolean

        On Error Resume Next
        Dim strTabKey As String

        ' Nothing or an empty key source gives False and changes nothing.
        UpdateCollectionofReportFilters = False

        If ARReportsWithFiltersApplied Is Nothing Then Exit Function

        If ARobjReportsFilterList Is Nothing Then Exit Function

        Dim objExistingFilterList As ReportFilter

        strTabKey = LCase(ARobjReportsFilterList.ReportIdentifier)

        'Reset the error information.
        Err.Clear()

        'Try to retrieve a report filter details object from the collection using the unique key.
        objExistingFilterList = ARReportsWithFiltersApplied.Item(strTabKey)

        ' On Error Resume Next turns a missing key into a non-zero Err.Number, which is the signal
        ' to add.
        If Err.Number <> 0 Then

            'The report filter details object is not in the collection.  This may be the first time 
            'it has been looked up.
            Err.Clear()

            'Add the new report filter details object to the collection.
            Call ARReportsWithFiltersApplied.Add(ARobjReportsFilterList, strTabKey)
            UpdateCollectionofReportFilters = True
        End If
    End Function

    ''' <summary>
    ''' Finds a ReportFilter by tab key, case-insensitively, because all keys are stored lowercased.
    ''' On success FoundObject holds the stored object itself, so changes made by the caller persist
    ''' in the collection.
    ''' </summary>
    Private Function CollectionContainsKey(ByRef arrCol As Collection, ByRef strKeyToFind As String, ByRef FoundObject As ReportFilter) As Boolean

        On Error Resume Next
        ' FoundObject is reset first, so callers can test it for Nothing after a miss.
        FoundObject = Nothing

        CollectionContainsKey = False

        ' A blank key or an empty or missing collection returns False without a lookup.
        If Len(VB.Trim(strKeyToFind)) = 0 Then
            Exit Function
        End If

        If Not CollctionContainsItems(arrCol) Then
            Exit Function
        End If

        'Reset Error Information.
        Err.Clear()

        'Retrieving the object from collection using the key
        Dim objSelObjects As ReportFilter = arrCol.Item(LCase(strKeyToFind))

        ' Collection.Item raises an error for an unknown key; with Resume Next that becomes the
        ' "not found" result.
        If Err.Number = 0 Then
            'Search item is present in the collection.
            'Return the object as the object is passed by reference
            FoundObject = objSelObjects
            CollectionContainsKey = True
        End If

        Err.Clear()

    End Function

    ''' <summary>
    ''' False for Nothing or for a collection with zero items, True otherwise.
    ''' </summary>
    Private Function CollctionContainsItems(ByRef colCollection As Collection) As Boolean

        Dim blnContainItems As Boolean

        blnContainItems = False

        If (colCollection Is Nothing) Then
            CollctionContainsItems = blnContainItems
            Exit Function
        ElseIf colCollection.Count = 0 Then
            GoTo CleanUp
        End If

        blnContainItems = True

CleanUp:
        CollctionContainsItems = blnContainItems
    End Function

    Private Sub DeleteCollection(ByRef colCollection As Collection)
        'Deletes collection. Removes all items in the collection and releases the collection
        'object

        If (colCollection Is Nothing) Then
            Exit Sub
        End If

        'loop till there are no items in the collection
        Do While colCollection.Count > 0
            'Remove the first item from the collection
            colCollection.Remove(1)
        Loop

        ' colCollection is ByRef, so the caller's variable becomes Nothing as well.
        colCollection = Nothing

    End Sub

    Public Sub InvalidateToolBar(Optional ByRef blnDisableAllButtons As Boolean = False)

        'Enables or disables individual toolbar buttons  based on the condition

        Dim blnReportSelected As Boolean
        Dim blnDataandReportExists As Boolean

        'if disable all buttons is set, disable the buttons
        If blnDisableAllButtons Then
            refreshdata.Enabled = False
            customize.Enabled = False
            preview.Enabled = False
            export.Enabled = False
            email.Enabled = False
            tbrFindValue.Enabled = False
            FindData.Enabled = False
            tbrFindLabel.Enabled = False
        Else
            'check if the user has selected the report node before
            'enabling the buttons
            blnReportSelected = IsReportNodeSelected
            ' Customize, preview, export, e-mail and find need at least one row.
            blnDataandReportExists = (grdReportData.RowCount >= 1 And blnReportSelected)

            ' RowCount is never negative and IsReportNodeSelected is True, so refresh stays
            ' enabled even for an empty grid.
            refreshdata.Enabled = (grdReportData.RowCount >= 0) And blnReportSelected

            customize.Enabled = blnDataandReportExists
            preview.Enabled = blnDataandReportExists
            export.Enabled = blnDataandReportExists
            email.Enabled = blnDataandReportExists

            tbrFindValue.Enabled = blnDataandReportExists
            FindData.Enabled = blnDataandReportExists
            tbrFindLabel.Enabled = blnDataandReportExists
        End If

        ' The find box is greyed to match its enabled state.
        If tbrFindValue.Enabled Then
            tbrFindValue.BackColor = System.Drawing.SystemColors.Window
        Else
            tbrFindValue.BackColor = System.Drawing.SystemColors.Control
        End If

    End Sub

    Private Sub cmdChangeReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdChangeReport.Click
        Dim enumPrevConnectOption As ConnectionManager.ConnectionOption = Nothing

        On Error GoTo ErrorHandler

        Dim IsConnectionChanged As Boolean 'flag to track if the connection has changed or not
        Dim objConnectionObject As ReportPropertyStore = Nothing
        Dim clsSelectionInfo As ReportSelectionInfo
        Dim clsDomainSelectionInfo As DomainSelectionInfo
        Dim strPrevDCName As String
        Dim strPrevDomainName As String = ""
        strPrevDCName = ""
        Dim strConID, ReportID, strPrevADObjectName As String
        Dim strPrevUserName As String = ""

        'Hook Flag to catch the Connection Change
        IsConnectionChanged = False

        strPrevADObjectName = CurrentReportName

        ReportID = CurrentReportID

        strConID = CurrentConnectionObjectID

        ' The current connection settings are saved first so changes made in the wizard can be
        ' detected afterwards. If the lookup fails they stay empty, and then any domain returned
        ' counts as changed.
        If gobjConnectionMGR.GetConnectionObject(strConID, objConnectionObject) Then
            With objConnectionObject
                strPrevDomainName = CStr(.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName))
                strPrevDCName = CStr(.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName))
                strPrevUserName = CStr(.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName))
                enumPrevConnectOption = CType(.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption), ConnectionManager.ConnectionOption)
            End With
            objConnectionObject = Nothing
        End If

        ' The wizard starts from the current selection and returns its result through the same
        ' object.
        clsSelectionInfo = New ReportSelectionInfo()
        clsSelectionInfo.ADObjectDisplayName = CurrentADObjectDisplayName
        clsSelectionInfo.ADObjectClassName = CurrentADObjectClassName
        clsSelectionInfo.CustomReportName = CurrentReportName
        clsSelectionInfo.TargetServerName = CurrentHostName
        clsSelectionInfo.ConnectionObjectID = CurrentConnectionObjectID
        clsSelectionInfo.ReportID = CurrentReportID

        ForestReportsWizard.ReportSelectionInfoObject = clsSelectionInfo
        ' Modal: the wizard's result is available once ShowDialog returns.
        ForestReportsWizard.ShowDialog()
        ForestReportsWizard = Nothing
        'The ADObject may have been changed to a previously deleted ADObject.
        'So, the grid should be refreshed and the form caption changed.
        Me.Refresh()

        ' The values go through the property setters, so a real change to the report, ID, class or
        ' connection raises HasReportInfoChanged, while host and display name changes do not.
        If Not clsSelectionInfo.IsDialogCanceled Then
            CurrentReportName = clsSelectionInfo.CustomReportName
            CurrentReportID = clsSelectionInfo.ReportID
            CurrentHostName = clsSelectionInfo.TargetServerName
            CurrentADObjectDisplayName = clsSelectionInfo.ADObjectDisplayName
            CurrentADObjectClassName = clsSelectionInfo.ADObjectClassName
            txtReportName.Text = CurrentReportName

            txtServerName.Text = CurrentHostName
            txtObjectName.Text = CurrentADObjectDisplayName

            'Get the domain selection information object
            clsDomainSelectionInfo = clsSelectionInfo.DomainSelectionInfoObject

            ' Domain, DC name and user name are compared case-insensitively, then the connect
            ' option; the first difference marks the connection as changed. With no domain
            ' information, the connection is kept.
            If Not clsDomainSelectionInfo Is Nothing Then

                CurrentDomainName = clsDomainSelectionInfo.DomainName

                'If any domain selection or credentials changed then hook any one
                If Not (LCase(strPrevDomainName) = LCase(clsDomainSelectionInfo.DomainName)) Then
                    IsConnectionChanged = True
                Else
                    If Not (LCase(strPrevDCName) = LCase(clsDomainSelectionInfo.DCName)) Then
                        IsConnectionChanged = True
                    Else
                        If Not (LCase(strPrevUserName) = LCase(clsDomainSelectionInfo.UserName)) Then
                            IsConnectionChanged = True
                        Else
                            If Not (enumPrevConnectOption = clsDomainSelectionInfo.ConnectionOption) Then
                                IsConnectionChanged = True
                            End If
                        End If
                    End If
                End If

            End If

            ' Switching the connection ID raises HasReportInfoChanged through its setter, so a
            ' connection change alone also causes a reload.
            If IsConnectionChanged Then
                'The connection has changed, use the new connection object
                CurrentConnectionObjectID = clsDomainSelectionInfo.ConnectionObjectID
            End If

        End If

        ' Data is collected only when something that affects the report changed; a cancelled
        ' wizard or identical choices leave the grid as it is.
        If HasReportInfoChanged Then

            'Get the latest ConnectionObject by passing the new connection ID
            strConID = CurrentConnectionObjectID
            If gobjConnectionMGR.GetConnectionObject(strConID, objConnectionObject) Then
                'Now get the DNSDomainName of the new ADObject Using this connection
                'This will be used in subsequent operations that will be called form this method.
                mstrDNSDomainName = CStr(objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName))
                objConnectionObject = Nothing
            End If

            CollectData(False)
            HasReportInfoChanged = False

        End If

' Reached on success and after errors; it releases the wizard's domain information.
ExitProcedure:
        'Assign the DomainSelectionInfoObject object to nothing
        clsSelectionInfo.DomainSelectionInfoObject = Nothing

        clsSelectionInfo = Nothing

        Exit Sub

ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "MODULE_NAME", "cmdChangeReport_Click", "")
        Resume ExitProcedure
    End Sub

    ''' <summary>
    ''' Lays out controls top to bottom: toolbar, fraTools, FraBack filling down to the filter
    ''' frame, the tab control over FraBack, then the info panel with the grid beneath it inside the
    ''' tab's display area.
    ''' </summary>
    Private Sub Reposition_Window(ByVal Maximized As Boolean)

        'Arranges the position of controls with left,Top and width and height on window

        On Error Resume Next

        With Me
            .Refresh()

            ' Window redraw is frozen while controls move and released with handle 0 at the end,
            ' so intermediate positions are not painted.
            Call LockWindowUpdate(Me.Handle.ToInt32())

            With .fraTools
                .Width = Me.ClientRectangle.Width
                .Left = 0
                .Top = Me.tbrReport.Top + Me.tbrReport.Height
            End With

            With .FraBack
                .Top = Me.fraTools.Top + Me.fraTools.Height
                .Left = 0
                ' FraBack stops above fraFilter with a 4-pixel gap. For example, a client height
                ' of 500, fraFilter height 60 and top 80 give a height of 500 − 140 − 4 = 356.
                .Height = Me.ClientRectangle.Height - (Me.fraFilter.Height + .Top) - 4
                .Width = Me.ClientRectangle.Width - .Left
            End With

            With .tabReportTabs1
                .Top = FraBack.ClientRectangle.Y
                .Left = FraBack.Left
                .Height = FraBack.Height
                .Width = FraBack.Width

                ' A display area of 7 pixels or less (such as a window shrunk to its caption)
                ' skips the inner layout, which would otherwise produce negative sizes.
                If .DisplayRectangle.Height > 7 Then
                    fraReportInfoDisplayPanel.Left = .DisplayRectangle.Left
                    fraReportInfoDisplayPanel.Top = .Top + .DisplayRectangle.Top + 4
                    fraReportInfoDisplayPanel.Width = .DisplayRectangle.Width - 4
                    fraReportInfoDisplayPanel.BringToFront()

                    grdReportData.Left = .DisplayRectangle.Left
                    grdReportData.Top = fraReportInfoDisplayPanel.Top + fraReportInfoDisplayPanel.Height
                    grdReportData.Width = .DisplayRectangle.Width - 4
                    grdReportData.Height = .DisplayRectangle.Height - (fraReportInfoDisplayPanel.Height + 7)

                    ' With rows, the description frame spans the whole display area behind the
                    ' grid; without rows it covers just the grid area, where SetDataAvailable
                    ' shows "[No Data Available]".
                    If (grdReportData.RowCount >= 1) Then
                        FraDescription.Top = .Top + .DisplayRectangle.Top
                        FraDescription.Height = .DisplayRectangle.Height
                        FraDescription.Left = .DisplayRectangle.Left
                        FraDescription.Width = .DisplayRectangle.Width

                        lblDescription.Width = .DisplayRectangle.Width
                        grdReportData.BringToFront()
                    Else
                        FraDescription.Top = grdReportData.Top
                        FraDescription.Height = grdReportData.Height
                        FraDescription.Left = grdReportData.Left
                        FraDescription.Width = grdReportData.Width

                        lblDescription.Width = grdReportData.Width
                    End If

                    ' The three status labels sit in one row with 2-pixel gaps. For a panel 700
                    ' wide with the timestamp at left 0, the status label starts at 236, the
                    ' filter label at 405, and the filter label is 295 wide.
                    With lblReportTimeStamp
                        .Top = 1
                        .Width = 234
                    End With

                    With lblReportStatus
                        .Top = 1
                        .Left = (lblReportTimeStamp.Left + lblReportTimeStamp.Width) + 2
                        .Width = 167
                    End With

                    With lblReportFilterStatus
                        .Top = 1
                        .Left = (lblReportStatus.Left + lblReportStatus.Width) + 2
                        .Width = (fraReportInfoDisplayPanel.Width - lblReportFilterStatus.Left)
                    End With

                    ' The filter frame is pinned 4 pixels above the bottom edge and matches the
                    ' tab's display width.
                    fraFilter.Left = (FraBack.Left + 4)
                    fraFilter.Top = (Me.ClientRectangle.Height - fraFilter.Height) - 4
                    fraFilter.Width = .DisplayRectangle.Width
                End If
            End With

            Call LockWindowUpdate(0)
        End With

    End Sub

    ''' <summary>
    ''' Older layout path used by the two Resize helpers. It locks MainForm's window rather than
    ''' this form's and fits the tab control 55 pixels shorter than FraBack.
    ''' </summary>
    Private Sub ResizeLeft(ByRef sngLeft As Single)

        On Error Resume Next

        Me.Refresh()

        Call LockWindowUpdate(MainForm.Handle.ToInt32())

        With tabReportTabs1
            .Top = 0
            .Left = 0
            .Height = FraBack.Height - 55
            .Width = FraBack.Width
        End With

        With tabReportTabs1
            fraReportInfoDisplayPanel.Left = .DisplayRectangle.Left
            fraReportInfoDisplayPanel.Top = .DisplayRectangle.Top + 4
            fraReportInfoDisplayPanel.Width = .DisplayRectangle.Width - 4

            grdReportData.Left = .DisplayRectangle.Left
            grdReportData.Top = fraReportInfoDisplayPanel.Top + fraReportInfoDisplayPanel.Height
            grdReportData.Width = .DisplayRectangle.Width - 4
            grdReportData.Height = .DisplayRectangle.Height - (fraReportInfoDisplayPanel.Height + 7)

            ' Same rule as Reposition_Window: the description frame covers the whole tab area when
            ' there are rows, and only the grid area when there are none.
            If grdReportData.RowCount >= 1 Then
                FraDescription.Top = .Top + .DisplayRectangle.Top
                FraDescription.Height = .DisplayRectangle.Height
                FraDescription.Left = .DisplayRectangle.Left
                FraDescription.Width = .DisplayRectangle.Width
                lblDescription.Width = .DisplayRectangle.Width
            Else
                FraDescription.Top = grdReportData.Top
                FraDescription.Height = grdReportData.Height
                FraDescription.Left = grdReportData.Left
                FraDescription.Width = grdReportData.Width
                lblDescription.Width = grdReportData.Width
            End If

            lblReportTimeStamp.Top = 1
            ' One pixel narrower than in Reposition_Window, so the two layouts place the other
            ' labels 1 pixel apart.
            lblReportTimeStamp.Width = 233

            lblReportStatus.Top = 1
            lblReportStatus.Left = (lblReportTimeStamp.Left + lblReportTimeStamp.Width) + 2
            lblReportStatus.Width = 167

            lblReportFilterStatus.Top = 1
            lblReportFilterStatus.Left = (lblReportStatus.Left + lblReportStatus.Width) + 2
            lblReportFilterStatus.Width = (fraReportInfoDisplayPanel.Width - lblReportFilterStatus.Left)
        End With

        Call LockWindowUpdate(0)

    End Sub

    Private Sub grdReportData_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles grdReportData.MouseDown
        Dim clickedButton As System.Windows.Forms.MouseButtons = eventArgs.Button

        ' Only the right button opens the grid menu, at the click position in grid coordinates.
        If (clickedButton = System.Windows.Forms.MouseButtons.Right) Then
            Call gridContextMenuAction(enumSourceControl.SourceControlGrid, , eventArgs.X, eventArgs.Y)
        End If
    End Sub


    Private Sub grdReportData_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles grdReportData.KeyUp
        ' The Apps (menu) key opens the same menu from the keyboard.
        If eventArgs.KeyCode = System.Windows.Forms.Keys.Apps Then
            Call gridContextMenuAction(enumSourceControl.SourceControlGrid)
        End If
    End Sub

    Private Sub lblDescription_Refresh()
        lblDescription.Refresh()
    End Sub

    Private Sub lblReportStatus_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblReportStatus.Click
        Dim objReportInfo As ReportInfo = Nothing
        Dim strReportKey As String
        Dim strDomainName As String = GetSelectedDomainName


        ' Same key format as the filter state, "<DC>-\forest\-<SelectedTab>", used here to find
        ' the report's collection info.
        strReportKey = gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, mstrConnectionObjectID) & _
                       "-" & "\forest\" & "-" & SelectedTab

        ' SetReportInfo underlines this label only when the report has enumeration or report
        ' errors, so clicks on an undecorated status do nothing.
        If lblReportStatus.Font.Underline Then
            If gobjReportInfoMGR.GetReportInfoObject(strReportKey, objReportInfo) Then
                ' The error dialog opens only if errors are still recorded; otherwise the user is
                ' told to refresh.
                If objReportInfo.ADEnumerationErrorsCount <> 0 Or objReportInfo.ReportErrorsCount <> 0 Then
                    Call ShowErrorDialog(objReportInfo)
                Else
                    MsgBox("The report status for " & Quotes(SelectedTab) & " has changed since the last run. Please refresh the report to view the latest report data.", MsgBoxStyle.Information, "EVRENO")
                End If
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Main load path. It resets the window, lets PrepareForestReport fill the grid (with
    ''' blnRefreshData passed through), rebuilds the filter combos from the grid's columns, checks
    ''' stored filter state and replays it through SetReportInfo. Errors are only logged.
    ''' </summary>
    Public Sub CollectData(ByVal blnRefreshData As Boolean)

        Dim blnTabKey, blnValidAdvFilterExists, blnShowUserSelectedDomainCollection, blnReportSelected As Boolean
        Dim sngQuickFilterFieldDataType, sngQuickFilterOperatorDataType As Short
        Dim rstResults As Object = Nothing
        Dim objReportsList As ReportFilter = Nothing
        Dim varSourceControl As Object = Nothing
        Dim strAdvFilterName As String
        Dim strQuickFilterCondition As String = ""
        Dim strTabKey As String = ""
        Dim strFilterResultText As String = ""
        Dim strHostName As String = ""

        Try
            ' Verify the form has been loaded
            If Not String.IsNullOrEmpty(Trim(CurrentADObjectDisplayName)) And Not String.IsNullOrEmpty(Trim(CurrentHostName)) Then
                ' Runs only when both the object display name and the host name are set; otherwise
                ' only the cursor is reset.
                Call SetCaption()

                Call Reposition_Window(False)
                lblDescription.Text = String.Empty
                FraDescription.BringToFront()
                FraDescription.Refresh()
                fraReportInfoDisplayPanel.Visible = False
                fraReportInfoDisplayPanel.Refresh()
                ' Repaints before the possibly slow collection, so the user sees the cleared
                ' window.
                Me.Refresh()         'Forces the screen update before the report data is collected
                Call InvalidateMDIToolBar(False)
                Call SetCustomized(False)
                Call InvalidateToolBar(False)

                'Disable the filter controls
                Call SetEnabilityOfAdvFilterControls(False)

                ' Both groups are disabled during collection; SetEnabilityOfAdvFilterControls goes
                ' first because SetEnabilityOfQuickFilterControls reads cboField.Enabled.
                Call SetEnabilityOfQuickFilterControls(False)

                strAdvFilterName = CurrentFilterName

                'Set a default report description
                lblDescription.Text = String.Empty
                FraDescription.BringToFront()
                FraDescription.Refresh()
                blnReportSelected = True

                ' The form passes itself, so PrepareForestReport can fill this window's grid and
                ' settings for the current report ID and object class.
                Call PrepareForestReport(CurrentReportID, CurrentADObjectClassName, Me, blnRefreshData, blnReportSelected)

                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                cboField.Items.Clear()
                cboOperator.Items.Clear()
                txtValue.Text = String.Empty
                ' Reloading also selects the placeholder entry, so no saved filter is active until
                ' the replay below.
                LoadSavedFilters(cboAdvancedFilters)
                txtValue.Text = String.Empty

                blnShowUserSelectedDomainCollection = True

                ' The presentation helper needs the database and table set before it loads fields
                ' and builds conditions.
                mclsHTMLPresentation.ReportDatabaseName = mstrReportDBName

                'assign the ForestReportTableName to the Presentation class.
                mclsHTMLPresentation.ReportTableName = mstrReportTableName
                ' The quick-filter field list comes from the grid's headers, so an empty result
                ' leaves cboField empty and the filter controls disabled.
                If Me.grdReportData.RowCount > 0 Then
                    mstrfieldslist = GetSelectedFieldsFromGrid(grdReportData)
                    Call mclsHTMLPresentation.LoadFieldsToCombo(cboField, mstrfieldslist)

                End If

                ' Enabling is evaluated again now that the grid and field combo are filled.
                Call SetEnabilityOfAdvFilterControls(True)
                Call SetEnabilityOfQuickFilterControls(True)

                fraFilter.Visible = True
                fraFilter.BringToFront()
                If cboField.Items.Count > 0 Then
                    cboField.SelectedIndex = 0
                End If

                strHostName = gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName, mstrConnectionObjectID)
                ' Built the same way as in the apply handlers, so the lookup finds the entry they
                ' stored.
                strTabKey = strHostName & "-\forest\-" & SelectedTab

                blnTabKey = False

                If CollectionContainsKey(marrSelectedADObjects, strTabKey, objReportsList) Then

                    strFilterResultText = objReportsList.SavedFilterName

                    If Not String.IsNullOrEmpty(strFilterResultText) Then
                        ' A stored saved filter is checked against the current database, table,
                        ' domain, connection and report. An invalid one has its name cleared so it
                        ' is not replayed; the warning is shown after the cursor is reset.
                        blnValidAdvFilterExists = IsSavedFilterValid(strFilterResultText, ReportTypeEnum.ReportTypeObjectBasedForestReport, ReportDBName, CStr(ReportTableName), GetSelectedDomainName, CurrentConnectionObjectID, CurrentReportID)

                        'If a saved filter exists but is not valid, filter should not be applied. 
                        'but we'll still be showing the old filter name in drop downs and user can retry and delete the filter
                        If blnValidAdvFilterExists = False Then
                            objReportsList.SavedFilterName = String.Empty
                        End If
                    Else

                        ' Without a saved filter, a stored quick filter is replayed only if its
                        ' field and operator still appear in the freshly loaded combos, which
                        ' IsItemPresentInList reports through non-negative data types; otherwise
                        ' the stored quick filter is cleared.
                        strQuickFilterCondition = objReportsList.QuickFilterCondition
                        If Not String.IsNullOrEmpty(strQuickFilterCondition) Then

                            'reset combos, and apply filter on underlying data
                            IsItemPresentInList(cboField, objReportsList.QuickFilterFieldName, sngQuickFilterFieldDataType)
                            IsItemPresentInList(cboOperator, objReportsList.QuickFilterOperator, sngQuickFilterOperatorDataType)

                            If sngQuickFilterFieldDataType >= 0 And sngQuickFilterOperatorDataType >= 0 Then
                                blnTabKey = True
                            End If

                            If blnTabKey = False Then
                                objReportsList.QuickFilterCondition = String.Empty
                                objReportsList.QuickFilterFieldName = String.Empty
                                objReportsList.QuickFilterOperator = String.Empty
                            End If
                        End If
                    End If

                End If

                ' SetReportInfo fills the status labels and, through SetReportFilterStatus,
                ' re-applies the surviving saved or quick filter, which re-runs the grid query.
                Call SetReportInfo(strTabKey, blnShowUserSelectedDomainCollection, 3)  'apply saved/QF

                'Make the Report Info display panel visible
                fraReportInfoDisplayPanel.Visible = True

                'Make the HasReportInfoChanged flag to false.
                HasReportInfoChanged = False

            End If

            System.Windows.Forms.Cursor.Current = Cursors.Default

            ' The messages come after the reload so the grid is already up to date when the user
            ' sees them.
            If Not String.IsNullOrEmpty(strFilterResultText) Then
                If Not blnValidAdvFilterExists Then
                    MsgBox("An error occurred while applying the filter " & Quotes(strFilterResultText) & ". The filter is invalid and has not been applied. This is likely to happen if the fields in the filter do not match with the report.", MsgBoxStyle.Exclamation, "EVRENO")
                End If
            ElseIf Not String.IsNullOrEmpty(strQuickFilterCondition) And Not blnTabKey Then
                MsgBox("An error occurred while applying the filter condition specified by using Quick Filter. The filter condition is invalid and has not been applied. This is likely to happen if the fields in the filter condition do not match with the report.", MsgBoxStyle.Exclamation, "EVRENO")
            End If
        Catch ex As Exception
            Call WriteToLog(mcnsMODULE_NAME, "CollectData", ex.Message(), 0, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Only sets the filter label: "Filter: Applied" if the entry has a saved filter name or a
    ''' quick condition, otherwise "Filter: Not Applied". No data is reloaded.
    ''' </summary>
    Private Sub mthUpdateReportFilterStatus(ByRef ObjreportFilter As ReportFilter)

        Dim strSavedFilterName As String
        Dim strQuickFilterCondition As String

        'This sub will update only the filter status of the currently open report(Tab).
        'It will not collect data. It will check for savedfilters and quick filters,
        'and shows the status.

        strSavedFilterName = ObjreportFilter.SavedFilterName
        strQuickFilterCondition = ObjreportFilter.QuickFilterCondition


        If Not String.IsNullOrEmpty(strSavedFilterName) Or Not String.IsNullOrEmpty(strQuickFilterCondition) Then
            lblReportFilterStatus.Text = "Filter: Applied"
        Else
            lblReportFilterStatus.Text = "Filter: Not Applied"
        End If
    End Sub


    Private Sub SetReportInfo(ByVal strTabKey As String, ByVal blnIsReportSelected As Boolean, ByVal sngReportType As Short)
        Dim objReportInfo As ReportInfo = Nothing
        Dim strStatus As String

        ' If no report info exists for the key, the labels keep their old text and no filter is
        ' replayed.
        If gobjReportInfoMGR.GetReportInfoObject(strTabKey, objReportInfo) Then

            'Set report generation time
            lblReportTimeStamp.Text = "Generated on: " & objReportInfo.ReportGeneratedTimeStamp
            strStatus = objReportInfo.ReportCollectionStatus

            ' Any enumeration or report error replaces the collection status with "Completed with
            ' errors". The label turns blue with a hand cursor and is underlined when
            ' blnIsReportSelected is set, which lblReportStatus_Click checks.
            If objReportInfo.ADEnumerationErrorsCount <> 0 Or objReportInfo.ReportErrorsCount <> 0 Then
                lblReportStatus.Font = VB6.FontChangeUnderline(lblReportStatus.Font, blnIsReportSelected)
                lblReportStatus.ForeColor = Color.Blue
                lblReportStatus.Cursor = System.Windows.Forms.Cursors.Hand
                strStatus = "Completed with errors"
            Else
                lblReportStatus.Font = VB6.FontChangeUnderline(lblReportStatus.Font, False)
                lblReportStatus.ForeColor = System.Drawing.SystemColors.WindowText
                lblReportStatus.Cursor = System.Windows.Forms.Cursors.Default
            End If

            'Set report status
            lblReportStatus.Text = "Status: " & strStatus

            'Set report filter status
            SetReportFilterStatus(marrSelectedADObjects, strTabKey, sngReportType)
        End If
    End Sub


    Private Sub SetReportFilterStatus(ByRef ReportsWithFiltersApplied As Collection, ByVal strTabKey As String, ByVal intReportType As Short)

        Dim strCriteria As String
        Dim strFilterName As String
        Dim objReportsList As ReportFilter = Nothing

        ' Only type 3, the value this form passes, is handled; any other type leaves the filter
        ' state and label untouched.
        If intReportType = 3 Then
            If CollectionContainsKey(ReportsWithFiltersApplied, strTabKey, objReportsList) Then

                strFilterName = objReportsList.SavedFilterName

                ' A saved filter wins. Its name goes into the combo and the apply handler re-runs
                ' it, which updates the grid and the stored state again.
                If Not String.IsNullOrEmpty(strFilterName) Then
                    cboAdvancedFilters.Text = strFilterName
                    cmdApplyAdvFilter_Click(cmdApplyAdvFilter, New System.EventArgs())
                Else
                    ' Otherwise a stored quick filter is put back into the three inputs and
                    ' applied, but only when the field combo has entries.
                    strCriteria = objReportsList.QuickFilterCondition
                    If Not String.IsNullOrEmpty(strCriteria) Then
                        If cboField.Items.Count <> 0 Then
                            cboField.Text = objReportsList.QuickFilterFieldName
                            cboOperator.Text = objReportsList.QuickFilterOperator
                            txtValue.Text = objReportsList.QuickFilterCondition
                            Call cmdApplyQuickFilter_Click(cmdApplyQuickFilter, New System.EventArgs())
                        End If

                    End If
                End If
                Call mthUpdateReportFilterStatus(objReportsList)
            Else
                lblReportFilterStatus.Text = "Filter: Not Applied"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Example: object "Users", report "Inactive", DNS name "sales.local" and domain "SALES" give
    ''' "Users - Inactive (sales.local (SALES))". Without a DNS name the caption ends in "(SALES)",
    ''' and with neither name no suffix is added.
    ''' </summary>
    Public Sub SetCaption()
        'Sets the caption for the form

        On Error Resume Next
        Dim strDescription As String
        Dim strFormCaption As String = VB.Trim(CurrentADObjectDisplayName)

        strFormCaption = strFormCaption & " - " & VB.Trim(CurrentReportName)

        Text = strFormCaption

        strDescription = mstrDNSDomainName
        If Not String.IsNullOrEmpty(strDescription) Then
            strDescription = strDescription & " (" & CurrentDomainName & ")"
        Else
            strDescription = strDescription & CurrentDomainName
        End If

        If Not String.IsNullOrEmpty(strDescription) Then Text = Text & " (" & strDescription & ")"

    End Sub

    Public Sub OpenCustomizeDialog()
        Dim objReportClass As Object
        Dim objCustomInfo As EVRENO.CustomSelectionInfo
        Dim frmCustomize As EVRENO.frmCustomView
        Dim strSQL As String = String.Empty
        Dim strSelectedFields, strNewSQL As String
        Dim strWhereClause As String = String.Empty
        strNewSQL = String.Empty
        strSelectedFields = String.Empty
        Dim varAllFields, varSelectedFields As Object

        ' The report class is created late-bound from the ProgID class name, and its full field
        ' list becomes the dialog's default.
        objReportClass = CreateAppropriteClassObject(ReportProgIDClassName)
        objReportClass.AppPath = CurrentPath("")
        objReportClass.AppInstallFolderPath = CurrentPath("")
        varAllFields = objReportClass.GetAllFields(CurrentReportID, ReportType)

        objCustomInfo = New EVRENO.CustomSelectionInfo()
        objCustomInfo.DefaultFieldList = varAllFields

        'Fields currently shown in the grid
        strSelectedFields = GetSelectedFieldsFromGrid(grdReportData)

        ' Brackets are stripped from the grid's header list and the rest is split on commas, so
        ' "[A],[B]" becomes {"A","B"}. With no columns, every field starts selected.
        If Not String.IsNullOrEmpty(strSelectedFields) Then
            strSelectedFields = strSelectedFields.Replace("[", String.Empty)
            strSelectedFields = strSelectedFields.Replace("]", String.Empty)
            varSelectedFields = strSelectedFields.Split(","c)
            objCustomInfo.SelectedFieldList = varSelectedFields
        Else
            objCustomInfo.SelectedFieldList = varAllFields
        End If

        objCustomInfo.IsDirty = False
        objCustomInfo.ReportID = CurrentReportID
        objCustomInfo.ReportType = ReportType

        frmCustomize = New EVRENO.frmCustomView()
        frmCustomize.CustomViewSelectionInfo = objCustomInfo
        frmCustomize.ShowDialog(MainForm)

        ' IsDirty shows the dialog accepted a change. The new statement keeps the current query's
        ' where clause, cut from the first lowercase "where".
        If objCustomInfo.IsDirty Then
            strSQL = ReportViewerSQLQuery
            strWhereClause = Mid(strSQL, InStr(strSQL, "where"))

            If Not String.IsNullOrEmpty(objCustomInfo.CommaSeperatedSelectedFieldList) Then
                strNewSQL = "Select " & objCustomInfo.CommaSeperatedSelectedFieldList & " from " & ReportTableName
            End If

            If Not Len(Trim(strWhereClause)) = 0 Then
                ' The where text is added only if it really starts with "where", so the host and
                ' filter conditions carry over to the new column set.
                If strWhereClause.Trim().Substring(0, 5).ToLower() = "where" Then
                    strNewSQL = strNewSQL & Space(1) & strWhereClause
                End If
            End If

            ' ReportTypeUnknown is passed here, unlike the ObjectBased type the apply handlers
            ' pass.
            SetGridPropertiesForTabType(ReportTypeEnum.ReportTypeUnknown, grdReportData)

            FillDGridEx(grdReportData, strNewSQL, mstrReportDBName, SelectedTab, DataGridViewColumnSortMode.Automatic, False)

            Call SetDataAvailable()

            Call InvalidateMDIToolBar(False)

            If objCustomInfo.IsCustomized Then
                Me.Tag = "C"
            Else
                Me.Tag = String.Empty
            End If

            ' Remembered so a later saved filter keeps these columns in cmdApplyAdvFilter_Click.
            mblnIsCustomReport = objCustomInfo.IsCustomized
            mstrCustomFieldList = objCustomInfo.CommaSeperatedSelectedFieldList

            SetCustomized(Me.Tag.Contains("C"))

            Call InvalidateToolBar(False)

            ' Both queries are updated so export and later customizations start from the new
            ' column set.
            ReportSQLQuery = strNewSQL
            ReportViewerSQLQuery = strNewSQL
        End If
    End Sub

    Public Sub SetCustomized(ByRef ABFilteredFlag As Boolean)
        ' Checked shows "(Applied)" in normal text; unchecked shows the plain caption in red.
        If ABFilteredFlag Then
            customize.Checked = True
            customize.Text = "Add/Remove columns (Applied)"
            customize.ForeColor = System.Drawing.SystemColors.WindowText
        Else
            customize.Checked = False
            customize.Text = "Add/Remove columns"
            customize.ForeColor = System.Drawing.Color.Red
        End If
    End Sub

    Public Sub SetDataAvailable()

        ' Drawing is frozen while the grid or the "[No Data Available]" description is swapped in,
        ' and unfrozen at the end.
        LockWindowUpdate(Me.Handle.ToInt32())
        lblDescription.Text = ""
        lblDescription.Top = 21

        ' With at least one row, the grid, filter frame and info panel are brought forward. With
        ' none, the description frame takes the grid's exact bounds and the grid is hidden.
        If grdReportData.RowCount >= 1 Then
            grdReportData.Visible = True
            grdReportData.BringToFront()
            fraFilter.BringToFront()
            fraReportInfoDisplayPanel.Visible = True

            fraReportInfoDisplayPanel.BringToFront()
        Else
            lblDescription.Text = "[No Data Available]"
            FraDescription.Top = grdReportData.Top
            FraDescription.Height = grdReportData.Height
            FraDescription.Left = grdReportData.Left
            FraDescription.Width = grdReportData.Width

            grdReportData.Visible = False
            FraDescription.BringToFront()

        End If
        LockWindowUpdate(0)

    End Sub

    Public Sub InvalidateMDIToolBar(ByRef blnDisableAllButtons As Boolean)
        On Error Resume Next

        Dim blnIsDomainSelected As Boolean
        Dim blnReportRecordPresent As Boolean
        Dim blnDataPresent As Boolean
        Dim blnRecordsPresent As Boolean

        With MainForm

            ' With no open report windows, or when asked, the MainForm menu items tied to reports
            ' are disabled.
            If giActiveWindowsCount = 0 Or blnDisableAllButtons Then
                .mnuFileConnectAs.Enabled = False
                .mnuFileNewWindow.Enabled = False
                .mnuViewRefreshData.Enabled = False
                .ExitMenuItem.Enabled = False

                .mnuFileExport.Enabled = False
                .PasteMenuItem.Enabled = False
            Else
                ' RowCount is never negative, so blnDataPresent is always True; export and paste
                ' also need at least one row.
                blnDataPresent = grdReportData.RowCount >= 0
                blnRecordsPresent = (grdReportData.RowCount >= 1)

                .mnuFileNewWindow.Enabled = False

                blnReportRecordPresent = IsReportNodeSelected
                blnIsDomainSelected = IsDomainSelected

                ' IsDomainSelected always returns False here, so Connect As is always disabled
                ' from this form.
                If blnIsDomainSelected Then
                    .mnuFileConnectAs.Enabled = True
                Else
                    .mnuFileConnectAs.Enabled = False
                End If

                .ExitMenuItem.Enabled = blnDataPresent And blnReportRecordPresent
                .mnuViewRefreshData.Enabled = blnDataPresent And blnReportRecordPresent
                .mnuFileExport.Enabled = blnRecordsPresent And blnReportRecordPresent
                .PasteMenuItem.Enabled = blnRecordsPresent And blnReportRecordPresent
            End If
        End With
    End Sub

End Class
End Namespace
