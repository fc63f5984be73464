Imports Xunit
Imports Reporting

''' <summary>
''' Permissions and built-in security reports (001), behind the licence check, down through 003 and
''' 002 to each object's security descriptor in the AD stand-in.
''' </summary>
<Collection("DataFolder")>
Public Class SecurityReportTests
    Private Shared ReadOnly Server As String = Environment.GetEnvironmentVariable("EVR_LDAP_SERVER")

    ''' <summary>The values of the given columns of each grid row, joined by "|".</summary>
    Private Shared Function GridRows(ByVal grid As DataGridView, ParamArray columns() As String) As List(Of String)
        Dim lstRows As New List(Of String)
        For Each objRow As DataGridViewRow In grid.Rows
            lstRows.Add(String.Join("|", columns.Select(Function(c) CStr(objRow.Cells(grid.Columns.Cast(Of DataGridViewColumn).First(Function(col) col.HeaderText = c).Index).FormattedValue))))
        Next
        Return lstRows
    End Function

    ''' <summary>The user ticks the box of each of the tree's nodes with these texts, as a click raises AfterCheck.</summary>
    Private Shared Sub TickNodes(ByVal tree As TreeView, ParamArray texts() As String)
        Dim objAfterCheck As Reflection.MethodInfo = GetType(TreeView).GetMethod("OnAfterCheck", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For Each objNode As TreeNode In tree.Nodes.Cast(Of TreeNode).Where(Function(n) texts.Contains(n.Text))
            objNode.Checked = True
            objAfterCheck.Invoke(tree, {New TreeViewEventArgs(objNode, TreeViewAction.ByMouse)})
        Next
    End Sub

    ''' <summary>The user clicks a wizard's Next, which takes the focus from the account box.</summary>
    Private Shared Sub ClickNext(ByVal button As Button)
        button.Select()
        button.PerformClick()
    End Sub

    ''' <summary>
    ''' Answers the dialogs that the report wizards open, as the user does: in the
    ''' connection manager the test domain's controller is added (current user) and connected, in the
    ''' container picker the container is chosen, each message gets OK. Each dialog is answered once,
    ''' its button clicked after the tick, so that a dialog it opens is answered too.
    ''' Returns the running timer, to be disposed when the wizard is done.
    ''' </summary>
    Private Shared Function AnswerWizardDialogs(ByVal strContainer As String) As Timer
        Dim objTimer As New Timer With {.Interval = 100}
        Dim setAnswered As New HashSet(Of String)
        AddHandler objTimer.Tick,
            Sub()
                For Each objOpen As Form In Application.OpenForms.Cast(Of Form).ToList()
                    If Not objOpen.Visible Then Continue For
                    Dim strKey As String = objOpen.GetHashCode().ToString()
                    Dim objConnections As frmConnectionManager = TryCast(objOpen, frmConnectionManager)
                    Dim objServer As DomainSelectionForm = TryCast(objOpen, DomainSelectionForm)
                    Dim objList As ListBox = objOpen.Controls.OfType(Of ListBox).FirstOrDefault()
                    If objConnections IsNot Nothing AndAlso objConnections.dgvConnectionManager.Rows.Count = 0 Then
                        If setAnswered.Add(strKey & "add") Then objOpen.BeginInvoke(New Action(AddressOf objConnections.cmdADDServer.PerformClick))
                    ElseIf objConnections IsNot Nothing Then
                        If setAnswered.Add(strKey) Then
                            objConnections.dgvConnectionManager.Rows(0).Selected = True
                            objOpen.BeginInvoke(New Action(AddressOf objConnections.cmdConnect.PerformClick))
                        End If
                    ElseIf objServer IsNot Nothing Then
                        If setAnswered.Add(strKey) Then
                            objServer.optBindOption1.Checked = True
                            objServer.txtSpecifiedDCName.Text = Server
                            objServer.chkConnectAs.Checked = True
                            objOpen.BeginInvoke(New Action(AddressOf objServer.cmdOK.PerformClick))
                        End If
                    ElseIf objList IsNot Nothing AndAlso objList.Items.Contains(strContainer) Then
                        If setAnswered.Add(strKey) Then
                            objList.SelectedItem = strContainer
                            objOpen.AcceptButton.PerformClick()
                        End If
                    ElseIf objOpen.GetType().Name = "MessageBoxForm" Then
                        objOpen.Close()
                    End If
                Next
            End Sub
        objTimer.Start()
        Return objTimer
    End Function

    ''' <summary>
    ''' File › New › Permissions report: the wizard (the given category; OUs, users and groups; the
    ''' Sales OU as container; accounts of CORP) saves the report on Finish, and the report window,
    ''' opened as mnuFileNewPermissionsReport_Click opens it, lists the ACEs of the seed's
    ''' descriptors there: object, trustee, type, rights, inheritance and what they apply to.
    ''' </summary>
    Private Shared Function SalesPermissionsReportRows(ByVal strCategory As String, ParamArray objectTypes() As String) As List(Of String)
        MoreReportJobsTests.StartBehindLicenceCheck()
        Dim strReport As String = "Sales permissions " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim intType As Short
        Using objTimer As Timer = AnswerWizardDialogs("OU=Sales,DC=corp,DC=test"), objWizard As New PermissionsReportWizard
            objWizard.WizardMode = EVRENOManager60.Support.Common.WizardEditModeEnum.ModeCreate
            objWizard.Show()
            Application.DoEvents()
            objWizard.tvwReportCategory.SelectedNode = objWizard.tvwReportCategory.Nodes.Cast(Of TreeNode).First(Function(n) n.Text = strCategory)
            ReportFunctions.GetPermissionsReportTypeFromCategoryId(objWizard.tvwReportCategory.SelectedNode.Name, intType)
            ClickNext(objWizard.cmdNext)
            TickNodes(objWizard.tvwADObjects, If(objectTypes.Length = 0, {"Organizational Units", "Users", "Groups"}, objectTypes))
            ClickNext(objWizard.cmdNext)
            objWizard.optScanOption1.Checked = True
            objWizard.cmdConnecttoServer.PerformClick()
            objWizard.cmdBrowseContainer.PerformClick()
            ClickNext(objWizard.cmdNext)
            objWizard.cboOperator.Text = "starts with"
            objWizard.txtAccountName.Text = "CORP\"
            objWizard.cmdAddAccount.PerformClick()
            For intStep As Integer = 4 To 6
                ClickNext(objWizard.cmdNext)
            Next
            objWizard.txtPermissionsReportName.Text = strReport
            objWizard.txtPermissionsReportDesc.Text = "Who may do what in Sales"
            ClickNext(objWizard.cmdNext)
        End Using
        ' The report window takes the connection, domain and controller chosen in the wizard.
        Dim strConnectionID As String = ReportConstants.gobjConnectionMGR.GetLastConnectionID()
        Dim strDomain As String = String.Empty, strHost As String = String.Empty, intScanOption As Short
        Assert.True(ReportFunctions.GetPermissionsReportDomainScanOption(EVRENOManager60.Support.Common.CurrentPath("EVRENOPermissionsRpt.src"), strReport, strDomain, strHost, intScanOption))

        Using objForm As New PermissionsReportForm
            objForm.CurrentConnectionObjectID = strConnectionID
            objForm.CurrentDomainName = strDomain
            objForm.CurrentReportName = strReport
            objForm.CurrentHostName = strHost
            objForm.PermissionsReportType = CType(intType, ReportConstants.PermissionsReportType2)
            objForm.Show()
            objForm.CollectData(False)
            Return GridRows(objForm.grdReportData, "Object Name", "Name", "Type", "Permissions", "Inherited", "Apply To")
        End Using
    End Function

    <Fact>
    Public Sub PermissionsReportOfAnOUListsItsUsersAndGroupsACEs()
        Dim lstRows As List(Of String) = SalesPermissionsReportRows("Security Permissions")
        Assert.Contains("Alice Archer|CORP\bob|Allow|Full Control|Yes|User objects", lstRows)
        Assert.Contains("Alice Archer|CORP\bob|Allow|Reset Password|Yes|User objects", lstRows)
        Assert.Contains("Sales Team|CORP\alice|Allow|Full Control|No|This object only", lstRows)
    End Sub

    ''' <summary>The same wizard in the category Auditing Permissions lists the audit entries of the seed's SACLs.</summary>
    <Fact>
    Public Sub AuditingReportOfAnOUListsItsUsersAndGroupsAuditEntries()
        Dim lstRows As List(Of String) = SalesPermissionsReportRows("Auditing Permissions")
        Assert.Contains("Alice Archer|CORP\bob|Fail|Reset Password|Yes|User objects", lstRows)
        Assert.Contains("Sales|CORP\Domain Users|Success|Write All Properties|Yes|This object and all child objects", lstRows)
        Assert.Contains("Alice Archer|CORP\Domain Users|Success|Write All Properties|Yes|This object and all child objects", lstRows)
        Assert.DoesNotContain(lstRows, Function(r) r.Contains("|Allow|"))
    End Sub

    ''' <summary>Ticking contacts instead, the Sales OU's contact lists the audit entry that it inherits from the domain, as a success audit.</summary>
    <Fact>
    Public Sub AuditingReportOfAnOUListsItsContactsInheritedAuditEntries()
        Dim lstRows As List(Of String) = SalesPermissionsReportRows("Auditing Permissions", "Contacts")
        Assert.Contains("Victor Vendor|CORP\Domain Users|Success|Write|Yes|This object and all child objects", lstRows)
    End Sub

    ''' <summary>
    ''' Built-in security reports: the report dialog, as OpenBuiltinSecurityReport opens it for the given
    ''' report (users and groups, the domain controller of the last connection, the whole domain), and the
    ''' rows of the report window: object, trustee and rights.
    ''' </summary>
    Private Shared Function BuiltinSecurityReportRows(ByVal strReportKey As String) As List(Of String)
        MoreReportJobsTests.StartBehindLicenceCheck()
        Dim strDomainName As String = Nothing, strHostName As String = Nothing, strConnectionID As String = Nothing
        ReportFunctions.AddNewConnectionFromConnectionID(ReportConstants.gobjConnectionMGR.GetLastConnectionID(), strDomainName, strHostName, strConnectionID)
        Dim objSelection As New EVRENOManager60.BuiltinSecurityReportSelInfo()
        objSelection.ConnectionObjectID = strConnectionID
        objSelection.TargetServerName = strHostName
        Using objTimer As Timer = AnswerWizardDialogs(Nothing), dlgSel As New EVRENO.frmViewBuiltinReport
            dlgSel.ReportSelectionInfoObject = objSelection
            dlgSel.ActionPaneNodeKey = strReportKey
            dlgSel.Show()
            Application.DoEvents()
            ClickNext(dlgSel._cmdNext)
            TickNodes(dlgSel.tvwADObjects, "Users", "Groups")
            ClickNext(dlgSel._cmdNext)
            dlgSel.cmdConnecttoServer.PerformClick()
            For intStep As Integer = 3 To 6
                If dlgSel.Visible Then ClickNext(dlgSel._cmdNext)
            Next
        End Using
        Assert.False(objSelection.IsDialogCanceled)

        Dim objDomainSelection As DomainSelectionInfo = CType(CObj(objSelection.DomainSelectionInfoObject), DomainSelectionInfo)
        Using objForm As New BuiltinReportForm
            objForm.CurrentConnectionObjectID = objDomainSelection.ConnectionObjectID
            objForm.BuiltinReportType = ReportConstants.BuiltinReportType.BuiltinReportTypeSecurity
            objForm.BuiltinSecurityReportItemObject = objSelection
            objForm.CurrentDomainName = objDomainSelection.DomainName
            objForm.CurrentReportName = objSelection.ReportName
            objForm.CurrentHostName = objSelection.TargetServerName
            objForm.Show()
            objForm.Refresh()
            objForm.CollectData(True)
            Return GridRows(objForm.grdReportData, "Object Name", "Name", "Permissions")
        End Using
    End Function

    ''' <summary>"List of Users/Groups having Full control ..." lists the accounts that hold it, among them the seed's explicit grants.</summary>
    <Fact>
    Public Sub BuiltinSecurityReportOfFullControlListsTheAccountsHoldingIt()
        Dim lstRows As List(Of String) = BuiltinSecurityReportRows("BRSecurityReport1")
        Assert.Contains("Sales Team|CORP\alice|Full Control", lstRows)
        Assert.Contains("Alice Archer|CORP\bob|Full Control", lstRows)
        Assert.All(lstRows, Sub(r) Assert.EndsWith("|Full Control", r))
    End Sub

    ''' <summary>"List of Users/Groups having Deny type permissions ..." lists the seed's deny entry with its trustee.</summary>
    <Fact>
    Public Sub BuiltinSecurityReportOfDenyListsTheDeniedAccount()
        Assert.Contains("Carol Chen|CORP\Domain Users|Reset Password", BuiltinSecurityReportRows("BRSecurityReport2"))
    End Sub

    ''' <summary>
    ''' The parameters dialog of a built-in security report in Power Export (ReportCriteriaForm), confirmed
    ''' with a selected container: the container goes to the security report's selection.
    ''' </summary>
    <Fact>
    Public Sub BuiltinSecurityReportKeepsItsSelectedContainer()
        Dim objSelection As New EVRENOManager60.BuiltinSecurityReportSelInfo()
        Dim colContainers As New Collection
        colContainers.Add(New EVRENOManager60.Support.ContainerInfo With {.DistinguishedName = "OU=Sales,DC=corp,DC=test", .DomainName = "corp.test", .IncludeSubContainers = True})
        Using objForm As New ReportCriteriaForm
            objForm.BuiltinSecurityReportItemObject = objSelection
            Assert.True(objForm.SaveBRSecurityReportContainerList(colContainers))
        End Using
        Assert.Equal(New Object() {"OU=Sales,DC=corp,DC=test"}, CType(objSelection.ContainerDN, Object()))
        Assert.Equal(New Object() {1}, CType(objSelection.IncludeSubContainers, Object()))
    End Sub

End Class
