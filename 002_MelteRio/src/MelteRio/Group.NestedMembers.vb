' Walks an Active Directory group's membership recursively and records the group, its members and
' its nested sub-groups in the shared member cache. EnumerateGroupMembers binds to the group by
' LDAP path and reads its attributes. It adds the group itself in the enumerating state, and can
' search for accounts whose primary group id matches. It then reads the multi-valued member
' attribute and handles each value either as a sub-group, recursing or flattening its member list,
' or as a leaf account. Recursive calls share _groupDistinguishedNames and the cache's account
' states, which stop a group from being expanded twice and mark each visited group closed on exit.
' Errors are logged rather than raised, and _cancelRequested is polled between directory calls so
' the walk can stop early.
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class Group



    ''' <summary>
    ''' Recursively process all group members
    ''' </summary>
    ''' <param name="memberOf">Group to which the members belong</param>
    ''' <param name="groupObjectGUID">Attribute of the enumerated group</param>
    ''' <param name="groupPath">Path of the enumerated group</param>
    ''' <param name="groupUSNCreated">Attribute of the enumerated group</param>
    ''' <param name="groupUSNChanged">Attribute of the enumerated group</param>
    ''' <param name="parentGroup">Name of the parent group</param>
    ''' <param name="szContainer">DN of the group to process</param>
    ''' <param name="nLevel">Nested Level of the group</param>
    ''' <param name="searchBase">Base against which the primary group search is made</param>
    Private Function EnumerateGroupMembers(ByRef memberOf As String, ByRef groupObjectGUID As String, ByRef groupPath As String, ByRef groupUSNCreated As String, ByRef groupUSNChanged As String, ByRef parentGroup As String, ByRef szContainer As String, ByRef nLevel As Short, ByRef searchBase As String) As Boolean
        Dim accountState As GroupMemberInfo.AccountState2
        Dim result As Boolean
        Dim uACValuePrimary As Integer
        Dim uACValue As Integer
        Dim nObjectType As Integer
        Dim uACValueSubMember As Integer
        Dim uACValueObject As Integer
        Dim primaryGroupId As Integer
        Dim objNestedMembers As Object
        Dim objGroupNest As Object
        Dim szAccountName As String
        Dim primaryObjectGUID As String
        Dim primaryUSNCreated As String
        Dim szPrimaryName As String
        Dim szPrimaryClass As String
        Dim primaryUSNChanged As String
        Dim memberObjectGUID As String
        Dim objectGUID As String
        Dim uSNCreated As String
        Dim disableDateTime As String
        Dim pwdLastSet As String
        Dim lastLogon As String
        Dim uSNChanged As String
        Dim memberUSNCreated As String
        Dim szMemberClass As String
        Dim szMember As String
        Dim szClass As String
        Dim memberUSNChanged As String
        Dim objMember As Object
        Dim objNestedMembersGetEx As Object
        Dim objSubGroupMembers As Object

        ' With Resume Next, a failing statement just continues with the next one, so success is
        ' judged only by the Boolean results of the helper calls, by objADError and by Err.Number.
        On Error Resume Next

        Dim nAccountType As GroupMemberInfo.AccountKind
        Dim objADConn As Object
        Dim szTmp As String
        Dim szLdap As String
        Dim szEntryDN As String
        Dim szEntryClass As String
        Dim szFilter As String
        Dim ParentMember As String
        Dim objADError As Object = Nothing
        Dim lRef As Object

        objADConn = Nothing

        'add the group to the list
        If Not _groupDistinguishedNames.Contains(szContainer) Then
            ' Recording the DN before any work is the cycle guard: if group A contains B and B
            ' contains A, the second visit to A finds it already listed and returns at once.
            ' Nothing here removes entries, so a group reached by two paths is expanded only on
            ' the first.
            _groupDistinguishedNames.Add(szContainer)
        Else
            ' Leaves before CleanUp, so a revisited group gets no new cache entry and no state
            ' change.
            Exit Function
        End If

        'Bind to the passed in DN object
        szLdap = "LDAP://" & _targetHost & "/" & DirectoryUtilities.GetValidDNSegment(szContainer)
        ' The progress text shows parentGroup, the caller's group name, not the DN being bound.
        objProcessingDlg.SetReportItemDescription("Processing: " & parentGroup)

        ' On success objGroupNest holds the bound group object; the member reads further down
        ' depend on it.
        If (DirectoryUtilities.ADsOpenObject(szLdap, _userName2, _password, objGroupNest, objADError)) Then
            ' DoEvents runs only when GetInputState reports pending input, so the window stays
            ' responsive during long directory calls without pumping messages on every step.
            If (DirectoryConstants.GetInputState() <> 0) Then System.Windows.Forms.Application.DoEvents()

            'Read the ObjectAttributes
            If (DirectoryUtilities.GetObjectAttributesEx(szContainer, _targetHost, _userName2, _password, szAccountName, szClass, uSNCreated, uSNChanged, objectGUID, uACValue, objADError, pwdLastSet, lastLogon, disableDateTime)) Then

                ' Builds the display path from the immediate parent only. Level 1 group "Staff"
                ' gives "Staff". Its sub-group "Admins" at level 2 gets parentGroup "Staff" and so
                ' "Staff\Admins". A level 3 group "Ops" below that gets parentGroup "Admins" and
                ' so "Admins\Ops", because the recursion passes szAccountName, not the full path.
                If nLevel > 1 Then
                    szTmp = parentGroup & "\" & szAccountName
                Else
                    szTmp = szAccountName
                End If

                szEntryClass = szClass
                ' At level 1 or deeper the group's own name becomes ParentMember; at level 0 or
                ' below it stays empty.
                If nLevel >= 1 Then
                    ParentMember = szAccountName
                Else
                    ParentMember = String.Empty
                End If
                nAccountType = GroupMemberInfo.AccountKind.acctTypeGroup
                'Add to the list
                _memberCache.AddMemberInfo(szAccountName, szTmp, memberOf, uSNChanged, uSNCreated, objectGUID, groupUSNChanged, groupUSNCreated, groupObjectGUID, szContainer, ParentMember, GroupMemberInfo.AccountState2.acctstateEnumerating, nAccountType, szEntryClass, pwdLastSet, lastLogon, disableDateTime)

                ' Only objects whose class is "group", compared case-insensitively, get their
                ' members processed; for any other class the function goes straight to CleanUp.
                If LCase(szClass) = "group" Then
                    ' primaryGroupId is derived from groupUSNChanged. The primary-group search
                    ' below runs only when it equals the uACValue read for this group.
                    Call GetAccountRid(groupUSNChanged, primaryGroupId)
                    If uACValue = primaryGroupId Then
                        ' result becomes True only if the search returns at least one row. A later
                        ' failure of GetEx then adds no placeholder entry for the group.
                        result = False

                        'Search for the accounts whose primary group is this group
                        szFilter = "(primarygroupid=" & uACValue & ")"

                        If (DirectoryConstants.GetInputState() <> 0) Then System.Windows.Forms.Application.DoEvents()
                        ' Runs a subtree search under searchBase that fetches only
                        ' distinguishedName. The rows land in objNestedMembers and the connection
                        ' in objADConn, and both are closed below and again in CleanUp.
                        Call DirectoryUtilities.EnumerateDirectoryPersistAdoRecordset(searchBase, _userName2, _password, szFilter, DirectoryConstants.SearchScope2.ADS_SCOPE_SUBTREE, "distinguishedName", objADConn, objNestedMembers, objADError)
                        If (DirectoryConstants.GetInputState() <> 0) Then System.Windows.Forms.Application.DoEvents()

                        ' The error is cleared after logging so later checks of objADError don't
                        ' react to this search's failure.
                        If (Not IsNothing(objADError)) Then
                            DirectoryUtilities.WriteToLog(objADError(0), objADError(1), "Group", "EnumMembers: EnumerateDirectory")
                            objADError = Nothing
                        End If

                        If (Not objNestedMembers Is Nothing) Then
                            ' An ADO recordset state of 0 means closed, so rows are read only from
                            ' an open recordset.
                            If (objNestedMembers.state <> 0) Then
                                'At least 1 instance for the primary group
                                If (Not objNestedMembers.EOF) Then
                                    result = True
                                End If

                                ' Each matching account is stored closed and as a user. Its
                                ' memberOf is this group's name and its group columns are this
                                ' group's USNs and GUID, so primary-group members hang directly
                                ' under this group and have no ParentMember.
                                While ((Not _cancelRequested) And (Not objNestedMembers.EOF))
                                    If (DirectoryConstants.GetInputState() <> 0) Then System.Windows.Forms.Application.DoEvents()

                                    If (DirectoryUtilities.GetObjectAttributesEx(objNestedMembers("distinguishedName").Value, _targetHost, _userName2, _password, szPrimaryName, szPrimaryClass, primaryUSNCreated, primaryUSNChanged, primaryObjectGUID, uACValuePrimary, objADError, pwdLastSet, lastLogon, disableDateTime)) Then

                                        If nLevel > 1 Then
                                            szTmp = parentGroup & "\" & szPrimaryName
                                        Else
                                            szTmp = szPrimaryName
                                        End If

                                        ParentMember = String.Empty

                                        'Add to the list
                                        _memberCache.AddMemberInfo(szPrimaryName, szTmp, szAccountName, primaryUSNChanged, primaryUSNCreated, primaryObjectGUID, uSNChanged, uSNCreated, objectGUID, objNestedMembers("distinguishedName").Value, ParentMember, GroupMemberInfo.AccountState2.acctStateClosed, GroupMemberInfo.AccountKind.acctTypeUser, szPrimaryClass, pwdLastSet, lastLogon, disableDateTime)

                                    ElseIf (Not IsNothing(objADError)) Then
                                        'an error occurred
                                        Call DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _targetHost, _reportName, "Bind to: " & objNestedMembers("distinguishedName").Value, objADError(0), objADError(1), "Group", GetReportName(_reportName))
                                        ' A failed attribute read is recorded in the error report
                                        ' and the log, then the loop moves on to the next row.
                                        Call DirectoryUtilities.WriteToLog(objADError(0), objADError(1), "Group", "EnumMembers-RSEnum")
                                        objADError = Nothing
                                    End If

                                    ' MoveNext runs whether or not the read succeeded; skipping it
                                    ' would leave EOF unchanged and the loop would never end.
                                    objNestedMembers.MoveNext()
                                End While
                            End If
                        End If

                        ' Cancelling jumps past member processing, but CleanUp still marks the
                        ' group closed and closes the recordset and connection.
                        If _cancelRequested Then
                            'Cancel processing
                            GoTo CleanUp
                        End If

                        'Release primary group attributes
                        If (Not objNestedMembers Is Nothing) Then
                            'release attributes
                            Call DirectoryUtilities.CloseRecordset(objNestedMembers, True)
                        End If

                        ' The connection is released as soon as the primary-group rows are
                        ' consumed, before the member attribute is read.
                        If Not objADConn Is Nothing Then
                            'release ADO connection
                            Call DirectoryUtilities.CloseConnection(objADConn)
                        End If
                    End If

                    'process members within the group
                    objGroupNest.GetInfoEx(New Object() {"member"}, 0)
                    If (DirectoryConstants.GetInputState() <> 0) Then System.Windows.Forms.Application.DoEvents()

                    ' GetInfoEx may have failed without raising. Clearing Err here makes the check
                    ' after GetEx reflect only that call.
                    Err.Clear()

                    ' GetEx returns the member DNs as an array. When the attribute has no values,
                    ' ADSI reports an error, which lands in Err instead of stopping the method.
                    objNestedMembersGetEx = objGroupNest.GetEx("member")

                    If (Err.Number = 0) Then
                        For Each objMember In objNestedMembersGetEx
                            'Connect to the member
                            szLdap = "LDAP://" & _targetHost & "/" & DirectoryUtilities.GetValidDNSegment(CStr(objMember))

                            If (DirectoryConstants.GetInputState() <> 0) Then System.Windows.Forms.Application.DoEvents()

                            ' Cancel is checked once per member, after the LDAP path is built but
                            ' before any bind.
                            If _cancelRequested Then Exit For

                            szMember = CStr(objMember)

                            ' GetObjectAttributes fills szMemberClass, and the class decides
                            ' between the sub-group branch and the leaf-account branch.
                            If GetObjectAttributes(szLdap, _userName2, _password, szMember, szMemberClass, nObjectType, objADError) Then
                                If LCase(szMemberClass) = "group" Then
                                    'sub-group -> process recursively
                                    Call _memberCache.GetAccountState(CStr(objMember), accountState)
                                    If (DirectoryConstants.GetInputState() <> 0) Then System.Windows.Forms.Application.DoEvents()

                                    ' A sub-group whose state is closed or unknown is walked by
                                    ' recursion at nLevel + 1, with this group's name as the
                                    ' parent. memberOf and the three group attributes are passed
                                    ' through unchanged, so nested entries stay attributed to the
                                    ' top-level group. A closed group already in
                                    ' _groupDistinguishedNames returns at once from that call.
                                    If (accountState = GroupMemberInfo.AccountState2.acctStateClosed OrElse accountState = GroupMemberInfo.AccountState2.acctStateUnknown) Then
                                        Call EnumerateGroupMembers(memberOf, groupObjectGUID, groupPath, groupUSNCreated, groupUSNChanged, szAccountName, CStr(objMember), CShort(nLevel + 1), searchBase)

                                    Else
                                        szLdap = "LDAP://" & _targetHost & "/" & DirectoryUtilities.GetValidDNSegment(CStr(objMember))
                                        ' A sub-group in any other state, such as one still
                                        ' enumerating higher up the call chain, has its member
                                        ' values read directly and flattened into this level
                                        ' without recursion.
                                        Call ReadMemberAttribute(szLdap, _userName2, _password, objSubGroupMembers, objADError)

                                        'is the sub group empty ?
                                        If (Not IsNothing(objADError)) Then
                                            Call DirectoryUtilities.WriteToLog(objADError(0), objADError(1), "Group", "EnumMembers:sub-group")
                                            objADError = Nothing
                                        End If

                                        'members of nested groups
                                        If (Not IsNothing(objSubGroupMembers)) Then

                                            ' Each member DN from the flattened sub-group is read
                                            ' with full attributes. Members whose read fails are
                                            ' skipped silently.
                                            For Each lRef In objSubGroupMembers
                                                If (DirectoryConstants.GetInputState() <> 0) Then System.Windows.Forms.Application.DoEvents()

                                                If (_cancelRequested) Then Exit For

                                                'Read the ObjAttributesEx
                                                If (DirectoryUtilities.GetObjectAttributesEx(CStr(lRef), _targetHost, _userName2, _password, szMember, szMemberClass, memberUSNCreated, memberUSNChanged, memberObjectGUID, uACValueSubMember, objADError, pwdLastSet, lastLogon, disableDateTime)) Then

                                                    ' At level 1 or deeper the entry describes the
                                                    ' current group: its name, USNs, GUID and DN
                                                    ' szContainer. The real member's name moves into
                                                    ' ParentMember, and szEntryClass keeps the group's
                                                    ' class. Only at level 0 is the member stored under
                                                    ' its own name, DN and class.
                                                    If nLevel >= 1 Then
                                                        ParentMember = szMember
                                                        szTmp = If(nLevel > 1, parentGroup & "\" & szAccountName, szAccountName)
                                                        szMember = szAccountName
                                                        memberUSNChanged = uSNChanged
                                                        memberUSNCreated = uSNCreated
                                                        memberObjectGUID = objectGUID
                                                        szEntryDN = szContainer
                                                    Else
                                                        ParentMember = String.Empty
                                                        szEntryDN = CStr(lRef)
                                                        szTmp = szMember
                                                        szEntryClass = szMemberClass
                                                    End If

                                                    ' Every non-group entry is stored as a user kind,
                                                    ' whatever class the directory returned.
                                                    nAccountType = GroupMemberInfo.AccountKind.acctTypeUser

                                                    'Add to the list
                                                    Call _memberCache.AddMemberInfo(szMember, szTmp, memberOf, memberUSNChanged, memberUSNCreated, memberObjectGUID, groupUSNChanged, groupUSNCreated, groupObjectGUID, szEntryDN, ParentMember, GroupMemberInfo.AccountState2.acctStateClosed, nAccountType, szEntryClass, pwdLastSet, lastLogon, disableDateTime)
                                                End If
                                            Next
                                        End If
                                    End If
                                Else
                                    If (DirectoryConstants.GetInputState() <> 0) Then System.Windows.Forms.Application.DoEvents()

                                    ' A non-group member, such as a user or a computer, is read by
                                    ' DN with the full attribute set and mapped by level the same
                                    ' way as the flattened sub-group members above.
                                    If DirectoryUtilities.GetObjectAttributesEx(CStr(objMember), _targetHost, _userName2, _password, szMember, szMemberClass, memberUSNCreated, memberUSNChanged, memberObjectGUID, uACValueObject, objADError, pwdLastSet, lastLogon, disableDateTime) Then
                                        If nLevel >= 1 Then
                                            ParentMember = szMember
                                            If nLevel > 1 Then
                                                szTmp = parentGroup & "\" & szAccountName
                                            Else
                                                szTmp = szAccountName
                                            End If
                                            szMember = szAccountName
                                            memberUSNChanged = uSNChanged
                                            memberUSNCreated = uSNCreated
                                            memberObjectGUID = objectGUID
                                            szEntryDN = szContainer
                                        Else
                                            ParentMember = String.Empty
                                            szEntryDN = CStr(objMember)
                                            szTmp = szMember
                                            szEntryClass = szMemberClass
                                        End If

                                        nAccountType = GroupMemberInfo.AccountKind.acctTypeUser

                                        'Add to the list
                                        Call _memberCache.AddMemberInfo(szMember, szTmp, memberOf, memberUSNChanged, memberUSNCreated, memberObjectGUID, groupUSNChanged, groupUSNCreated, groupObjectGUID, szEntryDN, ParentMember, GroupMemberInfo.AccountState2.acctStateClosed, nAccountType, szEntryClass, pwdLastSet, lastLogon, disableDateTime)

                                    Else
                                        'an error occurred
                                        Call DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _targetHost, _reportName, "Bind to: " & objMember, objADError(0), objADError(1), "Group", GetReportName(_reportName))
                                        ' A failed attribute read is reported and logged, and the
                                        ' member is left out of the cache.
                                        Call DirectoryUtilities.WriteToLog(objADError(0), objADError(1), "Group", "EnumMembers-ObjAttEx-Non-Goup")
                                        If (Not IsNothing(objADError)) Then
                                            'release objects
                                            objADError = Nothing
                                        End If
                                    End If
                                End If
                            Else
                                ' The member's class could not be read. Above level 0, the current
                                ' group is recorded with the member in ParentMember. At level 0 a
                                ' placeholder is stored that uses the DN as name, path, GUID and
                                ' DN, with empty USNs and class.
                                If nLevel >= 1 Then
                                    ParentMember = szMember
                                    If nLevel > 1 Then
                                        szTmp = parentGroup & "\" & szAccountName
                                    Else
                                        szTmp = szAccountName
                                    End If
                                    szMember = szAccountName
                                    memberUSNChanged = uSNChanged
                                    memberUSNCreated = uSNCreated
                                    memberObjectGUID = objectGUID
                                    szEntryDN = szContainer
                                    Call _memberCache.AddMemberInfo(szMember, szTmp, memberOf, memberUSNChanged, memberUSNCreated, memberObjectGUID, groupUSNChanged, groupUSNCreated, groupObjectGUID, szEntryDN, ParentMember, GroupMemberInfo.AccountState2.acctStateClosed, GroupMemberInfo.AccountKind.acctTypeUser, szEntryClass, pwdLastSet, lastLogon, disableDateTime)
                                Else
                                    'Add to the list
                                    Call _memberCache.AddMemberInfo(szMember, szMember, memberOf, "", "", szMember, groupUSNChanged, groupUSNCreated, groupObjectGUID, szMember, "", GroupMemberInfo.AccountState2.acctStateClosed, GroupMemberInfo.AccountKind.acctTypeUser, "", pwdLastSet, lastLogon, disableDateTime)
                                End If
                                ' The class lookup failure is logged on every pass through this
                                ' branch, whether or not an entry was added.
                                Call DirectoryUtilities.WriteToLog(objADError(0), objADError(1), "Group", "EnumMembers-ObjAttr-member")
                            End If
                        Next
                    ElseIf (Not result) Then
                        'Couldn't GetEx
                        If nLevel >= 1 Then
                            ' GetEx failed and no primary-group member was found, so the group is
                            ' recorded once with no member detail. That entry is left in the
                            ' enumerating state.
                            ParentMember = String.Empty
                            If nLevel > 1 Then
                                szTmp = parentGroup & "\" & szAccountName
                            Else
                                szTmp = szAccountName
                            End If
                            szEntryClass = szClass
                            szMember = szAccountName
                            memberUSNChanged = uSNChanged
                            memberUSNCreated = uSNCreated
                            memberObjectGUID = objectGUID
                            szEntryDN = szContainer
                        Else
                            ParentMember = String.Empty
                            szEntryDN = CStr(objMember)
                            szTmp = szMember
                            szEntryClass = szMemberClass
                            memberUSNChanged = String.Empty
                            memberUSNCreated = String.Empty
                            memberObjectGUID = String.Empty
                        End If

                        ' The fallback entry for a group without readable members is still stored
                        ' as a user kind.
                        nAccountType = GroupMemberInfo.AccountKind.acctTypeUser
                        'Add to the list
                        Call _memberCache.AddMemberInfo(szMember, szTmp, memberOf, memberUSNChanged, memberUSNCreated, memberObjectGUID, groupUSNChanged, groupUSNCreated, groupObjectGUID, szEntryDN, ParentMember, GroupMemberInfo.AccountState2.acctstateEnumerating, nAccountType, szEntryClass, pwdLastSet, lastLogon, disableDateTime)
                    End If
                End If
            Else
                ' Binding succeeded but the group's attributes could not be read, so nothing is
                ' added and the bind target is reported.
                Call DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _targetHost, _reportName, "Bind to: " & szContainer, objADError(0), objADError(1), "Group", GetReportName(_reportName))
                Call DirectoryUtilities.WriteToLog(objADError(0), objADError(1), "Group", "EnumMembers-ObjAttr-Ex1")
                If (Not IsNothing(objADError)) Then
                    'release objects
                    objADError = Nothing
                End If
            End If
        Else
            ' The bind failed, so the full LDAP path is reported and the group is only marked
            ' closed in CleanUp.
            Call DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _targetHost, _reportName, "Bind to: " & szLdap, objADError(0), objADError(1), "Group", GetReportName(_reportName))
            Call DirectoryUtilities.WriteToLog(objADError(0), objADError(1), "Group", "EnumMembers-Objectbind-1")
            If (Not IsNothing(objADError)) Then
                'release objects
                objADError = Nothing
            End If
        End If

' Every path after the duplicate check reaches this point: the normal fall-through and the cancel
' jump.
CleanUp:
        'release objects
        If (Not IsNothing(objADError)) Then
            objADError = Nothing
        End If

        If (Not IsNothing(objNestedMembersGetEx)) Then
            objNestedMembersGetEx = Nothing
        End If

        If (Not IsNothing(objSubGroupMembers)) Then
            objSubGroupMembers = Nothing
        End If

        ' Closing the group's state lets later GetAccountState lookups for this DN treat it as
        ' finished and take the recursion branch.
        Call _memberCache.SetAccountState(szContainer, GroupMemberInfo.AccountState2.acctStateClosed)

        If (Not objNestedMembers Is Nothing) Then
            'release attributes
            Call DirectoryUtilities.CloseRecordset(objNestedMembers, True)
        End If

        ' Closed here as well for the paths that skip the earlier release, such as cancelling the
        ' primary-group loop.
        If Not objADConn Is Nothing Then
            'release ADO connection
            Call DirectoryUtilities.CloseConnection(objADConn)
        End If
    End Function

End Class
End Namespace
