Imports Xunit

''' <summary>
''' Part 002 (MelteRio): the helpers of the module ActiveDirectory.AdHelper, the account status
''' rule, and one collector run against the AD stand-in (slapd with the test domain corp.test)
''' that test.sh starts.
''' </summary>
Public Class MelteRioTests
    ''' <summary>
    ''' The LDAP server comes from EVR_LDAP_SERVER; the tests that build LDAP paths or run
    ''' collectors need it set, while the pure helper tests do not.
    ''' </summary>
    Private Shared ReadOnly Server As String = Environment.GetEnvironmentVariable("EVR_LDAP_SERVER")

    <Fact>
    Public Sub QuotesWrapsTheValueAndDoublesItsQuotes()
        ' The value is wrapped in single quotes and each quote inside it is doubled, so it can be
        ' embedded in a quoted SQL literal.
        Assert.Equal("'O''Brien'", ActiveDirectory.AdHelper.Quotes("O'Brien"))
    End Sub

    <Fact>
    Public Sub OnlyTheListedDirectoryErrorsAreCritical()
        ' 0x8007203A: the server is not operational; 0x80072030: no such object.
        Assert.True(ActiveDirectory.AdHelper.IsCriticalErrorCode(-2147016646))
        ' Only codes on the critical list return True, so a missing object does not count as
        ' critical.
        Assert.False(ActiveDirectory.AdHelper.IsCriticalErrorCode(-2147016656))
    End Sub

    <Fact>
    Public Sub BinarySidBecomesItsTextForm()
        Dim bytSid As Byte() = {1, 2, 0, 0, 0, 0, 0, 5, 32, 0, 0, 0, 32, 2, 0, 0}
        Dim strSid As String = Nothing

        ' On success GetStringSID returns True and writes the text form into the ByRef string.
        Assert.True(ActiveDirectory.AdHelper.GetStringSID(bytSid, strSid))
        Assert.Equal("S-1-5-32-544", strSid)
    End Sub

    <Fact>
    Public Sub GuidOfWrongLengthGivesFalseAndAnEmptyString()
        ' Preset to "old" so the assert below shows that a failed conversion clears the ByRef
        ' result.
        Dim strGuid As String = "old"

        ' A GUID is 16 bytes, so three bytes must be rejected.
        Assert.False(ActiveDirectory.AdHelper.GetStringGUID(New Byte() {1, 2, 3}, strGuid))
        Assert.Equal("", strGuid)
    End Sub

    <Fact>
    Public Sub SlashInADistinguishedNameIsEscapedForTheADsPath()
        ' Only the slash is escaped with a backslash; the commas that separate the RDNs are kept
        ' as they are.
        Assert.Equal("CN=A\/B,DC=corp,DC=test", ActiveDirectory.AdHelper.GetValidDNSegment("CN=A/B,DC=corp,DC=test"))
    End Sub

    <Fact>
    Public Sub PercentageOfAnEmptyTotalIsZero()
        ' One of three gives 33, so the total comes first and the result is a whole number; a
        ' total of zero gives 0 instead of a division error.
        Assert.Equal(33, ActiveDirectory.AdHelper.Percentage(3, 1))
        Assert.Equal(0, ActiveDirectory.AdHelper.Percentage(0, 0))
    End Sub

    <Fact>
    Public Sub AccountWithTheDisableBitIsDisabled()
        Dim strPath As String = "LDAP://" & Server & "/CN=Carol Chen,OU=Dev,OU=Engineering,DC=corp,DC=test"
        ' An empty user name and password are passed to the checker along with the path.
        Dim objChecker As New ActiveDirectory.AccountStatusChecker(strPath, "", "", False)

        ' The result is a three-valued Triad rather than a Boolean, and this account is expected
        ' to be Yes.
        Assert.Equal(EVRENOManager60.Support.Common.Triad.Yes, objChecker.IsAccountDisabled())
    End Sub

    ''' <summary>
    ''' Object Reports, Users-General, in schedule mode: the progress dialog calls the collector back
    ''' when the window manager of the display activates it.
    ''' </summary>
    <Fact>
    Public Sub UserGeneralReportCollectsTheDomainsUsers()
        Dim strEnumDB As String = IO.Path.Combine(IO.Path.GetTempPath(), "EVRENOEnum-" & Guid.NewGuid().ToString("N") & ".ark")
        Dim strReportDB As String = IO.Path.Combine(IO.Path.GetTempPath(), "users-" & Guid.NewGuid().ToString("N") & ".ark")
        Dim cn As Object

        ' The collector reads an enumeration database, so one with tblADEnum and tblError is built
        ' before it runs.
        CreateObject("ADOX.Catalog").Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strEnumDB)
        cn = CreateObject("ADODB.Connection")
        cn.Provider = "Microsoft.Jet.OLEDB.4.0"
        cn.Open(strEnumDB)
        ' 128 is ADO's adExecuteNoRecords, since the DDL returns no rows.
        cn.execute("Create table [tblADEnum] ([HostName] Text(255), [DistinguishedName] Memo, [Name] Text(255), [ADsPath] Memo, [ClassName] Text(50), [Enumerator ID] Long)", , 128)
        cn.execute("Create Table [tblError]  ([Src] Text(255), [TargetHost] Text(255), ReportName Text(100), ErrorNumber Long, ErrorItemName Memo, ErrorMessage Memo)", , 128)
        cn.Close()
        ' The report database, with tblUserGeneral, is created by the Manager's User class before
        ' the collector writes to it.
        Assert.True(New EVRENOManager60.User().CheckDB(strReportDB))

        Dim objUser As New MelteRio.User()
        objUser.HostName = Server
        objUser.TargetHostName = Server
        objUser.DomainName = "corp.test"
        objUser.AppPath = IO.Path.GetTempPath()
        ' Report UserReport1 for class User fills tblUserGeneral in strReportDB, reading the
        ' enumeration database built above.
        objUser.CollectData("UserReport1", 1, "User", strEnumDB, strReportDB, "tblUserGeneral", 0, False, True)

        Dim colNames As New List(Of String)
        Dim rs As Object = CreateObject("ADODB.Recordset")
        cn = CreateObject("ADODB.Connection")
        cn.Provider = "Microsoft.Jet.OLEDB.4.0"
        cn.Open(strReportDB)
        ' Cursor type 0 and lock type 1 are ADO's forward-only, read-only settings, which are
        ' enough for one pass.
        rs.Open("SELECT [Object Name], [E-mail] FROM tblUserGeneral", cn, 0, 1)
        Do While Not rs.EOF
            colNames.Add(CStr(rs("Object Name").Value) & "|" & CStr(rs("E-mail").Value))
            rs.MoveNext()
        Loop
        rs.Close()
        cn.Close()

        Assert.Contains("Alice Archer|alice@corp.test", colNames)
        ' The test domain is expected to hold exactly five users.
        Assert.Equal(5, colNames.Count)
    End Sub

    ''' <summary>
    ''' Domain Security (DomainReport4): Domain Admins hold 0xF01BD on the domain, create child among
    ''' other rights but not delete child, which is listed as Create All Child Objects.
    ''' </summary>
    <Fact>
    Public Sub DomainSecurityReportListsCreateChildBesideOtherRights()
        Dim strReportDB As String = IO.Path.Combine(IO.Path.GetTempPath(), "domain-" & Guid.NewGuid().ToString("N") & ".ark")
        Assert.True(New EVRENOManager60.Domain().CheckDB(strReportDB))

        Dim objDomain As New MelteRio.Domain()
        objDomain.HostName = Server
        objDomain.TargetHostName = Server
        objDomain.DomainName = "corp.test"
        objDomain.AppPath = IO.Path.GetTempPath()
        ' The enumeration path here is a fresh name that is not created first, and no class name
        ' is passed, unlike the user report.
        objDomain.CollectData("DomainReport4", 1, Nothing, IO.Path.Combine(IO.Path.GetTempPath(), "EVRENOEnum-" & Guid.NewGuid().ToString("N") & ".ark"), strReportDB, "tblDomainSecurity", 0, False, True)

        Dim colRights As New List(Of String)
        Dim cn As Object = CreateObject("ADODB.Connection")
        Dim rs As Object = CreateObject("ADODB.Recordset")
        cn.Provider = "Microsoft.Jet.OLEDB.4.0"
        cn.Open(strReportDB)
        rs.Open("SELECT [Name], [Type], [Permissions] FROM tblDomainSecurity", cn, 0, 1)
        Do While Not rs.EOF
            colRights.Add(CStr(rs("Name").Value) & "|" & CStr(rs("Type").Value) & "|" & CStr(rs("Permissions").Value))
            rs.MoveNext()
        Loop
        rs.Close()
        cn.Close()

        ' Trustees are written as DOMAIN\name, and each right gets its own row with its type.
        Assert.Contains("CORP\Domain Admins|Allow|Create All Child Objects", colRights)
        Assert.DoesNotContain("CORP\Domain Admins|Allow|Delete All Child Objects", colRights)
    End Sub

    ''' <summary>
    ''' Domain Security: a rule on the User class that grants create and delete child lists both
    ''' rights, as the rules on the other classes do.
    ''' </summary>
    <Fact>
    Public Sub DomainUserClassRuleListsCreateAndDeleteChild()
        Dim colRights As New List(Of ActiveDirectory.AceEntry)
        ' A late-bound anonymous object carries the ObjectType, AccessMask and Trustee members
        ' that the method reads from the entry.
        Dim objAce As Object = New With {.ObjectType = "{BF967ABA-0DE6-11D0-A285-00AA003049E2}", .AccessMask = 3, .Trustee = "CORP\Helpdesk"}

        ' AddObjectClassSecurity is not public, so reflection calls it with the type "Allow", the
        ' entry, two empty strings and the list it appends to.
        GetType(MelteRio.Domain).GetMethod("AddObjectClassSecurity", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(New MelteRio.Domain(), New Object() {"Allow", objAce, "", "", colRights})

        ' The create right is expected before the delete right.
        Assert.Equal(New String() {"Create User Objects", "Delete User Objects"}, colRights.Select(Function(e) e.Permission).ToArray())
    End Sub
End Class
