' Shows Active Directory quick reports, or saved custom queries, as a tree, and loads the selected
' report into a grid with quick and saved filters. OnLoad builds the tree and selects the first
' node. Selecting a node raises AfterSelect, which uses the node's ImageKey and child count to
' decide whether it is a report leaf. For a leaf it calls CollectData, which fills the grid
' through ReportFunctions, then restores any filter kept in _savedFilters under a key built from
' the domain controller name and the tab. OnActivated can select a node by key once. Quick-filter
' state must be updated before advanced-filter state, because the advanced controls copy
' cboField.Enabled.
Imports EVRENOManager60.Support.Library
Imports EVRENOManager60.Support.Common
Imports EVRENOManager60.ADSystem.AD
Imports System.Runtime.InteropServices
Imports MelteRio.DataCOMClass
Imports EVRENOManager60.Support.I18N
Imports Reporting

Namespace EVRENO
Partial Public Class frmQuickReports
    Inherits System.Windows.Forms.Form

    '----Module level variables
    Private _reportType As ReportTypeEnum = ReportTypeEnum.QuickReport
    ''' <summary>
    ''' Set to False at the start of OnLoad and to True on every activation.
    ''' </summary>
    Private _isLoaded As Boolean = False
    Private _isCustomized As Boolean = False

    ''' <summary>
    ''' Runs on every activation, but the auto-select block runs only while AutoSelect is True, and
    ''' it clears the flag once the node has been selected.
    ''' </summary>
    Protected Overrides Sub OnActivated(e As EventArgs)
        MyBase.OnActivated(e)
        Dim strNodeKey As String
        Try
            strNodeKey = String.Empty
            _isLoaded = True
            InvalidateMDIToolBar(False)
            If AutoSelect Then
                strNodeKey = AutoSelectTreeNodeKey
                If Not String.IsNullOrEmpty(Trim(strNodeKey)) Then
                    If tvwEnterprise.Nodes.Count > 0 Then
                        ' If no node has the key, Find returns an empty array and indexing it
                        ' throws. The Catch then logs the error, and AutoSelect stays True, so the
                        ' next activation tries again.
                        tvwEnterprise.SelectedNode = tvwEnterprise.Nodes.Find(strNodeKey, True)(0)
                        ' Setting SelectedNode raises AfterSelect only when the node actually
                        ' changes. The explicit call makes sure the report loads even if the node
                        ' was already selected. For a quick-report node, a repeated run is skipped
                        ' because _loadedReportName already matches.
                        OnTreeViewAfterSelect(tvwEnterprise, New System.Windows.Forms.TreeViewEventArgs(tvwEnterprise.SelectedNode, System.Windows.Forms.TreeViewAction.ByMouse))
                    End If
                End If
                AutoSelect = False
            End If
        Catch ex As Exception
            ' A structured Catch also fills the VB Err object, so Err.Number and Err.Description
            ' describe ex here.
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "frmQuickReports", "Form_Activate", "")
        Finally
            ' Runs again in Finally so the MDI toolbar is refreshed after the auto-select, whether
            ' or not it failed.
            InvalidateMDIToolBar(False)
        End Try
    End Sub

    ''' <summary>
    ''' Always reports QuickReport, even when the form lists custom queries. The _reportType field
    ''' is what CollectData passes when it checks a saved filter.
    ''' </summary>
    Public ReadOnly Property ReportType() As ReportTypeEnum
        Get
            Return ReportTypeEnum.QuickReport
        End Get
    End Property

    ''' <summary>
    ''' Backed by _showCustomQueriesOnly. It must be set before the form loads, because OnLoad reads it to
    ''' pick the icon and build the tree.
    ''' </summary>
    Public Property ShowCustomQueriesOnly() As Boolean
        Get
            Return _showCustomQueriesOnly
        End Get
        Set(ByVal value As Boolean)
            _showCustomQueriesOnly = value
        End Set
    End Property

    ''' <summary>
    ''' The order matters. The icon, toolbars and empty grid are set up first, then the tree is
    ''' built. Selecting the first node at the end raises AfterSelect, which decides whether
    ''' anything is loaded.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Reset here and set again by OnActivated, which runs after the form has loaded.
        _isLoaded = False
        Me.Size = New System.Drawing.Size(750, 365)
        Dim strDNSDomainName As String
        ''***** SET TOOLBAR BUTTON ATTRIBUTES AND OBJECT VISIBILITY
        If ShowCustomQueriesOnly Then
            Me.Icon = ReportFunctions.IconFromBitmap(New System.Drawing.Bitmap(MainForm.img16by16.Images("Custom")))
        Else
            Me.Icon = ReportFunctions.IconFromBitmap(New System.Drawing.Bitmap(MainForm.img16by16.Images("quickreport")))
        End If
        ' Link the grid's right-click menu  to the grid control.
        Me.grdReportData.ContextMenuStrip = MainForm.mnuContextMenuGrid

        ' add the image list.
        ReportToolStrip.ImageList = MainForm.img16by16
        ' Increments the shared window counter kept in ReportConstants.
        ReportConstants.giActiveWindowsCount = ReportConstants.giActiveWindowsCount + 1
        Me.Refreshdata.ImageKey = "Refreshdata"

        Me.Export.ImageKey = "export"
        Me.Preview.ImageKey = "preview"
        Me.email.ImageKey = "email"

        tbrAdvFilter.ImageList = MainForm.ImgFilter
        Me.newfilter.ImageKey = "newfilter"
        Me.editfilter.ImageKey = "editfilter"
        Me.deletefilter.ImageKey = "deletefilter"

        Me.lblReportTimeStamp.Text = String.Empty
        Me.lblReportStatus.Text = String.Empty
        Me.lblReportFilterStatus.Text = String.Empty
        Me.lblReportStatus.Cursor = Cursors.Default

        ' Tab pages and grid columns are cleared so the form starts empty until a report node is
        ' selected.
        Me.tabReportTabs1.TabPages.Clear()
        ' Clear all columns from the Grid control.
        grdReportData.ColumnCount = 0
        HintToolTip.SetToolTip(txtValue, "Example 1: *Servers Example 2: AD?User*")
        ' With no rows in the grid, both filter updates leave their controls disabled, even though
        ' True is passed.
        UpdateQuickFilterState(True)
        UpdateAdvancedFilterState(True)
        FieldLoader = New ReportDataSource
        ' An existing _savedFilters collection is kept. CollectData clears it when SplitPanel is
        ' not yet visible.
        If _savedFilters Is Nothing Then
            _savedFilters = New Collection
        End If
        Dim lSettingName As ConnectionManager.ConnectionProperty = ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName
        ' The DNS name comes from the connection manager for the current connection. It is used
        ' only to label the domain node.
        strDNSDomainName = CStr(ReportConstants.gobjConnectionMGR.GetInfo(lSettingName, CurrentConnectionObjectID))
        If _showCustomQueriesOnly = False Then
            ReportFunctions.HostName = DirectoryServer
            ReportFunctions.DomainName = DefaultDomain
            ReportFunctions.UserName = _userName
            ReportFunctions.Password = _password
            'DNS Domain Name
            ReportFunctions.AddDomainToTree(tvwEnterprise, DefaultDomain, strDNSDomainName, False, "computers", ReportConstants.TreeviewReportType.TreeviewReportTypeQuickReports)
        Else
            ' Under a standard license no custom-query folder is added, so the tree stays empty.
            If Not StartupHelpers.gLicenseTypeValue = LicenseTypeEnum.LicenseTypeStandard Then
                tvwEnterprise.ImageList = MainForm.img16by16
                Dim objNode As TreeNode
                ' The "folder" image key marks this as the custom-query root. AfterSelect,
                ' SetCaption and SetDNSNameforSelectedDomain all test for it.
                objNode = tvwEnterprise.Nodes.Add("customqueries", DefaultDomain, "folder", "folder")
                If Not String.IsNullOrEmpty(strDNSDomainName) Then
                    ' A DNS name D and domain N give the text "D (N) - <Right click for new
                    ' query>".
                    objNode.Text = strDNSDomainName + " (" + objNode.Text + ") - <Right click for new query>"
                End If
                ' Tag keeps the plain domain name, because Text may have been changed above.
                objNode.Tag = DefaultDomain
                objNode.ContextMenuStrip = GridContextMenu
                AddCustomQueriestoTree(objNode)
            End If
        End If
        ' Setting SelectedNode raises AfterSelect for the first root. A root with children is
        ' never loaded as a report.
        tvwEnterprise.ExpandAll()
        If tvwEnterprise.Nodes.Count >= 1 Then
            tvwEnterprise.SelectedNode = tvwEnterprise.Nodes(0)
            tvwEnterprise.Nodes(0).Expand()
        End If
    End Sub

    ''' <summary>
    ''' Reads the custom query names stored for the current DirectoryServer and DefaultDomain in the
    ''' local settings database, and adds each one under DomainNode as a "dsquery" leaf. Any
    ''' exception is swallowed, so nodes added before a failure stay in the tree, and the domain
    ''' node is then left unexpanded.
    ''' </summary>
    Public Sub AddCustomQueriestoTree(ByVal DomainNode As System.Windows.Forms.TreeNode)
        Try
            Dim objNode As TreeNode
            Dim objConnection As Object 'ADODB.Connection
            Dim objRsDomains As Object 'ADODB.Recordset
            Dim strFileName, strSql As String
            objConnection = Nothing
            objRsDomains = Nothing
            strSql = ""
            strFileName = CurrentPath("EVRENOSettings.src")
            'If Visual EVRENO Setting file is found
            If Not String.IsNullOrEmpty(strFileName) Then
                If ReportFunctions.OpenConnection(objConnection, strFileName) Then
                    'Open the Recordset in forward read only mode 
                    If ReportFunctions.OpenRecordSet(objRsDomains, "SELECT [Custom Query Name] FROM [tblCustomQueryFieldsList] WHERE [Host Name] = " & ReportFunctions.Quotes(DirectoryServer) & " AND [Domain Name] = " & ReportFunctions.Quotes(DefaultDomain), objConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) Then
                        While Not objRsDomains.EOF
                            Err.Clear()
                            'Add a the connection node to tree
                            objNode = DomainNode.Nodes.Add("QCustom-" & objRsDomains("Custom Query Name").value, Trim(objRsDomains("Custom Query Name").value), "dsquery", "dsquery")
                            objNode.ContextMenuStrip = GridContextMenu
                            objRsDomains.MoveNext()
                        End While
                        ' The recordset is closed before the connection it was opened on.
                        Call ReportFunctions.CloseRecordset(objRsDomains, True)
                    End If
                    Call ReportFunctions.CloseConnection(objConnection)
                End If
            End If
            ' The node is expanded only if at least one query was added.
            If DomainNode.Nodes.Count > 0 Then
                DomainNode.Expand()
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Looks up a filter by key in a VB Collection. A missing key makes Item raise an error, and On
    ''' Error Resume Next turns that into Err.Number &lt;&gt; 0, so the function returns False with
    ''' rFilterData Nothing. A blank or whitespace key, or a collection without saved filters, also
    ''' returns False.
    ''' </summary>
    Private Function TryGetSavedFilter(ByRef XDataCollection As Collection, ByRef strID As String, ByRef rFilterData As ReportFilter) As Boolean
        On Error Resume Next
        rFilterData = Nothing
        TryGetSavedFilter = False
        If Len(Trim(strID)) = 0 Then
            Exit Function
        End If
        If Not HasSavedFilters(XDataCollection) Then
            Exit Function
        End If
        Err.Clear()
        Dim xFilterData As ReportFilter
        xFilterData = XDataCollection.Item(LCase(strID))
        If Err.Number = 0 Then
            rFilterData = xFilterData
            TryGetSavedFilter = True
        End If
        Err.Clear()
    End Function

    ''' <summary>
    ''' Gives the trimmed text of the selected node, or an empty string when nothing is selected.
    ''' CollectData puts it at the end of its saved-filter keys.
    ''' </summary>
    Public ReadOnly Property SelectedTab() As String
        Get
            Dim strTabName As String = String.Empty
            If tvwEnterprise.SelectedNode IsNot Nothing Then
                strTabName = Trim(tvwEnterprise.SelectedNode.Text)
            End If
            Return strTabName
        End Get
    End Property

    Public Property ReportSQLQuery() As String
        Get
            Return _reportSQLQuery
        End Get
        Set(ByVal value As String)
            _reportSQLQuery = value
        End Set
    End Property
    Public Property ReportViewerSQLQuery() As String
        Get
            Return _reportViewerSQLQuery
        End Get
        Set(ByVal value As String)
            _reportViewerSQLQuery = value
        End Set
    End Property
    ''' <summary>
    ''' Stored in _reportTableName, which CollectData passes to FieldLoader.ReportTableName.
    ''' </summary>
    Public Property ReportTableName() As String
        Get
            Return _reportTableName
        End Get
        Set(ByVal value As String)
            _reportTableName = value
        End Set
    End Property
    ''' <summary>
    ''' Finds the domain node for the selection. A "computers" or "folder" node is its own domain
    ''' node, and any other node, except "net", uses its parent. The DNS name is then put in front
    ''' of that node's text. For value D and text N the text becomes "D (N)".
    ''' </summary>
    Public WriteOnly Property SetDNSNameforSelectedDomain As String
        Set(ByVal value As String)
            Dim nParentNode As TreeNode = Nothing
            Dim strDomainName As String
            Dim lngRetCode As Integer
            If Not tvwEnterprise.SelectedNode Is Nothing Then
                'Get the domain name
                'See level of node selected in the tree.
                If tvwEnterprise.SelectedNode.ImageKey = "computers" OrElse tvwEnterprise.SelectedNode.ImageKey = "folder" OrElse tvwEnterprise.SelectedNode.ImageKey = "net" Then
                    lngRetCode = 0
                Else
                    lngRetCode = 1
                End If
                ' The Integer is read as a Boolean, so 1 takes the parent and 0 tests the node
                ' itself.
                If lngRetCode Then
                    ' See if the node is not the enterprise or the domain controller level
                    nParentNode = tvwEnterprise.SelectedNode.Parent
                Else
                    'Check if the treenode selected is domain(if computers, or the custom queries' domain folder, is selected).
                    If tvwEnterprise.SelectedNode.ImageKey = "computers" OrElse tvwEnterprise.SelectedNode.ImageKey = "folder" Then
                        nParentNode = tvwEnterprise.SelectedNode
                    End If
                End If
                ''Getting the domain name from node image text.
                strDomainName = nParentNode.Text
                If Not String.IsNullOrEmpty(value) Then
                    ' A "(" in the text means the DNS name was already added, so setting it twice
                    ' leaves the text unchanged. An empty value also leaves it unchanged.
                    If InStr(strDomainName, "(") = 0 Then
                        strDomainName = value + " (" + strDomainName + ")"
                        nParentNode.Text = strDomainName
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored in _reportDBName, which CollectData passes to FieldLoader.ReportDatabaseName.
    ''' </summary>
    Public Property ReportDBName() As String
        Get
            Return _reportDBName
        End Get
        Set(ByVal value As String)
            _reportDBName = value
        End Set
    End Property
    'Specify the tree node key which will then be automatically selected once Report Node is activated
    Public Property AutoSelectTreeNodeKey() As String
        Get
            Return _autoSelectTreeNodeKey
        End Get
        Set(ByVal value As String)
            _autoSelectTreeNodeKey = value
        End Set
    End Property
    Public Property IsInitializing() As Boolean
        Get
            Return _isInitializing
        End Get
        Set(ByVal value As Boolean)
            _isInitializing = value
        End Set
    End Property

    Public ReadOnly Property WindowType() As Short
        Get
            Return 7
        End Get
    End Property
    ''' <summary>
    ''' Read and cleared by OnActivated. It is set together with AutoSelectTreeNodeKey, so the node
    ''' with that key is selected on the next activation.
    ''' </summary>
    Public Property AutoSelect() As Boolean
        Get
            Return _autoSelect
        End Get
        Set(ByVal value As Boolean)
            _autoSelect = value
        End Set
    End Property

    ''' <summary>
    ''' Enables the quick-filter controls only when the grid has rows, cboField has items and
    ''' blnEnable is True. Passing False disables them all, whatever the data.
    ''' </summary>
    Private Sub UpdateQuickFilterState(Optional blnEnable As Boolean = True)
        Dim pfilterDoesNotApply As Boolean
        Dim blnEnableFilterOption As Boolean
        If grdReportData.RowCount <> 0 Then
            blnEnableFilterOption = True
        Else
            blnEnableFilterOption = False
        End If
        ' For example, 5 rows with blnEnable False gives False, so every control below is
        ' disabled.
        pfilterDoesNotApply = blnEnableFilterOption And blnEnable
        cboField.Enabled = cboField.Items.Count <> 0 And pfilterDoesNotApply
        cboOperator.Enabled = cboField.Items.Count <> 0 And pfilterDoesNotApply
        txtValue.Enabled = cboField.Items.Count <> 0 And pfilterDoesNotApply
        cmdApplyQuickFilter.Enabled = cboField.Items.Count <> 0 And pfilterDoesNotApply
        cmdClearQuickFilter.Enabled = cboField.Items.Count <> 0 And pfilterDoesNotApply
        ' Enabled combos and text boxes get the Window colour and disabled ones the Control
        ' colour, using OLE colour values. The buttons keep their own look.
        cboField.BackColor = ColorTranslator.FromOle(CInt(IIf(cboField.Enabled = True, ColorTranslator.ToOle(System.Drawing.SystemColors.Window), ColorTranslator.ToOle(System.Drawing.SystemColors.Control))))
        cboOperator.BackColor = ColorTranslator.FromOle(CInt(IIf(cboOperator.Enabled = True, ColorTranslator.ToOle(System.Drawing.SystemColors.Window), ColorTranslator.ToOle(System.Drawing.SystemColors.Control))))
        txtValue.BackColor = ColorTranslator.FromOle(CInt(IIf(txtValue.Enabled = True, ColorTranslator.ToOle(System.Drawing.SystemColors.Window), ColorTranslator.ToOle(System.Drawing.SystemColors.Control))))
    End Sub

    ''' <summary>
    ''' Must run after UpdateQuickFilterState, because every control here also needs
    ''' cboField.Enabled. Edit, delete and apply also need at least one saved filter in
    ''' cboAdvancedFilters.
    ''' </summary>
    Private Sub UpdateAdvancedFilterState(Optional blnEnable As Boolean = True)
        ' Both controls start disabled, so they stay off when their conditions below fail.
        cboAdvancedFilters.Enabled = False
        tbrAdvFilter.Items("newfilter").Enabled = False

        If cboAdvancedFilters.Items.Count > 0 Then
            If tvwEnterprise.SelectedNode IsNot Nothing Then
                cboAdvancedFilters.Enabled = blnEnable And cboField.Enabled
            End If
        End If

        If cboAdvancedFilters.Enabled = True Then
            cboAdvancedFilters.BackColor = System.Drawing.SystemColors.Window
        Else
            cboAdvancedFilters.BackColor = System.Drawing.SystemColors.Control
        End If
        ' New filters also need a report node to be selected, but not any existing saved filters.
        tbrAdvFilter.Items("newfilter").Enabled = blnEnable And IsReportNodeSelected And cboField.Enabled

        tbrAdvFilter.Items("editfilter").Enabled = (cboAdvancedFilters.Items.Count <> 0) And blnEnable And cboField.Enabled
        tbrAdvFilter.Items("deletefilter").Enabled = (cboAdvancedFilters.Items.Count <> 0) And blnEnable And cboField.Enabled
        cmdApplyAdvFilter.Enabled = (cboAdvancedFilters.Items.Count <> 0) And blnEnable And cboField.Enabled
    End Sub


#Region " Windows Form Designer generated code "
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Makes the form an MDI child of MainForm.
        MdiParent = MainForm
    End Sub
#End Region

#Region "Automation Events"
    ''' <summary>
    ''' Sorts the selection by ImageKey. A quick-report leaf has no children and an image key other
    ''' than "folder", "dsquery", "computers" or "net". It is loaded only when its name differs from
    ''' _loadedReportName. A "dsquery" leaf is always loaded. Any other node clears the report view.
    ''' </summary>
    Private Sub OnTreeViewAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterSelect
        Dim lngRetCode As Integer
        Dim strCurrentReportName As String = ""
        ' CollectData runs with IsNodeLocked True, so an AfterSelect raised while a report loads
        ' returns at once instead of starting another load.
        If IsNodeLocked Then
            Exit Sub
        End If
        If Not (tvwEnterprise.SelectedNode Is Nothing) Then
            'Get the domain name
            'See level of node selected in the tree.
            If tvwEnterprise.SelectedNode.ImageKey = "folder" OrElse Me.tvwEnterprise.SelectedNode.ImageKey = "dsquery" Then
                lngRetCode = 0
            Else
                lngRetCode = 1
            End If
            If lngRetCode Then
                ' See if the node is not the enterprise or the domain controller level
                If tvwEnterprise.SelectedNode.ImageKey = "computers" OrElse tvwEnterprise.SelectedNode.ImageKey = "net" OrElse tvwEnterprise.SelectedNode.GetNodeCount(True) <> 0 Then
                    'Do not collect the data.
                    lngRetCode = 0
                Else
                    lngRetCode = 1
                End If
                If lngRetCode Then
                    ' A node named "k" with the text "Users" gives "k-Users". Combining name and
                    ' text keeps two reports apart when they share a name or a text.
                    strCurrentReportName = Me.tvwEnterprise.SelectedNode.Name & "-" & tvwEnterprise.SelectedNode.Text
                    'Check if selected domain and selected report are the same as already active
                    If Not (Me._loadedReportName = strCurrentReportName) Then
                        'The user may have selected a new report which has not been queried earlier.
                        _loadedReportName = strCurrentReportName
                        ' Filter combos and text are cleared before loading, so nothing from the
                        ' previous report is left if CollectData fails.
                        RefreshReportView(True)
                        cboField.Items.Clear()
                        cboOperator.Items.Clear()
                        txtValue.Text = String.Empty
                        cboAdvancedFilters.Items.Clear()
                        IsNodeLocked = True
                        CollectData(True)
                        IsNodeLocked = False
                    End If
                Else
                    ' Clearing the name means that selecting a report again after a non-report
                    ' node runs it again.
                    _loadedReportName = ""
                    RefreshReportView(False)
                End If
            Else
                'Custom query is selected.
                If tvwEnterprise.SelectedNode.ImageKey <> "folder" AndAlso Me.tvwEnterprise.SelectedNode.ImageKey <> "dsquery" Then
                    lngRetCode = 0
                Else
                    lngRetCode = 1
                End If
                If lngRetCode Then
                    ' The custom-query root, or any node with children, only clears the view.
                    If tvwEnterprise.SelectedNode.ImageKey = "folder" OrElse tvwEnterprise.SelectedNode.GetNodeCount(True) <> 0 Then
                        lngRetCode = 0
                    Else
                        lngRetCode = 1
                    End If
                    If lngRetCode Then
                        RefreshReportView(True)
                        cboField.Items.Clear()
                        cboOperator.Items.Clear()
                        txtValue.Text = String.Empty
                        cboAdvancedFilters.Items.Clear()
                        IsNodeLocked = True
                        Call CollectData(True)
                        IsNodeLocked = False
                        ' Custom queries are never recorded as loaded, so selecting one again
                        ' always runs it again, and the next quick report selected also reloads.
                        _loadedReportName = ""
                    Else
                        _loadedReportName = ""
                        RefreshReportView(False)
                    End If
                End If
            End If
            ' Call the subroutine to set the caption for this object.
            Call SetCaption()
            UpdateQuickFilterState(True)
            ' When only custom queries are shown, saved filters stay disabled.
            UpdateAdvancedFilterState(Not ShowCustomQueriesOnly)
        End If
        InvalidateMDIToolBar(False)
        InvalidateToolBar(False)
    End Sub

    ' Used to bring the various data elements needed for the report onto the form.
    Public Sub CollectData(blnRefreshData As Boolean)
        Dim filterApplied As Boolean
        Dim blnFilterApplied As Boolean
        Dim blnRefreshStatus As Boolean
        Dim indexField As Short
        Dim indexOperator As Short
        Dim objFilter As ReportFilter = Nothing
        Dim strQueryDefinitionName As String
        Dim strReportTabName As String
        Dim strCondition As String = ""
        Dim CollectionKey As String
        Dim strFilterName As String = ""
        Dim strDomainName As String
        Dim szDomController As String
        Try
            If SplitPanel.Visible = False Then
                'The report window is opened for the first time.
                ClearCollection(_savedFilters)
            End If
            If tvwEnterprise.SelectedNode IsNot Nothing Then
                ' Toolbars and filters are all disabled while the report is prepared, and turned
                ' back on from the grid's state afterwards.
                InvalidateMDIToolBar(True)
                SetCustomized(False)
                InvalidateToolBar(True)
                UpdateQuickFilterState(False)
                UpdateAdvancedFilterState(False)
                ' A report under the custom-query folder uses the fixed tab name "Custom Queries".
                ' Any other report takes its tab name from the parent node's text through
                ' ReportFunctions.
                strReportTabName = If(tvwEnterprise.SelectedNode.Parent.ImageKey = "folder", "Custom Queries", ReportFunctions.GetProgIDClassNameForTab(Me.tvwEnterprise.SelectedNode.Parent.Text))
                strQueryDefinitionName = CurrentFilterName

                lblDescription.Text = String.Empty
                fraDescriptionPanel.Visible = True
                fraDescriptionPanel.BringToFront()
                fraDescriptionPanel.Refresh()
                ' Receives the node's Name, the tab name, this form and the refresh flag. Every
                ' step below reads the grid as it stands after this call.
                ReportFunctions.PrepareQuickReports(Me.tvwEnterprise.SelectedNode.Name, strReportTabName, Me, blnRefreshData, True)
                ShowDataOrNoDataMessage()
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                cboField.Items.Clear()
                cboOperator.Items.Clear()
                txtValue.Text = String.Empty
                LoadSavedFilters(cboAdvancedFilters)
                txtValue.Text = String.Empty
                blnRefreshStatus = True

                FieldLoader.ReportDatabaseName = _reportDBName
                FieldLoader.ReportTableName = _reportTableName

                ' Field names are read from the grid's column headers only when there are rows.
                ' Otherwise cboField stays empty and the quick-filter controls stay disabled.
                If Me.grdReportData.RowCount > 0 Then
                    FieldList = BuildColumnHeaderString(grdReportData)
                    FieldLoader.LoadFieldsToCombo(cboField, FieldList)
                End If
                UpdateQuickFilterState(True)
                UpdateAdvancedFilterState(Not ShowCustomQueriesOnly)
                fraFilter.Visible = True
                fraFilter.BringToFront()
                If cboField.Items.Count > 0 Then
                    cboField.SelectedIndex = 0
                End If
                strDomainName = GetSelectedDomainName
                Dim lSettingName As ConnectionManager.ConnectionProperty = ConnectionManager.ConnectionProperty.ConMGRPropertyDCName
                ' The key joins the domain controller name and the selected node text. "DC1" and
                ' "Users" give "DC1-Users".
                CollectionKey = CStr(ReportConstants.gobjConnectionMGR.GetInfo(lSettingName, ConnectionId) & "-" & SelectedTab)

                filterApplied = False
                ' A kept filter holds either a saved filter name, which is checked against the
                ' report's database, table, domain, connection and report ID, or a quick-filter
                ' condition, which needs both its field and its operator to be in the combos. A
                ' failed check clears that part of the kept filter, so the warning below appears
                ' only once.
                If TryGetSavedFilter(_savedFilters, CollectionKey, objFilter) Then
                    strFilterName = objFilter.SavedFilterName
                    If Not String.IsNullOrEmpty(strFilterName) Then
                        blnFilterApplied = ReportFunctions.IsSavedFilterValid(strFilterName, _reportType, ReportDBName, ReportTableName, GetSelectedDomainName, CurrentConnectionObjectID, CurrentReportID)
                        If Not blnFilterApplied Then
                            objFilter.SavedFilterName = String.Empty
                        End If
                    Else
                        strCondition = objFilter.QuickFilterCondition
                        If Not String.IsNullOrEmpty(strCondition) Then
                            ReportFunctions.IsItemPresentInList(cboField, objFilter.QuickFilterFieldName, indexField)
                            ReportFunctions.IsItemPresentInList(cboOperator, objFilter.QuickFilterOperator, indexOperator)
                            ' Both indexes must be zero or more, meaning both items were found.
                            If indexField >= 0 And indexOperator >= 0 Then
                                filterApplied = True
                            End If
                            If filterApplied = False Then
                                objFilter.QuickFilterCondition = String.Empty
                                objFilter.QuickFilterFieldName = String.Empty
                                objFilter.QuickFilterOperator = String.Empty
                            End If
                        End If
                    End If
                End If
                ' Custom queries use their own key form. "DC1" and query "Q" give
                ' "DC1-\custom\-Q".
                If strReportTabName = "Custom Queries" Then
                    Dim lSettingNameAlt As ConnectionManager.ConnectionProperty = ConnectionManager.ConnectionProperty.ConMGRPropertyDCName
                    szDomController = CStr(ReportConstants.gobjConnectionMGR.GetInfo(lSettingNameAlt, ConnectionId))
                    CollectionKey = szDomController & "-\custom\-" & SelectedTab
                    UpdateReportStatus(CollectionKey, blnRefreshStatus, ReportTypeEnum.CustomReport)
                Else
                    UpdateReportStatus(CollectionKey, blnRefreshStatus, ReportTypeEnum.QuickReport)
                End If

            End If

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            ' A saved-filter name takes precedence. The quick-filter warning shows only when there
            ' was no name, a condition was present and it could not be applied.
            If strFilterName <> "" Then
                If Not blnFilterApplied Then
                    MsgBox("An error occurred while applying the filter " & ReportFunctions.Quotes(strFilterName) & ". The filter is invalid and has not been applied. " &
                                                      "This is likely to happen if the fields in the filter do not match with the report." _
                                                        , MsgBoxStyle.Exclamation, "EVRENO")
                End If
            ElseIf Not String.IsNullOrEmpty(strCondition) And Not filterApplied Then
                MsgBox("An error occurred while applying the filter condition specified by using Quick Filter. The filter condition is invalid and has not been applied. " _
                          & "This is likely to happen if the fields in the filter condition do not match with the report." _
                           , MsgBoxStyle.Exclamation, "EVRENO")
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog("frmQuickReports", "CollectData", ex.Message, 0L, "", "")
        End Try

    End Sub

#End Region

#Region "Toolbar Buttons Clicks"

    ''' <summary>
    ''' True disables every report toolbar item. Otherwise Preview, Export, Customize, the
    ''' quick-filter box, Options and the count label need at least one grid row and a selected
    ''' report node.
    ''' </summary>
    Public Sub InvalidateToolBar(Optional ByRef blnDisableAllButtons As Boolean = False)
        ' Update Common Report Toolbar to enable options only when data has been gathered.
        Dim blnReportNodeSelected As Boolean
        Dim blnEnableFilterOption As Boolean
        If blnDisableAllButtons Then
            Refreshdata.Enabled = False
            customize.Enabled = False
            Preview.Enabled = False
            Export.Enabled = False
            email.Enabled = False
            QuickFilterTextBox.Enabled = False
            OptionsButton.Enabled = False
            FilterCountLabel.Enabled = False
        Else
            blnReportNodeSelected = IsReportNodeSelected
            blnEnableFilterOption = (grdReportData.RowCount >= 1) And blnReportNodeSelected
            ' RowCount is never negative, so Refresh depends only on a report node being selected.
            Refreshdata.Enabled = (grdReportData.RowCount >= 0) And (blnReportNodeSelected)
            customize.Enabled = blnEnableFilterOption
            Preview.Enabled = blnEnableFilterOption
            Export.Enabled = blnEnableFilterOption
            ' Email is offered only under the advanced license.
            If StartupHelpers.gLicenseTypeValue = LicenseTypeEnum.LicenseTypeAdvanced Then
                email.Enabled = blnEnableFilterOption
            Else
                email.Enabled = False
            End If
            QuickFilterTextBox.Enabled = blnEnableFilterOption
            OptionsButton.Enabled = blnEnableFilterOption
            FilterCountLabel.Enabled = blnEnableFilterOption
        End If
        ' The box's background follows its Enabled state, whichever branch set it.
        If QuickFilterTextBox.Enabled Then
            QuickFilterTextBox.BackColor = System.Drawing.SystemColors.Window
        Else
            QuickFilterTextBox.BackColor = System.Drawing.SystemColors.Control
        End If
    End Sub
#End Region
#Region "General"
    ''' <summary>
    ''' Builds the window caption as "node - parent". For a report leaf, the root node's text is
    ''' added in parentheses, except under the custom-query folder. Node "Users", parent "Accounts"
    ''' and root "R" give "Users - Accounts (R)".
    ''' </summary>
    Public Sub SetCaption()
        On Error Resume Next

        Dim strHostDomainName As String = ""
        Dim strCaption As String = Trim(tvwEnterprise.SelectedNode.Text)
        If tvwEnterprise.SelectedNode.Parent IsNot Nothing Then
            strCaption = strCaption & " - " & tvwEnterprise.SelectedNode.Parent.Text
        End If
        Me.Text = strCaption
        If tvwEnterprise.SelectedNode IsNot Nothing Then

            Dim lngRetCode As Integer
            ' Domain, network and folder nodes, and any node with children, get no domain suffix.
            If tvwEnterprise.SelectedNode.ImageKey = "computers" OrElse Me.tvwEnterprise.SelectedNode.ImageKey = "net" OrElse Me.tvwEnterprise.SelectedNode.ImageKey = "folder" OrElse tvwEnterprise.SelectedNode.GetNodeCount(True) <> 0 Then
                lngRetCode = 0
            Else
                lngRetCode = 1
            End If
            If lngRetCode Then
                strHostDomainName = tvwEnterprise.Nodes(0).Text
            End If
            ' An empty root text, or a parent that is the custom-query folder, leaves the caption
            ' without a suffix.
            If String.IsNullOrEmpty(strHostDomainName) OrElse tvwEnterprise.SelectedNode.Parent.ImageKey = "folder" Then
                lngRetCode = 0
            Else
                lngRetCode = 1
            End If
            If lngRetCode Then
                Me.Text = Me.Text & " (" & strHostDomainName & ")"
            End If
        End If

    End Sub

#End Region

End Class
End Namespace
