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

    <Fact>
    Public Sub CustomReportOfUserNamesAndMailListsTheUsers()
        Dim strConnectionID As String = StartBehindLicenceCheck()
        ' The report as the custom reports wizard saves it on Finish: two fields of the users'
        ' General report.
        Using objWizard As New CustomReportWizard
            Dim lvwSelected As New ListView
            Dim colFields As New Collection
            For Each strField As String In New String() {"Object Name", "E-mail"}
                lvwSelected.Items.Add(strField)
                colFields.Add(New ObjectSelectionInfo With {.FieldName = strField, .ADObjectName = "User", .TabName = "General", .TableName = "tblUserGeneral", .TabID = "UserReport1"}, LCase(strField))
            Next
            Assert.True(objWizard.SaveCustomReport("Users and mail", "", "User", "9.0.00", EVRENOManager60.Support.Common.CurrentPath("EVRENOCustom.src")))
            Assert.True(objWizard.SaveCustomReportDetails("Users and mail", "User", lvwSelected, colFields))
        End Using
        ' As mnuFileNewCustomReport_Click opens the report chosen in the custom reports wizard.
        Using objForm As New CustomReportForm
            objForm.CurrentConnectionObjectID = strConnectionID
            objForm.CurrentDomainName = "corp.test"
            objForm.CurrentReportName = "Users and mail"
            objForm.CurrentHostName = Server
            objForm.CurrentADObjectDisplayName = "Users"
            objForm.CurrentADObjectClassName = "User"
            objForm.Show()
            objForm.Refresh()
            objForm.CollectData(False)

            Assert.Equal(New String() {"Object Name", "E-mail"}, objForm.grdReportData.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.HeaderText).ToArray())
            Dim lstCells As List(Of String) = GridText(objForm.grdReportData)
            Assert.Equal(10, lstCells.Count)
            Assert.Contains("alice@corp.test", lstCells)
        End Using
    End Sub

    <Fact>
    Public Sub CustomLdapQueryListsTheUsersOfItsScope()
        Dim strConnectionID As String = StartBehindLicenceCheck()
        ' The query as the custom query wizard saves it on Finish: the users of the Sales OU.
        Dim lvwSelected As New ListView
        Dim colFields As New Collection
        For Each strField As String In New String() {"Object Name", "E-mail"}
            lvwSelected.Items.Add(strField)
            colFields.Add(New ObjectSelectionInfo With {.FieldName = strField, .ADObjectName = "User", .TabName = "General", .TableName = "tblUserGeneral", .TabID = "UserReport1"}, LCase(strField))
        Next
        Assert.True(StartupHelpers.SaveCustomQuery("Sales users", "", "User", "9.0.00", EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src")))
        Assert.True(StartupHelpers.SaveCustomQueryDetails("Sales users", "(&(objectCategory=person)(objectClass=user))", "OU=Sales,DC=corp,DC=test", "False", "corp.test", Server, "", "", "User", "Users", lvwSelected, colFields))
        ' As NewQuickReport opens the window of custom queries for the domain chosen.
        Using objForm As New EVRENO.frmQuickReports
            objForm.CurrentConnectionObjectID = strConnectionID
            objForm.CurrentDomainName = "corp.test"
            objForm.CurrentHostName = Server
            objForm.ShowCustomQueriesOnly = True
            objForm.MdiParent.Show()
            objForm.Show()
            ' The user picks the query in the window's tree.
            objForm.tvwEnterprise.SelectedNode = objForm.tvwEnterprise.Nodes.Find("QCustom-Sales users", True)(0)

            Dim lstCells As List(Of String) = GridText(objForm.grdReportData)
            Assert.Contains("alice@corp.test", lstCells)
            Assert.DoesNotContain("carol@corp.test", lstCells)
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
