' Saves and reads one custom column list per report ID and report type in the tblCustomView table
' of the settings database, and builds a quick report for the node selected in the form's tree.
' PrepareQuickReports checks the node and makes sure the enumeration database exists. It connects,
' asking for credentials when the connection test fails, then runs collection through QuickReports
' and records error counts in the report info manager. Finally it builds the grid query, replacing
' the column list with the saved one when ISCustomized and GetCustomViewSelectedFields find a
' view, and fills the grid. Each database helper opens and closes its own connection, and a
' Finally block closes the connection and recordset again if their variables are still set.
Imports System.Security.Permissions
Imports System.IO
Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic
Imports EVRENOManager60.Support.Common
Imports EVRENOManager60
Imports EVRENOManager60.ADObjectInfoBase
Imports EVRENOManager60.QuickReports
Imports System.Management
Imports System.Data.DataTableExtensions
Imports System.Reflection
Imports EVRENO

Namespace Reporting
Partial Module ReportFunctions

#Region "Quick reports code"


    ''' <summary>
    ''' Works as replace-then-insert. Zap first deletes every row for this report ID and type, then
    ''' one new row is appended, so the pair keeps a single row. Returns True only after Update has
    ''' run. If the ID is blank, the type is -1 or the field list is empty, nothing in the database
    ''' is touched and False is returned.
    ''' </summary>
    Public Function SaveCustomViewSettingsInDB(ByVal strReportID As String, ByVal iReportType As ReportTypeEnum, ByVal strFields As String) As Boolean

        Dim oConnection As Object = Nothing
        Dim oRS As Object = Nothing
        Dim lRet As Boolean
        Try
            SaveCustomViewSettingsInDB = False
            If Not (String.IsNullOrEmpty(Trim(strReportID))) And iReportType <> -1 And Not String.IsNullOrEmpty(strFields) Then
                'Refresh the db now
                Call Zap("[tblCustomView]", CurrentPath("EVRENOSettings.src"), "[ReportID] = " & Quotes(strReportID) & " AND " & "[ReportType] =" & iReportType)
                ' The delete has already run by this point, so if the open or the insert fails, no
                ' row remains for the pair and the function returns False.
                lRet = OpenConnection(oConnection, CurrentPath("EVRENOSettings.src"))
                If lRet = True Then
                    ' The always-false condition 1=2 opens an empty recordset that still carries
                    ' the table's columns, so AddNew can append without reading any existing rows.
                    lRet = OpenRecordSet(oRS, "SELECT * FROM [tblCustomView] WHERE 1=2", oConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True)
                    If lRet = True Then
                        oRS.AddNew()
                        oRS("ReportID") = strReportID
                        oRS("ReportType") = iReportType
                        oRS("Fields") = strFields
                        oRS.Update()

                        SaveCustomViewSettingsInDB = True
                        CloseRecordset(oRS, True)
                    End If
                    CloseConnection(oConnection)
                End If
            End If
        Catch ex As Exception
            SaveCustomViewSettingsInDB = False
            ' Errors are logged from the Err object, which inside a Catch reflects the caught
            ' exception, and the result stays False.
            Call StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "SaveCustomReport", "")
        Finally
            ' Runs on success, failure and exception alike, so a throw between open and close
            ' still releases the recordset and connection.
            If Not (oRS Is Nothing) Then
                CloseRecordset(oRS, True)
            End If
            If Not (oConnection Is Nothing) Then
                CloseConnection(oConnection)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Check if the custom view is customized for the passed report and report type
    ''' </summary>
    ''' <remarks>each report can have only one view</remarks>
    Public ReadOnly Property ISCustomized(ByVal strReportID As String, ByVal iReportType As Integer) As Boolean
        Get
            Dim oConnection As Object = Nothing
            Dim oRS As Object = Nothing
            Dim lRet As Boolean
            Try
                ISCustomized = False
                ' Uses the same guard as the save: a blank ID or a type of -1 means not
                ' customized, and no query is run.
                If Not (String.IsNullOrEmpty(Trim(strReportID))) And iReportType <> -1 Then
                    If OpenConnection(oConnection, CurrentPath("EVRENOSettings.src")) Then
                        If OpenRecordSet(oRS, "SELECT * FROM [tblCustomView] WHERE [ReportID] =" & Quotes(strReportID) & " AND " & "[ReportType]=" & iReportType, oConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) Then
                            ' Any matching row counts as customized. If there is no row, the open
                            ' fails or an error occurs, the property returns False.
                            lRet = Not oRS.EOF
                            If lRet = True Then ISCustomized = True
                            CloseRecordset(oRS, True)
                        End If
                        CloseConnection(oConnection)
                    End If
                End If
            Catch ex As Exception
                ISCustomized = False
                Call StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "ISCustomized", "")
            Finally
                If Not (oRS Is Nothing) Then
                    CloseRecordset(oRS, True)
                End If
                If Not (oConnection Is Nothing) Then
                    CloseConnection(oConnection)
                End If
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Copies the Fields column of the matching row into strFields. The loop overwrites on every
    ''' row, so with several rows the last one wins. With no rows, strFields keeps the caller's
    ''' value, yet the function still returns True because the recordset opened.
    ''' </summary>
    Public Function GetCustomViewSelectedFields(ByVal strReportID As String, ByVal iReportType As Integer, ByRef strFields As String) As Boolean
        Dim oConnection As Object = Nothing
        Dim oRS As Object = Nothing
        Dim lRet As Boolean
        Try
            GetCustomViewSelectedFields = False
            If Not (String.IsNullOrEmpty(Trim(strReportID))) And iReportType <> -1 Then
                If OpenConnection(oConnection, CurrentPath("EVRENOSettings.src")) Then
                    lRet = OpenRecordSet(oRS, "SELECT * FROM [tblCustomView] WHERE [ReportID] =" & Quotes(strReportID) & " AND " & "[ReportType]=" & iReportType, oConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True)
                    If lRet = True Then
                        Do While Not oRS.EOF
                            strFields = oRS.fields("Fields").value
                            oRS.MoveNext()
                        Loop
                        GetCustomViewSelectedFields = True
                        CloseRecordset(oRS, True)
                    End If
                    CloseConnection(oConnection)
                End If
            End If
        Catch ex As Exception
            GetCustomViewSelectedFields = False
            Call StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "GetCustomViewSelectedFields", "")
        Finally
            If Not (oRS Is Nothing) Then
                CloseRecordset(oRS, True)
            End If
            If Not (oConnection Is Nothing) Then
                CloseConnection(oConnection)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Drives one quick report display: it validates the tree selection, ensures the connection,
    ''' collects data, reports errors, then builds and shows the query result in grdReportData. Its
    ''' last steps reset the toolbars and customized state and run on every path that does not exit
    ''' early.
    ''' </summary>
    Public Sub PrepareQuickReports(ByRef strReportID As String, ByRef strProgIDClassName As String, ByRef objFrm As frmQuickReports, ByVal blnRefreshData As Boolean, ByVal blnShowWarningMessages As Boolean)
        Dim oReports As QuickReports
        Dim lRecordCount As Integer
        Dim lCollectionErrorCount As Integer
        Dim iSortMode As Short
        Dim oConnectionObj As ReportPropertyStore = Nothing
        Dim strDomainName As String
        Dim strCurrentConnectionObjectID As String
        Dim blnConnected As Boolean
        Dim lRet As Boolean
        Dim strDNSName As String
        Dim strDBNameOfReport As String = ""
        Dim strReportOutputPath As String = ""
        Dim strHostName As String
        Dim strPrimaryReportID As String = "" 'used in case of mapped report to find the collection error
        Dim strConnectAsUser As String
        Dim oReportInfoObj As ReportInfo = Nothing
        Dim strDesc As String = ""
        Dim Temp() As String
        Dim arrReportIDParts() As String
        Dim arrPrimaryreportIDs() As String = Nothing
        Dim lngProcess As Integer
        Dim objADObjectInfo As Object
        ' With Resume Next, any failing statement is skipped and execution goes on. For example,
        ' if Collect throws, lRet stays False, and the report info update and error dialog are
        ' skipped.
        On Error Resume Next
        ' While another report is processing, the method returns before touching the grid or
        ' toolbars.
        If ReportConstants.gblnProcessing = True Then Exit Sub

        objFrm.grdReportData.DataSource = Nothing
        objFrm.grdReportData.RowCount = 0

        Dim strQuery As String
        Dim strSortBy As String
        Dim iType As Short
        ' iType is set once and never changed, so each later test on it takes the quick report
        ' branch.
        iType = ReportTypeEnum.ReportTypeObjectQuickReports
        objFrm.ReportDBName = Nothing
        objFrm.ReportTableName = Nothing
        objFrm.ReportSQLQuery = Nothing

        'There is no tree node selected or selected node is not a Domain Node 
        If objFrm.tvwEnterprise.SelectedNode Is Nothing Then
            objFrm.InvalidateMDIToolBar(False)
            objFrm.InvalidateToolBar(False)
            Exit Sub
        Else
            'Clean the Grid display before new Selection
            objFrm.grdReportData.Refresh()
            ' Only leaf nodes go on. Container image keys, or any node that has child nodes,
            ' disable the toolbars and stop.
            If objFrm.tvwEnterprise.SelectedNode.ImageKey = "computers" OrElse objFrm.tvwEnterprise.SelectedNode.ImageKey = "net" OrElse objFrm.tvwEnterprise.SelectedNode.ImageKey = "folder" OrElse objFrm.tvwEnterprise.SelectedNode.GetNodeCount(True) <> 0 Then
                objFrm.InvalidateMDIToolBar(False)
                objFrm.InvalidateToolBar(False)
                Exit Sub
            End If
        End If
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        objFrm.fraDescriptionPanel.Visible = True
        objFrm.lblDescription.Text = ""
        objFrm.fraDescriptionPanel.BringToFront()
        objFrm.fraDescriptionPanel.Refresh()
        ' Dir returns an empty string when the enumeration file is missing, even if it is hidden,
        ' read-only or system. In that case CheckDB is asked to create the ADEnum database.
        If Len(Dir(CurrentPath("EVRENOEnum.ark"), FileAttribute.Hidden Or FileAttribute.ReadOnly Or FileAttribute.System)) = 0 Then
            objADObjectInfo = New ADObjectInfoBase
            objADObjectInfo.AppPath = CurrentPath("")
            objADObjectInfo.AppInstallFolderPath = CurrentPath("")
            'Checks if ADEnum DB is present or not in the application folder
            'Creates automatically in reports database current path if not present
            objADObjectInfo.CheckDB("ADEnum")
            objADObjectInfo = Nothing
        End If
        strDomainName = objFrm.GetSelectedDomainName()
        strCurrentConnectionObjectID = objFrm.CurrentConnectionObjectID
        ' Both a domain name and a connection object ID are required. Without them the report part
        ' is skipped and only the toolbar reset at the end runs.
        If Not String.IsNullOrEmpty(strDomainName) And Not String.IsNullOrEmpty(strCurrentConnectionObjectID) Then
            If ReportConstants.gobjConnectionMGR.GetConnectionObject(strCurrentConnectionObjectID, oConnectionObj) = True Then
                ' A connection test runs only when the stored status is not connected. A failed
                ' test opens the Connect As dialog.
                If oConnectionObj.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectionStatus) = ConnectionManager.ConnectionStatus.ConMGRConnectionStatusNotConnected Then
                    blnConnected = TestConnection(oConnectionObj)
                    If Not blnConnected Then
                        ' The cancel flag is cleared before the dialog opens, so only a cancel in
                        ' this dialog stops the report.
                        oConnectionObj.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled, False)
                        My.Forms.ConnectAsForm.gUserContextInfoEx = oConnectionObj
                        My.Forms.ConnectAsForm.ShowDialog()
                        ' Setting the My.Forms default instance to Nothing disposes it, so the
                        ' next prompt builds a fresh dialog.
                        My.Forms.ConnectAsForm = Nothing
                        objFrm.Refresh()
                        If oConnectionObj.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled) = True Then
                            objFrm.InvalidateMDIToolBar(False)
                            objFrm.InvalidateToolBar(False)
                            objFrm.lblDescription.Text = "The operation was canceled by the user."
                            System.Windows.Forms.Cursor.Current = Cursors.Default
                            Exit Sub
                        End If
                        ' After the dialog closes without a cancel, the connection is treated as
                        ' usable without testing it again.
                        blnConnected = True
                    End If
                End If
                oReports = New QuickReports
                oReports.AppPath = CurrentPath("")
                oReports.AppInstallFolderPath = CurrentPath("")
                strHostName = oConnectionObj.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
                oReports.HostName = strHostName
                oReports.DomainName = oConnectionObj.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)
                oReports.TargetHostName = strHostName
                'Database path of the report
                GetReportDatabaseName(strHostName, ReportTypeEnum.ReportTypeObjectQuickReports, strProgIDClassName, strReportID, strDBNameOfReport)

                strDNSName = oConnectionObj.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName)
                ' A DNS name looked up here is cached on both the form and the connection object,
                ' so later runs read it directly.
                If String.IsNullOrEmpty(strDNSName) Then
                    strDNSName = GetDNSNameEx(oConnectionObj, False)
                    If Not String.IsNullOrEmpty(strDNSName) Then
                        objFrm.SetDNSNameforSelectedDomain = strDNSName
                        oConnectionObj.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName, strDNSName)
                    End If
                End If
                If oConnectionObj.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption) = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser Then
                    oReports.ConnectAsUser = Nothing
                    oReports.ConnectAsPassword = Nothing
                Else
                    strConnectAsUser = oConnectionObj.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName)
                    strConnectAsUser = Mid(strConnectAsUser, InStr(strConnectAsUser, "\") + 1)
                    oReports.ConnectAsUser = strConnectAsUser
                    oReports.ConnectAsPassword = oConnectionObj.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword)
                End If

                'Starts the report generation process
                If iType = ReportTypeEnum.ReportTypeObjectQuickReports Then
                    'Don't delay the process since it calls third party control
                    If blnShowWarningMessages = True Then
                        ' The form's window handle is passed to Collect only when warnings are
                        ' wanted; otherwise 0 is passed.
                        lngProcess = objFrm.Handle.ToInt32
                    Else
                        lngProcess = 0
                    End If
                    ' Its result in lRet decides below whether report info is updated and error
                    ' dialogs are shown.
                    lRet = oReports.Collect(strReportOutputPath, strProgIDClassName, strReportID, strDBNameOfReport, lngProcess, blnRefreshData, False)
                End If

                If strProgIDClassName <> "Custom Queries" Then
                    Temp = oReports.GetTableName(strReportID, strProgIDClassName)
                Else
                    ' For custom queries, the second hyphen-separated part of the ID names the
                    ' query. "X-Users-1" gives the table "[Users]".
                    arrReportIDParts = strReportID.Split("-"c)
                    ReDim Temp(0)
                    Temp(0) = "[" & arrReportIDParts(1) & "]"
                End If

                ' The enumeration error count comes from the ADEnum file for this host and report.
                ' The collection error count comes from the report's own database, keyed by the
                ' primary report ID, or for custom queries by all primary IDs behind the query.
                lRecordCount = GetADEnumErrorRecordCount("tblError", CurrentPath("EVRENOEnum.ark"), strHostName, strReportID)
                If strProgIDClassName <> "Custom Queries" Then
                    oReports.GetPrimaryReportID(strReportID, strPrimaryReportID)
                    lCollectionErrorCount = GetReportCollectionErrorRecordCount("tblError", CurrentPath(strDBNameOfReport), strHostName, strDomainName, strPrimaryReportID)
                Else
                    If oReports.GetPrimaryReportIDsForCustomQuery(arrReportIDParts(1), arrPrimaryreportIDs) = True Then
                        lCollectionErrorCount = GetReportCollectionErrorRecordCountEx("tblError", CurrentPath(strDBNameOfReport), strHostName, strDomainName, strReportID, arrPrimaryreportIDs)
                    End If
                End If
                strDesc = objFrm.SelectedTab
                ' Centres the status label vertically in the tab's display area.
                objFrm.lblDescription.Top = (objFrm.tabReportTabs1.DisplayRectangle.Height - objFrm.lblDescription.Height) / 2
                objFrm.lblDescription.Text = "Generating report..."
                objFrm.fraDescriptionPanel.BringToFront()
                objFrm.fraDescriptionPanel.Refresh()

                If lRet = True Then
                    'Update the ReportInfo object - start
                    If strProgIDClassName <> "Custom Queries" Then
                        ' The report info key is host plus "-" plus the selected tab text. Custom
                        ' queries insert "\custom\" in the key. Each dialog lookup below uses the
                        ' same key as its update, and a dialog appears only when either error
                        ' count is nonzero.
                        UpdateReportInfoObject(strHostName, strDomainName, strPrimaryReportID, CurrentPath(strDBNameOfReport), strReportOutputPath, lRecordCount, lCollectionErrorCount, strHostName & "-" & strDesc, iType)
                    Else
                        UpdateReportInfoObject(strHostName, strDomainName, strReportID, CurrentPath(strDBNameOfReport), strReportOutputPath, lRecordCount, lCollectionErrorCount, strHostName & "-\custom\-" & strDesc, ReportTypeEnum.ReportTypeObjectBasedCustomReport, arrPrimaryreportIDs)
                        If lRecordCount <> 0 Or lCollectionErrorCount <> 0 Then
                            If ReportConstants.gobjReportInfoMGR.GetReportInfoObject(strHostName & "-\custom\-" & strDesc, oReportInfoObj) Then
                                ShowErrorDialog(oReportInfoObj)
                            End If
                        End If
                    End If

                    If iType = ReportTypeEnum.ReportTypeObjectQuickReports Then
                        If lRecordCount <> 0 OrElse lCollectionErrorCount <> 0 Then
                            If strProgIDClassName <> "Custom Queries" Then
                                If ReportConstants.gobjReportInfoMGR.GetReportInfoObject(strHostName & "-" & strDesc, oReportInfoObj) Then
                                    ShowErrorDialog(oReportInfoObj)
                                End If
                            End If
                        End If
                    End If
                End If

                If strProgIDClassName <> "Custom Queries" Then
                    strQuery = oReports.Query(strReportID, strProgIDClassName)
                Else
                    arrReportIDParts = strReportID.Split("-"c)
                    strQuery = oReports.CustomQuery(arrReportIDParts(1))
                End If

                Call SetGridPropertiesForTabType(iType, objFrm.grdReportData)
                ' With a saved view, everything from the first "From" (any case) is kept and the
                ' saved list replaces the columns. "SELECT a,b FROM [T] ORDER BY a" with the saved
                ' list "[a],[c]" becomes "Select [a],[c] FROM [T] ORDER BY a". Tag "C" marks the
                ' form as customized for the call further down.
                If ISCustomized(strReportID, iType) Then
                    objFrm.Tag = "C"
                    strSortBy = Mid(strQuery, InStr(1, strQuery, "From", vbTextCompare))
                    Dim hColumnHeadersforISCust As String
                    If GetCustomViewSelectedFields(strReportID, iType, hColumnHeadersforISCust) = True Then
                        strQuery = "Select " & hColumnHeadersforISCust & Space(1) & strSortBy
                    End If
                Else
                    objFrm.Tag = String.Empty
                End If

                If iType = ReportTypeEnum.ReportTypeObjectQuickReports Then
                    ' When the query already has ORDER BY, column sorting is turned off so the
                    ' grid keeps the query's order. Otherwise the user can sort columns.
                    If InStr(1, strQuery, "ORDER BY", vbTextCompare) > 0 Then
                        iSortMode = DataGridViewColumnSortMode.NotSortable
                    Else
                        iSortMode = DataGridViewColumnSortMode.Automatic
                    End If
                    FillDGridEx(objFrm.grdReportData, strQuery, CurrentPath(strDBNameOfReport), strDesc, iSortMode, False)
                End If

                ' Kept on the form so the print and viewer windows can rerun the exact query shown
                ' in the grid.
                objFrm.ReportDBName = CurrentPath(strDBNameOfReport)
                objFrm.ReportTableName = Temp(0)
                objFrm.ReportSQLQuery = strQuery 'Set the query displayed in GRID. useful in print window
                objFrm.ReportViewerSQLQuery = strQuery
            End If

        End If

        '***********************************************************************
        objFrm.InvalidateMDIToolBar(False)
        ' Re-enables the toolbars and sets the customized state from the form's Tag. A "C" there
        ' means a saved view was applied above.
        objFrm.SetCustomized(objFrm.Tag.Contains("C"))
        objFrm.InvalidateToolBar(False)

        oConnectionObj = Nothing
        oReports = Nothing
        objADObjectInfo = Nothing
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

#End Region

End Module
End Namespace
