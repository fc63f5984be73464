' Fills a form's report grid with built-in object data and records where the data came from. It
' first makes sure the enumeration database file exists. It then resolves the selected connection,
' prompting for credentials if a connection test fails, and configures a report object from that
' connection's host, domain and credentials. Next, a probe query that can return no rows checks
' whether the existing report file still answers the report query; if it does not, a fresh
' collection is forced. After collection, error counts from both databases are recorded and shown,
' and the grid query is rebuilt from the custom field selection when the report is customized. The
' grid, form properties and toolbars are then updated, and nothing runs while the shared
' gblnProcessing flag is set.
Namespace Reporting
Partial Module ReportFunctions

#Region "Constants"

   ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
   'Report Viewer Query
   '   BRUserReportItem18
   '   BRGroupReportItem8
   '   BRGroupReportItem6
   '   BRGroupReportItem5
   '   BRorganizationalUnitReportItem6
   '   BRorganizationalUnitReportItem5
   ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
#End Region

#Region "Public Methods"
   '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
   ' Procedure : PrepareBuiltinObjectReport
   ' Purpose   : Populates the Grid with Built-in Object data
   '
   ' Input Variables:
   ' ~~~~~~~~~~~~~~~~
   '   strReportID          : Report ID
   '       strProgIDClassName   : Report ProgID
   '       objFrm               : Form to be accessed
   ' blnRefreshData      : The  report to be refresed
   ' blnShowWarningMessages : TRUE - display warning messages
   '                          FALSE - do not display warning messages
   '          objBRReportItemObject: Object for BR class
   '
   ' Output Variables:
   ' ~~~~~~~~~~~~~~~~~
   ' NONE
   '
   ' Notes:
   ' ~~~~~~
   ' NONE
   '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
   Public Sub PrepareBuiltinObjectReport(ByRef strReportID As String, ByRef strProgIDClassName As String, ByRef objFrm As BuiltinReportForm, ByVal blnRefreshData As Boolean, _
                                         ByVal blnShowWarningMessages As Boolean, ByVal objBRReportItemObject As Object)
      ' Any failing call continues at the next statement, so later steps still run after an error,
      ' and Err.Number is what the log calls below record.
      On Error Resume Next


      Dim strError() As String = Nothing
      Dim strReportADFile As String = ""
      Dim objADEnumConObj As ReportPropertyStore
      Dim blnCollectFileStatus As Boolean
      Dim blnSuccess As Boolean
      Dim intWherePosition As Integer
      Dim lngADErrorCount As Integer
      Dim lngCollectionErrorCount As Integer
      Dim objBuiltinReportObject As EVRENOManager60.BuiltinReport
      Dim objReportInfoObject As ReportInfo
      Dim objADObjectInfo As Object
      Dim objADEnumConnectionObject As Object
      Dim objRS As Object
      Dim strCollectiveReportID As String
      Dim strComputerName As String
      Dim strQuery As String
      Dim strTableName As [String]
      Dim strGridQuery As String
      Dim strTmpString As String
      Dim strSelectedTab As String
      Dim iReportType As Short
      Dim intReturn As Integer
      Dim strDomainName As String
      Dim strConnectionObjectID As String
      Dim strtmpSQL As String
      Dim strUserName As String
      Dim strDNSDomainName As String

      objADEnumConObj = Nothing
      strCollectiveReportID = ""
      objReportInfoObject = Nothing
      objADEnumConnectionObject = Nothing
      objRS = Nothing

      ' Returning here leaves the grid, the form's report properties and the cursor exactly as
      ' they were.
      If gblnProcessing = True Then
         'Prevent the form updates when the process is in progress
         Exit Sub
      End If

      ' The grid and the stored database, table and query values are cleared first, so a run that
      ' stops early shows no data from a previous report.
      objFrm.grdReportData.DataSource = Nothing
      objFrm.grdReportData.RowCount = 0
      iReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectReport

      'FIXEDIT-30: Emphasize the errors in Enumeration
      objFrm.ReportDBName = vbNullString
      objFrm.ReportTableName = vbNullString
      objFrm.ReportSQLQuery = vbNullString
      '--End

      objFrm.grdReportData.[Refresh]()

      ' Change the cursor shape to Hour Glass
      System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

      objFrm.lblDescription.Text = vbNullString
      ' The description frame is raised and repainted at once, because the work below blocks the
      ' UI thread before the next normal paint.
      objFrm.FraDescription.BringToFront()
      objFrm.FraDescription.Refresh()

      ' CheckDB("ADEnum") runs only when EVRENOEnum.ark is not found. The hidden, system and
      ' read-only attributes make Dir match the file whatever its flags. The error count later
      ' reads tblError from this file.
      If Len(Dir(EVRENOManager60.Support.Common.CurrentPath("EVRENOEnum.ark"), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then

         ' A temporary object is created only to run CheckDB for the enumeration database, and it
         ' is released straight after.
         objADObjectInfo = New EVRENOManager60.ADObjectInfoBase()
         objADObjectInfo.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
         objADObjectInfo.AppInstallFolderPath = EVRENOManager60.Support.Common.CurrentPath("")
         objADObjectInfo.CheckDB("ADEnum")
         objADObjectInfo = Nothing
      End If
      strDomainName = objFrm.GetSelectedDomainName
      strConnectionObjectID = objFrm.CurrentConnectionObjectID
      ' Both the selected domain and the connection ID must be non-empty; otherwise only a log
      ' entry is written, and the toolbar and cursor steps at the end still run.
      If Not String.IsNullOrEmpty(strDomainName) And Not String.IsNullOrEmpty(strConnectionObjectID) Then
         'get the connect object and check whether blnLoginCanceled is true
         If gobjConnectionMGR.GetConnectionObject(strConnectionObjectID, objADEnumConObj) Then

            ' A test and a possible credential prompt happen only while the connection reports
            ' itself as not connected; an already connected object goes straight on to building
            ' the report.
            If objADEnumConObj.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectionStatus) = ConnectionManager.ConnectionStatus.ConMGRConnectionStatusNotConnected Then
               blnSuccess = TestConnection(objADEnumConObj)

               If Not blnSuccess Then
                  ' The cancel flag is reset before the dialog opens, so the check below reflects
                  ' only this prompt.
                  objADEnumConObj.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled, False)
                  ConnectAsForm.gUserContextInfoEx = objADEnumConObj
                  ConnectAsForm.ShowDialog()
                  ConnectAsForm = Nothing
                  objFrm.Refresh()
                  ' On cancel, the toolbars are reset to the non-customized state, the cursor is
                  ' restored, and the method returns without collecting.
                  If objADEnumConObj.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled) = True Then
                     ' set the notation for toolbar reset
                     objFrm.InvalidateMDIToolBar(False)
                     objFrm.SetCustomized(False)
                     objFrm.InvalidateToolBar(False)
                     objFrm.lblDescription.Text = "The operation was canceled by the user."
                     System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                     Exit Sub
                  End If

                  blnSuccess = True
               End If
            End If
            objBuiltinReportObject = New EVRENOManager60.BuiltinReport
            objBuiltinReportObject.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
            objBuiltinReportObject.AppInstallFolderPath = EVRENOManager60.Support.Common.CurrentPath("")
            ' The domain controller name serves as both HostName and TargetHostName, and it also
            ' keys the report file name, the error counts and the report info entry below.
            strComputerName = objADEnumConObj.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName)
            objBuiltinReportObject.HostName = strComputerName
            objBuiltinReportObject.DomainName = objADEnumConObj.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName)
            objBuiltinReportObject.BuiltinReportItemObject = objBRReportItemObject
            objBuiltinReportObject.TargetHostName = strComputerName
            ' This fills strReportADFile with the report database file name for this host, report
            ' type and ProgID; the later file checks, Collect and FillDGridEx all use it.
            GetReportDatabaseName(strComputerName, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectReport, strProgIDClassName, String.Empty, strReportADFile)
            'Get the proper "objBuiltinReport.DNSDomainName" property
            strDNSDomainName = CType(objADEnumConObj.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName), String)
            If String.IsNullOrEmpty(strDNSDomainName) Then 'DNS name remains NULL if Domain is not discoverable from the current machine and Advanced Connect is used with server name containing IP address or the server name having more than 15 characters.
               ' A DNS name found here is written back to the connection object and the form, so
               ' later calls can read it from the connection.
               strDNSDomainName = GetDNSNameEx(objADEnumConObj, False)
               If Not String.IsNullOrEmpty(strDNSDomainName) Then
                  objFrm.SetDNSNameforSelectedDomain = strDNSDomainName
                  objADEnumConObj.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName, strDNSDomainName)
               End If
            End If
            ' The form is always given the current value, even when no DNS name could be found and
            ' it is empty.
            objFrm.SetDNSNameforSelectedDomain = strDNSDomainName
            ' Current-user connections send empty credentials, and any other option sends the
            ' stored user name and password.
            If objADEnumConObj.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption) = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser Then
               objBuiltinReportObject.ConnectAsUser = vbNullString
               objBuiltinReportObject.ConnectAsPassword = vbNullString
            Else
               strUserName = objADEnumConObj.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName)
               strUserName = Mid(strUserName, InStr(strUserName, "\") + 1)
               objBuiltinReportObject.ConnectAsUser = strUserName
               objBuiltinReportObject.ConnectAsPassword = objADEnumConObj.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword)
            End If
            ' The form's window handle is passed as the sixth argument of Collect only when
            ' warnings are wanted; otherwise zero is passed.
            If blnShowWarningMessages Then
               intReturn = objFrm.Handle.ToInt32
            Else
               intReturn = 0
            End If

            'Check the File exist
            If Len(Dir(EVRENOManager60.Support.Common.CurrentPath(strReportADFile), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) > 0 Then ' The file is a report file.

               ' The probe runs only when the report file exists and no refresh was requested; its
               ' job is to decide whether a refresh is needed anyway.
               If Not blnRefreshData Then

                  ' Where condition is added to avoid warning message when refreshing the objects in BR
                  strQuery = objBuiltinReportObject.Query(strReportID, strProgIDClassName, EVRENOManager60.Support.Common.CurrentPath("ARKADBRRpt.ark"))
                  ' The text compare is case-insensitive, so "SELECT * FROM [t]" becomes "SELECT *
                  ' FROM [t] WHERE 1=2", and "... Where x=1" becomes "... Where x=1 AND 1=2".
                  ' Either way the query can return no rows and only tests that it runs.
                  intWherePosition = InStr(1, strQuery, "where", CompareMethod.Text)
                  If intWherePosition = 0 Then
                     strQuery = strQuery & " WHERE 1=2"
                  Else
                     strQuery = strQuery & " AND 1=2"
                  End If

                  ' Connect Adenum and execute the sum query
                  If OpenConnection(objADEnumConnectionObject, EVRENOManager60.Support.Common.CurrentPath(strReportADFile)) Then
                     ' If the stored file cannot run the report query, blnRefreshData is set so
                     ' that Collect rebuilds the data.
                     If Not OpenRecordSet(objRS, strQuery, objADEnumConnectionObject, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, False) Then blnRefreshData = True
                     Call CloseRecordset(objRS, True)
                     Call CloseConnection(objADEnumConnectionObject)
                  End If
               End If
            End If

            ' Only a True result from Collect leads to the report info being inserted or updated
            ' below; the grid is filled from the report file either way.
            blnCollectFileStatus = objBuiltinReportObject.Collect(strCollectiveReportID, strProgIDClassName, objBRReportItemObject.PrimaryReportID(0), EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectReport, strReportADFile, intReturn, blnRefreshData, False)

            strTableName = objBRReportItemObject.PrimaryReportTableName(0)

            'Center the label
            objFrm.lblDescription.Top = CInt((objFrm.tabReportTabs1.ClientRectangle.Height - objFrm.lblDescription.Height) / 2)

            'Disply the status information while generating the report.
            objFrm.lblDescription.Text = "Generating report..."
            objFrm.FraDescription.BringToFront()
            objFrm.FraDescription.Refresh()

            ' The bracketed table name is used both for aliasing custom fields and for the form's
            ' ReportTableName.
            strTableName = "[" & objBRReportItemObject.PrimaryReportTableName(0) & "]"

            ' 4th parameter is added for error collection changes
            strError = New String() {objBRReportItemObject.PrimaryReportID(0).ToString}

            If strError IsNot Nothing Then
               ' Errors are counted from tblError in two places, the enumeration database and the
               ' report file, filtered by computer, report ID and the primary report ID array.
               lngADErrorCount = GetADEnumErrorRecordCountEx("tblError", EVRENOManager60.Support.Common.CurrentPath("EVRENOEnum.ark"), strComputerName, strReportID, strError)
               lngCollectionErrorCount = GetReportCollectionErrorRecordCountEx("tblError", EVRENOManager60.Support.Common.CurrentPath(strReportADFile), strComputerName, strDomainName, strReportID, strError)
            End If

            strSelectedTab = objFrm.SelectedTab

            If blnCollectFileStatus Then
               ' Inserts (or) updates the report info if the report file is created successfully.
               UpdateReportInfoObject(strComputerName, strDomainName, strReportID, EVRENOManager60.Support.Common.CurrentPath(strReportADFile), strCollectiveReportID, lngADErrorCount, lngCollectionErrorCount, strComputerName & "-" & "\builtin\" & "-" & objBRReportItemObject.ReportID, iReportType, strError)

               'Get the report info object
               If ((lngADErrorCount <> 0) Or (lngCollectionErrorCount <> 0)) Then
                  If gobjReportInfoMGR.GetReportInfoObject((strComputerName & "-" & "\builtin\" & "-" & objBRReportItemObject.ReportID), objReportInfoObject) Then
                     ' When the stored entry has no primary report ID, it is given the array used
                     ' for the counts before the dialog reads it.
                     If (objReportInfoObject.PrimaryReportID Is Nothing) Then
                        objReportInfoObject.PrimaryReportID = strError
                     End If
                     Call ShowErrorDialog(objReportInfoObject)
                  End If
               End If
            End If

            ' The grid query is fetched again, so it does not carry the "1=2" condition added to
            ' the probe.
            strGridQuery = objBuiltinReportObject.Query(strReportID, strProgIDClassName, EVRENOManager60.Support.Common.CurrentPath("ARKADBRRpt.ark"))
            SetGridPropertiesForTabType(iReportType, objFrm.grdReportData)

            If ISCustomized(objBRReportItemObject.ReportID, iReportType) Then
               ' Tag "C" marks a customized view and is read at the end to set the customized
               ' state on the form.
               objFrm.Tag = "C"
               ' Keeps the text from the first "from" onward and cuts it from the query. It is
               ' appended again after the field list.
               strTmpString = strGridQuery.Substring(strGridQuery.IndexOf("from", StringComparison.OrdinalIgnoreCase))
               strGridQuery = strGridQuery.Substring(0, strGridQuery.Length - strTmpString.Length)
               ' These six report IDs, listed in the Constants region, get their custom fields
               ' prefixed with the bracketed table name; other reports use the saved field text as
               ' it is.
               If objBRReportItemObject.ReportID = "BRUserReportItem18" Or _
                  objBRReportItemObject.ReportID = "BRGroupReportItem8" Or _
                  objBRReportItemObject.ReportID = "BRGroupReportItem6" Or _
                  objBRReportItemObject.ReportID = "BRGroupReportItem5" Or _
                  objBRReportItemObject.ReportID = "BRorganizationalUnitReportItem6" Or _
                  objBRReportItemObject.ReportID = "BRorganizationalUnitReportItem5" Then
                  If GetCustomViewSelectedFields(objBRReportItemObject.ReportID, iReportType, strtmpSQL) Then
                     strGridQuery = "Select " & StartupHelpers.GetFieldsWithTableAliasName(strtmpSQL, strTableName)
                  End If
               Else
                  If GetCustomViewSelectedFields(objBRReportItemObject.ReportID, iReportType, strtmpSQL) Then
                     strGridQuery = "Select " & strtmpSQL
                  End If
               End If

               If Len(Trim(strTmpString)) Then
                  ' The tail is appended again only when it starts with "from", which rebuilds the
                  ' full query with the custom field list in front.
                  If strTmpString.Trim.Substring(0, 4).ToLower = "from" Then
                     strGridQuery = strGridQuery & Space(1) & strTmpString
                  End If
               End If
            Else
               objFrm.Tag = String.Empty
            End If

            ' The grid is filled by running strGridQuery against the report database file, with
            ' automatic column sorting.
            FillDGridEx(objFrm.grdReportData, strGridQuery, EVRENOManager60.Support.Common.CurrentPath(strReportADFile), strSelectedTab, DataGridViewColumnSortMode.Automatic, False)

            ' These values let the form's other features reuse the same database, table and query
            ' as the grid.
            objFrm.ReportDBName = EVRENOManager60.Support.Common.CurrentPath(strReportADFile)
            objFrm.ReportTableName = strTableName
            objFrm.ReportSQLQuery = strGridQuery
            objFrm.ReportViewerSQLQuery = strGridQuery

         Else
            StartupHelpers.WriteToLog(Err.Number, "GetConnectionObject returned nothing", "mFunctions", "PrepareBuiltinObjectReport", "")
         End If

      Else
         StartupHelpers.WriteToLog(Err.Number, "DomainName and/or connectionID is empty ", "mFunctions", "PrepareBuiltinObjectReport", "")
      End If

      objFrm.InvalidateMDIToolBar(False)
      ' The customized state follows the Tag set above; a cleared Tag shows the default view.
      objFrm.SetCustomized(objFrm.Tag.Contains("C"))
      objFrm.InvalidateToolBar(False)
      objFrm.SetDataAvailable()
      'FIXEDIT-30: Emphasize the errors in Enumeration
      objADEnumConObj = Nothing
      ' The objects are released and the wait cursor is restored at this shared exit point, which
      ' every path except an early return reaches.
      objBuiltinReportObject = Nothing
      objADObjectInfo = Nothing
      System.Windows.Forms.Cursor.Current = Cursors.Default

   End Sub


#End Region

End Module
End Namespace
