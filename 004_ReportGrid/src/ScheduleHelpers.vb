' Runs a scheduled report task and provides the shared plumbing behind it. Main takes the task
' name from the command line, checks that the settings database holds that task, runs the
' evaluation checks and then shows the export form. Data access goes through late-bound ADO
' objects: OpenConnection and OpenRecordSet open them, CloseRecordset and CloseConnection release
' them, and HasData, GetRecordCount and FillGrid are built on these four, while FillDGridEx uses
' the managed OleDb classes instead. GetReportDatabaseName turns a host, report type, object class
' and report ID into a per-report database file name, and ConstructDBName supplies the class-based
' suffix. WriteToLog appends lines to a log file in the application folder and creates it through
' InitLog when it is missing. The mail helpers wrap the Mailer class, and the public fields hold
' task and licence state shared across the program.
Imports EVRENOManager60.Support.Common
Imports Microsoft.VisualBasic.Compatibility
Imports Pelvera.DirectoryServices


Partial Module ScheduleHelpers

   Public gstrCustomerName As String
   Public gstrLicenseDescription As String
   Public gstrLicenseDisplayName As String
   Public gstrLicenseType As String
   Public giCheckEval As Short

   Public gLicenseTypeValue As EVRENOManager60.Support.Common.LicenseTypeEnum

#Region "Application Info"
   ''' <summary>
   ''' These are the characters Windows rejects in file names. GetReportDatabaseName strips each one
   ''' from a generated name, and IsValidFileName tests the same nine characters one by one, so the
   ''' two lists must be kept in step.
   ''' </summary>
   Public Const FILE_NAME_INVALID_CHARACTERS As String = "\/:*?""<>|"
   Public Const OBJECT_CLAS_NAME_BUILTIN_SECURITY_REPORTS As String = "BuiltinSecurityReports"

   ''' <summary>
   ''' WriteToLog computes 90 minus the length of "module-function". For module "SCHEDULE" and
   ''' function "Main" that is 90 - 13 = 77.
   ''' </summary>
   Public Const REPORT_FIELD_LEN As Short = 90

   Public gblnIsEvalVersion As Boolean


#End Region 'Application Info

#Region "API Function"
   ''' <summary>
   ''' A non-zero window handle suspends painting of that window, and 0 resumes it. FillDGridEx and
   ''' ResizeGrid pair each lock with LockWindowUpdate(0), because Win32 allows only one locked
   ''' window at a time.
   ''' </summary>
   Declare Function LockWindowUpdate Lib "user32" (ByVal hwndLock As Integer) As Integer
   Declare Function GetInputState Lib "user32" () As Integer


#End Region '"API Function"

#Region "Api Constants"

   Public Const gstrMsgCap As String = "EVRENO - Schedule"

   Public Enum GridResizeMode
      GridResizeFixedRowOnly = 0
      GridResizeAllRows = 1
   End Enum

   ''' <summary>
   ''' These members mirror ADO's numeric constants so they can be assigned directly to properties
   ''' of late-bound Recordset objects. Their values must stay exactly as they are.
   ''' </summary>
   Public Enum CursorType
      adOpenForwardOnly = &H0
      adOpenKeyset = &H1
      adOpenDynamic = &H2
      adOpenStatic = &H3
   End Enum

   Public Enum LockType
      adLockReadOnly = &H1
      adLockPessimistic = &H2
      adLockOptimistic = &H3
      adLockBatchOptimistic = &H4
   End Enum

   Public Enum ExecuteOption
      adAsyncExecute = &H10
      adAsyncFetch = &H20
      adAsyncFetchNonBlocking = &H40
      adExecuteNoRecords = &H80
      adExecuteStream = &H400
   End Enum

   ''' <summary>
   ''' This has the same value as ExecuteOption.adExecuteNoRecords (&amp;H80 is 128), declared again
   ''' as a plain Short.
   ''' </summary>
   Public Const adExecuteNoRecords As Short = 128

   ''' <summary>
   ''' CloseConnection and CloseRecordset compare the State property against this value. ADO reports
   ''' 1 for an open object, and OleDbConnection reports ConnectionState.Open as 1 as well.
   ''' </summary>
   Public Const adStateOpen As Short = 1

   Public Enum CursorLocation            'CursorLocation values
      adUseServer = 2
      adUseClient = 3
   End Enum


#End Region


#Region "DB Name"

   ''' <summary>
   ''' Each name is a bare file name that CurrentPath resolves against the application folder. Main
   ''' refuses to run when the settings database is absent.
   ''' </summary>
   Public Const DB_NAME_SETTINGS_DATABASE As String = "EVRENOSettings.src"
   Public Const DB_NAME_DOMAINS_LIST_DATABASE As String = "EVRENOMain.lst"
   Public Const DB_NAME_AD_ENUMERATION_DATABASE As String = "EVRENOEnum.ark"
   Public Const DB_NAME_TEMP_SCHEDULE_DATABASE As String = "EVRENOTmpScheduleInfo.ark"
   Public Const DB_NAME_CUSTOM_REPORTS_DATABASE As String = "EVRENOCustom.src"


#End Region

   Public gblnEvalPeriodExpired As Boolean

#Region "Enums"

   Public gstrCurrentTaskName As String

   Public Enum BuiltinReportType
      BuiltinReportTypeUnknown = 0
      BuiltinReportTypeObject = 1
      BuiltinReportTypeSecurity = 2
   End Enum

   Public Enum FennodexEvalType
      FennodexEvalTypeExpired = 0
      FennodexEvalTypeEval = 1
      FennodexEvalTypeFull = 2
      FennodexEvalTypeFullFeature = 3
      FennodexEvalTypeCorporate = 4
   End Enum
#End Region


   Public Const MODULE_NAME As String = "SCHEDULE"

   Public gFennodexEvalType As FennodexEvalType

#Region "Sub Main"
   ''' <summary>
   ''' Each check below logs a start line and a matching "Schedule End" line before it stops. Only a
   ''' run that passes every check reaches the export form.
   ''' </summary>
   Sub Main()

      gblnEvalPeriodExpired = False
      ' Command() returns the whole raw argument string, so all the arguments together form the
      ' task name. That string is then matched verbatim against [Task Name].
      gstrCurrentTaskName = Command()

      WriteToLog(0, "Schedule Start: " + gstrCurrentTaskName, MODULE_NAME, "Main")

      ' Dir$ returns an empty string when the file does not exist. The message box shows the full
      ' path that was expected.
      If Len(Dir$(CurrentPath(DB_NAME_SETTINGS_DATABASE))) = 0 Then
         MsgBox(CurrentPath(DB_NAME_SETTINGS_DATABASE))
         WriteToLog(0, "Could not find the schedule information database." _
         , MODULE_NAME, "Main")
         WriteToLog(0, "Schedule End: " & gstrCurrentTaskName, MODULE_NAME, "Main")
         Exit Sub
      End If

      ' Quotes doubles any apostrophe so the task name can sit inside the SQL literal. HasData
      ' returns True when the query throws, so only a query that runs and returns no rows stops
      ' the run here.
      If Not HasData("Select [Task Name] from tblScheduleMain where [Task Name] = " & Quotes(gstrCurrentTaskName), CurrentPath(DB_NAME_SETTINGS_DATABASE)) Then
         ' Unlike the other checks, this branch ends the whole process with End instead of
         ' returning from Main.
         WriteToLog(0, "Could not find task info in schedlue database." _
         , MODULE_NAME, "Main")
         WriteToLog(0, "Schedule End: " & gstrCurrentTaskName, MODULE_NAME, "Main")
         End
      End If

      If CheckEval = False Then
         WriteToLog(0, "CheckEval method returned FALSE." _
         , MODULE_NAME, "Main")
         WriteToLog(0, "Schedule End: " & gstrCurrentTaskName, MODULE_NAME, "Main")
         Exit Sub
      End If

      ' The flag was reset to False on entry, and it is read only after CheckEval has run. Keep
      ' this order if the checks are moved.
      If gblnEvalPeriodExpired Then
         WriteToLog(0, "Eval period expired." _
         , MODULE_NAME, "Main")
         WriteToLog(0, "Schedule End: " & gstrCurrentTaskName, MODULE_NAME, "Main")
         Exit Sub
      End If

      ' Main returns once the default form instance is shown, and the rest of the run is driven by
      ' that form.
      My.Forms.ReportExportForm.Show()

   End Sub

#End Region


   ''' <summary>
   ''' Creates an ADO Connection only when the caller passes Nothing, and otherwise reuses the
   ''' object passed in. It sets the Jet 4.0 provider and opens the file path as the connection
   ''' string. Any exception returns False, but the object may already have been handed back through
   ''' ByRef, so callers close it in their own cleanup.
   ''' </summary>
   Public Function OpenConnection(ByRef objConnection As Object, ByVal strDatabaseName As String) As Boolean
      Try

         OpenConnection = False

         If objConnection Is Nothing Then
            objConnection = CreateObject("ADODB.Connection")
         End If

         If Not (objConnection Is Nothing) Then
            With objConnection
               .Provider = "Microsoft.Jet.OLEDB.4.0"
               .Open(strDatabaseName)
            End With
            OpenConnection = True
         End If

      Catch ex As Exception
         OpenConnection = False
         Exit Function
      End Try

   End Function

   ''' <summary>
   ''' Defaults to a dynamic, pessimistic, server-side cursor. FillGrid overrides these with
   ''' forward-only, read-only and client-side. The function starts by assuming success, and only an
   ''' exception turns the result to False.
   ''' </summary>
   Public Function OpenRecordSet(ByRef objRecordset As Object, ByVal strQuery As String, ByVal objConnection As Object, _
         Optional ByVal CursorType As CursorType = CursorType.adOpenDynamic, _
         Optional ByVal LockType As LockType = LockType.adLockPessimistic, _
         Optional ByVal CurorLocation As CursorLocation = CursorLocation.adUseServer) As Boolean

      Try

         OpenRecordSet = True

         If objRecordset Is Nothing Then
            objRecordset = CreateObject("ADODB.Recordset")
         End If

         If Not (objRecordset Is Nothing) Then
            ' ADO reads the cursor and lock settings when Open is called, so they must be set
            ' before Open.
            With objRecordset
               .LockType = LockType
               .CursorType = CursorType
               .CursorLocation = CurorLocation
               .ActiveConnection = objConnection
               .Open(strQuery)
            End With
         End If
      Catch ex As Exception
         OpenRecordSet = False
         Exit Function
      End Try

   End Function

   ''' <summary>
   ''' Because ByRef clears the caller's reference, a second call on the same variable returns at
   ''' once. That lets HasData, GetRecordCount and FillGrid close both in the normal path and again
   ''' in cleanup. Errors during Close are swallowed.
   ''' </summary>
   Public Sub CloseConnection(ByRef objConnection As Object)

      Try

         'If Connection is already closed no need to close it again.
         If objConnection Is Nothing Then Exit Sub

         If objConnection.State = adStateOpen Then
            objConnection.Close()
         End If
         objConnection = Nothing

      Catch ex As Exception

      End Try

   End Sub

   ''' <summary>
   ''' Pass blnSetNothing as False to close the recordset but keep the object for reuse. Errors are
   ''' swallowed, as in CloseConnection.
   ''' </summary>
   Public Sub CloseRecordset(ByRef objRecordset As Object, Optional ByRef blnSetNothing As Boolean = True)

      Try

         'If Recordset is already closed no need to close it again.
         If objRecordset Is Nothing Then Exit Sub

         If objRecordset.State = adStateOpen Then
            objRecordset.Close()
            ' If Err still carries an error number after Close, any pending edit is abandoned with
            ' CancelUpdate.
            If Err.Number Then
               objRecordset.CancelUpdate()
            End If
         End If

         If blnSetNothing Then
            objRecordset = Nothing
         End If

      Catch ex As Exception

      End Try

   End Sub

   ''' <summary>
   ''' Runs the query on a new connection with Execute and returns True when at least one row comes
   ''' back, meaning EOF and BOF are not both set. Any exception returns True, so a failing query
   ''' counts as having data. Callers use the result as an existence test.
   ''' </summary>
   Public Function HasData(ByRef strQuery As String, ByRef strDbFullName As String) As Boolean

      Dim objConnection As Object = Nothing
      Dim objRecordSet As Object = Nothing
      Try

         HasData = False
         If OpenConnection(objConnection, strDbFullName) Then
            objRecordSet = objConnection.Execute(strQuery)
            ' A State of zero means the command returned no open recordset, for example a
            ' statement that is not a query. In that case the result stays False.
            If Not (objRecordSet Is Nothing) AndAlso objRecordSet.State Then
               If (objRecordSet.EOF And objRecordSet.Bof) Then
                  HasData = False
               Else
                  HasData = True
               End If
               CloseRecordset(objRecordSet, True)
            End If
            CloseConnection(objConnection)
         End If

      Catch ex As Exception
         HasData = True
      Finally
         ' This cleanup is harmless after the normal path has already closed both objects, because
         ' the Close helpers set their arguments to Nothing.
         If Not objRecordSet Is Nothing Then
            CloseRecordset(objRecordSet, True)
         End If
         If Not objConnection Is Nothing Then
            CloseConnection(objConnection)
         End If
      End Try


   End Function


   ''' <summary>
   ''' Wraps the value in single quotes and doubles any embedded apostrophe, so O'Brien becomes
   ''' 'O''Brien'.
   ''' </summary>
   Public Function Quotes(ByVal varData As Object) As String

      Quotes = "'" & Replace(varData, "'", "''") & "'"

   End Function

   ''' <summary>
   ''' Only DBNull is replaced with the default. Nothing and empty strings pass through unchanged.
   ''' </summary>
   Public Function Nvl(ByVal varData As Object, ByRef strDefaultValue As Object) As Object

      If IsDBNull(varData) Then
         Nvl = strDefaultValue
      Else
         Nvl = varData
      End If

   End Function

   ''' <summary>
   ''' Fills the grid from a client-side, forward-only, read-only ADO recordset.
   ''' OleDbDataAdapter.Fill copies it into a detached DataTable, so the grid stays bound after the
   ''' recordset and connection are closed.
   ''' </summary>
   Public Sub FillGrid(ByRef Grd As DataGridView, ByVal strQuery As String, ByVal strDBFullPath As String)

      Dim objConnection As Object = Nothing
      Dim objRecordSet As Object = Nothing

      If ISEmpty(strQuery) Then
         Exit Sub
      End If

      ' Clearing a grid that is still bound can raise errors, so this step runs under Resume Next.
      ' Only afterwards does the L1 handler take over.
      On Error Resume Next
      Grd.DataSource = Nothing
      Grd.RowCount = 0
      Grd.ColumnCount = 0
      On Error GoTo L1

      Grd.Parent.Refresh()
      If OpenConnection(objConnection, strDBFullPath) Then

         Err.Clear()
         If OpenRecordSet(objRecordSet, strQuery, objConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient) Then
            Dim objTable As New DataTable()
            Dim objAdapter As New OleDb.OleDbDataAdapter()
            objAdapter.Fill(objTable, objRecordSet)
            Grd.DataSource = objTable
            CloseRecordset(objRecordSet)
         End If
         CloseConnection(objConnection)
      End If

L0:
      On Error Resume Next
      If Not objRecordSet Is Nothing Then
         CloseRecordset(objRecordSet)
      End If
      If Not objConnection Is Nothing Then
         CloseConnection(objConnection)
      End If
      Exit Sub

' Error 3265 is skipped by resuming at the next statement. Any other error is logged, and control
' then jumps to the cleanup at L0.
L1:
      If Err.Number Then
         If Err.Number = 3265 Then
            Resume Next
         End If

         WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FillGrid")

      End If
      Resume L0

   End Sub

   ''' <summary>
   ''' Binds the grid to a DataSet table filled through the managed OleDb classes, with painting
   ''' locked and the wait cursor shown while it runs. Errors are shown to the user in a message box
   ''' instead of being logged.
   ''' </summary>
   Public Sub FillDGridEx(ByRef Grd As DataGridView, ByVal strQuery As String, ByVal strDBFullPath As String)
      On Error GoTo L1

      Dim oledbDa As OleDb.OleDbDataAdapter
      Dim dbConn As OleDb.OleDbConnection = Nothing
      oledbDa = Nothing
      Dim oleDS As System.Data.DataSet = Nothing
      Dim objRecordSet As Object = Nothing
      Dim strMsg As String

      If ISEmpty(strQuery) Then
         Exit Sub
      End If

      Windows.Forms.Cursor.Current = Cursors.WaitCursor

      On Error Resume Next
      Grd.Columns.Clear()
      On Error GoTo L1

      Grd.Parent.Refresh()

      ' Painting of the parent stays locked until LockWindowUpdate(0) at L0, which both the normal
      ' path and the error path reach. The early exit for an empty query happens before the lock
      ' is taken.
      LockWindowUpdate(Grd.Parent.Handle.ToInt32())

      If OpenOLEDBConnection(dbConn, strDBFullPath) Then

         oledbDa = New OleDb.OleDbDataAdapter(strQuery, dbConn)
         oleDS = New DataSet()
         oledbDa.Fill(oleDS, "ResultTable")

         Err.Clear()
         ' A result with no rows is never bound, so the grid is left with no columns. A table
         ' lookup ignores case when only one table matches, so "Resulttable" finds the table
         ' filled as "ResultTable".
         If oleDS.Tables("ResultTable").Rows.Count() > 0 Then
            Grd.DataSource = oleDS.Tables("Resulttable")
         End If

         ' The ByRef Object parameter is copied back into dbConn, so the later check at L0 finds
         ' Nothing and skips a second close.
         CloseConnection(dbConn)

      End If

L0:
      ' The last column absorbs the remaining width, and its minimum width is tied to the first
      ' column's width.
      If Grd.ColumnCount > 0 Then
         Grd.Columns(Grd.ColumnCount - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
         Grd.Columns(Grd.ColumnCount - 1).MinimumWidth = Grd.Columns(0).Width
      End If
      On Error Resume Next
      Err.Clear()
      Grd.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
      ' The sort runs under Resume Next, so a grid with no columns or an unsortable first column
      ' is ignored.
      Grd.Sort(Grd.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
      If Not objRecordSet Is Nothing Then
         CloseRecordset(objRecordSet)
      End If
      If Not dbConn Is Nothing Then
         CloseConnection(dbConn)
      End If

      LockWindowUpdate(0)
      System.Windows.Forms.Cursor.Current = Cursors.Default
      Exit Sub

' As in FillGrid, error 3265 resumes at the next statement. Any other error is shown with its
' description, and control then goes to L0 for cleanup.
L1:
      If Err.Number Then
         If Err.Number = 3265 Then
            Resume Next
         End If
         strMsg = "The following error occurred while displaying information:" & vbCrLf & Err.Description
         MsgBox(strMsg, MsgBoxStyle.Exclamation, "EVRENO")
      End If
      Resume L0

   End Sub

   ''' <summary>
   ''' Always creates a new connection and replaces whatever the caller passed. On failure it
   ''' returns False, and the ByRef argument may hold an unopened connection.
   ''' </summary>
   Public Function OpenOLEDBConnection(ByRef dbConnection As OleDb.OleDbConnection, ByVal DataSource As String) As Boolean
      Try
         OpenOLEDBConnection = False

         dbConnection = New Data.OleDb.OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " + DataSource)
         dbConnection.Open()
         OpenOLEDBConnection = True
      Catch ex As Exception
         OpenOLEDBConnection = False
         Exit Function
      End Try

   End Function

   ''' <summary>
   ''' Builds "Select count(*) as Field1 from &lt;table&gt;" and appends " Where &lt;condition&gt;"
   ''' only when a condition is given. Both parts are inserted as-is, so the caller must bracket
   ''' names and quote literals, for example with Quotes. It returns 0 when there is no row or when
   ''' anything fails.
   ''' </summary>
   Public Function GetRecordCount(ByRef strTableName As String, ByRef strDatabase As String, Optional ByVal strCondition As String = "") As Integer

      Dim objConnection As Object = Nothing
      Dim objEnumerator As Object = Nothing
      Try

         GetRecordCount = 0
         If OpenConnection(objConnection, strDatabase) Then
            objEnumerator = objConnection.Execute("Select count(*) as Field1 from " & strTableName & _
                                    IIf(Len(strCondition) > 0, " Where " & strCondition, ""))

            If Not (objEnumerator Is Nothing) AndAlso objEnumerator.State Then
               If Not objEnumerator.EOF Then
                  GetRecordCount = objEnumerator("Field1").Value
               End If
               CloseRecordset(objEnumerator)
            End If
            CloseConnection(objConnection)
         End If

      Catch ex As Exception
         GetRecordCount = 0
      Finally
         If Not objConnection Is Nothing Then
            CloseConnection(objConnection)
         End If
         If Not objEnumerator Is Nothing Then
            CloseRecordset(objEnumerator)
         End If
      End Try

   End Function

   ''' <summary>
   ''' Takes the folder from the library's CurrentPath and adds a backslash only if the folder lacks
   ''' one. For example, "C:\App" with "x.log" and "C:\App\" with "x.log" both give "C:\App\x.log".
   ''' With IncludeBackSlash set to False, the two parts are joined directly.
   ''' </summary>
   Public Function CurrentPath(ByRef strFileName As String, Optional ByVal IncludeBackSlash As Boolean = True) As String

      Dim strCurrentPath As String

      strCurrentPath = EVRENOManager60.Support.Common.CurrentPath("")
      If IncludeBackSlash Then
         CurrentPath = strCurrentPath & IIf(Right(strCurrentPath, 1) <> "\", "\", "") & strFileName
      Else
         CurrentPath = strCurrentPath & strFileName
      End If

   End Function

   ''' <summary>
   ''' Each entry is one line: the date as month-day-year, the time as hours:minutes:seconds, three
   ''' spaces, then "module-function", host, error number and message separated by tabs. Print
   ''' writes without a line break, so the date and time share the line that PrintLine ends. Under
   ''' Resume Next, a failure to log never reaches the caller.
   ''' </summary>
   Public Sub WriteToLog(ByVal lngErrorNumber As Integer, ByVal strErrorMessage As String, ByVal strModuleName As String, ByVal strFunctionName As String, Optional ByVal strHostName As String = "")


      On Error Resume Next


      Dim iFile As Short
      Dim intFileLen As Short


      ' The attribute mask lets Dir also see read-only, hidden, system and archive files, so such
      ' a log file counts as present and is not recreated with a new header.
      If Len(Dir(CurrentPath("EVRENOErrorLog.Log"), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Archive)) = 0 Then
         InitLog()
      End If

      iFile = FreeFile()

      FileOpen(iFile, CurrentPath("EVRENOErrorLog.Log"), OpenMode.Append)

      intFileLen = REPORT_FIELD_LEN - Len(strModuleName & "-" & strFunctionName)

      Print(iFile, VB6.Format(Month(Now), "0#") & "-" & VB6.Format(DateAndTime.Day(Now), "0#") & "-" & VB6.Format(Year(Now), "####"))

      Print(iFile, " " & VB6.Format(Hour(Now), "0#") & ":" & VB6.Format(Minute(Now), "0#") & ":" & VB6.Format(Second(Now), "0#"))

      PrintLine(iFile, Space(3) & strModuleName & "-" & strFunctionName & Chr(9) & strHostName & Chr(9) & lngErrorNumber & Chr(9) & strErrorMessage)

      FileClose(iFile)

   End Sub

   ''' <summary>
   ''' Returns whether a name was built and passes the name back through ByRef in Finally, so the
   ''' caller gets whatever was built even after an exception. The host must be non-blank, and a
   ''' report type not matched by any branch leaves the name empty and returns False.
   ''' </summary>
   Public Function GetReportDatabaseName(ByVal strHostName As String, ByVal ReportType As EVRENOManager60.Support.Common.ReportTypeEnum, ByVal strProgIDClassNameOfObject As String, ByVal strReportID As String, ByRef strReportDatabaseName As String) As Boolean

      Dim blnReturnValue As Boolean
      Dim strTmpDatabaseName As String = ""
      Dim strObjectClassName As String = ""

      Dim i As Short
      Dim c As String

      Try

         strReportDatabaseName = String.Empty
         blnReturnValue = False

         If Not ISEmpty(Trim(strHostName)) Then

            ' Object and security report types share one naming scheme. For example, host "DC1"
            ' with class "User" gives "DC1-evreno-users.ark", and group-member reports give
            ' "DC1-arkadfr-users.ark".
            If (ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectReport Or ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.BuiltinReportTypeSecurity Or ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ADGroupMemberUserReports) Then

               If (ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectReport Or ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.BuiltinReportTypeSecurity) Then
                  strObjectClassName = LCase("EVRENO")
               ElseIf (ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ADGroupMemberUserReports) Then
                  strObjectClassName = LCase("ARKADfr")
               End If
               ' ConstructDBName returns False and an empty name for any class it does not
               ' recognise.
               blnReturnValue = ConstructDBName(strHostName, strProgIDClassNameOfObject, strObjectClassName, strTmpDatabaseName)

            ElseIf (ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.BuiltinSecurityReports) Then

               ' Without a report ID, Domain and Site objects use the "arkadfr" prefix and every
               ' other class uses "evreno". Comparing the class names here is case-sensitive.
               If ISEmpty(strReportID) Then
                  If strProgIDClassNameOfObject <> "Domain" And strProgIDClassNameOfObject <> "Site" Then
                     strObjectClassName = LCase("EVRENO")
                  Else
                     strObjectClassName = LCase("ARKADfr")
                  End If
                  blnReturnValue = ConstructDBName(strHostName, strProgIDClassNameOfObject, strObjectClassName, strTmpDatabaseName)

               Else

                  ' Once a report ID is given, the class-based prefix is replaced by this fixed
                  ' prefix.
                  strObjectClassName = "evrenoBR"

                  If ISEmpty(Trim(strProgIDClassNameOfObject)) Then

                     If Not ISEmpty(Trim(strReportID)) Then
                        ' When the class is blank, the ID alone becomes the last segment, giving
                        ' host-prefix-ID.ark.
                        strTmpDatabaseName = strHostName & "-" & strObjectClassName & "-" & strReportID & ".ark"
                        blnReturnValue = True
                     Else
                        WriteToLog(-1, "Builtin security report name is empty", MODULE_NAME, "GetReportDatabaseName")
                     End If

                  Else
                     ' The report ID becomes part of the class segment. For example, ID "12" for
                     ' class "Group" gives "DC1-evrenoBR-12-groups.ark".
                     strObjectClassName = strObjectClassName & "-" & strReportID
                     blnReturnValue = ConstructDBName(strHostName, strProgIDClassNameOfObject, strObjectClassName, strTmpDatabaseName)
                  End If

               End If

            ElseIf (ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.CustomReport) Then
               If Not ISEmpty(Trim(strReportID)) Then
                  ' For example, host "DC1" with ID "5" gives "DC1-custom-5.ark".
                  strTmpDatabaseName = strHostName & "-custom-" & strReportID & ".ark"
                  blnReturnValue = True
               Else
                  WriteToLog(-1, "custom report name is empty", MODULE_NAME, "GetReportDatabaseName")
               End If

            ElseIf (ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.BuiltinReportTypePermission) Then

               ' Permission reports follow the same rules as the builtin security branch above. A
               ' blank class with an ID gives host-arkadpr-ID.ark, and a known class gives
               ' host-arkadpr-ID-suffix.ark.
               strObjectClassName = "arkadpr"

               If ISEmpty(Trim(strProgIDClassNameOfObject)) Then

                  If Not ISEmpty(Trim(strReportID)) Then
                     strTmpDatabaseName = strHostName & "-" & strObjectClassName & "-" & strReportID & ".ark"
                     blnReturnValue = True
                  Else
                     WriteToLog(-1, "permissions report name is empty", MODULE_NAME, "GetReportDatabaseName")
                  End If

               Else
                  strObjectClassName = strObjectClassName & "-" & strReportID
                  blnReturnValue = ConstructDBName(strHostName, strProgIDClassNameOfObject, strObjectClassName, strTmpDatabaseName)
               End If
            ElseIf (ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.SummaryReport) Then
               ' The report ID and class are ignored, so host "DC1" always gives
               ' "DC1-summary.ark".
               strTmpDatabaseName = strHostName & "-" & "summary.ark"
               blnReturnValue = True
            ElseIf (ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.QuickReport) Then
               ' The comparison is case-sensitive. The class "Custom Queries" names the file from
               ' the ID, so ID "Q7" gives "DC1-Q7.ark". Any other class goes through
               ' ConstructDBName, so "User" gives "DC1-Quick-users.ark" and "Security" gives
               ' "DC1-Quick-quicksec.ark".
               If (strProgIDClassNameOfObject <> "Custom Queries") Then
                  strObjectClassName = "Quick"
                  blnReturnValue = ConstructDBName(strHostName, strProgIDClassNameOfObject, strObjectClassName, strTmpDatabaseName)
               Else
                  strTmpDatabaseName = strHostName & "-" & strReportID & ".ark"
                  blnReturnValue = True
               End If
            ElseIf (ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.TerminalServiceReports) Then
               ' Only the class "tsreports" succeeds here. ConstructDBName then drops this prefix
               ' and returns host-terminalservice.ark.
               strObjectClassName = "arkadts"
               blnReturnValue = ConstructDBName(strHostName, strProgIDClassNameOfObject, strObjectClassName, strTmpDatabaseName)
            End If

         Else
            WriteToLog(-1, "Host name argument is empty", MODULE_NAME, "GetReportDatabaseName")
         End If

         ' Every invalid character is removed wherever it occurs. For example, host "DC1:2" with
         ' custom ID "5" becomes "DC12-custom-5.ark".
         If Not ISEmpty(strTmpDatabaseName) Then
            If Not IsValidFileName(strTmpDatabaseName) Then
               For i = 1 To Len(FILE_NAME_INVALID_CHARACTERS)
                  c = Mid(FILE_NAME_INVALID_CHARACTERS, i, 1)
                  If InStr(strTmpDatabaseName, c) Then
                     strTmpDatabaseName = Replace(strTmpDatabaseName, c, String.Empty)
                  End If
               Next
            End If
         End If

      Catch ex As Exception
         blnReturnValue = False
         WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetReportDatabaseName")
      Finally
         strReportDatabaseName = strTmpDatabaseName
         GetReportDatabaseName = blnReturnValue
      End Try

   End Function

   ''' <summary>
   ''' An empty name is invalid, and so is a name containing any of the nine characters in
   ''' FILE_NAME_INVALID_CHARACTERS.
   ''' </summary>
   Public Function IsValidFileName(ByRef strFileName As String) As Boolean

      IsValidFileName = False

      If Len(strFileName) = 0 Then Exit Function

      If InStr(strFileName, "\") Then Exit Function
      If InStr(strFileName, "/") Then Exit Function
      If InStr(strFileName, ":") Then Exit Function
      If InStr(strFileName, "*") Then Exit Function
      If InStr(strFileName, "?") Then Exit Function
      If InStr(strFileName, """") Then Exit Function
      If InStr(strFileName, "<") Then Exit Function
      If InStr(strFileName, ">") Then Exit Function
      If InStr(strFileName, "|") Then Exit Function

      IsValidFileName = True

   End Function

   ''' <summary>
   ''' Matches the object type without regard to case and appends a plural suffix, giving
   ''' host-prefix-suffix.ark. For example, "OrganizationalUnit" with prefix "p" gives
   ''' "host-p-ous.ark". "tsreports" ignores the prefix, and any unknown type returns False with an
   ''' empty name.
   ''' </summary>
   Private Function ConstructDBName(ByVal strHostName As String, ByVal strObjectType As String, ByVal strObjectClassName As String, ByRef strDBName As String) As Boolean

      strDBName = String.Empty
      ConstructDBName = True

      Select Case LCase(strObjectType)
         Case "domain"
            strDBName = strHostName & "-" & strObjectClassName & "-" & "domains.ark"
         Case "organizationalunit"
            strDBName = strHostName & "-" & strObjectClassName & "-" & "ous.ark"
         Case "computeraccount"
            strDBName = strHostName & "-" & strObjectClassName & "-" & "computers.ark"
         Case "site"
            strDBName = strHostName & "-" & strObjectClassName & "-" & "sites.ark"
         Case "user"
            strDBName = strHostName & "-" & strObjectClassName & "-" & "users.ark"
         Case "group"
            strDBName = strHostName & "-" & strObjectClassName & "-" & "groups.ark"
         Case "contact"
            strDBName = strHostName & "-" & strObjectClassName & "-" & "contacts.ark"
         Case "rsopreport"
            strDBName = strHostName & "-" & strObjectClassName & "-" & "rsop.ark"
         Case "grouppolicyobject"
            strDBName = strHostName & "-" & strObjectClassName & "-" & "gpos.ark"
         Case "wmifilter"
            strDBName = strHostName & "-" & strObjectClassName & "-" & "wmifilters.ark"
         Case "passwordsettingsobject"
            strDBName = strHostName & "-" & strObjectClassName & "-" & "psos.ark"
         Case "startergpo"
            strDBName = strHostName & "-" & strObjectClassName & "-" & "startergpos.ark"
         Case "foreignsecurityprincipal"
            strDBName = strHostName & "-" & strObjectClassName & "-" & "fsps.ark"
         Case LCase("Security")
            strDBName = strHostName & "-" & strObjectClassName & "-" & "quicksec.ark"
         Case "tsreports"
            strDBName = strHostName & "-" & "terminalservice.ark"
         Case Else
            strDBName = String.Empty
            ConstructDBName = False
      End Select

   End Function

   ''' <summary>
   ''' A string of only spaces counts as empty. Trim turns Nothing into an empty string, so Nothing
   ''' counts as empty too.
   ''' </summary>
   Public Function ISEmpty(ByVal strName As String) As Boolean
      'Returns true or false based on whether strName is empty.

      If Trim(strName) = "" Then
         ISEmpty = True
      Else
         ISEmpty = False
      End If

   End Function


   ''' <summary>
   ''' Wraps the value in double quotes and doubles any embedded quote, so a"b becomes "a""b".
   ''' </summary>
   Public Function DoubleQuotes(ByVal Data As Object) As String

      DoubleQuotes = """" & Replace(Data, """", """""") & """"

   End Function

   ''' <summary>
   ''' Returns at once on an empty grid after releasing the Graphics object. Otherwise it locks
   ''' painting, shows the wait cursor and sets RowNum to 0 in fixed-row mode or to the last row
   ''' index in all-rows mode. Any other mode value leaves RowNum at 0, and the lock and cursor are
   ''' restored before returning.
   ''' </summary>
   Public Sub ResizeGrid(ByRef Grid As DataGridView, Optional ByVal iResizeRowSetting As Short = 0)

      Dim arrMaxCellWidth() As Double
      Dim g As System.Drawing.Graphics
      Dim RowNum As Integer

      ' ReDim takes the upper bound, so the array has ColumnCount + 1 elements.
      ReDim arrMaxCellWidth(Grid.ColumnCount)

      g = Grid.CreateGraphics()


      With Grid
         If .RowCount = 0 Then
            g.Dispose()
            Exit Sub
         End If

         LockWindowUpdate(Grid.Handle.ToInt32())
         Cursor.Current = Cursors.WaitCursor
         If iResizeRowSetting = GridResizeMode.GridResizeFixedRowOnly Then
            RowNum = 0
         ElseIf iResizeRowSetting = GridResizeMode.GridResizeAllRows Then
            RowNum = Grid.RowCount - 1
         End If

         LockWindowUpdate(0)
         Cursor.Current = Cursors.Default
         g.Dispose()

      End With

   End Sub

   ''' <summary>
   ''' Output mode creates the log file or overwrites it, writes the header, and adds the system
   ''' block only when the WMI query succeeds. Errors are ignored under Resume Next.
   ''' </summary>
   Public Sub InitLog()

      On Error Resume Next

      Dim iFile As Short
      Dim strOSName As String = ""
      Dim strOSVersion As String = ""
      Dim strOSLanguage As String = ""

      iFile = FreeFile()

      FileOpen(iFile, CurrentPath("EVRENOErrorLog.Log"), OpenMode.Output)

      'Log file header.
      PrintLine(iFile, _
            Space(24) & "Admin Report Kit for Active Directory (EVRENO) v8.5")
      PrintLine(iFile, _
      "-----------------------------------------------------------------------------------------------------------")
      PrintLine(iFile, _
            "Copyright (c) 2006-2014 Pelvera Software Systems Private Limited. All Rights Reserved.")
      PrintLine(iFile, _
      "-----------------------------------------------------------------------------------------------------------")
      'Log the OS info.
      If GetOperatingSystemProperties(strOSName, strOSVersion, strOSLanguage) Then
         PrintLine(iFile, _
            "System Information:")
         PrintLine(iFile, _
            "OS: " & strOSName)
         PrintLine(iFile, _
              "Service Pack: " & strOSVersion)
         PrintLine(iFile, _
              "Language: " & strOSLanguage)
         PrintLine(iFile, _
           "-----------------------------------------------------------------------------------------------------------")
      End If

      FileClose(iFile)


   End Sub


   ''' <summary>
   ''' If WMI returns more than one instance, the last one wins. Service pack major 1 and minor 0
   ''' give "1.0". When WMIOpenObject returns False without throwing, the result stays False.
   ''' </summary>
   Public Function GetOperatingSystemProperties(ByRef strOSName As String, _
                                                ByRef strOSServicePack As String, _
                                                ByRef strOSLanguage As String) As Boolean
      '-----------------------------------------------------------------
      'PURPOSE: To gather information about the operating system name, service pack and language
      'DETAILS: Uses WMI to acquire the information
      'INPUTS:  strOSName        -> O/S Name
      '         strOSServicePack -> Service Pack
      '         strOSLanguage    -> Language
      'RETURNS: Boolean based on reporting success

      Dim clsWMIObj As Object = Nothing
      Dim objSelectedObject As Object
      Dim objRetObj As Object

      Try

         If WMIOpenObject(String.Empty, "\root\cimv2", String.Empty, String.Empty, clsWMIObj) Then

            objRetObj = clsWMIObj.ExecQuery("Select * from Win32_OperatingSystem")

            For Each objSelectedObject In objRetObj
               strOSName = objSelectedObject.Caption & Space(1) & objSelectedObject.Version
               strOSLanguage = objSelectedObject.OSLanguage
               strOSServicePack = objSelectedObject.ServicePackMajorVersion & "." & objSelectedObject.ServicePackMinorVersion
            Next
            GetOperatingSystemProperties = True

         End If

      Catch ex As Exception
         GetOperatingSystemProperties = False
         Exit Function

      Finally
         'Clean up
         clsWMIObj = Nothing
      End Try

   End Function

   ''' <summary>
   ''' Returns True unless an error is still pending after the connection attempts. An empty host
   ''' connects to the local machine.
   ''' </summary>
   Public Function WMIOpenObject(ByVal strHostName As String, ByVal strWMINameSpace As String, ByVal strUserName As String, ByVal strPassword As String, ByRef objBindedObjectReference As Object) As Boolean
      '***************************************************************
      'Purpose: To return reference of WMI object.
      'Inputs:  objBindedObject     (Object)-> Reference Object.
      '         strHostName    (String)-> Server Name.
      '         strUserName    (String)-> User Name.
      '         strPassword    (String)-> Password.
      '         strNameSpace   (String)-> NameSpace Name.
      'Output:  Boolean
      '***************************************************************

      On Error Resume Next

      Dim objWMIObject As Object
      'Error codes
      Const WBEM_E_LOCAL_CREDENTIALS As Integer = &H80041064

      WMIOpenObject = True

      objWMIObject = CreateObject("WbemScripting.SWbemLocator")

      If Not (objWMIObject Is Nothing) Then

         Err.Clear()
         'First try connecting with the user supplied credentials (if any).
         objBindedObjectReference = objWMIObject.ConnectServer(strHostName, strWMINameSpace, strUserName, strPassword)

         'If credentials cannot be used for a local connection, try connecting without username and password.
         If (Err.Number = WBEM_E_LOCAL_CREDENTIALS) Then
            Err.Clear()
            objBindedObjectReference = objWMIObject.ConnectServer(, strWMINameSpace, Nothing, Nothing)
         End If

         If Err.Number Then
            WMIOpenObject = False
         End If

         'This will enable the impersonation of the credentials.
         If (objBindedObjectReference Is Nothing) = False Then
            objBindedObjectReference.Security_.ImpersonationLevel = 3
         End If

      End If

   End Function

   ''' <summary>
   ''' ADOX Catalog.Create makes a new empty Jet database at the given path. Any error is logged and
   ''' returns False.
   ''' </summary>
   Public Function CreateMDB(ByVal strPath As String) As Boolean

      Try
         CreateMDB = True

         Dim objADOX_Catalog As Object = CreateObject("ADOX.Catalog")
         objADOX_Catalog.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strPath)
         objADOX_Catalog = Nothing

      Catch ex As Exception
         WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CreateMDB")
         CreateMDB = False
         Exit Function
      End Try

   End Function


   ''' <summary>
   ''' Writes the same header as InitLog, without the system block, to a file the caller names.
   ''' Output mode overwrites any existing content.
   ''' </summary>
   Public Sub InitScheduleLog(ByVal strScheduleLogFileName As String)

      On Error Resume Next

      Dim iFile As Short
      Dim strOSName As String = ""
      Dim strOSVersion As String = ""
      Dim strOSLanguage As String = ""

      iFile = FreeFile()

      FileOpen(iFile, strScheduleLogFileName, OpenMode.Output)

      'Log file header.
      PrintLine(iFile, Space(24) & "Admin Report Kit for Active Directory (EVRENO) v8.5" & _
       Space(1))
      PrintLine(iFile, _
      "-----------------------------------------------------------------------------------------------------------")
      PrintLine(iFile, _
            "Copyright (c) 2006-2014 Pelvera Software Systems Private Limited. All Rights Reserved.")
      PrintLine(iFile, _
      "-----------------------------------------------------------------------------------------------------------")

      FileClose(iFile)

   End Sub

   ''' <summary>
   ''' Copies only the visible columns, using their header text as column names, and copies cell
   ''' values as they are. intColIndex counts visible cells only. With columns A visible, B hidden
   ''' and C visible, the third cell lands in table column 1.
   ''' </summary>
   Public Function LoadDataFromGridToDataTable(ByVal objGrd As DataGridView, ByRef objDt As DataTable) As Boolean

      Dim blnReturnValue As Boolean = False

      Try
         Dim intColIndex As Integer
         Dim objColumn As DataGridViewColumn
         Dim objRow As DataRow
         Dim objGridRow As DataGridViewRow
         Dim i As Integer

         ' The incoming table is discarded, so the result always starts with a new table.
         objDt = Nothing
         If objDt Is Nothing Then
            objDt = New DataTable()
         End If

         For Each objColumn In objGrd.Columns
            If objColumn.Visible Then
               ' A repeated header text makes Columns.Add throw. The exception is logged and the
               ' function returns False.
               objDt.Columns.Add(objColumn.HeaderText)
            End If
         Next

         For Each objGridRow In objGrd.Rows
            objRow = objDt.NewRow()
            intColIndex = 0
            For i = 0 To objGridRow.Cells.Count - 1
               If objGridRow.Cells(i).Visible Then
                  objRow(intColIndex) = objGridRow.Cells(i).Value
                  intColIndex = intColIndex + 1
               End If
            Next
            objDt.Rows.Add(objRow)
            objRow = Nothing
         Next

         blnReturnValue = True

      Catch ex As Exception
         WriteToLog(Err.Number, ex.Message, MODULE_NAME, "LoadDataFromGridToDataTable")
         blnReturnValue = False
      Finally
         LoadDataFromGridToDataTable = blnReturnValue
      End Try

   End Function

   Public Function SendEMailReport(ByVal ReportName As String, ByVal sender As String, ByVal recipients As String, ByVal subject As String, ByVal body As String, ByVal attachmentFormat As String, ByVal smtpServerName As String, ByVal attachmentPath As String, ByVal IsZipNeeded As Boolean, ByVal HeaderServerName As String, ByVal ReportDataTable As DataTable) As Boolean

      Dim objMailer As Mailer
      Dim strFailedRecipients As String
      strFailedRecipients = ""
      Dim enmStatus As EMailStaus

      Try
         ' The Mailer writes under the Export subfolder of the application folder and logs to the
         ' same file as WriteToLog.
         objMailer = New Mailer("Admin Report Kit for Active Directory", "EVRENO", "8.5", ReportName, System.IO.Path.Combine(CurrentPath(""), "Export"), CurrentPath("EVRENOErrorLog.Log"), gblnIsEvalVersion, 10, smtpServerName, sender)
         objMailer.AddReportHeader("Report Name", ReportName)
         objMailer.AddReportHeader("Source", HeaderServerName)

         ' The headers above already hold the original name, because these replacements happen
         ' after AddReportHeader, unlike the Details variants.
         ReportName = ReportName.Replace(":", "-")
         ReportName = ReportName.Replace("/", "-")
         ReportName = ReportName.Replace("=", "-")

         If enmStatus = EMailStaus.Failure Then
            WriteToLog(0, "Error occured while sending mail" & IIf(String.IsNullOrEmpty(strFailedRecipients), ".", " to " & strFailedRecipients & "."), MODULE_NAME, "SendEMailReport")
         End If

         ReportDataTable = Nothing
         If Not objMailer Is Nothing Then
            objMailer = Nothing
         End If

      Catch ex As Exception
         WriteToLog(Err.Number, ex.Message, MODULE_NAME, "SendEMailReport")
      End Try

   End Function

   ''' <summary>
   ''' Replaces each ':', '/' and '=' in the report name with '-' before building the Mailer, so
   ''' "Users: A/B=1" becomes "Users- A-B-1". The single database path is wrapped in a one-item list
   ''' for GetReportDataTable. The result is True only when SendMailInScheduleMode reports Success,
   ''' and an exception is logged and returns False.
   ''' </summary>
   Public Function SendEmailReportDetails(ByVal ReportName As String, ByVal sender As String, ByVal recipients As String, ByVal subject As String, ByVal body As String, ByVal attachmentFormat As String, ByVal smtpServerName As String, ByVal attachmentPath As String, ByVal IsZipNeeded As Boolean, ByVal HeaderServerName As String, ByVal strExportQuery As String, ByVal strMDBFullPath As String, Optional ByRef MailDeliveryStatus As String = "") As Boolean

      Dim enmStatus As EMailStaus
      Dim objMailer As Mailer = Nothing

      Try
         ReportName = ReportName.Replace(":", "-")
         ReportName = ReportName.Replace("/", "-")
         ReportName = ReportName.Replace("=", "-")

         objMailer = New Mailer("Admin Report Kit for Active Directory", "EVRENO", "8.5", ReportName, System.IO.Path.Combine(CurrentPath(""), "Export"), CurrentPath("EVRENOErrorLog.Log"), gblnIsEvalVersion, 10, smtpServerName, sender)
         objMailer.AddReportHeader("Report Name", ReportName)
         objMailer.AddReportHeader("Source", HeaderServerName)

         enmStatus = objMailer.SendMailInScheduleMode(GetReportDataTable(strExportQuery, New List(Of String)(New String() {strMDBFullPath})), recipients, subject, body, attachmentFormat, IsZipNeeded)

         If enmStatus = EMailStaus.Failure Then
            WriteToLog(Err.Number, String.Format("Error occured while sending mail from {0} to {1}", sender, recipients), MODULE_NAME, "SendEmailReportDetails")
         End If

         SendEmailReportDetails = (enmStatus = EMailStaus.Success)

      Catch ex As Exception
         WriteToLog(Err.Number, ex.Message, MODULE_NAME, "SendEmailReportDetails")
      Finally
         If Not objMailer Is Nothing Then
            objMailer = Nothing
         End If
      End Try

   End Function

   ''' <summary>
   ''' Same as SendEmailReportDetails, except that the caller supplies the whole list of database
   ''' files passed to GetReportDataTable.
   ''' </summary>
   Public Function SendEmailReportDetailsEx(ByVal ReportName As String, ByVal sender As String, ByVal recipients As String, ByVal subject As String, ByVal body As String, ByVal attachmentFormat As String, ByVal smtpServerName As String, ByVal attachmentPath As String, ByVal IsZipNeeded As Boolean, ByVal HeaderServerName As String, ByVal strExportQuery As String, ByVal LstMDBFiles As List(Of String), Optional ByRef MailDeliveryStatus As String = "") As Boolean

      Dim enmStatus As EMailStaus
      Dim objMailer As Mailer = Nothing

      Try
         ReportName = ReportName.Replace(":", "-")
         ReportName = ReportName.Replace("/", "-")
         ReportName = ReportName.Replace("=", "-")

         objMailer = New Mailer("Admin Report Kit for Active Directory", "EVRENO", "8.5", ReportName, System.IO.Path.Combine(CurrentPath(""), "Export"), CurrentPath("EVRENOErrorLog.Log"), gblnIsEvalVersion, 10, smtpServerName, sender)
         objMailer.AddReportHeader("Report Name", ReportName)
         objMailer.AddReportHeader("Source", HeaderServerName)

         enmStatus = objMailer.SendMailInScheduleMode(GetReportDataTable(strExportQuery, LstMDBFiles), recipients, subject, body, attachmentFormat, IsZipNeeded)

         If enmStatus = EMailStaus.Failure Then
            WriteToLog(Err.Number, String.Format("Error occured while sending mail from {0} to {1}", sender, recipients), MODULE_NAME, "SendEmailReportDetails")
         End If

         SendEmailReportDetailsEx = (enmStatus = EMailStaus.Success)

      Catch ex As Exception
         WriteToLog(Err.Number, ex.Message, MODULE_NAME, "SendEmailReportDetailsEx")
      Finally
         If Not objMailer Is Nothing Then
            objMailer = Nothing
         End If
      End Try

   End Function

End Module
