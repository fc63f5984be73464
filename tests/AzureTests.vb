Imports Xunit
Imports Reporting

''' <summary>
''' Azure AD reports, audit-log reports and a scheduled Azure task, run as the program runs them
''' after the licence check, against the tenant of the MSOnline and Exchange Online stand-ins
''' (stubs/azure/tenant.psd1).
''' </summary>
<Collection("DataFolder")>
Public Class AzureTests
    ''' <summary>
    ''' SignedInTenant stores this account and password as a profile, and the tenant dialog test
    ''' types them. The tenant refuses any other password.
    ''' </summary>
    Private Const Account As String = "admin@contoso.onmicrosoft.com"
    Private Const AccountPassword As String = "Tenant#Pass1"

    ''' <summary>A tenant of its own for each test, signed in with the stored account as Settings › Azure AD leaves it.</summary>
    Private Shared Function SignedInTenant() As String
        ' An eight-character GUID slice gives each test its own tenant name. Setting the shared
        ' tenant and user names afterwards makes the report windows opened later run against this
        ' tenant as this account.
        Dim strTenant As String = "contoso" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Assert.True(EVRENOManager60.Support.ProfileManagerBase.AddProfile(Account, AccountPassword))
        ReportFunctions.AzureTenantName = strTenant
        ReportFunctions.AzureUserName = Account
        Return strTenant
    End Function

    ''' <summary>A click on a node of the Azure reports pane; returns the report window it opens.</summary>
    Private Shared Function ClickAzureNode(ByVal frmMain As MainForm, ByVal node As TreeNode) As EVRENO.AzureReportDisplay
        ' The MDI children are captured before the click so the new window can be found as the
        ' difference. OnAzureTreeNodeClick is non-public, so it is invoked by reflection with the
        ' tree as sender and a single left click. DoEvents lets posted messages run before the
        ' lookup. Single fails if no AzureReportDisplay opened, or more than one.
        Dim objBefore As Form() = frmMain.MdiChildren
        GetType(MainForm).GetMethod("OnAzureTreeNodeClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frmMain, New Object() {frmMain.AzureTvwActionStandard, New TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 1, 0, 0)})
        Application.DoEvents()
        Return frmMain.MdiChildren.Except(objBefore).OfType(Of EVRENO.AzureReportDisplay).Single()
    End Function

    <Fact>
    Public Sub TenantIsAddedWithTheTenantsAccountAndRefusedWithAWrongPassword()
        ' Any stored credential for the account is removed first. Otherwise one left by an earlier
        ' test would spoil the later check that a refused sign-in stores none.
        MoreReportJobsTests.StartBehindLicenceCheck()
        If Pelvera.Windows.Management.StoredCredential.Exists(Account, Pelvera.Windows.Management.StoredCredentialType.DomainPassword) Then
            Pelvera.Windows.Management.StoredCredential.Delete(Account, Pelvera.Windows.Management.StoredCredentialType.DomainPassword)
        End If
        Dim strTenant As String = "contoso" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Using frmSettings As New frmConnectionManager
            frmSettings.DomainSelectionObject = New DomainSelectionInfo()
            frmSettings.SelectedNode = "AzureADReport"
            frmSettings.Show()
            ' The wrong password is tried first, then the right one, in the same settings window.
            For Each strPassword As String In New String() {"Wrong#Pass", AccountPassword}
                ' Settings › Azure AD › Add: the tenant dialog is filled in and its OK clicked, as
                ' the user does; a refused sign-in is told in a message, after which the user
                ' cancels the dialog. A sign-in that passes closes the dialog.
                Dim blnEntered As Boolean = False
                Dim lstMessages As New List(Of String)
                ' The Add click shows the tenant dialog modally and blocks this thread. A 300 ms
                ' timer, whose Tick still fires inside the modal loop, plays the user. The first
                ' tick fills the fields and clicks finish. An error message box is recorded and
                ' dismissed. Once a message has been seen and the dialog owns no open form, Cancel
                ' is clicked. BeginInvoke posts each click so the tick returns before the modal
                ' step it starts.
                Using objTimer As New Timer With {.Interval = 300}
                    AddHandler objTimer.Tick,
                        Sub()
                            For Each objOpen As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                If TypeOf objOpen Is EVRENO.FrmTenant AndAlso objOpen.Visible Then
                                    If Not blnEntered Then
                                        blnEntered = True
                                        ' Find with searchAllChildren True reaches fields nested
                                        ' in containers; index 0 throws if a name is absent.
                                        objOpen.Controls.Find("txtTenantName", True)(0).Text = strTenant
                                        objOpen.Controls.Find("txtUserName", True)(0).Text = Account
                                        objOpen.Controls.Find("txtPassword", True)(0).Text = strPassword
                                        objOpen.BeginInvoke(New MethodInvoker(AddressOf DirectCast(objOpen.Controls.Find("btnfinish", True)(0), Button).PerformClick))
                                    ElseIf lstMessages.Count > 0 AndAlso objOpen.OwnedForms.Length = 0 Then
                                        objOpen.BeginInvoke(New MethodInvoker(AddressOf DirectCast(objOpen.Controls.Find("btnCancel", True)(0), Button).PerformClick))
                                    End If
                                ElseIf objOpen.Modal AndAlso objOpen.Text = "Connection Error" Then
                                    lstMessages.Add(objOpen.Text)
                                    Dim objOK As Button = objOpen.Controls.OfType(Of Button).First()
                                    objOpen.BeginInvoke(New MethodInvoker(AddressOf objOK.PerformClick))
                                End If
                            Next
                        End Sub
                    objTimer.Start()
                    ' PerformClick returns only after the dialog closes. The Using block then
                    ' disposes the timer, which stops it before the next password.
                    frmSettings.cmdAzureAddServer.PerformClick()
                End Using
                ' Each grid row becomes "tenant|account" from its first two cells, so a row's
                ' presence is a single string match.
                Dim lstTenants = frmSettings.AzuredgvConnectionManager.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(0).Value & "|" & r.Cells(1).Value).ToList()
                If strPassword = AccountPassword Then
                    Assert.Empty(lstMessages)
                    Assert.Contains(strTenant & "|" & Account, lstTenants)
                    ' A passing sign-in leaves the password stored under the account's profile.
                    Assert.Equal(AccountPassword, EVRENOManager60.Support.ProfileManagerBase.GetPasswordForProfile(Account))
                Else
                    Assert.Equal(New String() {"Connection Error"}, lstMessages.ToArray())
                    Assert.DoesNotContain(strTenant & "|" & Account, lstTenants)
                    ' A refused sign-in must leave exactly one error message, no new grid row and
                    ' no stored credential for the account.
                    Assert.False(Pelvera.Windows.Management.StoredCredential.Exists(Account, Pelvera.Windows.Management.StoredCredentialType.DomainPassword))
                End If
            Next
        End Using
    End Sub

    <Fact>
    Public Sub EachAzureReportNodeShowsTheTenantsRowsAndItsFiltersNarrowThem()
        MoreReportJobsTests.StartBehindLicenceCheck()
        SignedInTenant()
        Dim frmMain As MainForm = WindowJobsTests.ShowMainWindow()
        ' Report nodes sit on the tree's second level and are keyed by Name. ToDictionary throws
        ' if two nodes share a name.
        Dim objNodes As Dictionary(Of String, TreeNode) = frmMain.AzureTvwActionStandard.Nodes.Cast(Of TreeNode).SelectMany(Function(n) n.Nodes.Cast(Of TreeNode)).ToDictionary(Function(n) n.Name)
        ' Each node and rows of the tenant that it shows; the last value is a row it must not show.
        Dim objExpected As New Dictionary(Of String, String()) From {
            {"ListofUsers", {"Megan Bowen", "Pat Guest", "Dan Disabled", "Eve Deleted"}},
            {"DisabledAccounts", {"Dan Disabled", "Megan Bowen"}},
            {"ListofExternalUsers", {"Pat Guest", "Megan Bowen"}},
            {"Users_Whose_Password_Never_Expire", {"Tenant Admin", "Megan Bowen"}},
            {"ListofUsersWithAdminRoles", {"Company Administrator", "Megan Bowen", "Lee Gu"}},
            {"RecentUserLogon", {"Megan Bowen", "1250", "Pat Guest"}},
            {"ListofGroups", {"Sales Team", "Finance Readers", "Project Falcon", "Pat Guest"}},
            {"Group_that_have_no_members", {"Finance Readers", "Sales Team"}},
            {"Group_that_are_not_a_member_of_anyother_group", {"Sales Team", "Sales Leads"}},
            {"ListofSecurityGroup", {"Sales Leads", "Finance Readers", "Sales Team"}},
            {"ListofOfficeGroups", {"Project Falcon", "Sales Team"}},
            {"ListofDistributionGroups", {"Sales Team", "Project Falcon", "Sales Leads"}},
            {"RecentPasswordChanges", {"Megan Bowen", "Dan Disabled", "Eve Deleted"}},
            {"ListofContacts", {"Ken Supplier", "ria@audit.test", "Megan Bowen"}},
            {"ListofDomains", {"contoso.test", "sales.contoso.test", "Unverified", "fabrikam.test"}},
            {"ListofRoles", {"Helpdesk Administrator", "User Account Administrator", "Fabrikam Partners"}},
            {"CompanyInformations", {"contoso.onmicrosoft.com", "it@contoso.test", "Fabrikam Partners"}},
            {"PartnerInformation", {"Fabrikam Partners", "support@fabrikam.test", "Megan Bowen"}}}
        Try
            ' For each report, every expected value except the last must appear as a grid cell and
            ' the last must not. Each window is closed before the next node is clicked, so
            ' ClickAzureNode always finds a single new window.
            For Each objReport As KeyValuePair(Of String, String()) In objExpected
                Dim frmReport As EVRENO.AzureReportDisplay = ClickAzureNode(frmMain, objNodes(objReport.Key))
                Dim lstCells As List(Of String) = MoreReportJobsTests.GridText(frmReport.grdReportData)
                For Each strRow As String In objReport.Value.Take(objReport.Value.Length - 1)
                    ' The failure message lists every cell so a missing row can be traced.
                    Assert.True(lstCells.Contains(strRow), objReport.Key & " lacks " & strRow & ": " & String.Join(",", lstCells))
                Next
                Assert.DoesNotContain(objReport.Value.Last(), lstCells)
                frmReport.Close()
            Next

            ' The days choice of Recently Created Users: Lee Gu was created three days ago, Pat Guest twenty.
            Dim frmRecent As EVRENO.AzureReportDisplay = ClickAzureNode(frmMain, objNodes("RecentlyCreatedUsers"))
            ' refreshdays is set again before each change of the days combo. Each selection is
            ' then expected to reload the grid for that span: 3 days falls inside 7 while 20 does
            ' not, and both fall inside 90.
            frmRecent.refreshdays = True
            frmRecent.NumberOfDaysCombo.SelectedItem = "Last 7 Days"
            Assert.Contains("Lee Gu", MoreReportJobsTests.GridText(frmRecent.grdReportData))
            Assert.DoesNotContain("Pat Guest", MoreReportJobsTests.GridText(frmRecent.grdReportData))
            frmRecent.refreshdays = True
            frmRecent.NumberOfDaysCombo.SelectedItem = "Last 90 Days"
            Assert.Contains("Pat Guest", MoreReportJobsTests.GridText(frmRecent.grdReportData))
            frmRecent.Close()

            ' The days choice of Recently Deleted Users: Eve Deleted was deleted five days ago, Old Deleted 25.
            Dim frmDeleted As EVRENO.AzureReportDisplay = ClickAzureNode(frmMain, objNodes("RecentlyDeletedUsers"))
            frmDeleted.refreshdays = True
            frmDeleted.NumberOfDaysCombo.SelectedItem = "Last 7 Days"
            Assert.Contains("Eve Deleted", MoreReportJobsTests.GridText(frmDeleted.grdReportData))
            Assert.DoesNotContain("Old Deleted", MoreReportJobsTests.GridText(frmDeleted.grdReportData))
            frmDeleted.Close()

            ' The quick filter of List of Users: the users of one department.
            Dim frmUsers As EVRENO.AzureReportDisplay = ClickAzureNode(frmMain, objNodes("ListofUsers"))
            ' The filter takes effect only when the refresh button is clicked, after the column
            ' and then the value are picked, since the value list belongs to the chosen column.
            frmUsers.ColumnCombo.SelectedItem = "Department"
            frmUsers.ValuesCombo.SelectedItem = "Sales"
            frmUsers.BasicFilterRefresh.PerformClick()
            Dim lstFiltered As List(Of String) = MoreReportJobsTests.GridText(frmUsers.grdReportData)
            Assert.Contains("Megan Bowen", lstFiltered)
            Assert.Contains("Lee Gu", lstFiltered)
            Assert.DoesNotContain("Dan Disabled", lstFiltered)
            frmUsers.Close()

            ' User Permissions: the permissions of the mailbox that the user picks from the list.
            Using objTimer As New Timer With {.Interval = 300}
                AddHandler objTimer.Tick,
                    Sub()
                        Dim frmPick As EVRENO.AzureFilterCriteria = Application.OpenForms.OfType(Of EVRENO.AzureFilterCriteria).FirstOrDefault(Function(f) f.Visible)
                        If frmPick IsNot Nothing AndAlso frmPick.GrdUserSelection.Rows.Count > 0 Then
                            objTimer.Stop()
                            For Each objRow As DataGridViewRow In frmPick.GrdUserSelection.Rows
                                ' Cell 0 receives the Boolean result of the address comparison, so
                                ' every other row is explicitly unticked.
                                objRow.Cells(0).Value = CStr(objRow.Cells("MailAddressColumn").Value) = "megan@contoso.test"
                            Next
                            frmPick.BeginInvoke(New MethodInvoker(AddressOf frmPick.BtnOk.PerformClick))
                        End If
                    End Sub
                objTimer.Start()
                ' ClickAzureNode returns only after the picker has closed and the permissions
                ' window has opened.
                Dim lstPermissions As List(Of String) = MoreReportJobsTests.GridText(ClickAzureNode(frmMain, objNodes("UserPermissions")).grdReportData)
                Assert.Contains("Megan Bowen", lstPermissions)
                Assert.Contains("lee@contoso.test", lstPermissions)
                Assert.DoesNotContain("Tenant Admin", lstPermissions)
                ' The main window is usable again once the user list is closed.
                Assert.True(frmMain.Enabled)
            End Using
        Finally
            ' Every MDI child is closed even when an assertion fails, so later tests in the
            ' collection start with no report windows open. The main window itself stays open.
            For Each frmOpen As Form In frmMain.MdiChildren
                frmOpen.Close()
            Next
        End Try
    End Sub
    <Fact>
    Public Sub QuickFilterOfListOfUsersStaysWhenItsColumnsAreChosen()
        MoreReportJobsTests.StartBehindLicenceCheck()
        SignedInTenant()
        Dim frmMain As MainForm = WindowJobsTests.ShowMainWindow()
        Dim objNode As TreeNode = frmMain.AzureTvwActionStandard.Nodes.Cast(Of TreeNode).SelectMany(Function(n) n.Nodes.Cast(Of TreeNode)).Single(Function(n) n.Name = "ListofUsers")
        Dim frmUsers As EVRENO.AzureReportDisplay = ClickAzureNode(frmMain, objNode)
        Try
            frmUsers.ColumnCombo.SelectedItem = "Department"
            frmUsers.ValuesCombo.SelectedItem = "Sales"
            frmUsers.BasicFilterRefresh.PerformClick()
            ' Add/Remove columns, as its dialog ends: the users of Sales with two of their columns.
            frmUsers.RefreshView(New List(Of String) From {"Display Name", "Department"})
            Dim lstCells As List(Of String) = MoreReportJobsTests.GridText(frmUsers.grdReportData)
            Assert.Contains("Megan Bowen", lstCells)
            Assert.DoesNotContain("Dan Disabled", lstCells)
        Finally
            frmUsers.Close()
        End Try
    End Sub
    <Fact>
    Public Sub AuditLogReportListsOnlyTheRecordsOfItsOperationsUsersAndDays()
        MoreReportJobsTests.StartBehindLicenceCheck()
        SignedInTenant()
        Dim frmMain As MainForm = WindowJobsTests.ShowMainWindow()
        ' Audit Log › Add New Activity Report: three operations, today, and the tenant's
        ' administrator picked from the mailbox list, saved under a name, as the user fills in the wizard.
        Dim strName As String = "Resets " & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' intStep makes the tick handler a one-way sequence. At 0 it waits for the wizard, at 1
        ' for the populated picker, at 2 for the picker to close, and at 3 it does nothing. Each
        ' step therefore runs once, however many ticks fire.
        Dim intStep As Integer = 0
        Using objTimer As New Timer With {.Interval = 300}
            AddHandler objTimer.Tick,
                Sub()
                    Dim frmWizard As EVRENO.AzureAuditLogReportWizard = Application.OpenForms.OfType(Of EVRENO.AzureAuditLogReportWizard).FirstOrDefault(Function(f) f.Visible)
                    Dim frmUsers As EVRENO.AzureFilterCriteria = Application.OpenForms.OfType(Of EVRENO.AzureFilterCriteria).FirstOrDefault(Function(f) f.Visible)
                    If intStep = 0 AndAlso frmWizard IsNot Nothing Then
                        intStep = 1
                        ' Operations sit on the second level of the wizard's tree; only the three
                        ' named ones end up checked.
                        For Each objEvent As TreeNode In frmWizard.ReportSelectionTree.Nodes.Cast(Of TreeNode).SelectMany(Function(n) n.Nodes.Cast(Of TreeNode))
                            objEvent.Checked = {"Reset Password", "Added User", "User login activity"}.Contains(objEvent.Text)
                        Next
                        frmWizard.DayRangeComboBox.SelectedItem = "Today"
                        frmWizard.SpecificUsersRadio.Checked = True
                        frmWizard.SaveReportCheckBox.Checked = True
                        frmWizard.ReportNameTextBox.Text = strName
                        frmWizard.BeginInvoke(New MethodInvoker(AddressOf frmWizard.ShowUsersButton.PerformClick))
                    ElseIf intStep = 1 AndAlso frmUsers IsNot Nothing AndAlso frmUsers.GrdUserSelection.Rows.Count > 0 Then
                        intStep = 2
                        For Each objRow As DataGridViewRow In frmUsers.GrdUserSelection.Rows
                            objRow.Cells(0).Value = CStr(objRow.Cells("MailAddressColumn").Value) = Account
                        Next
                        frmUsers.BeginInvoke(New MethodInvoker(AddressOf frmUsers.BtnOk.PerformClick))
                    ElseIf intStep = 2 AndAlso frmUsers Is Nothing AndAlso frmWizard IsNot Nothing Then
                        intStep = 3
                        frmWizard.BeginInvoke(New MethodInvoker(AddressOf frmWizard.NextButton.PerformClick))
                    End If
                End Sub
            objTimer.Start()
            Dim objAdd As TreeNode = frmMain.AzureTvwActionStandard.Nodes("AuditLog").Nodes.Cast(Of TreeNode).First(Function(n) n.Text = "Add New Activity Report")
            ' The report opens from the wizard, and again from its node under Audit Log.
            For Each blnSaved As Boolean In {False, True}
                Dim frmReport As EVRENO.AzureReportDisplay = ClickAzureNode(frmMain, If(blnSaved, frmMain.AzureTvwActionStandard.Nodes("AuditLog").Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = strName), objAdd))
                Try
                    Dim lstCells As List(Of String) = MoreReportJobsTests.GridText(frmReport.grdReportData)
                    ' Today the administrator reset a password and Megan Bowen signed in; the other
                    ' resets and additions are older.
                    Assert.Equal(1, frmReport.grdReportData.Rows.Count)
                    Assert.Contains("Reset user password", lstCells)
                    Assert.Contains(Account, lstCells)
                Finally
                    frmReport.Close()
                End Try
            Next
        End Using
    End Sub

    <Fact>
    Public Sub SavedAuditLogReportOfAPeriodSearchesThatPeriodFromTodayAndBetweenItsOwnDates()
        MoreReportJobsTests.StartBehindLicenceCheck()
        SignedInTenant()
        Dim frmMain As MainForm = WindowJobsTests.ShowMainWindow()
        ' A "Last 7 Days" report saved a month ago, with the dates the wizard saved then, and a
        ' "Between" report of 45 to 35 days back; each with its operations and, on Refresh, the
        ' operation it finds and one it must not: Eve was deleted 5 days ago, Megan updated 33
        ' days ago and Dan's password reset 40 days ago.
        Dim dtSaved As Date = Today.AddMonths(-1)
        ' Each array holds the day-range label, the from and to dates, an operation that must
        ' appear and one that must not. For "Last 7 Days" the dates are a month old, so finding
        ' the deletion from 5 days ago shows the span counts back from today. For "Between" the
        ' stored dates rule: 40 days back lies inside 45 to 35, and 33 lies outside.
        For Each objSaved As Object() In {New Object() {"Last 7 Days", dtSaved.AddDays(-7), dtSaved, "Delete user", "Update user"},
                                          New Object() {"Between " & Today.AddDays(-45).ToShortDateString() & " - " & Today.AddDays(-35).ToShortDateString(), Today.AddDays(-45), Today.AddDays(-35), "Reset user password", "Update user"}}
            ' The report is written to ServerSettings.XML as the wizard saves it.
            ' UpdateAzureTvwActionStandard then rebuilds the tree, so a node with the report's
            ' name exists to be clicked.
            Dim objReport As New EVRENO.AuditLogReports With {.ReportName = "Period " & Guid.NewGuid().ToString("N").Substring(0, 8), .DayRangeFilterType = objSaved(0), .FromDate = objSaved(1), .ToDate = objSaved(2), .saveReport = True}
            ' Selected operations are stored as "group/operation" pairs.
            objReport.SelectedEvents.AddRange({"Deleted User/Delete user", "Updated User/Update user", "Reset Password/Reset user password"})
            ReportFunctions.WriteAuditLogReportToXML(EVRENOManager60.Support.Common.CurrentPath("ServerSettings.XML"), Nothing, objReport, False)
            frmMain.UpdateAzureTvwActionStandard()
            Dim frmReport As EVRENO.AzureReportDisplay = ClickAzureNode(frmMain, frmMain.AzureTvwActionStandard.Nodes("AuditLog").Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = objReport.ReportName))
            Try
                ' Refresh is clicked so the search runs again with the saved period.
                frmReport.refreshdata.PerformClick()
                Dim lstCells As List(Of String) = MoreReportJobsTests.GridText(frmReport.grdReportData)
                Assert.True(lstCells.Contains(CStr(objSaved(3))), objSaved(0) & ": " & String.Join(",", lstCells))
                Assert.DoesNotContain(CStr(objSaved(4)), lstCells)
            Finally
                frmReport.Close()
            End Try
        Next
    End Sub

    ''' <summary>
    ''' The CSV that EVRENOSchedule exports for an Azure AD users task, saved as the Power Export
    ''' wizard saves it: its report type and export settings in the settings database, its report,
    ''' tenant, account and period in ServerSettings.XML.
    ''' </summary>
    Private Shared Function RunScheduledUsersTask(ByVal strTenant As String, ByVal strTable As String, ByVal strReport As String, ByVal strText As String, ByVal strDays As String, ByVal strFrom As String, ByVal strTo As String) As String
        ' The task name and export folder are made unique per call, and the folder is removed in
        ' the Finally below.
        Dim strTask As String = "Azure export " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim strExport As String = IO.Path.Combine(IO.Path.GetTempPath(), "schedule-" & Guid.NewGuid().ToString("N"))
        ' Two rows go into the settings database through late-bound ADODB over the Jet 4.0
        ' provider. In each dictionary the empty key holds the table name and the other keys hold
        ' column values. Task Name is set on both rows and ties them to the same task.
        Dim cn As Object = CreateObject("ADODB.Connection")
        cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & ReportGrid.ScheduleHelpers.CurrentPath("EVRENOSettings.src", True))
        For Each objRow As Dictionary(Of String, Object) In {
                New Dictionary(Of String, Object) From {{"", "tblScheduleMain"}, {"Report Type", EVRENOManager60.Support.Common.ReportTypeEnum.AzureUserReport}},
                New Dictionary(Of String, Object) From {{"", "tblExportSettings"}, {"Export", True}, {"Export Path", strExport}, {"Export Format", "CSV"}, {"Printer", ""}, {"Create time stamp folder", "No"}, {"E-mail", False}}}
            Dim rs As Object = CreateObject("ADODB.Recordset")
            ' WHERE 1=2 opens an empty recordset that still carries the table's columns. Cursor
            ' type 2 (adOpenDynamic) and lock type 3 (adLockOptimistic) allow AddNew and Update.
            rs.Open("SELECT * FROM " & objRow("") & " WHERE 1=2", cn, 2, 3)
            rs.AddNew()
            rs("Task Name").Value = strTask
            For Each objValue As KeyValuePair(Of String, Object) In objRow.Where(Function(v) v.Key <> "")
                rs(objValue.Key).Value = objValue.Value
            Next
            rs.Update()
            rs.Close()
        Next
        cn.Close()
        Dim strXml As String = EVRENOManager60.Support.Common.CurrentPath("ServerSettings.XML")
        Dim dsSettings As New DataSet
        ' An existing file is loaded first so its other settings are written back. The connection
        ' table and its header columns are created only when missing.
        If IO.File.Exists(strXml) Then dsSettings.ReadXml(strXml)
        If Not dsSettings.Tables.Contains("tblConnectionMGRSettings") Then
            dsSettings.Tables.Add(New DataTable("tblConnectionMGRSettings"))
            ReportFunctions.SetReportHeader("AzureConnectionSettings", dsSettings.Tables("tblConnectionMGRSettings"))
        End If
        ' The values are positional, so they must follow the column order set by SetReportHeader:
        ' task, tenant, account, table, report, display text, fixed user-report values, then from,
        ' to and days.
        dsSettings.Tables("tblConnectionMGRSettings").Rows.Add(strTask, strTenant, Account, strTable, strReport, strText, "tblUser", "AzureUsers", "Azure AD Users", "False", "", strFrom, strTo, strDays)
        dsSettings.WriteXml(strXml)
        Try
            ' RunTask runs the scheduler on the task. The CSV, named after the display text, is
            ' read before the Finally deletes the export folder.
            ScheduleTests.RunTask(strTask)
            Return IO.File.ReadAllText(IO.Path.Combine(strExport, strText & ".csv"))
        Finally
            If IO.Directory.Exists(strExport) Then IO.Directory.Delete(strExport, True)
        End Try
    End Function

    <Fact>
    Public Sub ScheduledAzureTaskIsCollectedAndExportedByTheScheduler()
        MoreReportJobsTests.StartBehindLicenceCheck()
        Dim strTenant As String = SignedInTenant()
        ' With empty days, from and to, the full user list is exported.
        Dim strCsv As String = RunScheduledUsersTask(strTenant, "tblListofUsers", "ListofUsers", "List of Users", "", "", "")
        ' The CSV quotes each value, so the quotes are part of the match.
        Assert.Contains("""megan@contoso.test""", strCsv)
        Assert.Contains("""Dan Disabled""", strCsv)
        Assert.DoesNotContain("eve@contoso.test", strCsv)

        ' Recently Created Users between 25 and 10 days ago: Pat Guest was created 20 days ago,
        ' Lee Gu three days ago and Megan Bowen long before.
        strCsv = RunScheduledUsersTask(strTenant, "tblRecentlyAddedUsers", "RecentlyCreatedUsers", "Recently Created Users", "Between", Today.AddDays(-25).ToShortDateString(), Today.AddDays(-10).ToShortDateString())
        Assert.Contains("""Pat Guest""", strCsv)
        Assert.DoesNotContain("Lee Gu", strCsv)
        Assert.DoesNotContain("Megan Bowen", strCsv)
    End Sub
End Class
