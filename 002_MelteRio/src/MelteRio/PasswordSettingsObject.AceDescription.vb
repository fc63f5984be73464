' Turns one directory access control entry into readable permission rows appended to a
' caller-supplied list. ProcessAce first derives an Allow, Deny or audit label from the entry type
' and flags, passes the entry to DirectoryUtilities.GetACEInformation for inheritance text, and
' then tests the access mask piece by piece. It calls
' DirectoryUtilities.AddSecurityInfoToCollection once for each permission it reports. A
' per-trustee lookup in the extended-rights dictionary decides how the create-child and
' delete-child bits are reported. Two local flags record whether read or write rights were already
' reported, and later steps depend on them, so the order of the checks matters.
Imports System.DirectoryServices.AccountManagement
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports ActiveDirectory

Namespace MelteRio
    Partial Public Class PasswordSettingsObject

        ''' <summary>
        ''' Adds the permissions described by an access control entry to the collection
        ''' </summary>
        ''' <param name="objAce">The access control entry</param>
        ''' <param name="colPermissions">The collection that receives the permissions</param>
        ''' <param name="dctExtendedRights">The extended rights by trustee</param>
        Private Function ProcessAce(ByRef objAce As Object, ByRef colPermissions As List(Of AccessControlEntry), ByRef dctExtendedRights As Dictionary(Of String, UserRightsEntry)) As Object
            ' Any statement that fails is skipped and execution carries on. Because objAce is late
            ' bound, a member missing at run time drops that line instead of throwing, and the
            ' caller receives no error.
            On Error Resume Next
            ' AccessControl stays empty when the entry type matches none of the tested types, and
            ' that empty label is then passed to every row this method adds for the entry.
            Dim AccessControl As String = String.Empty
            Dim RightDelete As Boolean
            Dim RightWrite As Boolean
            ' Both flags start at zero and become nonzero as soon as any read-type or write-type
            ' right is reported. The branch for trustees with several extended rights reads them
            ' to decide whether leftover child bits are still reported.
            Dim intDeleteFlag As Int32 = 0
            Dim intWriteFlag As Int32 = 0
            ' Holds only the create-child and delete-child bits of the mask. The comparisons to 1,
            ' 2 and 3 below treat those two constants as the low two bits, so 1 means create only,
            ' 2 means delete only and 3 means both.
            Dim RightComboFlag As Int16
            Dim ExtendedRights As UserRightsEntry
            ' Plain and object-specific allowed entries collapse to the same label, and so do
            ' plain and object-specific denied entries, so the rows do not show whether an entry
            ' was object-specific.
            If objAce.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_ALLOWED Then
                AccessControl = "Allow"
            ElseIf objAce.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_DENIED Then
                AccessControl = "Deny"
            ElseIf objAce.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_ALLOWED_OBJECT Then
                AccessControl = "Allow"
            ElseIf objAce.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_DENIED_OBJECT Then
                AccessControl = "Deny"
            ElseIf objAce.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_SYSTEM_AUDIT Or objAce.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_SYSTEM_AUDIT_OBJECT Then
                ' For audit entries the label comes from AceFlags. Both success and failure bits
                ' give "All", and neither gives "Unknown". For example, flags holding only the
                ' failure bit fail the first two tests and yield "Fail".
                If (objAce.AceFlags And (DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS Or DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS)) = (DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS Or DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS) Then
                    AccessControl = "All"
                ElseIf (objAce.AceFlags And DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS) = DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS Then
                    AccessControl = "Success"
                ElseIf (objAce.AceFlags And DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS) = DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS Then
                    AccessControl = "Fail"
                Else
                    AccessControl = "Unknown"
                End If
            End If
            ' InheritedAce and Inheritance are passed to GetACEInformation before any use, and are
            ' then forwarded unchanged to every row added below.
            Dim InheritedAce As String = String.Empty
            Dim Inheritance As String
            DirectoryUtilities.GetACEInformation(objAce, InheritedAce, Inheritance)
            Dim AccessPermission As String
            ' An entry whose mask equals &HF01FF exactly and whose ObjectType is null or empty
            ' becomes a single "Full Control" row and skips every itemised check. The same mask
            ' with an object type falls into the next branch and is broken down bit by bit. A mask
            ' of zero adds no rows at all.
            If objAce.AccessMask = &HF01FF AndAlso (String.IsNullOrEmpty(objAce.ObjectType)) Then
                AccessPermission = "Full Control"
                DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
            ElseIf objAce.AccessMask <> 0 Then
                ' When the mask's top bit is set, the code reports "Read" and sets RightDelete,
                ' which later suppresses the List Contents, Read All Properties and Read
                ' Permissions rows.
                If (objAce.AccessMask And &H80000000) = &H80000000 Then
                    RightDelete = True
                    ' Setting -1 rather than a bit value only serves to make intDeleteFlag nonzero
                    ' for the later test. Rows are appended in the order the checks run: generic
                    ' rights, read items, write items, property sets, child objects, then owner,
                    ' permissions and subtree.
                    intDeleteFlag = -1
                    AccessPermission = "Read"
                    DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                End If
                ' The next bit likewise yields "Write" and sets RightWrite, which suppresses the
                ' Write All Properties and All Validated Writes rows further down.
                If (objAce.AccessMask And &H40000000) = &H40000000 Then
                    RightWrite = True
                    intWriteFlag = -1
                    AccessPermission = "Write"
                    DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                End If

                If Not RightDelete Then
                    ' The masked value is tested as a Boolean, so any nonzero result counts as
                    ' set. The same holds for the other single-bit If tests in these two blocks.
                    If (objAce.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_ACTRL_DS_LIST) Then
                        ' Bits reported here are added to intDeleteFlag, which later tells that a
                        ' read right was counted.
                        intDeleteFlag += DirectoryConstants.AccessRights.ADS_RIGHT_ACTRL_DS_LIST
                        AccessPermission = "List Contents"
                        DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                    End If
                    If (objAce.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP) Then
                        ' Read All Properties is reported only when ObjectType is Nothing. For an
                        ' entry scoped to an object type, this bit is reported only through the
                        ' property-set checks below, when the object type matches one of them.
                        If IsNothing(objAce.ObjectType) Then
                            intDeleteFlag += DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP
                            AccessPermission = "Read All Properties"
                            DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                        End If
                    End If
                    ' Read Permissions is not tied to ObjectType, so object-specific entries also
                    ' get this row and raise intDeleteFlag.
                    If (objAce.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_READ_CONTROL) Then
                        intDeleteFlag += DirectoryConstants.AccessRights.ADS_RIGHT_READ_CONTROL
                        AccessPermission = "Read Permissions"
                        DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                    End If
                End If
                If Not RightWrite Then
                    If (objAce.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP) Then
                        ' The write side follows the read rule: a write-property bit on an entry
                        ' with an ObjectType adds no row here and leaves intWriteFlag unchanged.
                        If IsNothing(objAce.ObjectType) Then
                            intWriteFlag += DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP
                            AccessPermission = "Write All Properties"
                            DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                        End If
                    End If
                    ' The validated-write bit adds to intWriteFlag whatever the ObjectType is.
                    If (objAce.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_SELF) Then
                        intWriteFlag += DirectoryConstants.AccessRights.ADS_RIGHT_DS_SELF
                        AccessPermission = "All Validated Writes"
                        DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                    End If
                End If

                ' ObjectType is compared with the upper-case form of the literal, and a match is
                ' labelled as personal information. Read and write are tested separately, so a
                ' mask with both property bits set produces two rows for this object type.
                If objAce.ObjectType = UCase("{77B5B886-944A-11d1-AEBD-0000F80367C1}") Then
                    If (objAce.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                        AccessPermission = "Read Personal Information "
                        DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                    End If
                    If (objAce.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                        AccessPermission = "Write Personal Information "
                        DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                    End If
                End If

                ' This uses the same pattern for the object type that the code labels as web
                ' information, again giving one row per property bit that is set.
                If objAce.ObjectType = UCase("{E45795B3-9455-11D1-AEBD-0000F80367C1}") Then
                    If (objAce.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                        AccessPermission = "Read Web Information"
                        DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                    End If
                    If (objAce.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                        AccessPermission = "Write Web Information"
                        DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                    End If
                End If

                ' Err is cleared first so that the Err.Number test below reflects only this
                ' lookup. A trustee missing from dctExtendedRights makes the Dictionary indexer throw
                ' KeyNotFoundException, which On Error Resume Next turns into a nonzero
                ' Err.Number, and ExtendedRights stays Nothing.
                Err.Clear()
                ExtendedRights = dctExtendedRights(objAce.Trustee)
                ' The branch taken here depends on dctExtendedRights. If the trustee is absent, child rights are
                ' read from the leftover bits, and only for an ACE with no ObjectType. If it has
                ' one extended right, the create and delete bits are tested directly. If it has
                ' none, the leftover bits are used regardless of ObjectType. If it has more than
                ' one, an exact mask match is needed.
                If Err.Number <> 0 Then
                    'Object Specific Permissions
                    RightComboFlag = objAce.AccessMask And (DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD)
                    ' Any nonzero value counts as true. In this branch, rows are added only for
                    ' entries whose ObjectType is Nothing.
                    If RightComboFlag Then
                        If IsNothing(objAce.ObjectType) Then
                            ' For example, a mask holding both the create-child and delete-child
                            ' bits gives RightComboFlag 3 and two rows, create first and then
                            ' delete.
                            If RightComboFlag = 1 Then
                                AccessPermission = "Create All Child Objects"
                                DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                            ElseIf RightComboFlag = 2 Then
                                AccessPermission = "Delete All Child Objects"
                                DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                            ElseIf RightComboFlag = 3 Then
                                AccessPermission = "Create All Child Objects"
                                DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                                AccessPermission = "Delete All Child Objects"
                                DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                            End If
                        End If
                    End If
                    ' Resets Err so that the missing-key error does not stay in Err.Number for the
                    ' checks that follow this block.
                    Err.Clear()

                ElseIf Err.Number = 0 And ExtendedRights.ExtendedRightCount = 1 Then
                    ' With exactly one extended right, the create and delete bits are tested
                    ' individually instead of through RightComboFlag, and only for entries without
                    ' an ObjectType. An object-specific entry just clears Err and gets no child
                    ' rows.
                    If IsNothing(objAce.ObjectType) Then
                        If (objAce.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                            AccessPermission = "Create All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                        End If
                        If (objAce.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                            AccessPermission = "Delete All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                        End If
                    Else
                        Err.Clear()
                    End If
                ElseIf Err.Number = 0 And ExtendedRights.ExtendedRightCount = 0 Then
                    'Object Specific Permissions
                    RightComboFlag = objAce.AccessMask And (DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD)
                    ' For example, a mask whose only child bit is delete-child gives
                    ' RightComboFlag 2 and one Delete All Child Objects row, even when the entry
                    ' has an ObjectType.
                    If RightComboFlag Then
                        If RightComboFlag = 1 Then
                            AccessPermission = "Create All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                        ElseIf RightComboFlag = 2 Then
                            AccessPermission = "Delete All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                        ElseIf RightComboFlag = 3 Then
                            AccessPermission = "Create All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                            AccessPermission = "Delete All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                        End If
                    End If
                ElseIf Err.Number = 0 And ExtendedRights.ExtendedRightCount > 1 Then
                    'Object Specific Permissions
                    Err.Clear()
                    ' Only entries with no ObjectType can get child rows in this branch. A mask
                    ' made of child bits alone matches one of the exact comparisons, and any other
                    ' mask needs an earlier read or write row.
                    If IsNothing(objAce.ObjectType) Then
                        If objAce.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                            AccessPermission = "Create All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                        ElseIf objAce.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                            AccessPermission = "Delete All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                        ElseIf objAce.AccessMask = (DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) Then
                            AccessPermission = "Create All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                            AccessPermission = "Delete All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                        ElseIf intDeleteFlag <> 0 Or intWriteFlag <> 0 Then
                            ' This is reached only when the mask holds bits other than the child
                            ' bits and a read or write right was already counted. For example, a
                            ' mask of create-child plus read-property fails all three exact
                            ' matches, but the read-property step made intDeleteFlag nonzero, so
                            ' RightComboFlag is 1 and one Create All Child Objects row is added.
                            RightComboFlag = objAce.AccessMask And (DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD)
                            If RightComboFlag Then
                                If RightComboFlag = 1 Then
                                    AccessPermission = "Create All Child Objects"
                                    DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                                ElseIf RightComboFlag = 2 Then
                                    AccessPermission = "Delete All Child Objects"
                                    DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                                ElseIf RightComboFlag = 3 Then
                                    AccessPermission = "Create All Child Objects"
                                    DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                                    AccessPermission = "Delete All Child Objects"
                                    DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                                End If
                            End If
                        End If
                    End If
                    ' Clears any error raised while this branch read ExtendedRights or the mask,
                    ' so Err.Number is zero again before the final checks.
                    Err.Clear()
                End If

                ' The owner, permissions and subtree checks run for every nonzero mask that did
                ' not take the Full Control path. They run whatever extended-rights branch was
                ' taken and whatever the ObjectType is, so they are always the last rows added for
                ' the entry.
                If (objAce.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_WRITE_OWNER) = DirectoryConstants.AccessRights.ADS_RIGHT_WRITE_OWNER Then
                    AccessPermission = "Modify Owner"
                    DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                End If

                ' Each right is a separate single-bit test, so one entry can add owner,
                ' permissions and subtree rows together, in that order.
                If (objAce.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_WRITE_DAC) = DirectoryConstants.AccessRights.ADS_RIGHT_WRITE_DAC Then
                    AccessPermission = "Modify Permissions"
                    DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                End If
                ' Delete Subtree is reported even when the generic Read or Write rows were
                ' reported, because neither RightDelete nor RightWrite gates these final checks.
                If (objAce.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_TREE) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_TREE Then
                    AccessPermission = "Delete Subtree"
                    DirectoryUtilities.AddSecurityInfoToCollection(AccessControl, AccessPermission, objAce.Trustee, InheritedAce, Inheritance, colPermissions)
                End If
            End If

            ' Results are returned only through colPermissions. The function always returns Nothing.
            Return Nothing
        End Function


    End Class
End Namespace
