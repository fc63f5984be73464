' Builds a report of Group Policy links for site objects. CollectGpoLinks reads the enumerated
' objects for the current target host and class from one Jet database. It binds each object in the
' directory, reads its name, canonical path, gPLink and gPOptions, and appends rows to the report
' table in a second Jet database. It writes one row per linked Group Policy Object, or a single
' row when the object has none. RequestCancel handles the processing dialog's cancel event and
' sets the flag that the record loop checks before each object. SiteLink and SiteLinkBridge are
' empty classes that only carry COM ProgIds.
Imports System.Runtime.InteropServices

Namespace MelteRio
    Partial Public Class Site

#Region "Site"
        ''' <summary>
        ''' The three ByRef arguments are only read here. The password, host, domain, table and
        ''' report names come from class fields.
        ''' </summary>
        Private Sub CollectGpoLinks(ByRef strEnumDbPath As String, ByRef strReportDbPath As String, ByRef strLdapUserName As String)
            ' Every failing statement is skipped rather than thrown, so the code clears Err before
            ' each step whose outcome it checks afterwards.
            On Error Resume Next
            Dim lRecordCounter As Short
            Dim nGPOptions As Short
            Dim objSiteConnection As Object
            Dim objReportConnection As Object
            Dim objRS As Object
            Dim objReportRS As Object
            Dim objSiteObject As Object = Nothing
            objSiteConnection = Nothing
            objRS = Nothing
            Dim strADSPath, strGPOPath, strDisabled, strDisplayName, strFullyQualifiedPath As String
            Dim strGPOLinks As String = Nothing
            Dim strNoOverride, strCN, strGPOOptionEnable, strSQL As String
            Dim objErrorHolder, varGpLink, varGPOLinkParts As Object
            Dim varGroupPolicyObjectLinkedToObject As Object = Nothing
            objErrorHolder = Nothing
            objReportConnection = Nothing
            objReportRS = Nothing

            'Create ADO connection object pointing to database
            objSiteConnection = CreateObject("ADODB.Connection")
            objReportConnection = CreateObject("ADODB.Connection")

            objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _domainName & "'")
            objProcessingDlg.EnableCancelButton(True)

            ' The report database is opened first, so a missing report table stops the run before
            ' the enumeration database is touched.
            objReportConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strReportDbPath)
            ' A nonzero state means the connection actually opened.
            If objReportConnection.state Then
                objReportRS = CreateObject("ADODB.Recordset")
                ' The condition 1=2 returns no rows. The recordset serves only as an updatable
                ' handle on the table's columns for AddNew.
                strSQL = "Select * from " & _tableName & " where 1=2"
                objReportRS.Open(strSQL, objReportConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockPessimistic)

                If objReportRS.state Then
                    objSiteConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strEnumDbPath)

                    If objSiteConnection.state Then
                        objRS = CreateObject("ADODB.Recordset")
                        ' Only records whose HostName and ClassName match the current target host
                        ' and class are walked.
                        objRS.Open("Select * from tblADEnum where [HostName] = " & AdHelper.Quotes(_targetHost) & " And [ClassName] = " & AdHelper.Quotes(_className), objSiteConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)

                        If objRS.state Then
                            ' Cancellation is checked once per record, so a cancel takes effect
                            ' after the current site's rows are written.
                            Do While (Not _cancelRequested) And (Not objRS.EOF)

                                ' Messages are pumped only when input is pending, which lets the
                                ' dialog's cancel button reach RequestCancel during the loop.
                                If AdsConstants.GetInputState() <> 0 Then
                                    Application.DoEvents()
                                End If
                                strADSPath = CStr(objRS("adspath").Value)
                                ' A stale error from the previous iteration must not be mistaken
                                ' for a bind failure.
                                Err.Clear()
                                If AdHelper.ADsOpenObject(strADSPath, strLdapUserName, _password, objSiteObject, objErrorHolder) Then

                                    objProcessingDlg.SetReportItemDescription("Processing: " & objRS("Name").Value)
                                    Err.Clear()
                                    ' This loads cn, canonicalName and gplink into the property
                                    ' cache in one call before the individual Get calls.
                                    objSiteObject.GetInfoEx(New Object() {"cn", "canonicalName", "gplink"}, 0)

                                    Err.Clear()
                                    strCN = String.Empty
                                    strCN = Trim(objSiteObject.Get("cn"))
                                    Err.Clear()
                                    Err.Clear()

                                    strFullyQualifiedPath = String.Empty
                                    strFullyQualifiedPath = objSiteObject.Get("canonicalName")
                                    ' If canonicalName can't be read, the distinguishedName stored
                                    ' in the enumeration record is reported instead.
                                    If Err.Number <> 0 Then
                                        strFullyQualifiedPath = objRS("distinguishedName").Value
                                    End If
                                    Err.Clear()
                                    ' Under Resume Next a failing Get leaves the variable
                                    ' untouched. Resetting it keeps the previous site's links from
                                    ' being reported for this one.
                                    varGpLink = Nothing

                                    varGpLink = objSiteObject.Get("gplink")

                                    If Not IsNothing(varGpLink) Then
                                        varGroupPolicyObjectLinkedToObject = Split(CStr(varGpLink), "]")
                                    End If
                                    ' Reset so that a missing or unreadable gPOptions reports
                                    ' "False" rather than the previous site's value.
                                    nGPOptions = 0
                                    strGPOOptionEnable = String.Empty
                                    nGPOptions = objSiteObject.Get("gPOptions")
                                    ' Only the value 1 counts as blocked inheritance; any other
                                    ' value reports "False".
                                    If nGPOptions = 1 Then
                                        strGPOOptionEnable = "True"
                                    Else
                                        strGPOOptionEnable = "False"
                                    End If

                                    ' An object without links still gets one row, with the three
                                    ' link columns left null.
                                    If IsNothing(varGpLink) Then
                                        Err.Clear()
                                        objReportRS.AddNew()
                                        objReportRS("DomainName") = _domainName
                                        objReportRS("HostName") = _hostName
                                        objReportRS("TargetHostName") = _targetHost
                                        objReportRS("Domain Name") = _domainName
                                        objReportRS("Object Name") = strCN
                                        objReportRS("Fully qualified domain name of object") = strFullyQualifiedPath
                                        objReportRS("No Override") = Nothing
                                        objReportRS("Disabled") = Nothing
                                        objReportRS("Group Policy Object Links") = Nothing
                                        objReportRS("Block Policy Inheritance") = strGPOOptionEnable
                                        objReportRS.Update()
                                        ' Err.Number is used as a Boolean here, so any nonzero
                                        ' code logs the error and discards the pending row.
                                        If Err.Number Then
                                            Call AdHelper.WriteToLog(Err.Number, Err.Description, "Site", GetReportName(_reportName))
                                            objReportRS.CancelUpdate()
                                        End If
                                        Err.Clear()
                                    Else
                                        ' For the three-element example this runs 2 then 1,
                                        ' reading elements 1 and 0. That skips the trailing empty
                                        ' element and walks the links from last to first.
                                        For lRecordCounter = UBound(varGroupPolicyObjectLinkedToObject) To LBound(varGroupPolicyObjectLinkedToObject) + 1 Step -1
                                            strNoOverride = String.Empty
                                            strDisabled = String.Empty
                                            varGPOLinkParts = Split(varGroupPolicyObjectLinkedToObject(lRecordCounter - 1), ";")
                                            strDisplayName = Mid(varGPOLinkParts(0), 9)
                                            ' The GPO is bound on the same target host as the site
                                            ' object.
                                            strGPOPath = "LDAP://" & _targetHost & "/" & Mid(varGPOLinkParts(0), 9)

                                            ' A row is written only when the linked GPO can be
                                            ' resolved; otherwise the error is recorded and the
                                            ' next link is tried.
                                            If AdHelper.GetGPOName(strGPOPath, strDisplayName, strLdapUserName, _password, strGPOLinks, objErrorHolder) Then
                                                ' The link option is a bit pair: 1 marks the link
                                                ' disabled, 2 marks it no-override, and 3 sets both.
                                                ' Any other value leaves both columns as empty
                                                ' strings.
                                                Select Case varGPOLinkParts(1)
                                                    Case 0
                                                        strNoOverride = "False"
                                                        strDisabled = "False"
                                                    Case 1
                                                        strNoOverride = "False"
                                                        strDisabled = "True"
                                                    Case 2
                                                        strNoOverride = "True"
                                                        strDisabled = "False"
                                                    Case 3
                                                        strNoOverride = "True"
                                                        strDisabled = "True"
                                                End Select
                                                Err.Clear()

                                                objReportRS.AddNew()
                                                objReportRS("DomainName") = _domainName
                                                objReportRS("HostName") = _hostName
                                                objReportRS("TargetHostName") = _targetHost
                                                objReportRS("Domain Name") = _domainName
                                                objReportRS("Object Name") = strCN
                                                objReportRS("Fully qualified domain name of object") = strFullyQualifiedPath
                                                objReportRS("Block Policy Inheritance") = strGPOOptionEnable
                                                objReportRS("No Override") = strNoOverride
                                                objReportRS("Disabled") = strDisabled
                                                objReportRS("Group Policy Object Links") = strGPOLinks
                                                objReportRS.Update()
                                                If Err.Number <> 0 Then
                                                    Call AdHelper.WriteToLog(Err.Number, Err.Description, "Site", GetReportName(_reportName))
                                                    objReportRS.CancelUpdate()
                                                End If
                                                Err.Clear()
                                                ' Cleared so the next link always starts from a
                                                ' fresh split.
                                                varGPOLinkParts = Nothing
                                            Else
                                                AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHost, _reportName, "Bind to: " & strADSPath, objErrorHolder(0), objErrorHolder(1), "Site", GetReportName(_reportName))
                                                If Not IsNothing(objErrorHolder) Then objErrorHolder = Nothing
                                            End If
                                        Next
                                    End If
                                Else
                                    ' A failed bind of the site object is recorded with the error
                                    ' code and text the helper returned.
                                    AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHost, _reportName, "Bind to: " & strADSPath, objErrorHolder(0), objErrorHolder(1), "Site", GetReportName(_reportName))
                                    ' A critical error code ends the whole loop, skipping the
                                    ' remaining records; the connections are still closed below.
                                    If AdHelper.IsCriticalErrorCode(objErrorHolder(0)) Then
                                        Exit Do
                                    End If
                                    If Not IsNothing(objErrorHolder) Then objErrorHolder = Nothing
                                End If
                                ' Without this the forward-only recordset would never reach EOF
                                ' and the loop would not end.
                                objRS.MoveNext()

                            Loop
                        End If
                    End If
                    ' The recordsets are closed before their connections.
                    objReportRS.Close()
                    If objRS.state Then
                        objRS.Close()
                    End If
                End If
                objReportConnection.Close()
                If objSiteConnection.state Then objSiteConnection.Close()
            End If

            ' These repeated checks close anything left open when an earlier open failed partway
            ' and the nested closes above were skipped.
            If objSiteConnection.state Then objSiteConnection.Close()
            If objRS.state Then objRS.Close()
            If objReportConnection.state Then objReportConnection.Close()
            If objReportRS.state Then objReportRS.Close()
            If Not IsNothing(objErrorHolder) Then
                objErrorHolder = Nothing
            End If

            ' Dropping the references releases the ADO and ADSI COM objects.
            objSiteObject = Nothing
            objSiteConnection = Nothing
            objRS = Nothing
            objReportConnection = Nothing
            objReportRS = Nothing
        End Sub

        ''' <summary>
        ''' This only sets the flag. CollectGpoLinks sees it at the top of its next loop pass, which
        ''' happens after DoEvents has let this handler run.
        ''' </summary>
        Private Sub RequestCancel() Handles objProcessingDlg.onReportCollectionCanceled
            _cancelRequested = True
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' An empty class exposed to COM under this ProgId.
    ''' </summary>
    <ProgId("SiteLink_NET.SiteLink")> Public Class SiteLink
    End Class

    ''' <summary>
    ''' Also empty, exposed to COM under its own ProgId.
    ''' </summary>
    <ProgId("SiteLinkBridge_NET.SiteLinkBridge")> Public Class SiteLinkBridge
    End Class
End Namespace
