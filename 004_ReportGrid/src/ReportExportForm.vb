Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports Pelvera.ReportServices

Partial Friend Class ReportExportForm
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Form state for one scheduled run. Load reads the task's host settings, the first Activated
    ''' event reads the export settings and runs every report, and the form then closes itself. All
    ''' work runs on the UI thread, so the labels and progress bar are repainted by hand.
    ''' </summary>
    Dim blnAcceptClose As Boolean
    Dim blnIsFirstActivation As Boolean
    Dim strDSObjectPath As String
    ''' <summary>
    ''' varObjTaskInfo is created in Load and filled there by GetTasksHostsInfo, then by
    ''' GetTaskExportSettings in Activated. It is passed ByRef to every collector and released in
    ''' FormClosed.
    ''' </summary>
    Dim varObjTaskInfo As ReportSettings
    Dim varActiveDirectoryList As Object
    ''' <summary>
    ''' Holds the query of the report being exported. Each collector clears and sets it before
    ''' calling the export routine, so it only reflects the latest report.
    ''' </summary>
    Dim mReportQuery As String = String.Empty
#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' This procedure is used to set focus to existing instance of window
    ''' </summary>
    ''' <param name="lnghWnd">This parameter indicate window handle</param>
    ''' <returns>This function returns the previously active window handle</returns>
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' Win32 SetActiveWindow. The handle is declared as a 32-bit Integer, so callers pass
    ''' Handle.ToInt32. The returned previous window is not used here.
    ''' </summary>
    Private Declare Function SetActiveWindow Lib "user32" (ByVal lnghWnd As Integer) As Integer

#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' This event handler is called when the form is activated
    ''' </summary>
    ''' <param name="eventSender">This parameter indicates event provider</param>
    ''' <param name="eventArgs">This parameter indicates event arguments</param>
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' Activated fires each time the window gains focus. The flag below limits the collection run
    ''' to the first activation.
    ''' </summary>
    Private Sub frmExporter_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        ' Under On Error Resume Next a failing step is skipped and the next one runs. Collection
        ' still starts when the settings read fails, and Close is always reached.
        On Error Resume Next

        ' blnAcceptClose is set True only in Load. If Activated arrives while it is still False,
        ' End stops the whole process at once, without raising the form's closing events.
        If blnAcceptClose = False Then
            End
        End If

        ' blnIsFirstActivation becomes True once the first activation has begun, so every later
        ' activation returns here.
        If blnIsFirstActivation Then Exit Sub
        blnIsFirstActivation = True

        varObjTaskInfo.TaskName = gstrCurrentTaskName
        Me.Refresh()

        ShowStatus("Retrieving settings...")
        ' Export settings must be read before collection. The collectors use ExportPath and
        ' ExportToTimeStampFolder, and the export routine uses ExportFormat and the e-mail fields.
        GetTaskExportSettings(gstrCurrentTaskName, varObjTaskInfo)

        ' Show and Refresh paint the window before the long synchronous collection, which keeps
        ' the message loop from running until it returns.
        Me.Show()
        Me.Refresh()
        CollectAllScheduledReports(varObjTaskInfo)
        ' The designer turns the control box off, so this Close is how the window goes away after
        ' a run.
        Me.Close()
    End Sub

#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' This event handler is called when form load completes
    ''' </summary>
    ''' <param name="eventSender">This parameter indicates event provider</param>
    ''' <param name="eventArgs">This parameter indicates event arguments</param>
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' Prepares the window and settings. The task must have at least one scheduled report, or the
    ''' process ends here.
    ''' </summary>
    Private Sub frmExporter_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        gblnEvalPeriodExpired = False

        varObjTaskInfo = New ReportSettings
        varObjTaskInfo.TaskName = gstrCurrentTaskName
        blnIsFirstActivation = False
        blnAcceptClose = True
        ' The start time shows the day as two digits, the full month name, a comma and the
        ' four-digit year, followed by the current time of day.
        lblStartTime.Text = VB6.Format(Today, "dd MMMM, yyyy") & Space(1) & TimeOfDay

        ' The 0 to 100 range is a placeholder until the report count is known below.
        pbrStatus.Minimum = 0
        pbrStatus.Maximum = 100
        pbrStatus.Value = 0

        ShowStatus("Initializing...")
        Me.Text = "EVRENO - Power Export Task - " & gstrCurrentTaskName

        ' Counts this task's rows in tblScheduledReports of the settings database. Quotes wraps
        ' the task name for the SQL text.
        Dim lngCount As Integer = GetRecordCount("tblScheduledReports", CurrentPath("EVRENOSettings.src", True), "[Task Name] = " & Quotes(gstrCurrentTaskName))
        ' With no scheduled reports, End terminates the process at once. Nothing is logged and the
        ' window never shows.
        ' An Azure AD task (report types 14 to 20) keeps its report in ServerSettings.XML instead.
        Dim blnAzureTask As Boolean = GetReportTypeForTask(gstrCurrentTaskName) >= EVRENOManager60.Support.Common.ReportTypeEnum.AzureUserReport
        If lngCount = 0 AndAlso Not blnAzureTask Then
            End
        End If
        ' Each report row advances the bar twice, once after collection and once after export, so
        ' 5 rows give a Maximum of 10.
        pbrStatus.Maximum = lngCount * 2
        ' Fills in the domain, domain controller, user name and password. An empty password also
        ' clears the user name.
        GetTasksHostsInfo(gstrCurrentTaskName, varObjTaskInfo)
        ' Without a domain controller the run logs its end here and closes, unless it is an Azure
        ' AD task. CollectAllScheduledReports also refuses to collect without one.
        If String.IsNullOrEmpty(varObjTaskInfo.DomainControllerName) AndAlso Not blnAzureTask Then
            WriteToLog(0, "DC name Empty.", "SCHEDULE", "Main", "")
            WriteToLog(0, "Schedule End: " & gstrCurrentTaskName, "SCHEDULE", "Main", "")
            Me.Close()
        Else
            lblDomainName.Text = varObjTaskInfo.DomainName
            lblDCName.Text = varObjTaskInfo.DomainControllerName

        End If
        ' Brings this window to the front. The handle is narrowed to match the Integer parameter
        ' of the declaration.
        Call SetActiveWindow(Me.Handle.ToInt32)
    End Sub

#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' This procedure collects and exports all scheduled reports of the task
    ''' </summary>
    ''' <param name="objTaskInfo">This parameter indicates task info</param>
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.

    ''' <summary>
    ''' Runs every scheduled report of the task in turn. It prepares the export folder, picks the
    ''' collector for the task's single report type, and removes the working .ark databases at the
    ''' end.
    ''' </summary>
    Private Sub CollectAllScheduledReports(ByRef objTaskInfo As ReportSettings)
        ' On Error Resume Next turns each failing statement into a no-op. The cleanup under ErrOut
        ' is reached by falling through, so it runs on every path.
        On Error Resume Next
        Dim varBuiltinReportTypeEnum As BuiltinReportType
        Dim varADObjectClass As Object
        Dim varConnection As Object = Nothing
        Dim varRecordset As Object = Nothing
        Dim varReportTypeEnum As EVRENOManager60.Support.Common.ReportTypeEnum
        Dim strAllUsersAppDataADExportFolderName As String = String.Empty

        ShowStatus("Preparing to collect data...")
        ' -1 means the task's row was missing or could not be read.
        varReportTypeEnum = GetReportTypeForTask(objTaskInfo.TaskName)
        ' Both the domain and the domain controller must be set; otherwise only the cleanup below
        ' runs.
        ' An Azure AD task (report types 14 to 20) names a tenant instead of a domain.
        If (String.IsNullOrEmpty(objTaskInfo.DomainName) = False AndAlso String.IsNullOrEmpty(objTaskInfo.DomainControllerName) = False) OrElse varReportTypeEnum >= EVRENOManager60.Support.Common.ReportTypeEnum.AzureUserReport Then
            strAllUsersAppDataADExportFolderName = objTaskInfo.ExportPath

            ' The attribute flags make Dir also find a hidden, read-only or system folder, so only
            ' a truly missing folder is created. MkDir makes just the last level, and Err.Clear
            ' drops any failure so it does not linger in Err.
            If Len(Dir(objTaskInfo.ExportPath, vbDirectory + vbReadOnly + vbHidden + vbSystem)) = 0 Then
                MkDir(objTaskInfo.ExportPath)
                Err.Clear()
            End If

            ' Time-stamped output goes to ExportPath\TaskName\yyyy-MM-dd HH.mm.ss on a 24-hour
            ' clock, with each part padded to two digits; hour 9, minute 5 and second 0 give
            ' 09.05.00. Periods are used because a colon is not allowed in a Windows folder name.
            ' MkDir on an already existing task folder fails, and the failure is cleared.
            If objTaskInfo.ExportToTimeStampFolder Then
                strAllUsersAppDataADExportFolderName = objTaskInfo.ExportPath & "\" & objTaskInfo.TaskName
                MkDir(strAllUsersAppDataADExportFolderName)
                Err.Clear()
                strAllUsersAppDataADExportFolderName = strAllUsersAppDataADExportFolderName & _
                    "\" & DateTime.Now.ToString("yyyy-MM-dd HH.mm.ss", System.Globalization.CultureInfo.InvariantCulture)
                MkDir(strAllUsersAppDataADExportFolderName)
                Err.Clear()

            Else
                ' A plain export folder is reused between runs, so the previous error log there is
                ' deleted first. When no log exists, the error is ignored.
                Kill(strAllUsersAppDataADExportFolderName & "\" & "EVRENOErrorLog.Log")
            End If

            ' The enumeration database is prepared only when that .ark file is missing from the
            ' output folder. The *.ark cleanup at the end removes it, so the next run into the
            ' same folder prepares it again.
            If Len(Dir(strAllUsersAppDataADExportFolderName & "\" & "EVRENOEnum.ark", vbSystem + vbHidden + vbReadOnly)) = 0 Then
                varADObjectClass = New EVRENOManager60.ADObjectInfoBase
                varADObjectClass.AppPath = strAllUsersAppDataADExportFolderName & "\"
                varADObjectClass.AppInstallFolderPath = CurrentPath("", True)
                varADObjectClass.CheckDB("ADEnum")
                varADObjectClass = Nothing
            End If

            If CInt(varReportTypeEnum) <> -1 Then
                If varReportTypeEnum >= EVRENOManager60.Support.Common.ReportTypeEnum.AzureUserReport Then
                    CollectAzureReportInfo(strAllUsersAppDataADExportFolderName, objTaskInfo)
                ElseIf OpenConnection(varConnection, CurrentPath("EVRENOSettings.src", True)) Then
                    ' One pass is made per distinct object name, in alphabetical order. Each
                    ' collector then reads the report rows for that name again.
                    If OpenRecordSet(varRecordset, "Select distinct [Object Name] from tblScheduledReports where [Task Name] = " & Quotes(objTaskInfo.TaskName) & " order by [Object Name]", varConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient) Then
                        Do While Not varRecordset.EOF

                            ' The numeric report type picks the collector. A value with no branch
                            ' collects nothing for that object name, and the loop still moves on.
                            If varReportTypeEnum = 0 Then                   'Summary Report
                                CollectADSummaryReportInfo(varRecordset("Object Name").Value, varReportTypeEnum, strAllUsersAppDataADExportFolderName, objTaskInfo)
                            ElseIf varReportTypeEnum = 2 Then               'Detailed Report
                                CollectDetailedReportInfo(varRecordset("Object Name").Value, varReportTypeEnum, strAllUsersAppDataADExportFolderName, objTaskInfo)
                            ElseIf varReportTypeEnum = 3 Then               'Sites Report
                                CollectSitesReportInfo(varRecordset("Object Name").Value, varReportTypeEnum, strAllUsersAppDataADExportFolderName, objTaskInfo)
                            ElseIf varReportTypeEnum = 4 Then               'RPO Report
                                CollectRPOReportInfo(varRecordset("Object Name").Value, varReportTypeEnum, strAllUsersAppDataADExportFolderName, objTaskInfo)
                            ElseIf varReportTypeEnum = 6 Then              'Cross Domain Report
                                CollectCrossDomainReportInfo(varRecordset("Object Name").Value, varReportTypeEnum, strAllUsersAppDataADExportFolderName, objTaskInfo)
                            ElseIf varReportTypeEnum = 7 Then              'Quick Report
                                CollectQuickReportInfo(varRecordset("Object Name").Value, varReportTypeEnum, strAllUsersAppDataADExportFolderName, objTaskInfo)
                            ElseIf varReportTypeEnum = 10 Then              'Custom Query Report
                                ' Custom Query reports share the quick-report collector, which
                                ' receives the type value 10 for its row filter.
                                CollectQuickReportInfo(varRecordset("Object Name").Value, varReportTypeEnum, strAllUsersAppDataADExportFolderName, objTaskInfo)

                            ElseIf varReportTypeEnum = 5 Then               'builtin report
                                ' The builtin kind comes from the task's first scheduled row, so
                                ' all builtin reports of one task take the same branch.
                                varBuiltinReportTypeEnum = GetBuiltinReportTypeForTask(objTaskInfo.TaskName)

                                ' BuiltinReportTypeUnknown, which is returned when no row is found
                                ' or the read fails, also falls into the security branch.
                                If varBuiltinReportTypeEnum = BuiltinReportType.BuiltinReportTypeObject Then
                                    CollectBuiltinReportInfo(varRecordset("Object Name").Value, varReportTypeEnum, strAllUsersAppDataADExportFolderName, objTaskInfo)
                                Else
                                    CollectBuiltinSecurityReportInfo(varRecordset("Object Name").Value, varReportTypeEnum, strAllUsersAppDataADExportFolderName, objTaskInfo)
                                End If
                            ElseIf varReportTypeEnum = 12 Then              'Terminal services reports
                                ' This collector ignores the object name and runs every terminal
                                ' services row of the task, so it runs once and the loop ends here.
                                CollectTerminalServicesReportInfo(varReportTypeEnum, strAllUsersAppDataADExportFolderName, objTaskInfo)
                                Exit Do
                            End If
                            varRecordset.MoveNext()
                        Loop

                        CloseRecordset(varRecordset, True)
                    End If
                    CloseConnection(varConnection)
                End If
            Else
                WriteToLog(-1, "Invalid report type.", "SCHEDULE", "CollectAllScheduledReports", "")
            End If
        End If
ErrOut:
        If varConnection IsNot Nothing Then
            CloseConnection(varConnection)
        End If

        ' Deletes every .ark working database in the output folder, including the enumeration
        ' file. Exported files in other formats stay.
        If Len(strAllUsersAppDataADExportFolderName) > 0 Then
            Kill(strAllUsersAppDataADExportFolderName & "\" & "*.ark")
        End If
        varADObjectClass = Nothing
        ' This is logged on every path, including when no report ran.
        WriteToLog(0, "Schedule End: " & gstrCurrentTaskName, "SCHEDULE", "CollectAllScheduledReports", "")
        Exit Sub
        Resume ErrOut
    End Sub

#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' this procedure collect Ad summary report 
    ''' </summary>
    ''' <param name="strObjectName">This parameter indicates object name as string</param>
    ''' <param name="varReportTypeEnum">this report indicates type of report</param>
    ''' <param name="strTaskAppDataADExportFolderName">this parameter indicates the folder name as string</param>
    ''' <param name="objTaskInfo">This parameter indicates task info</param>
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.

    ''' <summary>
    ''' Handles the report type 0 rows of one object name. Each report is collected into its .ark
    ''' database under the output folder, then exported with the query the object class returns.
    ''' </summary>
    Private Sub CollectADSummaryReportInfo(ByVal strObjectName As String, _
                                            ByVal varReportTypeEnum As EVRENOManager60.Support.Common.ReportTypeEnum, _
                                            ByVal strTaskAppDataADExportFolderName As String, _
                                            ByRef objTaskInfo As ReportSettings)

        ' When CreateAppropriteClassObject does not know the object name it returns Nothing. Every
        ' member call on it then fails and is skipped under On Error Resume Next.
        On Error Resume Next
        Dim blnDataCollected As Boolean
        Dim varADObjectClass As Object
        Dim varConnection As Object = Nothing
        Dim varRecordset As Object = Nothing
        Dim strReportQuery As String = ""
        Dim varFullMDBPathName As String
        Dim strDatabasfile As String = ""
        Dim strReportID, strReportDisplayTitle As String

        If OpenConnection(varConnection, CurrentPath("EVRENOSettings.src", True)) Then
            ' Rows are read in Report ID order, so reports export in that order.
            If OpenRecordSet(varRecordset, "Select [Task Name], [Report ID], [Object Name], [Report Title] from tblScheduledReports where [Task Name] = " & Quotes(objTaskInfo.TaskName) & " and [Object Name] = " & Quotes(strObjectName) & " and [Report Type] = " & varReportTypeEnum & " order by [Report ID]", varConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient) Then

                Do While Not varRecordset.EOF
                    strReportDisplayTitle = varRecordset("Report Title").Value
                    ShowStatus("Collecting data for " & strReportDisplayTitle & " report...")

                    ' The object class is chosen from the row's Object Name, which equals
                    ' strObjectName because of the filter above.
                    varADObjectClass = CreateAppropriteClassObject(varRecordset("Object Name").Value)
                    varADObjectClass.AppPath = strTaskAppDataADExportFolderName & "\"
                    varADObjectClass.AppInstallFolderPath = CurrentPath("", True)

                    '----------------------------------------------------------'
                    'Get db path by calling gestreportname function'
                    '----------------------------------------------------------'

                    GetReportDatabaseName(objTaskInfo.DomainControllerName, varReportTypeEnum, varRecordset("Object Name").Value, "", strDatabasfile)

                    'Creates the database path to read the reports'
                    varFullMDBPathName = strTaskAppDataADExportFolderName & "\" & strDatabasfile
                    ' The domain controller is both the host to connect to and the target host.
                    varADObjectClass.HostName = objTaskInfo.DomainControllerName
                    varADObjectClass.TargetHostName = objTaskInfo.DomainControllerName
                    varADObjectClass.DomainName = objTaskInfo.DomainName

                    ' A user name is passed only together with a password. GetTasksHostsInfo
                    ' already clears the user name when no password is stored.
                    If String.IsNullOrEmpty(objTaskInfo.Password) = False Then
                        varADObjectClass.ConnectAsUser = objTaskInfo.UserName
                        varADObjectClass.ConnectAsPassword = objTaskInfo.Password
                    Else
                        varADObjectClass.ConnectAsUser = ""
                        varADObjectClass.ConnectAsPassword = ""
                    End If

                    blnDataCollected = False

                    strReportQuery = String.Empty
                    strReportID = varRecordset("Report ID").Value

                    blnDataCollected = varADObjectClass.Collect(strReportQuery, strReportID, varReportTypeEnum, strDatabasfile, 0, False, True)

                    ' This is the first of the two progress steps counted in Load.
                    pbrStatus.Value += 1
                    ShowStatus("Exporting " & strReportDisplayTitle & " report...")
                    ' mReportQuery is cleared first so that a failing Query call under On Error
                    ' Resume Next leaves it empty instead of holding the previous report's query.
                    mReportQuery = String.Empty

                    mReportQuery = varADObjectClass.Query(strReportID)
                    ' varObjTaskInfo and objTaskInfo are the same settings object here, because
                    ' the caller passes the form field ByRef. The source text has the form
                    ' domain(controller), for example corp.example(DC01).
                    ExportReportDetails(varObjTaskInfo, strTaskAppDataADExportFolderName, varFullMDBPathName, mReportQuery, strReportDisplayTitle, objTaskInfo.DomainName & "(" & objTaskInfo.DomainControllerName & ")")
                    pbrStatus.Value += 1
                    ' Clears the status label between reports.
                    ShowStatus(Nothing)
                    varRecordset.MoveNext()

                Loop

                CloseRecordset(varRecordset, True)
            End If
            CloseConnection(varConnection)
        End If
ErrOut:
        If varConnection IsNot Nothing Then
            CloseConnection(varConnection)
        End If

        varADObjectClass = Nothing
        Exit Sub
        Resume ErrOut
    End Sub

#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' this procedure collects the  cross domain reports 
    ''' </summary>
    ''' <param name="strObjectName">this parameter indicates the object name as string</param>
    ''' <param name="varReportTypeEnum">this parameter indicates the report type</param>
    ''' <param name="strTaskAppDataADExportFolderName">this string parameter indicates the folder  name </param>
    ''' <param name="objTaskInfo">this parameter indicates task info</param>
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' Cross-domain rows always use ADSummaryReport, whatever the object name. Only HostName is
    ''' set, not TargetHostName.
    ''' </summary>
    Private Sub CollectCrossDomainReportInfo(ByVal strObjectName As String, _
                    ByVal varReportTypeEnum As EVRENOManager60.Support.Common.ReportTypeEnum, _
        ByVal strTaskAppDataADExportFolderName As String, ByRef objTaskInfo As ReportSettings)

        On Error Resume Next
        Dim blnDataCollected As Boolean
        Dim varADObjectClass As EVRENOManager60.ADSummaryReport
        Dim varConnection As Object = Nothing
        Dim varRecordset As Object = Nothing
        Dim strReportQuery As String = ""
        Dim varFullMDBPathName As String
        Dim strDatabasfile As String = ""
        Dim strReportID, strReportDisplayTitle As String


        If OpenConnection(varConnection, CurrentPath("EVRENOSettings.src", True)) Then
            If OpenRecordSet(varRecordset, "Select [Task Name], [Report ID], [Object Name], [Report Title] from tblScheduledReports where [Task Name] = " & Quotes(objTaskInfo.TaskName) & " and [Object Name] = " & Quotes(strObjectName) & " and [Report Type] = " & varReportTypeEnum & " order by [Report ID]", varConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient) Then

                Do While Not varRecordset.EOF
                    strReportDisplayTitle = varRecordset("Report Title").Value
                    ShowStatus("Collecting data for " & strReportDisplayTitle & " report...")

                    varADObjectClass = New EVRENOManager60.ADSummaryReport
                    varADObjectClass.AppPath = strTaskAppDataADExportFolderName & "\"
                    varADObjectClass.AppInstallFolderPath = CurrentPath("", True)

                    '----------------------------------------------------------'
                    'Get db path by calling gestreportname function'
                    '----------------------------------------------------------'
                    GetReportDatabaseName(objTaskInfo.DomainControllerName, varReportTypeEnum, varRecordset("Object Name").Value, "", strDatabasfile)
                    'Creates the database path to read the reports'
                    varFullMDBPathName = System.IO.Path.Combine(strTaskAppDataADExportFolderName, strDatabasfile)
                    varADObjectClass.HostName = objTaskInfo.DomainControllerName
                    varADObjectClass.DomainName = objTaskInfo.DomainName

                    If String.IsNullOrEmpty(objTaskInfo.Password) = False Then
                        varADObjectClass.ConnectAsUser = objTaskInfo.UserName
                        varADObjectClass.ConnectAsPassword = objTaskInfo.Password
                    Else
                        varADObjectClass.ConnectAsUser = ""
                        varADObjectClass.ConnectAsPassword = ""
                    End If

                    blnDataCollected = False

                    strReportQuery = String.Empty
                    strReportID = varRecordset("Report ID").Value
                    ' Unlike the summary path, this Collect takes the object name first and then
                    ' the report ID.
                    blnDataCollected = varADObjectClass.Collect(strReportQuery, varRecordset("Object Name").Value, strReportID, strDatabasfile, 0, False, True)

                    pbrStatus.Value += 1
                    ShowStatus("Exporting " & strReportDisplayTitle & " report...")
                    '----------------------------------------------'
                    ' Get the query of the report
                    '----------------------------------------------'
                    mReportQuery = String.Empty
                    mReportQuery = varADObjectClass.Query(strReportID)

                    ExportReportDetails(varObjTaskInfo, strTaskAppDataADExportFolderName, varFullMDBPathName, mReportQuery, strReportDisplayTitle, objTaskInfo.DomainName & "(" & objTaskInfo.DomainControllerName & ")")
                    pbrStatus.Value += 1
                    ShowStatus(Nothing)
                    varRecordset.MoveNext()
                Loop

                CloseRecordset(varRecordset, True)
            End If
            CloseConnection(varConnection)
        End If
ErrOut:
        If varConnection IsNot Nothing Then
            CloseConnection(varConnection)
        End If

        varADObjectClass = Nothing
        Exit Sub
        Resume ErrOut
    End Sub

#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' this procedure collect quick report info
    ''' </summary>
    ''' <param name="strObjectName">this string parameter indicates the object name</param>
    ''' <param name="varReportTypeEnum">This parameter indicates report type</param>
    ''' <param name="strTaskAppDataADExportFolderName">this string parameter indicates folder </param>
    ''' <param name="objTaskInfo">This parameter indicates task info</param>
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' Handles the quick report and custom query rows of one object name.
    ''' </summary>
    Private Sub CollectQuickReportInfo(ByVal strObjectName As String, _
                    ByVal varReportTypeEnum As EVRENOManager60.Support.Common.ReportTypeEnum, _
        ByVal strTaskAppDataADExportFolderName As String, ByRef objTaskInfo As ReportSettings)

        On Error Resume Next
        Dim blnDataCollected As Boolean
        Dim varADObjectClass As EVRENOManager60.QuickReports
        Dim varConnection As Object = Nothing
        Dim varRecordset As Object = Nothing
        Dim strReportQuery As String = ""
        Dim strReportFolderDBPathName As String
        Dim strFolderName As String
        Dim strDatabasfile As String = ""
        Dim strReportID As String
        Dim strSelectedQuery As String = ""
        strFolderName = ""
        Dim strReportDisplayTitle As String
        Dim strArry() As String

        If OpenConnection(varConnection, CurrentPath("EVRENOSettings.src", True)) Then
            If OpenRecordSet(varRecordset, "Select [Task Name], [Report ID], [Object Name], [Report Title] from tblScheduledReports where [Task Name] = " & Quotes(objTaskInfo.TaskName) & " and [Object Name] = " & Quotes(strObjectName) & " and [Report Type] = " & varReportTypeEnum & " order by [Report ID]", varConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient) Then

                Do While Not varRecordset.EOF
                    strReportDisplayTitle = varRecordset("Report Title").Value
                    ' A null Object Name becomes an empty folder name.
                    strFolderName = Nvl(varRecordset("Object Name").Value, "")

                    ShowStatus("Collecting data for " & strReportDisplayTitle & " report...")

                    ' The database name below is always looked up as report type 7 with the folder
                    ' name and report ID, so custom query rows resolve their database the same way
                    ' quick reports do.
                    varADObjectClass = New EVRENOManager60.QuickReports
                    varADObjectClass.AppPath = strTaskAppDataADExportFolderName & "\"
                    varADObjectClass.AppInstallFolderPath = CurrentPath("", True)

                    '-----------------------------------------------------------------------'
                    'Gets the db name based on the report and adds the path to the DB_name'
                    '-----------------------------------------------------------------------'
                    GetReportDatabaseName(objTaskInfo.DomainControllerName, 7, strFolderName, varRecordset("Report ID").Value, strDatabasfile)
                    strReportFolderDBPathName = System.IO.Path.Combine(strTaskAppDataADExportFolderName, strDatabasfile)
                    varADObjectClass.HostName = objTaskInfo.DomainControllerName
                    varADObjectClass.TargetHostName = objTaskInfo.DomainControllerName
                    varADObjectClass.DomainName = objTaskInfo.DomainName

                    If String.IsNullOrEmpty(objTaskInfo.Password) = False Then
                        varADObjectClass.ConnectAsUser = objTaskInfo.UserName
                        varADObjectClass.ConnectAsPassword = objTaskInfo.Password
                    Else
                        varADObjectClass.ConnectAsUser = ""
                        varADObjectClass.ConnectAsPassword = ""
                    End If

                    blnDataCollected = False

                    strReportQuery = String.Empty
                    strReportID = varRecordset("Report ID").Value

                    blnDataCollected = varADObjectClass.Collect(strReportQuery, strFolderName, strReportID, strDatabasfile, 0, True, True)

                    ' Report IDs in the "Custom Queries" folder carry a hyphen, and the part after
                    ' the first hyphen picks the custom query: X-12 gives 12, and X-12-3 also
                    ' gives 12. An ID without a hyphen makes strArry(1) fail, and that step is
                    ' skipped.
                    If strFolderName <> "Custom Queries" Then
                        strSelectedQuery = varADObjectClass.Query(strReportID, strFolderName)
                    Else
                        strArry = strReportID.Split("-"c)
                        strSelectedQuery = varADObjectClass.CustomQuery(strArry(1))
                    End If

                    pbrStatus.Value += 1

                    ShowStatus("Exporting " & strReportDisplayTitle & " report...")
                    mReportQuery = String.Empty
                    mReportQuery = strSelectedQuery

                    ExportReportDetails(varObjTaskInfo, strTaskAppDataADExportFolderName, strReportFolderDBPathName, mReportQuery, strReportDisplayTitle, objTaskInfo.DomainName & "(" & objTaskInfo.DomainControllerName & ")")
                    pbrStatus.Value += 1
                    ShowStatus(Nothing)
                    varRecordset.MoveNext()
                Loop

                CloseRecordset(varRecordset, True)
            End If
            CloseConnection(varConnection)
        End If
ErrOut:
        If varConnection IsNot Nothing Then
            CloseConnection(varConnection)
        End If

        varADObjectClass = Nothing
        Exit Sub
        Resume ErrOut
    End Sub

#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' This parameter collect built in security reports info
    ''' </summary>
    ''' <param name="strObjectName">this string parameter indicates object name</param>
    ''' <param name="varReportTypeEnum">this parameter indicates report type</param>
    ''' <param name="strTaskAppDataADExportFolderName">this parameter indicates folder </param>
    ''' <param name="objTaskInfo">This parameter indicates task info</param>
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.

    ''' <summary>
    ''' Handles builtin security report rows. Each row gets its selection from the settings tables
    ''' and is collected once. It is then exported from every report database listed for its report
    ''' ID, domain and controller.
    ''' </summary>
    Private Sub CollectBuiltinSecurityReportInfo(ByVal strObjectName As String, _
                    ByVal varReportTypeEnum As EVRENOManager60.Support.Common.ReportTypeEnum, _
                   ByVal strTaskAppDataADExportFolderName As String, ByRef objTaskInfo As ReportSettings)

        On Error Resume Next
        Dim blnDataCollected As Boolean
        Dim lstData As List(Of String)
        Dim varBuiltinSecurityReports As EVRENOManager60.BuiltinSecurityReports
        Dim varBuiltinSecurityReportSelInfo As EVRENOManager60.BuiltinSecurityReportSelInfo
        Dim varConnection As Object = Nothing
        Dim varRecordset As Object = Nothing
        Dim strReportQuery As String = ""
        Dim strReportFolderDBPathName As String
        Dim strDatabasfile As String = ""
        Dim varDatabasePathList As Object = Nothing
        Dim strReportID, strSecurityQuery, strReportDisplayTitle As String
        Dim strConnectAsUserName As String = String.Empty
        lstData = New List(Of String)

        If OpenConnection(varConnection, CurrentPath("EVRENOSettings.src", True)) Then
            If OpenRecordSet(varRecordset, "Select [Task Name], [Report ID], [Object Name], [Report Title] from tblScheduledReports where [Task Name] = " & Quotes(objTaskInfo.TaskName) & " and [Object Name] = " & Quotes(strObjectName) & " and [Report Type] = " & varReportTypeEnum & " order by [Report ID]", varConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient) Then

                Do While Not varRecordset.EOF
                    strReportDisplayTitle = varRecordset("Report Title").Value

                    ShowStatus("Collecting data for " & strReportDisplayTitle & " report...")
                    ' A fresh selection object is made per row, so no account or container list
                    ' carries over from the previous row.
                    varBuiltinSecurityReportSelInfo = New EVRENOManager60.BuiltinSecurityReportSelInfo

                    'get selected report parameters
                    GetBuiltinSecurityReportItemObject(objTaskInfo.TaskName, varRecordset("Report ID").Value, varBuiltinSecurityReportSelInfo)
                    varBuiltinSecurityReports = New EVRENOManager60.BuiltinSecurityReports
                    varBuiltinSecurityReports.AppPath = strTaskAppDataADExportFolderName & "\"
                    varBuiltinSecurityReports.AppInstallFolderPath = CurrentPath("", True)

                    '----------------------------------------------------------'
                    'Gets the db name based on the report and adds path to DB-name
                    '----------------------------------------------------------'
                    GetReportDatabaseName(objTaskInfo.DomainControllerName, varReportTypeEnum, "", varBuiltinSecurityReportSelInfo.ReportID, strDatabasfile)
                    'Creates the database path to read the reports'
                    strReportFolderDBPathName = strTaskAppDataADExportFolderName & "\" & strDatabasfile

                    varBuiltinSecurityReports.HostName = objTaskInfo.DomainControllerName
                    varBuiltinSecurityReports.TargetHostName = objTaskInfo.DomainControllerName

                    ' The collector works from the selection read above.
                    varBuiltinSecurityReports.BuiltinSecurityReportItemObject = varBuiltinSecurityReportSelInfo
                    varBuiltinSecurityReports.DomainName = objTaskInfo.DomainName

                    If String.IsNullOrEmpty(objTaskInfo.Password) = False Then
                        varBuiltinSecurityReports.ConnectAsUser = objTaskInfo.UserName
                        varBuiltinSecurityReports.ConnectAsPassword = objTaskInfo.Password
                    Else
                        varBuiltinSecurityReports.ConnectAsUser = ""
                        varBuiltinSecurityReports.ConnectAsPassword = ""
                    End If

                    blnDataCollected = False

                    strReportQuery = String.Empty
                    strReportID = varRecordset("Report ID").Value
                    blnDataCollected = varBuiltinSecurityReports.Collect(strReportQuery, varRecordset("Object Name").Value, 4, strDatabasfile, 0, False, True)
                    ShowStatus("Generating " & strReportDisplayTitle & " report...")

                    ' for multiple db 
                    GetPermissionsReportDatabaseList(varBuiltinSecurityReportSelInfo.ReportID, objTaskInfo.DomainName, objTaskInfo.DomainControllerName, strReportFolderDBPathName, varDatabasePathList)
                    ''Get the query
                    strSecurityQuery = varBuiltinSecurityReports.Query(varBuiltinSecurityReportSelInfo.ReportID)

                    ' This is the first progress step; the second follows the export.
                    pbrStatus.Value += 1

                    ShowStatus("Exporting " & strReportDisplayTitle & " report...")
                    mReportQuery = String.Empty
                    mReportQuery = strSecurityQuery

                    ' The path array is copied into a List(Of String) for ExportReportDetailsEx,
                    ' which exports each database with the same query.
                    lstData = New List(Of String)
                    If varDatabasePathList IsNot Nothing Then
                        For Each strDatabasePath As String In varDatabasePathList
                            lstData.Add(strDatabasePath)
                        Next
                    End If

                    ExportReportDetailsEx(varObjTaskInfo, strTaskAppDataADExportFolderName, lstData, mReportQuery, strReportDisplayTitle, objTaskInfo.DomainName & "(" & objTaskInfo.DomainControllerName & ")")
                    pbrStatus.Value += 1
                    ShowStatus(Nothing)
                    varRecordset.MoveNext()
                Loop

                CloseRecordset(varRecordset, True)
            End If
            CloseConnection(varConnection)
        End If
ErrOut:
        If varConnection IsNot Nothing Then
            CloseConnection(varConnection)
        End If

        varBuiltinSecurityReports = Nothing
        Exit Sub
        Resume ErrOut
    End Sub

#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' this procedure is used to collect terminal servics report
    ''' </summary>
    ''' <param name="varReportTypeEnum">this parameter indicates report type</param>
    ''' <param name="strTaskAppDataADExportFolderName">this string parameter indicates folder</param>
    ''' <param name="objTaskInfo">This parameter indicates task info</param>
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' Terminal services rows are read for the whole task, with no object name filter and no ORDER
    ''' BY, so their order is whatever the database returns.
    ''' </summary>
    Private Sub CollectTerminalServicesReportInfo(ByVal varReportTypeEnum As EVRENOManager60.Support.Common.ReportTypeEnum, _
                            ByVal strTaskAppDataADExportFolderName As String, ByRef objTaskInfo As ReportSettings)
        On Error Resume Next
        Dim varTerminalServicesClass As EVRENOManager60.TerminalServices
        Dim varConnection As Object = Nothing
        Dim varRecordset As Object = Nothing
        Dim strReportName As String = ""
        Dim strTerminalServicesHdrDBPath As String
        Dim strTerminalServicesHdrDBName As String
        Dim strReportIDClassName As String = ""
        strTerminalServicesHdrDBName = ""
        Dim strDefaultQuery As String
        Dim strReportDisplayTitle As String

        If OpenConnection(varConnection, CurrentPath("EVRENOSettings.src", True)) Then
            If OpenRecordSet(varRecordset, "Select [Task Name], [Report ID], [Object Name], [Report Title] from tblScheduledReports where [Task Name] = " & Quotes(objTaskInfo.TaskName) & " and [Report Type] = " & varReportTypeEnum, varConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient) Then
                Do While Not varRecordset.EOF
                    ' Every row exports under this same fixed title.
                    strReportDisplayTitle = "Terminal Services Reports"
                    ShowStatus("Collecting data for Terminal Services Reports...")

                    With objTaskInfo
                        ' The task's credentials go to the constructor as stored. An empty
                        ' password means an empty user name too.
                        varTerminalServicesClass = New EVRENOManager60.TerminalServices(.DomainControllerName, .DomainName, .UserName, .Password)
                    End With

                    varTerminalServicesClass.AppPath = strTaskAppDataADExportFolderName & "\"
                    ' The Report ID serves both as the class's ReportID and as the key for its
                    ' database name. A null ID becomes "".
                    strReportIDClassName = Nvl(varRecordset("Report ID").Value, "")
                    varTerminalServicesClass.ReportID = strReportIDClassName

                    GetReportDatabaseName(objTaskInfo.DomainControllerName, varReportTypeEnum, strReportIDClassName, strReportIDClassName, strTerminalServicesHdrDBName)
                    strTerminalServicesHdrDBPath = strTaskAppDataADExportFolderName & "\" & strTerminalServicesHdrDBName
                    varTerminalServicesClass.DatabasePath = strTerminalServicesHdrDBPath
                    ' CheckDB runs on the full database path before collection.
                    varTerminalServicesClass.CheckDB(strTerminalServicesHdrDBPath)

                    varTerminalServicesClass.CollectData(strReportName, True, False)

                    ShowStatus("Generating Terminal Services Reports...")
                    strDefaultQuery = varTerminalServicesClass.DefaultQuery

                    ' This collector advances the bar once per row, where the others advance
                    ' twice.
                    pbrStatus.Value += 1

                    ShowStatus("Exporting Terminal Services Reports...")
                    mReportQuery = ""
                    mReportQuery = strDefaultQuery
                    ExportReportDetails(varObjTaskInfo, strTaskAppDataADExportFolderName, strTerminalServicesHdrDBPath, mReportQuery, strReportDisplayTitle, objTaskInfo.DomainName & "(" & objTaskInfo.DomainControllerName & ")")
                    ShowStatus(Nothing)
                    varRecordset.MoveNext()

                Loop

                CloseRecordset(varRecordset, True)
            End If
            CloseConnection(varConnection)
        End If
ErrOut:
        If varConnection IsNot Nothing Then
            CloseConnection(varConnection)
        End If

        varTerminalServicesClass = Nothing
        Exit Sub
        Resume ErrOut
    End Sub

#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' This procedure collects builtin security reports details
    ''' </summary>
    ''' <param name="strTaskName">This paramenter indicates task name</param>
    ''' <param name="varReportID">This parameter inicates  report id</param>
    ''' <param name="varBuiltinSecurityReportSelInfo">This paramenter indiaates built in selown info</param>
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' Fills the selection in three passes: details first, then accounts, then containers. Each
    ''' pass opens its own connection and logs its own failures, so a failing pass leaves the fields
    ''' set by the others in place.
    ''' </summary>
    Private Sub GetBuiltinSecurityReportItemObject(ByVal strTaskName As String, _
                                                    ByVal varReportID As String, _
                                                    ByRef varBuiltinSecurityReportSelInfo As Object)
        Try
            'Calling subs to get the builtin security reports attributes

            'Get common task
            GetBuiltinSecurityReportdetails(strTaskName, varReportID, varBuiltinSecurityReportSelInfo)
            'get account details

            SetBuiltinSecurityAccount(strTaskName, varReportID, varBuiltinSecurityReportSelInfo)
            'get containers details
            SetContainersDetails(strTaskName, varReportID, varBuiltinSecurityReportSelInfo)

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "SCHEDULE", "GetBuiltinSecurityReportItemObject", "")
        End Try
    End Sub

#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' This procedure get Report view details
    ''' </summary>
    ''' <param name="strTaskName">This Parameter indicates Task name as string</param>
    ''' <param name="varReportID">This parameterIndicatesReport id as string</param>
    ''' <param name="varBuiltinSecurityReportSelInfo">This paramenter indicates buili in repot view info </param>
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' Reads all tblBrSecurityRptDetails rows of the task; varReportID is not part of the query.
    ''' When several rows exist, each overwrites the previous one, so the last row read is kept.
    ''' </summary>
    Private Sub GetBuiltinSecurityReportdetails(ByVal strTaskName As String, _
                                                ByVal varReportID As String, _
                                                ByRef varBuiltinSecurityReportSelInfo As EVRENOManager60.BuiltinSecurityReportSelInfo)

        Dim myChars(0) As Char
        Dim varObjectName As Object
        Dim varConnection As Object = Nothing
        Dim varFieldNames As Object
        Dim varRecordset As Object = Nothing

        ' Object and field names are stored comma-separated. Empty entries are dropped, so
        ' "User,,Group," gives two names.
        myChars(0) = ","c

        'Open Connection to Machine Database
        Try

            If OpenConnection(varConnection, CurrentPath("EVRENOSettings.src", True)) Then

                If OpenRecordSet(varRecordset, "Select * From tblBrSecurityRptDetails WHERE [Task Name]=" & Quotes(strTaskName), varConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseServer) Then

                    Do While Not varRecordset.EOF
                        varBuiltinSecurityReportSelInfo.ReportName = varRecordset("Report Name").Value
                        varBuiltinSecurityReportSelInfo.ReportID = varRecordset("Report ID").Value
                        varBuiltinSecurityReportSelInfo.ReportType = varRecordset("Report Template ID").Value

                        'Collect the object name
                        varObjectName = varRecordset("Object Name").Value.ToString.Split(myChars, System.StringSplitOptions.RemoveEmptyEntries)
                        varBuiltinSecurityReportSelInfo.ADObjectName = varObjectName

                        'Collect the field names
                        varFieldNames = varRecordset("Field Names").Value.ToString.Split(myChars, System.StringSplitOptions.RemoveEmptyEntries)
                        varBuiltinSecurityReportSelInfo.FieldName = varFieldNames

                        'Collect DC/Domain info
                        varBuiltinSecurityReportSelInfo.HostName = varRecordset("Host Name").Value
                        varBuiltinSecurityReportSelInfo.DomainName = varRecordset("Domain Name").Value
                        varBuiltinSecurityReportSelInfo.DomainScanOption = varRecordset("Scan Option").Value

                        varRecordset.MoveNext()
                    Loop

                    CloseRecordset(varRecordset, True)
                End If
                CloseConnection(varConnection)
            End If

        Catch ex As Exception
            ' Errors here are logged under the name SetBuiltinSecurityDetails.
            WriteToLog(Err.Number, ex.Message, "SCHEDULE", "SetBuiltinSecurityDetails", "")

        Finally
            ' The recordset and connection are closed here on every path, then the references are
            ' dropped.
            If varRecordset IsNot Nothing Then
                CloseRecordset(varRecordset, True)
            End If
            If varConnection IsNot Nothing Then
                CloseConnection(varConnection)
            End If
            varConnection = Nothing
            varRecordset = Nothing
        End Try
    End Sub
#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' This procedure set the builtin secuirity report details
    ''' </summary>
    ''' <param name="strTaskName">This string parameter indicates task name</param>
    ''' <param name="varReportID">This paramenter indicates  report id </param>
    ''' <param name="varBuiltinSecurityReportSelInfo">This parameter indicates security report info</param>
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.

    ''' <summary>
    ''' Loads the task's account list into AccountName. With no rows, AccountName keeps its earlier
    ''' value.
    ''' </summary>
    Private Sub SetBuiltinSecurityAccount(ByVal strTaskName As String, _
                                                ByVal varReportID As String, _
                                                ByRef varBuiltinSecurityReportSelInfo As EVRENOManager60.BuiltinSecurityReportSelInfo)

        Dim iCount As Short
        Dim varReportAcctInfoList As Object
        Dim varConnection As Object = Nothing
        Dim varRecordset As Object = Nothing

        Try

            If OpenConnection(varConnection, CurrentPath("EVRENOSettings.src", True)) Then

                ' A client-side cursor gives an exact RecordCount, which sizes the array below. A
                ' server-side forward-only cursor would report -1.
                If OpenRecordSet(varRecordset, "Select * From tblBRSecurityRptADUserList WHERE [Task Name]=" & Quotes(strTaskName), varConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient) Then

                    If Not varRecordset.EOF Then
                        iCount = 0

                        varReportAcctInfoList = New Object(varRecordset.RecordCount - 1) {}
                        Do While Not varRecordset.EOF

                            ' A null account name is stored as "".
                            varReportAcctInfoList(iCount) = Nvl(varRecordset("Account Name").Value, "")

                            ' The Short counter allows 32,767 accounts. One more raises an
                            ' overflow, which the Catch logs.
                            iCount = CShort(iCount + 1)
                            varRecordset.MoveNext()
                        Loop

                        varBuiltinSecurityReportSelInfo.AccountName = varReportAcctInfoList
                    End If

                    CloseRecordset(varRecordset, True)
                End If
                CloseConnection(varConnection)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "SCHEDULE", "SetBuiltinSecurityAccount", "")
        Finally
            varConnection = Nothing
            varRecordset = Nothing
        End Try

    End Sub
#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.

    ''' <summary>
    ''' This procedure used to set containes details
    ''' </summary>
    ''' <param name="strTaskName">This parameter indicates the task name</param>
    ''' <param name="varReportID">This parameter indicates report id as string</param>
    ''' <param name="varBuiltinSecurityReportSelInfo">This parameter ises to indicate Selowinfo</param>
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' Loads the task's container list into three parallel arrays, where index i in each array
    ''' describes the same container. With no rows, the fields keep their earlier values.
    ''' </summary>
    Private Sub SetContainersDetails(ByVal strTaskName As String, _
                                                ByVal varReportID As String, ByRef varBuiltinSecurityReportSelInfo As EVRENOManager60.BuiltinSecurityReportSelInfo)
        Dim iCount As Short
        Dim varConnection As Object = Nothing
        Dim varContainersDNlist As Object
        Dim varContainersLevellist As Object
        Dim varContainersSubLevellist As Object
        Dim varRecordset As Object = Nothing

        Try

            If OpenConnection(varConnection, CurrentPath("EVRENOSettings.src", True)) Then

                If OpenRecordSet(varRecordset, "Select * From tblBRSecurityRptADContainerList WHERE [Task Name]=" & Quotes(strTaskName), varConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient) Then

                    If Not varRecordset.EOF Then
                        iCount = 0
                        ' The arrays are sized from RecordCount, which is exact because of the
                        ' client-side cursor.
                        varContainersDNlist = New Object(varRecordset.RecordCount - 1) {}
                        varContainersSubLevellist = New Object(varRecordset.RecordCount - 1) {}
                        varContainersLevellist = New Object(varRecordset.RecordCount - 1) {}

                        Do While Not varRecordset.EOF
                            ' Values are stored as read, so a null column is kept as DBNull.
                            varContainersDNlist(iCount) = varRecordset("Container DN").value
                            varContainersLevellist(iCount) = varRecordset("Container Level").value
                            varContainersSubLevellist(iCount) = varRecordset("Include SubContainers").value
                            iCount = CShort(iCount + 1)

                            varRecordset.MoveNext()
                        Loop

                        varBuiltinSecurityReportSelInfo.ContainerDN = varContainersDNlist
                        varBuiltinSecurityReportSelInfo.ContainerLevel = varContainersLevellist
                        varBuiltinSecurityReportSelInfo.IncludeSubContainers = varContainersSubLevellist
                    End If

                    CloseRecordset(varRecordset, True)
                End If
                CloseConnection(varConnection)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "SCHEDULE", "SetContainersDetails", "")
        Finally
            varConnection = Nothing
            varRecordset = Nothing
        End Try

    End Sub

#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' This function is used to collect permission report database list
    ''' </summary>
    ''' <param name="strReportID">This parameter indicates the report id</param>
    ''' <param name="strDomainName">this parmeter indicates the domain name</param>
    ''' <param name="strHostName">This parameter indicates Hostname as string</param>
    ''' <param name="strPermissionsReportHdrDBName">this parmendxer indicates reort view db name as string</param>
    ''' <param name="varDatabasePathNameList">This parameter indicates database path</param>
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' Fills varDatabasePathNameList with the report database paths recorded in tblReportInfo of
    ''' the given database for this domain, host and report. Returns True only when at least one row
    ''' was found.
    ''' </summary>
    Function GetPermissionsReportDatabaseList(ByVal strReportID As String, _
                                                ByVal strDomainName As String, _
                                                ByVal strHostName As String, _
                                                ByVal strPermissionsReportHdrDBName As String, _
                                                ByRef varDatabasePathNameList As Object) As Boolean
        Dim iCounter As Short
        Dim varConnection As Object = Nothing
        Dim varRecordSet As Object = Nothing

        Try
            '-----------------------------------------------------------------------'
            ' Clean up passed Variant
            '-----------------------------------------------------------------------'
            If Not IsNothing(varDatabasePathNameList) Then varDatabasePathNameList = Nothing

            '-----------------------------------------------------------------------'
            ' Collect the database names list
            '-----------------------------------------------------------------------'
            If OpenConnection(varConnection, strPermissionsReportHdrDBName) = True Then

                ' The report ID is matched against the [Report Name] column.
                If OpenRecordSet(varRecordSet, "SELECT * FROM [tblReportInfo] WHERE [Domain Name] = " & Quotes(strDomainName) & " AND [Host Name] = " & Quotes(strHostName) & " AND [Report Name] = " & Quotes(strReportID), varConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient) = True Then
                    ' With no rows, the list stays Nothing and the result stays False.
                    If Not varRecordSet.EOF Then
                        '-----------------------------------------------------------'
                        ' Resize the array
                        '-----------------------------------------------------------'

                        ReDim varDatabasePathNameList(varRecordSet.RecordCount - 1)

                        iCounter = 0

                        '-----------------------------------------------------------'
                        ' Get the database path names
                        '-----------------------------------------------------------'

                        Do While Not varRecordSet.EOF
                            varDatabasePathNameList(iCounter) = CStr(varRecordSet("Report Database Path Name").Value)
                            iCounter = CShort(iCounter + 1)
                            varRecordSet.MoveNext()
                        Loop

                        GetPermissionsReportDatabaseList = True
                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "SCHEDULE", "GetPermissionsReportDatabaseList", "")
            GetPermissionsReportDatabaseList = False
        Finally
            ' Closing runs on every path, including after a failure.
            CloseRecordset(varRecordSet, True)
            CloseConnection(varConnection)
        End Try
    End Function

#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' This function is used to load permission report data
    ''' </summary>
    ''' <param name="strReportDisplayName">this parameter indicates report name</param>
    ''' <param name="objSourceGrid">This parameter indicates the source of data</param>
    ''' <param name="varReportDatabaseList">This inicates databse path</param>
    ''' <param name="varReportSqlQuery">This parameter indicates report query</param>
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' Fills objSourceGrid with the query result over the listed report databases. A Nothing grid
    ''' returns False without loading.
    ''' </summary>
    Function LoadPermissionsReportData(ByRef strReportDisplayName As String, _
                                        ByRef objSourceGrid As System.Windows.Forms.DataGridView, _
                                        ByRef varReportDatabaseList As Object, _
                                        ByRef varReportSqlQuery As Object) As Boolean
        Dim objLoadReportData As GridViewManager
        Try
            If objSourceGrid IsNot Nothing Then
                objSourceGrid.Parent.Refresh()
                ' LockWindowUpdate stops the whole form from repainting while the grid fills.
                ' Windows allows only one locked window at a time, and the Finally below always
                ' releases it with 0.
                LockWindowUpdate(CInt(objSourceGrid.FindForm.Handle.ToInt32))
                objLoadReportData = New GridViewManager
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

                LoadPermissionsReportData = objLoadReportData.LoadReportData(objSourceGrid, varReportDatabaseList, varReportSqlQuery, strReportDisplayName)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "SCHEDULE", "LoadPermissionsReportData", "")
            LoadPermissionsReportData = False
        Finally
            objLoadReportData = Nothing
            If objSourceGrid IsNot Nothing Then
                ' Header alignment is set back to top left after loading, whether it succeeded or
                ' failed.
                objSourceGrid.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.TopLeft
            End If
            System.Windows.Forms.Cursor.Current = Cursors.Default
            LockWindowUpdate(0)
        End Try

    End Function

#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' This rosedure get task expoer setting
    ''' </summary>
    ''' <param name="strTaskName">This parameter indicates the task name</param>
    ''' <param name="objTaskInfo">This parameter indicates task info</param>
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' Copies the task's first tblExportSettings row into objTaskInfo. With no row, every export
    ''' and e-mail setting keeps its default.
    ''' </summary>
    Private Sub GetTaskExportSettings(ByVal strTaskName As String, ByRef objTaskInfo As ReportSettings)
        Dim varConnection As Object = Nothing
        Dim varRecordset As Object = Nothing

        Try

            '.............................................................................
            ' Open the connection to DB
            '.............................................................................
            If OpenConnection(varConnection, CurrentPath("EVRENOSettings.src", True)) Then

                '.............................................................................
                ' Open the RecordSet
                '.............................................................................
                If OpenRecordSet(varRecordset, "Select * from tblExportSettings Where [Task Name] = " & Quotes(strTaskName), varConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient) Then
                    If Not varRecordset.EOF Then
                        With objTaskInfo
                            ' The Export column is read as text and converted with CBool, so
                            ' "True", "False" or numeric text all work. A null value raises; the
                            ' Catch logs it, and the remaining settings stay unset.
                            If CBool(CStr(varRecordset("Export").Value)) = False Then
                                .ExportReports = False
                            Else
                                .ExportReports = True
                            End If

                            .ExportPath = Nvl(varRecordset("Export Path").Value, "")
                            .ExportFormat = Nvl(varRecordset("Export Format").Value, "")
                            .PrinterName = Nvl(varRecordset("Printer").Value, String.Empty)
                            ' Only the exact text "Yes" turns on the time-stamped folder.
                            If CStr(varRecordset("Create time stamp folder").Value) = "Yes" Then
                                .ExportToTimeStampFolder = True
                            Else
                                .ExportToTimeStampFolder = False
                            End If
                            'Email Report
                            If varRecordset("E-mail").Value = 0 Then
                                ' An E-mail value of 0 disables mailing. Any other value enables
                                ' it, and only then are the mail fields read.
                                .EmailReport = False                                    'Enable/Disable Email Setting
                            Else
                                .EmailReport = True
                                .EMailAttachFormat = Nvl(varRecordset("E-mail Format").Value, "")       'Attachment Format Setting
                                .EMailToAddress = Nvl(varRecordset("To Address").Value, "")             'To Address Setting
                                .EMailFromAddress = Nvl(varRecordset("From Address").Value, "")         'From Address Setting
                                .EMailSubjectText = Nvl(varRecordset("Mail Subject").Value, "")         'Mail Subject Text
                                .EMailBodyText = Nvl(varRecordset("Mail Body Text").Value, "")          'Mail Body Text
                                .SMTPServerName = Nvl(varRecordset("SMTP Server").Value, "")            'SMTP Server Name
                                .EMailCanCompress = Nvl(varRecordset("Is Zip Format").Value, "")        'Zip Format Setting
                            End If

                        End With
                    End If
                    CloseRecordset(varRecordset, True)
                End If
                CloseConnection(varConnection)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "SCHEDULE", "GetTaskExportSettings", "")
        Finally
            If varConnection IsNot Nothing Then
                CloseConnection(varConnection)
            End If
        End Try
    End Sub

#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' this procedure get tas host info
    ''' </summary>
    ''' <param name="strTaskName">This parameter indicates task name</param>
    ''' <param name="objTaskInfo">This parameter indicates task info</param>
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' Copies the task's first tblScheduledHosts row into objTaskInfo.
    ''' </summary>
    Private Sub GetTasksHostsInfo(ByVal strTaskName As String, ByRef objTaskInfo As ReportSettings)
        Dim varConnection As Object = Nothing
        Dim varRecordset As Object = Nothing
        ' Only ExecutionEngineException is caught here. Any other exception leaves the method
        ' after Finally closes the connection.
        Try

            If OpenConnection(varConnection, CurrentPath("EVRENOSettings.src", True)) Then
                If OpenRecordSet(varRecordset, "Select [Domain Name], [Host Name],[User Name] from tblScheduledHosts Where [Task Name] = " & Quotes(strTaskName), varConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient) Then
                    If Not varRecordset.EOF Then
                        With objTaskInfo
                            .DomainName = Nvl(varRecordset("Domain Name").Value, "")
                            .DomainControllerName = Nvl(varRecordset("Host Name").Value, "")
                            .UserName = Nvl(varRecordset("User Name").value, "")
                            ' The password comes from the stored profile for that user name. An
                            ' empty result also clears the user name, so collectors get either
                            ' both credentials or neither.
                            .Password = GetPasswordForProfile(.UserName)
                            If String.IsNullOrEmpty(.Password) Then
                                .UserName = String.Empty
                            End If
                        End With
                    End If
                    CloseRecordset(varRecordset, True)
                End If
                CloseConnection(varConnection)
            End If

        Catch sqlExp As System.ExecutionEngineException
            WriteToLog(Err.Number, sqlExp.Message, "SCHEDULE", "GetTasksHostsInfo", "")
        Finally
            If varConnection IsNot Nothing Then
                CloseConnection(varConnection)
            End If
        End Try
    End Sub

#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' this purposal get password for profile
    ''' </summary>
    ''' <param name="UserName">This parameter indicates profile nmae as string</param>
    ''' <returns>This function returns the password</returns>
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' Returns the stored password for the profile. On any failure it logs and returns "", which
    ''' makes the caller drop the user name.
    ''' </summary>
    Private Function GetPasswordForProfile(ByVal UserName As String) As String
        Dim Credentials As System.Net.NetworkCredential = CType(System.Net.CredentialCache.DefaultCredentials, System.Net.NetworkCredential)
        Dim strPassword As String = String.Empty

        Try

            ' The default credentials above are only a starting value; this lookup replaces them.
            Credentials = EVRENOManager60.Support.ProfileManagerBase.GetNetworkCredential(UserName)
            strPassword = Credentials.Password

        Catch exp As Exception
            WriteToLog(Err.Number, exp.Message, "SCHEDULE", "GetPasswordForProfile", "")
        End Try
        Return strPassword
    End Function

#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' this procedure releases the task info when the form closes
    ''' </summary>
    ''' <param name="eventSender">this parameter indicaates event provider</param>
    ''' <param name="eventargs">This parameter inicates event args</param>
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    Private Sub frmExporter_FormClosed(ByVal eventSender As System.Object, ByVal eventargs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        'Disposing Variables
        varObjTaskInfo = Nothing
    End Sub

#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' this procedure shows the status
    ''' </summary>
    ''' <param name="strStatus">This parameter indicates the status</param>
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' Sets the status line; Nothing clears it.
    ''' </summary>
    Private Sub ShowStatus(ByVal strStatus As String)
        '.............................................................................
        ' Set the status and pass the status to LblStatus control
        '.............................................................................
        LblStatus.Text = strStatus
        ' Refresh paints the label at once, because the message loop does not run during
        ' collection.
        LblStatus.Refresh()
    End Sub

#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' this procedure is used to identify report type
    ''' </summary>
    ''' <param name="strTaskName">This paramater inicates task name</param>
    ''' <returns>This procedure return report type</returns>
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' Returns the task's report type from tblScheduleMain. Returns -1 when there is no row, the
    ''' database cannot be opened, or reading fails.
    ''' </summary>
    Private Function GetReportTypeForTask(ByVal strTaskName As String) As EVRENOManager60.Support.Common.ReportTypeEnum
        Dim varConnection As Object = Nothing
        Dim varRecordset As Object = Nothing

        Try
            GetReportTypeForTask = -1
            '.............................................................................
            ' Open the connection to DB
            '.............................................................................
            If OpenConnection(varConnection, CurrentPath("EVRENOSettings.src", True)) Then
                '.............................................................................
                ' Open the RecordSet
                '.............................................................................
                If OpenRecordSet(varRecordset, "SELECT [Report Type] FROM tblScheduleMain WHERE [Task Name] = " & Quotes(strTaskName), varConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseServer) Then
                    If Not varRecordset.EOF Then
                        ' The stored value must be numeric text. A null or non-numeric value
                        ' raises, and the result is -1.
                        GetReportTypeForTask = CInt(CStr(varRecordset("Report Type").Value))
                    End If
                    CloseRecordset(varRecordset, True)
                End If
                CloseConnection(varConnection)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "SCHEDULE", "GetReportTypeForTask", "")
            GetReportTypeForTask = -1
        Finally
            If varConnection IsNot Nothing Then
                CloseConnection(varConnection)
            End If
            If varRecordset IsNot Nothing Then
                CloseRecordset(varRecordset, True)
            End If
        End Try
    End Function

    '------------------------------------------------------------------'
    'Gets the type of built in report 
    '------------------------------------------------------------------'

#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' This procedure get the buil tin report type for task
    ''' </summary>
    ''' <param name="strTaskName">This parameter indicates task name as string</param>
    ''' <returns>This procedure returns the builtin report type</returns>
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' Decides the builtin kind from the task's first tblScheduledReports row only.
    ''' </summary>
    Private Function GetBuiltinReportTypeForTask(ByVal strTaskName As String) As BuiltinReportType
        Dim varConnection As Object = Nothing
        Dim varRecordset As Object = Nothing

        Try
            GetBuiltinReportTypeForTask = BuiltinReportType.BuiltinReportTypeUnknown

            '.............................................................................
            ' Open the connection to DB
            '.............................................................................
            If OpenConnection(varConnection, CurrentPath("EVRENOSettings.src", True)) = True Then

                '.............................................................................
                ' Open the RecordSet
                '.............................................................................
                If OpenRecordSet(varRecordset, "Select [Object Name] From tblScheduledReports WHERE [Task Name]=" & Quotes(strTaskName), varConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseServer) Then
                    Do While Not varRecordset.EOF
                        ' The object name BuiltinSecurityReports marks a security task; any other
                        ' name marks an object report.
                        If varRecordset("Object Name").value = "BuiltinSecurityReports" Then
                            GetBuiltinReportTypeForTask = BuiltinReportType.BuiltinReportTypeSecurity
                        Else
                            GetBuiltinReportTypeForTask = BuiltinReportType.BuiltinReportTypeObject
                        End If
                        ' Exit Do stops after the first row.
                        Exit Do
                    Loop
                    CloseRecordset(varRecordset, True)
                End If
                CloseConnection(varConnection)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "SCHEDULE", "GetBuiltinReportTypeForTask", "")
            GetBuiltinReportTypeForTask = BuiltinReportType.BuiltinReportTypeUnknown
        Finally
            varRecordset = Nothing
            varConnection = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills varSelIndexList with the distinct report indexes of a task and object. True means no
    ''' exception occurred, not that rows were read. When the database or query cannot be opened,
    ''' the list is left as it was.
    ''' </summary>
    Private Function GetSelectedReportIndex(ByVal strTaskName As String, _
                                        ByVal strObjectName As String, _
                                        ByVal strDBPath As String, _
                                        ByRef varSelIndexList As Object) As Boolean

        Dim iCounter As Short
        Dim varConnection As Object = Nothing
        Dim varRecordset As Object = Nothing

        Try
            If OpenConnection(varConnection, strDBPath) Then

                ' RecordCount is exact with the client-side cursor. Zero rows gives New Object(-1)
                ' {}, which is an empty array.
                If OpenRecordSet(varRecordset, "SELECT Distinct [Report Index] FROM [tblBuiltinReportSettings]" & " Where [Task Name] = " & Quotes(strTaskName) & " and [Object Name] = " & Quotes(strObjectName), varConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient) Then
                    'Resize the array
                    varSelIndexList = New Object(varRecordset.RecordCount - 1) {}
                    Do While Not varRecordset.EOF
                        varSelIndexList(iCounter) = varRecordset("Report Index").value
                        iCounter = CShort(iCounter + 1)
                        varRecordset.MoveNext()
                    Loop
                    CloseRecordset(varRecordset, True)
                End If
                CloseConnection(varConnection)
            End If
            GetSelectedReportIndex = True

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "SCHEDULE", "GetSelectedReportIndex", "")
            GetSelectedReportIndex = False
        Finally
            If varRecordset IsNot Nothing Then
                CloseRecordset(varRecordset, True)
            End If
            If varConnection IsNot Nothing Then
                CloseConnection(varConnection)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Copies each stored parameter value of a task, object and report into tblInsightParameters of
    ''' the report database, matched by report ID, parameter name and type. Returns True whenever no
    ''' exception occurs, even when nothing was updated.
    ''' </summary>
    Private Function UpdateInSightParaValue(ByVal strTaskName As String, _
                                            ByVal strObjectName As String, _
                                            ByVal strReportID As String, _
                                            ByVal strSettingsDBPath As String, _
                                            ByVal strInsightReportDBPath As String) As Boolean

        Dim varConnection As Object = Nothing
        Dim varConnection1 As Object = Nothing
        Dim varRecordset As Object = Nothing
        Dim varRecordset1 As Object = Nothing

        Try
            If OpenConnection(varConnection, strSettingsDBPath) Then
                If OpenRecordSet(varRecordset, "SELECT [Parameter value], [parameter Type],[Parameter Name] FROM [tblBuiltinReportSettings]" & " Where [Task Name] = " & Quotes(strTaskName) & " and [Object Name] = " & Quotes(strObjectName) & " and [Report ID] = " & Quotes(strReportID), varConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient) Then
                    Do While Not varRecordset.EOF
                        ' The report database connection is opened and closed once per parameter
                        ' row.
                        If OpenConnection(varConnection1, strInsightReportDBPath) Then
                            ' Parameter Type is written without quotes, so it must be numeric. The
                            ' value and the name are wrapped with Quotes.
                            varConnection1.Execute("Update [tblInsightParameters] SET [Parameter Value] = " & Quotes(varRecordset("Parameter Value").value) & " Where [Report ID] = " & Quotes(strReportID) & " AND [Parameter Name] = " & Quotes(varRecordset("Parameter Name").Value) & " AND [Parameter Type] = " & varRecordset("Parameter Type").Value)
                            UpdateInSightParaValue = True
                            CloseConnection(varConnection1)
                        End If
                        varRecordset.movenext()
                    Loop
                    CloseRecordset(varRecordset, True)
                End If
                CloseConnection(varConnection)
            End If
            UpdateInSightParaValue = True
        Catch ex As Exception
            ' Errors here are logged under the name GetSelectedReportIndex.
            WriteToLog(Err.Number, ex.Message, "SCHEDULE", "GetSelectedReportIndex", "")
            UpdateInSightParaValue = False
        Finally
            If varRecordset IsNot Nothing Then
                CloseRecordset(varRecordset, True)
            End If
            If varConnection IsNot Nothing Then
                CloseConnection(varConnection)
            End If
        End Try

    End Function
#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' This procedure is used to create class object using report name as reference
    ''' </summary>
    ''' <param name="strReportIDClassName">This parameter indicates report id of class</param>
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' Maps an object class name to its collector class. Surrounding spaces are ignored, and an
    ''' unknown name returns Nothing.
    ''' </summary>
    Public Function CreateAppropriteClassObject(ByVal strReportIDClassName As String) As Object
        Select Case Trim(strReportIDClassName)
            Case "OrganizationalUnit"
                CreateAppropriteClassObject = New EVRENOManager60.OrganizationalUnit
            Case "ComputerAccount"
                CreateAppropriteClassObject = New EVRENOManager60.ComputerAccount
            Case "Domain"
                CreateAppropriteClassObject = New EVRENOManager60.Domain
            Case "Site"
                CreateAppropriteClassObject = New EVRENOManager60.Site
            Case "User"
                CreateAppropriteClassObject = New EVRENOManager60.User
            Case "Group"
                CreateAppropriteClassObject = New EVRENOManager60.Group(False)
            Case "Contact"
                CreateAppropriteClassObject = New EVRENOManager60.Contact
            Case "RSoPReport"
                CreateAppropriteClassObject = New EVRENOManager60.RSoPReport
            Case "GroupPolicyObject"
                CreateAppropriteClassObject = New EVRENOManager60.GroupPolicyObject
            Case "WMIFilter"
                CreateAppropriteClassObject = New EVRENOManager60.WMIFilter
            Case "PasswordSettingsObject"
                CreateAppropriteClassObject = New EVRENOManager60.PasswordSettingsObject
            Case "StarterGPO"
                CreateAppropriteClassObject = New EVRENOManager60.StarterGPO
            Case "ForeignSecurityPrincipal"
                CreateAppropriteClassObject = New EVRENOManager60.ForeignSecurityPrincipal
            Case "Server"
                CreateAppropriteClassObject = New EVRENOManager60.Server
            Case "NTDSSite"
                CreateAppropriteClassObject = New EVRENOManager60.NTDSSite
            Case "NTDSServer"
                CreateAppropriteClassObject = New EVRENOManager60.NTDSServer
            Case "LicensingSite"
                CreateAppropriteClassObject = New EVRENOManager60.LicensingSite
            Case "SiteLink"
                CreateAppropriteClassObject = New EVRENOManager60.SiteLink
            Case "SiteLinkBridge"
                CreateAppropriteClassObject = New EVRENOManager60.SiteLinkBridge
            Case "Connection"
                CreateAppropriteClassObject = New EVRENOManager60.Connection
            Case "IntersiteTransport"
                CreateAppropriteClassObject = New EVRENOManager60.IntersiteTransport
            Case Else
                CreateAppropriteClassObject = Nothing
                '.............................................................................
                ' Not Supported yet
                '.............................................................................
        End Select
    End Function

    ''' <summary>
    ''' Writes the grid's rows into a new tblPermissions table in TempPermissionForPrint.ark under
    ''' the install path, adding the domain and host to each row. Returns True once every row has
    ''' been saved.
    ''' </summary>
    Public Function SavePermissionDataInMDBForReportViwer(ByVal objGrid As System.Windows.Forms.DataGridView, Optional ByVal strDOmainName As String = "", Optional ByVal strHostName As String = "") As Boolean
        Dim iColumnCount As Integer
        Dim iRowCount As Integer
        Dim varConnection As Object = Nothing
        Dim varcolArr As Object
        Dim varRecordset As Object = Nothing
        Dim strInsertSql As String
        Dim strTableCreationQuery As String
        Dim strPermissionsReportFullDBName As String
        Dim strPermissionsReportDBName As String = "TempPermissionForPrint.ark"

        strPermissionsReportFullDBName = CurrentPath(strPermissionsReportDBName, True)
        SavePermissionDataInMDBForReportViwer = False

        Try

            ' Any previous copy is deleted so CreateMDB starts from a new file. The length of the
            ' Dir result is used as a Boolean, so a non-empty name means the file exists.
            If Len(Dir(strPermissionsReportFullDBName, FileAttribute.Normal)) Then
                Kill(strPermissionsReportFullDBName)
            End If

            ' With bReverseOrder True the headers come back plain and comma-separated, matching
            ' field names. Each grid header, after Trim, must therefore name a tblPermissions
            ' column and contain no comma.
            strInsertSql = GetHeaderColumns(objGrid, True)
            varcolArr = strInsertSql.Split(","c)

            ' The text sizes cap what fits: DomainName and Type hold 25 characters, Inherited 6,
            ' Apply To 50, and the rest 255.
            strTableCreationQuery = "Create table [tblPermissions] ([DomainName] Text(25), [HostName] Text(255),[Object Name] Text(255), " & _
            " [Object Type] Text(255),[Fully qualified domain name of object] Text(255), [Owner] Text(255),[Name] Text(255), [Type] Text(25), [Permissions] Text(255), " & _
            "[Inherited] Text(6), [Apply To] Text(50))"

            If CreateMDB(strPermissionsReportFullDBName) = True Then
                If OpenConnection(varConnection, strPermissionsReportFullDBName) = True Then
                    varConnection.execute(strTableCreationQuery, , adExecuteNoRecords)
                    ' WHERE 1=2 returns no rows, only an updatable recordset carrying the table's
                    ' fields for AddNew.
                    If OpenRecordSet(varRecordset, "SELECT * FROM [tblPermissions] WHERE 1=2", varConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic, CursorLocation.adUseServer) = True Then
                        For iRowCount = 0 To objGrid.RowCount - 1

                            Err.Clear()

                            varRecordset.AddNew()
                            varRecordset("DomainName") = strDOmainName
                            varRecordset("HostName") = strHostName
                            For iColumnCount = 0 To objGrid.ColumnCount - 1
                                ' Grid column i is written to the field named by header i.
                                varRecordset(Trim(varcolArr(iColumnCount))) = objGrid.Rows(iRowCount).Cells.Item(iColumnCount).Value
                            Next iColumnCount

                            ' A failing field assignment or Update raises into the Catch, which
                            ' logs and returns False. Rows already saved stay in the file.
                            varRecordset.Update()

                            If Err.Number <> 0 Then
                                SavePermissionDataInMDBForReportViwer = False
                                WriteToLog(Err.Number, Err.Description, "SCHEDULE", "SaveInsightDataInMDBForReportViwer", "")
                                Exit For
                            End If

                        Next iRowCount

                        SavePermissionDataInMDBForReportViwer = True
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "frmInsightReports", "SavePermissionDataInMDBForReportViwer", "")
            SavePermissionDataInMDBForReportViwer = False
        Finally
            CloseConnection(varConnection)
            CloseRecordset(varRecordset, True)
        End Try

    End Function

    ''' <summary>
    ''' Joins the grid's column headers with commas. With bReverseOrder False each header is
    ''' bracketed for SQL, as in [Name],[Type]; with True they are plain, as in Name,Type. A grid
    ''' with no columns gives "".
    ''' </summary>
    Private Function GetHeaderColumns(ByRef objGrid As Object, Optional ByVal bReverseOrder As Boolean = False) As String
        Dim iColumnCount As Short
        Dim strColumnHeaderList As String = String.Empty
        Dim strTempColumnHeaderList As String = String.Empty

        If objGrid.ColumnCount > 0 Then
            If bReverseOrder = False Then
                strTempColumnHeaderList = strTempColumnHeaderList & "[" & objGrid.Columns(0).HeaderText & "]"

                For iColumnCount = 1 To CShort(objGrid.ColumnCount - 1)
                    strTempColumnHeaderList = strTempColumnHeaderList & "," & "[" & objGrid.Columns(iColumnCount).HeaderText & "]"
                Next
            Else
                strTempColumnHeaderList = strTempColumnHeaderList & objGrid.Columns(0).HeaderText

                For iColumnCount = 1 To CShort(objGrid.ColumnCount - 1)
                    strTempColumnHeaderList = strTempColumnHeaderList & "," & objGrid.Columns(iColumnCount).HeaderText
                Next
            End If
        End If
        strColumnHeaderList = strTempColumnHeaderList

        GetHeaderColumns = strColumnHeaderList

    End Function

    Public Sub ExportReportInfo(ByVal objTaskInfo As ReportSettings, _
                                    ByVal ExportPath As String, _
                                    ByVal ReportName As String, _
                                    ByVal ReportSource As String, _
                                    ByRef objGrd As System.Windows.Forms.DataGridView)


    End Sub

    ''' <summary>
    ''' Exports one report from a single .ark database with the given query, and e-mails it when the
    ''' task asks for that. Failures are logged and never raised.
    ''' </summary>
    Public Sub ExportReportDetails(ByVal objTaskInfo As ReportSettings, _
                            ByVal ExportPath As String, _
                            ByVal MDBFileName As String, _
                            ByVal strExportQuery As String, _
                            ByVal ReportName As String, _
                            ByVal ReportSource As String)

        '----------- step 1 - defining local variables
        Dim objExportUtility As Pelvera.ReportServices.Main = Nothing
        Dim strFormat As String = ""
        Dim strctsettings As Object = Nothing
        Dim strctSource As Dictionary(Of String, String) = Nothing

        Try

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            '----------- step 2 skip the export if Query not present
            If strExportQuery IsNot Nothing Then
                ' A Nothing query skips both the export and the e-mail. An empty string still goes
                ' through both, only without the ORDER BY step.
                If String.IsNullOrEmpty(strExportQuery) = False Then
                    ' Adds a sort by object name when the query selects that column and has no
                    ' ORDER BY of its own. For example, "SELECT [Object Name] FROM t" becomes
                    ' "SELECT [Object Name] FROM t ORDER BY [Object Name]". The test is
                    ' case-sensitive, so only an upper-case ORDER BY counts.
                    If strExportQuery.Contains("ORDER BY") = False AndAlso strExportQuery.Contains("[Object Name]") Then
                        strExportQuery &= Space(1) & "ORDER BY [Object Name]"
                    End If
                End If

                strFormat = objTaskInfo.ExportFormat

                ' The source dictionary keeps the report name as given. Only the copy used from
                ' here on has ":", "/" and "=" replaced, so "Users: A/B" becomes "Users- A-B".
                strctSource = New Dictionary(Of String, String)
                With strctSource
                    .Add("Report Name", ReportName)
                    .Add("Source", ReportSource)
                End With
                ReportName = ReportName.Replace(":", "-")
                ReportName = ReportName.Replace("/", "-")
                ReportName = ReportName.Replace("=", "-")
                If objTaskInfo.ExportReports Then

                    ' The exporter receives strctsettings as Nothing, and the export below runs
                    ' only if it is no longer Nothing after this call. The time stamp uses the
                    ' invariant culture, so its text does not depend on the machine's regional
                    ' settings.
                    objExportUtility = New Pelvera.ReportServices.Main("Admin Report Kit for Active Directory", "EVRENO", "8.5", ExportPath, CurrentPath("EVRENOErrorLog.Log", True), gblnIsEvalVersion, ReportName, DateTime.Now.ToString(System.Globalization.CultureInfo.InvariantCulture), strFormat, strctsettings, strctSource, 10)

                    ' An export failure is logged here so that the e-mail step below still runs.
                    Try
                        If strctsettings IsNot Nothing Then
                            ShowStatus("Expoting " & ReportName & " report...")
                            objExportUtility.ScheduleReportExportMDB(strctsettings, MDBFileName, strExportQuery, False, Nothing, "", Nothing, Nothing, Nothing)
                            objExportUtility.EndCustomExportprocess(strctsettings)
                        End If
                    Catch expExportReportexp As Exception
                        WriteToLog(Err.Number, "Error Occurred in exporting the report:" & ReportName & vbTab & expExportReportexp.Message, "SCHEDULE", "ExportReportInfo", "")
                    End Try
                End If

                ' E-mail does not depend on ExportReports, so a task can mail a report without
                ' exporting it to the folder.
                If objTaskInfo.EmailReport Then

                    Dim strSMTPServerName As String = objTaskInfo.SMTPServerName
                    Dim strMDBPath As String = "", strDumyFilepath As String = "",
                        strExcelAttachmentPath As String = ""

                    ShowStatus("E-mailing " & ReportName & " report...")
                    ' An empty SMTP server name logs a failure and sends nothing.
                    If String.IsNullOrEmpty(strSMTPServerName) = False Then
                        SendEmailReportDetails(ReportName, objTaskInfo.EMailFromAddress, objTaskInfo.EMailToAddress, _
                        objTaskInfo.EMailSubjectText, objTaskInfo.EMailBodyText, objTaskInfo.EMailAttachFormat, _
                        objTaskInfo.SMTPServerName, strMDBPath, objTaskInfo.EMailCanCompress, ReportSource, strExportQuery, MDBFileName, "")
                    Else
                        WriteToLog(Err.Number, "Send E-mail failed: SMTP Server is empty", "SCHEDULE", "ExportReportInfo", "")
                    End If
                End If
            End If

            System.Windows.Forms.Cursor.Current = Cursors.Default

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "SCHEDULE", "ExporttheReport", "")
        Finally
            ' Only the references are dropped here.
            If objExportUtility IsNot Nothing Then
                objExportUtility = Nothing
            End If
            If strctsettings IsNot Nothing Then
                strctsettings = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Works like ExportReportDetails, except that the one query runs against every database in
    ''' LstMDBFiles within one export session. EndCustomExportprocess closes the session once, after
    ''' the last file.
    ''' </summary>
    Public Sub ExportReportDetailsEx(ByVal objTaskInfo As ReportSettings, _
                            ByVal ExportPath As String, _
                            ByVal LstMDBFiles As List(Of String), _
                            ByVal strExportQuery As String, _
                            ByVal ReportName As String, _
                            ByVal ReportSource As String)

        '----------- step 1 - defining local variables
        Dim objExportUtility As Pelvera.ReportServices.Main = Nothing
        Dim strFormat As String = ""
        Dim strctsettings As Object = Nothing
        Dim strctSource As Dictionary(Of String, String) = Nothing

        Try

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            '----------- step 2 skip the export if Query not present
            If strExportQuery IsNot Nothing Then
                If String.IsNullOrEmpty(strExportQuery) = False Then
                    If strExportQuery.Contains("ORDER BY") = False AndAlso strExportQuery.Contains("[Object Name]") Then
                        strExportQuery &= Space(1) & "ORDER BY [Object Name]"
                    End If
                End If

                strFormat = objTaskInfo.ExportFormat

                strctSource = New Dictionary(Of String, String)
                With strctSource
                    .Add("Report Name", ReportName)
                    .Add("Source", ReportSource)
                End With

                ReportName = ReportName.Replace(":", "-")
                ReportName = ReportName.Replace("/", "-")
                ReportName = ReportName.Replace("=", "-")
                If objTaskInfo.ExportReports Then

                    objExportUtility = New Pelvera.ReportServices.Main("Admin Report Kit for Active Directory", "EVRENO", _
                                                            "8.5", ExportPath, CurrentPath("EVRENOErrorLog.Log", True), _
                                                            gblnIsEvalVersion, ReportName, _
                                                            DateTime.Now.ToString(System.Globalization.CultureInfo.InvariantCulture), _
                                                            strFormat, strctsettings, strctSource, 10)

                    Try
                        If strctsettings IsNot Nothing Then
                            ShowStatus("Expoting " & ReportName & " report...")
                            ' A Nothing list makes this loop raise. The inner Catch logs it, and
                            ' the e-mail step still runs.
                            For Each strMDBFile As String In LstMDBFiles
                                objExportUtility.ScheduleReportExportMDB(strctsettings, strMDBFile, strExportQuery, False, Nothing, "", Nothing, Nothing, Nothing)
                            Next
                            objExportUtility.EndCustomExportprocess(strctsettings)
                        End If
                    Catch expExportReportexp As Exception
                        WriteToLog(Err.Number, "Error Occurred in exporting the report:" & ReportName & vbTab & expExportReportexp.Message, "SCHEDULE", "ExportReportInfo", "")
                    End Try
                End If

                If objTaskInfo.EmailReport Then

                    Dim strSMTPServerName As String = objTaskInfo.SMTPServerName
                    Dim strMDBPath As String = "", strDumyFilepath As String = "",
                        strExcelAttachmentPath As String = ""

                    ShowStatus("E-mailing " & ReportName & " report...")
                    If String.IsNullOrEmpty(strSMTPServerName) = False Then
                        SendEmailReportDetailsEx(ReportName, objTaskInfo.EMailFromAddress, objTaskInfo.EMailToAddress, _
                        objTaskInfo.EMailSubjectText, objTaskInfo.EMailBodyText, objTaskInfo.EMailAttachFormat, _
                        objTaskInfo.SMTPServerName, strMDBPath, objTaskInfo.EMailCanCompress, ReportSource, strExportQuery, LstMDBFiles, "")
                    Else
                        WriteToLog(Err.Number, "Send E-mail failed: SMTP Server is empty", "SCHEDULE", "ExportReportInfo", "")
                    End If
                End If
            End If

            System.Windows.Forms.Cursor.Current = Cursors.Default
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "SCHEDULE", "ExportReportDetailsEx", "")
        Finally
            If objExportUtility IsNot Nothing Then
                objExportUtility = Nothing
            End If
            If strctsettings IsNot Nothing Then
                strctsettings = Nothing
            End If

        End Try

    End Sub

End Class
