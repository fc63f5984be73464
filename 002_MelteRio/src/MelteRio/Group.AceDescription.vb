' Turns one ADSI access-control entry into named rights and appends one entry per right to
' AceArray through DirectoryUtilities.AddSecurityInfoToCollection. Every entry carries the same
' allow/deny or audit label, trustee, inheritance text and applies-to text. The ACE type and flags
' pick the label, and the access mask is then tested bit by bit. Generic read and write bits stand
' in for the finer rights, a few object-type GUIDs add named rights, and the trustee's entry in
' objCachedExtRightNames decides how the create/delete-child bits are reported.
Imports ActiveDirectory
Imports ActiveDirectory.AdsConstants.AceType
Imports ActiveDirectory.AdsConstants.AceFlags
Imports ActiveDirectory.AdsConstants.AccessRights

Namespace MelteRio
Partial Public Class Group

#Region " ---> Functions for Write ADSI"

#Region " Rights Microsoft"

    ''' <summary>
    ''' The ACE is late-bound, so ACEType, AceFlags, AccessMask, ObjectType and Trustee are read at
    ''' run time. Results go only into AceArray: the return value is never assigned, so the function
    ''' returns Nothing, and a mask of zero adds no entry.
    ''' </summary>
    Private Function DescribeAce(ByRef AceDacl As Object, ByRef AceArray As List(Of AccessControlEntry), ByRef objCachedExtRightNames As Dictionary(Of String, UserRightsEntry)) As Object
        ' Because errors are resumed, a trustee missing from objCachedExtRightNames does not
        ' throw; it shows up in Err.Number right after the lookup.
        On Error Resume Next

        'AD right
        Dim AllowDeny As String

        ' Object-specific ACE types get the same Allow/Deny label as the plain ones. Any ACE type
        ' outside the six listed leaves AllowDeny as Nothing, and that Nothing is still passed to
        ' every entry added below.
        If AceDacl.ACEType = ADS_ACETYPE_ACCESS_ALLOWED Then
            AllowDeny = "Allow"
        ElseIf AceDacl.ACEType = ADS_ACETYPE_ACCESS_DENIED Then
            AllowDeny = "Deny"
        ElseIf AceDacl.ACEType = ADS_ACETYPE_ACCESS_ALLOWED_OBJECT Then
            AllowDeny = "Allow"
        ElseIf AceDacl.ACEType = ADS_ACETYPE_ACCESS_DENIED_OBJECT Then
            AllowDeny = "Deny"
        ElseIf AceDacl.ACEType = ADS_ACETYPE_SYSTEM_AUDIT Or AceDacl.ACEType = ADS_ACETYPE_SYSTEM_AUDIT_OBJECT Then
            ' The two-bit test must come first, since either single-bit test would also match an
            ' audit ACE that has both the success and failure flags.
            If (AceDacl.AceFlags And (ADS_ACEFLAG_SUCCESSFUL_ACCESS Or ADS_ACEFLAG_FAILED_ACCESS)) = (ADS_ACEFLAG_SUCCESSFUL_ACCESS Or ADS_ACEFLAG_FAILED_ACCESS) Then
                AllowDeny = "All"
            ElseIf (AceDacl.AceFlags And ADS_ACEFLAG_SUCCESSFUL_ACCESS) = ADS_ACEFLAG_SUCCESSFUL_ACCESS Then
                AllowDeny = "Success"
            ElseIf (AceDacl.AceFlags And ADS_ACEFLAG_FAILED_ACCESS) = ADS_ACEFLAG_FAILED_ACCESS Then
                AllowDeny = "Fail"
            Else : AllowDeny = "Unknown"
            End If
        End If

        Dim ISInherit As String
        Dim AppliesTo As String

        ' ISInherit and AppliesTo go through this call and are then reused unchanged for every
        ' entry this ACE adds.
        DirectoryUtilities.GetACEInformation(AceDacl, ISInherit, AppliesTo)

        Dim X As String
        ' Only this exact mask with no object type becomes a single Full Control entry. Any other
        ' nonzero mask, or this mask on an object-specific ACE, goes through the per-right checks
        ' below.
        If AceDacl.AccessMask = 983551 AndAlso String.IsNullOrEmpty(AceDacl.ObjectType) Then
            X = "Full Control"
            DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)

        ElseIf AceDacl.AccessMask <> 0 Then
            Dim READ As Boolean
            Dim WRITE As Boolean
            Dim AccessTeller As Integer
            Dim ChangeTeller As Integer
            Dim ANDer As Short

            ' The top bit of the mask is reported as Read and sets READ, which suppresses List
            ' Contents, Read All Properties and Read Permissions below so the same access is not
            ' listed twice. AccessTeller is set to -1 so it counts as nonzero in the child-object
            ' check later.
            If (AceDacl.AccessMask And &H80000000) = &H80000000 Then
                READ = True
                AccessTeller = -1
                X = "Read"
                DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
            End If

            ' The write bit works the same way: it gives Write, suppresses Write All Properties
            ' and All Validated Writes, and makes ChangeTeller nonzero.
            If (AceDacl.AccessMask And &H40000000) = &H40000000 Then
                WRITE = True
                ChangeTeller = -1
                X = "Write"
                DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
            End If

#Region " Microsoft Schema "

            ' AccessTeller and ChangeTeller sum the values of the rights already reported. A
            ' nonzero sum later tells that some read or write right was counted.
            If READ = False Then
                ' A nonzero And result counts as True. Each detailed right is reported only when
                ' ObjectType is Nothing; an empty-string ObjectType is not Nothing, so it is
                ' skipped here even though the Full Control test accepted it.
                If (AceDacl.AccessMask And ADS_RIGHT_ACTRL_DS_LIST) Then
                    If IsNothing(AceDacl.ObjectType) Then
                        AccessTeller = AccessTeller + 4
                        X = "List Contents"
                        DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
                    End If
                End If

                If (AceDacl.AccessMask And ADS_RIGHT_DS_READ_PROP) Then
                    If IsNothing(AceDacl.ObjectType) Then
                        AccessTeller = AccessTeller + &H10
                        X = "Read All Properties"
                        DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
                    End If
                End If

                If (AceDacl.AccessMask And ADS_RIGHT_READ_CONTROL) Then
                    If IsNothing(AceDacl.ObjectType) Then
                        AccessTeller = AccessTeller + &H20000
                        X = "Read Permissions"
                        DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
                    End If
                End If
            End If

            If WRITE = False Then
                ' Example: an ACE without object type whose mask is ADS_RIGHT_DS_WRITE_PROP Or
                ' ADS_RIGHT_DS_SELF, without the write bit, gives Write All Properties and All
                ' Validated Writes, and ChangeTeller ends at &H28.
                If (AceDacl.AccessMask And ADS_RIGHT_DS_WRITE_PROP) Then
                    If IsNothing(AceDacl.ObjectType) Then
                        ChangeTeller = ChangeTeller + &H20
                        X = "Write All Properties"
                        DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
                    End If
                End If

                If (AceDacl.AccessMask And ADS_RIGHT_DS_SELF) Then
                    If IsNothing(AceDacl.ObjectType) Then
                        ChangeTeller = ChangeTeller + &H8
                        X = "All Validated Writes"
                        DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
                    End If
                End If
            End If
#End Region

#Region " eigen ontwerp "
            'Telefoon en mailopties
            If AceDacl.ObjectType = UCase("{E45795B2-9455-11D1-AEBD-0000F80367C1}") Then
                ' For this property-set GUID, the read and write property bits are reported under
                ' their own names, since the IsNothing checks above skipped this ACE. The GUID
                ' literal is upper-cased before the compare, so an upper-case ObjectType matches
                ' it.
                If (AceDacl.AccessMask And ADS_RIGHT_DS_READ_PROP) = ADS_RIGHT_DS_READ_PROP Then
                    X = "Read Phone and Mail Options"
                    DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
                End If

                If (AceDacl.AccessMask And ADS_RIGHT_DS_WRITE_PROP) = ADS_RIGHT_DS_WRITE_PROP Then
                    X = "Write Phone and Mail Options"
                    DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
                End If
            End If
#End Region

            ' Clearing here makes Err.Number below reflect only the dictionary lookup, not a
            ' failure from an earlier late-bound call.
            Err.Clear()
            ' Item throws when the trustee is not a key; with errors resumed, objRN stays Nothing
            ' and Err.Number becomes nonzero, which selects the first branch.
            Dim objRN As UserRightsEntry = objCachedExtRightNames.Item(AceDacl.Trustee)
            If Err.Number <> 0 Then
                'keep the create/delete child bits of the mask
                ANDer = AceDacl.AccessMask And (ADS_RIGHT_DS_CREATE_CHILD Or ADS_RIGHT_DS_DELETE_CHILD)

                ' A nonzero Short is True. Only the create (1) and delete (2) child bits of the
                ' mask are kept, whatever other bits it holds.
                If ANDer Then
                    If IsNothing(AceDacl.ObjectType) Then
                        If ANDer = 1 Then   'Create Child Objects
                            X = "Create All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
                        ElseIf ANDer = 2 Then   'Change Child Objects
                            X = "Delete All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
                        ElseIf ANDer = 3 Then   'all
                            X = "Create All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)

                            X = "Delete All Child Objects"
                            DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
                        End If
                    End If
                End If

                Err.Clear()
            ElseIf Err.Number = 0 And objRN.ExtendedRightCount = 1 Then
                ' With exactly one cached right, each child bit is tested on its own. This gives
                ' the same entries as the ANDer cases, again only for an ACE without object type.
                If IsNothing(AceDacl.ObjectType) Then
                    'Kind-objecten aanmaken
                    If (AceDacl.AccessMask And ADS_RIGHT_DS_CREATE_CHILD) = ADS_RIGHT_DS_CREATE_CHILD Then
                        X = "Create All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
                    End If

                    'Kind-objecten verwijderen
                    If (AceDacl.AccessMask And ADS_RIGHT_DS_DELETE_CHILD) = ADS_RIGHT_DS_DELETE_CHILD Then
                        X = "Delete All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
                    End If
                Else
                    Err.Clear()
                End If
            ElseIf Err.Number = 0 And objRN.ExtendedRightCount = 0 Then
                'keep the create/delete child bits of the mask
                ANDer = AceDacl.AccessMask And (ADS_RIGHT_DS_CREATE_CHILD Or ADS_RIGHT_DS_DELETE_CHILD)

                ' With no cached rights, the child bits are reported without checking ObjectType,
                ' so an object-specific ACE carrying them also yields Create or Delete All Child
                ' Objects.
                If ANDer Then
                    If ANDer = 1 Then   'Create Child Objects
                        X = "Create All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
                    ElseIf ANDer = 2 Then   'Change Child Objects
                        X = "Delete All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
                    ElseIf ANDer = 3 Then   'all
                        X = "Create All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)

                        X = "Delete All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
                    End If
                End If
            ElseIf Err.Number = 0 And objRN.ExtendedRightCount > 1 Then
                Err.Clear()
                If IsNothing(AceDacl.ObjectType) Then

                    ' With several cached rights, only a mask made up of the child bits alone
                    ' matches directly. Otherwise the child bits are used, and only if something was
                    ' already counted.
                    If AceDacl.AccessMask = ADS_RIGHT_DS_CREATE_CHILD Then
                        X = "Create All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
                    ElseIf AceDacl.AccessMask = ADS_RIGHT_DS_DELETE_CHILD Then
                        X = "Delete All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
                    ElseIf AceDacl.AccessMask = 3 Then
                        X = "Create All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)

                        X = "Delete All Child Objects"
                        DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
                    ElseIf AccessTeller <> 0 Or ChangeTeller <> 0 Then
                        'keep the create/delete child bits of the mask
                        ANDer = AceDacl.AccessMask And (ADS_RIGHT_DS_CREATE_CHILD Or ADS_RIGHT_DS_DELETE_CHILD)

                        ' Example: the mask ADS_RIGHT_DS_CREATE_CHILD Or ADS_RIGHT_DS_READ_PROP,
                        ' without the read bit, matches none of the exact values. Read All
                        ' Properties raised AccessTeller to &H10, so ANDer is 1 and Create All
                        ' Child Objects is added. With ADS_RIGHT_DS_DELETE_TREE as the other bit,
                        ' both counters stay 0 and no child entry is added, though Delete Subtree
                        ' still is.
                        If ANDer Then
                            If ANDer = 1 Then   'Create Child Objects
                                X = "Create All Child Objects"
                                DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
                            ElseIf ANDer = 2 Then   'Change Child Objects
                                X = "Delete All Child Objects"
                                DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
                            ElseIf ANDer = 3 Then   'all
                                X = "Create All Child Objects"
                                DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)

                                X = "Delete All Child Objects"
                                DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
                            End If
                        End If
                    End If
                End If

                Err.Clear()
            End If

            'Send To
            If AceDacl.ObjectType = UCase("{ab721a55-1e2f-11d0-9819-00aa0040529b}") Then
                ' Send To is added from the object type alone, whatever bits of the nonzero mask
                ' are set.
                X = "Send To"
                DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
            End If

            'Add/Remove self as member
            If AceDacl.ObjectType = UCase("{bf9679c0-0de6-11d0-a285-00aa003049e2}") Then
                ' As with Send To, this entry depends only on the object type and tests no mask
                ' bit.
                X = "Add/Remove self as member"
                DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
            End If

#Region " ordinary rights "
            'modify owner
            If (AceDacl.AccessMask And ADS_RIGHT_WRITE_OWNER) = ADS_RIGHT_WRITE_OWNER Then
                ' These last three rights are tested for every nonzero mask except the exact Full
                ' Control case, regardless of ObjectType, READ or WRITE, so they can appear next
                ' to Read or Write.
                X = "Modify Owner"
                DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
            End If

            'modify permissions
            If (AceDacl.AccessMask And ADS_RIGHT_WRITE_DAC) = ADS_RIGHT_WRITE_DAC Then
                X = "Modify Permissions"
                DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
            End If

            'Subtree Delete
            If (AceDacl.AccessMask And ADS_RIGHT_DS_DELETE_TREE) = ADS_RIGHT_DS_DELETE_TREE Then
                X = "Delete Subtree"
                DirectoryUtilities.AddSecurityInfoToCollection(AllowDeny, X, AceDacl.Trustee, ISInherit, AppliesTo, AceArray)
            End If
#End Region
        End If

    End Function

#End Region

#End Region

End Class
End Namespace
