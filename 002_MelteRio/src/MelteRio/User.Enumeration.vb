' Makes sure the local enumeration databases hold directory data for the target host before a user
' report runs, and builds the LDAP filters that drive the quick reports. EnsureDirectoryEnumerated
' counts cached rows and only calls a late-bound COM enumerator when none exist, adding a group
' pass for UserReport7. RunReportEnumeration splits the quick-report ID, then either replays the
' stored searches of a custom query or clears cached user rows and runs one subtree search with
' the filter from GetLDAPFilterString. The administrator filters depend on
' GetGroupDnAndPrimaryGroupId, and GetReportCategory maps report names to category labels. All of
' them share the class's host, credential, report and stop-request fields and the processing
' dialog.
Imports System.DirectoryServices
Imports System.Windows.Forms
Imports ActiveDirectory

Namespace MelteRio
    Partial Public Class User
#Region "Private Variables"
#End Region

#Region "Private Methods"
        ''' <summary>
        ''' Returns True only when tblADEnum, and for UserReport7 also tblADGroupEnum, has rows for
        ''' the target host after any needed enumeration. Each early exit, including the error
        ''' handler, leaves before the result is assigned, so the caller gets the default False.
        ''' </summary>
        Private Function EnsureDirectoryEnumerated() As Boolean

            ' Any runtime error, including a failure to create or call the COM object, jumps to
            ' err_proc and ends with False.
            On Error GoTo err_proc
            Dim blnSuccess As Boolean = True 'flag to indicate success
            Dim objADInfo As Object

            Dim lngHwnd As Integer 'handle to the hidden textbox control
            Dim lngRowCount As Integer
            Dim strSQL As String

            ' The handle is read once, before any enumeration, so both EnumObjects and
            ' EnumGroupObjects below receive it.
            lngHwnd = objProcessingDlg.GetHiddenTextBoxHWND 'get hidden textbox control's handle
            'Check if domain enumeration data is available
            strSQL = "tblADEnum"
            ' Rows must match both host and class name, so cached data for another host or class
            ' does not count as present.
            lngRowCount = DirectoryUtilities.GetRecordCount(strSQL, DatabasePath, "[HostName] = " & DirectoryUtilities.Quotes(_targetHostName) & " and [ClassName] = " & DirectoryUtilities.Quotes(_className))
            'Run enumeration if data for present domain is not available
            If lngRowCount = 0 Then
                objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")
                ' Late-bound COM creation; the object is released right after the call, so nothing
                ' holds it between the user and group passes.
                objADInfo = CreateObject("EVRENO60Support.ADInfo")
                objADInfo.ErrorLogFileName = ErrorLogFile2
                ' The enumerator writes its results into DatabasePath, which is why the row count
                ' is read again below instead of using a return value; the binding path points at
                ' the host's RootDSE.
                objADInfo.EnumObjects(_targetHostName, UserName, _password, DatabasePath, _reportName, _className, "LDAP://" & _targetHostName & "/RootDSE", lngHwnd)
                objADInfo = Nothing
            End If
            ' Runs only when enumeration was just attempted; a second zero count means nothing was
            ' stored for this host and class, and the function stops with False.
            If lngRowCount = 0 Then
                'Check if domain enumeration data is available
                strSQL = "tblADEnum"
                lngRowCount = DirectoryUtilities.GetRecordCount(strSQL, DatabasePath, "[HostName] = " & DirectoryUtilities.Quotes(_targetHostName) & " and [ClassName] = " & DirectoryUtilities.Quotes(_className))
                If lngRowCount = 0 Then
                    blnSuccess = False
                    Exit Function
                End If
            End If

            ' Only the member-of report needs group data, kept in a separate database under the
            ' fixed class name "Group".
            If _reportName = "UserReport7" Then 'Get group hierarchy for member of report 
                'Check if domain enumeration data is available
                strSQL = "tblADGroupEnum"
                lngRowCount = DirectoryUtilities.GetRecordCount(strSQL, GroupDatabasePath, "[HostName] = " & DirectoryUtilities.Quotes(_targetHostName) & " and [ClassName] = " & DirectoryUtilities.Quotes("Group"))
                'Run enumeration if data for present domain is not available
                If lngRowCount = 0 Then
                    objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")
                    objADInfo = CreateObject("EVRENO60Support.ADInfo")
                    objADInfo.ErrorLogFileName = ErrorLogFile2
                    objADInfo.EnumGroupObjects(_targetHostName, UserName, _password, GroupDatabasePath, _reportName, "group", "LDAP://" & _targetHostName & "/RootDSE", lngHwnd)
                    objADInfo = Nothing
                End If
            End If
            ' For any report other than UserReport7, lngRowCount still holds the nonzero tblADEnum
            ' count here, so this recheck only matters after the group pass.
            If lngRowCount = 0 Then
                'Check if domain enumeration data is available
                strSQL = "tblADGroupEnum"
                lngRowCount = DirectoryUtilities.GetRecordCount(strSQL, GroupDatabasePath, "[HostName] = " & DirectoryUtilities.Quotes(_targetHostName) & " and [ClassName] = " & DirectoryUtilities.Quotes("Group"))
                If lngRowCount = 0 Then
                    blnSuccess = False
                    Exit Function
                End If
            End If

            ' Clears the progress text set above once all required data is confirmed present.
            objProcessingDlg.SetReportItemDescription(String.Empty)
            EnsureDirectoryEnumerated = blnSuccess
            objADInfo = Nothing
            Exit Function

            ''@/ ERROR HANDLERS
err_proc:
            ' blnSuccess is not copied into the return value here, so the caller sees the default
            ' False.
            blnSuccess = False
            Exit Function
        End Function
        ''' <summary>
        ''' Runs the quick or custom report searches into tblADEnum and returns True only if rows
        ''' for the target host and class exist afterwards; any exception gives False.
        ''' </summary>
        Private Function RunReportEnumeration() As Boolean
            Try
                Dim strLDAPFilterString As String

                Dim varReportNames() As String
                Dim strReportTypes() As String
                Dim strSearchText As String
                Dim i As Integer
                Dim strSearchDepth As String
                Dim strBaseDN As String
                Dim strCustomReportId As String

                strLDAPFilterString = ""
                strSearchText = String.Empty
                strBaseDN = String.Empty
                varReportNames = Nothing
                strReportTypes = Nothing
                strSearchDepth = String.Empty
                strCustomReportId = String.Empty

                objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")
                ' An ID such as "QCustom-12" becomes "QCustom" in the field and "12" as the custom
                ' report ID; only the first two dash-separated parts are used, and the field keeps
                ' the shortened value for later calls.
                If _quickReportId.Contains("-") Then
                    Dim arrTmp As String() = _quickReportId.Split("-")
                    _quickReportId = arrTmp(0)
                    strCustomReportId = arrTmp(1)
                End If

                Select Case _quickReportId
                    Case "QCustom"

                        ' Fills the base DN, the search names and a matching array of search types
                        ' through ByRef arguments; both arrays are read with the same index below.
                        DirectoryUtilities.GetCustomQueryDetailsFromDB(strCustomReportId, _reportName, strBaseDN, varReportNames, strReportTypes, AppInstallFolderPath)
                        strLDAPFilterString = strBaseDN

                        If Not (varReportNames Is Nothing) Then

                            For i = 0 To varReportNames.Length - 1
                                ' Each type string is converted to Boolean: a true value limits
                                ' the search to one level below the base DN, anything false
                                ' searches the whole subtree.
                                If strReportTypes(i) Then
                                    strSearchDepth = SearchScope.OneLevel
                                Else
                                    strSearchDepth = SearchScope.Subtree
                                End If
                                ' The custom path does not clear tblADEnum first, so rows from
                                ' earlier runs for this class stay alongside the new ones.
                                Call DirectoryUtilities.EnumerateDirectoryStructure(varReportNames(i), _hostName, _domainName, Account, _password, _className, strBaseDN, strSearchDepth, DatabasePath, _quickReportId)
                            Next
                        End If
                    Case Else
                        strLDAPFilterString = GetLDAPFilterString(_quickReportId)
                        ' Deletes every cached row for this class regardless of host, so for quick
                        ' reports the count below reflects only this run.
                        Call DirectoryUtilities.DeleteTableRows("tblADEnum", DirectoryUtilities.CurrentPath(DatabasePath), "[ClassName]=" & DirectoryUtilities.Quotes(_className))
                        Call DirectoryUtilities.EnumerateDirectoryStructure("", _hostName, _domainName, Account, _password, _className, strLDAPFilterString, SearchScope.Subtree, DatabasePath, _quickReportId)
                End Select

                Dim strSQL As String
                Dim lngRecordCount As Long
                'Determine number of records 
                strSQL = "tblADEnum"
                ' The searches above are given _hostName, while this count filters on
                ' _targetHostName; rows are counted only if stored under the latter.
                lngRecordCount = DirectoryUtilities.GetRecordCount(strSQL, DatabasePath, "[HostName] = " & DirectoryUtilities.Quotes(_targetHostName) & " and [ClassName] = " & DirectoryUtilities.Quotes(_className))
                If lngRecordCount = 0 Then
                    Return False
                End If
                'If records exist then return True value
                Return True

            Catch Ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Maps a quick-report ID to an LDAP filter; IDs not listed, such as QUReport003, return an
        ''' empty string. The argument is ByRef but never changed.
        ''' </summary>
        Public Function GetLDAPFilterString(ByRef strReportID As String) As String

            Dim strLDAPFilterString As String
            Dim strGroupDN As String = ""
            Dim lngPrimaryGroupID As Integer = 0

            If strReportID = "QUReport001" Then 'User account-Disabled
                ' The OID is the standard LDAP bitwise-AND matching rule, so the clause matches
                ' when that bit of userAccountControl is set, whatever the other bits are.
                strLDAPFilterString = "(&(objectclass=user)(objectcategory=person)(userAccountControl:1.2.840.113556.1.4.803:=2))"
            ElseIf strReportID = "QUReport002" Then  'User account-Enabled
                strLDAPFilterString = "(&(objectclass=user)(objectcategory=person)(!(userAccountControl:1.2.840.113556.1.4.803:=2)))"
            ElseIf strReportID = "QUReport004" Then  'User-password never expires
                strLDAPFilterString = "(&(objectclass=user)(objectcategory=person)(userAccountControl:1.2.840.113556.1.4.803:=65536))"
            ElseIf strReportID = "QUReport005" Then  'User-password -Must change at next logon
                ' Requires pwdLastSet to be zero and excludes accounts carrying the 65536 bit that
                ' QUReport004 selects.
                strLDAPFilterString = "(&(objectclass=user)(objectcategory=person)(!(userAccountControl:1.2.840.113556.1.4.803:=65536))(pwdLastSet=0))"
            ElseIf strReportID = "QUReport006" Then  'Locked Out Users
                ' Selects any account whose lockoutTime is 1 or more; zero and absent values are
                ' excluded.
                strLDAPFilterString = "(&(objectCategory=Person)(objectClass=User)(lockoutTime>=1))"
            ElseIf strReportID = "QUReport007" Then  'User-Expires
                ' Both 9223372036854775807 (Int64.MaxValue) and 0 are excluded, leaving accounts
                ' with a real expiry no later than today's local midnight expressed as a Windows
                ' file time, counted in 100-nanosecond ticks since 1601 UTC.
                strLDAPFilterString = "(&(objectclass=user)(objectcategory=person)(!(accountExpires:=9223372036854775807))(!(accountExpires=0))(accountExpires<=" & _
                                        Today.ToFileTime & "))"
            ElseIf strReportID = "QUReport008" Then  'User-Never Expires
                strLDAPFilterString = "(&(objectclass=user)(objectcategory=person)(accountExpires:=9223372036854775807)(!(accountExpires=0)))"
            ElseIf strReportID = "QUReport009" Then  'User-Cannot change password
                strLDAPFilterString = "(&(objectclass=user)(objectcategory=person)(userAccountControl:1.2.840.113556.1.4.803:=128))"
            ElseIf strReportID = "QUReport010" Then  'User-Requires smart card for interactive login
                strLDAPFilterString = "(&(objectclass=user)(objectcategory=person)(userAccountControl:1.2.840.113556.1.4.803:=262144))"
            ElseIf strReportID = "QUReport011" Then  'User-Trusted for delegation
                strLDAPFilterString = "(&(objectclass=user)(objectcategory=person)(userAccountControl:1.2.840.113556.1.4.803:=524288))"
            ElseIf strReportID = "QUReport012" Then  'User-Sensitive and cannot be delegated
                strLDAPFilterString = "(&(objectclass=user)(objectcategory=person)(userAccountControl:1.2.840.113556.1.4.803:=1048576))"
            ElseIf strReportID = "QUReport013" Then  'User-Use DES encryption types for keys
                strLDAPFilterString = "(&(objectclass=user)(objectcategory=person)(userAccountControl:1.2.840.113556.1.4.803:=2097152))"
            ElseIf strReportID = "QUReport014" Then  'User-Does not require Kerberos pre-authentication
                strLDAPFilterString = "(&(objectclass=user)(objectcategory=person)(userAccountControl:1.2.840.113556.1.4.803:=4194304))"
            ElseIf strReportID = "QUReport015" Then 'Administrators (Admins in Builtin container)
                ' If the lookup yields no token or no DN, the filter variable is never assigned
                ' and Nothing is returned instead of an empty string; the next two reports behave
                ' the same way.
                GetGroupDnAndPrimaryGroupId("Administrators", strGroupDN, lngPrimaryGroupID)
                If (lngPrimaryGroupID <> 0) Then
                    If Not (String.IsNullOrEmpty(strGroupDN)) Then
                        ' Combines direct members found through memberOf with persons whose
                        ' primaryGroupID equals the group's token, because primary group
                        ' membership is not listed in memberOf.
                        strLDAPFilterString = "(|(&(objectclass=user)(memberof=" & strGroupDN & "))" & _
                                         "(&(objectcategory=person)(primarygroupid=" & lngPrimaryGroupID & ")))"
                    End If
                End If
            ElseIf strReportID = "QUReport016" Then 'Domain Administrators
                GetGroupDnAndPrimaryGroupId("Domain Admins", strGroupDN, lngPrimaryGroupID)
                If (lngPrimaryGroupID <> 0) Then
                    If Not (String.IsNullOrEmpty(strGroupDN)) Then
                        strLDAPFilterString = "(|(&(objectclass=user)(memberof=" & strGroupDN & "))" & _
                                         "(&(objectcategory=person)(primarygroupid=" & lngPrimaryGroupID & ")))"
                    End If
                End If
            ElseIf strReportID = "QUReport017" Then ' Enterprise Administrators
                GetGroupDnAndPrimaryGroupId("Enterprise Admins", strGroupDN, lngPrimaryGroupID)
                If (lngPrimaryGroupID <> 0) Then
                    If Not (String.IsNullOrEmpty(strGroupDN)) Then
                        strLDAPFilterString = "(|(&(objectclass=user)(memberof=" & strGroupDN & "))" & _
                                         "(&(objectcategory=person)(primarygroupid=" & lngPrimaryGroupID & ")))"
                    End If
                End If
            ElseIf strReportID = "QUReport018" Then ' Has manager
                ' "=*" is an LDAP presence test, so this matches any user with a manager value;
                ' the negated form in the next report matches users without one.
                strLDAPFilterString = "(&(objectclass=user)(objectcategory=person)(manager=*))"
            ElseIf strReportID = "QUReport019" Then 'Does not have manager
                strLDAPFilterString = "(&(objectclass=user)(objectcategory=person)(!(manager=*)))"
            ElseIf strReportID = "QUReport020" Then 'Has direct reports
                strLDAPFilterString = "(&(objectclass=user)(objectcategory=person)(directReports=*))"
            ElseIf strReportID = "QUReport021" Then 'Users dial-in allowed
                strLDAPFilterString = "(&(objectCategory=person)(objectClass=user)(msNPAllowDialin=TRUE))"
            ElseIf strReportID = "QUReport022" Then 'Users dial-in denied
                ' An absent msNPAllowDialin is treated the same as an explicit FALSE.
                strLDAPFilterString = "(&(objectCategory=person)(objectClass=user)(|(msNPAllowDialin=FALSE)(!(msNPAllowDialin=*))))"
            ElseIf strReportID = "QUReport023" Then 'Users logon script assigned
                strLDAPFilterString = "(&(objectCategory=person)(objectClass=user)(scriptPath=*))"
            ElseIf strReportID = "QUReport024" Then 'Users logon script NOT assigned
                strLDAPFilterString = "(&(objectCategory=person)(objectClass=user)(!(scriptPath=*)))"
            Else

                strLDAPFilterString = ""
            End If

            Return strLDAPFilterString
        End Function
        ''' <summary>
        ''' Looks up a group by name in the default naming context and returns its distinguishedName
        ''' and primaryGroupToken through ByRef arguments. If the naming context cannot be read or
        ''' nothing matches, the caller's values are left as they were.
        ''' </summary>
        Private Sub GetGroupDnAndPrimaryGroupId(ByVal strGroupname As String, ByRef strGroupdn As String, ByRef lngID As Integer)

            Dim strNamingContext As String = ""
            Dim objConnection As Object = Nothing
            Dim objRecordSet As Object = Nothing
            Dim objRecordCount As Object = Nothing

            If (DirectoryFunctions.GetDefaultNamingContext(_hostName, UserName, _password, strNamingContext, Nothing)) Then

                ' The group name is placed directly into the filter, and the search requests only
                ' the two attributes read below.
                Call DirectoryUtilities.EnumerateDirectoryPersistAdoRecordset(strNamingContext, UserName, _password, "(&(objectCategory=group)(name=" & strGroupname & "))" _
                                                                        , DirectoryConstants.SearchScope2.ADS_SCOPE_SUBTREE, "distinguishedName,primaryGroupToken", objConnection, objRecordSet, objRecordCount)
                If Not (IsNothing(objRecordCount) = True) AndAlso Not (IsNothing(objRecordCount) = True) Then
                    ' The two elements of the returned count object go to the log together with
                    ' the class name and a label identifying this lookup.
                    Call DirectoryUtilities.WriteToLog(objRecordCount(0), objRecordCount(1), "User", "GetGroupDNandPrimaryTokenGroupID: EnumerateDirectory")
                    objRecordCount = Nothing
                End If

                If (objRecordSet IsNot Nothing) Then
                    If objRecordSet.state Then
                        ' When several groups match, each row overwrites the outputs, so the last
                        ' one wins; a stop request ends the loop early, keeping whatever was read
                        ' last.
                        Do While Not _stopRequested And Not objRecordSet.EOF
                            ' Pumps the message queue only when input is pending, keeping the
                            ' window responsive during long result sets.
                            If DirectoryConstants.GetInputState Then Application.DoEvents()
                            strGroupdn = objRecordSet("distinguishedName").Value
                            ' A null token becomes 0, which the callers treat as not found.
                            lngID = IIf(IsDBNull(objRecordSet("primaryGroupToken").Value), 0, objRecordSet("primaryGroupToken").Value)
                            objRecordSet.MoveNext()
                        Loop

                        ' The recordset and connection are closed only when the recordset reported
                        ' an open state.
                        If (Not (objRecordSet Is Nothing)) Then
                            DirectoryUtilities.CloseRecordset(objRecordSet, True)
                        End If
                        If (Not (objConnection Is Nothing)) Then
                            DirectoryUtilities.CloseConnection(objConnection)
                        End If
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Maps a report name to its category label; for example "UserReport3" gives
        ''' "Users-Account", and an unlisted name such as "UserReport15" falls through to
        ''' "Users-UserReport15".
        ''' </summary>
        Private Function GetReportCategory(ByRef strReportName As String) As String
            Dim strUserReport As String
            Select Case strReportName
                Case "UserReport1"
                    strUserReport = "Users-General"
                Case "UserReport2"
                    strUserReport = "Users-Address"
                Case "UserReport3"
                    strUserReport = "Users-Account"
                Case "UserReport4"
                    strUserReport = "Users-Profile"
                Case "UserReport5"
                    strUserReport = "Users-Telephones"
                Case "UserReport6"
                    strUserReport = "Users-Organization"
                Case "UserReport7"
                    strUserReport = "Users-Member Of"
                Case "UserReport8"
                    strUserReport = "Users-Object"
                Case "UserReport9"
                    strUserReport = "Users-Security"
                Case "UserReport10"
                    strUserReport = "Users-Auditing"
                Case "UserReport11"
                    strUserReport = "Users-Additional Account Info"
                Case "UserReport12"
                    strUserReport = "Users-Deleted Objects"
                Case "UserInsightReport"
                    strUserReport = "Users-Insight"
                Case "UserReport13"
                    strUserReport = "Users-Dial-in"
                Case "UserReport14"
                    strUserReport = "Users-Effective PSO"
                ' These grouped names produce labels starting with "User-" rather than "Users-".
                Case "BRSecurityReport1", "BRSecurityReport2", "BRSecurityReport3", "BRSecurityReport4"
                    strUserReport = "User-Security Reports"
                Case "BRAuditingReport1", "BRAuditingReport2", "BRAuditingReport3", "BRAuditingReport4"
                    strUserReport = "User-Auditing Reports"
                Case Else
                    strUserReport = "Users-" & strReportName
            End Select
            Return strUserReport
        End Function

#End Region
    End Class
End Namespace
