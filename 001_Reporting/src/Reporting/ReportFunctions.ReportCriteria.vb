' Saves, loads, validates and deletes named report filter criteria through a late-bound
' filter-criteria object. It also records in the tblReportFilterCriteria table of the settings
' file which criteria name belongs to a report ID, a report type and an optional task name. Each
' object-backed function creates a fresh object and calls Initialize with the current path and the
' error log path before any other call; if Initialize fails, the function returns False. Errors
' jump to a handler that logs them and resumes at a shared exit label, where cleanup runs and the
' result is returned. The module also keeps an in-memory evaluation domain list whose length is
' published to a shared counter, builds criteria file names from report types, and reads report
' database paths from a permissions header database.
Namespace Reporting
Partial Module ReportFunctions

    'Function to save report criteria
    Function SaveReportCriteria(ByRef objReportCriteriaInfo As ReportDefinition) As Boolean
        ' Any runtime error, including one raised inside the criteria object, goes to Err_Handler,
        ' which logs it and forces the result to False.
        On Error GoTo Err_Handler
        Dim iReportType As Short
        Dim blnResult As Boolean
        Dim varReportCriteria As Object = Nothing
        Dim strFilterCriteriaName, strReportID As String
        Dim objReportCriteria As Object = Nothing
        ' A Nothing definition, a failed Initialize, or an empty or Nothing filter name each skip
        ' the save, so blnResult keeps its default of False.
        If Not objReportCriteriaInfo Is Nothing Then
            objReportCriteria = New EvreVik.RptFilterCriteria
            'Initialize the object
            If objReportCriteria.Initialize(EVRENOManager60.Support.Common.CurrentPath(String.Empty), EVRENOManager60.Support.Common.CurrentPath("EVRENOErrorLog.Log")) Then
                strFilterCriteriaName = objReportCriteriaInfo.FilterCriteriaName
                If Not String.IsNullOrEmpty(strFilterCriteriaName) Then
                    varReportCriteria = objReportCriteriaInfo.ReportCriteria
                    iReportType = objReportCriteriaInfo.ReportType
                    strReportID = objReportCriteriaInfo.ReportID
                    'Save the report filter criteria
                    blnResult = objReportCriteria.SaveFilterCriteria(strFilterCriteriaName, strReportID, iReportType, varReportCriteria)
                End If
            End If
        End If
' Reached after normal flow and also after an error through Resume, so the cleanup and the return
' below run on both paths.
Resume_Next:
        ' Clearing the local variable does not touch the ReportCriteria property of the caller's
        ' definition.
        If Not IsNothing(varReportCriteria) Then varReportCriteria = Nothing
        'Return the result
        SaveReportCriteria = blnResult

        ' Exits here so that the success path does not fall into the error handler.
        Exit Function

Err_Handler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "SaveReportCriteria", "")
        blnResult = False
        Resume Resume_Next

    End Function


    ''' <summary>
    ''' Fills varReportCriteria with the criteria stored under strFilterCriteriaName, in the
    ''' requested output format and with the given processing flags. All four values are passed
    ''' unchanged to GetFilterCriteria, and the function returns True only when that call reports
    ''' success. The wait cursor is reset at the exit label, so it is restored even after an error.
    ''' </summary>
    Function GetReportFilterCriteria(ByVal strFilterCriteriaName As String, ByVal DesiredFormat As SavedFilterManager.ConditionOutputFormat, ByVal iFilterConditionProcessingFlags As Short, ByRef varReportCriteria As Object) As Boolean
        On Error GoTo Err_Handler
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' Assigning Nothing to a Boolean gives False, so the function fails unless the retrieval
        ' succeeds.
        Dim blnResult As Boolean = Nothing
        Dim objReportCriteria As Object = New EvreVik.RptFilterCriteria
        'Initialize the object
        If objReportCriteria.Initialize(EVRENOManager60.Support.Common.CurrentPath(String.Empty), EVRENOManager60.Support.Common.CurrentPath("EVRENOErrorLog.Log")) Then
            'Get the report criteria
            blnResult = objReportCriteria.GetFilterCriteria(strFilterCriteriaName, DesiredFormat, iFilterConditionProcessingFlags, varReportCriteria)
        End If
Resume_Next:
        objReportCriteria = Nothing
        GetReportFilterCriteria = blnResult
        ' Runs after the error path as well, so the cursor never stays as a wait cursor.
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Exit Function

Err_Handler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "GetReportFilterCriteria", "")
        blnResult = False
        Resume Resume_Next

    End Function

    'Function to set information in the report criteria info table
    Function SetReportCriteriaInfo(ByVal strTaskName As String, ByVal strReportID As String, ByVal iReportType As Short, ByVal strFilterCriteriaName As String) As Boolean
        On Error GoTo Err_Handler
        Dim blnResult As Boolean
        Dim objADODBConnection As Object = Nothing
        Dim objADORecordset As Object = Nothing
        ' Zap runs on every call, before the name check, with a condition built only from the
        ' report ID and the report type; the task name does not appear in this condition.
        Call Zap("tblReportFilterCriteria", EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src"), "[Report ID] = " & Quotes(strReportID) & " AND [Report Type] = " & iReportType)
        ' A blank or whitespace-only name skips the insert but still returns True.
        If Not String.IsNullOrEmpty(Trim(strFilterCriteriaName)) Then
            'Open the Database File Path List table of the Settings Database
            If OpenConnection(objADODBConnection, EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src")) = True Then
                ' The condition 1=2 matches no rows, so the recordset opens empty with the table's
                ' columns, ready for AddNew.
                If OpenRecordSet(objADORecordset, "SELECT * FROM tblReportFilterCriteria WHERE 1=2", objADODBConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockOptimistic, ReportConstants.CursorLocation.adUseServer, True) = True Then
                    'Add a new row in the table
                    objADORecordset.AddNew()
                    'Save report filter name, report type, report ID and filter date to the table
                    If Not String.IsNullOrEmpty(strTaskName) Then
                        ' When no task name is given, this column is not assigned on the new row.
                        objADORecordset("Task Name") = strTaskName
                    End If
                    objADORecordset("Report ID") = strReportID
                    objADORecordset("Report Type") = iReportType
                    objADORecordset("Filter Criteria Name") = strFilterCriteriaName
                    'Update the recordset
                    objADORecordset.Update()
                    ' Set only after Update returns; an error in AddNew or Update jumps to the
                    ' handler while blnResult is still False.
                    blnResult = True
                End If
            End If

        Else
            blnResult = True
        End If
' The recordset and the connection are closed on every path, including after an error.
Resume_Next:
        'Close recordset
        Call CloseRecordset(objADORecordset, True)
        'Close the connection
        Call CloseConnection(objADODBConnection)
        'Return the result
        SetReportCriteriaInfo = blnResult

        Exit Function

Err_Handler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "SetReportCriteriaInfo", "")
        Resume Resume_Next

    End Function

    ''' <summary>
    ''' Looks up the filter criteria name linked to a report ID, a report type and a task name. It
    ''' returns the name through strFilterCriteriaName and returns True when a row is found. The
    ''' output is cleared first, so callers get an empty string when nothing matches.
    ''' </summary>
    Function GetReportCriteriaInfo(ByVal strTaskName As String, ByVal strReportID As String, ByVal iReportType As Short, ByRef strFilterCriteriaName As String) As Boolean
        On Error GoTo Err_Handler
        Dim blnResult As Boolean
        Dim objADODBConnection As Object = Nothing
        Dim objADORecordset As Object = Nothing
        Dim strSQL, strSQL1 As String
        'Assign a blank string to the filter criteria name variable
        strFilterCriteriaName = String.Empty
        'Set SQL for retrieving filter criteria name
        strSQL = "SELECT [Filter Criteria Name] FROM tblReportFilterCriteria WHERE [Report ID] = " & Quotes(strReportID) & " AND [Report Type] = " & iReportType
        'Set task name if specified
        If Not String.IsNullOrEmpty(strTaskName) Then
            strSQL1 = " AND [Task Name] = " & Quotes(strTaskName)
        Else
            strSQL1 = " AND [Task Name] IS NULL"
        End If
        'Add this to original SQL
        strSQL = strSQL & strSQL1
        'OPen the database and get the table
        If OpenConnection(objADODBConnection, EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src")) = True Then
            If OpenRecordSet(objADORecordset, strSQL, objADODBConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseServer, True) = True Then
                'If the recordset is not empty, then
                If Not objADORecordset.EOF Then
                    'Save the value of filter criteria name
                    strFilterCriteriaName = CStr(objADORecordset("Filter Criteria Name").Value)
                    'Mark success
                    blnResult = True
                End If
            End If
        End If
Resume_Next:
        'Close recordset
        Call CloseRecordset(objADORecordset, True)
        'Close the connection
        Call CloseConnection(objADODBConnection)
        'Return the result
        GetReportCriteriaInfo = blnResult

        Exit Function

Err_Handler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "GetReportCriteriaInfo", "")
        Resume Resume_Next
    End Function

    ''' <summary>
    ''' Asks the criteria object whether varReportCriteria is valid for varFieldList. varErrorInfo
    ''' is written only on an error: it becomes a two-element array holding the error number and the
    ''' description. A plain invalid result leaves it untouched, so callers can tell the two cases
    ''' apart.
    ''' </summary>
    Function IsValidReportCriteria(ByRef varReportCriteria As Object, ByRef varFieldList As Object, ByRef varErrorInfo As Object) As Boolean
        On Error GoTo Err_Handler
        Dim blnResult As Boolean
        Dim objReportCriteria As Object = New EvreVik.RptFilterCriteria
        'Initialize the object
        If objReportCriteria.Initialize(EVRENOManager60.Support.Common.CurrentPath(String.Empty), EVRENOManager60.Support.Common.CurrentPath("EVRENOErrorLog.Log")) Then
            'Check for proper report criteria set
            blnResult = objReportCriteria.IsValidateReportCriteria(varReportCriteria, varFieldList)
        End If
Resume_Next:
        objReportCriteria = Nothing
        'Return the result
        IsValidReportCriteria = blnResult

        Exit Function

Err_Handler:
        Dim iErrNumber As Integer
        Dim strErrDescription As String
        ' The error number and description are captured once and used for both the error array and
        ' the log entry.
        iErrNumber = Err.Number
        strErrDescription = Err.Description
        ' ReDim replaces whatever varErrorInfo held with a new array whose indexes are 0 and 1.
        ReDim varErrorInfo(1)
        varErrorInfo(0) = iErrNumber
        varErrorInfo(1) = strErrDescription
        StartupHelpers.WriteToLog(iErrNumber, strErrDescription, "mFunctions", "IsValidReportCriteria", "")
        blnResult = False
        Resume Resume_Next

    End Function

    ''' <summary>
    ''' Removes the criteria stored under strFilterCriteriaName through the criteria object; the
    ''' result is True only when both Initialize and DeleteFilterCriteria succeed.
    ''' </summary>
    Function DeleteReportFilterCriteria(ByVal strFilterCriteriaName As String) As Boolean
        On Error GoTo Err_Handler
        Dim blnResult As Boolean = Nothing
        Dim objReportCriteria As Object = New EvreVik.RptFilterCriteria
        'Initialize the object
        If objReportCriteria.Initialize(EVRENOManager60.Support.Common.CurrentPath(String.Empty), EVRENOManager60.Support.Common.CurrentPath("EVRENOErrorLog.Log")) Then
            'Delete the report filter criteria
            blnResult = objReportCriteria.DeleteFilterCriteria(strFilterCriteriaName)
        End If
Resume_Next:
        objReportCriteria = Nothing
        DeleteReportFilterCriteria = blnResult
        Exit Function

Err_Handler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "DeleteReportFilterCriteria", "")
        blnResult = False
        Resume Resume_Next

    End Function
    'Get application evalation domain list
    Function GetAppEvalDomainList(ByRef varEvaluationDomainList As Object) As Boolean
    End Function

    ''' <summary>
    ''' Returns True when strDomainName matches any element of varEvalDomainList, comparing in
    ''' lowercase, so case is ignored. A blank name or a Nothing list returns False. The loop does
    ''' not stop at the first match, but later elements can only leave the result True. An error
    ''' raised during the loop is logged, and the value already assigned is returned.
    ''' </summary>
    Function LookupEvaluationDomainList(ByVal strDomainName As String, ByRef varEvalDomainList As Object) As Boolean
        On Error GoTo Err_Handler
        Dim iNumActions As Short
        LookupEvaluationDomainList = False
        If Not String.IsNullOrEmpty(Trim(strDomainName)) Then
            If Not IsNothing(varEvalDomainList) Then
                For iNumActions = 0 To UBound(varEvalDomainList)
                    If LCase(strDomainName) = LCase(varEvalDomainList(iNumActions)) Then
                        LookupEvaluationDomainList = True
                    End If
                Next
            End If
        End If
Resume_Next:
        'Return the result
        Exit Function

Err_Handler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "LookupEvaluationDomainList", "")
        Resume Resume_Next

    End Function

    'Update evaluation domain list
    Function UpdateAppEvalDomainList(ByRef varAppEvaluationDomainList As Object, ByVal strDomainName As String) As Boolean
        ' Appends strDomainName to the list, creating a one-element array when the list is
        ' Nothing, and then publishes the new length through SetAppEvalDomainCount. Duplicates are
        ' not checked, and blank names leave both the list and the count unchanged. For example, a
        ' list with upper bound 2 grows to upper bound 3, the name goes to index 3, and the count
        ' becomes 4.
        Dim iNumActions As Short
        If Not String.IsNullOrEmpty(Trim(strDomainName)) Then
            If IsNothing(varAppEvaluationDomainList) Then
                iNumActions = 0
                ReDim varAppEvaluationDomainList(iNumActions)
                varAppEvaluationDomainList(iNumActions) = strDomainName
            Else
                iNumActions = UBound(varAppEvaluationDomainList)
                ' Preserve keeps the existing entries while the upper bound grows by one.
                ReDim Preserve varAppEvaluationDomainList(iNumActions + 1)
                varAppEvaluationDomainList(iNumActions + 1) = strDomainName
            End If
            If Not IsNothing(varAppEvaluationDomainList) Then
                Call SetAppEvalDomainCount(UBound(varAppEvaluationDomainList) + 1)
            End If
        End If
    End Function

    'Function to set the value of global variable giAppEvaluationDomainCount
    Function SetAppEvalDomainCount(ByVal iDomainCount As Short) As Boolean
        ' Only positive counts are stored; zero or a negative count leaves
        ' giAppEvaluationDomainCount unchanged and returns False.
        If iDomainCount > 0 Then
            ReportConstants.giAppEvaluationDomainCount = iDomainCount
            SetAppEvalDomainCount = True
        Else
            SetAppEvalDomainCount = False
        End If
    End Function


    'Function to get the output file name. Based on the value of
    'strReportType, the value of strOutputFileName is returned

    Private Function BuildCriteriaFileName(ByVal strReportID As String, ByVal strReportType As String, ByVal strDomainName As String, _
        ByRef strOutputFileName As String) As Boolean
        ' Builds the name from the report ID, the domain and a suffix chosen by the report type,
        ' compared in lowercase so case is ignored. For example, ID R1, type User and domain corp
        ' give R1-corp-users.ark. The tsreports case omits the domain and gives
        ' R1-terminalservice.ark. An unknown type returns False with an empty name.
        strOutputFileName = String.Empty
        BuildCriteriaFileName = True
        Select Case LCase(strReportType)
            Case "domain"
                strOutputFileName = strReportID & "-" & strDomainName & "-" & "domains" & ".ark"
            Case "organizationalunit"
                strOutputFileName = strReportID & "-" & strDomainName & "-" & "ous" & ".ark"
            Case "computeraccount"
                strOutputFileName = strReportID & "-" & strDomainName & "-" & "computers" & ".ark"
            Case "site"
                strOutputFileName = strReportID & "-" & strDomainName & "-" & "sites" & ".ark"
            Case "user"
                strOutputFileName = strReportID & "-" & strDomainName & "-" & "users" & ".ark"
            Case "group"
                strOutputFileName = strReportID & "-" & strDomainName & "-" & "groups" & ".ark"
            Case "contact"
                strOutputFileName = strReportID & "-" & strDomainName & "-" & "contacts" & ".ark"
            Case "rsopreport"
                strOutputFileName = strReportID & "-" & strDomainName & "-" & "rsop" & ".ark"
            Case "grouppolicyobject"
                strOutputFileName = strReportID & "-" & strDomainName & "-" & "gpos" & ".ark"
            Case "wmifilter"
                strOutputFileName = strReportID & "-" & strDomainName & "-" & "wmifilters" & ".ark"
            Case "passwordsettingsobject"
                strOutputFileName = strReportID & "-" & strDomainName & "-" & "psos" & ".ark"
            Case "startergpo"
                strOutputFileName = strReportID & "-" & strDomainName & "-" & "startergpos" & ".ark"
            Case "foreignsecurityprincipal"
                strOutputFileName = strReportID & "-" & strDomainName & "-" & "fsps" & ".ark"
            Case "schema"
                strOutputFileName = strReportID & "-" & strDomainName & "-" & "permissionsload" & ".ark"
            ' LCase("Security") evaluates to security, so this case matches in the same way as the
            ' literal cases.
            Case LCase("Security")
                strOutputFileName = strReportID & "-" & strDomainName & "-" & "quicksec" & ".ark"
            Case "tsreports"
                strOutputFileName = strReportID & "-" & "terminalservice" & ".ark"
            Case Else
                strOutputFileName = String.Empty
                BuildCriteriaFileName = False
        End Select
        'Return output file name
        Return BuildCriteriaFileName
    End Function


    ''' <summary>
    ''' Reads every Report Database Path Name recorded in the given header database for a domain, a
    ''' host and a report name, in path order, into varDatabasePathNameList. The list is set to
    ''' Nothing first, so it stays Nothing when no row matches or the query cannot be opened. The
    ''' function returns True only after at least one path has been read.
    ''' </summary>
    Function GetPermissionsReportDatabaseList(ByVal strReportID As String, ByVal strDomainName As String, ByVal strHostName As String, _
        ByVal strPermissionsReportHdrDBName As String, ByRef varDatabasePathNameList As Object) As Boolean
        On Error GoTo Err_Handler
        Dim blnResult As Boolean
        Dim iCtr As Short
        Dim objADODBConnection As Object = Nothing
        Dim objADORecordset As Object = Nothing
        If Not IsNothing(varDatabasePathNameList) Then varDatabasePathNameList = Nothing
        If OpenConnection(objADODBConnection, strPermissionsReportHdrDBName) = True Then
            ' A client-side cursor is requested so that RecordCount gives the row count needed to
            ' size the array before the loop.
            If OpenRecordSet(objADORecordset, "SELECT * FROM [tblReportInfo] WHERE [Domain Name] = " & Quotes(strDomainName) & _
                " AND [Host Name] = " & Quotes(strHostName) & " AND [Report Name] = " & Quotes(strReportID) & _
                " ORDER BY [Report Database Path Name]", objADODBConnection, ReportConstants.CursorType.adOpenForwardOnly, ReportConstants.LockType.adLockReadOnly, ReportConstants.CursorLocation.adUseClient, True) = True Then
                'If the recordset is not emtpy, then
                If Not objADORecordset.EOF Then
                    'Redim the arrays
                    varDatabasePathNameList = New Object(objADORecordset.RecordCount - 1) {}
                    'Add items to database path name array
                    iCtr = 0
                    Do While Not objADORecordset.EOF
                        varDatabasePathNameList(iCtr) = objADORecordset("Report Database Path Name").Value
                        iCtr = iCtr + 1
                        objADORecordset.MoveNext()
                    Loop
                    blnResult = True
                End If
            End If
        End If
Resume_Next:
        'Close recordset
        Call CloseRecordset(objADORecordset, True)
        'Close the connection
        Call CloseConnection(objADODBConnection)
        'Return the result
        GetPermissionsReportDatabaseList = blnResult

        Exit Function

Err_Handler:
        StartupHelpers.WriteToLog(Err.Number, Err.Description, "mFunctions", "GetPermissionsReportDatabaseList", "")
        blnResult = False
        Resume Resume_Next

    End Function

End Module
End Namespace
