Imports WindowsTaskScheduler

Namespace Pelvera.Windows.Application.Schedule
    ''' <summary>Questions about tasks of the Windows Task Scheduler.</summary>
    Public NotInheritable Class ScheduleTaskSettings

        Private Sub New()
        End Sub

        ''' <summary>True when a task of this name is scheduled; with ignoreCase the name may differ in case.</summary>
        Public Shared Function IsTaskExists(ByVal taskName As String, ByVal ignoreCase As Boolean) As Boolean
            Return TaskFolder.FindTask(taskName, ignoreCase) IsNot Nothing
        End Function

        ''' <summary>True while the task is running.</summary>
        Public Shared Function IsTaskRunning(ByVal taskName As String) As Boolean
            Return TaskFolder.IsRunning(taskName)
        End Function
    End Class
End Namespace
