' Collects the auditing entries (the system access control list) of foreign security principal
' objects under each configured container and writes one report row per described entry into a
' target table. For each container, EnumerateDirectoryPersistAdoRecordset returns the
' distinguished names of matching objects, and each one is bound with ADsOpenObject so its
' security descriptor, including the SACL, can be read. Every SACL entry goes through
' BuildAceDescriptions, which fills a list that the routine drains into the report recordset.
' Errors are handled inline, so steps check Err.Number or the objAdors code/description pair. The
' target table is opened before the container loop, and all connections are closed again at the
' end.
Imports ActiveDirectory
Imports ActiveDirectory.AdsConstants
Imports ActiveDirectory.AdHelper

Namespace MelteRio
Partial Public Class ForeignSecurityPrincipal

    '''<summary>
    ''' This function will collect the auditing entries of the Foreign Security Principals in the target domain or OU.
    '''</summary>
    ''' <param name="strEnumDBName">Name of the enumeration database that lists the objects.</param>
    ''' <param name="strDataSource">Name passed to open the connection for the report table.</param>
    ''' <param name="strBindUser">User name used to bind to each Foreign Security Principal.</param>
    ''' <remarks></remarks>
    Private Sub GetFSPAuditingPermissions(ByRef strEnumDBName As String, ByRef strDataSource As String, ByRef strBindUser As String)
        ' A failing statement is skipped and execution goes on, which is why Err.Clear comes
        ' before risky calls and Err.Number is checked after them.
        On Error Resume Next
        Dim objAdoTargetConnection As Object = Nothing                  'Holds the ADO connection
        Dim objAdoConnection As Object = Nothing
        Dim objAdoRecordset As Object = Nothing
        Dim objAdors As Object = Nothing
        Dim objAdoTargetRecordset As Object = Nothing                   'Holds the ADO recordset
        Dim objSecurityPrincipal As Object
        Dim intCount As Int16
        Dim i As Int16
        Dim strPath As String
        Dim strCanonicalName As String = Nothing
        Dim objADs As Object
        Dim objSystemACL As Object
        Dim bACEPresent As Boolean
        Dim strOwner As String = Nothing
        Dim strQuery As String = Nothing
        Dim objADSecurityDescriptor As Object
        ' Holds the described entries for one SACL entry at a time; the write loop empties it
        ' before the next entry is processed.
        Dim dictFSPDist As List(Of AccessControlEntry) = New List(Of AccessControlEntry)
        ' Filled by IsCreateOrDeleteRightPresentInACL and read by BuildAceDescriptions; it is kept
        ' across all objects and containers and is cleared only after the container loop.
        Dim dictAce As New Dictionary(Of String, UserRightsEntry)

        Dim strCN As String = Nothing

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)
        If OpenConnection(objAdoTargetConnection, strDataSource) = True Then
            'Open the target record set in which to log the Foreign Security Principals.
            strQuery = "Select * from " & _tableName & " where 1=2"
            ' The "where 1=2" condition returns no rows, so this recordset only gives the table's
            ' columns for appending; a dynamic server-side cursor with optimistic locking allows
            ' AddNew and Update.
            If OpenRecordSet(objAdoTargetRecordset, strQuery, objAdoTargetConnection, CursorType.adOpenDynamic, LockType.adLockOptimistic, CursorLocation.adUseServer) = True Then
                If Not IsNothing(_containerDnList) Then
                    ' _containerEnumLevel is indexed in step with _containerDnList, so it needs at
                    ' least as many entries.
                    For i = 0 To CShort(UBound(_containerDnList, 1))
                        strPath = "LDAP://" & _hostName & "/" & GetValidDNSegment(CStr(_containerDnList(i)))
                        'Default to the first enumeration level when none is set.
                        intCount = CShort(_containerEnumLevel(i))
                        ' A stored level of 0 is raised to 1, so the search below runs with scope
                        ' value 1.
                        If (intCount = 0) Then
                            intCount = 1
                        End If

                        ' On success objAdoRecordset holds one distinguishedName per matching
                        ' object; on failure objAdors holds an error code at index 0 and a
                        ' description at index 1.
                        EnumerateDirectoryPersistAdoRecordset(strPath, _userName, _password, "(objectClass=foreignSecurityPrincipal)", CType(intCount, SearchScope2), "distinguishedName", objAdoConnection, objAdoRecordset, objAdors)

                        If (Not IsNothing(objAdors)) Then
                            'Log the error occured due to the bad path or authentication.
                            If (Not IsNothing(objAdors)) Then
                                ' The error is logged and objAdors reset, so the same pair is not
                                ' reported again later.
                                WriteToLog(CInt(objAdors(0)), CStr(objAdors(1)), "ForeignSecurityPrincipal", "GetComputerAuditingPermissions: EnumerateDirectory")
                                objAdors = Nothing
                            End If
                        End If

                        'Process the record set by enumerating the records.
                        If (Not objAdoRecordset Is Nothing) Then
                            'Check whether we are connected to the domain controller or not.
                            If (objAdoRecordset.state) Then
                                ' The loop ends on cancel or at the last record; DoEvents runs
                                ' only when GetInputState reports pending input, which keeps the
                                ' cancel button responsive without yielding on every record.
                                Do While _cancelRequested = False And Not objAdoRecordset.EOF
                                    If (GetInputState()) Then
                                        Application.DoEvents()
                                    End If
                                    ' strCN holds the distinguished name here and is later
                                    ' overwritten with the object's cn.
                                    strCN = CStr(objAdoRecordset("distinguishedName").Value)
                                    'Bind to the Security Principal object returned in the record set to get the required properties.
                                    strPath = "LDAP://" & _hostName & "/" & GetValidDNSegment(CStr(strCN))
                                    ' Cleared so an earlier error does not carry into the checks
                                    ' after the bind.
                                    Err.Clear()
                                    ' Binds with strBindUser but _password; on failure objAdors
                                    ' receives the error pair used below.
                                    If (ADsOpenObject(strPath, strBindUser, _password, objSecurityPrincipal, objAdors)) Then
                                        objProcessingDlg.SetReportItemDescription("Processing: " & objSecurityPrincipal.name)
                                        Err.Clear()
                                        'Set the SECURITY_INFORMATION options to enumarate the security desciptor information.
                                        objSecurityPrincipal.SetOption(AdsOption.ADS_OPTION_SECURITY_MASK, SecurityInformation.ADS_SECURITY_INFO_OWNER Or SecurityInformation.ADS_SECURITY_INFO_DACL Or SecurityInformation.ADS_SECURITY_INFO_SACL Or SecurityInformation.ADS_SECURITY_INFO_GROUP)

                                        'Pre-load properties
                                        Err.Clear()
                                        ' The security mask set just before this makes the cached
                                        ' ntSecurityDescriptor include the SACL; GetInfoEx loads
                                        ' all three attributes in one request.
                                        objSecurityPrincipal.GetInfoEx(New Object() {"cn", "canonicalName", "ntSecurityDescriptor"}, 0)
                                        objADSecurityDescriptor = objSecurityPrincipal.Get("ntSecurityDescriptor")

                                        ' Err.Number here reflects only GetInfoEx and reading the
                                        ' descriptor; if either failed, the object is skipped
                                        ' without a report row.
                                        If (Err.Number = 0) Then
                                            Err.Clear()
                                            'Get the properties of the object.
                                            strCanonicalName = String.Empty
                                            ' If canonicalName cannot be read, the distinguished
                                            ' name from the search is used instead.
                                            strCanonicalName = objSecurityPrincipal.Get("canonicalName")
                                            If (Err.Number <> 0) Then
                                                'Fall back to the distinguished name.
                                                strCanonicalName = objAdoRecordset("distinguishedName").Value
                                            End If

                                            ' The same owner value is copied into every row
                                            ' written for this object.
                                            strOwner = objADSecurityDescriptor.Owner
                                            'Get the System Security Access List
                                            objSystemACL = objADSecurityDescriptor.SystemAcl
                                            ' Scans the SACL and fills dictAce before the entries
                                            ' are described one by one.
                                            bACEPresent = IsCreateOrDeleteRightPresentInACL(objSystemACL, dictAce)

                                            'First collect the comma separated attribute seperated to prepare the permission and the 
                                            'Memebers of the Attribute to prepare the Report.
                                            For Each objADs In objSystemACL
                                                ' Appends zero or more described entries for this
                                                ' ACE to dictFSPDist.
                                                Call BuildAceDescriptions(objADs, dictFSPDist, dictAce)

                                                strCN = String.Empty
                                                ' The cn is read again for each ACE; when ISEmpty
                                                ' reports it empty, the object's name property is
                                                ' used.
                                                strCN = Trim(CStr(objSecurityPrincipal.Get("cn")))
                                                If (ISEmpty(strCN)) Then
                                                    Err.Clear()
                                                    strCN = objSecurityPrincipal.name
                                                End If

                                                'Log the Foreign Security Princiapls in the Database.
                                                Do While (dictFSPDist.Count > 0)
                                                    ' One row is written per described entry, always
                                                    ' from item 0; for example, three entries give three
                                                    ' rows and leave the list empty.
                                                    Err.Clear()
                                                    objAdoTargetRecordset.AddNew()
                                                    objAdoTargetRecordset("Object Name") = strCN
                                                    objAdoTargetRecordset("Fully qualified domain name of object") = strCanonicalName
                                                    objAdoTargetRecordset("Object Type") = "Foreign Security Principals"
                                                    objAdoTargetRecordset("DomainName") = _domainName
                                                    objAdoTargetRecordset("HostName") = _hostName
                                                    objAdoTargetRecordset("Owner") = strOwner
                                                    objAdoTargetRecordset("Name") = dictFSPDist.Item(0).AccountName
                                                    objAdoTargetRecordset("Type") = dictFSPDist.Item(0).ACEType
                                                    objAdoTargetRecordset("Permissions") = dictFSPDist.Item(0).Permission
                                                    objAdoTargetRecordset("Inherited") = dictFSPDist.Item(0).InheritedAce
                                                    objAdoTargetRecordset("Apply To") = dictFSPDist.Item(0).ObjectNameToWhichACEApplies
                                                    objAdoTargetRecordset.Update()

                                                    ' A failed row is logged and CancelUpdate drops the
                                                    ' pending row so the next AddNew starts clean.
                                                    If (Err.Number <> 0) Then
                                                        WriteToLog(Err.Number, Err.Description, "ForeignSecurityPrincipal", GetReportTitle(_reportName))
                                                        objAdoTargetRecordset.CancelUpdate()
                                                    End If
                                                    Err.Clear()

                                                    ' The entry is removed even after a failed write, so
                                                    ' an entry that cannot be saved is dropped and the
                                                    ' loop still ends.
                                                    dictFSPDist.RemoveAt(0)
                                                Loop
                                            Next

                                        End If
                                    Else
                                        ' Records the bind failure with the error pair from
                                        ' ADsOpenObject.
                                        SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strPath, CInt(objAdors(0)), CStr(objAdors(1)), "ForeignSecurityPrincipal", GetReportTitle(_reportName))
                                        If (IsCriticalErrorCode(CInt(objAdors(0))) = True) Then
                                            ' A critical error leaves only the enumeration loop
                                            ' for this container; its recordset is then closed and
                                            ' the next container is tried.
                                            Exit Do
                                        Else
                                            If (Not IsNothing(objAdors)) Then
                                                objAdors = Nothing
                                            End If
                                        End If
                                    End If
                                    ' Runs after a successful object and after a non-critical bind
                                    ' failure alike.
                                    objAdoRecordset.MoveNext()
                                Loop

                                If Not objAdoRecordset Is Nothing Then
                                    ' Closed per container so the next search starts with fresh
                                    ' recordset and connection variables.
                                    CloseRecordset(objAdoRecordset, True)
                                End If

                                If Not objAdoConnection Is Nothing Then
                                    CloseConnection(objAdoConnection)
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End If

        ' Cleared once, after every container has been processed.
        dictAce.Clear()

        ' Repeats the close for paths that skipped the per-container close, such as a search
        ' recordset that was never open.
        CloseRecordset(objAdoRecordset, True)
        CloseConnection(objAdoConnection)

        ' The target table is closed last, after all report rows have been written.
        CloseRecordset(objAdoTargetRecordset, True)
        CloseConnection(objAdoTargetConnection)

        If (Not IsNothing(objAdors)) Then
            objAdors = Nothing
        End If

        ' Drops the references held by the routine's local variables.
        dictFSPDist = Nothing

        objSecurityPrincipal = Nothing
    End Sub

End Class
End Namespace
