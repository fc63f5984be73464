' Builds a security report for every msDS-PasswordSettings object found under the configured
' containers and writes rows into the report database table. It first opens the report connection
' and an empty updatable recordset on the report table. Then it enumerates matching objects in
' each container and binds to each one to read its owner and DACL. Each ACE is passed to
' ProcessAce, which fills a shared list that is drained into report rows. Errors are handled
' through On Error Resume Next with explicit Err checks, and every path ends at CleanupAndExit,
' which releases the recordsets and connections.
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class PasswordSettingsObject

#Region "Internal Variables"

    '*
    '* Used to identify which domain the report is being run against
    '*

    '*
    '* Name of the host in the selected domain
    '*

#End Region


#Region "GeneratePasswordSettingsReport"

    '**************************************************************************
    '*
    '* NAME: CollectContainerSecurity
    '* This sub routine generates a report on the defined Password Settings.
    '*        These are stored in the msDS-PasswordSettings objects.
    '*
    '* INPUT:    strEnumDbName - AD enumeration database (not read)
    '*           strReportDbName - report database
    '*           strUserName - Credentials to log on and read AD
    '*
    '* OUTPUT:   None
    '*
    '* RETURN:   None
    '*
    '* NOTES:
    '*
    '****************************************************************************

    Private Sub CollectContainerSecurity(ByRef strEnumDbName As String, ByRef strReportDbName As String, ByRef strUserName As String)
        ' Failures do not stop execution, so the code clears Err before a risky call and tests
        ' Err.Number after it; an unchecked failure simply leaves the variable with its earlier
        ' value.
        On Error Resume Next
        '*
        '* Ado variables
        '*
        Dim RsPasswordSettingsObjects As Object = Nothing
        Dim RsPasswordSettingsReport As Object
        Dim iScope As Short

        Dim strPath As String
        Dim strObjectCanonicalName As String
        Dim strObjectName As String
        Dim strLDAPQueryString As String
        Dim strOwner As String

        Dim aceDACL As Object
        Dim CurrentACE As Object
        Dim blnHasPermissions As Boolean

        Dim objEnumAdoConnection As Object = Nothing
        Dim objectEntryPasswordSettingsObjects As Object
        Dim objectCN As String

        Dim LocalDaclDictionary As Dictionary(Of String, UserRightsEntry)

        Dim deEntry As Object

        Dim arrDisplayAttribute As Object = Nothing

        Dim strSelect As String

        'Used to perform general tasks
        Dim objReportAdoConnection As Object

        objReportAdoConnection = Nothing
        RsPasswordSettingsReport = Nothing

        'LDAP filter to find all Password Settings objects.
        strLDAPQueryString = "(objectClass=msDS-PasswordSettings)"

        Dim liAceCollection As New List(Of AccessControlEntry) 'Used in processing primarily

        LocalDaclDictionary = New Dictionary(Of String, UserRightsEntry)

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        ' If the report database cannot be opened, nothing is enumerated and control jumps
        ' straight to cleanup.
        If (Not DirectoryUtilities.OpenConnection(objReportAdoConnection, strReportDbName)) Then

            GoTo CleanupAndExit

        End If

        ' The condition 1=2 matches no rows, so the recordset carries only the table schema and
        ' serves as a cursor for AddNew/Update.
        strSelect = "Select * from " & _tableName & " where 1=2"

        If (Not DirectoryUtilities.OpenRecordSet(RsPasswordSettingsReport, strSelect, objReportAdoConnection, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer)) Then

            GoTo CleanupAndExit

        End If

        If IsNothing(_containerDnList) = False Then
            ' _containerDnList and _containerEnumLevel are parallel arrays read with the same index.
            For index As Short = 0 To UBound(_containerDnList)
                ' The path joins the host with the container DN after it passes through
                ' GetValidDNSegment; the same strPath variable is reused later for each object's
                ' bind path.
                strPath = "LDAP://" & _hostName & "/" & DirectoryUtilities.GetValidDNSegment(_containerDnList(index))
                iScope = _containerEnumLevel(index)
                ' A level of 0 is raised to 1, so a container listed with level 0 is searched with
                ' scope 1; other levels pass through unchanged.
                If (iScope = 0) Then
                    iScope = 1
                End If
                ' On success this fills RsPasswordSettingsObjects and objEnumAdoConnection; on
                ' failure arrDisplayAttribute receives the error, read below as element 0 (number)
                ' and element 1 (description).
                DirectoryUtilities.EnumerateDirectoryPersistAdoRecordset(strPath, _bindUserName, _password, strLDAPQueryString, iScope, "distinguishedName", objEnumAdoConnection, RsPasswordSettingsObjects, arrDisplayAttribute)
                If IsNothing(arrDisplayAttribute) = False Then
                    If IsNothing(arrDisplayAttribute) = False Then
                        ' The error is logged and the array reset so a later check does not report
                        ' the same failure again.
                        DirectoryUtilities.WriteToLog(arrDisplayAttribute(0), arrDisplayAttribute(1), "PasswordSettingsObject", "GetComputerSecurityPermissions: EnumerateDirectory")
                        arrDisplayAttribute = Nothing
                    End If
                End If

                If (Not RsPasswordSettingsObjects Is Nothing) Then
                    ' A nonzero state means the recordset is open; otherwise this container is
                    ' skipped.
                    If (RsPasswordSettingsObjects.state) Then
                        ' The loop ends at end of recordset or as soon as a stop is requested,
                        ' leaving later objects unprocessed.
                        Do While (Not _stopRequested And Not RsPasswordSettingsObjects.EOF)

                            ' Pending input is pumped between objects so the dialog, whose cancel
                            ' button was enabled above, stays responsive during long enumerations.
                            If (DirectoryConstants.GetInputState()) Then
                                System.Windows.Forms.Application.DoEvents()
                            End If

                            objectCN = RsPasswordSettingsObjects("distinguishedName").Value

                            strPath = "LDAP://" & _hostName & "/" & objectCN

                            Err.Clear()
                            ' The object bind uses strUserName, while the container enumeration
                            ' above used _bindUserName.
                            If (DirectoryUtilities.ADsOpenObject(strPath, strUserName, _password, objectEntryPasswordSettingsObjects, arrDisplayAttribute) = True) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & objectEntryPasswordSettingsObjects.name)

                                '
                                ' cn is also important to this report since there is
                                ' special handling for CN entries
                                '
                                Err.Clear()
                                ' Loads the three attributes into the property cache in one
                                ' request before the Get calls below read them.
                                objectEntryPasswordSettingsObjects.GetInfoEx(New Object(2) {"cn", "canonicalName", "ntSecurityDescriptor"}, 0)

                                Err.Clear()
                                deEntry = objectEntryPasswordSettingsObjects.Get("ntSecurityDescriptor")
                                ' If the security descriptor cannot be read, the object produces
                                ' no report rows.
                                If (Err.Number = 0) Then
                                    Err.Clear()
                                    ' Resetting first keeps a previous object's value from
                                    ' surviving a failed Get, since errors do not interrupt
                                    ' execution.
                                    strObjectCanonicalName = String.Empty
                                    strObjectCanonicalName = objectEntryPasswordSettingsObjects.Get("canonicalName")

                                    ' When canonicalName is unavailable, the distinguished name
                                    ' from the enumeration recordset is reported instead.
                                    If (Err.Number <> 0) Then
                                        strObjectCanonicalName = RsPasswordSettingsObjects("distinguishedName").Value
                                    End If

                                    strOwner = String.Empty
                                    strOwner = deEntry.Owner
                                    aceDACL = deEntry.DiscretionaryAcl

                                    ' LocalDaclDictionary is shared with ProcessAce and cleared
                                    ' only at cleanup, so its contents build up across all objects
                                    ' and containers.
                                    blnHasPermissions = DirectoryUtilities.IsCreateOrDeleteRightPresentInACL(aceDACL, LocalDaclDictionary)

                                    ' Rows are written per ACE: each ACE goes to ProcessAce, and
                                    ' the list is emptied before the next ACE is handled.
                                    For Each CurrentACE In aceDACL

                                        ProcessAce(CurrentACE, liAceCollection, LocalDaclDictionary)

                                        strObjectName = String.Empty
                                        ' The object name is read again for every ACE, but the
                                        ' value is the same each time.
                                        strObjectName = Trim(objectEntryPasswordSettingsObjects.Get("cn"))

                                        ' An empty cn falls back to the ADSI name of the object.
                                        If (DirectoryUtilities.ISEmpty(strObjectName)) Then
                                            Err.Clear()
                                            strObjectName = objectEntryPasswordSettingsObjects.name
                                        End If

                                        '
                                        ' Flush any permissions.
                                        '
                                        While liAceCollection.Count > 0

                                            Err.Clear()

                                            ' Each row copies the object-level values and takes
                                            ' its ACE fields from the first list entry.
                                            RsPasswordSettingsReport.AddNew()

                                            RsPasswordSettingsReport("Object Name") = strObjectName
                                            RsPasswordSettingsReport("Fully qualified domain name of object") = strObjectCanonicalName
                                            RsPasswordSettingsReport("Object Type") = "Password Settings Object"
                                            RsPasswordSettingsReport("DomainName") = _domainName
                                            RsPasswordSettingsReport("HostName") = _hostName
                                            RsPasswordSettingsReport("Owner") = strOwner
                                            RsPasswordSettingsReport("Name") = liAceCollection.Item(0).AccountName
                                            RsPasswordSettingsReport("Type") = liAceCollection.Item(0).ACEType
                                            RsPasswordSettingsReport("Permissions") = liAceCollection.Item(0).Permission
                                            RsPasswordSettingsReport("Inherited") = liAceCollection.Item(0).InheritedAce
                                            RsPasswordSettingsReport("Apply To") = liAceCollection.Item(0).ObjectNameToWhichACEApplies
                                            RsPasswordSettingsReport.Update()

                                            ' A failed row is logged and its pending edit
                                            ' cancelled, so the next AddNew starts from a clean
                                            ' record.
                                            If Err.Number <> 0 Then
                                                DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "PasswordSettingsObject", GetReportTitle(_reportName))
                                                '*
                                                '* The recordset had an error, clear it out.
                                                '*
                                                RsPasswordSettingsReport.CancelUpdate()
                                            End If

                                            Err.Clear()
                                            ' The entry is removed whether or not its row was
                                            ' saved, so a failing row cannot make this loop repeat
                                            ' forever.
                                            liAceCollection.RemoveAt(0)

                                        End While

                                    Next

                                End If

                            Else

                                ' A bind failure is recorded with the error number and description
                                ' from the bind call.
                                DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strPath, arrDisplayAttribute(0), arrDisplayAttribute(1), "PasswordSettingsObject", GetReportTitle(_reportName))
                                ' A critical error ends processing of this container's remaining
                                ' objects, but the enumeration resources are still closed and the
                                ' next container is still tried.
                                If (DirectoryUtilities.IsCriticalErrorCode(arrDisplayAttribute(0))) Then
                                    Exit Do
                                End If

                                If (Not IsNothing(arrDisplayAttribute)) Then
                                    arrDisplayAttribute = Nothing
                                End If

                            End If

                            RsPasswordSettingsObjects.MoveNext()

                        Loop

                        ' The enumeration recordset and connection are closed after each container
                        ' because the next enumeration call fills the same variables again.
                        If (Not RsPasswordSettingsObjects Is Nothing) Then
                            DirectoryUtilities.CloseRecordset(RsPasswordSettingsObjects, True)
                        End If

                        If (Not objEnumAdoConnection Is Nothing) Then
                            DirectoryUtilities.CloseConnection(objEnumAdoConnection)
                        End If
                    End If
                End If
            Next
        End If

' Reached after all containers are done, or directly when the report connection or recordset could
' not be opened.
CleanupAndExit:

        ' Clearing the dictionary drops the rights data gathered over the whole run.
        LocalDaclDictionary.Clear()

        DirectoryUtilities.CloseRecordset(RsPasswordSettingsObjects, True)
        DirectoryUtilities.CloseConnection(objEnumAdoConnection)

        DirectoryUtilities.CloseRecordset(RsPasswordSettingsReport, True)
        DirectoryUtilities.CloseConnection(objReportAdoConnection)

        If (Not IsNothing(arrDisplayAttribute)) Then
            arrDisplayAttribute = Nothing
        End If

        liAceCollection = Nothing

        objectEntryPasswordSettingsObjects = Nothing

    End Sub
#End Region

End Class
End Namespace
