' Fills a database recordset with group members and looks up a directory account's group
' memberships, using credentials and host state shared across the Group class. SaveGroupMembers
' drains a member enumeration into one recordset row per item. It keeps the UI responsive and
' stops early once RequestStop, raised by the processing dialog's cancel event, sets
' _cancelRequested. The constructor stores the host name and credentials that GetGroupMemberShip
' passes to every directory call. GetGroupMemberShip resolves each memberOf DN to the requested
' representation, then adds the primary group, which it finds by SID under a default naming
' context cached in _defaultNamingContext. GetAccountRid extracts the trailing number of a SID
' string.
Option Explicit On

Imports System.DirectoryServices
Imports System.Windows.Forms
Imports EVRENOManager60.Support.Common
Namespace MelteRio
Partial Public Class Group

#Region "Private Methods"

    ''' <summary>
    ''' Saves group members in the database
    ''' </summary>
    ''' <param name="objMember"></param>
    ''' <param name="rsMember"></param>
    ''' <remarks></remarks>
    Private Sub SaveGroupMembers(ByRef objMember As ActiveDirectory.MemberInfoStore, ByRef rsMember As Object)
        ' With Resume Next at the handler, a failing statement is logged and execution continues
        ' at the following line. One bad field therefore does not end the whole enumeration.
        On Error GoTo ErrorHandler

        If objMember Is Nothing Or rsMember Is Nothing Then Exit Sub
        ' The recordset is late-bound, so state and the column names below are resolved at run
        ' time. Only an open recordset (state 1) is written.
        If rsMember.state <> 1 Then Exit Sub 'adStateOpen

        ' OpenMemberInfoEnum sets this count and GetNextMemberInfoItem updates it. A value of -1
        ' marks the end of the items.
        Dim dblCount As Double

        'enumerate the members
        If objMember.OpenMemberInfoEnum(dblCount) Then
            While (_cancelRequested = False And Not dblCount = -1)
                'let things happen once in a while so we don't lock up
                If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then
                    ' Runs only when input is pending. It is also how the dialog's cancel event
                    ' can reach RequestStop while this loop is running.
                    Application.DoEvents()
                End If
                Dim objMemberInfo As ActiveDirectory.GroupMemberInfo = objMember.GetNextMemberInfoItem(dblCount)
                ' A -1 returned with this fetch means no item came back, so nothing is added for
                ' it.
                If (dblCount <> -1) Then
                    ' Clears any earlier error so that the check after Update reflects only errors
                    ' raised from here on.
                    Err.Clear()
                    rsMember.AddNew()
                    rsMember("DomainName") = _domainName
                    rsMember("HostName") = _hostName
                    rsMember("TargetHostName") = _targetHost
                    rsMember("Object Name") = objMemberInfo.GroupName
                    rsMember("Object GUID") = objMemberInfo.GroupGuid
                    rsMember("Object SID") = objMemberInfo.GroupSid
                    rsMember("Fully qualified domain name of object") = objMemberInfo.GroupFqdn
                    'Member info
                    rsMember("Members") = objMemberInfo.AccountDisplayName
                    rsMember("Member GUID") = objMemberInfo.AccountGuid
                    rsMember("Member SID") = objMemberInfo.AccountSid
                    rsMember("Member FQDN") = objMemberInfo.AccountFqdn
                    rsMember("Member Type") = objMemberInfo.AccountType

                    rsMember("Member logon name") = objMemberInfo.AccountLogonName
                    rsMember("Member logon name (pre-Windows 2000)") = objMemberInfo.AccountPre2000LogonName
                    rsMember("Member Initials") = objMemberInfo.AccountInitials
                    rsMember("Sub-group members") = objMemberInfo.SubGroupMember
                    ' Handles Update failures inline so the pending row can be cancelled rather
                    ' than left half-added.
                    On Error Resume Next
                    rsMember.Update()
                    If Err.Number <> 0 Then
                        ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Group", GetReportName(_reportName))
                        rsMember.CancelUpdate()
                    End If
                    ' Restores the handler for the next row's assignments.
                    On Error GoTo ErrorHandler
                End If

            End While
        End If

        ' Keeps the normal path from falling into the error handler.
        Exit Sub
ErrorHandler:
        ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Group", "SaveGroupMembers") 'Record error
        ' Continues after the failing statement. Inside the loop, the row is still attempted with
        ' that column left unset.
        Resume Next

    End Sub

    ''' <summary>
    ''' get the rid of a sid
    ''' </summary>
    ''' <param name="strSID"></param>
    ''' <param name="strRid"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetAccountRid(ByVal strSID As String, ByRef strRid As Integer) As Boolean
        On Error GoTo ERROR_HANDLER

        Dim strBeginTrim As Integer

        ' Set first, so every False return, including a conversion error, leaves strRid at 0.
        strRid = 0 ' Default

        ' Check for obvious non-validity
        If String.IsNullOrEmpty(Trim(strSID)) Then
            ' Leaves the function with the default return value, False.
            Exit Function
        End If

        ' Get the last bit of the SID after the last '-'
        strBeginTrim = InStrRev(strSID, "-")
        ' Example: "S-1-5-32-544" has its last '-' at position 9, so Mid from position 10 gives
        ' "544" and strRid becomes 544. With no '-', InStrRev gives 0 and the whole string is
        ' converted. Non-numeric text or a number beyond Integer range raises an error and goes to
        ' the handler.
        strRid = CInt(Mid$(strSID, strBeginTrim + 1))
        GetAccountRid = True

EXIT_FUNCTION:
        Exit Function

ERROR_HANDLER:
        ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Group", "GetAccountRid") 'Record any error
        GetAccountRid = False
        ' Resuming at the label clears the error and returns False.
        Resume EXIT_FUNCTION

    End Function

#End Region

#Region "events"

    Private Sub RequestStop() Handles objProcessingDlg.onReportCollectionCanceled
        ' Read by the SaveGroupMembers loop, which stops before fetching the next item.
        _cancelRequested = True
    End Sub
#End Region

#Region "public methods"

    ''' <summary>
    ''' Leaves _userName, _hostName and _password unset, so directory calls made afterwards run
    ''' without these credentials.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(DCName As String, UserName As String, PassWord As String)

        _userName = UserName
        ' The DC name becomes _hostName. It is the server for the DN lookups and the
        ' naming-context query, and SaveGroupMembers writes it to the HostName column.
        _hostName = DCName
        _password = PassWord

    End Sub

    ''' <summary>
    ''' get the groupmembership of the specified account
    ''' </summary>
    ''' <param name="strAdsPath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetGroupMemberShip(strAdsPath As String, ObjectRepresentationType As DirectoryObjectRepresentation) As List(Of String)
        Dim ldapMemberof As String = "memberOf"
        Dim ldapPrimaryGroupID As String = "primaryGroupID"
        Dim objDirectoryEntry As DirectoryEntry = Nothing
        Dim objDirectoryEntry1 As DirectoryEntry = Nothing
        Dim direResults As Object
        Dim objectRepresentation As String
        Dim objDirectorySearchResult As SearchResult
        Dim strPrimaryGroupName As String
        Dim colMemberOf As List(Of String)
        Dim strMemberOfDN As String
        Dim primaryGroupSID As String

        Try

            ' If the entry cannot be opened, no value is assigned and the function returns
            ' Nothing.
            If ActiveDirectory.AdHelper.OpenDirectoryEntryObject(strAdsPath, _userName, _password, System.DirectoryServices.AuthenticationTypes.Secure,
                                        objDirectoryEntry) Then 'Open the container i.e. domain

                direResults = Nothing
                If DirectoryServiceUtilities.GetPropertyResultsForDirectoryEntry(objDirectoryEntry,
                                                           New String() {ldapMemberof, ldapPrimaryGroupID}, direResults, True) Then

                    ' Gives the attribute name requested for each group DN, so the list holds that
                    ' representation rather than DNs.
                    objectRepresentation = ParseDirectoryObjectEnum(ObjectRepresentationType)
                    colMemberOf = New List(Of String)

                    Dim colMemberOfAttributeValues As Object
                    ' A multi-valued memberOf comes back as Object() and a single value as String.
                    ' Any other type adds nothing from memberOf.
                    colMemberOfAttributeValues = direResults(ldapMemberof)
                    If colMemberOfAttributeValues IsNot Nothing Then

                        If colMemberOfAttributeValues.GetType() Is GetType(Object()) Then
                            Dim strMemberOf As String

                            For ctr As Integer = 0 To colMemberOfAttributeValues.Length - 1
                                strMemberOf = String.Empty
                                ' TryCast skips non-string entries instead of throwing.
                                strMemberOfDN = TryCast(colMemberOfAttributeValues(ctr), String)
                                If strMemberOfDN IsNot Nothing Then
                                    ' A DN whose lookup fails is skipped, so the list can be
                                    ' shorter than memberOf.
                                    If (DirectoryServiceUtilities.GetOtherPropertiesForDN(_hostName, _userName, _password, strMemberOfDN,
                                                                New String() _
                                                                     {objectRepresentation}, False, strMemberOf, False)) Then
                                        colMemberOf.Add(strMemberOf)
                                    End If
                                End If

                            Next
                        ElseIf colMemberOfAttributeValues.GetType() Is GetType(String) Then
                            Dim strMemberOf As String
                            strMemberOf = String.Empty

                            strMemberOfDN = TryCast(colMemberOfAttributeValues, String)
                            If strMemberOfDN IsNot Nothing Then
                                If DirectoryServiceUtilities.GetOtherPropertiesForDN(_hostName, _userName, _password, strMemberOfDN,
                                                            New String() _
                                                                {objectRepresentation}, False, strMemberOf, False) Then
                                    colMemberOf.Add(strMemberOf)
                                End If
                            End If
                        End If
                    End If


                    ' For primary group name

                    strPrimaryGroupName = CStr(direResults(ldapPrimaryGroupID))

                    ' The primary group is resolved separately because memberOf does not list it.
                    If Not String.IsNullOrEmpty(strPrimaryGroupName) Then

                        ' Looked up once and cached in the class field for later calls. The lookup
                        ' is skipped if it was already filled.
                        If String.IsNullOrEmpty(_defaultNamingContext) Then
                            ActiveDirectory.DirectoryFunctions.GetDefaultNamingContext(_hostName, _userName, _password, _defaultNamingContext,
                                                                              Nothing)
                        End If
                        If Not String.IsNullOrEmpty(_defaultNamingContext) Then
                            If ActiveDirectory.AdHelper.OpenDirectoryEntryObject(_defaultNamingContext, _userName, _password,
                                                        System.DirectoryServices.AuthenticationTypes.Secure,
                                                        objDirectoryEntry1) Then
                                ' Turns the primary group ID into a SID used in the search filter.
                                ' If this fails, the primary group is left out.
                                If GetSIDWithPrimaryGroupID(strPrimaryGroupName, objDirectoryEntry1, primaryGroupSID) Then
                                    Dim primaryGroupFilter As String = String.Format("(&(objectClass=group)(objectSID={0}))",
                                                                                     primaryGroupSID)
                                    objDirectorySearchResult = CType(ActiveDirectory.AdHelper.SearchTheDirectory(objDirectoryEntry1,
                                                                                        primaryGroupFilter, 1000,
                                                                                        TimeSpan.FromSeconds(2),
                                                                                        New [String]() {"name"},
                                                                                        Nothing,
                                                                                        SearchScope.Subtree, True), SearchResult)
                                    If objDirectorySearchResult IsNot Nothing Then
                                        ' Takes the first value of name from the single search
                                        ' result.
                                        Dim primaryGroupName As String = CStr(objDirectorySearchResult.Properties("name")(0))
                                        colMemberOf.Add(primaryGroupName)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' An empty list is returned as Nothing. colMemberOf is also Nothing when the
                ' property fetch fails, so callers must check for Nothing rather than Count = 0.
                If colMemberOf IsNot Nothing AndAlso colMemberOf.Count > 0 Then
                    Return colMemberOf
                Else
                    Exit Function
                End If

            End If

        Catch ex As Exception
            ' Any exception is logged and the function returns Nothing.
            ActiveDirectory.AdHelper.WriteToLog(Err.Number, ex.Message, "Group", "GetMemberof") 'Record any error
        Finally
            ' Runs on every path, so both directory entries are disposed even after an early exit
            ' or an exception.
            If objDirectoryEntry IsNot Nothing Then
                objDirectoryEntry.Dispose()
            End If
            If objDirectoryEntry1 IsNot Nothing Then
                objDirectoryEntry1.Dispose()
            End If
        End Try
    End Function

#End Region

End Class

End Namespace
