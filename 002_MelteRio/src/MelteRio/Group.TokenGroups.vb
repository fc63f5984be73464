#Region " Imports "

Imports System.DirectoryServices
Imports System.Windows.Forms
Imports ActiveDirectory

#End Region

Namespace MelteRio
    Partial Public Class Group

#Region " Variables/Properties "


#End Region

#Region " EnumerateSecurityGroupsFromTokenGroupsAttribute "

        'Get the security groupname of the Groups present in Tokengroup attribute of the group
        Private Function EnumerateSecurityGroupsFromTokenGroupsAttribute() As Boolean
            Dim blnProcessingDlg As Boolean = False
            ' This matches every person, group, and computer that has an objectSID. Objects
            ' without a SID cannot appear in tokenGroups lookups.
            Dim filter As String = "(&(|(objectCategory=person)(objectClass=group)(objectClass=computer))(objectSID=*))"
            Dim strLDAPPath As String = String.Empty
            Dim propertiesToLoad() As String = {"cn", "objectGUID", "initials", "objectSid", "userPrincipalName", "sAMAccountName", _
                                         "distinguishedName", "canonicalName", "member"}
            Dim objOtherProps As Object = Nothing
            Dim objGroupDirEntry As DirectoryEntry = Nothing
            Dim objCnxClass As Object = Nothing
            Dim objRecSetGroup As Object = Nothing

            Dim objMembersOf As SearchResultCollection = Nothing
            Dim objGroupProperty As Object = Nothing
            Dim strAttributeName As String = "tokenGroups"
            Dim dctGroupSIDs As Dictionary(Of String, Object)
            Dim objTokenGroupDirEntry As DirectoryEntry
            Dim objCN As Object = Nothing
            Dim strSID As String = Nothing
            Dim objsubgroupProp As Object = Nothing
            Dim strAccountType As String = "Security - Security group membership"
            Try
                'check for valid domain then get/bind with PDC
                If DirectoryFunctions.GetDefaultNamingContext(_hostName, _userName, _password, strLDAPPath, objOtherProps) Then

                    'Bind to LDAP entity
                    DirectoryUtilities.OpenDirectoryEntryObject(strLDAPPath, _userName, _password, AuthenticationTypes.Secure, objGroupDirEntry)
                    objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")
                    'To search in the domain for given LDAP filter 
                    objMembersOf = CType(DirectoryUtilities.SearchTheDirectory(objGroupDirEntry, filter, 1000, New TimeSpan(0, 2, 0), Nothing, Nothing, SearchScope.Subtree, False), SearchResultCollection)

                    objProcessingDlg.SetReportDescription("Collecting '" & strAccountType & "' report for '" & _domainName & "'")

                    If Not objMembersOf Is Nothing Then

                        If Not DirectoryUtilities.OpenConnection(objCnxClass, DirectoryUtilities.CurrentPath(DatabaseFilePath)) Then
                            Exit Function
                        End If

                        ' The 1=2 condition returns no rows, so the recordset opens with only the
                        ' table schema, ready for FillSecurityGroupsDetailsToDataBase to append
                        ' rows.
                        If Not DirectoryUtilities.OpenRecordSet(objRecSetGroup, "Select * from tblSecurityGroupMembers where 1=2", objCnxClass, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockPessimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                            Exit Function
                        End If

                        Using objMembersOf
                            For Each objSearchResult As SearchResult In objMembersOf
                                If _cancelRequested = True Then
                                    Exit For
                                End If
                                ' Messages are pumped only when input is pending. This keeps the
                                ' progress dialog responsive, and lets a cancel take effect at the
                                ' next object, without calling DoEvents on every result.
                                If DirectoryConstants.GetInputState() <> 0 Then
                                    Application.DoEvents()
                                End If
                                Dim strGroupDistinguishName As String = String.Empty
                                dctGroupSIDs = Nothing
                                objTokenGroupDirEntry = objSearchResult.GetDirectoryEntry()
                                objGroupProperty = Nothing
                                ' The directory entry has already been taken from the search
                                ' result, so clearing the loop variable here does not affect the
                                ' entry. GetDirectoryEntry must run before this line.
                                objSearchResult = Nothing
                                'To enumerate tokengroup attribute of a group we have to call the falloing function because tokengroup
                                'attribute's value is constructed and holded by the store to increase the performance. So calling refreshcache
                                'and RefreshCache broadcasts to the store to give the current values set for the entry.Refresh comamand sends 
                                'both the request to broadcast to the store as well as to get the values set for all properties through 
                                'IADsPropertylist::getprop
                                'Calling Refreshcache and getting the specific property value to reduce load on the store of calling refresh for all properties
                                'refreshCache causes infinite loop in some systems due to ldap query on Global catalog.
                                Try
                                    objTokenGroupDirEntry.RefreshCache(New String() {strAttributeName})
                                    objGroupProperty = objTokenGroupDirEntry.Properties(strAttributeName).Value
                                Catch ex As System.Runtime.InteropServices.COMException
                                    ' Only this one COM error code is logged and skips the object
                                    ' through ExitLoop. Any other COMException is swallowed here,
                                    ' which leaves objGroupProperty as Nothing, so the object
                                    ' drops to the fallback branch near the end of the loop.
                                    If ex.ErrorCode = "-2147016694" Then
                                        DirectoryUtilities.WriteToLog(Err.Number, "Path =" + objTokenGroupDirEntry.Path + "While refreshing Tokengroups attribute in cache" + ex.Message, "Group", "EnumerateSecurityGroupsFromTokenGroupsAttribute")
                                        GoTo ExitLoop
                                    End If
                                End Try
                                'The group names are fetched here from the distinguishnames or from cn which is present in TokenGroup
                                'attribute.
                                If objTokenGroupDirEntry.Properties.Contains("cn") Then
                                    strGroupDistinguishName = CType(objTokenGroupDirEntry.Properties("cn").Value, String)
                                ElseIf objTokenGroupDirEntry.Properties.Contains("name") Then
                                    strGroupDistinguishName = CType(objTokenGroupDirEntry.Properties("name").Value, String)
                                Else
                                    strGroupDistinguishName = objTokenGroupDirEntry.Path
                                End If
                                ' memberOf may be Nothing, a single String, or an Object() of DN
                                ' strings. Each of these cases is handled separately below.
                                objCN = objTokenGroupDirEntry.Properties("memberOf").Value
                                Dim lstnestedprimaryGroups As New List(Of String)
                                Dim strprimaryGroup As String = String.Empty
                                ' memberOf does not include the primary group, so the primary
                                ' group SID is added to the direct list first. objGroupDirEntry is
                                ' the domain root, and its objectSid supplies the domain part.
                                If TryGetPrimaryGroupSid(objGroupDirEntry, objTokenGroupDirEntry, strprimaryGroup) Then
                                    lstnestedprimaryGroups.Add(strprimaryGroup)
                                End If

                                objProcessingDlg.SetReportItemDescription("Processing: " & strGroupDistinguishName)

                                ' The cancel button is enabled once, when the first object reaches
                                ' processing.
                                If blnProcessingDlg = False Then
                                    'Processing dlg can be cancled. 
                                    objProcessingDlg.EnableCancelButton(True)
                                    blnProcessingDlg = True
                                End If

                                If Not objGroupProperty Is Nothing Then
                                    Dim lstTokenGroupSidData As New List(Of String)
                                    Dim objTGSidString As String = String.Empty

                                    'objGroupProperty constains the group sid, For each string sid calling the GetStringSID function to 
                                    'convert the sid to string format.
                                    If objGroupProperty.GetType Is GetType(Object()) Then
                                        For counter As Integer = 0 To objGroupProperty.length - 1
                                            If DirectoryUtilities.GetStringSID(objGroupProperty(counter), objTGSidString) Then
                                                Dim objTGSid As New Security.Principal.SecurityIdentifier(objTGSidString)
                                                lstTokenGroupSidData.Add(objTGSidString)
                                            End If
                                        Next
                                    ElseIf objGroupProperty.GetType Is GetType(Byte()) Then
                                        If DirectoryUtilities.GetStringSID(objGroupProperty, objTGSidString) Then
                                            Dim objTGSid As New Security.Principal.SecurityIdentifier(objTGSidString)
                                            lstTokenGroupSidData.Add(objTGSidString)
                                        End If
                                    End If
                                    ' memberOf DNs are resolved to SIDs only when the token list
                                    ' is not empty. Each DN costs one extra directory lookup.
                                    If lstTokenGroupSidData.Count > 0 Then
                                        Dim objSubmemberProp As Object = Nothing
                                        If Not objCN Is Nothing Then
                                            'Searching the ldap path using the group(distinguish name)from tokengroups attribute,  to get SID of "memberof"
                                            ' attibute values of corresponding dist name to compare with the tokengroup values(sid) 
                                            'obtained from tokengroups attribute and the "memberof" attibute of group  
                                            'Adding the SIDs to the list for Direct membership comparison 
                                            If objCN.GetType Is GetType(Object()) Then
                                                For intCount As Integer = 0 To objCN.Length - 1
                                                    'Calling the GetOtherproperties for member values to get the SID so that a object which present in  Tokengroup
                                                    'attribute,  is compared with its type members sidvalue to check that it is a member of multiple groups.
                                                    Dim strgroupDN As String = CStr(objCN(intCount))
                                                    If DirectoryServiceUtilities.GetOtherPropertiesForDN(_hostName, _userName, _password, strgroupDN, New String() {"objectSid"}, False, objSubmemberProp, False) Then
                                                        Call DirectoryUtilities.GetStringSID(objSubmemberProp, strSID)
                                                        lstnestedprimaryGroups.Add(strSID)
                                                    End If
                                                Next
                                            ElseIf objCN.GetType Is GetType(String) Then
                                                If DirectoryServiceUtilities.GetOtherPropertiesForDN(_hostName, _userName, _password, CStr(objCN), New String() {"objectSid"}, False, objSubmemberProp, False) Then
                                                    Call DirectoryUtilities.GetStringSID(objSubmemberProp, strSID)
                                                    lstnestedprimaryGroups.Add(strSID)
                                                End If

                                            End If

                                        End If
                                    End If

                                    'To get the standadised attrib values of the group , making use of the distname of the token group.
                                    objOtherProps = Nothing
                                    ' If the standard attributes cannot be read, the object is not
                                    ' stored. It is still disposed before the next object.
                                    If DirectoryServiceUtilities.GetPropertyResultsForDirectoryEntry(objTokenGroupDirEntry, propertiesToLoad, objOtherProps, False) Then

                                        'Attribute value for group
                                        Dim objGroupEntity As New GroupMemberInfo

                                        ' The account name is the cn, or else the name, or else
                                        ' the ADsPath of the entry.
                                        objGroupEntity.AccountName = strGroupDistinguishName
                                        'AccountType
                                        If String.Equals(objTokenGroupDirEntry.SchemaClassName, "group") Then
                                            'This is to differentiate if the tokengroup is in a form of a distribution group or a security group. 
                                            Dim groupType As Integer = CInt(objTokenGroupDirEntry.Properties("groupType").Value)
                                            ' Bit &H80000000 of groupType marks a security-enabled
                                            ' group. Because CInt keeps the sign, a security
                                            ' group's value is negative. For example, -2147483646
                                            ' (&H80000002) is a security group, while 2 is a
                                            ' distribution group.
                                            If (groupType And &H80000000) = &H80000000 Then
                                                objGroupEntity.AccountType = "Security Group"
                                            Else
                                                objGroupEntity.AccountType = "Distribution Group"
                                            End If
                                        Else
                                            objGroupEntity.AccountType = DirectoryUtilities.GetStandardizedObjectClassNamesAsDefinedPreviously(objTokenGroupDirEntry.SchemaClassName)
                                        End If

                                        MapAccountProperties(objOtherProps, objGroupEntity)

                                        If String.Compare(objTokenGroupDirEntry.SchemaClassName, "group", True) = 0 Then

                                            Dim lstsubGroupMembers As List(Of String) = Nothing
                                            ' Objects whose primary group is this group are not
                                            ' listed in its member attribute, so they are found by
                                            ' a separate primaryGroupID search and added without
                                            ' duplicates.
                                            GetPrimaryGroupMembers(_hostName, _userName, _password, _
                                                                                  "name", objGroupEntity.AccountSid, lstsubGroupMembers)
                                            If Not lstsubGroupMembers Is Nothing Then
                                                For Each objGMember As String In lstsubGroupMembers
                                                    If objGroupEntity.SubGroupMembers.Contains(objGMember) = False Then
                                                        objGroupEntity.SubGroupMembers.Add(objGMember)
                                                    End If

                                                Next
                                            End If
                                        End If

                                        'Member names. 
                                        If Not objOtherProps("member") Is Nothing Then

                                            Dim objSubMembers As Object = objOtherProps("member")
                                            Dim memUsername As String = String.Empty
                                            Dim memUserprincipalName As String = String.Empty

                                            ' The member attribute is a single String for one
                                            ' member and an Object() for several.
                                            If objSubMembers.GetType Is GetType(Object()) Then

                                                For intCount As Integer = 0 To objSubMembers.Length - 1
                                                    'Attribute value for  group.
                                                    'objSubMembers(intCount) contains the submemberdistinguishname in LDAP format
                                                    'In the loop calling the GetOtherProperties function for each subgroup submembers distinguish name to get their
                                                    'name and UserPrincipalName attribute in order to convert the distinguishname of submember to their
                                                    'name and UserPrincipalName attributevalue.

                                                    If DirectoryServiceUtilities.GetOtherPropertiesForDN(_hostName, _userName, _password, CStr(objSubMembers(intCount)), New String() {"name", "userPrincipalName"}, False, objsubgroupProp, True) Then
                                                        ' The member DN is shown as name and
                                                        ' userPrincipalName. If the lookup fails, the raw DN
                                                        ' is stored instead.
                                                        memUsername = objsubgroupProp("name")
                                                        memUserprincipalName = objsubgroupProp("userPrincipalName")
                                                        objGroupEntity.SubGroupMembers.Add(DirectoryUtilities.GetSubGroupMemberRepresentation(memUsername, memUserprincipalName))
                                                    Else
                                                        objGroupEntity.SubGroupMembers.Add(objSubMembers(intCount))

                                                    End If

                                                Next
                                            ElseIf objSubMembers.GetType Is GetType(String) Then
                                                If DirectoryServiceUtilities.GetOtherPropertiesForDN(_hostName, _userName, _password, CStr(objSubMembers), New String() {"name", "userPrincipalName"}, False, objsubgroupProp, True) Then
                                                    memUsername = objsubgroupProp("name")
                                                    memUserprincipalName = objsubgroupProp("userPrincipalName")
                                                    objGroupEntity.SubGroupMembers.Add(DirectoryUtilities.GetSubGroupMemberRepresentation(memUsername, memUserprincipalName))
                                                Else
                                                    objGroupEntity.SubGroupMembers.Add(CStr(objSubMembers))
                                                End If
                                            End If
                                        End If

                                        'Nestedgroup' s list contains SID of both of  Direct and indirect list of the tokengroup attribute TokenGroupSidDate list only contains
                                        'the indirect members sids, so removing the Direct membership sid from the list containing  direct and indirect membership sids
                                        'so that it does not repeat in the nestedgroup membership report.
                                        If lstTokenGroupSidData.Contains(objGroupEntity.AccountSid) Then
                                            lstTokenGroupSidData.Remove(objGroupEntity.AccountSid)
                                        End If

                                        ' SIDs in the token list that are not in the direct list
                                        ' (the primary group plus the memberOf SIDs) are treated
                                        ' as indirect. For example, token {A,B,C} and direct {A,D}
                                        ' give indirect {B,C}. D is not recorded because only
                                        ' token SIDs are written.
                                        dctGroupSIDs = GetNestedGroupsLinks(lstTokenGroupSidData, lstnestedprimaryGroups)
                                        Call FillSecurityGroupsDetailsToDataBase(objRecSetGroup, dctGroupSIDs, objGroupEntity)

                                    End If
                                    objTokenGroupDirEntry.Dispose()
                                    ' Continue For skips the access-denied fallback, which applies
                                    ' only when tokenGroups was missing. The entry is disposed
                                    ' first because the ExitLoop dispose is bypassed.
                                    Continue For
                                End If

                                'The following lines of code are executed only if the tokengroups attribute of the object
                                'couldn't be retrieved although the object has memberships, e.g. due to an ACL misconfiguration
                                '-------------------------------------------

                                If lstnestedprimaryGroups.Count > 0 Or objCN IsNot Nothing Then
                                    Dim strAccountName As String
                                    If (objTokenGroupDirEntry.SchemaClassName = "user" OrElse objTokenGroupDirEntry.SchemaClassName = "computer") Then
                                        If String.IsNullOrEmpty(_userName) Then
                                            ' With no explicit credentials, the queries run as the
                                            ' current Windows user, so that name is reported.
                                            strAccountName = My.User.Name
                                        Else
                                            strAccountName = _userName
                                        End If
                                        DirectoryUtilities.SetErrorInfo(DatabaseFilePath, _hostName, _targetHost, _reportName, "Access Denied - TokenGroups attribute", 0, strAccountName + " doesn't have permission to read tokenGroups attribute of " + strGroupDistinguishName, "Group", "EnumerateSecurityGroupsFromTokenGroupsAttribute")
                                    End If
                                End If
ExitLoop:
                                objTokenGroupDirEntry.Dispose()

                            Next
                        End Using
                        ' True is set even when the loop stopped on cancellation. An early Exit
                        ' Function above leaves the result False, and the Finally block still
                        ' closes the recordset and connection.
                        EnumerateSecurityGroupsFromTokenGroupsAttribute = True
                    End If
                End If


            Catch ex As Exception
                DirectoryUtilities.WriteToLog(Err.Number, ex.Message, "Group", "EnumerateSecurityGroupsFromTokenGroupsAttribute")
                EnumerateSecurityGroupsFromTokenGroupsAttribute = False
            Finally
                If objGroupDirEntry IsNot Nothing Then
                    objGroupDirEntry.Dispose()
                End If
                If objMembersOf IsNot Nothing Then
                    objMembersOf.Dispose()
                End If
                ' This runs on every exit path, including the early Exit Function calls and
                ' exceptions. The recordset and connection may still be Nothing at this point.
                DirectoryUtilities.CloseRecordset(objRecSetGroup, True)
                DirectoryUtilities.CloseConnection(objCnxClass)
            End Try

        End Function

        ''Gets the members of a security group whose "primaryGroupID" matches given groupID
        Private Sub GetPrimaryGroupMembers(ByVal strServerName As String, ByVal strUserName As String, ByVal strPwd As String, ByVal strResultAttributeName As String, _
                  ByVal strGroupSID As String, ByRef lstPrimaryMembers As List(Of String))

            Dim objMembers As SearchResultCollection = Nothing
            Dim objDirEntry As DirectoryEntry = Nothing
            Try
                'getting the current domain
                Dim strCurrentDomain As String = String.Empty
                Dim objOtherProps As Object = Nothing

                'Getting the defaultnamingcontext.
                If DirectoryFunctions.GetDefaultNamingContext(strServerName, strUserName, strPwd, strCurrentDomain, objOtherProps) Then
                    'to check whether LDAP path is valid
                    objDirEntry = Nothing

                    'Binding to root dse of the domain
                    If DirectoryUtilities.OpenDirectoryEntryObject(strCurrentDomain, strUserName, strPwd, AuthenticationTypes.Secure, objDirEntry) Then
                        'get the primarygroupid of the group object, from the grup SID
                        Dim strPrimaryGroupID As String
                        ' An empty ID skips the search and leaves lstPrimaryMembers as Nothing,
                        ' which the caller checks.
                        strPrimaryGroupID = DirectoryUtilities.GetPrimaryGroupIDForGroupSID(strGroupSID)
                        If Not String.IsNullOrEmpty(strPrimaryGroupID) Then
                            objMembers = CType(DirectoryUtilities.SearchTheDirectory(objDirEntry, _
                                "(&(objectClass=*)" & _
                                 "(primaryGroupID=" & strPrimaryGroupID & "))", _
                                    1000, New TimeSpan(0, 0, 2), New String() {strResultAttributeName, "userPrincipalName"}, _
                                        Nothing, SearchScope.Subtree, False), SearchResultCollection)
                            'if members are found, add the values of the result attribute for returning
                            'to the calling function
                            Dim strNodeMember As String = String.Empty
                            Dim strUserPrincipalName As String = String.Empty

                            Using objMembers
                                If Not objMembers Is Nothing Then
                                    ' The list is created only when the search returns a
                                    ' collection. When no search runs, the ByRef argument keeps
                                    ' its incoming value.
                                    lstPrimaryMembers = New List(Of String)
                                    For Each objOneNode As SearchResult In objMembers
                                        strNodeMember = String.Empty
                                        strUserPrincipalName = String.Empty
                                        If objOneNode.Properties.Contains(strResultAttributeName) Then
                                            ' A missing name or userPrincipalName is passed on as
                                            ' an empty string.
                                            strNodeMember = CStr(objOneNode.Properties(strResultAttributeName)(0))
                                        End If
                                        If objOneNode.Properties.Contains("userPrincipalName") Then
                                            strUserPrincipalName = CStr(objOneNode.Properties("userPrincipalName")(0))
                                        End If
                                        lstPrimaryMembers.Add(DirectoryUtilities.GetSubGroupMemberRepresentation(strNodeMember, strUserPrincipalName))
                                    Next
                                End If
                            End Using
                        End If
                    End If
                End If
            Catch ex As Exception
                DirectoryUtilities.WriteToLog(Err.Number, ex.Message, "Group", "GetPrimaryGroupMembers")
            Finally
                If Not objMembers Is Nothing Then
                    objMembers.Dispose()
                End If
                If objDirEntry IsNot Nothing Then
                    objDirEntry.Dispose()
                End If
            End Try

        End Sub

        'Fetching the the relevent attributes for tokengroups attribruite, for the curresponding directory entry object.
        Private Sub MapAccountProperties(ByVal objOtherProps As Object, ByRef objGroupEntity As GroupMemberInfo)

            'AccountFqdn
            If objOtherProps("canonicalName") IsNot Nothing Then
                ' The canonical name is preferred. The distinguished name is the fallback when
                ' canonicalName is absent.
                objGroupEntity.AccountFqdn = CType(objOtherProps("canonicalName"), String)
            Else
                objGroupEntity.AccountFqdn = CType(objOtherProps("distinguishedName"), String)
            End If
            'AccountDistinguishedName
            objGroupEntity.AccountDistinguishedName = CType(objOtherProps("distinguishedName"), String)

            'AccountGuid
            objGroupEntity.AccountGuid = DirectoryUtilities.GetGUIDForByteArray(objOtherProps("objectGUID"), False)

            'AccountInitials
            objGroupEntity.AccountInitials = CType(IIf(Not (objOtherProps("initials") Is Nothing), objOtherProps("initials"), String.Empty), String)

            'AccountSid
            DirectoryUtilities.GetStringSID(objOtherProps("objectSid"), objGroupEntity.AccountSid)

            'AccountPre2000LogonName
            objGroupEntity.AccountPre2000LogonName = CStr(objOtherProps("sAMAccountName"))

            'AccountLogonName
            objGroupEntity.AccountLogonName = CStr(IIf(Not (objOtherProps("userPrincipalName") Is Nothing), objOtherProps("userPrincipalName"), String.Empty))

        End Sub
        'this function gets the SID of the primary group of the given directory entry.
        Private Function TryGetPrimaryGroupSid(ByVal objGroupDirEntry As DirectoryEntry, _
                                          ByVal objTokenGroupDirEntry As DirectoryEntry, ByRef strprimaryGroup As String) As Boolean
            ' Any failure, including a missing primaryGroupID, returns False. Exceptions are
            ' logged, not rethrown.
            Try
                'The primary group SID is built from the domain SID and the "primaryGroupID" attribute of the entry
                If (Not objTokenGroupDirEntry Is Nothing AndAlso objTokenGroupDirEntry.Properties.Contains("primaryGroupID")) Then
                    Dim objPrimaryGroupID As String

                    ' primaryGroupID holds the RID of the primary group, for example 513,
                    ' converted here to text.
                    objPrimaryGroupID = CType(objTokenGroupDirEntry.Properties("primaryGroupID").Value, String)

                    If Not String.IsNullOrEmpty(objPrimaryGroupID) Then
                        If GetSIDWithPrimaryGroupID(objPrimaryGroupID, objGroupDirEntry, strprimaryGroup) Then
                            Return True
                        End If
                    End If

                End If
            Catch ex As Exception
                DirectoryUtilities.WriteToLog(Err.Number, ex.Message, "GetPrimaryGroupName", "Group")

            End Try
        End Function
        ''' <summary>
        ''' This returns False when the ID is empty or an exception occurs. strGroupSID is assigned
        ''' only on success.
        ''' </summary>
        Public Function GetSIDWithPrimaryGroupID(ByVal strPrimaryGroupID As String, ByVal DdomainEntrty As DirectoryEntry, ByRef strGroupSID As String) As Boolean
            Try
                ' The domain SID is read once from the domain root entry and cached in DomainSid
                ' for every later object. Each primary group SID is then built from this cached
                ' value.
                If String.IsNullOrEmpty(DomainSid) Then
                    Dim DomainSecurityIdentifier As Byte() = CType(DdomainEntrty.Properties("ObjectSid").Value, Byte())
                    DirectoryUtilities.GetStringSID(DomainSecurityIdentifier, DomainSid)
                End If
                If Not String.IsNullOrEmpty(strPrimaryGroupID) Then
                    ' A primary group SID is the domain SID plus the primaryGroupID. For example,
                    ' "S-1-5-21-1-2-3" with "513" gives "S-1-5-21-1-2-3-513".
                    strGroupSID = DomainSid & "-" & strPrimaryGroupID
                    Return True
                Else
                    DirectoryUtilities.WriteToLog(0, "PrimaryGroupID returned null", "Group", "GetSIDWithPrimaryGroupID")
                End If
            Catch ex As Exception
                DirectoryUtilities.WriteToLog(Err.Number, ex.Message, "Group", "GetSIDWithPrimaryGroupID")
            End Try
        End Function
        ''' <summary>
        ''' This splits the token SIDs into direct and indirect groups and returns one dictionary
        ''' entry per resolved group.
        ''' </summary>
        Private Function GetNestedGroupsLinks(ByVal lstTokenGroupSidData As List(Of String), ByVal lstDirectGroupSIDs As List(Of String)) As Dictionary(Of String, Object)
            Dim dctGroupSIDs As Dictionary(Of String, Object) = Nothing
            Dim lstIndirectSIDs As New List(Of String)

            Try
                ' Except is a set difference that also removes duplicate SIDs from the result.
                Dim objresults As Object = lstTokenGroupSidData.Except(lstDirectGroupSIDs)
                For Each sid As String In objresults
                    lstIndirectSIDs.Add(sid)
                Next

                dctGroupSIDs = New Dictionary(Of String, Object)

                Call ResolveGroupLinks(lstTokenGroupSidData, lstDirectGroupSIDs, lstIndirectSIDs, dctGroupSIDs)
                ' On an exception the result stays Nothing, and that Nothing is passed on to
                ' FillSecurityGroupsDetailsToDataBase.
                GetNestedGroupsLinks = dctGroupSIDs
            Catch ex As Exception
                DirectoryUtilities.WriteToLog(Err.Number, ex.Message, "Group", "GetNestedGroupsLinksInfo")
            End Try
        End Function
        Private Function ResolveGroupLinks(ByVal lstTotalGroups As List(Of String), ByVal lstDirectGroups As List(Of String), _
                                                ByVal lstIndirectGroups As List(Of String), ByRef dctNestedLinker As Dictionary(Of String, Object)) As Boolean
            Dim intCount As Integer = 0
            ' The loop runs over the token list only. Since indirect equals total minus direct,
            ' each token SID lands in exactly one of the two branches.
            For intCount = 0 To lstTotalGroups.Count() - 1
                If lstDirectGroups.Contains(lstTotalGroups(intCount)) = True Then
                    AddDirectIndirectGroupInfo(lstTotalGroups(intCount), True, dctNestedLinker)
                ElseIf lstIndirectGroups.Contains(lstTotalGroups(intCount)) = True Then
                    AddDirectIndirectGroupInfo(lstTotalGroups(intCount), False, dctNestedLinker, lstDirectGroups)
                End If
            Next

        End Function

        'This function collects the direct and indirect group SIDs and adds the information into the dictionary for further processing.
        'In case of direct member the IsDirect value will be true and the group links will be null.
        'In case of Indirect member the IsDirect value will be false and the group links will contain the nested group links.

        ''' <summary>
        ''' This function is used to get the Direct and InderectGroupInfo
        ''' </summary>
        ''' <param name="strObjectSid">ObjectSID</param>
        ''' <param name="bIsDirectMember">bIsDirectMember</param>
        ''' <param name="dctMemberInfo">Contains the info about group</param>
        ''' <param name="lstDirectGroupSIDs">gets the direct group SIDs</param>
        ''' <returns>Boolean</returns>
        Private Function AddDirectIndirectGroupInfo(ByVal strObjectSid As String, ByVal bIsDirectMember As Boolean, ByRef dctMemberInfo As Dictionary(Of String, Object), Optional ByVal lstDirectGroupSIDs As List(Of String) = Nothing) As Boolean
            Dim blnIsTrue As Boolean = True
            Try
                Dim strArr As String()
                Dim objGroupProperty As Object
                Dim strGuid As String = String.Empty
                Dim strFqdn As String
                Dim strkey As String = String.Empty

                strArr = {"cn", "objectGUID", "distinguishedName", "canonicalName"}
                objGroupProperty = Nothing

                If bIsDirectMember = False Then
                    'Checking whether the actual_direct membership is False or not 
                    Dim objNestedGroupResolver As New NestedGroupResolver
                    Dim dctNestedLinkerDircetGroupMembers As Dictionary(Of String, List(Of String))

                    Dim strGroupProperty As String = String.Empty
                    objNestedGroupResolver.ActualDirectGroupSIDs = lstDirectGroupSIDs
                    ' "->" is the separator placed between group names in each nested link chain
                    ' that the resolver returns.
                    objNestedGroupResolver.EquationLinker = "->"
                    'To get the nestedgroup links from the resolver
                    dctNestedLinkerDircetGroupMembers = objNestedGroupResolver.GetNestedGroupsLinksEquations(_hostName, _userName, _password, strObjectSid, lstDirectGroupSIDs)

                    If DirectoryServiceUtilities.ConvertSIDToDesiredProperty(strObjectSid, _hostName, _userName, _password, strArr, objGroupProperty) Then
                        ReadDirectoryAttributes(strkey, strGuid, strFqdn, objGroupProperty)
                        ' Dictionary.Add throws if strkey is already present. That exception is
                        ' caught and logged below, and the entry is skipped. IsDirect is stored as
                        ' the string "False" or "True", not as a Boolean.
                        dctMemberInfo.Add(strkey, New With {.IsDirect = "False", .GroupInfoLinks = dctNestedLinkerDircetGroupMembers, .GUID = strGuid, .SID = strObjectSid, .FQDN = strFqdn})
                    End If
                    objNestedGroupResolver = Nothing

                ElseIf bIsDirectMember = blnIsTrue Then

                    If DirectoryServiceUtilities.ConvertSIDToDesiredProperty(strObjectSid, _hostName, _userName, _password, strArr, objGroupProperty) Then
                        'StrObjectSid is the sid of the group whose guid is to be obtained.
                        'send an array with properties, and the result will be in the property with same name 
                        ReadDirectoryAttributes(strkey, strGuid, strFqdn, objGroupProperty)
                        ' Direct groups carry no link chain, so GroupInfoLinks is Nothing.
                        dctMemberInfo.Add(strkey, New With {.IsDirect = "True", .GroupInfoLinks = Nothing, .GUID = strGuid, .SID = strObjectSid, .FQDN = strFqdn})
                    End If
                End If

            Catch ex As Exception
                DirectoryUtilities.WriteToLog(Err.Number, ex.Message, "Group", "GetDirectIndirectGroupsInfo")
            End Try
        End Function
#End Region

    End Class
End Namespace
