Imports Xunit
Imports Reporting

''' <summary>
''' Power Search (001), new and saved, as the main window's Power Search items reach it behind the
''' licence check, down through 003 and 002, against the access rules that the AD stand-in's
''' security descriptors hold.
''' </summary>
<Collection("DataFolder")>
Public Class PowerSearchTests
    Private Const AliceSid As String = "S-1-5-21-1111111111-2222222222-3333333333-1103"
    Private Const BobSid As String = "S-1-5-21-1111111111-2222222222-3333333333-1104"

    ''' <summary>The program's main window, My.Forms.mdiEVRENO, open behind the licence check.</summary>
    Private Shared Function OpenMainWindow() As MainForm
        MoreReportJobsTests.StartBehindLicenceCheck()
        Return WindowJobsTests.ShowMainWindow()
    End Function

    ''' <summary>
    ''' Runs a menu handler while the user acts on each dialog it opens: every 300 ms, act is given
    ''' the topmost open form, until the handler returns. A message box is answered Yes or OK; its
    ''' text is given back. Mono's timer doesn't tick again while its handler waits on a dialog, so
    ''' three of them take turns, and a dialog that an action opens is acted on too. A form is not
    ''' acted on again while an action on it waits, as on a dialog that has yet to show.
    ''' </summary>
    Private Shared Function WithUser(ByVal handler As Action, ByVal act As Action(Of Form)) As List(Of String)
        Dim lstMessages As New List(Of String)
        Dim lstActing As New List(Of Form)
        Dim lstTimers As New List(Of Timer)
        For intTimer As Integer = 0 To 2
            Dim objTimer As New Timer With {.Interval = 300 + 100 * intTimer}
            AddHandler objTimer.Tick,
                Sub()
                    Dim frm As Form = Application.OpenForms.Cast(Of Form)().Last()
                    If frm.GetType().Name = "MessageBoxForm" Then
                        lstMessages.Add(MoreReportJobsTests.MessageText(frm))
                        frm.Controls.OfType(Of Button)().First(Function(b) b.Text = "Yes" OrElse b.Text = "OK").PerformClick()
                    ElseIf Not lstActing.Contains(frm) Then
                        lstActing.Add(frm)
                        Try
                            act(frm)
                        Finally
                            lstActing.Remove(frm)
                        End Try
                    End If
                End Sub
            objTimer.Start()
            lstTimers.Add(objTimer)
        Next
        Try
            handler()
        Finally
            lstTimers.ForEach(Sub(t) t.Dispose())
        End Try
        Return lstMessages
    End Function

    ''' <summary>
    ''' Tools › Power Search › New, step by step: on the rights step the given General Permissions
    ''' are ticked (inherited ACEs only, or with blnGroups inherited and explicit ones, specific
    ''' permissions); the users (with blnGroups, and groups) of the Sales OU are searched, with their
    ''' SIDs; the search is saved under strName.
    ''' </summary>
    Private Shared Function NewSearch(ByVal frmMain As MainForm, ByVal strName As String, ByVal strRights() As String, Optional ByVal blnGroups As Boolean = False) As List(Of String)
        Return WithUser(Sub() frmMain.mnuFileNewPowersearch_Click(Nothing, EventArgs.Empty),
            Sub(frm)
                If frm.Controls.OfType(Of ListBox)().Any() Then
                    ' The container picker: the Sales OU.
                    Dim lstContainers As ListBox = frm.Controls.OfType(Of ListBox)().First()
                    lstContainers.SelectedIndex = lstContainers.FindStringExact("OU=Sales,DC=corp,DC=test")
                    frm.AcceptButton.PerformClick()
                ElseIf TypeOf frm Is PowerSearchForm Then
                    Dim view As Control = CType(frm, PowerSearchForm).Navigator.CurrentView
                    If TypeOf view Is EVRENO.Rightsselection Then
                        With CType(view, EVRENO.Rightsselection)
                            If blnGroups Then .BothRadioButton.Checked = True Else .InheritedRadioButton.Checked = True
                            .ShowSpecificCheckBox.Checked = True
                            For Each node As TreeNode In .treBasicPermissions.Nodes
                                node.Checked = strRights.Contains(node.Text)
                            Next
                        End With
                    ElseIf TypeOf view Is EVRENO.ScopeSelection Then
                        With CType(view, EVRENO.ScopeSelection)
                            For Each chkObject As CheckBox In New CheckBox() {.ComputersCheckBox, .ContactsCheckBox, .DomainControllersCheckBox, .OrganizationalUnitsCheckBox, .GroupsCheckBox}
                                chkObject.Checked = False
                            Next
                            .UsersCheckBox.Checked = True
                            .GroupsCheckBox.Checked = blnGroups
                            .SelectedContainersOnly.Checked = True
                            .tbctrlAll.SelectedTab = .ContainerTab
                            If .ContainerListView.Items.Count = 0 Then .BrowseButton.PerformClick()
                        End With
                    ElseIf TypeOf view Is EVRENO.AccountsSelection Then
                        CType(view, EVRENO.AccountsSelection).SidCheckBox.Checked = True
                    ElseIf TypeOf view Is EVRENO.SaveSearch Then
                        CType(view, EVRENO.SaveSearch).SaveCheckBox.Checked = True
                        CType(view, EVRENO.SaveSearch).SearchNameBox.Text = strName
                        CType(frm, PowerSearchForm).FinishButton.PerformClick()
                        Return
                    End If
                    CType(frm, PowerSearchForm).NextButton.PerformClick()
                End If
            End Sub)
    End Function

    ''' <summary>Object, SID and permission (or the columns named) of each row of the newest Power Search window.</summary>
    Private Shared Function Rows(ByVal frmMain As MainForm, ParamArray ByVal strColumns() As String) As List(Of String)
        Dim grid As DataGridView = frmMain.MdiChildren.OfType(Of EVRENO.frmPowerSearchReports)().Last().grdReportData
        Dim lstRows As New List(Of String)
        For Each objRow As DataGridViewRow In grid.Rows
            lstRows.Add(String.Join("|", If(strColumns.Length = 0, New String() {"Object Name", "SID", "Permissions"}, strColumns).Select(Function(c) CStr(objRow.Cells(c).FormattedValue))))
        Next
        lstRows.Sort()
        Return lstRows
    End Function

    ''' <summary>
    ''' Tools › Power Search › Saved: the saved search (or, on the Built-in tab, the built-in
    ''' search) named strName is run from the list.
    ''' </summary>
    Private Shared Function RunSavedSearch(ByVal frmMain As MainForm, ByVal strName As String, ByVal blnBuiltin As Boolean) As List(Of String)
        Return WithUser(AddressOf frmMain.HelpMenuItem.PerformClick,
            Sub(frm)
                If TypeOf frm Is EVRENO.frmCustomPowerSearch Then
                    With CType(frm, EVRENO.frmCustomPowerSearch)
                        Dim lvwSearches As ListView = If(blnBuiltin, .lvwTemplates, .lvwCustomPSReports)
                        .SavedSearchTabs.SelectedTab = If(blnBuiltin, .BuiltinTab, .SavedReportsTab)
                        lvwSearches.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = strName).Selected = True
                        ' Mono's ListView raises SelectedIndexChanged for a click only, so it is raised as the click does.
                        GetType(ListView).GetMethod("OnSelectedIndexChanged", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {GetType(EventArgs)}, Nothing).Invoke(lvwSearches, New Object() {EventArgs.Empty})
                        .btnRun.PerformClick()
                    End With
                ElseIf TypeOf frm Is frmConnectionManager Then
                    ' The built-in search asks for the connection: the test domain's.
                    With CType(frm, frmConnectionManager)
                        .dgvConnectionManager.Rows(0).Selected = True
                        .cmdConnect.PerformClick()
                    End With
                End If
            End Sub)
    End Function

    ''' <summary>Sets the lastLogon (a FILETIME, 0 for never) of the account strDN in the directory; gives back the one it had.</summary>
    Private Shared Function SetLastLogon(ByVal strDN As String, ByVal lngLastLogon As Long) As Long
        Using objAccount As New DirectoryServices.DirectoryEntry("LDAP://" & Environment.GetEnvironmentVariable("EVR_LDAP_SERVER") & "/" & strDN, "CN=Administrator,CN=Users,DC=corp,DC=test", "Passw0rd!", DirectoryServices.AuthenticationTypes.None)
            SetLastLogon = CLng(objAccount.Properties("lastLogon").Value)
            objAccount.Properties("lastLogon").Value = lngLastLogon.ToString()
            objAccount.CommitChanges()
        End Using
    End Function

    ''' <summary>
    ''' A new search of Full Control and Reset Password, inherited and explicit, on the users and groups
    ''' of the Sales OU. Alice Archer, Sales' one user, takes Full Control and Reset Password from the
    ''' ACEs that the OU gives Bob Baker on User objects; Alice holds Full Control on the Sales Team group.
    ''' Each holder's account status comes from the last logon that the domain controller keeps: Bob,
    ''' who never logged on, is inactive; Alice, who logged on five days ago, has none, as an active account.
    ''' </summary>
    <Fact>
    Public Sub NewSearchFindsWhoHoldsTheChosenRightsOnTheUsersAndGroupsOfAnOU()
        Dim frmMain As MainForm = OpenMainWindow()
        Dim lngAlice As Long = SetLastLogon("CN=Alice Archer,OU=Sales,DC=corp,DC=test", Date.UtcNow.AddDays(-5).ToFileTimeUtc())
        Dim lngBob As Long = SetLastLogon("CN=Bob Baker,OU=Engineering,DC=corp,DC=test", 0)
        Try
            Assert.Empty(NewSearch(frmMain, "Password rights in Sales", {"Full Control", "Reset Password"}, True))
        Finally
            SetLastLogon("CN=Alice Archer,OU=Sales,DC=corp,DC=test", lngAlice)
            SetLastLogon("CN=Bob Baker,OU=Engineering,DC=corp,DC=test", lngBob)
        End Try
        Dim lstRows As List(Of String) = Rows(frmMain, "Object Name", "SID", "Permissions", "Account Status", "Apply To")
        Assert.Contains("Alice Archer|" & BobSid & "|Reset Password|Inactive(Last Logon= Never)|User objects", lstRows)
        Assert.Contains("Sales Team|" & AliceSid & "|Full Control||This object only", lstRows)
    End Sub

    ''' <summary>The search saved by the wizard, run again from the saved searches, finds the same rows.</summary>
    <Fact>
    Public Sub SavedSearchRunAgainFindsTheSameRows()
        Dim frmMain As MainForm = OpenMainWindow()
        NewSearch(frmMain, "Reset Password in Sales", {"Reset Password"})
        Dim lstFirst As List(Of String) = Rows(frmMain)
        Assert.Equal(New String() {"Alice Archer|" & BobSid & "|Reset Password"}, lstFirst)
        Dim intWindows As Integer = frmMain.MdiChildren.Length
        Assert.Empty(RunSavedSearch(frmMain, "Reset Password in Sales", False))
        Assert.Equal(intWindows + 1, frmMain.MdiChildren.Length)
        Assert.Equal(lstFirst, Rows(frmMain))
    End Sub

    ''' <summary>
    ''' The built-in search "Members having 'Reset Password' ACEs" runs to its end, its progress
    ''' dialog closed, and lists Bob Baker's Reset Password on Alice Archer.
    ''' </summary>
    <Fact>
    Public Sub BuiltinSearchOfResetPasswordAcesCompletes()
        Dim frmMain As MainForm = OpenMainWindow()
        ' The test domain's connection in the connection manager, as the domain selection dialog stores it.
        ReportFunctions.UpdateConnectionInfo(New DomainSelectionInfo With {.SelectedHostName = Environment.GetEnvironmentVariable("EVR_LDAP_SERVER"), .SelectedDomainName = "corp.test", .UserName = "", .DCInputOption = DomainSelectionInfo.DcNameInputOption.DCNameInputOptionSpecifiedDC, .ConnectionStatus = "Connected"})
        RunSavedSearch(frmMain, "Members having 'Reset Password' ACEs", True)
        Assert.DoesNotContain(Application.OpenForms.Cast(Of Form)(), Function(f) TypeOf f Is ActiveDirectory.ProgressDialog2)
        Assert.Contains("Alice Archer|" & BobSid & "|Reset Password", Rows(frmMain))
    End Sub

    ''' <summary>
    ''' On the rights step, Special(Advanced) Permissions lists the schema's classes under their
    ''' schemaIDGUID and the object types that may hold them; with no right ticked, the step keeps
    ''' the wizard there and says why.
    ''' </summary>
    <Fact>
    Public Sub NoRightChosenIsRefused()
        Dim frmMain As MainForm = OpenMainWindow()
        Dim intWindows As Integer = frmMain.MdiChildren.Length
        Dim lstClasses As New List(Of String)
        Dim lstMessages As List(Of String) = WithUser(Sub() frmMain.mnuFileNewPowersearch_Click(Nothing, EventArgs.Empty),
            Sub(frm)
                If TypeOf frm Is PowerSearchForm Then
                    Dim view As Control = CType(frm, PowerSearchForm).Navigator.CurrentView
                    If TypeOf view Is EVRENO.Rightsselection Then
                        ' Special(Advanced) lists the classes under Creation/Deletion-Specific.
                        CType(view, EVRENO.Rightsselection).AdvancedRadioButton.Checked = True
                        For Each node As TreeNode In CType(view, EVRENO.Rightsselection).AdvancedTree.Nodes.Cast(Of TreeNode)().SelectMany(Function(n) n.Nodes.Cast(Of TreeNode)())
                            With CType(node.Tag, EVRENOManager60.Support.PermissonAssemblerInfo)
                                lstClasses.Add(node.Text & "|" & .GUID & "|" & .AppliesTo)
                            End With
                        Next
                        ' Next refuses; the user then cancels the wizard.
                        CType(frm, PowerSearchForm).NextButton.PerformClick()
                        CType(frm, PowerSearchForm).CancelButton.PerformClick()
                    Else
                        CType(frm, PowerSearchForm).NextButton.PerformClick()
                    End If
                End If
            End Sub)
        Assert.Contains("Create user objects|BF967ABA-0DE6-11D0-A285-00AA003049E2|OrganizationalUnit", lstClasses)
        Assert.Equal("Select atleast one permission in the selected permissions category.", lstMessages.First())
        Assert.Equal(intWindows, frmMain.MdiChildren.Length)
    End Sub

End Class
