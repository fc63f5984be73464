' Runs an account search against a domain controller for one account type and shows the collected
' rows in a grid inside an MDI child window. The caller sets credentials, domain, DC name,
' SelectedAccount and SearchFilter before the window is used. CollectData builds the report file
' name from the DC name, runs an AccountSearch collector and reads back its default query. It then
' narrows that query to saved custom columns when present and fills the grid. The last query is
' kept in mstrDefaultQueryToGetSelectedField, and Me.Tag holds "C" for a customized view, so the
' customize, export and email actions depend on CollectData having run first.
Imports Reporting
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace EVRENO
Public Class frmAccountSearchReports

#Region " Declarations "

    ''' <summary>
    ''' Class label written into log entries by the error handlers below.
    ''' </summary>
    Private CurrentClassName As String = "frmAccountSearchReports"

    Private mstrUserName As String
    Private mstrPassWord As String
    Private mstrConnectionID As String
    Private mstrDomainName As String
    Private mstrDCName As String
    Private mblnIsWindowDirty As Boolean
    Private mstrCurrentReportName As String = String.Empty
    Private mstrFullReportPath As String

    ''' <summary>
    ''' The setter maps Nothing or an empty string to "New search(unsaved)". Before any assignment,
    ''' the getter returns String.Empty from the field initializer.
    ''' </summary>
    Public Property CurrentReportName() As String
        Get
            Return mstrCurrentReportName
        End Get
        Set(ByVal Value As String)
            If String.IsNullOrEmpty(Value) Then
                mstrCurrentReportName = "New search(unsaved)"
            Else
                mstrCurrentReportName = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Set in CollectData from the report file name. It is then the data location used to fill the
    ''' grid, export and email.
    ''' </summary>
    Private Property CurrentReportPath() As String
        Get
            Return mstrFullReportPath
        End Get
        Set(ByVal value As String)
            mstrFullReportPath = value
        End Set
    End Property
    ''' <summary>
    ''' Handed to frmSearchSettings when the Search Settings button is clicked.
    ''' </summary>
    Private mSearchSettings As AccountSearchSettings

    Public Property SearchSettings() As AccountSearchSettings
        Get
            Return mSearchSettings
        End Get
        Set(ByVal value As AccountSearchSettings)
            mSearchSettings = value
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
    Public Property CurrentConnectionID() As String
        Get
            Return mstrConnectionID
        End Get
        Set(ByVal Value As String)
            mstrConnectionID = Value
        End Set
    End Property

    Public Property DomainName() As String
        Get
            Return mstrDomainName
        End Get
        Set(ByVal Value As String)
            mstrDomainName = Value
        End Set
    End Property

    Public Property DCName() As String
        Get
            Return mstrDCName
        End Get
        Set(ByVal Value As String)
            mstrDCName = Value
        End Set
    End Property

    ''' <summary>
    ''' The account type (Computer, User or Group) drives the caption text box, the collector, the
    ''' list of available fields and the customize suffix.
    ''' </summary>
    Private mSelectedAccount As EVRENOManager60.Support.Common.AccountType
    Public Property SelectedAccount() As EVRENOManager60.Support.Common.AccountType
        Get
            Return mSelectedAccount
        End Get
        Set(ByVal value As EVRENOManager60.Support.Common.AccountType)
            mSelectedAccount = value
        End Set
    End Property

    ''' <summary>
    ''' Passed unchanged to the collector as SearchFilterList; the layout of each string array is
    ''' defined by that collector.
    ''' </summary>
    Private _mSearchFilter As List(Of String())
    Public Property SearchFilter() As List(Of String())
        Get
            Return _mSearchFilter
        End Get
        Set(ByVal value As List(Of String()))
            _mSearchFilter = value
        End Set
    End Property

#Region "Application specific declarations "

    ''' <summary>
    ''' Passed to Collect. Afterwards it is used as the table after FROM in custom and export
    ''' queries, and as the key for report info and error count lookups.
    ''' </summary>
    Private mstrCustomReportSQLs As String
    ''' <summary>
    ''' Appended after the FROM clause in OpenCustomizeDialog when it is not empty.
    ''' </summary>
    Private mstrOtherCondition As String = String.Empty
    ''' <summary>
    ''' Bracketed, comma-joined header list of the grid, refreshed after each fill that returns
    ''' rows.
    ''' </summary>
    Private mstrGridFieldNames As String
    Private mblnIsCustomized As Boolean
    Private mReportType As EVRENOManager60.Support.Common.ReportTypeEnum = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeAccountSearch
    ''' <summary>
    ''' Holds the last query used to fill the grid. ExportOrEmailCurrentReport reuses it, so export
    ''' matches what the grid shows.
    ''' </summary>
    Private mstrDefaultQueryToGetSelectedField As String = ""
    ''' <summary>
    ''' Comma-separated fields chosen in the customize dialog. When set, export rebuilds its query
    ''' from these fields instead of the last grid query.
    ''' </summary>
    Private mstrSelectedFields As String

#End Region

#End Region

#Region " Private Methods "

#Region "Private Properties"

    ''' <summary>
    ''' Same value as GetReportTypeCustomizeSuffix, for example "asearch-User" for a User search.
    ''' </summary>
    Private ReadOnly Property ReportTypeCustomizeSuffix() As String
        Get
            Return GetReportTypeCustomizeSuffix()
        End Get
    End Property

#End Region
#Region " Form events "

    ''' <summary>
    ''' Undoes what OnLoad registered: releases the connection held under CurrentConnectionID,
    ''' lowers the shared window count and refreshes the main menu. Errors are logged rather than
    ''' rethrown, so closing still completes.
    ''' </summary>
    Private Sub frmAccountSearchReports_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            My.Forms.MainForm.sbrMain.Items.Item("msg").Text = "Performing cleanup..."
            ReportConstants.gobjConnectionMGR.RemoveConnection(CurrentConnectionID)
            ' Must pair with the increment in OnLoad. When the count reaches zero,
            ' InvalidateMDIToolBar turns the main menu items off.
            ReportConstants.giActiveWindowsCount = ReportConstants.giActiveWindowsCount - 1
            InvalidateMDIToolBar(False)
            My.Forms.MainForm.sbrMain.Items.Item("msg").Text = String.Empty
            System.Windows.Forms.Cursor.Current = Cursors.Default
        Catch ex As Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, CurrentClassName, "FormClosed", "")
        End Try
    End Sub
    ''' <summary>
    ''' Prepares an empty window: a fixed size, the main form's icon, context menu and image list, a
    ''' hidden grid and blank status labels. It also counts this window among the active ones.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        mblnIsWindowDirty = False
        Me.Size = New System.Drawing.Size(750, 365)
        Me.Icon = ReportFunctions.IconFromBitmap(CType(My.Forms.MainForm.img16by16.Images.Item("reportwindow"), System.Drawing.Bitmap))
        Me.grdReportData.ContextMenuStrip = My.Forms.MainForm.mnuContextMenuGrid
        Me.ReportTextBox.Text = SelectedAccount.ToString
        Me.Text = "Accounts Search - " & mstrDomainName
        ReportConstants.giActiveWindowsCount = ReportConstants.giActiveWindowsCount + 1
        Me.ReportToolStrip.ImageList = My.Forms.MainForm.img16by16
        Me.Refreshdata.ImageKey = "Refreshdata"
        Me.Export.ImageKey = "export"
        Me.Preview.ImageKey = "preview"
        Me.Email.ImageKey = "email"
        Me.grdReportData.Visible = False
        Me.lblReportTimeStamp.Text = String.Empty
        Me.lblReportStatus.Text = String.Empty
        Me.ObjectCountLabel.Text = String.Empty
        Me.lblReportStatus.Cursor = Cursors.Default
        ' Converts 225 twips to pixels for the status strip labels. At 96 DPI (15 twips per pixel)
        ' this gives 15 pixels.
        Me.ObjectCountLabel.Height = CInt(VB6.TwipsToPixelsY(225))
        Me.lblReportStatus.Height = CInt(VB6.TwipsToPixelsY(225))
        Me.lblReportTimeStamp.Height = CInt(VB6.TwipsToPixelsY(225))
        Me.lblReportTimeStamp.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000018)
        Me.lblReportStatus.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000018)
        Me.ObjectCountLabel.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000018)
        Me.lblReportStatus.Cursor = Cursors.Default
        ' With no columns the grid has RowCount 0, so InvalidateToolBar(False) leaves only Refresh
        ' enabled until data is collected.
        grdReportData.Columns.Clear()
        grdReportData.ColumnCount = 0
        InvalidateToolBar(False)
        Dim strConnectionID As String = CStr(ReportConstants.gobjConnectionMGR.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName, mstrConnectionID))

        ' Standard licenses hide Email entirely. InvalidateToolBar additionally enables it only
        ' for Advanced licenses.
        If StartupHelpers.gLicenseTypeValue = EVRENOManager60.Support.Common.LicenseTypeEnum.LicenseTypeStandard Then
            Me.Email.Visible = False
        Else
            Me.Email.Visible = True
        End If
        Exit Sub

    End Sub

    ''' <summary>
    ''' Window drawing is locked during the layout change and unlocked at the end. With at least one
    ''' row the grid is shown. Otherwise the description panel is laid over the grid's exact bounds
    ''' and shows "[No Data Available]".
    ''' </summary>
    Private Sub ResizeChildControls()
        ReportConstants.LockWindowUpdate(Me.Handle.ToInt32)
        lblDescription.Text = ""
        lblDescription.Top = 21
        If Me.grdReportData.RowCount >= 1 Then

            grdReportData.Visible = True
            grdReportData.BringToFront()
            ReportInfoPanel.Visible = True
            ReportInfoPanel.BringToFront()
        Else
            lblDescription.Text = "[No Data Available]"
            fraDescriptionPanel.Top = grdReportData.Top
            fraDescriptionPanel.Height = grdReportData.Height
            fraDescriptionPanel.Left = grdReportData.Left
            fraDescriptionPanel.Width = grdReportData.Width
            ReportInfoPanel.Visible = True
            ReportInfoPanel.BringToFront()
            Me.grdReportData.Visible = False
            fraDescriptionPanel.BringToFront()
        End If
        ' Passing 0 releases the drawing lock taken at the start of this method.
        ReportConstants.LockWindowUpdate(0)
        Exit Sub
    End Sub

#End Region

#Region " Toolbar related functions "

    ''' <summary>
    ''' Syncs the main form's menu items with this window's grid. When no windows are active, or the
    ''' flag is set, every listed item is disabled. Otherwise New Window and Connect As stay off,
    ''' and Export and Paste need at least one row. On Error Resume Next lets the remaining
    ''' assignments run if one of them fails.
    ''' </summary>
    Public Sub InvalidateMDIToolBar(ByRef blnDisableAllButtons As Boolean)
        On Error Resume Next
        Dim bIsEnabled, bValIsEnabled As Boolean
        With My.Forms.MainForm
            If ReportConstants.giActiveWindowsCount = 0 Or blnDisableAllButtons = True Then
                .mnuFileConnectAs.Enabled = False
                .mnuFileNewWindow.Enabled = False
                .mnuViewRefreshData.Enabled = False
                .ExitMenuItem.Enabled = False
                .mnuFileExport.Enabled = False
                .PasteMenuItem.Enabled = False
            Else
                ' RowCount is never negative, so Exit and Refresh are enabled whenever this branch
                ' runs.
                bIsEnabled = grdReportData.RowCount >= 0
                bValIsEnabled = grdReportData.RowCount >= 1
                .mnuFileNewWindow.Enabled = False
                .mnuFileConnectAs.Enabled = False
                .ExitMenuItem.Enabled = bIsEnabled
                .mnuViewRefreshData.Enabled = bIsEnabled
                .mnuFileExport.Enabled = bValIsEnabled
                .PasteMenuItem.Enabled = bValIsEnabled
            End If
        End With
    End Sub

    ''' <summary>
    ''' Toolbar counterpart of InvalidateMDIToolBar. Refresh is enabled whenever the grid exists,
    ''' while the data actions need at least one row. Email also needs an Advanced license. The find
    ''' box background follows its enabled state, so a disabled box looks greyed.
    ''' </summary>
    Public Sub InvalidateToolBar(Optional ByRef blnDisableAllButtons As Boolean = False)
        Dim bEnabled As Boolean
        If blnDisableAllButtons = True Then
            Me.Refreshdata.Enabled = False
            Me.customize.Enabled = False
            Me.Preview.Enabled = False
            Me.Export.Enabled = False
            Me.Email.Enabled = False
            Me.FindValueBox.Enabled = False
            Me.FindDataButton.Enabled = False
            Me.FindLabel.Enabled = False
        Else
            bEnabled = Me.grdReportData.RowCount >= 1
            Me.Refreshdata.Enabled = Me.grdReportData.RowCount >= 0
            Me.customize.Enabled = bEnabled
            Me.Preview.Enabled = bEnabled
            Me.Export.Enabled = bEnabled
            If StartupHelpers.gLicenseTypeValue = EVRENOManager60.Support.Common.LicenseTypeEnum.LicenseTypeAdvanced Then
                Me.Email.Enabled = bEnabled
            Else
                Me.Email.Enabled = False
            End If
            Me.FindValueBox.Enabled = bEnabled
            Me.FindDataButton.Enabled = bEnabled
            Me.FindLabel.Enabled = bEnabled
        End If
        If Me.FindValueBox.Enabled Then
            Me.FindValueBox.BackColor = System.Drawing.SystemColors.Window
        Else
            Me.FindValueBox.BackColor = System.Drawing.SystemColors.Control
        End If
    End Sub

    ''' <summary>
    ''' Dispatches on the ToolStripItem's Name. Preview has no case here, so clicking it only
    ''' repaints the form.
    ''' </summary>
    Private Sub ButtonClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles Export.Click, Preview.Click, Email.Click, Refreshdata.Click, customize.Click
        Dim oClickedButton As System.Windows.Forms.ToolStripItem = CType(sender, System.Windows.Forms.ToolStripItem)
        ' Repaints before a possibly long-running action, so the window does not look stale while
        ' it works.
        Me.Refresh()
        Select Case oClickedButton.Name
            Case "Refreshdata"
                CollectData(True)
            Case "Export"
                ExportOrEmailCurrentReport(oClickedButton.Name)
            Case "Email"
                ExportOrEmailCurrentReport(oClickedButton.Name)
            Case "customize"
                OpenCustomizeDialog()
        End Select
    End Sub

#End Region

#Region " Main Reports Specific Functions "

    ''' <summary>
    ''' Collects and displays the search. It locks the toolbars, runs the collector, records the
    ''' error count, adapts the query to saved custom columns, fills the grid, then re-enables the
    ''' toolbars and updates the status strip. The only return path sets True; any failure surfaces
    ''' as an exception to the caller.
    ''' </summary>
    Public Function CollectData(Optional ByRef blnRefreshData As Boolean = False, Optional ByVal blnDefaultRefresh As Boolean = False) As Boolean
        Dim strFullReportName As String = String.Empty
        Dim strTableName As String = String.Empty
        Dim blnSuccess As Boolean
        Dim lngErrorRecordCount As Long
        Dim objAccSearch As EVRENOManager60.AccountSearch
        Dim oSaveData As ReportFilter
        Dim oRInfo As ReportInfo
        Dim strDefaultQuery As String
        Dim strSelectedItems As String
        Dim strQueryFieldPart As String

        strFullReportName = String.Empty
        strTableName = String.Empty
        oSaveData = Nothing
        oRInfo = Nothing
        strSelectedItems = String.Empty
        strQueryFieldPart = String.Empty
        ' Disables menus and toolbar buttons first, so no action can start while collection runs.
        InvalidateMDIToolBar(True)
        SetCustomized(False)
        InvalidateToolBar(True)

        ' Yields "<DC>-accountsearch.ark"; for DC "dc01" that is "dc01-accountsearch.ark".
        blnSuccess = GetReportNameForAccountSearch(strFullReportName, DCName)
        lblDescription.Text = String.Empty
        fraDescriptionPanel.Visible = True
        fraDescriptionPanel.BringToFront()
        fraDescriptionPanel.Refresh()
        CurrentReportPath = EVRENOManager60.Support.Common.CurrentPath(strFullReportName)
        ' A fresh collector with the stored credentials is created for each run and dropped right
        ' after Collect.
        objAccSearch = New EVRENOManager60.AccountSearch(DCName, DomainName, UserName, PassWord)
        With objAccSearch
            .AppPath = EVRENOManager60.Support.Common.CurrentPath(String.Empty)
            .AppInstallFolderPath = EVRENOManager60.Support.Common.CurrentPath(String.Empty)
            .ReportName = strFullReportName
            .ReportID = "asearch"
            .SelectedAccount = SelectedAccount
            .SearchFilterList = SearchFilter
            ' Passes the window handle and both refresh flags through to the collector.
            ' DefaultQuery is read afterwards as the base grid query.
            .Collect(strTableName, mstrCustomReportSQLs, Me.Handle.ToInt32, blnRefreshData, False, blnDefaultRefresh)
            strDefaultQuery = .DefaultQuery
        End With
        objAccSearch = Nothing
        ' Counts rows in "tblError" for this DC, domain and report key, then stores that count in
        ' the report info. A nonzero count opens the error dialog right away.
        lngErrorRecordCount = ReportFunctions.GetReportCollectionErrorRecordCount("tblError", EVRENOManager60.Support.Common.CurrentPath(mstrFullReportPath), mstrDCName, mstrDomainName, mstrCustomReportSQLs)
        ReportFunctions.UpdateReportInfoObject(DCName, DomainName, mstrCustomReportSQLs, EVRENOManager60.Support.Common.CurrentPath(mstrFullReportPath), strTableName, CInt(lngErrorRecordCount), CInt(lngErrorRecordCount), mstrCustomReportSQLs, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeAccountSearch, Nothing)
        If Not lngErrorRecordCount = 0 Then
            If ReportConstants.gobjReportInfoMGR.GetReportInfoObject(mstrCustomReportSQLs, oRInfo) Then
                ReportFunctions.ShowErrorDialog(oRInfo)
            End If
        End If

        ' For a saved custom view, the select list is replaced while everything from "from" onward
        ' is kept. For example, "select a,b from T where x" with saved "[a]" becomes "Select [a]
        ' from T where x". The Binary compare matches only lowercase "from". If no saved fields
        ' are returned, the default query is used unchanged.
        If ReportFunctions.ISCustomized(GetReportTypeCustomizeSuffix(), EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeAccountSearch) Then
            ' Tag "C" marks the view as customized; SetCustomized reads it once rows are loaded.
            Me.Tag = "C"
            strQueryFieldPart = Mid(strDefaultQuery, InStr(strDefaultQuery, "from", CompareMethod.Binary))
            If ReportFunctions.GetCustomViewSelectedFields(GetReportTypeCustomizeSuffix(), EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeAccountSearch, strSelectedItems) Then
                strDefaultQuery = "Select " & strSelectedItems & Space(1) & strQueryFieldPart
            End If
        Else
            Me.Tag = String.Empty
        End If
        ReportFunctions.FillDGridEx(grdReportData, strDefaultQuery, CurrentReportPath, "AccountSearch", DataGridViewColumnSortMode.Automatic, False)
        mstrDefaultQueryToGetSelectedField = ""
        ' Kept so export and email use the same query as the grid.
        mstrDefaultQueryToGetSelectedField = strDefaultQuery

        ResizeChildControls()
        grdReportData.Visible = True
        CollectData = True
        ' Field names and the customized marker are refreshed only when rows exist. An empty
        ' result keeps the SetCustomized(False) set at the start.
        If grdReportData.RowCount > 0 Then
            Me.mstrGridFieldNames = Me.GetSelectedFieldNames(grdReportData)
            SetCustomized(Me.Tag.Contains("C"))
        End If
        InvalidateMDIToolBar(False)
        InvalidateToolBar(False)
        ' CollectData is True here, so the status label may become an underlined link when errors
        ' were recorded.
        UpdateReportRecord(mstrCustomReportSQLs, CollectData, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeAccountSearch)
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Exit Function
    End Function

    ''' <summary>
    ''' Joins the grid headers in brackets. For headers "Object Name" and "Created" it returns
    ''' "[Object Name],[Created]"; with no columns it returns "". The Object parameter is
    ''' late-bound, and the Int16 index caps the loop at 32767 columns.
    ''' </summary>
    Private Function GetSelectedFieldNames(ByRef grdReportData As Object) As String
        Dim HeaderName As String = String.Empty
        Dim strFields As String = String.Empty
        If grdReportData.ColumnCount > 0 Then
            strFields = strFields & "[" & grdReportData.Columns(0).HeaderText & "]"
            For j As Int16 = 1 To grdReportData.columnCount - 1
                strFields = strFields & "," & "[" & grdReportData.Columns(j).HeaderText & "]"
            Next
        End If
        GetSelectedFieldNames = strFields
    End Function

#End Region

#Region " Export/E-mail/Print/Preview related methods "

    ''' <summary>
    ''' Builds the export query, then opens the export or email dialog; the action name is compared
    ''' case-insensitively. When no query exists, the failure is logged instead.
    ''' </summary>
    Public Sub ExportOrEmailCurrentReport(ByVal strAction As String)
        Me.Refresh()
        ' Fields chosen in the customize dialog override the stored grid query, with
        ' mstrCustomReportSQLs as the source table.
        If Not String.IsNullOrEmpty(mstrSelectedFields) Then
            mstrDefaultQueryToGetSelectedField = "SELECT " & mstrSelectedFields & " FROM " & mstrCustomReportSQLs
        End If
        If Not String.IsNullOrEmpty(mstrDefaultQueryToGetSelectedField) Then
            ' Only the exact spellings "ORDER BY" and "order by" are detected. For example,
            ' "SELECT a FROM T" becomes "SELECT a FROM T ORDER BY [Object Name]".
            If Not mstrDefaultQueryToGetSelectedField.Contains("ORDER BY") AndAlso Not mstrDefaultQueryToGetSelectedField.Contains("order by") Then
                mstrDefaultQueryToGetSelectedField = mstrDefaultQueryToGetSelectedField & Space(1) & "ORDER BY [Object Name]"
            End If
        End If
        If Not String.IsNullOrEmpty(mstrDefaultQueryToGetSelectedField) Then
            If String.Compare(strAction, "Export", True) = 0 Then
                ' The title uses the account type name, and the subtitle is "Domain(DC)", for
                ' example "corp(dc01)".
                ReportFunctions.ShowExportViewer(mstrDefaultQueryToGetSelectedField, ReportConstants.ExportOrViewAction.ShowExportDialog, CurrentReportPath, "Accounts Search - " & SelectedAccount.ToString, DomainName & "(" & DCName & ")", "", False)
            ElseIf String.Compare(strAction, "email", True) = 0 Then
                ReportFunctions.ShowNewEmailDialog("Accounts Search - " & SelectedAccount.ToString, DomainName & "(" & DCName & ")", mstrDefaultQueryToGetSelectedField, CurrentReportPath, True, False, 0)
            End If

        Else
            StartupHelpers.WriteToLog(Err.Number, "Unable to Export/E-mail Report. ExportQuery is empty for RS", "frmAccountSearch", "ExportOrEmailCurrentReport", "")
        End If
    End Sub

    Public Sub ExportOrPrintCurrentReport(ByVal strAction As String)
        Dim oDataSource As System.Data.DataTable = Nothing
        Me.Refresh()
    End Sub

#End Region

#Region " Customize View related methods "

    'this code is run when you click customize option in the toolbar
    Public Sub OpenCustomizeDialog()
        Dim objAccSearch As EVRENOManager60.AccountSearch
        Dim oCustomViewSelectionInfo As CustomSelectionInfo
        Dim frmCustomizeView As frmCustomView = Nothing
        Dim strReportID As String
        Dim strCustomSelectFieldSQL As String
        Dim strQueryFieldPart As String
        strReportID = String.Empty
        strCustomSelectFieldSQL = String.Empty
        strQueryFieldPart = String.Empty
        Try
            ' This collector has no credentials; it is used only to list every field available for
            ' SelectedAccount.
            objAccSearch = New EVRENOManager60.AccountSearch
            With objAccSearch
                .AppPath = EVRENOManager60.Support.Common.CurrentPath("")
                .AppInstallFolderPath = EVRENOManager60.Support.Common.CurrentPath("")
            End With
            Dim objAllFields As Object
            objAllFields = objAccSearch.GetAllFields(SelectedAccount)
            objAccSearch = Nothing
            oCustomViewSelectionInfo = New CustomSelectionInfo
            oCustomViewSelectionInfo.DefaultFieldList = objAllFields
            ' Preselects the grid's current columns by stripping brackets and splitting on commas,
            ' so "[Object Name],[Created]" becomes {"Object Name","Created"}. An empty grid
            ' preselects every field.
            strCustomSelectFieldSQL = GetSelectedFieldNames(grdReportData)
            If Not String.IsNullOrEmpty(strCustomSelectFieldSQL) Then
                strCustomSelectFieldSQL = strCustomSelectFieldSQL.Replace("[", String.Empty)
                strCustomSelectFieldSQL = strCustomSelectFieldSQL.Replace("]", String.Empty)
                oCustomViewSelectionInfo.SelectedFieldList = strCustomSelectFieldSQL.Split(","c)
            Else
                oCustomViewSelectionInfo.SelectedFieldList = objAllFields
            End If
            ' Reset before the dialog, so only changes made in the dialog trigger a rebuild. The
            ' same object is read back after ShowDialog.
            oCustomViewSelectionInfo.IsDirty = False
            oCustomViewSelectionInfo.ReportID = GetReportTypeCustomizeSuffix()
            oCustomViewSelectionInfo.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeAccountSearch
            frmCustomizeView = New frmCustomView
            frmCustomizeView.CustomViewSelectionInfo = oCustomViewSelectionInfo
            frmCustomizeView.ShowDialog(My.Forms.MainForm)
            If (oCustomViewSelectionInfo.IsDirty) Then
                If (Not String.IsNullOrEmpty(oCustomViewSelectionInfo.CommaSeperatedSelectedFieldList)) Then
                    ' Builds "Select <fields> from <table>", followed by mstrOtherCondition when
                    ' it is set.
                    strReportID = "Select " & oCustomViewSelectionInfo.CommaSeperatedSelectedFieldList & " from " & mstrCustomReportSQLs
                End If
                If (Not String.IsNullOrEmpty(mstrOtherCondition)) Then
                    strReportID = strReportID & " " & mstrOtherCondition
                End If
                ' Grid properties are reapplied before refilling, so the new column set gets the
                ' account search layout.
                ReportFunctions.SetGridPropertiesForTabType(EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeAccountSearch, grdReportData)
                ReportFunctions.FillDGridEx(grdReportData, strReportID, CurrentReportPath, "AccountSearch", DataGridViewColumnSortMode.Automatic, False)
                If grdReportData.RowCount > 0 Then
                    Me.mstrGridFieldNames = Me.GetSelectedFieldNames(grdReportData)
                End If
                ResizeChildControls()
                InvalidateMDIToolBar(False)
                If oCustomViewSelectionInfo.IsCustomized Then
                    Me.Tag = "C"
                Else
                    Me.Tag = String.Empty
                End If
                ' The customized flag and field list are kept so later exports use the chosen
                ' columns.
                mblnIsCustomized = oCustomViewSelectionInfo.IsCustomized
                mstrSelectedFields = oCustomViewSelectionInfo.CommaSeperatedSelectedFieldList
                SetCustomized(Me.Tag.Contains("C"))
                InvalidateToolBar(False)
            End If
            Exit Sub
        Catch ex As Exception
            StartupHelpers.WriteToLog(CurrentClassName, "OpenCustomizeDialog", ex.Message, 0, "", "")
            Exit Sub
        Finally
            If frmCustomizeView IsNot Nothing Then frmCustomizeView.Dispose()
            oCustomViewSelectionInfo = Nothing
            objAccSearch = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Shows the applied state on the customize button: checked with normal text when applied,
    ''' unchecked with red text when not.
    ''' </summary>
    Public Sub SetCustomized(ByRef ABFilteredFlag As Boolean)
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

#End Region

#Region " Data Editing on this screen  "

    ''' <summary>
    ''' Resets every cell to the default background first, which clears earlier highlights. Blank
    ''' search text stops after that reset; otherwise the trimmed text is searched when rows exist.
    ''' </summary>
    Private Sub FindDataButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindDataButton.Click
        Me.grdReportData.Focus()
        Dim oGrid As System.Windows.Forms.DataGridView = Me.grdReportData
        oGrid.DefaultCellStyle.BackColor = ReportConstants.CELL_DEFAULT_BACK_COLOR
        ReportFunctions.ClearGridDefaultBackColor(oGrid, ReportConstants.CELL_DEFAULT_BACK_COLOR)
        If Len(Trim(Me.FindValueBox.Text)) = 0 Then
            Exit Sub
        Else
            If oGrid.RowCount >= 1 Then
                Dim txtFeildToCheck As String
                txtFeildToCheck = Trim(Me.FindValueBox.Text)
                Dim ofind As New ReportSearcher
                ofind.FindDataInReport(oGrid, txtFeildToCheck)
                ofind = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter (character 13) runs the same search as the button, then returns focus to the box so
    ''' the user can keep typing.
    ''' </summary>
    Private Sub FindValueBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FindValueBox.KeyPress
        Dim KeyAscii As Integer = AscW(e.KeyChar)
        If KeyAscii = 13 Then
            Me.grdReportData.Focus()
            FindDataButton_Click(Me.FindDataButton, New System.EventArgs())
            FindValueBox.Focus()
        End If
        e.KeyChar = ChrW(KeyAscii)
        ' KeyAscii is 0 only when the typed character is NUL; that key is then marked handled.
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

#End Region

#Region " Update Report Info"

    ''' <summary>
    ''' Reads the report info stored under strProcessID and fills the timestamp, status and object
    ''' count. Any AD enumeration or report error turns the status blue with a hand cursor and the
    ''' text "Completed with errors". It is underlined only when blnEnableHyperLinks is True.
    ''' </summary>
    Private Sub UpdateReportRecord(ByVal strProcessID As String, ByVal blnEnableHyperLinks As Boolean, ByVal strReportType As Short)
        Dim oRI As ReportInfo = Nothing
        Dim strStatusText As String
        If ReportConstants.gobjReportInfoMGR.GetReportInfoObject(strProcessID, oRI) Then
            lblReportTimeStamp.Text = "Generated on: " & oRI.ReportGeneratedTimeStamp
            strStatusText = oRI.ReportCollectionStatus
            If Not oRI.ADEnumerationErrorsCount = 0 Or Not oRI.ReportErrorsCount = 0 Then
                lblReportStatus.Font = VB6.FontChangeUnderline(lblReportStatus.Font, blnEnableHyperLinks)
                lblReportStatus.ForeColor = System.Drawing.Color.Blue
                lblReportStatus.Cursor = Cursors.Hand
                strStatusText = "Completed with errors"
            Else
                lblReportStatus.Font = VB6.FontChangeUnderline(lblReportStatus.Font, False)
                lblReportStatus.ForeColor = System.Drawing.SystemColors.WindowText
                lblReportStatus.Cursor = Cursors.Default
            End If
            lblReportStatus.Text = "Status: " & strStatusText
            ObjectCountLabel.Text = "Total object(s) found: " & grdReportData.RowCount.ToString
        End If
    End Sub

    ''' <summary>
    ''' "Done" is shown as "Status: Success"; any other text is shown as given. The timestamp is the
    ''' current local time.
    ''' </summary>
    Private Sub UpdateReportStatus(ByRef strStatus As String)
        If strStatus = "Done" Then
            lblReportStatus.Text = "Status: Success"
        Else
            lblReportStatus.Text = "Status: " & strStatus
        End If
        lblReportTimeStamp.Text = "Generated on: " & System.DateTime.Now.ToString()
    End Sub


#End Region

#Region " Shortcut menu related methods "

    ''' <summary>
    ''' Tree view requests are ignored. For the grid, the insight and new-window items are hidden
    ''' and the shared menu opens at X,Y relative to the grid. From the keyboard, X and Y default to
    ''' 0, which is the grid's top-left corner.
    ''' </summary>
    Private Sub OpenContextMenu(ByRef eSourceType As EVRENOManager60.Support.Common.enumSourceControl, Optional ByRef objNode As System.Windows.Forms.TreeNode = Nothing, Optional ByRef X As Single = 0, Optional ByRef Y As Single = 0)
        If eSourceType = EVRENOManager60.Support.Common.enumSourceControl.SourceControlTreeView Then
            Exit Sub
        ElseIf eSourceType = EVRENOManager60.Support.Common.enumSourceControl.SourceControlGrid Then
            My.Forms.MainForm.PopupGridInsightDetailsItem.Visible = False
            My.Forms.MainForm.PopupGridSeparator2.Visible = False
            My.Forms.MainForm.PopupGridInsightOptionsItem.Visible = False
            My.Forms.MainForm.PopupGridNewWindowItem.Visible = False
            My.Forms.MainForm.PopupGridSeparator1.Visible = False
            My.Forms.MainForm.PopupGridRefreshItem.Enabled = True
            My.Forms.MainForm.ViewSeparator.Visible = True
            My.Forms.MainForm.ToolsMenuItem2.Visible = True
            Me.grdReportData.Focus()
            Me.grdReportData.ContextMenuStrip.Show(Me.grdReportData, New System.Drawing.Point(CInt(X), CInt(Y)))
        End If
    End Sub

#End Region

#Region "Utility Function"
    ''' <summary>
    ''' Builds the key for saved custom views: Computer gives "asearch-Computer", User gives
    ''' "asearch-User", Group gives "asearch-Group". Any other type gives plain "asearch".
    ''' </summary>
    Private Function GetReportTypeCustomizeSuffix() As String
        Dim strReportSuffix As String = String.Empty
        Select Case mSelectedAccount
            Case EVRENOManager60.Support.Common.AccountType.Computer
                strReportSuffix &= "-" & "Computer"
            Case EVRENOManager60.Support.Common.AccountType.User
                strReportSuffix &= "-" & "User"
            Case EVRENOManager60.Support.Common.AccountType.Group
                strReportSuffix &= "-" & "Group"
        End Select
        strReportSuffix = strReportSuffix.Trim
        strReportSuffix = "asearch" & strReportSuffix
        Return strReportSuffix
    End Function
#End Region

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Each instance becomes a child window of the main form as soon as it is built.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Multi document interface form
        InitializeComponent()
        Me.MdiParent = My.Forms.MainForm
    End Sub

    ''' <summary>
    ''' Runs MergeSelectedRow once per column for every painted cell, so painting cost grows with
    ''' the number of columns.
    ''' </summary>
    Private Sub grdReportData_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles grdReportData.CellPainting
        Dim i As Integer
        For i = 0 To grdReportData.ColumnCount - 1
            ReportFunctions.MergeSelectedRow(grdReportData, i, e)
        Next i
    End Sub

    ''' <summary>
    ''' The Apps (menu) key opens the context menu at the grid's top-left corner.
    ''' </summary>
    Private Sub grdReportData_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdReportData.KeyUp
        If e.KeyCode = Keys.Apps Then
            OpenContextMenu(EVRENOManager60.Support.Common.enumSourceControl.SourceControlGrid)
        End If
    End Sub

    Private Sub grdReportData_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grdReportData.MouseDown
        If (e.Button = System.Windows.Forms.MouseButtons.Right) Then
            OpenContextMenu(EVRENOManager60.Support.Common.enumSourceControl.SourceControlGrid, Nothing, e.X, e.Y)
        End If
    End Sub

    ''' <summary>
    ''' Uses the default frmSearchSettings instance, tagged "AS", shown modally. Setting it to
    ''' Nothing after Dispose makes the next My.Forms access create a fresh instance.
    ''' </summary>
    Private Sub SearchSettingsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchSettingsButton.Click
        My.Forms.frmSearchSettings.Tag = "AS"
        My.Forms.frmSearchSettings.AccountSearchSettings = SearchSettings
        My.Forms.frmSearchSettings.ShowDialog()
        My.Forms.frmSearchSettings.Dispose()
        My.Forms.frmSearchSettings = Nothing
    End Sub

    ''' <summary>
    ''' Acts only when UpdateReportRecord has underlined the label. It rechecks both error counts
    ''' before opening the error dialog.
    ''' </summary>
    Private Sub lblReportStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblReportStatus.Click
        Dim oRI As ReportInfo = Nothing
        Dim strProcessID As String = mstrCustomReportSQLs
        If lblReportStatus.Font.Underline Then
            If ReportConstants.gobjReportInfoMGR.GetReportInfoObject(strProcessID, oRI) Then
                If Not oRI.ADEnumerationErrorsCount = 0 Or Not oRI.ReportErrorsCount = 0 Then
                    ReportFunctions.ShowErrorDialog(oRI)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes "&lt;DC&gt;-accountsearch.ark" into strReportName, for example
    ''' "dc01-accountsearch.ark", and returns True. If an exception is logged, the function ends
    ''' with its default False.
    ''' </summary>
    Public Function GetReportNameForAccountSearch(ByRef strReportName As String, ByRef strDCName As String) As Boolean
        Try
            strReportName = String.Concat(strDCName & "-accountsearch.ark")
            strReportName.Trim()
            Return True
        Catch ex As Exception
            StartupHelpers.WriteToLog(CurrentClassName, "GetReportNameForAccountSearch", ex.Message, 0, "", "")
        End Try
    End Function

#End Region

End Class
End Namespace
