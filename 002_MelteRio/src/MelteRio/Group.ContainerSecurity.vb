' Writes a report of group permissions: one row for each access control entry (ACE) on every group
' found under the configured containers. It first opens the report database and an empty,
' updatable recordset on the report table. For each container it lists the groups, binds to each
' one and reads its GUID, SID, canonical name and security descriptor. DescribeAce turns each ACE
' into entries in a shared list, and each entry becomes one output row. Errors are handled inline
' rather than thrown, and all connections and recordsets are closed at the end. Class fields
' supply the targets, credentials and cancel flag.
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class Group

#Region "Private class variables"
#End Region

    ''' <summary>
    ''' Listing the groups uses _userName2, but binding to each group uses bindUserName; both use
    ''' _password. All three parameters are passed ByRef.
    ''' </summary>
    Private Sub CollectGroupPermissions(ByRef enumDbPath As String, ByRef reportDbPath As String, ByRef _
            bindUserName As String)
        ' A failing statement is skipped rather than thrown, so any call whose outcome matters is
        ' preceded by Err.Clear and followed by a check of Err.Number.
        On Error Resume Next
        Dim aceObj As Object
        Dim binDiscACL As Object
        Dim securityDescriptor As Object
        Dim bIsCreateOrDeleteChildRightPresentInACL As Boolean
        Dim guidBytes As Byte() = Nothing
        Dim sidBytes As Byte() = Nothing
        ' The same dictionary is passed to IsCreateOrDeleteRightPresentInACL and DescribeAce for
        ' every group, and it is cleared only after all containers are done.
        Dim dictRecordData As Dictionary(Of String, UserRightsEntry)
        ' Works as a queue: DescribeAce appends entries, and the row-writing loop removes them
        ' from the front until the list is empty.
        Dim aceList As List(Of AccessControlEntry)
        Dim searchScope As Short
        Dim targetIndex As Short
        Dim enumConnection As Object = Nothing
        Dim connection As Object
        Dim directoryObject As Object = Nothing
        Dim groupsRecordset As Object = Nothing
        Dim outputRecordset As Object
        Dim ldapPath As String
        Dim distinguishedName As String
        Dim canonicalName As String
        Dim objectGuid As String
        Dim groupsSelectFilter As String
        Dim strCurrentAccountName As String
        Dim ownerName As String
        Dim sqlQuery As String
        Dim objectSid As String
        Dim errorInfo As Object = Nothing
        connection = Nothing
        outputRecordset = Nothing

        groupsSelectFilter = "(objectCategory=group)"
        aceList = New List(Of AccessControlEntry)
        dictRecordData = New Dictionary(Of String, UserRightsEntry)

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _
            _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)
        If DirectoryUtilities.OpenConnection(connection, reportDbPath) Then
            ' The condition 1=2 is never true, so this returns no rows but still carries the
            ' table's columns, ready for AddNew.
            sqlQuery = "Select * from " & _tableName & " where 1=2"
            If DirectoryUtilities.OpenRecordSet(outputRecordset, sqlQuery, connection, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                If Not IsNothing(_containerDnList) Then
                    'For each target container
                    For targetIndex = 0 To CShort(UBound(_containerDnList))
                        ldapPath = "LDAP://" & _targetHost & "/" & _
                            DirectoryUtilities.GetValidDNSegment(CStr(_containerDnList(targetIndex)))

                        ' The container's access level at the same index is used as the search
                        ' scope, and 0 is raised to 1. For example, an access level of 0 searches
                        ' with scope 1, while 2 is passed through unchanged.
                        searchScope = CShort(_accessLevels(targetIndex))
                        If searchScope = 0 Then
                            searchScope = 1
                        End If

                        ' Only the distinguishedName column is requested, because each group is
                        ' then bound to directly to read its other attributes.
                        DirectoryUtilities.EnumerateDirectoryPersistAdoRecordset(ldapPath, _userName2, _password, groupsSelectFilter, CType(searchScope, SearchScope2), "distinguishedName", _
                            enumConnection, groupsRecordset, errorInfo)
                        ' An enumeration error is logged and cleared but does not skip the
                        ' container; if a recordset still came back, its groups are processed.
                        If Not IsNothing(errorInfo) Then
                            If Not IsNothing(errorInfo) Then
                                DirectoryUtilities.WriteToLog(errorInfo(0), errorInfo(1), "Group", "GetComputerSecurityPermissions: EnumerateDirectory")
                                errorInfo = Nothing
                            End If
                        End If

                        If groupsRecordset IsNot Nothing Then

                            ' A non-zero state means the recordset is open. A closed one is
                            ' skipped, and so is its per-container cleanup.
                            If CBool(groupsRecordset.state) Then
                                ' The cancel flag is checked before each group. DoEvents runs only
                                ' when input is pending, so a cancel request can be handled
                                ' without pumping messages on every pass.
                                While Not _cancelRequested And Not groupsRecordset.EOF
                                    'Allows user to terminate with <ESC> or <CTRL><Break> key
                                    If DirectoryConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                                    distinguishedName = groupsRecordset("distinguishedName").Value

                                    ldapPath = "LDAP://" & _targetHost & "/" & _
                                        DirectoryUtilities.GetValidDNSegment(distinguishedName)

                                    Err.Clear()
                                    ' On failure, ADsOpenObject leaves code and description in
                                    ' errorInfo, and the Else branch reports them.
                                    If DirectoryUtilities.ADsOpenObject(ldapPath, bindUserName, _password, directoryObject, errorInfo) Then

                                        objProcessingDlg.SetReportItemDescription("Processing: " & directoryObject.name)

                                        Err.Clear()
                                        ' Loads all needed attributes into the property cache in
                                        ' one request; any error here is cleared, and the
                                        ' individual Get calls below are checked instead.
                                        directoryObject.GetInfoEx(New Object() {"cn", "objectGUID", "objectSID", _
                                                "canonicalName", "ntSecurityDescriptor"}, 0)
                                        Err.Clear()
                                        securityDescriptor = directoryObject.Get("ntSecurityDescriptor")
                                        ' A group whose security descriptor cannot be read
                                        ' produces no rows and no log entry.
                                        If Err.Number = 0 Then
                                            Err.Clear()
                                            ' The GUID is reset for each group, so a failed read
                                            ' leaves it empty instead of keeping the previous
                                            ' group's value. The SID below works the same way.
                                            objectGuid = String.Empty
                                            guidBytes = CType(directoryObject.Get("objectGUID"), Byte())
                                            If Err.Number = 0 Then
                                                DirectoryUtilities.GetStringGUID(guidBytes, objectGuid)

                                                If Not IsNothing(guidBytes) Then
                                                    guidBytes = Nothing
                                                End If
                                            End If

                                            Err.Clear()
                                            objectSid = String.Empty
                                            sidBytes = CType(directoryObject.Get("objectSID"), Byte())
                                            If Err.Number = 0 Then
                                                DirectoryUtilities.GetStringSID(sidBytes, objectSid)

                                                If Not IsNothing(sidBytes) Then
                                                    sidBytes = Nothing
                                                End If
                                            End If

                                            Err.Clear()
                                            canonicalName = String.Empty
                                            canonicalName = directoryObject.Get("canonicalName")
                                            ' If canonicalName cannot be read, the distinguished
                                            ' name is stored in its place.
                                            If Err.Number <> 0 Then
                                                canonicalName = groupsRecordset("distinguishedName").Value
                                            End If

                                            ownerName = String.Empty
                                            ' If Owner fails, the statement is skipped and the
                                            ' owner stays empty.
                                            ownerName = securityDescriptor.Owner

                                            binDiscACL = securityDescriptor.DiscretionaryAcl
                                            ' This runs with the shared dictionary before any ACE
                                            ' is described, so whatever it records there is
                                            ' available to DescribeAce.
                                            bIsCreateOrDeleteChildRightPresentInACL = DirectoryUtilities.IsCreateOrDeleteRightPresentInACL(binDiscACL, dictRecordData)

                                            ' Each ACE is written out as soon as it is described,
                                            ' so the list never holds entries from an earlier ACE
                                            ' or group.
                                            For Each aceObj In binDiscACL
                                                'read ACEs and write records
                                                DescribeAce(aceObj, aceList, dictRecordData)
                                                Err.Clear()
                                                strCurrentAccountName = String.Empty
                                                ' The name is read again for every ACE. If cn is
                                                ' blank or unreadable, the object's relative name is
                                                ' used instead.
                                                strCurrentAccountName = Trim(directoryObject.Get("cn"))
                                                If DirectoryUtilities.ISEmpty(strCurrentAccountName) Then
                                                    Err.Clear()
                                                    strCurrentAccountName = directoryObject.name
                                                End If

                                                ' Every entry gets the same object columns, plus its
                                                ' own account, type, permissions, inheritance and
                                                ' target columns.
                                                While aceList.Count > 0
                                                    Err.Clear()
                                                    outputRecordset.AddNew()
                                                    outputRecordset("Object Name") = strCurrentAccountName
                                                    outputRecordset("Object GUID") = objectGuid
                                                    outputRecordset("Object SID") = objectSid
                                                    outputRecordset("Fully qualified domain name of object") = canonicalName
                                                    outputRecordset("Object Type") = "Group"
                                                    outputRecordset("DomainName") = _domainName
                                                    outputRecordset("HostName") = _hostName
                                                    outputRecordset("TargetHostName") = _targetHost
                                                    outputRecordset("Owner") = ownerName
                                                    outputRecordset("Name") = aceList(0).AccountName
                                                    outputRecordset("Type") = aceList(0).ACEType
                                                    outputRecordset("Permissions") = aceList(0).Permission
                                                    outputRecordset("Inherited") = aceList(0).InheritedAce
                                                    outputRecordset("Apply To") = aceList(0).ObjectNameToWhichACEApplies

                                                    outputRecordset.Update()
                                                    ' A failed row is logged, and CancelUpdate discards
                                                    ' the pending new record so the next AddNew starts
                                                    ' clean.
                                                    If Err.Number <> 0 Then
                                                        DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "Group", GetReportName(_reportName))
                                                        outputRecordset.CancelUpdate()
                                                    End If

                                                    Err.Clear()
                                                    ' The entry is removed even when its row failed, so
                                                    ' the loop always ends.
                                                    aceList.RemoveAt(0)
                                                End While
                                            Next
                                        End If
                                    Else
                                        ' errorInfo(0) holds the error code and errorInfo(1) its
                                        ' description.
                                        DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _targetHost, _reportName, _
                                                "Bind to: " & ldapPath, errorInfo(0), errorInfo(1), "Group", GetReportName(_reportName))

                                        'quit loop if code is fatal
                                        If DirectoryUtilities.IsCriticalErrorCode(errorInfo(0)) Then
                                            ' Leaves only the group loop. This container's
                                            ' recordset is still closed, and the next container is
                                            ' still processed.
                                            Exit While
                                        End If

                                        If Not IsNothing(errorInfo) Then
                                            errorInfo = Nothing
                                        End If
                                    End If

                                    ' Reached whether or not the bind succeeded, so one failing
                                    ' group does not stop the rest.
                                    groupsRecordset.MoveNext()
                                End While
                                ' Closed for each container, so the next enumeration starts with
                                ' fresh objects.
                                If groupsRecordset IsNot Nothing Then DirectoryUtilities.CloseRecordset(groupsRecordset, True)
                                If enumConnection IsNot Nothing Then DirectoryUtilities.CloseConnection(enumConnection)
                            End If
                        End If

                    Next
                End If
            End If
        End If

        dictRecordData.Clear()

        If Not IsNothing(errorInfo) Then
            errorInfo = Nothing
        End If

        ' These closes run however far the method got, including when the report connection or
        ' recordset never opened.
        DirectoryUtilities.CloseRecordset(groupsRecordset, True)
        DirectoryUtilities.CloseConnection(enumConnection)
        DirectoryUtilities.CloseRecordset(outputRecordset, True)
        DirectoryUtilities.CloseConnection(connection)

        If Not IsNothing(guidBytes) Then
            guidBytes = Nothing
        End If

        If Not IsNothing(sidBytes) Then
            sidBytes = Nothing
        End If

        aceList = Nothing

        directoryObject = Nothing
    End Sub

End Class
End Namespace
