' Builds per-host report database file names and prepares a custom report in its form.
' PrepareCustomReport resolves the form's connection and prompts for credentials when a connection
' test fails. It then names the report database with GetReportDatabaseName, collects data into
' that file and fills the form's grid from a query on it. GetNETBIOSComputerNameAndDomainName
' wraps a late-bound COM object that resolves NetBIOS names.
' InitializeConnectionObjectForCustomReport registers a domain's user context with the global
' connection manager. Shared state lives in module globals such as gblnProcessing,
' gobjConnectionMGR and gobjReportInfoMGR.
Imports System.IO
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.CallType
Imports System.Reflection
Imports VB = Microsoft.VisualBasic
Namespace Reporting
Partial Module ReportFunctions

    ''For custom report, we always collect the primary report details into database with report type custom, while it collects the secondary report details are collected with report type custom.
    ''we have report type custom to identify each of primary and secondary reports that are part of custom report to differentiate each of the reports.
    ''For each of the secondary report, we have corresponding option to import database
    ''For secondary reports, when we import the database (each of these reports have two sets of data in the database - one is result concerning the primary report criteria and other one is unfiltered
    ''In database itself, we can't differentiate the result of each of these unfiltered reports - ie based on report type query can't differentiate these unfiltered reports.
    ''we have a function to get the report database name for custom report referring to each primary/secondary report.
    ''For each primary report, we create different database.
    ''So we need different database name for each of primary/secondary reports and whcih are different for each custom report

    Public Function GetNETBIOSComputerNameAndDomainName(ByVal strDBName As String, ByVal strComputerName As String, ByVal strUserName As String, ByVal strPassword As String, ByRef strNETBIOSComputerName As String, ByRef strNETBIOSDomainName As String) As Boolean
        ' Any late-bound COM failure jumps to PROC_ERR, which logs the error with the computer
        ' name, returns False and resumes at PROC_EXIT so the object reference is still released.
        On Error GoTo PROC_ERR

        Dim objADInfo As Object
        Dim strTempNETBIOSComputerName = String.Empty, strTempNETBIOSDomainName = String.Empty
        Dim lngRetVal As Long
        Dim lngErrorNumber As Integer
        Dim strErrorDesc As String

        objADInfo = VB.CreateObject("EVRENO60SUPPORT.ADInfo")
        GetNETBIOSComputerNameAndDomainName = False

        ' The ByRef outputs are cleared first, so a caller sees empty strings on every failure
        ' path. A blank or whitespace-only computer name returns False without calling the lookup.
        strNETBIOSComputerName = String.Empty
        strNETBIOSDomainName = String.Empty

        If Not String.IsNullOrEmpty(Trim(strComputerName)) Then

            ' Zap runs on tblError of strDBName only when a computer name is given, and always
            ' before the lookup.
            Call Zap("tblError", strDBName, "")

            objADInfo = VB.CreateObject("EVRENO60Support.ADInfo")
            objADInfo.ErrorLogFileName = EVRENOManager60.Support.Common.CurrentPath("EVRENOErrorLog.Log")
            ' The COM call fills the temporary strings by reference. A return of zero means
            ' success, and only then are they copied to the outputs, so nothing from a nonzero
            ' result reaches the caller.
            lngRetVal = objADInfo.GetNETBIOSName(strDBName, strComputerName, strUserName, strPassword, strTempNETBIOSComputerName, strTempNETBIOSDomainName)

            If lngRetVal = 0 Then
                strNETBIOSComputerName = strTempNETBIOSComputerName
                strNETBIOSDomainName = strTempNETBIOSDomainName

                GetNETBIOSComputerNameAndDomainName = True
            Else
                GetNETBIOSComputerNameAndDomainName = False
            End If
        End If

PROC_EXIT:
        objADInfo = Nothing
        Exit Function

PROC_ERR:
        lngErrorNumber = Err.Number
        strErrorDesc = Err.Description

        WriteToLog(Err.Number, Err.Description, "mFunctions", "GetNETBIOSComputerNameAndDomainName", strComputerName)

        GetNETBIOSComputerNameAndDomainName = False
        Resume PROC_EXIT
    End Function

    ''' <summary>
    ''' Maps a host, report type, object class and report ID to a ".ark" database file name. Most
    ''' branches pass a type-specific prefix to BuildCriteriaFileName, while custom, summary and
    ''' ID-only cases build "host-prefix-ID.ark" directly. The name reaches the ByRef output in
    ''' Finally, so callers get whatever was built even when the result is False.
    ''' </summary>
    Public Function GetReportDatabaseName(ByVal strHostName As String, ByVal ReportType As EVRENOManager60.Support.Common.ReportTypeEnum, ByVal strProgIDClassNameOfObject As String, ByVal strReportID As String, ByRef strReportDatabaseName As String) As Boolean
        Dim intLoopCntr As Short
        Dim strChar As String
        Dim strTempReportDatabaseName As String = ""
        Dim strTempReportName As String = ""

        ' Cleared up front so an empty host, or a type that matches no branch, yields an empty
        ' name.
        strReportDatabaseName = String.Empty

        GetReportDatabaseName = False

        Try
            If Not String.IsNullOrEmpty(Trim(strHostName)) Then

                ' Domain level and domain local reports share the "evreno" prefix, and the group
                ' policy report uses "arkadfr".
                If ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectReport Or ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeInsightReport Or ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedForestReport Then

                    ' Object and insight reports share one prefix, and forest reports use the
                    ' other. LCase of a literal only lowers it, so the prefix is fixed text.
                    If ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectReport Or ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeInsightReport Then
                        strTempReportName = LCase("EVRENO")
                    ElseIf ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedForestReport Then
                        strTempReportName = LCase("ARKADfr")
                    End If
                    GetReportDatabaseName = BuildCriteriaFileName(strHostName, strProgIDClassNameOfObject, strTempReportName, strTempReportDatabaseName)

                ElseIf ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedBuiltinReport Then
                    If String.IsNullOrEmpty(strReportID) Then ' if report id empty, means that report is for  Report Title Report Caption:Users and Groups Report - ADUsers-CA.ark, report id is empty in this case
                        ' Domain and Site objects use "arkadfr", and every other class uses
                        ' "evreno".
                        If strProgIDClassNameOfObject <> "Domain" And strProgIDClassNameOfObject <> "Site" Then
                            strTempReportName = LCase("EVRENO")
                        Else
                            strTempReportName = LCase("ARKADfr")
                        End If
                        GetReportDatabaseName = BuildCriteriaFileName(strHostName, strProgIDClassNameOfObject, strTempReportName, strTempReportDatabaseName)
                    Else ' this is for viewer report report id must be there so report file name  -  COM-ewaddress.ark
                        strTempReportName = "evrenoBR"
                        ' With no object class the report ID alone forms the name. The function
                        ' result is not assigned in this branch, so it stays False even when a
                        ' name is built.
                        If String.IsNullOrEmpty(Trim(strProgIDClassNameOfObject)) Then
                            If Not String.IsNullOrEmpty(Trim(strReportID)) Then
                                ' Example: host "DC1" and ID "R7" give "DC1-evrenoBR-R7.ark".
                                strTempReportDatabaseName = strHostName & "-" & strTempReportName & "-" & strReportID & ".ark"
                            Else
                                ' Logged with code -1. The name stays empty and the result False.
                                WriteToLog(-1, "Builtin security report name is empty", "mFunctions", "GetReportDatabaseName", "")
                            End If
                        Else
                            ' Example: ID "R7" passes the prefix "evrenoBR-R7" to
                            ' BuildCriteriaFileName.
                            strTempReportName = strTempReportName & "-" & strReportID
                            GetReportDatabaseName = BuildCriteriaFileName(strHostName, strProgIDClassNameOfObject, strTempReportName, strTempReportDatabaseName)
                        End If
                    End If

                ElseIf ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.CustomReport Then
                    If Not String.IsNullOrEmpty(Trim(strReportID)) Then
                        ' Example: host "DC1" and ID "R7" give "DC1-custom-R7.ark".
                        ' PrepareCustomReport uses this name for the primary report database.
                        strTempReportDatabaseName = strHostName & "-" & "custom-" & strReportID & ".ark"
                        GetReportDatabaseName = True
                    Else
                        WriteToLog(-1, "custom report name is empty", "mFunctions", "GetReportDatabaseName", "")
                    End If

                ElseIf ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedPermissionsReport Then
                    ' Follows the same pattern as the built-in viewer branch, with "arkadpr" as
                    ' the prefix.
                    strTempReportName = "arkadpr"
                    If String.IsNullOrEmpty(Trim(strProgIDClassNameOfObject)) Then
                        If Not String.IsNullOrEmpty(Trim(strReportID)) Then
                            strTempReportDatabaseName = strHostName & "-" & strTempReportName & "-" & strReportID & ".ark"
                        Else
                            WriteToLog(-1, "permissions report name is empty", "mFunctions", "GetReportDatabaseName", "")
                        End If
                    Else
                        ' An empty report ID here leaves the prefix as "arkadpr-" with a trailing
                        ' dash.
                        strTempReportName = strTempReportName & "-" & strReportID
                        GetReportDatabaseName = BuildCriteriaFileName(strHostName, strProgIDClassNameOfObject, strTempReportName, strTempReportDatabaseName)
                    End If

                ElseIf ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedADSummary Then
                    ' One summary file per host, for example "DC1-summary.ark". The + on two
                    ' strings concatenates like &.
                    strTempReportDatabaseName = strHostName & "-" & "summary" + ".ark"
                    GetReportDatabaseName = True
                ElseIf ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectQuickReports Then
                    ' Only the "Custom Queries" class skips BuildCriteriaFileName and uses
                    ' "host-ID.ark" with no prefix. Every other class uses the "Quick" prefix.
                    If strProgIDClassNameOfObject <> "Custom Queries" Then
                        strTempReportName = "Quick"
                        GetReportDatabaseName = BuildCriteriaFileName(strHostName, strProgIDClassNameOfObject, strTempReportName, strTempReportDatabaseName)
                    Else
                        ' No check on the ID here, so an empty ID gives "DC1-.ark".
                        strTempReportDatabaseName = strHostName & "-" & strReportID & ".ark"
                        GetReportDatabaseName = True
                    End If
                ElseIf ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypePowerSearch Then
                    strTempReportName = "arkadps"
                    GetReportDatabaseName = BuildCriteriaFileName(strHostName, strProgIDClassNameOfObject, strTempReportName, strTempReportDatabaseName)
                ElseIf ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeTerminalServicesReport Then
                    strTempReportName = "arkadts"
                    GetReportDatabaseName = BuildCriteriaFileName(strHostName, strProgIDClassNameOfObject, strTempReportName, strTempReportDatabaseName)
                End If
            Else
                ' Both this case and any report type that matches no branch leave the name empty
                ' and the result False.
                WriteToLog(-1, "Host name argument is empty", "mFunctions", "GetReportDatabaseName", "")
            End If

            ' Cleanup runs only when IsValidFileName rejects the name. It strips each of the nine
            ' characters \ / : * ? " < > |, where the doubled quote in the literal is one
            ' character. Example: "DC1-custom-A/B.ark" becomes "DC1-custom-AB.ark". The return
            ' value is not changed by this step.
            If Not String.IsNullOrEmpty(strTempReportDatabaseName) Then
                If Not IsValidFileName(strTempReportDatabaseName) Then
                    For intLoopCntr = 1 To Len("\/:*?""<>|")
                        strChar = Mid$("\/:*?""<>|", intLoopCntr, 1)
                        If InStr(strTempReportDatabaseName, strChar, CompareMethod.Binary) Then
                            strTempReportDatabaseName = Replace(strTempReportDatabaseName, strChar, String.Empty)
                        End If
                    Next intLoopCntr
                End If
            End If

        Catch Ex As System.ExecutionEngineException
            GetReportDatabaseName = False
            WriteToLog(Err.Number, Err.Description, "mFunctions", "GetReportDatabaseName", "")
        Finally
            ' Runs on success and on the caught exception alike, so the output always holds the
            ' last built name.
            strReportDatabaseName = strTempReportDatabaseName
        End Try
    End Function

    ''' <summary>
    ''' With Resume Next, a failing statement is skipped and the next one runs. A mid-way failure
    ''' can leave the grid partly set, but the closing toolbar, unlock and cursor steps still run.
    ''' </summary>
    Public Sub PrepareCustomReport(ByRef strReportID As String, ByRef objFrm As CustomReportForm, ByVal blnRefreshData As Boolean, ByVal blnShowWarningMessages As Boolean)
        On Error Resume Next

        Dim blnIsConnected As Boolean

        Dim objReportInfo As ReportInfo
        Dim objCustomReport As EVRENOManager60.CustomReport

        Dim objCompConMgr As ReportPropertyStore
        Dim objCompConInfo As Object
        Dim vntConnectionToDB As Object
        Dim vntRecordSet As Object

        Dim strPrimaryReportIDs As String()
        Dim strReportTableName As String
        Dim strSQLQuery As String
        Dim strTestQuery As String
        Dim strPrimaryReportDBName As String = String.Empty
        Dim strReportCondition As String = String.Empty
        Dim strDomainName As String
        Dim strConnectionID As String
        Dim strHostName As String
        Dim strUserName As String
        Dim strReportWhereCondition As String
        Dim strTempString As String
        Dim intCntr As Integer
        Dim intHandle As Integer
        Dim intCollectResult As Boolean

        Dim intADEnumErrCount As Integer
        Dim intReportCollectionErrCount As Integer
        Dim strReportType As Short
        Dim strCustomFiledValues As String

        objCompConMgr = Nothing
        strReportWhereCondition = String.Empty
        objReportInfo = Nothing
        strPrimaryReportIDs = Nothing
        vntConnectionToDB = Nothing
        vntRecordSet = Nothing

        ' Returns before the window lock while the global processing flag is set, so the form is
        ' left untouched.
        If gblnProcessing Then
            Exit Sub
        End If

        ' Painting of the form is suspended here. Every later exit path calls LockWindowUpdate(0),
        ' including the canceled-login exit and the fall-through for an empty domain or
        ' connection.
        Call LockWindowUpdate(objFrm.Handle.ToInt32)

        ' The grid and the form's stored database, table and query are cleared first, so a run
        ' that stops early leaves no stale data behind.
        objFrm.grdReportData.DataSource = Nothing
        objFrm.grdReportData.RowCount = 0
        strReportType = EVRENOManager60.Support.Common.ReportTypeEnum.CustomReport

        objFrm.ReportDBName = Nothing
        objFrm.ReportTableName = Nothing
        objFrm.ReportSQLQuery = Nothing
        objFrm.grdReportData.Refresh()

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        objFrm.lblDescription.Text = Nothing
        Call objFrm.FraDescription.BringToFront()
        Call objFrm.FraDescription.Refresh()

        ' Dir with read-only, hidden and system attributes returns an empty string when the
        ' enumeration database file is missing. Only then is CheckDB("ADEnum") called on a fresh
        ' object.
        If VB.Len(Dir(EVRENOManager60.Support.Common.CurrentPath("EVRENOEnum.ark"), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then
            objCompConInfo = New EVRENOManager60.ADObjectInfoBase()
            objCompConInfo.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
            objCompConInfo.AppInstallFolderPath = EVRENOManager60.Support.Common.CurrentPath("")
            Call objCompConInfo.CheckDB("ADEnum")
            objCompConInfo = Nothing
        End If

        strDomainName = objFrm.GetSelectedDomainName
        strConnectionID = objFrm.CurrentConnectionObjectID

        ' Both the domain name and the connection ID must be present. Otherwise a log entry is
        ' written and control goes straight to the toolbar reset at the end.
        If Not String.IsNullOrEmpty(strDomainName) And Not String.IsNullOrEmpty(strConnectionID) Then

            If gobjConnectionMGR.GetConnectionObject(strConnectionID, objCompConMgr) Then

                ' The connection is tested only when its status is not connected. LoginCanceled is
                ' reset to False before the dialog, so the flag read afterwards reflects only this
                ' dialog.
                If objCompConMgr.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectionStatus) = ConnectionManager.ConnectionStatus.ConMGRConnectionStatusNotConnected Then
                    blnIsConnected = TestConnection(objCompConMgr)

                    If blnIsConnected = False Then
                        Call objCompConMgr.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled, False)

                        ConnectAsForm.gUserContextInfoEx = objCompConMgr
                        ConnectAsForm.ShowDialog()
                        ConnectAsForm = Nothing

                        objFrm.Refresh()

                        ' On cancel the toolbars are reset, the message shown, painting unlocked
                        ' and the cursor restored, all before any data is collected.
                        If objCompConMgr.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled) = True Then
                            objFrm.InvalidateMDIToolBar(False)
                            objFrm.SetCustomized(False)
                            objFrm.InvalidateToolBar(False)
                            objFrm.lblDescription.Text = "The operation was canceled by the user."
                            Call LockWindowUpdate(0)

                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                            Exit Sub
                        Else
                            blnIsConnected = True
                        End If
                    End If
                End If

                objCustomReport = New EVRENOManager60.CustomReport
                objCustomReport.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
                objCustomReport.AppInstallFolderPath = EVRENOManager60.Support.Common.CurrentPath("")

                strHostName = objCompConMgr.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
                objCustomReport.HostName = strHostName
                objCustomReport.DomainName = CStr(objCompConMgr.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName))
                objCustomReport.TargetHostName = strHostName

                ' Builds the custom report database name, for example "DC1-custom-R7.ark". The
                ' empty class name keeps the built-in naming rules out, and since the result is
                ' ignored, an empty report ID gives an empty name.
                Call GetReportDatabaseName(strHostName, EVRENOManager60.Support.Common.ReportTypeEnum.CustomReport, String.Empty, strReportID, strPrimaryReportDBName)

                ' The DNS domain name is taken from the connection when already cached. Otherwise
                ' GetDNSNameEx resolves it and it is stored back in the connection for later
                ' calls. The form receives the value either way, even when it is empty.
                strTempString = CStr(objCompConMgr.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName))
                If String.IsNullOrEmpty(strTempString) Then
                    'get the dns name for this domain
                    strTempString = GetDNSNameEx(objCompConMgr, False)
                    If Not String.IsNullOrEmpty(strTempString) Then
                        objFrm.SetDNSNameforSelectedDomain = strTempString

                        Call objCompConMgr.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName, strTempString)
                    End If
                End If
                ''we need the dns name anyway against the individual domain
                objFrm.SetDNSNameforSelectedDomain = strTempString

                ' Current-user connections pass empty credentials. Otherwise any "DOMAIN\" prefix
                ' is cut from the stored user name, so "CORP\admin" becomes "admin". InStr returns
                ' 0 when there is no backslash, so Mid from 1 keeps the whole name.
                If objCompConMgr.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption) = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser Then
                    objCustomReport.ConnectAsUser = String.Empty
                    objCustomReport.ConnectAsPassword = String.Empty
                Else
                    strUserName = CStr(objCompConMgr.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName))
                    strUserName = Mid(strUserName, InStr(strUserName, "\") + 1)
                    objCustomReport.ConnectAsUser = strUserName
                    objCustomReport.ConnectAsPassword = CStr(objCompConMgr.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword))
                End If

                ' Collect receives the form's handle only when warnings are to be shown, and zero
                ' otherwise.
                If blnShowWarningMessages = True Then
                    intHandle = objFrm.Handle.ToInt32
                Else
                    intHandle = 0
                End If

                ' When the database file exists and no refresh was requested, the report query is
                ' probed with an always-false condition, so it returns no rows. If the recordset
                ' can't be opened, refresh is forced. Example: "SELECT a FROM [R7]" becomes
                ' "SELECT a FROM [R7] WHERE 1=2", and a query already containing "where" gets "
                ' AND 1=2".
                If VB.Len(Dir(EVRENOManager60.Support.Common.CurrentPath(strPrimaryReportDBName), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) > 0 Then
                    If Not blnRefreshData Then
                        strTestQuery = objCustomReport.Query(strReportID)
                        intCntr = InStr(1, strTestQuery, "where", CompareMethod.Text)
                        If intCntr = 0 Then
                            strTestQuery = strTestQuery & " WHERE 1=2"
                        Else
                            strTestQuery = strTestQuery & " AND 1=2"
                        End If
                        If OpenConnection(vntConnectionToDB, EVRENOManager60.Support.Common.CurrentPath(strPrimaryReportDBName)) Then
                            If Not OpenRecordSet(vntRecordSet, strTestQuery, vntConnectionToDB, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, False) Then
                                blnRefreshData = True
                            End If
                            Call CloseRecordset(vntRecordSet, True)
                            Call CloseConnection(vntConnectionToDB)
                        End If
                    End If
                End If

                ' The collect result gates only the report-info update and the error dialog. The
                ' grid below is filled whether or not collection succeeded.
                intCollectResult = objCustomReport.Collect(strReportWhereCondition, strReportID, EVRENOManager60.Support.Common.ReportTypeEnum.CustomReport, strPrimaryReportDBName, intHandle, blnRefreshData, False)

                ''This should go down here,since it erases  the caption of the object while report is generating for object having corresponding tab
                objFrm.lblDescription.Top = CInt(((objFrm.tabReportTabs1.ClientRectangle.Height) - objFrm.lblDescription.Height) / 2)
                objFrm.lblDescription.Text = "Generating report..."
                Call objFrm.FraDescription.BringToFront()
                Call objFrm.FraDescription.Refresh()

                ' Brackets let report IDs with spaces or symbols serve as a table name in SQL.
                strReportTableName = "[" & strReportID & "]"

                strSQLQuery = objCustomReport.Query(strReportID) '--- note: we haven't added to query like this to query function strReportTable & strCONDITION

                strReportCondition = objCustomReport.GetReportCondition(strReportID)


                ' Error counts are computed only when the primary report IDs are obtained.
                ' Otherwise both stay 0 and no error dialog appears.
                If objCustomReport.GetPrimaryReportIDsForCustomReport(strReportID, strPrimaryReportIDs) Then
                    intADEnumErrCount = GetADEnumErrorRecordCountEx("tblError", EVRENOManager60.Support.Common.CurrentPath("EVRENOEnum.ark"), strHostName, strReportID, strPrimaryReportIDs)
                    intReportCollectionErrCount = GetReportCollectionErrorRecordCountEx("tblError", EVRENOManager60.Support.Common.CurrentPath(strPrimaryReportDBName), strHostName, strDomainName, strReportID, strPrimaryReportIDs)
                End If

                strTempString = objFrm.SelectedTab

                If intCollectResult Then
                    ' The report info is stored under "host-\custom\-tab", and the error dialog
                    ' looks it up with that same key.
                    Call UpdateReportInfoObject(strHostName, strDomainName, strReportID, EVRENOManager60.Support.Common.CurrentPath(strPrimaryReportDBName), strReportWhereCondition, intADEnumErrCount, intReportCollectionErrCount, strHostName & "-\custom\-" & strTempString, strReportType, strPrimaryReportIDs)

                    If intADEnumErrCount <> 0 Or intReportCollectionErrCount <> 0 Then
                        If gobjReportInfoMGR.GetReportInfoObject(strHostName & "-\custom\-" & strTempString, objReportInfo) Then
                            ShowErrorDialog(objReportInfo)
                        End If
                    End If
                End If

                Call SetGridPropertiesForTabType(strReportType, objFrm.grdReportData)


                objFrm.Tag = String.Empty
                ' Saved fields are applied only when every saved field is still among the report's
                ' fields. Except yields saved names missing from the full list, and any one of
                ' them disables the custom view. Example: saved "[Name],[Mail]" against fields
                ' without Mail leaves Tag empty and keeps the default query.
                If ISCustomized(strReportID, strReportType) Then

                    If GetCustomViewSelectedFields(strReportID, strReportType, strCustomFiledValues) = True Then

                        Dim reportFields = CType(objCustomReport.GetAllFields(strReportID), String())
                        If reportFields IsNot Nothing Then
                            Dim colCheckedObjects As List(Of String) = New List(Of String)(reportFields)
                            Dim colSelectedObjects = EVRENOManager60.Support.DataUtilities.ConvertCSVToList(strCustomFiledValues, New Char() {"["c, "]"c})
                            Dim colDifferentObjects As Object = colSelectedObjects.Except(colCheckedObjects)
                            Dim BlnIsAvailable As Boolean = False
                            For Each element As String In colDifferentObjects
                                BlnIsAvailable = True
                                Exit For
                            Next
                            If BlnIsAvailable = False Then
                                ' Tag "C" is what SetCustomized reads further down through
                                ' Contains("C").
                                objFrm.Tag = "C"
                                ' Everything from the first "From" onward is kept, matched
                                ' case-insensitively because InStr compares as text here. Only the
                                ' select list is replaced by the saved fields, so the table and
                                ' any conditions stay as the report defines them.
                                Dim StrQuery As String = Mid(strSQLQuery, VB.InStr(1, strSQLQuery, "From", CompareMethod.Text))
                                strSQLQuery = "Select " & strCustomFiledValues & VB.Space(1) & StrQuery
                            Else
                                objFrm.Tag = String.Empty
                            End If
                        End If
                    End If
                Else
                    objFrm.Tag = String.Empty
                End If

                ' The grid is filled from the possibly customized query against the primary
                ' database file, with the selected tab name passed along.
                Call FillDGridEx(objFrm.grdReportData, strSQLQuery, EVRENOManager60.Support.Common.CurrentPath(strPrimaryReportDBName), strTempString, System.Windows.Forms.DataGridViewColumnSortMode.Automatic, True)

                ' The form keeps the database path, table, query and condition for later use. The
                ' SQL and viewer queries receive the same string.
                objFrm.ReportDBName = EVRENOManager60.Support.Common.CurrentPath(strPrimaryReportDBName)
                objFrm.ReportTableName = strReportTableName
                objFrm.ReportSQLQuery = strSQLQuery
                objFrm.ReportViewerSQLQuery = strSQLQuery
                objFrm.CustomReportCondtion = strReportCondition
            Else
                WriteToLog(Err.Number, "GetConnectionObject returned nothing", "mFunctions", "PrepareCustomReport", "")
            End If
        Else
            WriteToLog(Err.Number, "DomainName and/or connectionID is empty ", "mFunctions", "PrepareCustomReport", "")
        End If
        ' Reached on every path after the processing check except the canceled login. The
        ' customized state follows Tag as set above.
        objFrm.InvalidateMDIToolBar(False)
        objFrm.SetCustomized(objFrm.Tag.Contains("C"))
        objFrm.InvalidateToolBar(False)

        Call LockWindowUpdate(0)

        Call objFrm.SetDataAvailable()

        objCompConMgr = Nothing
        objCustomReport = Nothing
        objCompConInfo = Nothing
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub


    ''' <summary>
    ''' Registers the domain's user context with the global connection manager. ConnectionObjectID
    ''' on the ByRef selection info is set only when a non-empty ID comes back. Errors are logged
    ''' and return False.
    ''' </summary>
    Public Function InitializeConnectionObjectForCustomReport(ByRef objDomainSelInfo As DomainSelectionInfo) As Boolean
        On Error GoTo PROC_ERR

        Dim strConnectionID As String

        With objDomainSelInfo
            strConnectionID = AddUserContextInfoOfDomainToConnMGR(gobjConnectionMGR, .DomainName, .DCName _
                   , .UserName, .AuthInfo, .ConnectionOption, .DCInputOption)
            If Not String.IsNullOrEmpty(strConnectionID) Then
                .ConnectionObjectID = strConnectionID
                InitializeConnectionObjectForCustomReport = True
            Else
                InitializeConnectionObjectForCustomReport = False
            End If
        End With
PROC_EXIT:
        Exit Function
PROC_ERR:
        WriteToLog(Err.Number, Err.Description, "mFunctions", "InitializeConnectionObjectForCustomReport", "")
        InitializeConnectionObjectForCustomReport = False
        Resume PROC_EXIT
    End Function

End Module
End Namespace
