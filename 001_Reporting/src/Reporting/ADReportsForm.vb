Imports EVRENOManager60.Support.Common

Namespace Reporting
''' <summary>
''' The Object Reports window ("frmADReports"): the domain and its AD object types on the left, the
''' reports of the selected object type as tabs, and the report data in the grid. The data is
''' collected and loaded by ReportFunctions.ADFormNodeClicked.
''' </summary>
Partial Friend Class ADReportsForm

    Private Const mcnsMODULE_NAME As String = "frmADReports"

#Region "Private variables"

    Private mstrCurrentHostName As String
    Private mstrCurrentDomainName As String
    Private mstrConnectionObjectID As String
    Private mstrDNSDomainName As String
    Private mstrUserName As String
    Private mstrPassWord As String
    Private mstrActionPaneNodeKey As String
    Private mblnAutoSelect As Boolean
    Private mstrAutoSelectTreeNodeKey As String
    Private mstrAutoSelectReportID As String
    Private mstrReportDBName As String
    Private mstrReportTableName As String
    Private mstrReportSQLQuery As String
    Private mstrReportViewerSQLQuery As String
    Private mblnIsLoading As Boolean
    Private mblnLoaded As Boolean

    'Filters of this window; a new window of the same report gets a copy of them.
    Private mcolFilterItems As New Collection

#End Region

#Region "Properties"

    Public ReadOnly Property WindowType() As Short
        Get
            Return ReportConstants.ReportWindowKind.StandardReportWindow
        End Get
    End Property

    Public Property CurrentHostName() As String
        Get
            Return mstrCurrentHostName
        End Get
        Set(ByVal Value As String)
            mstrCurrentHostName = Value
        End Set
    End Property

    Public Property CurrentDomainName() As String
        Get
            Return mstrCurrentDomainName
        End Get
        Set(ByVal Value As String)
            mstrCurrentDomainName = Value
        End Set
    End Property

    Public Property CurrentConnectionObjectID() As String
        Get
            Return mstrConnectionObjectID
        End Get
        Set(ByVal Value As String)
            mstrConnectionObjectID = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return mstrUserName
        End Get
        Set(ByVal Value As String)
            mstrUserName = Value
        End Set
    End Property

    Public Property PassWord() As String
        Get
            Return mstrPassWord
        End Get
        Set(ByVal Value As String)
            mstrPassWord = Value
        End Set
    End Property

    ' The key of the action pane node that opened the window; its AD object is selected on load.
    Public Property ActionPaneNodeKey() As String
        Get
            Return mstrActionPaneNodeKey
        End Get
        Set(ByVal Value As String)
            mstrActionPaneNodeKey = Value
        End Set
    End Property

    ' Set for a new window of an open report: the tree node and the report tab to select on load.
    Public Property AutoSelect() As Boolean
        Get
            Return mblnAutoSelect
        End Get
        Set(ByVal Value As Boolean)
            mblnAutoSelect = Value
        End Set
    End Property

    Public Property AutoSelectTreeNodeKey() As String
        Get
            Return mstrAutoSelectTreeNodeKey
        End Get
        Set(ByVal Value As String)
            mstrAutoSelectTreeNodeKey = Value
        End Set
    End Property

    Public Property AutoSelectReportID() As String
        Get
            Return mstrAutoSelectReportID
        End Get
        Set(ByVal Value As String)
            mstrAutoSelectReportID = Value
        End Set
    End Property

    ' The report ID is the key of the selected report tab.
    Public ReadOnly Property CurrentReportID() As String
        Get
            If tabReportTabs1.TabPages.Count = 0 OrElse tabReportTabs1.SelectedTab Is Nothing Then Return String.Empty
            Return tabReportTabs1.SelectedTab.Name
        End Get
    End Property

    Public ReadOnly Property SelectedTab() As String
        Get
            If tabReportTabs1.TabPages.Count = 0 OrElse tabReportTabs1.SelectedTab Is Nothing Then Return String.Empty
            Return tabReportTabs1.SelectedTab.Text
        End Get
    End Property

    Public ReadOnly Property ReportProgIDClassName() As String
        Get
            If tvwEnterprise.SelectedNode Is Nothing Then Return String.Empty
            Return ReportFunctions.GetProgIDClassNameForTab(tvwEnterprise.SelectedNode.Text)
        End Get
    End Property

    Public Property ReportDBName() As String
        Get
            Return mstrReportDBName
        End Get
        Set(ByVal Value As String)
            mstrReportDBName = Value
        End Set
    End Property

    Public Property ReportTableName() As Object
        Get
            Return mstrReportTableName
        End Get
        Set(ByVal Value As Object)
            mstrReportTableName = CStr(Value)
        End Set
    End Property

    Public Property ReportSQLQuery() As String
        Get
            Return mstrReportSQLQuery
        End Get
        Set(ByVal Value As String)
            mstrReportSQLQuery = Value
        End Set
    End Property

    Public Property ReportViewerSQLQuery() As String
        Get
            Return mstrReportViewerSQLQuery
        End Get
        Set(ByVal Value As String)
            mstrReportViewerSQLQuery = Value
        End Set
    End Property

    Public WriteOnly Property SetDNSNameforSelectedDomain() As String
        Set(ByVal Value As String)
            mstrDNSDomainName = Value
        End Set
    End Property

    Public ReadOnly Property GetSelectedDomainName() As String
        Get
            Return mstrCurrentDomainName
        End Get
    End Property

#End Region

#Region "Form Events"

    Private Sub ADReportsForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim objNodes() As TreeNode

        ' Mono raises Load a second time for a form whose MdiParent is set in Load; that run is skipped.
        If mblnLoaded Then Exit Sub
        mblnLoaded = True
        Me.MdiParent = MainForm
        Me.Icon = System.Drawing.Icon.FromHandle(New System.Drawing.Bitmap(MainForm.img16by16.Images("reportwindow")).GetHicon)
        Me.grdReportData.ContextMenuStrip = MainForm.mnuContextMenuGrid
        tbrReport.ImageList = MainForm.img16by16
        refreshdata.ImageKey = "Refreshdata"
        export.ImageKey = "export"
        preview.ImageKey = "preview"
        email.ImageKey = "email"
        ReportConstants.giActiveWindowsCount = ReportConstants.giActiveWindowsCount + 1

        mstrDNSDomainName = CStr(ReportConstants.gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName, mstrConnectionObjectID))

        mblnIsLoading = True
        tabReportTabs1.TabPages.Clear()
        grdReportData.ColumnCount = 0
        ReportFunctions.AddDomainToTree(tvwEnterprise, mstrCurrentDomainName, mstrDNSDomainName, True, "computers", ReportConstants.TreeviewReportType.TreeviewReportTypeADObjectReports)
        tvwEnterprise.ExpandAll()
        mblnIsLoading = False

        ' A new window of an open report selects the same node and tab; a window opened from the
        ' action pane selects the node of that AD object.
        If mblnAutoSelect And Not String.IsNullOrEmpty(mstrAutoSelectTreeNodeKey) Then
            objNodes = tvwEnterprise.Nodes.Find(mstrAutoSelectTreeNodeKey, True)
        ElseIf Not String.IsNullOrEmpty(mstrActionPaneNodeKey) Then
            objNodes = tvwEnterprise.Nodes.Find(mstrActionPaneNodeKey, True)
        Else
            objNodes = Nothing
        End If
        If Not objNodes Is Nothing AndAlso objNodes.Length > 0 Then
            tvwEnterprise.SelectedNode = objNodes(0)
        End If

        Call SetCaption()
        Call InvalidateToolBar(False)
        Call InvalidateMDIToolBar(False)
    End Sub

    Private Sub ADReportsForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ReportConstants.giActiveWindowsCount = ReportConstants.giActiveWindowsCount - 1
        Call InvalidateMDIToolBar(False)
    End Sub

    Private Sub tvwEnterprise_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterSelect
        Dim objPages() As TabPage

        If mblnIsLoading Then Exit Sub
        mblnIsLoading = True
        ReportFunctions.AddTabsForADObject(Me, e.Node, tabReportTabs1)
        If mblnAutoSelect And Not String.IsNullOrEmpty(mstrAutoSelectReportID) Then
            objPages = tabReportTabs1.TabPages.Cast(Of TabPage)().Where(Function(p) String.Compare(p.Name, mstrAutoSelectReportID, True) = 0).ToArray()
            If objPages.Length > 0 Then tabReportTabs1.SelectedTab = objPages(0)
            mblnAutoSelect = False
        End If
        mblnIsLoading = False
        Call CollectData(False)
    End Sub

    Private Sub tabReportTabs1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabReportTabs1.SelectedIndexChanged
        If mblnIsLoading Then Exit Sub
        Call CollectData(False)
    End Sub

    Private Sub tbrReport_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles tbrReport.ItemClicked
        Select Case e.ClickedItem.Name
            Case "refreshdata"
                Call CollectData(True)
            Case "export"
                Call ExportOrEmailCurrentReport("Export")
            Case "preview"
                Call ExportOrPreviewCurrentReport()
            Case "email"
                Call ExportOrEmailCurrentReport("email")
            Case "customize"
                Call OpenCustomizeDialog()
            Case "FindData"
                Call FindInReport()
        End Select
    End Sub

    Private Sub tbrFindValue_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbrFindValue.KeyPress
        If e.KeyChar = Chr(13) Then Call FindInReport()
    End Sub

#End Region

#Region "Report"

    ''' <summary>
    ''' Collects (blnRefreshData) or loads the report of the selected tab for the selected AD object.
    ''' Nothing happens until an AD object with report tabs is selected.
    ''' </summary>
    Public Sub CollectData(ByVal blnRefreshData As Boolean)
        Try
            If tvwEnterprise.SelectedNode Is Nothing Then Exit Sub
            If String.IsNullOrEmpty(CurrentReportID) Then
                grdReportData.DataSource = Nothing
                grdReportData.RowCount = 0
                Call SetDataAvailable()
                Call InvalidateToolBar(False)
                Call InvalidateMDIToolBar(False)
                Exit Sub
            End If
            Call SetCaption()
            Call InvalidateToolBar(True)
            Call InvalidateMDIToolBar(True)
            Call SetCustomized(False)
            ReportFunctions.ADFormNodeClicked(CurrentReportID, ReportProgIDClassName, Me, blnRefreshData, True)
            Call SetCustomized(CStr(Me.Tag).Contains("C"))
            Call SetDataAvailable()
        Catch ex As Exception
            StartupHelpers.WriteToLog(mcnsMODULE_NAME, "CollectData", ex.Message, 0, "", "")
        End Try
        Call InvalidateToolBar(False)
        Call InvalidateMDIToolBar(False)
    End Sub

    Public Sub SetCaption()
        Dim strCaption As String = "Object Reports - " & mstrCurrentDomainName & " (" & mstrCurrentHostName & ")"
        If Not tvwEnterprise.SelectedNode Is Nothing AndAlso Not String.IsNullOrEmpty(SelectedTab) Then
            strCaption = strCaption & " - " & tvwEnterprise.SelectedNode.Text & "-" & SelectedTab
        End If
        Me.Text = strCaption
    End Sub

    Public Sub ExportOrEmailCurrentReport(ByVal strAction As String)
        Dim strSQL As String = ReportViewerSQLQuery
        Dim strReportName As String

        Call Me.Refresh()
        If String.IsNullOrEmpty(strSQL) Then
            StartupHelpers.WriteToLog(mcnsMODULE_NAME, "ExportOrEmailCurrentReport", "Unable to Export/E-mail Report. ExportQuery is empty for RS", 0, "", "")
            Exit Sub
        End If
        ' The grid's sort order is kept when the query has none.
        If Not (strSQL.Contains("ORDER BY") OrElse strSQL.Contains("order by")) Then
            If Not IsNothing(grdReportData.SortedColumn) Then
                strSQL = strSQL & Space(1) & "ORDER BY [" & grdReportData.SortedColumn.HeaderText.Trim() & "]"
            Else
                strSQL = strSQL & Space(1) & "ORDER BY [Object Name]"
            End If
        End If
        strReportName = tvwEnterprise.SelectedNode.Text & "-" & SelectedTab
        If String.Compare(strAction, "Export", True) = 0 Then
            ReportFunctions.ShowExportViewer(strSQL, ReportConstants.ExportOrViewAction.ShowExportDialog, ReportDBName, strReportName, mstrCurrentDomainName & "(" & mstrCurrentHostName & ")", "", False)
        ElseIf String.Compare(strAction, "email", True) = 0 Then
            ReportFunctions.ShowNewEmailDialog(strReportName, mstrCurrentDomainName & "(" & mstrCurrentHostName & ")", strSQL, ReportDBName, True, False, grdReportData.Rows.Count)
        End If
    End Sub

    Private Sub ExportOrPreviewCurrentReport()
        If String.IsNullOrEmpty(ReportViewerSQLQuery) Then Exit Sub
        ReportFunctions.ShowExportViewer(ReportViewerSQLQuery, ReportConstants.ExportOrViewAction.ShowReportViewWindow, ReportDBName, tvwEnterprise.SelectedNode.Text & "-" & SelectedTab, mstrCurrentDomainName & "(" & mstrCurrentHostName & ")", "", False)
    End Sub

    Private Sub FindInReport()
        Dim objSearcher As ReportSearcher
        If String.IsNullOrEmpty(Trim(tbrFindValue.Text)) Then Exit Sub
        objSearcher = New ReportSearcher
        objSearcher.FindDataInReport(grdReportData, tbrFindValue.Text)
        objSearcher = Nothing
    End Sub

    ''' <summary>
    ''' Lets the user choose the columns of the report and reloads the grid with them.
    ''' </summary>
    Public Sub OpenCustomizeDialog()
        Dim objReportClass As Object
        Dim objCustomInfo As EVRENO.CustomSelectionInfo
        Dim frmCustomize As EVRENO.frmCustomView
        Dim strSQL, strWhereClause As String
        Dim strNewSQL As String = String.Empty

        objReportClass = ReportFunctions.CreateAppropriteClassObject(ReportProgIDClassName)
        objReportClass.AppPath = CurrentPath("")
        objReportClass.AppInstallFolderPath = CurrentPath("")

        objCustomInfo = New EVRENO.CustomSelectionInfo()
        objCustomInfo.DefaultFieldList = objReportClass.GetAllFields(CurrentReportID, ReportConstants.ReportWindowKind.StandardReportWindow)
        objCustomInfo.SelectedFieldList = grdReportData.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.HeaderText).ToArray()
        objCustomInfo.IsDirty = False
        objCustomInfo.ReportID = CurrentReportID
        objCustomInfo.ReportType = ReportConstants.ReportWindowKind.StandardReportWindow

        frmCustomize = New EVRENO.frmCustomView()
        frmCustomize.CustomViewSelectionInfo = objCustomInfo
        frmCustomize.ShowDialog(MainForm)

        If objCustomInfo.IsDirty Then
            strSQL = ReportViewerSQLQuery
            strWhereClause = Mid(strSQL, InStr(strSQL, "where"))
            If Not String.IsNullOrEmpty(objCustomInfo.CommaSeperatedSelectedFieldList) Then
                strNewSQL = "Select " & objCustomInfo.CommaSeperatedSelectedFieldList & " from " & ReportTableName
            End If
            If Len(Trim(strWhereClause)) > 5 AndAlso strWhereClause.Trim().Substring(0, 5).ToLower() = "where" Then
                strNewSQL = strNewSQL & Space(1) & strWhereClause
            End If
            ReportFunctions.FillDGridEx(grdReportData, strNewSQL, mstrReportDBName, SelectedTab, DataGridViewColumnSortMode.Automatic, False)
            Me.Tag = IIf(objCustomInfo.IsCustomized, "C", String.Empty)
            Call SetCustomized(objCustomInfo.IsCustomized)
            Call SetDataAvailable()
            ReportSQLQuery = strNewSQL
            ReportViewerSQLQuery = strNewSQL
            Call InvalidateToolBar(False)
            Call InvalidateMDIToolBar(False)
        End If
    End Sub

    Public Sub SetCustomized(ByRef ABFilteredFlag As Boolean)
        If ABFilteredFlag Then
            customize.Checked = True
            customize.Text = "Add/Remove columns (Applied)"
        Else
            customize.Checked = False
            customize.Text = "Add/Remove columns"
        End If
    End Sub

    ''' <summary>
    ''' Shows the grid when it has rows, else the description frame with "[No Data Available]".
    ''' </summary>
    Public Sub SetDataAvailable()
        If grdReportData.RowCount >= 1 Then
            lblDescription.Text = String.Empty
            grdReportData.Visible = True
            grdReportData.BringToFront()
        Else
            If String.IsNullOrEmpty(lblDescription.Text) Then lblDescription.Text = "[No Data Available]"
            Call ResizeADReportWindow()
            grdReportData.Visible = False
            FraDescription.BringToFront()
        End If
    End Sub

    ' Lays the description frame over the grid's area.
    Public Sub ResizeADReportWindow()
        FraDescription.Bounds = grdReportData.Bounds
        lblDescription.Width = FraDescription.Width
    End Sub

    Public Sub InvalidateToolBar(Optional ByRef blnDisableAllButtons As Boolean = False)
        Dim blnDataExists As Boolean

        If blnDisableAllButtons Then
            refreshdata.Enabled = False
            blnDataExists = False
        Else
            refreshdata.Enabled = Not String.IsNullOrEmpty(CurrentReportID)
            blnDataExists = refreshdata.Enabled And grdReportData.RowCount >= 1
        End If
        customize.Enabled = blnDataExists
        preview.Enabled = blnDataExists
        export.Enabled = blnDataExists
        email.Enabled = blnDataExists
        tbrFindValue.Enabled = blnDataExists
        FindData.Enabled = blnDataExists
        tbrFindLabel.Enabled = blnDataExists
    End Sub

    Public Sub InvalidateMDIToolBar(ByRef blnDisableAllButtons As Boolean)
        Dim blnReportSelected As Boolean
        Dim blnRecordsPresent As Boolean

        On Error Resume Next
        With MainForm
            If ReportConstants.giActiveWindowsCount = 0 Or blnDisableAllButtons Then
                .mnuFileConnectAs.Enabled = False
                .mnuFileNewWindow.Enabled = False
                .mnuViewRefreshData.Enabled = False
                .mnuFileExport.Enabled = False
            Else
                blnReportSelected = Not String.IsNullOrEmpty(CurrentReportID)
                blnRecordsPresent = grdReportData.RowCount >= 1
                .mnuFileConnectAs.Enabled = True
                .mnuFileNewWindow.Enabled = blnReportSelected
                .mnuViewRefreshData.Enabled = blnReportSelected
                .mnuFileExport.Enabled = blnReportSelected And blnRecordsPresent
            End If
        End With
    End Sub

    Public Function GetSelectedTreeNodeKey() As String
        If tvwEnterprise.SelectedNode Is Nothing Then Return String.Empty
        Return tvwEnterprise.SelectedNode.Name
    End Function

#End Region

#Region "Filter items"

    Public Sub AddFilterItemToFilterList(ByRef objFilterItem As ReportFilter)
        If Not objFilterItem Is Nothing Then mcolFilterItems.Add(objFilterItem)
    End Sub

    ''' <summary>
    ''' Starts an enumeration of the filter items: lngAvailableCount is set to their number, and
    ''' False means there is none to read.
    ''' </summary>
    Public Function OpenFilterEnum(ByRef lngAvailableCount As Short) As Boolean
        lngAvailableCount = mcolFilterItems.Count
        Return lngAvailableCount > 0
    End Function

    ''' <summary>
    ''' Returns the next filter item and counts lngAvailableCount down; once every item was read it
    ''' sets lngAvailableCount to -1 and returns Nothing.
    ''' </summary>
    Public Function GetNextFilterItem(ByRef lngAvailableCount As Short) As ReportFilter
        If lngAvailableCount <= 0 Then
            lngAvailableCount = -1
            Return Nothing
        End If
        GetNextFilterItem = mcolFilterItems.Item(mcolFilterItems.Count - lngAvailableCount + 1)
        lngAvailableCount = lngAvailableCount - 1
    End Function

#End Region

End Class
End Namespace
