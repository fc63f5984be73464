' Supports Jet database files that hold report results and settings, and writes a plain-text error
' log. Most data methods follow one path. OpenConnection creates and opens a late-bound ADO
' connection. A query built with Quotes is then run through Execute or OpenRecordSet.
' CloseRecordset and CloseConnection release each object and set its reference to Nothing, so
' repeated cleanup in Finally blocks or exit labels is harmless. New rows are added through an
' empty "WHERE 1=2" recordset and AddNew, and the builtin-report stores first clear matching rows
' with Zap. Failures are mostly sent to WriteToLog and surface as False, zero or an empty string.
' Other members build report file names, SQL date conditions and comma-separated field lists, and
' offer a parallel ADO.NET OleDb path.
Option Strict Off
Option Explicit On

Imports EVRENOManager60
Imports System.DirectoryServices
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.Compatibility
Imports EVRENOManager60.Support.Common
Imports EvreVik

Namespace Global.EvrenoReporting
''' <summary>
''' The module holds no state besides the log name constant. Each database helper opens and closes
''' its own connection, so the helpers can be called in any order and from separate places without
''' sharing a connection.
''' </summary>
Module ReportDatabaseUtilities
    ''' <summary>
    ''' Passed as the object-name column of log lines by most handlers here; a few handlers pass
    ''' their own literal instead.
    ''' </summary>
    Private Const FILENAME As String = "ADManager-mGlob"
    ''' <summary>
    ''' The result starts as True and is set to False only in the handler, so any error from
    ''' CreateObject, a bad path or the provider gives False after being logged.
    ''' </summary>
    Public Function CreateMDB(ByRef strPath As String) As Boolean
        On Error GoTo E0

        Dim objCat
        CreateMDB = True

        objCat = CreateObject("ADOX.Catalog")
        ' ADOX Catalog.Create builds a new, empty database file at strPath with the Jet 4.0
        ' provider; no tables are made here, which CreateDefaultTables does later on an open
        ' connection.
        objCat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strPath)

        objCat = Nothing
        Exit Function
E0:
        WriteToLog(Err.Number, Err.Description, FILENAME, "CreateMDB")
        CreateMDB = False
    End Function

    Public Function CheckCurrentDBVersion(ByRef objConnection As Object, ByVal iRequiredEngineType As Short) As Boolean
        ' True when the open database has an older Jet file format than the one required. A
        ' provider that reports no engine type gives 0, which asks for nothing.
        On Error GoTo E0
        Dim iEngineType As Short

        CheckCurrentDBVersion = False
        ' Reads the file format the Jet provider reports through the connection's dynamic
        ' Properties collection. Example: reported 4 with 5 required gives True; reported 5 or 6
        ' gives False. An error, such as a connection that isn't open, goes to the handler and
        ' gives False.
        iEngineType = objConnection.Properties("Jet OLEDB:Engine Type")
        CheckCurrentDBVersion = (iEngineType > 0 And iEngineType < iRequiredEngineType)
        Exit Function
E0:
        WriteToLog(Err.Number, Err.Description, FILENAME, "CheckCurrentDBVersion")
        CheckCurrentDBVersion = False
    End Function

    Public Function CompactAccessDB(ByVal strDBName As String) As Boolean
        ' Compacts into a new file in the current Jet format, then puts it in place of the old one.
        On Error GoTo E0
        Dim objJetEngine As Object
        Dim strTempDBName As String

        CompactAccessDB = False
        ' The compacted copy is written beside the source under the same name plus ".tmp", so
        ' "r.ark" compacts into "r.ark.tmp" in the same folder.
        strTempDBName = strDBName & ".tmp"
        objJetEngine = CreateObject("JRO.JetEngine")
        ' The destination connection string adds a Jet engine type taken from
        ' DB_INFO_EVRENO_COMPACT_DATABASE_REQD, which sets the file format of the compacted copy.
        objJetEngine.CompactDatabase("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBName, _
                                     "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strTempDBName & ";Jet OLEDB:Engine Type=" & DB_INFO_EVRENO_COMPACT_DATABASE_REQD)
        ' The original is deleted only after CompactDatabase returned without error, so a failed
        ' compaction leaves it untouched. If Kill or Rename fails, the handler returns False and
        ' the ".tmp" copy may remain.
        Kill(strDBName)
        Rename(strTempDBName, strDBName)
        objJetEngine = Nothing
        CompactAccessDB = True
        Exit Function
E0:
        WriteToLog(Err.Number, Err.Description, FILENAME, "CompactAccessDB")
        CompactAccessDB = False
    End Function

    Public Function CurrentPath(Optional ByRef strFileName As String = "") As String
        ' Path.Combine joins the application folder with the file name; with the default empty
        ' name the result is the folder path itself.
        CurrentPath = System.IO.Path.Combine(EvrenoConstants.gstrAppPath, strFileName)
    End Function

    Public Function Quotes(ByVal varData As Object) As String
        ' Doubles every single quote and wraps the value in single quotes, forming a Jet SQL
        ' string literal. Example: it's becomes 'it''s'. Every query in this module builds its
        ' literals through this function.
        Quotes = "'" & Replace(varData, "'", "''") & "'"
    End Function
    ''' <summary>
    ''' The caller may pass Nothing, in which case a new ADO connection is created, or pass an
    ''' existing connection object, which is then reused.
    ''' </summary>
    Public Function OpenConnection(ByRef objConnection As Object, ByVal strDatabaseName As String) As Boolean
        ' This function opens the connection to the database and returns the connection object

        On Error GoTo E0
        OpenConnection = False

        ' Because the argument is ByRef, the created connection is handed back to the caller. The
        ' caller must later release it with CloseConnection, and the Finally blocks below rely on
        ' this.
        If (objConnection Is Nothing) Then
            objConnection = CreateObject("ADODB.Connection")
        End If
        If Not (objConnection Is Nothing) Then
            ' The create connection call does not open the database connection. 
            objConnection.Provider = "Microsoft.Jet.OLEDB.4.0"
            ' The database path alone serves as the connection string, since the provider was set
            ' on the line above.
            Call objConnection.Open(strDatabaseName)
            OpenConnection = True

        End If
        Exit Function
E0:
        OpenConnection = False
        ' The log line carries the database name in the function column, so a failed open can be
        ' traced to its file.
        WriteToLog(Err.Number, Err.Description, "mGlob -ADManager", "OpenConnection - " & strDatabaseName)

    End Function

    Public Sub CloseConnection(ByRef objConnection As Object)
        On Error GoTo E0

        ' Returning on Nothing lets callers call this again after an earlier call has already
        ' cleared the reference.
        If (objConnection Is Nothing) Then Exit Sub
        ' A connection that is closed or still connecting is not closed here.
        If (objConnection.State = EvrenoConstants.ConnectionState.adStateOpen) Then
            objConnection.Close()
        End If
        ' Clearing the ByRef reference is what makes the second CloseConnection in Finally and
        ' exit-label blocks a no-op.
        objConnection = Nothing
        Exit Sub
E0:
        ' Any error from State or Close is ignored, and execution continues so the reference is
        ' still cleared.
        Resume Next
    End Sub
    Public Function Nvl(ByRef varData As Object, ByRef strDefaultValue As String) As Object
        ' Only DBNull is replaced. A Nothing value, or an empty string, is returned unchanged.
        If (IsDBNull(varData)) Then
            Nvl = strDefaultValue
        Else
            Nvl = varData
        End If
    End Function
    Public Function DoubleQuotes(ByVal Data As Object) As String
        ' Doubles embedded double quotes and wraps the value in double quotes. Example: a"b
        ' becomes "a""b".
        DoubleQuotes = """" & Replace(Data, """", """""") & """"
    End Function
    Public Function Zap(ByVal strTableName As String, ByVal strDBName As String, Optional ByVal strCondition As String = "") As Boolean
        ' For MDB, use connection objects. Do not share a common global connection object. Due to pooling problems,
        ' it is better to use connection objects for transactions. Return True if Zap is successful, else return false 

        On Error GoTo E0
        ' A private connection is used, so a delete here never runs inside another caller's open
        ' connection or transaction.
        Dim objCn As Object = Nothing
        objCn = CreateObject("ADODB.Connection")
        ' If the open fails, nothing is executed and the function returns its default of False.
        If OpenConnection(objCn, strDBName) Then
            ' Formulate an SQL Delete command.
            objCn.execute("Delete from " & strTableName & IIf(Len(strCondition) > 0, " Where " & strCondition, ""), , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
            CloseConnection(objCn)
            Zap = True
        End If
        Exit Function
E0:
        WriteToLog(Err.Number, Err.Description, FILENAME, "Zap")
        ' CloseConnection tolerates an already closed or cleared connection, so the cleanup is
        ' safe here whichever statement failed.
        CloseConnection(objCn)
        Zap = False
    End Function

    'Function to return the report status
    Public Function GetReportStatus(ByRef strReportID As String, ByRef strReportDBName As String, ByRef strDomainName As String, ByRef strHostName As String) As String
        ' Returns "Done", "Canceled" or "Error" for status codes D, C and E, and "Not collected"
        ' when no row matches. For any other code, or when the database can't be opened, the
        ' result stays Nothing.
        Dim objCon As Object = Nothing
        Dim objReportStatusRecordSet As Object = Nothing

        ' create a connection object  
        objCon = CreateObject("ADODB.Connection")

        ' Open the database connectiona and get the recordset for the status of the report
        Try
        ' There is no Catch in this method, so an Execute error reaches the caller, with the
        ' Finally block still releasing the recordset and connection.
        If OpenConnection(objCon, strReportDBName) Then
            ' The row is matched on all three of domain, report ID and host, each quoted through
            ' Quotes.
            objReportStatusRecordSet = objCon.execute("Select [ReportStatus] from tblStatus where [DomainName] = " & Quotes(strDomainName) & " and [ReportID] = " & Quotes(strReportID) & " And [HostName] = " & Quotes(strHostName))
            ' Check whether there is atleast any record is there
            If Not (objReportStatusRecordSet Is Nothing) Then
                ' A recordset returned by Execute has a nonzero State only when it is open; a
                ' closed one is skipped without reading it.
                If (objReportStatusRecordSet.State) Then
                    ' Check whether the record set is empty.
                    If Not (objReportStatusRecordSet.EOF) Then
                        ' If the recrodset is not empty
                        ' Check whether the Report status is Done
                        If objReportStatusRecordSet("ReportStatus").value = "D" Then
                            GetReportStatus = "Done"
                        End If
                        ' Check whether the Report is cancelled
                        If objReportStatusRecordSet("ReportStatus").value = "C" Then
                            GetReportStatus = "Canceled"
                        End If
                        ' Check whether the report is errored out.
                        If objReportStatusRecordSet("ReportStatus").value = "E" Then
                            GetReportStatus = "Error"
                        End If
                    Else
                        ' if the recordset is empty means tha report is not yet collected.
                        GetReportStatus = "Not collected"
                    End If
                    ' Close the reocrdset 
                    objReportStatusRecordSet.Close()
                    ' Clearing the reference here makes the CloseRecordset call in Finally return
                    ' at once.
                    objReportStatusRecordSet = Nothing
                End If
            End If
            ' close the database connectiona
            CloseConnection(objCon)
        End If
        Finally
            ' These calls are no-ops on the normal path, because both references were already
            ' cleared; they act only after an exception.
            CloseRecordset(objReportStatusRecordSet)
            CloseConnection(objCon)
        End Try

    End Function
    ''' <summary>
    ''' Behaves like GetReportStatus but matches on the TableName column, which exists only in the
    ''' tblStatus layout made by CreateDefaultTablesForPowerSearch.
    ''' </summary>
    Public Function GetReportStatusForPowerSearch(ByRef strReportTableName As String, ByRef strReportDBName As String, ByRef strDomainName As String, ByRef strHostName As String) As String
        Dim objCon As Object = Nothing
        Dim objReportStatusRecordSet As Object = Nothing

        ' create a connection object  
        objCon = CreateObject("ADODB.Connection")

        ' Unlike GetReportStatus, exceptions are caught and logged here, and the result is then
        ' left as Nothing.
        Try
            ' Open the database connectiona and get the recordset for the status of the report
            If OpenConnection(objCon, strReportDBName) Then
                ' Only the first returned row is read; if several rows share domain, table name
                ' and host, which one comes first is decided by the database.
                objReportStatusRecordSet = objCon.execute("Select [ReportStatus] from tblStatus where [DomainName] = " & Quotes(strDomainName) & " and [TableName] = " & Quotes(strReportTableName) & " And [HostName] = " & Quotes(strHostName))
                ' Check whether there is atleast any record is there
                If Not (objReportStatusRecordSet Is Nothing) Then
                    If (objReportStatusRecordSet.State) Then
                        ' Check whether the record set is empty.
                        If Not (objReportStatusRecordSet.EOF) Then
                            ' If the recrodset is not empty
                            ' Check whether the Report status is Done
                            If objReportStatusRecordSet("ReportStatus").value = "D" Then
                                GetReportStatusForPowerSearch = "Done"
                            End If
                            ' Check whether the Report is cancelled
                            If objReportStatusRecordSet("ReportStatus").value = "C" Then
                                GetReportStatusForPowerSearch = "Canceled"
                            End If
                            ' Check whether the report is errored out.
                            If objReportStatusRecordSet("ReportStatus").value = "E" Then
                                GetReportStatusForPowerSearch = "Error"
                            End If
                        Else
                            ' if the recordset is empty means tha report is not yet collected.
                            GetReportStatusForPowerSearch = "Not collected"
                        End If
                        ' Close the reocrdset 
                        objReportStatusRecordSet.Close()
                        objReportStatusRecordSet = Nothing
                    End If
                End If
                ' close the database connectiona
                CloseConnection(objCon)
            End If
        Catch ex As Exception
            ' Err.Number is filled by the runtime when a Catch block runs, so the logged number
            ' matches ex.
            WriteToLog(Err.Number, ex.Message, FILENAME, "GetReportStatusForPowerSearch")
        Finally
            ' close the database connectiona
            CloseRecordset(objReportStatusRecordSet)
            CloseConnection(objCon)
        End Try

    End Function

    ''' <summary>
    ''' Creates the error and status tables on an open connection. There is no handler, so an error,
    ''' for example when a table already exists, reaches the caller.
    ''' </summary>
    Public Sub CreateDefaultTables(ByRef objConnection As Object)

        If (objConnection Is Nothing) Then Exit Sub

        ' Only a fully closed connection is skipped; any other state goes on to run the CREATE
        ' statements.
        If objConnection.State = EvrenoConstants.ConnectionState.adStateClosed Then Exit Sub

        ' These column names are the ones SetErrorInfo fills in tblError and GetReportStatus reads
        ' from tblStatus.
        objConnection.execute("Create Table [tblError]  ([Src] Text(255), [TargetHost] Text(255), [ReportName] Text(100), ErrorNumber Long, ErrorItemName Memo, ErrorMessage Memo)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
        objConnection.execute("Create Table [tblStatus] ([DomainName] Text(255), [HostName] Text(255), ReportID Text(110), ReportName Text(100), ReportStatus Text(2))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

    End Sub
    ''' <summary>
    ''' Same as CreateDefaultTables, but tblStatus gains a TableName column for
    ''' GetReportStatusForPowerSearch, and a domain controller list table is added.
    ''' </summary>
    Public Sub CreateDefaultTablesForPowerSearch(ByRef objConnection As Object)

        If (objConnection Is Nothing) Then Exit Sub

        If objConnection.State = EvrenoConstants.ConnectionState.adStateClosed Then Exit Sub

        objConnection.execute("Create Table [tblError]  ([Src] Text(255), [TargetHost] Text(255), [ReportName] Text(100), ErrorNumber Long, ErrorItemName Memo, ErrorMessage Memo)", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
        objConnection.execute("Create Table [tblStatus] ([DomainName] Text(255), [HostName] Text(255), ReportID Text(110), ReportName Text(100),TableName Text(255), ReportStatus Text(2))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
        ' Column names containing spaces are bracketed, so every later query on this table must
        ' bracket them as well.
        objConnection.execute("Create table [tblDCList] ([Domain Name] Text(25), [DC Name] Text(35), [DC Type] Text(5))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

    End Sub
    ''' <summary>
    ''' Appends one line to the error log in the application folder and writes a header block when
    ''' the file is new. Every handler in this module funnels its errors here.
    ''' </summary>
    Public Sub WriteToLog(ByVal aErrorNumber As Integer, ByVal aErrorMessage As String, _
                            ByVal aObjectName As String, ByVal aFunctionName As String)
        ' Resume Next keeps the logger from ever raising into the handler that called it. A
        ' failing open or write is simply skipped.
        On Error Resume Next

        Dim blnIsNewLogFile As Boolean
        Dim intNoOfPrefixSpaces As Short
        Dim iFileFreeIndex As Short

        ' The attribute flags let Dir also see read-only, hidden or system log files, so an
        ' existing log of that kind is not treated as new and given a second header.
        If (Len(Dir(CurrentPath("EVRENOErrorLog.Log"), FileAttribute.ReadOnly + FileAttribute.Hidden + FileAttribute.System)) = 0) Then
            blnIsNewLogFile = True
        Else
            blnIsNewLogFile = False
        End If
        ' Clearing Err also wipes the caller's error. A handler that needs Err.Number or
        ' Err.Description after logging must copy them first, as IsValidReportCriteria does.
        Err.Clear()
        ' Open the file.
        iFileFreeIndex = FreeFile()
        FileOpen(iFileFreeIndex, CurrentPath("EVRENOErrorLog.Log"), OpenMode.Append)
        ' The header is written only on the first append, before any entry, so it stays at the top
        ' of the file.
        If blnIsNewLogFile Then
            PrintLine(iFileFreeIndex, Space(24) & "Admin Report Kit for Active Directory (EVRENO) v8.5" & Space(1) & "Error Log")
            PrintLine(iFileFreeIndex, "-----------------------------------------------------------------------------------------------------------")
            PrintLine(iFileFreeIndex, "Copyright (c) 2006-2014 Pelvera Software Systems Private Limited. All Rights Reserved.")
            PrintLine(iFileFreeIndex, "-----------------------------------------------------------------------------------------------------------")

        End If
        ' Pads the name column to a fixed width. Example: "ADManager-mGlob" and "CreateMDB" join
        ' into 25 characters, so 65 spaces follow and the error number starts at the same column
        ' on each line.
        intNoOfPrefixSpaces = 90 - Len(aObjectName & "-" & aFunctionName)

        ' Print, unlike PrintLine, adds no line end, so the month-day-year stamp, the time and the
        ' message all land on one log line. The "0#" format pads single digits to two.
        Print(iFileFreeIndex, VB6.Format(Month(Now), "0#") & "-" & VB6.Format(DateAndTime.Day(Now), "0#") & "-" & VB6.Format(DateAndTime.Year(Now), "####"))

        Print(iFileFreeIndex, " " & VB6.Format(Hour(Now), "0#") & ":" & VB6.Format(Minute(Now), "0#") & ":" & VB6.Format(Second(Now), "0#"))

        ' Write the tab separated contents. 
        PrintLine(iFileFreeIndex, Space(3) & aObjectName & "-" & aFunctionName & Space(intNoOfPrefixSpaces) & aErrorNumber & vbTab & aErrorMessage)


        ' Close the file
        FileClose(iFileFreeIndex)

    End Sub
    ''' <summary>
    ''' Fills in the given recordset, or a new one when Nothing is passed, and opens strQuery on
    ''' objConnection. The defaults are a dynamic, pessimistically locked, server-side cursor; the
    ''' callers here pass forward-only cursors instead.
    ''' </summary>
    Public Function OpenRecordSet(ByRef objRecordset As Object, ByVal strQuery As String, _
                                       ByVal objConnection As Object, _
                                       Optional ByVal CursorType As EvrenoConstants.CursorType = EvrenoConstants.CursorType.adOpenDynamic, _
                                       Optional ByVal LockType As EvrenoConstants.RecordsetLockType = EvrenoConstants.RecordsetLockType.adLockPessimistic, _
                                       Optional ByVal CurorLocation As EvrenoConstants.CursorLocation = EvrenoConstants.CursorLocation.adUseServer) As Boolean

        'this function opens the record sent to it

        On Error GoTo E0

        ' Initialize variable for successful completion.
        OpenRecordSet = True

        If objRecordset Is Nothing Then
            objRecordset = CreateObject("ADODB.Recordset")
        End If
        If Not (objRecordset Is Nothing) Then
            ' Lock type, cursor type and location must be set before Open, since ADO doesn't
            ' accept changes to them on an open recordset.
            objRecordset.LockType = LockType
            objRecordset.CursorType = CursorType
            objRecordset.CursorLocation = CurorLocation
            ' The connection must already be open; OpenConnection is the usual source.
            objRecordset.ActiveConnection = objConnection

            objRecordset.Open(strQuery)
        End If
        Exit Function
E0:
        OpenRecordSet = False
        WriteToLog(Err.Number, Err.Description, "mGlob-ADManager", "OpenRecordset")
        ' The query text is logged on a second line so a failing SQL statement can be read from
        ' the log.
        WriteToLog(Err.Number, strQuery, "mGlob-ADManager", "OpenRecordset")

    End Function
    ''' <summary>
    ''' Closes an open recordset and, unless blnSetNothing is False, clears the ByRef reference, so
    ''' later calls return at once.
    ''' </summary>
    Public Sub CloseRecordset(ByRef objRecordset As Object, Optional ByRef blnSetNothing As Boolean = True)

        On Error GoTo E0

        If objRecordset Is Nothing Then Exit Sub

        ' ADO recordsets share the connection's state values, which is why the connection-state
        ' constant is used in this comparison.
        If objRecordset.State = EvrenoConstants.ConnectionState.adStateOpen Then
            objRecordset.Close()
            If Err.Number <> 0 Then
                objRecordset.CancelUpdate()
            End If
        End If
        If blnSetNothing Then
            objRecordset = Nothing
        End If

        Exit Sub
E0:
        ' After logging, Resume Next continues past the failing statement, so the reference is
        ' still cleared even when Close fails.
        WriteToLog(Err.Number, Err.Description, FILENAME, "CloseRecordset")
        Resume Next

    End Sub
    ''' <summary>
    ''' Builds a Jet condition that compares the field formatted as yyyymmdd with the quoted value.
    ''' Example: field [F], operator "&gt;=" and value v give "FORMAT([F], 'yyyymmdd') &gt;= 'v' ".
    ''' Because the comparison is textual, v must itself be in yyyymmdd form for the order to match
    ''' date order.
    ''' </summary>
    Public Function GetSQLDateFieldCondition(ByVal strFieldName As String, ByVal strRelationalOperator As String, ByRef varInsightReportItemParamValue As Object) As String
        Dim strSQLDateFieldCondition As String
        strSQLDateFieldCondition = String.Empty

        Dim strFormattedDateFieldName As String
        strFormattedDateFieldName = String.Empty

        ' A blank operator or a Nothing value yields an empty string, which callers treat as "no
        ' condition". A DBNull value is not Nothing and would still be quoted.
        If Not (ISEmpty(strRelationalOperator)) Then
            If Not (IsNothing(varInsightReportItemParamValue)) Then
                strFormattedDateFieldName = ("FORMAT(" & strFieldName & ", 'yyyymmdd') ") & strRelationalOperator & Space(1) & Quotes(varInsightReportItemParamValue) & Space(1)
            End If
        End If

        strSQLDateFieldCondition = strFormattedDateFieldName

        GetSQLDateFieldCondition = strSQLDateFieldCondition

    End Function
    ''' <summary>
    ''' Parses a yyyymmdd string by starting from the fixed base date and adding the year as an
    ''' offset from the base year, then month minus 1 months and day minus 1 days. A blank or
    ''' all-space string returns the base date unchanged.
    ''' </summary>
    Public Function ConvertANSIDateStringToDate(ByVal strANSIDate As String) As Date
        Dim dtConvertedDate As Date
        dtConvertedDate = #1/1/1601#

        If Len(Trim(strANSIDate)) > 0 Then
            ' There is no handler here. A string shorter than eight characters, or with non-digits
            ' in these positions, makes CDbl fail and the exception reaches the caller.
            dtConvertedDate = DateAdd(Microsoft.VisualBasic.DateInterval.Year, CDbl(Mid(strANSIDate, 1, 4)) - 1601, dtConvertedDate)
            dtConvertedDate = DateAdd(Microsoft.VisualBasic.DateInterval.Month, CDbl(Mid(strANSIDate, 5, 2)) - 1, dtConvertedDate)
            dtConvertedDate = DateAdd(Microsoft.VisualBasic.DateInterval.Day, CDbl(Mid(strANSIDate, 7, 2)) - 1, dtConvertedDate)
        End If
        ConvertANSIDateStringToDate = dtConvertedDate
    End Function
    ''' <summary>
    ''' Produces the yyyymmdd text that ConvertANSIDateStringToDate parses and
    ''' GetSQLDateFieldCondition compares against.
    ''' </summary>
    Public Function ConvertDateToANSIDateString(ByVal dtDateValue As Date) As String
        Dim intYear As Short
        Dim intMonth As Short
        Dim intDay As Short
        Dim strANSIDate As String

        intYear = Year(dtDateValue)
        intMonth = Month(dtDateValue)
        intDay = DateAndTime.Day(dtDateValue)

        ' Month and day are padded to two digits by "0#". "####" doesn't pad the year, so only
        ' four-digit years give an eight-character result.
        strANSIDate = VB6.Format(intYear, "####") & VB6.Format(intMonth, "0#") & VB6.Format(intDay, "0#")

        ConvertDateToANSIDateString = strANSIDate

    End Function
    ''' <summary>
    ''' Appends one parameter row to tblInsightParameters. Nothing is deleted first, so each call
    ''' for the same report, domain and name adds another row, and
    ''' GetInsightReportItemParamValueFromDB reads whichever matching row its query returns first.
    ''' </summary>
    Public Sub StoreInsightReportItemParamValueInDB(ByVal strDatabaseName As String, ByVal strDomainName As String, ByVal strInsightReportItemID As String, ByRef strParameterName As Object, ByRef iParameterType As Object, ByRef varParameterValue As Object)
        ' strParameterName holds ParameterName 
        ' iParameterType holds ParameterType
        ' varParameterValue holds ParameterValue

        Dim objCon As Object
        Dim objValueSet As Object

        ' Both start as Nothing so that OpenConnection and OpenRecordSet create new objects, and
        ' so the Finally cleanup knows what to release.
        objCon = Nothing
        objValueSet = Nothing

        Try
        If (OpenConnection(objCon, strDatabaseName)) Then
            ' The "WHERE 1=2" query returns no rows but carries the table's columns, so AddNew can
            ' fill a new row without reading existing data. An optimistic lock is needed because
            ' the default read-only lock would refuse Update.
            If (OpenRecordSet(objValueSet, "SELECT * FROM [tblInsightParameters] WHERE 1=2", objCon, EvrenoConstants.CursorType.adOpenForwardOnly, EvrenoConstants.RecordsetLockType.adLockOptimistic, EvrenoConstants.CursorLocation.adUseServer)) Then
                Call objValueSet.AddNew()
                objValueSet("Report ID") = strInsightReportItemID
                objValueSet("DomainName") = strDomainName
                objValueSet("Parameter Name") = strParameterName
                objValueSet("Parameter Type") = iParameterType
                objValueSet("Parameter Value") = varParameterValue
                ' The row is written only at Update; an error before this point adds nothing. With
                ' no Catch in this method, the error reaches the caller after Finally runs.
                Call objValueSet.Update()
                CloseRecordset(objValueSet)
            End If
            Call CloseConnection(objCon)
        End If
        Finally
            ' These calls only act after an exception, because the normal path has already cleared
            ' both references.
            CloseRecordset(objValueSet)
            CloseConnection(objCon)
        End Try
    End Sub
    ''' <summary>
    ''' Stores one builtin-report parameter, replacing any earlier row with the same report ID and
    ''' parameter name, so at most one row per pair is left after the call.
    ''' </summary>
    Public Sub StoreBuiltinReportItemParamValueInDB(ByVal strDBName As String, ByVal strReportID As String, ByVal strADObjectClassName As String, ByVal strParamName As Object, ByVal iParameterType As Object, ByVal objParamVal As Object)
        Dim objCon As Object = Nothing
        Dim objValueSet As Object = Nothing

        Try
            ' we are deleting data before storing parameter values.
            Zap("[tblBuiltinReportSettings]", strDBName, "[Report ID] = " & Quotes(strReportID) & " AND [Parameter Name] = " & Quotes(strParamName))

            If OpenConnection(objCon, strDBName) Then
                ' An empty recordset is used for the same reason as in
                ' StoreInsightReportItemParamValueInDB: AddNew without reading rows.
                If OpenRecordSet(objValueSet, "SELECT * FROM [tblBuiltinReportSettings] WHERE 1=2", objCon, EvrenoConstants.CursorType.adOpenForwardOnly, EvrenoConstants.RecordsetLockType.adLockOptimistic, EvrenoConstants.CursorLocation.adUseServer) Then
                    objValueSet.AddNew()
                    objValueSet("Report ID") = strReportID
                    objValueSet("Object Name") = strADObjectClassName
                    objValueSet("Parameter Name") = strParamName
                    objValueSet("Parameter Type") = iParameterType
                    objValueSet("Parameter Value") = objParamVal
                    objValueSet.Update()
                    CloseRecordset(objValueSet)
                End If
                CloseConnection(objCon)
            End If
        Catch ex As Exception
            ' A failure is only logged; the caller gets no signal that the parameter was not
            ' stored.
            WriteToLog(Err.Number, ex.Message, FILENAME, "StoreBuiltinReportItemParamValueInDB")
        Finally
            CloseRecordset(objValueSet)
            CloseConnection(objCon)
        End Try

    End Sub
    ''' <summary>
    ''' Saves the field list for one report and object class, replacing the earlier row for that
    ''' pair, so GetConsolidatedFieldsForBuiltinReport finds a single row per class.
    ''' </summary>
    Public Sub StoreBRItemDefaultFieldsInDB(ByVal strDBName As String, ByVal strReportID As String, ByVal strADObjectClassName As String, ByVal strDefaultFields As String)
        Dim objCon As Object = Nothing
        Dim objValueSet As Object = Nothing

        Try
            ' we are deleting data before storing parameter values.
            Zap("[tblBuiltinReportFields]", strDBName, "[Report ID] = " & Quotes(strReportID) & " AND [Object Name] = " & Quotes(strADObjectClassName))

            If OpenConnection(objCon, strDBName) Then
                If OpenRecordSet(objValueSet, "SELECT * FROM [tblBuiltinReportFields] WHERE 1=2", objCon, EvrenoConstants.CursorType.adOpenForwardOnly, EvrenoConstants.RecordsetLockType.adLockOptimistic, EvrenoConstants.CursorLocation.adUseServer) Then
                    objValueSet.AddNew()
                    objValueSet("Report ID") = strReportID
                    objValueSet("Object Name") = strADObjectClassName
                    ' The whole list is stored as one text value;
                    ' GetConsolidatedFieldsForBuiltinReport reads it back unchanged.
                    objValueSet("Fields Value") = strDefaultFields
                    objValueSet.Update()
                    CloseRecordset(objValueSet)
                End If
                CloseConnection(objCon)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, FILENAME, "StoreBuiltinReportItemParamValueInDB")
        Finally
            CloseRecordset(objValueSet)
            CloseConnection(objCon)
        End Try

    End Sub
    ''' <summary>
    ''' Looks up a stored Insight parameter. On a match it sets both ByRef outputs; on no match, or
    ''' when the database or query can't be opened, varParameterValue is Nothing and iParameterType
    ''' is left as the caller passed it.
    ''' </summary>
    Public Sub GetInsightReportItemParamValueFromDB(ByVal strDatabaseName As String, ByVal strInsightReportItemID As String, ByVal strDomainName As String, ByVal strParameterName As String, ByRef iParameterType As Short, ByRef varParameterValue As Object)

        Dim objCon As Object
        Dim objValueSet As Object

        objCon = Nothing
        objValueSet = Nothing

        'to get the parameter type and value from MDB database, we need to open a connection and recordset.
        varParameterValue = Nothing
        If (OpenConnection(objCon, strDatabaseName)) Then
            ' The report ID, domain and parameter name are all quoted, so names containing single
            ' quotes still match.
            If (OpenRecordSet(objValueSet, "SELECT [Parameter Type], [Parameter Value] FROM [tblInsightParameters] WHERE [Report ID] = " & Quotes(strInsightReportItemID) & " AND [DomainName] = " & Quotes(strDomainName) & " AND [Parameter Name] = " & Quotes(strParameterName), objCon, EvrenoConstants.CursorType.adOpenForwardOnly, EvrenoConstants.RecordsetLockType.adLockOptimistic, EvrenoConstants.CursorLocation.adUseServer)) Then
                If (Not objValueSet.EOF) Then
                    ' Only the first matching row is read. A stored type that doesn't fit a Short
                    ' makes CShort fail, and with no handler here the exception reaches the
                    ' caller.
                    iParameterType = CShort(objValueSet("Parameter Type").value)
                    ' A stored DBNull comes back as DBNull, not Nothing, so callers testing
                    ' IsNothing treat it as a present value.
                    varParameterValue = objValueSet("Parameter Value").value
                End If
                CloseRecordset(objValueSet)
            End If
            Call CloseConnection(objCon)
        End If

    End Sub
    ''' <summary>
    ''' Same lookup as GetInsightReportItemParamValueFromDB, but against tblBuiltinReportSettings
    ''' and without a domain filter, matching the rows StoreBuiltinReportItemParamValueInDB writes.
    ''' </summary>
    Public Sub GetBRItemParamValueFromDB(ByVal strDatabaseName As String, ByVal strBuiltinReportItemID As String, ByVal strParameterName As String, ByRef iParameterType As Short, ByRef varParameterValue As Object)
        Dim objCon As Object
        Dim objValueSet As Object

        objCon = Nothing
        objValueSet = Nothing

        'to get the parameter type and value from MDB database, we need to open a connection and recordset.
        varParameterValue = Nothing
        If (OpenConnection(objCon, strDatabaseName)) Then
            If (OpenRecordSet(objValueSet, "SELECT [Parameter Type], [Parameter Value] FROM [tblBuiltinReportSettings] WHERE [Report ID] = " & Quotes(strBuiltinReportItemID) & " AND [Parameter Name] = " & Quotes(strParameterName), objCon, EvrenoConstants.CursorType.adOpenForwardOnly, EvrenoConstants.RecordsetLockType.adLockOptimistic, EvrenoConstants.CursorLocation.adUseServer)) Then
                If (Not objValueSet.EOF) Then
                    iParameterType = CShort(objValueSet("Parameter Type").value)
                    varParameterValue = objValueSet("Parameter Value").value
                End If
                CloseRecordset(objValueSet)
            End If
            Call CloseConnection(objCon)
        End If

    End Sub
    ''' <summary>
    ''' Returns True when strQuery yields at least one row. When the database or query can't be
    ''' opened, the function returns its default of False.
    ''' </summary>
    Public Function HasData(ByVal strQuery As String, ByVal strDbFullName As String) As Boolean
        Dim objCon As Object = Nothing
        Dim objRS As Object = Nothing
        If OpenConnection(objCon, strDbFullName) Then
            ' A read-only forward-only cursor is enough, since only EOF on the first position is
            ' checked.
            If OpenRecordSet(objRS, strQuery, objCon, EvrenoConstants.CursorType.adOpenForwardOnly, EvrenoConstants.RecordsetLockType.adLockReadOnly, EvrenoConstants.CursorLocation.adUseServer) Then
                HasData = Not objRS.EOF
                CloseRecordset(objRS)
            End If
            CloseConnection(objCon)
        End If
        ' These calls do nothing on the normal path, because the cleanup above already cleared
        ' both references.
        If Not objCon Is Nothing Then
            CloseConnection(objCon)
        End If
        If Not objRS Is Nothing Then CloseRecordset(objRS)
    End Function
    ''' <summary>
    ''' Adds dblInterValue days, months or quarters to dtDateValue and writes the result to
    ''' dtCalculatedDate. Example: a quarter interval with value 2 moves the date six months. Any
    ''' other interval returns False and leaves the output at the base date.
    ''' </summary>
    Public Function GetCalculatedDate(ByVal IntervalType As EvrenoConstants.DateInterval, ByVal dblInterValue As Double, ByVal dtDateValue As Date, ByRef dtCalculatedDate As Date) As Boolean
        On Error GoTo E0
        Dim strIntervalType As String
        Dim blnResult As Boolean
        Dim blnValidInterval As Boolean

        ' Initialize these values.
        strIntervalType = ""
        blnValidInterval = False
        ' Initialize variable for successful completion.
        blnResult = True
        ' The output is set to the fixed base date first, so a False result always leaves a known
        ' value rather than the caller's old one.
        dtCalculatedDate = #1/1/1601#

        ' Convert interval type to the form used by DateAdd function.
        Select Case IntervalType
            Case EvrenoConstants.DateInterval.DateIntervalDay
                strIntervalType = "d"
            Case EvrenoConstants.DateInterval.DateIntervalMonth
                strIntervalType = "m"
            Case EvrenoConstants.DateInterval.DateIntervalQuarter
                strIntervalType = "q"
            Case Else
                ' If interval is invalid, return False. 
                blnResult = False
        End Select

        If blnResult Then
            dtCalculatedDate = DateAdd(strIntervalType, dblInterValue, dtDateValue)
            ' Success is recorded only after DateAdd returns. A result out of the Date range
            ' raises, and the handler returns False.
            blnValidInterval = True
        End If

ExitFunction:
        ' Return success of function as well as new expiration date.
        GetCalculatedDate = blnValidInterval
        Exit Function

E0:
        WriteToLog(Err.Number, Err.Description, FILENAME, "GetCalculatedDate")
        blnValidInterval = False
        ' Resuming at the shared exit label means the error path and the normal path return
        ' through the same assignment.
        Resume ExitFunction

    End Function
    ' Function returns the Filter conditions for date fields 
    ' This function is used in Object count queries in liveview and standard reports where we collect reports for specific range of dates
    Public Function GetSQLObjectCountQueryForDateRangeInsightReport(ByVal strReportDatabaseName As String, ByVal strReportTableName As String, ByVal strInsightReportItemID As String, ByVal strDomainName As String, ByVal strHostName As String, ByVal strDateFieldName As String, Optional ByVal strSelectClauseField As String = "[Fully qualified domain name of object]") As String
        Dim strSQLObjectCountQueryForDateRangeInsightReport As String

        Dim strDateRangeFilterCndtn As String
        Dim strObjectCountQueryForDateRangeInsightReport As String
        Dim strOuterQuery As String
        Dim strSelectClauseFields As String

        strDateRangeFilterCndtn = ""
        strObjectCountQueryForDateRangeInsightReport = ""
        strOuterQuery = ""
        strSelectClauseFields = ""

        ' The range comes from the Insight parameters for this report and domain, read from the
        ' report database itself.
        strDateRangeFilterCndtn = GetSQLDateRangeCondition(strReportDatabaseName, strInsightReportItemID, strDomainName, strDateFieldName)

        If Not ISEmpty(strDateRangeFilterCndtn) Then
            strObjectCountQueryForDateRangeInsightReport = "SELECT COUNT(*) AS CountOfItems FROM "
            ' A blank select field falls back to the same default column as the optional
            ' parameter, so passing "" behaves like omitting it.
            If Not ISEmpty(Trim(strSelectClauseField)) Then
                strSelectClauseFields = strSelectClauseField
            Else
                strSelectClauseFields = "[Fully qualified domain name of object]"
            End If
            ' The inner SELECT is the derived table that COUNT(*) runs over. Example shape: SELECT
            ' COUNT(*) AS CountOfItems FROM (SELECT f FROM t Where [DomainName] = 'd' AND
            ' [HostName] = 'h' AND (range)).
            strOuterQuery = "(SELECT " & strSelectClauseFields & " FROM " & strReportTableName & " Where [DomainName] = " & Quotes(strDomainName) & " AND [HostName] = " & Quotes(strHostName)
            If Not ISEmpty(strDateRangeFilterCndtn) Then
                strOuterQuery = strOuterQuery + " AND (" & strDateRangeFilterCndtn & "))"
            Else
                strOuterQuery = strOuterQuery & ")"
            End If
        End If

        ' When the range was empty, both parts are still empty strings, so the result is "".
        strSQLObjectCountQueryForDateRangeInsightReport = strObjectCountQueryForDateRangeInsightReport & strOuterQuery
        GetSQLObjectCountQueryForDateRangeInsightReport = strSQLObjectCountQueryForDateRangeInsightReport

    End Function

    ' Function returns the Filter conditions for date field 
    ' It is used while generating With selection of From and To dates.
    Public Function GetSQLDateRangeCondition(ByRef strReportDatabaseName As String, ByRef strInsightReportItemID As String, ByRef strDomainName As String, ByRef strDateFieldName As String) As String
        Dim varInsightReportItemParamValue As Object
        Dim iParameterType As Short
        Dim strSQLDateRangeCondition As String

        strSQLDateRangeCondition = String.Empty
        varInsightReportItemParamValue = Nothing

        ' Get the from date .
        GetInsightReportItemParamValueFromDB(strReportDatabaseName, strInsightReportItemID, strDomainName, "From", iParameterType, varInsightReportItemParamValue)

        ' Check whehter there is any value.
        If Not (IsNothing(varInsightReportItemParamValue)) Then
            ' Get the condition fo the date field
            strSQLDateRangeCondition = GetSQLDateFieldCondition(strDateFieldName, ">=", varInsightReportItemParamValue)

            ' The same variable is reused, and the lookup resets it to Nothing first, so a missing
            ' "To" row can't be mistaken for the From value read just before.
            GetInsightReportItemParamValueFromDB(strReportDatabaseName, strInsightReportItemID, strDomainName, "To", iParameterType, varInsightReportItemParamValue)
            'Check whether there is any value for the parameter to Date
            If Not (IsNothing(varInsightReportItemParamValue)) Then
                ' Append the date condition.
                strSQLDateRangeCondition = strSQLDateRangeCondition & " AND " & GetSQLDateFieldCondition(strDateFieldName, "<=", varInsightReportItemParamValue)
            End If
        End If

        GetSQLDateRangeCondition = strSQLDateRangeCondition

    End Function
    ''' <summary>
    ''' Appends a report ID to the caller's array, growing it by one. A Nothing argument becomes a
    ''' one-element array. Example: an array with UBound 2 becomes UBound 3, with the new ID at
    ''' index 3. A non-array, non-Nothing argument is left unchanged and gives False.
    ''' </summary>
    Public Function AddReportIDToArray(ByVal strPrimaryReportID As String, ByRef varListofReportIDsCollectedSoFar As Object) As Boolean
        ' This function adds a new sub-report ID to the 
        ' list of sub-report IDs that must be collected.

        On Error GoTo E0

        Dim blnAdded As Boolean
        Dim iSubscript As Short
        Dim iNewSubscript As Short

        ' Initialize these values.
        blnAdded = False

        ' No check for duplicates is made here; callers pair this with IsReportIDPresentInArray
        ' before adding.
        If Not (IsNothing(varListofReportIDsCollectedSoFar)) Then
            If IsArray(varListofReportIDsCollectedSoFar) Then
                ' Get the high order subscript of the original array.
                iSubscript = UBound(varListofReportIDsCollectedSoFar, 1)
                ' Assume normal array with no negative subscripts. 
                iNewSubscript = iSubscript + 1
                '  Change the array size by adding 1 element,
                '  preserving all current values.
                ReDim Preserve varListofReportIDsCollectedSoFar(iNewSubscript)
                ' Assign new value to new element.
                varListofReportIDsCollectedSoFar(iNewSubscript) = strPrimaryReportID
                blnAdded = True
            End If
        Else
            ReDim varListofReportIDsCollectedSoFar(0)
            varListofReportIDsCollectedSoFar(0) = strPrimaryReportID
            blnAdded = True
        End If

ExitFunction:
        AddReportIDToArray = blnAdded
        Exit Function

E0:
        WriteToLog(Err.Number, Err.Description, FILENAME, "AddReportIDToArray")
        blnAdded = False
        Resume ExitFunction

    End Function
    ''' <summary>
    ''' Linear scan for an exact match. It returns False for Nothing, a non-array, or any error
    ''' raised while comparing elements.
    ''' </summary>
    Public Function IsReportIDPresentInArray(ByVal strPrimaryReportID As String, ByRef varListofReportIDsCollectedSoFar As Object) As Boolean
        ' This function determines whether the new primary
        ' report ID has already been evaluated.
        Dim iSubscript As Short
        Dim blnReturned As Boolean

        On Error GoTo E0
        ' Initialize these values.
        blnReturned = False ' Assume failure.
        ' VB's And evaluates both sides, so IsArray is also called when the argument is Nothing;
        ' IsArray returns False for Nothing, so the test is still False.
        If Not (IsNothing(varListofReportIDsCollectedSoFar)) And IsArray(varListofReportIDsCollectedSoFar) Then
            For iSubscript = 0 To UBound(varListofReportIDsCollectedSoFar, 1)
                ' If the newly added report ID is found in the
                ' array then set the returned flag to True.
                If (varListofReportIDsCollectedSoFar(iSubscript) = strPrimaryReportID) Then
                    blnReturned = True
                    Exit For
                End If
            Next
        End If

ExitFunction:
        IsReportIDPresentInArray = blnReturned
        Exit Function

E0:
        WriteToLog(Err.Number, Err.Description, FILENAME, "IsReportIDPresentInArray")
        blnReturned = False
        Resume ExitFunction

    End Function
    ''' <summary>
    ''' Prefixes each comma-separated field with the alias and a dot. Pieces are not trimmed, so
    ''' "Name, Age" with alias A gives "A.Name,A. Age": the space stays after the dot, and the comma
    ''' carries no space after it. A blank list or alias gives "".
    ''' </summary>
    Public Function GetFieldsWithTableAliasName(ByVal strSourceFieldsList As String, ByVal strTableAliasName As String) As String
        ' The strSourceFieldsList input parameter accepts comma(,) separate
        ' list of fields.

        ' This function replaces the field names with specified alias name
        ' Eg. if the input strSourceFieldsList contains 
        ' "Name, Age, Height,Weight" 
        ' and strTableAliasName is specified as A.
        ' then this function will return "A.Name, A.Age, A.Height, A.Weight" 
        ' as the output.
        ' Note: 
        '       1. Do not specified comma(,)  after last field name in strSourceFieldsList param
        '       2. strTableAliasName param should not contain period (.)

        On Error GoTo E0

        Dim astrSourceFields() As String
        Dim strFieldsList As String
        Dim iIndex As Short
        Dim iLastIndex As Short

        strFieldsList = ""

        If Not ISEmpty(strSourceFieldsList) And Not ISEmpty(strTableAliasName) Then
            ' A trailing comma would give an empty last piece, producing a bare "A." at the end of
            ' the output.
            astrSourceFields = Split(strSourceFieldsList, ",")
            If Not IsNothing(astrSourceFields) Then
                iLastIndex = UBound(astrSourceFields)
                For iIndex = 0 To iLastIndex
                    strFieldsList = strFieldsList & strTableAliasName & "." & astrSourceFields(iIndex)
                    If iIndex < iLastIndex Then strFieldsList = strFieldsList & ","
                Next
            End If
        End If

ExitFunction:
        ' Runs on both the normal and the error path because both reach this label; Erase only
        ' releases the local array.
        If Not IsNothing(astrSourceFields) Then Erase astrSourceFields
        GetFieldsWithTableAliasName = strFieldsList
        Exit Function

E0:
        WriteToLog(Err.Number, Err.Description, FILENAME, "GetFieldsWithTableAliasName")
        strFieldsList = String.Empty
        Resume ExitFunction

    End Function
    ''' <summary>
    ''' Inserts a bracketed field, optionally qualified by the alias, before the element at
    ''' iZeroBasedIndex. Example: list "X,Y,Z", field N, alias T and index 1 give "X,T.[N],Y,Z";
    ''' index 3 gives "X,Y,Z,T.[N]"; index 4 or a negative index gives "".
    ''' </summary>
    Public Function InsertFieldAt(ByVal strFieldName As String, ByVal strTableAliasName As String, ByVal iZeroBasedIndex As Short, ByVal strSourceFieldsList As String) As String
        ' This function inserts the new field at the specified location.
        ' The strSourceFieldsList input parameter accepts comma(,) separate
        ' list of fields.
        ' You can specify the strTableAliasName param as the actual table name
        ' or table alias name (without the period).
        ' if you dont specify any table name/aliase name then pass as empty string ("") 
        ' iZeroBasedIndex should be a zero based index value between 0 and the number of elements in the array.
        ' if the value is out of range then this function will return empty string


        On Error GoTo E0

        Dim iLastIndex As Short
        Dim astrSourceFields() As String
        Dim strFieldsList As String
        Dim iArrayMaxIndex As Short
        Dim iIndex As Short

        strFieldsList = ""

        If Not ISEmpty(strSourceFieldsList) And Not ISEmpty(strFieldName) Then
            astrSourceFields = Split(strSourceFieldsList, ",")
            If Not IsNothing(astrSourceFields) Then
                iLastIndex = UBound(astrSourceFields)
                ' iArrayMaxIndex equals the element count, which is the highest index allowed:
                ' inserting there appends at the end.
                iArrayMaxIndex = iLastIndex + 1
                If (iZeroBasedIndex >= 0) And (iZeroBasedIndex <= iArrayMaxIndex) Then
                    If iZeroBasedIndex > 0 Then
                        ' Copies the elements before the insertion point, each followed by a
                        ' comma, so the new field lands right after them.
                        For iIndex = 0 To iZeroBasedIndex - 1
                            strFieldsList = strFieldsList & astrSourceFields(iIndex)
                            strFieldsList = strFieldsList & ","
                        Next
                    End If
                    If Not ISEmpty(strTableAliasName) Then
                        strFieldsList = strFieldsList & strTableAliasName & ".[" & strFieldName & "]"
                    Else
                        strFieldsList = strFieldsList & "[" & strFieldName & "]"
                    End If
                    ' Skipped when appending at the end, so no trailing comma is written after the
                    ' new field.
                    If iZeroBasedIndex <= iArrayMaxIndex - 1 Then
                        strFieldsList = strFieldsList & ","
                        For iIndex = iZeroBasedIndex To iArrayMaxIndex - 1
                            strFieldsList = strFieldsList & astrSourceFields(iIndex)
                            If iIndex < iArrayMaxIndex - 1 Then strFieldsList = strFieldsList & ","
                        Next
                    End If
                End If
            End If
        End If

ExitFunction:
        If Not IsNothing(astrSourceFields) Then Erase astrSourceFields
        InsertFieldAt = strFieldsList
        Exit Function

E0:
        WriteToLog(Err.Number, Err.Description, FILENAME, "InsertFieldAt")
        strFieldsList = String.Empty
        Resume ExitFunction

    End Function
    ''' <summary>
    ''' Builds the report database file name for a host, report type, object class and report ID,
    ''' returning it through strReportDatabaseName with True on success. Unknown types, unknown
    ''' classes and missing IDs give False and log where shown.
    ''' </summary>
    Public Function GetReportDatabaseName(ByVal strHostName As String, ByVal ReportType As ReportTypeEnum, ByVal strProgIDClassNameOfObject As String, ByVal strReportID As String, ByRef strReportDatabaseName As String) As Boolean
        ' Insight reports, object based Builtin reports , object based custom reports, obejct based object based forest reports 
        ' and object based permissions reports.

        On Error GoTo E0

        Dim iLenOfForbiddenChar As Short
        Dim strForbiddenChar As String

        Dim blnSuccess As Boolean
        Dim strReportIDPrefix As String
        Dim strReportDBName As String
        strReportDBName = String.Empty
        strReportIDPrefix = String.Empty
        ' The output is cleared first, so every failing path returns an empty name.
        strReportDatabaseName = String.Empty

        blnSuccess = False

        If Not ISEmpty(Trim(strHostName)) Then
            If (ReportType = ReportTypeEnum.ReportTypeObjectReport) Or (ReportType = ReportTypeEnum.ReportTypeInsightReport) Or (ReportType = ReportTypeEnum.ReportTypeObjectBasedForestReport) Then
                ' If its an insight report
                If (ReportType = ReportTypeEnum.ReportTypeObjectReport) Or (ReportType = ReportTypeEnum.ReportTypeInsightReport) Then
                    ' For an object or insight report on class "user", the name is
                    ' "<host>-evreno-users.ark". A forest report gives "<host>-arkadfr-users.ark".
                    strReportIDPrefix = LCase("EVRENO")
                ElseIf (ReportType = ReportTypeEnum.ReportTypeObjectBasedForestReport) Then
                    ' Lowercased like the other prefixes, so this branch yields "arkadfr" as part
                    ' of the file name.
                    strReportIDPrefix = LCase("ARKADfr")
                End If
                ' GetReportDBName adds the class-based suffix. An unknown class gives False and an
                ' empty name.
                blnSuccess = GetReportDBName(strHostName, strProgIDClassNameOfObject, strReportIDPrefix, strReportDBName)
            Else

                ' then its Builtin / custom
                If ReportType = ReportTypeEnum.ReportTypeObjectBasedBuiltinReport Then
                    If (ISEmpty(strReportID)) Then
                        ' A builtin report without an ID uses a fixed lowercase prefix with the
                        ' class suffix.
                        strReportIDPrefix = LCase("Admin Report Kit for Active Directory")
                        blnSuccess = GetReportDBName(strHostName, strProgIDClassNameOfObject, strReportIDPrefix, strReportDBName)
                    Else

                        strReportIDPrefix = "evrenoBR"

                        If ISEmpty(Trim(strProgIDClassNameOfObject)) Then
                            If Not (ISEmpty(Trim(strReportID))) Then
                                ' With a report ID but no class, the name is
                                ' "<host>-evrenoBR-<id>.ark", with no class suffix.
                                strReportDBName = strHostName & "-" & strReportIDPrefix & "-" & strReportID & ".ark"
                                blnSuccess = True
                            Else
                                ' Error number -1 marks errors raised by this module's own checks
                                ' rather than by the runtime.
                                WriteToLog(-1, "Builtin security report name is empty", FILENAME, "GetReportDatabaseName")
                            End If
                        Else
                            ' With both a class and a report ID, the ID becomes part of the
                            ' prefix: "<host>-evrenoBR-<id>-users.ark".
                            strReportIDPrefix = strReportIDPrefix & "-" & strReportID
                            blnSuccess = GetReportDBName(strHostName, strProgIDClassNameOfObject, strReportIDPrefix, strReportDBName)
                        End If
                    End If
                Else
                    If ReportType = ReportTypeEnum.ReportTypeObjectBasedCustomReport Then
                        If Not (ISEmpty(Trim(strReportID))) Then
                            ' Custom and quick reports always take their name from the ID.
                            ' Example: host h and ID r1 give "h-custom-r1.ark", or
                            ' "h-Qcustom-r1.ark" for a quick report.
                            strReportDBName = strHostName & "-custom-" & strReportID & ".ark"
                            blnSuccess = True
                        Else
                            WriteToLog(-1, "custom report name is empty", FILENAME, "GetReportDatabaseName")
                        End If
                    ElseIf ReportType = ReportTypeEnum.ReportTypeObjectQuickReports Then
                        If Not (ISEmpty(Trim(strReportID))) Then
                            strReportDBName = strHostName & "-Qcustom-" & strReportID & ".ark"
                            blnSuccess = True
                        Else
                            WriteToLog(-1, "custom query name is empty", FILENAME, "GetReportDatabaseName")
                        End If
                    ElseIf ReportType = ReportTypeEnum.ReportTypeObjectBasedPermissionsReport Then
                        strReportIDPrefix = "arkadpr"
                        If ISEmpty(Trim(strProgIDClassNameOfObject)) Then
                            If Not (ISEmpty(Trim(strReportID))) Then
                                ' Permissions reports follow the builtin pattern with the
                                ' "arkadpr" prefix. Without a class, h and r1 give
                                ' "h-arkadpr-r1.ark".
                                strReportDBName = strHostName & "-" & strReportIDPrefix & "-" & strReportID & ".ark"
                                blnSuccess = True
                            Else
                                WriteToLog(-1, "permissions report name is empty", FILENAME, "GetReportDatabaseName")
                            End If
                        Else
                            strReportIDPrefix = strReportIDPrefix & "-" & strReportID
                            blnSuccess = GetReportDBName(strHostName, strProgIDClassNameOfObject, strReportIDPrefix, strReportDBName)
                        End If
                    End If
                End If
            End If
        Else
            ' An empty host name stops every branch, so the result is False with an empty name.
            WriteToLog(-1, "Host name argument is empty", FILENAME, "GetReportDatabaseName")
        End If

        ' At this stage, variable strReportDBName contains the standard
        ' database name template. Now remove any characters in the name
        ' that have been forbidden by the Windows operating systemm.
        If Not (ISEmpty(strReportDBName)) Then
            ' Characters Windows forbids in file names are stripped rather than rejected. Example:
            ' host "a:b" with custom ID r1 gives "ab-custom-r1.ark". Success is not changed by the
            ' stripping.
            If (IsValidFileName(strReportDBName) = False) Then
                ' The loop walks the same nine forbidden characters IsValidFileName tests; the
                ' doubled quote in the literal stands for one double-quote character.
                For iLenOfForbiddenChar = 1 To Len("\/:*?""<>|")
                    strForbiddenChar = Mid("\/:*?""<>|", iLenOfForbiddenChar, 1)
                    If (InStr(strReportDBName, strForbiddenChar) <> 0) Then
                        strReportDBName = Replace(strReportDBName, strForbiddenChar, String.Empty)
                    End If
                Next
            End If
        End If


ExitFunction:
        strReportDatabaseName = strReportDBName
        GetReportDatabaseName = blnSuccess
        Exit Function

E0:
        blnSuccess = False
        WriteToLog(Err.Number, Err.Description, FILENAME, "GetReportDatabaseName")
        Resume ExitFunction

    End Function
    ''' <summary>
    ''' Returns True only for a non-empty name containing none of \ / : * ? " &lt; &gt; |. It does
    ''' not check length or reserved device names.
    ''' </summary>
    Public Function IsValidFileName(ByRef strFileName As String) As Boolean
        ' The function determines whether the passed report
        ' name contains none of the characters that are forbidden
        ' by Windows to be present in a file name.
        IsValidFileName = False
        If Len(strFileName) = 0 Then Exit Function
        ' InStr returns the match position, which VB treats as True when nonzero, so any
        ' occurrence ends the check with False.
        If InStr(strFileName, "\") Then Exit Function
        If InStr(strFileName, "/") Then Exit Function
        If InStr(strFileName, ":") Then Exit Function
        If InStr(strFileName, "*") Then Exit Function
        If InStr(strFileName, "?") Then Exit Function
        If InStr(strFileName, Chr(34)) Then Exit Function
        If InStr(strFileName, "<") Then Exit Function
        If InStr(strFileName, ">") Then Exit Function
        If InStr(strFileName, "|") Then Exit Function
        IsValidFileName = True
    End Function
    'This function is called only in Insight report code
    Public Function DeleteFile(ByVal strFileFullPath As String)
        ' This funtion deletes the specified file 

        On Error GoTo E0

        Dim blnFileDeleted As Boolean

        blnFileDeleted = True

        ' Check whether the file already exists.
        If (Len(Dir(strFileFullPath, FileAttribute.ReadOnly + FileAttribute.Hidden + FileAttribute.System + FileAttribute.Archive)) = 0) Then
        Else
            ' If Dir returns a length greater than 0 then
            ' the file already exists.
            Kill(strFileFullPath)
        End If

ExitFunction:
        DeleteFile = blnFileDeleted
        Exit Function

E0:
        WriteToLog(Err.Number, Err.Description, FILENAME, "DeleteFile")
        WriteToLog(0, "File Name: " & strFileFullPath, FILENAME, "DeleteFile")
        blnFileDeleted = False
        Resume ExitFunction

    End Function
    ''' <summary>
    ''' Runs a statement that returns no rows on its own connection and reports success. With
    ''' blnAsynExecute set it runs asynchronously and pumps window messages until the statement
    ''' finishes, so a UI stays responsive.
    ''' </summary>
    Public Function ExecuteSQLCommand(ByVal strDBName As String, ByVal strQuery As String, ByRef blnAsynExecute As Boolean) As Boolean
        ' This function executes the SQL command.
        ' This function returns True if SQL command is successful, else returns false if unsuccessful

        On Error GoTo E0

        Dim objErr As Object
        Dim objCn As Object = Nothing
        ExecuteSQLCommand = False

        ' A blank database name returns False without opening anything.
        If (Not ISEmpty(Trim(strDBName))) Then
            If (OpenConnection(objCn, strDBName)) Then
                If (Not blnAsynExecute) Then
                    ' Execute the SQL query, dont return the recordset
                    objCn.execute(strQuery, , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
                    ExecuteSQLCommand = True
                Else
                    ' The async flag makes Execute return at once; completion is detected by the
                    ' loop below rather than by the call returning.
                    objCn.execute(strQuery, , EvrenoConstants.ExecuteOptions.adAsyncExecute Or EvrenoConstants.ExecuteOptions.adExecuteNoRecords)

                    ' The loop continues only while State is exactly Open plus Executing. Once
                    ' execution ends, State drops to Open and the loop exits.
                    While objCn.State = (EvrenoConstants.ConnectionState.adStateOpen Or EvrenoConstants.ConnectionState.adStateExecuting)
                        ' DoEvents runs only when EvrenoConstants.GetInputState returns True, so
                        ' the loop spins without pumping messages while there is no input.
                        If EvrenoConstants.GetInputState() Then System.Windows.Forms.Application.DoEvents()
                    End While

                    ' Errors from an async run appear in the connection's Errors collection rather
                    ' than as a raised error. Each one is logged, and any entry makes the result
                    ' False.
                    If objCn.Errors.Count > 0 Then
                        For Each objErr In objCn.Errors
                            WriteToLog(objErr.Number, objErr.Description, FILENAME, "ExecuteSQLCommand")
                        Next
                        ExecuteSQLCommand = False
                    Else
                        ExecuteSQLCommand = True
                    End If
                End If


            End If
        End If

ExitFunction:
        ' Reached from both the normal path and the handler, so the connection is closed whichever
        ' way the function ends.
        If (Not objCn Is Nothing) Then CloseConnection(objCn)
        Exit Function

E0:
        WriteToLog(Err.Number, Err.Description, FILENAME, "ExecuteSQLCommand")
        ' The failing SQL text is logged on a second line with error number 0.
        WriteToLog(0, strQuery, FILENAME, "ExecuteSQLCommand")
        ExecuteSQLCommand = False
        Resume ExitFunction

    End Function
    ''' <summary>
    ''' Returns the row count of strTableName, optionally filtered by the raw SQL condition.
    ''' Example: a table with 7 matching rows returns 7. A missing table or any other error is
    ''' logged and gives 0, the same as an empty table.
    ''' </summary>
    Public Function GetRecordCount(ByRef strTableName As String, ByRef strDatabase As String, Optional ByVal strCondition As String = "") As Integer
        ' This function returns the number of records in the table,
        ' or 0 if the table is empty or some error.

        On Error GoTo E0

        Dim objRecordSet As Object = Nothing
        Dim objCon As Object = Nothing
        Dim iTotalRecordCount As Integer

        iTotalRecordCount = 0

        If OpenConnection(objCon, strDatabase) Then
            ' COUNT(*) always returns one row, aliased Field1, so the EOF check below guards only
            ' against a recordset that didn't open.
            objRecordSet = objCon.execute("Select count(*) as Field1 from " & strTableName & IIf(Len(strCondition) > 0, " Where " & strCondition, ""))
            If Not objRecordSet Is Nothing Then
                If objRecordSet.State Then
                    If Not objRecordSet.EOF Then ' If the table exists and contains some records.
                        iTotalRecordCount = objRecordSet("Field1").Value
                    End If
                    Call CloseRecordset(objRecordSet)
                End If
            End If
            Call CloseConnection(objCon)
        End If

ExitFunction:
        GetRecordCount = iTotalRecordCount
        ' Cleanup here runs on both paths. On the normal path the references are already cleared,
        ' so these calls do nothing.
        If Not (objCon Is Nothing) Then CloseConnection(objCon)
        If Not (objRecordSet Is Nothing) Then Call CloseRecordset(objRecordSet)
        Exit Function

E0:

        WriteToLog(Err.Number, Err.Description, FILENAME, "GetRecordCount")
        iTotalRecordCount = 0
        Resume ExitFunction

    End Function

    ''' <summary>
    ''' Looks up the filter-criteria name for a report ID, numeric report type and optional task
    ''' name. It returns True only when a row is found, and strFilterCriteriaName is "" otherwise.
    ''' </summary>
    Public Function GetReportCriteriaInfo(ByVal strDatabasePathName As String, ByVal strTaskName As String, ByVal strReportID As String, ByVal iReportType As Short, ByRef strFilterCriteriaName As String) As Boolean
        On Error GoTo E0

        Dim objRs As Object = Nothing
        Dim objCon As Object = Nothing
        Dim blnRetVal As Boolean
        Dim strSQLStmt As String
        Dim strCondTaskName As String

        strFilterCriteriaName = String.Empty

        ' The report type is numeric, so it is inserted with CStr rather than quoted.
        strSQLStmt = "SELECT [Filter Criteria Name] FROM [tblReportFilterCriteria] WHERE [Report ID] = " & Quotes(strReportID) & " AND [Report Type] = " & CStr(iReportType)

        If Not ISEmpty(strTaskName) Then
            strCondTaskName = " AND [Task Name] = " & Quotes(strTaskName)
        Else
            ' A blank task name matches only rows whose task name is NULL, not rows holding an
            ' empty string.
            strCondTaskName = " AND [Task Name] IS NULL"
        End If

        strSQLStmt = strSQLStmt & strCondTaskName

        If OpenConnection(objCon, strDatabasePathName) Then
            If OpenRecordSet(objRs, strSQLStmt, objCon, EvrenoConstants.CursorType.adOpenForwardOnly, EvrenoConstants.RecordsetLockType.adLockReadOnly, EvrenoConstants.CursorLocation.adUseServer) Then
                If Not objRs.EOF Then
                    ' Only the first matching row is used.
                    strFilterCriteriaName = CStr(objRs("Filter Criteria Name").Value)
                    blnRetVal = True
                End If
            End If
        End If

ExitFunction:
        ' Both the normal path and the handler end here, so the recordset and connection are
        ' released in every case.
        Call CloseRecordset(objRs)
        Call CloseConnection(objCon)

        GetReportCriteriaInfo = blnRetVal
        Exit Function

E0:
        WriteToLog(Err.Number, Err.Description, FILENAME, "GetReportCriteriaInfo")
        Resume ExitFunction

    End Function

    ''' <summary>
    ''' Passes the criteria and field list to a RptFilterCriteria instance, which is initialised
    ''' with the application and error-log paths, and returns its verdict. On an error, varErrorInfo
    ''' receives a two-element array holding the error number and description; on success it is left
    ''' untouched.
    ''' </summary>
    Public Function IsValidReportCriteria(ByRef varReportCriteria As Object, ByRef varFieldList As Object, ByRef varErrorInfo As Object, ByVal strAppPath As String, ByVal strErrorLogPathName As String) As Boolean

        On Error GoTo E0

        Dim iErrNumber As Integer
        Dim strErrDescription As String
        Dim blnRetVal As Boolean

        Dim objCriteria As New RptFilterCriteria

        ' If Initialize returns False, validation is skipped and the result stays False.
        If objCriteria.Initialize(strAppPath, strErrorLogPathName) Then
            ' Check the criteria if it contains any fields in fields list.
            blnRetVal = objCriteria.IsValidateReportCriteria(varReportCriteria, varFieldList)
        End If
ExitFunction:
        objCriteria = Nothing
        IsValidReportCriteria = blnRetVal
        Exit Function

E0:
        ' Err is copied before WriteToLog runs, because WriteToLog clears Err and the error
        ' details would otherwise be lost before varErrorInfo is filled.
        iErrNumber = Err.Number
        strErrDescription = Err.Description
        varErrorInfo = New Object(1) {}
        varErrorInfo(0) = iErrNumber
        varErrorInfo(1) = strErrDescription
        WriteToLog(iErrNumber, strErrDescription, FILENAME, "IsValidReportCriteria")
        blnRetVal = False
        Resume ExitFunction

    End Function

    ''' <summary>
    ''' Asks a RptFilterCriteria instance for the named criteria in the requested format, returning
    ''' them through varReportCriteria. False means that initialisation, the lookup or an error
    ''' failed.
    ''' </summary>
    Public Function GetReportFilterCriteria(ByVal strFilterCriteriaName As String, ByVal DesiredFormat As EvrenoConstants.FilterOutputFormat, ByVal iFilterConditionProcessingFlags As Short, ByRef varReportCriteria As Object, ByVal strAppPath As String, ByVal strErrorLogPathName As String) As Boolean
        On Error GoTo E0

        Dim blnRetVal As Boolean

        Dim objCriteria As New RptFilterCriteria
        If objCriteria.Initialize(strAppPath, strErrorLogPathName) Then
            blnRetVal = objCriteria.GetFilterCriteria(strFilterCriteriaName, DesiredFormat, iFilterConditionProcessingFlags, varReportCriteria)
        End If
ExitFunction:
        objCriteria = Nothing
        GetReportFilterCriteria = blnRetVal
        Exit Function

E0:
        WriteToLog(Err.Number, Err.Description, FILENAME, "GetReportFilterCriteria")
        blnRetVal = False
        Resume ExitFunction

    End Function
    ''' <summary>
    ''' Records a report error twice: first as a line in the text log, then as a row in the report
    ''' database's tblError. The text line is written even when the database can't be opened.
    ''' </summary>
    Public Sub SetErrorInfo(ByVal strReportDBName As String, ByVal strHostName As String, ByVal strTargetHostName As String, ByVal strReportID As String, ByVal strErrorItemDesc As String, ByVal lngErrorNumber As Integer, ByVal strErrorMessage As String, ByVal strModuleName As String, ByVal strFunctionName As String)
        On Error GoTo E0
        Dim objCn As Object = Nothing
        Dim objRs As Object = Nothing

        WriteErrorInfoToLog(strTargetHostName, lngErrorNumber, strErrorMessage, strErrorItemDesc, strModuleName, strFunctionName)

        If OpenConnection(objCn, strReportDBName) Then
            ' An empty "WHERE 1=2" recordset with an optimistic lock lets AddNew insert a row
            ' without reading tblError's contents.
            If OpenRecordSet(objRs, "Select * from [tblError] where 1=2", objCn, EvrenoConstants.CursorType.adOpenForwardOnly, EvrenoConstants.RecordsetLockType.adLockOptimistic, EvrenoConstants.CursorLocation.adUseServer) Then
                Call objRs.AddNew()
                objRs("Src") = strHostName
                objRs("TargetHost") = strTargetHostName
                ' The report ID is stored in the ReportName column; the tblError layout from
                ' CreateDefaultTables has no separate ID column.
                objRs("ReportName") = strReportID
                objRs("ErrorNumber") = lngErrorNumber
                objRs("ErrorItemName") = strErrorItemDesc
                objRs("ErrorMessage") = strErrorMessage
                Call objRs.Update()
                CloseRecordset(objRs)
            End If
            CloseConnection(objCn)
        End If

ExitFunction:
        ' These calls only do work after an error, since the normal path clears both references
        ' first.
        If (Not objCn Is Nothing) Then CloseConnection(objCn)
        If (Not objRs Is Nothing) Then CloseRecordset(objRs)
        Exit Sub
E0:
        WriteToLog(Err.Number, Err.Description, FILENAME, "SetErrorInfo")
        Resume ExitFunction
    End Sub
    ''' <summary>
    ''' Writes to the same log file and header as WriteToLog. The entry holds tab-separated fields
    ''' instead of a padded name column: module-function, target host, error number, message and
    ''' item description.
    ''' </summary>
    Private Sub WriteErrorInfoToLog(ByVal strTargetHostName As String, ByVal lngErrorNumber As Integer, ByVal strErrorMessage As String, _
                                    ByVal strErrorItemDesc As String, ByVal strModuleName As String, ByVal strFunctionName As String)
        ' Resume Next keeps a logging failure from disturbing SetErrorInfo, which goes on to write
        ' the database row.
        On Error Resume Next

        Dim blnIsNewLogFile As Boolean
        Dim iFileFreeIndex As Short

        If (Len(Dir(CurrentPath("EVRENOErrorLog.Log"), FileAttribute.ReadOnly + FileAttribute.Hidden + FileAttribute.System)) = 0) Then
            blnIsNewLogFile = True
        Else
            blnIsNewLogFile = False
        End If
        ' Open the file.
        iFileFreeIndex = FreeFile()
        FileOpen(iFileFreeIndex, CurrentPath("EVRENOErrorLog.Log"), OpenMode.Append)
        If blnIsNewLogFile Then
            PrintLine(iFileFreeIndex, Space(24) & "Admin Report Kit for Active Directory (EVRENO) v8.5" & Space(1) & "Error Log")
            PrintLine(iFileFreeIndex, "-----------------------------------------------------------------------------------------------------------")
            PrintLine(iFileFreeIndex, "Copyright (c) 2006-2014 Pelvera Software Systems Private Limited. All Rights Reserved.")
            PrintLine(iFileFreeIndex, "-----------------------------------------------------------------------------------------------------------")

        End If

        Print(iFileFreeIndex, VB6.Format(Month(Now), "0#") & "-" & VB6.Format(DateAndTime.Day(Now), "0#") & "-" & VB6.Format(DateAndTime.Year(Now), "####"))

        Print(iFileFreeIndex, " " & VB6.Format(Hour(Now), "0#") & ":" & VB6.Format(Minute(Now), "0#") & ":" & VB6.Format(Second(Now), "0#"))

        ' Write the tab separated contents. 
        PrintLine(iFileFreeIndex, Space(3) & strModuleName & "-" & strFunctionName & vbTab & strTargetHostName & vbTab & lngErrorNumber & vbTab & strErrorMessage & vbTab & strErrorItemDesc)

        ' Close the file
        FileClose(iFileFreeIndex)

    End Sub
    ''' <summary>
    ''' Maps a class name, compared in lower case, to a plural suffix. Example: host h, prefix
    ''' evreno and class "User" give "h-evreno-users.ark". An unlisted class returns False with an
    ''' empty name. The strReportID parameter receives the prefix built by GetReportDatabaseName.
    ''' </summary>
    Private Function GetReportDBName(ByVal strHostName As String, ByVal strProgIDClassNameOfObject As String, ByVal strReportID As String, ByRef strReportDBName As String) As Boolean

        strReportDBName = String.Empty

        Dim blnSuccess As Boolean

        blnSuccess = True

        Select Case LCase(strProgIDClassNameOfObject)
            Case "domain"
                strReportDBName = strHostName & "-" & strReportID & "-domains.ark"
            Case "organizationalunit"
                strReportDBName = strHostName & "-" & strReportID & "-ous.ark"
            Case "computeraccount"
                strReportDBName = strHostName & "-" & strReportID & "-computers.ark"
            Case "site"
                strReportDBName = strHostName & "-" & strReportID & "-sites.ark"
            Case "user"
                strReportDBName = strHostName & "-" & strReportID & "-users.ark"
            Case "group"
                strReportDBName = strHostName & "-" & strReportID & "-groups.ark"
            Case "contact"
                strReportDBName = strHostName & "-" & strReportID & "-contacts.ark"
            Case "rsopreport"
                strReportDBName = strHostName & "-" & strReportID & "-rsop.ark"
            Case "grouppolicyobject"
                strReportDBName = strHostName & "-" & strReportID & "-gpos.ark"
            Case "wmifilter"
                strReportDBName = strHostName & "-" & strReportID & "-wmifilters.ark"
            Case "passwordsettingsobject"
                strReportDBName = strHostName & "-" & strReportID & "-psos.ark"
            Case "foreignsecurityprincipal"
                strReportDBName = strHostName & "-" & strReportID & "-fsps.ark"
            Case Else
                strReportDBName = String.Empty
                blnSuccess = False
        End Select

        GetReportDBName = blnSuccess
    End Function
    Public Function ISEmpty(ByVal strName As String) As Boolean
        ' Trim treats Nothing as an empty string, so Nothing, "" and all-space strings all count
        ' as empty.
        If (Trim(strName) = "") Then ISEmpty = True Else ISEmpty = False
    End Function
    ''' <summary>
    ''' Creates the object type named by a class name, compared in lower case, through reflection on
    ''' the EVRENOManager60 assembly. Blank or unlisted names return Nothing.
    ''' </summary>
    Public Function CreateAppropriteClassObject(ByRef strReportIDClassName As String) As Object
        Dim objReturnObject As Object

        If Not ISEmpty(strReportIDClassName) Then
            Select Case LCase(strReportIDClassName)

                Case LCase("Domain")
                    objReturnObject = Activator.CreateInstance(Type.GetType("EVRENOManager60.Domain, EVRENOManager60"))
                Case LCase("OrganizationalUnit")
                    objReturnObject = Activator.CreateInstance(Type.GetType("EVRENOManager60.OrganizationalUnit, EVRENOManager60"))
                Case LCase("ComputerAccount")
                    objReturnObject = Activator.CreateInstance(Type.GetType("EVRENOManager60.ComputerAccount, EVRENOManager60"))
                Case LCase("Site")
                    objReturnObject = Activator.CreateInstance(Type.GetType("EVRENOManager60.Site, EVRENOManager60"))
                Case LCase("User")
                    objReturnObject = Activator.CreateInstance(Type.GetType("EVRENOManager60.User, EVRENOManager60"))
                Case LCase("Group"), LCase("Security")
                    ' "Group" and "Security" both create a Group. The constructor argument is True
                    ' only when the original text is exactly "Security", because String.Equals is
                    ' case-sensitive, so "security" creates a Group with False.
                    objReturnObject = Activator.CreateInstance(Type.GetType("EVRENOManager60.Group, EVRENOManager60"), New Object() {String.Equals(strReportIDClassName, "Security")})
                Case LCase("Contact")
                    objReturnObject = Activator.CreateInstance(Type.GetType("EVRENOManager60.Contact, EVRENOManager60"))
                Case LCase("GroupPolicyObject")
                    objReturnObject = Activator.CreateInstance(Type.GetType("EVRENOManager60.GroupPolicyObject, EVRENOManager60"))
                Case LCase("WMIFilter")
                    objReturnObject = Activator.CreateInstance(Type.GetType("EVRENOManager60.WMIFilter, EVRENOManager60"))
                Case LCase("PasswordSettingsObject")
                    objReturnObject = Activator.CreateInstance(Type.GetType("EVRENOManager60.PasswordSettingsObject, EVRENOManager60"))
                Case LCase("ForeignSecurityPrincipal")
                    objReturnObject = Activator.CreateInstance(Type.GetType("EVRENOManager60.ForeignSecurityPrincipal, EVRENOManager60"))

                Case Else
                    objReturnObject = Nothing
            End Select
        Else
            objReturnObject = Nothing
        End If
        CreateAppropriteClassObject = objReturnObject
    End Function
    ''' <summary>
    ''' The ADO.NET counterpart of OpenConnection. It always builds a new OleDbConnection into the
    ''' ByRef argument and opens it, returning False and logging the message if Open fails.
    ''' </summary>
    Public Function OpenOLEDBConnection(ByRef dbConnection As OleDbConnection, ByVal DataSource As String) As Boolean
        Dim bRetVal As Boolean

        bRetVal = False
        Try
            ' Any connection object the caller passed in is replaced here without being closed.
            dbConnection = New OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " & DataSource)
            dbConnection.Open()
            bRetVal = True
        Catch ex As Exception
            bRetVal = False
            WriteToLog(0, ex.Message, FILENAME, "OpenOLEDBOLEDBConnection")
        End Try
        OpenOLEDBConnection = bRetVal
    End Function
    ''' <summary>
    ''' Runs SQLQuery through a data adapter into a new DataSet under the table name "ResultTable".
    ''' A failure is logged and returns False.
    ''' </summary>
    Public Function OpenOLEDBDataset(ByRef DataSetObject As DataSet, ByVal SQLQuery As String, ByRef dbConnection As OleDbConnection) As Boolean
        ' Declare
        Dim bRetVal As Boolean
        Dim daCommand As OleDbDataAdapter = Nothing

        bRetVal = False
        Try
            daCommand = New OleDbDataAdapter(SQLQuery, dbConnection)
            DataSetObject = New DataSet()
            ' Fill opens the connection itself when it is closed and closes it again afterwards,
            ' so a connection from OpenOLEDBConnection or a closed one both work.
            daCommand.Fill(DataSetObject, "ResultTable") ' OleDbDataAdapter fills the DataSet.
            bRetVal = True
        Catch ex As Exception
            bRetVal = False
            WriteToLog(0, ex.Message, FILENAME, "OpenOLEDBDataset")
        End Try
        OpenOLEDBDataset = bRetVal
    End Function
    ''' <summary>
    ''' Closes the connection unless it is already Closed and clears the ByRef reference. A Nothing
    ''' argument is ignored.
    ''' </summary>
    Public Sub CloseOLEDBConnection(ByRef dbConnection As OleDbConnection)
        Try
            If (dbConnection Is Nothing) Then Exit Sub
            If dbConnection.State <> System.Data.ConnectionState.Closed Then
                dbConnection.Close()
            End If
            dbConnection = Nothing
        Catch exp As Exception
            WriteToLog(0, exp.Message, FILENAME, "CloseOLEDBConnection")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the stored field list for a builtin report into strConsolidatedFieldsList. It returns
    ''' True only when a row exists, taking the first row if several classes were stored under the
    ''' same report ID.
    ''' </summary>
    Public Function GetConsolidatedFieldsForBuiltinReport(ByVal strReportID As String, ByVal strDBName As String, ByRef strConsolidatedFieldsList As String) As Boolean
        Dim objCn As Object = Nothing
        Dim objRs As Object = Nothing

        Try
            GetConsolidatedFieldsForBuiltinReport = False
            strConsolidatedFieldsList = String.Empty
            If OpenConnection(objCn, strDBName) Then
                If OpenRecordSet(objRs, "SELECT [Fields Value] FROM tblBuiltinReportFields WHERE [Report ID] = " & Quotes(strReportID), objCn, EvrenoConstants.CursorType.adOpenForwardOnly, EvrenoConstants.RecordsetLockType.adLockReadOnly, EvrenoConstants.CursorLocation.adUseServer) Then
                    If Not objRs.EOF Then
                        ' The value is the text saved by StoreBRItemDefaultFieldsInDB. A DBNull
                        ' stored value can't be assigned to the String output and is caught and
                        ' logged as an error.
                        strConsolidatedFieldsList = objRs("Fields Value").value
                        GetConsolidatedFieldsForBuiltinReport = True
                    End If
                    CloseRecordset(objRs)
                End If
                CloseConnection(objCn)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, FILENAME, "GetConsolidatedFieldsForBuiltinReport")
            GetConsolidatedFieldsForBuiltinReport = False
        Finally
            ' The Nothing checks make these calls skip entirely on the normal path, where the
            ' references were already cleared.
            If Not objRs Is Nothing Then CloseRecordset(objRs)
            If Not objCn Is Nothing Then CloseConnection(objCn)
        End Try
    End Function

    ' Function returns the  conditions for date field 
    ' It is used while Opening Insight Report.
    Public Function GetSQLDateRangeConditionforBR(ByRef strReportDatabaseName As String, ByRef strInsightReportItemID As String, ByRef strDomainName As String, ByRef strDateFieldName As String) As String
        Dim varInsightReportItemParamValue As Object
        Dim iParameterType As Short
        Dim strSQLDateRangeCondition As String

        strSQLDateRangeCondition = String.Empty
        varInsightReportItemParamValue = Nothing

        ' Get the from date .
        GetBRItemParamValueFromDB(strReportDatabaseName, strInsightReportItemID, "From", iParameterType, varInsightReportItemParamValue)

        ' Check whehter there is any value.
        If Not (IsNothing(varInsightReportItemParamValue)) Then
            ' Get the condition fo the date field
            strSQLDateRangeCondition = GetSQLDateFieldCondition(strDateFieldName, ">=", varInsightReportItemParamValue)

            ' The lookup resets the value to Nothing before reading "To", so a missing To row
            ' leaves only the >= condition.
            GetBRItemParamValueFromDB(strReportDatabaseName, strInsightReportItemID, "To", iParameterType, varInsightReportItemParamValue)
            'Check whether there is any value for the parameter to Date
            If Not (IsNothing(varInsightReportItemParamValue)) Then
                ' Append the date condition.
                strSQLDateRangeCondition = strSQLDateRangeCondition & " AND " & GetSQLDateFieldCondition(strDateFieldName, "<=", varInsightReportItemParamValue)
            End If
        End If

        GetSQLDateRangeConditionforBR = strSQLDateRangeCondition

    End Function


    ''' <summary>
    ''' Moves strField so it sits directly after strInsertAfterField, replacing arrFields with the
    ''' reordered array. Example: A,B,C,D with A moved after C gives B,C,A,D. The array is unchanged
    ''' when strField is absent.
    ''' </summary>
    Public Sub RearrangeFields(ByRef arrFields As Object(), ByVal strField As String, ByVal strInsertAfterField As String)

        Dim intInsertAfterFldIndex As Short
        Dim lstBRFields As System.Collections.Generic.List(Of Object) = New System.Collections.Generic.List(Of Object)(arrFields)
        Try
            If lstBRFields.Contains(strField) Then
                ' Removing first means the index of the anchor is taken after the shift, which is
                ' why the insert position is that index plus 1.
                lstBRFields.Remove(strField)
                ' If the anchor field isn't found, IndexOf gives -1 and the field is inserted at
                ' position 0, the front of the list.
                intInsertAfterFldIndex = CShort(lstBRFields.IndexOf(strInsertAfterField))
                lstBRFields.Insert(intInsertAfterFldIndex + 1, strField)
                arrFields = lstBRFields.ToArray()

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, FILENAME, "RearrangeFields")
        Finally
            lstBRFields = Nothing
        End Try
    End Sub


    Public Sub CreateSchemaAttributeCollectionTable(ByVal objCn As Object)
        ' Creates the schema-attribute table on the given connection. With no checks or handler, a
        ' closed connection or an existing table raises to the caller.
        objCn.execute("Create table [tblSchemaAttributes] ([DomainName] Text(25), [HostName] Text(255), [TargetHostName] Text(255), [Attribute Name] Text(255))", , EvrenoConstants.ExecuteOptions.adExecuteNoRecords)
    End Sub


End Module
End Namespace
