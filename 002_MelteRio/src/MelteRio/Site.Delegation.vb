' Exports delegated rights on site objects from the directory to a result table. Site objects for
' the target host and class are read from an enumeration database, each one is bound through ADSI,
' and the allowed ACEs in its DACL are reduced to per-trustee bit flags in a dictionary. A trustee
' whose flags include both &H40 and &H80 gets a "Manage Group Policy links" task, and each task
' becomes one row in a second database. The class fields supply the host, domain, credentials,
' table and report names. The dictionary is filled once per object before tasks are derived, then
' cleared.
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class Site

#Region "Get delegated groups and rights from Sites"

    ''' <summary>
    ''' Reports create-child and delete-child rights for ACEs whose ObjectType equals the GUID
    ''' literal. Each bit found adds one entry to colSiteAccess, so an ACE holding both bits adds
    ''' two. An ACE with any other ObjectType adds nothing. The comparison is exact string equality
    ''' against the upper-cased literal.
    ''' </summary>
    Private Sub AddSiteObjectRights(ByRef sTypeAce As String, ByRef objAce As Object, ByRef sInherited As String, ByRef sInheritedFrom As String, ByRef colSiteAccess As List(Of AccessControlEntry))

        If objAce.ObjectType = UCase("{19195A5D-6DA0-11D0-AFD3-00C04FD930C9}") Then
            ' The masked value equals the constant only when that right's bit is set, whatever
            ' other bits the mask holds.
            If (objAce.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_CREATE_CHILD Then
                Dim strRightComment As String = "Create Site Settings Objects"
                DirectoryUtilities.AddSecurityInfoToCollection(sTypeAce, strRightComment, objAce.Trustee, sInherited, sInheritedFrom, colSiteAccess)
            End If

            If (objAce.AccessMask And DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD) = DirectoryConstants.AccessRights.ADS_RIGHT_DS_DELETE_CHILD Then
                Dim strRightComment As String = "Delete Site Settings Objects"
                DirectoryUtilities.AddSecurityInfoToCollection(sTypeAce, strRightComment, objAce.Trustee, sInherited, sInheritedFrom, colSiteAccess)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads site objects listed in strEnumDbPath and writes one row per delegated task to
    ''' _tableName in strDBPath, binding as strUserName with _password. Because of On Error Resume
    ''' Next, failures do not stop the loop. Err is cleared before each step whose outcome is later
    ''' tested through Err.Number.
    ''' </summary>
    Private Sub ExportSiteSecurity(ByRef strEnumDbPath As String, ByRef strDBPath As String, ByRef strUserName As String)
        'Set up references to needed objects

        On Error Resume Next

        Dim objADSite As Object ' ADSI OBJECT WITH WHICH WE WORK
        Dim sAdsPath As String 'LDAP PATH OF AD OBJECT
        Dim objSiteSD, objAce As Object
        Dim colDelegatedGroups As Dictionary(Of String, AccountAccessEntry)
        Dim conn, conn_info As Object
        Dim objEntry As AccountAccessEntry
        Dim rs, rs_info As Object

        'Variables for storing found data
        Dim strCanonicalName As String
        Dim objSiteDACL As Object
        Dim strOwner As String
        Dim strLDAPCN As String
        Dim strSQL As String
        Dim varErrorInfo As Object

        conn = Nothing
        rs = Nothing
        conn_info = Nothing
        rs_info = Nothing

        conn = CreateObject("ADODB.Connection")
        conn_info = CreateObject("ADODB.Connection")
        colDelegatedGroups = New Dictionary(Of String, AccountAccessEntry)
        conn_info.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strDBPath)

        ' A nonzero state means the connection opened; if the result database did not open,
        ' nothing is read or written.
        If conn_info.state Then

            'Open the result table without reading any rows
            rs_info = CreateObject("ADODB.Recordset")
            ' The condition 1=2 is never true, so the recordset opens empty but carries the
            ' table's columns, which is all AddNew needs.
            strSQL = "Select * from " & _tableName & " where 1=2"
            rs_info.Open(strSQL, conn_info, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic)

            If rs_info.state Then

                ' The enumeration database is opened only after the result table is ready to take
                ' rows.
                conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strEnumDbPath)
                If conn.state Then
                    'Get all site settings objects of the target host
                    rs = CreateObject("ADODB.Recordset")
                    rs.Open("Select * from tblADEnum where [HostName] = " & DirectoryUtilities.Quotes(_targetHost) & " And [ClassName] = " & DirectoryUtilities.Quotes(_className), conn, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)
                    If rs.state Then
                        While Not rs.EOF
                            sAdsPath = rs("adspath").Value

                            ' Clears any error left by the previous row so the bind result is
                            ' judged on its own.
                            Err.Clear()
                            'Try binding to the AD object
                            If DirectoryUtilities.ADsOpenObject(sAdsPath, strUserName, _password, objADSite, varErrorInfo) = True Then
                                Err.Clear()
                                'Get the canonical name, ntSecurityDescriptor and CN properties of the object
                                objADSite.GetInfoEx(New Object() {"cn", "canonicalName", "ntSecurityDescriptor"}, 0)
                                Err.Clear()
                                'Get the Security Descriptor of the object
                                objSiteSD = objADSite.Get("ntSecurityDescriptor")
                                ' Only an object whose security descriptor was read is exported;
                                ' otherwise the row is skipped without logging.
                                If Err.Number = 0 Then
                                    Err.Clear()
                                    strCanonicalName = String.Empty
                                    'Get the canonical Name of the object
                                    strCanonicalName = objADSite.Get("canonicalName")
                                    'If AD canonical is not found then get the information from the enumerated objects
                                    If Err.Number <> 0 Then
                                        ' Falls back to the enumeration row's distinguishedName
                                        ' when canonicalName could not be read.
                                        strCanonicalName = rs("distinguishedName").Value
                                    End If

                                    strOwner = objSiteSD.Owner
                                    objSiteDACL = objSiteSD.DiscretionaryAcl
                                    ' Every ACE goes through CollectTrusteeRights, which ORs flag
                                    ' bits into the trustee's entry in colDelegatedGroups.
                                    For Each objAce In objSiteDACL
                                        Call CollectTrusteeRights(objAce, colDelegatedGroups)
                                    Next objAce

                                    strLDAPCN = String.Empty
                                    'Get CN (name) of the object
                                    strLDAPCN = Trim(objADSite.Get("cn"))
                                    'If CN is not found we get it from the name of the object
                                    If String.IsNullOrEmpty(strLDAPCN) Then
                                        Err.Clear()
                                        ' Uses the object's name when cn is empty.
                                        strLDAPCN = objADSite.name
                                    End If

                                    ' AddGroupPolicyTask must run before the task list is drained,
                                    ' because it is the step that turns the flag bits into a task.
                                    For Each OUItem As KeyValuePair(Of String, AccountAccessEntry) In colDelegatedGroups
                                        'Loop through the delegated accounts
                                        Call AddGroupPolicyTask(OUItem.Value)
                                        objEntry = OUItem.Value
                                        ' Consumes the list from the front, writing one row per
                                        ' task; the loop ends when the list is empty.
                                        While objEntry.DelegatedTasks.Count > 0
                                            'Loop through all the delegated tasks of the account
                                            Err.Clear()

                                            rs_info.AddNew()
                                            rs_info("Object Name") = strLDAPCN
                                            rs_info("Fully qualified domain name of object") = strCanonicalName
                                            rs_info("DomainName") = _domainName
                                            rs_info("HostName") = _hostName
                                            rs_info("TargetHostName") = _targetHost
                                            ' Both DomainName and Domain Name columns receive the
                                            ' same value.
                                            rs_info("Domain Name") = _domainName
                                            rs_info("Owner") = strOwner
                                            rs_info("Name") = objEntry.AccountName
                                            rs_info("Delegated Task") = objEntry.DelegatedTasks.Item(0)
                                            'Update the record
                                            rs_info.Update()
                                            ' On a failed update the error is logged and
                                            ' CancelUpdate discards the pending row, so the next
                                            ' AddNew starts clean.
                                            If Err.Number <> 0 Then
                                                'Write error to the debug log
                                                DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "Site", GetReportName(_reportName))
                                                rs_info.CancelUpdate()
                                            End If
                                            'Remove the delegated task from the collection
                                            Err.Clear()
                                            ' Runs whether or not the update succeeded, so a
                                            ' failing row cannot stall the loop.
                                            objEntry.DelegatedTasks.RemoveAt(0)
                                        End While
                                        Err.Clear()
                                        objEntry = Nothing
                                    Next
                                    ' Clearing here keeps one object's trustees and flags from
                                    ' carrying over into the next object.
                                    colDelegatedGroups.Clear()
                                End If
                            Else
                                'Record the bind error
                                Call DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _targetHost, _reportName, "Bind to: " & sAdsPath, varErrorInfo(0), varErrorInfo(1), "Site", GetReportName(_reportName))
                                If Not IsNothing(varErrorInfo) Then
                                    varErrorInfo = Nothing
                                End If
                            End If
                            ' Advances in both branches, so a failed bind moves on to the next
                            ' enumerated object.
                            rs.MoveNext()
                        End While
                    End If
                End If
                rs_info.Close()
                If rs.state Then
                    rs.Close()
                End If
            End If
            conn_info.Close()
            If conn.state Then
                conn.Close()
            End If
        End If

        ' A second round of closes covers paths where an earlier open failed and the nested closes
        ' were skipped; objects already closed report state 0 and are left alone.
        If conn.state Then
            conn.Close()
        End If
        If rs.state Then
            rs.Close()
        End If
        If conn_info.state Then
            conn_info.Close()
        End If
        If rs_info.state Then
            rs_info.Close()
        End If

        If Not IsNothing(varErrorInfo) Then
            varErrorInfo = Nothing
        End If

        objADSite = Nothing

        conn = Nothing
        rs = Nothing
        conn_info = Nothing
        rs_info = Nothing

    End Sub

    ''' <summary>
    ''' Classifies the ACE by type and returns early for either deny type. For any other type, an
    ''' ACE whose ObjectType equals one of the two GUID strings and whose mask holds both
    ''' read-property and write-property adds &amp;H40 or &amp;H80 to that trustee. An ACE with only
    ''' one of those two rights adds nothing.
    ''' </summary>
    Private Function CollectTrusteeRights(ByRef objAce As Object, ByRef colDelegatedGroups As Dictionary(Of String, AccountAccessEntry)) As Object

        On Error Resume Next

        Dim strRightComment As String
        Dim tmpData As AccountAccessEntry

        'Check if ACE Type is Allow
        If objAce.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_ALLOWED Then
            strRightComment = "Allow"
            'Check if ACE Type is Deny
        ElseIf objAce.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_DENIED Then
            strRightComment = "Deny"
        ElseIf objAce.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_ALLOWED_OBJECT Then
            strRightComment = "Allow"
            'Check if ACE Type is DenyObj
        ElseIf objAce.ACEType = DirectoryConstants.AceType.ADS_ACETYPE_ACCESS_DENIED_OBJECT Then
            strRightComment = "Deny"
        End If

        ' ACE types other than the four listed leave strRightComment unassigned and fall through
        ' to the object-type checks.
        If strRightComment = "Deny" Then
            Exit Function
        End If

        Err.Clear()

        If objAce.ObjectType = "{F30E3BBF-9FF0-11D1-B603-0000F80367C1}" Then
            If (objAce.AccessMask And (DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP)) = (DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP) Then
                ' A missing key raises an error here, which On Error Resume Next turns into a
                ' nonzero Err.Number; that case creates the entry with the bit instead.
                tmpData = colDelegatedGroups.Item(objAce.Trustee)
                If Err.Number = 0 Then
                    ' Example: a trustee first matched by this ACE holds &H40; a later ACE
                    ' matching the second GUID makes it &H40 Or &H80 = &HC0.
                    tmpData.CumulativeAccessMaskValue = tmpData.CumulativeAccessMaskValue Or &H40
                Else
                    DirectoryUtilities.AddDelegatedRightInfoToCollection(colDelegatedGroups, objAce.Trustee, &H40, Nothing)
                End If
            End If
        End If
        ' Clears the lookup error from the first check so the second check's Err.Number reflects
        ' only its own lookup.
        Err.Clear()
        If objAce.ObjectType = "{F30E3BBE-9FF0-11D1-B603-0000F80367C1}" Then
            If (objAce.AccessMask And (DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP)) = (DirectoryConstants.AccessRights.ADS_RIGHT_DS_READ_PROP Or DirectoryConstants.AccessRights.ADS_RIGHT_DS_WRITE_PROP) Then
                tmpData = colDelegatedGroups.Item(objAce.Trustee)
                If Err.Number = 0 Then
                    tmpData.CumulativeAccessMaskValue = tmpData.CumulativeAccessMaskValue Or &H80
                Else
                    DirectoryUtilities.AddDelegatedRightInfoToCollection(colDelegatedGroups, objAce.Trustee, &H80, Nothing)
                End If
            End If
        End If

    End Function

    Private Sub AddGroupPolicyTask(ByRef tmpData As AccountAccessEntry)
        ' &HC0 is &H40 Or &H80, so both bits are required: &H40 alone gives &H40 And &HC0 = &H40,
        ' which adds no task.
        If (tmpData.CumulativeAccessMaskValue And &HC0) = &HC0 Then
            Dim Delegation As String = "Manage Group Policy links"
            tmpData.DelegatedTasks.Add(Delegation)
        End If
    End Sub

#End Region


End Class
End Namespace
