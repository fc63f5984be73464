Imports System.DirectoryServices
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Collections.Generic

Namespace MelteRio
Partial Public Class OrganizationalUnit


    ''' <summary>
    ''' Reads one access-control entry. Deny entries are skipped. Each matching allow entry sets one
    ''' bit in the trustee's cumulative mask, or creates the trustee's entry with that bit. The
    ''' checks below are separate If blocks rather than ElseIf, so one entry can set several bits.
    ''' </summary>
    Private Function ApplyAceToTrustees(ByRef objRight As Object, ByRef objRightsD As Dictionary(Of String, ActiveDirectory.AccountAccessEntry)) As Object

        ' A missing trustee key makes objRightsD.Item throw. With Resume Next, that failure only
        ' leaves Err.Number nonzero, and every block reads that as "trustee not yet present".
        ' Failed late-bound property reads on objRight are swallowed the same way.
        On Error Resume Next
        Dim stRightsToAdd As Object
        'Identify if this ace is an ACE for the Object or Child objects of the type we are concern with

        Dim iEndACRight As Integer
        Dim toAdd As ActiveDirectory.AccountAccessEntry
        Dim stAceType As String


        ' Deny ace like : Deny Everyone Delete
        If objRight.ACEType = ActiveDirectory.AdsConstants.AceType.ADS_ACETYPE_ACCESS_ALLOWED Then
            ' Plain allow entries and object-specific allow entries are both treated as Allow.
            stAceType = "Allow"
        ElseIf objRight.ACEType = ActiveDirectory.AdsConstants.AceType.ADS_ACETYPE_ACCESS_DENIED Then
            stAceType = "Deny"
        ElseIf objRight.ACEType = ActiveDirectory.AdsConstants.AceType.ADS_ACETYPE_ACCESS_ALLOWED_OBJECT Then
            stAceType = "Allow"
        ElseIf objRight.ACEType = ActiveDirectory.AdsConstants.AceType.ADS_ACETYPE_ACCESS_DENIED_OBJECT Then
            stAceType = "Deny"
        End If

        ' An ACEType that matches none of the four constants leaves stAceType as Nothing, which is
        ' not "Deny", so the entry is still processed.
        If stAceType = "Deny" Then Return stRightsToAdd

        'Preview Identify if this ace is an ACE for the Object or Child objects of the type we are concern with
        If objRight.AccessMask = 983551 Then

            'Verify if the Allow Ace for a specified Trustee already exist
            If objRight.InheritedObjectType = "{BF967ABA-0DE6-11D0-A285-00AA003049E2}" Then
                ' If no inherited type matches, iEndACRight stays 0. An existing trustee's mask is
                ' then unchanged, but an absent trustee is still added with 0.
                iEndACRight = 32768
            ElseIf objRight.InheritedObjectType = "{BF967A9C-0DE6-11D0-A285-00AA003049E2}" Then
                iEndACRight = 65536
            ElseIf objRight.InheritedObjectType = UCase("{4828CC14-1437-45BC-9B07-AD6F015E5F28}") Then
                iEndACRight = 131072
            End If

            ' Clearing first means Err.Number afterwards reflects only this lookup, not an earlier
            ' swallowed error.
            Err.Clear()
            toAdd = objRightsD.Item(objRight.Trustee)

            ' Rights are merged with Or, so a repeated entry for the same trustee changes nothing.
            ' For example, a mask of 8 plus this block's 8192 gives 8200, and a second identical
            ' entry leaves it at 8200.
            If Err.Number = 0 Then
                'Add right to existing Trustee
                toAdd.CumulativeAccessMaskValue = toAdd.CumulativeAccessMaskValue Or iEndACRight
            Else
                'Add New entry 
                ActiveDirectory.AdHelper.AddDelegatedRightInfoToCollection(objRightsD, objRight.Trustee, iEndACRight, Nothing)
            End If

        End If
        'end preview

        Err.Clear()
        'Preview Identify if this ace is an ACE for the Object or Child objects of the type we are concern with
        If objRight.AccessMask = ActiveDirectory.AdsConstants.Read_All_Properties Then
            'Verify if the Allow Ace for a specified Trustee already exist

            If objRight.InheritedObjectType = "{BF967ABA-0DE6-11D0-A285-00AA003049E2}" Then

                ' Each lookup is preceded by a clear so that a failure in the first branch cannot
                ' send the second branch down the add path.
                Err.Clear()
                toAdd = objRightsD.Item(objRight.Trustee)
                If Err.Number = 0 Then
                    'Add right to existing Trustee
                    toAdd.CumulativeAccessMaskValue = toAdd.CumulativeAccessMaskValue Or 8
                Else
                    ActiveDirectory.AdHelper.AddDelegatedRightInfoToCollection(objRightsD, objRight.Trustee, 8, Nothing)
                End If

            End If

            If objRight.InheritedObjectType = "{4828CC14-1437-45BC-9B07-AD6F015E5F28}" Then

                Err.Clear()
                toAdd = objRightsD.Item(objRight.Trustee)
                If Err.Number = 0 Then
                    'Add right to existing Trustee
                    toAdd.CumulativeAccessMaskValue = toAdd.CumulativeAccessMaskValue Or 8192
                Else
                    ActiveDirectory.AdHelper.AddDelegatedRightInfoToCollection(objRightsD, objRight.Trustee, 8192, Nothing)
                End If
            End If

        End If
        'end preview

        'Preview Identify if this ace is an ACE for the Object or Child objects of the type we are concern with
        Err.Clear()
        ' Three conditions must all hold here: the ObjectType, the InheritedObjectType, and the
        ' Validated_Write bits.
        If objRight.ObjectType = "{BF9679C0-0DE6-11D0-A285-00AA003049E2}" Then
            If objRight.InheritedObjectType = "{BF967A9C-0DE6-11D0-A285-00AA003049E2}" Then
                ' This checks that every Validated_Write bit is present. A broader mask that
                ' includes them still matches, unlike the exact Self_Write tests below.
                If (objRight.AccessMask And ActiveDirectory.AdsConstants.AccessRights.Validated_Write) = ActiveDirectory.AdsConstants.AccessRights.Validated_Write Then
                    ' This lookup relies on the Err.Clear just above the block to make the
                    ' Err.Number test meaningful.
                    toAdd = objRightsD.Item(objRight.Trustee)
                    If Err.Number = 0 Then
                        'Add right to existing Trustee
                        toAdd.CumulativeAccessMaskValue = toAdd.CumulativeAccessMaskValue Or 32
                    Else
                        ActiveDirectory.AdHelper.AddDelegatedRightInfoToCollection(objRightsD, objRight.Trustee, 32, Nothing)
                    End If
                End If
            End If
        End If
        'end preview

        'Preview Identify if this ace is an ACE for the Object or Child objects of the type we are concern with
        Err.Clear()
        If objRight.ObjectType = UCase("{BF967ABA-0DE6-11D0-A285-00AA003049E2}") Then
            ' This is an exact match on Self_Write, so a mask that also carries other rights does
            ' not set this bit.
            If objRight.AccessMask = ActiveDirectory.AdsConstants.AccessRights.Self_Write Then
                toAdd = objRightsD.Item(objRight.Trustee)
                If Err.Number = 0 Then
                    'Add right to existing Trustee
                    toAdd.CumulativeAccessMaskValue = toAdd.CumulativeAccessMaskValue Or 1
                Else
                    ActiveDirectory.AdHelper.AddDelegatedRightInfoToCollection(objRightsD, objRight.Trustee, 1, Nothing)
                End If
            End If
        End If
        'end preview

        'Preview Identify if this ace is an ACE for the Object or Child objects of the type we are concern with
        Err.Clear()
        If objRight.ObjectType = UCase("{BF967A9C-0DE6-11D0-A285-00AA003049E2}") Then
            If objRight.AccessMask = ActiveDirectory.AdsConstants.AccessRights.Self_Write Then
                toAdd = objRightsD.Item(objRight.Trustee)
                If Err.Number = 0 Then
                    'Add right to existing Trustee
                    toAdd.CumulativeAccessMaskValue = toAdd.CumulativeAccessMaskValue Or 16
                Else
                    ActiveDirectory.AdHelper.AddDelegatedRightInfoToCollection(objRightsD, objRight.Trustee, 16, Nothing)
                End If
            End If
        End If
        'end preview

        'Preview Identify if this ace is an ACE for the Object or Child objects of the type we are concern with
        Err.Clear()
        If objRight.ObjectType = UCase("{4828CC14-1437-45BC-9B07-AD6F015E5F28}") Then
            If objRight.AccessMask = ActiveDirectory.AdsConstants.AccessRights.Self_Write Then
                toAdd = objRightsD.Item(objRight.Trustee)
                If Err.Number = 0 Then
                    'Add right to existing Trustee
                    toAdd.CumulativeAccessMaskValue = toAdd.CumulativeAccessMaskValue Or 1024
                Else
                    ActiveDirectory.AdHelper.AddDelegatedRightInfoToCollection(objRightsD, objRight.Trustee, 1024, Nothing)
                End If
            End If
        End If
        'end preview

        'Preview Identify if this ace is an ACE for the Object or Child objects of the type we are concern with
        Err.Clear()
        ' Only the Validated_Write bits are tested first. The inherited type then chooses between
        ' bit 2 and bit 2048.
        If objRight.ObjectType = "{BF967A0A-0DE6-11D0-A285-00AA003049E2}" Then
            If (objRight.AccessMask And ActiveDirectory.AdsConstants.AccessRights.Validated_Write) = ActiveDirectory.AdsConstants.AccessRights.Validated_Write Then
                If objRight.InheritedObjectType = "{BF967ABA-0DE6-11D0-A285-00AA003049E2}" Then
                    toAdd = objRightsD.Item(objRight.Trustee)
                    If Err.Number = 0 Then
                        'Add right to existing Trustee
                        toAdd.CumulativeAccessMaskValue = toAdd.CumulativeAccessMaskValue Or 2
                    Else
                        ActiveDirectory.AdHelper.AddDelegatedRightInfoToCollection(objRightsD, objRight.Trustee, 2, Nothing)
                    End If
                End If
                If objRight.InheritedObjectType = "{4828CC14-1437-45BC-9B07-AD6F015E5F28}" Then
                    toAdd = objRightsD.Item(objRight.Trustee)
                    If Err.Number = 0 Then
                        'Add right to existing Trustee
                        toAdd.CumulativeAccessMaskValue = toAdd.CumulativeAccessMaskValue Or 2048
                    Else
                        ActiveDirectory.AdHelper.AddDelegatedRightInfoToCollection(objRightsD, objRight.Trustee, 2048, Nothing)
                    End If
                End If
            End If
        End If

        ' No access-mask test applies here. Any allow entry with this ObjectType and one of the
        ' two inherited types sets bit 4 or bit 4096.
        If objRight.ObjectType = "{00299570-246D-11D0-A768-00AA006E0529}" Then
            If objRight.InheritedObjectType = "{BF967ABA-0DE6-11D0-A285-00AA003049E2}" Then
                toAdd = objRightsD.Item(objRight.Trustee)
                If Err.Number = 0 Then
                 'Add right to existing Trustee
                    toAdd.CumulativeAccessMaskValue = toAdd.CumulativeAccessMaskValue Or 4
                Else
                    ActiveDirectory.AdHelper.AddDelegatedRightInfoToCollection(objRightsD, objRight.Trustee, 4, Nothing)
                End If
            End If
            If objRight.InheritedObjectType = "{4828CC14-1437-45BC-9B07-AD6F015E5F28}" Then
                toAdd = objRightsD.Item(objRight.Trustee)
                If Err.Number = 0 Then
                 'Add right to existing Trustee
                    toAdd.CumulativeAccessMaskValue = toAdd.CumulativeAccessMaskValue Or 4096
                Else
                    ActiveDirectory.AdHelper.AddDelegatedRightInfoToCollection(objRightsD, objRight.Trustee, 4096, Nothing)
                End If
            End If
        End If

        Err.Clear()
        'Preview Identify if this ace is an ACE for the Object or Child objects of the type we are concern with
        If objRight.ObjectType = "{F30E3BBF-9FF0-11D1-B603-0000F80367C1}" Then
            If (objRight.AccessMask And ActiveDirectory.AdsConstants.AccessRights.Validated_Write) = ActiveDirectory.AdsConstants.AccessRights.Validated_Write Then
                toAdd = objRightsD.Item(objRight.Trustee)
                If Err.Number = 0 Then
                    'Add right to existing Trustee
                    toAdd.CumulativeAccessMaskValue = toAdd.CumulativeAccessMaskValue Or 64
                Else
                    ActiveDirectory.AdHelper.AddDelegatedRightInfoToCollection(objRightsD, objRight.Trustee, 64, Nothing)
                End If
            End If
        End If
        'end preview

        Err.Clear()
        'Preview Identify if this ace is an ACE for the Object or Child objects of the type we are concern with
        If objRight.ObjectType = "{F30E3BBE-9FF0-11D1-B603-0000F80367C1}" Then
            If (objRight.AccessMask And ActiveDirectory.AdsConstants.AccessRights.Validated_Write) = ActiveDirectory.AdsConstants.AccessRights.Validated_Write Then
                toAdd = objRightsD.Item(objRight.Trustee)
                If Err.Number = 0 Then
                    'Add right to existing Trustee
                    toAdd.CumulativeAccessMaskValue = toAdd.CumulativeAccessMaskValue Or 128
                Else
                    ActiveDirectory.AdHelper.AddDelegatedRightInfoToCollection(objRightsD, objRight.Trustee, 128, Nothing)
                End If
            End If
        End If
        'end preview

        Err.Clear()
        'Preview Identify if this ace is an ACE for the Object or Child objects of the type we are concern with
        If objRight.ObjectType = UCase("{B7B1B3DD-AB09-4242-9E30-9980E5D322F7}") Then
            toAdd = objRightsD.Item(objRight.Trustee)
            If Err.Number = 0 Then
                'Add right to existing Trustee
                toAdd.CumulativeAccessMaskValue = toAdd.CumulativeAccessMaskValue Or 256
            Else
                ActiveDirectory.AdHelper.AddDelegatedRightInfoToCollection(objRightsD, objRight.Trustee, 256, Nothing)
            End If
        End If
        'end preview

        Err.Clear()

        'Preview Identify if this ace is an ACE for the Object or Child objects of the type we are concern with
        If objRight.ObjectType = UCase("{B7B1B3DE-AB09-4242-9E30-9980E5D322F7}") Then
            toAdd = objRightsD.Item(objRight.Trustee)
            If Err.Number = 0 Then
                'Add right to existing Trustee
                toAdd.CumulativeAccessMaskValue = toAdd.CumulativeAccessMaskValue Or 512
            Else
                ActiveDirectory.AdHelper.AddDelegatedRightInfoToCollection(objRightsD, objRight.Trustee, 512, Nothing)
            End If
        End If
        'end preview

        Return stRightsToAdd

    End Function


End Class
End Namespace
