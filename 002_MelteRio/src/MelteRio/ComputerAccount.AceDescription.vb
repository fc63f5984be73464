' Translates one late-bound directory access-control entry into readable permission rows and
' appends them to the caller's list. The entry's ACE type, plus audit flags for audit entries,
' gives the Allow, Deny, All, Success, Fail or Unknown label. DirectoryUtilities.GetACEInformation
' supplies the inheritance strings, and each recognised right becomes a row through
' DirectoryUtilities.AddSecurityInfoToCollection. A lookup of the trustee in the caller's rights
' dictionary chooses how the create-child, delete-child and extended-right bits are read, and some
' cases go on to AddObjectSecurityInfo. Errors are suppressed throughout, and Err.Number is read
' only to learn whether that dictionary lookup failed.
Imports EVRENOManager60
Imports System.Management
Imports System.Net
Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Imports System.Security.Cryptography
Imports System.Net.Sockets
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class ComputerAccount
#Region "Private functions"

    ''' <summary>
    ''' The entry is typed Object, so ACEType, AceFlags, AccessMask, ObjectType and Trustee are
    ''' resolved at run time. The method's output is the rows it appends to lstAllowDenySecurity, in
    ''' the order of the checks below. dicADRights is only read, through one lookup by trustee. If
    ''' that dictionary is Nothing, the lookup fails and the entry is handled as if its trustee had
    ''' no record.
    ''' </summary>
    Private Function CollectAceSecurityInfo(ByRef strName As Object, ByRef lstAllowDenySecurity As List(Of AccessControlEntry), ByRef dicADRights As Dictionary(Of String, UserRightsEntry)) As Object
        ' From here on, any run-time error, including a failed late-bound member access, is
        ' skipped and execution goes on at the next statement. Err therefore has to be cleared
        ' just before any statement whose success is later judged from Err.Number.
        On Error Resume Next
        ' Go by where these are set. blnRWAllowRestOfPermDeny turns True when the &H80000000 bit
        ' is present, and that skips the detailed read checks. blnFullControl turns True when the
        ' &H40000000 bit is present, and that skips the write-property and validated-write checks.
        Dim blnFullControl As Boolean, blnRWAllowRestOfPermDeny As Boolean
        ' intMainRead and intMainWrite collect the read and write bits already reported as rows.
        ' The branch for a trustee with zero extended rights subtracts both from the mask to find
        ' the bits still unreported.
        Dim intNumberExtendedRights As Integer, intMainRead As Integer = 0, intMainWrite As Integer = 0
        Err.Clear()
        Dim objADRights As UserRightsEntry, strACCEType As String

        ' Any ACE type not matched below keeps this empty label, and its rows are still added with
        ' that empty label.
        strACCEType = String.Empty
        If strName.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_ALLOWED Then
            strACCEType = "Allow"
        ElseIf strName.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_DENIED Then
            strACCEType = "Deny"
        ElseIf strName.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_ALLOWED_OBJECT Then
            strACCEType = "Allow"
        ElseIf strName.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_DENIED_OBJECT Then
            strACCEType = "Deny"
        ElseIf strName.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_SYSTEM_AUDIT Or strName.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_SYSTEM_AUDIT_OBJECT Then
            ' Both audit flags together give "All". Only the successful-access flag gives
            ' "Success", only the failed-access flag gives "Fail", and neither gives "Unknown".
            If (strName.AceFlags And (DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS Or DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS)) = (DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS Or DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS) Then
                strACCEType = "All"
            ElseIf (strName.AceFlags And DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS) = DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS Then
                strACCEType = "Success"
            ElseIf (strName.AceFlags And DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS) = DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS Then
                strACCEType = "Fail"
            Else
                strACCEType = "Unknown"
            End If
        End If

        Err.Clear()
        Dim strInheritType As String = String.Empty
        Dim strApplyOnto As String
        ' The inheritance and apply-onto strings given to this call are passed unchanged to every
        ' row added below.
        Call DirectoryUtilities.GetACEInformation(strName, strInheritType, strApplyOnto)

        Err.Clear()
        Dim strAppliesTo As String = String.Empty
        ' An exact mask of 983551 with a null or empty ObjectType gives a single "Full Control"
        ' row and nothing more, because every later check, the owner, permission and subtree ones
        ' included, sits in the ElseIf branch. The same mask with an ObjectType set goes through
        ' the detailed checks instead.
        If strName.AccessMask = 983551 AndAlso String.IsNullOrEmpty(strName.ObjectType) Then
            strAppliesTo = "Full Control"
            DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
        ElseIf strName.AccessMask <> 0 Then
            ' When this bit is set, intMainRead is overwritten with it rather than added to, so
            ' that later subtraction removes exactly this bit.
            If (strName.AccessMask And &H80000000) = &H80000000 Then
                blnRWAllowRestOfPermDeny = True
                intMainRead = &H80000000
                strAppliesTo = "Read"
                DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
            End If
            If (strName.AccessMask And &H40000000) = &H40000000 Then
                blnFullControl = True
                intMainWrite = &H40000000
                strAppliesTo = "Write"
                DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
            End If
            ' The individual read rights are listed only when the &H80000000 bit is absent, and
            ' each one found adds its bit to intMainRead. For example, mask 131092 (4+16+131072)
            ' with no ObjectType gives List Contents, Read All Properties and Read Permissions,
            ' and intMainRead ends at 131092.
            If blnRWAllowRestOfPermDeny = False Then
                If strName.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_ACTRL_DS_LIST Then
                    intMainRead = intMainRead + 4
                    strAppliesTo = "List Contents"
                    DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                End If
                ' Only an ObjectType of Nothing counts as object-wide here. An empty-string
                ' ObjectType is accepted by the Full Control test but skips this check.
                If IsNothing(strName.ObjectType) Then
                    If strName.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                        intMainRead = intMainRead + 16
                        strAppliesTo = "Read All Properties"
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                    End If
                End If
                If strName.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_READ_CONTROL Then
                    intMainRead = intMainRead + 131072
                    strAppliesTo = "Read Permissions"
                    DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                End If

                ' Each property-set block below compares ObjectType with the upper-cased GUID
                ' literal and needs the mask to match exactly. READ_PROP alone gives the read row,
                ' WRITE_PROP alone gives the write row, and 48 gives both rows. A mask with any
                ' extra bit, such as READ_CONTROL, gets no row from the block.
                If strName.ObjectType = UCase("{4c164200-20c0-11d0-a768-00aa006e0529}") Then
                    If strName.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                        strAppliesTo = "Read Account Restrictions"
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                    ElseIf strName.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                        strAppliesTo = "Write Account Restrictions"
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                    ElseIf strName.AccessMask = CType(48, DirectoryConstants.AccessRights) Then
                        'Read Account Restrictions, Write Account Restrictions
                        strAppliesTo = "Read Account Restrictions"
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                        strAppliesTo = "Write Account Restrictions"
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                    End If
                End If
                ' Same exact-mask pattern as the block above, for this GUID. The same GUID is
                ' checked again further down against DS_SELF.
                If strName.ObjectType = UCase("{72e39547-7b18-11d1-adef-00c04fd8d5cd}") Then
                    If strName.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                        strAppliesTo = "Read DNS Host Name Attributes"
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                    ElseIf strName.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                        strAppliesTo = "Write DNS Host Name Attributes"
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                    ElseIf strName.AccessMask = CType(48, DirectoryConstants.AccessRights) Then
                        strAppliesTo = "Read DNS Host Name Attributes"
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                        strAppliesTo = "Write DNS Host Name Attributes"
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                    End If
                End If
                If strName.ObjectType = UCase("{77B5B886-944A-11d1-AEBD-0000F80367C1}") Then
                    If strName.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                        strAppliesTo = "Read Personal Information "
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                    ElseIf strName.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                        strAppliesTo = "Write Personal Information "
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                    ElseIf strName.AccessMask = CType(48, DirectoryConstants.AccessRights) Then
                        strAppliesTo = "Read Personal Information "
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                        strAppliesTo = "Write Personal Information "
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                    End If
                End If
                If strName.ObjectType = UCase("{e48d0154-bcf8-11d1-8702-00c04fb96050}") Then
                    If strName.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                        strAppliesTo = "Read Public Information"
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                    ElseIf strName.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                        strAppliesTo = "Write Public Information"
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                    ElseIf strName.AccessMask = CType(48, DirectoryConstants.AccessRights) Then
                        strAppliesTo = "Read Public Information"
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                        strAppliesTo = "Write Public Information"
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                    End If
                End If

            End If
            ' These write rights are skipped when the &H40000000 bit was found. Each one found
            ' adds its bit to intMainWrite, so the zero-extended-rights branch will not count it
            ' again.
            If blnFullControl = False Then
                If IsNothing(strName.ObjectType) Then
                    If strName.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                        intMainWrite = intMainWrite + 32
                        strAppliesTo = "Write All Properties"
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                    End If
                End If

                If IsNothing(strName.ObjectType) Then
                    If strName.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_SELF Then
                        intMainWrite = intMainWrite + 8
                        strAppliesTo = "All Validated Writes"
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                    End If
                End If
            End If

            ' This row depends only on ObjectType; the mask bits are not examined.
            If strName.ObjectType = UCase("{68B1D179-0D15-4d4f-AB71-46152E79A7BC}") Then
                strAppliesTo = "Allowed to Authenticate"
                DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
            End If
            ' For an object-wide entry, "All Extended Rights" here needs the whole mask to equal
            ' All_Extended_Rights. In the Else branch, the named extended rights are matched by
            ' ObjectType alone, whatever the mask holds.
            If IsNothing(strName.ObjectType) Then
                If strName.AccessMask = DirectoryConstants.All_Extended_Rights Then
                    strAppliesTo = "All Extended Rights"
                    DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                End If
            Else
                If strName.ObjectType = UCase("{ab721a53-1e2f-11d0-9819-00aa0040529b}") Then
                    strAppliesTo = "Change Password"
                    DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                ElseIf strName.ObjectType = UCase("{ab721a56-1e2f-11d0-9819-00aa0040529b}") Then
                    strAppliesTo = "Receive AS"
                    DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                ElseIf strName.ObjectType = UCase("{00299570-246d-11d0-a768-00aa006e0529}") Then
                    strAppliesTo = "Reset Password"
                    DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                ElseIf strName.ObjectType = UCase("{ab721a54-1e2f-11d0-9819-00aa0040529b}") Then
                    strAppliesTo = "Send As"
                    DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                End If
            End If
            If strName.ObjectType = UCase("{72e39547-7b18-11d1-adef-00c04fd8d5cd}") Then
                ' This needs a mask exactly equal to DS_SELF. The service-principal-name check
                ' below only tests the DS_SELF bit with And, so a mask with extra bits still gives
                ' that row but not this one.
                If strName.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_SELF Then
                    strAppliesTo = "Validated Write to DNS host name"
                    DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                End If
            End If
            If strName.ObjectType = UCase("{f3a64788-5306-11d1-a9c5-0000f80367c1}") Then
                If strName.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_SELF Then
                    strAppliesTo = "Validated write to service principal name"
                    DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                End If
            End If
            ' Clearing here keeps a leftover error from any earlier late-bound call from being
            ' taken as a failed lookup.
            Err.Clear()
            ' Dictionary.Item throws when the key is absent, or when the trustee is Nothing. Under
            ' Resume Next the assignment is then skipped, objADRights stays Nothing, and
            ' Err.Number is nonzero.
            objADRights = dicADRights.Item(strName.Trustee)
            If Err.Number <> 0 Then
                ' Only the create-child (1) and delete-child (2) bits of the mask count here,
                ' whatever other bits it holds. For example, mask 21 with no ObjectType gives 1,
                ' which lists only "Create All Child Objects".
                intNumberExtendedRights = strName.AccessMask And (DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD)
                If intNumberExtendedRights <> 0 Then
                    If IsNothing(strName.ObjectType) Then
                        If intNumberExtendedRights = 1 Then
                            strAppliesTo = "Create All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                        ElseIf intNumberExtendedRights = 2 Then
                            strAppliesTo = "Delete All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                        ElseIf intNumberExtendedRights = 3 Then
                            strAppliesTo = "Create All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                            strAppliesTo = "Delete All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                        End If
                    End If
                End If
                ' Resets Err after the missing-trustee path so that later statements start from a
                ' clean error state.
                Err.Clear()
            ElseIf Err.Number = 0 And objADRights.ExtendedRightCount = 1 Then
                If IsNothing(strName.ObjectType) Then
                    If (strName.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                        strAppliesTo = "Create All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                        intNumberExtendedRights = 1
                    End If
                    If (strName.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                        strAppliesTo = "Delete All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                        intNumberExtendedRights = intNumberExtendedRights + 2
                    End If
                    ' The mask minus the child bits just counted must equal CONTROL_ACCESS
                    ' exactly. For example, mask 1+2+CONTROL_ACCESS gives a counter of 3, the
                    ' difference is CONTROL_ACCESS, and the row is added. Adding READ_CONTROL to
                    ' the mask makes the difference miss, so the row is not added.
                    If strName.AccessMask - intNumberExtendedRights = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CONTROL_ACCESS Then
                        strAppliesTo = "All Extended Rights"
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                    End If
                Else
                    Err.Clear()
                    ' An entry that has an ObjectType is passed whole, with the same label and
                    ' inheritance strings, to AddObjectSecurityInfo for the object-specific rows.
                    AddObjectSecurityInfo(strACCEType, strName, strInheritType, strApplyOnto, lstAllowDenySecurity)
                End If
            ElseIf Err.Number = 0 And objADRights.ExtendedRightCount = 0 Then
                ' The remainder is the mask minus the read and write bits already reported. For
                ' example, mask 131349 with no ObjectType and no &H80000000 or &H40000000 bit
                ' gives intMainRead 131092 and intMainWrite 0. That leaves 257, so bit 1 gives
                ' "Create All Child Objects" and bit 256 gives "All Extended Rights".
                intNumberExtendedRights = strName.AccessMask - (intMainRead + intMainWrite)
                If intNumberExtendedRights <> 0 Then
                    ' The two child-object rows here are tested whatever the ObjectType. Only the
                    ' 256 test below is limited to object-wide entries.
                    If (intNumberExtendedRights And 1) = 1 Then
                        strAppliesTo = "Create All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                    End If
                    If (intNumberExtendedRights And 2) = 2 Then
                        strAppliesTo = "Delete All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                    End If
                    If IsNothing(strName.ObjectType) Then
                        If (intNumberExtendedRights And 256) = 256 Then
                            strAppliesTo = "All Extended Rights"
                            DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                        End If
                    End If
                End If

            ElseIf Err.Number = 0 And objADRights.ExtendedRightCount > 1 Then
                ' With more than one extended right recorded for the trustee, the three bits are
                ' tested directly on the mask and nothing is subtracted.
                Err.Clear()
                If IsNothing(strName.ObjectType) Then

                    If (strName.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                        strAppliesTo = "Create All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                    End If
                    If (strName.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                        strAppliesTo = "Delete All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                    End If
                    If (strName.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CONTROL_ACCESS) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CONTROL_ACCESS Then
                        strAppliesTo = "All Extended Rights"
                        DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
                    End If
                End If
                Err.Clear()
                ' On this path AddObjectSecurityInfo is called for every entry, object-wide or
                ' not, unlike the one-extended-right path, which calls it only when an ObjectType
                ' is set.
                AddObjectSecurityInfo(strACCEType, strName, strInheritType, strApplyOnto, lstAllowDenySecurity)

            End If
            ' The two rows below depend only on ObjectType and are checked whatever the trustee
            ' lookup returned.
            If strName.ObjectType = UCase("{B7B1B3DD-AB09-4242-9E30-9980E5D322F7}") Then
                strAppliesTo = "Generate Resultant Set Of policy (planning) Objects"
                DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)

            End If
            If strName.ObjectType = UCase("{B7B1B3DE-AB09-4242-9E30-9980E5D322F7}") Then
                strAppliesTo = "Generate Resultant Set Of policy (Logging) Objects"
                DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
            End If

            ' Modify Owner, Modify Permissions and Delete Subtree are tested on every entry with a
            ' nonzero mask that is not the exact Full Control case. They ignore ObjectType and the
            ' trustee lookup, and they are added last.
            If (strName.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_WRITE_OWNER) = DirectoryConstants.AccessRights.ADS_RIGHT_WRITE_OWNER Then
                strAppliesTo = "Modify Owner"
                DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
            End If
            If (strName.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_WRITE_DAC) = DirectoryConstants.AccessRights.ADS_RIGHT_WRITE_DAC Then
                strAppliesTo = "Modify Permissions"
                DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
            End If
            If (strName.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_TREE) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_TREE Then
                strAppliesTo = "Delete Subtree"
                DirectoryUtilities.AddSecurityInfoToCollection(strACCEType, strAppliesTo, strName.Trustee, strInheritType, strApplyOnto, lstAllowDenySecurity)
            End If
        End If

    End Function

#End Region
End Class
End Namespace
