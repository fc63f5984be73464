Imports Xunit
Imports Reporting

''' <summary>
''' Custom reports and custom LDAP queries (001), each saved as its wizard saves it and run
''' through its report window as the main window's handler opens it after the licence check,
''' down through 003 and 002, against the AD and Jet stand-ins.
''' </summary>
<Collection("DataFolder")>
Public Class MoreReportJobsTests
    Private Shared ReadOnly Server As String = Environment.GetEnvironmentVariable("EVR_LDAP_SERVER")

    ''' <summary>
    ''' The program as its start-up leaves it once the licence check has passed: the data folder
    ''' with its databases (MyApplication_Startup), the licence state that CheckEval sets for a
    ''' licensed copy, and the start-up tips turned off as the user can store it. Then a
    ''' connection of the current user to the test domain, as the domain selection dialog adds
    ''' it. Report windows take the main window as their MDI parent; it stands open.
    ''' </summary>
    Friend Shared Function StartBehindLicenceCheck() As String
        IO.Directory.CreateDirectory(EVRENOManager60.Support.Common.CurrentPath(""))
        StartupHelpers.CheckMDACComponents()
        StartupHelpers.InitializeADEnv()
        ReportConstants.gFennodexEvalType = ReportConstants.FennodexEvalType.FennodexEvalTypeCorporate
        ReportConstants.gblnEvalExpired = False
        ReportConstants.gstrLicenseType = "Corporate"
        StartupHelpers.gLicenseTypeValue = EVRENOManager60.Support.Common.LicenseTypeEnum.LicenseTypeAdvanced
        ReportFunctions.InitializeAppStartUpTable(ReportConstants.gdtStartUpTable)
        ReportFunctions.WriteApplicationStartUpSettingsValueToTable("ShowTips", False, ReportConstants.gdtStartUpTable)
        Return StartupHelpers.AddUserContextInfoOfDomainToConnMGR(ReportConstants.gobjConnectionMGR, "corp.test", Server, "", "", ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser, DomainSelectionInfo.DcNameInputOption.DCNameInputOptionSpecifiedDC)
    End Function

    ''' <summary>
    ''' Object Name and E-mail of the users' General report, as the custom report and query wizards
    ''' hand their chosen fields over on Finish: added to the list view, and returned keyed by name.
    ''' </summary>
    Friend Shared Function NameAndMailFields(ByVal lvwSelected As ListView) As Collection
        Dim colFields As New Collection
        For Each strField As String In New String() {"Object Name", "E-mail"}
            lvwSelected.Items.Add(strField)
            colFields.Add(New ObjectSelectionInfo With {.FieldName = strField, .ADObjectName = "User", .TabName = "General", .TableName = "tblUserGeneral", .TabID = "UserReport1"}, LCase(strField))
        Next
        Return colFields
    End Function

    ''' <summary>A saved custom report of users, shown and collected as mnuFileNewCustomReport_Click opens it.</summary>
    Private Shared Function ShowCustomReportOfUsers(ByVal strConnectionID As String, ByVal strReportName As String) As CustomReportForm
        Dim objForm As New CustomReportForm
        objForm.CurrentConnectionObjectID = strConnectionID
        objForm.CurrentDomainName = "corp.test"
        objForm.CurrentReportName = strReportName
        objForm.CurrentHostName = Server
        objForm.CurrentADObjectDisplayName = "Users"
        objForm.CurrentADObjectClassName = "User"
        objForm.Show()
        objForm.Refresh()
        objForm.CollectData(False)
        Return objForm
    End Function

    ''' <summary>Every cell of the grid, as the user sees it.</summary>
    Friend Shared Function GridText(ByVal grid As DataGridView) As List(Of String)
        Dim lstCells As New List(Of String)
        For Each objRow As DataGridViewRow In grid.Rows
            For Each objCell As DataGridViewCell In objRow.Cells
                lstCells.Add(CStr(objCell.FormattedValue))
            Next
        Next
        Return lstCells
    End Function

    ''' <summary>The text of a message box (Mono's MessageBoxForm), as the user reads it.</summary>
    Friend Shared Function MessageText(ByVal frm As Form) As String
        Return CStr(frm.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm))
    End Function

    <Fact>
    Public Sub CustomReportOfUserNamesAndMailListsTheUsers()
        Dim strConnectionID As String = StartBehindLicenceCheck()
        ' The report as the custom reports wizard saves it on Finish: two fields of the users'
        ' General report.
        Using objWizard As New CustomReportWizard
            Dim lvwSelected As New ListView
            Dim colFields As Collection = NameAndMailFields(lvwSelected)
            Assert.True(objWizard.SaveCustomReport("Users and mail", "", "User", "9.0.00", EVRENOManager60.Support.Common.CurrentPath("EVRENOCustom.src")))
            Assert.True(objWizard.SaveCustomReportDetails("Users and mail", "User", lvwSelected, colFields))
        End Using
        ' As mnuFileNewCustomReport_Click opens the report chosen in the custom reports wizard.
        Using objForm As CustomReportForm = ShowCustomReportOfUsers(strConnectionID, "Users and mail")
            Assert.Equal(New String() {"Object Name", "E-mail"}, objForm.grdReportData.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.HeaderText).ToArray())
            Dim lstCells As List(Of String) = GridText(objForm.grdReportData)
            Assert.Equal(10, lstCells.Count)
            Assert.Contains("alice@corp.test", lstCells)
        End Using
    End Sub

    ''' <summary>
    ''' Custom Reports › New, as the custom reports window's New opens the wizard: object Users,
    ''' four fields, a criterion made with Edit Criteria (Department = Engineering) and a name,
    ''' after a Finish without a name has been refused. The report is listed when the window opens
    ''' again, and runs with just the matching users and those columns.
    ''' </summary>
    <Fact>
    Public Sub CustomReportsWizardSavesAReportWithACriterionThatRunsAndReopens()
        Dim strConnectionID As String = StartBehindLicenceCheck()
        ReportFunctions.Zap("[tblCustomReportMain]", EVRENOManager60.Support.Common.CurrentPath("EVRENOCustom.src"), "[Custom Report Name] = 'Engineers'")
        Dim strFields() As String = {"Object Name", "E-mail", "Department", "Title"}
        Dim lstMessages As New List(Of String)
        Dim intStep As Integer = 0
        ' The user, one action a tick on the window in front; a click that opens a dialog is
        ' posted, so that the next ticks answer the dialog.
        Using objUser As New Timer With {.Interval = 200}
            AddHandler objUser.Tick,
                Sub()
                    Dim frmTop As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Visible)
                    If frmTop Is Nothing Then Return
                    If frmTop.GetType().Name = "MessageBoxForm" Then
                        lstMessages.Add(MessageText(frmTop))
                        frmTop.Controls.OfType(Of Button).First().PerformClick()
                    ElseIf frmTop.Name = "frmReportCriteria" AndAlso intStep = 3 Then
                        Dim cboField As ComboBox = frmTop.Controls.Find("cboField", True)(0)
                        cboField.SelectedIndex = cboField.FindStringExact("[Department]")
                        Dim cboOperator As ComboBox = frmTop.Controls.Find("cboOperator", True)(0)
                        cboOperator.SelectedIndex = cboOperator.FindStringExact("=")
                        frmTop.Controls.Find("txtValue", True)(0).Text = "Engineering"
                        CType(frmTop.Controls.Find("cmdAdd", True)(0), Button).PerformClick()
                        intStep = 4
                        frmTop.BeginInvoke(New MethodInvoker(AddressOf CType(frmTop.Controls.Find("cmdOK", True)(0), Button).PerformClick))
                    ElseIf TypeOf frmTop Is CustomReportWizard Then
                        Dim wizNew As CustomReportWizard = frmTop
                        Select Case intStep
                            Case 0
                                wizNew.tvwADObjects.SelectedNode = wizNew.tvwADObjects.Nodes("user")
                            Case 1
                                For Each strField As String In strFields
                                    wizNew.tvwAvailableFields.SelectedNode = wizNew.tvwAvailableFields.Nodes.Find(LCase(strField), True)(0)
                                    wizNew.cmdAddField.PerformClick()
                                Next
                            Case 2
                                intStep = 3
                                wizNew.BeginInvoke(New MethodInvoker(AddressOf wizNew.cmdEditReportCriteria.PerformClick))
                                Return
                            Case 4
                            Case 5
                                wizNew.txtCustomReportDesc.Text = "Users of Engineering"
                            Case 6
                                wizNew.txtCustomReportName.Text = "Engineers"
                            Case Else
                                ' The wizard stays open after its last step only when the save failed.
                                wizNew.Close()
                                Return
                        End Select
                        intStep += 1
                        wizNew.BeginInvoke(New MethodInvoker(AddressOf wizNew.cmdNext.PerformClick))
                    End If
                End Sub
            objUser.Start()
            Using frmReports As New CustomReportsWizardForm
                frmReports.ReportSelectionInfoObject = New ReportSelectionInfo
                frmReports.Show()
                frmReports.cmdNewCustomReport.PerformClick()
                ' The new report is chosen in the reloaded list.
                Assert.Equal("user\engineers", frmReports.lvwCustomReports.SelectedItems(0).Name)
            End Using
        End Using
        Assert.Equal(New String() {"Specify a name for the report.", "Custom report created successfully."}, lstMessages.ToArray())
        ' The custom reports window, opened again, lists it.
        Using frmReports As New CustomReportsWizardForm
            frmReports.ReportSelectionInfoObject = New ReportSelectionInfo
            WindowJobsTests.ShowActivated(frmReports)
            Assert.True(frmReports.lvwCustomReports.Items.ContainsKey("user\engineers"))
        End Using
        ' As NewCustomReportWizard opens the report chosen in the custom reports window; the window
        ' stays open in the main window.
        Dim objForm As CustomReportForm = ShowCustomReportOfUsers(strConnectionID, "Engineers")
        Assert.Equal(strFields, objForm.grdReportData.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.HeaderText).ToArray())
        Assert.Equal(New String() {"Bob Baker", "Carol Chen"}, objForm.grdReportData.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).FormattedValue)).OrderBy(Function(s) s).ToArray())
    End Sub

    ''' <summary>
    ''' Saves a custom query of users (Object Name and E-mail) as the custom query wizard saves it on
    ''' Finish, and gives the cells of its rows as the window of custom queries lists them, opened as
    ''' NewQuickReport opens it for the domain chosen, with the query picked in the window's tree.
    ''' </summary>
    Private Shared Function CustomQueryCells(ByVal strConnectionID As String, ByVal strName As String, ByVal strLdapQuery As String, ByVal strScope As String) As List(Of String)
        Dim lvwSelected As New ListView
        Dim colFields As Collection = NameAndMailFields(lvwSelected)
        Assert.True(StartupHelpers.SaveCustomQuery(strName, "", "User", "9.0.00", EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src")))
        Assert.True(StartupHelpers.SaveCustomQueryDetails(strName, strLdapQuery, strScope, "False", "corp.test", Server, "", "", "User", "Users", lvwSelected, colFields))
        Using objForm As New EVRENO.frmQuickReports
            objForm.CurrentConnectionObjectID = strConnectionID
            objForm.CurrentDomainName = "corp.test"
            objForm.CurrentHostName = Server
            objForm.ShowCustomQueriesOnly = True
            objForm.MdiParent.Show()
            objForm.Show()
            objForm.tvwEnterprise.SelectedNode = objForm.tvwEnterprise.Nodes.Find("QCustom-" & strName, True)(0)
            Return GridText(objForm.grdReportData)
        End Using
    End Function

    <Fact>
    Public Sub CustomLdapQueryListsTheUsersOfItsScope()
        ' The users of the Sales OU.
        Dim lstCells As List(Of String) = CustomQueryCells(StartBehindLicenceCheck(), "Sales users", "(&(objectCategory=person)(objectClass=user))", "OU=Sales,DC=corp,DC=test")
        Assert.Contains("alice@corp.test", lstCells)
        Assert.DoesNotContain("carol@corp.test", lstCells)
    End Sub

    ''' <summary>
    ''' The Report Criteria step of the query wizard: strObjects chosen, Edit Criteria opens the
    ''' criteria editor, the user makes the one condition strField = strValue there and clicks OK,
    ''' and the step is saved into objSettings.
    ''' </summary>
    Private Shared Sub SaveOneCriterion(objSettings As ReportSettings2, strObjects As String, strField As String, strValue As String)
        Using frmWizard As New Form, objView As New ReportCriteriaView("ReportCriteria", objSettings)
            frmWizard.Controls.Add(objView)
            frmWizard.Show()
            objView.Activate()
            objView.AvailableObjectsCombo.SelectedItem = strObjects
            ' The user makes the condition in the criteria editor and clicks OK.
            Using objUser As New Timer With {.Interval = 200}
                AddHandler objUser.Tick,
                    Sub()
                        Dim frmTop As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Visible)
                        If frmTop Is Nothing OrElse frmTop.Name <> "frmReportCriteria" Then Return
                        objUser.Stop()
                        Dim cboField As ComboBox = frmTop.Controls.Find("cboField", True)(0)
                        cboField.SelectedIndex = cboField.FindStringExact(strField)
                        Dim cboOperator As ComboBox = frmTop.Controls.Find("cboOperator", True)(0)
                        cboOperator.SelectedIndex = cboOperator.FindStringExact("=")
                        frmTop.Controls.Find("txtValue", True)(0).Text = strValue
                        CType(frmTop.Controls.Find("cmdAdd", True)(0), Button).PerformClick()
                        CType(frmTop.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                    End Sub
                objUser.Start()
                objView.EditCriteriaButton.PerformClick()
            End Using
            Assert.Equal(1, objView.ConditionsListBox.Items.Count)
            objView.Save()
        End Using
    End Sub

    ''' <summary>
    ''' Custom LDAP queries, the Report Criteria step of the query wizard: Users chosen, Edit
    ''' Criteria opens the criteria editor, and the condition made there (Department =
    ''' Engineering) goes into the query's LDAP filter, which the query saves and then lists just
    ''' the matching users with.
    ''' </summary>
    <Fact>
    Public Sub CustomLdapQueryCriteriaFromEditCriteriaNarrowItsRows()
        Dim strConnectionID As String = StartBehindLicenceCheck()
        Dim objSettings As New ReportSettings2 With {.CustomQueryName = "Engineering users"}
        SaveOneCriterion(objSettings, "Users", "[Department]", "Engineering")
        ' The query with the domain as its scope.
        Dim lstCells As List(Of String) = CustomQueryCells(strConnectionID, "Engineering users", objSettings.LDAPQuery, "DC=corp,DC=test")
        Assert.Contains("carol@corp.test", lstCells)
        Assert.Contains("bob@corp.test", lstCells)
        Assert.DoesNotContain("alice@corp.test", lstCells)
    End Sub

    ''' <summary>
    ''' The Report Criteria step with Groups chosen and the condition Group Type = Distribution
    ''' made in the criteria editor: the query's LDAP filter finds the distribution group
    ''' (Engineers) and none of the security groups.
    ''' </summary>
    <Fact>
    Public Sub CustomLdapQueryCriteriaOfDistributionGroupTypeFindOnlyDistributionGroups()
        StartBehindLicenceCheck()
        Dim objSettings As New ReportSettings2 With {.CustomQueryName = "Distribution groups"}
        SaveOneCriterion(objSettings, "Groups", "[Group Type]", "Distribution")
        Using objSearcher As New DirectoryServices.DirectorySearcher(New DirectoryServices.DirectoryEntry("LDAP://" & Server & "/DC=corp,DC=test"), objSettings.LDAPQuery)
            Dim lstNames As List(Of String) = objSearcher.FindAll().Cast(Of DirectoryServices.SearchResult)().Select(Function(r) CStr(r.Properties("name")(0))).ToList()
            Assert.Contains("Engineers", lstNames)
            Assert.DoesNotContain("Sales Team", lstNames)
        End Using
    End Sub

    ''' <summary>
    ''' The Quick Reports window, as OpenQuickReports opens it for the domain chosen in the
    ''' connection dialog.
    ''' </summary>
    Private Shared Function OpenQuickReports() As EVRENO.frmQuickReports
        Dim strConnectionID As String = StartBehindLicenceCheck()
        Dim objForm As New EVRENO.frmQuickReports
        objForm.CurrentConnectionObjectID = strConnectionID
        objForm.CurrentDomainName = "corp.test"
        objForm.CurrentHostName = Server
        objForm.PasswordValue = ""
        objForm.UserNameValue = ""
        objForm.MdiParent.Show()
        objForm.Show()
        Return objForm
    End Function

    ''' <summary>
    ''' The Quick Reports window lists the reports of every object class for the user to pick from;
    ''' the computers' list, asked for with the connection's host and credentials, does not end it.
    ''' </summary>
    <Fact>
    Public Sub QuickReportTreeListsTheReportsOfEveryObjectClass()
        Using objForm As EVRENO.frmQuickReports = OpenQuickReports()
            Dim lstCategories As New List(Of String)
            For Each objNode As TreeNode In objForm.tvwEnterprise.Nodes(0).Nodes
                lstCategories.Add(objNode.Text & ":" & objNode.Nodes.Count)
            Next
            Assert.Equal(New String() {"Users:23", "Computer Accounts:17", "Groups:15", "Contacts:6", "Security:1"}, lstCategories.ToArray())
        End Using
    End Sub

    ''' <summary>
    ''' A quick report, picked in the window's tree as the user picks it, lists the enabled users of the
    ''' domain; the quick filter on one of its fields, typed by the field's type, narrows it to one.
    ''' </summary>
    <Fact>
    Public Sub QuickReportOfActiveUsersListsTheEnabledUsersAndFiltersThem()
        Using objForm As EVRENO.frmQuickReports = OpenQuickReports()
            objForm.tvwEnterprise.SelectedNode = objForm.tvwEnterprise.Nodes.Find("QUReport002", True)(0)

            Dim lstCells As List(Of String) = GridText(objForm.grdReportData)
            Assert.Equal(3, objForm.grdReportData.RowCount)
            Assert.Contains("Alice Archer", lstCells)
            Assert.DoesNotContain("Carol Chen", lstCells)
            Assert.Equal("Status: Success", objForm.lblReportStatus.Text)

            ' Object Name = Alice Archer, in the quick filter bar.
            objForm.cboField.SelectedIndex = objForm.cboField.FindStringExact("[Object Name]")
            objForm.txtValue.Text = "Alice Archer"
            objForm.cmdApplyQuickFilter.PerformClick()
            Assert.Equal(1, objForm.grdReportData.RowCount)
            Assert.Equal("Alice Archer", objForm.grdReportData.Rows(0).Cells(0).FormattedValue)
        End Using
    End Sub
End Class
