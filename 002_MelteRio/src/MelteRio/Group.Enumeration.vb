' Fills the tblADEnum table (and, for one report, tblADGroupEnum) with directory objects for the
' current host and class, and writes group membership detail rows into an open recordset.
' EnumerateDirectoryObjects, EnumerateObjectsByFilter and EnumerateGroupsToDatabase are
' alternative ways to fill tblADEnum. Each one reports failure when no rows exist afterwards for
' _targetHost and _className. They share the connection fields, the credentials and the
' objProcessingDlg progress dialog, whose description text is set while enumeration runs.
' EnumerateGroupsWithoutEmptyMembers writes only those groups that IsGroupFormingNestedOrLooping
' accepts. The _groupDistinguishedNames list is recreated before that scan and emptied after each
' group.
#Region " Option Statements "

Option Explicit On

#End Region

#Region " Imports "

Imports System.DirectoryServices
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility
Imports System.ComponentModel
Imports System.Net.Mail
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Management
Imports ActiveDirectory

#End Region

#Region " Group Class "

Namespace MelteRio

Partial Public Class Group


#Region " Private Class Members "



#End Region

#Region " Private Methods (8) "

    ''' <summary>
    ''' Fills the three ByRef outputs from a late-bound directory element: cn for the name and the
    ''' converted objectGUID bytes for GroupSID. For GroupDN, canonicalName is used when present,
    ''' otherwise distinguishedName.
    ''' </summary>
    Private Sub ReadDirectoryAttributes(ByRef GroupName As String, ByRef GroupSID As String, ByRef GroupDN As String, ByVal ObjGroupElement As Object)
        GroupName = CType(ObjGroupElement("cn"), String)
        GroupSID = GetGUIDForByteArray(CType(ObjGroupElement("objectGUID"), Byte()), False)
        If ObjGroupElement("canonicalName") IsNot Nothing Then
            GroupDN = CType((ObjGroupElement("canonicalName")), String)
        Else
            GroupDN = CType((ObjGroupElement("distinguishedName")), String)
        End If
    End Sub


    ''' <summary>
    ''' Looks up the cn of the account with the given SID, using the stored host and credentials.
    ''' When the lookup reports failure, the SID string itself is returned, so callers always get
    ''' something printable.
    ''' </summary>
    Private Function ConvertSidToName(ByVal AccountSID As String) As String
        Dim AccountName As String = String.Empty
        If DirectoryServiceUtilities.ConvertSIDToDesiredProperty(AccountSID, Me._hostName, Me._userName, Me._password, New String() {"cn"}, AccountName) Then
            Return AccountName
        Else
            Return AccountSID
        End If

    End Function


    ''' <summary>
    ''' Writes one recordset row per combination of object, membership group, hierarchy entry and
    ''' sub-group member for a single member. For example, an object with two group links holding 3
    ''' and 1 hierarchy entries, and a member with 2 sub-group members, gives (3+1)×2 = 8 rows. The
    ''' objects in the dictionary are read late-bound through IsDirect, GroupInfoLinks, GUID, SID
    ''' and FQDN.
    ''' </summary>
    Private Sub FillSecurityGroupsDetailsToDataBase(ByVal RecordSet As Object, ByVal ObjectsDetailsDictionary As Dictionary(Of String, Object), ByVal MembersDictionary As GroupMemberInfo)

        Try
            Dim ObjectNameCounter As Integer
            For Each objInfo As KeyValuePair(Of String, Object) In ObjectsDetailsDictionary

                ' Resets the counter for each object, so every object walks all sub-group members
                ' from the first one.
                ObjectNameCounter = 0
                Dim objPos As Object = objInfo.Value
                Dim objIsDirect As String = objPos.IsDirect
                Dim groupInfoLinks As Dictionary(Of String, List(Of String)) = objPos.GroupInfoLinks

                ' With no links, a single empty key holding one empty hierarchy entry is
                ' substituted, so the object still produces one row per pass with blank group
                ' columns.
                If groupInfoLinks Is Nothing Then
                    groupInfoLinks = New Dictionary(Of String, List(Of String))
                    groupInfoLinks.Add("", New List(Of String)(New String() {""}))
                End If

                Dim objGUID As String = objPos.GUID
                Dim objSID As String = objPos.SID
                Dim objFullyQualifiedName As String = objPos.FQDN

                ' Each pass writes every group link row for one sub-group member. There are max(1,
                ' SubGroupMembers.Count) passes, because an empty list leaves the counter and the
                ' count both at 0.
                Do
                    For Each GroupLinks As KeyValuePair(Of String, List(Of String)) In groupInfoLinks
                        Dim index As Integer = 0
                        Do
                            RecordSet.AddNew()
                            RecordSet("DomainName") = _domainName
                            RecordSet("HostName") = _hostName
                            RecordSet("TargetHostName") = _targetHost
                            RecordSet("Object Name") = objInfo.Key
                            RecordSet("Members") = MembersDictionary.AccountName
                            RecordSet("Is Direct Member") = objIsDirect
                            RecordSet("Membership Group") = GroupLinks.Key
                            RecordSet("Membership Group Hierarchy") = GroupLinks.Value.Item(index)
                            RecordSet("Object GUID") = objGUID
                            RecordSet("Object SID") = objSID
                            RecordSet("Fully qualified domain name of object") = objFullyQualifiedName
                            RecordSet("Member GUID") = MembersDictionary.AccountGuid
                            RecordSet("Member SID") = MembersDictionary.AccountSid
                            RecordSet("Member FQDN") = MembersDictionary.AccountFqdn
                            RecordSet("Member Type") = MembersDictionary.AccountType
                            RecordSet("Member logon name") = MembersDictionary.AccountLogonName
                            RecordSet("Member name (pre-Windows 2000)") = MembersDictionary.AccountPre2000LogonName
                            RecordSet("Member Initials") = MembersDictionary.AccountInitials

                            ' The index advances once per written row, so the inner loop stops
                            ' after exactly Count rows for this link.
                            If GroupLinks.Value.Count > 0 Then index += 1

                            ' All rows of one pass carry the same sub-group member, chosen by the
                            ' pass counter rather than by the row index.
                            If MembersDictionary.SubGroupMembers.Count > 0 Then
                                RecordSet("Sub-group members") = MembersDictionary.SubGroupMembers.Item(ObjectNameCounter)
                            Else
                                RecordSet("Sub-group members") = String.Empty
                            End If

                        Loop Until GroupLinks.Value.Count = index

                    Next


                    If MembersDictionary.SubGroupMembers.Count > 0 Then ObjectNameCounter += 1

                    ' Update follows only the last AddNew of a pass, after every group link has
                    ' been written.
                    RecordSet.Update()

                    If ObjectNameCounter = MembersDictionary.SubGroupMembers.Count Then Exit Do

                Loop

                objPos = Nothing

            Next

        Catch ex As Exception
            ' An exception stops the remaining objects of this member from being written. The
            ' member name is shown, the error is logged and the unsaved row is discarded, so the
            ' next member's AddNew does not save it half filled.
            MsgBox(MembersDictionary.AccountName)
            WriteToLog(Err.Number, ex.Message, "Group", "FillSecurityGroupsDetailsToDataBase")
            RecordSet.CancelUpdate()
        End Try

    End Sub


    ''' <summary>
    ''' Makes sure the enumeration tables hold rows for the target host and class, enumerating
    ''' through the ADInfo COM component only when none exist yet. Rows that are already present are
    ''' reused as they are.
    ''' </summary>
    Private Function EnumerateDirectoryObjects() As Boolean
        ' Any runtime error jumps to L0, which makes the function return False.
        On Error GoTo L0
        Dim result As Boolean = True
        Dim DirectoryEntryOnly As Integer
        ' The hidden text box handle is passed on to the COM enumerators as their last argument.
        DirectoryEntryOnly = objProcessingDlg.GetHiddenTextBoxHWND()
        Dim RecCount As Integer
        RecCount = GetRecordCount("tblADEnum", Me._adEnumerationDbName, "[HostName] = " & Quotes(Me._targetHost) & " and [ClassName] = " & Quotes(Me._className))

        If RecCount = 0 Then

            objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")

            Dim adi As Object = CreateObject("EVRENO60Support.ADInfo")
            adi.ErrorLogFileName = Me._errorLogFile
            adi.EnumObjects(Me._targetHost, Me._userName2, Me._password, Me._adEnumerationDbName, Me._reportName, Me._className, "LDAP://" & Me._targetHost & "/RootDSE", DirectoryEntryOnly)
            adi = Nothing
        End If

        ' A fresh enumeration is recounted; if it still produced nothing, the caller gets False.
        If RecCount = 0 Then
            RecCount = GetRecordCount("tblADEnum", Me._adEnumerationDbName, "[HostName] = " & Quotes(Me._targetHost) & " and [ClassName] = " & Quotes(Me._className))

            If RecCount = 0 Then
                Return False
            End If
        End If

        ' Only GroupReport3 also needs group objects. These are kept in tblADGroupEnum in the
        ' separate EVRENOEnum.ark database, with the same reuse-if-present rule.
        If Me._reportName = "GroupReport3" Then

            Me._adObjectEnumerationDbName = CurrentPath("EVRENOEnum.ark")

            RecCount = GetRecordCount("tblADGroupEnum", Me._adObjectEnumerationDbName, "[HostName] = " & Quotes(Me._targetHost) & " and [ClassName] = " & Quotes("Group"))

            If RecCount = 0 Then

                objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")

                Dim adi As Object = CreateObject("EVRENO60Support.ADInfo")
                adi.ErrorLogFileName = Me._errorLogFile
                adi.EnumGroupObjects(Me._targetHost, Me._userName2, Me._password, Me._adObjectEnumerationDbName, Me._reportName, "group", "LDAP://" & Me._targetHost & "/RootDSE", DirectoryEntryOnly)
                adi = Nothing
            End If

            If RecCount = 0 Then
                RecCount = GetRecordCount("tblADGroupEnum", Me._adObjectEnumerationDbName, "[HostName] = " & Quotes(Me._targetHost) & " and [ClassName] = " & Quotes("Group"))

                If RecCount = 0 Then
                    Return False
                End If
            End If
        End If


        objProcessingDlg.SetReportItemDescription(String.Empty)

        ' The result is still True here, since every failure path has already returned.
        Return result
L0:
        Return False
    End Function


    ''' <summary>
    ''' Fills tblADEnum either from a stored custom query ("QCustom") or from an LDAP filter chosen
    ''' by _enumerationType. Returns False when no rows exist afterwards for the target host and
    ''' class, or when anything throws.
    ''' </summary>
    Private Function EnumerateObjectsByFilter() As Boolean
        Dim BooleanValues() As String
        Dim ListFileter() As String
        Dim ClassName As String
        Dim Filter As String
        Dim OutputData As String
        Dim RecCount As Long
        Try
            Filter = ""
            OutputData = String.Empty
            Dim ClassType As String = String.Empty
            objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")

            Dim splitParts() As String
            ' A value such as "QCustom-Users" is split into the type "QCustom" and the class name
            ' "Users"; parts after a second dash are ignored.
            If Me._enumerationType.Contains("-") Then
                splitParts = Me._enumerationType.Split("-"c)
                ' The field itself is overwritten with the part before the dash, so a later call
                ' sees the type without its suffix.
                Me._enumerationType = splitParts(0)
                ClassName = splitParts(1)
            End If

            Select Case Me._enumerationType

                Case "QCustom"
                    GetCustomQueryDetailsFromDB(ClassName, Me._reportName, OutputData, ListFileter, BooleanValues, Me._appInstallFolderPath)
                    Filter = OutputData
                    If ListFileter IsNot Nothing Then
                        For i As Integer = 0 To ListFileter.Length - 1
                            ' Each string flag is converted to Boolean: True selects a one-level
                            ' search and False a subtree search. The scope is carried through
                            ' ClassType as a string and converted back for the call.
                            If BooleanValues(i) Then
                                ClassType = CType(SearchScope.OneLevel, String)
                            Else
                                ClassType = CType(SearchScope.Subtree, String)
                            End If
                            ' Every ListFileter entry is passed as the first argument, with the
                            ' filter text from the stored query. Existing tblADEnum rows are not
                            ' deleted on this path.
                            EnumerateDirectoryStructure(ListFileter(i), Me._hostName, Me._domainName, Me._userName, Me._password, Me._className, OutputData, CType(ClassType, System.DirectoryServices.SearchScope), Me._adEnumerationDbName, Me._enumerationType)
                        Next
                    End If


                Case Else
                    Filter = GetLDAPFilterString(Me._enumerationType)
                    ' Rows for this class name are removed for every host before the new
                    ' enumeration, so the count below reflects only fresh results.
                    DeleteTableRows("tblADEnum", CurrentPath(Me._adEnumerationDbName), "[ClassName]=" & Quotes(Me._className))
                    EnumerateDirectoryStructure("", Me._hostName, Me._domainName, Me._userName, Me._password, Me._className, Filter, System.DirectoryServices.SearchScope.Subtree, Me._adEnumerationDbName, Me._enumerationType)

            End Select


            RecCount = GetRecordCount("tblADEnum", Me._adEnumerationDbName, "[HostName] = " & Quotes(Me._targetHost) & " and [ClassName] = " & Quotes(Me._className))

            If RecCount = 0 Then
                Return False
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Rebuilds the tblADEnum rows for the current class from the group scan. Returns True only if
    ''' at least one row exists for the target host afterwards.
    ''' </summary>
    Private Function EnumerateGroupsToDatabase() As Boolean
        Dim RecCount As Long
        Try
            objProcessingDlg.SetReportItemDescription("Enumerating directory structure. Please wait...")

            DeleteTableRows("tblADEnum", CurrentPath(Me._adEnumerationDbName), "[ClassName]=" & Quotes(Me._className))
            EnumerateGroupsWithoutEmptyMembers(Me._hostName, Me._userName, Me._password)

            RecCount = GetRecordCount("tblADEnum", Me._adEnumerationDbName, "[HostName] = " & Quotes(Me._targetHost) & " and [ClassName] = " & Quotes(Me._className))

            If RecCount = 0 Then
                Return False
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Scans the domain for groups with at least one member. It writes a tblADEnum row for each
    ''' group that IsGroupFormingNestedOrLooping accepts. Errors are logged and not rethrown.
    ''' </summary>
    Private Sub EnumerateGroupsWithoutEmptyMembers(ByVal domainController As String, ByVal userName As String, ByVal password As String)
        Try

            Dim groupEntry As DirectoryEntry = Nothing
            Dim groupSearcher As DirectorySearcher = Nothing
            Dim distinguishedName As String = String.Empty
            Dim root As String = "LDAP://" & domainController & "/rootDSE"

            Dim groupResults As SearchResultCollection = Nothing

            ' The rootDSE binding supplies defaultNamingContext, so the search below starts at the
            ' domain root. If that binding fails or the value is empty, root stays the rootDSE
            ' path.
            If OpenDirectoryEntryObject(root, userName, password, AuthenticationTypes.Secure, groupEntry) Then
                distinguishedName = groupEntry.Properties("defaultNamingContext")(0).ToString()

                If Not String.IsNullOrEmpty(distinguishedName) Then
                    root = "LDAP://" & domainController & "/" & distinguishedName
                    groupEntry.Close()
                    groupEntry.Dispose()
                End If
            End If

            If OpenDirectoryEntryObject(root, userName, password, AuthenticationTypes.Secure, groupEntry) Then

                Try
                ' (member=*) matches only groups whose member attribute has a value, which
                ' excludes empty groups.
                groupSearcher = New DirectorySearcher(groupEntry, "(&(objectcategory=group)(member=*))")

                groupSearcher.PropertiesToLoad.AddRange(New String() {"name", "distinguishedname"})

                groupResults = groupSearcher.FindAll()

                _groupDistinguishedNames = New List(Of String)

                For Each _groupResult As SearchResult In groupResults

                    ' The LDAP root path is passed in the check's domainController position, and
                    ' the controller name in its domainName position.
                    If IsGroupFormingNestedOrLooping(root, domainController, userName, password, _groupResult.Properties.Item("distinguishedname")(0).ToString) Then

                        Dim cnValueH As Object = Nothing
                        Dim RSH As Object = Nothing

                        If OpenConnection(cnValueH, Me._adEnumerationDbName) Then
                            Try
                            Dim QueryH As String
                            ' The condition 1=2 returns no rows, which opens the table's columns
                            ' for AddNew without reading existing records.
                            QueryH = "SELECT * FROM tblADEnum WHERE 1=2"

                            If OpenRecordSet(RSH, QueryH, cnValueH, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                                Try
                                Err.Clear()
                                Dim ObjectNamec As String = String.Empty

                                ' The name falls back from cn to name, including when cn exists
                                ' but is empty.
                                If _groupResult.Properties.Contains("cn") Then
                                    ObjectNamec = Convert.ToString(_groupResult.Properties("cn")(0))
                                Else
                                    ObjectNamec = Convert.ToString(_groupResult.Properties("name")(0))
                                End If
                                If String.IsNullOrEmpty(ObjectNamec) Then
                                    ObjectNamec = Convert.ToString(_groupResult.Properties("name")(0))
                                End If
                                Dim strDN As String = String.Empty
                                If (_groupResult.Properties.Contains("distinguishedName")) Then

                                    strDN = Convert.ToString(_groupResult.Properties("distinguishedName")(0))
                                End If

                                Dim strADsPath As String = String.Empty
                                If (_groupResult.Properties.Contains("ADsPath")) Then

                                    strADsPath = Convert.ToString(_groupResult.Properties("ADsPath")(0))
                                End If

                                Err.Clear()
                                RSH.AddNew()
                                RSH("HostName") = domainController
                                RSH("DistinguishedName") = strDN
                                RSH("Name") = ObjectNamec
                                RSH("ADsPath") = strADsPath
                                RSH("ClassName") = Me._className
                                RSH("Enumerator ID") = 1
                                RSH.Update()
                                If Err.Number <> 0 Then
                                    WriteToLog(Err.Number, Err.Description, "Group", "EnumerateGroupsWithoutEmptyMembers")
                                    RSH.CancelUpdate()
                                End If

                                Catch ex As Exception
                                    WriteToLog(Err.Number, ex.Message, "Group", "EnumerateGroupsWithoutEmptyMembers")
                                    RSH.CancelUpdate()
                                Finally
                                CloseRecordset(RSH, True)
                                End Try
                            End If

                            Finally
                            CloseConnection(cnValueH)
                            End Try
                        End If
                    End If


                    ' The list is emptied after each group, so state from one group's check does
                    ' not reach the next.
                    _groupDistinguishedNames.Clear()
                Next

                Finally
                ' This Finally block disposes the results, searcher and entry even when a row
                ' write fails inside the loop.
                If groupResults IsNot Nothing Then groupResults.Dispose()
                If groupSearcher IsNot Nothing Then groupSearcher.Dispose()
                groupEntry.Dispose()
                End Try

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Group", "EnumerateGroupsWithoutEmptyMembers")
        End Try

    End Sub


    ''' <summary>
    ''' Returns True when some group whose memberof holds the given distinguished name passes
    ''' IsMemberRecursive against that name. It returns False when there is no such group, when
    ''' binding fails, or on an exception, which is logged.
    ''' </summary>
    Private Function IsGroupFormingNestedOrLooping(ByVal domainController As String, ByVal domainName As String, ByVal userName As String, ByVal password As String, ByVal canonicalName As String) As Boolean

        Try

            Dim groupEntry As DirectoryEntry
            Dim groupSearcherc As DirectorySearcher = Nothing
            Dim groupResultsRes As SearchResultCollection = Nothing

            If OpenDirectoryEntryObject(domainController, userName, password, AuthenticationTypes.Secure, groupEntry) Then
                Try

                ' The backslash is escaped first so that the later escapes are not doubled. For
                ' example, "CN=A (x),DC=d" becomes "CN=A \28x\29,DC=d".
                Dim filterValue As String = If(canonicalName, String.Empty).Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(ChrW(0), "\00")

                groupSearcherc = New DirectorySearcher(groupEntry, "(&(objectcategory=group)(memberof=" + filterValue + "))")


                groupSearcherc.PropertiesToLoad.AddRange(New String() {"name", "distinguishedname"})

                groupResultsRes = groupSearcherc.FindAll()

                For Each _groupResult As SearchResult In groupResultsRes
                    ' The check stops at the first matching child group; the Finally block still
                    ' disposes the search objects after this Return.
                    If IsMemberRecursive(domainController, domainName, userName, password, _groupResult.Properties("distinguishedname")(0).ToString(), canonicalName) Then
                        Return True
                    End If
                Next
                Finally
                If groupResultsRes IsNot Nothing Then groupResultsRes.Dispose()
                If groupSearcherc IsNot Nothing Then groupSearcherc.Dispose()
                groupEntry.Dispose()
                End Try
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Group", "ISGroupFormingNestedOrLooping")
        End Try

    End Function

#End Region

End Class

End Namespace

#End Region
