' Collects the domain's Managed By report: GetDomainManagedBy opens an Access file through ADO,
' binds over LDAP first to the target host's RootDSE and then to the domain object named by its
' defaultNamingContext, and writes one row with the domain's name, canonical name and the display
' name of its managedBy entry. GetReportName turns report identifiers into the captions shown in
' the progress dialog and passed with logged errors. Errors are handled inline with On Error
' Resume Next, so steps clear Err and failures are logged rather than thrown.
Imports System.DirectoryServices
Imports System.Management
Imports System.Runtime.InteropServices

Namespace MelteRio
Partial Public Class Domain

    ''' <summary>
    ''' Maps a report identifier to a caption prefixed with "Domain-"; for example "DomainReport2"
    ''' gives "Domain-Managed By", each of the four BRSecurityReport ids gives "Domain-Security
    ''' Reports", and an unlisted id such as "X" falls through to "Domain-X".
    ''' </summary>
    Public Function GetReportName(ByRef strReportID As String) As String
        Select Case strReportID
            Case GeneralReportId : GetReportName = "Domain-" + "General"
            Case "DomainReport2" : GetReportName = "Domain-" + "Managed By"
            Case ObjectReportId : GetReportName = "Domain-" + "Object"
            Case "DomainReport4" : GetReportName = "Domain-" + "Security"
            Case "DomainReport5" : GetReportName = "Domain-" + "Auditing"
            Case GroupPolicyReportId : GetReportName = "Domain-" + "Group Policy"
            Case "DomainReport7" : GetReportName = "Domain-" + "Delegated Permissions"
            Case TrustsReportId : GetReportName = "Domain-" + "Trusts"
            Case "DomainReport9" : GetReportName = "Domain-" + "Domain Controllers"
            Case "BRSecurityReport1", "BRSecurityReport2", "BRSecurityReport3", "BRSecurityReport4" : GetReportName = "Domain-" + "Security Reports"
            Case "BRAuditingReport1", "BRAuditingReport2", "BRAuditingReport3", "BRAuditingReport4" : GetReportName = "Domain-" + "Auditing Reports"
            Case Else : GetReportName = "Domain-" & strReportID
        End Select
    End Function

    Private Sub GetDomainManagedBy(ByRef strEnumDBName As String, ByRef accessFileName As String, ByRef strUserName As String)

        ' Every failing statement is skipped, so the steps below clear Err before each piece of
        ' work and test it only where a failure must be logged.
        On Error Resume Next

        Dim LDAPServer As Object
        Dim LDAPConnection As Object = Nothing
        Dim domainDN As Object
        Dim recordsetObj As Object = Nothing

        Dim strServer As String
        Dim dcfoid, dcmb, dcname As String
        Dim strAccessSQL As String
        Dim objADsError As Object = Nothing

        LDAPConnection = CreateObject("ADODB.Connection")

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        ' The Access file is opened with the Jet OLE DB provider over an ADO connection; a nonzero
        ' State below means it opened.
        LDAPConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & accessFileName)

        If LDAPConnection.state Then
            recordsetObj = CreateObject("ADODB.Recordset")

            ' The condition 1=2 matches no rows, so the recordset is empty but carries the table's
            ' columns, ready for AddNew.
            strAccessSQL = "Select * from " & _tableName & " where 1=2"
            ' Cursor type 2 (dynamic) and lock type 3 (optimistic) make the recordset updatable.
            recordsetObj.Open(strAccessSQL, LDAPConnection, 2, 3)

            If recordsetObj.state Then
                LDAPServer = GetObject("LDAP:")
                strServer = "LDAP://" & _targetHostName & "/RootDSE"

                ' When input is pending, DoEvents pumps the message queue so the progress dialog
                ' and its cancel button, enabled above, keep responding around the blocking binds.
                If AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                Err.Clear()

                'Connect to the server over LDAP
                If AdHelper.ADsOpenObject(strServer, strUserName, _password, domainDN, objADsError) Then
                    'Domain level properties

                    If AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                    strServer = Replace(strServer, "RootDSE", "")

                    'Access the domain object in the directory.
                    strServer = strServer & domainDN.Get("defaultNamingContext")

                    If AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                    Err.Clear()

                    If AdHelper.ADsOpenObject(strServer, strUserName, _password, domainDN, objADsError) Then

                        If AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                        Err.Clear()
                        ' Loads the three attributes into the object's property cache in one call
                        ' before they are read with Get.
                        domainDN.GetInfoEx(New Object() {"dc", "canonicalName", "managedBy"}, 0)

                        Err.Clear()
                        ' Presetting the empty string matters: if Get fails, Resume Next skips the
                        ' assignment and the column is written empty instead of holding a stale
                        ' value.
                        dcname = String.Empty
                        dcname = domainDN.Get("dc")

                        Err.Clear()
                        dcfoid = String.Empty
                        dcfoid = domainDN.Get("canonicalName")

                        Err.Clear()
                        dcmb = String.Empty
                        dcmb = Trim(domainDN.Get("managedBy"))
                        ' managedBy holds a distinguished name; the helper resolves it to a
                        ' display name for the report.
                        dcmb = AdHelper.GetDisplayNameofDN(_targetHostName, _connectAsUser, _password, dcmb)

                        Err.Clear()
                        recordsetObj.AddNew()
                        recordsetObj("DomainName") = _domainName
                        recordsetObj("HostName") = _hostName
                        recordsetObj("TargetHostName") = _targetHostName
                        recordsetObj("Object Name") = dcname
                        recordsetObj("Fully qualified domain name of object") = dcfoid
                        recordsetObj("Managed by") = dcmb

                        recordsetObj.Update()

                        ' Err here covers AddNew, the field assignments and Update since the last
                        ' Clear; on any error the failure is logged and the pending insert
                        ' discarded.
                        If Err.Number Then
                            AdHelper.WriteToLog(Err.Number, Err.Description, "Domain", GetReportName(_reportName))
                            recordsetObj.CancelUpdate()
                        End If

                        Err.Clear()

                        domainDN = Nothing
                    Else

                        ' The domain-object bind failed; strServer now holds the full domain path,
                        ' which is recorded with the error parts returned in objADsError.
                        AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " & strServer, objADsError(0), objADsError(1), "Domain", GetReportName(_reportName))

                        If Not IsNothing(objADsError) Then
                            objADsError = Nothing
                        End If
                    End If
                Else

                    ' The RootDSE bind failed, so the recorded target is still the RootDSE path.
                    AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " & strServer, objADsError(0), objADsError(1), "Domain", GetReportName(_reportName))

                    If Not IsNothing(objADsError) Then
                        objADsError = Nothing
                    End If
                End If

                recordsetObj.Close()
            End If
            LDAPConnection.Close()
        End If

        ' Closes anything still open, covering paths where the inner Close calls were not reached.
        If LDAPConnection.state Then LDAPConnection.Close()
        If recordsetObj.state Then recordsetObj.Close()

        If Not IsNothing(objADsError) Then
            objADsError = Nothing
        End If

        ' Drops the COM references so the directory objects and ADO objects can be released.
        LDAPServer = Nothing
        domainDN = Nothing
        LDAPConnection = Nothing
        recordsetObj = Nothing
        Exit Sub

Proc_Err:
        MsgBox(Err.Description, , "GetDomainManagedByProp - Error")

        Resume Next

    End Sub


End Class
End Namespace
