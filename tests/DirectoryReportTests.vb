Imports Xunit
Imports Reporting

''' <summary>
''' Terminal Services reports and the object reports' tabs that read the directory through the ADSI,
''' GPMC and Jet stand-ins (001 down through 003 and 002), each opened as the main window's handler
''' opens it after the licence check.
''' </summary>
<Collection("DataFolder")>
Public Class DirectoryReportTests
    Private Shared ReadOnly Server As String = Environment.GetEnvironmentVariable("EVR_LDAP_SERVER")

    ''' <summary>Each row of the grid as "column=value" texts, as the user sees them.</summary>
    Private Shared Function GridRows(ByVal grid As DataGridView) As List(Of Dictionary(Of String, String))
        Dim lstRows As New List(Of Dictionary(Of String, String))
        For Each objRow As DataGridViewRow In grid.Rows
            lstRows.Add(grid.Columns.Cast(Of DataGridViewColumn).ToDictionary(Function(c) c.HeaderText, Function(c) CStr(objRow.Cells(c.Index).FormattedValue)))
        Next
        Return lstRows
    End Function

    ''' <summary>
    ''' While the program waits on them, the error dialogs that it opens are read, each row as
    ''' "Domain/Server|Information|Remarks", and closed; message boxes are answered OK.
    ''' </summary>
    Private Shared Function CloseDialogs(ByVal lstErrors As List(Of String)) As Timer
        Dim objTimer As New Timer With {.Interval = 300}
        Dim lstSeen As New List(Of Form)
        AddHandler objTimer.Tick,
            Sub()
                For Each objOpen As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToArray()
                    If objOpen.Name = "frmErrorMsg" Then
                        Dim grdError As DataGridView = CType(objOpen.Controls.Find("grdError", True)(0), DataGridView)
                        ' The dialog fills its grid after it opens: an empty one is read at the next tick.
                        If grdError.Rows.Count = 0 AndAlso Not lstSeen.Contains(objOpen) Then lstSeen.Add(objOpen) : Continue For
                        For Each objRow As DataGridViewRow In grdError.Rows
                            lstErrors.Add(String.Join("|", objRow.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value))))
                        Next
                        objOpen.Close()
                    Else
                        objOpen.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = "OK")?.PerformClick()
                    End If
                Next
            End Sub
        objTimer.Start()
        Return objTimer
    End Function

    ''' <summary>
    ''' The object report window of an action pane node, as mnuFileNewReport_Click opens it, on one
    ''' tab; the errors that the collection's error dialogs list are added to lstErrors.
    ''' </summary>
    Private Shared Function ShowObjectReport(ByVal strNodeKey As String, ByVal strTabID As String, Optional ByVal lstErrors As List(Of String) = Nothing) As ADReportsForm
        Dim strConnectionID As String = MoreReportJobsTests.StartBehindLicenceCheck()
        WindowJobsTests.ShowMainWindow()
        Dim objForm As New ADReportsForm
        objForm.CurrentConnectionObjectID = strConnectionID
        objForm.CurrentDomainName = "corp.test"
        objForm.CurrentHostName = Server
        objForm.ActionPaneNodeKey = strNodeKey
        Using objClose As Timer = CloseDialogs(If(lstErrors, New List(Of String)))
            objForm.Show()
            objForm.tabReportTabs1.SelectedTab = objForm.tabReportTabs1.TabPages(strTabID)
        End Using
        Return objForm
    End Function

    ''' <summary>
    ''' Terminal Services reports, as RunTerminalServicesReport opens them for the domain chosen in
    ''' the connection dialog: one row for each user, with the Remote Desktop settings that the user
    ''' carries, or the defaults, and the user's GUID and SID.
    ''' </summary>
    <Fact>
    Public Sub TerminalServicesReportListsEachUsersRemoteDesktopSettings()
        Dim strConnectionID As String = MoreReportJobsTests.StartBehindLicenceCheck()
        Using objForm As New EVRENO.frmTerminalServicesReports(Server, "corp.test", "", "")
            objForm.CurrentConnectionID = strConnectionID
            ' The program's main window, My.Forms.mdiEVRENO, which the handler takes as the window's MDI parent.
            objForm.MdiParent = WindowJobsTests.ShowMainWindow()
            objForm.Show()
            ' Mono still sends frame paints to the report windows that earlier tests closed; with no
            ' handler, the error that this raises ends the message loop, and the collection's dialog with it.
            Dim lstWindowErrors As New List(Of Exception)
            Dim objKeep As Threading.ThreadExceptionEventHandler = Sub(sender, e) lstWindowErrors.Add(e.Exception)
            AddHandler Application.ThreadException, objKeep
            Try
                Using objClose As Timer = CloseDialogs(New List(Of String))
                    objForm.CollectData(False)
                End Using
            Finally
                RemoveHandler Application.ThreadException, objKeep
            End Try
            Assert.All(lstWindowErrors, Sub(ex) Assert.IsType(Of ObjectDisposedException)(ex))

            Dim lstRows As List(Of Dictionary(Of String, String)) = GridRows(objForm.grdReportData)
            Assert.Equal(New String() {"Administrator", "Alice Archer", "Bob Baker", "Carol Chen", "krbtgt"}, lstRows.Select(Function(r) r("Object Name")).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray())
            Dim objAlice = lstRows.First(Function(r) r("Object Name") = "Alice Archer")
            Assert.Equal("\\fs01\profiles\alice", objAlice("Terminal Services Profile Path"))
            Assert.Equal("H:", objAlice("Terminal Services Home Drive"))
            Assert.Equal("60", objAlice("Max Idle Time"))
            Assert.Equal("5eed0000-0000-0000-0000-000000000019", objAlice("Object GUID"))
            Assert.StartsWith("S-1-5-21-", objAlice("Object SID"))
            Dim objBob = lstRows.First(Function(r) r("Object Name") = "Bob Baker")
            Assert.Equal("0", objBob("Allow Logon"))
            Dim objCarol = lstRows.First(Function(r) r("Object Name") = "Carol Chen")
            Assert.Equal("1", objCarol("Allow Logon"))
            Assert.Equal("", objCarol("Terminal Services Profile Path"))
        End Using
    End Sub

    ''' <summary>
    ''' A scheduled run of the Terminal Services report, as EVRENOSchedule's export form makes it,
    ''' after an earlier collection was canceled: no one is there to answer, so it asks nothing and
    ''' collects the report again.
    ''' </summary>
    <Fact>
    Public Sub ScheduledTerminalServicesRunCollectsACanceledReportAgainWithoutAsking()
        MoreReportJobsTests.StartBehindLicenceCheck()
        Dim strDb As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & "-tsreports.ark")
        Dim objReport As New EVRENOManager60.TerminalServices(Server, "corp.test", "", "")
        objReport.AppPath = EVRENOManager60.Support.Common.CurrentPath("")
        objReport.ReportID = "tsreports"
        objReport.DatabasePath = strDb
        objReport.CheckDB(strDb)
        Dim cn As Object = Nothing
        EvrenoReporting.ReportDatabaseUtilities.OpenConnection(cn, strDb)
        cn.Execute("INSERT INTO [tblStatus] ([DomainName], [HostName], [ReportID], [ReportStatus]) VALUES ('corp.test', '" & Server & "', 'tsreports', 'C')")
        EvrenoReporting.ReportDatabaseUtilities.CloseConnection(cn)
        ' A question, if one comes, is noted and answered No.
        Dim lstAsked As New List(Of String)
        Dim strStatus As String = ""
        Using objTimer As New Timer With {.Interval = 300}
            AddHandler objTimer.Tick,
                Sub()
                    For Each objOpen As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToArray()
                        lstAsked.Add(objOpen.Text)
                        Dim btnNo As Button = objOpen.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text.Replace("&", "") = "No")
                        If btnNo IsNot Nothing Then btnNo.PerformClick() Else objOpen.DialogResult = DialogResult.No
                    Next
                End Sub
            objTimer.Start()
            objReport.CollectData(strStatus, True, False)
        End Using
        IO.File.Delete(strDb)
        Assert.Empty(lstAsked)
        Assert.Equal("Done", strStatus)
    End Sub

    ''' <summary>
    ''' Object Reports, Organizational Units: the General tab gives the postal code as the directory
    ''' holds it, leading zero and all; the Group Policy tab lists each OU's GPO links, and none for
    ''' an OU without them.
    ''' </summary>
    <Fact>
    Public Sub ObjectReportOfOUsGivesPostalCodesAsTextAndTheGpoLinks()
        Using objForm As ADReportsForm = ShowObjectReport("organizational units|corp.test", "organizationalUnitReport1")
            Assert.Contains(GridRows(objForm.grdReportData), Function(r) r("Object Name") = "Engineering" AndAlso r("Zip/Postal Code") = "04101")
            objForm.tabReportTabs1.SelectedTab = objForm.tabReportTabs1.TabPages("organizationalUnitReport6")
            Dim lstRows As List(Of Dictionary(Of String, String)) = GridRows(objForm.grdReportData)
            Assert.Equal("Default Domain Controllers Policy", lstRows.Single(Function(r) r("Object Name") = "Domain Controllers")("Group Policy Object Links"))
            ' Dev, below Engineering, which blocks inheritance, neither links a GPO nor blocks.
            Dim objDev = lstRows.Single(Function(r) r("Object Name") = "Dev")
            Assert.Equal({"", "False"}, {objDev("Group Policy Object Links"), objDev("Block Policy Inheritance")})
        End Using
    End Sub

    ''' <summary>Object Reports, Computer Accounts › Member Of: each computer's primary group.</summary>
    <Fact>
    Public Sub ObjectReportOfComputersGivesEachPrimaryGroup()
        Using objForm As ADReportsForm = ShowObjectReport("computer accounts|corp.test", "ComputerAccountReport2")
            Dim lstRows As List(Of Dictionary(Of String, String)) = GridRows(objForm.grdReportData)
            Assert.Contains(lstRows, Function(r) r("Object Name") = "WS01" AndAlso r("Primary group name") = "Domain Computers")
        End Using
    End Sub

    ''' <summary>Object Reports, Password Settings Objects › Lockout Settings: a column whose name holds the word "counter".</summary>
    <Fact>
    Public Sub ObjectReportOfPsoLockoutSettingsListsThePso()
        Using objForm As ADReportsForm = ShowObjectReport("password settings objects|corp.test", "PasswordSettingsObjectReport3")
            Dim objPso = GridRows(objForm.grdReportData).Single()
            Assert.Equal("5", objPso("Account Lockout Threshold (Invalid logon attempts)"))
            Assert.NotEqual("", objPso("Reset Account Lockout counter after"))
        End Using
    End Sub

    ''' <summary>
    ''' A collection that logs errors opens the error dialog with them: Users › Additional Account
    ''' Info logs the Last Logon that it can't read of a user who never logged on (the seed's Carol
    ''' Chen holds no lastLogon).
    ''' </summary>
    <Fact>
    Public Sub ErrorDialogListsTheErrorsThatTheCollectionLogged()
        Dim lstErrors As New List(Of String)
        Using objForm As ADReportsForm = ShowObjectReport("users|corp.test", "UserReport11", lstErrors)
            ' The collection may open its error dialog after the tab is shown.
            Using objClose As Timer = CloseDialogs(lstErrors)
                Dim dtmEnd As Date = Now.AddSeconds(30)
                While lstErrors.Count = 0 AndAlso Now < dtmEnd
                    Application.DoEvents()
                    Threading.Thread.Sleep(50)
                End While
            End Using
            Assert.Contains(lstErrors, Function(e) e.Contains("|Last Logon attribute for corp.test/Engineering/Dev/Carol Chen|"))
        End Using
    End Sub

    ''' <summary>
    ''' AD Summary on a Connect As account (CORP\alice) whose searches the directory refuses: the
    ''' collector binds them with the name without its domain, which the stand-in's simple bind
    ''' doesn't take. The Domain and the Organizational Units summaries show no rows, and the error
    ''' dialog lists each failed search.
    ''' </summary>
    <Fact>
    Public Sub ADSummaryWhoseSearchesFailListsTheErrorsAndNoCounts()
        MoreReportJobsTests.StartBehindLicenceCheck()
        WindowJobsTests.ShowMainWindow()
        Dim strConnectionID As String = StartupHelpers.AddUserContextInfoOfDomainToConnMGR(ReportConstants.gobjConnectionMGR, "corp.test", Server, "CORP\alice", "Passw0rd!", ConnectionManager.ConnectionOption.ConMGRConnectionOptionSpecifiedUser, DomainSelectionInfo.DcNameInputOption.DCNameInputOptionSpecifiedDC)
        Dim lstErrors As New List(Of String)
        Using objForm As New EVRENO.frmADSummary With {.CurrentConnectionObjectID = strConnectionID, .CurrentHostName = Server, .CurrentDomainName = "corp.test"}
            Using objClose As Timer = CloseDialogs(lstErrors)
                WindowJobsTests.ShowActivated(objForm)
                For Each strNode As String In {"domain", "organizationalunit"}
                    objForm.ObjectTree.SelectedNode = objForm.ObjectTree.Nodes(0).Nodes(strNode)
                    Assert.Empty(GridRows(objForm.grdReportData))
                Next
            End Using
            Assert.Contains(lstErrors, Function(e) e.Contains("|Search for Users: LDAP://"))
        End Using
    End Sub

    ''' <summary>Object Reports, WMI Filters › General: the domain's WMI filter, bound through GPMC.</summary>
    <Fact>
    Public Sub ObjectReportOfWmiFiltersListsTheFilter()
        Using objForm As ADReportsForm = ShowObjectReport("wmi filters|corp.test", "WMIFilterReport1")
            Assert.Contains(GridRows(objForm.grdReportData), Function(r) r.Values.Contains("Windows 10 only"))
        End Using
    End Sub

    ''' <summary>
    ''' Object Reports, Group Policy Objects › General: each GPO's domain, dates, parts, versions and
    ''' WMI filter as its directory object holds them (flags, versionNumber, whenCreated, whenChanged,
    ''' gPCWQLFilter).
    ''' </summary>
    <Fact>
    Public Sub ObjectReportOfGposGivesEachGposGeneralProperties()
        Using objForm As ADReportsForm = ShowObjectReport("group policy objects|corp.test", "GroupPolicyObjectReport1")
            Dim lstRows As List(Of Dictionary(Of String, String)) = GridRows(objForm.grdReportData)
            Dim objDcs = lstRows.Single(Function(r) r("Object Name") = "Default Domain Controllers Policy")
            Assert.Equal({"corp.test", "False", "True", "Windows 10 only", "0 (AD) , Unknown (sysvol)", "1 (AD) , Unknown (sysvol)"},
                         {objDcs("Domain"), objDcs("User configuration enabled"), objDcs("Computer configuration enabled"), objDcs("WMI Filter"), objDcs("User configuration version"), objDcs("Computer configuration version")})
            Assert.Equal({New Date(2024, 1, 15, 9, 30, 0, DateTimeKind.Utc).ToLocalTime().ToString(), New Date(2025, 3, 1, 12, 0, 0, DateTimeKind.Utc).ToLocalTime().ToString()}, {objDcs("Created"), objDcs("Modified")})
            Dim objDomain = lstRows.Single(Function(r) r("Object Name") = "Default Domain Policy")
            Assert.Equal({"", "3 (AD) , Unknown (sysvol)"}, {objDomain("WMI Filter"), objDomain("Computer configuration version")})
        End Using
    End Sub

    ''' <summary>
    ''' The error dialog that Computer Accounts › General opens lists the computers' errors, also
    ''' where the window showed Users › General, a tab of the same caption, before (WS02 holds no
    ''' lastLogon).
    ''' </summary>
    <Fact>
    Public Sub ErrorDialogOfComputerAccountsListsTheComputersErrors()
        Dim lstErrors As New List(Of String)
        Using objForm As ADReportsForm = ShowObjectReport("users|corp.test", "UserReport1")
            Using objClose As Timer = CloseDialogs(lstErrors)
                objForm.tvwEnterprise.SelectedNode = objForm.tvwEnterprise.Nodes.Find("computer accounts|corp.test", True)(0)
            End Using
        End Using
        Assert.Contains(lstErrors, Function(s) s.Contains("corp.test/Engineering/WS02"))
    End Sub

    ''' <summary>Runs an LDAP tool of ldap-utils against the AD stand-in as the directory's root account, the LDIF or DNs on its input.</summary>
    Private Shared Sub RunLdapTool(ByVal strTool As String, ByVal strInput As String)
        Dim objInfo As New ProcessStartInfo(strTool, "-x -c -H ldap://" & Server & " -D ""CN=Administrator,CN=Users,DC=corp,DC=test"" -w Passw0rd!") With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using objTool As Process = Process.Start(objInfo)
            objTool.StandardInput.Write(strInput)
            objTool.StandardInput.Close()
            objTool.StandardOutput.ReadToEnd()
            objTool.WaitForExit()
        End Using
    End Sub

    ''' <summary>
    ''' Object Reports, Users › Telephones: a user with three other pager numbers and no other home
    ''' phone gets a row for each of them.
    ''' </summary>
    <Fact>
    Public Sub TelephonesReportListsEveryOtherPagerNumber()
        Const strAlice As String = "dn: CN=Alice Archer,OU=Sales,DC=corp,DC=test" & vbLf & "changetype: modify" & vbLf
        RunLdapTool("ldapmodify", strAlice & "add: otherPager" & vbLf & "otherPager: 555-0001" & vbLf & "otherPager: 555-0002" & vbLf & "otherPager: 555-0003" & vbLf & vbLf)
        Try
            Using objForm As ADReportsForm = ShowObjectReport("users|corp.test", "UserReport5")
                Using objClose As Timer = CloseDialogs(New List(Of String))
                    objForm.CollectData(True)
                End Using
                Dim lstRows As List(Of Dictionary(Of String, String)) = GridRows(objForm.grdReportData)
                Assert.Equal({"555-0001", "555-0002", "555-0003"}, lstRows.Where(Function(r) r("Object Name") = "Alice Archer").Select(Function(r) r("Pager Number (Others)")).OrderBy(Function(t) t))
            End Using
        Finally
            RunLdapTool("ldapmodify", strAlice & "delete: otherPager" & vbLf & vbLf)
        End Try
    End Sub

    ''' <summary>
    ''' Object Reports, Password Settings Objects › Links: a group that the PSO still applies to but
    ''' that the directory no longer holds is named, by its own path, in the error dialog.
    ''' </summary>
    <Fact>
    Public Sub ErrorDialogOfPsoLinksNamesTheLinkedObjectThatIsGone()
        Dim strPso As String = $"dn: CN=Admins PSO,CN=Password Settings Container,CN=System,DC=corp,DC=test{vbLf}changetype: modify{vbLf}"
        Dim strLink As String = $"msDS-PSOAppliesTo: CN=Former Admins,CN=Users,DC=corp,DC=test{vbLf}{vbLf}"
        Dim lstErrors As New List(Of String)
        RunLdapTool("ldapmodify", strPso & $"add: msDS-PSOAppliesTo{vbLf}" & strLink)
        Try
            Using objForm As ADReportsForm = ShowObjectReport("password settings objects|corp.test", "PasswordSettingsReport4", lstErrors)
                Using objClose As Timer = CloseDialogs(lstErrors)
                    Dim dtmEnd As Date = Now.AddSeconds(30)
                    While lstErrors.Count = 0 AndAlso Now < dtmEnd
                        Application.DoEvents()
                        Threading.Thread.Sleep(50)
                    End While
                End Using
            End Using
        Finally
            RunLdapTool("ldapmodify", strPso & $"delete: msDS-PSOAppliesTo{vbLf}" & strLink)
        End Try
        Assert.Contains(lstErrors, Function(e) e.IndexOf("|Bind to: LDAP://" & Server & "/CN=Former Admins,", StringComparison.OrdinalIgnoreCase) >= 0)
    End Sub

    ''' <summary>
    ''' Object Reports, Users › General, collected anew (as Refresh does) over 300 more users: Cancel,
    ''' clicked through the X server as the user clicks it (press, a moment, release) while the
    ''' collection processes the users, stops it; the report is left Canceled with fewer rows than
    ''' the directory holds. Once the users are gone, the report is collected anew.
    ''' </summary>
    <Fact>
    Public Sub UsersGeneralCollectionStopsWhenCancelIsClicked()
        Dim lstDNs As List(Of String) = Enumerable.Range(1, 300).Select(Function(i) $"CN=Load User {i},CN=Users,DC=corp,DC=test").ToList()
        Using objForm As ADReportsForm = ShowObjectReport("users|corp.test", "UserReport1")
            Try
                RunLdapTool("ldapadd", String.Concat(lstDNs.Select(Function(d, i) $"dn: {d}{vbLf}objectClass: top{vbLf}objectClass: person{vbLf}objectClass: organizationalPerson{vbLf}objectClass: user{vbLf}objectCategory: person{vbLf}cn: Load User {i + 1}{vbLf}sn: User{vbLf}sAMAccountName: load{i + 1}{vbLf}userAccountControl: 512{vbLf}{vbLf}")))
                ' Once the dialog processes the users with Cancel enabled, the pointer clicks the button.
                Dim objClick As New Threading.Thread(
                    Sub()
                        Dim btnCancel As Button = Nothing
                        Dim dtmEnd As Date = Now.AddSeconds(60)
                        While btnCancel Is Nothing AndAlso Now < dtmEnd
                            Threading.Thread.Sleep(20)
                            Try
                                btnCancel = Application.OpenForms.OfType(Of ActiveDirectory.ProgressDialog)().Where(Function(f) f.lblCurrentProcessDescription.Text.StartsWith("Processing: ")).Select(Function(f) f.cmdCancel).FirstOrDefault(Function(b) b.Enabled)
                            Catch ex As InvalidOperationException
                            End Try
                        End While
                        If btnCancel IsNot Nothing Then Process.Start("xdotool", $"mousemove --sync --window {btnCancel.Handle} 20 10 mousedown 1 sleep 0.2 mouseup 1").WaitForExit()
                    End Sub)
                objClick.Start()
                Using objClose As Timer = CloseDialogs(New List(Of String))
                    objForm.CollectData(True)
                End Using
                objClick.Join()
                Dim objInfo As ReportInfo = Nothing
                Assert.True(ReportConstants.gobjReportInfoMGR.GetReportInfoObject(Server & "-UserReport1", objInfo))
                Assert.Equal("Canceled", objInfo.ReportCollectionStatus)
                Assert.InRange(objForm.grdReportData.RowCount, 0, 304)
            Finally
                RunLdapTool("ldapdelete", String.Join(vbLf, lstDNs) & vbLf)
                Using objClose As Timer = CloseDialogs(New List(Of String))
                    objForm.CollectData(True)
                End Using
            End Try
        End Using
    End Sub
End Class
