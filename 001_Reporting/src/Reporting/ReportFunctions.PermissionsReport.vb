' Builds the object-based permissions report for the selected domain and fills a form's grid with
' it, and also manages the list of configured permission reports. PreparePermissionsReport is the
' main path. It resolves the domain's connection, asking for credentials again when the connection
' is not connected. It then sets up a PermissionsReport, probes any existing report database with
' a zero-row query to decide whether to recollect, and runs Collect. Finally it builds the display
' query, optionally with the user's customized columns, and passes it to
' LoadPermissionsReportData. The form's ReportDBName, ReportTableName, ReportSQLQuery and Tag are
' cleared at the start and set again at the end for later sorting. The remaining functions read a
' report's saved scan option, fill or reset the reports ListView, and map between category names
' and permission report type values.
Option Strict Off
Option Explicit On

Imports EVRENOManager60
Imports EVRENOManager60.Support.Common

Namespace Reporting
Partial Module ReportFunctions

    Public Sub PreparePermissionsReport(ByRef strReportID As String, ByRef objFrm As PermissionsReportForm, ByVal blnRefreshData As Boolean, ByVal blnShowWarningMessages As Boolean)

        ' Any runtime error is skipped and execution continues with the next statement. A failure
        ' therefore shows up only as an unset variable or a False result, and the toolbar and
        ' cursor reset at the end still runs.
        On Error Resume Next

        Dim lngErrorCount As Integer
        Dim blnResult As Boolean
        Dim lngReportCollectErrorCount As Integer
        Dim objPermissionsReport As PermissionsReport = Nothing
        Dim objConnectionObject As ReportPropertyStore = Nothing
        Dim strReportDatabaseName As String = ""
        Dim objReportInfoObject As ReportInfo = Nothing
        Dim objADObjectInfoBase As Object = Nothing
        Dim varReportDatabaseList As Object = Nothing
        Dim strSQLStatement As String = ""
        Dim strCollectSQLStatement As String = ""
        Dim strConnectionID As String
        Dim strDomainName As String
        Dim strSearchAttribute As String
        Dim strDNSDomainName As String
        Dim objConnection As Object = Nothing
        Dim objrs As Object = Nothing
        Dim strQueryWithWhere As String
        Dim strQueryWithoutWhere As String
        Dim strReportHostName As String
        Dim intDefault As Integer
        Dim lngControlHwnd As Integer
        Dim intReportType As Short
        Dim strReportTableName() As String
        Dim strTabName As String

        ' Returns at once while the global processing flag is set, leaving the grid and form
        ' exactly as they were.
        If ReportConstants.gblnProcessing = True Then Exit Sub

        'initialize the Grid 
        objFrm.grdReportData.DataSource = Nothing
        objFrm.grdReportData.RowCount = 0

        ' The report type is fixed for the whole run and is reused for grid properties, the
        ' customization lookup and the ReportInfo update.
        intReportType = ReportTypeEnum.ReportTypeObjectBasedPermissionsReport

        'Initialize the db name and report table name variable in the Form to be used for sorting
        objFrm.ReportDBName = Nothing
        ' These are cleared so that sorting cannot use the previous report's database, table or
        ' query if this run stops before they are set again near the end.
        objFrm.ReportTableName = Nothing
        objFrm.ReportSQLQuery = Nothing

        objFrm.grdReportData.Refresh()

        'show the hour glass cursor
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        'Clear the message until data is collected
        objFrm.lblDescription.Text = Nothing

        'Since the ListView covers the FraDescription frame, bring the FraDescription frame in focus
        objFrm.FraDescription.BringToFront()

        'Show control
        objFrm.FraDescription.Refresh()


        ' Dir with the hidden, read-only and system attributes returns an empty string when the
        ' file is absent, and only then is it created through CheckDB. The same file is read later
        ' for error counts.
        If Len(Dir(Support.Common.CurrentPath("EVRENOEnum.ark"), FileAttribute.Hidden Or FileAttribute.ReadOnly Or FileAttribute.System)) = 0 Then
            'Create an object to be used to create DBs
            objADObjectInfoBase = New ADObjectInfoBase

            'Set path of application
            objADObjectInfoBase.AppPath = Support.Common.CurrentPath("")
            objADObjectInfoBase.AppInstallFolderPath = Support.Common.CurrentPath("")

            'create the instance
            objADObjectInfoBase.CheckDB("ADEnum")
            objADObjectInfoBase = Nothing
        End If

        'get the domain name and object id from the form
        strDomainName = objFrm.GetSelectedDomainName
        strConnectionID = objFrm.CurrentConnectionObjectID

        ' Both values must be non-empty; otherwise only a log entry is written and control drops
        ' to the toolbar reset at the end.
        If ((Not (String.IsNullOrEmpty(strDomainName))) And (Not (String.IsNullOrEmpty(strConnectionID)))) Then

            'Fetching reportconnectioninfoobject
            If ReportConstants.gobjConnectionMGR.GetConnectionObject(strConnectionID, objConnectionObject) = True Then

                ' The connection is tested only when its status is not-connected; a connected
                ' object goes straight to report setup.
                If objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectionStatus) = ConnectionManager.ConnectionStatus.ConMGRConnectionStatusNotConnected Then
                    blnResult = TestConnection(objConnectionObject)
                    If blnResult = False Then

                        ' The check after the dialog reads this flag, so it must be cleared first;
                        ' otherwise a cancel left over from an earlier attempt would end this run.
                        objConnectionObject.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled, False)

                        'Assign the reference of object to be used inside the form
                        ConnectAsForm.gUserContextInfoEx = objConnectionObject

                        'Show the connection dialog
                        ConnectAsForm.ShowDialog()

                        'remove the reference to the form
                        ConnectAsForm = Nothing

                        'Set the focus to the main window
                        objFrm.Refresh()

                        'Check if user decided to cancel the test connection.
                        If objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled) = True Then
                            ' On cancel, the toolbars are refreshed with customization off, a
                            ' message replaces the description and the cursor is restored before
                            ' leaving. The grid stays empty from the reset above.
                            objFrm.InvalidateMDIToolBar(False)
                            objFrm.SetCustomized(False)
                            objFrm.InvalidateToolBar(False)
                            objFrm.lblDescription.Text = "The operation was canceled by the user."
                            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
                            Exit Sub
                        Else
                            ' blnResult is overwritten by Collect further down, so this value does
                            ' not decide the later ReportInfo update.
                            blnResult = True
                        End If
                    End If
                End If

                '---------------------------------------

                objPermissionsReport = New PermissionsReport

                'Set path of application
                objPermissionsReport.AppPath = Support.Common.CurrentPath("")
                objPermissionsReport.AppInstallFolderPath = Support.Common.CurrentPath("")

                ' The DC name serves as the report's HostName and TargetHostName, as input to the
                ' database name, as the error-count filter and as part of the ReportInfo key.
                strReportHostName = objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)

                objPermissionsReport.HostName = strReportHostName
                objPermissionsReport.DomainName = objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)


                objPermissionsReport.TargetHostName = strReportHostName

                'Get DB Name
                Call GetReportDatabaseName(strReportHostName, ReportTypeEnum.ReportTypeObjectBasedPermissionsReport, String.Empty, strReportID, strReportDatabaseName)

                ' The DNS name is cached on the connection. When it is empty, it is looked up and
                ' stored on both the form and the connection so later runs skip the lookup.
                strDNSDomainName = objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName)
                If (String.IsNullOrEmpty(strDNSDomainName)) Then
                    strDNSDomainName = GetDNSNameEx(objConnectionObject, False)
                    If (Not (String.IsNullOrEmpty(strDNSDomainName))) Then
                        objFrm.SetDNSNameforSelectedDomain = strDNSDomainName
                        objConnectionObject.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName, strDNSDomainName)
                    End If
                End If
                ' Assigned again outside the inner block so the form also receives a name that was
                ' already cached, or an empty one if the lookup failed.
                objFrm.SetDNSNameforSelectedDomain = strDNSDomainName

                ' When connecting as the current user, the report's user and password are cleared;
                ' otherwise the stored credentials are copied.
                If objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption) = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser Then
                    objPermissionsReport.ConnectAsUser = Nothing
                    objPermissionsReport.ConnectAsPassword = Nothing

                Else
                    strSearchAttribute = objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName)
                    strSearchAttribute = Mid(strSearchAttribute, InStr(strSearchAttribute, "\") + 1)
                    objPermissionsReport.ConnectAsUser = strSearchAttribute
                    objPermissionsReport.ConnectAsPassword = objConnectionObject.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword)
                End If

                If blnShowWarningMessages Then
                    ' The form's window handle is passed to Collect only when warnings are wanted;
                    ' 0 is passed otherwise.
                    lngControlHwnd = objFrm.Handle.ToInt32
                Else
                    lngControlHwnd = 0
                End If

                ' Probe step, run only when the report database file exists and the caller did not
                ' already ask for a refresh. The report query gets a condition that is never true,
                ' so no rows return but the fields must still resolve. A query without "where"
                ' becomes "... WHERE 1=2", while "... WHERE x=1" becomes "... WHERE x=1 AND 1=2".
                ' If the recordset cannot be opened, blnRefreshData is forced to True so Collect
                ' regenerates the data.
                If Len(Dir(Support.Common.CurrentPath(strReportDatabaseName), FileAttribute.Hidden Or FileAttribute.ReadOnly Or FileAttribute.System)) > 0 Then
                    If blnRefreshData = False Then
                        'Call function to get report database name

                        If GetPermissionsReportDatabaseList(strReportID, strDomainName, strReportHostName, Support.Common.CurrentPath(strReportDatabaseName), varReportDatabaseList) = True Then

                            'Call function to fetch data from db.
                            strSQLStatement = objPermissionsReport.Query(strReportID)
                            'Apply the Where clause condition so that no data is returned and captures the Fields names if NOT EXISTS

                            intDefault = InStr(1, strSQLStatement, "where", CompareMethod.Text)
                            If intDefault = 0 Then
                                'statement doesn't contain the Where clause
                                strSQLStatement = strSQLStatement & " WHERE 1=2"
                            Else
                                'statement contains the Where clause, then add 1=2 additionally
                                strSQLStatement = strSQLStatement & " AND 1=2"
                            End If

                            ' Only the first entry of the database list is used for the probe.
                            If OpenConnection(objConnection, varReportDatabaseList(0)) = True Then

                                If OpenRecordSet(objrs, strSQLStatement, objConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, False) = False Then
                                    blnRefreshData = True
                                End If

                                CloseRecordset(objrs, True)
                                CloseConnection(objConnection)
                            End If
                        End If
                    End If
                End If

                ' The result of Collect decides below whether the ReportInfo entry is updated and
                ' whether the error dialog can appear.
                blnResult = objPermissionsReport.Collect(strCollectSQLStatement, strReportID, ReportTypeEnum.ReportTypeObjectBasedPermissionsReport, strReportDatabaseName, lngControlHwnd, blnRefreshData, False)

                'move the label to keep it centered on the FraDescription frame which bleeds the tabstrip control.
                objFrm.lblDescription.Top = (objFrm.tabReportTabs1.DisplayRectangle.Height - objFrm.lblDescription.Height) / 2

                objFrm.lblDescription.Text = "Generating report..."

                'Since the ListView covers the FraDescription frame, bring the FraDescription frame in focus
                objFrm.FraDescription.BringToFront()

                'Show control
                objFrm.FraDescription.Refresh()

                ' Only the first table name is kept on the form, at the end of the run.
                strReportTableName = objPermissionsReport.GetTableName(strReportID)

                ' The database list is read again after Collect, because the file may only now
                ' exist or may have been rebuilt. If the file is still absent, the list keeps its
                ' value from the probe or stays Nothing.
                If Len(Dir(Support.Common.CurrentPath(strReportDatabaseName), FileAttribute.Hidden Or FileAttribute.ReadOnly Or FileAttribute.System)) > 0 Then
                    'Call function to get report database name
                    Call GetPermissionsReportDatabaseList(strReportID, strDomainName, strReportHostName, Support.Common.CurrentPath(strReportDatabaseName), varReportDatabaseList)
                End If

                strSQLStatement = objPermissionsReport.Query(strReportID)


                ' Error counts come from tblError in two files: the enumeration file created above
                ' and the report database. Both are filtered by host and report.
                If Len(Dir(Support.Common.CurrentPath(strReportDatabaseName), FileAttribute.Hidden Or FileAttribute.ReadOnly Or FileAttribute.System)) > 0 Then
                    'get number of adenum errors
                    lngErrorCount = GetADEnumErrorRecordCount("tblError", Support.Common.CurrentPath("EVRENOEnum.ark"), strReportHostName, strReportID)
                    lngReportCollectErrorCount = GetReportCollectionErrorRecordCount("tblError", Support.Common.CurrentPath(strReportDatabaseName), strReportHostName, strDomainName, strReportID)
                End If

                strTabName = objFrm.SelectedTab

                If blnResult Then
                    ' The ReportInfo key is host & "-\objperms\-" & tab name, for example
                    ' "DC1-\objperms\-Main". The same key is rebuilt below to fetch the entry for
                    ' the error dialog, so the two must match.
                    Call UpdateReportInfoObject(strReportHostName, strDomainName, strReportID, Support.Common.CurrentPath(strReportDatabaseName), strCollectSQLStatement, lngErrorCount, lngReportCollectErrorCount, _
                                            strReportHostName & "-\objperms\-" & strTabName, intReportType, Nothing)

                    ' The error dialog is shown only when either count is non-zero and the entry
                    ' can be found.
                    If lngErrorCount <> 0 Or lngReportCollectErrorCount <> 0 Then
                        If ReportConstants.gobjReportInfoMGR.GetReportInfoObject(strReportHostName & "-\objperms\-" & strTabName, objReportInfoObject) Then
                            ShowErrorDialog(objReportInfoObject)
                        End If
                    End If
                End If
                ' Grid properties for this report type are applied before the data is loaded.
                Call SetGridPropertiesForTabType(intReportType, objFrm.grdReportData)

                'get the isCustomized flag
                If ISCustomized(strReportID, intReportType) = True Then

                    ' The Tag "C" marks a customized view and is read at the end to set the form's
                    ' customized state. Otherwise the Tag is emptied so a previous flag does not
                    ' carry over.
                    objFrm.Tag = "C"

                    'this is customized report. apply the user-selected fields in the customized order.

                    ' get the From clause of the query (ordering of the fields in the query should be same as the
                    ' ordering of the fields in table [tblPermissionRptMain] else we have to use the field names)
                    strQueryWithoutWhere = Mid(strSQLStatement, InStr(strSQLStatement, "From"))

                    ' The selected fields replace the column list, and everything from the first
                    ' "From" onward is kept, WHERE included. For example, "SELECT a, b From t
                    ' WHERE x" with selected fields "b, a" becomes "Select b, a From t WHERE x".
                    ' The InStr used here is case-sensitive, so it looks for "From" exactly.
                    If GetCustomViewSelectedFields(strReportID, intReportType, strQueryWithWhere) = True Then
                        strSQLStatement = "Select " & strQueryWithWhere & Space(1) & strQueryWithoutWhere
                    End If
                Else
                    objFrm.Tag = String.Empty
                End If


                ' The grid is filled with the same query that is then stored on the form, so later
                ' sorting reruns exactly what is shown.
                Call LoadPermissionsReportData(strReportID, objFrm.grdReportData, varReportDatabaseList, strSQLStatement)


                ' The whole database list is stored on the form, not just the first entry.
                objFrm.ReportDBName = varReportDatabaseList
                objFrm.ReportTableName = strReportTableName(0)

                objFrm.ReportSQLQuery = strSQLStatement
                objFrm.ReportViewerSQLQuery = strSQLStatement

            Else
                StartupHelpers.WriteToLog(Err.Number, "GetConnectionObject returned nothing", "mFunctions", "PreparePermissionsReport", "")
            End If
        Else
            StartupHelpers.WriteToLog(Err.Number, "Domain Name and/or connectionID is empty ", "mFunctions", "PreparePermissionsReport", "")
        End If

        ' Runs on every path except a cancel, including the log-only paths. The customized state
        ' follows the Tag, and the form is told that data is available.
        objFrm.InvalidateMDIToolBar(False)
        objFrm.SetCustomized(objFrm.Tag.Contains("C"))
        objFrm.InvalidateToolBar(False)

        objFrm.SetDataAvailable()

        ' References are released here because this sub has no separate exit block.
        objConnectionObject = Nothing
        objPermissionsReport = Nothing
        objADObjectInfoBase = Nothing

        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Freezes painting of the grid's parent while ReportGridLoader fills the grid, then sizes the
    ''' columns. The error handler logs the error, sets the result to False and resumes at ExitHere,
    ''' so unfreezing and the cursor reset happen on both paths. The function returns False when no
    ''' grid is given.
    ''' </summary>
    Public Function LoadPermissionsReportData(ByRef strReportDisplayName As String, ByRef objSourceGrid As DataGridView, ByRef varReportDatabaseList As Object, ByRef varReportSqlQuery As Object, Optional ByVal iSortOrder As DataGridViewColumnSortMode = DataGridViewColumnSortMode.Automatic) As Boolean
        Dim blnRetval As Boolean
        On Error GoTo ErrorHandler

        Dim objLoadReportData As ReportGridLoader

        If Not objSourceGrid Is Nothing Then
            objSourceGrid.Parent.Refresh()
            ' LockWindowUpdate holds painting of the parent window until the call with 0 below;
            ' skipping that call would leave the window frozen.
            ReportConstants.LockWindowUpdate(objSourceGrid.Parent.Handle.ToInt32)
            objLoadReportData = New ReportGridLoader

            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

            blnRetval = objLoadReportData.LoadReportData(objSourceGrid, varReportDatabaseList, varReportSqlQuery, strReportDisplayName)

        End If

ExitHere:
        objLoadReportData = Nothing
        If Not objSourceGrid Is Nothing Then
            SetGridColWidth(objSourceGrid)
            objSourceGrid.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            If objSourceGrid.ColumnCount > 0 Then
                ' The last column fills the remaining width but never shrinks below the first
                ' column's width.
                objSourceGrid.Columns(objSourceGrid.ColumnCount - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                objSourceGrid.Columns(objSourceGrid.ColumnCount - 1).MinimumWidth = objSourceGrid.Columns(0).Width
            End If
        End If

        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        ReportConstants.LockWindowUpdate(0)

        ' The Return ensures that the success path never falls into the error handler below.
        Return blnRetval

ErrorHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "LoadPermissionsReportData", "")
        blnRetval = False
        Resume ExitHere

    End Function

    ''' <summary>
    ''' The outputs start at -1 and empty strings. A False result with -1 therefore means no
    ''' matching row or a failed open, while a row with a null scan option gives 0. Only the first
    ''' matching row is read, and ExitHere closes the recordset and connection on both paths.
    ''' </summary>
    Public Function GetPermissionsReportDomainScanOption(ByVal strDatabaseName As String, ByVal strReportID As String, ByRef strDomainName As String, ByRef strHostName As String, ByRef iDomainScanOption As Short) As Boolean
        ' returns the domain Name saved for the report on call to the Sub and also the scan Option
        On Error GoTo ErrorHandler

        Dim adoConnection As Object = Nothing
        Dim adoRS As Object = Nothing
        Dim blnRetval As Boolean

        iDomainScanOption = -1
        strDomainName = String.Empty
        strHostName = String.Empty

        blnRetval = False

        If OpenConnection(adoConnection, strDatabaseName) = True Then
            If OpenRecordSet(adoRS, "SELECT [Domain Name], [Host Name], [Scan Option] FROM [tblPermissionRptDomainScanOption] WHERE [Report Name] = " & Quotes(strReportID), adoConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) = True Then
                If Not adoRS.EOF Then
                    iDomainScanOption = Nvl(adoRS("Scan Option").Value, 0)
                    strDomainName = Nvl(adoRS("Domain Name").Value, String.Empty)
                    strHostName = Nvl(adoRS("Host Name").Value, String.Empty)
                    blnRetval = True
                End If
            End If
        End If

ExitHere:
        CloseRecordset(adoRS, True)
        CloseConnection(adoConnection)
        GetPermissionsReportDomainScanOption = blnRetval
        Exit Function

ErrorHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "GetPermissionsReportDomainScanOption", "")
        blnRetval = False
        Resume ExitHere

    End Function

    ''' <summary>
    ''' Resets the list to three clickable detail columns, with single full-row selection and the
    ''' same 16x16 image list for both sizes. The column widths of 187, 120 and 267 add up to 574.
    ''' </summary>
    Public Sub InitializePermissionsReportsListView(ByRef objListView As ListView)
        objListView.Items.Clear()
        objListView.Columns.Clear()
        objListView.HeaderStyle = ColumnHeaderStyle.Clickable
        objListView.LabelEdit = False
        objListView.View = View.Details
        objListView.FullRowSelect = True
        objListView.HideSelection = False
        objListView.MultiSelect = False
        objListView.LargeImageList = MainForm.img16by16
        objListView.SmallImageList = MainForm.img16by16
        objListView.Columns.Add("Report Name")
        objListView.Columns.Add("Report Category")
        objListView.Columns.Add("Description")
        objListView.Columns(0).Width = 187
        objListView.Columns(1).Width = 120
        objListView.Columns(2).Width = 267
    End Sub

    ''' <summary>
    ''' Lists non-obsolete reports in name order. Rows whose template ID is neither Security nor
    ''' Auditing are skipped. Each item's key is the lowercased name, its text is the original name
    ''' and its image is "report". The function returns True once the whole recordset is read, even
    ''' when no row qualified.
    ''' </summary>
    Public Function LoadPermissionsReportsFromDB(ByRef strDBName As String, ByRef objListView As ListView) As Boolean
        ' loads the configured permission reports into the list view
        On Error GoTo ErrorHandler

        Dim adoConnection As Object = Nothing
        Dim adoRS As Object = Nothing
        Dim itmX As System.Windows.Forms.ListViewItem
        Dim lngTemplateId As Short
        Dim strReportCategoryName As String
        Dim strLowerCaseReportName As String
        Dim strReportName As String

        LoadPermissionsReportsFromDB = False

        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        If OpenConnection(adoConnection, strDBName) = True Then
            If OpenRecordSet(adoRS, "SELECT [Report Name], [Report Template ID], [Description] FROM tblPermissionRptMain WHERE [Obsolete] = 0 ORDER BY [Report Name]", adoConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) = True Then
                Do While Not adoRS.EOF
                    lngTemplateId = 0
                    lngTemplateId = adoRS("Report Template ID").Value
                    ' The category text set here must match the strings that
                    ' GetPermissionsReportTypeFromCategoryName accepts, or a listed category could
                    ' not be mapped back.
                    Select Case lngTemplateId
                        Case ReportConstants.PermissionsReportType2.PermissionsReportTypeSecurity
                            strReportCategoryName = "Security Permissions"
                        Case ReportConstants.PermissionsReportType2.PermissionsReportTypeAuditing
                            strReportCategoryName = "Auditing Permissions"
                        Case Else
                            strReportCategoryName = String.Empty
                    End Select

                    If Not String.IsNullOrEmpty(strReportCategoryName) Then
                        strReportName = adoRS("Report Name").Value
                        strLowerCaseReportName = LCase(strReportName)
                        itmX = objListView.Items.Add(strLowerCaseReportName, strReportName, "report")
                        itmX.SubItems.Add(strReportCategoryName)
                        itmX.SubItems.Add(adoRS("Description").Value)
                    End If

                    adoRS.MoveNext()
                Loop
                LoadPermissionsReportsFromDB = True
                ' ExitHere closes the recordset and connection again when they are not Nothing,
                ' which also covers the error path.
                CloseRecordset(adoRS, True)
            End If
            CloseConnection(adoConnection)
        End If

ExitHere:
        If Not adoRS Is Nothing Then
            CloseRecordset(adoRS, True)
        End If

        If Not adoConnection Is Nothing Then
            CloseConnection(adoConnection)
        End If
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        Exit Function

ErrorHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "LoadPermissionsReportsFromDB", "")
        LoadPermissionsReportsFromDB = False
        Resume ExitHere

    End Function

    ''' <summary>
    ''' Resets the list and shows one placeholder item keyed "NoReport" with the "warn" image. The
    ''' first column is widened to 487 and the header is hidden, so the list reads as a message.
    ''' Errors are only logged.
    ''' </summary>
    Public Sub InvalidatePermissionsReportsListView(ByRef objListView As ListView)
        On Error GoTo ErrorHandler
        InitializePermissionsReportsListView(objListView)
        objListView.Items.Add("NoReport", "No reports configured. Please click New to create a new Permission report.", "warn")
        objListView.Columns(0).Width = 487
        objListView.Columns(1).Width = 54
        objListView.Columns(2).Width = 54
        objListView.HeaderStyle = ColumnHeaderStyle.None
        ' The placeholder is selected so the list always has a current item.
        objListView.Items(0).Selected = True
        Exit Sub

ErrorHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "InvalidatePermissionsReportsListView", "")
    End Sub

    ''' <summary>
    ''' Matching ignores case, so "security permissions" gives the Security type and True. Trim is
    ''' used only for the blank test, so a name with a leading space falls to Case Else and returns
    ''' False. A blank name skips the Select, leaving the type 0 and the result at its default of
    ''' False.
    ''' </summary>
    Public Function GetPermissionsReportTypeFromCategoryName(ByVal strCategoryName As String, ByRef iPermissionsReportType As Short) As Boolean
        iPermissionsReportType = 0
        If Not String.IsNullOrEmpty(Trim(strCategoryName)) Then
            Select Case LCase(strCategoryName)
                Case LCase("Security Permissions")
                    iPermissionsReportType = ReportConstants.PermissionsReportType2.PermissionsReportTypeSecurity
                    GetPermissionsReportTypeFromCategoryName = True
                Case LCase("Auditing Permissions")
                    iPermissionsReportType = ReportConstants.PermissionsReportType2.PermissionsReportTypeAuditing
                    GetPermissionsReportTypeFromCategoryName = True
                Case Else
                    iPermissionsReportType = 0
                    GetPermissionsReportTypeFromCategoryName = False
            End Select
        End If
    End Function

    ''' <summary>
    ''' The reverse of the mapping above; an unknown type gives an empty name and False.
    ''' </summary>
    Public Function GetPermissionsReportCategoryNameFromType(ByVal iPermissionsReportType As Short, ByRef strCategoryName As String) As Boolean
        Select Case iPermissionsReportType
            Case ReportConstants.PermissionsReportType2.PermissionsReportTypeSecurity
                strCategoryName = "Security Permissions"
                GetPermissionsReportCategoryNameFromType = True
            Case ReportConstants.PermissionsReportType2.PermissionsReportTypeAuditing
                strCategoryName = "Auditing Permissions"
                GetPermissionsReportCategoryNameFromType = True
            Case Else
                strCategoryName = String.Empty
                GetPermissionsReportCategoryNameFromType = False
        End Select
    End Function

End Module
End Namespace
