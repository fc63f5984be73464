Imports System.IO
Imports Xunit
Imports EVRENOManager60

''' <summary>
''' The uninstall wizard's cleanup step, run through its own page against the task, credential and
''' Jet stand-ins. It deletes the data folders, so it runs alone, with the data folder moved to a
''' temporary one through the program's configuration file.
''' </summary>
<CollectionDefinition("DataFolder", DisableParallelization:=True)>
Public Class UninstallCollection
End Class

''' <summary>
''' The class passes itself to CleanupProcessView as its completion callback, so Finish sets
''' m_Finished; xUnit makes a new instance for each test, so the flag starts False every time.
''' </summary>
<Collection("DataFolder")>
Public Class UninstallTests
    Implements CleanupWorkflow.ICleanupCompletion

    Private Const TaskName As String = "Uninstall Test Task"
    Private Const ProfileName As String = "TESTDOM\uninstalltest"
    Private m_Finished As Boolean

    Private Sub Finish() Implements CleanupWorkflow.ICleanupCompletion.Finish
        m_Finished = True
    End Sub

    ''' <summary>Points the data folder at a new temporary folder and puts a task, a profile and a file in it.</summary>
    Private Function PrepareInstallation() As String
        Directory.CreateDirectory(Support.Common.CurrentPathofAppData())
        ' Each call gets its own GUID-named folder under the temp path, so the two tests do not
        ' share data files.
        ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppDataPath = Path.Combine(Path.GetTempPath(), "uninstall-" & Guid.NewGuid().ToString("N"))
        ProductConfiguration.ConfigurationManager.Serialize()
        ' The path is read back through the program's own configuration, so the test works on the
        ' folder the program resolves, not just the value assigned above.
        Dim dataFolder As String = Support.Common.RetrieveDataFromConfiguration()
        Directory.CreateDirectory(Path.Combine(dataFolder, "Exports"))
        File.WriteAllText(Path.Combine(dataFolder, "Exports", "report.csv"), "a,b")
        ' A home without a Desktop folder, where the cleanup would leave the process: Mono takes the
        ' Desktop from XDG_DESKTOP_DIR.
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Path.Combine(dataFolder, "Desktop"))

        Dim settingsDb As String = Path.Combine(dataFolder, "EVRENOSettings.src")
        CreateObject("ADOX.Catalog").Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & settingsDb)
        Dim connection As Object = CreateObject("ADODB.Connection")
        connection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & settingsDb)
        ' The settings database gets one tblScheduleMain row naming the test task, to go with the
        ' scheduled task and profile created below.
        connection.Execute("CREATE TABLE tblScheduleMain ([Task Name] TEXT(255))")
        ' TaskName is spliced into the SQL literal, which works only while it contains no
        ' apostrophe.
        connection.Execute("INSERT INTO tblScheduleMain ([Task Name]) VALUES ('" & TaskName & "')")
        connection.Close()

        Dim scheduler As Object = CreateObject("EVRENOScheduleMgr.JobScheduler")
        scheduler.ScheduleHandle = "EVRENOScheduleMgrLIB_1286"
        ' A task of the same name left from an earlier run is deleted first, so AddTask starts
        ' from none.
        If Pelvera.Windows.Application.Schedule.ScheduleTaskSettings.IsTaskExists(TaskName, False) Then scheduler.DeleteTask(TaskName)
        scheduler.AddTask(TaskName)
        ' If the profile cannot be added, the test fails here, before any cleanup runs.
        Assert.True(Support.ProfileManagerBase.AddProfile(ProfileName, "secret"))
        Return dataFolder
    End Function

    ''' <summary>
    ''' True ticks the cleanup option and False the plain uninstall. The options page saves the
    ''' choice into the shared settings before the process page, built on the same settings, runs
    ''' the cleanup. The result is settings.UninstallProduct, which both tests expect to be True.
    ''' </summary>
    Private Function RunCleanup(ByVal cleanupOption As Boolean) As Boolean
        Dim settings As New Pelvera.EVRENO.CleanupSettings
        Using options As New EvrenoUninstallWizard.CleanupOptionsView("CleanupOptions", settings)
            If cleanupOption Then options.CleanupOption.Checked = True Else options.UninstallOption.Checked = True
            options.Save()
        End Using
        ' Me goes in as the ICleanupCompletion whose Finish the test later checks through
        ' m_Finished.
        Using process As New EvrenoUninstallWizard.CleanupProcessView("CleanupProcess", settings, Me)
            process.DoCleanup()
        End Using
        Return settings.UninstallProduct
    End Function

    ''' <summary>Takes away what PrepareInstallation made, the data folder's redirection first.</summary>
    Private Sub RemoveInstallation(ByVal dataFolder As String)
        ' The configuration file that redirects the data folder is deleted first, so later tests
        ' in the DataFolder collection no longer see the temporary path.
        File.Delete(Path.Combine(Support.Common.CurrentPathofAppData(), "ARKADCONFIGMANAGER.xml"))
        If Pelvera.Windows.Application.Schedule.ScheduleTaskSettings.IsTaskExists(TaskName, False) Then
            Dim scheduler As Object = CreateObject("EVRENOScheduleMgr.JobScheduler")
            scheduler.ScheduleHandle = "EVRENOScheduleMgrLIB_1286"
            scheduler.DeleteTask(TaskName)
        End If
        If Support.ProfileManagerBase.IsProfileExists(ProfileName) Then
            Pelvera.Windows.Management.StoredCredential.Delete(ProfileName, Pelvera.Windows.Management.StoredCredentialType.DomainPassword)
        End If
        ' After a full cleanup the folder is already gone, hence the Exists check.
        If Directory.Exists(dataFolder) Then Directory.Delete(dataFolder, True)
        ' Clearing the variable stops the temporary Desktop path from reaching later tests in the
        ' same process.
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Nothing)
    End Sub

    <Fact>
    Public Sub CleanupRemovesTasksProfilesAndDataFolder()
        Dim dataFolder As String = PrepareInstallation()
        Try
            Assert.True(RunCleanup(True))

            Assert.True(m_Finished)
            Assert.False(Pelvera.Windows.Application.Schedule.ScheduleTaskSettings.IsTaskExists(TaskName, False))
            Assert.False(Support.ProfileManagerBase.IsProfileExists(ProfileName))
            Assert.False(Directory.Exists(dataFolder))
            ' The full cleanup removes the app-data folder itself as well as the redirected data
            ' folder.
            Assert.False(Directory.Exists(Support.Common.CurrentPathofAppData()))
        Finally
            RemoveInstallation(dataFolder)
        End Try
    End Sub

    <Fact>
    Public Sub PlainUninstallKeepsTasksProfilesAndData()
        Dim dataFolder As String = PrepareInstallation()
        Try
            Assert.True(RunCleanup(False))

            ' With the uninstall option the task, the profile and the exported file all survive
            ' the cleanup.
            Assert.True(Pelvera.Windows.Application.Schedule.ScheduleTaskSettings.IsTaskExists(TaskName, False))
            Assert.True(Support.ProfileManagerBase.IsProfileExists(ProfileName))
            Assert.True(File.Exists(Path.Combine(dataFolder, "Exports", "report.csv")))
        Finally
            RemoveInstallation(dataFolder)
        End Try
    End Sub

End Class
