' Collects the audit entries of user accounts from Active Directory into a report table, or hands
' user collection to an external COM component. CollectUserAuditing opens the report database and
' searches for users under each entry of TargetNames, using the matching ScopeLevels value. It
' binds to each user, reads its identity attributes and security descriptor, and writes one report
' row for each entry that AppendAceSecurityInfo builds from the system ACL. Entries pass through
' aceList, which is emptied after each ACE, while trustees lasts for the whole run and is cleared
' at the end. LoadUserInfo instead passes the progress dialog's window handles and connection
' settings to a COM object created by ProgID.
Imports System.Runtime.InteropServices
Imports System.DirectoryServices.AccountManagement
Imports System.Management
Imports System.Environment
Imports Microsoft.Win32
Imports System.ComponentModel

Namespace MelteRio
Partial Public Class User

    ''' <summary>
    ''' Runs under On Error Resume Next, so a failing statement is skipped; Err is cleared before
    ''' the calls that matter and Err.Number is checked after them, so an old error is not taken for
    ''' a new one. Failures for one user are logged and the loop moves on, and only a bind error
    ''' that IsCriticalErrorCode flags ends the scan of the current container.
    ''' </summary>
    Private Sub CollectUserAuditing(ByRef sourceName As String, ByRef connectionString As String, ByRef bindUser As String)

        ' With this in place, an exception from any late-bound ADSI or ADO call does not leave the
        ' method; execution falls through to the close calls at the end.
        On Error Resume Next

        Dim ace As Object
        Dim hasCreateDeleteRight As Boolean
        Dim guidBytes As Byte()
        Dim sidBytes As Byte()

        Dim iScope As Short
        Dim iContainer As Short

        ' Passed to IsCreateOrDeleteRightPresentInACL and AppendAceSecurityInfo for every user and
        ' ACE in the run, and only cleared after all containers are done.
        Dim trustees As Dictionary(Of String, ActiveDirectory.AceCache)
        ' Work queue of report entries: AppendAceSecurityInfo adds to it, and the While loop below
        ' writes and removes entries from the front, so it is empty again before the next ACE.
        Dim aceList As List(Of ActiveDirectory.AceEntry)

        Dim objADs As Object = Nothing
        Dim securityDescriptor As Object
        Dim systemAcl As Object

        'create trustee list with full permissions
        aceList = New List(Of ActiveDirectory.AceEntry)
        trustees = New Dictionary(Of String, ActiveDirectory.AceCache)

        Dim objConnection As Object = Nothing
        Dim objRootConnection As Object
        Dim objReportRecordset As Object
        Dim objRecordset As Object = Nothing
        Dim varErrorInfo As Object = Nothing

        Dim bstrPath As String
        Dim bstrCanonical As String
        Dim strObjectGUID As String
        Dim strSDDLSid As String
        Dim strOwner As String
        Dim strCN As String

        objRootConnection = Nothing
        objReportRecordset = Nothing

        Dim pvsLdapfilter As String

        ' Matches user accounts of the person category; the search returns only distinguishedName,
        ' and every other attribute is read later by binding to the object.
        pvsLdapfilter = _
                        "(&(objectCategory=person)(objectClass=user))"

        'progress dialog
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportCategory(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        If ActiveDirectory.AdHelper.OpenConnection(objRootConnection, connectionString) Then

            'create command recordset:
            Dim vpSQLStatement As String
            ' The condition 1=2 is never true, so the recordset opens with the table's columns and
            ' no rows and serves only as the target for AddNew and Update.
            vpSQLStatement = "Select * from " & _tableName & " where 1=2"

            ' A dynamic, optimistic, server-side cursor is used because rows are appended through
            ' the recordset itself rather than by INSERT statements.
            If ActiveDirectory.AdHelper.OpenRecordSet(objReportRecordset, vpSQLStatement, objRootConnection, ActiveDirectory.AdsConstants.CursorType.adOpenDynamic, ActiveDirectory.AdsConstants.LockType.adLockOptimistic, ActiveDirectory.AdsConstants.CursorLocation.adUseServer) Then
                'if there are no results then exit
                If Not IsNothing(TargetNames) Then

                    'from each dns server groups and users will be enumerated
                    For iContainer = 0 To UBound(TargetNames)
                        Dim vpLDAP$
                        vpLDAP = "LDAP://" & _hostName & "/" & ActiveDirectory.AdHelper.GetValidDNSegment(TargetNames(iContainer))


                        ' ScopeLevels is read at the same index as TargetNames, and a scope value
                        ' of 0 is raised to 1 before the search.
                        iScope = ScopeLevels(iContainer)

                        'test for security flag 0
                        If iScope = 0 Then iScope = 1


                        'OpenConnection
                        ActiveDirectory.AdHelper.EnumerateDirectoryPersistAdoRecordset(vpLDAP, UserName, _password, pvsLdapfilter, iScope, "distinguishedName", objConnection, objRecordset, varErrorInfo)

                        ' On failure varErrorInfo carries the error number at index 0 and the
                        ' description at index 1. It is logged and then cleared, so the error is
                        ' not reported again further down.
                        If Not IsNothing(varErrorInfo) Then
                            If Not IsNothing(varErrorInfo) Then
                                ActiveDirectory.AdHelper.WriteToLog(varErrorInfo(0), varErrorInfo(1), "User", "GetUserAuditingPermissions: EnumerateDirectory")
                                varErrorInfo = Nothing
                            End If

                        End If


                        ' A failed search can leave objRecordset as Nothing or closed, so both
                        ' cases are checked before any row is read.
                        If Not (objRecordset Is Nothing) Then
                            If objRecordset.state Then

                                'loop until object count is reached
                                Do While (_stopRequested = False And Not objRecordset.EOF)
                                    ' Window messages are pumped only when input is pending, which
                                    ' keeps the progress dialog and its enabled cancel button
                                    ' responsive without calling DoEvents for every user.
                                    If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                                    ''''''''''''''''''''''''''''
                                    '' REPORT
                                    '''''''''''''''''''''''''''

                                    'get user distinquished name

                                    bstrPath = objRecordset.fields("distinguishedName").Value

                                    ' vpLDAP is reused for the user's own path, so the log
                                    ' messages below report the user path, not the container path.
                                    vpLDAP = "LDAP://" & _hostName & "/" & ActiveDirectory.AdHelper.GetValidDNSegment(bstrPath)

                                    Err.Clear()
                                    ' Binds with bindUser, not the UserName used for the search.
                                    ' On failure varErrorInfo holds the error number at index 0
                                    ' and the description at index 1, which the Else branch reads.
                                    If ActiveDirectory.AdHelper.ADsOpenObject(vpLDAP, bindUser, _password, objADs, varErrorInfo) Then

                                        objProcessingDlg.SetReportItemDescription("Processing: " & objADs.name)

                                        Err.Clear()
                                        ' The mask 15 combines the ADSI owner, group, DACL and
                                        ' SACL flags (1+2+4+8); the SACL flag is what lets
                                        ' securityDescriptor.SystemAcl be read below.
                                        objADs.SetOption(ActiveDirectory.AdsConstants.AdsOption.ADS_OPTION_SECURITY_MASK, 15)

                                        Err.Clear()
                                        'to prevent unnecessary AD call GetInfo
                                        objADs.GetInfoEx(New Object() {"cn", "objectGUID", "objectSID", "canonicalName", "ntSecurityDescriptor"}, 0)
                                        ' Err is checked right after this Get: if the descriptor
                                        ' could not be read, the user is logged in the Else branch
                                        ' and gets no rows.
                                        securityDescriptor = objADs.Get("ntSecurityDescriptor")


                                        'if an error occured, then the caller of the bind function does not have the administrative privilege
                                        '  to access the security descriptor. Advise user and continue
                                        If Err.Number = 0 Then

                                            Err.Clear()
                                            strObjectGUID = String.Empty
                                            guidBytes = objADs.Get("objectGUID")

                                            ' If the GUID read fails, strObjectGUID stays empty
                                            ' and the rows are still written with an empty GUID;
                                            ' the SID below is handled the same way.
                                            If Err.Number = 0 Then
                                                ActiveDirectory.AdHelper.GetStringGUID(guidBytes, strObjectGUID)

                                                If Not IsNothing(guidBytes) Then
                                                    guidBytes = Nothing
                                                End If
                                            End If

                                            Err.Clear()
                                            strSDDLSid = String.Empty
                                            sidBytes = objADs.Get("objectSID")

                                            If Err.Number = 0 Then
                                                ActiveDirectory.AdHelper.GetStringSID(sidBytes, strSDDLSid)

                                                If Not IsNothing(sidBytes) Then
                                                    sidBytes = Nothing
                                                End If
                                            End If


                                            Err.Clear()
                                            bstrCanonical = String.Empty
                                            bstrCanonical = objADs.Get("canonicalName")
                                            ' When canonicalName cannot be read, the distinguished
                                            ' name from the search result goes into the same
                                            ' column, so that column can hold either format.
                                            If Err.Number Then
                                                bstrCanonical = objRecordset.fields("distinguishedName").Value
                                            End If


                                            strOwner = String.Empty
                                            strOwner = securityDescriptor.Owner

                                            ' SystemAcl holds the auditing entries, not the
                                            ' permission entries of the DACL; each of its ACEs is
                                            ' expanded into report rows below.
                                            systemAcl = securityDescriptor.SystemAcl

                                            hasCreateDeleteRight = ActiveDirectory.AdHelper.IsCreateOrDeleteRightPresentInACL(systemAcl, trustees)

                                            ' Each ACE is added to aceList and fully drained
                                            ' before the next one, so rows keep SACL order; a user
                                            ' whose SACL yields no entries gets no rows.
                                            For Each ace In systemAcl

                                                ''''''''''''''''''''''''''''
                                                '' REPORT
                                                '''''''''''''''''''''''''''
                                                AppendAceSecurityInfo(ace, aceList, trustees)

                                                strCN = String.Empty
                                                ' The cn is read again for every ACE. If the read
                                                ' fails, the assignment is skipped and strCN stays
                                                ' empty, so the ISEmpty test falls back to the
                                                ' object's name.
                                                strCN = Trim$(objADs.Get("cn"))

                                                If ActiveDirectory.AdHelper.ISEmpty(strCN) Then
                                                    'object does not have a cn using the adspath
                                                    Err.Clear()
                                                    strCN = objADs.name
                                                End If

                                                ' Each entry gives one row that repeats the object
                                                ' columns. For example, an ACE that adds two entries
                                                ' makes two rows with the same Object Name, GUID and
                                                ' SID but different Name, Type and Permissions.
                                                While aceList.Count > 0

                                                    'add new record
                                                    Err.Clear()
                                                    objReportRecordset.AddNew()

                                                    objReportRecordset.Fields("Object Name").Value = strCN
                                                    objReportRecordset.Fields("Object GUID").Value = strObjectGUID
                                                    objReportRecordset.Fields("Object SID").Value = strSDDLSid
                                                    objReportRecordset.Fields("Fully qualified domain name of object").Value = bstrCanonical
                                                    objReportRecordset.Fields("Object Type").Value = "User"

                                                    'domin
                                                    objReportRecordset.Fields("DomainName").Value = _domainName
                                                    objReportRecordset.Fields("HostName").Value = _hostName
                                                    objReportRecordset.Fields("TargetHostName").Value = _targetHostName

                                                    objReportRecordset.Fields("Owner").Value = strOwner

                                                    objReportRecordset.Fields("Name").Value = aceList(0).AccountName
                                                    objReportRecordset.Fields("Type").Value = aceList(0).ACEType
                                                    objReportRecordset.Fields("Permissions").Value = aceList(0).Permission
                                                    objReportRecordset.Fields("Inherited").Value = aceList(0).InheritedAce
                                                    objReportRecordset.Fields("Apply To").Value = aceList(0).ObjectNameToWhichACEApplies

                                                    objReportRecordset.Update()
                                                    ' A failed Update is logged and cancelled so the
                                                    ' pending row is discarded before the next AddNew.
                                                    ' The entry is removed either way, so a bad entry
                                                    ' cannot make this loop repeat forever.
                                                    If Err.Number Then
                                                        ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "User", GetReportCategory(_reportName))
                                                        objReportRecordset.CancelUpdate()
                                                    End If
                                                    Err.Clear()
                                                    aceList.RemoveAt(0)

                                                End While

                                            Next

                                        Else
                                            ' Logs the user's path with the error, then clears Err
                                            ' so it does not carry into the next user's checks.
                                            ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "User", "GetUserAuditingPermissions: " & vpLDAP)
                                            Err.Clear()
                                        End If
                                    Else
                                        'cannot bind to object -- most likely depreciated object.
                                        ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & vpLDAP, varErrorInfo(0), varErrorInfo(1), "User", GetReportCategory(_reportName))
                                        ' A critical bind error ends only this container's Do
                                        ' loop: the recordset and connection are still closed
                                        ' below, and the For loop goes on to the next TargetNames
                                        ' entry. For other errors the user is skipped and MoveNext
                                        ' advances.
                                        If ActiveDirectory.AdHelper.IsCriticalErrorCode(varErrorInfo(0)) Then Exit Do
                                        If Not (IsNothing(varErrorInfo)) Then varErrorInfo = Nothing
                                    End If

                                    ' MoveNext runs for both successful and failed users, so an
                                    ' object that cannot be read does not stall the loop.
                                    objRecordset.MoveNext()

                                    'END OF REPORTING
                                Loop

                                ' Closing here releases the search for this container before the
                                ' next container opens new objects into the same variables.
                                If Not (objRecordset Is Nothing) Then
                                    ActiveDirectory.AdHelper.CloseRecordset(objRecordset, True)
                                End If

                                If Not (objConnection Is Nothing) Then
                                    ActiveDirectory.AdHelper.CloseConnection(objConnection)
                                End If
                            End If
                        End If

                    Next

                End If


            End If

        End If

        ' The close calls below repeat the ones in the loop. They release anything the loop left
        ' open, such as a search recordset that was never open, along with the report recordset
        ' and root connection opened first, all under On Error Resume Next.
        trustees.Clear()

        ActiveDirectory.AdHelper.CloseRecordset(objRecordset, True)
        ActiveDirectory.AdHelper.CloseConnection(objConnection)
        ActiveDirectory.AdHelper.CloseRecordset(objReportRecordset, True)
        ActiveDirectory.AdHelper.CloseConnection(objRootConnection)


        If Not (IsNothing(varErrorInfo)) Then
            varErrorInfo = Nothing
        End If


        If Not IsNothing(guidBytes) Then guidBytes = Nothing
        If Not IsNothing(sidBytes) Then sidBytes = Nothing

        aceList = Nothing

        objADs = Nothing

    End Sub

    ''' <summary>
    ''' Passes user collection to the COM class created by ProgID, handing it the host, domain,
    ''' credentials, report and class names, the report database path and the progress dialog's
    ''' window handles.
    ''' </summary>
    Private Sub LoadUserInfo(ByVal reportDbPath As String, ByVal userName As String)
        ' Any error jumps to UserError, which shows the message and resumes at UserExit, so the
        ' COM object reference is released on both paths.
        On Error GoTo UserError

        Dim objADInfo As Object

        Dim HWNDDialog As Integer
        Dim HWNDCancelButton As Integer

        Dim HWNDNameIndicator As Integer
        Dim HWNDItemIndicator As Integer

        ' These are raw window handles of the dialog and its controls, passed as integers across
        ' the COM boundary so the external component can reach the dialog directly.
        HWNDDialog = objProcessingDlg.GetCancelDialogHWND
        HWNDCancelButton = objProcessingDlg.GetCancelButtonHWND

        HWNDNameIndicator = objProcessingDlg.GetReportNameIndicatorHWND
        HWNDItemIndicator = objProcessingDlg.GetReportItemIndicatorHWND

        objADInfo = CreateObject("EVRENO60Support.ADInfo")

        ' The component's error log file name is set before the collection call.
        objADInfo.ErrorLogFileName = ErrorLogFile2
        objADInfo.GetADUserInfo(_hostName, _domainName, Account, _password, _reportName, _className, ReportDatabasePath, HWNDDialog, HWNDNameIndicator, HWNDItemIndicator, HWNDCancelButton)

UserExit:
        ' release the object
        objADInfo = Nothing

        Exit Sub

UserError:
        ' On this path errors are shown in a modal message box rather than written to the log, so
        ' the user must dismiss it before execution goes on.
        MsgBox(Err.Description, , "GetUserDeletedObjects - Error")
        Resume UserExit

    End Sub


End Class
End Namespace
