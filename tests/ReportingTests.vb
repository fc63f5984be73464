Imports Xunit
Imports EVRENOManager60.Support
Imports Reporting

''' <summary>
''' Tests build their own objects, and those that write to disk use a fresh GUID-named path under
''' the temp folder so that runs do not collide.
''' </summary>
Public Class ReportingTests
    ''' <summary>
    ''' Only the DN and domain are set, because the cache tests look entries up by DistinguishedName
    ''' alone.
    ''' </summary>
    Private Shared Function NewContainer(ByVal dn As String) As ContainerInfo
        Dim objContainer As New ContainerInfo
        objContainer.DistinguishedName = dn
        objContainer.DomainName = "corp.test"
        Return objContainer
    End Function

    <Fact>
    Public Sub ContainerCacheFindsAContainerWhateverTheCaseOfItsDN()
        Dim objCache As New ContainerInfoCache
        Dim objFound As ContainerInfo = Nothing
        Assert.True(objCache.AddContainerInfo(NewContainer("OU=Sales,DC=corp,DC=test")))
        ' The lookup key differs from the stored DN only in case, yet the found object still
        ' carries the DN as added: matching ignores case but keeps the original text.
        Assert.True(objCache.GetContainerInfoObject("ou=sales,dc=CORP,dc=test", objFound))
        Assert.Equal("OU=Sales,DC=corp,DC=test", objFound.DistinguishedName)
    End Sub

    <Fact>
    Public Sub ContainerCacheKeepsTheFirstEntryOfADN()
        Dim objCache As New ContainerInfoCache
        Dim objFirst As ContainerInfo = NewContainer("OU=Sales,DC=corp,DC=test")
        Dim objFound As ContainerInfo = Nothing
        objCache.AddContainerInfo(objFirst)
        ' A second add whose DN differs only in case is refused with False, and the count check
        ' below shows it neither replaced nor joined the first entry.
        Assert.False(objCache.AddContainerInfo(NewContainer("OU=SALES,DC=corp,DC=test")))
        objCache.GetContainerInfoObject("OU=Sales,DC=corp,DC=test", objFound)
        ' Assert.Same checks reference identity, so the cache must hand back the very object first
        ' added.
        Assert.Same(objFirst, objFound)
        Assert.Equal(1, objCache.GetContainerInfoCollection().Count)
    End Sub

    <Fact>
    Public Sub ContainerCacheRemovesOnlyAKnownDN()
        Dim objCache As New ContainerInfoCache
        objCache.AddContainerInfo(NewContainer("OU=Sales,DC=corp,DC=test"))
        ' An unknown DN returns False and leaves the entry in place, while removal, like lookup,
        ' ignores case in the DN.
        Assert.False(objCache.RemoveContainerInfo("OU=Other,DC=corp,DC=test"))
        Assert.True(objCache.RemoveContainerInfo("OU=SALES,DC=corp,DC=test"))
        Assert.Equal(0, objCache.GetContainerInfoCollection().Count)
    End Sub

    <Fact>
    Public Sub TaskStateInitializeClearsTheTaskButKeepsTheAzureFlag()
        Dim objState As New ReportTaskState
        objState.TaskName = "Nightly"
        objState.IsDirty = True
        ' IsAzureReport is a string flag. Initialize must leave it as set while it resets the
        ' name, the dirty flag and the report type.
        objState.IsAzureReport = "True"
        objState.Initialize()
        Assert.Equal(String.Empty, objState.TaskName)
        Assert.False(objState.IsDirty)
        ' The reset report type is checked as its integer value, -1.
        Assert.Equal(-1, CInt(objState.ReportType))
        Assert.Equal("True", objState.IsAzureReport)
    End Sub
    <Fact>
    Public Sub SavedAuditLogReportReopensInEditModeWithItsEventsUsersAndPeriod()
        ' The GUID in "N" format gives 32 hex digits without dashes, so each run gets its own
        ' settings file.
        Dim strSettings As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        Dim objReport As New EVRENO.AuditLogReports
        objReport.ReportName = "Password resets"
        objReport.DayRangeFilterType = "Between"
        objReport.FromDate = New Date(2024, 3, 1)
        objReport.ToDate = New Date(2024, 3, 5)
        objReport.SelectedEvents.Add("Reset Password")
        objReport.SelectedUsers.Add("ann@corp.test")
        ' The report goes to XML and is read back as table tblAuditLogSettings, then handed to the
        ' wizard as EditTable; the file is deleted once loaded, since only the table is needed.
        ReportFunctions.WriteAuditLogReportToXML(strSettings, Nothing, objReport, False)
        Dim dtSaved As New DataTable
        Common.GetDataFromXML(strSettings, dtSaved, "tblAuditLogSettings")
        IO.File.Delete(strSettings)

        Using objWizard As New EVRENO.AzureAuditLogReportWizard
            objWizard.EditTable = dtSaved
            objWizard.EditReportName = "Password resets"
            objWizard.IsEdit = True
            ' The edit inputs are set before Show. The asserts then read the displayed controls,
            ' walking the two-level tree of event groups and events to gather every checked event.
            objWizard.Show()
            Dim lstChecked As New List(Of String)
            For Each objGroup As TreeNode In objWizard.ReportSelectionTree.Nodes
                For Each objEvent As TreeNode In objGroup.Nodes
                    If objEvent.Checked Then lstChecked.Add(objEvent.Text)
                Next
            Next
            ' Exactly one event may be checked, since the array must equal a one-element array.
            Assert.Equal(New String() {"Reset Password"}, lstChecked.ToArray())
            Assert.Equal("Between", objWizard.DayRangeComboBox.SelectedItem)
            ' Only the date part is compared, so a time of day on the picker cannot fail the test.
            Assert.Equal(New Date(2024, 3, 1), objWizard.FromDatePicker.Value.Date)
            Assert.True(objWizard.SpecificUsersRadio.Checked)
            Assert.Equal(New String() {"ann@corp.test"}, objWizard.Report.SelectedUsers.ToArray())
        End Using
    End Sub
    <Fact>
    Public Sub AzureCollectionThatFailsKeepsTheStoredReportRows()
        Dim strFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(strFolder)
        Dim objCollection As New MelteRio.AzureReportCollection
        objCollection.AppPath = strFolder
        objCollection.TenantName = "contoso"
        objCollection.UserName = "admin@contoso.test"
        objCollection.ReportNodeName = "AzureDomains"
        objCollection.SelectedReportTableName = "tblListofDomains"
        Dim strStore As String = Nothing
        ' GetDataBaseLocation returns in strStore the path the collection uses; the test creates
        ' that database, its tables and one row before collecting.
        objCollection.GetDataBaseLocation(strStore)
        Assert.True(ReportFunctions.CreateMDB(strStore))
        EVRENOManager60.ADObjectInfoBase.CreateDataBase("contoso", strStore, "AzureDomains")
        Dim objConnection As Object = CreateObject("ADODB.Connection")
        objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strStore)
        ' One known row lets the test tell afterwards whether the failed collection cleared or
        ' kept the table.
        objConnection.Execute("INSERT INTO [tblListofDomains] ([Name], [Status]) VALUES ('contoso.test', 'Verified')")
        objConnection.Close()

        ' The account has no stored password, so the tenant refuses the sign-in before the table is touched.
        Assert.Throws(Of System.Management.Automation.CmdletInvocationException)(Sub() objCollection.CollectData())
        Dim dtStored As DataTable = Nothing
        ' Read after the exception, the count of 1 and the row's Name show the stored data
        ' survived.
        objCollection.GetResultedTable("tblListofDomains", dtStored)
        Assert.Equal(1, dtStored.Rows.Count)
        Assert.Equal("contoso.test", dtStored.Rows(0)("Name"))
        IO.Directory.Delete(strFolder, True)
    End Sub
    ''' <summary>A flex grid as MergeGridColumns reads it: the headers in row 0, and the columns it merges.</summary>
    Public Class FlexGrid
        Public Headers As String()
        Public ReadOnly Merged As New List(Of Integer)
        Public Function get_Cols() As Integer
            Return Headers.Length
        End Function
        Public Function get_TextMatrix(ByVal row As Integer, ByVal col As Integer) As String
            ' The row is ignored, so every row reads as the header row, which is the only row the
            ' test needs.
            Return Headers(col)
        End Function
        Public Sub set_MergeCol(ByVal col As Integer, ByVal value As Boolean)
            ' Only columns set to True are recorded, in call order, which the test compares as an
            ' ordered array.
            If value Then Merged.Add(col)
        End Sub
    End Class

    <Fact>
    Public Sub MergeGridColumnsMergesTheFirstColumnAndTheObjectGUIDOfAFlexGrid()
        ' Typed as Object, the grid reaches MergeGridColumns the way a real grid would.
        Dim objGrid As Object = New FlexGrid With {.Headers = {"Name", "Object GUID", "Description"}}
        ReportConstants.MergeGridColumns(objGrid, "General")
        ' The expected merges are column 0 and column 1, the Object GUID column; Description, at
        ' index 2, stays unmerged.
        Assert.Equal(New Integer() {0, 1}, CType(objGrid, FlexGrid).Merged.ToArray())
    End Sub
    <Fact>
    Public Sub ConnectionManagerSettingsAreSavedWithoutThePassword()
        Dim strSettings As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        Dim dtConnections As New DataTable
        ReportFunctions.SetReportHeader("ConnectionMGR Settings", dtConnections)
        ' Eight values follow the column order SetReportHeader gives the table, with "secret" as
        ' the fourth.
        dtConnections.Rows.Add("dc1.corp.test", "corp.test", "CORP\admin", "secret", "Connected", "0", "True", "False")
        ReportFunctions.WriteConnectionMGRSettingsToXML(strSettings, dtConnections)

        Dim dtSaved As DataTable = ReportFunctions.GetConnectionMGRSettingsFromXML(strSettings)
        IO.File.Delete(strSettings)
        Assert.Equal(1, dtSaved.Rows.Count)
        Assert.Equal("dc1.corp.test", dtSaved.Rows(0)("Server Name"))
        Assert.Equal("CORP\admin", dtSaved.Rows(0)("User Name"))
        Assert.True(dtSaved.Columns.Contains("Password"))
        ' The Password column survives the round trip but holds DBNull, so the schema is kept
        ' while the value never reaches the file.
        Assert.True(IsDBNull(dtSaved.Rows(0)("Password")))
    End Sub
End Class
