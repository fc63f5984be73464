' Creates, updates and queries scheduled tasks through a late-bound job-scheduler COM component,
' using the values held in a TaskSchedule. Each function creates its own scheduler instance by
' ProgID and assigns the same ScheduleHandle string right after creation, so no scheduler object
' is kept between calls. Errors are handled with On Error Resume Next. Err.Number is checked after
' groups of calls, and failures are written through WriteToLog or shown in a message box.
' GetDefaultSchedule fills a TaskSchedule with starting values, IsTaskNameValid and IsTaskExists
' look a name up through Job, and SaveTask writes the account, program and trigger of a task
' before committing it.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices

Namespace Reporting
Partial Module ReportFunctions
#Region "Function in this part:"
    '    GetDefaultSchedule
    '    IsTaskExists
    '    IsTaskNameValid
    '    SaveTask
#End Region

    ''' <summary>
    ''' Returns True only when every step and the final commit succeed. When strMode is "Create" the
    ''' task is added first; in any other mode an existing task is opened by its name.
    ''' </summary>
    Public Function SaveTask(ByRef strMode As String, ByRef ATaskInfo As TaskSchedule) As Boolean

        ' A failing call does not stop execution, and Err.Number stays set until cleared, so each
        ' later check catches a failure from any line of the block before it, not only from the
        ' last line.
        On Error Resume Next

        Dim objScheduleHandle As Object
        Dim objSchedule As Object
        Dim intInterval As Integer
        Dim vInterval As Object
        Dim vMaxInterval As Object
        Dim vSelMonths As Object
        Dim strColumnVal As String
        Dim intWeekNumber As Integer
        Dim bResult As Boolean

        'Initialize
        bResult = True

        'Clear the Err object
        Err.Clear()

        'create the schedule component instance

        objScheduleHandle = CreateObject("ARKADSCHEDULEMGR.JobScheduler")
        ' If the component cannot be created, nothing else can be called, so the error is logged,
        ' the default cursor is restored and the function returns False.
        If Err.Number Then
            WriteToLog(Err.Number, Err.Description, "ModGlob", "SaveTask", "")
            System.Windows.Forms.Cursor.Current = Cursors.Default
            bResult = False
            Exit Function
        Else
        End If

        ' Set before any task call, with the same value that every function in this module uses.
        objScheduleHandle.ScheduleHandle = "EVRENOScheduleMgrLIB_1286"

        'in the case of create mode, add a new task in the list of schedule tasks
        If strMode = "Create" Then
            strColumnVal = ATaskInfo.TaskName
            ' Only Create mode adds the task; both modes then reach it through EditTask with the
            ' same name.
            objScheduleHandle.AddTask(ATaskInfo.TaskName)
            If Err.Number Then
                WriteToLog(Err.Number, Err.Description, "ModGlob", "SaveTask", "")
                System.Windows.Forms.Cursor.Current = Cursors.Default
                bResult = False
                Exit Function
            Else
            End If
        End If

        objSchedule = objScheduleHandle.EditTask(ATaskInfo.TaskName)

        'Task run information
        'set the run option to run as the Windows User
        If ATaskInfo.RunAs <> "" Then
            'if password is not saved and the account is not SYSTEM
            'then do not save the account information
            'Although this wouldn'thappen as the password for all the accounts
            'and TaskRunAsUser has to be specified
            If Not (ATaskInfo.Password = ".") And Len(Trim(ATaskInfo.Password)) > 0 Then
                ' Account and password are written only when the password is non-blank and is not
                ' exactly "."; otherwise the task keeps the account it already has.
                objSchedule.Account = ATaskInfo.RunAs  'the username and password should be passed as it is entered
                strColumnVal = ATaskInfo.RunAs
                objSchedule.Password = ATaskInfo.Password
                strColumnVal = ATaskInfo.Password
            End If
        End If

        If strMode = "Create" Or ATaskInfo.IsReCreated Then
            ' The program path and parameters are written only on creation or when IsReCreated is
            ' set, so a plain edit leaves the existing program untouched.
            objSchedule.ApplicationName = ProgramFilePath("EVRENOSchedule.Exe", True)
            objSchedule.Parameters = ATaskInfo.TaskParameters
        End If

        ' Stop if the task could not be opened or its account or program could not be set.
        If Err.Number Then
            WriteToLog(Err.Number, Err.Description, "ModGlob", "SaveTask", "")
            System.Windows.Forms.Cursor.Current = Cursors.Default
            bResult = False
            Exit Function
        End If

        'clear the Err object
        Err.Clear()

        Dim vDateTime As Object
        ' Every trigger setting below goes through this schedule object. The account and program
        ' settings above go through objSchedule.
        vDateTime = objSchedule.EditSchedule(1)
        'Task Schedule Information
        Select Case ATaskInfo.ScheduleType
            ' ScheduleType picks the call that shapes the trigger: 0 sets a day interval, 1 sets a
            ' week interval plus MaxIntervalValue, and 2 and 3 set monthly triggers limited to
            ' SelectedMonths. Types 4 to 6 only set the type, and 7 also sets an idle time. Values
            ' outside 0 to 7 set nothing here.
            Case 0
                vDateTime.SetDaysInterval(ATaskInfo.Interval)
                vInterval = ATaskInfo.Interval

            Case 1
                vDateTime.SetWeekInfo(ATaskInfo.Interval, ATaskInfo.MaxIntervalValue)
                vInterval = ATaskInfo.Interval
                vMaxInterval = ATaskInfo.MaxIntervalValue

            Case 2
                ' CInt uses banker's rounding, so an Interval of 2.5 becomes 2 and 3.5 becomes 4.
                intInterval = CInt(ATaskInfo.Interval)
                vSelMonths = ATaskInfo.SelectedMonths
                vDateTime.SetMonthlyDateInfo(intInterval, vSelMonths)

            Case 3
                ' The variable names are crossed here: WeekDays is passed as the first argument
                ' and RunWeek as the second.
                intInterval = ATaskInfo.RunWeek
                intWeekNumber = ATaskInfo.WeekDays
                vSelMonths = ATaskInfo.SelectedMonths
                vDateTime.SetMonthlyDOWInfo(intWeekNumber, intInterval, vSelMonths)

            Case 4
                vDateTime.ScheduleType = 4

            Case 5
                vDateTime.ScheduleType = 5

            Case 6
                vDateTime.ScheduleType = 6

            Case 7
                vDateTime.ScheduleType = 7
                intInterval = ATaskInfo.Interval
                ' The same Interval value is passed as both idle-time arguments.
                objSchedule.SetTaskIdleTime(intInterval, intInterval)

        End Select

        'Set the Scheduled Date and Time
        Select Case ATaskInfo.ScheduleType
            ' Only types 0 to 4 get a start date, start time, end date and repeat settings. In
            ' VB6.Format, "mm" outside a time context means the month, so the date is written
            ' month first.
            Case 0, 1, 2, 3, 4
                strColumnVal = VB6.Format(ATaskInfo.StartDate, "mm/dd/yyyy")
                vDateTime.StartDate = strColumnVal
                strColumnVal = ATaskInfo.StartTime
                vDateTime.StartTime = strColumnVal
                If ATaskInfo.EndDateSelected Then
                    strColumnVal = VB6.Format(ATaskInfo.EndDate, "mm/dd/yyyy")
                    vDateTime.EndDate = strColumnVal
                Else
                    ' An empty string stands for "no end date".
                    vDateTime.EndDate = ""
                End If
                ' When RepeatTask is off, the zeros clear any repeat settings the task had before.
                If ATaskInfo.RepeatTask Then
                    vDateTime.SetRepeatTask(ATaskInfo.RepeatDuration, ATaskInfo.RepeatCount, ATaskInfo.RepeatFlag)
                    vInterval = ATaskInfo.RepeatDuration  'this is the amount of time to repeat each time
                    vMaxInterval = ATaskInfo.RepeatCount
                    intWeekNumber = ATaskInfo.RepeatFlag    'this indicates "until time", "until end date", etc.
                    vDateTime.SetRepeatTask(vInterval, vMaxInterval, intWeekNumber)
                Else
                    vDateTime.SetRepeatTask(0, 0, 0)
                End If
            Case Else
                ' reset them 
                vDateTime.StartDate = String.Empty
                vDateTime.StartTime = String.Empty
                vDateTime.EndDate = String.Empty
                ' ATaskInfo is ByRef, so the caller also sees EndDateSelected and RepeatTask
                ' turned off for these types.
                ATaskInfo.EndDateSelected = False
                ATaskInfo.RepeatTask = False
                vDateTime.SetRepeatTask(0, 0, 0)
        End Select

        ' Stop before saving if the schedule could not be opened or set.
        If Err.Number Then
            WriteToLog(Err.Number, Err.Description, "ModGlob", "SaveTask", "")
            System.Windows.Forms.Cursor.Current = Cursors.Default
            bResult = False
            Exit Function
        End If

        'clear the Err object
        Err.Clear()
        'save schedule component instance
        objScheduleHandle.SaveTask()
        ' A failed commit is shown to the user rather than logged, and the result becomes False.
        ' In Create mode the task was already added by AddTask.
        If Err.Number Then
            bResult = False
            If strMode = "Create" Then
                MsgBox("The new task has been created, but may not run because the account information could not be set." & vbCrLf & "The specific error is:" & vbCrLf & Err.Description & vbCrLf, vbExclamation, "EVRENO")
            Else
                MsgBox("The task may not run because the account information could not be set." & vbCrLf & "The specific error is:" & vbCrLf & Err.Description & vbCrLf, vbExclamation, "EVRENO")
            End If
        End If
        'clean up
        objScheduleHandle = Nothing
        objSchedule = Nothing
        vDateTime = Nothing
        SaveTask = bResult
    End Function


    ''' <summary>
    ''' Existence is judged by whether Job(name) raises an error. An empty name returns False
    ''' without creating the component.
    ''' </summary>
    Public Function IsTaskExists(ByRef strTaskName As String) As Boolean

        On Error Resume Next

        Dim objScheduleHandle As Object
        Dim vDummy As Object
        Dim bResult As Boolean

        'Initialize
        bResult = False
        'If the task has no name
        'then return false right away
        If Len(strTaskName) = 0 Then
            Exit Function
        End If
        'Clear the Err object
        Err.Clear()

        objScheduleHandle = CreateObject("ARKADSCHEDULEMGR.JobScheduler")
        objScheduleHandle.ScheduleHandle = "EVRENOScheduleMgrLIB_1286"
        ' A creation failure is only logged and cleared. The Job call on the empty reference then
        ' raises an error, so the result stays False.
        If Err.Number Then
            WriteToLog(Err.Number, Err.Description, "ModGlob", "IsTaskExists", "")
            Err.Clear()
        End If
        Err.Clear()
        vDummy = objScheduleHandle.Job(strTaskName)
        If Err.Number = 0 Then
            bResult = True
        End If
        objScheduleHandle = Nothing
        vDummy = Nothing

        IsTaskExists = bResult

    End Function

    ' ===============================================================================
    'Return Default Schedule for a task
    ' ===============================================================================
    Public Function GetDefaultSchedule(ByRef ATaskInfo As TaskSchedule) As Boolean

        ' Returns False for a Nothing argument or when the component cannot be created. Otherwise
        ' it fills ATaskInfo with defaults and returns True.
        On Error Resume Next

        Dim aMonthNames As Object
        Dim objScheduleHandle As Object
        Dim iLoop As Short
        Dim iLast As Short

        If ATaskInfo Is Nothing Then
            Exit Function
        End If

        With ATaskInfo
            .RunAs = Environ("USERDOMAIN") + "\" + Environ("USERNAME")   'The User Name
            ' StartTime holds the full date and time five minutes ahead. StartDate holds only its
            ' date part, which GeneralDate prints without a time because the time is midnight.
            Dim dtStart As Date = DateAdd(DateInterval.Second, 300, Now)
            .StartTime = CStr(dtStart)   'Five minutes from now
            .StartDate = FormatDateTime(dtStart.Date, DateFormat.GeneralDate)  'Date of the start time

            .EndDateSelected = False
            .RepeatTask = False

            .SelectedMonths = ""
            .ScheduleType = 0

            ' The month names are upper-cased and joined with " | ", for example "JANUARY |
            ' FEBRUARY | MARCH" for three names.
            aMonthNames = GetMonthNames
            If Not IsNothing(aMonthNames) Then
                iLast = UBound(aMonthNames)
                For iLoop = 0 To iLast
                    .SelectedMonths = .SelectedMonths & UCase(aMonthNames(iLoop))
                    If iLoop < iLast Then
                        .SelectedMonths = .SelectedMonths & " | "
                    End If
                Next
            End If
            '- Add December at last
            If Not .SelectedMonths.EndsWith(UCase(MonthName(12))) Then
                ' If the list does not already end with December's upper-cased name, that name is
                ' appended, with a separator only when the list is non-empty. If GetMonthNames
                ' returns Nothing, the list is just December.
                If Len(.SelectedMonths) > 0 Then .SelectedMonths = .SelectedMonths & " | "
                .SelectedMonths = .SelectedMonths & UCase(MonthName(12))
            End If
            .Password = .Password
        End With

        'Clear the Err object
        Err.Clear()
        'create the schedule component instance
        objScheduleHandle = CreateObject("ARKADSCHEDULEMGR.JobScheduler")
        If Err.Number Then
            MsgBox("Unable to create schedule component.", vbCritical, "EVRENO")
            WriteToLog(Err.Number, Err.Description, "ModGlob", "GetDefaultSchedule", "")
            Err.Clear()
            GetDefaultSchedule = False
            Exit Function
        Else
        End If

        objScheduleHandle.ScheduleHandle = "EVRENOScheduleMgrLIB_1286"
        Err.Clear()

        objScheduleHandle = Nothing
        GetDefaultSchedule = True

    End Function

    ''' <summary>
    ''' Every name must be non-empty. Only Create mode also rejects a name that Job already finds.
    ''' Each rejection shows a message box and returns False.
    ''' </summary>
    Public Function IsTaskNameValid(ByRef strTaskName As Object, Optional ByVal strMode As String = "Create") As Boolean
        On Error Resume Next

        Dim objScheduleHandle As Object = Nothing
        Dim vDummy As Object
        Dim objSchedule As Object = Nothing

        IsTaskNameValid = True
        ' Len of a Nothing argument is 0, so a missing name is treated as empty.
        If Len(strTaskName) = 0 Then
            IsTaskNameValid = False
            MsgBox("Specify a name for the Task.", vbExclamation + vbOKOnly, "EVRENO")
            Exit Function
        End If

        If strMode = "Create" Then
            objScheduleHandle = CreateObject("ARKADSCHEDULEMGR.JobScheduler")
            objScheduleHandle.ScheduleHandle = "EVRENOScheduleMgrLIB_1286"
            If Err.Number Then
                WriteToLog(Err.Number, Err.Description, "ModGlob", "IsTaskNameValid", "")
                Err.Clear()
            End If
            Err.Clear()
            ' This is the same lookup as IsTaskExists with the result inverted: a successful Job
            ' call means the name is taken.
            vDummy = objScheduleHandle.Job(strTaskName)
            If Err.Number = 0 Then
                IsTaskNameValid = False
                MsgBox("The Task Name that you have specified already exists.", vbExclamation + vbOKOnly, "EVRENO")
                Exit Function
            End If
        End If

        objScheduleHandle = Nothing
        objSchedule = Nothing
    End Function

End Module
End Namespace
