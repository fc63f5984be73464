' Builds the AD summary report into a form's grid, and reads and writes the XML settings files for
' the SMTP server, the connection managers and the audit log reports. PrepareADSummaryReport takes
' the form's selected domain and connection ID and gets a connection context from the global
' connection manager. If that connection is down, it retests it or asks the user for new
' credentials. It then sets up an ADSummaryReport from the context, runs its collection into a
' report database, and records the error count under a controller-and-tab key. Finally it fills
' the grid from the report's query. The XML readers load files through ReadXmlFileSafely, fall
' back to a default settings path when given an empty path, and log failures through
' StartupHelpers.WriteToLog rather than rethrowing them.
Option Explicit On

Imports EVRENO
Imports EVRENOManager60
Imports EVRENOManager60.Support.Common
Imports System.DirectoryServices
Imports System.IO
Imports System.Text
Imports System.Xml

Namespace Reporting

   Partial Module ReportFunctions

      ''****************************************************************************
      ''Procedure Name	: PrepareADSummaryReport
      ''Description	: Generates the AD Summary report
      ''****************************************************************************
      Public Sub PrepareADSummaryReport(ByRef strReportID As String, ByRef strProgIDClassName As String, ByRef objFrm As frmADSummary, ByVal blnRefreshData As Boolean, ByVal blnShowWarningMessages As Boolean)
         ' Any failing statement from here on jumps to the handler at the end, which logs the error
         ' and leaves the grid unfilled.
         On Error GoTo ErrHandler

         Dim strADDomainName As String
         Dim strDNSName As String
         Dim objADSummaryReport As ADSummaryReport
         Dim strKeyName As String
         Dim objUserCtx As ReportPropertyStore = Nothing
         Dim strTableName() As String
         Dim lngHwnd As Integer
         Dim blnReturnValue As Boolean
         Dim blnCollectResult As Boolean
         Dim strErrorText As String = ""
         Dim lngErrRecord As Integer
         Dim strSQLQuery As String
         Dim ScopeID As String
         Dim intReturnType As Short
         Dim strSQLDBName As String = ""
         Dim strControllerName As String
         Dim intSortMode As Short
         Dim strConnectAsUserName As String
         Dim objReportInfo1 As ReportInfo = Nothing
         Dim strActiveTab As String = ""

         intReturnType = ReportTypeEnum.ReportTypeObjectBasedADSummary

         ' Returns at once while the global processing flag is set, before the grid is touched, so
         ' a report in progress keeps its data.
         If ReportConstants.gblnProcessing = True Then Exit Sub

         ' The grid is emptied before any check, so every exit below, including a missing tree
         ' selection or a cancelled login, leaves it blank.
         objFrm.grdReportData.DataSource = Nothing
         objFrm.grdReportData.RowCount = 0

         'check whether tree and node are really selected
         If (objFrm.ObjectTree.SelectedNode Is Nothing) Then

            ' Toolbars are refreshed with False on this early exit, just as they are at the normal
            ' end.
            objFrm.InvalidateMDIToolBar(False)
            objFrm.InvalidateToolBar(False)
            Exit Sub
         End If

         'set the cursor into waiting status 
         System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

         strADDomainName = objFrm.CurrentDomainName
         ScopeID = objFrm.CurrentConnectionObjectID
         ' Both the domain name and the connection ID must be non-empty; otherwise control falls
         ' through to the toolbar refresh at the end and no report is built.
         If (Not String.IsNullOrEmpty(strADDomainName)) _
                  And (Not String.IsNullOrEmpty(ScopeID)) Then

            ' GetConnectionObject fills objUserCtx by reference; when it returns False, nothing is
            ' collected and the method ends as above.
            If (ReportConstants.gobjConnectionMGR.GetConnectionObject(ScopeID, objUserCtx) = True) Then

               'check whether connection status is active
               If (objUserCtx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectionStatus) = ConnectionManager.ConnectionStatus.ConMGRConnectionStatusNotConnected) Then

                  ' Only a context whose status is not connected is retested; a failed test opens
                  ' the Connect As dialog on this same context so the user can supply new
                  ' credentials.
                  blnReturnValue = TestConnection(objUserCtx)
                  If (blnReturnValue = False) Then

                     'connection is failed then display the reason for failure
                     objUserCtx.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled, False) 'set it as false since without canceling the dialog test connection auto called 
                     My.Forms.ConnectAsForm.gUserContextInfoEx = objUserCtx
                     My.Forms.ConnectAsForm.ShowDialog()

                     'avoid the multiple active Connect As window
                     My.Forms.ConnectAsForm = Nothing

                     objFrm.Refresh()
                     'shows the tree node information if connection status is success
                     If (objUserCtx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled) = True) Then

                        objFrm.InvalidateMDIToolBar(False)
                        objFrm.InvalidateToolBar(False)

                        Cursor.Current = Cursors.Default
                        Exit Sub
                     End If

                     blnReturnValue = True
                  End If
               End If

               ' From here the report object is configured from the connection context: install
               ' path, controller, domain and, for connections other than the current user,
               ' explicit credentials.
               objADSummaryReport = New ADSummaryReport
               objADSummaryReport.AppPath = CurrentPath("")
               objADSummaryReport.AppInstallFolderPath = CurrentPath("")

               strControllerName = CStr(objUserCtx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName))
               objADSummaryReport.HostName = strControllerName

               objADSummaryReport.DomainName = CStr(objUserCtx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDomainName))

               ' Resolves strSQLDBName by reference for this controller and report type; passed
               ' through CurrentPath, it becomes the database path used for error counts, grid
               ' filling and the form's ReportDBName.
               GetReportDatabaseName(strControllerName, ReportTypeEnum.ReportTypeObjectBasedADSummary, strProgIDClassName, String.Empty, strSQLDBName)

               strDNSName = CStr(objUserCtx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName))

               ' The DNS name is looked up only when the context lacks one, and a found value is
               ' written back so later calls read it straight from the context.
               If String.IsNullOrEmpty(strDNSName) Then
                  'fetch and keep the DNS name
                  strDNSName = GetDNSNameEx(objUserCtx, False)
                  If Not String.IsNullOrEmpty(strDNSName) Then
                     objUserCtx.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDNSDomainName, strDNSName)
                  End If
               End If

               If objUserCtx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectOption) = ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser Then
                  objADSummaryReport.ConnectAsUser = Nothing
                  objADSummaryReport.ConnectAsPassword = Nothing
               Else
                  strConnectAsUserName = CStr(objUserCtx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName))
                  strConnectAsUserName = Mid(strConnectAsUserName, InStr(strConnectAsUserName, "\") + 1)

                  objADSummaryReport.ConnectAsUser = strConnectAsUserName
                  objADSummaryReport.ConnectAsPassword = CStr(objUserCtx.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyPassword))
               End If

               ' intReturnType is set once to the AD summary type at the top and never changed, so
               ' this check and the later type checks always pass.
               If intReturnType = ReportTypeEnum.ReportTypeObjectBasedADSummary Then

                  ' The form's window handle goes to Collect only when warnings are to be shown;
                  ' otherwise 0 is passed.
                  If blnShowWarningMessages Then
                     lngHwnd = objFrm.Handle.ToInt32
                  Else
                     lngHwnd = 0
                  End If

                  ' strErrorText comes back by reference and is stored with the report info below;
                  ' blnCollectResult decides whether that info is updated at all.
                  blnCollectResult = objADSummaryReport.Collect(strErrorText, strProgIDClassName, strReportID, strSQLDBName, lngHwnd, blnRefreshData, False)

               End If

               strTableName = objADSummaryReport.GetTableName(strProgIDClassName, strReportID)
               strKeyName = "tblError"
               ' Counts rows in the collection's error table (key "tblError") for this controller,
               ' domain and report in the report database.
               lngErrRecord = GetReportCollectionErrorRecordCount(strKeyName, CurrentPath(strSQLDBName), strControllerName, strADDomainName, strReportID)

               ' The active tab name forms part of the report info key, e.g. controller "DC1" and
               ' tab "Users" give "DC1-Users"; the update and the lookup below must build the same
               ' key.
               strActiveTab = objFrm.SelectedTab

               objFrm.ReportDescriptionLabel.Text = "Generating report..."
               objFrm.ReportDescriptionPanel.Visible = True
               objFrm.ReportDescriptionPanel.BringToFront()
               objFrm.ReportDescriptionPanel.Refresh()

               If blnCollectResult = True Then
                  UpdateReportInfoObject(strControllerName, strADDomainName, strReportID, CurrentPath(strSQLDBName), _
                                         strErrorText, 0, lngErrRecord, strControllerName & "-" & strActiveTab, intReturnType, Nothing)

                  If intReturnType = ReportTypeEnum.ReportTypeObjectBasedADSummary Then

                     ' The error dialog appears only when collection succeeded and at least one
                     ' error record exists for this report.
                     If lngErrRecord <> 0 Then
                        If ReportConstants.gobjReportInfoMGR.GetReportInfoObject(strControllerName & "-" & strActiveTab, objReportInfo1) = True Then
                           ShowErrorDialog(objReportInfo1)
                        End If
                     End If
                  End If

               End If

               strSQLQuery = objADSummaryReport.Query(strReportID)
               SetGridPropertiesForTabType(intReturnType, objFrm.grdReportData)

               If intReturnType = ReportTypeEnum.ReportTypeObjectBasedADSummary Then

                  ' A query that already sorts (a case-insensitive "ORDER BY" anywhere in it) gets
                  ' sort mode 0; one without gets mode 1.
                  If InStr(1, strSQLQuery, "ORDER BY", vbTextCompare) > 0 Then
                     intSortMode = 0
                  Else
                     intSortMode = 1
                  End If

                  FillDGridEx(objFrm.grdReportData, strSQLQuery, CurrentPath(strSQLDBName), strActiveTab, intSortMode, False)

                  ''Enable hierarchy expand for Organizational unit and Group membership summary reports
                  If objFrm.grdReportData.RowCount > 0 _
                      AndAlso (strReportID = "OUSummary" _
                      OrElse strReportID = "GroupMembersSummary") Then

                     ' Applies only to OU and group membership summaries with at least one row:
                     ' the third column is hidden when its header reads "Distinguished Name".
                     ' Indexing Columns(2) needs at least three columns; with fewer, the error
                     ' goes to ErrHandler.
                     If objFrm.grdReportData.Columns(2).HeaderText = "Distinguished Name" Then
                        objFrm.grdReportData.Columns(2).Visible = False
                     End If
                  End If

               End If

               ' The database path and the query that filled the grid are kept on the form once
               ' the grid is filled.
               objFrm.ReportDBName = CurrentPath(strSQLDBName)
               objFrm.ReportViewerSQLQuery = strSQLQuery
            End If
         End If

         objFrm.InvalidateMDIToolBar(False)
         objFrm.InvalidateToolBar(False)
         objUserCtx = Nothing
         objADSummaryReport = Nothing

         'set the cursor into default status 
         System.Windows.Forms.Cursor.Current = Cursors.Default
         Exit Sub
' Any runtime error above lands here: it is logged, the "Generating report..." panel is hidden and
' the cursor restored, but the toolbars are not refreshed.
ErrHandler:
         StartupHelpers.WriteToLog("mFunctions", "PrepareADSummaryReport", Err.Description, 0L, "", "")
         objFrm.ReportDescriptionPanel.Visible = False
         System.Windows.Forms.Cursor.Current = Cursors.Default
      End Sub

      ''****************************************************************************
      ''Procedure Name	: LoadDataFromGridToDataTable
      ''Description	: Fill grid data into a data table.
      ''****************************************************************************
      Public Function LoadDataFromGridToDataTable(ByVal objGrd As DataGridView, ByRef objDt As DataTable) As Boolean
         ' Copies what the grid shows into a fresh DataTable: one text-named column per visible
         ' grid column, and one row per grid row holding only its visible cells.
         Try
            Dim objDc As DataGridViewColumn
            Dim drNew As DataRow
            Dim objDr As DataGridViewRow
            Dim intArrSeIndex As Integer
            Dim intRowMoveIndex As Integer

            ' Whatever table the caller passed is discarded; a new empty DataTable is always built
            ' and handed back by reference.
            objDt = Nothing

            If objDt Is Nothing Then objDt = New DataTable

            ' Column names come from header text, so two visible columns with the same header make
            ' Columns.Add throw, which the Catch turns into a False result.
            For Each objDc In objGrd.Columns
               If objDc.Visible Then
                  objDt.Columns.Add(objDc.HeaderText)
               End If
            Next objDc

            For Each objDr In objGrd.Rows
               drNew = objDt.NewRow

               ' intArrSeIndex counts visible cells so each lands in the matching compacted
               ' column: with A visible, B hidden and C visible, cell 0 goes to column 0 and cell
               ' 2 to column 1.
               intArrSeIndex = 0
               For intRowMoveIndex = 0 To objDr.Cells.Count - 1
                  If objDr.Cells(intRowMoveIndex).Visible Then
                     drNew(intArrSeIndex) = objDr.Cells(intRowMoveIndex).Value
                     intArrSeIndex = intArrSeIndex + 1
                  End If
               Next

               objDt.Rows.Add(drNew)
               drNew = Nothing
            Next objDr

            ' True only after every row is copied; on an exception the error is logged, False is
            ' returned, and objDt may be partly filled.
            LoadDataFromGridToDataTable = True
         Catch Excep As Exception
            StartupHelpers.WriteToLog("mFunctions", "LoadDataFromGridToDataTable", Excep.Message, 0L, "", "")
            LoadDataFromGridToDataTable = False
         End Try
      End Function

      Public Function ShowReportViewerByDataTable(ByVal objDataTable As DataTable, ByVal iReportViewerShowType As ReportConstants.ExportOrViewAction, ByVal strReportName As String, ByVal strReportSource As String, Optional ByVal strReportDescription As String = "") As Boolean
         Dim bReturnValue As Boolean

         Return bReturnValue

      End Function

      Public Function SendEMailReport(ByVal ReportName As String, ByVal ServerName As String, ByVal ReportDataTable As DataTable, ByVal IsInteractiveMode As Boolean) As Boolean

         Dim blnReturnValue As Boolean

         Return blnReturnValue

      End Function

      'Gets the common name of the user account with the given login name
      Private Function GetCommonNameForAccount(ByVal loginName As String) As String
         Dim strResult1 As String = String.Empty
         Dim domainRoot As DirectoryEntry

         Dim blnResult As Boolean
         Dim strLong As String = String.Empty

         Dim strDefNamingContext1 As String = String.Empty
         Dim strFilterValue As String

         Try

            domainRoot = Nothing
            'get the Root DSE property for the default naming context context

            blnResult = OpenDirectoryEntryObject("LDAP://RootDSE", String.Empty, String.Empty, AuthenticationTypes.Secure, domainRoot)
            If blnResult = True Then
               strDefNamingContext1 = domainRoot.Properties("defaultNamingContext").Item(0).ToString

               ' get the default naming context
               If Not String.IsNullOrEmpty(strDefNamingContext1) Then
                  strLong = "LDAP://" & strDefNamingContext1
                  ' The RootDSE entry is closed and released before domainRoot is reused for the
                  ' domain root bind, so the Finally block disposes only the entry held last.
                  domainRoot.Close()

                  domainRoot = Nothing
               End If

               blnResult = OpenDirectoryEntryObject(strLong, String.Empty, String.Empty, AuthenticationTypes.Secure, domainRoot)
               If blnResult = True Then

                  Dim dsSearcher As DirectorySearcher = Nothing

                  strFilterValue = loginName
                  If strFilterValue IsNot Nothing Then
                     ' Escapes LDAP filter metacharacters in the login name; the backslash is
                     ' replaced first so backslashes added by later replacements are not escaped
                     ' again, e.g. "a(b)" becomes "a\28b\29".
                     strFilterValue = strFilterValue.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(vbNullChar, "\00")
                  End If

                  ''search for the specified user 
                  blnResult = OpenDirectorySearcher(domainRoot, SearchScope.Subtree, New String(1) {"cn", "sAMAccountName"}, "(&(ObjectCategory=person)(objectclass=user)(sAMAccountName=" & strFilterValue & "))", dsSearcher)
                  ' The search matches person user objects by sAMAccountName over the whole
                  ' subtree below the domain root and loads only cn and sAMAccountName.
                  If blnResult = True Then

                     Using oSearchResults As SearchResultCollection = dsSearcher.FindAll

                     ' Make sure that we found at least one match.
                     If (oSearchResults.Count > 0) Then
                        Dim oSearchResult As SearchResult
                        ' If several entries match, the loop keeps the cn of the last one; with no
                        ' match the result stays empty.
                        For Each oSearchResult In oSearchResults
                           strResult1 = oSearchResult.Properties("cn")(0).ToString
                        Next
                     End If
                     End Using
                  End If
                  ' The searcher is disposed here, while the Finally block disposes whichever
                  ' directory entry domainRoot holds.
                  If dsSearcher IsNot Nothing Then dsSearcher.Dispose()
               End If
            End If

         Catch Excep As Exception
            StartupHelpers.WriteToLog("mFunctions", "CurrentlyLoggedonUserName", Excep.Message, 0L, "", "")
            strResult1 = String.Empty
         Finally
            If domainRoot IsNot Nothing Then domainRoot.Dispose()
         End Try

         ' An empty string comes back both when nothing is found and after any logged failure.
         Return strResult1
      End Function

      Public Function ShowReportViewerInNonInteractiveMode(ByVal strReportName As String, ByVal StrServerName As String, ByVal objDataTable As DataTable, ByVal strTimeStampFolderPath As String, ByVal strExportFormat As String, ByVal blnIsEvalVersion As Boolean, ByVal blnExportOption As Boolean, ByVal blnPrintOption As Boolean, ByVal strPrinterName As String) As Boolean
         Dim bReturnValue As Boolean

         Return bReturnValue

      End Function

      'Reads an XML file into the data set without processing DTDs or external entities
      Private Sub ReadXmlFileSafely(ByVal objDataSet As DataSet, ByVal strFilePath As String)
         ' With DTD processing prohibited, a file containing a DOCTYPE makes ReadXml throw an
         ' XmlException, and with no resolver no external resource is fetched. Exceptions reach
         ' the caller, while the Using blocks still close the reader and the file.
         Dim objSettings As New XmlReaderSettings
         objSettings.DtdProcessing = DtdProcessing.Prohibit
         objSettings.XmlResolver = Nothing

         Using objStream As FileStream = File.OpenRead(strFilePath)
            Using objReader As XmlReader = XmlReader.Create(objStream, objSettings)
               objDataSet.ReadXml(objReader)
            End Using
         End Using
      End Sub

      'Function to get the SMTP Server settings from the server settings XML and return the values
      Public Function GetSMTPServerSettingsFromXML(ByVal XMLFilePath As String, ByRef SMTPServerName As String, ByRef FromAddress As String) As Boolean
         Dim objDs As New DataSet
         Dim objDt As New DataTable("tblSQLServerSettings")
         Dim dRow As DataRow = Nothing
         Dim blnReturnValue As Boolean = False

         Try
            ' An empty or null path falls back to ServerSettings.XML under the application
            ' settings path.
            If String.IsNullOrEmpty(XMLFilePath) Then _
               XMLFilePath = ApplicationSettingsPath("ServerSettings.XML")

            'Make the temp table to hold SMTP server information
            SetReportHeader("SMTP Server Settings", objDt)

            'Check the physical file exists or not
            If File.Exists(XMLFilePath) = True Then

               'If it exists then read the data
               ReadXmlFileSafely(objDs, XMLFilePath)

               ' Only the tblSMTPServerSettings table is read; if the file lacks it, objDt becomes
               ' Nothing and the result stays False.
               objDt = objDs.Tables("tblSMTPServerSettings")

               If (Not objDt Is Nothing) AndAlso (objDt.Rows.Count > 0) Then

                  ' Each row overwrites both ByRef outputs, so the last row's values win and True
                  ' means at least one row was read. A DBNull in either column makes CStr throw;
                  ' the Catch then returns False, though outputs set from earlier rows remain.
                  For Each dRow In objDt.Rows
                     SMTPServerName = CStr(dRow("SMTP Server Name"))
                     FromAddress = CStr(dRow("From Address"))
                     blnReturnValue = True
                  Next
               End If
            End If
         Catch Excep As Exception
            StartupHelpers.WriteToLog("mFunctions", "GetSMTPServerSettingsFromXML", Excep.Message, 0L, "", "")
            blnReturnValue = False
         Finally
            ' Setting the result in Finally makes the success path and the Catch path report
            ' through one place.
            GetSMTPServerSettingsFromXML = blnReturnValue

            If Not objDt Is Nothing Then
               objDt.Dispose()
               objDs.Dispose()
            End If
            dRow = Nothing
         End Try
      End Function

      Public Function GetConnectionMGRSettingsFromXML(ByVal XMLFilePath As String) As DataTable
         Dim objDs As New DataSet
         Dim objDt As New DataTable("tblConnectionMGRSettings")
         Dim dRow As DataRow = Nothing
         Dim objReturnValue As DataTable = Nothing

         Try
            ' An empty or null path falls back to ConnectionMGRSettings.XML under the application
            ' settings path.
            If String.IsNullOrEmpty(XMLFilePath) Then _
               XMLFilePath = ApplicationSettingsPath("ConnectionMGRSettings.XML")

            'Make the temp table to hold ConnectionMGR Settings information available
            SetReportHeader("ConnectionMGR Settings", objDt)

            'Check the physical file exists or not
            If File.Exists(XMLFilePath) = True Then

               'If it exists then read the data and make sure the needed columns exist
               ReadXmlFileSafely(objDs, XMLFilePath)

               ' objDt is replaced by the file's table of this name, or by Nothing when the file
               ' has no such table.
               objDt = objDs.Tables("tblConnectionMGRSettings")

               If (Not objDt Is Nothing) Then

                  ' Password and Connection Status are added when the file lacks them, so callers
                  ' can index these columns even for files written without them.
                  If Not objDt.Columns.Contains("Password") Then _
                     objDt.Columns.Add("Password")

                  If Not objDt.Columns.Contains("Connection Status") Then _
                     objDt.Columns.Add("Connection Status")
               End If

               If (Not objDt Is Nothing) AndAlso (objDt.Rows.Count > 0) Then
                  objReturnValue = objDt
               End If
            End If
         Catch Excep As Exception
            StartupHelpers.WriteToLog("mFunctions", "GetConnectionMGRSettingsFromXML", Excep.Message, 0L, "", "")
         End Try

         ' objDt is returned in every case: the table prepared by SetReportHeader when the file is
         ' missing or reading throws, Nothing when the file lacks the table, otherwise the file's
         ' table even with zero rows.
         Return objDt
      End Function

      Public Function GetAzureConnectionMGRSettingsFromXML(ByVal XMLFilePath As String) As DataTable
         Dim objDs As New DataSet
         Dim objDt As New DataTable("tblAzureConnectionMGRSettings")
         Dim dRow As DataRow = Nothing
         Dim objReturnValue As DataTable = Nothing

         Try
            ' An empty or null path falls back to AzureConnectionMGRSettings.XML under the
            ' application settings path.
            If String.IsNullOrEmpty(XMLFilePath) Then _
               XMLFilePath = ApplicationSettingsPath("AzureConnectionMGRSettings.XML")

            'Make the temp table to hold ConnectionMGR Settings information available
            SetReportHeader("AzureConnectionMGR Settings", objDt)

            'Check the physical file exists or not
            If File.Exists(XMLFilePath) = True Then

               'If it exists then read the data and make sure the needed columns exist
               ReadXmlFileSafely(objDs, XMLFilePath)

               objDt = objDs.Tables("tblAzureConnectionMGRSettings")

               If (Not objDt Is Nothing) Then

                  ' Tenant Name, User Name, Password and Connection Status are each added only
                  ' when missing, so the returned table always carries them whenever the file had
                  ' the table.
                  If Not objDt.Columns.Contains("Tenant Name") Then _
                     objDt.Columns.Add("Tenant Name")

                  If Not objDt.Columns.Contains("User Name") Then _
                     objDt.Columns.Add("User Name")

                  If Not objDt.Columns.Contains("Password") Then _
                     objDt.Columns.Add("Password")

                  If Not objDt.Columns.Contains("Connection Status") Then _
                     objDt.Columns.Add("Connection Status")
               End If

               If (Not objDt Is Nothing) AndAlso (objDt.Rows.Count > 0) Then
                  objReturnValue = objDt
               End If
            End If
         Catch Excep As Exception
            StartupHelpers.WriteToLog("mFunctions", "GetAzureConnectionMGRSettingsFromXML", Excep.Message, 0L, "", "")
         End Try

         ' As with the connection manager reader, objDt is returned whether it holds the prepared
         ' empty table, Nothing or the file's table.
         Return objDt
      End Function

      'Function to write ConnectionMGR settings to XML file
      Public Sub WriteConnectionMGRSettingsToXML(ByVal XMLFilePath As String, ByVal dtConnectionMGR As DataTable)
         Dim objDt As New DataTable("tblConnectionMGRSettings")
         Dim objTempDT As New DataTable("tblConnectionMGRTempTable")
         Dim dRow As DataRow = Nothing

         Try

            'Make the temp table to hold ConnectionMGR Settings information available
            SetReportHeader("ConnectionMGR Settings", objDt)

            ' objTempDT simply refers to the caller's table; a Nothing table yields a file holding
            ' the prepared columns and no rows.
            objTempDT = dtConnectionMGR

            If Not IsNothing(objTempDT) Then
               For iIndex As Integer = 0 To objTempDT.Rows.Count - 1 Step 1
                  dRow = objDt.NewRow()
                  ' Exactly seven named columns are copied; a source missing any of them throws,
                  ' the Catch logs it, and no file is written because WriteXml comes after the
                  ' loop. Other source columns, such as the Password column the readers add, are
                  ' not written.
                  dRow("Server Name") = objTempDT.Rows(iIndex)("Server Name")
                  dRow("Domain Name") = objTempDT.Rows(iIndex)("Domain Name")
                  dRow("User Name") = objTempDT.Rows(iIndex)("User Name")
                  dRow("Options") = objTempDT.Rows(iIndex)("Options")
                  dRow("ConnectAs") = objTempDT.Rows(iIndex)("ConnectAs")
                  dRow("Connection Status") = objTempDT.Rows(iIndex)("Connection Status")
                  dRow("SavedProfile") = objTempDT.Rows(iIndex)("SavedProfile")

                  objDt.Rows.Add(dRow)
               Next
            End If
            ' WriteXml overwrites the file at XMLFilePath with this one table.
            objDt.WriteXml(XMLFilePath)
         Catch Excep As Exception
            StartupHelpers.WriteToLog("mFunctions", "WriteConnectionMGRSettingsToXML", Excep.Message, 0L, "", "")
         Finally
            objDt = Nothing
            objDt = Nothing
            dRow = Nothing
         End Try
      End Sub

      'Function to write audit log report settings to XML file
      Public Sub WriteAuditLogReportToXML(ByVal XMLFilePath As String, ByVal dtConnectionMGR As DataTable, ByVal NewAuditLogValues As AuditLogReports, ByVal IsEdit As Boolean)

         ' Adds, replaces or bulk-rewrites audit log report entries in one XML file, keeping any
         ' other tables the file already held.
         Dim dtAuditLog As New DataTable("tblAuditLogSettings")
         Dim dRow As DataRow = Nothing
         Dim strXMLContent As New StringBuilder
         Dim arrUsers As String = Nothing
         Dim ds As New DataSet

         SetReportHeader("AuditLog Settings", dtAuditLog)

         ' The file's tblAuditLogSettings table is used when present; otherwise the prepared table
         ' is added to ds, so ds always holds an audit table to change and write back.
         Try
            If System.IO.File.Exists(XMLFilePath) = True Then
               ReadXmlFileSafely(ds, XMLFilePath)
               If ds.Tables.Contains("tblAuditLogSettings") = True Then
                  dtAuditLog = ds.Tables("tblAuditLogSettings")
               Else
                  ds.Tables.Add(dtAuditLog)
               End If
            Else
               ds.Tables.Add(dtAuditLog)
            End If

            ' Edit mode removes the first row whose Report Name equals the new one, then falls
            ' through to append the new values, so an edited entry moves to the end of the table.
            If IsEdit Then

               For i As Integer = 0 To dtAuditLog.Rows.Count - 1
                  If dtAuditLog.Rows(i).Item("Report Name") = NewAuditLogValues.ReportName Then
                     dtAuditLog.Rows(i).Delete()
                     Exit For
                  End If
               Next
            Else
               ' Outside edit mode, no new values means a bulk replace: all rows are cleared and
               ' rebuilt from dtConnectionMGR by column name, so each source column must exist in
               ' the audit table; the method returns after writing.
               If NewAuditLogValues Is Nothing Then
                  dtAuditLog.Rows.Clear()
                  For i As Integer = 0 To dtConnectionMGR.Rows.Count - 1
                     dtAuditLog.Rows.Add()
                     For j As Integer = 0 To dtConnectionMGR.Columns.Count - 1

                        dtAuditLog.Rows(i)(dtConnectionMGR.Columns.Item(j).ColumnName) = dtConnectionMGR.Rows(i)(dtConnectionMGR.Columns.Item(j).ColumnName)
                     Next

                  Next
                  ds.AcceptChanges()
                  ds.WriteXml(XMLFilePath)
                  Exit Sub
               End If
            End If

            dRow = dtAuditLog.NewRow()

            dRow("Report Name") = NewAuditLogValues.ReportName
            dRow("User FilterName") = NewAuditLogValues.AllUsers
            dRow("DateRange FilterName") = NewAuditLogValues.DayRangeFilterType
            ' Selected events are joined with "??" and the trailing separator is trimmed: "A" and
            ' "B" give "A??B??", then "A??B". With no events the column gets Nothing, while an
            ' empty user list gets an empty string.
            If NewAuditLogValues.SelectedEvents.Count > 0 Then
               For Each s As String In NewAuditLogValues.SelectedEvents
                  strXMLContent.Append(s + "??")
               Next

               arrUsers = strXMLContent.ToString.TrimEnd("?")
            End If
            dRow("Selected Events") = arrUsers

            strXMLContent = New StringBuilder
            arrUsers = Nothing
            If NewAuditLogValues.SelectedUsers.Count > 0 Then
               For Each strs As String In NewAuditLogValues.SelectedUsers
                  strXMLContent.Append(strs + "??")
               Next

               arrUsers = strXMLContent.ToString.TrimEnd("?")

               dRow("Selected Users") = arrUsers
            Else
               dRow("Selected Users") = ""

            End If

            ' Dates and the save flag are stored as the text their ToString returns.
            dRow("From Date") = NewAuditLogValues.FromDate.ToString
            dRow("To Date") = NewAuditLogValues.ToDate.ToString
            dRow("Save Report") = NewAuditLogValues.saveReport.ToString
            dtAuditLog.Rows.Add(dRow)
            dRow = Nothing
            ' AcceptChanges commits the edit, removing any row marked Deleted above before the
            ' whole data set is written to the file.
            ds.AcceptChanges()
            ds.WriteXml(XMLFilePath)

         Catch Excep As Exception
            StartupHelpers.WriteToLog("mFunctions", "WriteAuditLogReportToXML", Excep.Message, 0L, "", "")
         Finally

            dtAuditLog = Nothing
            dRow = Nothing
         End Try
      End Sub

   End Module

End Namespace
