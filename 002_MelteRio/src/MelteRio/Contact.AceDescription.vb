' Turns one Active Directory access control entry into labelled permission rows for a contact,
' read late-bound through Object. First the entry type and audit flags give a kind (Allow, Deny,
' All, Success, Fail or Unknown). Then each access-mask bit that is recognised makes one
' AddSecurityInfoToCollection call with that kind, the trustee and the entry's info strings.
' Child-object rights depend on whether the trustee is a key in rightsCache. Errors never stop the
' method, so a missing cache key is detected through Err.Number, and Err must be cleared just
' before that lookup.
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class Contact

#Region " PRIVATE Methods "

    ''' <summary>
    ''' One entry can yield many rows, each passed to AddSecurityInfoToCollection together with
    ''' securityEntries. rightsCache is only read here. No value is ever assigned to the function
    ''' result, so callers get Nothing.
    ''' </summary>
    Private Function DescribeAccessEntry(ByRef aceObject As Object, ByRef securityEntries As List(Of AccessControlEntry), ByRef rightsCache As Dictionary(Of String, UserRightsEntry))
        ' Any failing statement, such as a failed late-bound member access or the dictionary
        ' lookup further down, is skipped and execution goes on at the next line. The cache branch
        ' relies on this to detect a missing trustee.
        On Error Resume Next
        ' Allowed and denied entries map to Allow or Deny whether or not they are object entries,
        ' and audit entries map by their flags. Any other ACE type leaves aceKind empty, and rows
        ' are still recorded with that empty kind.
        Dim aceKind As String = [String].Empty
        'Type
        If aceObject.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_ALLOWED Then
            aceKind = "Allow"
        ElseIf aceObject.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_DENIED Then
            aceKind = "Deny"
        ElseIf aceObject.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_ALLOWED_OBJECT Then
            aceKind = "Allow"
        ElseIf aceObject.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_DENIED_OBJECT Then
            aceKind = "Deny"
        ElseIf aceObject.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_SYSTEM_AUDIT OrElse aceObject.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_SYSTEM_AUDIT_OBJECT Then
            ' Only the success and failure bits are tested, so other flag bits are ignored. An
            ' audit entry with neither bit is labelled "Unknown".
            If (aceObject.AceFlags And (DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS Or DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS)) = (DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS Or DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS) Then
                aceKind = "All"
            ElseIf (aceObject.AceFlags And DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS) = DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS Then
                aceKind = "Success"
            ElseIf (aceObject.AceFlags And DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS) = DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS Then
                aceKind = "Fail"
            Else
                aceKind = "Unknown"
            End If
        End If
        Dim aceInfo As String = [String].Empty
        Dim aceExtraInfo As String
        ' Whatever aceInfo and aceExtraInfo hold after this call is passed unchanged with every
        ' row this entry yields. aceExtraInfo has no initial value before the call.
        DirectoryUtilities.GetACEInformation(aceObject, aceInfo, aceExtraInfo)
        ' readRights and writeRights gather the read and write bits counted below, and the rule
        ' for trustees with several extended rights reads them. remainingRights only ever holds
        ' the create and delete child bits, so it ranges from 0 to 3.
        Dim readGranted As Boolean, writeGranted As Boolean, remainingRights As Int16, readRights As Int32 = 0, writeRights As Int32 = 0
        ' The mask must equal this fixed value exactly, and the entry must name no object type.
        ' String.IsNullOrEmpty lets an empty ObjectType count here, while the later IsNothing
        ' tests treat an empty string as object-specific. A match records a single Full Control
        ' row and skips every finer right, but the owner, permissions and subtree tests at the end
        ' still run.
        If aceObject.AccessMask = 983551 AndAlso [String].IsNullOrEmpty(aceObject.ObjectType) Then
            'Full Control
            DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Full Control", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
        Else
            ' A zero mask skips all the finer tests, and the three final tests find nothing in it
            ' either, so such an entry records no rows.
            If aceObject.AccessMask <> 0 Then
                ' Each bit is tested by And on the late-bound mask, and any nonzero result counts
                ' as True. With READ_CONTROL and READ_PROP both set, only the Read row is
                ' recorded, not Read All Properties.
                If aceObject.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_READ_CONTROL Then
                    ' READ_CONTROL marks the whole entry as readable and skips the finer read rows
                    ' in the Not readGranted block. readRights is set to -1, so that it is nonzero.
                    readGranted = True

                    'Read
                    readRights = -1
                    DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Read", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                End If
                If aceObject.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                    ' WRITE_PROP marks the whole entry as writable and skips the finer write rows
                    ' in the Not writeGranted block. writeRights is set to the WRITE_PROP bit, so
                    ' that it is nonzero.
                    writeGranted = True

                    'Write
                    writeRights = DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP
                    DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Write", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                End If
                ' Reached only without READ_CONTROL, so readRights starts at 0 and each += adds a
                ' distinct bit. For example, a mask of 20 (LIST 4 plus READ_PROP 16) with no
                ' ObjectType ends with readRights 20 and records List Contents and Read All
                ' Properties.
                If Not readGranted Then
                    If aceObject.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_ACTRL_DS_LIST Then
                        readRights += DirectoryConstants.AccessRights.ADS_RIGHT_ACTRL_DS_LIST
                        DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "List Contents", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                    End If
                    If aceObject.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                        ' Read All Properties is recorded only for entries that name no object
                        ' type. Only the two property sets below are recognised for
                        ' object-specific reads; other object types get no read row here.
                        If IsNothing(aceObject.ObjectType) Then
                            readRights += DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP
                            DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Read All Properties", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                        End If
                    End If
                    If aceObject.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_READ_CONTROL Then
                        readRights += DirectoryConstants.AccessRights.ADS_RIGHT_READ_CONTROL
                        DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Read Permissions", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                    End If
                End If
                ' Reached only when WRITE_PROP is absent. A DS_SELF bit (8 in ADSI) records All
                ' Validated Writes and makes writeRights nonzero, which the
                ' several-extended-rights rule later checks.
                If Not writeGranted Then
                    If aceObject.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                        If IsNothing(aceObject.ObjectType) Then
                            writeRights += DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP
                            DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Write All Properties", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                        End If
                    End If
                    If aceObject.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_SELF Then
                        writeRights += DirectoryConstants.AccessRights.ADS_RIGHT_DS_SELF
                        DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "All Validated Writes", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                    End If
                End If

                ' Under the default binary Option Compare, ObjectType must hold this GUID in upper
                ' case with braces to match, and UCase makes the literal upper case. Read and
                ' write on the property set are tested separately, so one entry can record both
                ' rows.
                If aceObject.ObjectType = UCase("{77B5B886-944A-11d1-AEBD-0000F80367C1}") Then
                    If aceObject.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                        DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Read Personal Information ", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                    End If
                    If aceObject.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                        DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Write Personal Information ", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                    End If
                End If
                ' Same pattern for the second recognised property set. An entry whose ObjectType
                ' is neither GUID records no property-set row.
                If aceObject.ObjectType = UCase("{E45795B3-9455-11D1-AEBD-0000F80367C1}") Then
                    If aceObject.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                        DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Read Web Information", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                    End If
                    If aceObject.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                        DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Write Web Information", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                    End If
                End If
                ' Err must be cleared here. Otherwise an error skipped earlier would leave
                ' Err.Number nonzero and make a trustee that is in the cache look like a miss.
                Err.Clear()
                ' A trustee missing from the dictionary, or a Nothing trustee, makes the indexer
                ' throw. On Error Resume Next swallows this, leaves rightsEntry as Nothing and
                ' sets Err.Number, which the next line tests.
                Dim rightsEntry As UserRightsEntry = rightsCache(aceObject.Trustee)
                If Err.Number Then
                    ' In ADSI, create-child is 1 and delete-child is 2. Only these two bits of the
                    ' mask are kept, whatever other bits it holds, so 1, 2 or 3 means create,
                    ' delete or both.
                    remainingRights = aceObject.AccessMask And (DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD)
                    ' Example on a cache miss: a mask of 19 (READ_PROP 16 plus create 1 and delete
                    ' 2) with no ObjectType gives remainingRights 3 and records both child rows.
                    If remainingRights Then
                        If IsNothing(aceObject.ObjectType) Then
                            If remainingRights = 1 Then
                                'Create All Child Objects
                                DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Create All Child Objects", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                            ElseIf remainingRights = 2 Then
                                'Delete All Child Objects
                                DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Delete All Child Objects", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                            ElseIf remainingRights = 3 Then
                                'Create/Delete All Child Objects
                                DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Create All Child Objects", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                                DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Delete All Child Objects", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                            End If
                        End If
                    End If
                Else
                    ' On a cache hit, ExtendedRightCount picks the rule. With exactly one, the
                    ' create and delete child bits are tested one by one. With zero, the child
                    ' bits of the mask are read. With more than one, only an exact create, delete
                    ' or create-plus-delete mask matches; otherwise the child bits are read if any
                    ' read or write right was counted.
                    If Err.Number = 0 And rightsEntry.ExtendedRightCount = 1 Then
                        ' With exactly one extended right, each child bit is tested on its own,
                        ' which yields the same rows as the 1, 2 or 3 test. Object-specific
                        ' entries record no child rows on this path.
                        If IsNothing(aceObject.ObjectType) Then
                            If aceObject.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                                'Create All Child Objects
                                DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Create All Child Objects", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                            End If
                            If aceObject.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                                'Delete All Child Objects
                                DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Delete All Child Objects", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                            End If
                        Else
                            Err.Clear()
                        End If
                    ElseIf Err.Number = 0 And rightsEntry.ExtendedRightCount = 0 Then
                        ' Unlike the other branches, this one makes no ObjectType test, so an
                        ' object-specific entry with child bits still records child rows.
                        remainingRights = aceObject.AccessMask And (DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD)
                        If remainingRights Then
                            If remainingRights = 1 Then
                                'Create All Child Objects
                                DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Create All Child Objects", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                            ElseIf remainingRights = 2 Then
                                'Delete All Child Objects
                                DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Delete All Child Objects", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                            ElseIf remainingRights = 3 Then
                                'Create/Delete All Child Objects
                                DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Create All Child Objects", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                                DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Delete All Child Objects", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                            End If
                        End If
                    ElseIf Err.Number = 0 And rightsEntry.ExtendedRightCount > 1 Then
                        ' Err.Number is already 0 here. The three tests below compare the whole
                        ' mask, not just its child bits, so any extra bit makes them fail.
                        Err.Clear()
                        If IsNothing(aceObject.ObjectType) Then
                            ' Example with two extended rights: a mask of exactly 1 records only
                            ' Create All Child Objects. A mask of 17 (create 1 plus READ_PROP 16)
                            ' fails all three exact tests, but READ_PROP made readRights 16, so
                            ' remainingRights = 17 And 3 = 1 still records Create.
                            If aceObject.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                                'Create All Child Objects
                                DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Create All Child Objects", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                            ElseIf aceObject.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                                'Delete All Child Objects
                                DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Delete All Child Objects", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                            ElseIf aceObject.AccessMask = (DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) Then
                                'Create/Delete All Child Objects
                                DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Create All Child Objects", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                                DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Delete All Child Objects", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                            Else
                                ' With no read or write right counted, a mask that mixes child
                                ' bits with other rights records no child row. For example,
                                ' 0x40001 (WRITE_DAC plus create) yields only Modify Permissions,
                                ' from the tests at the end.
                                If readRights <> 0 Or writeRights <> 0 Then
                                    remainingRights = aceObject.AccessMask And (DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD)
                                    If remainingRights Then
                                        If remainingRights = 1 Then
                                            'Create All Child Objects
                                            DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Create All Child Objects", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                                        ElseIf remainingRights = 2 Then
                                            'Delete All Child Objects
                                            DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Delete All Child Objects", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                                        ElseIf remainingRights = 3 Then
                                            'Create/Delete All Child Objects
                                            DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Create All Child Objects", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                                            DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Delete All Child Objects", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            Err.Clear()
                        End If
                    End If
                End If
            End If
        End If

        ' These three tests run for every entry, whatever branch ran above and whether or not the
        ' cache held the trustee. A Full Control entry therefore also records these rows if its
        ' mask holds the bits.
        If aceObject.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_WRITE_OWNER Then
            DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Modify Owner", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
        End If
        If aceObject.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_WRITE_DAC Then
            DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Modify Permissions", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
        End If
        ' Rows for one entry are always recorded in this order: Full Control or Read and Write,
        ' the finer read and write rights, property sets, child objects, then owner, permissions
        ' and subtree.
        If aceObject.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_TREE Then
            DirectoryUtilities.AddSecurityInfoToCollection(aceKind, "Delete Subtree", aceObject.Trustee, aceInfo, aceExtraInfo, securityEntries)
        End If

    End Function

#End Region ' PRIVATE Methods"

End Class
End Namespace
