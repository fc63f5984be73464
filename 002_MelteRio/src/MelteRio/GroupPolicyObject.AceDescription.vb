' Turns one directory access-control entry into readable permission rows for a group policy
' object, as part of the GroupPolicyObject class. BuildAceEntries first names the entry's kind
' (Allow, Deny or an audit outcome) and gets inheritance and propagation text from
' DirectoryUtilities.GetACEInformation. It then tests the access mask bit by bit, passing each
' right it finds to DirectoryUtilities.AddSecurityInfoToCollection together with the caller's
' aceList. Which child-object rows appear depends on whether the trustee has an entry in
' rightsCache and on that entry's ExtendedRightCount. Errors are suppressed throughout, and the
' error state is read only to tell whether the cache lookup failed.
Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Imports GPMGMTLib
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Text.RegularExpressions
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class GroupPolicyObject

#Region "Private functions"

    ''' <summary>
    ''' The entry is read late-bound, so ace needs AceType, AceFlags, AccessMask, ObjectType,
    ''' InheritedObjectType, Flags and Trustee members. Results reach the caller only through the
    ''' rows passed along with aceList. No return value is assigned, so the function yields Nothing.
    ''' rightsCache is only read here, never changed.
    ''' </summary>
    Private Function BuildAceEntries(ByRef ace As Object, ByRef aceList As List(Of AccessControlEntry),
                       ByRef rightsCache As Dictionary(Of String, UserRightsEntry)) As Object
        ' With errors resumed, a failing property read or add call skips just that statement, and
        ' the remaining rows are still attempted. Any such error stays in Err until it is cleared,
        ' which is why Err is cleared right before the cache lookup.
        On Error Resume Next

        ' FullControlSet is set only by the top read bit and WriteSet only by the write bit. They
        ' stop the finer read or write rows from repeating what a plain Read or Write row already
        ' says.
        Dim FullControlSet As Boolean
        Dim WriteSet As Boolean
        Dim flag As Short
        ' Both masks start at 0. They become nonzero only when a detailed read or write row is
        ' added for an entry without an ObjectType, or become -1 when the top read or write bit is
        ' set. Only the branch for more than one extended right reads them.
        Dim readMask As Integer = 0
        Dim writeMask As Integer = 0

        Dim schemaRightsObject As UserRightsEntry

        ' Allowed and denied entries, plain or object-specific, map to Allow or Deny, and an audit
        ' entry is named by its success and failure flags. Any other type leaves acType as
        ' Nothing, and rows are still added with that value.
        Dim acType As String
        If ace.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_ALLOWED Then
            acType = "Allow"
        ElseIf ace.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_DENIED Then
            acType = "Deny"
        ElseIf ace.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_ALLOWED_OBJECT Then
            acType = "Allow"
        ElseIf ace.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_DENIED_OBJECT Then
            acType = "Deny"
        ElseIf ace.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_SYSTEM_AUDIT _
            Or ace.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_SYSTEM_AUDIT_OBJECT Then
            ' Both audit flags give All, one flag gives Success or Fail, and neither gives
            ' Unknown. The both-flags test must come first, or an entry with both flags would stop
            ' at Success.
            If (ace.AceFlags And (DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS Or DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS)) _
                = (DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS Or DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS) Then
                acType = "All"
            ElseIf (ace.AceFlags And DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS) = DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS Then
                acType = "Success"
            ElseIf (ace.AceFlags And DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS) = DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS Then
                acType = "Fail"
            Else
                acType = "Unknown"
            End If
        End If

        Dim aclInheritance As String
        Dim aclPropagation As String
        ' Both strings are declared unset and passed to this helper. Whatever it leaves in them
        ' goes out with every row added for this entry.
        Call DirectoryUtilities.GetACEInformation(ace, aclInheritance, aclPropagation)

        Dim aclRights As String
        Dim permittedFunctions As String

        ' Only this exact mask with no object type collapses to a single Full Control row and
        ' skips every check below. Any other mask, even one holding more bits than this, is
        ' decoded bit by bit. Here an empty ObjectType counts as none, while the IsNothing tests
        ' below treat an empty string as present.
        If ace.AccessMask = 983551 AndAlso String.IsNullOrEmpty(ace.ObjectType) Then
            aclRights = "Full Control"
            Call DirectoryUtilities.AddSecurityInfoToCollection(acType, aclRights, ace.Trustee,
                                                       aclInheritance, aclPropagation, aceList)
        Else
            ' A zero mask adds no rows at all, not even owner or permission rows.
            If Not ace.AccessMask = 0 Then
                ' The two top bits of the mask give coarse Read and Write rows whatever ObjectType
                ' holds. They also set the matching mask to -1, so later code sees that a read or
                ' write right was found.
                If (ace.AccessMask And &H80000000) = &H80000000 Then
                    FullControlSet = True
                    readMask = -1
                    aclRights = "Read"
                    Call DirectoryUtilities.AddSecurityInfoToCollection(acType, aclRights, ace.Trustee,
                                                               aclInheritance, aclPropagation, aceList)
                End If
                If (ace.AccessMask And &H40000000) = &H40000000 Then
                    WriteSet = True
                    writeMask = -1
                    aclRights = "Write"
                    Call DirectoryUtilities.AddSecurityInfoToCollection(acType, aclRights, ace.Trustee,
                                                               aclInheritance, aclPropagation, aceList)
                End If
                ' The detailed read rows are skipped once Read has been added, since that row
                ' already covers them.
                If Not FullControlSet Then
                    If ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_ACTRL_DS_LIST Then
                        If IsNothing(ace.ObjectType) Then
                            ' The amount added is the bit tested above. A nonzero readMask or
                            ' writeMask later tells that some read or write right was counted.
                            readMask += 4
                            aclRights = "List Contents"
                            Call DirectoryUtilities.AddSecurityInfoToCollection(acType, aclRights, ace.Trustee,
                                                                       aclInheritance, aclPropagation, aceList)
                        End If
                    End If
                    ' Read All Properties adds 16 to readMask only for an entry without an
                    ' ObjectType. The object-scoped case below adds a row but counts nothing.
                    If ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                        If IsNothing(ace.ObjectType) Then
                            readMask += 16
                            aclRights = "Read All Properties"
                            Call DirectoryUtilities.AddSecurityInfoToCollection(acType, aclRights, ace.Trustee,
                                                                       aclInheritance, aclPropagation, aceList)
                        ElseIf Not IsNothing(ace.InheritedObjectType) Then
                            ' A property-scoped entry gives Read Property only if it also names an
                            ' inherited object type. With ObjectType set but no
                            ' InheritedObjectType, no read-property row is added.
                            aclRights = "Read Property"
                            Call DirectoryUtilities.AddSecurityInfoToCollection(acType, aclRights, ace.Trustee,
                                                                       aclInheritance, aclPropagation, aceList)
                        End If
                    End If
                    ' Read Permissions has no per-object form here, so an entry with an ObjectType
                    ' adds nothing for this bit.
                    If ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_READ_CONTROL Then
                        If IsNothing(ace.ObjectType) Then
                            readMask += 131072
                            aclRights = "Read Permissions"
                            Call DirectoryUtilities.AddSecurityInfoToCollection(acType, aclRights, ace.Trustee,
                                                                       aclInheritance, aclPropagation, aceList)
                        End If
                    End If
                End If
                ' Writes follow the same rule as reads: detailed write rows appear only when Write
                ' was not added, and the write-all and validated-write rows appear only for
                ' entries without an ObjectType.
                If Not WriteSet Then
                    If ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                        If IsNothing(ace.ObjectType) Then
                            writeMask += 32
                            aclRights = "Write All Properties"
                            Call DirectoryUtilities.AddSecurityInfoToCollection(acType, aclRights, ace.Trustee,
                                                                       aclInheritance, aclPropagation, aceList)
                        ElseIf Not IsNothing(ace.InheritedObjectType) Then
                            ' Write Property follows the read-property rule: ObjectType and
                            ' InheritedObjectType must both be set.
                            aclRights = "Write Property"
                            Call DirectoryUtilities.AddSecurityInfoToCollection(acType, aclRights, ace.Trustee,
                                                                       aclInheritance, aclPropagation, aceList)
                        End If
                    End If
                    If ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_SELF Then
                        If IsNothing(ace.ObjectType) Then
                            writeMask += 8
                            aclRights = "All Validated Writes"
                            Call DirectoryUtilities.AddSecurityInfoToCollection(acType, aclRights, ace.Trustee,
                                                                       aclInheritance, aclPropagation, aceList)
                        End If
                    End If
                End If
                ' Apply Group Policy needs three things: the control-access bit, the
                ' object-type-present flag, and an ObjectType equal to the fixed GUID written in
                ' upper case. It is checked regardless of the Read and Write bits.
                If (ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CONTROL_ACCESS) _
                        = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CONTROL_ACCESS Then
                    If (ace.Flags And DirectoryConstants.ObjectAceFlags2.ADS_FLAG_OBJECT_TYPE_PRESENT) _
                        = DirectoryConstants.ObjectAceFlags2.ADS_FLAG_OBJECT_TYPE_PRESENT Then
                        If ace.ObjectType = UCase("{EDACFD8F-FFB3-11D1-B41D-00A0C968F939}") Then
                            aclRights = "Apply Group Policy"
                            Call DirectoryUtilities.AddSecurityInfoToCollection(acType, aclRights, ace.Trustee,
                                                                       aclInheritance, aclPropagation, aceList)
                        End If
                    End If
                End If
                ' Clears any error left by the steps above, so that Err.Number after the next
                ' statement reflects only the cache lookup.
                Err.Clear()

                ' A trustee missing from the dictionary, or a Nothing trustee, makes Item raise an
                ' error. With errors resumed, schemaRightsObject is left unassigned and Err.Number
                ' becomes nonzero, which selects the uncached branch below.
                schemaRightsObject = rightsCache.Item(ace.Trustee)

                ' When the trustee is not cached, the child bits decide the child-object rows,
                ' and only for an entry without an ObjectType.
                If Not Err.Number = 0 Then
                    ' Only the create-child (1) and delete-child (2) bits of the mask count here,
                    ' whatever other bits it holds. For example, AccessMask 21 with no ObjectType
                    ' gives flag = 1 and a "Create All Child Objects" row follows.
                    flag = ace.AccessMask And (DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD)
                    ' After masking, flag can only hold 0 to 3, so the Short cannot overflow and
                    ' the three cases cover every nonzero value.
                    If Not flag = 0 Then
                        If IsNothing(ace.ObjectType) Then
                            ' 1, 2 and 3 name create, delete or both. Other bits, such as the
                            ' Modify Owner bit checked further down, do not change them.
                            Select Case flag
                                Case 1
                                    permittedFunctions = "Create All Child Objects"
                                    Call DirectoryUtilities.AddSecurityInfoToCollection(acType, permittedFunctions, ace.Trustee,
                                                                               aclInheritance, aclPropagation, aceList)
                                Case 2
                                    permittedFunctions = "Delete All Child Objects"
                                    Call DirectoryUtilities.AddSecurityInfoToCollection(acType, permittedFunctions, ace.Trustee,
                                                                               aclInheritance, aclPropagation, aceList)
                                Case 3
                                    permittedFunctions = "Create All Child Objects"
                                    Call DirectoryUtilities.AddSecurityInfoToCollection(acType, permittedFunctions, ace.Trustee,
                                                                               aclInheritance, aclPropagation, aceList)
                                    permittedFunctions = "Delete All Child Objects"
                                    Call DirectoryUtilities.AddSecurityInfoToCollection(acType, permittedFunctions, ace.Trustee,
                                                                               aclInheritance, aclPropagation, aceList)
                            End Select
                        End If
                    End If
                    ' Clears the lookup error so that it does not carry into later steps or back
                    ' to the caller's Err.
                    Err.Clear()
                ElseIf Err.Number = 0 And _
                    schemaRightsObject.ExtendedRightCount = 1 Then
                    ' With exactly one extended right, the create and delete bits are tested
                    ' separately and only for an entry without an ObjectType. For example, mask 3
                    ' gives a Create row and then a Delete row, while an object-specific entry
                    ' adds no child rows.
                    If IsNothing(ace.ObjectType) Then
                        If (ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                            permittedFunctions = "Create All Child Objects"
                            Call DirectoryUtilities.AddSecurityInfoToCollection(acType, permittedFunctions, ace.Trustee,
                                                                       aclInheritance, aclPropagation, aceList)
                        End If
                        If (ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                            permittedFunctions = "Delete All Child Objects"
                            Call DirectoryUtilities.AddSecurityInfoToCollection(acType, permittedFunctions, ace.Trustee,
                                                                       aclInheritance, aclPropagation, aceList)
                        End If
                    Else
                        Err.Clear()
                    End If
                ElseIf Err.Number = 0 And
                       schemaRightsObject.ExtendedRightCount = 0 Then
                    ' This is the same child-bit rule as for an uncached trustee, but here it
                    ' applies whether or not the entry has an ObjectType.
                    flag = ace.AccessMask And (DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD)
                    If Not flag = 0 Then
                        ' For example, an object-specific entry with mask 2 still gives Delete All
                        ' Child Objects here, where the one-right branch would add nothing.
                        Select Case flag
                            Case 1
                                permittedFunctions = "Create All Child Objects"
                                Call DirectoryUtilities.AddSecurityInfoToCollection(acType, permittedFunctions, ace.Trustee,
                                                                           aclInheritance, aclPropagation, aceList)
                            Case 2
                                permittedFunctions = "Delete All Child Objects"
                                Call DirectoryUtilities.AddSecurityInfoToCollection(acType, permittedFunctions, ace.Trustee,
                                                                           aclInheritance, aclPropagation, aceList)
                            Case 3
                                permittedFunctions = "Create All Child Objects"
                                Call DirectoryUtilities.AddSecurityInfoToCollection(acType, permittedFunctions, ace.Trustee,
                                                                           aclInheritance, aclPropagation, aceList)
                                permittedFunctions = "Delete All Child Objects"
                                Call DirectoryUtilities.AddSecurityInfoToCollection(acType, permittedFunctions, ace.Trustee,
                                                                           aclInheritance, aclPropagation, aceList)
                        End Select
                    End If
                ElseIf Err.Number = 0 And
                       schemaRightsObject.ExtendedRightCount > 1 Then
                    Err.Clear()
                    ' With more than one extended right, the mask must equal the create bit, the
                    ' delete bit or both exactly. Failing that, the child-bit rule is used only if
                    ' some read or write right was counted.
                    If IsNothing(ace.ObjectType) Then
                        ' For example, mask 1 gives only Create All Child Objects, and mask 3
                        ' gives both rows. Mask 17 fails all three exact tests, but its
                        ' read-all-properties bit made readMask 16, so the fallback turns its
                        ' create bit into a Create row. A mask holding the create bit plus only
                        ' bits that add no read or write row gives no child rows.
                        If ace.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                            permittedFunctions = "Create All Child Objects"
                            Call DirectoryUtilities.AddSecurityInfoToCollection(acType, permittedFunctions, ace.Trustee,
                                                                       aclInheritance, aclPropagation, aceList)
                        ElseIf ace.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                            permittedFunctions = "Delete All Child Objects"
                            Call DirectoryUtilities.AddSecurityInfoToCollection(acType, permittedFunctions, ace.Trustee,
                                                                       aclInheritance, aclPropagation, aceList)
                        ElseIf ace.AccessMask = (DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD _
                            Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) Then
                            permittedFunctions = "Create All Child Objects"
                            Call DirectoryUtilities.AddSecurityInfoToCollection(acType, permittedFunctions, ace.Trustee,
                                                                       aclInheritance, aclPropagation, aceList)
                            permittedFunctions = "Delete All Child Objects"
                            Call DirectoryUtilities.AddSecurityInfoToCollection(acType, permittedFunctions, ace.Trustee,
                                                                       aclInheritance, aclPropagation, aceList)
                        ElseIf readMask <> 0 Or writeMask <> 0 Then
                            ' With the top read bit set, readMask is -1, so a coarse Read row
                            ' alone is enough to let this fallback run.
                            flag = ace.AccessMask And (DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD)
                            If Not flag = 0 Then
                                Select Case flag
                                    Case 1
                                        permittedFunctions = "Create All Child Objects"
                                        Call DirectoryUtilities.AddSecurityInfoToCollection(acType, permittedFunctions, ace.Trustee,
                                                                                   aclInheritance, aclPropagation, aceList)
                                    Case 2
                                        permittedFunctions = "Delete All Child Objects"
                                        Call DirectoryUtilities.AddSecurityInfoToCollection(acType, permittedFunctions, ace.Trustee,
                                                                                   aclInheritance, aclPropagation, aceList)
                                    Case 3
                                        permittedFunctions = "Create All Child Objects"
                                        Call DirectoryUtilities.AddSecurityInfoToCollection(acType, permittedFunctions, ace.Trustee,
                                                                                   aclInheritance, aclPropagation, aceList)
                                        permittedFunctions = "Delete All Child Objects"
                                        Call DirectoryUtilities.AddSecurityInfoToCollection(acType, permittedFunctions, ace.Trustee,
                                                                                   aclInheritance, aclPropagation, aceList)
                                End Select
                            End If
                        End If
                    End If
                    Err.Clear()
                End If
                ' The owner, permissions and subtree rows are checked last for every nonzero mask
                ' that was not collapsed to Full Control. This happens whether or not the trustee
                ' was cached and whatever ObjectType holds, so these rows follow any read, write,
                ' group-policy and child rows for the same entry.
                If (ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_WRITE_OWNER) _
                    = DirectoryConstants.AccessRights.ADS_RIGHT_WRITE_OWNER Then
                    permittedFunctions = "Modify Owner"
                    Call DirectoryUtilities.AddSecurityInfoToCollection(acType, permittedFunctions, ace.Trustee,
                                                               aclInheritance, aclPropagation, aceList)
                End If
                If (ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_WRITE_DAC) _
                    = DirectoryConstants.AccessRights.ADS_RIGHT_WRITE_DAC Then
                    permittedFunctions = "Modify Permissions"
                    Call DirectoryUtilities.AddSecurityInfoToCollection(acType, permittedFunctions, ace.Trustee,
                                                               aclInheritance, aclPropagation, aceList)
                End If
                If (ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_TREE) _
                    = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_TREE Then
                    permittedFunctions = "Delete Subtree"
                    Call DirectoryUtilities.AddSecurityInfoToCollection(acType, permittedFunctions, ace.Trustee,
                                                               aclInheritance, aclPropagation, aceList)
                End If
            End If
        End If
    End Function

#End Region

End Class
End Namespace
