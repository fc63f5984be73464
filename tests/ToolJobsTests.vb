Imports System.IO
Imports Xunit
Imports Reporting

''' <summary>
''' The main window's tool jobs (AD Summary, Power Export, the scheduled tasks manager, export of
''' the active report and Connect As), each run as its menu handler runs it after the licence
''' check, against the AD and Jet stand-ins.
''' </summary>
<Collection("DataFolder")>
Public Class ToolJobsTests
    Private Shared ReadOnly Server As String = Environment.GetEnvironmentVariable("EVR_LDAP_SERVER")

    ''' <summary>The connection that the connection dialog leaves for the test domain.</summary>
    Private Shared Function ConnectToTestDomain() As String
        ' The data folder and its databases, which the program's startup makes.
        Directory.CreateDirectory(EVRENOManager60.Support.Common.CurrentPath(""))
        StartupHelpers.CreateDefaultADDatabases()
        ReportConstants.gobjConnectionMGR = New ConnectionManager
        Return StartupHelpers.AddUserContextInfoOfDomainToConnMGR(ReportConstants.gobjConnectionMGR, "corp.test", Server, "", "", ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser, DomainSelectionInfo.DcNameInputOption.DCNameInputOptionSpecifiedDC)
    End Function

    ''' <summary>
    ''' Answers the Power Export wizard as the user does: gives the run-as account's password when
    ''' asked and confirms the message boxes. Returns the running timer, to be disposed after Finish.
    ''' </summary>
    Friend Shared Function AnswerPowerExportPrompts() As Timer
        Dim objTimer As New Timer With {.Interval = 100}
        AddHandler objTimer.Tick, Sub()
                                      For Each objOpen As Form In Application.OpenForms.Cast(Of Form).ToList()
                                          Dim objPassword As PasswordForm = TryCast(objOpen, PasswordForm)
                                          If objPassword IsNot Nothing AndAlso objPassword.Visible Then
                                              objPassword.txtPassword.Text = "Passw0rd!"
                                              objPassword.txtConfirmPassword.Text = "Passw0rd!"
                                              objPassword.cmdOK.PerformClick()
                                          End If
                                          If objOpen.GetType().Name = "MessageBoxForm" Then objOpen.Close()
                                      Next
                                  End Sub
        objTimer.Start()
        Return objTimer
    End Function

    ''' <summary>
    ''' The AD Summary window on the last connection, shown and activated as OpenADSummaryReport
    ''' opens it.
    ''' </summary>
    Friend Shared Function ShowADSummaryOfTheLastConnection() As EVRENO.frmADSummary
        Dim strDomain As String = String.Empty
        Dim strHost As String = String.Empty
        Dim strConnectionID As String = String.Empty
        ReportFunctions.AddNewConnectionFromConnectionID(ReportConstants.gobjConnectionMGR.GetLastConnectionID(), strDomain, strHost, strConnectionID)
        Dim objForm As New EVRENO.frmADSummary
        objForm.CurrentConnectionObjectID = strConnectionID
        objForm.CurrentHostName = strHost
        objForm.CurrentDomainName = strDomain
        WindowJobsTests.ShowActivated(objForm)
        Return objForm
    End Function

    Private Shared Function GridCells(ByVal grid As DataGridView) As List(Of String)
        Dim lstCells As New List(Of String)
        For Each objRow As DataGridViewRow In grid.Rows
            lstCells.Add(String.Join("|", objRow.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.FormattedValue))))
        Next
        Return lstCells
    End Function

    ''' <summary>
    ''' AD Summary (mnuFileNewADSummary): the window opens on the last connection, as
    ''' OpenADSummaryReport opens it, and the Domain node gives the counts of the domain. The Users
    ''' and the Groups counts link to the details window, which lists each such object with its GUID,
    ''' SID, created and modified time as the directory holds them, the times plus the window's
    ''' Win32_TimeZone biases (none here: Mono has no WMI). A group's count of members, on the Group
    ''' node's Members tab, links to the group's members.
    ''' </summary>
    <Fact>
    Public Sub ADSummaryOfTheDomainCountsItsUsersAndGroups()
        MoreReportJobsTests.StartBehindLicenceCheck()
        Dim frmMain As MainForm = WindowJobsTests.ShowMainWindow()

        Using objForm As EVRENO.frmADSummary = ShowADSummaryOfTheLastConnection()
            objForm.ObjectTree.SelectedNode = objForm.ObjectTree.Nodes(0).Nodes("domain")

            Dim lstRows = GridCells(objForm.grdReportData)
            Assert.Contains("Total number of Users|5", lstRows)
            Assert.Contains("Total number of Groups|8", lstRows)
            ' Clicks the count's link in the row whose first cell is strRow, and gives the details window it opens.
            Dim OpenDetails = Function(strRow As String, intColumn As Integer) As EVRENO.ADSummaryDetails
                                  Dim objCell As DataGridViewCell = objForm.grdReportData.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = strRow).Cells(intColumn)
                                  objForm.grdReportData.CurrentCell = objCell
                                  GetType(DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objForm.grdReportData, New Object() {New DataGridViewCellEventArgs(intColumn, objCell.RowIndex)})
                                  Return frmMain.MdiChildren.OfType(Of EVRENO.ADSummaryDetails).Last()
                              End Function
            For Each strCount As String() In {New String() {"Total number of Users", "(&(objectCategory=person)(objectClass=user))"}, New String() {"Total number of Groups", "(objectCategory=group)"}}
                Dim frmDetails As EVRENO.ADSummaryDetails = OpenDetails(strCount(0), 1)
                Dim lstShown = frmDetails.grdReportData.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Format("{0}|{1}|{2}|{3:yyyyMMddHHmmss}|{4:yyyyMMddHHmmss}", r.Cells(0).Value, r.Cells(2).Value, r.Cells(3).Value, r.Cells(4).Value, r.Cells(5).Value)).ToList()
                frmDetails.Close()
                Using objSearcher As New System.DirectoryServices.DirectorySearcher(New System.DirectoryServices.DirectoryEntry("LDAP://" & Server & "/DC=corp,DC=test"), strCount(1))
                    Dim lstHeld = objSearcher.FindAll().Cast(Of System.DirectoryServices.SearchResult).Select(Function(r) String.Join("|", r.Properties("cn")(0), r.Properties("objectGUID")(0), r.Properties("objectSid")(0), Left(r.Properties("whenCreated")(0), 14), Left(r.Properties("whenChanged")(0), 14)))
                    Assert.Equal(lstHeld.OrderBy(Function(x) x), lstShown.OrderBy(Function(x) x))
                End Using
            Next
            ' The grid paints its link cells (blue, underlined) without an exception.
            Using bmp As New Drawing.Bitmap(objForm.grdReportData.Width, objForm.grdReportData.Height)
                objForm.grdReportData.DrawToBitmap(bmp, New Drawing.Rectangle(0, 0, bmp.Width, bmp.Height))
            End Using
            ' The Group node's Members tab: Sales Team's count of members lists its members (seed.ldif).
            objForm.ObjectTree.SelectedNode = objForm.ObjectTree.Nodes(0).Nodes("group")
            objForm.tabReportTabs1.SelectedTab = objForm.tabReportTabs1.TabPages("GroupMembersSummary")
            Dim frmMembers As EVRENO.ADSummaryDetails = OpenDetails("Sales Team", 3)
            Assert.Equal({"Alice Archer", "Bob Baker"}, frmMembers.grdReportData.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(6).Value)).OrderBy(Function(x) x))
            frmMembers.Close()
        End Using
    End Sub

    ''' <summary>
    ''' AD Summary, the Group node's Members tab: only the counts, from column 3 on, are links; the
    ''' group's distinguished name in column 2 stays plain text, and the pointer moving over it
    ''' gets the arrow back, as over any text.
    ''' </summary>
    <Fact>
    Public Sub ADSummaryOfGroupMembersLinksOnlyTheCounts()
        ConnectToTestDomain()
        Using objForm As EVRENO.frmADSummary = ShowADSummaryOfTheLastConnection()
            objForm.ObjectTree.SelectedNode = objForm.ObjectTree.Nodes(0).Nodes("group")
            objForm.tabReportTabs1.SelectedTab = objForm.tabReportTabs1.TabPages("GroupMembersSummary")
            Dim objRow As DataGridViewRow = objForm.grdReportData.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = "Sales Team")
            Assert.NotEqual(Drawing.Color.Blue, objRow.Cells(2).Style.ForeColor)
            Assert.Equal(Drawing.Color.Blue, objRow.Cells(3).Style.ForeColor)
            ' The pointer moves over the count, then over the distinguished name.
            Dim MoveOver = Sub(intColumn As Integer) GetType(DataGridView).GetMethod("OnCellMouseMove", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objForm.grdReportData, New Object() {New DataGridViewCellMouseEventArgs(intColumn, objRow.Index, 5, 5, New MouseEventArgs(MouseButtons.None, 0, 5, 5, 0))})
            MoveOver(3)
            Assert.Equal(Cursors.Hand, objForm.Cursor)
            MoveOver(2)
            Assert.Equal(Cursors.Default, objForm.Cursor)
        End Using
    End Sub

    ''' <summary>
    ''' Connect As (mnuFileConnectAs) on each of two report windows, one on the test domain's server
    ''' and one on localhost: the dialog lists just the window's DC and binds the domain account typed
    ''' as CORP\name. A wrong password gets the directory's refusal; the right one reconnects the
    ''' window's connection under that account, on its own DC.
    ''' </summary>
    <Fact>
    Public Sub ConnectAsStoresTheAccountOnEachReportsConnection()
        MoreReportJobsTests.StartBehindLicenceCheck()
        Dim frmMain As MainForm = WindowJobsTests.ShowMainWindow()
        For Each strDC As String In New String() {Server, "localhost"}
            Dim objConnection As ReportPropertyStore = Nothing
            Dim lstMessages As New List(Of String), lstDCs As New List(Of String), intStep As Integer = 0
            Dim strConnectionID As String = StartupHelpers.AddUserContextInfoOfDomainToConnMGR(ReportConstants.gobjConnectionMGR, "corp.test", strDC, "", "", ConnectionManager.ConnectionOption.ConMGRConnectionOptionCurrentUser, DomainSelectionInfo.DcNameInputOption.DCNameInputOptionSpecifiedDC)
            Assert.True(ReportConstants.gobjConnectionMGR.GetConnectionObject(strConnectionID, objConnection))
            Dim objForm As New ADReportsForm With {.CurrentDomainName = "corp.test", .CurrentHostName = strDC, .CurrentConnectionObjectID = strConnectionID, .ActionPaneNodeKey = "users|corp.test"}
            objForm.Show()
            objConnection.SetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectionStatus, ConnectionManager.ConnectionStatus.ConMGRConnectionStatusNotConnected)
            ' The user reads the program's message and clicks OK; in the dialog, once it lists the
            ' window's DC, types the account with a wrong password, then with the right one.
            Using objTimer As New Timer With {.Interval = 100}
                AddHandler objTimer.Tick, Sub()
                                              For Each objOpen As Form In Application.OpenForms.Cast(Of Form).ToList()
                                                  Dim frmConnectAs As ConnectAsForm = TryCast(objOpen, ConnectAsForm)
                                                  If objOpen.Visible AndAlso objOpen.GetType().Name = "MessageBoxForm" Then
                                                      lstMessages.Add(MoreReportJobsTests.MessageText(objOpen))
                                                      objOpen.Close()
                                                  ElseIf frmConnectAs IsNot Nothing AndAlso frmConnectAs.cboDCName.Items.Contains(strDC) AndAlso intStep = lstMessages.Count AndAlso intStep < 2 Then
                                                      If intStep = 0 Then lstDCs.AddRange(frmConnectAs.cboDCName.Items.Cast(Of String))
                                                      frmConnectAs.txtUserName.Text = "CORP\alice"
                                                      frmConnectAs.txtPassword.Text = If(intStep = 0, "wrong", "Passw0rd!")
                                                      intStep += 1
                                                      frmConnectAs.BeginInvoke(New MethodInvoker(AddressOf frmConnectAs.cmdSave.PerformClick))
                                                  End If
                                              Next
                                          End Sub
                objTimer.Start()
                frmMain.mnuFileConnectAs.PerformClick()
            End Using

            Assert.Equal(New String() {strDC}, lstDCs.ToArray())
            Assert.Equal(1, lstMessages.Count)
            Assert.Contains("Invalid Credentials", lstMessages(0), StringComparison.OrdinalIgnoreCase)
            Assert.Equal(strDC, objConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyDCName))
            Assert.Equal("CORP\alice", objConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyUserName))
            Assert.Equal(ConnectionManager.ConnectionStatus.ConMGRConnectionStatusConnected, CType(objConnection.GetInfo(ConnectionManager.ConnectionProperty.ConMGRPropertyConnectionStatus), ConnectionManager.ConnectionStatus))
        Next
    End Sub

    ''' <summary>
    ''' Scheduled tasks (mnuPowerExportScheduledTasks): the manager lists the tasks saved in
    ''' EVRENOSettings.src with their report type, and deletes the selected one from the task
    ''' scheduler and the settings once the user confirms.
    ''' </summary>
    <Fact>
    Public Sub ScheduledTasksManagerListsAndDeletesATask()
        Dim strTask As String = "Nightly summary " & Guid.NewGuid().ToString("N").Substring(0, 8)
        ConnectToTestDomain()
        Dim cn As Object = CreateObject("ADODB.Connection")
        Dim rs As Object = CreateObject("ADODB.Recordset")
        cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src"))
        rs.Open("SELECT * FROM tblScheduleMain WHERE 1=2", cn, 2, 3)
        rs.AddNew()
        rs("Task Name").Value = strTask
        rs("Report Type").Value = 6
        rs.Update()
        rs.Close()
        rs.Open("SELECT * FROM tblExportSettings WHERE 1=2", cn, 2, 3)
        rs.AddNew()
        rs("Task Name").Value = strTask
        rs.Update()
        rs.Close()
        cn.Close()
        Dim objScheduler As Object = CreateObject("ARKADSCHEDULEMGR.JobScheduler")
        objScheduler.ScheduleHandle = "EVRENOScheduleMgrLIB_1286"
        objScheduler.AddTask(strTask)

        ' The user answers Yes to the question whether to delete the task.
        Using objTimer As New Timer With {.Interval = 100}
            AddHandler objTimer.Tick, Sub()
                                          For Each objOpen As Form In Application.OpenForms.Cast(Of Form).ToList()
                                              If objOpen.Visible AndAlso objOpen.GetType().Name = "MessageBoxForm" Then
                                                  Dim objYes As Button = objOpen.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Yes")
                                                  If objYes Is Nothing Then objOpen.Close() Else objYes.PerformClick()
                                              End If
                                          Next
                                      End Sub
            objTimer.Start()
            Using objForm As New frmSchedule
                objForm.Show()
                Dim objItem As ListViewItem = objForm.lvwTasks.Items(strTask)
                Assert.Equal("6", objItem.SubItems(1).Text)
                Assert.Equal("Ready", objItem.SubItems(2).Text)

                objItem.Selected = True
                objForm.cmdDelete.PerformClick()
                Assert.False(objForm.lvwTasks.Items.ContainsKey(strTask))
            End Using
        End Using
        Assert.False(Pelvera.Windows.Application.Schedule.ScheduleTaskSettings.IsTaskExists(strTask, False))
        ' No row of the task is left in the settings database.
        cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src"))
        For Each strTable As String In New String() {"tblScheduleMain", "tblScheduledReports", "tblScheduledHosts", "tblExportSettings"}
            rs.Open("SELECT * FROM " & strTable & " WHERE [Task Name] = '" & strTask & "'", cn, 0, 1)
            Assert.True(rs.EOF, strTable)
            rs.Close()
        Next
        cn.Close()
    End Sub

    ''' <summary>
    ''' Power Export of AD Summary reports (mnuPowerExportADSummaryReports): the wizard, opened as
    ''' ShowNewReportDialog opens it, is stepped through to Finish; the task is saved in
    ''' EVRENOSettings.src and registered with the task scheduler to run EVRENOSchedule.exe.
    ''' </summary>
    <Fact>
    Public Sub PowerExportSavesTheTaskAndRegistersItWithTheScheduler()
        Dim strTask As String = "Summary export " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim strExportPath As String = Path.Combine(Path.GetTempPath(), "powerexport-" & Guid.NewGuid().ToString("N"))
        Dim strDomain As String = String.Empty
        Dim strTarget As String = String.Empty
        Dim strHost As String = String.Empty
        ConnectToTestDomain()

        Dim objTask As New ReportTaskState
        objTask.Mode = "Create"
        objTask.ReportType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedADSummary
        objTask.IsAzureReport = "False"
        ReportFunctions.MoveDataForTask(ReportConstants.TaskDataMoveTarget.MoveTaskDataToTempDatabase, objTask)
        Dim strConnectionID As String = ReportConstants.gobjConnectionMGR.GetLastConnectionID()
        ReportFunctions.AddNewConnectionFromConnectionID(strConnectionID, strDomain, strTarget, strHost)
        If String.IsNullOrEmpty(strHost) Then strHost = strConnectionID
        Dim objSelection As New ReportSelectionInfo
        objSelection.ConnectionObjectID = strHost
        objSelection.TargetServerName = strTarget

        Using objTimer As Timer = AnswerPowerExportPrompts()
            Using objForm As New PowerExportForm
                objForm.ReportSelectionInfoObject = objSelection
                objForm.gTaskSettings = objTask
                objForm.Show()
                Application.DoEvents()
                ' Step 1: the Domain summary is checked, as a click on its box checks it and its report.
                Dim objDomainNode As TreeNode = objForm.tvwReports.Nodes(0)
                objDomainNode.Checked = True
                objDomainNode.Nodes(0).Checked = True
                objForm.tvwReports.SelectedNode = objDomainNode.Nodes(0)
                ' Step 3, the domain controller of the connection; step 4, the delivery.
                objForm.cmdNext.PerformClick()
                objForm.cmdNext.PerformClick()
                objForm.ChkExport.Checked = True
                objForm.txtExportPath.Text = strExportPath
                objForm.MonthlyOption.Checked = True
                ' Step 5, the schedule (daily, as the defaults have it); step 6, the summary; Finish.
                objForm.cmdNext.PerformClick()
                objForm.TxtTaskName.Text = strTask
                objForm.cmdNext.PerformClick()
                Assert.Equal("&Finish", objForm.cmdNext.Text)
                objForm.cmdNext.PerformClick()
            End Using
        End Using
        Assert.False(objTask.TaskError)

        Dim lstSaved As New List(Of String)
        Dim cn As Object = CreateObject("ADODB.Connection")
        Dim rs As Object = CreateObject("ADODB.Recordset")
        cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src"))
        For Each strQuery As String In New String() {"SELECT [Task Name], [Report Type] AS [Value] FROM tblScheduleMain",
                                                     "SELECT [Task Name], [Report ID] AS [Value] FROM tblScheduledReports",
                                                     "SELECT [Task Name], [Host Name] AS [Value] FROM tblScheduledHosts",
                                                     "SELECT [Task Name], [Export Path] AS [Value] FROM tblExportSettings",
                                                     "SELECT [Task Name], [Export Format] AS [Value] FROM tblExportSettings"}
            rs.Open(strQuery, cn, 0, 1)
            Do While Not rs.EOF
                If CStr(rs("Task Name").Value) = strTask Then lstSaved.Add(CStr(rs("Value").Value))
                rs.MoveNext()
            Loop
            rs.Close()
        Next
        cn.Close()
        Assert.Equal({"6", "DomainSummary", Server, strExportPath, "CSV"}, lstSaved.ToArray())

        ' The task scheduler runs the task runner with the task's name.
        Dim dicJob As Dictionary(Of String, String) = WindowsTaskScheduler.TaskFolder.Read(strTask)
        Assert.EndsWith("EVRENOSchedule.Exe", dicJob("ApplicationName"), StringComparison.OrdinalIgnoreCase)
        Assert.Equal(ChrW(34) & strTask & ChrW(34), dicJob("Parameters"))
        Assert.Equal(Today.ToString("MM/dd/yyyy"), dicJob("Schedule1.StartDate"))
        WindowsTaskScheduler.TaskFolder.Delete(strTask)
    End Sub

    ''' <summary>
    ''' Power Export's Select Months (cmdMonths) for a new monthly task, which has no months saved
    ''' yet: the dialog opens with every month checked, and OK saves all twelve.
    ''' </summary>
    <Fact>
    Public Sub SelectMonthsOfANewTaskChecksAndSavesEveryMonth()
        Dim objTask As New TaskSchedule
        Using objTimer As Timer = AnswerPowerExportPrompts()
            Using objForm As New MonthSelectionForm
                objForm.gTaskMonthsSel = objTask
                AddHandler objForm.Shown, Sub() objForm.BeginInvoke(New Action(Sub()
                                                                                   objForm.cmdOk.PerformClick()
                                                                                   If objForm.Visible Then objForm.Close()
                                                                               End Sub))
                objForm.ShowDialog()
            End Using
        End Using
        Assert.Equal(String.Join(" | ", Enumerable.Range(1, 12).Select(Function(i) UCase(MonthName(i)))), CStr(objTask.SelectedMonths))
    End Sub

    ''' <summary>
    ''' Export of the active report (mnuFileExport): the AD Summary window's Organizational Units
    ''' report is exported as mnuFileExport_Click has the window export it, to the file that the
    ''' user names in the save dialog.
    ''' </summary>
    <Fact>
    Public Sub ExportOfTheActiveReportWritesItsRowsToTheChosenFile()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "ou-summary-" & Guid.NewGuid().ToString("N") & ".csv")
        ConnectToTestDomain()

        ' The user names a CSV file in the save dialog.
        Using objTimer As New Timer With {.Interval = 100}
            AddHandler objTimer.Tick, Sub()
                                          For Each objOpen As Form In Application.OpenForms.Cast(Of Form).ToList()
                                              If objOpen.Visible AndAlso objOpen.Text.StartsWith("Export ") Then
                                                  Dim lstBoxes = objOpen.Controls.OfType(Of ComboBox).Where(Function(c) c.GetType() Is GetType(ComboBox)).ToList()
                                                  Dim objType As ComboBox = lstBoxes.First(Function(c) c.Text.Contains("(*."))
                                                  objType.SelectedIndex = objType.FindString("CSV")
                                                  lstBoxes.First(Function(c) c IsNot objType).Text = strFile
                                                  objOpen.Controls.OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
                                              End If
                                          Next
                                      End Sub
            objTimer.Start()
            Using objForm As EVRENO.frmADSummary = ShowADSummaryOfTheLastConnection()
                objForm.ObjectTree.SelectedNode = objForm.ObjectTree.Nodes(0).Nodes("organizationalunit")
                Assert.True(objForm.grdReportData.RowCount > 0)
                ' The user picks Export later, after the window has handled its pending messages.
                Application.DoEvents()
                objForm.ExportOrEmailCurrentReport("Export")
            End Using
        End Using
        Dim strCsv As String = File.ReadAllText(strFile)
        File.Delete(strFile)
        Assert.Contains("Sales", strCsv)
        Assert.Contains("Organizational Units - General Summary", strCsv)
    End Sub

    ''' <summary>
    ''' E-mail of the active report (mnuFileEmail): the AD Summary window's Organizational Units
    ''' report is mailed as EmailActiveReport has the window mail it. The user fills the E-mail
    ''' window with a recipient of the domain and the mail stand-in on this machine, and sends.
    ''' </summary>
    <Fact>
    Public Sub EmailOfTheActiveReportMailsItToTheRecipient()
        Dim strSubject As String = "OU summary " & Guid.NewGuid().ToString("N")
        ' The user fills the E-mail window, attaches the report uncompressed and clicks Send once,
        ' then confirms any message box.
        MailTests.EmailTheReport(Sub(objOpen)
                                     If objOpen.Name = "E_MailWindow" AndAlso objOpen.Controls.Find("txtEmailSubject", True)(0).Text <> strSubject Then
                                         MailTests.FillEmailWindow(objOpen, "alice@corp.test", strSubject)
                                         CType(objOpen.Controls.Find("chkZip", True)(0), CheckBox).Checked = False
                                         CType(objOpen.Controls.Find("cmdSend", True)(0), Button).PerformClick()
                                     End If
                                     If objOpen.GetType().Name = "MessageBoxForm" Then objOpen.Close()
                                 End Sub)
        Dim message As String = Directory.GetFiles(Environment.GetEnvironmentVariable("EVR_SMTP_MAIL")).Select(AddressOf File.ReadAllText).Single(Function(text) text.Contains(strSubject))
        Assert.Contains("To: alice@corp.test", message)
        ' The attachment's part: its headers, a blank line, then the report in Base64 up to the boundary.
        Dim attachment As String = message.Substring(message.IndexOf("attachment; filename="))
        attachment = attachment.Substring(attachment.IndexOf(vbLf & vbLf))
        attachment = attachment.Substring(0, attachment.IndexOf("--"))
        Assert.Contains("Sales", Text.Encoding.UTF8.GetString(Convert.FromBase64String(attachment)))
    End Sub


    ''' <summary>
    ''' The built-in power searches of the saved-search dialog (its Built-in tab) are stored in a
    ''' new settings database with their settings and permissions, which RunBuiltinReports reads.
    ''' </summary>
    <Fact>
    Public Sub NewSettingsDatabaseHoldsTheBuiltinPowerSearches()
        Dim objInfo As New EVRENOManager60.ADObjectInfoBase
        Dim lstMain As New List(Of String)
        Dim lstPermissions As New List(Of String)
        objInfo.AppPath = Path.Combine(Path.GetTempPath(), "EVRENO-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(objInfo.AppPath)
        Assert.True(objInfo.CheckDB("Settings"))

        Dim cn As Object = CreateObject("ADODB.Connection")
        Dim rs As Object = CreateObject("ADODB.Recordset")
        cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objInfo.GetDbName("Settings"))
        rs.Open("SELECT [BRID], [Version] FROM tblBuiltinPSMain", cn, 0, 1)
        Do While Not rs.EOF
            lstMain.Add(CStr(rs("BRID").Value) & "|" & CStr(rs("Version").Value))
            rs.MoveNext()
        Loop
        rs.Close()
        rs.Open("SELECT [BRID], [Permissions] FROM tblBuiltinPSPermissions", cn, 0, 1)
        Do While Not rs.EOF
            lstPermissions.Add(CStr(rs("BRID").Value) & "|" & CStr(rs("Permissions").Value))
            rs.MoveNext()
        Loop
        rs.Close()
        cn.Close()
        Directory.Delete(objInfo.AppPath, True)

        Assert.Contains("BPSID01|08.5.00", lstMain)
        Assert.Contains("BPSID03|08.5.00", lstMain)
        Assert.Contains(lstPermissions, Function(r) r.StartsWith("BPSID01|"))
    End Sub
End Class
