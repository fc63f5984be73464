Imports System.Management
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization.Formatters.Soap
Imports EVRENOManager60
Imports EVRENOManager60.EVRENO60
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class User

#Region "Private methods"
    ''' <summary>
    ''' Reads one access rule (ACE) and adds its security information to the rule collection
    ''' </summary>
    Private Function AppendAceSecurityInfo(ByRef sddlAccessRule As Object, ByRef ruleColl As List(Of AccessControlEntry), ByRef extendedRights As Dictionary(Of String, UserRightsEntry)) As Object
        ' Errors are ignored statement by statement here, and the child-object section reads
        ' Err.Number to tell whether the trustee has an entry in extendedRights.
        On Error Resume Next

        ' readRule and writeRule start False and are set only when the top read or write bit is
        ' found. Each then suppresses its group of specific lines below, so the same access is not
        ' listed twice.
        Dim readRule, writeRule As Boolean
        ' Holds only the create-child (1) and delete-child (2) bits of the mask, so 0 to 3.
        Dim controlSDDLAce As Short
        ' countEnum is -1 after the read bit is found. Otherwise it is the sum of the List
        ' Contents, Read All Properties and Read Permissions increments. Its only use is the
        ' nonzero test in the more-than-one-extended-right branch.
        Dim countEnum As Integer = 0
        ' countEnumWrite works the same way for the write bit and the Write All Properties and All
        ' Validated Writes increments. It is read only in that same nonzero test.
        Dim countEnumWrite As Integer = 0
        ' Filled from extendedRights using the trustee as the key. Its ExtendedRightCount (0, 1 or
        ' more) chooses which child-object branch runs.
        Dim extendedRightCount As UserRightsEntry
        ' Filled by GetACEInformation together with inherited. It is passed unchanged to every
        ' AddSecurityInfoToCollection call for this ACE.
        Dim expires As String
        ' Passed as the first argument of every line this method adds, so all lines from one ACE
        ' share one access type.
        Dim accesType As String = String.Empty

        '01.ACE Type
        If sddlAccessRule.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_ALLOWED Then
            ' Any ACE type not listed here leaves accesType empty, and the entry is still reported
            ' with that empty type.
            accesType = "Allow"
        ElseIf sddlAccessRule.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_DENIED Then
            ' A plain denied ACE and an object-specific denied ACE both get the same Deny label.
            accesType = "Deny"
        ElseIf sddlAccessRule.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_ALLOWED_OBJECT Then
            ' An object ACE gets the same Allow label as a plain one. Its object-specific part
            ' shows only through the ObjectType comparisons further down.
            accesType = "Allow"
        ElseIf sddlAccessRule.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_DENIED_OBJECT Then
            accesType = "Deny"
        ElseIf sddlAccessRule.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_SYSTEM_AUDIT Or sddlAccessRule.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_SYSTEM_AUDIT_OBJECT Then
            ' Both flags are tested first, because the single-flag tests below would also match a
            ' mask that has both set.
            If (sddlAccessRule.AceFlags And (DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS Or DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS)) = (DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS Or DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS) Then
                ' An audit ACE with both the success and the failure flag is labelled All.
                accesType = "All"
            ElseIf (sddlAccessRule.AceFlags And DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS) = DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS Then
                ' Reached only when the failure flag is clear, because the both-flags case was
                ' taken above.
                accesType = "Success"
            ElseIf (sddlAccessRule.AceFlags And DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS) = DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS Then
                ' Reached only when the success flag is clear.
                accesType = "Fail"
            Else
                ' An audit ACE with neither flag set still gets a label, Unknown, and goes through
                ' the same mask checks as any other ACE.
                accesType = "Unknown"
            End If
        End If

        '02.Expires
        '03.Inherited

        expires = String.Empty

        'Get inheritance info and expires
        Dim inherited As String
        ' Every line added below carries expires and inherited as they stand after this call.
        DirectoryUtilities.GetACEInformation(sddlAccessRule, expires, inherited)

        ' One variable reused for every line. Each AddSecurityInfoToCollection call passes
        ' whatever text was assigned just before it.
        Dim description As String

        'ACE control

        If sddlAccessRule.AccessMask = 983551 AndAlso String.IsNullOrEmpty(sddlAccessRule.ObjectType) Then
            ' Only a mask equal to this exact value, with ObjectType null or empty, gives Full
            ' Control. Every other check sits in the ElseIf below, so such an ACE adds this one
            ' line and nothing else. A mask of 0 matches neither branch, so it adds no line at
            ' all.
            description = "Full Control"
            ' The entry holds the access type, this text, the trustee, expires and inherited, and
            ' is appended to ruleColl.
            DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
        ElseIf sddlAccessRule.AccessMask <> 0 Then

            'AD Right Read
            If (sddlAccessRule.AccessMask And &H80000000) = &H80000000 Then
                ' Tests the top bit (&H80000000) of the mask. When it is set, a single Read line
                ' stands in for List Contents, Read All Properties and Read Permissions.
                readRule = True
                ' -1 keeps countEnum nonzero for the later test, even though the increments below
                ' are skipped while readRule is True.
                countEnum = -1
                description = "Read"
                DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
            End If

            'AD Right Write
            If (sddlAccessRule.AccessMask And &H40000000) = &H40000000 Then
                ' Tests bit &H40000000. When it is set, a single Write line replaces Write All
                ' Properties and All Validated Writes.
                writeRule = True
                ' -1 keeps countEnumWrite nonzero for the same later test.
                countEnumWrite = -1
                description = "Write"
                DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
            End If

            ' The read-related rights are not listed again when readRule was set above.
            If Not readRule Then

                ' The masked value is used directly as the condition, so any nonzero result counts
                ' as True.
                If sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_ACTRL_DS_LIST Then
                    ' Each increment is the value of the right it counts. Below, a nonzero count
                    ' tells that one of these rights was found.
                    countEnum += 4
                    description = "List Contents"
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                End If

                'Read all properties
                If sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                    ' Read All Properties is reported and counted only for an untyped rule. An
                    ' object-typed read right is reported by the property-set blocks below
                    ' instead.
                    If IsNothing(sddlAccessRule.ObjectType) Then
                        ' For example, an untyped mask holding List Contents and Read All
                        ' Properties leaves countEnum at 4 + 16 = 20.
                        countEnum += 16
                        description = "Read All Properties"
                        DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                    End If
                End If

                'Read permissions
                If sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_READ_CONTROL Then
                    ' This check does not depend on ObjectType, unlike Read All Properties above.
                    countEnum += 131072
                    description = "Read Permissions"
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                End If

            End If

            ' Skipped as a group when the write bit was found. This is independent of readRule, so
            ' an ACE can have Read reported generically and its write rights reported one by one.
            If Not writeRule Then

                'Write all properties
                If sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                    ' Write All Properties is likewise reported and counted only when ObjectType
                    ' is Nothing.
                    If IsNothing(sddlAccessRule.ObjectType) Then
                        ' For example, an untyped mask holding Write All Properties and All
                        ' Validated Writes leaves countEnumWrite at 32 + 8 = 40.
                        countEnumWrite += 32
                        description = "Write All Properties"
                        DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                    End If
                End If

                'All validated writes
                If sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_SELF Then
                    ' Like Read Permissions, this line does not depend on ObjectType.
                    countEnumWrite += 8
                    description = "All Validated Writes"
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                End If

            End If

            'Extended rights validations
            'Account restrictions
            If sddlAccessRule.ObjectType = UCase("{4c164200-20c0-11d0-a768-00aa006e0529}") Then
                ' Each property-set line needs the full read or write bit in the mask, and the
                ' read and write lines are tested independently.
                If (sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                    ' Each property-set block compares ObjectType with one fixed string, and all
                    ' the strings are different. An ACE can therefore match at most one block and
                    ' add at most two lines here.
                    description = "Read Account Restrictions"
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                End If

                ' An ACE that holds both the read and the write bit for this set adds both lines.
                If (sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                    description = "Write Account Restrictions"
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                End If
            End If

            'General information
            If sddlAccessRule.ObjectType = UCase("{59BA2F42-79A2-11D0-9020-00C04FC2D3CF}") Then
                ' Same read test as the other property-set blocks, against this block's own
                ' ObjectType string.
                If (sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                    description = "Read General Information"
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                End If

                ' Tested separately from the read line above.
                If (sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                    description = "Write General Information"
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                End If
            End If

            'Group membership
            If sddlAccessRule.ObjectType = UCase("{BC0AC240-79A9-11D0-9020-00C04FC2D4CF}") Then
                ' The full read bit must be present; a partial overlap with the mask does not
                ' count.
                If (sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                    description = "Read Group Membership"
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                End If

                ' Adds the write line whether or not the read line was added.
                If (sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                    description = "Write Group Membership"
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                End If
            End If

            'Logon information
            If sddlAccessRule.ObjectType = UCase("{5F202010-79A5-11D0-9020-00C04FC2D4CF}") Then
                ' Same pattern of an independent read test and write test.
                If (sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                    description = "Read Logon Information"
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                End If

                ' Only the write bit for this set is checked here.
                If (sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                    description = "Write Logon Information"
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                End If
            End If

            'Personal information
            If sddlAccessRule.ObjectType = UCase("{77B5B886-944A-11d1-AEBD-0000F80367C1}") Then
                If (sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                    ' This text ends with a space, as does the matching write text below. Anything
                    ' comparing descriptions has to allow for that.
                    description = "Read Personal Information "
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                End If

                If (sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                    ' Ends with a space like the read text above.
                    description = "Write Personal Information "
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                End If
            End If

            'Phone and mail options
            If sddlAccessRule.ObjectType = UCase("{E45795B2-9455-11D1-AEBD-0000F80367C1}") Then
                ' Same read test, against this block's own string.
                If (sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                    description = "Read Phone and Mail Options"
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                End If

                ' Independent of the read result above.
                If (sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                    description = "Write Phone and Mail Options"
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                End If
            End If

            'Public information
            If sddlAccessRule.ObjectType = UCase("{e48d0154-bcf8-11d1-8702-00c04fb96050}") Then
                ' This block's string is written in lower case and passed through UCase before the
                ' comparison.
                If (sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                    description = "Read Public Information"
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                End If

                ' Adds the write line for this set when the full write bit is present.
                If (sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                    description = "Write Public Information"
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                End If
            End If

            'Remote access information
            If sddlAccessRule.ObjectType = UCase("{037088F8-0AE1-11D2-B422-00A0C968F939}") Then
                ' Same pattern as the other property sets.
                If (sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                    description = "Read Remote Access Information"
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                End If

                ' Tested separately from the read line.
                If (sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                    description = "Write Remote Access Information"
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                End If
            End If

            'Web information
            If sddlAccessRule.ObjectType = UCase("{E45795B3-9455-11D1-AEBD-0000F80367C1}") Then
                ' Its string differs from the Phone and Mail Options string only in one character,
                ' so both blocks can never match the same ACE.
                If (sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                    description = "Read Web Information"
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                End If

                ' Last of the property-set blocks; the child-object rules follow.
                If (sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                    description = "Write Web Information"
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                End If
            End If

            'AD access rule for child objects. Create and delete child objects can be extended or explicit permissions
            Err.Clear()
            ' Dictionary.Item throws when the key is absent. Under Resume Next that leaves
            ' Err.Number nonzero and extendedRightCount unset, which selects the first branch
            ' below. The Err.Clear just before keeps an earlier error from looking like a missing
            ' key.
            extendedRightCount = extendedRights.Item(sddlAccessRule.Trustee)
            ' The four branches depend on whether the lookup failed and on the count found. A
            ' found entry with a negative count matches none of them and adds no child-object
            ' line.
            If Err.Number <> 0 Then
                ' Only the create-child and delete-child bits of the mask count here, whatever other
                ' bits it holds. For example, an untyped mask of 21 (List Contents, Read All
                ' Properties and create child) gives 1, which is reported as Create All Child Objects.
                controlSDDLAce = sddlAccessRule.AccessMask And (DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD)
                ' Neither child bit is set, so this trustee gets no child-object line.
                If controlSDDLAce = 0 Then
                Else
                    ' When the trustee has no entry, only an untyped ACE reports child-object
                    ' rights. A typed ACE with the same bits adds nothing here.
                    If IsNothing(sddlAccessRule.ObjectType) Then
                        ' A value of 1 means only the create-child bit survived the masking.
                        If controlSDDLAce = 1 Then
                            description = "Create All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                        ElseIf controlSDDLAce = 2 Then
                            description = "Delete All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                        ElseIf controlSDDLAce = 3 Then
                            ' A value of 3 means both bits are set, so two lines are added in the
                            ' order create, then delete.
                            description = "Create All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)

                            description = "Delete All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                        End If
                    End If
                End If

                ' The lookup error is cleared so it does not carry into the extended-right, owner
                ' and permission checks that follow.
                Err.Clear()

            ElseIf Err.Number = 0 And extendedRightCount.ExtendedRightCount = 1 Then   'Extended right

                ' With exactly one extended right, only an untyped ACE is looked at. Its whole
                ' mask must equal the create bit, the delete bit or both.
                If IsNothing(sddlAccessRule.ObjectType) Then

                    ' Only an exact mask match is reported here. A mask with any other bit set
                    ' adds no child-object line in this branch.
                    If sddlAccessRule.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                        ' For example, an untyped mask holding only the create-child bit lands
                        ' here. A mask that also holds List Contents matches none of the three
                        ' comparisons.
                        description = "Create All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                    ElseIf sddlAccessRule.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                        ' Reached only when the delete-child bit is the sole bit in the mask.
                        description = "Delete All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                    ElseIf sddlAccessRule.AccessMask = (DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) Then
                        ' The mask is exactly the two child bits, so both lines are added.
                        description = "Create All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)

                        description = "Delete All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)

                    End If

                Else

                    ' A typed ACE in this branch reports no child-object rights. Only Err is
                    ' cleared.
                    Err.Clear()

                End If

            ElseIf Err.Number = 0 And extendedRightCount.ExtendedRightCount = 0 Then   'Explicit permissions
                ' A trustee with zero extended rights gets the child-object rule whether or not
                ' ObjectType is set.
                controlSDDLAce = sddlAccessRule.AccessMask And (DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD)
                ' Unlike the branches above, here a typed ACE is handled the same way as an
                ' untyped one. For example, a mask of 3 adds both lines, whatever ObjectType
                ' holds.
                If controlSDDLAce = 0 Then
                ElseIf controlSDDLAce = 1 Then
                    description = "Create All Child Objects"
                    ' Only the create bit is set among the two child bits.
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                ElseIf controlSDDLAce = 2 Then
                    description = "Delete All Child Objects"
                    ' Only the delete bit is set among the two child bits.
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                ElseIf controlSDDLAce = 3 Then
                    description = "Create All Child Objects"
                    ' Both child bits are set, so both lines are added.
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)

                    description = "Delete All Child Objects"
                    DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)

                End If
            ElseIf Err.Number = 0 And extendedRightCount.ExtendedRightCount > 1 Then  'More than one extended right
                ' Clears Err before the nested checks, so nothing left over from the lookup
                ' survives into them.
                Err.Clear()

                ' As with a single extended right, a typed ACE adds no child-object line in this
                ' branch.
                If IsNothing(sddlAccessRule.ObjectType) Then

                    ' The exact-mask comparisons come first. When none of them matches, the code
                    ' falls back to the counters.
                    If sddlAccessRule.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                        description = "Create All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                    ElseIf sddlAccessRule.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                        description = "Delete All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                    ElseIf sddlAccessRule.AccessMask = (DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) Then
                        description = "Create All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)

                        description = "Delete All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)

                    ElseIf countEnum <> 0 Or countEnumWrite <> 0 Then

                        ' Reached when the mask also holds other bits and some read or write right
                        ' was found above. For example, the top read bit plus the create bit makes
                        ' countEnum -1 and controlSDDLAce 1, which adds Create All Child Objects.
                        controlSDDLAce = sddlAccessRule.AccessMask And (DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD)

                        ' Nothing is added when the mask holds neither child bit, even though
                        ' countEnum or countEnumWrite is nonzero.
                        If controlSDDLAce = 0 Then
                        ElseIf controlSDDLAce = 1 Then
                            description = "Create All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                        ElseIf controlSDDLAce = 2 Then
                            description = "Delete All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
                        ElseIf controlSDDLAce = 3 Then
                            description = "Create All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)

                            description = "Delete All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)

                        End If
                    End If

                End If

                ' Leaves Err clear at the end of this branch, whichever inner path was taken.
                Err.Clear()

            End If

            'Change Password
            If sddlAccessRule.ObjectType = UCase("{AB721A53-1E2F-11D0-9819-00AA0040529B}") Then
                ' The four extended-right lines depend only on ObjectType, not on any mask bit.
                ' They carry the ACE's access type, so a Deny ACE produces a Deny Change Password
                ' line.
                description = "Change Password"
                DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
            End If

            'Receive As
            If sddlAccessRule.ObjectType = UCase("{AB721A56-1E2F-11D0-9819-00AA0040529B}") Then
                ' The text is written as Receive AS, with capital S, in the report.
                description = "Receive AS"
                DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
            End If

            'Reset password
            If sddlAccessRule.ObjectType = UCase("{00299570-246D-11D0-A768-00AA006E0529}") Then
                ' Like the other extended rights, this line is added whenever ObjectType matches,
                ' regardless of the mask contents.
                description = "Reset Password"
                DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
            End If

            'Send As
            If sddlAccessRule.ObjectType = UCase("{AB721A54-1E2F-11D0-9819-00AA0040529B}") Then
                ' As above, only the ObjectType comparison decides this line.
                description = "Send As"
                DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
            End If

            'ADS rules for modifying permissions of the selected object

            'Modify Owner
            If (sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_WRITE_OWNER) = DirectoryConstants.AccessRights.ADS_RIGHT_WRITE_OWNER Then
                ' The owner, permission and subtree checks run for every nonzero mask that is not
                ' Full Control. They do not depend on ObjectType, readRule or writeRule.
                description = "Modify Owner"
                DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
            End If

            'Modify Permissions
            If (sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_WRITE_DAC) = DirectoryConstants.AccessRights.ADS_RIGHT_WRITE_DAC Then
                ' Tested independently of Modify Owner, so one ACE can add both lines.
                description = "Modify Permissions"
                DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
            End If

            'Delete Subtree
            If (sddlAccessRule.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_TREE) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_TREE Then
                ' The last check. The function never sets its own return value, so callers only
                ' see its effect through ruleColl.
                description = "Delete Subtree"
                DirectoryUtilities.AddSecurityInfoToCollection(accesType, description, sddlAccessRule.Trustee, expires, inherited, ruleColl)
            End If

        End If

    End Function

#End Region


End Class
End Namespace
