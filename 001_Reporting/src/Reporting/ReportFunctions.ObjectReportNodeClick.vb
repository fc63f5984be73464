' Opens and closes ADO recordsets under classic VB error handling, and runs the report workflow
' for a node clicked in the enterprise tree of an ADReportsForm. For a report node, the click
' handler resets the form's grid and report fields. It then gets the connection for the selected
' domain, asking for credentials if a test connection fails, and has a late-bound report object
' collect data into a report database. Finally it records error counts and report info, builds the
' SQL (narrowed to custom fields when the view is customized) and fills the grid. The handler
' reads the shared ReportConstants.gblnProcessing, gobjConnectionMGR and gobjReportInfoMGR.
Imports EVRENOManager60
Imports EVRENOManager60.Support.Common

Namespace Reporting
Partial Friend Module ReportFunctions

    ''' <summary>
    ''' Returns True unless an error is raised. A recordset passed as Nothing is created late-bound,
    ''' and because the parameter is ByRef the caller receives that new object. On failure the
    ''' result is False, and in verbose mode the error is shown in a message box and written to the
    ''' log twice, once with its description and once with the query text.
    ''' </summary>
    Public Function OpenRecordSet(ByRef objRecordset As Object,
                                  ByVal strQuery As String,
                                  ByVal objConnection As Object,
                                  Optional ByVal CursorType As ReportConstants.CursorType = ReportConstants.CursorType.adOpenDynamic,
                                  Optional ByVal LockType As ReportConstants.LockType = ReportConstants.LockType.adLockPessimistic,
                                  Optional ByVal CurorLocation As ReportConstants.CursorLocation = ReportConstants.CursorLocation.adUseServer,
                                  Optional ByVal blnVerboseMode As Boolean = True) As Boolean

        ' Failures of CreateObject, of a property assignment or of Open all jump to hError.
        On Error GoTo hError

        OpenRecordSet = True

        If objRecordset Is Nothing Then
            objRecordset = CreateObject("ADODB.Recordset")
        End If

        If Not objRecordset Is Nothing Then

            With objRecordset

                ' Cursor, lock and location are assigned before Open because ADO applies them when
                ' the recordset opens.
                .LockType = LockType
                .CursorType = CursorType
                .CursorLocation = CurorLocation
                .ActiveConnection = objConnection
                .Open(strQuery)

            End With

        End If

        ' Without this exit the success path would fall into hError and return False.
        Exit Function

hError:
        OpenRecordSet = False

        If blnVerboseMode Then

            MsgBox(Err.Description, MsgBoxStyle.Information, "EVRENO")
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "OpenRecordset", "")
            StartupHelpers.WriteToLog(Err.Number, strQuery, "mFunctions", "OpenRecordset", "")

        End If

    End Function

    ''' <summary>
    ''' Closes only a recordset whose State is 1 (open). No error reaches the caller: a failed Close
    ''' is logged and retried after CancelUpdate, and any further error is logged by ErrHandler,
    ''' which resumes. When blnSetNothing is True the caller's ByRef reference is cleared.
    ''' </summary>
    Public Sub CloseRecordset(ByRef objRecordset As Object,
                              Optional ByRef blnSetNothing As Boolean = True)

        On Error GoTo ErrHandler

        ' A Nothing recordset is a no-op, so blnSetNothing is not applied.
        If objRecordset Is Nothing Then Exit Sub

        'Close Recordset Object
        If objRecordset.State = 1 Then

            ' Resume Next lets a failed first Close be inspected here instead of jumping to
            ' ErrHandler.
            On Error Resume Next
            objRecordset.Close()

            If Err.Number <> 0 Then
                StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "CloseRecordset", "")
                ' From here, failures of CancelUpdate or of the second Close go to ErrHandler, are
                ' logged and skipped.
                On Error GoTo ErrHandler
                'in case of presence inconsistent data in recordset just to skip error
                objRecordset.CancelUpdate()
                objRecordset.Close()
            End If

            On Error GoTo ErrHandler

        End If

        'Released Memory Used by Recorset Object
        If blnSetNothing = True Then objRecordset = Nothing

        Exit Sub

ErrHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "CloseRecordset", "")
        ' Resuming at the next statement lets the sub always reach the release step.
        Resume Next

    End Sub

    ''' <summary>
    ''' strProgIDClassName selects the report class that is created. blnRefreshData is passed to
    ''' Collect. blnShowWarningMessages decides whether the form's window handle or 0 is passed as
    ''' the wait dialog handle.
    ''' </summary>
    Public Sub ADFormNodeClicked(ByRef strReportID As String,
                                 ByRef strProgIDClassName As String,
                                 ByRef objFrm As ADReportsForm,
                                 ByVal blnRefreshData As Boolean,
                                 ByVal blnShowWarningMessages As Boolean)

        ' A runtime error skips only the failing statement, so the toolbar updates and cursor
        ' reset at the end are still reached.
        On Error Resume Next

        Dim blnConnected As Boolean
        Dim objReportObject As Object
        Dim blnGeneratePermissionGranted As Boolean
        Dim intColumnsWidth As Short
        Dim strSQL As String
        Dim strDBPath As String
        Dim intReportType As Short
        Dim objADObjectInfoBase As Object
        Dim intWaitDialogHandler As Integer
        Dim objConnectionInfo As ReportPropertyStore
        Dim objReportInfoEx As ReportInfo
        Dim strDomainName As String
        Dim strConnectionID As String
        Dim strTargetName As String
        Dim strTableNames() As String
        Dim intADEnumErrorRecordCount As Integer
        Dim intReportCollectionErrorRecordCount As Integer
        Dim strConnectAs As String
        Dim strCollectionKey As String
        Dim strCurrentTab As String
        Dim varRequestedFields As String
        Dim strAllFields As String
        Dim strDNSName As String

        strDBPath = ""

        objConnectionInfo = Nothing
        strCollectionKey = ""
        strCurrentTab = ""
        objReportInfoEx = Nothing

        ' If the operation is in process then Exit Sub
        If ReportConstants.gblnProcessing = True Then Exit Sub

        ' The grid is cleared before any early exit, so a click that produces no report leaves no
        ' stale rows.
        objFrm.grdReportData.DataSource = Nothing
        objFrm.grdReportData.RowCount = 0

        ' The report type is never changed below, so every check on it takes the object-report
        ' branch.
        intReportType = ReportTypeEnum.ReportTypeObjectReport

        ' Set current database and table name to nothing
        objFrm.ReportDBName = Nothing
        objFrm.ReportTableName = Nothing
        objFrm.ReportSQLQuery = Nothing
        ' An empty Tag means not customized. "C" is set later for customized views and is read at
        ' the end through Contains.
        objFrm.Tag = String.Empty

        ' Check if the selectedItem is nothing or not
        ' The selectedItem can be nothing because of unhandled errors
        If objFrm.tvwEnterprise.SelectedNode Is Nothing Then

            ' Invalidate the MDIToolBar and the current status
            objFrm.InvalidateMDIToolBar(False)
            objFrm.InvalidateToolBar(False)

            Exit Sub

        End If

        ' Refresh datagrid
        objFrm.grdReportData.Refresh()

        ' Nodes with the image key "computers" or "net" produce no report. Toolbars and the
        ' customized flag are reset, and the sub leaves before the wait cursor is set.
        If objFrm.tvwEnterprise.SelectedNode.ImageKey = "computers" Or objFrm.tvwEnterprise.SelectedNode.ImageKey = "net" Then

            ' Invalidate the MDIToolBar and the current status
            objFrm.InvalidateMDIToolBar(False)
            objFrm.SetCustomized(False)
            objFrm.InvalidateToolBar(False)

            Exit Sub

        End If

        'Display Wait
        Cursor.Current = Cursors.WaitCursor

        'Clear lbldescription
        objFrm.lblDescription.Text = Nothing
        ' Bringing the panel forward and calling Refresh repaints it now, before the long work
        ' below keeps the UI busy.
        objFrm.FraDescription.BringToFront()
        objFrm.FraDescription.Refresh()

        ' Check if the enumeration database already exists before executing
        If Len(Dir(CurrentPath("EVRENOEnum.ark"), FileAttribute.ReadOnly + FileAttribute.Hidden +
                                                  FileAttribute.System)) = 0 Then

            objADObjectInfoBase = New ADObjectInfoBase

            objADObjectInfoBase.AppPath = CurrentPath("")
            objADObjectInfoBase.AppInstallFolderPath = CurrentPath("")
            objADObjectInfoBase.CheckDB("ADEnum")

            objADObjectInfoBase = Nothing

        End If

        strDomainName = objFrm.GetSelectedDomainName()

        strConnectionID = objFrm.CurrentConnectionObjectID
        ' Without both a domain and a connection ID, the sub skips straight to the toolbar
        ' refresh, leaving the grid empty.
        If Not String.IsNullOrEmpty(strDomainName) And Not String.IsNullOrEmpty(strConnectionID) Then

            ' The connection object comes back through the second argument and is used only when
            ' the call returns True.
            If ReportConstants.gobjConnectionMGR.GetConnectionObject(strConnectionID, objConnectionInfo) Then

                ' If object is not connected then open a connection
                If objConnectionInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectionStatus) = ConnectionManager.ConnectionStatus.ConMGRConnectionStatusNotConnected Then

                    blnConnected = TestConnection(objConnectionInfo)
                    If Not blnConnected Then

                        ' The canceled flag is cleared first so that, after the dialog closes, it
                        ' reflects only this dialog.
                        objConnectionInfo.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled, False)
                        ConnectAsForm.gUserContextInfoEx = objConnectionInfo
                        ConnectAsForm.ShowDialog()
                        ' Clearing the default instance means the next use gets a fresh dialog.
                        ConnectAsForm = Nothing

                        objFrm.Refresh()

                        If objConnectionInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled) = True Then

                            ' Invalidate the MDIToolBar and the current status
                            objFrm.InvalidateMDIToolBar(False)
                            objFrm.InvalidateToolBar(False)

                            objFrm.lblDescription.Text = "The operation was canceled by the user."

                            Cursor.Current = Cursors.Default

                            Exit Sub

                        End If

                        ' If the login was not canceled, the connection is treated as usable
                        ' without a new test.
                        blnConnected = True
                    End If

                End If

                ' The object is late-bound, so the class must expose AppPath, HostName, Collect,
                ' GetTableName and Query as used below.
                objReportObject = CreateAppropriteClassObject(strProgIDClassName)

                objReportObject.AppPath = CurrentPath("")
                objReportObject.AppInstallFolderPath = CurrentPath("")

                ' The DC name serves as host and target, as the filter for both error counts and
                ' as the prefix of the report info key.
                strTargetName = objConnectionInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
                objReportObject.HostName = strTargetName
                objReportObject.DomainName = objConnectionInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)
                objReportObject.TargetHostName = strTargetName

                '2008-05-06
                GetReportDatabaseName(strTargetName, ReportTypeEnum.ReportTypeObjectReport, strProgIDClassName, String.Empty, strDBPath)

                ' A DNS name found by GetDNSNameEx is stored on the connection, so later clicks
                ' read it from there.
                strDNSName = objConnectionInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName)
                If String.IsNullOrEmpty(strDNSName) Then
                    strDNSName = GetDNSNameEx(objConnectionInfo, False)

                    If Not String.IsNullOrEmpty(strDNSName) Then
                        objFrm.SetDNSNameforSelectedDomain = strDNSName

                        objConnectionInfo.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName, strDNSName)
                    End If
                End If

                objFrm.SetDNSNameforSelectedDomain = strDNSName

                ' Retrieve the current report ConnectAs UserName
                If objConnectionInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption) = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser Then

                    objReportObject.ConnectAsUser = vbNullString

                    objReportObject.ConnectAsPassword = vbNullString

                Else

                    strConnectAs = objConnectionInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName)
                    ' "DOMAIN\admin" gives InStr 7, and Mid from 8 yields "admin". A name without
                    ' a backslash gives InStr 0, and Mid from 1 keeps the whole name.
                    strConnectAs = Mid$(strConnectAs, InStr(strConnectAs, "\") + 1)

                    objReportObject.ConnectAsUser = strConnectAs
                    objReportObject.ConnectAsPassword = objConnectionInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword)

                End If

                If intReportType = ReportTypeEnum.ReportTypeObjectReport Then

                    If blnShowWarningMessages Then

                        intWaitDialogHandler = objFrm.Handle.ToInt32

                    Else

                        intWaitDialogHandler = 0

                    End If

                    ' The returned flag decides whether report info is updated and errors are
                    ' shown. strCollectionKey, passed in empty, is handed on to
                    ' UpdateReportInfoObject.
                    blnGeneratePermissionGranted = objReportObject.Collect(strCollectionKey, _
                                                                           strReportID, _
                                                                           ReportTypeEnum.ReportTypeObjectReport, _
                                                                           strDBPath, _
                                                                           intWaitDialogHandler, _
                                                                           blnRefreshData, _
                                                                           False)
                End If

                ' Only the first table name is used, as the form's report table.
                strTableNames = objReportObject.GetTableName(strReportID)

                ' Error rows are counted in the enumeration database by target and report. The
                ' second count reads the report database and also filters by domain.
                intADEnumErrorRecordCount = GetADEnumErrorRecordCount("tblError", _
                                                                      CurrentPath("EVRENOEnum.ark"), _
                                                                      strTargetName, _
                                                                      strReportID)

                intReportCollectionErrorRecordCount = GetReportCollectionErrorRecordCount("tblError", _
                                                                                          CurrentPath(strDBPath), _
                                                                                          strTargetName, _
                                                                                          strDomainName, _
                                                                                          strReportID)
                strCurrentTab = objFrm.SelectedTab

                ' Centers the label vertically in the tab area: a 400-pixel area and a 20-pixel
                ' label give a top of 190.
                objFrm.lblDescription.Top = (objFrm.tabReportTabs1.DisplayRectangle.Height - objFrm.lblDescription.Height) / 2
                objFrm.lblDescription.Text = "Generating report..."
                objFrm.FraDescription.BringToFront()
                objFrm.FraDescription.Refresh()

                'Update Expiration Time for ReportObject
                If blnGeneratePermissionGranted Then

                    ' The key is the target name and report ID joined by "-", e.g. "DC01-UserReport1"; the
                    ' lookup below must build exactly the same key to find this entry.
                    UpdateReportInfoObject(strTargetName, _
                                           strDomainName, _
                                           strReportID, _
                                           CurrentPath(strDBPath), _
                                           strCollectionKey, _
                                           intADEnumErrorRecordCount, _
                                           intReportCollectionErrorRecordCount, _
                                           strTargetName & "-" & strReportID, _
                                           intReportType, _
                                           Nothing)

                    If intReportType = ReportTypeEnum.ReportTypeObjectReport Then

                        ' Check if Reports errors exists
                        If Not (intADEnumErrorRecordCount = 0) Or Not (intReportCollectionErrorRecordCount = 0) Then

                            ' The error dialog appears only if the lookup finds the entry stored
                            ' just above.
                            If ReportConstants.gobjReportInfoMGR.GetReportInfoObject(strTargetName & "-" & strReportID, objReportInfoEx) Then

                                ShowErrorDialog(objReportInfoEx)

                            End If

                        End If

                    End If

                End If

                strSQL = objReportObject.Query(strReportID)

                Call SetGridPropertiesForTabType(intReportType, objFrm.grdReportData)

                ' A customized view keeps the text from the first "From" (case-insensitive) onward
                ' and replaces the field list. "SELECT a, b FROM t ORDER BY a" with fields "a"
                ' becomes "Select a FROM t ORDER BY a". If no field list is returned, the SQL is
                ' kept but Tag is still "C".
                If ISCustomized(strReportID, intReportType) = True Then

                    objFrm.Tag = "C"
                    strAllFields = Mid(strSQL, InStr(1, strSQL, "From", vbTextCompare))

                    If GetCustomViewSelectedFields(strReportID, intReportType, varRequestedFields) Then

                        strSQL = "Select " & varRequestedFields & Space(1) & strAllFields

                    End If

                Else

                    objFrm.Tag = String.Empty

                End If

                If intReportType = ReportTypeEnum.ReportTypeObjectReport Then

                    ' If the query already contains an ORDER BY, grid sorting is disabled. The
                    ' sort mode is held in intColumnsWidth and passed to FillDGridEx.
                    If InStr(1, strSQL, "ORDER BY", vbTextCompare) > 0 Then
                        intColumnsWidth = DataGridViewColumnSortMode.NotSortable
                    Else
                        intColumnsWidth = DataGridViewColumnSortMode.Automatic
                    End If

                    FillDGridEx(objFrm.grdReportData, strSQL, _
                                CurrentPath(strDBPath), strCurrentTab, _
                                intColumnsWidth, False)

                End If

                ' These form fields stay Nothing unless the report branch reaches this point.
                objFrm.ReportDBName = CurrentPath(strDBPath)
                objFrm.ReportTableName = strTableNames(0)
                objFrm.ReportSQLQuery = strSQL
                objFrm.ReportViewerSQLQuery = strSQL

            End If

        End If

        ' Runs for every report node, so toolbars and the customized state match whatever the form
        ' now holds.
        objFrm.InvalidateMDIToolBar(False)
        objFrm.SetCustomized(objFrm.Tag.Contains("C"))
        objFrm.InvalidateToolBar(False)

        'Set Data Available property to current open tab forms
        objFrm.SetDataAvailable()

        ' The late-bound references are released and the wait cursor is cleared on every path that
        ' reaches this point.
        objConnectionInfo = Nothing
        objReportObject = Nothing
        objADObjectInfoBase = Nothing

        Cursor.Current = Cursors.Default

    End Sub

End Module
End Namespace
