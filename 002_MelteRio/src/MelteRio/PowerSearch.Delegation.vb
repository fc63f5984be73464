Namespace MelteRio
Partial Public Class PowerSearch

    ''' <summary>
    ''' Sorts the delegated tasks that an account obtained: a task that the search selected goes
    ''' into dicStandardRights with the permissions that the selection lists for it; any other
    ''' obtained task goes into dicExtendedRights as another permission of the account. Returns
    ''' True when the account holds at least one selected task.
    ''' </summary>
    Private Function CombiningObtainedDelegatedTaskAndExtendedRight(ByVal lstDelegatedTasks As List(Of String), _
                                                                    ByVal intCumulativeAccessMask As Integer, _
                                                                    ByRef dicStandardRights As Dictionary(Of String, List(Of String)), _
                                                                    ByRef dicExtendedRights As Dictionary(Of String, List(Of String))) As Boolean
        Dim strTask As String
        Dim objPermissionType As Object
        Try
            For Each strTask In lstDelegatedTasks
                If mobjSelectedPermissions IsNot Nothing Then
                    For Each objPermissionType In mobjSelectedPermissions
                        If objPermissionType.colPermissionDetails.ContainsKey(strTask) AndAlso Not dicStandardRights.ContainsKey(strTask) Then
                            dicStandardRights.Add(strTask, New List(Of String)(CType(objPermissionType.colPermissionDetails(strTask).Permissions, List(Of String))))
                        End If
                    Next
                End If
                If Not dicStandardRights.ContainsKey(strTask) AndAlso Not dicExtendedRights.ContainsKey(strTask) Then
                    dicExtendedRights.Add(strTask, New List(Of String)(New String() {strTask}))
                End If
            Next
            Return dicStandardRights.Count > 0
        Catch objException As Exception
            DirectoryUtilities.WriteToLog(Err.Number, objException.Message, ms_C_CONST_MODULENAME_CONST, "CombiningObtainedDelegatedTaskAndExtendedRight")
            Return False
        End Try
    End Function

End Class
End Namespace
