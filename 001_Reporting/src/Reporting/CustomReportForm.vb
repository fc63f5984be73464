Imports EVRENOManager60.Support.Common

Namespace Reporting
''' <summary>
''' The Custom Report window ("frmCustomReports"): one report, shown in a single tab and loaded into the grid by
''' ReportFunctions.PrepareCustomReport.
''' </summary>
Partial Friend Class CustomReportForm

    Private Const mcnsMODULE_NAME As String = "frmCustomReports"

#Region "Private variables"

    Private mstrCurrentHostName As String
    Private mstrCurrentDomainName As String
    Private mstrConnectionObjectID As String
    Private mstrDNSDomainName As String
    Private mstrCurrentReportName As String
    Private mstrReportDBName As String
    Private mstrReportTableName As String
    Private mstrReportSQLQuery As String
    Private mstrReportViewerSQLQuery As String
    Private mstrCurrentADObjectDisplayName As String
    Private mstrCurrentADObjectClassName As String
    Private mstrCustomReportCondition As String

#End Region

#Region "Properties"

    Public ReadOnly Property WindowType() As Short
        Get
            Return ReportConstants.ReportWindowKind.CustomReportWindow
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

    ' The report name is also the report ID that the report's database and queries are kept under.
    Public Property CurrentReportName() As String
        Get
            Return mstrCurrentReportName
        End Get
        Set(ByVal Value As String)
            mstrCurrentReportName = Value
        End Set
    End Property

    Public ReadOnly Property SelectedTab() As String
        Get
            Return mstrCurrentReportName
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

    Public Property CurrentADObjectDisplayName() As String
        Get
            Return mstrCurrentADObjectDisplayName
        End Get
        Set(ByVal Value As String)
            mstrCurrentADObjectDisplayName = Value
        End Set
    End Property

    Public Property CurrentADObjectClassName() As String
        Get
            Return mstrCurrentADObjectClassName
        End Get
        Set(ByVal Value As String)
            mstrCurrentADObjectClassName = Value
        End Set
    End Property

    ' The condition of the custom report, as PrepareCustomReport reads it from its definition.
    Public Property CustomReportCondtion() As String
        Get
            Return mstrCustomReportCondition
        End Get
        Set(ByVal Value As String)
            mstrCustomReportCondition = Value
        End Set
    End Property

#End Region

#Region "Form Events"

    Private Sub CustomReportForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.MdiParent = MainForm
        Me.Icon = System.Drawing.Icon.FromHandle(New System.Drawing.Bitmap(MainForm.img16by16.Images("reportwindow")).GetHicon)
        Me.grdReportData.ContextMenuStrip = MainForm.mnuContextMenuGrid
        tbrReport.ImageList = MainForm.img16by16
        refreshdata.ImageKey = "Refreshdata"
        export.ImageKey = "export"
        preview.ImageKey = "preview"
        email.ImageKey = "email"
        ReportConstants.giActiveWindowsCount = ReportConstants.giActiveWindowsCount + 1
        tabReportTabs1.TabPages.Clear()
        tabReportTabs1.TabPages.Add(mstrCurrentReportName, mstrCurrentReportName)
        grdReportData.ColumnCount = 0
        Call SetCaption()
        Call InvalidateToolBar(False)
        Call InvalidateMDIToolBar(False)
    End Sub

    Private Sub CustomReportForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ReportConstants.giActiveWindowsCount = ReportConstants.giActiveWindowsCount - 1
        Call InvalidateMDIToolBar(False)
    End Sub

    Private Sub tbrReport_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles tbrReport.ItemClicked
        Select Case e.ClickedItem.Name
            Case "refreshdata"
                Call CollectData(True)
            Case "export"
                Call ExportOrEmailCurrentReport("Export")
            Case "preview"
                If Not String.IsNullOrEmpty(ReportViewerSQLQuery) Then
                    ReportFunctions.ShowExportViewer(ReportViewerSQLQuery, ReportConstants.ExportOrViewAction.ShowReportViewWindow, ReportDBName, "Custom Report-" & SelectedTab, mstrCurrentDomainName & "(" & mstrCurrentHostName & ")", "", False)
                End If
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
    ''' Collects (blnRefreshData) or loads the report and shows it in the grid.
    ''' </summary>
    Public Sub CollectData(ByVal blnRefreshData As Boolean)
        Try
            If String.IsNullOrEmpty(mstrCurrentReportName) Then Exit Sub
            Call SetCaption()
            Call InvalidateToolBar(True)
            Call InvalidateMDIToolBar(True)
            Call SetCustomized(False)
            ReportFunctions.PrepareCustomReport(mstrCurrentReportName, Me, blnRefreshData, True)
            Call SetCustomized(CStr(Me.Tag).Contains("C"))
            Call SetDataAvailable()
        Catch ex As Exception
            StartupHelpers.WriteToLog(mcnsMODULE_NAME, "CollectData", ex.Message, 0, "", "")
        End Try
        Call InvalidateToolBar(False)
        Call InvalidateMDIToolBar(False)
    End Sub

    Public Sub SetCaption()
        Me.Text = "Custom Report - " & mstrCurrentReportName & " - " & mstrCurrentDomainName & " (" & mstrCurrentHostName & ")"
    End Sub

    Public Sub ExportOrEmailCurrentReport(ByVal strAction As String)
        Dim strSQL As String = ReportViewerSQLQuery

        Call Me.Refresh()
        If String.IsNullOrEmpty(strSQL) Then
            StartupHelpers.WriteToLog(mcnsMODULE_NAME, "ExportOrEmailCurrentReport", "Unable to Export/E-mail Report. ExportQuery is empty for RS", 0, "", "")
            Exit Sub
        End If
        ' The grid's sort order is kept when the query has none.
        If Not (strSQL.Contains("ORDER BY") OrElse strSQL.Contains("order by")) Then
            If Not IsNothing(grdReportData.SortedColumn) Then
                strSQL = strSQL & Space(1) & "ORDER BY [" & grdReportData.SortedColumn.HeaderText.Trim() & "]"
            End If
        End If
        If String.Compare(strAction, "Export", True) = 0 Then
            ReportFunctions.ShowExportViewer(strSQL, ReportConstants.ExportOrViewAction.ShowExportDialog, ReportDBName, "Custom Report-" & SelectedTab, mstrCurrentDomainName & "(" & mstrCurrentHostName & ")", "", False)
        ElseIf String.Compare(strAction, "email", True) = 0 Then
            ReportFunctions.ShowNewEmailDialog("Custom Report-" & SelectedTab, mstrCurrentDomainName & "(" & mstrCurrentHostName & ")", strSQL, ReportDBName, True, False, grdReportData.Rows.Count)
        End If
    End Sub

    Private Sub FindInReport()
        Dim objSearcher As ReportSearcher
        If String.IsNullOrEmpty(Trim(tbrFindValue.Text)) Then Exit Sub
        objSearcher = New ReportSearcher
        objSearcher.FindDataInReport(grdReportData, tbrFindValue.Text)
        objSearcher = Nothing
    End Sub

    ''' <summary>
    ''' Lets the user choose the columns of the report among those of the grid's table and reloads
    ''' the grid with them.
    ''' </summary>
    Public Sub OpenCustomizeDialog()
        Dim objCustomInfo As EVRENO.CustomSelectionInfo
        Dim frmCustomize As EVRENO.frmCustomView
        Dim strSQL, strWhereClause As String
        Dim strNewSQL As String = String.Empty

        objCustomInfo = New EVRENO.CustomSelectionInfo()
        objCustomInfo.DefaultFieldList = grdReportData.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.HeaderText).ToArray()
        objCustomInfo.SelectedFieldList = objCustomInfo.DefaultFieldList
        objCustomInfo.IsDirty = False
        objCustomInfo.ReportID = mstrCurrentReportName
        objCustomInfo.ReportType = ReportConstants.ReportWindowKind.CustomReportWindow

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
            FraDescription.Bounds = grdReportData.Bounds
            lblDescription.Width = FraDescription.Width
            grdReportData.Visible = False
            FraDescription.BringToFront()
        End If
    End Sub

    Public Sub InvalidateToolBar(Optional ByRef blnDisableAllButtons As Boolean = False)
        Dim blnDataExists As Boolean

        refreshdata.Enabled = Not blnDisableAllButtons
        blnDataExists = refreshdata.Enabled And grdReportData.RowCount >= 1
        customize.Enabled = blnDataExists
        preview.Enabled = blnDataExists
        export.Enabled = blnDataExists
        email.Enabled = blnDataExists
        tbrFindValue.Enabled = blnDataExists
        FindData.Enabled = blnDataExists
        tbrFindLabel.Enabled = blnDataExists
    End Sub

    Public Sub InvalidateMDIToolBar(ByRef blnDisableAllButtons As Boolean)
        On Error Resume Next
        With MainForm
            If ReportConstants.giActiveWindowsCount = 0 Or blnDisableAllButtons Then
                .mnuFileConnectAs.Enabled = False
                .mnuFileNewWindow.Enabled = False
                .mnuViewRefreshData.Enabled = False
                .mnuFileExport.Enabled = False
            Else
                .mnuFileConnectAs.Enabled = False
                .mnuFileNewWindow.Enabled = False
                .mnuViewRefreshData.Enabled = True
                .mnuFileExport.Enabled = grdReportData.RowCount >= 1
            End If
        End With
    End Sub

#End Region

End Class
End Namespace
