' Builds and shows a built-in security report on a report form, and provides helpers for that
' report: reading stored parameter and field values, cloning a connection under a new ID, and
' merging grid cells. PrepareBuiltinSecurityReport clears the form, resolves the connection and
' asks for credentials when it is not connected. It then points a BuiltinSecurityReports collector
' at the domain controller and lets it collect into the report database. Finally it loads the grid
' from that database with the report query, which is narrowed to the stored columns for a
' customized view. MergeDataGridColumn picks the columns to merge from a "Tab-Group" name.
Imports EVRENOManager60
Imports EVRENOManager60.Support

Namespace Reporting
Partial Module ReportFunctions

#Region " Report Related "

    ''' <summary>
    ''' Runs in a fixed order: reset the form, resolve the connection, configure the collector, test
    ''' the existing database, collect, count errors, then load the grid. Afterwards the form holds
    ''' the database list, table name and query that were used.
    ''' </summary>
    Public Sub PrepareBuiltinSecurityReport(ByRef strReportID As String, ByRef objFrm As BuiltinReportForm, ByVal blnRefreshData As Boolean, _
                                            ByVal blnShowWarningMessages As Boolean, ByVal objBRSecurityReportItemObject As BuiltinSecurityReportSelInfo)
        ' Resume Next means a failing statement is skipped and the steps after it still run.
        ' Because of this, the toolbar updates and the cursor reset at the end are reached even
        ' when a call in the middle fails.
        On Error Resume Next
        Dim blnsucess As Boolean
        Dim lngADEnumErrorCount As Integer, lngIndex As Integer, lngReportCollectorErrorCount As Integer, lngFormHandle As Integer
        Dim objBuiltinReports As BuiltinSecurityReports = Nothing
        Dim objConection As Object, udtDBConnection As Object
        Dim udtConnection As ReportPropertyStore
        Dim objReportsInfo As ReportInfo
        Dim rsTempPermissions As Object
        Dim mintSelectedImageIndex As Short
        Dim strStatus As String, strConObjectID As String, strCurrentTabType As String, strQueryColumnsSelected As String
        Dim strDnsDomainName As String, strSelectedDomain As String, strAdminHostName As String
        Dim strADEnumDatabaseName As String = ""
        Dim strQuery As String
        Dim vntArrTableName() As String
        Dim strRemaningQuery As String, strActualQuery As String, strUserName As String
        Dim udtDBName As Object = Nothing

        udtConnection = Nothing
        strStatus = ""
        objReportsInfo = Nothing
        udtDBConnection = Nothing
        rsTempPermissions = Nothing
        strActualQuery = String.Empty

        ' Returns before the form is touched, so the grid and the cursor stay as they were while
        ' another operation is processing.
        If ReportConstants.gblnProcessing = True Then Exit Sub
        ' The grid and the form's report fields are cleared first, so an early exit such as a
        ' cancelled login leaves an empty grid rather than the previous report.
        objFrm.grdReportData.DataSource = Nothing
        objFrm.grdReportData.RowCount = 0
        ' This fixed value is passed unchanged to UpdateReportInfoObject and
        ' SetGridPropertiesForTabType.
        mintSelectedImageIndex = 4

        objFrm.ReportDBName = Nothing
        objFrm.ReportTableName = Nothing
        objFrm.ReportSQLQuery = Nothing
        objFrm.grdReportData.Refresh()

        ' Both the cancel exit and the end of the method put the cursor back to Default.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        objFrm.lblDescription.Text = Nothing
        objFrm.FraDescription.BringToFront()
        objFrm.FraDescription.Refresh()

        ' Dir is given the read-only, hidden and system attributes so such files still count as
        ' present. CheckDB("ADEnum") runs only when EVRENOEnum.ark is not found.
        If Len(Dir(Common.CurrentPath("EVRENOEnum.ark"), vbReadOnly Or vbHidden Or vbSystem)) = 0 Then
            ' The late-bound object exists only for the CheckDB call and is released right after
            ' it.
            objConection = New EVRENOManager60.ADObjectInfoBase
            objConection.AppPath = Common.CurrentPath("")
            objConection.AppInstallFolderPath = Common.CurrentPath("")
            objConection.CheckDB("ADEnum")
            objConection = Nothing
        End If

        strSelectedDomain = objFrm.GetSelectedDomainName
        strConObjectID = objFrm.CurrentConnectionObjectID

        ' Both values must be non-empty. Otherwise only a log entry is written, and the toolbar
        ' and cursor steps at the end still run.
        If Not (String.IsNullOrEmpty(strSelectedDomain)) And Not (String.IsNullOrEmpty(strConObjectID)) Then
            If ReportConstants.gobjConnectionMGR.GetConnectionObject(strConObjectID, udtConnection) Then
                ' TestConnection runs only for a NotConnected status. When it fails, the login
                ' dialog is shown with this connection object.
                If udtConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectionStatus) = ConnectionManager.ConnectionStatus.ConMGRConnectionStatusNotConnected Then
                    blnsucess = TestConnection(udtConnection)
                    If blnsucess = False Then
                        ' LoginCanceled is cleared before the dialog so that a True value left
                        ' from an earlier cancel does not end this run.
                        udtConnection.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled, False)
                        ConnectAsForm.gUserContextInfoEx = udtConnection
                        ConnectAsForm.ShowDialog()
                        ConnectAsForm = Nothing
                        objFrm.Refresh()
                        ' A cancel ends the method here. Any other close of the dialog continues
                        ' without testing the connection again, and blnsucess is overwritten
                        ' before Collect anyway.
                        If udtConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled) = True Then
                            objFrm.InvalidateMDIToolBar(False)
                            objFrm.InvalidateToolBar(False)
                            objFrm.lblDescription.Text = "The operation was canceled by the user."
                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                            Exit Sub
                        End If
                        blnsucess = True
                    End If
                End If

                objBuiltinReports = New BuiltinSecurityReports
                objBuiltinReports.AppPath = Common.CurrentPath("")
                objBuiltinReports.AppInstallFolderPath = Common.CurrentPath("")

                ' The domain controller name is used as the collector's host and target. It is
                ' also the key for the database name, the error counts and the report info entry.
                strAdminHostName = udtConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
                objBuiltinReports.HostName = strAdminHostName
                objBuiltinReports.DomainName = udtConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)
                objBuiltinReports.TargetHostName = strAdminHostName
                objBuiltinReports.BuiltinSecurityReportItemObject = objBRSecurityReportItemObject

                GetReportDatabaseName(strAdminHostName, Common.ReportTypeEnum.BuiltinSecurityReports, String.Empty, objBRSecurityReportItemObject.ReportID, strADEnumDatabaseName)
                strDnsDomainName = udtConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName)

                ' The DNS name is looked up only when the connection has none stored. A name that
                ' is found is saved on the connection so later runs skip the lookup, and the form
                ' receives the value even when it is empty.
                If String.IsNullOrEmpty(strDnsDomainName) Then
                    strDnsDomainName = GetDNSNameEx(udtConnection, False)
                    If Not (String.IsNullOrEmpty(strDnsDomainName)) Then
                        objFrm.SetDNSNameforSelectedDomain = strDnsDomainName
                        udtConnection.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName, strDnsDomainName)
                    End If
                End If
                objFrm.SetDNSNameforSelectedDomain = strDnsDomainName

                If udtConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption) = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser Then
                    objBuiltinReports.ConnectAsUser = vbNullString
                    objBuiltinReports.ConnectAsPassword = vbNullString
                Else
                    strUserName = udtConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName)
                    strUserName = Mid(strUserName, InStr(strUserName, "\") + 1)
                    objBuiltinReports.ConnectAsUser = strUserName
                    objBuiltinReports.ConnectAsPassword = udtConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword)
                End If

                ' A form handle is passed to Collect only when warnings may be shown; 0 is passed
                ' otherwise.
                If blnShowWarningMessages = True Then
                    lngFormHandle = objFrm.Handle.ToInt32
                Else
                    lngFormHandle = 0
                End If
                ' The existing database is tested only when its file exists and no refresh was
                ' asked for. The report query is run with a condition that is never true, so no
                ' rows come back, but the tables and columns must still exist. If opening the
                ' recordset fails, blnRefreshData becomes True and Collect rebuilds the data.
                If Len(Dir(Common.CurrentPath(strADEnumDatabaseName), vbReadOnly Or vbHidden Or vbSystem)) > 0 Then
                    If blnRefreshData = False Then
                        ' udtDBName is filled here, and its first element is the database that is
                        ' opened.
                        If GetPermissionsReportDatabaseList(objBRSecurityReportItemObject.ReportID, strSelectedDomain, strAdminHostName, Common.CurrentPath(strADEnumDatabaseName), udtDBName) Then
                            strActualQuery = objBuiltinReports.Query(objBRSecurityReportItemObject.ReportID)
                            ' Example: "SELECT a FROM t" becomes "SELECT a FROM t WHERE 1=2", and
                            ' "SELECT a FROM t WHERE b=1" becomes "... WHERE b=1 AND 1=2". The
                            ' search for "where" ignores case.
                            lngIndex = InStr(1, strActualQuery, "where", CompareMethod.Text)
                            If lngIndex = 0 Then
                                strActualQuery = strActualQuery + " WHERE 1=2"
                            Else
                                strActualQuery = strActualQuery + " AND 1=2"
                            End If

                            If OpenConnection(udtDBConnection, udtDBName(0)) Then
                                blnsucess = OpenRecordSet(rsTempPermissions, strActualQuery, udtDBConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, False)
                                If Not (blnsucess) Then
                                    blnRefreshData = True
                                End If
                                ' The recordset and the connection are closed whether or not the
                                ' open succeeded. When OpenConnection fails, blnRefreshData keeps
                                ' the caller's value.
                                Call CloseRecordset(rsTempPermissions, True)
                                Call CloseConnection(udtDBConnection)
                            End If
                        End If
                    End If
                End If

                ' The reset matters under Resume Next. If Collect raises an error, the assignment
                ' is skipped, and a True left from earlier would otherwise read as success.
                blnsucess = False
                blnsucess = objBuiltinReports.Collect(strStatus, strReportID, 4, strADEnumDatabaseName, lngFormHandle, blnRefreshData, False)

                ' Centres the label vertically in the tab area. For example, a height of 400 and a
                ' label of 20 give a Top of 190.
                objFrm.lblDescription.Top = (objFrm.tabReportTabs1.DisplayRectangle.Height - objFrm.lblDescription.Height) / 2
                objFrm.lblDescription.Text = "Generating report..."
                objFrm.FraDescription.BringToFront()
                objFrm.FraDescription.Refresh()

                'Get the database table name
                vntArrTableName = objBuiltinReports.GetTableName(strReportID)

                ' The database list is read again after Collect. The earlier read happens only
                ' when the file already existed and no refresh was asked for, so udtDBName could
                ' still be empty at this point.
                If Len(Dir(Common.CurrentPath(strADEnumDatabaseName), vbReadOnly Or vbHidden Or vbSystem)) > 0 Then
                    GetPermissionsReportDatabaseList(objBRSecurityReportItemObject.ReportID, strSelectedDomain, strAdminHostName, Common.CurrentPath(strADEnumDatabaseName), udtDBName)
                End If
                strQuery = objBuiltinReports.Query(objBRSecurityReportItemObject.ReportID)

                ' The counts are read only when the report database file exists. Otherwise both
                ' stay 0 and no error dialog is shown. One count comes from the error table of the
                ' fixed file checked at the start, the other from the report database.
                If Len(Dir(Common.CurrentPath(strADEnumDatabaseName), vbReadOnly Or vbHidden Or vbSystem)) > 0 Then
                    lngADEnumErrorCount = GetADEnumErrorRecordCount("tblError", Common.CurrentPath("EVRENOEnum.ark"), strAdminHostName, strReportID)
                    lngReportCollectorErrorCount = GetReportCollectionErrorRecordCount("tblError", Common.CurrentPath(strADEnumDatabaseName), strAdminHostName, strSelectedDomain, strReportID)
                End If

                strCurrentTabType = objFrm.SelectedTab
                ' The report info is updated only after a successful Collect. Its key joins host
                ' and report ID, so host "DC1" and ID "12" give "DC1-\builtin\-12". The same key
                ' is used to find the info for the error dialog, which appears only when either
                ' count is non-zero.
                If blnsucess Then
                    Call UpdateReportInfoObject(strAdminHostName, strSelectedDomain, strReportID, Common.CurrentPath(strADEnumDatabaseName), strStatus, lngADEnumErrorCount, lngReportCollectorErrorCount, String.Concat(strAdminHostName, "-\builtin\-", objBRSecurityReportItemObject.ReportID), mintSelectedImageIndex, Nothing)
                    If (lngADEnumErrorCount <> 0) Or (lngReportCollectorErrorCount <> 0) Then
                        If ReportConstants.gobjReportInfoMGR.GetReportInfoObject(String.Concat(strAdminHostName, "-\builtin\-", objBRSecurityReportItemObject.ReportID), objReportsInfo) Then
                            ShowErrorDialog(objReportsInfo)
                        End If
                    End If
                End If

                Call SetGridPropertiesForTabType(mintSelectedImageIndex, objFrm.grdReportData)
                ' Tag "C" is what SetCustomized reads at the end. Clearing it in the other branch
                ' keeps a "C" from an earlier report from carrying over.
                If ISCustomized(objBRSecurityReportItemObject.ReportID, Common.ReportTypeEnum.BuiltinSecurityReports) = True Then
                    objFrm.Tag = "C"
                    ' When the stored column list is found, the select list is replaced and the
                    ' text from the first "from" onward is kept. For example, "SELECT a, b FROM t
                    ' WHERE x=1" with stored "a" becomes "Select a FROM t WHERE x=1".
                    strRemaningQuery = strQuery.Substring(strQuery.IndexOf("from", StringComparison.OrdinalIgnoreCase))
                    blnsucess = GetCustomViewSelectedFields(objBRSecurityReportItemObject.ReportID, _
                                                            5, strQueryColumnsSelected)
                    If blnsucess = True Then

                        strQuery = "Select " + strQueryColumnsSelected
                    End If

                    If Len(Trim(strRemaningQuery)) <> 0 Then
                        ' The first four characters are lowered before comparing, so "FROM" and
                        ' "From" also match.
                        If strRemaningQuery.Trim().Substring(0, 4).ToLower() = "from" Then
                            strQuery = strQuery + " " + strRemaningQuery
                        End If
                    End If


                Else
                    objFrm.Tag = String.Empty
                End If

                ' The grid is filled from the database list with the final query. That same query
                ' is stored as both the SQL query and the viewer query.
                Call LoadPermissionsReportData(strReportID, objFrm.grdReportData, udtDBName, strQuery, DataGridViewColumnSortMode.Automatic)
                objFrm.SecurityReportDBName = udtDBName
                objFrm.ReportTableName = vntArrTableName(0)
                objFrm.ReportSQLQuery = strQuery
                objFrm.ReportViewerSQLQuery = strQuery

            Else
                StartupHelpers.WriteToLog(Err.Number, "GetConnectionObject returned nothing", "mFunctions", "PreparePermissionsReport", "")
            End If
        Else
            StartupHelpers.WriteToLog(Err.Number, "Domain Name and/or connectionID is empty ", "mFunctions", "PreparePermissionsReport", "")
        End If

        ' These run on every path except the processing guard and the login cancel, which exit
        ' earlier.
        objFrm.InvalidateMDIToolBar(False)
        objFrm.SetCustomized(objFrm.Tag.Contains("C"))
        objFrm.InvalidateToolBar(False)
        objFrm.SetDataAvailable()

        'Release objects
        udtConnection = Nothing
        objBuiltinReports = Nothing

        objConection = Nothing

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub


    'This functon gets the parameter value from "tblBuiltinReportSettings" table
    Public Sub GetBRItemParamValueFromDB(ByVal strDatabaseName As String, ByVal strBuiltinReportItemID As String, _
                                           ByVal strParameterName As String, ByRef iParameterType As Short, _
                                           ByRef varParameterValue As Object)

        Dim udtDBConnection As Object = Nothing
        Dim rsBuiltinReportSettings As Object = Nothing

        ' The value is reset first, so a failed connection, a failed query or a missing row all
        ' return Nothing. iParameterType is left unchanged in those cases.
        varParameterValue = Nothing

        If OpenConnection(udtDBConnection, strDatabaseName) = True Then

            ' Matches on report ID and parameter name with Quotes around each value. Only the
            ' first matching row is read, through a forward-only cursor.
            If OpenRecordSet(rsBuiltinReportSettings, "SELECT [Parameter Type], [Parameter Value] " _
                                + "FROM [tblBuiltinReportSettings] WHERE [Report ID] = " _
                                + Quotes(strBuiltinReportItemID) + " AND [Parameter Name] = " _
                                + Quotes(strParameterName), udtDBConnection, _
                                ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) Then

                If Not (rsBuiltinReportSettings.EOF) Then
                    iParameterType = rsBuiltinReportSettings("Parameter Type").value
                    varParameterValue = rsBuiltinReportSettings("Parameter Value").value
                End If

                ' The recordset and the connection are closed on every path that opened them.
                Call CloseRecordset(rsBuiltinReportSettings, True)
            End If

            Call CloseConnection(udtDBConnection)

        End If

    End Sub

    'This functon gets the filter fields value from "tblBuiltinReportFields" table
    Public Sub GetBRItemFieldsValue(ByVal strDatabaseName As String, ByVal strBuiltinReportItemID As String, _
                                      ByVal strObjectName As String, ByRef varFieldsValue As Object)

        Dim udtDBConnection As Object = Nothing
        Dim rsBuiltinReportFields As Object = Nothing

        ' Returns Nothing when the connection, the query or the row lookup fails.
        varFieldsValue = Nothing

        If OpenConnection(udtDBConnection, strDatabaseName) = True Then

            If OpenRecordSet(rsBuiltinReportFields, "SELECT [Fields Value] " _
                                + "FROM [tblBuiltinReportFields] WHERE [Report ID] = " _
                                + Quotes(strBuiltinReportItemID) + " AND [Object Name] = " _
                                + Quotes(strObjectName), udtDBConnection, _
                                ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) Then

                If Not (rsBuiltinReportFields.EOF) Then
                    ' Only the first row for this report ID and object name is read.
                    varFieldsValue = rsBuiltinReportFields("Fields Value").value
                End If

                Call CloseRecordset(rsBuiltinReportFields, True)
            End If

            Call CloseConnection(udtDBConnection)

        End If

    End Sub

    ''' <summary>
    ''' Clones the connection and stores the clone under an ID built as domain-host. For example,
    ''' "corp.local" and "DC1" give "corp.local-DC1". The ID as left by GetUniqueConnectionID is set
    ''' on the clone and returned. The result is AddConnection's return value, or False on an error
    ''' or an empty ID.
    ''' </summary>
    Public Function AddNewConnectionFromConnectionID(ByVal strConnectionID As String, ByRef strConnectionDomainName As String, ByRef strConnectionHostName As String, ByRef strNewConectionID As String) As Boolean
        On Error GoTo ErrorHandler
        Dim udtConnection As ReportPropertyStore = Nothing

        ' The outputs are cleared first, so an empty ID or a failed clone returns empty strings.
        ' An error raised later can leave them partly filled.
        AddNewConnectionFromConnectionID = False
        strConnectionDomainName = String.Empty
        strConnectionHostName = String.Empty
        strNewConectionID = String.Empty

        If Not (String.IsNullOrEmpty(strConnectionID)) Then
            Call ReportConstants.gobjConnectionMGR.CloneConnection(strConnectionID, udtConnection)
            If Not (udtConnection Is Nothing) Then
                strConnectionDomainName = udtConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)
                strConnectionHostName = udtConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
                strNewConectionID = String.Concat(strConnectionDomainName, "-", strConnectionHostName)
                Call ReportConstants.gobjConnectionMGR.GetUniqueConnectionID(strNewConectionID)
                udtConnection.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectionID, strNewConectionID)
                AddNewConnectionFromConnectionID = ReportConstants.gobjConnectionMGR.AddConnection(udtConnection)
            End If
        End If

ExitHandler:
        udtConnection = Nothing
        Exit Function

' Logs the error, returns False, and goes through ExitHandler so the clone reference is released.
ErrorHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "AddNewConnectionFromConnectionID", "")

        AddNewConnectionFromConnectionID = False
        Resume ExitHandler
    End Function

    ''' <summary>
    ''' The tab name is split at its first "-": "Users-Members" gives the tab "Users" and the group
    ''' "Members". A name without "-" leaves both empty, so only the general columns further down
    ''' apply. IsFieldPresentInGrid returns -1 for a column that is not in the grid, and only
    ''' present columns are merged.
    ''' </summary>
    Public Sub MergeDataGridColumn(ByRef objGrid As DataGridView, ByRef e As DataGridViewCellPaintingEventArgs, ByVal strTabName As String)
        Dim intIndex As Short, strTabs As String = "", strGroups As String = ""
        Dim blnIsAdd As Boolean

        'Split tab name and groups.
        blnIsAdd = InStr(strTabName, "-") > 0
        If blnIsAdd = True Then
            strTabs = Mid(strTabName, 1, InStr(strTabName, "-") - 1)
            strGroups = Mid(strTabName, InStr(strTabName, "-") + 1)
        End If

        ' Column 0 is merged even when the grid has a single column; everything else needs at
        ' least two columns.
        Call MergeSelectedRow(objGrid, 0, e)
        blnIsAdd = objGrid.ColumnCount >= 2
        If blnIsAdd = True Then
            If strTabs = "Domain" Then
                ' "Domain-Domain Controllers" splits at the first "-" into the tab "Domain" and
                ' the group "Domain Controllers". The "-" inside "Read-Only" belongs to a column
                ' name and plays no part in this split.
                If strGroups = "Domain Controllers" Then
                    intIndex = ReportConstants.IsFieldPresentInGrid(objGrid, "[Domain controller]")
                    blnIsAdd = intIndex <> -1
                    If blnIsAdd = True Then
                        Call MergeSelectedRow(objGrid, intIndex, e)
                    End If
                    intIndex = ReportConstants.IsFieldPresentInGrid(objGrid, "[Global Catalog]")
                    blnIsAdd = intIndex <> -1
                    If blnIsAdd = True Then
                        Call MergeSelectedRow(objGrid, intIndex, e)
                    End If
                    intIndex = ReportConstants.IsFieldPresentInGrid(objGrid, "[Read-Only Domain Controller]")
                    blnIsAdd = intIndex <> -1
                    If blnIsAdd = True Then
                        Call MergeSelectedRow(objGrid, intIndex, e)
                    End If
                    intIndex = ReportConstants.IsFieldPresentInGrid(objGrid, "[Operating System]")
                    blnIsAdd = intIndex <> -1
                    If blnIsAdd = True Then
                        Call MergeSelectedRow(objGrid, intIndex, e)
                    End If
                    intIndex = ReportConstants.IsFieldPresentInGrid(objGrid, "[Version]")
                    blnIsAdd = intIndex <> -1
                    If blnIsAdd = True Then
                        Call MergeSelectedRow(objGrid, intIndex, e)
                    End If
                    intIndex = ReportConstants.IsFieldPresentInGrid(objGrid, "[Service Pack]")
                    blnIsAdd = intIndex <> -1
                    If blnIsAdd = True Then
                        Call MergeSelectedRow(objGrid, intIndex, e)
                    End If
                    intIndex = ReportConstants.IsFieldPresentInGrid(objGrid, "[Site Name]")
                    blnIsAdd = intIndex <> -1
                    If blnIsAdd = True Then
                        Call MergeSelectedRow(objGrid, intIndex, e)
                    End If
                End If
            End If

            ' Either of these two tabs merges the unique ID column, whatever the group is.
            If strTabs = "Group Policy Objects" Or strTabs = "WMI Filters" Then
                intIndex = ReportConstants.IsFieldPresentInGrid(objGrid, "[Unique ID]")
                blnIsAdd = intIndex <> -1
                If blnIsAdd = True Then
                    Call MergeSelectedRow(objGrid, intIndex, e)
                End If
            End If

            If strTabs = "Password Settings Objects" Then
                If strGroups = "Links" Then
                    intIndex = ReportConstants.IsFieldPresentInGrid(objGrid, "[Precedence]")
                    blnIsAdd = intIndex <> -1
                    If blnIsAdd = True Then
                        Call MergeSelectedRow(objGrid, intIndex, e)
                    End If
                End If
            End If

            ' On user and group tabs the GUID and SID columns are merged here. The "Members" group
            ' adds the member columns.
            If strTabs = "Users" Or strTabs = "Groups" Then
                intIndex = ReportConstants.IsFieldPresentInGrid(objGrid, "[Object GUID]")
                blnIsAdd = intIndex <> -1
                If blnIsAdd = True Then
                    Call MergeSelectedRow(objGrid, intIndex, e)
                End If

                intIndex = ReportConstants.IsFieldPresentInGrid(objGrid, "[Object SID]")
                blnIsAdd = intIndex <> -1
                If blnIsAdd = True Then
                    Call MergeSelectedRow(objGrid, intIndex, e)
                End If

                If strGroups = "Members" Then
                    intIndex = ReportConstants.IsFieldPresentInGrid(objGrid, "[Member GUID]")
                    blnIsAdd = intIndex <> -1
                    If blnIsAdd = True Then
                        Call MergeSelectedRow(objGrid, intIndex, e)
                    End If

                    intIndex = ReportConstants.IsFieldPresentInGrid(objGrid, "[Member SID]")
                    blnIsAdd = intIndex <> -1
                    If blnIsAdd = True Then
                        Call MergeSelectedRow(objGrid, intIndex, e)
                    End If

                    intIndex = ReportConstants.IsFieldPresentInGrid(objGrid, "[Member FQDN]")
                    blnIsAdd = intIndex <> -1
                    If blnIsAdd = True Then
                        Call MergeSelectedRow(objGrid, intIndex, e)
                    End If

                    intIndex = ReportConstants.IsFieldPresentInGrid(objGrid, "[Members]")
                    blnIsAdd = intIndex <> -1
                    If blnIsAdd = True Then
                        Call MergeSelectedRow(objGrid, intIndex, e)
                    End If
                End If
            End If

            intIndex = ReportConstants.IsFieldPresentInGrid(objGrid, "[Object GUID]")
            blnIsAdd = intIndex <> -1
            If blnIsAdd = True Then
                Call MergeSelectedRow(objGrid, intIndex, e)
            End If

            intIndex = ReportConstants.IsFieldPresentInGrid(objGrid, "[Object SID]")
            blnIsAdd = intIndex <> -1
            If blnIsAdd = True Then
                Call MergeSelectedRow(objGrid, intIndex, e)
            End If

            intIndex = ReportConstants.IsFieldPresentInGrid(objGrid, "[Object Type]")
            blnIsAdd = intIndex <> -1
            If blnIsAdd = True Then
                Call MergeSelectedRow(objGrid, intIndex, e)
            End If

            blnIsAdd = intIndex <> -1
            If blnIsAdd = True Then
                Call MergeSelectedRow(objGrid, intIndex, e)
            End If

            intIndex = ReportConstants.IsFieldPresentInGrid(objGrid, "[Fully qualified domain name of object]")
            blnIsAdd = intIndex <> -1
            If blnIsAdd = True Then
                Call MergeSelectedRow(objGrid, intIndex, e)
            End If


            intIndex = ReportConstants.IsFieldPresentInGrid(objGrid, "[Object Name]")
            blnIsAdd = intIndex <> -1
            If blnIsAdd = True Then
                Call MergeSelectedRow(objGrid, intIndex, e)
            End If

            ' The owner column is merged only for the Security or Auditing group, on any tab.
            If strGroups = "Security" Or strGroups = "Auditing" Then
                intIndex = ReportConstants.IsFieldPresentInGrid(objGrid, "[Owner]")
                blnIsAdd = intIndex <> -1
                If blnIsAdd = True Then
                    Call MergeSelectedRow(objGrid, intIndex, e)
                End If
            End If

            ' "[Number of groups]" is tried only when "[Number of members]" is not in the grid, so
            ' at most one of the two is merged.
            intIndex = ReportConstants.IsFieldPresentInGrid(objGrid, "[Number of members]")
            blnIsAdd = intIndex <> -1
            If blnIsAdd = True Then
                Call MergeSelectedRow(objGrid, intIndex, e)
            Else
                intIndex = ReportConstants.IsFieldPresentInGrid(objGrid, "[Number of groups]")
                blnIsAdd = intIndex <> -1
                If blnIsAdd = True Then
                    Call MergeSelectedRow(objGrid, intIndex, e)
                End If
            End If
        End If
    End Sub

#End Region

End Module
End Namespace
