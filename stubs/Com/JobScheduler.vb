' Stand-in for the Windows Task Scheduler and for the task-scheduler COM component that wraps it
' (ProgIds ARKADSCHEDULEMGR.JobScheduler and EVRENOScheduleMgr.JobScheduler), which are not to be
' had here. Each task is a plain text file "<task>.job" of "key=value" lines in the folder
' Tasks under the user's local application data; TaskFolder is that store. Nothing runs the tasks
' on a timer: a task counts as running while a process runs its application with its parameters.
' Only the members that the program calls are here.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Namespace WindowsTaskScheduler
    ''' <summary>The folder of scheduled tasks.</summary>
    Public Module TaskFolder
        Public ReadOnly Property FolderPath() As String
            Get
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Tasks")
            End Get
        End Property

        Public Function TaskFile(ByVal taskName As String) As String
            Return Path.Combine(FolderPath, taskName & ".job")
        End Function

        ''' <summary>The stored name of the task, or Nothing when there is none.</summary>
        Public Function FindTask(ByVal taskName As String, ByVal ignoreCase As Boolean) As String
            If File.Exists(TaskFile(taskName)) Then Return taskName
            If Not ignoreCase OrElse Not Directory.Exists(FolderPath) Then Return Nothing
            For Each jobFile As String In Directory.GetFiles(FolderPath, "*.job")
                Dim name As String = Path.GetFileNameWithoutExtension(jobFile)
                If String.Equals(name, taskName, StringComparison.OrdinalIgnoreCase) Then Return name
            Next
            Return Nothing
        End Function

        Public Function Read(ByVal taskName As String) As Dictionary(Of String, String)
            If Not File.Exists(TaskFile(taskName)) Then
                Throw New COMException(String.Format("The task '{0}' does not exist.", taskName), &H80070002)
            End If
            Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each line As String In File.ReadAllLines(TaskFile(taskName), New UTF8Encoding(False))
                Dim i As Integer = line.IndexOf("="c)
                If i > 0 Then values(line.Substring(0, i)) = line.Substring(i + 1)
            Next
            Return values
        End Function

        Public Sub Write(ByVal taskName As String, ByVal values As Dictionary(Of String, String))
            Directory.CreateDirectory(FolderPath)
            Dim lines As New List(Of String)
            For Each pair As KeyValuePair(Of String, String) In values
                lines.Add(pair.Key & "=" & pair.Value)
            Next
            File.WriteAllLines(TaskFile(taskName), lines.ToArray(), New UTF8Encoding(False))
        End Sub

        Public Sub Delete(ByVal taskName As String)
            Read(taskName)
            File.Delete(TaskFile(taskName))
        End Sub

        ''' <summary>True while a process runs the task's application with the task's parameters; False for no such task.</summary>
        Public Function IsRunning(ByVal taskName As String) As Boolean
            If Not File.Exists(TaskFile(taskName)) Then Return False
            Dim values As Dictionary(Of String, String) = Read(taskName)
            Dim application As String = Nothing
            ' Where there is no /proc folder, as on Windows, every task reads as not running here,
            ' even when the Windows Task Scheduler would report it as running.
            If Not values.TryGetValue("ApplicationName", application) OrElse application = "" OrElse Not Directory.Exists("/proc") Then Return False
            Dim parameters As String = Nothing
            values.TryGetValue("Parameters", parameters)
            Dim program As String = Path.GetFileName(application.Replace("\"c, "/"c))
            For Each processDir As String In Directory.GetDirectories("/proc")
                Dim pid As Integer
                If Not Integer.TryParse(Path.GetFileName(processDir), pid) OrElse pid = Process.GetCurrentProcess().Id Then Continue For
                Dim commandLine As String
                Try
                    commandLine = File.ReadAllText(Path.Combine(processDir, "cmdline")).Replace(ControlChars.NullChar, " "c)
                Catch ex As IOException
                    Continue For
                Catch ex As UnauthorizedAccessException
                    Continue For
                End Try
                ' A process counts if its command line merely contains the program's file name and
                ' the parameters, in any case for the name; empty parameters match any such
                ' process, including one started by hand. The Windows Task Scheduler counts only
                ' the task instances it started itself.
                If commandLine.IndexOf(program, StringComparison.OrdinalIgnoreCase) >= 0 AndAlso commandLine.Contains(If(parameters, "")) Then Return True
            Next
            Return False
        End Function
    End Module
End Namespace

Namespace EVRENOScheduleMgr
    ''' <summary>The scheduler: adds, opens, saves and deletes tasks by name.</summary>
    <ComVisible(True), ProgId("EVRENOScheduleMgr.JobScheduler")>
    Public Class JobScheduler
        Private m_ScheduleHandle As String = ""
        Private m_EditedJob As Job

        ''' <summary>Opens the scheduler; it must be set before any task is used.</summary>
        Public Property ScheduleHandle() As String
            Get
                Return m_ScheduleHandle
            End Get
            Set(ByVal value As String)
                m_ScheduleHandle = value
            End Set
        End Property

        Public Sub AddTask(ByVal taskName As String)
            CheckHandle()
            If WindowsTaskScheduler.TaskFolder.FindTask(taskName, True) IsNot Nothing Then
                Throw New COMException(String.Format("The task '{0}' already exists.", taskName), &H800700B7)
            End If
            WindowsTaskScheduler.TaskFolder.Write(taskName, New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase))
        End Sub

        ''' <summary>Opens the task for changes; SaveTask writes them.</summary>
        Public Function EditTask(ByVal taskName As String) As Job
            m_EditedJob = Me.Job(taskName)
            Return m_EditedJob
        End Function

        Public Sub SaveTask()
            If m_EditedJob Is Nothing Then Throw New COMException("No task is open for editing.", &H80004005)
            WindowsTaskScheduler.TaskFolder.Write(m_EditedJob.TaskName, m_EditedJob.Values)
        End Sub

        Public Function Job(ByVal taskName As String) As Job
            CheckHandle()
            Return New Job(taskName, WindowsTaskScheduler.TaskFolder.Read(taskName))
        End Function

        Public Sub DeleteTask(ByVal taskName As String)
            CheckHandle()
            WindowsTaskScheduler.TaskFolder.Delete(taskName)
        End Sub

        Private Sub CheckHandle()
            If String.IsNullOrEmpty(m_ScheduleHandle) Then Throw New COMException("The scheduler has not been opened (ScheduleHandle).", &H8004130B)
        End Sub
    End Class

    ''' <summary>One task: what it runs, as whom, and its schedules.</summary>
    Public Class Job
        Friend ReadOnly TaskName As String
        Friend ReadOnly Values As Dictionary(Of String, String)

        Friend Sub New(ByVal taskName As String, ByVal values As Dictionary(Of String, String))
            Me.TaskName = taskName
            Me.Values = values
        End Sub

        Public Property Account() As String
            Get
                Return GetValue(Values, "Account")
            End Get
            Set(ByVal value As String)
                Values("Account") = value
            End Set
        End Property

        ''' <summary>Kept with the open task only; the store holds no passwords.</summary>
        Public WriteOnly Property Password() As String
            Set(ByVal value As String)
            End Set
        End Property

        Public Property ApplicationName() As String
            Get
                Return GetValue(Values, "ApplicationName")
            End Get
            Set(ByVal value As String)
                Values("ApplicationName") = value
            End Set
        End Property

        Public Property Parameters() As String
            Get
                Return GetValue(Values, "Parameters")
            End Get
            Set(ByVal value As String)
                Values("Parameters") = value
            End Set
        End Property

        Public Function EditSchedule(ByVal index As Integer) As Schedule
            Return New Schedule(Values, "Schedule" & index & ".")
        End Function

        Public Function Schedule(ByVal index As Integer) As Schedule
            If Not Values.ContainsKey("Schedule" & index & ".ScheduleType") Then
                Throw New COMException(String.Format("The task '{0}' has no schedule {1}.", TaskName, index), &H80070490)
            End If
            Return New Schedule(Values, "Schedule" & index & ".")
        End Function

        Public Sub SetTaskIdleTime(ByVal idleMinutes As Object, ByVal deadlineMinutes As Object)
            Values("IdleMinutes") = CStr(idleMinutes)
            Values("IdleDeadline") = CStr(deadlineMinutes)
        End Sub

        Public Sub GetTaskIdleTime(ByRef idleMinutes As Object, ByRef deadlineMinutes As Object)
            idleMinutes = GetValue(Values, "IdleMinutes")
            deadlineMinutes = GetValue(Values, "IdleDeadline")
        End Sub

        Friend Shared Function GetValue(ByVal values As Dictionary(Of String, String), ByVal key As String) As String
            Dim value As String = Nothing
            If values.TryGetValue(key, value) Then Return value
            Return ""
        End Function
    End Class

    ''' <summary>One trigger of a task. Each Set method also sets the ScheduleType it belongs to.</summary>
    Public Class Schedule
        Private ReadOnly m_Values As Dictionary(Of String, String)
        Private ReadOnly m_Prefix As String

        Friend Sub New(ByVal values As Dictionary(Of String, String), ByVal prefix As String)
            m_Values = values
            m_Prefix = prefix
            If Not m_Values.ContainsKey(m_Prefix & "ScheduleType") Then m_Values(m_Prefix & "ScheduleType") = "0"
        End Sub

        Private Property Item(ByVal key As String) As String
            Get
                Return Job.GetValue(m_Values, m_Prefix & key)
            End Get
            Set(ByVal value As String)
                m_Values(m_Prefix & key) = value
            End Set
        End Property

        Public Property ScheduleType() As Integer
            Get
                Return CInt(Item("ScheduleType"))
            End Get
            Set(ByVal value As Integer)
                Item("ScheduleType") = CStr(value)
            End Set
        End Property

        Public Property StartDate() As String
            Get
                Return Item("StartDate")
            End Get
            Set(ByVal value As String)
                Item("StartDate") = value
            End Set
        End Property

        Public Property StartTime() As String
            Get
                Return Item("StartTime")
            End Get
            Set(ByVal value As String)
                Item("StartTime") = value
            End Set
        End Property

        Public Property EndDate() As String
            Get
                Return Item("EndDate")
            End Get
            Set(ByVal value As String)
                Item("EndDate") = value
            End Set
        End Property

        Public Sub SetDaysInterval(ByVal days As Object)
            ScheduleType = 0
            Item("DaysInterval") = CStr(days)
        End Sub

        Public Sub GetDaysInterval(ByRef days As Object)
            days = Item("DaysInterval")
        End Sub

        Public Sub SetWeekInfo(ByVal weeksInterval As Object, ByVal weekDays As Object)
            ScheduleType = 1
            Item("WeeksInterval") = CStr(weeksInterval)
            Item("WeekDays") = CStr(weekDays)
        End Sub

        Public Sub GetWeekInfo(ByRef weeksInterval As Object, ByRef weekDays As Object)
            weeksInterval = Item("WeeksInterval")
            weekDays = Item("WeekDays")
        End Sub

        Public Sub SetMonthlyDateInfo(ByVal monthDay As Object, ByVal months As Object)
            ScheduleType = 2
            Item("MonthDay") = CStr(monthDay)
            Item("Months") = CStr(months)
        End Sub

        Public Sub GetMonthlyDateInfo(ByRef monthDay As Object, ByRef months As Object)
            monthDay = Item("MonthDay")
            months = Item("Months")
        End Sub

        Public Sub SetMonthlyDOWInfo(ByVal week As Object, ByVal dayOfWeek As Object, ByVal months As Object)
            ScheduleType = 3
            Item("Week") = CStr(week)
            Item("DayOfWeek") = CStr(dayOfWeek)
            Item("Months") = CStr(months)
        End Sub

        Public Sub GetMonthlyDOWInfo(ByRef week As Object, ByRef dayOfWeek As Object, ByRef months As Object)
            week = Item("Week")
            dayOfWeek = Item("DayOfWeek")
            months = Item("Months")
        End Sub

        Public Sub SetRepeatTask(ByVal duration As Object, ByVal interval As Object, ByVal untilFlag As Object)
            Item("RepeatDuration") = CStr(duration)
            Item("RepeatInterval") = CStr(interval)
            Item("RepeatFlag") = CStr(untilFlag)
        End Sub

        Public Sub GetRepeatTask(ByRef duration As Object, ByRef interval As Object, ByRef untilFlag As Object)
            duration = Item("RepeatDuration")
            interval = Item("RepeatInterval")
            untilFlag = Item("RepeatFlag")
        End Sub
    End Class
End Namespace

Namespace ARKADSCHEDULEMGR
    ''' <summary>The same scheduler under its other ProgId.</summary>
    <ComVisible(True), ProgId("ARKADSCHEDULEMGR.JobScheduler")>
    Public Class JobScheduler
        Inherits EVRENOScheduleMgr.JobScheduler
    End Class
End Namespace
