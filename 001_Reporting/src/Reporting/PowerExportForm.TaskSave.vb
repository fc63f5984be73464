' Turns the schedule wizard's controls into a saved task, checks the task name and schedule,
' filters task-name keystrokes and fills the summary grid. TrySaveTask picks the schedule type
' from the schedule combo's text, copies interval, day and start-time values from the matching
' controls into the TaskSchedule it is given by reference, and hands that object to
' ReportFunctions.SaveTask. ValidateTaskInput returns True only when every check passes.
' UpdateReportSelection resets the summary grid and labels, then adds rows through AddReportRow,
' ExportTreeNodes or FillExportGrid depending on the report type, with AddReportRow taking its
' path, format and mail columns from _exportSettings.
Imports Microsoft.VisualBasic.Compatibility.VB6

Namespace Reporting
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

#Region "Private functions/Subs"
    'To create the New scheduler task
    Private Function TrySaveTask(ByRef MachineName As String, ByRef oTaskInfo As TaskSchedule) As Boolean
        ' Any runtime error in the body is skipped and execution goes on with the next statement,
        ' so a failed control read leaves that property as it was and SaveTask is still reached;
        ' if SaveTask itself raises, result keeps its initial False.
        On Error Resume Next
        Err.Clear()
        Dim result As Boolean = False

        ' RunAs is overwritten only when the user name box has text; otherwise the value the
        ' caller already put in oTaskInfo is kept.
        If UserNameTextBox.Text <> "" Then
            oTaskInfo.RunAs = Trim(UserNameTextBox.Text)
        End If

        ' Matching is on the displayed text, so these strings must equal the combo items exactly;
        ' any other text leaves ScheduleType unchanged.
        Select Case cboScheduleTask.Text
            Case "Daily"
                oTaskInfo.ScheduleType = ScheduledTaskType.Daily
                oTaskInfo.Interval = UDDay.Value
            Case "Weekly"
                Dim strRunOnce As String = ""
                Dim days As Object

                'To get the day of the week
                days = ReportFunctions.GetWeekDayNames()
                ' Not binds more loosely than =, so this reads Not (IsNothing(days) = True) and
                ' the block runs only when a day list came back.
                If Not IsNothing(days) = True Then
                    ' Checkbox n maps to days(n), so chkday0 to chkday6 must follow the same order
                    ' as GetWeekDayNames; each checked day appends its name and a " | " separator.
                    If chkday0.CheckState = CheckState.Checked Then
                        strRunOnce = strRunOnce & days(0) & " | "
                    End If
                    If chkday1.CheckState = CheckState.Checked Then
                        strRunOnce = strRunOnce & days(1) & " | "
                    End If
                    If chkday2.CheckState = CheckState.Checked Then
                        strRunOnce = strRunOnce & days(2) & " | "
                    End If
                    If chkday3.CheckState = CheckState.Checked Then
                        strRunOnce = strRunOnce & days(3) & " | "
                    End If
                    If chkday4.CheckState = CheckState.Checked Then
                        strRunOnce = strRunOnce & days(4) & " | "
                    End If
                    If chkday5.CheckState = CheckState.Checked Then
                        strRunOnce = strRunOnce & days(5) & " | "
                    End If
                    If chkday6.CheckState = CheckState.Checked Then
                        strRunOnce = strRunOnce & days(6) & " | "
                    End If
                    days = Nothing
                End If

                ' Drops the last three characters, the trailing " | ", and upper-cases the rest:
                ' Monday and Friday checked give "Monday | Friday | " and then "MONDAY | FRIDAY".
                ' With no day checked the length is -3, Left raises, the error is skipped and
                ' strRunOnce stays empty.
                strRunOnce = UCase(Strings.Left(strRunOnce, Len(strRunOnce) - 3))

                oTaskInfo.ScheduleType = ScheduledTaskType.Weekly
                oTaskInfo.Interval = WeekUpDown.Value
                ' The joined day list is carried to SaveTask in MaxIntervalValue.
                oTaskInfo.MaxIntervalValue = strRunOnce
            Case "Monthly"
                '''''''''''''''''''''
                'Monthly based on Day 
                '''''''''''''''''''''
                If OptDay.Checked = True Then
                    oTaskInfo.ScheduleType = ScheduledTaskType.Monthly
                    oTaskInfo.Interval = UDMonthDay.Value

                Else
                    '''''''''''''''''''''
                    'Monthly based on First, Second, Third, Fourth Sat etc...
                    '''''''''''''''''''''
                    oTaskInfo.ScheduleType = ScheduledTaskType.MonthWeekDay
                    ' Zero-based SelectedIndex values are stored, so the order of the items in
                    ' cboday and WeekComboBox defines what each number means.
                    oTaskInfo.RunWeek = cboday.SelectedIndex
                    oTaskInfo.WeekDays = WeekComboBox.SelectedIndex

                End If
            Case "Once"
                oTaskInfo.ScheduleType = ScheduledTaskType.Once
            Case "At System startup"
                oTaskInfo.ScheduleType = ScheduledTaskType.OnStartUp
            Case "At Logon"
                oTaskInfo.ScheduleType = ScheduledTaskType.OnLogOn
            Case "When idle"
                oTaskInfo.ScheduleType = ScheduledTaskType.WhenIdle
                oTaskInfo.Interval = UDMin.Value

        End Select

        ' Chosen by position, not text: only the first four combo items get a start time, and
        ' other schedules keep whatever StartTime oTaskInfo already held.
        Select Case cboScheduleTask.SelectedIndex
            Case 0, 1, 2, 3
                'Get the starttime and save it
                oTaskInfo.StartTime = Format(RunDatePicker.Value, "HH:mm")

        End Select

        ' The return value is SaveTask's own result.
        result = ReportFunctions.SaveTask(MachineName, oTaskInfo)
        Return result
    End Function
    'To validate the task name and the schedule settings
    Private Function ValidateTaskInput(ByVal strTab As String, ByVal strType As String) As Boolean
        Dim blnMoveNextTab As Boolean = False
        Dim result As Boolean
        result = False
        Select Case strType
            Case "Create"
                ' Exit Function returns the function's implicit value, which is False, not the
                ' local result.
                If ReportFunctions.IsTaskNameValid(strTab, "Create") = False Then Exit Function
        End Select

        If cboScheduleTask.Text = "Monthly" Then

            If OptDay.Checked = True Then
                ' The chosen day of month is checked against the selected months, passed as a
                ' string.
                If ReportFunctions.IsValidDayofMonth(CStr(ProfileCredentials.SelectedMonths), UDMonthDay.Value) = False Then
                    Exit Function
                End If
            End If

        ElseIf cboScheduleTask.Text = "Weekly" Then
            Dim strRunDay As String = String.Empty

            'To get the day of the week
            If chkday0.CheckState = CheckState.Checked Then
                ' Only whether the string is empty matters later; each checked box adds the first
                ' three letters of its caption.
                strRunDay &= Strings.Left(chkday0.Text, 3) + ", "
            End If
            If chkday1.CheckState = CheckState.Checked Then
                strRunDay &= Strings.Left(chkday1.Text, 3) + ", "
            End If
            If chkday2.CheckState = CheckState.Checked Then
                strRunDay &= Strings.Left(chkday2.Text, 3) + ", "
            End If
            If chkday3.CheckState = CheckState.Checked Then
                strRunDay &= Strings.Left(chkday3.Text, 3) + ", "
            End If
            If chkday4.CheckState = CheckState.Checked Then
                strRunDay &= Strings.Left(chkday4.Text, 3) + ", "
            End If
            If chkday5.CheckState = CheckState.Checked Then
                strRunDay &= Strings.Left(chkday5.Text, 3) + ", "
            End If
            If chkday6.CheckState = CheckState.Checked Then
                strRunDay &= Strings.Left(chkday6.Text, 3) + ", "
            End If

            ' No checked day leaves the string empty, so a warning is shown and False is returned.
            If String.IsNullOrEmpty(strRunDay) Then
                MsgBox("Invalid weekly task. Ensure one or more days are checked", MsgBoxStyle.Exclamation, "EVRENO")
                Exit Function
            End If

        End If

        blnMoveNextTab = True
        result = blnMoveNextTab
        Return result
    End Function
#End Region

#Region "Form events"
    Private Sub OnRunAsTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UserNameTextBox.TextChanged
        ' Editing the run-as name sets the stored password to "."; Next is enabled only while the
        ' name box is not empty.
        If ProfileCredentials IsNot Nothing Then ProfileCredentials.Password = "."
        cmdNext.Enabled = Len(UserNameTextBox.Text) > 0
    End Sub
    ''' <summary>
    ''' Has no Handles clause and an empty body.
    ''' </summary>
    Private Sub OnIgnoredEvent(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub
    Private Sub OnTaskNameKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtTaskName.KeyPress
        ' Backspace (8), space (32), letters, digits and underscore are kept. The range tests use
        ' the upper-cased copy, so lower-case letters pass too, and the character written back is
        ' the original, so its case is kept.
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        Dim strKey As String = UCase(Chr(KeyAscii))

        'accepted characters
        If KeyAscii = 8 Then
        ElseIf KeyAscii = 32 Then
        ElseIf strKey >= "A" And strKey <= "Z" Then
        ElseIf strKey >= "0" And strKey <= "9" Then
        ElseIf strKey = "_" Then
        Else
            ' A zero code marks a rejected key; setting Handled stops it from reaching the text
            ' box.
            KeyAscii = 0
        End If

        e.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

#End Region

#Region "Form Controls event"
    ''' <summary>
    ''' Azure reports are handled first and add one row for the selected tree node under the name in
    ''' txtServerName; all other types set their label and then choose how the tree selection
    ''' reaches the grid.
    ''' </summary>
    Private Sub UpdateReportSelection(ByVal eRptType As EVRENOManager60.Support.Common.ReportTypeEnum)

        If gTaskSettings.IsAzureReport Then
            InitializeSummaryGrid()
            lblTaskName.Text = Trim(TxtTaskName.Text)
            lblRunAs.Text = Trim(UserNameTextBox.Text)
            txtSchedule.Text = lblSelected.Text
            If eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.AzureUserReport Then
                lblReportType.Text = "Azure User Report"
            ElseIf eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.AzureGroupReport Then
                lblReportType.Text = "Azure Group Report"
            ElseIf eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.AzureContactReport Then
                lblReportType.Text = "Azure Contact Report"
            ElseIf eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.AzureDomainReport Then
                lblReportType.Text = "Azure Domain Report"
            ElseIf eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.AzureRolesReport Then
                lblReportType.Text = "Azure  Roles Report"
            ElseIf eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.AzureTenantInfoReport Then
                lblReportType.Text = "Azure Tenant Information"
            ElseIf eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.AzureAuditLogReport Then
                lblReportType.Text = "Azure Audit Log"
            End If

            ' The parentheses pass SelectedNode as a value, so the ByRef parameter gets its own
            ' copy of the reference and cannot reassign the tree's property.
            AddReportRow(Me.grdSummary, txtServerName.Text, (Me.tvwReports.SelectedNode))
            Exit Sub
        End If

        InitializeSummaryGrid()
        lblTaskName.Text = Trim(TxtTaskName.Text)
        lblRunAs.Text = Trim(UserNameTextBox.Text)
        If eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectReport Then
            lblReportType.Text = "Object Report"
        ElseIf eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.CustomReport Then
            lblReportType.Text = "Custom Report"
        ElseIf eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedForestReport Then
            lblReportType.Text = "Forest Report"
        ElseIf eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedPermissionsReport Then
            lblReportType.Text = "Permissions Report"
        ElseIf eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedBuiltinReport Then
            lblReportType.Text = "Built-in Report"
        ElseIf eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedADSummary Then
            lblReportType.Text = "AD Summary Report"
        ElseIf eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.QuickReport Then
            lblReportType.Text = "Quick Report"
        ElseIf eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeCustomLDAPQueries Then
            lblReportType.Text = "Custom LDAP Queries"
        ElseIf eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeTerminalServicesReport Then
            lblReportType.Text = "Terminal Services Report"
        ElseIf eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.AzureUserReport Then
            lblReportType.Text = "Azure User Report"
        ElseIf eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.AzureGroupReport Then
            lblReportType.Text = "Azure Group Report"
        ElseIf eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.AzureContactReport Then
            lblReportType.Text = "Azure Contact Report"
        ElseIf eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.AzureDomainReport Then
            lblReportType.Text = "Azure Domain Report"
        ElseIf eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.AzureRolesReport Then
            lblReportType.Text = "Azure  Roles Report"
        ElseIf eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.AzureTenantInfoReport Then
            lblReportType.Text = "Azure Tenant Information"
        ElseIf eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.AzureAuditLogReport Then
            lblReportType.Text = "Azure Audit Log"
        End If

        txtSchedule.Text = lblSelected.Text

        ' Every type except Permissions, Built-in and Terminal Services exports the tree nodes for
        ' DomainControllerName. Permissions and Terminal Services add only the selected node.
        ' Built-in depends on ReportObjectKind, and a kind other than object or security adds no
        ' rows.
        If eRptType <> EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedPermissionsReport And eRptType <> EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedBuiltinReport And eRptType <> EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeTerminalServicesReport Then
            ExportTreeNodes(Me.grdSummary, DomainControllerName, Me.tvwReports, eRptType)
        ElseIf eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedPermissionsReport Or eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeTerminalServicesReport Then
            'If Report is a permission report or Terminal Service Report then the selected node is added.
            FillExportGrid(Me.grdSummary, DomainControllerName, (Me.tvwReports.SelectedNode))
        ElseIf eRptType = EVRENOManager60.Support.Common.ReportTypeEnum.ReportTypeObjectBasedBuiltinReport Then
            'If Report is Built In Report then the report level decides how the
            'selected items in the treeview are added

            If ReportObjectKind = ReportConstants.BuiltinReportType.BuiltinReportTypeObject Then
                ExportTreeNodes(Me.grdSummary, DomainControllerName, Me.tvwReports, eRptType)
            ElseIf ReportObjectKind = ReportConstants.BuiltinReportType.BuiltinReportTypeSecurity Then
                FillExportGrid(Me.grdSummary, DomainControllerName, (Me.tvwReports.SelectedNode))
            End If
        End If

    End Sub
    Private Sub AddReportRow(ByRef gridObj As DataGridView, ByRef strReportName As String, ByRef obj As Object)
        Dim intTextHeight As Single
        Dim strText As String
        Dim strReportPath As String
        ' With the timestamp-folder option on, the task name becomes a subfolder, and a backslash
        ' is inserted only when missing: "D:\Out" and "D:\Out\" with task "Nightly" both give
        ' "D:\Out\Nightly". With the option off the export path is used unchanged.
        If _exportSettings.ExportToTimeStampFolder = True Then
            If Strings.Right(_exportSettings.ExportPath, 1) <> "\" Then
                strReportPath = _exportSettings.ExportPath + "\" + Trim(TxtTaskName.Text)
            Else
                strReportPath = _exportSettings.ExportPath + Trim(TxtTaskName.Text)
            End If
        Else
            strReportPath = _exportSettings.ExportPath
        End If

        ' A Nothing node adds no row.
        If Not obj Is Nothing Then
            ' obj is late-bound, so Text is resolved at run time on whatever object was passed.
            strText = obj.Text
            intTextHeight = 0
            ' Grows the grid by one row, and every later write targets that new last row at index
            ' RowCount - 1.
            gridObj.RowCount = gridObj.RowCount + 1

            ' lblCaption is sized to the column and given the text; intTextHeight keeps the larger
            ' of itself and the label height converted back to twips.
            lblCaption.Height = TwipsToPixelsY(15)
            lblCaption.Width = gridObj.Columns(0).Width
            lblCaption.Text = strText
            intTextHeight = IIf(intTextHeight < PixelsToTwipsY(lblCaption.Height), PixelsToTwipsY(lblCaption.Height), intTextHeight)
            gridObj.Rows(gridObj.RowCount - 1).Cells(0).Value = strText

            ' Column 1 holds the name passed in, the server name for Azure rows, and column 2 the
            ' export format.
            gridObj.Rows(gridObj.RowCount - 1).Cells(1).Value = strReportName

            gridObj.Rows(gridObj.RowCount - 1).Cells(2).Value = _exportSettings.ExportFormat

            ' The path column is filled only when exporting to a file, and the mail column only
            ' when mailing the report; otherwise those cells stay blank.
            If _exportSettings.ExportReport = True Then
                lblCaption.Height = TwipsToPixelsY(15)
                lblCaption.Width = gridObj.Columns(3).Width
                lblCaption.Text = strReportPath
                intTextHeight = IIf(intTextHeight < PixelsToTwipsY(lblCaption.Height), PixelsToTwipsY(lblCaption.Height), intTextHeight)
                gridObj.Rows(gridObj.RowCount - 1).Cells(3).Value = (strReportPath)
            End If

            If _exportSettings.EmailReport = True Then
                gridObj.Rows(gridObj.RowCount - 1).Cells(4).Value = (_exportSettings.EMailToAddress)
            End If

            ' Adds 34 to the measured height, so if the conversion gives 15 the row becomes 49
            ' high.
            gridObj.Rows(gridObj.RowCount - 1).Height = intTextHeight + 4 + 30

        End If

    End Sub
#End Region


End Class
End Namespace
