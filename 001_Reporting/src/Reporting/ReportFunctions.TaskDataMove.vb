Namespace Reporting
Partial Module ReportFunctions

    Public Function IsValidDayofMonth(ByRef strMonthsSel As String, ByRef strDayofMonth As Short) As Boolean
        Dim i As Short
        Dim valid As Boolean
        Dim ls_sel_month() As String
        Dim Max_loop As Short
        Dim strdate() As String

        valid = False
        ' A blank month list returns False with no message, because the return value is never set
        ' on this path.
        If Len(Trim(strMonthsSel)) = 0 Then
            Exit Function
        End If

        valid = True
        ' Months are separated by "|", and each entry is trimmed before use.
        ls_sel_month = Split(strMonthsSel, "|")
        Max_loop = UBound(ls_sel_month)

        'loop thru' from the starting month until we find a month that's valid for this day. When we find a month that is valid for this
        'loop we leave the loop. It doesn't matter that a day does not occur in a specific month; as long as it occurs in one of the 
        'months that we are searching over it would return True

        For i = 0 To Max_loop
            ReDim strdate(4)
            strdate(0) = strDayofMonth
            strdate(1) = "/"
            strdate(2) = Trim(ls_sel_month(i))
            strdate(3) = "/"
            strdate(4) = Year(Now)
            ' The test string is day/month/current year. For example, day 30 with "2|3" fails
            ' February but passes March, and day 29 with "2" alone passes only in a leap year.
            If IsDate(strdate(0) & strdate(1) & strdate(2) & strdate(3) & strdate(4)) Then
                Exit For
            End If
        Next

        ' If no month matched, the loop ran to the end and left i at UBound + 1.
        If i > UBound(ls_sel_month) Then
            valid = False
            MsgBox("The day of the month specified does not occur in any of the months specified.", MsgBoxStyle.Exclamation, "EVRENO")
        End If
        IsValidDayofMonth = valid
    End Function
    Public Sub MoveDataForTask(ByVal MoveDataTo As ReportConstants.TaskDataMoveTarget, ByRef ScheduledTaskInfo As ReportTaskState)
        Dim strWorkFileTo As String
        Dim strWorkFileFrom As String
        Dim strTaskName As String

        Cursor.Current = Cursors.WaitCursor


        ' The direction only swaps source and destination files. The same five copies run either
        ' way.
        If MoveDataTo = ReportConstants.TaskDataMoveTarget.MoveTaskDataToTempDatabase Then
            'move the values from the "master" info structure to the work structure
            strWorkFileFrom = EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src")
            strWorkFileTo = EVRENOManager60.Support.Common.CurrentPath("EVRENOTmpScheduleInfo.ark")
        Else
            'move values from the work structure to the actual structure
            strWorkFileFrom = EVRENOManager60.Support.Common.CurrentPath("EVRENOTmpScheduleInfo.ark")
            strWorkFileTo = EVRENOManager60.Support.Common.CurrentPath("EVRENOSettings.src")
        End If
        ' Each copy step is limited to this task's entries by its name.
        strTaskName = ScheduledTaskInfo.TaskName
        MoveExportSettingsForTask(MoveDataTo, strWorkFileFrom, strWorkFileTo, strTaskName)
        CopyScheduledHosts(MoveDataTo, strWorkFileFrom, strWorkFileTo, strTaskName)
        CopyScheduledReports(MoveDataTo, strWorkFileFrom, strWorkFileTo, strTaskName)
        CopyBuiltinReportSettings(MoveDataTo, strWorkFileFrom, strWorkFileTo, strTaskName)
        ReplaceTaskReportFields(MoveDataTo, strWorkFileFrom, strWorkFileTo, strTaskName)

        'change the cursor
        Cursor.Current = Cursors.Default
    End Sub
End Module
End Namespace
