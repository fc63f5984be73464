' Supports group reports against Active Directory by mapping report IDs to LDAP filters and
' display names, and by walking nested group membership. IsMemberRecursive searches for groups
' nested directly in a given group and recurses depth-first into each one. It shares the instance
' list _groupDistinguishedNames to skip groups it has already visited, and reads _enumerationType
' to decide what counts as a match. The two mapping functions are plain lookups with fallbacks for
' unknown IDs.
Imports System.DirectoryServices
Namespace MelteRio
Partial Public Class Group

#Region "Variable Declarations"

#End Region
    ''' <summary>
    ''' Returns True once a match is found under strGroupDN. For QGReport015, a match is a nested
    ''' group whose DN equals strRootGroupDN. For QGReport016, any nested group matches.
    ''' </summary>
    Private Function IsMemberRecursive(ByVal strADsPath As String, ByVal strPath As String, ByVal strUserName As String, ByVal strPassword As String, ByVal strGroupDN As String, ByVal strRootGroupDN As String) As Boolean

        ' Defaults to False and is set to True only just before leaving the Try, so exceptions and
        ' failed opens return False.
        Dim flagFound As Boolean

        Dim objRootEntry As DirectoryEntry = Nothing
        Dim flagisMemberof As Boolean
        Dim objSearchResults As SearchResultCollection = Nothing
        Dim objDirectorySearcher As DirectorySearcher = Nothing
        Dim objSearchResult As SearchResult


        Try
            ' If the entry cannot be opened, nothing is searched and the result stays False.
            If AdHelper.OpenDirectoryEntryObject(strADsPath, strUserName, strPassword, AuthenticationTypes.Secure, objRootEntry) Then

                'Check for recursion..., avoid enumerating same group again if it is already Enumerated
                If Not _groupDistinguishedNames.Contains(strGroupDN) Then
                    ' The list lives on the instance, so it survives across recursive calls. This
                    ' stops cycles where groups contain each other, and it also skips groups seen
                    ' in earlier calls on the same object.
                    _groupDistinguishedNames.Add(strGroupDN)
                Else
                    Exit Try
                End If

                ' Escapes LDAP filter metacharacters so a DN such as "CN=A (x),DC=d" becomes "CN=A
                ' \28x\29,DC=d". Backslash is replaced first so the escapes added afterwards are
                ' not doubled. Nothing becomes an empty string.
                Dim strEscapedDN As String = If(strGroupDN, String.Empty).Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(ChrW(0), "\00")
                objDirectorySearcher = New DirectorySearcher(objRootEntry, "(&(objectcategory=group)(memberof=" & strEscapedDN & "))")

                objDirectorySearcher.PropertiesToLoad.AddRange(New String() {"distinguishedName", "name", "cn", "ADsPath"})

                objSearchResults = objDirectorySearcher.FindAll()

                For Each objSearchResult In objSearchResults
                    ' For any other enumeration type, flagisMemberof keeps its earlier value,
                    ' which starts False, so every result is recursed into.
                    If _enumerationType = "QGReport015" Then
                        ' The comparison is an ordinary case-sensitive string equality on the DN.
                        If objSearchResult.Properties("distinguishedname")(0).ToString = strRootGroupDN Then
                            flagisMemberof = True
                        Else
                            flagisMemberof = False
                        End If
                    ElseIf _enumerationType = "QGReport016" Then
                        flagisMemberof = True
                    End If
                    If flagisMemberof Then
                        flagFound = True
                        Exit Try
                    Else
                        ' Depth-first search: the first hit anywhere below ends the search at
                        ' every level through the Exit Try chain.
                        If IsMemberRecursive(strADsPath, strPath, strUserName, strPassword, objSearchResult.Properties("distinguishedname")(0).ToString, strRootGroupDN) Then
                            flagFound = True
                            Exit Try
                        End If
                    End If
                Next

            End If

        Catch ex As System.Exception
            ' Errors are logged and swallowed, so the caller only sees False.
            AdHelper.WriteToLog(Err.Number, ex.Message, "Group", "GetSubGroupMembers")


        Finally
            ' Results and searcher are disposed before the root entry they were built from.
            If objSearchResults IsNot Nothing Then objSearchResults.Dispose()
            If objDirectorySearcher IsNot Nothing Then objDirectorySearcher.Dispose()
            If objRootEntry IsNot Nothing Then objRootEntry.Dispose()
        End Try

        Return flagFound
    End Function

    ''' <summary>
    ''' Bit filters use the AD bitwise-AND matching rule on groupType. Flag 2 is global, 4 is domain
    ''' local, 8 is universal, and 2147483648 is security. QGReport004 negates the security bit to
    ''' select distribution groups.
    ''' </summary>
    Public Function GetLDAPFilterString(ByRef strReportID As String) As String

        Select Case strReportID
            Case "QGReport001"
                GetLDAPFilterString = "(&(objectCategory=group)(groupType:1.2.840.113556.1.4.803:=8))"
            Case "QGReport002"
                GetLDAPFilterString = "(&(objectCategory=group)(groupType:1.2.840.113556.1.4.803:=2))"
            Case "QGReport003"
                GetLDAPFilterString = "(&(objectCategory=group)(groupType:1.2.840.113556.1.4.803:=4))"
            Case "QGReport004"
                GetLDAPFilterString = "(&(objectCategory=group)(!(groupType:1.2.840.113556.1.4.803:=2147483648)))"
            Case "QGReport005"
                GetLDAPFilterString = "(&(objectCategory=group)(groupType:1.2.840.113556.1.4.803:=2147483648))"
            Case "QGReport006"
                ' Unknown IDs, like QGReport006, return an empty string, meaning no filter.
                GetLDAPFilterString = ""
            Case "QGReport008"
                GetLDAPFilterString = "(&(objectCategory=group)(memberOf=*))"
            Case "QGReport009"
                GetLDAPFilterString = "(&(objectCategory=group)(name=Administrators))"
            Case "QGReport010"
                GetLDAPFilterString = "(&(objectCategory=group)(name=Domain Admins))"
            Case "QGReport011"
                GetLDAPFilterString = "(&(objectCategory=group)(name=Enterprise Admins))"
            Case "QGReport012"
                GetLDAPFilterString = "(&(objectCategory=group)(managedBy=*))"
            Case "QGReport013"
                GetLDAPFilterString = "(&(objectCategory=group)(!(managedBy=*)))"
            Case "QGReport014"
                GetLDAPFilterString = "(&(objectCategory=group)(!(memberOf=*)))"
            Case Else
                GetLDAPFilterString = ""
        End Select
    End Function

    ''' <summary>
    ''' IDs not listed get a "Groups-" prefix, so "X" becomes "Groups-X". The four BR security IDs
    ''' share one name, as do the four BR auditing IDs.
    ''' </summary>
    Public Function GetReportName(ByRef strReportID As String) As String
        Select Case strReportID
            Case "GroupReport1"
                GetReportName = "Groups-General"
            Case "GroupReport2"
                GetReportName = "Groups-Members"
            Case "GroupReport3"
                GetReportName = "Groups-Member Of"
            Case "GroupReport4"
                GetReportName = "Groups-Managed By"
            Case "GroupReport5"
                GetReportName = "Groups-Object"
            Case "GroupReport6"
                GetReportName = "Groups-Security"
            Case "GroupReport7"
                GetReportName = "Groups-Auditing"
            Case "GroupInsightReport"
                GetReportName = "Groups-Insight"
            Case "BRSecurityReport1", "BRSecurityReport2", "BRSecurityReport3", "BRSecurityReport4"
                GetReportName = "Group-Security Reports"
            Case "BRAuditingReport1", "BRAuditingReport2", "BRAuditingReport3", "BRAuditingReport4"
                GetReportName = "Group-Auditing Reports"
            Case Else
                GetReportName = "Groups-" + strReportID
        End Select
    End Function
End Class
End Namespace
