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
            ReportGrid.ScheduleHelpers.gstrCurrentTaskName = taskName
            Using form As New ReportGrid.ReportExportForm
                Dim taskInfo As New ReportGrid.ReportSettings
                taskInfo.TaskName = taskName
                GetType(ReportGrid.ReportExportForm).GetField("varObjTaskInfo", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(form, taskInfo)
                RunFormStep(form, "GetTasksHostsInfo", taskName, taskInfo)
                RunFormStep(form, "GetTaskExportSettings", taskName, taskInfo)
                RunFormStep(form, "CollectAllScheduledReports", taskInfo)
            End Using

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

End Class
