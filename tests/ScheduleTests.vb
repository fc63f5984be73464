Imports System.IO
Imports System.Reflection
Imports Xunit

''' <summary>
''' EVRENOSchedule (004): a task saved in EVRENOSettings.src, run by its export form as it runs
''' after the licence check, against the Jet and AD stand-ins.
''' </summary>
<Collection("DataFolder")>
Public Class ScheduleTests

    Private Shared ReadOnly Server As String = Environment.GetEnvironmentVariable("EVR_LDAP_SERVER")

    Private Shared Sub Execute(ByVal connection As Object, ByVal sql As String)
        Try
            connection.Execute(sql)
        Catch ex As Exception
            ' The table is there already.
        End Try
    End Sub

    Private Shared Sub RunFormStep(ByVal form As Object, ByVal name As String, ByVal ParamArray args As Object())
        GetType(ReportGrid.ReportExportForm).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, args)
    End Sub

    ''' <summary>
    ''' The task's run as EVRENOSchedule.exe makes it once the licence check has passed: its hosts,
    ''' its export settings, then the collection and export of every report.
    ''' </summary>
    Private Shared Sub RunTask(ByVal taskName As String)
        ReportGrid.ScheduleHelpers.gstrCurrentTaskName = taskName
        Using form As New ReportGrid.ReportExportForm
            Dim taskInfo As New ReportGrid.ReportSettings
            taskInfo.TaskName = taskName
            GetType(ReportGrid.ReportExportForm).GetField("varObjTaskInfo", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(form, taskInfo)
            RunFormStep(form, "GetTasksHostsInfo", taskName, taskInfo)
            RunFormStep(form, "GetTaskExportSettings", taskName, taskInfo)
            RunFormStep(form, "CollectAllScheduledReports", taskInfo)
        End Using
    End Sub

    <Fact>
    Public Sub SavedUserReportTaskIsCollectedAndExportedAsCsv()
        Dim taskName As String = "Schedule Test " & Guid.NewGuid().ToString("N")
        Dim exportPath As String = Path.Combine(Path.GetTempPath(), "schedule-" & Guid.NewGuid().ToString("N"))
        Dim settingsDb As String = ReportGrid.ScheduleHelpers.CurrentPath("EVRENOSettings.src", True)
        Directory.CreateDirectory(Path.GetDirectoryName(settingsDb))
        If Not File.Exists(settingsDb) Then CreateObject("ADOX.Catalog").Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & settingsDb)
        Dim cn As Object = CreateObject("ADODB.Connection")
        cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & settingsDb)
        Execute(cn, "CREATE TABLE tblScheduleMain ([Task Name] Text(255), [Report Type] Long)")
        Execute(cn, "CREATE TABLE tblScheduledReports ([Task Name] Text(255), [Report ID] Text(255), [Object Name] Text(255), [Report Title] Text(255), [Report Type] Long)")
        Execute(cn, "CREATE TABLE tblScheduledHosts ([Task Name] Text(255), [Domain Name] Text(255), [Host Name] Text(255), [User Name] Text(255))")
        Execute(cn, "CREATE TABLE tblExportSettings ([Task Name] Text(255), [Export] YesNo, [Export Path] Text(255), [Export Format] Text(6), [Printer] Text(255), [Create time stamp folder] Text(6), [E-mail] YesNo)")
        cn.Execute("INSERT INTO tblScheduleMain ([Task Name], [Report Type]) VALUES ('" & taskName & "', 0)")
        cn.Execute("INSERT INTO tblScheduledReports ([Task Name], [Report ID], [Object Name], [Report Title], [Report Type]) VALUES ('" & taskName & "', 'UserReport1', 'User', 'Users General', 0)")
        cn.Execute("INSERT INTO tblScheduledHosts ([Task Name], [Domain Name], [Host Name], [User Name]) VALUES ('" & taskName & "', 'corp.test', '" & Server & "', '')")
        cn.Execute("INSERT INTO tblExportSettings ([Task Name], [Export], [Export Path], [Export Format], [Printer], [Create time stamp folder], [E-mail]) VALUES ('" & taskName & "', True, '" & exportPath & "', 'CSV', '', 'No', False)")
        cn.Close()

        Try
            RunTask(taskName)

            Dim csv As String = File.ReadAllText(Path.Combine(exportPath, "Users General.csv"))
            Assert.Contains("alice@corp.test", csv)
            ' The working report databases are removed after the run.
            Assert.Empty(Directory.GetFiles(exportPath, "*.ark"))
        Finally
            cn = CreateObject("ADODB.Connection")
            cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & settingsDb)
            For Each table As String In New String() {"tblScheduleMain", "tblScheduledReports", "tblScheduledHosts", "tblExportSettings"}
                cn.Execute("DELETE FROM " & table & " WHERE [Task Name] = '" & taskName & "'")
            Next
            cn.Close()
            If Directory.Exists(exportPath) Then Directory.Delete(exportPath, True)
        End Try
    End Sub

    ''' <summary>
    ''' Power Export of a custom report (mnuPowerExportCustomReports_Click): the task that the
    ''' wizard saves on Finish is run as EVRENOSchedule.exe runs it. The report's table is built before
    ''' the export reads it, and the file takes the report's title.
    ''' </summary>
    <Fact>
    Public Sub CustomReportTaskSavedByPowerExportIsCollectedAndExported()
        Dim taskName As String = "Custom export " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim exportPath As String = Path.Combine(Path.GetTempPath(), "schedule-" & Guid.NewGuid().ToString("N"))
        Dim strDomain As String = String.Empty, strTarget As String = String.Empty, strHost As String = String.Empty
        Directory.CreateDirectory(EVRENOManager60.Support.Common.CurrentPath(""))
        Reporting.StartupHelpers.CheckMDACComponents()
        Reporting.StartupHelpers.InitializeADEnv()
        Reporting.StartupHelpers.AddUserContextInfoOfDomainToConnMGR(Reporting.ReportConstants.gobjConnectionMGR, "corp.test", Server, "", "", Reporting.ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser, Reporting.DomainSelectionInfo.DcNameInputOption.DCNameInputOptionSpecifiedDC)
        Using objWizard As New Reporting.CustomReportWizard
            Dim lvwSelected As New ListView
            Dim colFields As New Collection
            For Each strField As String In New String() {"Object Name", "E-mail"}
                lvwSelected.Items.Add(strField)
                colFields.Add(New Reporting.ObjectSelectionInfo With {.FieldName = strField, .ADObjectName = "User", .TabName = "General", .TableName = "tblUserGeneral", .TabID = "UserReport1"}, LCase(strField))
            Next
            objWizard.SaveCustomReport("Mail list", "", "User", "9.0.00", EVRENOManager60.Support.Common.CurrentPath("EVRENOCustom.src"))
            objWizard.SaveCustomReportDetails("Mail list", "User", lvwSelected, colFields)
        End Using
        Dim objTask As New Reporting.ReportTaskState With {.Mode = "Create", .ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedCustomReport, .IsAzureReport = "False"}
        Reporting.ReportFunctions.MoveDataForTask(Reporting.ReportConstants.TaskDataMoveTarget.MoveTaskDataToTempDatabase, objTask)
        Reporting.ReportFunctions.AddNewConnectionFromConnectionID(Reporting.ReportConstants.gobjConnectionMGR.GetLastConnectionID(), strDomain, strTarget, strHost)

        Try
            Using objTimer As Timer = ToolJobsTests.AnswerPowerExportPrompts()
                Using objForm As New Reporting.PowerExportForm
                    objForm.ReportSelectionInfoObject = New Reporting.ReportSelectionInfo With {.ConnectionObjectID = strHost, .TargetServerName = strTarget}
                    objForm.gTaskSettings = objTask
                    objForm.Show()
                    Application.DoEvents()
                    ' Step 1: the report under Users; then the domain controller, the delivery, the schedule and Finish.
                    Dim objNode As TreeNode = objForm.tvwReports.Nodes.Find("Mail list", True)(0)
                    objNode.Parent.Checked = True
                    objNode.Checked = True
                    objForm.tvwReports.SelectedNode = objNode
                    objForm.cmdNext.PerformClick()
                    objForm.cmdNext.PerformClick()
                    objForm.ChkExport.Checked = True
                    objForm.txtExportPath.Text = exportPath
                    objForm.MonthlyOption.Checked = True ' CSV
                    objForm.cmdNext.PerformClick()
                    objForm.TxtTaskName.Text = taskName
                    objForm.cmdNext.PerformClick()
                    objForm.cmdNext.PerformClick()
                End Using
            End Using

            RunTask(taskName)

            Dim csv As String = File.ReadAllText(Directory.GetFiles(exportPath, "Users-Mail list.csv", SearchOption.AllDirectories).Single())
            Assert.Contains("""alice@corp.test""", csv)
        Finally
            If Directory.Exists(exportPath) Then Directory.Delete(exportPath, True)
        End Try
    End Sub

End Class
