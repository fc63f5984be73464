Imports Xunit
Imports Pelvera.Windows.Application.UI

''' <summary>The maker's wizard navigator, driven through the uninstall wizard's real pages.</summary>
Public Class WizardTests

    <Fact>
    Public Sub UninstallWizardWalksFromWelcomeToCleanupPage()
        ' The test reads this settings instance at the end, so it must be the same object that is
        ' handed to the navigator.
        Dim settings As New Pelvera.EVRENO.CleanupSettings
        Using panel As New System.Windows.Forms.Panel
            ' The panel hosts whichever page is current. The third constructor argument is passed
            ' as Nothing.
            Dim navigator As New CleanupWorkflow.CleanupNavigator(panel, settings, Nothing)
            Dim activated As New List(Of ViewActivatedEventArgs)
            ' Recording every ViewActivated argument lets the step numbers and titles be checked
            ' after the walk.
            AddHandler navigator.ViewActivated, Sub(sender, e) activated.Add(e)
            ' CurrentView is read only after StartNavigation, which makes the welcome page
            ' current.
            navigator.StartNavigation()

            ' The welcome page allows only a forward move: no Back and no Finish.
            Dim welcome = CType(navigator.CurrentView, IWizardViewTransition)
            Assert.False(welcome.SupportsBack)
            Assert.True(welcome.SupportsNext)
            Assert.False(welcome.SupportsFinish)

            ' Navigate returns True when the move took place.
            Assert.True(navigator.Navigate("next"))
            Dim options = CType(navigator.CurrentView, EvrenoUninstallWizard.CleanupOptionsView)
            ' With the cleanup option ticked, leaving this page is expected to set all three
            ' settings flags checked below.
            options.CleanupOption.Checked = True
            Assert.True(navigator.Navigate("next"))

            Assert.IsType(Of EvrenoUninstallWizard.CleanupProcessView)(navigator.CurrentView)
            ' The current page is the first control in the panel, so the navigator mounts each
            ' page there.
            Assert.Same(navigator.CurrentView, panel.Controls(0))
            Assert.True(settings.CleanupScheduleTasks)
            Assert.True(settings.CleanupWorkerFiles)
            Assert.True(settings.UninstallProduct)
            ' There are three activations: welcome is step 0, options is 1 and the process page is
            ' 2.
            Assert.Equal(New Integer() {0, 1, 2}, activated.Select(Function(a) a.CurrentStep).ToArray())
            ' The welcome page is not counted as a step.
            Assert.Equal(2, activated(2).MaxStep)
            Assert.Equal("Cleanup Process", activated(2).View.Title)

            ' Going back shows the same page, with the choice as it was left.
            Assert.True(navigator.Navigate("back"))
            ' Assert.Same shows that Back reuses the existing page instance rather than building a
            ' new one.
            Assert.Same(options, navigator.CurrentView)
            Assert.True(options.CleanupOption.Checked)
        End Using
    End Sub

    ''' <summary>The custom LDAP query wizard of the main window, from its first view to its last.</summary>
    <Fact>
    Public Sub CustomQueryWizardWalksFromObjectSelectionToFieldSelection()
        Dim settings As New Reporting.ReportSettings2
        Using panel As New System.Windows.Forms.Panel
            Dim navigator As New WizardUI.WizardNavigator(panel, settings, Nothing)
            Dim titles As New List(Of String)
            AddHandler navigator.ViewActivated, Sub(sender, e) titles.Add(e.View.Title)
            navigator.StartNavigation()

            Dim objectSelection = CType(navigator.CurrentView, ObjectSelectionUI.ObjectSelectionView)
            ' The name typed into the first view reaches settings.CustomQueryName only when Next
            ' leaves that view.
            objectSelection.txtReportName.Text = "Wizard Test Query"
            Assert.True(navigator.Navigate("next"))
            Assert.Equal("Wizard Test Query", settings.CustomQueryName)
            Assert.True(navigator.Navigate("next"))

            Assert.IsType(Of Reporting.FieldSelectionView)(navigator.CurrentView)
            ' An empty NextViewName marks the field selection view as the last one.
            Assert.Equal(String.Empty, navigator.NextViewName)
            ' In WinForms text, a doubled ampersand displays as one ampersand.
            Assert.Equal(New String() {"Report Name && Scope", "Report criteria (Optional)", "Field Selection"}, titles.ToArray())
        End Using
    End Sub

    ''' <summary>
    ''' Power Export on a connection whose domain controller doesn't answer: Next on the domain
    ''' controller step checks the controller, and the wizard stays on that step.
    ''' </summary>
    <Fact>
    Public Sub PowerExportStaysOnTheDomainControllerStepWhenTheControllerDoesNotAnswer()
        MoreReportJobsTests.StartBehindLicenceCheck()
        Dim objTask As New Reporting.ReportTaskState With {.Mode = "Create", .ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectReport, .IsAzureReport = "False"}
        ' The task data is moved before the form receives the task through gTaskSettings.
        Reporting.ReportFunctions.MoveDataForTask(Reporting.ReportConstants.TaskDataMoveTarget.MoveTaskDataToTempDatabase, objTask)
        Dim strConnectionID As String = Reporting.StartupHelpers.AddUserContextInfoOfDomainToConnMGR(Reporting.ReportConstants.gobjConnectionMGR, "corp.test", "127.0.0.2", "", "", Reporting.ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser, Reporting.DomainSelectionInfo.DcNameInputOption.DCNameInputOptionSpecifiedDC)
        ' The timer from AnswerPowerExportPrompts lives exactly as long as the form, and both are
        ' disposed together.
        Using objTimer As Timer = ToolJobsTests.AnswerPowerExportPrompts(), objForm As New Reporting.PowerExportForm
            objForm.ReportSelectionInfoObject = New Reporting.ReportSelectionInfo With {.ConnectionObjectID = strConnectionID, .TargetServerName = "127.0.0.2"}
            objForm.gTaskSettings = objTask
            objForm.Show()
            ' DoEvents lets the shown form handle its pending messages before the report tree is
            ' searched.
            Application.DoEvents()
            ' Find with True searches every tree level. Taking index 0 throws if no node matches.
            Dim objNode As TreeNode = objForm.tvwReports.Nodes.Find("UserReport1", True)(0)
            ' Checking the node and its parent, then selecting the node, gives the first Next a
            ' report to carry forward.
            objNode.Parent.Checked = True
            objNode.Checked = True
            objForm.tvwReports.SelectedNode = objNode
            objForm.cmdNext.PerformClick()
            Dim strStep As String = objForm.lblInfo.Text
            objForm.cmdNext.PerformClick()
            ' An unchanged lblInfo text means the second Next did not move past the domain
            ' controller step.
            Assert.Equal(strStep, objForm.lblInfo.Text)
        End Using
    End Sub

End Class
