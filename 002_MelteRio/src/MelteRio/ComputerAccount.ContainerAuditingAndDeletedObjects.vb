' Collects two computer-account reports for the configured domain. The first walks each listed
' container through an LDAP enumeration, binds to every computer found, reads its security
' descriptor and adds one report-table row per queued create/delete entry. The second hands
' deleted-object collection to an external COM component, passing it the processing dialog's
' window handles. Both share the class's connection fields (_hostName, _domainName, _password,
' _reportName), report through objProcessingDlg and log failures with AdHelper.WriteToLog. The
' first stops early when _cancelRequested is set.
Namespace MelteRio
Partial Public Class ComputerAccount

    ''' <summary>
    ''' Enumeration uses _userName, but each computer is bound with strUserName. Under On Error
    ''' Resume Next, failures never leave the method, so results depend on the Err.Clear and
    ''' Err.Number pairs placed around risky calls.
    ''' </summary>
    Private Sub GetComputerAuditingPermissions(ByRef strEnumDBName As String, ByRef strReportDBName As String, ByRef strUserName As String)

        ' Any runtime error continues at the next statement, so each Err.Number check must be
        ' preceded by Err.Clear or it may see an older error.
        On Error Resume Next

        Dim objConn As Object
        Dim objRs As Object
        Dim objInnerConn As Object
        Dim objInnerRs As Object
        Dim k As Short
        Dim intFilter As Short
        Dim strADsPath As String
        Dim strSearchFilter As String
        Dim objComputer As Object = Nothing
        Dim strSqlText As String
        Dim objErrInfo As Object = Nothing

        Dim sdDescriptor As Object
        Dim objDACL As Object
        Dim binIsCreateDeletePresent As Boolean
        ' Work queue that CollectAceSecurityInfo fills and the inner While loop drains, one report
        ' row per entry.
        Dim objCreateDeletePermissions As List(Of ActiveDirectory.AceEntry)
        ' ACE cache kept across every computer and container in this call, cleared only at the
        ' end.
        Dim objAllACEs As Dictionary(Of String, ActiveDirectory.AceCache)
        Dim objACE As Object
        Dim strADUserName As String
        Dim strDistinguishedName As String

        Dim strCanonicalName As String
        Dim strOwner As String

        objConn = Nothing
        objRs = Nothing

        objInnerConn = Nothing
        objInnerRs = Nothing

        strSearchFilter = "(objectCategory=Computer)"

        objCreateDeletePermissions = New List(Of ActiveDirectory.AceEntry)
        objAllACEs = New Dictionary(Of String, ActiveDirectory.AceCache)

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        'Open output recordset
        If (ActiveDirectory.AdHelper.OpenConnection(objInnerConn, strReportDBName)) Then

            ' The always-false condition opens an empty recordset with the table's columns, so
            ' rows can be appended without loading existing data.
            strSqlText = "Select * from " & _tableName & " where 1=2"

            ' A dynamic, optimistic, server-side cursor lets AddNew/Update write rows straight to
            ' the report table.
            If (ActiveDirectory.AdHelper.OpenRecordSet(objInnerRs, strSqlText, objInnerConn, ActiveDirectory.AdsConstants.CursorType.adOpenDynamic, ActiveDirectory.AdsConstants.LockType.adLockOptimistic, ActiveDirectory.AdsConstants.CursorLocation.adUseServer)) Then

                If (Not IsNothing(_containerDnList)) Then

                    ' One enumeration per container; _containerDnList is indexed from 0 to its
                    ' upper bound.
                    For k = 0 To UBound(_containerDnList)

                        strADsPath = "LDAP://" & _hostName & "/" & ActiveDirectory.AdHelper.GetValidDNSegment(_containerDnList(k))

                        ' _containerEnumLevel is read with the same index as _containerDnList, so
                        ' both arrays must line up. A level of 0 is treated as 1.
                        intFilter = _containerEnumLevel(k)
                        If (intFilter = 0) Then intFilter = 1

                        'Enumerate the directory
                        Call ActiveDirectory.AdHelper.EnumerateDirectoryPersistAdoRecordset(strADsPath, _userName, _password, strSearchFilter, intFilter, "distinguishedName", objConn, objRs, objErrInfo)

                        'Log the result of the request in the ADAudit.err file...
                        If (Not IsNothing(objErrInfo)) Then

                            If (Not IsNothing(objErrInfo)) Then
                                ' Elements 0 and 1 fill the same slots as Err.Number and
                                ' Err.Description in other WriteToLog calls; clearing afterwards
                                ' keeps the next container from logging it again.
                                ActiveDirectory.AdHelper.WriteToLog(objErrInfo(0), objErrInfo(1), "ComputerAccount", "GetComputerAuditingPermissions: EnumerateDirectory")
                                objErrInfo = Nothing
                            End If
                        End If

                        If (objRs IsNot Nothing) Then

                            ' A recordset that did not end up open is skipped, together with its
                            ' close calls below.
                            If (objRs.state) Then

                                ' Cancellation is checked once per computer, so the current
                                ' computer's rows finish before the loop stops.
                                While (Not _cancelRequested And Not objRs.EOF)

                                    ' DoEvents runs only when input is pending, keeping the Cancel
                                    ' button responsive without pumping messages on every row.
                                    If (ActiveDirectory.AdsConstants.GetInputState() <> 0) Then
                                        System.Windows.Forms.Application.DoEvents()
                                    End If

                                    strDistinguishedName = objRs("distinguishedName").Value

                                    'bind to the computer directory object to get the current properties...
                                    strADsPath = "LDAP://" & _hostName & "/" & ActiveDirectory.AdHelper.GetValidDNSegment(strDistinguishedName)

                                    ' Clearing here keeps an error left from the previous computer
                                    ' from affecting this bind.
                                    Err.Clear()
                                    If (ActiveDirectory.AdHelper.ADsOpenObject(strADsPath, strUserName, _password, objComputer, objErrInfo)) Then

                                        objProcessingDlg.SetReportItemDescription("Processing: " & objComputer.name)

                                        Err.Clear()
                                        ' The security mask asks ADSI to include the SACL, owner,
                                        ' group and DACL when ntSecurityDescriptor is read.
                                        objComputer.SetOption(ActiveDirectory.AdsConstants.AdsOption.ADS_OPTION_SECURITY_MASK, ActiveDirectory.AdsConstants.SecurityInformation.ADS_SECURITY_INFO_SACL Or ActiveDirectory.AdsConstants.SecurityInformation.ADS_SECURITY_INFO_OWNER Or ActiveDirectory.AdsConstants.SecurityInformation.ADS_SECURITY_INFO_GROUP Or ActiveDirectory.AdsConstants.SecurityInformation.ADS_SECURITY_INFO_DACL)

                                        Err.Clear()
                                        ' Loads the three attributes into the property cache so
                                        ' the following Get calls read them from there.
                                        objComputer.GetInfoEx(New Object() {"cn", "ntSecurityDescriptor", "canonicalName"}, 0)

                                        'Get the Computer security descriptor
                                        sdDescriptor = objComputer.Get("ntSecurityDescriptor")

                                        ' Errors from GetInfoEx or this Get both land here, since
                                        ' Err was cleared before GetInfoEx; a computer whose
                                        ' descriptor cannot be read writes no rows.
                                        If (Err.Number = 0) Then

                                            'Get the Canonical Name
                                            Err.Clear()
                                            strCanonicalName = String.Empty
                                            strCanonicalName = objComputer.Get("canonicalName")
                                            ' Falls back to the distinguished name, e.g.
                                            ' "CN=PC1,OU=Sales,DC=corp,DC=local", when
                                            ' canonicalName cannot be read.
                                            If (Err.Number <> 0) Then strCanonicalName = objRs("distinguishedName").Value

                                            strOwner = String.Empty
                                            strOwner = sdDescriptor.Owner

                                            ' SystemAcl is the SACL, the audit entries, even
                                            ' though the variable name says DACL.
                                            objDACL = sdDescriptor.SystemAcl

                                            binIsCreateDeletePresent = ActiveDirectory.AdHelper.IsCreateOrDeleteRightPresentInACL(objDACL, objAllACEs)

                                            ' Each ACE is passed to CollectAceSecurityInfo, and
                                            ' whatever it queues is written before the next ACE is
                                            ' processed.
                                            For Each objACE In objDACL

                                                CollectAceSecurityInfo(objACE, objCreateDeletePermissions, objAllACEs)

                                                Err.Clear()
                                                strADUserName = String.Empty
                                                ' cn is read on every ACE pass; if it comes back
                                                ' empty, the ADSI name property is used instead and
                                                ' the error from the failed read is cleared.
                                                strADUserName = objComputer.Get("cn")
                                                If (ActiveDirectory.AdHelper.ISEmpty(strADUserName)) Then
                                                    Err.Clear()
                                                    strADUserName = objComputer.name
                                                End If

                                                ' Always writes the head entry and then removes it,
                                                ' so two queued entries give two rows and an empty
                                                ' queue.
                                                While (objCreateDeletePermissions.Count > 0)

                                                    Err.Clear()
                                                    objInnerRs.AddNew()
                                                    objInnerRs("Object Name") = strADUserName
                                                    objInnerRs("Fully qualified domain name of object") = strCanonicalName
                                                    objInnerRs("Object Type") = "Computer"
                                                    objInnerRs("DomainName") = _domainName
                                                    objInnerRs("HostName") = _hostName
                                                    objInnerRs("Owner") = strOwner
                                                    objInnerRs("Name") = objCreateDeletePermissions(0).AccountName
                                                    objInnerRs("Type") = objCreateDeletePermissions(0).ACEType
                                                    objInnerRs("Permissions") = objCreateDeletePermissions(0).Permission
                                                    objInnerRs("Inherited") = objCreateDeletePermissions(0).InheritedAce
                                                    objInnerRs("Apply To") = objCreateDeletePermissions(0).ObjectNameToWhichACEApplies
                                                    objInnerRs.Update()

                                                    ' Any failed field assignment or Update is logged,
                                                    ' and CancelUpdate drops the pending row so the next
                                                    ' AddNew starts clean.
                                                    If (Err.Number <> 0) Then

                                                        'Log the error message in the Audit.err file...
                                                        ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "ComputerAccount", GetReportTitle(_reportName))

                                                        objInnerRs.CancelUpdate()
                                                    End If

                                                    Err.Clear()
                                                    ' Removal also follows a failed write, so a bad
                                                    ' entry is dropped instead of retried endlessly.
                                                    objCreateDeletePermissions.RemoveAt(0)

                                                End While
                                            Next
                                        End If
                                    Else

                                        'Log the error message in the ADAudit.err file...
                                        ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strADsPath, objErrInfo(0), objErrInfo(1), "ComputerAccount", GetReportTitle(_reportName))
                                        ' A critical bind error ends the row loop for this
                                        ' container; other bind errors are cleared and the next
                                        ' computer is tried.
                                        If (ActiveDirectory.AdHelper.IsCriticalErrorCode(objErrInfo(0))) Then
                                            Exit While
                                        Else
                                            If (Not (IsNothing(objErrInfo))) Then
                                                objErrInfo = Nothing
                                            End If
                                        End If
                                    End If

                                    ' Also runs after a failed bind, so one unreachable computer
                                    ' does not stall the loop.
                                    objRs.MoveNext()

                                End While

                                ' Closing per container frees objRs and objConn before the next
                                ' enumeration fills them again.
                                If (Not (objRs Is Nothing)) Then
                                    ActiveDirectory.AdHelper.CloseRecordset(objRs, True)
                                End If

                                If (Not (objConn Is Nothing)) Then
                                    ActiveDirectory.AdHelper.CloseConnection(objConn)
                                End If

                            End If

                        End If

                    Next

                End If

            End If

        End If

        objAllACEs.Clear()

        ' Repeats the close for paths that exit early; any error from closing an object already
        ' closed is ignored under Resume Next.
        ActiveDirectory.AdHelper.CloseRecordset(objRs, True)
        ActiveDirectory.AdHelper.CloseConnection(objConn)

        ActiveDirectory.AdHelper.CloseRecordset(objInnerRs, True)
        ActiveDirectory.AdHelper.CloseConnection(objInnerConn)

        If (Not IsNothing(objErrInfo)) Then
            objErrInfo = Nothing
        End If

        objCreateDeletePermissions = Nothing
        objComputer = Nothing

    End Sub

    ''' <summary>
    ''' Collection happens inside the late-bound component. The arguments come from class fields
    ''' such as _connectAsUser and _reportDbName, not from this method's two parameters.
    ''' </summary>
    Private Sub GetComputerDeletedObjects(ByVal strReportDBName As String, ByVal strUserName As String)

        ' Any error jumps to ProcError, is logged, and resumes at ProcExit so the component
        ' reference is still released.
        On Error GoTo ProcError

        Dim intCancelDialogHandle As Integer
        Dim intCancelButtonHandle As Integer
        Dim intReportNameIndicatorHandle As Integer
        Dim intReportItemIndicatorHandle As Integer

        Dim objADInfo As Object

        ' The four handles let the component update the dialog's labels and watch its Cancel
        ' button.
        intCancelDialogHandle = objProcessingDlg.GetCancelDialogHWND()
        intCancelButtonHandle = objProcessingDlg.GetCancelButtonHWND()
        intReportNameIndicatorHandle = objProcessingDlg.GetReportNameIndicatorHWND()
        intReportItemIndicatorHandle = objProcessingDlg.GetReportItemIndicatorHWND()

        ' Fails, and goes to ProcError, if the ProgID is not registered on the machine.
        objADInfo = CreateObject("EVRENO60Support.ADInfo")

        ' Set before the call so the component writes its errors to the same log file as this
        ' class.
        objADInfo.ErrorLogFileName = _errorLogFile

        objADInfo.GetADComputerInfo(_hostName, _
            _domainName, _
            _connectAsUser, _
            _password, _
            _reportName, _
            _className, _
            _reportDbName, _
            intCancelDialogHandle, _
            intReportNameIndicatorHandle, _
            intReportItemIndicatorHandle, _
            intCancelButtonHandle)

ProcExit:
        objADInfo = Nothing
        Exit Sub

ProcError:
        ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "ComputerAccount", "GetComputerDeletedObjects")
        Resume ProcExit

    End Sub

End Class

End Namespace
