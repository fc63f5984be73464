Partial Friend Class ReportExportForm

    ''' <summary>Handles the custom report rows (report type 2) of one object name.</summary>
    Private Sub CollectDetailedReportInfo(ByVal strObjectName As String, _
                    ByVal varReportTypeEnum As EVRENOManager60.Support.Common.ReportTypeEnum, _
        ByVal strTaskAppDataADExportFolderName As String, ByRef objTaskInfo As ReportSettings)
        ' All four wrappers forward their arguments unchanged. The behaviour for each report type
        ' is chosen inside CollectObjectBasedReportInfo by varReportTypeEnum.
        CollectObjectBasedReportInfo(strObjectName, varReportTypeEnum, strTaskAppDataADExportFolderName, objTaskInfo)
    End Sub

    ''' <summary>Handles the forest report rows (report type 3) of one object name.</summary>
    Private Sub CollectSitesReportInfo(ByVal strObjectName As String, _
                    ByVal varReportTypeEnum As EVRENOManager60.Support.Common.ReportTypeEnum, _
        ByVal strTaskAppDataADExportFolderName As String, ByRef objTaskInfo As ReportSettings)
        CollectObjectBasedReportInfo(strObjectName, varReportTypeEnum, strTaskAppDataADExportFolderName, objTaskInfo)
    End Sub

    ''' <summary>Handles the permissions report rows (report type 4) of one object name.</summary>
    Private Sub CollectRPOReportInfo(ByVal strObjectName As String, _
                    ByVal varReportTypeEnum As EVRENOManager60.Support.Common.ReportTypeEnum, _
        ByVal strTaskAppDataADExportFolderName As String, ByRef objTaskInfo As ReportSettings)
        CollectObjectBasedReportInfo(strObjectName, varReportTypeEnum, strTaskAppDataADExportFolderName, objTaskInfo)
    End Sub

    ''' <summary>Handles the builtin object report rows (report type 5) of one object class.</summary>
    Private Sub CollectBuiltinReportInfo(ByVal strObjectName As String, _
                    ByVal varReportTypeEnum As EVRENOManager60.Support.Common.ReportTypeEnum, _
        ByVal strTaskAppDataADExportFolderName As String, ByRef objTaskInfo As ReportSettings)
        CollectObjectBasedReportInfo(strObjectName, varReportTypeEnum, strTaskAppDataADExportFolderName, objTaskInfo)
    End Sub

    ''' <summary>
    ''' Handles the rows of one object name for the custom (2), forest (3), permissions (4) and
    ''' builtin object (5) reports. Each row gets a new collector of its report type; the report is
    ''' collected into its database under the output folder, then exported with its query. A forest
    ''' report's object name is the class whose forest-wide report is collected. A permissions report
    ''' is exported from every report database listed for its report ID, domain and controller. A
    ''' builtin report's item comes from the object class, and its stored parameter values are
    ''' written into the report database before it is collected.
    ''' </summary>
    Private Sub CollectObjectBasedReportInfo(ByVal strObjectName As String, _
                    ByVal varReportTypeEnum As EVRENOManager60.Support.Common.ReportTypeEnum, _
        ByVal strTaskAppDataADExportFolderName As String, ByRef objTaskInfo As ReportSettings)

        ' A failing statement is skipped and execution goes on with the next one. A failed Collect
        ' therefore does not stop the export step or the rows after it.
        On Error Resume Next
        Dim varReport As Object = Nothing
        Dim varBRItemObject As Object = Nothing
        Dim varConnection As Object = Nothing
        Dim varRecordset As Object = Nothing
        Dim varDatabasePathList As Object = Nothing
        Dim lstData As List(Of String) = Nothing
        Dim strReportQuery As String = ""
        Dim strDatabasfile As String = ""
        Dim strFullMDBPathName As String
        Dim strReportID, strReportDisplayTitle As String

        ' The schedule rows are read from the settings database in the install folder, not from
        ' the task's output folder.
        If OpenConnection(varConnection, CurrentPath("EVRENOSettings.src", True)) Then
            ' Text values are wrapped by Quotes and the report type is appended as a number. For
            ' example, task "Weekly", object "user" and type 3 give "... [Object Name] = 'user'
            ' and [Report Type] = 3 order by [Report ID]", assuming Quotes adds single quotes. The
            ' ORDER BY makes the reports run and export in report ID order.
            If OpenRecordSet(varRecordset, "Select [Task Name], [Report ID], [Object Name], [Report Title] from tblScheduledReports where [Task Name] = " & Quotes(objTaskInfo.TaskName) & " and [Object Name] = " & Quotes(strObjectName) & " and [Report Type] = " & varReportTypeEnum & " order by [Report ID]", varConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient) Then

                ' The cursor is read-only and forward-only, so each row is visited once.
                Do While Not varRecordset.EOF
                    strReportDisplayTitle = varRecordset("Report Title").Value
                    strReportID = varRecordset("Report ID").Value
                    ShowStatus("Collecting data for " & strReportDisplayTitle & " report...")

                    Select Case varReportTypeEnum
                        Case 2
                            varReport = New EVRENOManager60.CustomReport
                        Case 3
                            varReport = New EVRENOManager60.ForestReport
                        Case 4
                            varReport = New EVRENOManager60.PermissionsReport
                        Case 5
                            varReport = New EVRENOManager60.BuiltinReport
                    End Select
                    ' AppPath gets a trailing backslash. The database path below is built with
                    ' Path.Combine instead.
                    varReport.AppPath = strTaskAppDataADExportFolderName & "\"
                    varReport.AppInstallFolderPath = CurrentPath("", True)

                    ' The forest and builtin databases are named by object class, the others by report ID.
                    Select Case varReportTypeEnum
                        Case 3
                            GetReportDatabaseName(objTaskInfo.DomainControllerName, varReportTypeEnum, strObjectName, "", strDatabasfile)
                        Case 5
                            ' The item is cleared first, so a failed lookup leaves it as Nothing
                            ' rather than the previous row's item.
                            varBRItemObject = Nothing
                            ' The lookup uses the object class and the row's report ID, and fills
                            ' varBRItemObject by reference. Its PrimaryReportID(0) is used again
                            ' by Collect below.
                            varReport.GetBuiltinReportItemObject(strObjectName, strReportID, varBRItemObject)
                            varReport.BuiltinReportItemObject = varBRItemObject
                            ' The builtin report's database is named like an object report's, from
                            ' the class name.
                            GetReportDatabaseName(objTaskInfo.DomainControllerName, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectReport, strObjectName, "", strDatabasfile)
                        Case Else
                            GetReportDatabaseName(objTaskInfo.DomainControllerName, varReportTypeEnum, "", strReportID, strDatabasfile)
                    End Select
                    ' For example, folder "C:\Out\Weekly" and file "Report.mdb" give
                    ' "C:\Out\Weekly\Report.mdb". This full path is used for the parameter update,
                    ' the permissions list and the export.
                    strFullMDBPathName = System.IO.Path.Combine(strTaskAppDataADExportFolderName, strDatabasfile)
                    ' The host and the target host are both the task's domain controller.
                    varReport.HostName = objTaskInfo.DomainControllerName
                    varReport.TargetHostName = objTaskInfo.DomainControllerName
                    varReport.DomainName = objTaskInfo.DomainName

                    ' Credentials are passed only when a password is stored. A user name with an
                    ' empty password is dropped, and both values are sent empty.
                    If String.IsNullOrEmpty(objTaskInfo.Password) = False Then
                        varReport.ConnectAsUser = objTaskInfo.UserName
                        varReport.ConnectAsPassword = objTaskInfo.Password
                    Else
                        varReport.ConnectAsUser = ""
                        varReport.ConnectAsPassword = ""
                    End If

                    ' Each Collect call starts from an empty query string, not the previous row's.
                    strReportQuery = String.Empty
                    Select Case varReportTypeEnum
                        Case 3
                            ' The forest collector gets the class name and the report ID. The
                            ' other collectors get only the report ID.
                            varReport.Collect(strReportQuery, strObjectName, strReportID, varReportTypeEnum, strDatabasfile, 0, False, True)
                        Case 5
                            UpdateInSightParaValue(objTaskInfo.TaskName, strObjectName, strReportID, CurrentPath("EVRENOSettings.src", True), strFullMDBPathName)
                            ' The builtin collector runs as an object report under the item's
                            ' first primary report ID, not the row's report ID.
                            varReport.Collect(strReportQuery, strObjectName, varBRItemObject.PrimaryReportID(0), EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectReport, strDatabasfile, 0, False, True)
                        Case Else
                            varReport.Collect(strReportQuery, strReportID, varReportTypeEnum, strDatabasfile, 0, False, True)
                    End Select
                    ' Only the permissions report has this extra step and the "Generating" status.
                    ' It gathers the database list that its export reads.
                    If varReportTypeEnum = 4 Then
                        ShowStatus("Generating " & strReportDisplayTitle & " report...")
                        GetPermissionsReportDatabaseList(strReportID, objTaskInfo.DomainName, objTaskInfo.DomainControllerName, strFullMDBPathName, varDatabasePathList)
                    End If
                    ' The bar moves one step after collecting and one after exporting, so a task
                    ' with 3 rows advances it by 6.
                    pbrStatus.Value += 1

                    ShowStatus("Exporting " & strReportDisplayTitle & " report...")
                    ' mReportQuery is a form field. It is reset so that a skipped Query call
                    ' cannot export with the previous row's query.
                    mReportQuery = String.Empty
                    Select Case varReportTypeEnum
                        Case 3
                            mReportQuery = varReport.Query(strReportID, varReportTypeEnum, strObjectName)
                        Case 5
                            ' The builtin query also reads the ARKADBRRpt.ark file in the install
                            ' folder.
                            mReportQuery = varReport.Query(strReportID, strObjectName, CurrentPath("ARKADBRRpt.ark", True))
                        Case Else
                            mReportQuery = varReport.Query(strReportID)
                    End Select
                    If varReportTypeEnum = 4 Then
                        ' The list is rebuilt for every row. When no database list came back, the
                        ' export gets an empty list.
                        lstData = New List(Of String)
                        If varDatabasePathList IsNot Nothing Then
                            For Each strDatabasePath As String In varDatabasePathList
                                lstData.Add(strDatabasePath)
                            Next
                        End If
                        ' The last argument labels the export with the domain and controller, for
                        ' example "corp.local(DC01)".
                        ExportReportDetailsEx(varObjTaskInfo, strTaskAppDataADExportFolderName, lstData, mReportQuery, strReportDisplayTitle, objTaskInfo.DomainName & "(" & objTaskInfo.DomainControllerName & ")")
                    Else
                        ExportReportDetails(varObjTaskInfo, strTaskAppDataADExportFolderName, strFullMDBPathName, mReportQuery, strReportDisplayTitle, objTaskInfo.DomainName & "(" & objTaskInfo.DomainControllerName & ")")
                    End If
                    pbrStatus.Value += 1
                    ' The status is cleared between rows.
                    ShowStatus(Nothing)
                    ' Without MoveNext, the loop would repeat the same row forever.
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

        varReport = Nothing
        Exit Sub
        Resume ErrOut
    End Sub

    ''' <summary>
    ''' Handles an Azure AD task (report types 14 to 20). The Power Export wizard keeps its report,
    ''' tenant and account in the task's row of tblConnectionMGRSettings in ServerSettings.XML. The
    ''' report is collected as the main window collects it, with the account's stored profile, into
    ''' the tenant store under the output folder, then exported from it.
    ''' </summary>
    Private Sub CollectAzureReportInfo(ByVal strTaskAppDataADExportFolderName As String, ByRef objTaskInfo As ReportSettings)
        Dim dtTasks As New DataTable
        ' The whole tblConnectionMGRSettings table is loaded, then filtered by task name below.
        EVRENOManager60.Support.Common.GetDataFromXML(CurrentPath("ServerSettings.XML", True), dtTasks, "tblConnectionMGRSettings")
        ' Every row saved for the task is collected and exported on its own. When no row matches,
        ' nothing is done.
        For Each drTask As DataRow In dtTasks.Select("[Task Name] = " & Quotes(objTaskInfo.TaskName))
            ' Each row has its own Try, so a failing row is logged and the next row still runs.
            Try
                Dim objCollection As New MelteRio.AzureReportCollection
                objCollection.AppPath = strTaskAppDataADExportFolderName
                objCollection.SettingsPath = CurrentPath("ServerSettings.XML", True)
                objCollection.TenantName = drTask("Tenant Name")
                objCollection.UserName = drTask("User Name")
                objCollection.ReportNodeName = drTask("Parent Name")
                objCollection.ReportNodeValue = drTask("Report Text")
                objCollection.SelectedReportTableName = drTask("Report TableName")
                objCollection.SelectedReportParentTableName = drTask("Parent TableName")
                objCollection.IsCustomReport = CBool(drTask("IsCustomReport"))
                ' Nvl turns a missing date or day value into "".
                objCollection.DaySelection = Nvl(drTask("Day Selection"), "")
                objCollection.SelectedFromDate = Nvl(drTask("From Date"), "")
                objCollection.SelectedToDate = Nvl(drTask("To Date"), "")
                ' The users of a User Permissions report are saved as one "|"-separated list.
                objCollection.selectedUser.AddRange(CStr(Nvl(drTask("User Permission"), "")).Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries))
                ShowStatus("Collecting data for " & drTask("Report Text") & " report...")
                Dim strStore As String = Nothing
                ' The store path is returned by reference. CreateMDB must create the file there
                ' before CollectData writes into it.
                objCollection.GetDataBaseLocation(strStore)
                CreateMDB(strStore)
                objCollection.CollectData()
                ShowStatus("Exporting " & drTask("Report Text") & " report...")
                ' The export reads the whole selected table, bracketed so that names with spaces
                ' still work. It is labelled with the tenant name.
                ExportReportDetails(objTaskInfo, strTaskAppDataADExportFolderName, strStore, "Select * from [" & objCollection.SelectedReportTableName & "]", drTask("Report Text"), objCollection.TenantName)
                ShowStatus(Nothing)
            Catch ex As Exception
                WriteToLog(0, ex.Message, "SCHEDULE", "CollectAzureReportInfo", "")
            End Try
        Next
    End Sub

End Class
