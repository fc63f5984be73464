' Handles a click on the report tree for an insight report and holds the grid and report-record
' helpers it uses. The click handler clears the grid and checks the selected node. It then takes
' the connection for the selected domain, asking for credentials if a test fails, and sets up a
' late-bound report object built from a class name. After that, bits of iProcessingFlags decide
' whether it collects data, redraws the grid and refreshes the toolbars. Collection results go to
' the shared gobjReportInfoMGR through UpdateReportInfoObject, either once for the report or once
' per primary report of each item. FillDGridEx runs an OLE DB query into a DataGridView, and the
' smaller helpers escape SQL literals and release grids and connections.
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.Compatibility
Imports EVRENOManager60.Support

Namespace Reporting
Partial Module ReportFunctions

    ''' <summary>
    ''' iProcessingFlags is a bit mask: 1 collects data, 2 rebuilds the grid, 4 refreshes the
    ''' toolbars and marks data as available. For example, 5 collects and refreshes the toolbars but
    ''' leaves the grid empty. Under On Error Resume Next a failing statement is skipped and the
    ''' following lines still run.
    ''' </summary>
    Public Sub InsightReportFormNodeClicked(ByRef strReportID As String, ByRef strProgIDClassName As String, ByRef objFrm As InsightReportForm, ByVal blnRefreshData As Boolean, ByRef varInsightReportItemObjects As Object, ByVal iProcessingFlags As Short)
        On Error Resume Next
        'Handle node click events.
        Dim objLocalInsightReportObject As Object
        Dim lngReturnCode As Boolean

        Dim objReportConnection As ReportPropertyStore
        Dim strLocalReportID As String
        Dim strDomainName As String

        Dim strCurrentSelectedTab As String
        Dim strTableNames() As String
        Dim varReportTypeValue As Short
        Dim objMyReportConnection As Object
        Dim lngADEnumErrorsCount As Integer
        Dim lngReportErrorsCount As Integer
        Dim strThumbnailReportCollectionStatus As String
        Dim strTempDCName As String
        Dim blnConnected As Boolean

        Dim varCollectionCount As Integer
        Dim blnADEnumSelectedInMultiReportCollection As Boolean

        Dim strDCName As String
        Dim strADEnumReportCollectionStatus As String

        'To collect EVRENO Enum Reports Data
        Dim strADEnumReportDBName As String

        strADEnumReportDBName = ""
        objReportConnection = Nothing
        strADEnumReportCollectionStatus = ""
        strThumbnailReportCollectionStatus = ""

        ' While the shared gblnProcessing flag is True the click is ignored, so the grid and the
        ' form's report details stay as they were.
        If gblnProcessing = True Then
            Exit Sub
        End If

        ' The grid is emptied before any check that can exit, so a report from the previous node
        ' never stays on screen for the new one.
        objFrm.grdReportData.DataSource = Nothing
        objFrm.grdReportData.RowCount = 0

        Dim strTempArgument As String

        ' The form's report database, table and query are reset here, so every early exit leaves
        ' them empty rather than pointing at the previous report.
        varReportTypeValue = -1
        objFrm.ReportDBName = Nothing
        objFrm.ReportTableName = Nothing
        objFrm.ReportSQLQuery = String.Empty

        ' With no selected node, or a node whose image key is "computers" or "net", the toolbars
        ' are disabled and no data pane is built.
        If objFrm.tvwEnterprise.SelectedNode Is Nothing Then
            objFrm.InvalidateMDIToolBar(False)
            objFrm.InvalidateToolBar(False)
            Exit Sub
        Else
            objFrm.grdReportData.Refresh()
            'If the user selects the SAM accounts, then it won't display the RIGHT PANE of data. This behaviour is different than that of
            'the LDAP Queries.
            If objFrm.tvwEnterprise.SelectedNode.ImageKey = "computers" Or objFrm.tvwEnterprise.SelectedNode.ImageKey = "net" Then
                objFrm.InvalidateMDIToolBar(False)
                objFrm.InvalidateToolBar(False)
                Exit Sub
            End If
        End If

        ' The wait cursor set here is reset to Default on the cancel path and at the end of the
        ' method.
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        objFrm.lblDescription.Text = Nothing
        objFrm.lblDescription.Refresh()
        objFrm.FraDescription.BringToFront()
        objFrm.FraDescription.Refresh()

        'Check if the database is available
        If Len(Dir(Common.CurrentPath("EVRENOEnum.ark"), vbReadOnly + vbHidden + vbSystem)) = 0 Then
            ' This runs only when EVRENOEnum.ark is not found. The attribute flags make hidden,
            ' system and read-only copies count as present.
            objLocalInsightReportObject = New EVRENOManager60.ADObjectInfoBase

            ' A temporary ADObjectInfoBase gets the application folder for both paths, and its
            ' CheckDB is called with "ADEnum" before the reference is dropped.
            objLocalInsightReportObject.AppPath = Common.CurrentPath("")
            objLocalInsightReportObject.AppInstallFolderPath = Common.CurrentPath("")

            objLocalInsightReportObject.CheckDB("ADEnum")
            objLocalInsightReportObject = Nothing

        End If

        ' Both the domain name and the connection ID must be non-empty. Otherwise everything up to
        ' the flag-4 toolbar step is skipped.
        strDomainName = objFrm.GetSelectedDomainName
        strLocalReportID = objFrm.CurrentConnectionObjectID
        If Not String.IsNullOrEmpty(strDomainName) And Not String.IsNullOrEmpty(strLocalReportID) Then
            ' GetConnectionObject reports success as True and supplies objReportConnection for the
            ' rest of the block. On False the report work is skipped.
            If gobjConnectionMGR.GetConnectionObject(strLocalReportID, objReportConnection) = True Then
                ' If connecton is already connected by the user then the
                'value is false, if the connection is not connected
                'hence it has to be established, which value is set as true
                'into objReportConnection.
                If objReportConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectionStatus) = ConnectionManager.ConnectionStatus.ConMGRConnectionStatusNotConnected Then

                    ' A connection is tested only when its status says not connected. A connection
                    ' that is already connected goes straight to building the report object.
                    blnConnected = TestConnection(objReportConnection)
                    If blnConnected = False Then

                        ' LoginCanceled is read back from this same connection after the dialog
                        ' closes. Clearing it first stops a cancel left over from an earlier
                        ' prompt from ending this click.
                        objReportConnection.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled, False)

                        ConnectAsForm.gUserContextInfoEx = objReportConnection
                        ' The dialog is modal and takes the connection through its shared
                        ' gUserContextInfoEx field. Setting the default form instance to Nothing
                        ' afterwards makes the next access create a fresh form.
                        ConnectAsForm.ShowDialog()
                        ConnectAsForm = Nothing
                        objFrm.Refresh()

                        ' On cancel the cursor is restored and the description label explains why,
                        ' because the method exits before the normal cleanup at the end.
                        If objReportConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled) = True Then
                            objFrm.InvalidateMDIToolBar(False)
                            objFrm.InvalidateToolBar(False)
                            'exit the whole fn
                            objFrm.lblDescription.Text = "The operation was canceled by the user."
                            Windows.Forms.Cursor.Current = Cursors.Default
                            Exit Sub
                        Else
                            ' Any outcome other than cancel counts as connected. The connection is
                            ' not tested again.
                            blnConnected = True
                        End If
                    End If
                End If

                'get the report object
                objMyReportConnection = CreateAppropriteClassObject(strProgIDClassName)

                ' Every member of objMyReportConnection is reached by late binding, so the class
                ' named by strProgIDClassName must expose AppPath, HostName, DomainName, Collect,
                ' GetTableName and the credential properties.
                objMyReportConnection.AppPath = Common.CurrentPath("")
                objMyReportConnection.AppInstallFolderPath = Common.CurrentPath("")

                'Specify the domain controller of target domain where we need to look for referred resource for example; 
                'print servers not specified with any domain controller name. If this information is specified that means 
                'we are getting data from backup server
                strDCName = objReportConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
                ' The connection's DC name serves as both HostName and TargetHostName, and later
                ' keys the error counts and report records.
                objMyReportConnection.HostName = strDCName
                objMyReportConnection.DomainName = objReportConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)
                objMyReportConnection.TargetHostName = strDCName

                ' strADEnumReportDBName is passed here and afterwards used as a file name under
                ' Common.CurrentPath for error counts, the grid and objFrm.ReportDBName.
                GetReportDatabaseName(strDCName, Common.ReportTypeEnum.ReportTypeObjectReport, strProgIDClassName, String.Empty, strADEnumReportDBName)

                ' The DNS domain name is cached on the connection. Only the first click for a
                ' domain calls GetDNSNameEx, and later clicks read the stored value.
                strTempDCName = objReportConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName)
                If String.IsNullOrEmpty(strTempDCName) = True Then
                    strTempDCName = GetDNSNameEx(objReportConnection, False)
                    If String.IsNullOrEmpty(strTempDCName) = False Then
                        objFrm.SetDNSNameforSelectedDomain = strTempDCName
                        objReportConnection.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName, strTempDCName)
                    End If
                End If

                ' This assignment runs whether or not a DNS name was found, so the form always
                ' matches the current connection, even when the name is empty.
                objFrm.SetDNSNameforSelectedDomain = strTempDCName


                If objReportConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption) = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser Then
                    objMyReportConnection.ConnectAsUser = Nothing
                    objMyReportConnection.ConnectAsPassword = Nothing
                Else
                    strTempArgument = objReportConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName)
                    'Collect only username from domain\user
                    strTempArgument = Mid(strTempArgument, InStr(strTempArgument, "\") + 1)
                    objMyReportConnection.ConnectAsUser = strTempArgument
                    objMyReportConnection.ConnectAsPassword = objReportConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword)
                End If


                ' This path always records its results as an object report, whatever class
                ' collected them.
                varReportTypeValue = CShort(EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectReport)


                ' Collect's Boolean result decides whether anything is recorded. The form handle
                ' goes to it as a 32-bit integer.
                If (iProcessingFlags And 1) = 1 Then

                    lngReturnCode = objMyReportConnection.Collect(strADEnumReportCollectionStatus, strReportID, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectReport, strADEnumReportDBName, objFrm.Handle.ToInt32, blnRefreshData, False, varInsightReportItemObjects, blnADEnumSelectedInMultiReportCollection)

                    'Confirm ADEnum data collection.
                    lngADEnumErrorsCount = GetADEnumErrorRecordCount("tblError", Common.CurrentPath("EVRENOEnum.ark"), strDCName, strReportID)

                    'Confirm any other report data collection errors
                    lngReportErrorsCount = GetReportCollectionErrorRecordCount("tblError", Common.CurrentPath(strADEnumReportDBName), strDCName, strDomainName, strReportID)

                    ' Both error counts are read even when collection fails, but they are stored
                    ' only after a successful collection.
                    If lngReturnCode = True Then
                        ' When this collection covers several reports, the per-item records are
                        ' written first. The report's own error count is then replaced by the sum
                        ' the helper returns, which also decides whether the warning box appears.
                        If blnADEnumSelectedInMultiReportCollection = True Then
                            varCollectionCount = UpdateReportInfoObjectForInsightReportItems(varInsightReportItemObjects, strDomainName, strDCName, Common.CurrentPath(strADEnumReportDBName), Common.ReportTypeEnum.ReportTypeUnknown)
                            lngReportErrorsCount = varCollectionCount

                        End If
                        UpdateReportInfoObject(strDCName, strDomainName, strReportID, Common.CurrentPath(strADEnumReportDBName), strADEnumReportCollectionStatus, lngADEnumErrorsCount, lngReportErrorsCount, strDCName & "-" & strThumbnailReportCollectionStatus, CType(varReportTypeValue, Common.ReportTypeEnum))

                        ' varCollectionCount stays 0 unless the multi-report branch ran and found
                        ' errors, so a single report never shows this message.
                        If varCollectionCount <> 0 Then
                            MsgBox("Some errors were encountered while collecting data for certain report item(s). The specific error information can be viewed in the respective Object report tab.", vbExclamation + vbOKOnly, "EVRENO")
                        End If
                    End If


                End If

                ' Only the first table name returned for the report is kept, as
                ' objFrm.ReportTableName.
                strTableNames = objMyReportConnection.GetTableName(strReportID)

                strCurrentSelectedTab = objFrm.SelectedTab

                ' Centres the label vertically in the frame. A frame 100 high with a label 20 high
                ' gives Top = 40.
                objFrm.lblDescription.Top = (objFrm.FraDescription.Height - objFrm.lblDescription.Height) / 2
                objFrm.lblDescription.Text = "Generating report..."
                objFrm.FraDescription.BringToFront()
                objFrm.FraDescription.Refresh()

                ' Grid properties are set for object reports before ShowInsightReport fills the
                ' grid from the report database under the application path.
                If (iProcessingFlags And 2) = 2 Then

                    'If the UI is not built for the first time or if the user changes the Tab, 
                    'calling this procedure to display the Grid is enough rather calling other
                    'Creating SQL Queries and filling Grid twice

                    SetGridPropertiesForTabType(EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectReport, objFrm.grdReportData)
                    ShowInsightReport(objFrm.grdReportData, varInsightReportItemObjects, Common.CurrentPath(strADEnumReportDBName))

                End If

                'Code to get report details of collected reports for eventually inserting it into the reportinfo object
                objFrm.ReportDBName = Common.CurrentPath(strADEnumReportDBName)
                objFrm.ReportTableName = strTableNames(0)
            End If
        End If

        ' This step runs even when no domain or connection was available, so the toolbars are
        ' refreshed for every call that passes flag 4.
        If (iProcessingFlags And 4) = 4 Then
            objFrm.InvalidateMDIToolBar(False)
            objFrm.InvalidateToolBar(False)
            objFrm.SetDataAvailable()
        End If

        ' Releasing the references lets the late-bound report object and connection wrapper be
        ' freed. The cursor is reset last.
        objReportConnection = Nothing
        objMyReportConnection = Nothing
        objLocalInsightReportObject = Nothing
        Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

    'To invoke the frmErrorMsg effectively.
    Public Sub ShowErrorDialog(ByRef objReportInfo As ReportInfo)
        ' The report info goes to the dialog through its shared gobjReportInfo field before the
        ' modal dialog opens. The default instance is then reset so the next call gets a fresh
        ' form.
        ErrorMessageForm.gobjReportInfo = objReportInfo
        ErrorMessageForm.ShowDialog()
        ErrorMessageForm = Nothing
    End Sub

    ''' <summary>
    ''' Writes one report record for each primary report ID of each item and returns the summed
    ''' enumeration and report error counts. An ID equal to the one just processed is skipped, and
    ''' that comparison carries across items. IDs "A","A","B" give two records, while "A","B","A"
    ''' give three. A Nothing item array returns 0.
    ''' </summary>
    Public Function UpdateReportInfoObjectForInsightReportItems(ByRef varInsightReportItemObjects As Object, ByVal strDomainName As String, ByVal strHostName As String, ByVal strReportDBName As String, ByVal ReportTypeValue As EVRENOManager60.Support.Common.ReportTypeEnum) As Integer
        Dim strPreviousPrimaryReportID As String
        Dim strLocalReportName As String = ""
        Dim IntCntr As Short
        Dim J As Short
        Dim strCollectionStatus As String = ""
        Dim strPrimaryReportID As String
        Dim lngReportErrorsCount As Integer
        Dim lngDEnumErrorsCount As Integer
        Dim lngRptErrorsCount As Integer

        Dim UpperBound As Short
        Dim UpperBound_PrimaryReportIDs As Short
        Dim blnInsightReportItemReportType As Boolean
        Dim varCurrentReportID As Object

        ' blnInsightReportItemReportType is reused as a general condition flag: first for the item
        ' array, then for each item's ID array, then for the repeat-ID test.
        blnInsightReportItemReportType = Not (IsNothing(varInsightReportItemObjects) = True)
        If (blnInsightReportItemReportType = True) Then
            strPreviousPrimaryReportID = String.Empty

            UpperBound = UBound(varInsightReportItemObjects)

            For J = 0 To UpperBound
                varCurrentReportID = varInsightReportItemObjects(J).PrimaryReportID
                blnInsightReportItemReportType = Not (IsNothing(varCurrentReportID) = True)

                If (blnInsightReportItemReportType = True) Then
                    UpperBound_PrimaryReportIDs = UBound(varCurrentReportID)
                    For IntCntr = 0 To UpperBound_PrimaryReportIDs

                        strPrimaryReportID = varCurrentReportID(IntCntr)

                        'Check for Multiple Report Collection
                        blnInsightReportItemReportType = (strPreviousPrimaryReportID <> strPrimaryReportID)
                        ' Only the immediately preceding ID is compared, so a repeated ID is
                        ' dropped only when it follows itself directly.
                        If (blnInsightReportItemReportType = True) Then
                            strPreviousPrimaryReportID = strPrimaryReportID
                            ' The item supplies the collection status of the primary report at
                            ' position IntCntr, and this status is stored in the record.
                            varInsightReportItemObjects(J).GetPrimaryReportCollectionStatus(IntCntr, strCollectionStatus)

                            'Get the # of  ADEnum Errors occured for this host
                            lngDEnumErrorsCount = GetADEnumErrorRecordCount("tblError", Common.CurrentPath("EVRENOEnum.ark"), strHostName, strPrimaryReportID)
                            ' lngReportErrorsCount builds up a total over all recorded IDs, while
                            ' each record gets only its own two counts.
                            lngReportErrorsCount = lngReportErrorsCount + lngDEnumErrorsCount
                            'Get the # of ActiveDirectory and other report collection errors
                            lngRptErrorsCount = GetReportCollectionErrorRecordCount("tblError", strReportDBName, strHostName, strDomainName, strPrimaryReportID)
                            lngReportErrorsCount = lngReportErrorsCount + lngRptErrorsCount

                            'Get the report identifier
                            varInsightReportItemObjects(J).GetPrimaryReportFullName(IntCntr, strLocalReportName)

                            UpdateReportInfoObject(strHostName, strDomainName, strPrimaryReportID, strReportDBName, strCollectionStatus, lngDEnumErrorsCount, lngRptErrorsCount, strHostName & "-" & strLocalReportName, ReportTypeValue)
                        End If
                    Next IntCntr
                End If
            Next J

        End If
        ' The summed total is returned. The caller shows a warning whenever it is non-zero.
        UpdateReportInfoObjectForInsightReportItems = lngReportErrorsCount
    End Function

    ''' <summary>
    ''' Builds a new ReportInfo and then either adds it or updates the existing record with the same
    ''' identifier. On update only the status, timestamp and the two error counts are copied. The
    ''' host, domain, database, report ID and type of the existing record stay unchanged.
    ''' </summary>
    Public Sub UpdateReportInfoObject(ByVal strHostName As String, ByVal strDomainName As String, ByVal strReportID As String, ByVal strReportDBName As String, ByVal strCollectionStatus As String, ByVal lngADEnumerationErrosCount As Integer, ByVal lngReportErrorsCount As Integer, ByVal strReportIdentifier As String, ByVal ReportTypeValue As EVRENOManager60.Support.Common.ReportTypeEnum, Optional ByRef varCRPrimaryReportIDs As Object = Nothing)
        Dim objMsglessReportInfoObject As ReportInfo 'Object to update the report infromation
        Dim objMyGetReportInfoObject As ReportInfo

        objMyGetReportInfoObject = Nothing
        objMsglessReportInfoObject = New ReportInfo
        ' The timestamp is the day, abbreviated month, a comma and the four-digit year, followed
        ' by a space and the current time of day as a string.
        objMsglessReportInfoObject.ReportGeneratedTimeStamp = VB6.Format(Today, "dd MMM, yyyy") & Space(1) & CStr(TimeOfDay())

        'Update the Report Collection Status in ReportInfoManager
        objMsglessReportInfoObject.ReportCollectionStatus = IIf(strCollectionStatus = "Done", "Success", strCollectionStatus)

        'Update the ADEnum and Report Errors Count in ReportInfoManager
        objMsglessReportInfoObject.ADEnumerationErrorsCount = lngADEnumerationErrosCount
        objMsglessReportInfoObject.ReportErrorsCount = lngReportErrorsCount

        objMsglessReportInfoObject.HostName = strHostName
        objMsglessReportInfoObject.DomainName = strDomainName
        objMsglessReportInfoObject.ReportDatabaseName = strReportDBName
        objMsglessReportInfoObject.ReportID = strReportID
        'To bypass the object creation error, Adding this condition to perform the code if and only if the ReportType is CRReports
        'b'c objMsglessReportInfoObject.PrimaryReportID is an array variable exists only for CR Reports.
        'This condition will protect reports other than CR reports getting failed in the object creation.
        If (ReportTypeValue = Common.ReportTypeEnum.ModuleReportRegistry_CustomReports Or ReportTypeValue = Common.ReportTypeEnum.ModuleReportRegistry_CrystalReports) Then
            objMsglessReportInfoObject.PrimaryReportID = varCRPrimaryReportIDs
        End If
        objMsglessReportInfoObject.ReportType = ReportTypeValue
        objMsglessReportInfoObject.ReportIdentifier = strReportIdentifier

        ' ReportIdentifier is the lookup key, so two reports that build the same identifier share
        ' one record.
        If (gobjReportInfoMGR.GetReportInfoObject(strReportIdentifier, objMyGetReportInfoObject) = True) Then
            ' Update operation
            objMyGetReportInfoObject.ReportCollectionStatus = objMsglessReportInfoObject.ReportCollectionStatus
            objMyGetReportInfoObject.ReportGeneratedTimeStamp = objMsglessReportInfoObject.ReportGeneratedTimeStamp
            objMyGetReportInfoObject.ADEnumerationErrorsCount = objMsglessReportInfoObject.ADEnumerationErrorsCount
            objMyGetReportInfoObject.ReportErrorsCount = objMsglessReportInfoObject.ReportErrorsCount
        Else
            gobjReportInfoMGR.AddReportInfo(objMsglessReportInfoObject)
        End If

        objMsglessReportInfoObject = Nothing
    End Sub

    ''' <summary>
    ''' Doubles each single quote and wraps the result in single quotes for use as a SQL literal:
    ''' it's becomes 'it''s'.
    ''' </summary>
    Public Function Quotes(ByVal varData) As String
        Quotes = "'" & Replace(varData, "'", "''", 1) & "'"
    End Function

    ''' <summary>
    ''' Runs strQuery against the OLE DB database at strDBFullPath and binds the result table to
    ''' Grd. An empty query returns at once and leaves the grid and cursor untouched. Errors jump to
    ''' CatchOptimise, which reports them and resumes at ShowGridColumns so the cleanup still runs.
    ''' </summary>
    Public Sub FillDGridEx(ByRef Grd As DataGridView, ByVal strQuery As String, ByVal strDBFullPath As String, ByVal strTabDisplayName As String, Optional ByVal iSortOrder As DataGridViewColumnSortMode = DataGridViewColumnSortMode.Automatic, Optional ByVal frmCustomReports As Boolean = False)
        On Error GoTo CatchOptimise
        Dim OleDbDataAdapter As OleDbDataAdapter
        Dim strMessage As String
        Dim OleDbConnection As Data.OleDb.OleDbConnection = Nothing
        Dim dsCache As Data.DataSet = Nothing
        Dim oRS As Object = Nothing

        OleDbDataAdapter = Nothing

        'Check for zero query, then return
        If String.IsNullOrEmpty(strQuery) = True Then
            Exit Sub
        End If

        Windows.Forms.Cursor.Current = Cursors.WaitCursor


        ' Clearing the columns may fail, so errors are ignored for this one statement before the
        ' handler is restored.
        On Error Resume Next
        Grd.Columns.Clear()
        On Error GoTo CatchOptimise

        Grd.Parent.Refresh()

        ' Following line introduced to avoid flickering when the grid content is rendered
        LockWindowUpdate(Grd.Parent.Handle.ToInt32())


        ' The adapter, the dataset and the grid binding depend on the connection opening. If it
        ' does not open, the grid keeps no columns and only the cleanup runs.
        If OpenOLEDBConnection(OleDbConnection, strDBFullPath) = True Then


            OleDbDataAdapter = New OleDb.OleDbDataAdapter(strQuery, OleDbConnection)
            dsCache = New Data.DataSet
            OleDbDataAdapter.Fill(dsCache, "ResultTable")

            ' Err is cleared once the fill succeeds, so an earlier ignored error is not carried
            ' into the code that follows.
            Err.Clear()

            If dsCache.Tables("ResultTable").Rows.Count > 0 Then
                Grd.DataSource = dsCache.Tables("Resulttable")
            Else
                Grd.DataSource = dsCache.Tables("Resulttable")
            End If

            CloseConnection(OleDbConnection)

        End If

ShowGridColumns:
        ' The last column fills the remaining width but is never narrower than the first column.
        If Grd.ColumnCount > 0 Then
            Grd.Columns(Grd.ColumnCount - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Grd.Columns(Grd.ColumnCount - 1).MinimumWidth = Grd.Columns(0).Width
        End If

        ' Following two lines were included as a part of the fix for avoid the column-mixup during re-ordering of columns
        ' The fix causes the PROPERTY GRID not to display property information. 

        On Error Resume Next
        Err.Clear()

        'Column header of grid control should be left aligned to the text.
        Grd.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft


        ' Unless frmCustomReports is set, rows are sorted ascending by the first column. Errors
        ' are ignored from here on, so an empty grid does not stop the cleanup.
        If Not frmCustomReports Then
            Grd.Sort(Grd.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
        End If

        If Not (oRS Is Nothing) Then CloseRecordset(oRS, True)
        ' This cleanup runs on both the normal and the error path, so a connection still open when
        ' an error jumped past the earlier CloseConnection is closed here.
        If Not (OleDbConnection Is Nothing) Then
            CloseConnection(OleDbConnection)
        End If


        ' Passing 0 releases the window lock taken before the fill and lets the parent repaint.
        LockWindowUpdate(0)

        Windows.Forms.Cursor.Current = Cursors.Default
        Exit Sub

' Error 3265 resumes at the statement after the failing one. Any other error shows its
' description, then resumes at ShowGridColumns to size the columns and release the lock.
CatchOptimise:
        If Err.Number <> 0 Then
            If Err.Number = 3265 Then
                Resume Next
            End If
            strMessage = "The following error occurred while displaying information:" & vbCrLf & Err.Description
            MsgBox(strMessage, MsgBoxStyle.Exclamation, "EVRENO")
        End If
        Resume ShowGridColumns

    End Sub

    ''' <summary>
    ''' The data source is detached before the columns are cleared. Any exception is written to the
    ''' log and not raised to the caller.
    ''' </summary>
    Public Sub ClearDataGridViewContents(ByRef SourceGrid As DataGridView)
        Try
            SourceGrid.DataSource = Nothing
            SourceGrid.Columns.Clear()
            SourceGrid.ColumnCount = 0
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "mFunctions", "ClearDataGridViewContents", "")
        End Try
    End Sub

    ''' <summary>
    ''' The first block closes and disposes an open connection. The second handles one that exists
    ''' but is not open. Because the parameter is ByRef, the caller's variable ends up Nothing. A
    ''' Nothing argument makes the State check throw, and the empty Catch absorbs it.
    ''' </summary>
    Public Sub CloseOLEDBConnection(ByRef dbConnection As Data.OleDb.OleDbConnection)

        Try
            If dbConnection.State = Data.ConnectionState.Open Then
                dbConnection.Close()
                dbConnection.Dispose()
                dbConnection = Nothing
            End If

            If dbConnection IsNot Nothing Then
                dbConnection.Close()
                dbConnection.Dispose()
                dbConnection = Nothing
            End If

        Catch ex As Exception
            'no need to do anything if there is a problem with closing the database connection.
        End Try
    End Sub

End Module
End Namespace
