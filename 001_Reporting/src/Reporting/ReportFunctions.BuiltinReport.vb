Imports EVRENOManager60.Support

Namespace Reporting
Partial Module ReportFunctions

#Region "Functions and Methods not found in class modules"
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function GetPermissionsReportObjectList( _
    ByVal strDatabaseName As String, _
    ByVal strReportID As String, _
    ByRef varObjectList As Object) As Boolean

        ' Any error goes to the handler, which logs it and returns False; both paths end at
        ' ErrorHandlerExit, so the recordset and connection are closed either way.
        On Error GoTo ErrorHandler
        Dim i As Integer
        Dim rs As Object = Nothing
        Dim cn As Object = Nothing
        Dim rsObjectList As Object = Nothing

        GetPermissionsReportObjectList = False

        If OpenConnection(cn, strDatabaseName) = True Then
            ' The report ID is wrapped by Quotes and joined into the SQL text, and a client-side
            ' cursor is requested so that RecordCount is accurate before the array is sized.
            If OpenRecordSet(rsObjectList, _
            "SELECT [Object Name] FROM [tblPermissionRptObjectList] WHERE [Report Name] =" & _
            Quotes(strReportID), cn, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, _
            ReportConstants.CursorLocation.adUseClient, True) = True Then
                ' An empty result leaves varObjectList untouched and the function returns False.
                If Not rsObjectList.EOF Then
                    ' i starts at its default 0, so 3 rows give indices 0 to 2, filled in
                    ' recordset order.
                    ReDim varObjectList(rsObjectList.RecordCount - 1)

                    Do While Not rsObjectList.EOF
                        varObjectList(i) = rsObjectList("Object Name").value
                        i = i + 1
                        rsObjectList.MoveNext()
                    Loop
                    GetPermissionsReportObjectList = True
                End If
            End If
        End If

ErrorHandlerExit:
        ' Reached after success, after a failed open and after the error handler resumes here.
        CloseRecordset(rsObjectList, True)
        CloseConnection(cn)
        Exit Function

ErrorHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "GetPermissionsReportObjectList", "")
        GetPermissionsReportObjectList = False
        Resume ErrorHandlerExit
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function HasInvalidAccountNameChars( _
    ByVal strAccountName As String) As Boolean

        ' Errors are logged and the function returns False, its default value.
        On Error GoTo ErrorHandler
        HasInvalidAccountNameChars = False

        ' Scans from the end, dropping the last character each pass; for "ab*c", 'c' is not in the
        ' set and is dropped, then '*' is found and True is returned. An empty string returns
        ' False.
        Do While strAccountName <> ""
            If InStr(1, "/""[]:|<>+=;,?*@", Right(strAccountName, 1), CompareMethod.Binary) = 0 Then
                strAccountName = Left(strAccountName, Len(strAccountName) - 1)
            Else
                HasInvalidAccountNameChars = True
                Exit Function
            End If
        Loop

        Exit Function

ErrorHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "HasInvalidAccountNameChars", "")
        Exit Function
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function IsValidAccountName( _
    ByVal strAccountName As String) As Boolean
        On Error GoTo ErrorHandler
        Dim iBackSlashposition As Short
        Dim strAccountDomain, strAccountNametemp As String

        IsValidAccountName = False

        strAccountNametemp = Trim(strAccountName)

        iBackSlashposition = InStr(1, strAccountNametemp, "\")
        If (iBackSlashposition <> 0 And (InStr(1, strAccountNametemp, "\") <> 1) And (InStr(1, strAccountNametemp, "\") <> Len(strAccountNametemp))) Then
            strAccountDomain = Mid(strAccountNametemp, 1, iBackSlashposition - 1)
            strAccountNametemp = Mid(strAccountNametemp, iBackSlashposition + 1)
            If (Right(strAccountDomain, 1) <> Space(1)) And (Left(strAccountNametemp, 1) <> Space(1)) Then
                strAccountNametemp = Trim(strAccountDomain) & "\" & Trim(strAccountNametemp)
                ' Exactly one backslash is allowed, because its first and last positions must
                ' match; "A\B\C" fails.
                If (InStr(1, strAccountNametemp, "\") = InStrRev(strAccountNametemp, "\")) Then
                    ' A user part of just "." is rejected.
                    If Mid(strAccountNametemp, InStr(1, strAccountNametemp, "\") + 1) <> "." Then
                        If (Not HasInvalidAccountNameChars(strAccountNametemp)) Then
                            ' The domain part and the user part must differ, so "SALES\SALES" is
                            ' rejected.
                            If (Mid(strAccountNametemp, 1, InStr(1, strAccountNametemp, "\") - 1) <> Mid(strAccountNametemp, InStrRev(strAccountNametemp, "\") + 1)) Then
                                IsValidAccountName = True
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Exit Function

ErrorHandler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "IsValidAccountNamer", "")
        IsValidAccountName = False
        ' Any error leaves the result False and leaves through ErrorHandlerExit.
        Resume ErrorHandlerExit
ErrorHandlerExit:
        Exit Function
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function CreateMDB( _
        ByVal strPath As String) As Boolean

        Dim cat As Object
        Try
            CreateMDB = True
            ' ADOX creates a new Jet 4.0 database file at strPath; the result stays True unless a
            ' step throws.
            cat = CreateObject("ADOX.Catalog")
            cat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strPath)
            cat = Nothing
        Catch ex As Exception
            StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "CreateMDB", "")
            CreateMDB = False
        End Try
    End Function


#End Region

    Public Sub BuiltinReportFormNodeClicked(ByRef strReportID As String, _
        ByRef strProgIDClassName As String, _
        ByRef objFrm As BuiltinReportForm, _
        ByVal blnRefreshData As Boolean, _
        ByRef varInsightReportItemObjects As Object, _
        ByVal iProcessingFlags As Short)

        ' Errors do not stop the routine: a failing step moves on to the next statement, so the
        ' toolbar reset and cursor restore at the end still run.
        On Error Resume Next
        Dim objConnectionInfo As ReportPropertyStore = Nothing
        Dim objEVRENOReportClass As Object
        Dim aryTableName() As String
        Dim strTempDB As String = ""
        Dim strConnectionID As String
        Dim blnConnectionStatus As Boolean
        Dim strSelectedTab As String = ""
        Dim blnDataCollectionSuccess As Boolean
        Dim blnReportGenerationComplete As Boolean
        Dim lngADEnumErrorRecordCount, lngReportCollectionErrorRecordCount As Integer
        Dim strCollectionName As String = ""
        Dim lngDataCollectionTotCount As Integer
        Dim strDataCollectionMode As String = ""
        Dim strSelectedDomainName As String
        Dim i As Short
        Dim strUserName As String
        Dim blnEnabled As Boolean
        Dim strDNSDomainName, strHostName As String
        Dim varTemp As Object

        ' While another operation is marked as processing, the click is ignored and the grid is
        ' left as it is.
        If ReportConstants.gblnProcessing Then
            Exit Sub
        End If

        ' The grid is cleared before any connection work, so it shows nothing if later steps fail.
        objFrm.grdReportData.DataSource = Nothing
        objFrm.grdReportData.RowCount = 0

        ' This value is passed to UpdateReportInfoObject as it stands.
        i = 2

        strSelectedDomainName = objFrm.GetSelectedDomainName
        strConnectionID = objFrm.CurrentConnectionObjectID

        ' Both a domain and a connection ID are needed; otherwise only the closing toolbar and
        ' cursor reset run.
        If strSelectedDomainName <> "" And strConnectionID <> "" Then
            blnConnectionStatus = ReportConstants.gobjConnectionMGR.GetConnectionObject(strConnectionID, objConnectionInfo)

            If (blnConnectionStatus) Then
                ' The connection is tested only when its status is not connected; other statuses
                ' go straight to report setup.
                Select Case objConnectionInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectionStatus)
                    Case ConnectionManager.ConnectionStatus.ConMGRConnectionStatusNotConnected

                        'if current user does not have privileges on DC, 
                        'prompt for privileged user credential
                        blnEnabled = TestConnection(objConnectionInfo)
                        If Not blnEnabled Then
                            ' LoginCanceled is cleared first so that a cancel from an earlier
                            ' dialog is not read as this one.
                            objConnectionInfo.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled, False)
                            My.Forms.ConnectAsForm.gUserContextInfoEx = objConnectionInfo
                            My.Forms.ConnectAsForm.ShowDialog()
                            ' Setting the My.Forms entry to Nothing disposes the dialog, so the
                            ' next access makes a fresh instance.
                            My.Forms.ConnectAsForm = Nothing
                            objFrm.Refresh()

                            ' The dialog reports a cancel through the shared connection info; on a
                            ' cancel the toolbars are reset and the routine exits without
                            ' collecting.
                            If objConnectionInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled) = True Then
                                objFrm.InvalidateMDIToolBar(False)
                                objFrm.InvalidateToolBar(False)
                                objFrm.lblDescription.Text = "The operation was canceled by the user."
                                System.Windows.Forms.Cursor.Current = Cursors.Default
                                Exit Sub
                            Else
                                blnEnabled = True
                            End If
                        End If
                End Select

                ' The object is late-bound, so every property and method used below must exist on
                ' the class that the ProgID names.
                objEVRENOReportClass = CreateAppropriteClassObject(strProgIDClassName)

                'set necessary properties for module to collect data
                'if these information has to be passed to other method (like collect)
                With objEVRENOReportClass
                    .AppPath = Common.CurrentPath("")
                    .AppInstallFolderPath = Common.CurrentPath("")
                    ' The DC name serves as both host and target host, and it also locates the
                    ' temp database and the error records.
                    strHostName = CStr(objConnectionInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName))
                    .HostName = strHostName
                    .DomainName = objConnectionInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)
                    .TargetHostName = strHostName
                End With

                'get the current session's(logged on user) temp EVRENOReport.mdb file path 
                'which will be used as the database for collecting data and showing reports.
                GetReportDatabaseName(strHostName, CType(1, Common.ReportTypeEnum), strProgIDClassName, String.Empty, strTempDB)

                strDNSDomainName = CStr(objConnectionInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName))

                ' A DNS name resolved here is stored on the connection info, so later clicks on
                ' this connection skip the lookup.
                If String.IsNullOrEmpty(strDNSDomainName) Then
                    strDNSDomainName = GetDNSNameEx(objConnectionInfo, False)

                    If Not String.IsNullOrEmpty(strDNSDomainName) Then
                        objFrm.SetDNSNameforSelectedDomain = strDNSDomainName
                        objConnectionInfo.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName, strDNSDomainName)
                    End If
                End If

                ' The form receives the DNS name even when it is still empty.
                objFrm.SetDNSNameforSelectedDomain = strDNSDomainName


                ' With the current-user option the credentials are cleared; otherwise the domain
                ' prefix is stripped.
                If (objConnectionInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption) = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser) Then
                    objEVRENOReportClass.ConnectAsUser = Nothing
                    objEVRENOReportClass.ConnectAsPassword = Nothing
                Else
                    strUserName = CStr(objConnectionInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName))
                    ' For "CORP\jdoe", InStr gives 5 and Mid from 6 gives "jdoe"; with no
                    ' backslash InStr gives 0 and Mid from 1 keeps the whole name.
                    strUserName = Mid(strUserName, InStr(strUserName, "\") + 1)
                    objEVRENOReportClass.ConnectAsUser = strUserName
                    objEVRENOReportClass.ConnectAsPassword = objConnectionInfo.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword)
                End If

                'if call built-in report shortcut then call the collect method

                'Start the data collection process
                If (iProcessingFlags And 1) = 1 Then
                    ' Bit 1 of iProcessingFlags decides whether Collect runs; it returns whether
                    ' generation completed and reports data success through its last argument.
                    blnReportGenerationComplete = objEVRENOReportClass.Collect(strCollectionName, _
                                                        strReportID, _
                                                        Common.ReportTypeEnum.ReportTypeObjectBasedBuiltinReport, _
                                                        strTempDB, _
                                                        objFrm.Handle.ToInt32, _
                                                        blnRefreshData, _
                                                        False, _
                                                        varInsightReportItemObjects, _
                                                        blnDataCollectionSuccess)

                    With objFrm.lblDescription
                        ' Centers the label vertically in the tab: a client height of 400 and a
                        ' label height of 20 give a Top of 190.
                        .Top = CInt((objFrm.tabReportTabs1.ClientRectangle.Height - objFrm.lblDescription.Height) / 2)
                    End With
                    objFrm.lblDescription.Text = "Generating report..."

                    objFrm.FraDescription.BringToFront()
                    objFrm.FraDescription.Refresh()

                    ' Two error counts are read: from the enum file and from the temp report
                    ' database, both filtered by host and report.
                    lngADEnumErrorRecordCount = GetADEnumErrorRecordCount("tblError", Common.CurrentPath("EVRENOEnum.ark"), strHostName, strReportID)
                    lngReportCollectionErrorRecordCount = GetReportCollectionErrorRecordCount("tblError", Common.CurrentPath(strTempDB), strHostName, strSelectedDomainName, strReportID)

                    If (blnReportGenerationComplete) Then
                        If (blnDataCollectionSuccess) Then
                            ' When collection succeeded, the per-item error total from the insight
                            ' items replaces the collection error count.
                            lngDataCollectionTotCount = UpdateReportInfoObjectForInsightReportItems(varInsightReportItemObjects, strSelectedDomainName, strHostName, Common.CurrentPath(strTempDB), CType(0, Common.ReportTypeEnum))
                            lngReportCollectionErrorRecordCount = lngDataCollectionTotCount
                        End If
                        ' strDataCollectionMode is still empty here, so the key passed is the host
                        ' name followed by "-".
                        UpdateReportInfoObject(strHostName, strSelectedDomainName, strReportID, Common.CurrentPath(strTempDB), strCollectionName, lngADEnumErrorRecordCount, lngReportCollectionErrorRecordCount, strHostName & "-" & strDataCollectionMode, i, Nothing)
                        ' Any nonzero error total counts as True and shows the warning.
                        If (lngDataCollectionTotCount) Then
                            MsgBox("Some errors were encountered while collecting data for certain report item(s). The specific error information can be viewed in the respective Object report tab.", MsgBoxStyle.Exclamation, "EVRENO")
                        End If
                    End If
                End If

                ' Runs whether or not Collect ran; the first returned table name becomes the
                ' form's report table.
                aryTableName = objEVRENOReportClass.GetTableName(strReportID)
                strSelectedTab = objFrm.SelectedTab 'get the display type of the report (detailed/aggregated)

                objFrm.ReportDBName = Common.CurrentPath(strTempDB)
                objFrm.ReportTableName = aryTableName(0)
            End If
        End If
        ' Runs on every path that gets past the processing check, restoring toolbars and the
        ' default cursor.
        objFrm.InvalidateMDIToolBar(False)
        objFrm.InvalidateToolBar(False)
        objConnectionInfo = Nothing
        objEVRENOReportClass = Nothing
        varTemp = Nothing
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    Public Sub ShowBuiltinReport(ByRef Grd As DataGridView, ByRef varInsightReportItemObjects As Object, ByRef strDBFullPath As String)

        ' An empty path exits before the cursor changes or the window is locked, so nothing has to
        ' be restored.
        If String.IsNullOrEmpty(strDBFullPath) Then
            Exit Sub
        End If

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        On Error Resume Next
        ' The later statement replaces Resume Next, so errors below go to ErrorHandler.
        On Error GoTo ErrorHandler

        Grd.Parent.Refresh()
        Dim lngHwnd As IntPtr = Grd.Parent.Handle

        Dim sObjPath As String
        Dim sReportItemName As String
        Dim sReportItemSql As String
        Dim varTemp As Object
        Dim blnGood, blnCreateBaselineReport As Boolean
        Dim i, lngUbound As Short

        ' Redraw of the parent is suspended while rows are added, and LockWindowUpdate(0) at exit
        ' turns it back on.
        ReportConstants.LockWindowUpdate(lngHwnd.ToInt32)

        Err.Clear()

        If Not IsNothing(varInsightReportItemObjects) Then
            lngUbound = UBound(varInsightReportItemObjects)
            ' The loop starts at index 1, so element 0 of the array is never shown.
            For i = 1 To lngUbound
                sReportItemName = CStr(varInsightReportItemObjects(i).ReportName)
                sReportItemSql = CStr(varInsightReportItemObjects(i).ParameterInfo)
                ' Parameter info, when present, is added to the display name after one space.
                If Not String.IsNullOrEmpty(sReportItemSql) Then sReportItemName = sReportItemName & Space(1) & sReportItemSql
                sReportItemSql = CStr(varInsightReportItemObjects(i).ReportDisplaySQLQuery)
                varTemp = String.Empty
                blnGood = True

                blnCreateBaselineReport = False

                If blnGood Then
                    varTemp = sReportItemName
                    ' Items other than the two count types are indented by eight spaces, so they
                    ' appear beneath the count rows.
                    If varInsightReportItemObjects(i).ReportType <> ReportConstants.InsightRepType.InsightRepTypeTotalItemsCount And (varInsightReportItemObjects(i).ReportType <> ReportConstants.InsightRepType.InsightRepTypeConditionBasedItemsCount) Then
                        sObjPath = Space(8)
                    Else
                        sObjPath = String.Empty
                    End If
                    varTemp = sObjPath & varTemp

                    ' Parameterized items get an enabled blue "Edit" cell; the others show
                    ' "<None>" in gray, and every row offers "View Report".
                    If varInsightReportItemObjects(i).IsParameterized Then
                        Grd.Rows.Add()
                        Grd.Rows(Grd.RowCount - 1).Cells(0).Value = varTemp
                        Grd.Rows(Grd.RowCount - 1).Cells(1).Value = "Edit"
                        Grd.Rows(Grd.RowCount - 1).Cells(2).Value = "View Report"
                        StyleLastRowCells(Grd, DataGridViewContentAlignment.MiddleCenter, False, Color.Blue, 27, True)
                    Else
                        Grd.Rows.Add()
                        Grd.Rows(Grd.RowCount - 1).Cells(0).Value = varTemp
                        Grd.Rows(Grd.RowCount - 1).Cells(1).Value = "<None>"
                        Grd.Rows(Grd.RowCount - 1).Cells(2).Value = "View Report"
                        StyleLastRowCells(Grd, DataGridViewContentAlignment.MiddleCenter, False, Color.Gray, 27, False)
                    End If

                    ' Count-type items store their grid row index so that their row can be found
                    ' again later.
                    If varInsightReportItemObjects(i).ReportType = ReportConstants.InsightRepType.InsightRepTypeTotalItemsCount Or varInsightReportItemObjects(i).ReportType = ReportConstants.InsightRepType.InsightRepTypeConditionBasedItemsCount Then
                        varInsightReportItemObjects(i).GridRowNumber = Grd.RowCount - 1
                    End If
                End If
            Next
        End If

ErrorHandlerExit:
        On Error Resume Next
        Err.Clear()
        System.Windows.Forms.Cursor.Current = Cursors.Default
        ReportConstants.LockWindowUpdate(0)
        Exit Sub

ErrorHandler:
        ' sReportItemSql is reused to build the error message before the exit path unlocks the
        ' window.
        sReportItemSql = "The following error occurred while displaying information:" & vbCrLf & Err.Description
        MsgBox(sReportItemSql, vbOKOnly, "EVRENO InsightReport")
        Resume ErrorHandlerExit
    End Sub

End Module
End Namespace
