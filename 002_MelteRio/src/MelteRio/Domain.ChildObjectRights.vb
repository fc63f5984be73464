' Turns one access-control entry into readable create-child and delete-child rights for a fixed
' set of directory object classes. AddObjectClassSecurity compares the entry's ObjectType GUID
' string with nineteen class GUIDs in turn. For the class that matches, it tests the create-child
' and delete-child bits of the entry's AccessMask. Each bit found produces a label such as "Create
' Computer Object", which is passed to AdHelper.AddSecurityInfoToCollection together with the
' description, the entry's trustee, the container and object names and the arrSec list. The method
' keeps no state of its own, and its only output is through those helper calls.
Namespace MelteRio
Partial Public Class Domain

#Region "Fonctions privées"

    ''' <summary>
    ''' objUser is typed Object, so ObjectType, AccessMask and Trustee are bound late, at run time.
    ''' An object lacking one of them raises an error only when that member is first read, which for
    ''' ObjectType is the first guard below. The blocks are separate If statements rather than
    ''' ElseIf. Because every GUID literal differs, at most one block can match, so a single call
    ''' adds zero, one or two entries. An ObjectType that matches none of the literals adds nothing.
    ''' </summary>
    Private Sub AddObjectClassSecurity(ByRef strDesc As String, ByRef objUser As Object, ByRef strContainer As String, ByRef strObject As String, ByRef arrSec As List(Of AceEntry))
        ' strString holds the label for the current match. Every branch assigns it immediately
        ' before the helper call, so no label carries over from an earlier block.
        Dim strString As String

        'Ajoute les droits de l'utilisateur pour créer un objet Computer
        If objUser.ObjectType = UCase("{bf967a86-0de6-11d0-a285-00aa003049e2}") Then
            ' The guard above upper-cases only the literal and not ObjectType. Under a binary
            ' string comparison, a match therefore needs ObjectType already in upper-case form; a
            ' lower-case GUID would pass through every block without a match.
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                'classe computer
                strString = "Create Computer Object"
                ' Every entry gets the same description, trustee, container and object; only the
                ' label changes. Rows produced from one ACE therefore differ solely in their right
                ' text.
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
            ' Create and delete are tested independently, not as alternatives. For a mask holding
            ' create-child, delete-child and some read bits, both tests pass and this block adds a
            ' create row and then a delete row, in that order; the read bits are ignored.
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                'classe computer
                strString = "Delete Computer Object"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
        End If

        'Ajoute les droits de l'utilisateur pour créer un objet Contact
        If objUser.ObjectType = UCase("{5cb41ed0-0e4c-11d0-a286-00aa003049e2}") Then
            ' The block has the same shape as the computer block: only the GUID literal and the
            ' two label strings differ. Supporting another class means adding a block with its own
            ' GUID and labels.
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                'classe contact
                strString = "Create Contact Object"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                'classe contact
                strString = "Delete Contact Object"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
        End If

        'Ajoute les droits de l'utilisateur pour créer un objet -friendlyCountry
        If objUser.ObjectType = UCase("{C498F152-DC6B-474a-9F52-7CDBA3D7D351}") Then
            ' Labels are free text and are not derived from the GUID, so the wording written here
            ' is exactly what reaches the collection, including its capitalisation and singular or
            ' plural form.
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                'classe friendlyCountry
                strString = "Create friendlyCountry Object"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                'classe friendlyCountry
                strString = "Delete friendlyCountry Object"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
        End If

        'Ajoute les droits de l'utilisateur pour créer un objet Group
        If objUser.ObjectType = UCase("{bf967a9c-0de6-11d0-a285-00aa003049e2}") Then
            ' An entry carrying the group GUID whose mask lacks both child bits still passes the
            ' class guard. It adds nothing, because neither bit test succeeds; a read-only grant
            ' is one example.
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                'classe group
                strString = "Create Group Object"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                'classe group
                strString = "Delete Group Object"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
        End If

        'Ajoute les droits de l'utilisateur pour créer un objet -groupOfUniqueNames
        If objUser.ObjectType = UCase("{0310A911-93A3-4e21-A7A3-55D85AB2C48B}") Then
            ' GUIDs are compared as whole strings, so a value with or without braces is a
            ' different string. ObjectType has to carry the braces used in these literals to
            ' match.
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                'classe groupOfUniqueNames
                strString = "Create groupOfUniqueNames Objects"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                'classe groupOfUniqueNames
                strString = "Delete groupOfUniqueNames Objects"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
        End If

        'Ajoute les droits de l'utilisateur pour créer un objet GroupPolicyContainer
        If objUser.ObjectType = UCase("{f30e3bc2-9ff0-11d1-b603-0000f80367c1}") Then
            ' A match in an earlier block does not stop the method. Every later guard is still
            ' evaluated, so each call reads the late-bound ObjectType once per block, nineteen
            ' times in all.
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                'classe GroupPolicyContainer
                strString = "Create groupPolicyContainer Object"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                'classe GroupPolicyContainer
                strString = "Delete groupPolicyContainer Object"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
        End If

        'Ajoute les droits de l'utilisateur pour créer un objet InetOrgPerson
        If objUser.ObjectType = UCase("{4828CC14-1437-45bc-9B07-AD6F015E5F28}") Then
            ' Several literals are written in mixed case. UCase normalises them so that every
            ' guard compares the same upper-case form, however the GUID was typed.
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                'classe inetOrgPerson
                strString = "Create InetOrgPerson Object"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                'classe inetOrgPerson
                strString = "Delete InetOrgPerson Object"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
        End If

        'Ajoute les droits de l'utilisateur pour créer un objet IntelliMirror Group
        If objUser.ObjectType = UCase("{07383086-91df-11d1-aebc-0000f80367c1}") Then
            ' AccessMask is read again for each test. As a late-bound property, it is fetched
            ' twice in a matching block, once for create and once for delete.
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                'classe Intellimirror
                strString = "Create Intellimirror Group Object"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                'classe Intellimirror
                strString = "Delete Intellimirror Group Object"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
        End If

        'Ajoute les droits de l'utilisateur pour créer un objet msCOM-Partition
        If objUser.ObjectType = UCase("{c9010e74-4e58-49f7-8a89-5e3e2340fcf8}") Then
            ' The partition class and the partition-set class below have distinct GUIDs. An ACE
            ' for one never produces rows for the other, despite their similar labels.
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                'classe msCOM-Partition
                strString = "Create msCOM-Partition Objects"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                'classe msCOM-Partition
                strString = "Delete msCOM-Partition Objects"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
        End If

        'Ajoute les droits de l'utilisateur pour créer un objet msCOM-PartitionSet
        If objUser.ObjectType = UCase("{250464ab-c417-497a-975a-9e0d459a7ca1}") Then
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                'classe msCOM-PartitionSet
                strString = "Create msCOM-PartitionSet Objects"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                'classe msCOM-PartitionSet
                strString = "Delete msCOM-PartitionSet Objects"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
        End If

        'Ajoute les droits de l'utilisateur pour créer un objet _msDS-AzAdminManager
        If objUser.ObjectType = UCase("{CFEE1051-5F28-4bae-A863-5D0CC18A8ED1}") Then
            ' The label leaves out the leading underscore used in the class comment above. Only
            ' the label text reaches the collection.
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                'classe _msDS-AzAdminManager
                strString = "Create msDS-AzAdminManager Objects"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                'classe _msDS-AzAdminManager
                strString = "Delete msDS-AzAdminManager Objects"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
        End If

        'Ajoute les droits de l'utilisateur pour créer un objet msDS-QuotaContainer
        If objUser.ObjectType = UCase("{da83fc4f-076f-4aea-b4dc-8f4dab9b5993}") Then
            ' Both flag constants come from AdsConstants.AccessRights and are named directly in
            ' every test. Changing which bit means create or delete must be done in that enum or
            ' in all thirty-eight tests.
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                'classe msDS-QuotaContainer
                strString = "Create msDS-QuotaContainer Objects"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                'classe msDS-QuotaContainer
                strString = "Delete msDS-QuotaContainer Objects"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
        End If

        'Ajoute les droits de l'utilisateur pour créer un objet MSMQQueue
        If objUser.ObjectType = UCase("{9a0dc343-c100-11d1-bbc5-0080c76670c0}") Then
            ' This class is handled the same way as the others: only the two child bits decide.
            ' Any other rights in the same mask produce no row here.
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                strString = "Create mSMQQueue Objects "
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
            ' The delete test runs whether or not the create test passed. A mask holding only the
            ' delete-child bit yields a single delete row.
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                strString = "Delete mSMQQueue Objects "
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
        End If

        'Ajoute les droits de l'utilisateur pour créer un objet MSPKI-Key-Recovery-Agent
        If objUser.ObjectType = UCase("{26ccf238-a08e-4b86-9a82-a8c9ac7ee5cb}") Then
            ' The create test and the delete test each call the helper separately. Two qualifying
            ' bits therefore mean two calls, never one combined entry.
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                strString = "Create msPKI-Key-Recovery-Agent Objects"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                strString = "Delete msPKI-Key-Recovery-Agent Objects"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
        End If

        'Ajoute les droits de l'utilisateur pour créer un objet OrganizationalUnit
        If objUser.ObjectType = UCase("{bf967aa5-0de6-11d0-a285-00aa003049e2}") Then
            ' An entry whose ObjectType names this class but whose mask holds only property or
            ' control rights passes the guard and adds no row.
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                'classe organizationalUnit
                strString = "Create OrganizationalUnit Objects"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                'classe organizationalUnit
                strString = "Delete OrganizationalUnit Objects"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
        End If

        'Ajoute les droits de l'utilisateur pour créer un objet Printer
        If objUser.ObjectType = UCase("{BF967AA8-0DE6-11D0-A285-00AA003049E2}") Then
            ' The GUID literal is already upper-case, so UCase leaves it unchanged. The comparison
            ' then depends only on how ObjectType is cased.
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                'classe printer
                strString = "Create Printer Objects"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                'classe printer
                strString = "Delete Printer Objects"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
        End If

        'Ajoute les droits de l'utilisateur pour créer un objet rFC822LocalPart
        If objUser.ObjectType = UCase("{B93E3A78-CBAE-485e-A07B-5EF4AE505686}") Then
            ' Like every block, this one reads objUser.Trustee afresh for each call. The trustee
            ' passed is whatever the entry reports at the moment of that read.
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                'classe rFC822LocalPart
                strString = "Create rFC822LocalPart Objects"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                'classe rFC822LocalPart
                strString = "Delete rFC822LocalPart Objects"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
        End If

        'Ajoute les droits de l'utilisateur pour créer un objet Shared Folder
        If objUser.ObjectType = UCase("{BF967ABB-0DE6-11D0-A285-00AA003049E2}") Then
            ' This literal differs from the user GUID in the next block by only one character. The
            ' two classes are still told apart, because the whole string is compared.
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                'classe Shared Folder
                strString = "Create Shared Folder Objects"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                'classe Shared Folder
                strString = "Delete Shared Folder Objects"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
        End If

        'Ajoute les droits de l'utilisateur pour créer un objet User
        If objUser.ObjectType = UCase("{BF967ABA-0DE6-11D0-A285-00AA003049E2}") Then
            ' A create row for user objects needs the create-child bit set on an entry whose
            ' ObjectType is this GUID. The same bit on an entry for another class never lands
            ' here.
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                'classe user
                strString = "Create User Objects"
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
            ' When both bits are set, the delete row follows the create row. Rows from one call
            ' therefore always list create before delete.
            If (objUser.AccessMask And AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                strString = "Delete User Objects"
                ' This is the last block, so the method returns after it. No default or summary
                ' row is added when nothing matched.
                AdHelper.AddSecurityInfoToCollection(strDesc, strString, objUser.Trustee, strContainer, strObject, arrSec)
            End If
        End If

    End Sub

#End Region

End Class
End Namespace
