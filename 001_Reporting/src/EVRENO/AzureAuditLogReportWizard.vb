' Collects the settings for an Azure AD audit log report (checked operations from a two-level
' tree, a date range, and either all users or a chosen set of users) into the public
' AuditLogReports object Report, which stays readable after the form closes. In edit mode IsEdit,
' EditTable and EditReportName must be set before the form loads; Load then calls AuditLog to read
' the matching saved row and restores tree checks, users, date range and user mode. The combo,
' picker and radio handlers keep Report.FromDate, ToDate, DayRangeFilterType and AllUsers current
' as the user works. NextButton runs ReportSelectionProcess before copying events and name into
' Report, while Cancel leaves Report.ReportName Nothing.
Imports Reporting

Namespace EVRENO
Public Class AzureAuditLogReportWizard
    ''' <summary>
    ''' Read by Load to restore a saved report, and by ReportSelectionProcess, which skips the
    ''' report-name checks when it is True.
    ''' </summary>
    Public IsEdit As Boolean = False
    ''' <summary>
    ''' Saved settings table that AuditLog scans for the row of EditReportName; only used when
    ''' IsEdit is True.
    ''' </summary>
    Public EditTable As New DataTable
    Public EditReportName As String = Nothing
    ''' <summary>
    ''' True only when the saved "User FilterName" text equals Boolean.TrueString; picks which user
    ''' radio Load checks.
    ''' </summary>
    Dim OnlyallUserFlag As Boolean = False
    ''' <summary>
    ''' Both are filled by SplitIntoList, which appends without clearing, so they hold the saved
    ''' lists only when AuditLog runs once.
    ''' </summary>
    Dim EditEventList, SelectedAzureUsers As New List(Of String)
    ''' <summary>
    ''' Date.MinValue when the saved text is empty, because ConvertoDateTime returns Nothing then.
    ''' </summary>
    Dim ReportFromDate, ReportToDate As Date
    ''' <summary>
    ''' Stays Nothing outside edit mode or when no saved row matches, which makes Load skip
    ''' restoring the date range.
    ''' </summary>
    Dim DayrangeType As String = Nothing
    Public Report As New AuditLogReports
    ''' <summary>
    ''' Rebuilt from the tree on every Next click and then copied into Report.SelectedEvents.
    ''' </summary>
    Dim ReportSelectedEventList As New List(Of String)
#Region "Form Load"
    Private Sub AzureAuditLogReportWizard_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ReportSelectionPanel.Visible = True
        ReportSelectionPanel.BringToFront()
        ' Selecting the first item raises SelectedValueChanged, so the pickers and
        ' Report.DayRangeFilterType get values before any user action.
        DayRangeComboBox.SelectedIndex = 0
        ShowUsersButton.Enabled = False
        SaveReportCheckBox.Checked = False
        ReportNameTextBox.Enabled = False
        ' Set directly because assigning Checked = False to an already unchecked box raises no
        ' CheckedChanged.
        Report.saveReport = False
        ReportNameLabel.Enabled = False
        NextButton.Enabled = True
        TitleLabel.Text = "Select any operation(s) form the left pane of Audit Log window, to generate the list of operations made in Azure AD. You can save the configured report for future use by checking the save checkbox and by entering the report name under Report Name."
        ' AuditLog has to run first, since every step below reads the fields it fills.
        If IsEdit = True Then
            AuditLog(EditTable)
            SaveReportCheckBox.Enabled = False
            ' Checking the box raises CheckedChanged, which sets Report.saveReport True and
            ' enables the name box; the next line disables the box again so the saved name cannot
            ' change.
            SaveReportCheckBox.Checked = True
            ReportNameTextBox.Enabled = False
            ReportNameTextBox.Text = EditReportName
            ' Only the count of this list is used, to index the top-level nodes by position.
            Dim TreeNodeList As New List(Of String)
            For Each item As TreeNode In ReportSelectionTree.Nodes()
                TreeNodeList.Add(item.Text)
            Next
            Dim nodeIndex As Integer
            Dim EventFoundflag As Boolean = False
            ' Each saved event checks the first child, in any group, whose Text equals it exactly;
            ' an event with no matching child is ignored. Checking a child raises AfterCheck,
            ' which updates its parent.
            For Each PresentEvent As String In EditEventList
                EventFoundflag = False
                For ListCounter = 0 To TreeNodeList.Count - 1
                    nodeIndex = 0
                    For Each node1 As TreeNode In ReportSelectionTree.Nodes(ListCounter).Nodes
                        If node1.Text = PresentEvent Then
                            ReportSelectionTree.Nodes(ListCounter).Nodes(nodeIndex).Checked = True
                            EventFoundflag = True
                            Exit For
                        End If
                        nodeIndex += 1
                    Next
                    ' The flag is reset and the group loop left, so a saved event checks at most
                    ' one child.
                    If EventFoundflag = True Then
                        EventFoundflag = False
                        Exit For
                    End If
                Next
            Next
            'To Set Previously Selected Users
            If SelectedAzureUsers.Count > 0 Then
                ' Appending to Report.SelectedUsers lets ReportSelectionProcess pass the
                ' specific-users check without reopening the user dialog, and lets
                ' CheckSelectedUser pre-tick these users.
                For user As Integer = 0 To SelectedAzureUsers.Count - 1
                    Report.SelectedUsers.Add(SelectedAzureUsers(user))
                Next
            End If
            ' Contains matches the texts the date handlers build, "On " or "Between " followed by
            ' two short dates. The combo is set first so its handler enables the right pickers,
            ' then the saved dates replace the values that handler wrote.
            If DayrangeType Is Nothing = False Then
                If DayrangeType.Contains("On") Then
                    DayRangeComboBox.SelectedItem = "On"
                    FromDatePicker.Value = ReportFromDate.Date
                    ToDatePicker.Value = ReportToDate.Date
                ElseIf DayrangeType.Contains("Between") Then
                    DayRangeComboBox.SelectedItem = "Between"
                    FromDatePicker.Value = ReportFromDate.Date
                    ToDatePicker.Value = ReportToDate.Date
                Else
                    ' Relative ranges are recomputed from today by the combo handler, so a saved
                    ' "Last 7 Days" covers the seven days before the current date, not the saved
                    ' From and To dates.
                    DayRangeComboBox.SelectedItem = DayrangeType
                End If
            End If
            If OnlyallUserFlag = True Then
                AllUsersRadio.Checked = True
            Else
                SpecificUsersRadio.Checked = True
            End If
        End If
    End Sub
#End Region

#Region "Check Save CHeckBox CHeckChanged Event"
    Private Sub SaveReportCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveReportCheckBox.CheckedChanged
        ' Keeps Report.saveReport and the name controls in step with the box.
        If SaveReportCheckBox.Checked = True Then
            ReportNameTextBox.Enabled = True
            Report.saveReport = True
            ReportNameLabel.Enabled = True
        Else
            ReportNameLabel.Enabled = False
            ReportNameTextBox.Enabled = False
            Report.saveReport = False
        End If
    End Sub
#End Region

#Region "OK Button Click Event"
    ''' <summary>
    ''' When validation fails the form stays open. Otherwise ReportName is set from the text box,
    ''' or, for an unsaved report, replaced by the current tick count as a string of digits, and the
    ''' form closes.
    ''' </summary>
    Private Sub NextButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NextButton.Click
        Dim ReportSelection = ReportSelectionProcess()
        If ReportSelection Then
            Report.ReportName = ReportNameTextBox.Text
        Else
            Exit Sub
        End If
        If SaveReportCheckBox.Checked = False Then
            Report.ReportName = DateTime.Now.Ticks.ToString()
            Me.Close()
        End If
        Me.Close()
    End Sub
#End Region

#Region "Checking Fields and Report Header Streaming"
    ''' <summary>
    ''' Checks run in a fixed order: at least one operation, then a report name for a new saved
    ''' report, then at least one user for a specific-user report. Each failure shows a two-second
    ''' balloon on the control at fault and returns False. An exception is logged and the function
    ''' returns Flag, which is still True unless a check already failed.
    ''' </summary>
    Public Function ReportSelectionProcess() As Boolean
        Dim Flag As Boolean = True
        Try
            ' Cleared so repeated Next clicks do not pile up entries.
            ReportSelectedEventList.Clear()
            ' Only second-level nodes become events; group nodes are only containers.
            For Each Node As TreeNode In ReportSelectionTree.Nodes()
                For Each subNode As TreeNode In Node.Nodes
                    If subNode.Checked = True Then
                        ' Each entry joins the child's Text and Tag with a slash, e.g. Text "A"
                        ' and Tag "B" give "A/B".
                        ReportSelectedEventList.Add(subNode.Text & "/" & subNode.Tag)
                    End If
                Next
            Next
            If ReportSelectedEventList.Count > 0 Then
                ' Replaced only when something is checked, so an empty tree leaves
                ' Report.SelectedEvents as it was.
                Report.SelectedEvents.Clear()
                For Each Report_Event As String In ReportSelectedEventList
                    Report.SelectedEvents.Add(Report_Event)
                Next
            Else
                BalloonTipHelper.IsBalloon = False
                BalloonTipHelper.Show("Check any Event from Treeview to generate Report", ReportSelectionTree, 2000)
                Flag = False
                Return False
            End If
            ' Edit mode skips these checks because the name box is locked to a name already saved.
            If SaveReportCheckBox.Checked And IsEdit = False Then
                If String.IsNullOrEmpty(ReportNameTextBox.Text) = True Then
                    BalloonTipHelper.IsBalloon = False
                    BalloonTipHelper.Show("Enter Report Name", ReportNameTextBox, 2000)
                    Flag = False
                    Return False
                End If
                ' The first test catches an empty box, this one a box holding only spaces such as
                ' "   ".
                If String.IsNullOrEmpty(ReportNameTextBox.Text.Trim) = True Then
                    BalloonTipHelper.IsBalloon = False
                    BalloonTipHelper.Show("Enter Report Name", ReportNameTextBox, 2000)
                    Flag = False
                    Return False
                End If
                'Check Report Name Already exist or not..
                Dim tblReportSettings As New DataTable
                ' Loads the saved audit log reports from ServerSettings.XML to test the new name
                ' against them.
                EVRENOManager60.Support.Common.GetDataFromXML(EVRENOManager60.Support.Common.CurrentPath("ServerSettings.XML"), tblReportSettings, "tblAuditLogSettings")
                If tblReportSettings.Rows.Count > 0 Then
                    For ReportCounter = 0 To tblReportSettings.Rows.Count - 1
                        ' Both sides are trimmed and lowered, so " Weekly " clashes with a saved
                        ' "weekly"; Report.ReportName later takes the untrimmed text.
                        If tblReportSettings.Rows(ReportCounter).Item("Report Name").ToString().ToLower = ReportNameTextBox.Text.Trim.ToLower Then
                            BalloonTipHelper.IsBalloon = False
                            BalloonTipHelper.Show("Report Name already exists", ReportNameTextBox, 2000)
                            Flag = False
                            Return False
                        End If
                    Next
                End If
            End If
            If SpecificUsersRadio.Checked = True Then
                ' Report.SelectedUsers is filled by the user dialog or by the edit restore in
                ' Load.
                If Report.SelectedUsers.Count > 0 Then
                Else
                    BalloonTipHelper.IsBalloon = False
                    BalloonTipHelper.Show("Select Users for Specific user report", ShowUsersButton, 2000)
                    Flag = False
                    Return False
                End If
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog(0, ex.Message, "AzureAuditLogReportWizard", "ReportSelectionProcess", "")
        End Try
        Return Flag
    End Function
#End Region

#Region "Cancel Button Click"
    'This Event handle Cancel Button Click and close the wizard
    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        ' Leaves ReportName Nothing, whereas Next always sets it to the typed name or a tick
        ' count.
        Report.ReportName = Nothing
        Me.Close()
    End Sub
#End Region

#Region "Selection of Report Filters(Events,Filter on Events)"
    ''' <summary>
    ''' The handler is detached while it changes checks, so its own changes do not re-enter it.
    ''' Checking a group sets every child to the same state, and changing a child leaves the group
    ''' checked only when all its siblings are checked.
    ''' </summary>
    Private Sub ReportSelectionTree_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles ReportSelectionTree.AfterCheck
        If e.Node.Parent Is Nothing Then
            'Handling is written to check all child node if user checks main node.
            Dim flag As Boolean = e.Node.Checked
            RemoveHandler ReportSelectionTree.AfterCheck, AddressOf ReportSelectionTree_AfterCheck
            For Each mynode As TreeNode In e.Node.Nodes
                mynode.Checked = flag
            Next
            AddHandler ReportSelectionTree.AfterCheck, AddressOf ReportSelectionTree_AfterCheck
        Else
            'Handling of Main node check when user checks any child node.
            RemoveHandler ReportSelectionTree.AfterCheck, AddressOf ReportSelectionTree_AfterCheck
            ' The first unchecked sibling clears the parent and stops the loop, e.g. with two of
            ' three children checked the parent ends unchecked.
            For Each mtn As TreeNode In e.Node.Parent.Nodes
                If mtn.Checked = True Then
                    e.Node.Parent.Checked = True
                    Continue For
                Else
                    e.Node.Parent.Checked = False
                    Exit For
                End If
            Next
            AddHandler ReportSelectionTree.AfterCheck, AddressOf ReportSelectionTree_AfterCheck
        End If
    End Sub
#End Region

#Region "Check Selected Users"
    ''' <summary>
    ''' Must run after DisplayDialog and before ShowDialog. It ticks column 0 of each grid row whose
    ''' column 2 equals a wanted user, using Report.SelectedUsers when it has entries and the users
    ''' restored from the saved report otherwise.
    ''' </summary>
    Public Sub CheckSelectedUser(ByRef AzureFilter As AzureFilterCriteria)
        Dim GridCount As Integer = 0
        If Report.SelectedUsers.Count > 0 Then
            If AzureFilter.GrdUserSelection.Rows.Count > 0 Then
                For Each UserName As String In Report.SelectedUsers
                    For GridString As Integer = 0 To AzureFilter.GrdUserSelection.Rows.Count - 1
                        If AzureFilter.GrdUserSelection.Rows(GridString).Cells(2).Value = UserName Then
                            AzureFilter.GrdUserSelection.Rows(GridString).Cells(0).Value = True
                            Exit For
                        End If
                    Next
                Next
            End If
        ElseIf SelectedAzureUsers.Count > 0 Then
            If AzureFilter.GrdUserSelection.Rows.Count > 0 Then
                For Each UserName As String In SelectedAzureUsers
                    For GridString As Integer = 0 To AzureFilter.GrdUserSelection.Rows.Count - 1
                        If AzureFilter.GrdUserSelection.Rows(GridString).Cells(2).Value = UserName Then
                            AzureFilter.GrdUserSelection.Rows(GridString).Cells(0).Value = True
                            Exit For
                        End If
                    Next
                Next
            End If
        End If
        ' The not-found warning covers only the Report.SelectedUsers case, and appears when no
        ' grid row ends up ticked.
        If Report.SelectedUsers.Count > 0 Then
            For CheckCount As Integer = 0 To AzureFilter.GrdUserSelection.Rows.Count - 1
                If AzureFilter.GrdUserSelection.Rows(CheckCount).Cells(0).Value = "True" Then
                    GridCount += 1
                End If
            Next
            If GridCount > 0 Then
                '' Do nothing
            Else
                MessageBox.Show("EVRENO cannot find the Specified user from the tenant you have connected. Make sure the User belongs to the tenant from which the report is created.", "Tenant Selection", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
    End Sub

#End Region

#Region "Enable/Disable Show User Button According to User Selection "
    Private Sub SpecificUsersRadio_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SpecificUsersRadio.CheckedChanged
        ' Users can only be picked for a specific-user report.
        If SpecificUsersRadio.Checked Then
            ShowUsersButton.Enabled = True
        Else
            ShowUsersButton.Enabled = False
        End If
    End Sub
#End Region

#Region "DayRange Selection Change Event"
    ''' <summary>
    ''' Each range fills both pickers and disables them, except "On", which links the To date to the
    ''' From date, and "Between", which leaves both editable. The text stored in
    ''' Report.DayRangeFilterType is built after the branch.
    ''' </summary>
    Private Sub DayRangeComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DayRangeComboBox.SelectedValueChanged
        If DayRangeComboBox.SelectedItem = "On" Then
            ToDatePicker.Value = FromDatePicker.Value
            FromDatePicker.Enabled = True
            ToDatePicker.Enabled = False
        ElseIf DayRangeComboBox.SelectedItem = "Between" Then
            FromDatePicker.Enabled = True
            ToDatePicker.Enabled = True
        ElseIf DayRangeComboBox.SelectedItem = "Today" Then
            FromDatePicker.Value = Today
            ToDatePicker.Value = Today
            FromDatePicker.Enabled = False
            ToDatePicker.Enabled = False
        ElseIf DayRangeComboBox.SelectedItem = "Yesterday" Then
            FromDatePicker.Value = Today.AddDays(-1)
            ToDatePicker.Value = Today.AddDays(-1)
            FromDatePicker.Enabled = False
            ToDatePicker.Enabled = False
        ElseIf DayRangeComboBox.SelectedItem = "Last 7 Days" Then
            ' Today minus seven through today spans eight calendar days.
            FromDatePicker.Value = Today.AddDays(-7)
            ToDatePicker.Value = Today
            FromDatePicker.Enabled = False
            ToDatePicker.Enabled = False
        ElseIf DayRangeComboBox.SelectedItem = "This Week" Then
            Dim st As System.DayOfWeek = System.DayOfWeek.Sunday
            Dim oDateToday As Date = System.DateTime.Today
            Dim oDateCalculated As Date = System.DateTime.Today

            ' Walks back to the latest Sunday; on a Wednesday this is three days earlier, and on a
            ' Sunday it is today.
            Do Until (oDateCalculated.DayOfWeek = st)
                oDateCalculated = oDateCalculated.AddDays(-1)
            Loop
            FromDatePicker.Value = oDateCalculated
            ToDatePicker.Value = Today
            FromDatePicker.Enabled = False
            ToDatePicker.Enabled = False
        ElseIf DayRangeComboBox.SelectedItem = "Last Week" Then
            Dim st As System.DayOfWeek = System.DayOfWeek.Sunday
            Dim oDateToday As Date = System.DateTime.Today
            Dim oDateCalculated As Date = System.DateTime.Today

            Do Until (oDateCalculated.DayOfWeek = st)
                oDateCalculated = oDateCalculated.AddDays(-1)
            Loop
            ' From the Sunday before the latest Sunday to the Saturday just before it, e.g. on a
            ' Wednesday this is the full week ending four days ago.
            FromDatePicker.Value = oDateCalculated.AddDays(-7)
            ToDatePicker.Value = oDateCalculated.AddDays(-1)
            FromDatePicker.Enabled = False
            ToDatePicker.Enabled = False
        ElseIf DayRangeComboBox.SelectedItem = "This Month" Then
            Dim st As Date
            st = New Date(Date.Now.Year, Date.Now.Month, 1)
            Dim end1 As Date
            end1 = System.DateTime.Today
            FromDatePicker.Value = st
            ToDatePicker.Value = Today
            FromDatePicker.Enabled = False
            ToDatePicker.Enabled = False
        ElseIf DayRangeComboBox.SelectedItem = "Last Month" Then
            Dim st, end1 As Date
            ' AddMonths handles the year change, so a current month of January gives the previous
            ' December 1 through December 31.
            st = New Date(Date.Now.Year, Date.Now.Month, 1)
            st = st.AddMonths(-1)
            end1 = New Date(st.Year, st.Month, DateTime.DaysInMonth(st.Year, st.Month))
            FromDatePicker.Value = st
            ToDatePicker.Value = end1
            FromDatePicker.Enabled = False
            ToDatePicker.Enabled = False
        Else
            FromDatePicker.Enabled = False
            ToDatePicker.Enabled = False
        End If
        ' "On" and "Between" embed both dates as short dates in the current culture; every other
        ' range stores just its name.
        If DayRangeComboBox.SelectedItem = "On" Then
            Report.DayRangeFilterType = "On " & FromDatePicker.Value.ToShortDateString & " - " & ToDatePicker.Value.ToShortDateString
        ElseIf DayRangeComboBox.SelectedItem = "Between" Then
            Report.DayRangeFilterType = "Between " & FromDatePicker.Value.ToShortDateString & " - " & ToDatePicker.Value.ToShortDateString
        Else
            Report.DayRangeFilterType = DayRangeComboBox.SelectedItem.ToString
        End If
    End Sub
#End Region

#Region "DayRange Selection from DatePicker Change Event "
    Private Sub FromDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FromDatePicker.ValueChanged
        ' In "On" mode the To picker follows, which raises its own handler, so Report.ToDate
        ' updates too.
        If DayRangeComboBox.SelectedItem = "On" Then
            ToDatePicker.Value = FromDatePicker.Value
        End If
        Report.FromDate = FromDatePicker.Value
        If DayRangeComboBox.SelectedItem = "On" Then
            Report.DayRangeFilterType = "On " & FromDatePicker.Value.ToShortDateString & " - " & ToDatePicker.Value.ToShortDateString
        ElseIf DayRangeComboBox.SelectedItem = "Between" Then
            Report.DayRangeFilterType = "Between " & FromDatePicker.Value.ToShortDateString & " - " & ToDatePicker.Value.ToShortDateString
        Else
            Report.DayRangeFilterType = DayRangeComboBox.SelectedItem.ToString
        End If
    End Sub

    Private Sub ToDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ToDatePicker.ValueChanged
        ' The filter text is rebuilt so it always shows the current picker dates.
        Report.ToDate = ToDatePicker.Value
        If DayRangeComboBox.SelectedItem = "On" Then
            Report.DayRangeFilterType = "On " & FromDatePicker.Value.ToShortDateString & " - " & ToDatePicker.Value.ToShortDateString
        ElseIf DayRangeComboBox.SelectedItem = "Between" Then
            Report.DayRangeFilterType = "Between " & FromDatePicker.Value.ToShortDateString & " - " & ToDatePicker.Value.ToShortDateString
        Else
            Report.DayRangeFilterType = DayRangeComboBox.SelectedItem.ToString
        End If
    End Sub
#End Region

#Region "All/Specific User Event"
    Private Sub AllUsersRadio_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles AllUsersRadio.CheckedChanged

        ' Checking All Users also unchecks SpecificUsersRadio, whose handler then disables the
        ' user button.
        If AllUsersRadio.Checked Then
            Report.AllUsers = True
        Else
            Report.AllUsers = False
        End If


    End Sub

#End Region

#Region "Spliting selected users to get users sid from comibined string"
    ''' <summary>
    ''' Splits on "?" and drops empty pieces, appending to Listobj without clearing it, e.g. "a?b??"
    ''' adds "a" and "b".
    ''' </summary>
    Protected Sub SplitIntoList(ByVal UserSid As String, ByRef Listobj As List(Of String))

        Dim strName As String = UserSid
        Dim strArray() As String = strName.Split("?"c)
        Dim i As String
        For Each i In strArray
            If i = "" Then
            Else
                Listobj.Add(i)
            End If
        Next
    End Sub
#End Region

#Region "Reading the saved report in edit mode"
    ''' <summary>
    ''' Reads the row of EditReportName from the saved tblAuditLogSettings table into the fields that
    ''' the edit branch of Form Load applies.
    ''' </summary>
    Private Sub AuditLog(ByVal SettingsTable As DataTable)
        For Each row As DataRow In SettingsTable.Rows
            ' The name must match exactly, case included; the first matching row wins, and with no
            ' match every field keeps its default.
            If row("Report Name").ToString() = EditReportName Then
                SplitIntoList(row("Selected Events").ToString(), EditEventList)
                SplitIntoList(row("Selected Users").ToString(), SelectedAzureUsers)
                DayrangeType = row("DateRange FilterName").ToString()
                ReportFromDate = ConvertoDateTime(row("From Date").ToString())
                ReportToDate = ConvertoDateTime(row("To Date").ToString())
                OnlyallUserFlag = (row("User FilterName").ToString() = Boolean.TrueString)
                Exit For
            End If
        Next
    End Sub
#End Region

#Region "Function to convert Date from string"
    ''' <summary>
    ''' Empty text gives Nothing, which is Date.MinValue; other text is parsed with the current
    ''' culture and throws FormatException when it cannot be read.
    ''' </summary>
    Public Function ConvertoDateTime(ByVal DateinString As String) As Date
        If String.IsNullOrEmpty(DateinString) = True Then
            Return Nothing
        Else
            Return Convert.ToDateTime(DateinString, System.Globalization.CultureInfo.CurrentCulture())
        End If
    End Function
#End Region

#Region "ShowList of Azure Users according to selected radio Button"
    Private Sub ShowUsersButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowUsersButton.Click
        Try
            ' With no tenant or user name configured, the connection manager is shown first, and
            ' the user list opens only if the connection is set up when it closes.
            If (String.IsNullOrEmpty(ReportFunctions.AzureTenantName) = True) Or (String.IsNullOrEmpty(ReportFunctions.AzureUserName) = True) Then
                'Showing the Domain Manager Window to let User First Configure Connection
                Dim ObjDMWindow As DomainSelectionInfo = New DomainSelectionInfo
                Dim MyDomainManager As frmConnectionManager = New frmConnectionManager
                MyDomainManager.lblDescription.Text = String.Empty
                MyDomainManager.lblDescription.Text = "Use this Configuration Settings to manage Azure AD through EVRENO. Click Add to add a new Azure AD Tenant. Select an Azure AD Tenant in the list to Edit/Delete connection and connect to Azure AD."
                MyDomainManager.DomainSelectionObject = ObjDMWindow
                ' Removes these three nodes from the connection manager's tree before it is shown.
                MyDomainManager.TvwADReportConfiguration.Nodes.Remove(MyDomainManager.TvwADReportConfiguration.Nodes("ADReport"))
                MyDomainManager.TvwADReportConfiguration.Nodes.Remove(MyDomainManager.TvwADReportConfiguration.Nodes("EMailSettings"))
                MyDomainManager.TvwADReportConfiguration.Nodes.Remove(MyDomainManager.TvwADReportConfiguration.Nodes("ProfileManager"))
                MyDomainManager.SelectedNode = "AzureADReport"
                MyDomainManager.TvwADReportConfiguration.Select()
                MyDomainManager.ShowDialog()
                MyDomainManager.Dispose()
                ' Checked again because the manager may be closed without configuring a
                ' connection.
                If (String.IsNullOrEmpty(ReportFunctions.AzureUserName) = True) Or (String.IsNullOrEmpty(ReportFunctions.AzureTenantName) = True) Then
                    Exit Sub
                Else
                    Dim AzureFilter As New AzureFilterCriteria
                    Try
                        AzureFilter.UserName = ReportFunctions.AzureUserName
                        Me.Cursor = Cursors.WaitCursor
                        ' Order matters: DisplayDialog runs under the wait cursor, then
                        ' CheckSelectedUser pre-ticks rows, then the dialog is shown modally.
                        AzureFilter.DisplayDialog()
                        CheckSelectedUser(AzureFilter)
                        Me.Cursor = Cursors.Default
                        AzureFilter.ShowDialog()
                        ' An empty selection keeps the previous Report.SelectedUsers.
                        If AzureFilter.ListofSelectedUser.Count > 0 Then
                            Report.SelectedUsers = AzureFilter.ListofSelectedUser
                        End If
                    Finally
                        Me.Cursor = Cursors.Default
                        AzureFilter.Dispose()
                    End Try
                End If
            Else
                ' With a connection already configured, the user dialog opens directly through the
                ' same steps.
                Dim AzureFilter As New AzureFilterCriteria
                Try
                    AzureFilter.UserName = ReportFunctions.AzureUserName
                    Me.Cursor = Cursors.WaitCursor
                    AzureFilter.DisplayDialog()
                    CheckSelectedUser(AzureFilter)
                    Me.Cursor = Cursors.Default
                    AzureFilter.ShowDialog()
                    If AzureFilter.ListofSelectedUser.Count > 0 Then
                        Report.SelectedUsers = AzureFilter.ListofSelectedUser
                    End If
                Finally
                    Me.Cursor = Cursors.Default
                    AzureFilter.Dispose()
                End Try
            End If
        Catch ex As Exception
            StartupHelpers.WriteToLog(0, ex.Message, "Azure Audit Log Report Wizard", "BtnShow_Click", "")
        End Try
    End Sub

#End Region

End Class
End Namespace
