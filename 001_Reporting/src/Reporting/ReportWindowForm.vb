Imports EVRENOManager60.Support.Common

Namespace Reporting
''' <summary>
''' What the report windows share: the report grid with its tabs, toolbar, find, export, e-mail,
''' preview and column choice, and the main window's menu state. TreeReportWindowForm and
''' SingleReportWindowForm add how a report is chosen, and each window how it is loaded.
''' </summary>
Partial Friend MustInherit Class ReportWindowForm

    Protected mstrDNSDomainName As String
    Private mstrReportTableName As String
    Private mblnSetUp As Boolean

#Region "Properties"

    Public MustOverride ReadOnly Property WindowType() As Short

    ' The kind of report in the caption, for example "Object Reports".
    Protected MustOverride ReadOnly Property ReportKindName() As String

    ' The name of the report when it is exported, previewed or sent.
    Protected MustOverride ReadOnly Property ReportName() As String

    Public MustOverride ReadOnly Property SelectedTab() As String

    ' A window with a domain tree offers Connect As and New Window, and sorts an export by object name.
    Protected Overridable ReadOnly Property HasDomainTree() As Boolean = False

    Protected Overridable ReadOnly Property IsReportSelected() As Boolean = True

    Public Property CurrentHostName() As String

    Public Property CurrentDomainName() As String

    Public Property CurrentConnectionObjectID() As String

    Public Property ReportDBName() As String

    Public Property ReportTableName() As Object
        Get
            Return mstrReportTableName
        End Get
        Set(ByVal Value As Object)
            mstrReportTableName = CStr(Value)
        End Set
    End Property

    Public Property ReportSQLQuery() As String

    Public Property ReportViewerSQLQuery() As String

    Public WriteOnly Property SetDNSNameforSelectedDomain() As String
        Set(ByVal Value As String)
            mstrDNSDomainName = Value
        End Set
    End Property

    Public ReadOnly Property GetSelectedDomainName() As String
        Get
            Return CurrentDomainName
        End Get
    End Property

#End Region

#Region "Form Events"

    ''' <summary>
    ''' The window joins the main window before it has a handle, as the program's own report
    ''' windows do in their constructors: Mono makes the handle of a form anew when it joins in
    ''' Load, and the closed window's old handle is still painted, which ends in exceptions.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Me.MdiParent = MainForm
    End Sub

    ''' <summary>
    ''' The part of Load that every report window shares: the window takes the main window's
    ''' images and grid menu, and counts as open, with no tabs and no columns yet. A second Load
    ''' gets False.
    ''' </summary>
    Protected Function SetUpReportWindow() As Boolean
        If mblnSetUp Then Return False
        mblnSetUp = True
        Me.Icon = ReportFunctions.IconFromBitmap(New System.Drawing.Bitmap(MainForm.img16by16.Images("reportwindow")))
        Me.grdReportData.ContextMenuStrip = MainForm.mnuContextMenuGrid
        tbrReport.ImageList = MainForm.img16by16
        refreshdata.ImageKey = "Refreshdata"
        export.ImageKey = "export"
        preview.ImageKey = "preview"
        email.ImageKey = "email"
        ReportConstants.giActiveWindowsCount = ReportConstants.giActiveWindowsCount + 1
        tabReportTabs1.TabPages.Clear()
        grdReportData.ColumnCount = 0
        Return True
    End Function

    Private Sub ReportWindowForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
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

    ' False when there is no report to collect; the window then shows what it has.
    Protected MustOverride Function IsReadyToCollect() As Boolean

    ' Collects (blnRefreshData) or loads the report into the grid.
    Protected MustOverride Sub LoadReport(ByVal blnRefreshData As Boolean)

    Public MustOverride Sub SetCaption()

    ''' <summary>
    ''' Collects (blnRefreshData) or loads the report and shows it in the grid.
    ''' </summary>
    Public Sub CollectData(ByVal blnRefreshData As Boolean)
        Try
            If Not IsReadyToCollect() Then Exit Sub
            Call SetCaption()
            Call InvalidateToolBars(True)
            Call LoadReport(blnRefreshData)
            Call SetDataAvailable()
        Catch ex As Exception
            StartupHelpers.WriteToLog(Me.Name, "CollectData", ex.Message, 0, "", "")
        End Try
        Call InvalidateToolBars(False)
    End Sub

    Public Sub ExportOrEmailCurrentReport(ByVal strAction As String)
        Dim strSQL As String = ReportViewerSQLQuery
        Dim strReportName As String

        Call Me.Refresh()
        If String.IsNullOrEmpty(strSQL) Then
            StartupHelpers.WriteToLog(Me.Name, "ExportOrEmailCurrentReport", "Unable to Export/E-mail Report. ExportQuery is empty for RS", 0, "", "")
            Exit Sub
        End If
        ' The grid's sort order is kept when the query has none.
        If Not (strSQL.Contains("ORDER BY") OrElse strSQL.Contains("order by")) Then
            If Not IsNothing(grdReportData.SortedColumn) Then
                strSQL = strSQL & Space(1) & "ORDER BY [" & grdReportData.SortedColumn.HeaderText.Trim() & "]"
            ElseIf HasDomainTree Then
                strSQL = strSQL & Space(1) & "ORDER BY [Object Name]"
            End If
        End If
        strReportName = ReportName
        If String.Compare(strAction, "Export", True) = 0 Then
            ReportFunctions.ShowExportViewer(strSQL, ReportConstants.ExportOrViewAction.ShowExportDialog, ReportDBName, strReportName, CurrentDomainName & "(" & CurrentHostName & ")", "", False)
        ElseIf String.Compare(strAction, "email", True) = 0 Then
            ReportFunctions.ShowNewEmailDialog(strReportName, CurrentDomainName & "(" & CurrentHostName & ")", strSQL, ReportDBName, True, False, grdReportData.Rows.Count)
        End If
    End Sub

    Private Sub ExportOrPreviewCurrentReport()
        If String.IsNullOrEmpty(ReportViewerSQLQuery) Then Exit Sub
        ReportFunctions.ShowExportViewer(ReportViewerSQLQuery, ReportConstants.ExportOrViewAction.ShowReportViewWindow, ReportDBName, ReportName, CurrentDomainName & "(" & CurrentHostName & ")", "", False)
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
        Dim objCustomInfo As EVRENO.CustomSelectionInfo
        Dim frmCustomize As EVRENO.frmCustomView
        Dim strSQL, strWhereClause As String
        Dim strNewSQL As String = String.Empty

        objCustomInfo = New EVRENO.CustomSelectionInfo()
        objCustomInfo.SelectedFieldList = grdReportData.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.HeaderText).ToArray()
        Call SetCustomizeFields(objCustomInfo)
        objCustomInfo.IsDirty = False
        objCustomInfo.ReportType = WindowType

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
            ReportFunctions.FillDGridEx(grdReportData, strNewSQL, ReportDBName, SelectedTab, DataGridViewColumnSortMode.Automatic, False)
            Me.Tag = IIf(objCustomInfo.IsCustomized, "C", String.Empty)
            Call SetCustomized(objCustomInfo.IsCustomized)
            Call SetDataAvailable()
            ReportSQLQuery = strNewSQL
            ReportViewerSQLQuery = strNewSQL
            Call InvalidateToolBars(False)
        End If
    End Sub

    ''' <summary>
    ''' The fields that the column choice offers, and the report they are kept under: here the
    ''' grid's own columns and the report of the tab.
    ''' </summary>
    Protected Overridable Sub SetCustomizeFields(ByVal objCustomInfo As EVRENO.CustomSelectionInfo)
        objCustomInfo.DefaultFieldList = objCustomInfo.SelectedFieldList
        objCustomInfo.ReportID = SelectedTab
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

    Protected Sub InvalidateToolBars(ByVal blnDisableAllButtons As Boolean)
        Call InvalidateToolBar(blnDisableAllButtons)
        Call InvalidateMDIToolBar(blnDisableAllButtons)
    End Sub

    Public Sub InvalidateToolBar(Optional ByRef blnDisableAllButtons As Boolean = False)
        Dim blnDataExists As Boolean

        refreshdata.Enabled = Not blnDisableAllButtons AndAlso IsReportSelected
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
        Dim blnReportSelected, blnDataExists As Boolean

        On Error Resume Next
        With MainForm
            If ReportConstants.giActiveWindowsCount = 0 Or blnDisableAllButtons Then
                .mnuFileConnectAs.Enabled = False
                .mnuFileNewWindow.Enabled = False
                .mnuViewRefreshData.Enabled = False
                .mnuFileExport.Enabled = False
                .PasteMenuItem.Enabled = False
                .ExitMenuItem.Enabled = False
            Else
                blnReportSelected = IsReportSelected
                .mnuFileConnectAs.Enabled = HasDomainTree
                .mnuFileNewWindow.Enabled = HasDomainTree And blnReportSelected
                .mnuViewRefreshData.Enabled = blnReportSelected
                blnDataExists = blnReportSelected And grdReportData.RowCount >= 1
                .mnuFileExport.Enabled = blnDataExists
                .PasteMenuItem.Enabled = blnDataExists
                ' Add/Remove columns needs the window's own columns button.
                .ExitMenuItem.Enabled = blnDataExists And tbrReport.Items.Contains(customize)
            End If
        End With
    End Sub

#End Region

End Class
End Namespace
