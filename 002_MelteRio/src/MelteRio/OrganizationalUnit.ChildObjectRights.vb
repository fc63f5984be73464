' Turns one directory access-control entry into labelled permission records for an organizational
' unit, covering only the rights to create and to delete child objects of thirty specific kinds.
' The entry's ObjectType string picks the kind, and two bits of its AccessMask decide whether a
' create record, a delete record, both or neither are produced. Each record goes to
' DirectoryUtilities.AddSecurityInfoToCollection with the entry's trustee and the caller's audit
' trustee name, domain and entry list, so any collecting or filtering happens in that helper. The
' method keeps no state of its own between calls, and only the label string differs from one kind
' to the next.
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class OrganizationalUnit

    ''' <summary>
    ''' Handles one entry per call and returns nothing; its only effects are the helper calls it
    ''' makes. pNodePerm is declared As Object, so ObjectType, AccessMask and Trustee are resolved
    ''' by late binding at run time, which needs Option Strict Off and raises a
    ''' MissingMemberException if the object lacks one of them. None of the ByRef parameters is
    ''' reassigned here. They are forwarded by reference, so any change the helper makes to them
    ''' reaches the caller's own variables. An entry whose ObjectType matches none of the thirty
    ''' literals produces no records and no error.
    ''' </summary>
    Private Sub CollectObjectAccessEntries(ByRef pNecessaryPermissions As String, ByRef pNodePerm As Object, ByRef pAuditTrusteeName As String, ByRef pAuditTrusteeDomain As String, ByRef pAuditTrusteeType As List(Of AccessControlEntry))
        ' Each literal is passed through UCase before comparing, so a match needs ObjectType in
        ' upper case with its braces. Under the default binary string comparison, a lower-case or
        ' brace-less value falls through every block. The blocks are separate If statements rather
        ' than ElseIf, so all thirty tests run on every call. Because the thirty literals are all
        ' distinct, at most one block can match.
        If pNodePerm.ObjectType = UCase("{2628A46A-A6AD-4ae0-B854-2B12D9FE6F9E}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' The mask is ANDed with the flag and compared to the flag, so the test passes
                ' only when that bit is set, whatever other bits are present. A mask combining
                ' CREATE_CHILD with unrelated rights still adds this record, while a mask holding
                ' only DELETE_CHILD skips it.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create Account Object", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' This test is independent of the create test above. A mask with both bits set
                ' yields two records for the same trustee: create first, then delete.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete Account Object", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If


        ' Same pattern as the first block. The label passed below is the only thing that tells
        ' records from this block apart, so anything downstream that groups or matches by label
        ' depends on these exact strings.
        If pNodePerm.ObjectType = UCase("{ddc790ac-af4d-442a-8f0f-a1d4caa7dd92}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then

                ' Only the second argument changes between calls. The trustee and the three audit
                ' arguments are the same ones passed in every block.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create Application Version Object", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' If the mask has CREATE_CHILD but not DELETE_CHILD, only the create record above
                ' is added. A mask of zero adds nothing, even when the type matches.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete Application Version Object", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If


        ' UCase turns this all-lower-case literal into "{BF967A86-0DE6-11D0-A285-00AA003049E2}" at
        ' run time. ObjectType must equal that form exactly for this block to run.
        If pNodePerm.ObjectType = UCase("{bf967a86-0de6-11d0-a285-00aa003049e2}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' Trustee is read from pNodePerm by late binding on each call and passed through
                ' unchanged, as whatever type the entry object supplies.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create Computer Object", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' This block's records depend only on the entry's own ObjectType and mask. Nothing
                ' done by earlier blocks influences them.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete Computer Object", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If


        ' Blocks are evaluated in file order. Since only one literal can equal a given ObjectType,
        ' reordering the blocks changes neither which records are produced nor their order.
        If pNodePerm.ObjectType = UCase("{5cb41ed0-0e4c-11d0-a286-00aa003049e2}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' ObjectType and AccessMask are fetched again by late binding in every test. A
                ' single call therefore reads ObjectType thirty times, and the mask twice more in
                ' the matching block.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create Contact Object", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' Traced with a mask of CREATE_CHILD Or DELETE_CHILD on a matching entry: the
                ' create test passes and adds the contact create record, then this test passes and
                ' adds the delete record. That makes two helper calls in total.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete Contact Object", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If

        ' The literal is in mixed case, with lower-case hex letters in its third group. UCase
        ' raises them, so the comparison still works against an upper-case ObjectType.
        If pNodePerm.ObjectType = UCase("{39BAD96D-C2D6-4baf-88AB-7E4207600117}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' The label here uses the singular "Object", while several later kinds use
                ' "Objects". A consumer matching on labels must use the exact form shown for each
                ' kind.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create Document Object", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' A mask with DELETE_CHILD alone reaches this call without the create call above,
                ' producing exactly one record for the entry.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete Document Object", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If


        ' Every block tests the same two DirectoryConstants flags. There is no shared table, so
        ' changing which rights are reported means editing the pair of tests in each block.
        If pNodePerm.ObjectType = UCase("{7A2BE07C-302F-4b96-BC90-0795D66885F8}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' The helper receives pNecessaryPermissions by reference. This method never reads
                ' or assigns that string itself.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create Document Series Object", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' This delete record is added under the same trustee as the create record above,
                ' so one entry can contribute two records of the same kind.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete Document Series Object", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If


        ' Six literals in this method share the same last four groups and differ only in their
        ' first group. A one-character slip while editing would silently send records to another
        ' block or drop them.
        If pNodePerm.ObjectType = UCase("{bf967a9c-0de6-11d0-a285-00aa003049e2}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' Reached only when ObjectType equals the upper-cased literal above and the create
                ' bit is set. Any other rights in the mask are ignored.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create Group Object", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' The delete test reuses the mask already read for the create test, but it fetches
                ' AccessMask again through late binding.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete Group Object", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If

        ' Another mixed-case literal. Its lower-case letters in the third group are raised by
        ' UCase before the string comparison.
        If pNodePerm.ObjectType = UCase("{0310A911-93A3-4e21-A7A3-55D85AB2C48B}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' From this kind on, most labels use the plural "Objects". Keep the wording
                ' exactly as shown when adding or editing blocks.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create groupOfUniqueNames Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' With both bits set, this record follows the create record for the same kind. A
                ' caller scanning the collection sees that order for each entry.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete groupOfUniqueNames Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If


        ' UCase makes this all-lower-case literal fully upper case before the test, so the entry's
        ' ObjectType must be upper case to match.
        If pNodePerm.ObjectType = UCase("{f30e3bc2-9ff0-11d1-b603-0000f80367c1}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' Labels are passed verbatim, including the schema-style spelling shown here.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create groupPolicyContainer Object", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' If the mask lacks DELETE_CHILD, this call is skipped and the block contributes
                ' at most the create record.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete groupPolicyContainer Object", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If


        ' Only the two flags tested in this block matter. Rights such as reading or writing
        ' properties in the same mask produce no record from this method.
        If pNodePerm.ObjectType = UCase("{4828CC14-1437-45bc-9B07-AD6F015E5F28}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' Added only for a matching type with the create bit set.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create InetOrgPerson Object", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' Paired with the create test above. The two tests never affect each other's
                ' outcome.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete InetOrgPerson Object", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If

        ' This literal and the one in the next block differ only in the last digit of their first
        ' group, so copy them exactly when editing either block.
        If pNodePerm.ObjectType = UCase("{07383086-91df-11d1-aebc-0000f80367c1}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' Upper-case comparison applies as in every block, so a match depends on
                ' ObjectType carrying upper-case hex digits.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create Intellimirror Group Object", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' Produces the delete counterpart for the same kind when DELETE_CHILD is present.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete Intellimirror Group Object", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If


        ' Differs from the previous block's literal by one digit. The two blocks stay mutually
        ' exclusive because ObjectType can equal only one of them.
        If pNodePerm.ObjectType = UCase("{07383085-91df-11d1-aebc-0000f80367c1}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' Same trustee and audit arguments as every other call. Only the label differs.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create Intellimirror Service Object", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' A mask holding only DELETE_CHILD reaches this call without the create call
                ' above.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete Intellimirror Service Object", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If


        ' The lower-case literal is normalised by UCase at run time on every call, not once.
        If pNodePerm.ObjectType = UCase("{c9010e74-4e58-49f7-8a89-5e3e2340fcf8}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' The label text, hyphen included, is handed on unchanged.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create msCOM-Partition Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' Delete counterpart of the record above, added only when that bit is set.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete msCOM-Partition Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If


        ' Mixed-case and lower-case literals behave alike here, because UCase normalises all of
        ' them before the comparison.
        If pNodePerm.ObjectType = UCase("{250464ab-c417-497a-975a-9e0d459a7ca1}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' Create record for this kind. Other mask bits do not block it.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create msCOM-PartitionSet Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' Emitted independently of the create record. Both, one or neither may appear for
                ' a single entry.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete msCOM-PartitionSet Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If


        ' As in every block, the test is plain string equality. Leading or trailing spaces in
        ' ObjectType would prevent a match.
        If pNodePerm.ObjectType = UCase("{90df3c3e-1854-4455-a5d7-cad40d56657a}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' Reached only when the type literal matches and the create bit is present.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create msDS-App-Configuration Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' Delete record for this kind. With a zero mask, neither this nor the create
                ' record is added.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete msDS-App-Configuration Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If

        ' The lower-case letters in this literal's third group are raised by UCase, like the other
        ' mixed-case literals.
        If pNodePerm.ObjectType = UCase("{9E67D761-E327-4d55-BC95-682F875E2F8E}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' Only the label differs from the neighbouring blocks' create calls.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create msDS-AppData Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' The delete test reads AccessMask afresh through late binding, just as the create
                ' test did.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete msDS-AppData Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If

        ' The mixed-case literal is normalised to upper case, so ObjectType must be supplied in
        ' upper case to match.
        If pNodePerm.ObjectType = UCase("{CFEE1051-5F28-4bae-A863-5D0CC18A8ED1}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' Create record, added whenever the CREATE_CHILD bit is set on a matching entry.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create msDS-AzAdminManager Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' Delete record, added whenever the DELETE_CHILD bit is set on a matching entry.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete msDS-AzAdminManager Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If

        ' Like the others, this block runs its inner tests only after the type comparison
        ' succeeds, so a non-matching entry never evaluates its mask here.
        If pNodePerm.ObjectType = UCase("{7B9A2D92-B7EB-4382-9772-C3E0F9BAAF94}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' The label spelling, including its lower-case prefix, is preserved exactly.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create msieee80211-Policy Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' Delete counterpart for this kind.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete msieee80211-Policy Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If


        ' The all-lower-case literal becomes fully upper case through UCase before the test.
        If pNodePerm.ObjectType = UCase("{46b27aac-aafa-4ffb-b773-e5bf621ee87b}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' Created only when the type matches and CREATE_CHILD is set.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create MSMQ Group Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' Delete record for this kind, independent of the create test.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete MSMQ Group Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If

        ' Yet another distinct literal, so this block cannot match together with any other block.
        If pNodePerm.ObjectType = UCase("{9a0dc343-c100-11d1-bbc5-0080c76670c0}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' The create record comes first when both bits are present.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create MSMQ Queue Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' Follows the create record, if any, for the same entry.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete MSMQ Queue Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If

        ' The literal is normalised by UCase, and the comparison needs an exact, full-length
        ' match.
        If pNodePerm.ObjectType = UCase("{876d6817-35cc-436c-acea-5ef7174dd9be}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' Create record for this kind.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create MSMQ Queue Alias Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' Delete record for this kind.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete MSMQ Queue Alias Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If


        ' Same two-flag check as every block, so reporting another right for this kind alone would
        ' need a third test added only here.
        If pNodePerm.ObjectType = UCase("{26ccf238-a08e-4b86-9a82-a8c9ac7ee5cb}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' Label passed exactly as written, hyphens included.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create msPKI-Key-Recovery-Agent Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' Added only when DELETE_CHILD is set.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete msPKI-Key-Recovery-Agent Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If


        ' Lower-case literal, raised to upper case before comparison.
        If pNodePerm.ObjectType = UCase("{ca7b9735-4b2a-4e49-89c3-99025334dc94}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' Create record, emitted when the create bit is set.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create msTAPI-RtConference Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' Delete record, emitted when the delete bit is set.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete msTAPI-RtConference Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If


        ' Matching is all-or-nothing on the full braced string. A partial GUID never matches.
        If pNodePerm.ObjectType = UCase("{53ea1cb5-b704-4df9-818f-5cb4ec86cac1}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' Trustee is taken from the entry, while the audit arguments come from the caller
                ' unchanged.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create msTAPI-RtPerson Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' Delete counterpart of the record above.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete msTAPI-RtPerson Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If


        ' One of the six literals sharing the same last four groups. Only the first group
        ' distinguishes it.
        If pNodePerm.ObjectType = UCase("{bf967aa5-0de6-11d0-a285-00aa003049e2}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' Create record for this kind, added when the create bit is set.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create OrganizationalUnit Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' Delete record for this kind, added when the delete bit is set.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete OrganizationalUnit Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If


        ' This literal is already upper case, so UCase returns it unchanged and the comparison is
        ' the same as with the bare literal.
        If pNodePerm.ObjectType = UCase("{BF967AA8-0DE6-11D0-A285-00AA003049E2}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' Added for a matching entry whose mask includes CREATE_CHILD.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create Printer Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' Added for a matching entry whose mask includes DELETE_CHILD.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete Printer Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If


        ' The mixed-case literal has lower-case letters in its third group. UCase raises them
        ' before the test.
        If pNodePerm.ObjectType = UCase("{B93E3A78-CBAE-485e-A07B-5EF4AE505686}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' The label keeps its mixed-case spelling exactly.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create rFC822LocalPart Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' Delete counterpart, independent of the create test.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete rFC822LocalPart Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If

        ' Normalised with UCase like the other mixed-case literals.
        If pNodePerm.ObjectType = UCase("{7860E5D2-C8B0-4cbb-BD45-D9455BEB9206}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' Create record for this kind.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create room Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' Delete record for this kind.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete room Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If


        ' This literal and the next differ only in their final character of the first group, so a
        ' typo here would swap the two kinds' labels.
        If pNodePerm.ObjectType = UCase("{BF967ABB-0DE6-11D0-A285-00AA003049E2}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' Create record, added only when the type matches and the create bit is set.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create Shared Folder Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' Delete record, added only when the type matches and the delete bit is set.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete Shared Folder Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If

        ' Last block tested. An entry that has not matched by here yields no records, because the
        ' method has no fallback branch.
        If pNodePerm.ObjectType = UCase("{BF967ABA-0DE6-11D0-A285-00AA003049E2}") Then
            ' (0x1) Create Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                ' With a mask of CREATE_CHILD alone, this is the only helper call made for the
                ' entry.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Create User Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
            ' (0x2) Delete Child object
            If (pNodePerm.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                ' Final possible call. After it the method returns, having made at most two helper
                ' calls for the entry.
                DirectoryUtilities.AddSecurityInfoToCollection(pNecessaryPermissions, "Delete User Objects", pNodePerm.Trustee, pAuditTrusteeName, pAuditTrusteeDomain, pAuditTrusteeType)
            End If
        End If
    End Sub
End Class
End Namespace
