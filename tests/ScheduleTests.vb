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

    Private Shared Sub RunFormStep(ByVal form As Object, ByVal name As String, ByVal ParamArray args As Object())
        GetType(ReportGrid.ReportExportForm).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, args)
    End Sub

    ''' <summary>
    ''' The task's run as EVRENOSchedule.exe makes it once the licence check has passed: its hosts,
    ''' its export settings, then the collection and export of every report.
    ''' </summary>
    Friend Shared Sub RunTask(ByVal taskName As String)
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

    ''' <summary>
    ''' Saves a task of the test domain's Users General report with the given export settings and
    ''' runs it as the export form runs it.
    ''' </summary>
    Private Shared Sub RunUsersGeneralTask(ByVal exportSettings As Dictionary(Of String, Object))
        Dim taskName As String = "Schedule Test " & Guid.NewGuid().ToString("N")
        ' The settings database as the program's start makes it.
        Directory.CreateDirectory(EVRENOManager60.Support.Common.CurrentPath(""))
        Reporting.StartupHelpers.CreateDefaultADDatabases()
        Dim settingsDb As String = ReportGrid.ScheduleHelpers.CurrentPath("EVRENOSettings.src", True)
        Dim cn As Object = CreateObject("ADODB.Connection")
        cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & settingsDb)
        cn.Execute("INSERT INTO tblScheduleMain ([Task Name], [Report Type]) VALUES ('" & taskName & "', 0)")
        cn.Execute("INSERT INTO tblScheduledReports ([Task Name], [Report ID], [Object Name], [Report Title], [Report Type]) VALUES ('" & taskName & "', 'UserReport1', 'User', 'Users General', 0)")
        cn.Execute("INSERT INTO tblScheduledHosts ([Task Name], [Domain Name], [Host Name], [User Name]) VALUES ('" & taskName & "', 'corp.test', '" & Server & "', '')")
        Dim rs As Object = CreateObject("ADODB.Recordset")
        rs.Open("SELECT * FROM tblExportSettings WHERE 1=2", cn, 2, 3)
        rs.AddNew()
        rs("Task Name").Value = taskName
        For Each setting As KeyValuePair(Of String, Object) In exportSettings
            rs(setting.Key).Value = setting.Value
        Next
        rs.Update()
        rs.Close()
        cn.Close()

        Try
            RunTask(taskName)
        Finally
            cn = CreateObject("ADODB.Connection")
            cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & settingsDb)
            For Each table As String In New String() {"tblScheduleMain", "tblScheduledReports", "tblScheduledHosts", "tblExportSettings"}
                cn.Execute("DELETE FROM " & table & " WHERE [Task Name] = '" & taskName & "'")
            Next
            cn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' EVRENOSchedule.exe started without a task name, as a user may start it by hand: it logs that
    ''' no task name was given and ends normally.
    ''' </summary>
    <Fact>
    Public Sub ScheduleStartedWithoutATaskNameLogsItAndEnds()
        Using objRun As Process = Process.Start(New ProcessStartInfo("mono", """" & GetType(ReportGrid.ReportExportForm).Assembly.Location & """") With {.UseShellExecute = False})
            If Not objRun.WaitForExit(60000) Then objRun.Kill()
            Assert.Equal(0, objRun.ExitCode)
        End Using
        Assert.Contains("No task name was given on the command line.", File.ReadAllText(Path.Combine(EVRENOManager60.Support.Common.CurrentPath(""), "EVRENOErrorLog.Log")))
    End Sub

    <Fact>
    Public Sub SavedUserReportTaskIsCollectedAndExportedAsCsv()
        Dim exportPath As String = Path.Combine(Path.GetTempPath(), "schedule-" & Guid.NewGuid().ToString("N"))
        Try
            RunUsersGeneralTask(New Dictionary(Of String, Object) From {{"Export", True}, {"Export Path", exportPath}, {"Export Format", "CSV"}, {"Printer", ""}, {"Create time stamp folder", "No"}, {"E-mail", False}})

            Dim csv As String = File.ReadAllText(Path.Combine(exportPath, "Users General.csv"))
            Assert.Contains("alice@corp.test", csv)
            ' The working report databases are removed after the run.
            Assert.Empty(Directory.GetFiles(exportPath, "*.ark"))
        Finally
            If Directory.Exists(exportPath) Then Directory.Delete(exportPath, True)
        End Try
    End Sub

    ''' <summary>
    ''' A task with e-mail set mails its report, attached in the task's format, to the task's
    ''' recipient through the SMTP server of its settings: the mail stand-in on this machine, which
    ''' keeps each message in the folder EVR_SMTP_MAIL. Like a task that the wizard saves, it keeps an
    ''' Export Path (the default Export folder): the run collects into that folder even when it only mails.
    ''' </summary>
    <Fact>
    Public Sub SavedUserReportTaskWithEmailMailsTheReportToTheRecipient()
        Dim subject As String = "Users " & Guid.NewGuid().ToString("N")
        RunUsersGeneralTask(New Dictionary(Of String, Object) From {{"Export", False}, {"Export Path", EVRENOManager60.Support.Common.CurrentPath("Export")}, {"Create time stamp folder", "No"}, {"E-mail", True}, {"E-mail Format", "CSV"}, {"To Address", "boss@corp.test"}, {"From Address", "admin@corp.test"}, {"Mail Subject", subject}, {"Mail Body Text", "The users."}, {"SMTP Server", "127.0.0.1"}, {"Is Zip Format", False}})

        Dim message As String = Directory.GetFiles(Environment.GetEnvironmentVariable("EVR_SMTP_MAIL")).Select(AddressOf File.ReadAllText).Single(Function(text) text.Contains(subject))
        Assert.Contains("To: boss@corp.test", message)
        ' The attachment's part: its headers, a blank line, then the file in Base64 up to the boundary.
        Dim attachment As String = message.Substring(message.IndexOf("Users General.CSV"))
        attachment = attachment.Substring(attachment.IndexOf(vbLf & vbLf))
        attachment = attachment.Substring(0, attachment.IndexOf("--"))
        Assert.Contains("alice@corp.test", Text.Encoding.UTF8.GetString(Convert.FromBase64String(attachment)))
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
            Dim colFields As Collection = MoreReportJobsTests.NameAndMailFields(lvwSelected)
            objWizard.SaveCustomReport("Mail list", "", "User", "9.0.00", EVRENOManager60.Support.Common.CurrentPath("EVRENOCustom.src"))
            objWizard.SaveCustomReportDetails("Mail list", "User", lvwSelected, colFields)
        End Using
        Dim objTask As New Reporting.ReportTaskState With {.Mode = "Create", .ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedCustomReport, .IsAzureReport = "False"}
        Reporting.ReportFunctions.MoveDataForTask(Reporting.ReportConstants.TaskDataMoveTarget.MoveTaskDataToTempDatabase, objTask)
        Reporting.ReportFunctions.AddNewConnectionFromConnectionID(Reporting.ReportConstants.gobjConnectionMGR.GetLastConnectionID(), strDomain, strTarget, strHost)

        Try
            Using objTimer As Timer = ToolJobsTests.AnswerPowerExportPrompts()
                SaveCsvTask(objTask, strHost, strTarget, "Mail list", taskName, exportPath)
            End Using

            RunTask(taskName)

            Dim csv As String = File.ReadAllText(Directory.GetFiles(exportPath, "Users-Mail list.csv", SearchOption.AllDirectories).Single())
            Assert.Contains("""alice@corp.test""", csv)
        Finally
            If Directory.Exists(exportPath) Then Directory.Delete(exportPath, True)
        End Try
    End Sub

    ''' <summary>
    ''' Edit in the Scheduled Tasks window (frmSchedule): a task of Users › General that Power
    ''' Export saved with a CSV export is opened in the wizard, walked through every step to Finish
    ''' with HTML chosen instead, and the task then runs with an HTML export.
    ''' </summary>
    <Fact>
    Public Sub EditOfAScheduledTaskSavesTheExportFormatThatTheTaskRunsWith()
        Dim taskName As String = "Edited export " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim exportPath As String = Path.Combine(Path.GetTempPath(), "schedule-" & Guid.NewGuid().ToString("N"))
        Dim strDomain As String = String.Empty, strTarget As String = String.Empty, strHost As String = String.Empty
        MoreReportJobsTests.StartBehindLicenceCheck()
        Reporting.ReportFunctions.AddNewConnectionFromConnectionID(Reporting.ReportConstants.gobjConnectionMGR.GetLastConnectionID(), strDomain, strTarget, strHost)
        Dim objTask As New Reporting.ReportTaskState With {.Mode = "Create", .ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectReport, .IsAzureReport = "False"}
        Reporting.ReportFunctions.MoveDataForTask(Reporting.ReportConstants.TaskDataMoveTarget.MoveTaskDataToTempDatabase, objTask)
        Dim blnFinished As Boolean

        Try
            Using objTimer As Timer = ToolJobsTests.AnswerPowerExportPrompts()
                SaveCsvTask(objTask, strHost, strTarget, "UserReport1", taskName, exportPath)

                ' The wizard that Edit opens: every step with Next, HTML on the delivery step, then Finish.
                Dim objEdit As New Timer With {.Interval = 200}
                AddHandler objEdit.Tick, Sub()
                                             Dim frmWizard As Reporting.PowerExportForm = Application.OpenForms.OfType(Of Reporting.PowerExportForm)().FirstOrDefault(Function(f) f.Visible)
                                             If frmWizard Is Nothing Then Exit Sub
                                             objEdit.Stop()
                                             frmWizard.cmdNext.PerformClick()
                                             frmWizard.cmdNext.PerformClick()
                                             frmWizard.WeeklyOption.Checked = True ' HTML
                                             frmWizard.cmdNext.PerformClick()
                                             frmWizard.cmdNext.PerformClick()
                                             blnFinished = frmWizard.cmdNext.Text = "&Finish"
                                             frmWizard.cmdNext.PerformClick()
                                             If frmWizard.Visible Then frmWizard.Close()
                                         End Sub
                objEdit.Start()
                Using objSchedule As New Reporting.frmSchedule
                    objSchedule.Show()
                    objSchedule.lvwTasks.Items(taskName).Selected = True
                    objSchedule.cmdEdit.PerformClick()
                End Using
                objEdit.Dispose()
            End Using
            Assert.True(blnFinished)

            RunTask(taskName)

            Dim html As String = File.ReadAllText(Directory.GetFiles(exportPath, "*.html", SearchOption.AllDirectories).Single())
            Assert.Contains("alice@corp.test", html)
            Assert.Empty(Directory.GetFiles(exportPath, "*.csv", SearchOption.AllDirectories))
        Finally
            If Directory.Exists(exportPath) Then Directory.Delete(exportPath, True)
        End Try
    End Sub

    ''' <summary>
    ''' The Power Export wizard, opened for the task state as the main window opens it, saves a task of
    ''' one report (its node key under its object) with a CSV export to exportPath.
    ''' </summary>
    Private Shared Sub SaveCsvTask(ByVal objTask As Reporting.ReportTaskState, ByVal strHost As String, ByVal strTarget As String, ByVal strNodeKey As String, ByVal taskName As String, ByVal exportPath As String)
        Using objForm As New Reporting.PowerExportForm
            objForm.ReportSelectionInfoObject = New Reporting.ReportSelectionInfo With {.ConnectionObjectID = strHost, .TargetServerName = strTarget}
            objForm.gTaskSettings = objTask
            objForm.Show()
            Application.DoEvents()
            ' Step 1: the report under its object; then the domain controller, the delivery, the schedule and Finish.
            Dim objNode As TreeNode = objForm.tvwReports.Nodes.Find(strNodeKey, True)(0)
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
    End Sub

End Class
