Imports Xunit

''' <summary>
''' The program's own AD enumerator, EVRENO60Support.ADInfo, against the AD stand-in (slapd with the
''' test domain corp.test) that test.sh starts through stubs/ldap/start-slapd.sh. The server is the
''' name that script prints, the name a user types into the connection dialog.
''' </summary>
Public Class AdTests
    ''' <summary>
    ''' Read once for the whole class; when the variable is unset this is Nothing and every LDAP
    ''' path built below has an empty host.
    ''' </summary>
    Private Shared ReadOnly Server As String = Environment.GetEnvironmentVariable("EVR_LDAP_SERVER")

    ''' <summary>The file of a resource (EVRENOEnum.ark, EVRENOMain.lst...) as 003's CheckDB makes it in a new data folder.</summary>
    Private Shared Function NewDatabase(ByVal strResource As String) As String
        Dim objInfo As New EVRENOManager60.ADObjectInfoBase

        ' A GUID in "N" form (32 hex digits, no hyphens) gives each call a folder of its own, so
        ' no test reads rows that another test wrote.
        objInfo.AppPath = IO.Path.Combine(IO.Path.GetTempPath(), "EVRENO-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(objInfo.AppPath)
        ' GetDbName is asked for the path only after CheckDB has built the file, and the assertion
        ' stops the test at the creation step if that failed.
        Assert.True(objInfo.CheckDB(strResource))
        Return objInfo.GetDbName(strResource)
    End Function

    ''' <summary>The rows of a query as "field=value" lines, one row per line.</summary>
    Private Shared Function ReadRows(ByVal strPath As String, ByVal strQuery As String, ByVal ParamArray strFields() As String) As List(Of String)
        Dim colRows As New List(Of String)
        ' Both objects are late-bound COM objects, so every member call below is resolved only at
        ' run time.
        Dim cn As Object = CreateObject("ADODB.Connection")
        Dim rs As Object = CreateObject("ADODB.Recordset")

        cn.Provider = "Microsoft.Jet.OLEDB.4.0"
        cn.Open(strPath)
        ' In ADO, cursor type 0 is adOpenForwardOnly and lock type 1 is adLockReadOnly, which is
        ' enough for one pass to EOF.
        rs.Open(strQuery, cn, 0, 1)
        Do While Not rs.EOF
            colRows.Add(String.Join("|", strFields.Select(Function(f) CStr(rs(f).Value))))
            rs.MoveNext()
        Loop
        rs.Close()
        cn.Close()
        Return colRows
    End Function

    <Fact>
    Public Sub EnumObjectsWritesTheDomainsUsersIntoTblADEnum()
        Dim strDB As String = NewDatabase("ADEnum")
        Dim objADInfo As Object = CreateObject("EVRENO60Support.ADInfo")

        objADInfo.EnumObjects(Server, "", "", strDB, "UserReport1", "User", "LDAP://" & Server & "/RootDSE", 0)

        Dim colRows = ReadRows(strDB, "SELECT * FROM tblADEnum WHERE [HostName] = '" & Server & "' AND [ClassName] = 'User' AND [Enumerator ID] = 1", "Name", "ADsPath")
        ' The count is exact, so adding another User object to the test domain breaks this test.
        Assert.Equal(5, colRows.Count)
        Assert.Contains("Alice Archer|LDAP://" & Server & "/CN=Alice Archer,OU=Sales,DC=corp,DC=test", colRows)
        Assert.Contains("Carol Chen|LDAP://" & Server & "/CN=Carol Chen,OU=Dev,OU=Engineering,DC=corp,DC=test", colRows)
    End Sub

    <Fact>
    Public Sub EnumGroupObjectsStoresTheGroupsUnderClassGroupWithTheirToken()
        Dim strDB As String = NewDatabase("ADEnum")
        Dim objADInfo As Object = CreateObject("EVRENO60Support.ADInfo")

        ' The callers pass "group" and count the rows of class "Group".
        objADInfo.EnumGroupObjects(Server, "", "", strDB, "GroupReport3", "group", "LDAP://" & Server & "/RootDSE", 0)

        Dim colRows = ReadRows(strDB, "SELECT * FROM tblADGroupEnum WHERE [ClassName] = 'Group'", "Name", "PrimaryGroupToken")
        ' This is an exact count of the domain's groups. The token is compared as the text the row
        ' gives back.
        Assert.Equal(8, colRows.Count)
        Assert.Contains("Sales Team|1106", colRows)
    End Sub

    <Fact>
    Public Sub EnumObjectsOfDomainControllersFindsTheirNtdsSettings()
        Dim strDB As String = NewDatabase("ADEnum")
        Dim objADInfo As Object = CreateObject("EVRENO60Support.ADInfo")

        ' MelteRio.User enumerates class NTDSSERVER and binds the parent of each row: the server object.
        objADInfo.EnumObjects(Server, "", "", strDB, "UserReport5", "NTDSSERVER", "LDAP://" & Server & "/RootDSE", 0)

        ' An expected array of one element means that exactly one NTDSSERVER row must be written.
        Assert.Equal({"CN=NTDS Settings,CN=DC01,CN=Servers,CN=Default-First-Site-Name,CN=Sites,CN=Configuration,DC=corp,DC=test"},
                     ReadRows(strDB, "SELECT * FROM tblADEnum WHERE [ClassName] = 'NTDSSERVER'", "DistinguishedName"))
    End Sub

    <Fact>
    Public Sub EnumObjectsOfAnUnreachableServerLogsToTblErrorAndWritesNoRows()
        Dim strDB As String = NewDatabase("ADEnum")
        Dim objADInfo As Object = CreateObject("EVRENO60Support.ADInfo")

        ' Nothing listens on port 1 of the loopback address, so the connection fails at once.
        objADInfo.EnumObjects("127.0.0.1:1", "", "", strDB, "UserReport1", "User", "LDAP://127.0.0.1:1/RootDSE", 0)

        Assert.NotEqual(0, CInt(objADInfo.LastEventCode))
        Assert.Empty(ReadRows(strDB, "SELECT * FROM tblADEnum", "Name"))
        ' The single error row carries the server string exactly as it was passed, together with
        ' the report name and the class.
        Assert.Equal({"127.0.0.1:1|UserReport1|User"}, ReadRows(strDB, "SELECT * FROM tblError", "Src", "ReportName", "ErrorItemName"))
    End Sub

    <Fact>
    Public Sub ConnectionLooksUpTheNetbiosNamesOfTheDomainControllerAndItsDomain()
        ' Both start empty and are filled by the call below, which is why the test can assert them
        ' afterwards.
        Dim strComputer As String = String.Empty
        Dim strDomain As String = String.Empty

        ' The domain selection dialog's first step for the server the user typed.
        Assert.True(Reporting.ReportFunctions.GetNETBIOSComputerNameAndDomainName(NewDatabase("DomainList"), Server, "", "", strComputer, strDomain))
        Assert.Equal("DC01", strComputer)
        Assert.Equal("CORP", strDomain)
    End Sub

    <Fact>
    Public Sub EstablishSessionRefusesAWrongPassword()
        Dim strUser As String = "CN=Alice Archer,OU=Sales,DC=corp,DC=test"

        ' The wrong password is tried first, so a refusal cannot be put down to a session that a
        ' successful sign-in left open.
        Assert.False(ActiveDirectory.AdHelper.EstablishSession(Server, strUser, "wrong"))
        Assert.True(ActiveDirectory.AdHelper.EstablishSession(Server, strUser, "Passw0rd!"))
        ActiveDirectory.AdHelper.RemoveSession(Server)
    End Sub

    <Fact>
    Public Sub AccountSearchCollectorReadsAUsersAttributesIntoTheReport()
        Dim strDB As String = IO.Path.Combine(IO.Path.GetTempPath(), "EVRENOAccounts-" & Guid.NewGuid().ToString("N") & ".src")
        Dim objReport As New EVRENOManager60.AccountSearch(Server, "CORP", "", "")
        Dim objCollector As New MelteRio.AccountSearch(Server, "CORP", "", "")
        Dim strTable As String

        objReport.SelectedAccount = EVRENOManager60.Support.Common.AccountType.User
        Assert.True(objReport.CheckDBForAccountsLoad(strDB))
        ' DefaultQuery must begin with "Select * from " followed by the table name: "Select * from
        ' tblX" gives "tblX", and a shorter query makes Substring throw.
        strTable = objReport.DefaultQuery.Substring("Select * from ".Length)

        objCollector.DataBasePath = strDB
        objCollector.ReportTableName = strTable
        objCollector.SelectedAccount = EVRENOManager60.Support.Common.AccountType.User
        ' Each filter is a column, an operator and a value; this one selects the account named
        ' alice.
        objCollector.SearchFilterList = New List(Of String()) From {New String() {"[Account Name]", "=", "alice"}}
        ' BackgroundWorker.ReportProgress throws InvalidOperationException unless
        ' WorkerReportsProgress is set, so the flag is set here.
        objCollector.PrepareReport(New ComponentModel.BackgroundWorker With {.WorkerReportsProgress = True})

        Assert.Equal({"Alice Archer|alice@corp.test|Archer|True|CN=Alice Archer,OU=Sales,DC=corp,DC=test"},
                     ReadRows(strDB, "SELECT * FROM [" & strTable & "]", "Object Name", "Email Address", "Surname", "Enabled", "Distinguished Name"))
    End Sub
    <Fact>
    Public Sub SchemaAttributesOfTheUserClassAreListedForCustomReports()
        Dim strDB As String = IO.Path.Combine(IO.Path.GetTempPath(), "EVRENOCustom-" & Guid.NewGuid().ToString("N") & ".src")
        Dim objManager As New EVRENOManager60.BaseClasses.SchemaAttributeManager

        Assert.True(objManager.CollectSchemaAttributes(Server, "CORP", "", "", "user", "CustomReport1", strDB))

        Dim colRows = ReadRows(strDB, "SELECT * FROM [tbluser]", "Attribute LDAP Name", "Priority", "IsSingleValued")
        ' IsSingleValued comes back as the text "True" or "False", and Priority as "Mandatory" or
        ' "Optional".
        Assert.Contains("sAMAccountName|Optional|True", colRows)
        Assert.Contains("objectClass|Mandatory|False", colRows)
    End Sub
End Class
