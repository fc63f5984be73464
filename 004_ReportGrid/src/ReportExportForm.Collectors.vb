Partial Friend Class ReportExportForm

    ''' <summary>
    ''' Handles the custom report rows (report type 2) of one object name. Each report is collected
    ''' into its "-custom-" database under the output folder, then exported with its query.
    ''' </summary>
    Private Sub CollectDetailedReportInfo(ByVal strObjectName As String, _
                    ByVal varReportTypeEnum As EVRENOManager60.Support.Common.ReportTypeEnum, _
        ByVal strTaskAppDataADExportFolderName As String, ByRef objTaskInfo As ReportSettings)

        On Error Resume Next
        Dim varCustomReport As EVRENOManager60.CustomReport
        Dim varConnection As Object = Nothing
        Dim varRecordset As Object = Nothing
        Dim strReportQuery As String = ""
        Dim strDatabasfile As String = ""
        Dim strReportID, strReportDisplayTitle As String

        If OpenConnection(varConnection, CurrentPath("EVRENOSettings.src", True)) Then
            If OpenRecordSet(varRecordset, "Select [Task Name], [Report ID], [Object Name], [Report Title] from tblScheduledReports where [Task Name] = " & Quotes(objTaskInfo.TaskName) & " and [Object Name] = " & Quotes(strObjectName) & " and [Report Type] = " & varReportTypeEnum & " order by [Report ID]", varConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient) Then

                Do While Not varRecordset.EOF
                    strReportDisplayTitle = varRecordset("Report Title").Value
                    strReportID = varRecordset("Report ID").Value
                    ShowStatus("Collecting data for " & strReportDisplayTitle & " report...")

                    varCustomReport = New EVRENOManager60.CustomReport
                    varCustomReport.AppPath = strTaskAppDataADExportFolderName & "\"
                    varCustomReport.AppInstallFolderPath = CurrentPath("", True)
                    GetReportDatabaseName(objTaskInfo.DomainControllerName, varReportTypeEnum, "", strReportID, strDatabasfile)
                    varCustomReport.HostName = objTaskInfo.DomainControllerName
                    varCustomReport.TargetHostName = objTaskInfo.DomainControllerName
                    varCustomReport.DomainName = objTaskInfo.DomainName

                    If String.IsNullOrEmpty(objTaskInfo.Password) = False Then
                        varCustomReport.ConnectAsUser = objTaskInfo.UserName
                        varCustomReport.ConnectAsPassword = objTaskInfo.Password
                    Else
                        varCustomReport.ConnectAsUser = ""
                        varCustomReport.ConnectAsPassword = ""
                    End If

                    strReportQuery = String.Empty
                    varCustomReport.Collect(strReportQuery, strReportID, varReportTypeEnum, strDatabasfile, 0, False, True)
                    pbrStatus.Value += 1

                    ShowStatus("Exporting " & strReportDisplayTitle & " report...")
                    mReportQuery = String.Empty
                    mReportQuery = varCustomReport.Query(strReportID)
                    ExportReportDetails(varObjTaskInfo, strTaskAppDataADExportFolderName, System.IO.Path.Combine(strTaskAppDataADExportFolderName, strDatabasfile), mReportQuery, strReportDisplayTitle, objTaskInfo.DomainName & "(" & objTaskInfo.DomainControllerName & ")")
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

        varCustomReport = Nothing
        Exit Sub
        Resume ErrOut
    End Sub

    ''' <summary>
    ''' Handles the forest report rows (report type 3) of one object name. The object name is the
    ''' class whose forest-wide report is collected and exported.
    ''' </summary>
    Private Sub CollectSitesReportInfo(ByVal strObjectName As String, _
                    ByVal varReportTypeEnum As EVRENOManager60.Support.Common.ReportTypeEnum, _
        ByVal strTaskAppDataADExportFolderName As String, ByRef objTaskInfo As ReportSettings)

        On Error Resume Next
        Dim varForestReport As EVRENOManager60.ForestReport
        Dim varConnection As Object = Nothing
        Dim varRecordset As Object = Nothing
        Dim strReportQuery As String = ""
        Dim strDatabasfile As String = ""
        Dim strReportID, strReportDisplayTitle As String

        If OpenConnection(varConnection, CurrentPath("EVRENOSettings.src", True)) Then
            If OpenRecordSet(varRecordset, "Select [Task Name], [Report ID], [Object Name], [Report Title] from tblScheduledReports where [Task Name] = " & Quotes(objTaskInfo.TaskName) & " and [Object Name] = " & Quotes(strObjectName) & " and [Report Type] = " & varReportTypeEnum & " order by [Report ID]", varConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient) Then

                Do While Not varRecordset.EOF
                    strReportDisplayTitle = varRecordset("Report Title").Value
                    strReportID = varRecordset("Report ID").Value
                    ShowStatus("Collecting data for " & strReportDisplayTitle & " report...")

                    varForestReport = New EVRENOManager60.ForestReport
                    varForestReport.AppPath = strTaskAppDataADExportFolderName & "\"
                    varForestReport.AppInstallFolderPath = CurrentPath("", True)
                    GetReportDatabaseName(objTaskInfo.DomainControllerName, varReportTypeEnum, strObjectName, "", strDatabasfile)
                    varForestReport.HostName = objTaskInfo.DomainControllerName
                    varForestReport.TargetHostName = objTaskInfo.DomainControllerName
                    varForestReport.DomainName = objTaskInfo.DomainName

                    If String.IsNullOrEmpty(objTaskInfo.Password) = False Then
                        varForestReport.ConnectAsUser = objTaskInfo.UserName
                        varForestReport.ConnectAsPassword = objTaskInfo.Password
                    Else
                        varForestReport.ConnectAsUser = ""
                        varForestReport.ConnectAsPassword = ""
                    End If

                    strReportQuery = String.Empty
                    varForestReport.Collect(strReportQuery, strObjectName, strReportID, varReportTypeEnum, strDatabasfile, 0, False, True)
                    pbrStatus.Value += 1

                    ShowStatus("Exporting " & strReportDisplayTitle & " report...")
                    mReportQuery = String.Empty
                    mReportQuery = varForestReport.Query(strReportID, varReportTypeEnum, strObjectName)
                    ExportReportDetails(varObjTaskInfo, strTaskAppDataADExportFolderName, System.IO.Path.Combine(strTaskAppDataADExportFolderName, strDatabasfile), mReportQuery, strReportDisplayTitle, objTaskInfo.DomainName & "(" & objTaskInfo.DomainControllerName & ")")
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

        varForestReport = Nothing
        Exit Sub
        Resume ErrOut
    End Sub

    ''' <summary>
    ''' Handles the permissions report rows (report type 4) of one object name. Each report is
    ''' collected once, then exported from every report database listed for its report ID, domain
    ''' and controller.
    ''' </summary>
    Private Sub CollectRPOReportInfo(ByVal strObjectName As String, _
                    ByVal varReportTypeEnum As EVRENOManager60.Support.Common.ReportTypeEnum, _
        ByVal strTaskAppDataADExportFolderName As String, ByRef objTaskInfo As ReportSettings)

        On Error Resume Next
        Dim varPermissionsReport As EVRENOManager60.PermissionsReport
        Dim varConnection As Object = Nothing
        Dim varRecordset As Object = Nothing
        Dim varDatabasePathList As Object = Nothing
        Dim lstData As List(Of String) = Nothing
        Dim strReportQuery As String = ""
        Dim strDatabasfile As String = ""
        Dim strReportID, strReportDisplayTitle As String

        If OpenConnection(varConnection, CurrentPath("EVRENOSettings.src", True)) Then
            If OpenRecordSet(varRecordset, "Select [Task Name], [Report ID], [Object Name], [Report Title] from tblScheduledReports where [Task Name] = " & Quotes(objTaskInfo.TaskName) & " and [Object Name] = " & Quotes(strObjectName) & " and [Report Type] = " & varReportTypeEnum & " order by [Report ID]", varConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient) Then

                Do While Not varRecordset.EOF
                    strReportDisplayTitle = varRecordset("Report Title").Value
                    strReportID = varRecordset("Report ID").Value
                    ShowStatus("Collecting data for " & strReportDisplayTitle & " report...")

                    varPermissionsReport = New EVRENOManager60.PermissionsReport
                    varPermissionsReport.AppPath = strTaskAppDataADExportFolderName & "\"
                    varPermissionsReport.AppInstallFolderPath = CurrentPath("", True)
                    GetReportDatabaseName(objTaskInfo.DomainControllerName, varReportTypeEnum, "", strReportID, strDatabasfile)
                    varPermissionsReport.HostName = objTaskInfo.DomainControllerName
                    varPermissionsReport.TargetHostName = objTaskInfo.DomainControllerName
                    varPermissionsReport.DomainName = objTaskInfo.DomainName

                    If String.IsNullOrEmpty(objTaskInfo.Password) = False Then
                        varPermissionsReport.ConnectAsUser = objTaskInfo.UserName
                        varPermissionsReport.ConnectAsPassword = objTaskInfo.Password
                    Else
                        varPermissionsReport.ConnectAsUser = ""
                        varPermissionsReport.ConnectAsPassword = ""
                    End If

                    strReportQuery = String.Empty
                    varPermissionsReport.Collect(strReportQuery, strReportID, varReportTypeEnum, strDatabasfile, 0, False, True)
                    ShowStatus("Generating " & strReportDisplayTitle & " report...")
                    GetPermissionsReportDatabaseList(strReportID, objTaskInfo.DomainName, objTaskInfo.DomainControllerName, System.IO.Path.Combine(strTaskAppDataADExportFolderName, strDatabasfile), varDatabasePathList)
                    pbrStatus.Value += 1

                    ShowStatus("Exporting " & strReportDisplayTitle & " report...")
                    mReportQuery = String.Empty
                    mReportQuery = varPermissionsReport.Query(strReportID)
                    lstData = Nothing
                    If varDatabasePathList IsNot Nothing Then
                        lstData = New List(Of String)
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

        varPermissionsReport = Nothing
        Exit Sub
        Resume ErrOut
    End Sub

    ''' <summary>
    ''' Handles the builtin object report rows (report type 5) of one object class. The report item
    ''' comes from the object class; its stored parameter values are written into the report
    ''' database before the report is collected and exported.
    ''' </summary>
    Private Sub CollectBuiltinReportInfo(ByVal strObjectName As String, _
                    ByVal varReportTypeEnum As EVRENOManager60.Support.Common.ReportTypeEnum, _
        ByVal strTaskAppDataADExportFolderName As String, ByRef objTaskInfo As ReportSettings)

        On Error Resume Next
        Dim varBuiltinReport As EVRENOManager60.BuiltinReport
        Dim varBRItemObject As Object = Nothing
        Dim varConnection As Object = Nothing
        Dim varRecordset As Object = Nothing
        Dim strReportQuery As String = ""
        Dim strDatabasfile As String = ""
        Dim strFullMDBPathName As String
        Dim strReportID, strReportDisplayTitle As String

        If OpenConnection(varConnection, CurrentPath("EVRENOSettings.src", True)) Then
            If OpenRecordSet(varRecordset, "Select [Task Name], [Report ID], [Object Name], [Report Title] from tblScheduledReports where [Task Name] = " & Quotes(objTaskInfo.TaskName) & " and [Object Name] = " & Quotes(strObjectName) & " and [Report Type] = " & varReportTypeEnum & " order by [Report ID]", varConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly, CursorLocation.adUseClient) Then

                Do While Not varRecordset.EOF
                    strReportDisplayTitle = varRecordset("Report Title").Value
                    strReportID = varRecordset("Report ID").Value
                    ShowStatus("Collecting data for " & strReportDisplayTitle & " report...")

                    varBuiltinReport = New EVRENOManager60.BuiltinReport
                    varBuiltinReport.AppPath = strTaskAppDataADExportFolderName & "\"
                    varBuiltinReport.AppInstallFolderPath = CurrentPath("", True)
                    varBRItemObject = Nothing
                    varBuiltinReport.GetBuiltinReportItemObject(strObjectName, strReportID, varBRItemObject)
                    varBuiltinReport.BuiltinReportItemObject = varBRItemObject
                    GetReportDatabaseName(objTaskInfo.DomainControllerName, EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectReport, strObjectName, "", strDatabasfile)
                    strFullMDBPathName = System.IO.Path.Combine(strTaskAppDataADExportFolderName, strDatabasfile)
                    varBuiltinReport.HostName = objTaskInfo.DomainControllerName
                    varBuiltinReport.TargetHostName = objTaskInfo.DomainControllerName
                    varBuiltinReport.DomainName = objTaskInfo.DomainName

                    If String.IsNullOrEmpty(objTaskInfo.Password) = False Then
                        varBuiltinReport.ConnectAsUser = objTaskInfo.UserName
                        varBuiltinReport.ConnectAsPassword = objTaskInfo.Password
                    Else
                        varBuiltinReport.ConnectAsUser = ""
                        varBuiltinReport.ConnectAsPassword = ""
                    End If

                    UpdateInSightParaValue(objTaskInfo.TaskName, strObjectName, strReportID, CurrentPath("EVRENOSettings.src", True), strFullMDBPathName)
                    strReportQuery = String.Empty
                    varBuiltinReport.Collect(strReportQuery, strObjectName, varBRItemObject.PrimaryReportID(0), EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectReport, strDatabasfile, 0, False, True)
                    pbrStatus.Value += 1

                    ShowStatus("Exporting " & strReportDisplayTitle & " report...")
                    mReportQuery = String.Empty
                    mReportQuery = varBuiltinReport.Query(strReportID, strObjectName, CurrentPath("ARKADBRRpt.ark", True))
                    ExportReportDetails(varObjTaskInfo, strTaskAppDataADExportFolderName, strFullMDBPathName, mReportQuery, strReportDisplayTitle, objTaskInfo.DomainName & "(" & objTaskInfo.DomainControllerName & ")")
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

        varBuiltinReport = Nothing
        Exit Sub
        Resume ErrOut
    End Sub

End Class
