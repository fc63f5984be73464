' Builds an organization report for Active Directory contacts. It reads the directory paths of
' matching entries from tblADEnum in one Jet database, binds to each entry, and appends its name,
' title, department, company, manager and direct reports as rows in _tableName in a second Jet
' database. A contact with several direct reports produces one row per report, and a contact with
' none produces a single row. Bind failures are recorded through SetErrorInfo. A critical error
' code or the dialog's cancel flag ends the enumeration early.
Option Strict Off
Option Explicit On

Namespace MelteRio
Partial Public Class Contact


#Region "Contact Inventory Section"


#Region "Contact Inventory Core"
    ''' <summary>
    ''' bstrEnumDBName is the Jet database holding tblADEnum, and bstrReportDBName is the Jet database
    ''' that receives the rows.
    ''' </summary>
    Private Sub ExportContactOrganization(ByRef bstrEnumDBName As String, ByRef bstrReportDBName As String, ByRef strUser As String)
        ' With Resume Next every failing call just falls through to the next statement, so the
        ' code clears Err before risky calls and checks Err.Number right after the ones whose
        ' failure changes what gets written.
        On Error Resume Next

        'init vars
        Dim cnOrg As Object
        Dim cnLdapQuery As Object
        Dim iIndex As Short
        Dim iCountUBound As Short

        Dim strErrString As String
        Dim rsOrg As Object
        Dim rsLdapQuery As Object
        Dim objContact As Object
        Dim vntError As Object


        'creating connections
        cnLdapQuery = CreateObject("ADODB.Connection")
        cnOrg = CreateObject("ADODB.Connection")

        ' The dialog shows progress and enables cancel before any work, since the loop below polls
        ' _isCancelled between entries.
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        ' The report database is opened first; the enumeration database is only opened once the
        ' target table is known to be writable.
        cnOrg.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & bstrReportDBName)
        If cnOrg.state Then
            rsOrg = CreateObject("ADODB.Recordset")
            ' The condition 1=2 matches no rows, so the recordset carries the table's columns with
            ' no data, ready for AddNew; lock type 2 (pessimistic) allows the inserts.
            strErrString = "Select * from " & _tableName & " where 1=2"
            rsOrg.Open(strErrString, cnOrg, 0, 2)

            'safety check - making sure connection ok
            If rsOrg.state Then

                cnLdapQuery.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & bstrEnumDBName)
                If cnLdapQuery.state Then
                    rsLdapQuery = CreateObject("ADODB.Recordset")

                    ' Only rows for the current target host and class are read, opened
                    ' forward-only and read-only (0, 1) since they are walked once; Quotes wraps
                    ' each value for the SQL literal.
                    rsLdapQuery.Open("Select * from tblADEnum where [HostName] = " & ActiveDirectory.AdHelper.Quotes(_targetHostName) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), cnLdapQuery, 0, 1)

                    If rsLdapQuery.state Then
                        Dim vntManagerObject As String
                        Dim vntDirectReportsObject As Object

                        'enumerating org
                        While Not _isCancelled And Not rsLdapQuery.EOF

                            ' Pending messages are pumped only when input is waiting, keeping the
                            ' dialog responsive without a DoEvents call on every row.
                            If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                            'variable vntManagerObject contains the object's full ADsPath.
                            vntManagerObject = rsLdapQuery("adspath").Value
                            Call Err.Clear()

                            ' On a failed bind, vntError receives the error code at index 0 and
                            ' text at index 1, which the Else branch reports.
                            If ActiveDirectory.AdHelper.ADsOpenObject(vntManagerObject, strUser, _password, objContact, vntError) Then
                                'getting common info
                                objProcessingDlg.SetReportItemDescription("Processing: " & rsLdapQuery("Name").Value)

                                Call Err.Clear()

                                ' GetInfoEx loads all seven attributes into the ADSI property
                                ' cache in one round trip, so the Get calls below read from the
                                ' cache.
                                objContact.GetInfoEx(New Object() {"cn", "canonicalName", "displayName", "title", "department", "company", "manager"}, 0)

                                Call Err.Clear()

                                'getting cn from AD object
                                Dim strContactName As String = String.Empty
                                strContactName = Trim(objContact.Get("cn"))
                                ' A contact with no usable cn still gets a name in the report from
                                ' the object's relative name.
                                If ActiveDirectory.AdHelper.ISEmpty(strContactName) Then
                                    Call Err.Clear()
                                    strContactName = objContact.name
                                End If
                                'getting AD object DN name
                                Call Err.Clear()
                                Dim strDomainNameCanonicalFmt As String = String.Empty
                                strDomainNameCanonicalFmt = objContact.Get("canonicalName")

                                ' If canonicalName could not be read, the distinguished name
                                ' already stored in the enumeration row is used instead, so this
                                ' column is not left empty.
                                If Err.Number Then strDomainNameCanonicalFmt = rsLdapQuery("distinguishedName").Value

                                'getting common info
                                Call Err.Clear()
                                Dim strDisplayNameFmt As String = String.Empty
                                ' Each attribute read is preceded by Err.Clear, so a missing value
                                ' on one attribute leaves only that variable empty and does not
                                ' affect the checks after later reads.
                                strDisplayNameFmt = Trim(objContact.Get("displayName"))
                                Call Err.Clear()
                                Dim title_contactfmt As String = String.Empty
                                title_contactfmt = Trim(objContact.Get("title"))

                                Call Err.Clear()
                                Dim department_contactfmt As String = String.Empty
                                department_contactfmt = Trim(objContact.Get("department"))
                                Call Err.Clear()
                                Dim company_contactfmt As String = String.Empty
                                company_contactfmt = Trim(objContact.Get("company"))

                                Call Err.Clear()
                                Dim manager_contactfmt As String = String.Empty

                                manager_contactfmt = Trim(objContact.Get("manager"))

                                ' The manager value read from the directory is replaced by what
                                ' GetDisplayNameofDN returns for it, using the same credentials as
                                ' the bind.
                                manager_contactfmt = CStr(ActiveDirectory.AdHelper.GetDisplayNameofDN(_hostName, strUser, _password, manager_contactfmt))

                                Call Err.Clear()
                                Dim directReportsfmt As String = String.Empty

                                Dim talertfmt As Boolean
                                talertfmt = True

                                ' GetEx returns the multi-valued attribute as an array and fails
                                ' when the object has none; that failure turns the array into a
                                ' single empty element and the flag false.
                                vntDirectReportsObject = objContact.GetEx("directReports")
                                If Err.Number Then
                                    talertfmt = False
                                    ReDim Preserve vntDirectReportsObject(0)
                                    vntDirectReportsObject(0) = ""
                                End If
                                iCountUBound = 1
                                If talertfmt = True Then
                                    ' A three-report contact gives UBound 2, so the loop below
                                    ' runs for indexes 0 to 2 and writes three rows; -1 selects
                                    ' the single-row branch instead.
                                    iCountUBound = CShort(UBound(vntDirectReportsObject))
                                ElseIf talertfmt = False Then
                                    iCountUBound = -1
                                End If


                                If iCountUBound <> -1 Then
                                    For iIndex = 0 To iCountUBound
                                        If iIndex > UBound(vntDirectReportsObject) Then
                                            directReportsfmt = ""
                                        Else
                                            directReportsfmt = CStr(vntDirectReportsObject(iIndex))
                                            ' Each direct report value is passed through
                                            ' GetDisplayNameofDN before it is stored, as with the
                                            ' manager.
                                            directReportsfmt = CStr(ActiveDirectory.AdHelper.GetDisplayNameofDN(_hostName, strUser, _password, directReportsfmt))
                                        End If
                                        Call Err.Clear()
                                    'updating table info
                                    rsOrg.AddNew()
                                    ' Every row repeats the contact's common fields, and only
                                    ' Direct Reports differs between rows of the same contact.
                                    rsOrg("DomainName").Value = _domainName
                                    rsOrg("HostName").Value = _hostName
                                    rsOrg("Object Name").Value = strContactName
                                    rsOrg("Fully qualified domain name of object").Value = strDomainNameCanonicalFmt
                                    rsOrg("Display Name").Value = strDisplayNameFmt
                                    rsOrg("Title").Value = title_contactfmt
                                    rsOrg("Department").Value = department_contactfmt
                                    rsOrg("Company").Value = company_contactfmt
                                    rsOrg("Manager").Value = manager_contactfmt
                                    rsOrg("Direct Reports").Value = directReportsfmt
                                    rsOrg.Update()
                                    ' A failed Update is logged under this report's title and the
                                    ' pending row is discarded, so the next AddNew starts from a
                                    ' clean state.
                                    If Err.Number Then
                                        ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Contact", GetReportTitle(_reportName))
                                        rsOrg.CancelUpdate()
                                    End If
                                    Call Err.Clear()
                                    Next

                                Else
                                    ' Contacts without direct reports get exactly one row, with
                                    ' Direct Reports left as the empty string it was initialized
                                    ' to.
                                    Call Err.Clear()
                                    rsOrg.AddNew()
                                    rsOrg("DomainName").Value = _domainName
                                    rsOrg("HostName").Value = _hostName
                                    rsOrg("Object Name").Value = strContactName
                                    rsOrg("Fully qualified domain name of object").Value = strDomainNameCanonicalFmt
                                    rsOrg("Display Name").Value = strDisplayNameFmt
                                    rsOrg("Title").Value = title_contactfmt
                                    rsOrg("Department").Value = department_contactfmt
                                    rsOrg("Company").Value = company_contactfmt
                                    rsOrg("Manager").Value = manager_contactfmt
                                    rsOrg("Direct Reports").Value = directReportsfmt
                                    rsOrg.Update()
                                    If Err.Number Then
                                        ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Contact", GetReportTitle(_reportName))
                                        rsOrg.CancelUpdate()
                                    End If
                                    Call Err.Clear()
                                End If

                                ' The array is cleared so the next contact cannot reuse values
                                ' left from this one.
                                If Not IsNothing(vntDirectReportsObject) Then
                                    vntDirectReportsObject = Nothing
                                End If
                            Else

                                'updating table info
                                'if there was an error remember the error and continue
                                Call ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & vntManagerObject, CInt(vntError(0)), CStr(vntError(1)), "Contact", GetReportTitle(_reportName))

                                ' A critical code stops the whole enumeration; any other bind
                                ' error is recorded and the loop moves to the next entry.
                                If ActiveDirectory.AdHelper.IsCriticalErrorCode(CInt(vntError(0))) Then Exit While

                                If Not IsNothing(vntError) Then
                                    vntError = Nothing
                                End If


                            End If
                            ' The cursor advances whether or not the bind succeeded, so one bad
                            ' entry does not stall the loop.
                            rsLdapQuery.MoveNext()
                        End While 'End While Loop
                    End If 'End If rsLdapQuery.state is open
                End If 'End If cnLdapQuery.state is open
            End If 'End If rsOrg.state is open
        End If 'End If cnOrg.state is open

        ' Cleanup runs on every path out of the nested checks, including when an open failed or
        ' the user cancelled.
        If cnLdapQuery.state Then
            cnLdapQuery.Close()
        End If

        If rsLdapQuery.state Then
            rsLdapQuery.Close()
        End If

        If cnOrg.state Then
            cnOrg.Close()
        End If

        If rsOrg.state Then
            rsOrg.Close()
        End If

        If Not IsNothing(vntError) Then
            vntError = Nothing
        End If

        ' Releasing the COM references lets the ADO and ADSI objects be freed once this routine
        ' ends.
        objContact = Nothing
        cnLdapQuery = Nothing
        rsLdapQuery = Nothing
        cnOrg = Nothing
        rsOrg = Nothing
        Exit Sub

ErrorHandler:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetContactOrganizationProp - Error")
        Resume Next


    End Sub
#End Region

#End Region

End Class

End Namespace
