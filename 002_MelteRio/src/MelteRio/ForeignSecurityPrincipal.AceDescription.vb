' Turns one Active Directory access control entry into readable permission rows, each added to
' ResultList through DirectoryUtilities.AddSecurityInfoToCollection with an allow, deny or audit
' label, the trustee and inheritance details. The access mask is read in a fixed order. A
' full-control mask stops at one row. Otherwise the code reads generic read and write bits, the
' finer read and write rights, two property-set object types, create and delete child rights, and
' then owner, permission and subtree-delete rights. How child rights are reported depends on the
' trustee's NameDictionary entry and on the iRead and iWrite tallies built earlier in the same
' call.
Imports System.Collections.Generic
Imports System.DirectoryServices
Imports System.Management
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports ActiveDirectory
Namespace MelteRio
Partial Public Class ForeignSecurityPrincipal

    ''' <summary>
    ''' Ace is late bound, so ACEType, AceFlags, AccessMask, ObjectType and Trustee are resolved at
    ''' run time. Rows go only into ResultList, and NameDictionary is only read here, keyed by the
    ''' trustee string.
    ''' </summary>
    Overloads Private Function BuildAceDescriptions(ByRef Ace As Object, ByRef ResultList As List(Of AccessControlEntry), ByRef NameDictionary As Dictionary(Of String, UserRightsEntry)) As Object
        ' Every failing statement is skipped and execution goes on. The trustee lookup below
        ' depends on this, because a missing key leaves its error code in Err.Number instead of
        ' ending the method.
        On Error Resume Next

        ' Set when the generic read or write bit is present, so the finer read or write rights are
        ' not listed on top of it.
        Dim ReadFound As Boolean
        Dim WriteFound As Boolean
        Dim iRes As Short
        Dim iRead As Integer = 0
        Dim iWrite As Integer = 0
        Dim oResolvedValue As UserRightsEntry
        Dim sInhFrom As String
        Dim sType As String
        ' Object ACE types get the same Allow and Deny labels as plain ones. An ACE type that
        ' matches no branch keeps the empty label in every row.
        sType = String.Empty
        If Ace.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_ALLOWED Then
            sType = "Allow"
        ElseIf Ace.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_DENIED Then
            sType = "Deny"
        ElseIf Ace.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_ALLOWED_OBJECT Then
            sType = "Allow"
        ElseIf Ace.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_DENIED_OBJECT Then
            sType = "Deny"
        ElseIf Ace.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_SYSTEM_AUDIT Or Ace.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_SYSTEM_AUDIT_OBJECT Then
            ' Audit entries are labelled from their flags: both the success and failure flags give
            ' All, success alone gives Success, failure alone gives Fail, and neither gives
            ' Unknown.
            If (Ace.AceFlags And (DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS Or DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS)) = (DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS Or DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS) Then
                sType = "All"
            ElseIf (Ace.AceFlags And DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS) = DirectoryConstants.AceFlags.ADS_ACEFLAG_SUCCESSFUL_ACCESS Then
                sType = "Success"
            ElseIf (Ace.AceFlags And DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS) = DirectoryConstants.AceFlags.ADS_ACEFLAG_FAILED_ACCESS Then
                sType = "Fail"
            Else
                sType = "Unknown"
            End If
        End If
        sInhFrom = String.Empty
        Dim sInheritType As String
        ' sInhFrom and sInheritType are handed to GetACEInformation here and then passed unchanged
        ' with every row added below.
        DirectoryUtilities.GetACEInformation(Ace, sInhFrom, sInheritType)

        ' A mask of exactly &HF01FF with no object type gives a single Full Control row and
        ' nothing else. The same mask with an object type goes through the bit-by-bit branch. A
        ' zero mask adds no rows at all. IsNullOrEmpty here accepts Nothing or empty text, while
        ' the later object-type checks test only for Nothing.
        If (Ace.AccessMask = &HF01FF AndAlso String.IsNullOrEmpty(Ace.ObjectType)) Then
            Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Full Control", Ace.Trustee, sInhFrom, sInheritType, ResultList)
        ElseIf Ace.AccessMask <> 0 Then
            ' &H80000000 and &H40000000 are the standard Windows generic read and generic write
            ' bits. Setting iRead or iWrite to -1 leaves a nonzero marker that the child-rights
            ' fallback tests later.
            If (Ace.AccessMask And &H80000000) = &H80000000 Then
                ReadFound = True
                iRead = -1
                Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Read", Ace.Trustee, sInhFrom, sInheritType, ResultList)
            End If
            If (Ace.AccessMask And &H40000000) = &H40000000 Then
                WriteFound = True
                iWrite = -1
                Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Write", Ace.Trustee, sInhFrom, sInheritType, ResultList)
            End If
            ' Worked case: mask &H20014 with no object type and no generic read gives List
            ' Contents, Read All Properties and Read Permissions. iRead ends at &H4 + &H10 +
            ' &H20000 = &H20014.
            If Not ReadFound Then
                If (Ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_ACTRL_DS_LIST) Then
                    ' iRead and iWrite add up the mask bits already reported. Later a nonzero
                    ' value tells that some read or write right was counted.
                    iRead += &H4
                    Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "List Contents", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                End If
                If (Ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP) Then
                    ' Read All Properties is listed only when ObjectType is Nothing. For an
                    ' object-scoped entry, a read-property bit can only show up through the two
                    ' property-set checks below.
                    If (IsNothing(Ace.ObjectType)) Then
                        iRead += &H10
                        Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Read All Properties", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                    End If
                End If
                If (Ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_READ_CONTROL) Then
                    iRead += &H20000
                    Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Read Permissions", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                End If
            End If
            If Not WriteFound Then
                ' Write All Properties needs ObjectType to be Nothing, as in the read case. The
                ' validated-write bit is listed whatever the object type.
                If (Ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP) Then
                    If (IsNothing(Ace.ObjectType)) Then
                        iWrite += &H20
                        Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Write All Properties", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                    End If
                End If
                If (Ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_SELF) Then
                    iWrite += &H8
                    Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "All Validated Writes", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                End If
            End If
            ' These property-set checks run whether or not generic read or write was found, so an
            ' entry can list both the generic row and these rows.
            If Ace.ObjectType = UCase("{77B5B886-944A-11d1-AEBD-0000F80367C1}") Then 'Personal-Information
                If (Ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                    Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Read Personal Information ", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                End If
                If (Ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                    Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Write Personal Information ", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                End If
            End If
            If Ace.ObjectType = UCase("{E45795B3-9455-11D1-AEBD-0000F80367C1}") Then 'Web-Information 
                If (Ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Then
                    Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Read Web Information", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                End If
                If (Ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP Then
                    Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Write Web Information", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                End If
            End If

            ' Clearing here stops an error left by an earlier late-bound call from being read as a
            ' missing trustee below.
            Err.Clear()

            ' A trustee missing from NameDictionary makes the indexer throw KeyNotFoundException.
            ' Under Resume Next the assignment is skipped and Err.Number becomes nonzero. The
            ' later branches read oResolvedValue only when Err.Number is zero, so they see a value
            ' that was actually assigned.
            oResolvedValue = NameDictionary(Ace.Trustee)
            If Err.Number <> 0 Then
                ' Only the create-child (1) and delete-child (2) bits of the mask count here,
                ' whatever other bits it holds.
                iRes = CType(Ace.AccessMask And (DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD), Short)
                ' iRes can only be 0 to 3 here. For example, mask &H20003 gives iRes = 3 and both
                ' child rows, but only when ObjectType is Nothing.
                If iRes Then
                    If (IsNothing(Ace.ObjectType)) Then
                        If iRes = 1 Then
                            Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Create All Child Objects", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                        ElseIf iRes = 2 Then
                            Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Delete All Child Objects", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                        ElseIf iRes = 3 Then
                            Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Create All Child Objects", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                            Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Delete All Child Objects", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                        End If
                    End If
                End If
                ' Cleared so the lookup error does not stay in Err after this branch.
                Err.Clear()
            ElseIf Err.Number = 0 And oResolvedValue.ExtendedRightCount = 1 Then
                If (IsNothing(Ace.ObjectType)) Then
                    If (Ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                        Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Create All Child Objects", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                    End If
                    If (Ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                        Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Delete All Child Objects", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                    End If
                Else
                    Err.Clear()
                End If
            ElseIf Err.Number = 0 And oResolvedValue.ExtendedRightCount = 0 Then
                ' With no extended rights, the child bits are read whether or not an object type
                ' is set.
                iRes = CType(Ace.AccessMask And (DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD), Short)
                If iRes Then
                    If iRes = 1 Then
                        Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Create All Child Objects", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                    ElseIf iRes = 2 Then
                        Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Delete All Child Objects", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                    ElseIf iRes = 3 Then
                        Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Create All Child Objects", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                        Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Delete All Child Objects", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                    End If
                End If
            ElseIf Err.Number = 0 And oResolvedValue.ExtendedRightCount > 1 Then
                Err.Clear()
                If (IsNothing(Ace.ObjectType)) Then
                    ' With more than one extended right, the mask must equal the child bits
                    ' exactly. A mask with other bits falls back to its child bits, and only when
                    ' some read or write bit was counted.
                    If Ace.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                        Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Create All Child Objects", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                    ElseIf Ace.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                        Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Delete All Child Objects", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                    ElseIf Ace.AccessMask = (DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) Then
                        Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Create All Child Objects", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                        Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Delete All Child Objects", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                    ElseIf iRead <> 0 Or iWrite <> 0 Then
                        ' Example: mask &H80000003 with no object type. Generic read set iRead to
                        ' -1, and the mask is not exactly a child combination, so iRes = 3 and
                        ' both child rows are added.
                        iRes = CType(Ace.AccessMask And (DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD), Short)
                        If iRes Then
                            If iRes = 1 Then
                                Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Create All Child Objects", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                            ElseIf iRes = 2 Then
                                Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Delete All Child Objects", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                            ElseIf iRes = 3 Then
                                Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Create All Child Objects", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                                Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Delete All Child Objects", Ace.Trustee, sInhFrom, sInheritType, ResultList)
                            End If
                        End If
                    End If
                End If
                Err.Clear()
            End If
            ' Owner, permission and subtree-delete rights are tested for every nonzero mask other
            ' than the full-control case, whatever the trustee lookup and the generic bits gave.
            If (Ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_WRITE_OWNER) = DirectoryConstants.AccessRights.ADS_RIGHT_WRITE_OWNER Then
                Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Modify Owner", Ace.Trustee, sInhFrom, sInheritType, ResultList)
            End If
            If (Ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_WRITE_DAC) = DirectoryConstants.AccessRights.ADS_RIGHT_WRITE_DAC Then
                Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Modify Permissions", Ace.Trustee, sInhFrom, sInheritType, ResultList)
            End If
            If (Ace.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_TREE) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_TREE Then
                Call DirectoryUtilities.AddSecurityInfoToCollection(sType, "Delete Subtree", Ace.Trustee, sInhFrom, sInheritType, ResultList)
            End If
        End If

    End Function

End Class
End Namespace
