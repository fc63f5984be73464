' Validates a scheduled-task launch before the application starts. The first command-line argument
' names the task. Startup continues only if the settings database file exists, holds a
' tblScheduleMain row for that task, CheckEval returns True and the evaluation-expired flag stays
' False. Each failed check writes a log line and sets e.Cancel, which ends the application. Every
' failure after the argument check also logs a Schedule End line.
Namespace My
Partial Class MyApplication

    Private Sub MyApplication_Startup(ByVal sender As Object, _
        ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) _
        Handles Me.Startup

        ' Cleared before CheckEval so the expiry test below reflects this run rather than an
        ' earlier value of the shared flag.
        ScheduleHelpers.gblnEvalPeriodExpired = False
        ' Index 0 is the executable path, so the task name is the first real argument; starting
        ' with no argument ends the application here.
        If Environment.GetCommandLineArgs().Length < 2 Then
            Call ScheduleHelpers.WriteToLog(0, "No task name was given on the command line.", "SCHEDULE", "Main", "")
            e.Cancel = True
            Exit Sub
        End If
        ' Stored in a shared field that the log lines and the task lookup below use as the task
        ' name.
        ScheduleHelpers.gstrCurrentTaskName = Environment.GetCommandLineArgs(1)

        Call ScheduleHelpers.WriteToLog(0, "Schedule Start: " & ScheduleHelpers.gstrCurrentTaskName, "SCHEDULE", "Main", "")

        ' Dir returns an empty string when no normal file matches the path, so a zero length means
        ' the settings file is missing.
        If Len(Dir(ScheduleHelpers.CurrentPath("EVRENOSettings.src", True), FileAttribute.Normal)) = 0 Then

            Call ScheduleHelpers.WriteToLog(0, "Could not find the schedule information database.", "SCHEDULE", "Main", "")
            Call ScheduleHelpers.WriteToLog(0, "Schedule End: " & ScheduleHelpers.gstrCurrentTaskName, "SCHEDULE", "Main", "")
            e.Cancel = True
            Exit Sub

        End If

        ' Quotes wraps the task name before it is joined into the SQL text; a name with no
        ' matching row stops startup.
        If Not (ScheduleHelpers.HasData("Select [Task Name] from tblScheduleMain where [Task Name] = " & _
                ScheduleHelpers.Quotes(ScheduleHelpers.gstrCurrentTaskName), ScheduleHelpers.CurrentPath("EVRENOSettings.src", True))) Then

            Call ScheduleHelpers.WriteToLog(0, "Could not find task info in schedlue database.", "SCHEDULE", "Main", "")
            Call ScheduleHelpers.WriteToLog(0, "Schedule End: " & ScheduleHelpers.gstrCurrentTaskName, "SCHEDULE", "Main", "")
            e.Cancel = True
            Exit Sub

        End If

        If Not (ScheduleHelpers.CheckEval()) Then

            Call ScheduleHelpers.WriteToLog(0, "CheckEval method returned FALSE.", "SCHEDULE", "Main", "")
            Call ScheduleHelpers.WriteToLog(0, "Schedule End: " & ScheduleHelpers.gstrCurrentTaskName, "SCHEDULE", "Main", "")
            e.Cancel = True
            Exit Sub

        End If

        ' A True result from CheckEval alone is not enough; the shared expiry flag must also still
        ' be False.
        If ScheduleHelpers.gblnEvalPeriodExpired = True Then

            Call ScheduleHelpers.WriteToLog(0, "Eval period expired.", "SCHEDULE", "Main", "")
            Call ScheduleHelpers.WriteToLog(0, "Schedule End: " & ScheduleHelpers.gstrCurrentTaskName, "SCHEDULE", "Main", "")
            e.Cancel = True
            Exit Sub

        End If

    End Sub

End Class
End Namespace
