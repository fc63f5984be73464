' Turns one access control entry from a directory object's security descriptor into readable
' permission rows, appending each to the caller's list through
' AdHelper.AddSecurityInfoToCollection. CollectAceDetails first labels the entry Allow, Deny or an
' audit outcome and fetches its inheritance details. It then tests the access mask bit by bit, and
' finding the generic read or write bit suppresses the detailed rows for that side. How create and
' delete child rights are reported depends on the trustee's record in the rights cache dictionary,
' and object-specific ACEs go to AddSiteObjectRights. Errors are swallowed throughout, and the
' error state also signals a cache miss.
Namespace MelteRio
Partial Public Class Site

#Region "Not revised"

    ''' <summary>
    ''' rec is late-bound, and only its ACEType, AceFlags, AccessMask, ObjectType and Trustee
    ''' members are read. The only output is rows appended to oNtSecurityDescriptorDacl, each
    ''' carrying the same type label, trustee and inheritance values.
    ''' </summary>
    Private Function CollectAceDetails(ByRef rec As Object, ByRef oNtSecurityDescriptorDacl As List(Of ActiveDirectory.AceEntry), ByRef oRecRights As Dictionary(Of String, ActiveDirectory.AceCache)) As Object

        ' With this in force a failing statement is skipped rather than thrown, so a missing
        ' member on rec or a failing helper call lets later steps run. The cache lookup below
        ' relies on Err.Number to detect a missing trustee.
        On Error Resume Next

        Dim bHasReadRight As Boolean
        Dim bHasWriteRight As Boolean
        Dim ysNumRecOldRights As Short
        Dim iReadRights As Integer = 0
        Dim iWriteRights As Integer = 0
        Dim oTmpRecRights As ActiveDirectory.AceCache
        Dim sInherited As String
        Dim sTypeAce As String

        ' Stays empty for any ACE type not tested below, so such entries are still reported, but
        ' with a blank type label.
        sTypeAce = String.Empty

        ' Decode the type of AccessRights
        If rec.ACEType = ActiveDirectory.AdsConstants.AceType.ADS_ACETYPE_ACCESS_ALLOWED Then
            sTypeAce = "Allow"
        ElseIf rec.ACEType = ActiveDirectory.AdsConstants.AceType.ADS_ACETYPE_ACCESS_DENIED Then
            sTypeAce = "Deny"
        ElseIf rec.ACEType = ActiveDirectory.AdsConstants.AceType.ADS_ACETYPE_ACCESS_ALLOWED_OBJECT Then
            sTypeAce = "Allow"
        ElseIf rec.ACEType = ActiveDirectory.AdsConstants.AceType.ADS_ACETYPE_ACCESS_DENIED_OBJECT Then
            sTypeAce = "Deny"
        ElseIf (rec.ACEType = ActiveDirectory.AdsConstants.AceType.ADS_ACETYPE_SYSTEM_AUDIT) Or (rec.ACEType = ActiveDirectory.AdsConstants.AceType.ADS_ACETYPE_SYSTEM_AUDIT_OBJECT) Then
            ' Audit entries take their label from the flags instead. Both bits of 192 set gives
            ' All; otherwise the success bit, then the failure bit, is tested in that order, and
            ' neither gives Unknown.
            If (rec.AceFlags And CType(192, ActiveDirectory.AdsConstants.AceFlags)) = CType(192, ActiveDirectory.AdsConstants.AceFlags) Then
                sTypeAce = "All"
            ElseIf (rec.AceFlags And ActiveDirectory.AdsConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS) = ActiveDirectory.AdsConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS Then
                sTypeAce = "Success"
            ElseIf (rec.AceFlags And ActiveDirectory.AdsConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS) = ActiveDirectory.AdsConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS Then
                sTypeAce = "Fail"
            Else
                sTypeAce = "Unknown"
            End If
        End If

        sInherited = String.Empty
        Dim sInheritedFrom As String
        ' The inheritance text and source obtained here are passed unchanged to every row added
        ' for this ACE.
        Call ActiveDirectory.AdHelper.GetACEInformation(rec, sInherited, sInheritedFrom)

        ' A mask of exactly 983551 with a null or empty ObjectType yields one Full Control row and
        ' skips every detailed test, including owner, permissions and subtree. A mask of 0 adds
        ' nothing at all.
        If (rec.AccessMask = 983551) AndAlso (String.IsNullOrEmpty(rec.ObjectType)) Then
            Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Full Control", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
        ElseIf rec.AccessMask <> 0 Then
            ' The generic read and write bits are tested first because finding them suppresses the
            ' detailed read or write rows in the blocks below.
            If (rec.AccessMask And &H80000000) = &H80000000 Then
                bHasReadRight = True
                ' -1 marks the read right as reported.
                iReadRights = -1
                Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Read", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
            End If
            If (rec.AccessMask And &H40000000) = &H40000000 Then
                bHasWriteRight = True
                iWriteRights = -1
                Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Write", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
            End If
            ' Only reached without generic read. Each detailed right found adds its own weight to
            ' iReadRights, so list contents plus read permissions gives 4 + 131072 = 131076. A
            ' nonzero total matters later, when the trustee's cache record holds more than one
            ' extended right.
            If bHasReadRight = False Then
                If (rec.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_ACTRL_DS_LIST) Then
                    iReadRights = iReadRights + 4
                    Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "List Contents", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                End If

                If (rec.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_READ_PROP) = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                    ' Only an ACE with no ObjectType counts as covering all properties, so a
                    ' property-specific read adds no row here.
                    If IsNothing(rec.ObjectType) Then
                        iReadRights = iReadRights + 16
                        Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Read All Properties", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                    End If
                End If
                If (rec.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_READ_CONTROL) Then
                    iReadRights = iReadRights + 131072
                    Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Read Permissions", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                End If
            End If

            ' Ajout de la faille de sécurité DS_WRITE_SELF si WRITE_PROP correcte appliquée
            If bHasWriteRight = False Then
                ' Mirrors the read block. Without generic write, all-properties write adds 32 and
                ' validated writes adds 8, so both together give iWriteRights = 40.
                If (rec.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP) = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                    If IsNothing(rec.ObjectType) Then
                        iWriteRights = iWriteRights + 32
                        Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Write All Properties", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                    End If
                End If
                If (rec.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_SELF) Then
                    iWriteRights = iWriteRights + 8
                    Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "All Validated Writes", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                End If
            End If

            ' The row is added only when the mask is exactly the control-access right, not when
            ' other bits accompany it. The comparison is against the upper-cased string, so a
            ' lower-case ObjectType does not match.
            If (rec.ObjectType = UCase("{B4E60130-DF3F-11D1-9C86-006008764D0E}")) Then
                If (rec.AccessMask = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_CONTROL_ACCESS) Then
                    Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Open Connector Queue", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                End If
            End If

            ' Cleared first so that an error swallowed earlier cannot be mistaken for a cache miss
            ' on the lookup below.
            Err.Clear()
            ' Indexing a Dictionary with an absent key throws KeyNotFoundException, which On Error
            ' Resume Next turns into a nonzero Err.Number. That is how a trustee with no cache
            ' record takes the first branch.
            oTmpRecRights = oRecRights(rec.Trustee)
            If Err.Number <> 0 Then
                ' The create and delete child bits of the mask are read as 1 = create child,
                ' 2 = delete child, 3 = both. For example, a mask of 131095 gives 3.
                ysNumRecOldRights = rec.AccessMask And (ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD)
                If ysNumRecOldRights <> 0 Then
                    ' Without a cache record, child rights are listed only for an ACE with no
                    ' ObjectType.
                    If IsNothing(rec.ObjectType) Then
                        If ysNumRecOldRights = 1 Then
                            Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Create All Child Objects", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                        ElseIf ysNumRecOldRights = 2 Then
                            Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Delete All Child Objects", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                        ElseIf ysNumRecOldRights = 3 Then
                            Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Create All Child Objects", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                            Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Delete All Child Objects", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                        End If
                    End If
                End If
                Err.Clear()
            ElseIf (Err.Number = 0) And (oTmpRecRights.ExtendedRightCount = 1) Then
                ' With exactly one extended right cached, a null ObjectType gets each child right
                ' tested separately by its bit. An object-specific ACE is passed to
                ' AddSiteObjectRights instead.
                If IsNothing(rec.ObjectType) Then
                    If (rec.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                        Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Create All Child Objects", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                    End If
                    If (rec.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                        Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Delete All Child Objects", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                    End If
                Else
                    Err.Clear()
                    ' Ajout de la validation des nouveaux ObjectType
                    Call AddSiteObjectRights(sTypeAce, rec, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                End If
            ElseIf (Err.Number = 0) And (oTmpRecRights.ExtendedRightCount = 0) Then
                ' With no extended rights cached, child rights are reported from the mask
                ' regardless of ObjectType, using the same 1, 2, 3 reading as above.
                ysNumRecOldRights = rec.AccessMask And (ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD)
                If ysNumRecOldRights <> 0 Then
                    If ysNumRecOldRights = 1 Then
                        Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Create All Child Objects", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                    ElseIf ysNumRecOldRights = 2 Then
                        Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Delete All Child Objects", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                    ElseIf ysNumRecOldRights = 3 Then
                        Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Create All Child Objects", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                        Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Delete All Child Objects", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                    End If
                End If
            ElseIf (Err.Number = 0) And (oTmpRecRights.ExtendedRightCount > 1) Then
                Err.Clear()
                ' With several extended rights cached, a null-ObjectType ACE reports child rights
                ' outright only when the mask is exactly create, exactly delete or exactly 3. Any
                ' other mask reaches the bit test below only if some read or write row was counted
                ' above.
                If IsNothing(rec.ObjectType) Then
                    If (rec.AccessMask = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) Then
                        Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Create All Child Objects", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                    ElseIf (rec.AccessMask = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) Then
                        Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Delete All Child Objects", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                    ElseIf (rec.AccessMask = CType(&H3, ActiveDirectory.AdsConstants.AccessRights)) Then
                        Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Create All Child Objects", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                        Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Delete All Child Objects", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                    ElseIf (Not (iReadRights = 0)) Or (Not (iWriteRights = 0)) Then
                        ' Suppression de l'etude des cas separés entre ACCESS_DENIED et les autres droits.
                        ' Maintenant, dans tous les cas, on affecte à la variable ysNumRecOldRights la valeur 
                        ' du droit qu'il reste à étudier, et on supprime ceux déjà étudiés
                        ysNumRecOldRights = rec.AccessMask And (ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD)
                        If ysNumRecOldRights <> 0 Then
                            If ysNumRecOldRights = 1 Then
                                Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Create All Child Objects", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                            ElseIf ysNumRecOldRights = 2 Then
                                Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Delete All Child Objects", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                            ElseIf ysNumRecOldRights = 3 Then
                                Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Create All Child Objects", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                                Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Delete All Child Objects", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
                            End If
                        End If
                    End If
                End If
                ' Runs whatever the ObjectType in this branch, so a null-ObjectType ACE can get
                ' both child rows and rows from AddSiteObjectRights.
                Err.Clear()
                ' Ajout de la validation des nouveaux ObjectType
                Call AddSiteObjectRights(sTypeAce, rec, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
            End If

            ' These three checks run for every nonzero mask that was not reported as Full Control,
            ' whichever cache branch was taken.
            If (rec.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_WRITE_OWNER) = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_WRITE_OWNER Then
                Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Modify Owner", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
            End If

            If (rec.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_WRITE_DAC) = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_WRITE_DAC Then
                Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Modify Permissions", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
            End If

            If (rec.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_TREE) = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_TREE Then
                Call ActiveDirectory.AdHelper.AddSecurityInfoToCollection(sTypeAce, "Delete Subtree", rec.Trustee, sInherited, sInheritedFrom, oNtSecurityDescriptorDacl)
            End If
        End If

    End Function

#End Region

End Class

End Namespace
