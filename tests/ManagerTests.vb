Imports Xunit
Imports System.DirectoryServices.ActiveDirectory
Imports EVRENOManager60.Support
Imports EvrenoReporting

Public Class ManagerTests
    <Fact>
    Public Sub DomainReportDatabaseIsCreatedWithItsTables()
        ' A fresh GUID in the file name keeps parallel or repeated runs from sharing one Jet file
        ' in the temp folder.
        Dim strDb As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & "-domains.ark")
        ' CheckDB is handed a path that does not exist yet and must create the database there,
        ' returning True.
        Assert.True(New EVRENOManager60.Domain().CheckDB(strDb))
        Assert.Contains("tblDomainGeneral", Common.GetTablesFromDataBase(strDb))
        ' The file is deleted only once both asserts have passed.
        IO.File.Delete(strDb)
    End Sub

    <Fact>
    Public Sub ObjectReportDatabaseIsNamedAfterHostAndClass()
        Dim strName As String = Nothing
        ' The name is the host, the product prefix, the object class in lower case and plural,
        ' then ".ark": "DC1" and "User" give "DC1-evreno-users.ark".
        Assert.True(ReportDatabaseUtilities.GetReportDatabaseName("DC1", Common.ReportTypeEnum.ReportTypeObjectReport, "User", "", strName))
        Assert.Equal("DC1-evreno-users.ark", strName)
    End Sub

    <Fact>
    Public Sub ForestReportDatabaseTakesItsOwnPrefix()
        Dim strName As String = Nothing
        ' The same host and class as an object report, but a forest report swaps the prefix to
        ' "arkadfr".
        ReportDatabaseUtilities.GetReportDatabaseName("DC1", Common.ReportTypeEnum.ReportTypeObjectBasedForestReport, "Group", "", strName)
        Assert.Equal("DC1-arkadfr-groups.ark", strName)
    End Sub

    <Fact>
    Public Sub ForbiddenCharactersAreDroppedFromTheDatabaseName()
        Dim strName As String = Nothing
        ' The colon in "a:b" is dropped, and a custom report with no class uses its ID "7" where
        ' the class would go.
        Assert.True(ReportDatabaseUtilities.GetReportDatabaseName("a:b", Common.ReportTypeEnum.ReportTypeObjectBasedCustomReport, "", "7", strName))
        Assert.Equal("ab-custom-7.ark", strName)
    End Sub

    <Fact>
    Public Sub UnknownObjectClassGivesNoDatabaseName()
        Dim strName As String = "x"
        ' strName starts as "x" to show that a failed lookup clears the ByRef result to "" rather
        ' than leaving it as it was.
        Assert.False(ReportDatabaseUtilities.GetReportDatabaseName("DC1", Common.ReportTypeEnum.ReportTypeObjectReport, "Printer", "", strName))
        Assert.Equal("", strName)
    End Sub

    <Fact>
    Public Sub AnsiDateStringsRoundTrip()
        ' ANSI strings are yyyyMMdd, and a single-digit day is zero-padded: 5 March 2024 gives
        ' "20240305".
        Assert.Equal(#3/15/2024#, ReportDatabaseUtilities.ConvertANSIDateStringToDate("20240315"))
        Assert.Equal("20240305", ReportDatabaseUtilities.ConvertDateToANSIDateString(#3/5/2024#))
    End Sub

    <Fact>
    Public Sub AllAccountsSelectionIsNamed()
        Assert.Equal("All accounts", PowerSearchSettings.EnumToString("Accounts selection type", Common.AccountsSelectionEnum.AllAccounts))
    End Sub

    <Fact>
    Public Sub LargeIntegerWithNegativeLowPartCarriesIntoHighPart()
        ' A LowPart of -1 read as unsigned is 4294967295, and with HighPart 0 the whole value is 0
        ' × 2^32 + 4294967295.
        Assert.Equal(4294967295.0, ActiveDirectoryObjectParser.Parse(New LargeInteger With {.HighPart = 0, .LowPart = -1}, ActiveDirectorySyntax.Int64, False))
    End Sub

    <Fact>
    Public Sub SecurityClassNameCreatesAGroupReport()
        ' The class name "Security" maps to a Group report object, not to a class of its own.
        Assert.IsType(Of EVRENOManager60.Group)(ReportDatabaseUtilities.CreateAppropriteClassObject("Security"))
    End Sub

    <Fact>
    Public Sub ForestGroupQueryCoversEveryDomain()
        Dim objGroup As New EVRENOManager60.Group()
        objGroup.HostName = "DC1"
        objGroup.DomainName = "corp.example"
        ' A domain-scoped query filters on the host's DomainName, while the forest form of the
        ' same report leaves that filter out, so every domain's rows match.
        Assert.Contains("[DomainName] = 'corp.example'", objGroup.DefaultQuery("GroupReport1"))
        Assert.DoesNotContain("[DomainName]", objGroup.DefaultQuery("GroupReport1", Common.ReportTypeEnum.ReportTypeObjectBasedForestReport))
    End Sub

    <Fact>
    Public Sub CustomReportTabListLeavesOutDeletedObjects()
        ' With argument 2 the list has 14 tabs, and none of them is a "Deleted Objects" tab.
        Dim strTabs() As String = New EVRENOManager60.User().GetTabNames(2)
        Assert.Equal(14, strTabs.Length)
        Assert.DoesNotContain(strTabs, Function(s) s.StartsWith("Deleted Objects"))
    End Sub

    <Fact>
    Public Sub PermissionsReportDatabaseWithoutClassIsFound()
        Dim strName As String = Nothing
        ' A permissions report with no class names its file after the report ID, with the prefix
        ' "arkadpr".
        Assert.True(ReportDatabaseUtilities.GetReportDatabaseName("DC1", Common.ReportTypeEnum.ReportTypeObjectBasedPermissionsReport, "", "PR1", strName))
        Assert.Equal("DC1-arkadpr-PR1.ark", strName)
    End Sub

    <Fact>
    Public Sub UnknownSummaryReportGivesAnEmptyQuery()
        ' An unknown report name gives an empty query rather than an error.
        Assert.Equal("", New EVRENOManager60.ADSummaryReport().Query("NoSuchReport"))
    End Sub

    <Fact>
    Public Sub UnusedGposAreThoseWithoutAnEnabledLink()
        Dim strDb As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & "-gpos.ark")
        Assert.True(New EVRENOManager60.GroupPolicyObject().CheckDB(strDb))
        Dim cnn As Object = CreateObject("ADODB.Connection")
        cnn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDb)
        ' The report item's field list is read from this table, keyed by the report ID
        ' BRGPOReportItem15.
        cnn.Execute("CREATE TABLE [tblBuiltinReportFields] ([Report ID] TEXT(50), [Fields Value] TEXT(255))")
        cnn.Execute("INSERT INTO [tblBuiltinReportFields] VALUES ('BRGPOReportItem15', '[Object Name]')")
        ' As the Links collector writes them: one row per link, one empty row for a GPO without links.
        For Each strRow As String In {"Linked|Yes", "Linked|No", "Unlinked|"}
            ' Each row splits on "|" into the GPO name, also used to build its Unique ID, and the
            ' Link Enabled text; "Unlinked|" gives an empty second part. "Linked" has one enabled
            ' and one disabled link, so it must not count as unused.
            cnn.Execute("INSERT INTO [tblGPOLinks] ([DomainName], [HostName], [Object Name], [Unique ID], [Link Enabled]) VALUES ('corp.test', 'DC1', '" & strRow.Split("|"c)(0) & "', 'CN=" & strRow.Split("|"c)(0) & "', '" & strRow.Split("|"c)(1) & "')")
        Next
        ' The item ties the built-in report ID to the primary report and to the table its query
        ' reads.
        Dim objItem As New EVRENOManager60.BuiltinReportItem With {.ReportID = "BRGPOReportItem15", .PrimaryReportID = {"GroupPolicyObjectReport2"}, .PrimaryReportTableName = {"tblGPOLinks"}}
        ' The generated SQL runs on the same connection that wrote the rows.
        Dim rs As Object = cnn.Execute(New EVRENOManager60.GroupPolicyObject().GetBuiltinReportSQLQuery("corp.test", "DC1", strDb, objItem))
        Dim lstNames As New List(Of String)
        Do While Not rs.EOF
            lstNames.Add(rs("Object Name").Value)
            rs.MoveNext()
        Loop
        cnn.Close()
        ' Only the GPO with no enabled link is expected back.
        Assert.Equal({"Unlinked"}, lstNames)
    End Sub

    ''' <summary>
    ''' Lets the test build an IADsLargeInteger with chosen high and low parts without querying a
    ''' directory.
    ''' </summary>
    Private Class LargeInteger
        Implements ActiveDs.IADsLargeInteger
        Public Property HighPart As Integer Implements ActiveDs.IADsLargeInteger.HighPart
        Public Property LowPart As Integer Implements ActiveDs.IADsLargeInteger.LowPart
    End Class
End Class
