' Loads a saved scheduler task into the export form, and separately prunes stale scheduled-report
' rows from a temporary database. PopulateFormFromTask first resets the schedule object to
' defaults. It then calls ReadTaskDetails, which pulls the account, schedule type, intervals,
' dates and repeat settings from a late-bound COM job scheduler into the TaskSchedule object. The
' form copies those values into its controls, choosing which controls by schedule type.
' PruneScheduledReports works on its own over an ADO connection. Both task methods use On Error
' Resume Next, so a failing COM call leaves fields at their earlier values instead of stopping the
' method.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace Reporting
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds a comma-separated list of the quoted combo box items and deletes every
    ''' tblScheduledReports row whose Report ID is not in that list, limited to one task when
    ''' sTaskName is given. With no items, nothing is deleted. Errors are logged, and control still
    ''' reaches the cleanup block.
    ''' </summary>
    Private Sub PruneScheduledReports(ByRef cboReportIDs As Object, Optional ByRef sTaskName As String = "")
        On Error GoTo ErrorHandler
        Dim i As Short
        Dim cnTemp As Object
        Dim sReportIDs As String = String.Empty
        cnTemp = Nothing
        If cboReportIDs.Items.Count > 0 Then
            For i = 0 To cboReportIDs.Items.Count - 1
                sReportIDs = sReportIDs & Quotes(cboReportIDs.Items(i)) & ","
            Next
            ' This is reached only when there is at least one item, so there is always a trailing
            ' comma to drop.
            sReportIDs = Strings.Left(sReportIDs, Len(sReportIDs) - 1)
            cnTemp = CreateObject("ADODB.Connection")
            If OpenConnection(cnTemp, EVRENOManager60.Support.Common.CurrentPath("EVRENOTmpScheduleInfo.ark")) Then
                If Not String.IsNullOrEmpty(sTaskName) Then
                    cnTemp.Execute("Delete from tblScheduledReports where [Task Name] = " & Quotes(sTaskName) & " and  [Report ID] not in (" & sReportIDs & ")", , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                Else
                    cnTemp.Execute("Delete from tblScheduledReports where [Report ID] not in (" & sReportIDs & ")", , ReportConstants.AsyncExecuteOptions.adExecuteNoRecords)
                End If

                Call CloseConnection(cnTemp)
            End If
        End If
ExitProc:
        ' This runs on both the normal and the error path, so the connection is released whichever
        ' way the method leaves.
        If Not cnTemp Is Nothing Then
            Call CloseConnection(cnTemp)
            cnTemp = Nothing
        End If
        Exit Sub
ErrorHandler:
        Call WriteToLog(Err.Number, Err.Description, "frmPowerExport", "CleanUpTempTables", "")
        Resume ExitProc
    End Sub

	''' <summary>
	''' Returns False only when loading defaults or reading the task fails, and True otherwise. If
	''' the task does not exist, the schedule controls are left untouched and IsReCreated is set to
	''' True.
	''' </summary>
	Private Function PopulateFormFromTask(ByRef sLoadTaskName As String, ByRef oScheduleDetails As TaskSchedule, Optional ByVal sProfileName As String = "", Optional ByVal sPassword As String = "") As Boolean
		On Error Resume Next
		Dim bRetVal As Boolean
		Dim bIsTaskExists As Boolean
		
		Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		
		' Defaults are loaded first, so any field the scheduler read does not set keeps its
		' default value.
		bRetVal = LoadScheduleDefaults(oScheduleDetails, "", "")
		
		If Not bRetVal Then
			PopulateFormFromTask = bRetVal
			Cursor.Current = System.Windows.Forms.Cursors.Default
			Exit Function
		End If
		
		Err.Clear()
		'   Checks for the Existence of the Task
		bIsTaskExists = IsTaskExists(sLoadTaskName)
		
		'   Gets the Task Detail in a Class Object
		bRetVal = ReadTaskDetails(sLoadTaskName, oScheduleDetails)
		
		If Not bRetVal Then
			PopulateFormFromTask = bRetVal
			Cursor.Current = System.Windows.Forms.Cursors.Default
			Exit Function
		End If
		
		'   Checks if the Task should be ReCreated or Appended
		oScheduleDetails.IsReCreated = Not bIsTaskExists
		
		'   Filling The Common Information into Controls
		TxtTaskName.Text = oScheduleDetails.TaskName
		
		'   Filling The Task Specific Information into Appropriate Controls
		
		UserNameTextBox.Text = oScheduleDetails.RunAs
		' A password stored for the run-as account replaces the task's password; an empty lookup
		' leaves the task's password as it is.
		If Not String.IsNullOrEmpty(UserNameTextBox.Text) Then
			Dim sTempPassword As String = EVRENOManager60.Support.ProfileManagerBase.GetPasswordForProfile(UserNameTextBox.Text)
			If Not String.IsNullOrEmpty(sTempPassword) Then
				oScheduleDetails.Password = sTempPassword
			End If
		End If
		
		If bIsTaskExists Then
            ' The combo index follows the schedule type, except that types 3 and above move down
            ' one. Types 2 and 3 both land on index 2, type 4 selects index 3, and type 7 selects
            ' index 6.
            cboScheduleTask.SelectedIndex = CInt(IIf(oScheduleDetails.ScheduleType < 3, oScheduleDetails.ScheduleType, oScheduleDetails.ScheduleType - 1))
            Select Case cboScheduleTask.Text
                Case "Daily"
                    UDDay.Value = oScheduleDetails.Interval
                Case "Weekly"
                    WeekUpDown.Value = oScheduleDetails.Interval
                    ' Each weekday box is checked when its caption, upper-cased with the
                    ' access-key ampersand removed, appears anywhere in the stored weekday string.
                    ' For example, a caption "&Mon" is searched for as "MON".
                    chkday0.CheckState = CInt(IIf(InStr(oScheduleDetails.MaxIntervalValue, UCase(Replace(chkday0.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked))
                    chkday1.CheckState = CInt(IIf(InStr(oScheduleDetails.MaxIntervalValue, UCase(Replace(chkday1.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked))
                    chkday2.CheckState = CInt(IIf(InStr(oScheduleDetails.MaxIntervalValue, UCase(Replace(chkday2.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked))
                    chkday3.CheckState = CInt(IIf(InStr(oScheduleDetails.MaxIntervalValue, UCase(Replace(chkday3.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked))
                    chkday4.CheckState = CInt(IIf(InStr(oScheduleDetails.MaxIntervalValue, UCase(Replace(chkday4.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked))
                    chkday5.CheckState = CInt(IIf(InStr(oScheduleDetails.MaxIntervalValue, UCase(Replace(chkday5.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked))
                    chkday6.CheckState = CInt(IIf(InStr(oScheduleDetails.MaxIntervalValue, UCase(Replace(chkday6.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked))

                Case "Monthly"
                    ' Type 2 fills the day-of-month spinner, and type 3 fills the week and weekday
                    ' combos. Each branch calls its option-changed handler directly after checking
                    ' the option and before setting those controls.
                    If oScheduleDetails.ScheduleType = 2 Then
                        OptDay.Checked = True
                        DayOptionChanged(OptDay, New System.EventArgs())
                        UDMonthDay.Value = oScheduleDetails.Interval
                        
                    Else
                        OptThe.Checked = True
                        WeekdayOptionChanged(OptThe, New System.EventArgs())
                        WeekComboBox.SelectedIndex = oScheduleDetails.RunWeek
                        cboday.SelectedIndex = oScheduleDetails.WeekDays
                    End If
                Case "Once"
                    DtpOnce.Value = oScheduleDetails.StartDate
                Case "At System startup", "At Logon"
                Case "When idle"
                    UDMin.Value = oScheduleDetails.Interval
            End Select
            ' Only indexes 0 to 3, which cover schedule types 0 to 4, carry a start time. Startup,
            ' logon and idle entries have none.
            Select Case cboScheduleTask.SelectedIndex
                Case 0, 1, 2, 3
                    RunDatePicker.Value = oScheduleDetails.StartTime
            End Select
        End If
		
		PopulateFormFromTask = True
		Cursor.Current = System.Windows.Forms.Cursors.Default
	End Function
	
	''' <summary>
	''' Fills oScheduleDetails from the first schedule of the named job. Returns False when
	''' oScheduleDetails is Nothing or the scheduler cannot be created; after a creation error,
	''' Resume Next still attempts the remaining reads.
	''' </summary>
	Private Function ReadTaskDetails(ByRef sLoadTaskName As String, ByRef oScheduleDetails As TaskSchedule) As Boolean
		
        On Error Resume Next
        Dim bRetVal As Boolean
        Dim oJobObj As Object
        Dim oScheduleMgr As Object
        Dim oSchedInfo As Object
        Dim iWeekInfo As Object
        Dim iWeekDays As Object = Nothing
        Dim iDaysInterval As Object = Nothing
        Dim iSelectedMonths As Object = Nothing
        Dim iMonthlyDoWInfo As Object = Nothing

        iWeekInfo = Nothing

        bRetVal = True
		
		If oScheduleDetails Is Nothing Then
			bRetVal = False
			Exit Function
		End If
		
		Err.Clear()
		
		oScheduleMgr = CreateObject("EVRENOScheduleMgr.JobScheduler")
		oScheduleMgr.ScheduleHandle = "EVRENOScheduleMgrLIB_1286"
		
		' Under Resume Next a failed creation only sets Err, so it is logged here and the result
		' is marked False. Later calls on oScheduleMgr then fail without raising.
		If Err.Number Then
            WriteToLog(Err.Number, Err.Description, "ModGlob", "GetTaskDetails", "")
            Err.Clear()
            bRetVal = False
		End If
		
		oScheduleDetails.TaskName = sLoadTaskName
		
		oJobObj = oScheduleMgr.Job(sLoadTaskName)
		oSchedInfo = oJobObj.Schedule(1)
		
		oScheduleDetails.RunAs = oJobObj.Account
		
		oScheduleDetails.ScheduleType = oSchedInfo.ScheduleType
		
		' Each schedule type fills its own output parameters. Type 0 gives the day interval; 1
		' gives the interval and weekday string; 2 gives the day and months; 3 gives the week,
		' weekday and months; 4 gives the start date; and 7 gives the idle minutes plus a second
		' value stored as MaxIntervalValue.
		Select Case oSchedInfo.ScheduleType
			
			Case 0
				oSchedInfo.GetDaysInterval(oScheduleDetails.Interval)
			Case 1
				oSchedInfo.GetWeekInfo(iDaysInterval, iWeekDays)
				oScheduleDetails.Interval = iDaysInterval
				oScheduleDetails.MaxIntervalValue = iWeekDays
				'For Monthly Task
				
			Case 2
				oSchedInfo.GetMonthlyDateInfo(iDaysInterval, iSelectedMonths)
				oScheduleDetails.Interval = iDaysInterval
				oScheduleDetails.SelectedMonths = iSelectedMonths
				
			Case 3
				oSchedInfo.GetMonthlyDOWInfo(iWeekInfo, iMonthlyDoWInfo, iSelectedMonths)
				oScheduleDetails.RunWeek = iWeekInfo
				oScheduleDetails.WeekDays = iMonthlyDoWInfo
				oScheduleDetails.SelectedMonths = iSelectedMonths
				
			Case 4
				oScheduleDetails.StartDate = NormalizeDate(oSchedInfo.StartDate)
				
			Case 5, 6
                '   -- Nothing to do
				
			Case 7
				oJobObj.GetTaskIdleTime(iDaysInterval, iSelectedMonths)
				oScheduleDetails.Interval = iDaysInterval
				oScheduleDetails.MaxIntervalValue = iSelectedMonths
		End Select
		
		' Types 0 to 4 carry a date range and repeat settings. Every other type has none, so its
		' end date and repeat flags are set off.
		Select Case oSchedInfo.ScheduleType
			
			Case 0, 1, 2, 3, 4
                oScheduleDetails.StartDate = VB6.Format(oSchedInfo.StartDate, "MM/dd/yyyy")
                oScheduleDetails.EndDate = VB6.Format(oSchedInfo.EndDate, "MM/dd/yyyy")
                ' Combines the raw start date and time into one string, which PopulateFormFromTask
                ' later assigns to RunDatePicker.
                oScheduleDetails.StartTime = oSchedInfo.StartDate & " " & oSchedInfo.StartTime

                ' An empty end date from the scheduler is taken to mean that no end date was
                ' chosen.
                oScheduleDetails.EndDateSelected = (oSchedInfo.EndDate <> "")

                oSchedInfo.GetRepeatTask(iDaysInterval, iWeekDays, oScheduleDetails.RepeatFlag)
				oScheduleDetails.RepeatCount = iDaysInterval
				oScheduleDetails.RepeatDuration = iWeekDays
				
				' Repeating counts as on only when both the count and the duration are non-zero.
				' For example, a count of 5 with a duration of 0 gives False.
				oScheduleDetails.RepeatTask = (oScheduleDetails.RepeatCount <> 0 And oScheduleDetails.RepeatDuration <> 0)
				
			Case Else
				oScheduleDetails.EndDateSelected = False
				oScheduleDetails.RepeatTask = False
		End Select
		
		oSchedInfo = Nothing
		oJobObj = Nothing
		oScheduleMgr = Nothing
		oScheduleMgr = Nothing
		
		ReadTaskDetails = bRetVal
		
    End Function
End Class
End Namespace
