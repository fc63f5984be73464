' Turns one access-control entry into readable child-object rights for a computer account's
' security report. AddObjectSecurityInfo compares the entry's object-type GUID against eight fixed
' GUIDs, each paired in code with a label. For whichever of the create-child and delete-child bits
' is set in the access mask, it passes a labelled right to AdHelper.AddSecurityInfoToCollection.
' That call also carries the target, trustee, ACE type, applies-to text and the caller's list. The
' class also keeps a cancel flag, set from the processing dialog's cancel event, and an
' install-folder path property backed by a private field.
Option Strict Off
Option Explicit On


Namespace MelteRio
    Partial Public Class ComputerAccount
        ''' <summary>
        ''' Backing store for AppInstallFolderPath; it stays Nothing until the property is set, and
        ''' nothing here validates or normalizes the path.
        ''' </summary>
        Private _appInstallFolderPath As String

        ''' <summary>
        ''' Called once per ACE, with the target, ACE type and applies-to text already worked out by
        ''' the caller. Every argument is ByRef, but none is reassigned here, so the caller's
        ''' variables come back unchanged. objAce is late-bound under Option Strict Off, so
        ''' ObjectType, AccessMask and Trustee are resolved at run time and must exist on whatever
        ''' object is passed. Each matching right leads to one AddSecurityInfoToCollection call,
        ''' with lstSecurityInfo passed straight through.
        ''' </summary>
        Private Sub AddObjectSecurityInfo(ByRef strTarget As String, ByRef objAce As Object, ByRef strAceType As String, ByRef strAppliesTo As String, ByRef lstSecurityInfo As List(Of ActiveDirectory.AceEntry))
            ' Reused for every label; it only holds the text for the call that follows it.
            Dim strRight As String

            ' The GUID is uppercased and compared as a plain string, so a match needs ObjectType
            ' in the same uppercase, braced form, and a lowercase GUID from the ACE matches
            ' nothing. The eight GUIDs are distinct, so at most one block matches and one call
            ' adds at most two rights.
            If objAce.ObjectType = UCase("{ddc790ac-af4d-442a-8f0f-a1d4caa7dd92}") Then
                ' Masking with the flag and comparing to the flag tests that bit alone, so other
                ' rights in the mask don't stop the match. For example, a mask holding
                ' create-child, delete-child and unrelated bits passes both this test and the
                ' delete test below, giving two entries.
                If (objAce.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                    strRight = "Create Application Version Object"
                    ActiveDirectory.AdHelper.AddSecurityInfoToCollection(strTarget, strRight, objAce.Trustee, strAceType, strAppliesTo, lstSecurityInfo)
                End If
                ' Checked on its own rather than as an Else, so an entry granting both create and
                ' delete yields both rights.
                If (objAce.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                    strRight = "Delete Application Version Object"
                    ActiveDirectory.AdHelper.AddSecurityInfoToCollection(strTarget, strRight, objAce.Trustee, strAceType, strAppliesTo, lstSecurityInfo)
                End If
            End If

            ' Each block repeats the same create/delete pair, so supporting another object class
            ' means adding one more block with its own GUID and two labels.
            If objAce.ObjectType = UCase("{07383085-91df-11d1-aebc-0000f80367c1}") Then
                If (objAce.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                    strRight = "Create Intellimirror Service Object"
                    ActiveDirectory.AdHelper.AddSecurityInfoToCollection(strTarget, strRight, objAce.Trustee, strAceType, strAppliesTo, lstSecurityInfo)
                End If
                If (objAce.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                    strRight = "Delete Intellimirror Service Object"
                    ActiveDirectory.AdHelper.AddSecurityInfoToCollection(strTarget, strRight, objAce.Trustee, strAceType, strAppliesTo, lstSecurityInfo)
                End If
            End If

            If objAce.ObjectType = UCase("{90df3c3e-1854-4455-a5d7-cad40d56657a}") Then
                If (objAce.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                    strRight = "Create msDS-App-Configuration Objects"
                    ActiveDirectory.AdHelper.AddSecurityInfoToCollection(strTarget, strRight, objAce.Trustee, strAceType, strAppliesTo, lstSecurityInfo)
                End If
                If (objAce.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                    strRight = "Delete msDS-App-Configuration Objects"
                    ActiveDirectory.AdHelper.AddSecurityInfoToCollection(strTarget, strRight, objAce.Trustee, strAceType, strAppliesTo, lstSecurityInfo)
                End If
            End If

            ' This literal has mixed case in source, and UCase is what makes it compare like the
            ' others.
            If objAce.ObjectType = UCase("{9E67D761-E327-4d55-BC95-682F875E2F8E}") Then
                If (objAce.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                    strRight = "Create msDS-AppData Objects"
                    ActiveDirectory.AdHelper.AddSecurityInfoToCollection(strTarget, strRight, objAce.Trustee, strAceType, strAppliesTo, lstSecurityInfo)
                End If
                If (objAce.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                    strRight = "Delete msDS-AppData Objects"
                    ActiveDirectory.AdHelper.AddSecurityInfoToCollection(strTarget, strRight, objAce.Trustee, strAceType, strAppliesTo, lstSecurityInfo)
                End If
            End If

            If objAce.ObjectType = UCase("{7B9A2D92-B7EB-4382-9772-C3E0F9BAAF94}") Then
                If (objAce.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                    strRight = "Create msieee80211-Policy Objects"
                    ActiveDirectory.AdHelper.AddSecurityInfoToCollection(strTarget, strRight, objAce.Trustee, strAceType, strAppliesTo, lstSecurityInfo)
                End If
                If (objAce.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                    strRight = "Delete msieee80211-Policy Objects"
                    ActiveDirectory.AdHelper.AddSecurityInfoToCollection(strTarget, strRight, objAce.Trustee, strAceType, strAppliesTo, lstSecurityInfo)
                End If
            End If

            If objAce.ObjectType = UCase("{9A0DC344-C100-11D1-BBC5-0080C76670C0}") Then
                If (objAce.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                    strRight = "Create MSMQ Configuration Objects"
                    ActiveDirectory.AdHelper.AddSecurityInfoToCollection(strTarget, strRight, objAce.Trustee, strAceType, strAppliesTo, lstSecurityInfo)
                End If
                If (objAce.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                    strRight = "Delete MSMQ Configuration Objects"
                    ActiveDirectory.AdHelper.AddSecurityInfoToCollection(strTarget, strRight, objAce.Trustee, strAceType, strAppliesTo, lstSecurityInfo)
                End If
            End If

            If objAce.ObjectType = UCase("{BF967AA8-0DE6-11D0-A285-00AA003049E2}") Then
                If (objAce.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                    strRight = "Create Printer Objects"
                    ActiveDirectory.AdHelper.AddSecurityInfoToCollection(strTarget, strRight, objAce.Trustee, strAceType, strAppliesTo, lstSecurityInfo)
                End If
                If (objAce.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                    strRight = "Delete Printer Objects"
                    ActiveDirectory.AdHelper.AddSecurityInfoToCollection(strTarget, strRight, objAce.Trustee, strAceType, strAppliesTo, lstSecurityInfo)
                End If
            End If

            If objAce.ObjectType = UCase("{BF967ABB-0DE6-11D0-A285-00AA003049E2}") Then
                If (objAce.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                    strRight = "Create Shared Folder Objects"
                    ActiveDirectory.AdHelper.AddSecurityInfoToCollection(strTarget, strRight, objAce.Trustee, strAceType, strAppliesTo, lstSecurityInfo)
                End If
                If (objAce.AccessMask And ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = ActiveDirectory.AdsConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                    strRight = "Delete Shared Folder Objects"
                    ActiveDirectory.AdHelper.AddSecurityInfoToCollection(strTarget, strRight, objAce.Trustee, strAceType, strAppliesTo, lstSecurityInfo)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Runs when the processing dialog raises onReportCollectionCanceled. It only sets
        ''' _cancelRequested and interrupts nothing itself, so cancellation takes effect wherever
        ''' that flag is read.
        ''' </summary>
        Private Sub RequestStop() Handles objProcessingDlg.onReportCollectionCanceled
            _cancelRequested = True
        End Sub

        ''' <summary>
        ''' A plain pass-through to _appInstallFolderPath with no checks; the setter stores Nothing
        ''' or an empty string as given.
        ''' </summary>
        Public Property AppInstallFolderPath() As String
            Get
                Return _appInstallFolderPath
            End Get
            Set(ByVal value As String)
                _appInstallFolderPath = value
            End Set
        End Property

    End Class
End Namespace
