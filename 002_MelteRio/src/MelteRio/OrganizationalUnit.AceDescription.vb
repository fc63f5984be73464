' Turns one Active Directory access control entry on an organizational unit into readable
' permission records, one per right found, each carrying a status, the trustee and the flag and
' type text. The entry's type and audit flags set the status first. Its access mask is then tested
' bit by bit, and the broad Read and Write bits hide the finer read and write rights they cover.
' How create and delete child rights are reported depends on the trustee's entry in a dictionary
' the caller passes in, and object-specific rights are handed to CollectObjectAccessEntries. All
' records go into the list the caller supplies.
Imports ActiveDirectory
Imports Ds = ActiveDirectory.AdsConstants

Namespace MelteRio
Partial Public Class OrganizationalUnit

#Region "Private Methods"

    ''' <summary>
    ''' objAce is late bound, so ACEType, AccessMask, ObjectType and Trustee are resolved at run
    ''' time. htAce is looked up by the trustee's string form. Whether the trustee is missing from
    ''' it, or has an ExtendedRightCount of zero, one or more than one, chooses one of four ways of
    ''' reporting child object rights below.
    ''' </summary>
    Private Function AppendAceSecurityInfo(ByRef objAce As Object, ByRef objList As List(Of AccessControlEntry), ByRef htAce As Dictionary(Of String, UserRightsEntry)) As Object

        ' With errors resumed, a failing member access or call just moves on to the next line, so
        ' a bad entry yields fewer records rather than an exception. The Err object is also read
        ' further down to detect a missing dictionary key.
        On Error Resume Next : Err.Clear()
        Dim bolRead = False, bolWrite = False
        Dim ExMask As Short
        Dim AllMapObject As UserRightsEntry
        Dim RdMask = 0, WrMask = 0
        ' Stays empty for any ACE type not matched below, and that empty status is still passed to
        ' every record.
        Dim ACEStatus = String.Empty
        If objAce.ACEType = Ds.AceType.ADS_ACETYPE_ACCESS_ALLOWED Then
            ACEStatus = "Allow"
        ElseIf objAce.ACEType = Ds.AceType.ADS_ACETYPE_ACCESS_DENIED Then
            ACEStatus = "Deny"
        ElseIf objAce.ACEType = Ds.AceType.ADS_ACETYPE_ACCESS_ALLOWED_OBJECT Then
            ACEStatus = "Allow"
        ElseIf objAce.ACEType = Ds.AceType.ADS_ACETYPE_ACCESS_DENIED_OBJECT Then
            ACEStatus = "Deny"
        ElseIf objAce.ACEType = Ds.AceType.ADS_ACETYPE_SYSTEM_AUDIT Or objAce.ACEType = Ds.AceType.ADS_ACETYPE_SYSTEM_AUDIT_OBJECT Then
            ' Both audit bits set gives "All". An audit entry with only the successful-access flag
            ' gives "Success", and one with neither bit gives "Unknown".
            If (objAce.AceFlags And (Ds.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS Or Ds.AceFlags.ADS_ACEFLAG_FAILED_ACCESS)) = (Ds.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS Or Ds.AceFlags.ADS_ACEFLAG_FAILED_ACCESS) Then
                ACEStatus = "All"
            ElseIf (objAce.AceFlags And Ds.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS) = Ds.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS Then
                ACEStatus = "Success"
            ElseIf (objAce.AceFlags And Ds.AceFlags.ADS_ACEFLAG_FAILED_ACCESS) = Ds.AceFlags.ADS_ACEFLAG_FAILED_ACCESS Then
                ACEStatus = "Fail"
            Else
                ACEStatus = "Unknown"
            End If
        End If

        Dim AceFlag As String
        Dim AceType As String
        ' AceFlag and AceType are passed unset and filled by this call, then copied into every
        ' record this entry produces.
        Call DirectoryUtilities.GetACEInformation(objAce, AceFlag, AceType)

        ' An entry with exactly this mask and no object type becomes a single "Full Control"
        ' record, and none of the finer rights are listed. Any other mask, or the same mask with
        ' an object type, falls through to the bit tests.
        If objAce.AccessMask = 983551 AndAlso String.IsNullOrEmpty(objAce.ObjectType) = True Then
            Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Full Control", objAce.Trustee, AceFlag, AceType, objList)
        Else
            ' A zero mask adds nothing at all, not even the owner, permission or subtree records
            ' at the end.
            If objAce.AccessMask <> 0 Then
                ' When this top bit is set, RdMask becomes -1 so it reads as nonzero later, and
                ' the individual read rights are skipped. An entry with both this and the next bit
                ' gets just "Read" and "Write" plus any child, object, owner, permission and
                ' subtree records.
                If (objAce.AccessMask And &H80000000) = &H80000000 Then
                    bolRead = True : RdMask = -1
                    Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Read", objAce.Trustee, AceFlag, AceType, objList)
                End If
                If (objAce.AccessMask And &H40000000) = &H40000000 Then
                    bolWrite = True : WrMask = -1
                    Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Write", objAce.Trustee, AceFlag, AceType, objList)
                End If

                ' The individual read rights are listed only when no general Read record was
                ' added. Each match is also added to RdMask, which tells below that one was counted.
                If bolRead = False Then
                    If (objAce.AccessMask And Ds.AccessRights.ADS_RIGHT_ACTRL_DS_LIST) = Ds.AccessRights.ADS_RIGHT_ACTRL_DS_LIST Then
                        RdMask += Ds.AccessRights.ADS_RIGHT_ACTRL_DS_LIST
                        Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "List Contents", objAce.Trustee, AceFlag, AceType, objList)
                    End If
                    If (objAce.AccessMask And Ds.AccessRights.ADS_RIGHT_DS_READ_PROP) = Ds.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                        RdMask += Ds.AccessRights.ADS_RIGHT_DS_READ_PROP
                        Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Read All Properties", objAce.Trustee, AceFlag, AceType, objList)
                    End If
                    If (objAce.AccessMask And Ds.AccessRights.ADS_RIGHT_READ_CONTROL) = Ds.AccessRights.ADS_RIGHT_READ_CONTROL Then
                        RdMask += Ds.AccessRights.ADS_RIGHT_READ_CONTROL
                        Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Read Permissions", objAce.Trustee, AceFlag, AceType, objList)
                    End If
                End If
                ' Follows the same pattern as the read rights: WrMask collects the matched write
                ' bits and stays zero if none matched and no general Write record was added.
                If bolWrite = False Then
                    If (objAce.AccessMask And Ds.AccessRights.ADS_RIGHT_DS_WRITE_PROP) = Ds.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                        WrMask += Ds.AccessRights.ADS_RIGHT_DS_WRITE_PROP
                        Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Write All Properties", objAce.Trustee, AceFlag, AceType, objList)
                    End If
                    If (objAce.AccessMask And Ds.AccessRights.ADS_RIGHT_DS_SELF) = Ds.AccessRights.ADS_RIGHT_DS_SELF Then
                        WrMask += Ds.AccessRights.ADS_RIGHT_DS_SELF
                        Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "All Validated Writes", objAce.Trustee, AceFlag, AceType, objList)
                    End If
                End If
                ' Cleared so that an error swallowed earlier is not taken for a failed lookup on
                ' the next line.
                Err.Clear()
                ' A trustee that is not a key makes this lookup raise an error, which is swallowed
                ' and leaves Err.Number nonzero. The branches below read that instead of testing
                ' for the key first.
                AllMapObject = htAce(CStr(objAce.Trustee))

                If Err.Number <> 0 Then ' Following rights needs to be decoded
                    ' Keeps only the create and delete child bits to decode. For example, LIST +
                    ' READ_PROP + CREATE_CHILD leaves CREATE_CHILD, which gives "Create All Child
                    ' Objects".
                    ExMask = objAce.AccessMask And (Ds.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or Ds.AccessRights.ADS_RIGHT_DS_DELETE_CHILD)
                    If ExMask <> 0 Then
                        ' For a trustee missing from the dictionary, child rights are reported
                        ' only when the entry has no object type. An object-specific entry for
                        ' such a trustee adds no child records here.
                        If IsNothing(objAce.ObjectType) Then
                            If ExMask = Ds.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                                Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Create All Child Objects", objAce.Trustee, AceFlag, AceType, objList)
                            ElseIf ExMask = Ds.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                                Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Delete All Child Objects", objAce.Trustee, AceFlag, AceType, objList)
                            ElseIf ExMask = Ds.AccessRights.ADS_RIGHT_DS_DELETE_CHILD + Ds.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                                Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Create All Child Objects", objAce.Trustee, AceFlag, AceType, objList)
                                Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Delete All Child Objects", objAce.Trustee, AceFlag, AceType, objList)
                            End If
                        End If
                    End If
                    ' Leaves no error from the failed lookup in Err once this branch ends.
                    Err.Clear()

                ElseIf Err.Number = 0 And AllMapObject.ExtendedRightCount = 1 Then
                    If IsNothing(objAce.ObjectType) Then
                        ' Here the whole mask is compared, not just the child bits. An entry with
                        ' CREATE_CHILD plus READ_PROP adds no child record in this branch, while
                        ' the same mask for a trustee with a count of zero would add "Create All
                        ' Child Objects".
                        If objAce.AccessMask = Ds.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                            Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Create All Child Objects", objAce.Trustee, AceFlag, AceType, objList)
                        ElseIf objAce.AccessMask = Ds.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                            Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Delete All Child Objects", objAce.Trustee, AceFlag, AceType, objList)
                        ElseIf objAce.AccessMask = (Ds.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Or Ds.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) Then
                            Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Create All Child Objects", objAce.Trustee, AceFlag, AceType, objList)
                            Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Delete All Child Objects", objAce.Trustee, AceFlag, AceType, objList)
                        End If
                    Else
                        Err.Clear()
                        ' Object-specific entries for a trustee with one extended right are handed
                        ' over whole to CollectObjectAccessEntries, with the same status, flag and
                        ' type text.
                        Call CollectObjectAccessEntries(ACEStatus, objAce, AceFlag, AceType, objList)
                    End If

                ElseIf Err.Number = 0 And AllMapObject.ExtendedRightCount = 0 Then
                    ' With a count of zero, the child bits are masked out and reported whatever
                    ' the object type is.
                    ExMask = objAce.AccessMask And (Ds.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or Ds.AccessRights.ADS_RIGHT_DS_DELETE_CHILD)

                    If ExMask <> 0 Then
                        If ExMask = Ds.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                            Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Create All Child Objects", objAce.Trustee, AceFlag, AceType, objList)
                        ElseIf ExMask = Ds.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                            Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Delete All Child Objects", objAce.Trustee, AceFlag, AceType, objList)
                        ElseIf ExMask = Ds.AccessRights.ADS_RIGHT_DS_DELETE_CHILD + Ds.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                            Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Create All Child Objects", objAce.Trustee, AceFlag, AceType, objList)
                            Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Delete All Child Objects", objAce.Trustee, AceFlag, AceType, objList)
                        End If
                    End If
                ElseIf Err.Number = 0 And AllMapObject.ExtendedRightCount > 1 Then
                    Err.Clear()
                    If IsNothing(objAce.ObjectType) Then
                        If objAce.AccessMask = Ds.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                            Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Create All Child Objects", objAce.Trustee, AceFlag, AceType, objList)
                        ElseIf objAce.AccessMask = Ds.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                            Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Delete All Child Objects", objAce.Trustee, AceFlag, AceType, objList)
                        ElseIf objAce.AccessMask = (Ds.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Or Ds.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) Then
                            Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Create All Child Objects", objAce.Trustee, AceFlag, AceType, objList)
                            Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Delete All Child Objects", objAce.Trustee, AceFlag, AceType, objList)
                        Else
                            ' Reached when the mask has child bits mixed with other rights. The
                            ' child records are added only if at least one read or write record
                            ' was counted above, since RdMask and WrMask are both zero only when
                            ' none was. For example, LIST plus CREATE_CHILD gives "List Contents"
                            ' and then "Create All Child Objects", while DELETE_TREE plus
                            ' CREATE_CHILD adds no child record.
                            If Not (RdMask = 0 And WrMask = 0) Then
                                ExMask = objAce.AccessMask And (Ds.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or Ds.AccessRights.ADS_RIGHT_DS_DELETE_CHILD)
                                If ExMask <> 0 Then
                                    If ExMask = Ds.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                                        Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Create All Child Objects", objAce.Trustee, AceFlag, AceType, objList)
                                    ElseIf ExMask = Ds.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                                        Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Delete All Child Objects", objAce.Trustee, AceFlag, AceType, objList)
                                    ElseIf ExMask = Ds.AccessRights.ADS_RIGHT_DS_DELETE_CHILD + Ds.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                                        Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Create All Child Objects", objAce.Trustee, AceFlag, AceType, objList)
                                        Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Delete All Child Objects", objAce.Trustee, AceFlag, AceType, objList)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    Err.Clear()
                    ' For a trustee with more than one extended right, this call runs for every
                    ' entry, with or without an object type, after any child records added above.
                    Call CollectObjectAccessEntries(ACEStatus, objAce, AceFlag, AceType, objList)
                End If

                ' These two object type checks run for every nonzero mask not reported as Full
                ' Control, whichever branch above was taken. They compare ObjectType against the
                ' upper-cased GUID text.
                If objAce.ObjectType = UCase("{B7B1B3DD-AB09-4242-9E30-9980E5D322F7}") Then
                    Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Generate Resultant Set Of policy (planning) Objects", objAce.Trustee, AceFlag, AceType, objList)
                End If

                If objAce.ObjectType = UCase("{B7B1B3DE-AB09-4242-9E30-9980E5D322F7}") Then
                    Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Generate Resultant Set Of policy (Logging) Objects", objAce.Trustee, AceFlag, AceType, objList)
                End If

                ' Owner, permission and subtree rights are tested on the raw mask, apart from the
                ' Read and Write bits, so they can appear alongside a general Read or Write
                ' record.
                If (objAce.AccessMask And Ds.AccessRights.ADS_RIGHT_WRITE_OWNER) = Ds.AccessRights.ADS_RIGHT_WRITE_OWNER Then
                    Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Modify Owner", objAce.Trustee, AceFlag, AceType, objList)
                End If
                If (objAce.AccessMask And Ds.AccessRights.ADS_RIGHT_WRITE_DAC) = Ds.AccessRights.ADS_RIGHT_WRITE_DAC Then
                    Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Modify Permissions", objAce.Trustee, AceFlag, AceType, objList)
                End If
                If (objAce.AccessMask And Ds.AccessRights.ADS_RIGHT_DS_DELETE_TREE) = Ds.AccessRights.ADS_RIGHT_DS_DELETE_TREE Then
                    Call DirectoryUtilities.AddSecurityInfoToCollection(ACEStatus, "Delete Subtree", objAce.Trustee, AceFlag, AceType, objList)
                End If
            End If
        End If
    End Function

#End Region

End Class
End Namespace
