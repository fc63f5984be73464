Imports System.IO
Imports System.Threading
Imports Xunit

''' <summary>
''' The main program's start: its start-up steps, its licence check, and its main window joined to
''' the jobs. The window is made behind the licence check: it is not loaded, so its licence check
''' does not run.
''' </summary>
<Collection("MainProgram")>
Public Class StartupTests

    ''' <summary>The main window's jobs are tried with no Azure AD tenant saved by an earlier run.</summary>
    Public Sub New()
        File.Delete(EVRENOManager60.Support.Common.ApplicationSettingsPath("AzureConnectionMGRSettings.XML"))
        File.Delete(EVRENOManager60.Support.Common.CurrentPath("ServerSettings.XML"))
    End Sub

    ''' <summary>Runs the code on a thread of its own, and fails when it hangs on a dialog.</summary>
    Private Shared Sub RunOnUiThread(ByVal code As Action)
        Dim failure As Exception = Nothing
        Dim worker As New Thread(Sub()
                                     Try
                                         code()
                                     Catch ex As Exception
                                         failure = ex
                                     End Try
                                 End Sub)
        worker.SetApartmentState(ApartmentState.STA)
        worker.IsBackground = True
        worker.Start()
        Assert.True(worker.Join(TimeSpan.FromMinutes(3)), "The code hung, most likely on a dialog.")
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    <Fact>
    Public Sub StartUpStepsLeaveTheErrorLogAndTheFixedDatabases()
        RunOnUiThread(Sub()
                          Dim strAppPath As String = EVRENOManager60.Support.Common.CurrentPath("")
                          Directory.CreateDirectory(strAppPath)
                          Reporting.StartupHelpers.InitializeErrorLog(Path.Combine(strAppPath, "EVRENOErrorLog.Log"))
                          Assert.Contains("ARK for Active Directory (EVRENO) v9.0", File.ReadAllText(Path.Combine(strAppPath, "EVRENOErrorLog.Log")))

                          ' Every component that the program creates through CreateObject is found.
                          Assert.True(Reporting.StartupHelpers.CheckRequiredDLLs())

                          Reporting.StartupHelpers.CheckMDACComponents()
                          Assert.False(File.Exists(Path.Combine(strAppPath, "test.ark")))

                          Reporting.StartupHelpers.InitializeADEnv()
                          For Each strName As String In New String() {"EVRENOMain.lst", "EVRENOEnum.ark", "EVRENOSettings.src", "EVRENOTmpScheduleInfo.ark", "EVRENOCustom.src", "EVRENOPermissionsRpt.src", "SavedFilters.src"}
                              Assert.True(File.Exists(Path.Combine(strAppPath, strName)), strName & " is missing")
                          Next
                          Assert.True(EVRENOManager60.Support.Common.TableExists(Path.Combine(strAppPath, "EVRENOSettings.src"), "tblScheduleMain"))
                          Assert.True(EVRENOManager60.Support.Common.TableExists(Path.Combine(strAppPath, "EVRENOEnum.ark"), "tblADEnum"))
                          Assert.True(Directory.Exists(Path.Combine(strAppPath, "Export")))
                          Assert.NotNull(Reporting.ReportConstants.gobjConnectionMGR)
                      End Sub)
    End Sub

    <Fact>
    Public Sub LicenceCheckFindsNoLicenceAndNoEvaluationTimeLeft()
        Assert.False(Reporting.StartupHelpers.CheckEval(False))
        Assert.True(Reporting.ReportConstants.gblnEvalExpired)
        Assert.True(Reporting.ReportConstants.gblnIsEvalVersion)
        Assert.Equal(Reporting.ReportConstants.FennodexEvalType.FennodexEvalTypeExpired, Reporting.ReportConstants.gFennodexEvalType)
        Assert.True(String.IsNullOrEmpty(Reporting.ReportConstants.gstrLicenseType))
    End Sub

    <Fact>
    Public Sub AboutScreenSaysThatNoLicenceWasFound()
        RunOnUiThread(Sub()
                          Reporting.StartupHelpers.CheckEval(False)
                          Using dlg As New Reporting.AboutDialog
                              dlg.Show()
                              Assert.StartsWith("Unable to retrieve license information", dlg.txtLicenseInfo.Text)
                          End Using
                      End Sub)
    End Sub
    ''' <summary>The Click handlers of a menu item, read from its event list.</summary>
    Private Shared Function ClickHandlers(ByVal item As ToolStripItem) As [Delegate]()
        Dim keyField = GetType(ToolStripItem).GetField("ClickEvent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        If keyField Is Nothing Then keyField = GetType(ToolStripItem).GetField("EventClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim events = CType(GetType(System.ComponentModel.Component).GetProperty("Events", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(item), System.ComponentModel.EventHandlerList)
        Dim handler As [Delegate] = events(keyField.GetValue(Nothing))
        If handler Is Nothing Then Return New [Delegate]() {}
        Return handler.GetInvocationList()
    End Function

    ''' <summary>The menu items of a menu that start something, with those of its submenus.</summary>
    Private Shared Function LeafItems(ByVal menu As ToolStripDropDownItem) As List(Of ToolStripMenuItem)
        Dim items As New List(Of ToolStripMenuItem)
        For Each item As ToolStripItem In menu.DropDownItems
            Dim menuItem = TryCast(item, ToolStripMenuItem)
            If menuItem Is Nothing Then Continue For
            If menuItem.HasDropDownItems Then
                items.AddRange(LeafItems(menuItem))
            Else
                items.Add(menuItem)
            End If
        Next
        Return items
    End Function

    ''' <summary>
    ''' Clicks and gives back the names of the forms that it opened (a message box by its
    ''' caption). A watcher closes each new form, so that a dialog returns to the handler as if the
    ''' user had closed it. A report window, a child of the hidden main window, is closed after.
    ''' </summary>
    Private Shared Function FormsOpenedBy(ByVal frmMain As Form, ByVal click As Action) As List(Of String)
        Dim opened As New List(Of String)
        Dim known As New List(Of Form)(Application.OpenForms.Cast(Of Form)().Concat(frmMain.MdiChildren))
        Dim watching As Boolean = True
        Dim watcher As New Thread(Sub()
                                      While watching
                                          Thread.Sleep(300)
                                          For Each frm As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                              If Not known.Contains(frm) AndAlso frm.IsHandleCreated Then
                                                  known.Add(frm)
                                                  opened.Add(If(frm.Name = "", frm.Text, frm.Name))
                                                  frm.BeginInvoke(New MethodInvoker(AddressOf frm.Close))
                                              End If
                                          Next
                                      End While
                                  End Sub)
        watcher.IsBackground = True
        watcher.Start()
        click()
        Application.DoEvents()
        watching = False
        watcher.Join()
        For Each frm As Form In frmMain.MdiChildren.Except(known)
            opened.Add(frm.Name)
            frm.Close()
        Next
        Return opened
    End Function

    ''' <summary>
    ''' The form that each job opens first, by its Name (a message box by its caption), from lists
    ''' of "form:item item ...". The Power Export items of saved reports open the wizard, or answer
    ''' that none is saved yet ("a|b": either).
    ''' </summary>
    Private Shared Function FormsByItem(ByVal ParamArray strLists() As String) As Dictionary(Of String, String)
        Dim expected As New Dictionary(Of String, String)
        For Each strList As String In strLists
            Dim strParts() As String = strList.Split(":"c)
            For Each strItem As String In strParts(1).Split(" "c)
                expected.Add(strItem, strParts(0))
            Next
        Next
        Return expected
    End Function

    ''' <summary>
    ''' The main window behind the licence check, with a connection to the test domain as the
    ''' domain selection dialog adds it (the AD summary opens for the last connection).
    ''' </summary>
    Private Shared Sub WithMainWindow(ByVal code As Action(Of Reporting.MainForm))
        RunOnUiThread(Sub()
                          ReportJobsTests.NewConnection()
                          Using frmMain As New Reporting.MainForm
                              code(frmMain)
                          End Using
                      End Sub)
    End Sub

    ''' <summary>
    ''' Help › Readme shows readme.txt from the program's folder: the build puts it beside EVRENO.exe,
    ''' naming the version as the main window does. (In the test host the program's folder is the
    ''' host's own, so the menu itself can't find it here.)
    ''' </summary>
    <Fact>
    Public Sub ReadmeShipsBesideTheProgramWithItsVersion()
        Dim strReadme As String = Path.Combine(Path.GetDirectoryName(GetType(Reporting.MainForm).Assembly.Location), "readme.txt")
        Assert.Contains("ARK for Active Directory (EVRENO) v9.0", File.ReadAllText(strReadme))
    End Sub

    <Fact>
    Public Sub EachMenuItemOfTheMainWindowReachesItsJob()
        ' The items that are not listed act on the active report window, or on the main window.
        Dim expected = FormsByItem("frmConnectionManager:mnuFileNewReport mnuFileNewInsightReport mnuCustomLDAPToolStripMenuItem mnuFileNewQuickReports mnuTerminalServicesReports mnuFileAccounts OptionsToolStripMenuItem objectreports insightreports CustomLDAPToolStripMenuItem ToolStripMenuItem1 AccountSearchToolStripMenuItem NewTerminalServicesReports PowerSearchAccounts CustomLDAPQueries",
                                   "frmViewBuiltinObjectReport:mnuBuiltinObjectReportsToolStripMenuItem BuiltinObjectReportsToolStripMenuItem BuiltinObjectReports",
                                   "frmViewBuiltinReport:mnuBuiltinSecurityReportsToolStripMenuItem BuiltinSecurityReportsToolStripMenuItem BuiltinSecurityReports",
                                   "frmViewForestReportsWizard:mnuFileNewForestReport forestreports",
                                   "frmViewPermissionsReportsWizard:mnuFileNewPermissionsReport permissionsreports",
                                   "frmViewCustomReportsWizard:mnuCustomReportsToolStripMenuItem CustomReportsToolStripMenuItem CustomReports",
                                   "frmADSummary:mnuFileNewADSummary ADSummaryreports",
                                   "frmPowerSearch:mnuFileNewPowersearch NewSearchToolStripMenuItem ToolStripMenuItem3",
                                   "frmCustomPowerSearch:mnuFileSavePowersearch SavedSearchToolStripMenuItem ToolStripMenuItem4",
                                   "frmCompareRptSelection:mnuCompareReports NewCompareReports",
                                   "frmPowerExport:mnuPowerExportObjectReports mnuPowerExportBRObjectReports mnuPowerExportBRScurityReports mnuPowerExportForestReports mnuPowerExportADSummaryReports mnuPowerExportQuickReports mnuPowerExportTerminalServicesReports ObjectReportsWizard BuiltinObjectReportsWizard BuiltinSecurityReportsWizard ForestReportsWizard ADSummaryReportsWizard ToolStripMenuItem2 TerminalServicesReportsWizard AzureUsersWizard AzrueGroupsWizard AzureContactsWizard AzureDomainsWizard AzureRolesWizard TenantInformationWizard",
                                   "frmPowerExport|EVRENO:mnuPowerExportPermissionsReports mnuPowerExportCustomReports mnuPowerExportCustomLDAPQueries PermissionsReportsWizard CustomReportsToolStripMenuItem1 CustomLDAPQuerisToolStripMenuItem",
                                   "Audit Log Report:AuditLogWizard",
                                   "frmSchedule:mnuPowerExportScheduledTasks ScheduledTasks",
                                   "frmDomainSelection:mnuFileNewConnectionMGR")
        WithMainWindow(Sub(frmMain)
                           Dim menus = New ToolStripDropDownItem() {frmMain.mnuFile, frmMain.mnuView, frmMain.ToolsMenuItem, frmMain.newreport, frmMain.powerexport, frmMain.Powersearch, frmMain.builtinreport, frmMain.customreportsmanagerbig}
                           Dim reached As New List(Of String)
                           For Each menu As ToolStripDropDownItem In menus
                               For Each item As ToolStripMenuItem In LeafItems(menu)
                                   Dim handlers = ClickHandlers(item)
                                   Assert.True(handlers.Length = 1, item.Name & " has " & handlers.Length & " Click handlers")
                                   Assert.Equal(GetType(Reporting.MainForm), handlers(0).Method.DeclaringType)
                                   If expected.ContainsKey(item.Name) Then
                                       Dim opened = FormsOpenedBy(frmMain, AddressOf item.PerformClick)
                                       Assert.True(opened.Intersect(expected(item.Name).Split("|"c)).Any(), item.Name & " opened " & String.Join(",", opened))
                                       reached.Add(item.Name)
                                   End If
                               Next
                           Next
                           Assert.Equal(expected.Count, reached.Count)
                       End Sub)
    End Sub

    ''' <summary>
    ''' Each node of the reports pane, opened with the pane's Open button, reaches its job; a node
    ''' that holds others opens nothing. The button's Click is raised as a click raises it: the
    ''' window is not shown, and PerformClick does nothing on a hidden button.
    ''' </summary>
    <Fact>
    Public Sub EachNodeOfTheReportsPaneReachesItsJob()
        Dim expected = FormsByItem("frmConnectionManager:QuickReports TerminalServices ObjectReports InsightReports Customqueries Accounts",
                                   "frmADSummary:ADSummaryReports",
                                   "frmViewPermissionsReportsWizard:PermissionReports",
                                   "frmCompareRptSelection:CompareReports",
                                   "frmViewForestReportsWizard:ForestReports",
                                   "frmViewBuiltinObjectReport:BuiltinObjectReports",
                                   "frmViewBuiltinReport:BuiltinSecurityReports",
                                   "frmViewCustomReportsWizard:CustomReports",
                                   "frmPowerSearch:Newsearch",
                                   "frmCustomPowerSearch:Savedsearch",
                                   ":BuiltinReports Custom PowerSearch")
        WithMainWindow(Sub(frmMain)
                           Dim clickMethod = GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                           Dim nodes As New List(Of TreeNode)(frmMain.TvwActionStandard.Nodes.Cast(Of TreeNode)())
                           For Each node As TreeNode In nodes.ToArray()
                               nodes.AddRange(node.Nodes.Cast(Of TreeNode)())
                           Next
                           Assert.Equal(expected.Count, nodes.Count)
                           For Each node As TreeNode In nodes
                               frmMain.TvwActionStandard.SelectedNode = node
                               Dim opened = FormsOpenedBy(frmMain, Sub() clickMethod.Invoke(frmMain.ActionButton, New Object() {EventArgs.Empty}))
                               Assert.True(String.Join(",", opened) = expected(node.Name), node.Name & " opened " & String.Join(",", opened))
                           Next
                       End Sub)
    End Sub

    ''' <summary>
    ''' The File and View items that act on the active report window reach their jobs, with an
    ''' object report open in the main window as a licensed copy shows it: export, e-mail,
    ''' Add/Remove columns, Connect As, a new window of the report and a refresh.
    ''' </summary>
    <Fact>
    Public Sub EachActionOnTheActiveReportWindowReachesItsJob()
        RunOnUiThread(Sub()
                          Dim strConnectionID As String = MoreReportJobsTests.StartBehindLicenceCheck()
                          ' The program's main window, My.Forms.mdiEVRENO, stands open before the report.
                          Dim frmMain As Reporting.MainForm = WindowJobsTests.ShowMainWindow()
                          Using objForm As New Reporting.ADReportsForm
                              objForm.CurrentDomainName = "corp.test"
                              objForm.CurrentHostName = Environment.GetEnvironmentVariable("EVR_LDAP_SERVER")
                              objForm.CurrentConnectionObjectID = strConnectionID
                              objForm.ActionPaneNodeKey = "groups|corp.test"
                              objForm.Show()
                              objForm.tabReportTabs1.SelectedTab = objForm.tabReportTabs1.TabPages("GroupReport2")
                              Dim expected = FormsByItem("Export Groups-Members:mnuFileExport", "E_MailWindow:mnuFileEmail", "frmCustomView:mnuViewCustomize", "frmConnectAs:mnuFileConnectAs", "frmADReports:mnuFileNewWindow", "frmProgressDialog:mnuViewRefreshData")
                              ' New Window comes last: the window that it opens, once closed, leaves the main window's
                              ' menus set for itself (the report menus off), and Mono doesn't activate the report again.
                              For Each item As ToolStripMenuItem In New ToolStripMenuItem() {frmMain.mnuFileExport, frmMain.PasteMenuItem, frmMain.ExitMenuItem, frmMain.mnuFileConnectAs, frmMain.mnuViewRefreshData, frmMain.mnuFileNewWindow}
                                  Dim opened = FormsOpenedBy(frmMain, AddressOf item.PerformClick)
                                  Assert.True(opened.Contains(expected(item.Name)), item.Name & " opened " & String.Join(",", opened))
                              Next
                          End Using
                      End Sub)
    End Sub

    ''' <summary>
    ''' File › New › Object Reports after a new start: the first start adds in the connection dialog
    ''' a server that doesn't answer, which the program refuses with its message, then in the same
    ''' dialog the test domain's server, and the program keeps it in its settings. After the next
    ''' start the dialog lists the server "Not Connected", and Connect on it opens the report,
    ''' whose Users node gives the domain's users, as it does for the server just added.
    ''' </summary>
    <Fact>
    Public Sub ServerSavedInTheConnectionDialogConnectsAfterANewStart()
        RunOnUiThread(Sub()
                          Dim strServer As String = Environment.GetEnvironmentVariable("EVR_LDAP_SERVER")
                          File.Delete(EVRENOManager60.Support.Common.ApplicationSettingsPath("ConnectionMGRSettings.XML"))
                          For Each blnFirstStart As Boolean In New Boolean() {True, False}
                              MoreReportJobsTests.StartBehindLicenceCheck()
                              Dim frmMain As Reporting.MainForm = WindowJobsTests.ShowMainWindow()
                              Dim lstAnswered As New List(Of Form)
                              Dim strStatus As String = String.Empty, strMessage As String = Nothing
                              Using objTimer As New System.Windows.Forms.Timer With {.Interval = 200}
                                  AddHandler objTimer.Tick,
                                      Sub()
                                          For Each frmOpen As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso Not lstAnswered.Contains(f)).ToArray()
                                              Dim frmAdd As Reporting.DomainSelectionForm = TryCast(frmOpen, Reporting.DomainSelectionForm)
                                              Dim frmConnections As Reporting.frmConnectionManager = TryCast(frmOpen, Reporting.frmConnectionManager)
                                              lstAnswered.Add(frmOpen)
                                              ' The clicks run after the timer's tick, so that it ticks on in the dialogs they open.
                                              If frmAdd IsNot Nothing Then
                                                  ' Add: the server's name, connected as the current user; first a wrong one.
                                                  frmAdd.optBindOption1.Checked = True
                                                  frmAdd.txtSpecifiedDCName.Text = If(strMessage Is Nothing, "dc99.corp.test", strServer)
                                                  frmAdd.chkConnectAs.Checked = True
                                                  frmAdd.BeginInvoke(New MethodInvoker(AddressOf frmAdd.cmdOK.PerformClick))
                                              ElseIf frmConnections IsNot Nothing Then
                                                  frmConnections.BeginInvoke(New MethodInvoker(
                                                      Sub()
                                                          If blnFirstStart Then frmConnections.cmdADDServer.PerformClick()
                                                          Dim objRow As DataGridViewRow = frmConnections.dgvConnectionManager.Rows.Cast(Of DataGridViewRow)().Single()
                                                          strStatus = CStr(objRow.Cells("Connection Status").Value)
                                                          objRow.Selected = True
                                                          frmConnections.cmdConnect.PerformClick()
                                                      End Sub))
                                              ElseIf frmOpen.GetType().Name = "MessageBoxForm" Then
                                                  ' The user reads the refusal, clicks OK and corrects the name in the same dialog.
                                                  strMessage = MoreReportJobsTests.MessageText(frmOpen)
                                                  frmOpen.Close()
                                                  lstAnswered.RemoveAll(Function(f) TypeOf f Is Reporting.DomainSelectionForm)
                                              End If
                                          Next
                                      End Sub
                                  objTimer.Start()
                                  frmMain.mnuFileNewReport.PerformClick()
                              End Using
                              Assert.Equal(If(blnFirstStart, "Connected", "Not Connected"), strStatus)
                              If blnFirstStart Then Assert.StartsWith("The following error occurred connecting to dc99.corp.test:", strMessage)
                              Dim objForm As Reporting.ADReportsForm = frmMain.MdiChildren.OfType(Of Reporting.ADReportsForm)().Single()
                              objForm.tvwEnterprise.SelectedNode = objForm.tvwEnterprise.Nodes(0).Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "Users")
                              Assert.Equal(5, objForm.grdReportData.RowCount)
                              ' The program ends with its main window.
                              frmMain.Close()
                          Next
                      End Sub)
    End Sub

End Class
