' Sets up the built-in report window when it loads and routes its toolbar buttons to refresh,
' customize, export and e-mail actions. The constructor raises an initialization flag around
' InitializeComponent so the Resize handler skips layout until construction ends. Export and
' e-mail start from the report's SQL query, add an ORDER BY taken from the grid's sorted column
' when the query has none, then pick the security-report or standard dialog depending on whether
' SecurityReportDBName is set. A second path copies the grid's current rows into a DataTable and
' previews, exports or e-mails that table instead. Both paths label output with _domainName and
' _hostName.
Imports Microsoft.VisualBasic.Compatibility

Namespace Reporting
Partial Friend Class BuiltinReportForm
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Defaults to the object-based built-in report kind.
    ''' </summary>
    Dim _reportType As EVRENOManager60.Support.Common.ReportTypeEnum = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedBuiltinReport

    Public WithEvents txtObjectName As System.Windows.Forms.TextBox
    Public WithEvents txtServerName As System.Windows.Forms.TextBox
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents txtReportName As System.Windows.Forms.TextBox
    Public WithEvents lblObject As System.Windows.Forms.Label
    ''' <summary>
    ''' Shown, along with the customize button, only for object reports during load.
    ''' </summary>
    Public WithEvents _tbrReport_Button6 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator

#Region " Form Load "
    ''' <summary>
    ''' Runs on Load. It resets _isActivated and _isReady, clears the tabs and grid, initializes the
    ''' filter controls and fills the header text boxes from the current report, host and object.
    ''' </summary>
    Private Sub InitializeReportWindow(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _isActivated = False
        Dim objReportform As Bitmap
        Dim strTimeStamp As String
        Dim szSize As Size
        Dim bgColor As Color
        Dim tbr As ToolStrip

        If Not _filterApplied Then
            _filterApplied = False
        End If

        ' Shared counter across report windows, raised once per loaded form.
        ReportConstants.giActiveWindowsCount = ReportConstants.giActiveWindowsCount + 1

        objReportform = MainForm.img16by16.Images.Item("reportwindow")
        Me.Icon = ReportFunctions.IconFromBitmap(objReportform)
        With Me
            szSize = New Size(750, 365)
            .Size = szSize
        End With

        grdReportData.ContextMenuStrip = MainForm.mnuContextMenuGrid

        lblReportTimeStamp.Text = String.Empty
        lblReportStatus.Text = String.Empty
        lblReportFilterStatus.Text = String.Empty

        ' Converts 225 twips to pixels through the VB6 compatibility layer so the three status
        ' labels share one height.
        lblReportFilterStatus.Height = VB6.TwipsToPixelsY(225)
        lblReportStatus.Height = VB6.TwipsToPixelsY(225)
        lblReportTimeStamp.Height = VB6.TwipsToPixelsY(225)

        lblReportTimeStamp.BackColor = System.Drawing.ColorTranslator.FromOle(-2147483624)
        lblReportStatus.BackColor = System.Drawing.ColorTranslator.FromOle(-2147483624)
        lblReportFilterStatus.BackColor = System.Drawing.ColorTranslator.FromOle(-2147483624)
        lblReportStatus.Cursor = System.Windows.Forms.Cursors.Default
        _isReady = False

        lblDescription.Height = VB6.TwipsToPixelsY(400)
        tbr = Me.tbrAdvFilter
        ' The advanced filter toolbar takes its images from the filter image list, and the report
        ' toolbar takes them from the 16x16 list.
        Call ReportFunctions.SetToolBarButtonsImage(tbr, MainForm.ImgFilter)
        Me.tbrAdvFilter = tbr

        tbr = Me.tbrReport
        Call ReportFunctions.SetToolBarButtonsImage(tbr, MainForm.img16by16)

        SetCaption()
        tabReportTabs1.TabPages.Clear()
        ' With OwnerDrawFixed, tab headers appear only if a DrawItem handler paints them.
        tabReportTabs1.DrawMode = TabDrawMode.OwnerDrawFixed
        grdReportData.Columns.Clear()
        grdReportData.ColumnCount = 0
        ToolTip1.SetToolTip(Me.txtValue, "Example 1: *Servers Example 2: AD?User*")
        Call UpdateQuickFilterControls(True)
        Call UpdateAdvFilterControls(True)
        Call InvalidateToolBar(False)

        ' A new filter builder is created on every load, while saved filters are created only when
        ' none exist yet, so existing ones are kept.
        _filterBuilder = New ReportDataSource

        If _savedFilters Is Nothing Then
            _savedFilters = New Collection
        End If
        txtReportName.Text = CurrentReportName

        txtServerName.Text = CurrentHostName
        If _reportTypeKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
            lblObject.Text = "Object Name:"
            txtObjectName.Text = CurrentADObjectDisplayName
            _tbrReport_Button6.Visible = True
            customize.Visible = True
        Else
            lblObject.Text = "Report Category:"
            ' ReportType 1 shows "Security Reports"; any other value shows "Auditing Reports".
            txtObjectName.Text = IIf(_securityReportItem.ReportType = 1, "Security Reports", "Auditing Reports")
        End If

        ' Stores the current connection's DNS domain name in a shared variable for later use.
        gstrTempSelectedDomainDNSDomainName = ReportConstants.gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName, CurrentConnectionObjectID)

        ' A license type of 0 hides the e-mail button and its separator; any other value shows
        ' both.
        If StartupHelpers.gLicenseTypeValue = 0 Then
            Me.email.Visible = False
            Me.ToolStripSeparator4.Visible = False
        Else
            Me.email.Visible = True
            Me.ToolStripSeparator4.Visible = True
        End If
    End Sub
#End Region

#Region " IsInitializing "
    Public Property IsInitializing() As Boolean
        Get
            Return _initializing
        End Get
        Set(ByVal Value As Boolean)
            _initializing = Value
        End Set
    End Property
#End Region

#Region " Constructor "
    ''' <summary>
    ''' IsInitializing stays True while InitializeComponent runs, so Resize events raised by the
    ''' designer code return early instead of laying out controls that are not ready.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' This call is required by the Windows Form Designer.

        Me.IsInitializing = True
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.IsInitializing = False

    End Sub
#End Region

#Region "Form Resize"
    Private Sub HandleWindowResize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Any error during resizing is ignored and execution continues.
        On Error Resume Next

        If Me.IsInitializing Then
            Exit Sub
        End If

        ResizeBuiltinReportWindow(True)

    End Sub
#End Region

#Region "ToolBar Event"
    ''' <summary>
    ''' Dispatches on the item's Name. The lower-case "export" and "email" are matched
    ''' case-insensitively in ExportOrEmailCurrentReport.
    ''' </summary>
    Private Sub HandleToolbarClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles refreshdata.Click, export.Click, email.Click, customize.Click
        Dim objToolBtn As System.Windows.Forms.ToolStripItem
        objToolBtn = CType(sender, System.Windows.Forms.ToolStripItem)

        Select Case objToolBtn.Name
            Case "refreshdata"
                CollectData(True)
            Case "export"
                ExportOrEmailCurrentReport(objToolBtn.Name)
            Case "email"
                ExportOrEmailCurrentReport(objToolBtn.Name)
            Case "customize"
                OpenCustomizeDialog()
        End Select
    End Sub
    Public Sub ExportOrEmailCurrentReport(ByVal strAction As String)
        Dim intLoopCounter As Integer
        Dim ExportQuery As String
        Dim objvariant As Object
        Dim SortedColumn As String

        Me.Refresh()
        ' Works from the report's SQL query, not from the grid's rows.
        ExportQuery = ReportViewerSQLQuery

        SortedColumn = ""

        If Not String.IsNullOrEmpty(ExportQuery) Then

            ' A query that already contains ORDER BY, in all upper or all lower case, is left
            ' unchanged.
            If ExportQuery.Contains("ORDER BY") = True OrElse ExportQuery.Contains("order by") = True Then
                'skip adding an order by clause
            Else

                If IsNothing(grdReportData.SortedColumn) = False Then
                    SortedColumn = grdReportData.SortedColumn.HeaderText.Trim
                    ' Closing brackets are doubled so the header stays one bracketed identifier; a
                    ' header " Size]x " becomes "ORDER BY [Size]]x]".
                    ExportQuery = ExportQuery + Space(1) + "ORDER BY [" + SortedColumn.Replace("]", "]]") + "]"
                Else
                    ' Falls back to sorting by [Object Name] when the grid has no sorted column.
                    ExportQuery = ExportQuery + Space(1) + "ORDER BY [Object Name]"
                End If

            End If

            If String.Compare(strAction, "Export", True) = 0 Then
                ' When SecurityReportDBName is set, the extended dialogs are used. Otherwise
                ' ReportDBName goes to the standard ones.
                If (SecurityReportDBName Is Nothing) = False Then
                    Call ReportFunctions.ShowExportViewerEx(ExportQuery, ReportConstants.ExportOrViewAction.ShowExportDialog, SecurityReportDBName, CurrentReportName, _domainName + "(" + _hostName + ")", "")
                Else
                    Call ReportFunctions.ShowExportViewer(ExportQuery, ReportConstants.ExportOrViewAction.ShowExportDialog, ReportDBName, CurrentReportName, _domainName + "(" + _hostName + ")", "", False)
                End If
            ElseIf String.Compare(strAction, "email", True) = 0 Then
                If (SecurityReportDBName Is Nothing) = False Then

                    Dim strDBName As New List(Of String)()
                    ' The e-mail dialog takes a list of strings, so each element is converted with
                    ' ToString.
                    For Each objvariant In SecurityReportDBName
                        strDBName.Add(objvariant.ToString())
                    Next
                    ' The grid's row count is passed along with the query.
                    Call ReportFunctions.ShowNewEmailDialogEx(CurrentReportName, _domainName + "(" + _hostName + ")", ExportQuery, strDBName, True, grdReportData.Rows.Count)
                    strDBName = Nothing
                Else
                    Call ReportFunctions.ShowNewEmailDialog(CurrentReportName, _domainName + "(" + _hostName + ")", ExportQuery, ReportDBName, True, False, grdReportData.Rows.Count)
                End If
            End If

        Else
            ' With an empty query, nothing is shown; the failure is only logged.
            StartupHelpers.WriteToLog("frmBulitinReport", "ExportOrEmailCurrentReport", "Unable to Export/E-mail Report. ExportQuery is empty for RS", 0, "", "")
        End If

    End Sub
    ''' <summary>
    ''' Builds output from the rows currently in the grid, so what is produced matches what the user
    ''' sees.
    ''' </summary>
    Public Sub ExportOrPrintCurrentReport(ByVal strAction As String)
        Dim objdt As DataTable

        objdt = Nothing

        Me.Refresh()

        ' Fills objdt from the grid. A False result is logged; a True result with objdt still
        ' Nothing does nothing.
        If ReportFunctions.LoadDataFromGridToDataTable(grdReportData, objdt) = True Then
            If Not (objdt Is Nothing) Then
                ' Actions are compared case-insensitively, and strings other than Preview, Export
                ' and email are ignored.
                If String.Compare(strAction, "Preview", True) = 0 Then
                    Call ReportFunctions.ShowReportViewerByDataTable(objdt, ReportConstants.ExportOrViewAction.ShowReportViewWindow, CurrentReportName, _domainName + "(" + _hostName + ")", "")
                ElseIf String.Compare(strAction, "Export", True) = 0 Then
                    Call ReportFunctions.ShowReportViewerByDataTable(objdt, ReportConstants.ExportOrViewAction.ShowExportDialog, CurrentReportName, _domainName + "(" + _hostName + ")", "")
                ElseIf String.Compare(strAction, "email", True) = 0 Then
                    Call ReportFunctions.SendEMailReport(CurrentReportName, _domainName + "(" + _hostName + ")", objdt, True)
                End If
            End If
        Else
            StartupHelpers.WriteToLog("frmQuickReports", "tbrReport_ButtonClick", "Unable to Export/Print/E-mail. DataSet is Empty for RVM", 0, "", "")
        End If

    End Sub

#End Region

End Class
End Namespace
