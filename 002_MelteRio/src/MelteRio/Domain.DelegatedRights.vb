' Folds one access control entry from a directory object's security descriptor into a tally of
' delegated rights per trustee, held in a dictionary keyed by the entry's Trustee string. Deny
' entries are dropped. Every other entry is tested against a series of independent conditions on
' object type, inherited object type and access mask, and each condition that holds contributes
' its own power-of-two bit. On a hit, the trustee's existing AccountAccessEntry has the bit ORed
' into CumulativeAccessMaskValue; if the trustee has no entry yet,
' DirectoryUtilities.AddDelegatedRightInfoToCollection is called with that bit. Because the
' dictionary is passed in, repeated calls over many entries build up bits per trustee.
Imports System.Security.Principal
Imports System.DirectoryServices
Imports Microsoft.Win32
Imports System.Data.SqlClient

Imports System.DirectoryServices.AccountManagement
Imports System.Runtime.Serialization.Formatters.Binary
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class Domain
    ''' <summary>
    ''' Several of the blocks below can match the same ACE, so one call may set or add more than one
    ''' bit for a trustee. Each block uses a distinct bit, from 1 up to 131072, so the combined mask
    ''' can be split back into individual rights.
    ''' </summary>
    Private Function MapAceToRights(ByRef ace As Object, ByRef rightsByTrustee As Dictionary(Of String, AccountAccessEntry)) As Object
        ' Trustee lookups depend on this: Dictionary.Item raises KeyNotFoundException for an
        ' unknown key. Execution then continues with Err.Number nonzero, and the code takes the
        ' add branch instead of aborting.
        On Error Resume Next

        Dim accessKind As String
        Dim accessEntry As AccountAccessEntry

        ' An ACE type outside these four leaves accessKind unset. That is not "Deny", so such
        ' entries still pass through every check below.
        If ace.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_ALLOWED Then
            accessKind = "Allow"
        ElseIf ace.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_DENIED Then
            accessKind = "Deny"
        ElseIf ace.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_ALLOWED_OBJECT Then
            accessKind = "Allow"
        ElseIf ace.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_DENIED_OBJECT Then
            accessKind = "Deny"
        End If
        ' Denied rights are never recorded, so a deny ACE ends processing before any bit is set.
        If accessKind = "Deny" Then
            Exit Function
        End If

        Dim rightValue As Integer
        ' Only an exact match of the whole mask qualifies. rightValue then depends on the
        ' inherited object type. If none of the three GUIDs matches, it stays 0: an existing entry
        ' is left unchanged, while a new trustee is added with 0.
        If ace.AccessMask = 983551 Then
            If ace.InheritedObjectType = UCase("{BF967ABA-0DE6-11D0-A285-00AA003049E2}") Then
                rightValue = 32768
            ElseIf ace.InheritedObjectType = UCase("{BF967A9C-0DE6-11D0-A285-00AA003049E2}") Then
                rightValue = 65536
            ElseIf ace.InheritedObjectType = UCase("{4828CC14-1437-45BC-9B07-AD6F015E5F28}") Then
                rightValue = 131072
            End If
            ' Cleared just before the lookup so that Err.Number reflects only this lookup and not
            ' an earlier failure.
            Err.Clear()
            accessEntry = rightsByTrustee.Item(ace.Trustee)
            If Err.Number = 0 Then
                ' Worked example: an entry already holding 8 becomes 8 Or 32768 = 32776. Setting
                ' the same bit again leaves the value unchanged.
                accessEntry.CumulativeAccessMaskValue = accessEntry.CumulativeAccessMaskValue Or rightValue
            Else
                DirectoryUtilities.AddDelegatedRightInfoToCollection(rightsByTrustee, ace.Trustee, rightValue, Nothing)
            End If

        End If
        Err.Clear()
        ' PERMISOS DE LECTURA
        If ace.AccessMask = DirectoryConstants.Read_All_Properties Then
            ' Read access is recorded per inherited object type: 8 for this GUID and 8192 for the
            ' one below. An ACE with this mask and any other inherited type adds nothing.
            If ace.InheritedObjectType = "{BF967ABA-0DE6-11D0-A285-00AA003049E2}" Then
                Err.Clear()
                accessEntry = rightsByTrustee.Item(ace.Trustee)
                If Err.Number = 0 Then
                    accessEntry.CumulativeAccessMaskValue = (accessEntry.CumulativeAccessMaskValue Or 8)
                Else
                    DirectoryUtilities.AddDelegatedRightInfoToCollection(rightsByTrustee, ace.Trustee, 8, Nothing)
                End If
            End If
            If ace.InheritedObjectType = "{4828CC14-1437-45BC-9B07-AD6F015E5F28}" Then
                Err.Clear()
                accessEntry = rightsByTrustee.Item(ace.Trustee)
                If Err.Number = 0 Then
                    accessEntry.CumulativeAccessMaskValue = accessEntry.CumulativeAccessMaskValue Or 8192
                Else
                    DirectoryUtilities.AddDelegatedRightInfoToCollection(rightsByTrustee, ace.Trustee, 8192, Nothing)
                End If

            End If
        End If
        ' FIN PERMISOS DE LECTURA
        Err.Clear()
        If ace.ObjectType = "{BF9679C0-0DE6-11D0-A285-00AA003049E2}" Then
            If ace.InheritedObjectType = "{BF967A9C-0DE6-11D0-A285-00AA003049E2}" Then
                ' Requires both bits of 48 (16 and 32) and ignores the rest. A mask of 63 passes
                ' (63 And 48 = 48), while a mask of 16 fails (16 And 48 = 16).
                If (ace.AccessMask And CType(48, DirectoryConstants.AccessRights)) = CType(48, DirectoryConstants.AccessRights) Then
                    accessEntry = rightsByTrustee.Item(ace.Trustee)
                    If Err.Number = 0 Then
                        accessEntry.CumulativeAccessMaskValue = accessEntry.CumulativeAccessMaskValue Or 32
                    Else
                        DirectoryUtilities.AddDelegatedRightInfoToCollection(rightsByTrustee, ace.Trustee, 32, Nothing)
                    End If
                End If
            End If

        End If
        Err.Clear()
        If ace.ObjectType = UCase("{BF967ABA-0DE6-11D0-A285-00AA003049E2}") Then
            ' Exact equality, unlike the bitwise tests elsewhere: a mask of 3 matches, but 7 does
            ' not, even though it contains both bits of 3.
            If ace.AccessMask = CType(3, DirectoryConstants.AccessRights) Then

                accessEntry = rightsByTrustee.Item(ace.Trustee)
                If Err.Number = 0 Then
                    accessEntry.CumulativeAccessMaskValue = accessEntry.CumulativeAccessMaskValue Or 1
                Else
                    DirectoryUtilities.AddDelegatedRightInfoToCollection(rightsByTrustee, ace.Trustee, 1, Nothing)
                End If

            End If
        End If

        Err.Clear()
        ' Same test as the block above against a different object type, recorded as 1024 instead
        ' of 1.
        If ace.ObjectType = UCase("{4828CC14-1437-45BC-9B07-AD6F015E5F28}") Then
            If ace.AccessMask = CType(3, DirectoryConstants.AccessRights) Then

                accessEntry = rightsByTrustee.Item(ace.Trustee)
                If Err.Number = 0 Then
                    accessEntry.CumulativeAccessMaskValue = accessEntry.CumulativeAccessMaskValue Or 1024
                Else
                    DirectoryUtilities.AddDelegatedRightInfoToCollection(rightsByTrustee, ace.Trustee, 1024, Nothing)
                End If

            End If
        End If
        Err.Clear()

        If ace.ObjectType = "{BF967A0A-0DE6-11D0-A285-00AA003049E2}" Then
            ' The mask test runs first. The inherited object type then chooses the bit: 2 for the
            ' first GUID, 2048 for the second. Both checks run, but an ACE has a single inherited
            ' type, so at most one bit is set.
            If (ace.AccessMask And CType(48, DirectoryConstants.AccessRights)) = CType(48, DirectoryConstants.AccessRights) Then
                If ace.InheritedObjectType = "{BF967ABA-0DE6-11D0-A285-00AA003049E2}" Then
                    accessEntry = rightsByTrustee.Item(ace.Trustee)
                    If Err.Number = 0 Then
                        accessEntry.CumulativeAccessMaskValue = accessEntry.CumulativeAccessMaskValue Or 2
                    Else
                        DirectoryUtilities.AddDelegatedRightInfoToCollection(rightsByTrustee, ace.Trustee, 2, Nothing)
                    End If
                End If

                If ace.InheritedObjectType = "{4828CC14-1437-45BC-9B07-AD6F015E5F28}" Then
                    accessEntry = rightsByTrustee.Item(ace.Trustee)
                    If Err.Number = 0 Then
                        accessEntry.CumulativeAccessMaskValue = accessEntry.CumulativeAccessMaskValue Or 2048
                    Else
                        DirectoryUtilities.AddDelegatedRightInfoToCollection(rightsByTrustee, ace.Trustee, 2048, Nothing)
                    End If
                End If

            End If
        End If

        ' There is no access-mask condition here. Any non-deny ACE with this object type and one
        ' of the two inherited types sets 4 or 4096.
        If ace.ObjectType = "{00299570-246D-11D0-A768-00AA006E0529}" Then
            If ace.InheritedObjectType = "{BF967ABA-0DE6-11D0-A285-00AA003049E2}" Then
                accessEntry = rightsByTrustee.Item(ace.Trustee)
                If Err.Number = 0 Then
                    accessEntry.CumulativeAccessMaskValue = accessEntry.CumulativeAccessMaskValue Or 4
                Else
                    DirectoryUtilities.AddDelegatedRightInfoToCollection(rightsByTrustee, ace.Trustee, 4, Nothing)
                End If

            End If
            If ace.InheritedObjectType = "{4828CC14-1437-45BC-9B07-AD6F015E5F28}" Then
                accessEntry = rightsByTrustee.Item(ace.Trustee)
                If Err.Number = 0 Then
                    accessEntry.CumulativeAccessMaskValue = accessEntry.CumulativeAccessMaskValue Or 4096
                Else
                    DirectoryUtilities.AddDelegatedRightInfoToCollection(rightsByTrustee, ace.Trustee, 4096, Nothing)
                End If

            End If

        End If
        ' This check and the next ignore the inherited object type. They look only at the object
        ' type and the 16-and-32 mask bits, setting 64 or 128.
        If ace.ObjectType = "{F30E3BBF-9FF0-11D1-B603-0000F80367C1}" Then
            If (ace.AccessMask And CType(48, DirectoryConstants.AccessRights)) = CType(48, DirectoryConstants.AccessRights) Then
                accessEntry = rightsByTrustee.Item(ace.Trustee)
                If Err.Number = 0 Then
                    accessEntry.CumulativeAccessMaskValue = accessEntry.CumulativeAccessMaskValue Or 64
                Else
                    DirectoryUtilities.AddDelegatedRightInfoToCollection(rightsByTrustee, ace.Trustee, 64, Nothing)
                End If

            End If
        End If

        If ace.ObjectType = "{F30E3BBE-9FF0-11D1-B603-0000F80367C1}" Then
            If (ace.AccessMask And CType(48, DirectoryConstants.AccessRights)) = CType(48, DirectoryConstants.AccessRights) Then
                accessEntry = rightsByTrustee.Item(ace.Trustee)
                If Err.Number = 0 Then
                    accessEntry.CumulativeAccessMaskValue = accessEntry.CumulativeAccessMaskValue Or 128
                Else
                    DirectoryUtilities.AddDelegatedRightInfoToCollection(rightsByTrustee, ace.Trustee, 128, Nothing)
                End If

            End If
        End If
        ' Neither the mask nor the inherited type is checked. The object type alone sets 256, and
        ' the next block sets 512 for its own object type.
        If ace.ObjectType = UCase("{B7B1B3DD-AB09-4242-9E30-9980E5D322F7}") Then
            accessEntry = rightsByTrustee.Item(ace.Trustee)
            If Err.Number = 0 Then
                accessEntry.CumulativeAccessMaskValue = accessEntry.CumulativeAccessMaskValue Or 256
            Else
                DirectoryUtilities.AddDelegatedRightInfoToCollection(rightsByTrustee, ace.Trustee, 256, Nothing)
            End If

        End If
        If ace.ObjectType = UCase("{B7B1B3DE-AB09-4242-9E30-9980E5D322F7}") Then
            accessEntry = rightsByTrustee.Item(ace.Trustee)
            If Err.Number = 0 Then
                accessEntry.CumulativeAccessMaskValue = accessEntry.CumulativeAccessMaskValue Or 512
            Else
                DirectoryUtilities.AddDelegatedRightInfoToCollection(rightsByTrustee, ace.Trustee, 512, Nothing)
            End If

        End If

        If ace.ObjectType = UCase("{bf967a86-0de6-11d0-a285-00aa003049e2}") Then
            ' Exact comparison: a mask that grants create-child together with other rights does
            ' not set 16384.
            If ace.AccessMask = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                accessEntry = rightsByTrustee.Item(ace.Trustee)
                If Err.Number = 0 Then
                    accessEntry.CumulativeAccessMaskValue = accessEntry.CumulativeAccessMaskValue Or 16384
                Else
                    DirectoryUtilities.AddDelegatedRightInfoToCollection(rightsByTrustee, ace.Trustee, 16384, Nothing)
                End If

            End If
        End If

        Err.Clear()
        ' Repeats the 64 and 128 checks above for the same ACE. ORing a bit that is already set
        ' leaves CumulativeAccessMaskValue unchanged, so a second hit on an existing entry has no
        ' further effect.
        If ace.ObjectType = "{F30E3BBF-9FF0-11D1-B603-0000F80367C1}" Then
            If (ace.AccessMask And CType(48, DirectoryConstants.AccessRights)) = CType(48, DirectoryConstants.AccessRights) Then
                accessEntry = rightsByTrustee.Item(ace.Trustee)
                If Err.Number = 0 Then
                    accessEntry.CumulativeAccessMaskValue = accessEntry.CumulativeAccessMaskValue Or 64
                Else
                    DirectoryUtilities.AddDelegatedRightInfoToCollection(rightsByTrustee, ace.Trustee, 64, Nothing)
                End If
            End If
        End If

        If ace.ObjectType = "{F30E3BBE-9FF0-11D1-B603-0000F80367C1}" Then
            If (ace.AccessMask And CType(48, DirectoryConstants.AccessRights)) = CType(48, DirectoryConstants.AccessRights) Then
                accessEntry = rightsByTrustee.Item(ace.Trustee)
                If Err.Number = 0 Then
                    accessEntry.CumulativeAccessMaskValue = accessEntry.CumulativeAccessMaskValue Or 128
                Else
                    DirectoryUtilities.AddDelegatedRightInfoToCollection(rightsByTrustee, ace.Trustee, 128, Nothing)
                End If
            End If
        End If
    End Function
End Class
End Namespace
