' Builds the general computer-account report. For each computer already enumerated into an Access
' database for the current host and class, it binds to the directory object, reads naming, role,
' delegation, disabled and last-logon data, and appends one row to the report table in a second
' Access database. GetReportTitle turns the report name into the caption used both in the progress
' dialog and in every logged error. The export depends on class state set elsewhere (_reportName,
' _domainName, _tableName, _hostName, _className, _password, _cancelRequested, objProcessingDlg).
' It runs under On Error Resume Next, so each property read is preceded by Err.Clear, and a failed
' read leaves that field empty instead of stopping the run.
#If GENERICCOLLECTION Then
#End If
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports MelteRio
Imports MelteRio.ActiveDirectory
Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Imports EVRENOManager60
Imports System.Net
Imports System.Threading
Imports System.Net.NetworkInformation


Namespace MelteRio
Partial Public Class ComputerAccount

#Region "Private data - General Properties"

#End Region

#Region "ComputerAccount - General Properties Tasks"

    ''' <summary>
    ''' Maps a report name to its display title. Known names get fixed titles, and the security and
    ''' auditing groups each share one title. Any other name falls back to the prefix plus the raw
    ''' name, e.g. "Foo" gives "Computer Accounts-Foo".
    ''' </summary>
    Private Function GetReportTitle(ByRef sLocationType As String) As String
        Select Case sLocationType
            Case "ComputerAccountReport1"
                GetReportTitle = "Computer Accounts-General"
            Case "ComputerAccountReport2"
                GetReportTitle = "Computer Accounts-Member Of"
            Case "ComputerAccountReport3"
                GetReportTitle = "Computer Accounts-Operating System"
            Case "ComputerAccountReport4"
                GetReportTitle = "Computer Accounts-Location"
            Case "ComputerAccountReport5"
                GetReportTitle = "Computer Accounts-Managed By"
            Case "ComputerAccountReport6"
                GetReportTitle = "Computer Accounts-Object"
            Case "ComputerAccountReport7"
                GetReportTitle = "Computer Accounts-Security"
            Case "ComputerAccountReport8"
                GetReportTitle = "Computer Accounts-Auditing"
            Case "ComputerAccountReport9"
                GetReportTitle = "Computer Accounts-Deleted Objects"
            Case "ComputerAccountInsightReport"
                GetReportTitle = "Computer Accounts-Insight"

            Case "BRSecurityReport1", "BRSecurityReport2", "BRSecurityReport3", "BRSecurityReport4"
                GetReportTitle = "ComputerAccount-Security Reports"
            Case "BRAuditingReport1", "BRAuditingReport2", "BRAuditingReport3", "BRAuditingReport4"
                GetReportTitle = "ComputerAccount-Auditing Reports"

            Case Else
                GetReportTitle = "Computer Accounts-" & sLocationType
        End Select

    End Function
    ''' <summary>
    ''' Reads computers from the sEnumDBName database and binds to each one with sUserName and the
    ''' class password. It writes one row per successfully bound computer to _tableName in
    ''' sReportDBName, and stops early on cancel or on a critical bind error.
    ''' </summary>
    Private Sub ExportComputerAccounts(ByRef sEnumDBName As String, ByRef sReportDBName As String, ByRef sUserName As String)
        ' Errors are resumed inline, so nothing throws; later steps check connection and recordset
        ' state or Err.Number instead.
        On Error Resume Next
        Dim objCmpReportConnection As Object = Nothing
        Dim objComputerAdsPath As Object = Nothing
        Dim objCmpAccountConnection As Object = Nothing
        Dim objCmpReportRecordset As Object = Nothing
        Dim objCmpCollectedProperties As Object = Nothing
        Dim objADSPath As Object = Nothing
        Dim strLdapServer As String = Nothing
        Dim sSearchString As String = Nothing
        Dim dtPassword As DateTime = Nothing
        Dim sComputerObjectCN As String = Nothing
        Dim sComputerName As String = Nothing
        Dim iUserAccountControl As Integer = Nothing
        Dim sComputerRole As String = Nothing
        Dim sAdsPath As String = Nothing
        Dim sObjFQDN As String = Nothing
        Dim sObjDescription As String = Nothing
        Dim sTrusted As String = Nothing
        Dim sAccountDisabled As String = Nothing
        Dim dtCurentPwdLastSet As DateTime = Nothing
        Dim iUseStrongEncryption As Integer = Nothing
        Dim iPasswordExpired As Integer = Nothing
        Dim sDN As String = Nothing
        Dim sErrorReport As String = String.Empty

        objCmpAccountConnection = CreateObject("ADODB.Connection")
        objCmpReportConnection = CreateObject("ADODB.Connection")

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        ' The report database is opened first; if that fails, its state stays closed and neither
        ' recordset nor the enumeration database is opened.
        objCmpReportConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & sReportDBName)
        If objCmpReportConnection.state Then
            objCmpReportRecordset = CreateObject("ADODB.Recordset")
            ' The always-false condition returns no rows, giving an empty recordset with the
            ' table's columns that serves only as a target for AddNew.
            sSearchString = "Select * from " & _tableName & " where 1=2"
            ' ADODB values 0 and 2 request a forward-only cursor with pessimistic locking, which
            ' permits the inserts below.
            objCmpReportRecordset.Open(sSearchString, objCmpReportConnection, 0, 2)

            If objCmpReportRecordset.state Then
                objCmpAccountConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & sEnumDBName)
                If objCmpAccountConnection.state Then
                    objCmpCollectedProperties = CreateObject("ADODB.Recordset")
                    ' Only entries enumerated for this host and object class are exported; 0 and 1
                    ' open a forward-only, read-only cursor.
                    objCmpCollectedProperties.Open("Select * from tblADEnum where [HostName] = " & AdHelper.Quotes(_hostName) & " And [ClassName] = " & AdHelper.Quotes(_className), objCmpAccountConnection, 0, 1)
                    If objCmpCollectedProperties.state Then
                        ' _cancelRequested is checked once per computer, so a cancel takes effect
                        ' after the current row is finished.
                        While (Not _cancelRequested) And Not objCmpCollectedProperties.EOF

                            ' Messages are pumped only when input is pending, which keeps the
                            ' dialog and its cancel button responsive without calling DoEvents on
                            ' every row.
                            If AdsConstants.GetInputState() Then
                                System.Windows.Forms.Application.DoEvents()
                            End If
                            ' Reset to the sentinel tick value on each pass so a last-logon time
                            ' from the previous computer cannot carry over; the row gets a Last
                            ' Logon only if this value is replaced.
                            dtPassword = New DateTime(504911232000000000L)

                            sAdsPath = objCmpCollectedProperties("adspath").Value
                            Err.Clear()
                            ' On failure, objADSPath holds the error code at index 0 and its text
                            ' at index 1, which the Else branch reports.
                            If AdHelper.ADsOpenObject(sAdsPath, sUserName, _password, objComputerAdsPath, objADSPath) = True Then

                                objProcessingDlg.SetReportItemDescription("Processing: " & objCmpCollectedProperties("Name").Value)

                                Err.Clear()
                                ' Loads all needed attributes into the property cache in one call
                                ' before the individual Get calls.
                                objComputerAdsPath.GetInfoEx(New Object() {"cn", "canonicalName", "sAMAccountName", "dnshostname", "userAccountControl", "description"}, 0)
                                Err.Clear()
                                sComputerObjectCN = String.Empty
                                sComputerObjectCN = objComputerAdsPath.Get("cn")
                                ' Falls back to the object's name when cn is empty or could not be
                                ' read.
                                If AdHelper.ISEmpty(sComputerObjectCN) Then
                                    Err.Clear()
                                    sComputerObjectCN = objComputerAdsPath.name
                                End If

                                Err.Clear()
                                sObjFQDN = String.Empty
                                sObjFQDN = objComputerAdsPath.Get("canonicalName")
                                ' The Err.Clear above makes Err.Number reflect only the
                                ' canonicalName read; on failure, the enumerated distinguished
                                ' name is used instead.
                                If (Err.Number) Then sObjFQDN = objCmpCollectedProperties("distinguishedName").Value

                                sDN = String.Empty
                                sDN = objCmpCollectedProperties("distinguishedName").Value

                                Err.Clear()
                                sComputerName = String.Empty
                                sComputerName = objComputerAdsPath.Get("sAMAccountName")
                                ' Drops the last character of the account name, e.g. "PC01$"
                                ' becomes "PC01".
                                sComputerName = Left(sComputerName, Len(sComputerName) - 1)

                                Err.Clear()
                                strLdapServer = String.Empty
                                strLdapServer = objComputerAdsPath.Get("dnshostname")

                                Err.Clear()
                                iUserAccountControl = 0
                                sComputerRole = String.Empty
                                iUserAccountControl = objComputerAdsPath.Get("userAccountControl")
                                ' The masks are tested in this order because the read-only DC mask
                                ' contains the &H1000 bit, so testing &H1000 first would label
                                ' that account a workstation. For example, &H1002 gives
                                ' "Workstation or Server", while &H82000 fails the first two tests
                                ' and gives "Domain Controller". If no mask matches, Role stays
                                ' empty.
                                If ((iUserAccountControl And &H4001000) = &H4001000) Then
                                    sComputerRole = "Read-Only Domain Controller"
                                ElseIf ((iUserAccountControl And &H1000) = &H1000) Then
                                    sComputerRole = "Workstation or Server"
                                ElseIf ((iUserAccountControl And &H82000) = &H82000) Then
                                    sComputerRole = "Domain Controller"
                                End If

                                Err.Clear()
                                sObjDescription = String.Empty
                                sObjDescription = objComputerAdsPath.Get("Description")


                                Err.Clear()
                                sTrusted = String.Empty
                                ' Uses the same flags read above: &H82000 has &H80000 set and
                                ' shows "Yes", while &H1002 shows "No".
                                If ((iUserAccountControl And &H80000) = &H80000) Then
                                    sTrusted = "Yes"
                                Else
                                    sTrusted = "No"
                                End If

                                Err.Clear()
                                sAccountDisabled = String.Empty
                                ' With &H1002 the &H2 bit is set, so the account shows "True".
                                If ((iUserAccountControl And &H2) = &H2) Then
                                    sAccountDisabled = "True"
                                Else
                                    sAccountDisabled = "False"
                                End If

                                Err.Clear()

                                ' Reads lastlogon into dtCurentPwdLastSet. A result equal to the
                                ' sentinel counts as no usable time, and only a later value
                                ' replaces dtPassword.
                                If AdHelper.GetDateTimeValueOfProperty(objComputerAdsPath, "lastlogon", iUseStrongEncryption, iPasswordExpired, dtCurentPwdLastSet, objADSPath) Then
                                    If (dtCurentPwdLastSet <> New DateTime(504911232000000000L)) Then
                                        If (dtCurentPwdLastSet > dtPassword) Then
                                            dtPassword = dtCurentPwdLastSet
                                        End If
                                    End If
                                Else
                                    ' When a friendly message exists for the code, the raw error
                                    ' text is appended after " or "; otherwise only the raw text
                                    ' is used. sErrorReport is cleared afterwards so the next
                                    ' failure starts fresh.
                                    If AdHelper.GetUserDefinedMessageForErrorNumber(objADSPath(0), sErrorReport) Then
                                        sErrorReport = sErrorReport & " or " & objADSPath(1)
                                    Else
                                        sErrorReport = objADSPath(1)
                                    End If
                                    AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, " Last Logon attribute for " & sObjFQDN, objADSPath(0), sErrorReport, "ComputerAccount", GetReportTitle(_reportName))
                                    sErrorReport = String.Empty
                                End If

                                ' Released so the next bind fills a fresh error array.
                                If Not objADSPath Is Nothing Then objADSPath = Nothing

                                Err.Clear()
                                ' All fields are set and then saved as one row. If Update fails,
                                ' the error is logged and CancelUpdate discards the pending row so
                                ' the next AddNew starts clean.
                                objCmpReportRecordset.AddNew()
                                objCmpReportRecordset("DomainName") = _domainName
                                objCmpReportRecordset("HostName") = _hostName
                                objCmpReportRecordset("Object Name") = sComputerObjectCN
                                objCmpReportRecordset("Fully qualified domain name of object") = sObjFQDN
                                objCmpReportRecordset("Distinguished Name") = sDN

                                objCmpReportRecordset("Computer name (pre-Windows 2000)") = sComputerName
                                objCmpReportRecordset("DNS name") = strLdapServer
                                objCmpReportRecordset("Role") = sComputerRole
                                objCmpReportRecordset("Description") = sObjDescription
                                objCmpReportRecordset("Trust computer for delegation") = sTrusted
                                objCmpReportRecordset("Account is disabled") = sAccountDisabled

                                ' Leaving the field unset when no last-logon time was found keeps
                                ' the sentinel date out of the report.
                                If (dtPassword <> New DateTime(504911232000000000L)) Then
                                    objCmpReportRecordset("Last Logon") = dtPassword
                                End If

                                objCmpReportRecordset.Update()
                                If (Err.Number) Then
                                    AdHelper.WriteToLog(Err.Number, Err.Description, "ComputerAccount", GetReportTitle(_reportName))
                                    objCmpReportRecordset.CancelUpdate()
                                End If
                                Err.Clear()
                            Else
                                ' A bind failure is logged and this computer is skipped; a
                                ' critical code ends the whole loop instead of trying the
                                ' remaining computers.
                                AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " & sAdsPath, objADSPath(0), objADSPath(1), "ComputerAccount", GetReportTitle(_reportName))
                                If (AdHelper.IsCriticalErrorCode(objADSPath(0))) Then Exit While
                                If Not IsNothing(objADSPath) Then objADSPath = Nothing
                            End If
                            ' Runs after both branches, so a failed bind does not retry the same
                            ' row.
                            objCmpCollectedProperties.MoveNext()
                        End While
                    End If
                End If
                ' Normal-path close of the report recordset and, if it is open, the enumeration
                ' recordset.
                objCmpReportRecordset.Close()
                If (objCmpCollectedProperties.state) Then
                    objCmpCollectedProperties.Close()
                End If
            End If
            objCmpReportConnection.Close()
            If (objCmpAccountConnection.state) Then
                objCmpAccountConnection.Close()
            End If
        End If
        ' The state checks let this block close whatever is still open on any path, including when
        ' an earlier Open failed and the nested closes above were skipped.
        If (objCmpAccountConnection.state) Then
            objCmpAccountConnection.Close()
        End If
        If (objCmpCollectedProperties.state) Then
            objCmpCollectedProperties.Close()
        End If
        If (objCmpReportConnection.state) Then
            objCmpReportConnection.Close()
        End If
        If (objCmpReportRecordset.state) Then
            objCmpReportRecordset.Close()
        End If
        If Not IsNothing(objADSPath) Then objADSPath = Nothing
        ' Releases the COM references held by the method.
        objComputerAdsPath = Nothing
        objCmpAccountConnection = Nothing
        objCmpCollectedProperties = Nothing
        objCmpReportConnection = Nothing
        objCmpReportRecordset = Nothing
        Exit Sub
ErrorHandler:
        MsgBox(Err.Description, vbOKOnly, "GetComputerGeneralProp - Error")
        Resume Next
    End Sub

#End Region

End Class
End Namespace
