' Turns an access entry's cumulative access mask into readable delegated-task labels, adding each
' matching label to that entry's DelegatedTasks in the order of the checks below. Each test, (mask
' And N) = N, holds only when every bit of N is set, so extra bits never block a match and one
' mask can yield several labels.
Namespace MelteRio
Partial Public Class OrganizationalUnit

    ''' <summary>
    ''' Reads only CumulativeAccessMaskValue and only adds to DelegatedTasks; a mask of zero adds
    ''' nothing.
    ''' </summary>
    Private Sub AddDelegatedTasks(ByRef ouSecurity As ActiveDirectory.AccountAccessEntry)
        Dim ouTask As String

        If (ouSecurity.CumulativeAccessMaskValue And 32769) = 32769 Then
            ouTask = "Create, delete, and manage user accounts"
            ouSecurity.DelegatedTasks.Add(ouTask)
        End If

        If (ouSecurity.CumulativeAccessMaskValue And 65552) = 65552 Then
            ouTask = "Create, delete and manage groups"
            ouSecurity.DelegatedTasks.Add(ouTask)
        End If

        If (ouSecurity.CumulativeAccessMaskValue And 132096) = 132096 Then
            ouTask = "Create, delete, and manage inetOrgPerson accounts"
            ouSecurity.DelegatedTasks.Add(ouTask)
        End If

        ' At most one of the two password labels is added: masks 6 or 7 get the combined label,
        ' while 4 or 5 lack the 2 bit and fall to the reset-only label.
        If (ouSecurity.CumulativeAccessMaskValue And 6) = 6 Then
            ouTask = "Reset user passwords and force password change at next logon"
            ouSecurity.DelegatedTasks.Add(ouTask)
        Else
            If (ouSecurity.CumulativeAccessMaskValue And 4) = 4 Then
                ouTask = "Reset user passwords on user accounts"
                ouSecurity.DelegatedTasks.Add(ouTask)
            End If
        End If

        If (ouSecurity.CumulativeAccessMaskValue And 32) = 32 Then
            ouTask = "Modify the membership of a group"
            ouSecurity.DelegatedTasks.Add(ouTask)
        End If

        If (ouSecurity.CumulativeAccessMaskValue And 8) = 8 Then
            ouTask = "Read all user information"
            ouSecurity.DelegatedTasks.Add(ouTask)
        End If

        ' Needs both the 64 and 128 bits; a mask with only 128 adds nothing here.
        If (ouSecurity.CumulativeAccessMaskValue And 192) = 192 Then
            ouTask = "Manage Group Policy links"
            ouSecurity.DelegatedTasks.Add(ouTask)
        End If

        If (ouSecurity.CumulativeAccessMaskValue And 256) = 256 Then
            ouTask = "Generate Resultant Set of Policy (Planning)"
            ouSecurity.DelegatedTasks.Add(ouTask)
        End If

        If (ouSecurity.CumulativeAccessMaskValue And 512) = 512 Then
            ouTask = "Generate Resultant Set of Policy (Logging)"
            ouSecurity.DelegatedTasks.Add(ouTask)
        End If

        ' This check has no reset-only fallback, so a mask holding just 2048 or just 4096 adds no
        ' inetOrgPerson password label.
        If (ouSecurity.CumulativeAccessMaskValue And 6144) = 6144 Then
            ouTask = "Reset inetOrgPerson passwords and force password change at next logon"
            ouSecurity.DelegatedTasks.Add(ouTask)
        End If

        If (ouSecurity.CumulativeAccessMaskValue And 8192) = 8192 Then
            ouTask = "Read all inetOrgPerson information"
            ouSecurity.DelegatedTasks.Add(ouTask)
        End If
    End Sub

End Class
End Namespace
