Imports Xunit
Imports Reporting

''' <summary>
''' The reports that reach the domains of the forest and their domain controllers by their DNS
''' names: forest reports (001's forest wizard and window, 002's ForestReport over the Global
''' Catalog) and the users' Additional Account Info, which asks each domain controller.
''' </summary>
<Collection("DataFolder")>
Public Class ForestReportTests
    Private Shared ReadOnly Server As String = Environment.GetEnvironmentVariable("EVR_LDAP_SERVER")

    ''' <summary>The values of one grid column, as the user sees them.</summary>
    Private Shared Function GridColumn(ByVal grid As DataGridView, ByVal header As String) As List(Of String)
        Dim intIndex As Integer = grid.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.HeaderText = header).Index
        Return grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(intIndex).FormattedValue)).ToList()
    End Function

    ''' <summary>
    ''' The steps of mnuFileNewForestReport_Click: the forest wizard on the last connection, the
    ''' report picked in its tree, Next, Finish with the connection's domain controller as the
    ''' Global Catalog; then the forest report window collected with the selection.
    ''' </summary>
    Private Shared Function ShowForestReport(ByVal strReportID As String) As ForestReportForm
        MoreReportJobsTests.StartBehindLicenceCheck()
        Dim strDomainName As String = Nothing, strHostName As String = Nothing, strConnectionID As String = Nothing
        ReportFunctions.AddNewConnectionFromConnectionID(ReportConstants.gobjConnectionMGR.GetLastConnectionID(), strDomainName, strHostName, strConnectionID)
        Dim objSelection As New ReportSelectionInfo With {.ConnectionObjectID = strConnectionID, .TargetServerName = strHostName}
        Using objWizard As New ForestReportsWizard
            objWizard.ReportSelectionInfoObject = objSelection
            objWizard.Show()
            objWizard.tvwReports.SelectedNode = objWizard.tvwReports.Nodes.Find(strReportID, True)(0)
            objWizard.cmdNext.PerformClick()
            objWizard.cmdNext.PerformClick()
        End Using
        Assert.False(objSelection.IsDialogCanceled)

        Dim objForm As New ForestReportForm
        objForm.CurrentConnectionObjectID = strConnectionID
        objForm.CurrentDomainName = strDomainName
        objForm.CurrentReportName = objSelection.CustomReportName
        objForm.CurrentReportID = objSelection.ReportID
        objForm.CurrentHostName = objSelection.TargetServerName
        objForm.CurrentADObjectDisplayName = objSelection.ADObjectDisplayName
        objForm.CurrentADObjectClassName = objSelection.ADObjectClassName
        objForm.Show()
        objForm.Refresh()
        objForm.CollectData(False)
        Return objForm
    End Function

    ''' <summary>Forest reports, Users › General: the users of the forest's one domain.</summary>
    <Fact>
    Public Sub ForestReportOfUsersListsTheUsersOfTheDomain()
        Using objForm As ForestReportForm = ShowForestReport("UserReport1")
            Dim lstNames As List(Of String) = GridColumn(objForm.grdReportData, "Object Name")
            Assert.Contains("Alice Archer", lstNames)
            Assert.Contains("Carol Chen", lstNames)
            Assert.Equal(5, lstNames.Count)
        End Using
    End Sub

    ''' <summary>Forest reports, Groups › General: the groups of the forest's one domain.</summary>
    <Fact>
    Public Sub ForestReportOfGroupsListsTheGroupsOfTheDomain()
        Using objForm As ForestReportForm = ShowForestReport("GroupReport1")
            Dim lstNames As List(Of String) = GridColumn(objForm.grdReportData, "Object Name")
            Assert.Contains("Sales Team", lstNames)
            Assert.Equal(8, lstNames.Count)
        End Using
    End Sub

    ''' <summary>
    ''' Object Reports, Users › Additional Account Info: each user, with the last logon that the
    ''' domain controllers keep and the date its password was last set.
    ''' </summary>
    <Fact>
    Public Sub AdditionalAccountInfoListsEachUserWithLogonAndPasswordDates()
        Dim strConnectionID As String = MoreReportJobsTests.StartBehindLicenceCheck()
        Using objForm As New ADReportsForm
            objForm.CurrentDomainName = "corp.test"
            objForm.CurrentHostName = Server
            objForm.CurrentConnectionObjectID = strConnectionID
            objForm.ActionPaneNodeKey = "users|corp.test"
            objForm.Show()
            ' The main window stands open behind its report window.
            objForm.MdiParent.Show()
            ' The users who never logged on have no lastLogon: the window lists that as an error,
            ' which the user closes.
            Using objClose As Timer = ReportJobsTests.AnswerPrompts("C&lose")
                objForm.tabReportTabs1.SelectedTab = objForm.tabReportTabs1.TabPages("UserReport11")
            End Using

            Dim lstNames As List(Of String) = GridColumn(objForm.grdReportData, "Object Name")
            Assert.Equal(5, lstNames.Count)
            Assert.NotEqual("", GridColumn(objForm.grdReportData, "Last Logon")(lstNames.IndexOf("Alice Archer")))
            Assert.DoesNotContain("", GridColumn(objForm.grdReportData, "Password last set date"))
        End Using
    End Sub

End Class
