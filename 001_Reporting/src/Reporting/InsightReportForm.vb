Imports EVRENOManager60.Support.Common

Namespace Reporting
''' <summary>
''' The Insight Reports window ("frmInsightReports"): the domain and its AD object types on the
''' left, and the insight summary of the selected object type in the grid, one row per insight item.
''' The items are collected and shown by ReportFunctions.InsightReportFormNodeClicked.
''' </summary>
Partial Friend Class InsightReportForm

    Private Const mcnsMODULE_NAME As String = "frmInsightReports"

#Region "Private variables"

    Private mstrCurrentHostName As String
    Private mstrCurrentDomainName As String
    Private mstrConnectionObjectID As String
    Private mstrDNSDomainName As String
    Private mstrUserName As String
    Private mstrPassWord As String
    Private mstrActionPaneNodeKey As String
    Private mstrReportDBName As String
    Private mstrReportTableName As String
    Private mstrReportSQLQuery As String
    Private mstrReportViewerSQLQuery As String
    Private mblnIsLoading As Boolean
    Private mblnLoaded As Boolean

    'The insight items of the selected AD object, filled by the report class's Collect.
    Private mvarInsightReportItemObjects As Object

#End Region

#Region "Properties"

    Public ReadOnly Property WindowType() As Short
        Get
            Return ReportConstants.ReportWindowKind.InsightReportWindow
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

    Public Property UserNameValue() As String
        Get
            Return mstrUserName
        End Get
        Set(ByVal Value As String)
            mstrUserName = Value
        End Set
    End Property

    Public Property PasswordValue() As String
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

    ' The insight report ID is the key of the "Insight Summary" tab, for example "UserInsightReport".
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

    Private Sub InsightReportForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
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
        ReportFunctions.AddDomainToTree(tvwEnterprise, mstrCurrentDomainName, mstrDNSDomainName, True, "computers", ReportConstants.TreeviewReportType.TreeviewReportTypeInsightReports)
        tvwEnterprise.ExpandAll()
        mblnIsLoading = False

        ' A window opened from the action pane selects the node of that AD object.
        If Not String.IsNullOrEmpty(mstrActionPaneNodeKey) Then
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

    Private Sub InsightReportForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ReportConstants.giActiveWindowsCount = ReportConstants.giActiveWindowsCount - 1
        Call InvalidateMDIToolBar(False)
    End Sub

    Private Sub tvwEnterprise_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterSelect
        Dim objReportClass As Object
        Dim strInsightReportName As String

        If mblnIsLoading Then Exit Sub
        mblnIsLoading = True
        tabReportTabs1.TabPages.Clear()
        mvarInsightReportItemObjects = Nothing
        ' Domain nodes carry no report. An AD object node gets one tab, "Insight Summary", keyed
        ' by the insight report ID that the object's report class gives as "Caption;ReportId".
        If e.Node.ImageKey <> "computers" And e.Node.ImageKey <> "net" Then
            objReportClass = ReportFunctions.CreateAppropriteClassObject(ReportProgIDClassName)
            strInsightReportName = CStr(objReportClass.GetInsightReportName)
            tabReportTabs1.TabPages.Add(Mid(strInsightReportName, InStr(strInsightReportName, ";") + 1), Mid(strInsightReportName, 1, InStr(strInsightReportName, ";") - 1))
            objReportClass = Nothing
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
            ' 7 = collect the items, show them in the grid and update the toolbars.
            ReportFunctions.InsightReportFormNodeClicked(CurrentReportID, ReportProgIDClassName, Me, blnRefreshData, mvarInsightReportItemObjects, 7)
            fraInsightItemDetail.Visible = grdReportData.RowCount >= 1
            Call SetDataAvailable()
        Catch ex As Exception
            StartupHelpers.WriteToLog(mcnsMODULE_NAME, "CollectData", ex.Message, 0, "", "")
        End Try
        Call InvalidateToolBar(False)
        Call InvalidateMDIToolBar(False)
    End Sub

    Public Sub SetCaption()
        Dim strCaption As String = "Insight Reports - " & mstrCurrentDomainName & " (" & mstrCurrentHostName & ")"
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
    ''' Shows the grid when it has rows, else the description frame with "[No Data Available]".
    ''' </summary>
    Public Sub SetDataAvailable()
        If grdReportData.RowCount >= 1 Then
            lblDescription.Text = String.Empty
            grdReportData.Visible = True
            grdReportData.BringToFront()
        Else
            If String.IsNullOrEmpty(lblDescription.Text) Then lblDescription.Text = "[No Data Available]"
            FraDescription.Bounds = grdReportData.Bounds
            lblDescription.Width = FraDescription.Width
            grdReportData.Visible = False
            FraDescription.BringToFront()
        End If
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

    ' The insight item of the selected grid row, or Nothing.
    Private Function GetInsightItemSelectedInGrid() As Object
        Dim i As Integer
        If grdReportData.CurrentRow Is Nothing Or IsNothing(mvarInsightReportItemObjects) Then Return Nothing
        For i = 0 To UBound(mvarInsightReportItemObjects)
            If mvarInsightReportItemObjects(i).GridRowNumber = grdReportData.CurrentRow.Index Then
                Return mvarInsightReportItemObjects(i)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Shows the objects counted by the insight item of the selected row in the report viewer.
    ''' </summary>
    Public Sub ShowDetailsForInsightItemSelectedInGrid()
        Dim objInsightItem As Object = GetInsightItemSelectedInGrid()
        If objInsightItem Is Nothing Then Exit Sub
        If String.IsNullOrEmpty(objInsightItem.DetailReportDisplaySQLQuery) Then Exit Sub
        ReportFunctions.ShowExportViewer(objInsightItem.DetailReportDisplaySQLQuery, ReportConstants.ExportOrViewAction.ShowReportViewWindow, ReportDBName, objInsightItem.ReportName, mstrCurrentDomainName & "(" & mstrCurrentHostName & ")", "", False)
    End Sub

    ''' <summary>
    ''' Opens the parameters of the insight item of the selected row; the report is collected again
    ''' when they change.
    ''' </summary>
    Public Sub ShowOptionsForInsightItemSelectedInGrid()
        Dim objInsightItem As Object = GetInsightItemSelectedInGrid()
        Dim frmOptions As ReportOptionsForm
        If objInsightItem Is Nothing Then Exit Sub
        If Not objInsightItem.IsParameterized Then Exit Sub
        frmOptions = New ReportOptionsForm
        frmOptions.CurrentDomainName = mstrCurrentDomainName
        frmOptions.ReportParametersDatabaseName = ReportDBName
        frmOptions.PutInsightReportObject = objInsightItem
        AddHandler frmOptions.OnParameterChanged, AddressOf OnInsightItemParameterChanged
        frmOptions.ShowDialog(MainForm)
        RemoveHandler frmOptions.OnParameterChanged, AddressOf OnInsightItemParameterChanged
        frmOptions.Dispose()
    End Sub

    Private Sub OnInsightItemParameterChanged()
        Call CollectData(True)
    End Sub

    Private Sub grdReportData_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdReportData.SelectionChanged
        Dim objInsightItem As Object = GetInsightItemSelectedInGrid()
        If objInsightItem Is Nothing Then
            txtInsightItem.Text = String.Empty
            cmdOptions.Enabled = False
            cmdInsightItemDetail.Enabled = False
        Else
            txtInsightItem.Text = objInsightItem.ReportName
            cmdOptions.Enabled = objInsightItem.IsParameterized
            cmdInsightItemDetail.Enabled = Not String.IsNullOrEmpty(objInsightItem.DetailReportDisplaySQLQuery)
        End If
    End Sub

    Private Sub cmdInsightItemDetail_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdInsightItemDetail.Click
        Call ShowDetailsForInsightItemSelectedInGrid()
    End Sub

    Private Sub cmdOptions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOptions.Click
        Call ShowOptionsForInsightItemSelectedInGrid()
    End Sub

#End Region

End Class
End Namespace
