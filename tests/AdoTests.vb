Imports System.IO
Imports Xunit

' The report databases, through the program's own ADO and OleDb code and the SQLite stand-in.
' They run alone: they set the program's shared paths, and the comparer sets the cursor.
<CollectionDefinition("Ado", DisableParallelization:=True)>
Public Class AdoCollection
End Class

<Collection("Ado")>
Public Class AdoTests
    ''' <summary>
    ''' Each call makes a new folder under the temp directory, named with a fresh GUID, and returns
    ''' a path inside it without creating the file. Tests can therefore reuse a fixed file name such
    ''' as "EVRENOCompareReports.ark" without sharing a database. Nothing here deletes these
    ''' folders.
    ''' </summary>
    Private Shared Function NewDbPath(ByVal strName As String) As String
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "evreno-ado-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strDir)
        Return Path.Combine(strDir, strName)
    End Function

    <Fact>
    Public Sub ReportDatabaseTakesAnErrorRowAndTheGridQueryReadsItBack()
        ' The file must exist with its default tables before SetErrorInfo writes to it. The
        ' connection is closed first because the later calls take only the path and open their own
        ' connections.
        Dim strDb As String = NewDbPath("host-evreno-users.ark")
        Dim cn As Object = Nothing
        Assert.True(EvrenoReporting.ReportDatabaseUtilities.CreateMDB(strDb))
        Assert.True(EvrenoReporting.ReportDatabaseUtilities.OpenConnection(cn, strDb))
        EvrenoReporting.ReportDatabaseUtilities.CreateDefaultTables(cn)
        EvrenoReporting.ReportDatabaseUtilities.CloseConnection(cn)

        ' The third, sixth and seventh arguments are the values read back below as TargetHost,
        ' ErrorNumber and ErrorMessage. The fourth is the report name that the count filters on.
        EvrenoReporting.ReportDatabaseUtilities.SetErrorInfo(strDb, "dc01", "dc01.corp.example", "users-general", "CN=Bob", 5, "Access is denied.", "User", "Collect")

        ' The count is narrowed to the report name, so exactly one row shows the write landed
        ' under "users-general" and was not duplicated.
        Assert.Equal(1, EvrenoReporting.ReportDatabaseUtilities.GetRecordCount("tblError", strDb, "[ReportName] = 'users-general'"))
        Dim oleCn As Object = Nothing
        Dim ds As DataSet = Nothing
        ' The read goes through the OleDb path rather than the ADO one, so both layers are checked
        ' against the same file. The filled dataset stays readable after its connection is closed,
        ' and its rows sit in a table named "ResultTable".
        Assert.True(EvrenoReporting.ReportDatabaseUtilities.OpenOLEDBConnection(oleCn, strDb))
        Assert.True(EvrenoReporting.ReportDatabaseUtilities.OpenOLEDBDataset(ds, "SELECT [TargetHost], [ErrorNumber], [ErrorMessage] FROM [tblError]", oleCn))
        EvrenoReporting.ReportDatabaseUtilities.CloseOLEDBConnection(oleCn)
        Dim row As DataRow = ds.Tables("ResultTable").Rows(0)
        Assert.Equal("dc01.corp.example", row("TargetHost"))
        ' ErrorNumber comes back as a database numeric type, so CInt makes it comparable with the
        ' Integer literal.
        Assert.Equal(5, CInt(row("ErrorNumber")))
        Assert.Equal("Access is denied.", row("ErrorMessage"))
    End Sub

    <Fact>
    Public Sub CreateMDBFailsWhenTheFileIsThere()
        Dim strDb As String = NewDbPath("twice.ark")
        Assert.True(EvrenoReporting.ReportDatabaseUtilities.CreateMDB(strDb))
        ' A second create on a path that now exists must return False rather than overwrite the
        ' file.
        Assert.False(EvrenoReporting.ReportDatabaseUtilities.CreateMDB(strDb))
    End Sub

    <Fact>
    Public Sub OpenConnectionFailsForAMissingFile()
        Dim cn As Object = Nothing
        ' NewDbPath never creates the file, so this path is certain to be missing.
        Assert.False(EvrenoReporting.ReportDatabaseUtilities.OpenConnection(cn, NewDbPath("missing.ark")))
    End Sub

    <Fact>
    Public Sub ReportStatusIsNotCollectedUntilARowSaysDone()
        Dim strDb As String = NewDbPath("host-evreno-groups.ark")
        Dim cn As Object = Nothing
        EvrenoReporting.ReportDatabaseUtilities.CreateMDB(strDb)
        EvrenoReporting.ReportDatabaseUtilities.OpenConnection(cn, strDb)
        EvrenoReporting.ReportDatabaseUtilities.CreateDefaultTables(cn)
        EvrenoReporting.ReportDatabaseUtilities.CloseConnection(cn)
        ' With the default tables empty, no status row matches, and the lookup reports "Not
        ' collected".
        Assert.Equal("Not collected", EvrenoReporting.ReportDatabaseUtilities.GetReportStatus("groups-general", strDb, "corp.example", "dc01"))

        ' The row stores the domain as "CORP.example" but the lookup asks for "corp.example", so
        ' the domain match must ignore case. The stored code 'D' is what the lookup turns into
        ' "Done".
        Assert.True(EvrenoReporting.ReportDatabaseUtilities.ExecuteSQLCommand(strDb, "INSERT INTO [tblStatus] ([DomainName], [HostName], [ReportID], [ReportName], [ReportStatus]) VALUES ('CORP.example', 'dc01', 'groups-general', 'General', 'D')", False))
        Assert.Equal("Done", EvrenoReporting.ReportDatabaseUtilities.GetReportStatus("groups-general", strDb, "corp.example", "dc01"))
    End Sub

    <Fact>
    Public Sub CompareDatabaseKnowsItsTables()
        Dim strDb As String = NewDbPath("EVRENOCompareReports.ark")
        Dim cn As Object = Nothing
        Assert.True(Pelvera.CompareReports.mGlob.CreateMDB(strDb))
        ' The check opens the file by path itself and finds no table before one is created.
        Assert.False(Pelvera.CompareReports.mGlob.DoesTableExistsInMDB(strDb, "tblResult"))
        Assert.True(Pelvera.CompareReports.mGlob.OpenConnection(cn, strDb))
        ' cn is late-bound as Object, so Execute is resolved at run time on the connection that
        ' OpenConnection put there.
        cn.Execute("CREATE TABLE [tblResult] ([Change Type] Text(20))")
        Pelvera.CompareReports.mGlob.CloseConnection(cn)
        ' The table was created as "tblResult" and is looked up as "TBLRESULT", so the name match
        ' ignores case.
        Assert.True(Pelvera.CompareReports.mGlob.DoesTableExistsInMDB(strDb, "TBLRESULT"))
    End Sub

    <Fact>
    Public Sub ComparisonResultComesBackThroughOleDbSortedWithTheChangeColumnFirst()
        Dim strDb As String = NewDbPath("EVRENOCompareReports.ark")
        Dim cn As Object = Nothing
        Dim objSettings As Object = Nothing
        Pelvera.CompareReports.mGlob.CreateMDB(strDb)
        Pelvera.CompareReports.mGlob.OpenConnection(cn, strDb)
        ' The rows go in with 'Modified' before 'Added', so the sorted order checked below differs
        ' from insertion order.
        cn.Execute("CREATE TABLE [Resultant_Table] ([Object Name] Text(50), [Change Type] Text(20))")
        cn.Execute("INSERT INTO [Resultant_Table] VALUES ('Bob', 'Modified')")
        cn.Execute("INSERT INTO [Resultant_Table] VALUES ('Ann', 'Added')")
        Pelvera.CompareReports.mGlob.CloseConnection(cn)
        ' Only the comparer's data read is exercised, so the strings are left empty and the
        ' settings object is Nothing.
        Dim objCompare As New Pelvera.CompareReports.ReportComparer("EVRENO", "EVRENO", "9.0", Path.GetDirectoryName(strDb), Path.Combine(Path.GetDirectoryName(strDb), "err.log"), "", "", New List(Of String), objSettings)
        ' The shared MDBFilePath is set after construction and before the read; the read is
        ' expected to take Resultant_Table from this file.
        Pelvera.CompareReports.mGlob.MDBFilePath = strDb

        Dim dtResult As DataTable = objCompare.CollectResultDataFromMDB()

        ' The change column comes back as column 0 and rows are ordered by it, so "Added" is first
        ' and the row inserted first is now second.
        Assert.Equal("Change Type", dtResult.Columns(0).ColumnName)
        Assert.Equal("Added", dtResult.Rows(0)("Change Type"))
        Assert.Equal("Bob", dtResult.Rows(1)("Object Name"))
    End Sub

    <Fact>
    Public Sub CheckDBMakesTheSettingsDatabaseOnce()
        ' AppPath points at a fresh, empty folder, so CheckDB starts with no settings database
        ' there.
        Dim objInfo As New EVRENOManager60.ADObjectInfoBase()
        objInfo.AppPath = Path.GetDirectoryName(NewDbPath("x"))
        Assert.True(objInfo.CheckDB("Settings"))
        Assert.True(EVRENOManager60.Support.Common.TableExists(objInfo.GetDbName("Settings"), "tblScheduleMain"))
        ' The first call returns True because it created the database and its tables; the second
        ' returns False because the database already exists.
        Assert.False(objInfo.CheckDB("Settings"))
    End Sub

    <Fact>
    Public Sub CheckDBGivesOldScheduledTasksTheObjectReportType()
        Dim objInfo As New EVRENOManager60.ADObjectInfoBase()
        objInfo.AppPath = Path.GetDirectoryName(NewDbPath("x"))
        Dim strDb As String = objInfo.GetDbName("Settings")
        ' An older settings database is built by hand: tblScheduleMain has only a Task Name column
        ' and one task, with no Report Type column.
        EvrenoReporting.ReportDatabaseUtilities.CreateMDB(strDb)
        EvrenoReporting.ReportDatabaseUtilities.ExecuteSQLCommand(strDb, "Create Table [tblScheduleMain] ([Task Name] Text(100))", False)
        EvrenoReporting.ReportDatabaseUtilities.ExecuteSQLCommand(strDb, "Insert Into tblScheduleMain ([Task Name]) Values ('Nightly')", False)

        objInfo.CheckDB("Settings")

        ' CheckDB on the existing file must add Report Type and give the old row the object report
        ' value. The filter is built from the enum's integer value.
        Assert.Equal(1, EvrenoReporting.ReportDatabaseUtilities.GetRecordCount("tblScheduleMain", strDb, "[Report Type] = " & CInt(EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectReport)))
    End Sub
End Class
