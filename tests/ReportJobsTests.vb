Imports Xunit
Imports Reporting

''' <summary>
''' Object, insight and built-in object reports (001), each run as the main
''' window's handler runs it after the licence check, down through 003 and 002, against the AD
''' and Jet stand-ins.
''' </summary>
<Collection("DataFolder")>
Public Class ReportJobsTests
    Private Shared ReadOnly Server As String = Environment.GetEnvironmentVariable("EVR_LDAP_SERVER")

    ''' <summary>The data folder and its stores, as the program's start-up makes them, and a connection of the current user to the test domain.</summary>
    Friend Shared Function NewConnection() As String
        IO.Directory.CreateDirectory(EVRENOManager60.Support.Common.CurrentPath(""))
        StartupHelpers.InitializeADEnv()
        Return StartupHelpers.AddUserContextInfoOfDomainToConnMGR(ReportConstants.gobjConnectionMGR, "corp.test", Server, "", "", ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser, DomainSelectionInfo.DcNameInputOption.DCNameInputOptionSpecifiedDC)
    End Function

    ''' <summary>
    ''' Answers the program's message boxes while it waits on them, as the user does: the button
    ''' with the given text is clicked. Returns the timer, to be disposed when the step is done.
    ''' </summary>
    Friend Shared Function AnswerPrompts(ByVal answer As String) As Timer
        Dim objTimer As New Timer With {.Interval = 200}
        AddHandler objTimer.Tick,
            Sub()
                For Each objOpen As Form In Application.OpenForms.Cast(Of Form).ToArray()
                    If objOpen.Modal Then
                        Dim objButton As Button = objOpen.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = answer)
                        If objButton IsNot Nothing Then
                            objButton.PerformClick()
                        End If
                    End If
                Next
            End Sub
        objTimer.Start()
        Return objTimer
    End Function

    ''' <summary>The values of two columns of each grid row, joined by "|".</summary>
    Private Shared Function GridPairs(ByVal grid As DataGridView, ByVal first As String, ByVal second As String) As List(Of String)
        Dim lstPairs As New List(Of String)
        For Each objRow As DataGridViewRow In grid.Rows
            lstPairs.Add(CStr(objRow.Cells(grid.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.HeaderText = first).Index).FormattedValue) & "|" &
                         CStr(objRow.Cells(grid.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.HeaderText = second).Index).FormattedValue))
        Next
        Return lstPairs
    End Function

    ''' <summary>
    ''' Object Reports, Groups › Members: the window opened for the action pane's Groups node, as
    ''' mnuFileNewReport_Click opens it after the domain selection, then the Members tab chosen.
    ''' </summary>
    <Fact>
    Public Sub ObjectReportOfGroupMembersListsEachMemberOfEachGroup()
        Dim strConnectionID As String = MoreReportJobsTests.StartBehindLicenceCheck()
        WindowJobsTests.ShowMainWindow()
        Using objForm As New ADReportsForm
            objForm.CurrentDomainName = "corp.test"
            objForm.CurrentHostName = Server
            objForm.CurrentConnectionObjectID = strConnectionID
            objForm.ActionPaneNodeKey = "groups|corp.test"
            objForm.Show()
            objForm.tabReportTabs1.SelectedTab = objForm.tabReportTabs1.TabPages("GroupReport2")

            Dim lstMembers As List(Of String) = GridPairs(objForm.grdReportData, "Object Name", "Members")
            Assert.Contains("Sales Team|Alice Archer", lstMembers)
            Assert.Contains("Sales Team|Bob Baker", lstMembers)
            Assert.Contains("Dev Team|Carol Chen", lstMembers)
        End Using
    End Sub

    ''' <summary>
    ''' Connect As, as the report jobs open it on a connection that the current user can't use: closing
    ''' it with the window's close button cancels the login, OK with the right password does not.
    ''' </summary>
    <Fact>
    Public Sub ConnectAsClosedByItsWindowCancelsTheLogin()
        Dim objConnection As ReportPropertyStore = Nothing
        MoreReportJobsTests.StartBehindLicenceCheck()
        WindowJobsTests.ShowMainWindow()
        Assert.True(ReportConstants.gobjConnectionMGR.GetConnectionObject(StartupHelpers.AddUserContextInfoOfDomainToConnMGR(ReportConstants.gobjConnectionMGR, "corp.test", "localhost", "", "", ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser, DomainSelectionInfo.DcNameInputOption.DCNameInputOptionSpecifiedDC), objConnection))
        For Each blnOK As Boolean In {False, True}
            objConnection.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled, False)
            Using objTimer As New Timer With {.Interval = 100}, frmConnectAs As New ConnectAsForm With {.gUserContextInfoEx = objConnection}
                AddHandler objTimer.Tick, Sub()
                                              If Not frmConnectAs.Visible OrElse frmConnectAs.cboDCName.Items.Count = 0 Then Exit Sub
                                              objTimer.Stop()
                                              frmConnectAs.txtUserName.Text = "CORP\alice"
                                              frmConnectAs.txtPassword.Text = "Passw0rd!"
                                              If blnOK Then frmConnectAs.cmdSave.PerformClick() Else frmConnectAs.Close()
                                          End Sub
                objTimer.Start()
                frmConnectAs.ShowDialog()
            End Using
            Assert.Equal(Not blnOK, CBool(objConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyLoginCanceled)))
        Next
    End Sub

    ''' <summary>
    ''' The Insight Reports window opened for an action pane node, as mnuFileNewInsightReport_Click
    ''' opens it. The user agrees to collect the reports that the summary rests on, and closes any
    ''' message that follows.
    ''' </summary>
    Private Shared Function ShowInsightReport(ByVal strNodeKey As String) As InsightReportForm
        Dim objForm As New InsightReportForm
        objForm.CurrentConnectionObjectID = MoreReportJobsTests.StartBehindLicenceCheck()
        WindowJobsTests.ShowMainWindow()
        objForm.CurrentDomainName = "corp.test"
        objForm.CurrentHostName = Server
        objForm.ActionPaneNodeKey = strNodeKey
        ' Messages left by the windows of earlier tests are handled before the window's first prompt.
        Application.DoEvents()
        Using objAnswer As Timer = AnswerPrompts("Yes"), objClose As Timer = AnswerPrompts("OK")
            objForm.Show()
        End Using
        Return objForm
    End Function

    ''' <summary>Insight Reports of Groups: the one tab summarises the test domain's eight groups.</summary>
    <Fact>
    Public Sub InsightReportOfGroupsSummarisesTheGroups()
        Using objForm As InsightReportForm = ShowInsightReport("groups|corp.test")
            Assert.Equal("GroupInsightReport", objForm.CurrentReportID)
            Dim lstItems As List(Of String) = MoreReportJobsTests.GridText(objForm.grdReportData)
            Assert.Contains("Total number of Groups: 8", lstItems)
            Assert.Contains("Number of Domain local groups: 2", lstItems)
            Assert.Contains("Number of Distribution groups: 1", lstItems)
        End Using
    End Sub

    ''' <summary>
    ''' Insight Reports of OUs: the summary rests on the OU reports, Deleted Objects among them,
    ''' which collect without an error.
    ''' </summary>
    <Fact>
    Public Sub InsightReportOfOUsCollectsItsReportsWithoutErrors()
        Using objForm As InsightReportForm = ShowInsightReport("organizational units|corp.test")
            Assert.Contains("Total number of OUs: 4", MoreReportJobsTests.GridText(objForm.grdReportData))
            Assert.Equal(0L, ReportFunctions.GetReportCollectionErrorRecordCount("tblError", objForm.ReportDBName, Server, "corp.test", "organizationalUnitReport9"))
        End Using
    End Sub

    ''' <summary>
    ''' Built-in Object Reports, Users › Disabled User accounts, as the first report after a start:
    ''' the main window loads on a data folder without the built-in reports' store, then the steps
    ''' of OpenBuiltinObjectReport run. The selection dialog starts on the last connection with the
    ''' action pane's report chosen, and its OK fills the selection; the report window is then
    ''' opened in the main window and collected with it. Its Refresh collects again, and its quick
    ''' filter narrows the rows.
    ''' </summary>
    <Fact>
    Public Sub BuiltinObjectReportOfDisabledUsersListsTheDisabledAccount()
        MoreReportJobsTests.StartBehindLicenceCheck()
        IO.File.Delete(EVRENOManager60.Support.Common.CurrentPath("ARKADBRRpt.ark"))
        Using frmMain As New MainForm
            frmMain.Show()
            Dim strDomainName As String = Nothing, strHostName As String = Nothing, strConnectionID As String = Nothing
            ReportFunctions.AddNewConnectionFromConnectionID(ReportConstants.gobjConnectionMGR.GetLastConnectionID(), strDomainName, strHostName, strConnectionID)
            Dim objSelection As New EVRENO.BuiltinReportSelInfo()
            objSelection.ConnectionObjectID = strConnectionID
            objSelection.TargetServerName = strHostName
            Using dlgSel As New BuiltinReportWindowForm
                dlgSel.ReportSelectionInfoObject = objSelection
                dlgSel.ActionPaneNodeKey = "BRUserReportItem8"
                dlgSel.Show()
                dlgSel.cmdOK.PerformClick()
            End Using
            Assert.False(objSelection.IsDialogCanceled)

            Dim objForm As New BuiltinReportForm
            objForm.CurrentConnectionObjectID = strConnectionID
            objForm.BuiltinReportType = ReportConstants.BuiltinReportType.BuiltinReportTypeObject
            objForm.BuiltinReportItemObject = objSelection.BuiltReportItemObject
            objForm.CurrentDomainName = strDomainName
            objForm.CurrentReportName = objSelection.BuiltReportItemObject.ReportName
            objForm.CurrentHostName = objSelection.TargetServerName
            objForm.CurrentADObjectDisplayName = objSelection.ADObjectDisplayName
            objForm.CurrentADObjectClassName = objSelection.ADObjectClassName
            objForm.MdiParent = frmMain
            ' An error that the window shows is closed, as the user closes it.
            Using objClose As Timer = AnswerPrompts("OK")
                objForm.Show()
                objForm.Refresh()
                objForm.CollectData(False)
                Assert.Equal(New String() {"Carol Chen|True", "krbtgt|True"}, GridPairs(objForm.grdReportData, "Object Name", "Account is disabled").OrderBy(Function(a) a, StringComparer.Ordinal).ToArray())

                ' A disabled user added to the domain meanwhile appears on Refresh.
                Using objOU As New DirectoryServices.DirectoryEntry("LDAP://" & Server & "/OU=Sales,DC=corp,DC=test", "CN=Administrator,CN=Users,DC=corp,DC=test", "Passw0rd!", DirectoryServices.AuthenticationTypes.None)
                    Dim objUser As DirectoryServices.DirectoryEntry = objOU.Children.Add("CN=Dan Dunn", "user")
                    objUser.Properties("objectClass").Clear()
                    objUser.Properties("objectClass").AddRange(New String() {"top", "person", "organizationalPerson", "user"})
                    objUser.Properties("objectCategory").Value = "person"
                    objUser.Properties("name").Value = "Dan Dunn"
                    objUser.Properties("distinguishedName").Value = "CN=Dan Dunn,OU=Sales,DC=corp,DC=test"
                    objUser.Properties("sAMAccountName").Value = "dan"
                    objUser.Properties("userAccountControl").Value = "514"
                    objUser.CommitChanges()
                    Try
                        objForm.refreshdata.PerformClick()
                        Assert.Contains("Dan Dunn|True", GridPairs(objForm.grdReportData, "Object Name", "Account is disabled"))
                    Finally
                        objOU.Children.Remove(objUser)
                    End Try
                End Using

                ' Quick filter: [Object Name] = Carol Chen.
                objForm.cboField.SelectedIndex = objForm.cboField.FindStringExact("[Object Name]")
                objForm.txtValue.Text = "Carol Chen"
                objForm.cmdApplyQuickFilter.PerformClick()
                Assert.Equal(New String() {"Carol Chen|True"}, GridPairs(objForm.grdReportData, "Object Name", "Account is disabled").ToArray())
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Built-in Object Reports, Users › Disabled User accounts, as the main window's menu opens it: a
    ''' filter saved with New Filter ([Object Name] = Carol Chen) is listed and narrows the rows; when the
    ''' report is opened anew, it is listed again and Apply narrows the rows to it.
    ''' </summary>
    <Fact>
    Public Sub BuiltinObjectReportKeepsAndAppliesItsSavedFilter()
        MoreReportJobsTests.StartBehindLicenceCheck()
        Dim frmMain As MainForm = WindowJobsTests.ShowMainWindow()
        Dim objForm As BuiltinReportForm
        Using objTimer As New Timer With {.Interval = 200}
            AddHandler objTimer.Tick, Sub()
                                          For Each objOpen As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                              If TypeOf objOpen Is BuiltinReportWindowForm AndAlso objOpen.Visible Then
                                                  With CType(objOpen, BuiltinReportWindowForm)
                                                      .tvwReports.SelectedNode = .tvwReports.Nodes.Find("BRUserReportItem8", True)(0)
                                                      .cmdOK.PerformClick()
                                                  End With
                                              ElseIf TypeOf objOpen Is FilterEditorForm AndAlso CType(objOpen, FilterEditorForm).cboField.Items.Count > 0 AndAlso CType(objOpen, FilterEditorForm).ConditionsList.Items.Count = 0 Then
                                                  With CType(objOpen, FilterEditorForm)
                                                      .cboField.SelectedIndex = .cboField.FindStringExact("[Object Name]")
                                                      .cboOperator.SelectedIndex = .cboOperator.FindStringExact("=")
                                                      .ValueCombo.Text = "Carol Chen"
                                                      .cmdAdd.PerformClick()
                                                      .txtFilterName.Text = "Carol only"
                                                      .BeginInvoke(New Action(AddressOf .cmdOK.PerformClick))
                                                  End With
                                              ElseIf objOpen.GetType().Name = "MessageBoxForm" Then
                                                  objOpen.Close()
                                              End If
                                          Next
                                      End Sub
            objTimer.Start()
            frmMain.NewMenuItem.PerformClick()
            objForm = frmMain.MdiChildren.OfType(Of BuiltinReportForm).Single()
            objForm.newfilter.PerformClick()
            Assert.NotEqual(-1, objForm.cboAdvancedFilters.FindStringExact("Carol only"))
            Assert.Equal(New String() {"Carol Chen|True"}, GridPairs(objForm.grdReportData, "Object Name", "Account is disabled").ToArray())
            objForm.Close()

            frmMain.NewMenuItem.PerformClick()
            objForm = frmMain.MdiChildren.OfType(Of BuiltinReportForm).Single()
            objForm.cboAdvancedFilters.SelectedIndex = objForm.cboAdvancedFilters.FindStringExact("Carol only")
            objForm.cmdApplyAdvFilter.PerformClick()
            Assert.Equal(New String() {"Carol Chen|True"}, GridPairs(objForm.grdReportData, "Object Name", "Account is disabled").ToArray())
            objForm.Close()
        End Using
    End Sub

End Class
