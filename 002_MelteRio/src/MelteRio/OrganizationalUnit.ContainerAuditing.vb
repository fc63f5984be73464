' Writes one report row for each entry that AppendAceSecurityInfo adds while walking the system
' ACL of each organizational unit found under the configured containers. Each container DN is
' searched with its matching scope. Each OU found is then bound by distinguished name, and its
' owner, canonical name and SACL are read from the security descriptor. Rows go into an output
' recordset opened on _tableName in the report database. The ACE list and the dictionary passed to
' both ACL helpers are shared across every OU of the call, and the dictionary is cleared only at
' the end. Progress and cancellation pass through objProcessingDlg and _isCancelled.
Option Strict Off
Option Explicit On

Imports EVRENOManager60
Imports System.Windows.Forms
Imports MelteRio.ActiveDirectory

Namespace MelteRio
Partial Public Class OrganizationalUnit

    Private Sub ReportOuAuditing(ByRef strEnumDbName As String, ByRef strReportDbName As String, ByRef strUserName As String)
        ' With On Error Resume Next, failing COM and ADO calls do not throw. Each step therefore
        ' clears Err first and checks Err.Number afterwards, so leaving out a Clear would let an
        ' older error be read as a new one.
        On Error Resume Next

        Dim strObjectPath As String
        Dim objAce As Object
        Dim varObjSysACL As Object
        Dim objOU As Object = Nothing
        Dim objSecurity As Object
        Dim varADOConnection As Object = Nothing
        Dim varADORecordsetOutput As Object = Nothing
        Dim blnIsCreateOrDeleteRightPresent As Boolean
        Dim varErrorInfo As Object = Nothing
        Dim strGroupOrUserName As String
        Dim strOUDistinguishedName As String
        Dim strOUCanonicalName As String
        Dim strOUName As String
        Dim strFilter As String
        Dim strSQL As String
        Dim varADOConnection_Search As Object = Nothing
        Dim varADORecordset_Search As Object = Nothing
        Dim nContainer As Short
        Dim nScope As Short

        Dim objDictCreateOrDeleteRightGroupesOrUsersACEs As Dictionary(Of String, AceCache)
        Dim colCreateOrDeleteACEsForAcl As List(Of AceEntry)

        ' Limits the directory search to organizational units. Only distinguishedName is
        ' requested, because each OU is bound afterwards to read its security descriptor.
        strFilter = "(objectCategory=organizationalUnit)"

        ' Work list that AppendAceSecurityInfo fills for the current ACE. It is drained into
        ' output rows straight away, so it is empty again before the next ACE.
        colCreateOrDeleteACEsForAcl = New List(Of AceEntry)

        ' Passed to IsCreateOrDeleteRightPresentInACL and AppendAceSecurityInfo. It is kept across
        ' every OU and container of this call and cleared once, after all containers are done.
        objDictCreateOrDeleteRightGroupesOrUsersACEs = New Dictionary(Of String, AceCache)

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")

        ' Cancel sets _isCancelled, which is tested before each OU record. Later containers are
        ' still searched, but no further OU is processed.
        objProcessingDlg.EnableCancelButton(True)

        If (OpenConnection(varADOConnection, strReportDbName)) Then
            ' The condition 1=2 matches no row, so the recordset carries only the table's columns
            ' and is used purely for AddNew and Update.
            strSQL = "Select * from " & _tableName & " where 1=2"
            ' A dynamic, optimistic, server-side cursor lets each row be added and committed on
            ' its own with Update.
            If (OpenRecordSet(varADORecordsetOutput, strSQL, varADOConnection, AdsConstants.CursorType.adOpenDynamic, AdsConstants.LockType.adLockOptimistic, AdsConstants.CursorLocation.adUseServer)) Then
                If (Not IsNothing(_containerDnList)) Then
                    ' _containerDnList and _containerEnumLevel are read by the same index, so
                    ' their bounds must match. For example, index 1 searches the second container
                    ' with the second scope value.
                    For nContainer = 0 To UBound(_containerDnList)
                        strObjectPath = "LDAP://" & _hostName & "/" & GetValidDNSegment(_containerDnList(nContainer))
                        nScope = _containerEnumLevel(nContainer)
                        EnumerateDirectoryPersistAdoRecordset(strObjectPath, _userName, _password, strFilter, nScope, "distinguishedName", varADOConnection_Search, varADORecordset_Search, varErrorInfo)

                        ' A non-Nothing varErrorInfo here means the enumeration reported an error as
                        ' code and description. It is reset because the bind below reuses it for
                        ' its own error.
                        If (Not IsNothing(varErrorInfo)) Then
                            If (Not IsNothing(varErrorInfo)) Then
                                WriteToLog(varErrorInfo(0), varErrorInfo(1), "OrganizationalUnit", "GetSecurityPermissions: EnumerateDirectory")
                                varErrorInfo = Nothing
                            End If
                        End If
                        If (Not (varADORecordset_Search Is Nothing)) Then
                            ' The state is nonzero only for an open recordset. When the
                            ' enumeration left it closed, the container is skipped with no rows.
                            If (varADORecordset_Search.state) Then
                                Do While (Not _isCancelled) And (Not varADORecordset_Search.EOF)
                                    ' Pumps the message queue only when input is pending. This
                                    ' keeps the dialog and its Cancel button responsive without
                                    ' calling DoEvents for every record.
                                    If AdsConstants.GetInputState() <> 0 Then
                                        System.Windows.Forms.Application.DoEvents()
                                    End If

                                    strOUDistinguishedName = varADORecordset_Search("distinguishedName").Value

                                    strObjectPath = "LDAP://" & _hostName & "/" & GetValidDNSegment(strOUDistinguishedName)

                                    Err.Clear()
                                    If (ADsOpenObject(strObjectPath, strUserName, _password, objOU, varErrorInfo)) Then

                                        objProcessingDlg.SetReportItemDescription("Processing: " & objOU.OU)

                                        Err.Clear()
                                        ' The mask asks for the SACL along with owner, group and
                                        ' DACL. Without SACL in the mask, the descriptor read next
                                        ' would lack the auditing entries this report walks.
                                        objOU.SetOption(AdsConstants.AdsOption.ADS_OPTION_SECURITY_MASK, (AdsConstants.SecurityInformation.ADS_SECURITY_INFO_GROUP Or AdsConstants.SecurityInformation.ADS_SECURITY_INFO_OWNER Or AdsConstants.SecurityInformation.ADS_SECURITY_INFO_SACL Or AdsConstants.SecurityInformation.ADS_SECURITY_INFO_DACL))

                                        Err.Clear()
                                        ' Loads the three attributes into the property cache in
                                        ' one round trip, so the Get calls below read from that
                                        ' cache.
                                        objOU.GetInfoEx(New Object() {"ou", "canonicalName", "ntSecurityDescriptor"}, 0)
                                        objSecurity = objOU.Get("ntSecurityDescriptor")

                                        ' Err was cleared just before GetInfoEx, so this test
                                        ' covers both GetInfoEx and the descriptor Get. An OU
                                        ' whose descriptor cannot be read gets no rows and no log
                                        ' entry.
                                        If (Err.Number = 0) Then

                                            Err.Clear()

                                            strOUCanonicalName = String.Empty

                                            strOUCanonicalName = objOU.Get("canonicalName")
                                            ' If canonicalName cannot be read, the distinguished
                                            ' name from the search row fills the "Fully qualified
                                            ' domain name of object" column instead.
                                            If (Err.Number <> 0) Then
                                                strOUCanonicalName = varADORecordset_Search("distinguishedName").Value
                                            End If

                                            Err.Clear()

                                            strGroupOrUserName = String.Empty
                                            strGroupOrUserName = objSecurity.Owner

                                            varObjSysACL = objSecurity.SystemAcl

                                            blnIsCreateOrDeleteRightPresent = IsCreateOrDeleteRightPresentInACL(varObjSysACL, objDictCreateOrDeleteRightGroupesOrUsersACEs)

                                            ' For each ACE objects:
                                            For Each objAce In varObjSysACL
                                                ' A single ACE may add no entries or several to the
                                                ' list. Each entry becomes exactly one output row
                                                ' below.
                                                AppendAceSecurityInfo(objAce, colCreateOrDeleteACEsForAcl, objDictCreateOrDeleteRightGroupesOrUsersACEs)
                                                Err.Clear()

                                                strOUName = String.Empty
                                                strOUName = objOU.OU

                                                ' Entries are taken from the front, so rows are
                                                ' written in the order the helper appended them.
                                                ' RemoveAt(0) runs even after a failed write, so a
                                                ' bad row is dropped rather than retried forever.
                                                While colCreateOrDeleteACEsForAcl.Count > 0
                                                    Err.Clear()

                                                    varADORecordsetOutput.AddNew()
                                                    varADORecordsetOutput("Object Name") = strOUName
                                                    varADORecordsetOutput("Fully qualified domain name of object") = strOUCanonicalName
                                                    varADORecordsetOutput("Object Type") = "Organizational Unit"
                                                    varADORecordsetOutput("DomainName") = _domainName
                                                    varADORecordsetOutput("HostName") = _hostName
                                                    varADORecordsetOutput("Owner") = strGroupOrUserName
                                                    varADORecordsetOutput("Name") = colCreateOrDeleteACEsForAcl(0).AccountName
                                                    varADORecordsetOutput("Type") = colCreateOrDeleteACEsForAcl(0).ACEType
                                                    varADORecordsetOutput("Permissions") = colCreateOrDeleteACEsForAcl(0).Permission
                                                    varADORecordsetOutput("Inherited") = colCreateOrDeleteACEsForAcl(0).InheritedAce
                                                    varADORecordsetOutput("Apply To") = colCreateOrDeleteACEsForAcl(0).ObjectNameToWhichACEApplies

                                                    varADORecordsetOutput.Update()

                                                    ' A failed field assignment or Update is logged
                                                    ' under the report title. CancelUpdate then discards
                                                    ' the pending row, so the next AddNew does not
                                                    ' inherit it.
                                                    If (Err.Number <> 0) Then
                                                        WriteToLog(Err.Number, Err.Description, "OrganizationalUnit", GetReportTitle(_reportName))
                                                        varADORecordsetOutput.CancelUpdate()
                                                    End If
                                                    Err.Clear()

                                                    colCreateOrDeleteACEsForAcl.RemoveAt(0)

                                                End While
                                            Next
                                        End If
                                        ' End of item processing
                                    Else
                                        ' On a failed bind, varErrorInfo holds the error code at index 0
                                        ' and the description at index 1. A critical code leaves
                                        ' only this container's loop. Later containers in
                                        ' _containerDnList are still processed.
                                        SetErrorInfo(_componentName, _hostName, _hostName, _reportName, "Bind to: " & strObjectPath, CInt(varErrorInfo(0)), CStr(varErrorInfo(1)), "OrganizationalUnit", GetReportTitle(_reportName))
                                        If CBool(IsCriticalErrorCode(CInt(varErrorInfo(0)))) Then
                                            Exit Do
                                        End If

                                        ' A non-critical bind error is cleared here, so the next
                                        ' bind in this container starts with varErrorInfo empty.
                                        If Not IsNothing(varErrorInfo) Then varErrorInfo = Nothing
                                    End If

                                    varADORecordset_Search.MoveNext()

                                Loop

                                ' The search objects are closed per container, so the next
                                ' EnumerateDirectoryPersistAdoRecordset call fills them again for
                                ' the following container.
                                If Not varADORecordset_Search Is Nothing Then CloseRecordset(varADORecordset_Search, True)
                                If Not varADOConnection_Search Is Nothing Then CloseConnection(varADOConnection_Search)
                            End If
                        End If
                    Next
                End If
            End If
        End If

        ' Cleanup is reached on every path, including when the output connection or recordset
        ' failed to open. After a container ends normally, the search objects pass through the
        ' close helpers a second time here.
        objDictCreateOrDeleteRightGroupesOrUsersACEs.Clear()
        Call CloseRecordset(varADORecordset_Search, True)
        Call CloseConnection(varADOConnection_Search)
        Call CloseRecordset(varADORecordsetOutput, True)
        Call CloseConnection(varADOConnection)

        If (Not IsNothing(varErrorInfo)) Then varErrorInfo = Nothing
        colCreateOrDeleteACEsForAcl = Nothing

        objOU = Nothing

    End Sub

End Class
End Namespace
