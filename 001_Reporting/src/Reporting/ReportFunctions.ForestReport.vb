' Builds and shows forest-level reports and provides helpers for report names, filter dialogs and
' field types. PrepareForestReport checks the selected connection and reconnects through the
' Connect As dialog if needed. It then gives a collector object the host, domain and credentials,
' runs collection, counts errors in two databases, builds the SQL query (narrowed to saved fields
' for customized views) and fills the form's grid. The other functions test binding to a Global
' Catalog, match names against the application's object types and Windows device names, wrap the
' filter-criteria dialog, and assign a type code to each report field. Most routines use On Error
' GoTo to log through WriteToLog and return a default value.
Namespace Reporting
    Partial Module ReportFunctions
        'Prepare Enterprise Report
        Public Sub PrepareForestReport(ByRef strReportID As String, ByRef strProgIDClassName As String, ByRef objFrm As ForestReportForm, ByVal blnRefreshData As Boolean, ByVal blnShowWarningMessages As Boolean)
            ' A failing statement is skipped and execution moves to the next line, so the toolbar
            ' refresh and cursor reset at the end still run after an error in the middle.
            On Error Resume Next

            Dim blnSuccess As Boolean, blnCheckOK As Boolean, lngParentHwnd As Integer
            Dim objForestReport As EVRENOManager60.ForestReport
            Dim varTableNames() As String, intNumOfErrorADEnumOUR As Integer, intNumofCollectionError As Integer
            Dim strDomainName As String, strConnObjID As String, strHostName As String, strUserName As String
            Dim strCollectionError As String = String.Empty, strTabType As String, strQuery As String = String.Empty
            Dim objConnection As ReportPropertyStore = Nothing, strDNSDomainName As String, strFullQueryFromSELECT As String, strSelectedFields As String
            Dim intSortColumn As Short
            Dim enumReportType As Short
            Dim objReportInfo As ReportInfo = Nothing
            Dim ReportCollectionErrordbname As String = String.Empty 'Contains the AdQry Error DbName

            ' While gblnProcessing is set, the call returns at once and leaves the form and its
            ' grid as they were.
            If gblnProcessing Then
                Exit Sub
            End If

            'Reset the column information
            objFrm.grdReportData.Columns.Clear()

            ' The report type is fixed to the object-based forest report and goes to the
            ' database-name lookup, Collect, Query, grid setup and the customization check.
            enumReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedForestReport
            'clear reportdbname and tablename
            objFrm.ReportDBName = Nothing
            objFrm.ReportTableName = Nothing
            objFrm.ReportSQLQuery = Nothing

            objFrm.grdReportData.Refresh()
            ' The wait cursor is reset either on the cancel path or at the end of the routine.
            Cursor.Current = Cursors.WaitCursor

            objFrm.lblDescription.Text = Nothing
            objFrm.FraDescription.BringToFront()
            objFrm.FraDescription.Refresh()
            Dim fdoADEnumSource As Object
            ' Dir with the Hidden, ReadOnly and System mask also matches files with those
            ' attributes, so an empty result means the file is absent; only then is
            ' CheckDB("ADEnum") called, with the application path given as both paths.
            If Len(Dir(EVRENOManager60.Support.Common.CurrentPath("EVRENOEnum.ark"), FileAttribute.Hidden Or FileAttribute.ReadOnly Or FileAttribute.System)) = 0 Then
                fdoADEnumSource = New EVRENOManager60.ADObjectInfoBase
                fdoADEnumSource.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
                fdoADEnumSource.AppInstallFolderPath = EVRENOManager60.Support.Common.CurrentPath("")
                fdoADEnumSource.CheckDB("ADEnum")
                fdoADEnumSource = Nothing
            End If
            strDomainName = objFrm.GetSelectedDomainName
            strConnObjID = objFrm.CurrentConnectionObjectID
            ' Both the domain name and the connection id must be non-empty; otherwise the routine
            ' goes straight to the toolbar refresh and the grid stays empty.
            If Not String.IsNullOrEmpty(strDomainName) And Not String.IsNullOrEmpty(strConnObjID) Then
                'check whether current connection is valid one
                If gobjConnectionMGR.GetConnectionObject(strConnObjID, objConnection) Then
                    ' The connection is tested only when its status is not-connected; if the test
                    ' fails, the Connect As dialog is shown with this connection object.
                    If objConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectionStatus) = ConnectionManager.ConnectionStatus.ConMGRConnectionStatusNotConnected Then
                        blnCheckOK = TestConnection(objConnection)
                        If Not blnCheckOK Then
                            ' The cancel flag is set to False before the dialog, so a cancel from
                            ' an earlier attempt cannot end this one; the flag is read again after
                            ' the dialog closes.
                            objConnection.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled, False)
                            ConnectAsForm.gUserContextInfoEx = objConnection
                            ConnectAsForm.ShowDialog()
                            ConnectAsForm = Nothing
                            'Force refresh of main form to open "CONNECT AS" dialog repeatedly in case of error.
                            objFrm.Refresh()
                            ' On cancel, the toolbars and customized state are reset and the
                            ' routine exits early, so the cursor must be restored here because the
                            ' closing lines are not reached.
                            If objConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled) = True Then
                                objFrm.InvalidateMDIToolBar(False)
                                objFrm.SetCustomized(False)
                                objFrm.InvalidateToolBar(False)
                                objFrm.lblDescription.Text = "The operation was canceled by the user."
                                Cursor.Current = Cursors.Default
                                Exit Sub
                            End If
                            ' Any outcome of the dialog other than cancel is treated as a passed
                            ' check, and the connection is not tested again.
                            blnCheckOK = True
                        End If
                    End If
                    objForestReport = New EVRENOManager60.ForestReport
                    objForestReport.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
                    objForestReport.AppInstallFolderPath = EVRENOManager60.Support.Common.CurrentPath("")
                    strHostName = objConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
                    objForestReport.HostName = strHostName

                    objForestReport.DomainName = objConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)

                    objForestReport.TargetHostName = strHostName 'needed to set the arkadqry.db in right location
                    ' ReportCollectionErrordbname starts empty and is passed here; afterwards it
                    ' names the database used by Collect, the collection error count, the grid
                    ' fill and ReportDBName.
                    GetReportDatabaseName(strHostName, enumReportType, strProgIDClassName, String.Empty, ReportCollectionErrordbname)

                    strDNSDomainName = objConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName)
                    ' If the connection has no cached DNS domain name, it is resolved with
                    ' GetDNSNameEx and stored on both the form and the connection, so later runs
                    ' skip the lookup.
                    If String.IsNullOrEmpty(strDNSDomainName) Then
                        strDNSDomainName = GetDNSNameEx(objConnection, False)
                        If Not String.IsNullOrEmpty(strDNSDomainName) Then
                            objFrm.SetDNSNameforSelectedDomain = strDNSDomainName
                            objConnection.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName, strDNSDomainName)
                        End If
                    End If
                    ' The form receives the DNS name in every case, even when it is still empty.
                    objFrm.SetDNSNameforSelectedDomain = strDNSDomainName
                    ' With the current-user option, empty user and password strings are passed;
                    ' otherwise the user name and password stored on the connection are passed to
                    ' the collector.
                    If objConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption) = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser Then
                        objForestReport.ConnectAsUser = String.Empty
                        objForestReport.ConnectAsPassword = String.Empty
                    Else
                        strUserName = objConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName)
                        objForestReport.ConnectAsUser = strUserName
                        objForestReport.ConnectAsPassword = objConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword)
                    End If

                    ' Collect receives the form's window handle only when warnings should be
                    ' shown, and 0 otherwise.
                    If blnShowWarningMessages Then
                        lngParentHwnd = objFrm.Handle.ToInt32
                    Else
                        lngParentHwnd = 0
                    End If

                    ' blnSuccess controls only the report-info update and the error dialog; the
                    ' query and grid fill below run even if Collect fails.
                    blnSuccess = objForestReport.Collect(strCollectionError, strProgIDClassName, strReportID, enumReportType, ReportCollectionErrordbname, lngParentHwnd, blnRefreshData, False)
                    ' Only the first table name is used, as the form's ReportTableName.
                    varTableNames = objForestReport.GetTableName(strReportID, strProgIDClassName)
                    'Check whether there is an Error
                    intNumOfErrorADEnumOUR = GetADEnumErrorRecordCount("tblError", EVRENOManager60.Support.Common.CurrentPath("EVRENOEnum.ark"), strHostName, strReportID)
                    If intNumOfErrorADEnumOUR = 0 Then
                        intNumOfErrorADEnumOUR = GetADEnumErrorCountForestReport("tblError", EVRENOManager60.Support.Common.CurrentPath("EVRENOEnum.ark"), strReportID)
                    End If
                    ' Collection errors are counted in the report's own database, matched by host,
                    ' domain and report id.
                    intNumofCollectionError = GetReportCollectionErrorRecordCount("tblError", EVRENOManager60.Support.Common.CurrentPath(ReportCollectionErrordbname), strHostName, strDomainName, strReportID)
                    'Save the TabType before the switching
                    strTabType = objFrm.SelectedTab

                    ' This centres the label in the band above the tab page's display area; for
                    ' example, DisplayRectangle.Y 40 and label height 20 give Top 10.
                    objFrm.lblDescription.Top = CInt((objFrm.tabReportTabs1.DisplayRectangle.Y - objFrm.lblDescription.Height) / 2)
                    objFrm.lblDescription.Text = "Generating report..."
                    objFrm.FraDescription.BringToFront()
                    objFrm.FraDescription.Refresh()

                    If blnSuccess Then
                        'Note: ReportCollection error information is not updated if user cancels the collection operation.
                        UpdateReportInfoObject(strHostName, strDomainName, strReportID, EVRENOManager60.Support.Common.CurrentPath(ReportCollectionErrordbname), strCollectionError, intNumOfErrorADEnumOUR, intNumofCollectionError, strHostName & "-\forest\-" & strTabType, enumReportType, Nothing)

                        ' The error dialog appears only when either count is non-zero and a
                        ' report-info object exists under the same key that was just updated.
                        If intNumOfErrorADEnumOUR <> 0 Or intNumofCollectionError <> 0 Then
                            If gobjReportInfoMGR.GetReportInfoObject(strHostName & "-\forest\-" & strTabType, objReportInfo) Then
                                ShowErrorDialog(objReportInfo)
                            End If
                        End If
                    End If
                    ' The query is fetched whether or not collection succeeded.
                    strQuery = objForestReport.Query(strReportID, enumReportType, strProgIDClassName)

                    'Set the Grid Properties
                    SetGridPropertiesForTabType(enumReportType, objFrm.grdReportData)

                    ' For a customized view, the Tag becomes "C" and the select list is replaced
                    ' by the saved fields, keeping the text from "From" onward. For example,
                    ' "SELECT a, b From t ORDER BY a" with fields "[x],[y]" becomes "Select
                    ' [x],[y] From t ORDER BY a". If no saved fields are returned, the query is
                    ' kept as it was.
                    If ISCustomized(strReportID, enumReportType) Then
                        objFrm.Tag = "C"
                        strFullQueryFromSELECT = Mid(strQuery, InStr(strQuery, "From"))
                        If GetCustomViewSelectedFields(strReportID, enumReportType, strSelectedFields) Then
                            strQuery = "Select " & strSelectedFields & Space(1) & strFullQueryFromSELECT
                        End If
                    Else
                        objFrm.Tag = String.Empty
                    End If
                    'Check whether Order By clause is in the Query
                    If InStr(1, strQuery, "ORDER BY", vbTextCompare) > 0 Then
                        ' The sort mode is stored in a Short and cast back to
                        ' DataGridViewColumnSortMode for FillDGridEx.
                        intSortColumn = DataGridViewColumnSortMode.NotSortable
                    Else
                        intSortColumn = DataGridViewColumnSortMode.Automatic
                    End If

                    ' The grid is filled from the report database under the application path; the
                    ' same path becomes ReportDBName below.
                    FillDGridEx(objFrm.grdReportData, strQuery, EVRENOManager60.Support.Common.CurrentPath(ReportCollectionErrordbname), strTabType, CType(intSortColumn, DataGridViewColumnSortMode), False)
                    objFrm.ReportDBName = EVRENOManager60.Support.Common.CurrentPath(ReportCollectionErrordbname)
                    objFrm.ReportTableName = varTableNames(0)
                    objFrm.ReportSQLQuery = strQuery

                    'Set ReportViewerSQLQuery Property for Printing
                    objFrm.ReportViewerSQLQuery = strQuery
                End If

            End If
            objFrm.InvalidateMDIToolBar(False)
            ' The customized state follows the Tag set by the customization check above.
            objFrm.SetCustomized(objFrm.Tag.Contains("C"))
            objFrm.InvalidateToolBar(False)
            objFrm.SetDataAvailable()

            objConnection = Nothing
            objForestReport = Nothing
            fdoADEnumSource = Nothing
            Cursor.Current = Cursors.Default
        End Sub

        ' IsComputerAGlobalCatalogServer
        ' Returns True/False indicating whether or not the
        ' specified computer is a Global Catalog Server
        Public Function IsComputerAGlobalCatalogServer(strHostName As String, strUserName As String, strPassword As String, ByRef varErrorInfo As Object) As Boolean
            On Error GoTo IsComputerAGlobalCatalogServerErr

            Dim objRootDSE As Object, objDSO As Object
            Dim lngErrNumber As Integer, strErrDescription As String
            Dim strADsPath As String, blnSuccess As Boolean

            blnSuccess = False

            strADsPath = "GC://" & strHostName & "/" & "RootDSE"
            IsComputerAGlobalCatalogServer = False

            ' With no user name, the path is bound under the current credentials; otherwise the
            ' GC: provider's OpenDSObject is used with the given user and password and flag 1,
            ' which ADSI defines as secure authentication.
            If String.IsNullOrEmpty(strUserName) Then
                objRootDSE = GetObject(strADsPath)
                blnSuccess = True
            Else
                objDSO = GetObject("GC:")
                objRootDSE = objDSO.OpenDSObject(strADsPath, strUserName, strPassword, 1)
                blnSuccess = True
            End If

' The success path and the error path both end here, so the objects are released either way.
IsComputerAGlobalCatalogServerExit:
            'Release object
            objDSO = Nothing
            objRootDSE = Nothing

            'Set return value
            IsComputerAGlobalCatalogServer = blnSuccess

            Exit Function

IsComputerAGlobalCatalogServerErr:
            ' The error number and description are captured at once, before WriteToLog runs.
            lngErrNumber = Err.Number
            strErrDescription = Err.Description

            'Actual Error return
            varErrorInfo = New Object(1) {}
            varErrorInfo(0) = lngErrNumber 'for Error Number
            varErrorInfo(1) = strErrDescription 'actual error Description
            blnSuccess = False
            WriteToLog(lngErrNumber, strErrDescription, "mFunctions", "IsComputerAGlobalCatalogServer", strADsPath)
            Resume IsComputerAGlobalCatalogServerExit
        End Function

        'Purpose:Indicates whether the report name is the reserved one
        Public Function IsReservedReportName(ByVal strReportName As String) As Boolean
            On Error GoTo IsReservedReportNameErr
            ' An empty or null name leaves the function at its default False; both sides of the
            ' comparison are lower-cased, so the match ignores case.
            If Not String.IsNullOrEmpty(strReportName) Then
                Select Case LCase(strReportName)
                    ' The thirteen reserved names match exactly once case is ignored: "USER"
                    ' returns True and "Users" returns False.
                    Case LCase("Domain"), LCase("OrganizationalUnit"), LCase("ComputerAccount"), LCase("Site"), LCase("User"), LCase("Group"), LCase("Contact"), LCase("RSoPReport"), LCase("GroupPolicyObject"), LCase("WMIFilter"), LCase("PasswordSettingsObject"), LCase("StarterGPO"), LCase("ForeignSecurityPrincipal")
                        IsReservedReportName = True
                    Case Else
                        IsReservedReportName = False
                End Select
            End If
IsReservedReportNameExit:
            Exit Function

IsReservedReportNameErr:
            WriteToLog(Err.Number, Err.Description, "mFunctions", "IsReservedReportName", "")
            ' Any error is logged and the name is reported as not reserved.
            IsReservedReportName = False
            Resume IsReservedReportNameExit
        End Function

        ' IsWindowsReservedReportName
        ' Purpose: Indicates whether the report name matches a windows reserved name
        '          that cannot be used as a filename.
        ' Local variables:
        '           arrIllegalNames         Collection containing illegal names
        Public Function IsWindowsReservedReportName(ByVal strReportName As String) As Boolean
            On Error GoTo IsWindowsReservedReportNameErr

            ' The match is against the whole name only, so "COM1" returns True but "con.txt"
            ' returns False; a null or empty name returns False.
            Dim arrIllegalNames As New List(Of String)
            ' The array has 23 entries, from index 0 to 22.
            arrIllegalNames.AddRange(New String(22) {"con", "lpt0", "lpt1", "lpt2", "lpt3", "lpt4", "lpt5", "lpt6", "lpt7", "lpt8", "lpt9", "prn", "aux", "nul", "com1", "com2", "com3", "com4", "com5", "com6", "com7", "com8", "com9"})
            If Not String.IsNullOrEmpty(strReportName) Then
                ' The name is lower-cased before the exact match, so any casing of these
                ' names returns True.
                If arrIllegalNames.Contains(LCase(strReportName)) Then
                    IsWindowsReservedReportName = True
                Else
                    IsWindowsReservedReportName = False
                End If
            End If

IsWindowsReservedReportNameExit:
            Exit Function

IsWindowsReservedReportNameErr:
            WriteToLog(Err.Number, Err.Description, "mFunctions", "IsWindowsReservedReportName", "")
            IsWindowsReservedReportName = False
            Resume IsWindowsReservedReportNameExit
        End Function

        ''' <summary>
        ''' The result starts as Cancel, so the caller gets Cancel when Initialize fails or any
        ''' error occurs. The dialog's output is returned through varReportCriteriaInfo by
        ''' reference.
        ''' </summary>
        Public Function ShowFilterCriteriaDialog(ByVal creationDisposition As ReportConstants.RfcDisposition, _
                                           ByVal strFilterCriteriaName As String, ByVal strReportDisplayName As String, _
                                           ByVal varFieldList As Object, _
                                           ByVal varFieldDataTypeList As Object, ByVal varReportFilterCriteria As Object, _
                                           ByRef varReportCriteriaInfo As Object) As ReportConstants.RfcDialogResult

            On Error GoTo ShowFilterCriteriaDialogErr
            Dim objRptFilterCriteria As Object

            ShowFilterCriteriaDialog = ReportConstants.RfcDialogResult.rfcDialogResultCancel
            objRptFilterCriteria = New EvreVik.RptFilterCriteria

            ' Initialize receives the application path and the error-log path; the dialog opens
            ' only when it returns True.
            If objRptFilterCriteria.Initialize(EVRENOManager60.Support.Common.CurrentPath(""), EVRENOManager60.Support.Common.CurrentPath("EVRENOErrorLog.Log")) Then
                ShowFilterCriteriaDialog = objRptFilterCriteria.InvokeDialog(creationDisposition, strFilterCriteriaName, strReportDisplayName, varFieldList, varFieldDataTypeList, varReportFilterCriteria, varReportCriteriaInfo)
            End If

ShowFilterCriteriaDialogExit:
            objRptFilterCriteria = Nothing

            Exit Function

ShowFilterCriteriaDialogErr:
            WriteToLog(Err.Number, Err.Description, "mFunctions", "ShowFilterCriteriaDialog", "")
            Resume ShowFilterCriteriaDialogExit
        End Function

        ''' <summary>
        ''' The type list is rebuilt with the same upper bound as the name list. Each name is
        ''' wrapped in brackets ("whenCreated" becomes "[whenCreated]") and then checked in order:
        ''' date, numeric, equals/not-equals list, then attribute syntax. The first match decides
        ''' the type. It returns True after the loop, and False if the name list is Nothing or an
        ''' error occurs.
        ''' </summary>
        Public Function PrepareFieldDataTypeList(ByRef varFieldNameList As Object, ByRef varFieldDataTypeList As Object, Optional ByVal varDynamicAttributeSyntaxList As Object = Nothing) As Boolean
            On Error GoTo PrepareFieldDataTypeListErr
            Dim intIndex As Short
            Dim strField As String

            If Not IsNothing(varFieldNameList) Then
                ' varFieldDataTypeList is ByRef, so the caller's variable is replaced by the
                ' resized array.
                ReDim varFieldDataTypeList(UBound(varFieldNameList, 1))
                For intIndex = 0 To UBound(varFieldNameList, 1)
                    strField = "[" & (varFieldNameList(intIndex)) & "]"
                    If IsDateField(strField) Then
                        varFieldDataTypeList(intIndex) = EVRENOManager60.Support.Common.ReportFieldTypeEnum.FieldTypeDate
                    ElseIf IsNumericField(strField) Then
                        varFieldDataTypeList(intIndex) = EVRENOManager60.Support.Common.ReportFieldTypeEnum.FieldTypeNumeric
                    ElseIf IsEqualsORNotEqualField(strField) Then
                        'If it has ctxEquals or ctxNotequals in reportField, set the data type of these field as List box

                        varFieldDataTypeList(intIndex) = EVRENOManager60.Support.Common.ReportFieldTypeEnum.FieldTypeEqualsOrNotEqualsType
                    Else
                        ' The syntax list is read at the same index as the name list, so the two
                        ' lists must be aligned entry by entry.
                        SetFieldDataTypeFromSyntax(varDynamicAttributeSyntaxList, intIndex, varFieldDataTypeList)
                    End If
                Next
                PrepareFieldDataTypeList = True
            End If

PrepareFieldDataTypeListExit:
            Exit Function
PrepareFieldDataTypeListErr:
            WriteToLog(Err.Number, Err.Description, "mFunctions", "PrepareFieldDataTypeList", "")
            PrepareFieldDataTypeList = False
            Resume PrepareFieldDataTypeListExit
        End Function
        ''' <summary>
        ''' This sets the type of one entry. A missing list or a Nothing entry yields text, and so
        ''' does an ArgumentOutOfRangeException during lookup. Other exceptions reach
        ''' PrepareFieldDataTypeList's handler, which logs them and returns False.
        ''' </summary>
        Private Sub SetFieldDataTypeFromSyntax(ByVal arrDynamicAttributeSyntaxList As Object, ByVal intIndex As Integer, ByRef varFieldDataTypeList As Object)
            Dim intDynamicAttributeSyntaxList As Integer
            Try
                ' A field with no syntax (no list given, or this entry Nothing) is text: the date,
                ' numeric and list checks have ruled the other types out.
                If arrDynamicAttributeSyntaxList Is Nothing OrElse arrDynamicAttributeSyntaxList(intIndex) Is Nothing Then
                    ' A flag value of 1 means no syntax is available for this entry; 0 means the
                    ' syntax entry is used.
                    intDynamicAttributeSyntaxList = 1
                Else
                    intDynamicAttributeSyntaxList = 0
                End If

                If intDynamicAttributeSyntaxList <> 0 Then
                    varFieldDataTypeList(intIndex) = EVRENOManager60.Support.Common.ReportFieldTypeEnum.FieldTypeText
                Else
                    ' The syntax entry is passed to GetDataBaseFieldType with False as its second
                    ' argument, and the result is stored as this field's type.
                    varFieldDataTypeList(intIndex) = EVRENOManager60.Support.AttributeInfo.GetDataBaseFieldType(arrDynamicAttributeSyntaxList(intIndex), False)
                End If
            Catch ex As System.ArgumentOutOfRangeException
                varFieldDataTypeList(intIndex) = EVRENOManager60.Support.Common.ReportFieldTypeEnum.FieldTypeText
            End Try
        End Sub

    End Module
End Namespace
