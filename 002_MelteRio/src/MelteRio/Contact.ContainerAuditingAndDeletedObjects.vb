' Builds the contact auditing report and starts the contact deleted-objects report.
' GetContactAuditingPermissions walks each configured container and reads every contact's security
' descriptor. It turns each entry of the descriptor's system ACL into rows through
' DescribeAccessEntry, and adds those rows to the report table through one open recordset.
' GetContactDeletedObjects hands its work to a COM object created by ProgID, passing it the
' processing dialog's window handles. Both methods write their failures to the log and continue or
' leave quietly, without raising errors to the caller.
Imports MelteRio.a
Imports System.Windows.Forms

Namespace MelteRio
Partial Public Class Contact

#Region "Declarations"

#End Region

#Region "Dialog"

#End Region

    ''' <summary>
    ''' For each container in _containerDnList, enumerates contacts, reads each one's security
    ''' descriptor and writes one row per auditing entry. Errors do not stop the run: each step
    ''' clears Err and checks Err.Number itself.
    ''' </summary>
    Private Sub GetContactAuditingPermissions(ByRef strEnumDBName As String, ByRef strReportDBName As String, ByRef strUserName As String)
        ' Under Resume Next a failing statement is skipped and only Err records it, so each risky
        ' step below clears Err first and tests Err.Number afterwards.
        On Error Resume Next

        Dim objADsPathADRootRecordset As Object = Nothing
        Dim objADContactRecordset As Object = Nothing
        Dim objADContact As Object = Nothing
        Dim bCreateOrDeleteRightPresent As Boolean
        Dim vChildPos As Short
        Dim intChildPos As Short
        Dim objRecordsetConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim strSql As String
        Dim strParentADContainer As String
        Dim objSDefValues As Object = Nothing
        Dim strADsPathADRootRecordset As String
        Dim strADContactsPath As String
        Dim strPathForDisplay As String
        Dim strSearchFilter As String = vbNullString
        Dim strACEOwner As String
        Dim objErr As Object = Nothing
        Dim objACL As Object = Nothing

        Dim objACE_Contact As Object = Nothing
        Dim strCNForOutput As String
        ' Rows built by DescribeAccessEntry for one ACE; the inner While drains it to empty before
        ' the next ACE adds more.
        Dim colACEs As New List(Of AceEntry)
        ' One dictionary serves every contact and container; it is passed to both the ACL check
        ' and DescribeAccessEntry, and it is cleared only once the run finishes.
        Dim dictCreateOrDeleteChildRightProps As New Dictionary(Of String, AceCache)

        ' set the text in the process dialog
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")

        ' enable the CANCEL button
        objProcessingDlg.EnableCancelButton(True)

        ' open connection with auditing DB
        If AdHelper.OpenConnection(objRecordsetConnection, strReportDBName) Then
            ' The condition 1=2 matches no rows, so the recordset opens empty but keeps the
            ' table's columns, which is all AddNew needs.
            strSql = "Select * from " & _tableName & " where 1=2"

            ' open DB recordset
            If AdHelper.OpenRecordSet(objRecordset, strSql, objRecordsetConnection, AdsConstants.CursorType.adOpenDynamic, AdsConstants.LockType.adLockOptimistic, AdsConstants.CursorLocation.adUseServer) Then
                If Not IsNothing(_containerDnList) Then
                    With Me
                        ' _containerEnumLevel is read at the same index, so it must have at least as
                        ' many entries as _containerDnList.
                        For intChildPos = 0 To UBound(_containerDnList)

                            strADsPathADRootRecordset = "LDAP://" & ._hostName & "/" & AdHelper.GetValidDNSegment(_containerDnList(intChildPos))

                            ' An enumeration level of 0 is raised to 1 before the call, so a
                            ' container listed with 0 is searched exactly like one listed with 1.
                            vChildPos = _containerEnumLevel(intChildPos)
                            If vChildPos = 0 Then
                                vChildPos = 1
                            End If

                            Call AdHelper.EnumerateDirectoryPersistAdoRecordset(strADsPathADRootRecordset, ._userName, ._password, strSearchFilter, vChildPos, "distinguishedName", objADsPathADRootRecordset, objADContactRecordset, objErr)

                            If Not IsNothing(objErr) Then
                                If Not IsNothing(objErr) Then
                                    AdHelper.WriteToLog(objErr(0), objErr(1), "Contact", "GetComputerAuditingPermissions: EnumerateDirectory")
                                    objErr = Nothing
                                End If
                            End If

                            If Not objADContactRecordset Is Nothing Then

                                If objADContactRecordset.state Then
                                    While Not ._isCancelled And Not objADContactRecordset.EOF

                                        ' Pending input is processed only when some is queued,
                                        ' which keeps the dialog responsive; the loop tests
                                        ' ._isCancelled on every pass.
                                        If AdsConstants.GetInputState() <> 0 Then Application.DoEvents()

                                        strParentADContainer = objADContactRecordset.Fields("distinguishedName").Value

                                        strADContactsPath = "LDAP://" & ._hostName & "/" & AdHelper.GetValidDNSegment(strParentADContainer)

                                        Err.Clear()
                                        If AdHelper.ADsOpenObject(strADContactsPath, strUserName, ._password, objADContact, objErr) Then
                                            objProcessingDlg.SetReportItemDescription("Processing: " & objADContact.name)

                                            Err.Clear()
                                            ' The security mask must be set before GetInfoEx,
                                            ' because it selects which parts of the descriptor the
                                            ' fetch returns.
                                            objADContact.SetOption(AdsConstants.AdsOption.ADS_OPTION_SECURITY_MASK, CType(15, AdsConstants.SecurityInformation))

                                            Err.Clear()
                                            objADContact.GetInfoEx(New Object() {"cn", "canonicalName", "ntSecurityDescriptor"}, 0)

                                            objSDefValues = objADContact.Get("ntSecurityDescriptor")
                                            ' Err was cleared before GetInfoEx, so a nonzero
                                            ' number here means the fetch or the descriptor Get
                                            ' failed, and this contact gets no rows.
                                            If Err.Number = 0 Then

                                                Err.Clear()
                                                ' The reset matters because a failed Get under
                                                ' Resume Next leaves the variable unchanged, which
                                                ' would otherwise carry over the previous contact's
                                                ' path.
                                                strPathForDisplay = ""
                                                strPathForDisplay = objADContact.Get("canonicalName")

                                                If Err.Number <> 0 Then
                                                    ' If canonicalName cannot be read, the distinguished
                                                    ' name from the enumeration is shown instead.
                                                    strPathForDisplay = objADContactRecordset.Fields("distinguishedName").Value
                                                End If

                                                ' The owner is read once per contact and repeated on
                                                ' every row written for it.
                                                strACEOwner = objSDefValues.Owner

                                                ' SystemAcl is the auditing ACL, so each row
                                                ' describes an audit entry, not an access grant.
                                                objACL = objSDefValues.SystemAcl

                                                bCreateOrDeleteRightPresent = AdHelper.IsCreateOrDeleteRightPresentInACL(objACL, dictCreateOrDeleteChildRightProps)

                                                For Each objACE_Contact In objACL

                                                    DescribeAccessEntry(objACE_Contact, colACEs, dictCreateOrDeleteChildRightProps)

                                                    ' The empty-string reset keeps a failed cn read from
                                                    ' reusing the previous value; an empty or blank cn
                                                    ' then falls back to the object's name.
                                                    strCNForOutput = ""
                                                    strCNForOutput = Trim(objADContact.Get("cn"))

                                                    If AdHelper.ISEmpty(strCNForOutput) Then
                                                        Err.Clear()
                                                        strCNForOutput = objADContact.name
                                                    End If

                                                    ' Each pass writes colACEs(0) as one row and then
                                                    ' removes it, so every entry produced for this ACE
                                                    ' becomes exactly one row.
                                                    While colACEs.Count > 0

                                                        Err.Clear()
                                                        objRecordset.AddNew()

                                                        objRecordset("Object Name") = strCNForOutput
                                                        objRecordset("Fully qualified domain name of object") = strPathForDisplay
                                                        objRecordset("Object Type") = "Contact"
                                                        objRecordset("DomainName") = ._domainName
                                                        objRecordset("HostName") = ._hostName
                                                        objRecordset("TargetHostName") = ._targetHostName
                                                        objRecordset("Owner") = strACEOwner
                                                        objRecordset("Name") = colACEs(0).AccountName
                                                        objRecordset("Type") = colACEs(0).ACEType
                                                        objRecordset("Permissions") = colACEs(0).Permission
                                                        objRecordset("Inherited") = colACEs(0).InheritedAce
                                                        objRecordset("Apply To") = colACEs(0).ObjectNameToWhichACEApplies

                                                        objRecordset.Update()

                                                        ' If AddNew or Update failed, the error is logged
                                                        ' and the pending row is cancelled, so the next
                                                        ' AddNew starts from a clean state.
                                                        If Err.Number <> 0 Then
                                                            AdHelper.WriteToLog(Err.Number, Err.Description, "Contact", GetReportTitle(._reportName))
                                                            objRecordset.CancelUpdate()
                                                        End If

                                                        Err.Clear()

                                                        ' The entry is removed whether or not its row was
                                                        ' saved, so a failing row cannot stop the loop from
                                                        ' ending.
                                                        colACEs.RemoveAt(0)

                                                    End While

                                                Next

                                            End If
                                        Else
                                            ' A bind failure is logged for this contact. A
                                            ' critical code ends the whole contact loop for this
                                            ' container, and the For then moves on to the next
                                            ' container.
                                            Call AdHelper.SetErrorInfo(._errorSource, ._hostName, ._hostName, ._reportName, "Bind to: " & strADContactsPath, objErr(0), objErr(1), "Contact", GetReportTitle(._reportName))

                                            If AdHelper.IsCriticalErrorCode(objErr(0)) Then
                                                Exit While
                                            End If

                                            If Not IsNothing(objErr) Then
                                                objErr = Nothing
                                            End If
                                        End If

                                        objADContactRecordset.MoveNext()
                                    End While

                                    ' Each container's enumeration objects are closed before the
                                    ' next container reuses these variables.
                                    If Not objADContactRecordset Is Nothing Then Call AdHelper.CloseRecordset(objADContactRecordset, True)

                                    If Not objADsPathADRootRecordset Is Nothing Then Call AdHelper.CloseConnection(objADsPathADRootRecordset)
                                End If

                            End If
                        Next intChildPos
                    End With
                End If
            End If
        End If

        dictCreateOrDeleteChildRightProps.Clear()

        ' These closes repeat the cleanup for objects that may still be open, for example when a
        ' recordset's state was false and the per-container close was skipped.
        Call AdHelper.CloseRecordset(objADContactRecordset, True)
        Call AdHelper.CloseConnection(objADsPathADRootRecordset)
        Call AdHelper.CloseRecordset(objRecordset, True)
        Call AdHelper.CloseConnection(objRecordsetConnection)

        If Not IsNothing(objErr) Then
            objErr = Nothing
        End If

        colACEs = Nothing
        objADContact = Nothing

    End Sub

    ''' <summary>
    ''' Runs the deleted-objects collection in a COM component rather than in this class. The
    ''' component gets the connection settings and the dialog's window handles, and the method waits
    ''' for it to return.
    ''' </summary>
    Private Sub GetContactDeletedObjects(ByVal strReportDBName As String, ByVal strUserName As String)
        ' Any error, including a failure to create the COM object, jumps to ErrorHandler, which
        ' logs it and resumes at CleanUp so the object reference is released on both paths.
        On Error GoTo ErrorHandler

        Dim lngCancelButtonHWND As Integer
        Dim lngCancelDialogHWND As Integer = objProcessingDlg.GetCancelDialogHWND()
        lngCancelButtonHWND = objProcessingDlg.GetCancelButtonHWND()
        Dim lngReportItemHWND As Integer
        Dim lngReportNameHWND As Integer = objProcessingDlg.GetReportNameIndicatorHWND()
        lngReportItemHWND = objProcessingDlg.GetReportItemIndicatorHWND()

        Dim objADInfo As Object = CreateObject("EVRENO60Support.ADInfo")
        objADInfo.ErrorLogFileName = _errorLogFile
        objADInfo.GetADContactInfo(_hostName, _domainName, _connectAsUser, _password, _reportName, _className, _reportDbName, lngCancelDialogHWND, lngReportNameHWND, lngReportItemHWND, lngCancelButtonHWND)

CleanUp:
        objADInfo = Nothing
        Exit Sub

ErrorHandler:
        AdHelper.WriteToLog(Err.Number, Err.Description, "Contact", "GetContactDeletedObjects")
        Resume CleanUp
    End Sub
End Class
End Namespace
