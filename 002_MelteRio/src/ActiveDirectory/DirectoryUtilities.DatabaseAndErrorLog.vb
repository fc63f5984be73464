' Opens late-bound ADODB connections and recordsets on a Jet OLE DB database, writes error rows
' and report-status rows into it, and appends timestamped error lines to a text log. Callers open
' a connection with OpenConnection, open a recordset on it with OpenRecordSet, and release both
' with CloseRecordset and CloseConnection. The error and status routines follow that order to
' insert one row into tblError or tblStatus. The module has no fields: connection and recordset
' objects travel through ByRef parameters, so each helper can create, reuse or clear the caller's
' variable. Failures in the open and write routines are passed to WriteToLog, which adds a banner
' when the log file is not there yet.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports EVRENOManager60
Namespace ActiveDirectory
Partial Module AdHelper
#Region " Database Operation for Registry file "
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'This function will open a connection for the given database
    'and It will return whether the connection was opened
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function OpenConnection(ByRef objConnection As Object, ByVal strDatabaseName As String) As Boolean
        ' Any failure, such as a wrong path or a missing provider, jumps to SubError, which logs
        ' it and returns False.
        On Error GoTo SubError

        OpenConnection = False

        ' A new connection is created only when the caller passes Nothing. An object passed in is
        ' reused and reconfigured, and through ByRef the caller receives whichever object was
        ' used.
        If objConnection Is Nothing Then
            objConnection = CreateObject("ADODB.Connection")
        End If

        If Not objConnection Is Nothing Then
            With objConnection
                ' The provider must be set before Open, and the database name is used as the whole
                ' connection string, so it is expected to be a Jet database file path.
                .Provider = "Microsoft.Jet.OLEDB.4.0"
                .Open(strDatabaseName)
            End With
            OpenConnection = True
            ' Leaving here skips the error handler; ExitSub is reached only through Resume after
            ' an error.
            Exit Function
        End If

ExitSub:
        Exit Function
SubError:
        OpenConnection = False
        Call WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "OpenConnection")
        Resume ExitSub
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''
    'Close the database connection
    '''''''''''''''''''''''''''''''''''''''''''''
    Public Sub CloseConnection(ByRef objConnection As Object)
        On Error GoTo SubError
        If objConnection Is Nothing Then Exit Sub
        ' State 1 is ADO's adStateOpen, so only an open connection is closed.
        If objConnection.state = 1 Then
            objConnection.Close()
        End If
        ' Clearing the ByRef variable lets callers test Is Nothing afterwards, which is how the
        ' ExitSub blocks in the error routines avoid closing twice.
        objConnection = Nothing
ExitSub:
        Exit Sub
SubError:
        ' Resume Next swallows any error, so this sub never raises to its caller.
        Resume Next
    End Sub
    '''''''''''''''''''''''''''''''''''''''''''''
    'Open the given query in data connection
    ''''''''''''''''''''''''''''''''''''''''''''''
    Public Function OpenRecordSet(ByRef objRecordset As Object, _
                                  ByVal strQuery As String, _
                                  ByRef objConnection As Object, _
                                  Optional ByVal CursorType As DirectoryConstants.CursorType = DirectoryConstants.CursorType.adOpenDynamic, _
                                  Optional ByVal LockType As DirectoryConstants.LockType = DirectoryConstants.LockType.adLockPessimistic, _
                                    Optional ByVal CursorLocation As DirectoryConstants.CursorLocation = DirectoryConstants.CursorLocation.adUseServer) As Boolean
        On Error GoTo SubError
        OpenRecordSet = True

        If objRecordset Is Nothing Then
            objRecordset = CreateObject("ADODB.Recordset")
        End If

        If Not objRecordset Is Nothing Then
            With objRecordset
                ' Lock type, cursor type and cursor location can only be changed while the
                ' recordset is closed, so they are set before Open. By default the recordset uses
                ' a dynamic cursor, pessimistic locking and a server-side cursor.
                .LockType = LockType
                .CursorType = CursorType
                .CursorLocation = CursorLocation
                ' The connection should already be open through OpenConnection, because the query
                ' runs on it directly.
                .ActiveConnection = objConnection
                .Open(strQuery)
            End With
        End If

ExitSub:
        Exit Function
SubError:
        OpenRecordSet = False
        Call WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "OpenRecordset")
        ' A second log entry stores the failing SQL text in the message column, so the log shows
        ' which query failed next to the ADO error description.
        Call WriteToLog(Err.Number, strQuery, "mGlob-DataCom", "OpenRecordset")
        Resume ExitSub
    End Function
    '''''''''''''''''''''''''''''''''''''''''''
    'Closes the given recordset object
    ''''''''''''''''''''''''''''''''''''''''''''
    Public Sub CloseRecordset(ByRef objRecordset As Object, _
                        Optional ByRef blnSetNothing As Boolean = True)
        On Error GoTo SubError

        If objRecordset Is Nothing Then Exit Sub

        ' Only an open recordset is closed, so a recordset that is already closed or was never
        ' opened does not raise an error.
        If objRecordset.state = 1 Then
            objRecordset.Close()
            If Err.Number <> 0 Then
                objRecordset.CancelUpdate()
            End If
        End If
        ' Passing False keeps the caller's reference to the closed recordset, and OpenRecordSet
        ' will then reuse that object instead of creating a new one.
        If blnSetNothing = True Then
            objRecordset = Nothing
        End If

ExitSub:
        Exit Sub
SubError:
        Resume Next
    End Sub
    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Writes the given error information in the error log
    ''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub WriteToLog(ByVal aErrorNumber As Integer, _
                                 ByVal aErrorMessage As String, _
                                 ByVal aObjectName As String, _
                                 ByVal aFunctionName As String)
        ' Logging errors are swallowed so that the error handlers that call this sub cannot fail a
        ' second time.
        On Error Resume Next
        Dim blnLogFileHeader As Boolean
        Dim intNumber As Short
        Dim i As Short

        ' Dir returns an empty string when no file matches. The attribute mask also matches
        ' read-only, hidden and system files, so such a log still counts as existing and the
        ' banner is not written again.
        If Len(Dir(CurrentPath("EVRENOErrorLog.Log"), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then
            blnLogFileHeader = True
        Else
            blnLogFileHeader = False
        End If

        ' FreeFile gives an unused file number, and Append mode creates the file if it is missing,
        ' so the banner check above decides the header alone.
        intNumber = FreeFile

        FileOpen(intNumber, CurrentPath("EVRENOErrorLog.Log"), OpenMode.Append)

        If blnLogFileHeader Then
            PrintLine(intNumber, Space(24) & "Admin Report Kit for Active Directory (EVRENO) v8.5" & Space(1) & "Error Log")
            PrintLine(intNumber, "-----------------------------------------------------------------------------------------------------------")
            PrintLine(intNumber, "Copyright (c) 2006-2014 Pelvera Software Systems Private Limited. All Rights Reserved.")
            PrintLine(intNumber, "-----------------------------------------------------------------------------------------------------------")
        End If

        ' The padding lines up the error number in a column. For example, "mGlob-DataCom" plus "-"
        ' plus "OpenConnection" is 28 characters, so i is 62, and 3 + 28 + 62 puts the number 93
        ' characters after the timestamp. A name longer than 90 makes i negative, Space then
        ' fails, and Resume Next skips that whole line of output.
        i = 90 - Len(aObjectName & "-" & aFunctionName)
        ' Print without a line end keeps the MM-DD-YYYY date, the time and the message on one
        ' line, and the PrintLine below ends it.
        Print(intNumber, VB6.Format(Month(Now), "0#") & "-" & VB6.Format(DateAndTime.Day(Now), "0#") & "-" & VB6.Format(Year(Now), "####"))
        Print(intNumber, " " & VB6.Format(Hour(Now), "0#") & ":" & VB6.Format(Minute(Now), "0#") & ":" & VB6.Format(Second(Now), "0#"))
        PrintLine(intNumber, Space(3) & aObjectName & "-" & aFunctionName & Space(i) & aErrorNumber & vbTab & aErrorMessage)
        ' The file is closed after every entry, so each call reopens it and the number from
        ' FreeFile is released again.
        FileClose(intNumber)
    End Sub
    ''' <summary>
    ''' Writes the same banner and timestamp as WriteToLog, but the fields are tab-separated and the
    ''' line also holds the target host and the failing item's description.
    ''' </summary>
    Private Sub WriteTargetErrorToLog(ByVal strTargetHostName As String, ByVal lngErrNumber As Integer, ByVal strErrMessage As String, ByVal strErrorItemDesc As String, ByVal strObjectName As String, ByVal strFunctionName As String)
        On Error Resume Next
        Dim blnLogFileHeader As Boolean
        Dim intNumber As Short
        Dim i As Short

        If Len(Dir(CurrentPath("EVRENOErrorLog.Log"), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then
            blnLogFileHeader = True
        Else
            blnLogFileHeader = False
        End If

        intNumber = FreeFile

        FileOpen(intNumber, CurrentPath("EVRENOErrorLog.Log"), OpenMode.Append)

        If blnLogFileHeader Then
            PrintLine(intNumber, Space(24) & "Admin Report Kit for Active Directory (EVRENO) v8.5" & Space(1) & "Error Log")
            PrintLine(intNumber, "-----------------------------------------------------------------------------------------------------------")
            PrintLine(intNumber, "Copyright (c) 2006-2014 Pelvera Software Systems Private Limited. All Rights Reserved.")
            PrintLine(intNumber, "-----------------------------------------------------------------------------------------------------------")
        End If

        i = 90 - Len(strObjectName & "-" & strFunctionName & Space(8) & strTargetHostName)

        Print(intNumber, VB6.Format(Month(Now), "0#") & "-" & VB6.Format(DateAndTime.Day(Now), "0#") & "-" & VB6.Format(Year(Now), "####"))
        Print(intNumber, " " & VB6.Format(Hour(Now), "0#") & ":" & VB6.Format(Minute(Now), "0#") & ":" & VB6.Format(Second(Now), "0#"))
        PrintLine(intNumber, Space(3) & strObjectName & "-" & strFunctionName & vbTab & strTargetHostName & vbTab & lngErrNumber & vbTab & strErrMessage & vbTab & strErrorItemDesc)

        FileClose(intNumber)
    End Sub
    'This function will set errors for a reporting request
    Public Sub SetErrorInfo(ByVal strReportDBName As String, _
                            ByVal strHostName As String, _
                            ByVal strTargetHostName As String, _
                            ByVal strReportID As String, _
                            ByVal strErrorItemDesc As String, _
                            ByVal lngErrorNumber As Integer, _
                            ByVal strErrorMessage As String, _
                            ByVal strModuleName As String, _
                            ByVal strFunctionName As String)
        On Error GoTo SubError
        Dim objConnection As Object
        Dim objRecordset As Object

        objConnection = Nothing
        objRecordset = Nothing

        ' The text log is written first, so the error is kept even if the database insert below
        ' fails.
        WriteTargetErrorToLog(strTargetHostName, lngErrorNumber, strErrorMessage, strErrorItemDesc, strModuleName, strFunctionName)

        If OpenConnection(objConnection, strReportDBName) Then
            ' The condition 1=2 matches no rows, which opens an empty recordset that still has
            ' tblError's columns, so AddNew can append a row without reading existing data. The
            ' cursor is forward-only with optimistic locking.
            If OpenRecordSet(objRecordset, "Select * from [tblError] where 1=2", objConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                objRecordset.AddNew()
                objRecordset.Item("Src") = strHostName
                objRecordset.Item("TargetHost") = strTargetHostName
                objRecordset.Item("ReportName") = strReportID
                objRecordset.Item("ErrorNumber") = lngErrorNumber
                objRecordset.Item("ErrorItemName") = strErrorItemDesc
                objRecordset.Item("ErrorMessage") = strErrorMessage
                ' Update commits the new row, and CloseRecordset then sets objRecordset to
                ' Nothing.
                objRecordset.Update()
                Call CloseRecordset(objRecordset)
            End If
            ' On the normal path both variables are Nothing by now, so the ExitSub checks skip a
            ' second close. They matter when an error jumps out between the open and close calls.
            Call CloseConnection(objConnection)
        End If

ExitSub:
        If Not objConnection Is Nothing Then
            Call CloseConnection(objConnection)
        End If
        If Not objRecordset Is Nothing Then
            Call CloseRecordset(objRecordset)
        End If
        Exit Sub
SubError:
        Call WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "SetErrorInfo")
        ' Resume ExitSub clears the error and runs the cleanup block, so the caller never sees the
        ' failure.
        Resume ExitSub

    End Sub
    ''' <summary>
    ''' Works like SetErrorInfo, but the third identifier is stored in the TableName column instead
    ''' of ReportName.
    ''' </summary>
    Public Sub SetErrorInfoForPowerSearch(ByVal strReportDBName As String, _
                           ByVal strHostName As String, _
                           ByVal strTargetHostName As String, _
                           ByVal strReportTableName As String, _
                           ByVal strErrorItemDesc As String, _
                           ByVal lngErrorNumber As Integer, _
                           ByVal strErrorMessage As String, _
                           ByVal strModuleName As String, _
                           ByVal strFunctionName As String)
        On Error GoTo SubError
        Dim objConnection As Object
        Dim objRecordset As Object

        objConnection = Nothing
        objRecordset = Nothing

        WriteTargetErrorToLog(strTargetHostName, lngErrorNumber, strErrorMessage, strErrorItemDesc, strModuleName, strFunctionName)

        If OpenConnection(objConnection, strReportDBName) Then
            If OpenRecordSet(objRecordset, "Select * from [tblError] where 1=2", objConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                objRecordset.AddNew()
                objRecordset.Item("Src") = strHostName
                objRecordset.Item("TargetHost") = strTargetHostName
                objRecordset.Item("TableName") = strReportTableName
                objRecordset.Item("ErrorNumber") = lngErrorNumber
                objRecordset.Item("ErrorItemName") = strErrorItemDesc
                objRecordset.Item("ErrorMessage") = strErrorMessage
                objRecordset.Update()
                Call CloseRecordset(objRecordset)
            End If
            Call CloseConnection(objConnection)
        End If

ExitSub:
        If Not objConnection Is Nothing Then
            Call CloseConnection(objConnection)
        End If
        If Not objRecordset Is Nothing Then
            Call CloseRecordset(objRecordset)
        End If
        Exit Sub
SubError:
        Call WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "SetErrorInfoForPowerSearch")
        Resume ExitSub

    End Sub
    'This function will set the report collection status
    Public Sub SetReportCollectionStatus(ByRef strDomainName As String, _
                                         ByRef strHostName As String, _
                                         ByRef strReportID As String, _
                                         ByRef strReportName As String, _
                                         ByRef strReportDBName As String, _
                                         ByRef strStatus As String)
        On Error GoTo SubError
        Dim objConnection As Object

        objConnection = Nothing
        ' The connection is created here, so OpenConnection reuses this object rather than
        ' creating another.
        objConnection = CreateObject("ADODB.Connection")
        If OpenConnection(objConnection, strReportDBName) Then
            ' Option 128 is ADO's adExecuteNoRecords, which tells the provider that the insert
            ' returns no rows. Each value is passed through Quotes before it is put into the SQL
            ' text.
            objConnection.Execute("Insert into tblStatus " & _
                                  "([DomainName], [HostName], [ReportID], [ReportName], [ReportStatus]) " & _
                                   "Values(" & Quotes(strDomainName) & "," & _
                                              Quotes(strHostName) & "," & _
                                              Quotes(strReportID) & "," & _
                                              Quotes(strReportName) & "," & _
                                              Quotes(strStatus) & ")", , 128S)
            Call CloseConnection(objConnection)
        End If

ExitSub:
        If Not objConnection Is Nothing Then
            Call CloseConnection(objConnection)
        End If

        Exit Sub
SubError:
        Call WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "SetReportCollectionStatus")
        Resume ExitSub

    End Sub
    Public Sub SetReportCollectionStatusForPowerSearch(ByRef strDomainName As String,
                                         ByRef strHostName As String,
                                         ByRef strReportDBName As String,
                                         ByRef strTableName As String,
                                         ByRef strStatus As String)

        Dim objConnection As Object
        objConnection = Nothing
        ' This routine uses Try/Catch instead of On Error. Finally always calls CloseConnection,
        ' and after a successful close that call returns at once because the variable is already
        ' Nothing.
        Try

            If OpenConnection(objConnection, strReportDBName) Then
                objConnection.Execute("Insert into tblStatus " &
                                      "([DomainName], [HostName], [TableName], [ReportStatus]) " &
                                       "Values(" & Quotes(strDomainName) & "," &
                                                  Quotes(strHostName) & "," &
                                                  Quotes(strTableName) & "," &
                                                  Quotes(strStatus) & ")", , 128S)
                Call CloseConnection(objConnection)

            End If
        Catch ex As Exception
            ' The error is shown to the user as well as logged. Err.Number here is set from the
            ' caught exception, because Visual Basic fills the Err object on entering a Catch
            ' block.
            MsgBox(ex.Message)
            Call WriteToLog(Err.Number, ex.Message, "mGlob-DataCom", "SetReportCollectionStatusForPowerSearch")
        Finally
            Call CloseConnection(objConnection)

        End Try


    End Sub
    Public Function GetOSVersion(ByRef strHostName As String, ByRef lngClientHWND As Integer) As Integer
        On Error GoTo SubError

        Dim objADInfo As Object
        Dim intOSVersion As Integer

        ' A blank or whitespace-only host name and any error both return 0, so 0 means no version
        ' was obtained.
        GetOSVersion = 0
        If Len(Trim(strHostName)) = 0 Then
            Exit Function
        End If
        ' The component is late-bound COM. The window handle and the shared log file path are
        ' given before the query, so it can report its own errors into the same log.
        objADInfo = CreateObject("EVRENO60Support.ADInfo")
        objADInfo.ClientWindowHandle = lngClientHWND
        objADInfo.ErrorLogFileName = CurrentPath("EVRENOErrorLog.Log")

        intOSVersion = objADInfo.GetOSVersion(strHostName)

        objADInfo = Nothing
        GetOSVersion = intOSVersion
        Exit Function
SubError:
        Call WriteToLog(Err.Number, Err.Description, "mGlob-DataCom", "GetOSVersion")
        GetOSVersion = 0
    End Function
    Public Function IsCriticalErrorCode(ByVal lngErrorCode As Integer) As Boolean

        IsCriticalErrorCode = False

        ' Returns True only for these six codes, written as signed 32-bit values. Any other code,
        ' including 0, returns False.
        If lngErrorCode = -2147016646 Or _
           lngErrorCode = -2147016689 Or _
           lngErrorCode = -2147016672 Or _
           lngErrorCode = -2147023570 Or _
           lngErrorCode = -2147016671 Or _
           lngErrorCode = -2147016670 Then
            IsCriticalErrorCode = True
        End If
    End Function
#End Region

End Module
End Namespace
