' Builds a report of audit (system ACL) entries on objects found under a configured list of
' directory containers, written as rows into a table in the report database. For each container
' DN, DirectoryUtilities enumerates matching objects into a recordset of distinguished names. Each
' object is then bound, its security descriptor is read, and every system ACL entry is passed to
' ProcessAce. Any entries ProcessAce leaves in a shared list become report rows and are removed.
' Errors are handled inline through On Error Resume Next, and the scan stops early when
' _stopRequested is set or a bind fails with a critical code.
Imports System.Windows.Forms
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class PasswordSettingsObject

    ''' <summary>
    ''' oConnection and rsOU hold one container's enumeration and are reopened for every container,
    ''' while oConnection1 and rsOU1 point at the report table and stay open across all containers
    ''' until the final cleanup.
    ''' </summary>
    Private Sub CollectAuditPermissions(ByRef strEnumDbName As String, ByRef strReportDbName As String, ByRef strUserName As String)
        ' A failing statement is skipped rather than thrown, so the code clears Err before each
        ' step that matters and tests Err.Number after it; a stale error would otherwise be read
        ' as a new failure.
        On Error Resume Next

        Dim objSingleACE, objSystemAcl, objSystemAcl1 As Object

        Dim bHasCreateOrDeleteAuditing As Boolean
        Dim oConnection As Object = Nothing
        Dim oConnection1 As Object = Nothing
        ' Created once for the whole run; it is empty again after each ACE because the drain loop
        ' below removes every entry.
        Dim colUnresolvedAccounts As New List(Of AccessControlEntry)
        Dim rsOU As Object = Nothing
        Dim rsOU1 As Object = Nothing
        ' Shared by IsCreateOrDeleteRightPresentInACL and ProcessAce across all objects and
        ' containers, and emptied only at the end.
        Dim dictAccountRights As New Dictionary(Of String, UserRightsEntry)
        Dim oContainerObject As Object
        Dim strSQL As String
        Dim strQuery, sContainerName, sContainerFullName, strFilter As String, strOwner As String
        Dim vEnumerationResults As Object = Nothing

        Dim i, iScope As Short

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        ' If the report connection or recordset cannot be opened, no container is enumerated and
        ' control falls straight through to the cleanup.
        If DirectoryUtilities.OpenConnection(oConnection1, strReportDbName) Then
            'Open the temp recordset with the required columns only.
            strSQL = "Select * from " & _tableName & " where 1=2"
            ' The 1=2 condition returns no rows, only the table's columns, and the dynamic
            ' optimistic server-side cursor is what lets AddNew and Update append rows to it.
            If DirectoryUtilities.OpenRecordSet(rsOU1, strSQL, oConnection1, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then
                If Not IsNothing(_containerDnList) Then
                    ' _containerDnList and _containerEnumLevel are read with the same index, so both
                    ' arrays must have at least as many elements.
                    For i = 0 To UBound(_containerDnList)
                        strQuery = "LDAP://" & _hostName & "/" & _containerDnList(i)
                        iScope = _containerEnumLevel(i)
                        ' A level of 0 is raised to 1, so every container is searched with a
                        ' nonzero scope.
                        If iScope = 0 Then
                            iScope = 1
                        End If
                        'Enumerate (persist) all required objects in the current OU.
                        DirectoryUtilities.EnumerateDirectoryPersistAdoRecordset(strQuery, _bindUserName, _password, strFilter, iScope, "distinguishedName", oConnection, rsOU, vEnumerationResults)
                        ' A non-Nothing result is an error pair (code, description) that is
                        ' logged; processing still continues with rsOU if it came back open.
                        If Not IsNothing(vEnumerationResults) Then
                            If Not IsNothing(vEnumerationResults) Then
                                DirectoryUtilities.WriteToLog(vEnumerationResults(0), vEnumerationResults(1), "PasswordSettingsObject", "GetComputerAuditingPermissions: EnumerateDirectory")
                                vEnumerationResults = Nothing
                            End If
                        End If
                        If Not rsOU Is Nothing Then
                            If rsOU.state Then
                                ' Both conditions are checked before each row, so a stop request
                                ' takes effect before the next object is bound; nothing is read
                                ' when rsOU is closed.
                                Do While Not _stopRequested And Not rsOU.EOF
                                    'Allow user to switch to other applications when the enumeration is pending.
                                    If DirectoryConstants.GetInputState() Then
                                        Application.DoEvents()
                                    End If

                                    'Distinguished name of the object.
                                    sContainerFullName = rsOU("distinguishedName").Value

                                    ' strQuery now holds the object's path rather than the
                                    ' container's, which is the path reported in the bind-failure
                                    ' branch.
                                    strQuery = "LDAP://" & _hostName & "/" & sContainerFullName
                                    'we need to bind to each object in the recordset
                                    Err.Clear()

                                    'If we can bind the object successfully.
                                    If DirectoryUtilities.ADsOpenObject(strQuery, strUserName, _password, oContainerObject, vEnumerationResults) Then

                                        objProcessingDlg.SetReportItemDescription("Processing: " & oContainerObject.name)

                                        ' The mask requests DACL, SACL, owner and group, so the
                                        ' descriptor fetched below carries both the owner read
                                        ' into strOwner and the system ACL that the loop walks.
                                        Err.Clear()
                                        'Set the security option to retrieve system acl properties.
                                        oContainerObject.SetOption(DirectoryConstants.AdsOption.ADS_OPTION_SECURITY_MASK, DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_DACL Or DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_SACL Or DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_OWNER Or DirectoryConstants.SecurityInformation.ADS_SECURITY_INFO_GROUP)

                                        Err.Clear()
                                        'Get object attributes.
                                        oContainerObject.GetInfoEx(New Object() {"cn", "canonicalName", "ntSecurityDescriptor"}, 0)

                                        objSystemAcl1 = oContainerObject.Get("ntSecurityDescriptor")


                                        ' Err was cleared before GetInfoEx, so a failure either
                                        ' there or in reading ntSecurityDescriptor skips this
                                        ' object entirely.
                                        If Err.Number = 0 Then
                                            Err.Clear()
                                            'Get name of the object container.
                                            sContainerName = String.Empty
                                            ' When canonicalName cannot be read, the report falls
                                            ' back to the distinguished name from the enumeration.
                                            sContainerName = oContainerObject.Get("canonicalName")
                                            If Err.Number <> 0 Then
                                                sContainerName = rsOU("distinguishedName").Value
                                            End If

                                            strOwner = objSystemAcl1.Owner
                                            objSystemAcl = objSystemAcl1.SystemAcl
                                            bHasCreateOrDeleteAuditing = DirectoryUtilities.IsCreateOrDeleteRightPresentInACL(objSystemAcl, dictAccountRights)

                                            ' Each entry of the system ACL is handed to ProcessAce
                                            ' separately, and its results are written out before
                                            ' the next entry is processed.
                                            For Each objSingleACE In objSystemAcl
                                                ' Process ACE for all required OUs
                                                ProcessAce(objSingleACE, colUnresolvedAccounts, dictAccountRights)
                                                Dim sObjectName As String = String.Empty
                                                ' The cn value is trimmed; if that leaves it empty,
                                                ' the object's ADSI name property is used instead.
                                                sObjectName = oContainerObject.Get("cn")
                                                sObjectName = Trim(sObjectName)
                                                If DirectoryUtilities.ISEmpty(sObjectName) Then
                                                    Err.Clear()
                                                    sObjectName = oContainerObject.name
                                                End If
                                                ' Entries are written front first. RemoveAt(0) runs
                                                ' even when a row fails, so the loop always ends,
                                                ' and a failed row is logged and dropped rather than
                                                ' retried.
                                                While colUnresolvedAccounts.Count > 0
                                                    Err.Clear()
                                                    rsOU1.AddNew()
                                                    rsOU1("Object Name") = sObjectName
                                                    rsOU1("Fully qualified domain name of object") = sContainerName
                                                    rsOU1("Object Type") = "Password Settings Object"
                                                    rsOU1("DomainName") = _domainName
                                                    rsOU1("HostName") = _hostName

                                                    rsOU1("Owner") = strOwner

                                                    'Account Name of the user account whose security principal had permissions.
                                                    rsOU1("Name") = colUnresolvedAccounts(0).AccountName
                                                    'Read out the ACE type (Allow/Deny).
                                                    rsOU1("Type") = colUnresolvedAccounts(0).ACEType
                                                    'Read out the permission (Create/Delete) - (All Extended Rights/Delete/...).
                                                    rsOU1("Permissions") = colUnresolvedAccounts(0).Permission
                                                    'Find out whether the ACE is inherited or not.
                                                    rsOU1("Inherited") = colUnresolvedAccounts(0).InheritedAce
                                                    'Find out whether the ACE applies to some specific object.
                                                    rsOU1("Apply To") = colUnresolvedAccounts(0).ObjectNameToWhichACEApplies
                                                    rsOU1.Update()
                                                    ' CancelUpdate discards the pending AddNew, so a
                                                    ' half-filled row is not left on the recordset for
                                                    ' the next AddNew.
                                                    If Err.Number <> 0 Then
                                                        DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "PasswordSettingsObject", GetReportTitle(_reportName))
                                                        rsOU1.CancelUpdate()
                                                    End If
                                                    Err.Clear()
                                                    colUnresolvedAccounts.RemoveAt(0)
                                                End While
                                            Next
                                        End If


                                    Else
                                        ' After a failed bind, vEnumerationResults holds the error
                                        ' code and description returned by ADsOpenObject.
                                        DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strQuery, vEnumerationResults(0), vEnumerationResults(1), "PasswordSettingsObject", GetReportTitle(_reportName))
                                        ' Exit Do leaves only this container's loop; its recordset
                                        ' is still closed and the next container is still
                                        ' enumerated.
                                        If DirectoryUtilities.IsCriticalErrorCode(vEnumerationResults(0)) Then
                                            'Critical error occured.
                                            Exit Do
                                        End If
                                        If Not IsNothing(vEnumerationResults) Then
                                            vEnumerationResults = Nothing
                                        End If
                                    End If

                                    ' MoveNext runs after both successful and failed binds, so a
                                    ' bind failure skips just that one object.
                                    rsOU.MoveNext()

                                Loop

                                If Not rsOU Is Nothing Then
                                    ' Closing here lets the next container's enumeration start
                                    ' from a fresh recordset and connection.
                                    DirectoryUtilities.CloseRecordset(rsOU, True)
                                End If
                                If Not oConnection Is Nothing Then
                                    DirectoryUtilities.CloseConnection(oConnection)
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End If
        ' These closes cover paths where the per-container close never ran, such as an unopened
        ' rsOU. They also release the report recordset and connection, and under On Error Resume
        ' Next an error from closing an already closed object does not stop the method.
        dictAccountRights.Clear()
        DirectoryUtilities.CloseRecordset(rsOU, True)
        DirectoryUtilities.CloseConnection(oConnection)

        DirectoryUtilities.CloseRecordset(rsOU1, True)
        DirectoryUtilities.CloseConnection(oConnection1)

        If Not IsNothing(vEnumerationResults) Then
            vEnumerationResults = Nothing
        End If

        colUnresolvedAccounts = Nothing
        oContainerObject = Nothing
    End Sub
End Class
End Namespace
