' Reads the access control entries of every foreign security principal under a set of configured
' containers and writes one row per entry into a report database table. Rows are added through an
' empty recordset opened on that table. Each container is searched at its own level, and each
' object found is bound to read its owner and access list. Each entry is expanded by
' BuildAceDescriptions into a list that is then drained into rows. A dictionary of rights is
' shared by all objects in one call and cleared at the end, and `On Error Resume Next` with `Err`
' checks handles failures.
Imports MelteRio.ActiveDirectory

Namespace MelteRio
Partial Public Class ForeignSecurityPrincipal


    ''' <summary>
    ''' Enumeration uses `_userName`, but each object found is bound with `strCredentialsUserName`;
    ''' both use `_password`.
    ''' </summary>
    Private Sub CollectPermissions(ByRef strEnumDBName As String, ByRef strReportFullPath As String, ByRef strCredentialsUserName As String)

        ' Every failing statement is skipped rather than raised, so the code clears `Err` before
        ' risky calls and tests `Err.Number` after them to decide what happens next.
        On Error Resume Next
        Dim lngTrustee As Object
        Dim objEnumeratedDACL As Object
        Dim objSecurityDescriptor As Object
        Dim blnCreateOrDeleteRightsExist As Boolean
        Dim colTrusteePermissionRights As Dictionary(Of String, AceCache)
        Dim colTrustees As List(Of AceEntry)
        Dim intDS As Short
        Dim intCount As Short
        Dim objConnection_SourceDatabase As Object
        Dim objConnection_ReportDatabase As Object
        Dim objADsObject As Object
        Dim objRecordset_SourceDatabase As Object
        Dim objRecordset_ComputerPermissions As Object
        Dim strADsPath As String
        Dim strObjectDistinguishedName As String
        Dim strComputerName As String
        Dim strSearchFilter As String
        Dim varTemp As String
        Dim strPermissionsOwner As String
        Dim strQuery As String
        Dim objSearchResults As Object

        ' enumerate organizational units
        objConnection_SourceDatabase = Nothing
        objRecordset_SourceDatabase = Nothing
        objSearchResults = Nothing
        objConnection_ReportDatabase = Nothing
        objRecordset_ComputerPermissions = Nothing

        strSearchFilter = "(objectClass=foreignSecurityPrincipal)"

        ' Works as a queue: BuildAceDescriptions appends entries for one access entry, and the
        ' inner loop empties it before the next entry.
        colTrustees = New List(Of AceEntry)

        'Dictionary that helps in keeping unique the Action Trustee Combination - create or delete.
        colTrusteePermissionRights = New Dictionary(Of String, AceCache)

        With objProcessingDlg
            .SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
            .EnableCancelButton(True)
        End With

        If (AdHelper.OpenConnection(objConnection_ReportDatabase, strReportFullPath) = True) Then
            ' The condition `1=2` matches no rows, so the recordset carries only the table's
            ' columns and serves purely as a target for `AddNew`.
            strQuery = "Select * from " & _tableName & " where 1=2"

            ' A dynamic, optimistic, server-side cursor is what lets `AddNew` and `Update` write
            ' new rows through this recordset.
            If (AdHelper.OpenRecordSet(objRecordset_ComputerPermissions, strQuery, objConnection_ReportDatabase, AdsConstants.CursorType.adOpenDynamic, AdsConstants.LockType.adLockOptimistic, AdsConstants.CursorLocation.adUseServer)) Then

                ' CHECK IF AT LEAST ONE OU EXISTS
                If (Not (IsNothing(_containerDnList)) = True) Then
                    ' `_containerDnList` and `_containerEnumLevel` are read with the same index,
                    ' so the two must line up entry for entry.
                    For intCount = 0 To UBound(CType(_containerDnList, Array))

                        strADsPath = "LDAP://" & _hostName & "/" & AdHelper.GetValidDNSegment(CStr(_containerDnList(intCount)))

                        ' A stored level of 0 is raised to 1 before being cast to the search
                        ' scope. For example, level 0 searches as 1, and levels 1 and 2 pass
                        ' through unchanged.
                        intDS = CShort(_containerEnumLevel(intCount))

                        If (intDS = 0) Then
                            intDS = 1
                        End If

                        ' Only `distinguishedName` is requested. When the search fails,
                        ' `objSearchResults` holds an error code at index 0 and a message at index
                        ' 1, which the log call below reads.
                        AdHelper.EnumerateDirectoryPersistAdoRecordset(strADsPath, _userName, _password, strSearchFilter, CType(intDS, AdsConstants.SearchScope2), "distinguishedName", objConnection_SourceDatabase, objRecordset_SourceDatabase, objSearchResults)

                        If (Not IsNothing(objSearchResults) = True) Then
                            If (Not (IsNothing(objSearchResults)) = True) Then
                                AdHelper.WriteToLog(objSearchResults(0), objSearchResults(1), "ForeignSecurityPrincipal", "GetComputerSecurityPermissions: EnumerateDirectory")
                                objSearchResults = Nothing
                            End If
                        End If

                        If (Not objRecordset_SourceDatabase Is Nothing) Then
                            ' A nonzero `state` means the recordset is open. A failed search that
                            ' leaves it closed skips straight to the next container.
                            If (objRecordset_SourceDatabase.state) Then
                                Do While (Not _cancelRequested) And (Not objRecordset_SourceDatabase.EOF)
                                    ' Messages are pumped only when input is pending, which keeps
                                    ' the dialog and its cancel button responsive without slowing
                                    ' every iteration.
                                    If (AdsConstants.GetInputState() <> 0) Then

                                        System.Windows.Forms.Application.DoEvents()

                                    End If

                                    strObjectDistinguishedName = objRecordset_SourceDatabase("distinguishedName").Value
                                    strADsPath = "LDAP://" & _hostName & "/" & AdHelper.GetValidDNSegment(strObjectDistinguishedName)

                                    Err.Clear()

                                    ' On failure this helper leaves the error code and message in
                                    ' `objSearchResults`, which the `Else` branch reports.
                                    If (AdHelper.ADsOpenObject(strADsPath, strCredentialsUserName, _password, objADsObject, objSearchResults) = True) Then


                                        objProcessingDlg.SetReportItemDescription("Processing: " & objADsObject.name)

                                        Err.Clear()


                                        ' Loads the three attributes into the property cache in
                                        ' one request before the separate `Get` calls below.
                                        objADsObject.GetInfoEx(New Object() {"cn", "canonicalName", "ntSecurityDescriptor"}, 0)

                                        Err.Clear()

                                        objSecurityDescriptor = objADsObject.Get("ntSecurityDescriptor")

                                        ' An object whose security descriptor cannot be read
                                        ' produces no rows at all.
                                        If (Err.Number = 0) Then



                                            Err.Clear()

                                            strComputerName = String.Empty

                                            ' The canonical name is preferred. If reading it
                                            ' raises an error, the distinguished name from the
                                            ' search stands in.
                                            strComputerName = objADsObject.Get("canonicalName")

                                            If (Err.Number <> 0) Then
                                                strComputerName = objRecordset_SourceDatabase("distinguishedName").Value
                                            End If

                                            strPermissionsOwner = String.Empty

                                            strPermissionsOwner = objSecurityDescriptor.Owner

                                            objEnumeratedDACL = objSecurityDescriptor.DiscretionaryAcl

                                            ' The same dictionary is passed here and to
                                            ' BuildAceDescriptions, and it keeps its contents
                                            ' across every object and container until cleared
                                            ' after all loops.
                                            blnCreateOrDeleteRightsExist = AdHelper.IsCreateOrDeleteRightPresentInACL(objEnumeratedDACL, colTrusteePermissionRights)


                                            For Each lngTrustee In objEnumeratedDACL


                                                ' One access entry can yield zero, one or several
                                                ' list entries, each becoming one row below.
                                                BuildAceDescriptions(lngTrustee, colTrustees, colTrusteePermissionRights)
                                                varTemp = String.Empty
                                                ' If `cn` is empty after trimming, the object's ADSI
                                                ' `name` is used instead.
                                                varTemp = Trim(objADsObject.Get("cn"))


                                                If AdHelper.ISEmpty(varTemp) Then
                                                    Err.Clear()
                                                    varTemp = objADsObject.name
                                                End If


                                                ' Always takes index 0 and then removes it, so rows
                                                ' are written in the order BuildAceDescriptions
                                                ' added them.
                                                Do While colTrustees.Count > 0
                                                    Err.Clear()
                                                    objRecordset_ComputerPermissions.AddNew()
                                                    objRecordset_ComputerPermissions("Object Name") = varTemp
                                                    objRecordset_ComputerPermissions("Fully qualified domain name of object") = strComputerName
                                                    objRecordset_ComputerPermissions("Object Type") = "Foreign Security Principals"
                                                    objRecordset_ComputerPermissions("DomainName") = _domainName
                                                    objRecordset_ComputerPermissions("HostName") = _hostName
                                                    objRecordset_ComputerPermissions("Owner") = strPermissionsOwner

                                                    objRecordset_ComputerPermissions("Name") = colTrustees.Item(0).AccountName
                                                    objRecordset_ComputerPermissions("Type") = colTrustees.Item(0).ACEType
                                                    objRecordset_ComputerPermissions("Permissions") = colTrustees.Item(0).Permission
                                                    objRecordset_ComputerPermissions("Inherited") = colTrustees.Item(0).InheritedAce
                                                    objRecordset_ComputerPermissions("Apply To") = colTrustees.Item(0).ObjectNameToWhichACEApplies

                                                    objRecordset_ComputerPermissions.Update()

                                                    ' A failed write is logged and `CancelUpdate` drops
                                                    ' the pending row, so the next `AddNew` starts from
                                                    ' a clean state.
                                                    If (Not Err.Number = 0) Then
                                                        AdHelper.WriteToLog(Err.Number, Err.Description, "ForeignSecurityPrincipal", GetReportTitle(_reportName))
                                                        objRecordset_ComputerPermissions.CancelUpdate()
                                                    End If

                                                    Err.Clear()

                                                    ' The entry is removed even when its write failed,
                                                    ' so one bad entry cannot loop forever.
                                                    colTrustees.RemoveAt(0)
                                                Loop

                                            Next

                                        End If

                                    Else
                                        ' A bind failure is recorded against the host and report
                                        ' with the code and message returned by the bind.
                                        AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strADsPath, CInt(objSearchResults(0)), CStr(objSearchResults(1)), "ForeignSecurityPrincipal", GetReportTitle(_reportName))

                                        ' A critical code stops this container's loop. Its
                                        ' recordsets are then closed and the next container is
                                        ' still searched.
                                        If AdHelper.IsCriticalErrorCode(CInt(objSearchResults(0))) = True Then
                                            Exit Do
                                        End If

                                        If (Not (IsNothing(objSearchResults)) = True) Then
                                            objSearchResults = Nothing
                                        End If
                                    End If

                                    ' Reached after both success and non-critical failure, so
                                    ' every search result is visited once.
                                    objRecordset_SourceDatabase.MoveNext()
                                Loop

                                If (objRecordset_SourceDatabase Is Nothing = False) Then
                                    ' Closing here releases each container's search before the
                                    ' next enumeration reuses the same variables.
                                    AdHelper.CloseRecordset(objRecordset_SourceDatabase, True)
                                End If

                                If (objConnection_SourceDatabase Is Nothing = False) Then
                                    AdHelper.CloseConnection(objConnection_SourceDatabase)
                                End If
                            End If
                        End If

                    Next

                End If

            End If

        End If

        ' Empties the shared rights dictionary so nothing carries into a later call.
        colTrusteePermissionRights.Clear()

        ' close database objects
        AdHelper.CloseRecordset(objRecordset_SourceDatabase, True)
        AdHelper.CloseConnection(objConnection_SourceDatabase)
        AdHelper.CloseRecordset(objRecordset_ComputerPermissions, True)
        AdHelper.CloseConnection(objConnection_ReportDatabase)
        If (Not (IsNothing(objSearchResults)) = True) Then
            objSearchResults = Nothing
        End If

        colTrustees = Nothing

        objADsObject = Nothing
    End Sub
End Class
End Namespace
