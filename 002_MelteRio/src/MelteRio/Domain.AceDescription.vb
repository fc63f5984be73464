' Turns one Active Directory access-control entry into readable permission labels, each handed
' with the ACE type text, trustee, GUID and property type text to AddSecurityInfoToCollection
' along with the Permissions list. The ACE type and audit flags first become Allow, Deny or an
' audit outcome, and GetACEInformation is then given the GUID and PropertyTypeText variables that
' go into every entry. The access mask is then tested bit by bit, and the object type against
' fixed GUIDs. ACEMasks, keyed by trustee, chooses how the create and delete child bits are
' reported and whether AddObjectClassSecurity is called. On Error Resume Next runs throughout, and
' Err is cleared just before the trustee lookup so that only that lookup decides the no-cache
' branch.
Imports MelteRio.ActiveDirectory

Namespace MelteRio
Partial Public Class Domain

    ''' <summary>
    ''' Every value is read late-bound from the Object parameter: ACEType, AceFlags, AccessMask,
    ''' ObjectType and Trustee. One ACE can yield several labels, in the order the tests below run;
    ''' a mask holding both List Contents and Modify Owner bits gives both entries. A zero mask adds
    ''' nothing.
    ''' </summary>
    Private Function DescribeAce(ByRef EachAce As Object, ByRef Permissions As List(Of AceEntry), ByRef ACEMasks As Dictionary(Of String, AceCache)) As Object

        ' Runtime errors, such as a missing member on the late-bound ACE or a missing key in
        ' ACEMasks, are skipped and leave their code in Err. The trustee lookup below relies on
        ' this to detect an uncached trustee instead of throwing.
        On Error Resume Next

        ' These two flags gate the specific read and write sections. Once a generic bit has given
        ' a blanket Read or Write entry, the finer entries of that kind are not added.
        Dim FullControlStatus As Boolean
        Dim WriteControlStatus As Boolean
        ' Besides summing rights, a count is set to -1 after a generic bit. Its value is only ever
        ' tested for nonzero, in the branch for more than one cached extended right.
        Dim ReadRightsCount As Integer
        Dim WriteRightsCount As Integer
        ' Holds only the create child and delete child bits of the mask, so the value is small
        ' enough for a Short.
        Dim i As Short
        ' Stays Nothing for any ACE type other than the six tested below, and is passed on as
        ' Nothing.
        Dim ACETypeText As String
        ' The cached entry for this ACE's trustee. Its ExtendedRightCount picks one of the
        ' child-rights branches below.
        Dim RightsField As AceCache


        ReadRightsCount = 0
        WriteRightsCount = 0

        ' Object variants of allow and deny get the same text as the plain ones, so the label
        ' alone does not tell them apart.
        If EachAce.ACEType = AdsConstants.AceType.ADS_ACETYPE_ACCESS_ALLOWED Then
            ACETypeText = "Allow"
        ElseIf EachAce.ACEType = AdsConstants.AceType.ADS_ACETYPE_ACCESS_DENIED Then
            ACETypeText = "Deny"
        ElseIf EachAce.ACEType = AdsConstants.AceType.ADS_ACETYPE_ACCESS_ALLOWED_OBJECT Then
            ACETypeText = "Allow"
        ElseIf EachAce.ACEType = AdsConstants.AceType.ADS_ACETYPE_ACCESS_DENIED_OBJECT Then
            ACETypeText = "Deny"
        ElseIf (EachAce.ACEType = AdsConstants.AceType.ADS_ACETYPE_SYSTEM_AUDIT) Or (EachAce.ACEType = AdsConstants.AceType.ADS_ACETYPE_SYSTEM_AUDIT_OBJECT) Then
            ' Both bits are masked and compared with their union, so All needs both flags set. A
            ' success-only audit fails this test and falls to the next branch.
            If (EachAce.AceFlags And (AdsConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS Or AdsConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS)) = (AdsConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS Or AdsConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS) Then
                ACETypeText = "All"
            ElseIf (EachAce.AceFlags And AdsConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS) = AdsConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS Then
                'check if ACEFLAG_SUCCESSFUL_ACCESS is and audit success
                ACETypeText = "Success"
            ElseIf (EachAce.AceFlags And AdsConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS) = AdsConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS Then
                'check if ACEFLAG_FAILED_ACCESS is and audit failure
                ACETypeText = "Fail"
            Else
                'otherwise it is unknown
                ACETypeText = "Unknown"
            End If
        End If
        Dim GUID As String
        Dim PropertyTypeText As String
        ' GUID and PropertyTypeText are not assigned anywhere else in this method. Whatever they
        ' hold after this call goes into every entry added below.
        GetACEInformation(EachAce, GUID, PropertyTypeText)
        ' The shortcut needs the mask to equal 983551 exactly and the object type to be Nothing or
        ' empty. A mask with any bit more or fewer, or an object-scoped ACE, goes through the bit
        ' tests instead.
        If EachAce.AccessMask = 983551 AndAlso String.IsNullOrEmpty(EachAce.ObjectType) Then
            AddSecurityInfoToCollection(ACETypeText, "Full Control", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
        ElseIf EachAce.AccessMask <> 0 Then
            ' &H80000000 is the top bit of a 32-bit Integer, so the And result is negative when
            ' the bit is set. Testing for <> 0 still catches it.
            If (EachAce.AccessMask And &H80000000) <> 0 Then
                FullControlStatus = True
                ' The -1 keeps the count nonzero, so the child-rights fallback further down still
                ' sees that a read right was found.
                ReadRightsCount = -1
                AddSecurityInfoToCollection(ACETypeText, "Read", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
            End If
            ' The next bit down gives the blanket Write entry and, through WriteControlStatus,
            ' suppresses the specific write rights.
            If (EachAce.AccessMask And &H40000000) <> 0 Then
                WriteControlStatus = True
                WriteRightsCount = -1
                AddSecurityInfoToCollection(ACETypeText, "Write", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
            End If

            ' Specific read rights and the two policy property sets are reported only when the
            ' generic read bit was absent.
            If FullControlStatus = False Then
                If (EachAce.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_ACTRL_DS_LIST) = AdsConstants.AccessRights.ADS_RIGHT_ACTRL_DS_LIST Then
                    ' Each read right found is added to ReadRightsCount. A nonzero count later
                    ' tells that some read right was found.
                    ReadRightsCount = ReadRightsCount + AdsConstants.AccessRights.ADS_RIGHT_ACTRL_DS_LIST
                    AddSecurityInfoToCollection(ACETypeText, "List Contents", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                End If

                If (EachAce.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_READ_PROP) = AdsConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                    ' Only a Nothing object type counts as all properties here. An empty string
                    ' does not, unlike the Full Control test above.
                    If IsNothing(EachAce.ObjectType) Then
                        ReadRightsCount = ReadRightsCount + AdsConstants.AccessRights.ADS_RIGHT_DS_READ_PROP
                        AddSecurityInfoToCollection(ACETypeText, "Read All Properties", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                    End If
                End If
                If (EachAce.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_READ_CONTROL) = AdsConstants.AccessRights.ADS_RIGHT_READ_CONTROL Then
                    ReadRightsCount = ReadRightsCount + AdsConstants.AccessRights.ADS_RIGHT_READ_CONTROL
                    AddSecurityInfoToCollection(ACETypeText, "Read Permissions", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                End If
                ' For this property set the mask must equal read, write or both exactly. A mask
                ' that also carries Read Permissions matches none of the three and adds no policy
                ' entry.
                If EachAce.ObjectType = UCase("{C7407360-20BF-11D0-A768-00AA006E0529}") Then
                    If EachAce.AccessMask = AdsConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                        AddSecurityInfoToCollection(ACETypeText, "Read Domain Password & Lockout Policies", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                    ElseIf EachAce.AccessMask = AdsConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                        AddSecurityInfoToCollection(ACETypeText, "Write Domain Password & Lockout Policies", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                    ElseIf EachAce.AccessMask = (AdsConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Or AdsConstants.AccessRights.ADS_RIGHT_DS_READ_PROP) Then
                        AddSecurityInfoToCollection(ACETypeText, "Read Domain Password & Lockout Policies", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                        AddSecurityInfoToCollection(ACETypeText, "Write Domain Password & Lockout Policies", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                    End If
                End If
                ' The same exact-match rule as the set above applies to the SAM parameters
                ' property set.
                If EachAce.ObjectType = UCase("{B8119FD0-04F6-4762-AB7A-4986C76B3F9A}") Then
                    If EachAce.AccessMask = AdsConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                        AddSecurityInfoToCollection(ACETypeText, "Read Other Domain Parameters (for use by SAM)", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                    ElseIf EachAce.AccessMask = AdsConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                        AddSecurityInfoToCollection(ACETypeText, "Write Other Domain Parameters (for use by SAM)", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                    ElseIf EachAce.AccessMask = (AdsConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Or AdsConstants.AccessRights.ADS_RIGHT_DS_READ_PROP) Then
                        AddSecurityInfoToCollection(ACETypeText, "Read Other Domain Parameters (for use by SAM)", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                        AddSecurityInfoToCollection(ACETypeText, "Write Other Domain Parameters (for use by SAM)", EachAce.Trustee, GUID, PropertyTypeText, Permissions)

                    End If

                End If
            End If

            ' Specific write rights are reported only when the generic write bit was absent.
            If WriteControlStatus = False Then
                If (EachAce.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP) = AdsConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                    If IsNothing(EachAce.ObjectType) Then
                        WriteRightsCount = WriteRightsCount + AdsConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP
                        AddSecurityInfoToCollection(ACETypeText, "Write All Properties", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                    End If
                End If


                ' Unlike Write All Properties, validated writes are reported whatever the object
                ' type.
                If (EachAce.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_SELF) = AdsConstants.AccessRights.ADS_RIGHT_DS_SELF Then
                    WriteRightsCount = WriteRightsCount + AdsConstants.AccessRights.ADS_RIGHT_DS_SELF
                    AddSecurityInfoToCollection(ACETypeText, "All Validated Writes", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                End If
            End If

            ' Clears errors left by earlier late-bound calls so that Err.Number after the lookup
            ' reflects only the lookup. Without it, any earlier failure would send the ACE down
            ' the no-cache branch.
            Err.Clear()

            ' Item raises an error when the trustee is not a key or is Nothing. Under On Error
            ' Resume Next the assignment is then skipped and Err.Number is left nonzero.
            RightsField = ACEMasks.Item(EachAce.Trustee)

            ' The trustee has no cached entry. The create and delete child bits of the mask are
            ' read as a child-rights value. Example: List Contents (4) plus create child (1) gives
            ' mask 5, child bits 1, so "Create All Child Objects" is added.
            If Err.Number <> 0 Then
                i = EachAce.AccessMask And (AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD)
                If i <> 0 Then
                    ' Object-scoped ACEs get no child-rights entry in the no-cache branch.
                    If IsNothing(EachAce.ObjectType) Then
                        ' 1, 2 or 3 name create, delete or both; other bits of the mask do not
                        ' count here.
                        If i = 1 Then
                            AddSecurityInfoToCollection(ACETypeText, "Create All Child Objects", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                        ElseIf i = 2 Then
                            AddSecurityInfoToCollection(ACETypeText, "Delete All Child Objects", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                        ElseIf i = 3 Then
                            AddSecurityInfoToCollection(ACETypeText, "Create All Child Objects", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                            AddSecurityInfoToCollection(ACETypeText, "Delete All Child Objects", EachAce.Trustee, GUID, PropertyTypeText, Permissions)

                        End If
                    End If

                End If
                Err.Clear()
            ElseIf (Err.Number = 0) And (RightsField.ExtendedRightCount = 1) Then
                ' With a cached count of one, an ACE without an object type has its create and
                ' delete bits tested separately. An object-scoped ACE goes to
                ' AddObjectClassSecurity instead.
                If IsNothing(EachAce.ObjectType) Then
                    If (EachAce.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                        AddSecurityInfoToCollection(ACETypeText, "Create All Child Objects", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                    End If
                    If (EachAce.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                        AddSecurityInfoToCollection(ACETypeText, "Delete All Child Objects", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                    End If
                Else
                    Err.Clear()
                    AddObjectClassSecurity(ACETypeText, EachAce, GUID, PropertyTypeText, Permissions)
                End If
            ElseIf (Err.Number = 0) And (RightsField.ExtendedRightCount = 0) Then
                ' Same child bits as above, tested bit by bit.
                i = EachAce.AccessMask And (AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD)
                ' Unlike the no-cache and count-one branches, no object-type test guards these
                ' entries.
                If i <> 0 Then
                    If (i And 1) = 1 Then
                        AddSecurityInfoToCollection(ACETypeText, "Create All Child Objects", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                    End If
                    If (i And 2) = 2 Then
                        AddSecurityInfoToCollection(ACETypeText, "Delete All Child Objects", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                    End If
                End If
            ElseIf (Err.Number = 0) And (RightsField.ExtendedRightCount > 1) Then
                Err.Clear()
                ' With more than one cached extended right, a mask that is exactly create child,
                ' delete child or both is reported directly. A mixed mask reports those bits only
                ' if some read or write right was also found.
                If IsNothing(EachAce.ObjectType) Then
                    If EachAce.AccessMask = AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                        AddSecurityInfoToCollection(ACETypeText, "Create All Child Objects", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                    ElseIf EachAce.AccessMask = AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                        AddSecurityInfoToCollection(ACETypeText, "Delete All Child Objects", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                    ElseIf EachAce.AccessMask = (AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) Then
                        AddSecurityInfoToCollection(ACETypeText, "Create All Child Objects", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                        AddSecurityInfoToCollection(ACETypeText, "Delete All Child Objects", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                    Else
                        ' Example: mask 5, List Contents (4) plus create child (1), matches none
                        ' of the exact tests above. List Contents made ReadRightsCount 4, so
                        ' Create All Child Objects is added. Create child with only Modify Owner
                        ' leaves both counts zero and adds nothing here.
                        If ReadRightsCount <> 0 Or WriteRightsCount <> 0 Then
                            i = EachAce.AccessMask And (AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD)
                            If i <> 0 Then
                                If (i And 1) = 1 Then
                                    AddSecurityInfoToCollection(ACETypeText, "Create All Child Objects", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                                End If
                                If (i And 2) = 2 Then
                                    AddSecurityInfoToCollection(ACETypeText, "Delete All Child Objects", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
                                End If

                            End If
                        End If

                    End If


                End If
                Err.Clear()
                ' Reached for every ACE in this branch, with or without an object type, after the
                ' child-rights checks.
                AddObjectClassSecurity(ACETypeText, EachAce, GUID, PropertyTypeText, Permissions)
            End If

            ' Each extended-right GUID below adds its label whenever the object type matches,
            ' whatever the mask bits beyond being nonzero. The tests are independent Ifs, but one
            ' object type can match at most one of them.
            If EachAce.ObjectType = UCase("{440820AD-65B4-11D1-A3DA-0000F875AE0D}") Then
                AddSecurityInfoToCollection(ACETypeText, "Add GUID", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
            End If
            If EachAce.ObjectType = UCase("{9923A32A-3607-11D2-B9BE-0000F87A36B2}") Then
                AddSecurityInfoToCollection(ACETypeText, "Add Replica In Domain", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
            End If
            If EachAce.ObjectType = UCase("{BAE50096-4752-11D1-9052-00C04FC2D4CF}") Then
                AddSecurityInfoToCollection(ACETypeText, "Change PDC", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
            End If
            If EachAce.ObjectType = UCase("{E2A36DC9-AE17-47C3-B58B-BE34C55BA633}") Then
                AddSecurityInfoToCollection(ACETypeText, "Create Inbound Forest Trust", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
            End If
            If EachAce.ObjectType = UCase("{05C74C5E-4DEB-43B4-BD9F-86664C2A7FD5}") Then
                AddSecurityInfoToCollection(ACETypeText, "Enable Per User Reversibly Encrypted Password", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
            End If
            If EachAce.ObjectType = UCase("{B7B1B3DD-AB09-4242-9E30-9980E5D322F7}") Then
                AddSecurityInfoToCollection(ACETypeText, "Generate Resultant Set Of policy (planning) Objects", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
            End If
            If EachAce.ObjectType = UCase("{B7B1B3DE-AB09-4242-9E30-9980E5D322F7}") Then
                AddSecurityInfoToCollection(ACETypeText, "Generate Resultant Set Of policy (Logging) Objects", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
            End If
            If EachAce.ObjectType = UCase("{1131F6AC-9C07-11D1-F79F-00C04FC2DCD2}") Then
                AddSecurityInfoToCollection(ACETypeText, "Manage Replication Topology", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
            End If
            If EachAce.ObjectType = UCase("{BA33815A-4F93-4C76-87F3-57574BFF8109}") Then
                AddSecurityInfoToCollection(ACETypeText, "Migrate SID History", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
            End If
            If EachAce.ObjectType = UCase("{F98340FB-7C5B-4CDB-A00B-2EBDFA115A96}") Then
                AddSecurityInfoToCollection(ACETypeText, "Monitor Active Directory Replication", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
            End If
            If EachAce.ObjectType = UCase("{45EC5156-DB7E-47BB-B53F-DBEB2D03C40F}") Then
                AddSecurityInfoToCollection(ACETypeText, "Reanimate Tombstones", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
            End If
            If EachAce.ObjectType = UCase("{1131F6AA-9C07-11D1-F79F-00C04FC2DCD2}") Then
                AddSecurityInfoToCollection(ACETypeText, "Replicate Directory Changes", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
            End If
            If EachAce.ObjectType = UCase("{1131F6AD-9C07-11D1-F79F-00C04FC2DCD2}") Then
                AddSecurityInfoToCollection(ACETypeText, "Replicating Directory Changes All", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
            End If
            If EachAce.ObjectType = UCase("{1131F6AB-9C07-11D1-F79F-00C04FC2DCD2}") Then
                AddSecurityInfoToCollection(ACETypeText, "Replication Synchronization", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
            End If
            If EachAce.ObjectType = UCase("{CCC2DC7D-A6AD-4A7A-8846-C04E3CC53501}") Then
                AddSecurityInfoToCollection(ACETypeText, "Unexpire Password", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
            End If
            If EachAce.ObjectType = UCase("{280F369C-67C7-438E-AE98-1D46F3C6F541}") Then
                AddSecurityInfoToCollection(ACETypeText, "Update Password Not Required Bit", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
            End If
            ' Modify Owner, Modify Permissions and Delete Subtree are tested last, for every mask
            ' that reached the bit tests. The generic bits, the object type and the cache branch
            ' taken do not affect them.
            If (EachAce.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_WRITE_OWNER) = AdsConstants.AccessRights.ADS_RIGHT_WRITE_OWNER Then
                AddSecurityInfoToCollection(ACETypeText, "Modify Owner", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
            End If
            If (EachAce.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_WRITE_DAC) = AdsConstants.AccessRights.ADS_RIGHT_WRITE_DAC Then
                AddSecurityInfoToCollection(ACETypeText, "Modify Permissions", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
            End If
            If (EachAce.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_TREE) = AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_TREE Then
                AddSecurityInfoToCollection(ACETypeText, "Delete Subtree", EachAce.Trustee, GUID, PropertyTypeText, Permissions)
            End If

        End If

    End Function

End Class
End Namespace
