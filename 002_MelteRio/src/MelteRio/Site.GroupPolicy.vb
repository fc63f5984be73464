Imports System.Runtime.InteropServices

Namespace MelteRio
    Partial Public Class Site

#Region "Site"
        Private Sub CollectGpoLinks(ByRef strEnumDbPath As String, ByRef strReportDbPath As String, ByRef strLdapUserName As String)
            ' Error handling is On Error Resume Next, so a failing call never stops the method;
            ' each check of Err.Number depends on the Err.Clear placed just before the call it
            ' tests.
            On Error Resume Next
            Dim lRecordCounter As Short
            Dim nElementID As Short
            Dim objSiteConnection As Object
            Dim objSiteRS As Object
            Dim objRS As Object
            Dim objSiteCMD As Object
            Dim objSiteObject As Object = Nothing
            objSiteConnection = Nothing
            objRS = Nothing
            Dim objADSPath, strName, strDisabled, strDisplayName, strFullyQualifiedPath As String
            Dim strGPOLinks As String = Nothing
            Dim strNoOverride, strCN, strGPOOptionEnable, strFQDN As String
            Dim objErrorHolder, varGpLinksArray, varGPOLinkParts As Object
            Dim varGroupPolicyObjectLinkedToObject As Object = Nothing
            objErrorHolder = Nothing
            objSiteRS = Nothing
            objSiteCMD = Nothing

            'Create ADO connection object pointing to database
            objSiteConnection = CreateObject("ADODB.Connection")
            objSiteRS = CreateObject("ADODB.Connection")

            objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _domainName & "'")
            objProcessingDlg.EnableCancelButton(True)

            objSiteRS.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strReportDbPath)
            If objSiteRS.state Then
                objSiteCMD = CreateObject("ADODB.Recordset")
                ' The condition 1=2 matches no rows, so this opens an empty updatable recordset
                ' used only to add rows (forward-only cursor, pessimistic locking).
                strFQDN = "Select * from " & _tableName & " where 1=2"
                objSiteCMD.Open(strFQDN, objSiteRS, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockPessimistic)

                If objSiteCMD.state Then
                    objSiteConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strEnumDbPath)

                    If objSiteConnection.state Then
                        objRS = CreateObject("ADODB.Recordset")
                        ' Forward-only, read-only: the sites are only read once, in order.
                        objRS.Open("Select * from tblADEnum where [HostName] = " & AdHelper.Quotes(_targetHost) & " And [ClassName] = " & AdHelper.Quotes(_className), objSiteConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)

                        If objRS.state Then
                            ' Cancellation is checked once per site, so a site already being
                            ' processed is finished before the loop stops.
                            Do While (Not _cancelRequested) And (Not objRS.EOF)

                                ' DoEvents runs only when input is pending, so the dialog's Cancel
                                ' click can be handled without pumping messages on every site.
                                If AdsConstants.GetInputState() <> 0 Then
                                    Application.DoEvents()
                                End If
                                objADSPath = CStr(objRS("adspath").Value)
                                Err.Clear()
                                If AdHelper.ADsOpenObject(objADSPath, strLdapUserName, _password, objSiteObject, objErrorHolder) Then

                                    objProcessingDlg.SetReportItemDescription("Processing: " & objRS("Name").Value)
                                    Err.Clear()
                                    objSiteObject.GetInfoEx(New Object() {"cn", "canonicalName", "gplink"}, 0)

                                    Err.Clear()
                                    strCN = String.Empty
                                    strCN = Trim(objSiteObject.Get("cn"))
                                    Err.Clear()
                                    Err.Clear()

                                    strFullyQualifiedPath = String.Empty
                                    strFullyQualifiedPath = objSiteObject.Get("canonicalName")
                                    ' If canonicalName cannot be read, the distinguishedName
                                    ' stored in the inventory is used instead.
                                    If Err.Number <> 0 Then
                                        strFullyQualifiedPath = objRS("distinguishedName").Value
                                    End If
                                    Err.Clear()
                                    ' Reset for each site, so a site with no gplink value is not
                                    ' given the previous site's links.
                                    varGpLinksArray = Nothing

                                    varGpLinksArray = objSiteObject.Get("gplink")

                                    If Not IsNothing(varGpLinksArray) Then
                                        varGroupPolicyObjectLinkedToObject = Split(CStr(varGpLinksArray), "]")
                                    End If
                                    nElementID = 0
                                    strGPOOptionEnable = String.Empty
                                    ' If gPOptions is absent, the read fails and the value stays
                                    ' 0, which is reported as "False".
                                    nElementID = objSiteObject.Get("gPOptions")
                                    If nElementID = 1 Then
                                        strGPOOptionEnable = "True"
                                    Else
                                        strGPOOptionEnable = "False"
                                    End If

                                    ' A site with no links still gets one row, with the link
                                    ' columns left empty.
                                    If IsNothing(varGpLinksArray) Then
                                        Err.Clear()
                                        objSiteCMD.AddNew()
                                        objSiteCMD("DomainName") = _domainName
                                        objSiteCMD("HostName") = _hostName
                                        objSiteCMD("TargetHostName") = _targetHost
                                        objSiteCMD("Domain Name") = _domainName
                                        objSiteCMD("Object Name") = strCN
                                        objSiteCMD("Fully qualified domain name of object") = strFullyQualifiedPath
                                        objSiteCMD("No Override") = Nothing
                                        objSiteCMD("Disabled") = Nothing
                                        objSiteCMD("Group Policy Object Links") = Nothing
                                        objSiteCMD("Block Policy Inheritance") = strGPOOptionEnable
                                        objSiteCMD.Update()
                                        ' CancelUpdate drops the failed pending row so the next
                                        ' AddNew starts clean.
                                        If Err.Number Then
                                            Call AdHelper.WriteToLog(Err.Number, Err.Description, "Site", GetReportName(_reportName))
                                            objSiteCMD.CancelUpdate()
                                        End If
                                        Err.Clear()
                                    Else
                                        ' Runs from UBound down to LBound+1 and reads element
                                        ' lRecordCounter-1, which skips the trailing empty
                                        ' element. In the example above (UBound 2), elements 1 and
                                        ' 0 are read, last link first.
                                        For lRecordCounter = UBound(varGroupPolicyObjectLinkedToObject) To LBound(varGroupPolicyObjectLinkedToObject) + 1 Step -1
                                            strNoOverride = String.Empty
                                            strDisabled = String.Empty
                                            varGPOLinkParts = Split(varGroupPolicyObjectLinkedToObject(lRecordCounter - 1), ";")
                                            strDisplayName = Mid(varGPOLinkParts(0), 9)
                                            ' The path is rebuilt against _targetHost, so the
                                            ' policy is looked up on the same host as the site.
                                            strName = "LDAP://" & _targetHost & "/" & Mid(varGPOLinkParts(0), 9)

                                            If AdHelper.GetGPOName(strName, strDisplayName, strLdapUserName, _password, strGPOLinks, objErrorHolder) Then
                                                ' The link option value sets Disabled when it is 1
                                                ' or 3 and No Override when it is 2 or 3. Any other
                                                ' value leaves both fields empty.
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

                                                objSiteCMD.AddNew()
                                                objSiteCMD("DomainName") = _domainName
                                                objSiteCMD("HostName") = _hostName
                                                objSiteCMD("TargetHostName") = _targetHost
                                                objSiteCMD("Domain Name") = _domainName
                                                objSiteCMD("Object Name") = strCN
                                                objSiteCMD("Fully qualified domain name of object") = strFullyQualifiedPath
                                                objSiteCMD("Block Policy Inheritance") = strGPOOptionEnable
                                                objSiteCMD("No Override") = strNoOverride
                                                objSiteCMD("Disabled") = strDisabled
                                                objSiteCMD("Group Policy Object Links") = strGPOLinks
                                                objSiteCMD.Update()
                                                If Err.Number <> 0 Then
                                                    Call AdHelper.WriteToLog(Err.Number, Err.Description, "Site", GetReportName(_reportName))
                                                    objSiteCMD.CancelUpdate()
                                                End If
                                                Err.Clear()
                                                varGPOLinkParts = Nothing
                                            Else
                                                ' A failed policy lookup is recorded and skips only
                                                ' this link; the remaining links of the site are
                                                ' still processed.
                                                AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHost, _reportName, "Bind to: " & objADSPath, objErrorHolder(0), objErrorHolder(1), "Site", GetReportName(_reportName))
                                                If Not IsNothing(objErrorHolder) Then objErrorHolder = Nothing
                                            End If
                                        Next
                                    End If
                                Else
                                    AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHost, _reportName, "Bind to: " & objADSPath, objErrorHolder(0), objErrorHolder(1), "Site", GetReportName(_reportName))
                                    ' A critical bind error ends the whole run; any other bind
                                    ' error only skips this site.
                                    If AdHelper.IsCriticalErrorCode(objErrorHolder(0)) Then
                                        Exit Do
                                    End If
                                    If Not IsNothing(objErrorHolder) Then objErrorHolder = Nothing
                                End If
                                objRS.MoveNext()

                            Loop
                        End If
                    End If
                    ' These closes run even after a cancel or an Exit Do, so partially collected
                    ' rows stay in the report.
                    objSiteCMD.Close()
                    If objRS.state Then
                        objRS.Close()
                    End If
                End If
                objSiteRS.Close()
                If objSiteConnection.state Then objSiteConnection.Close()
            End If

            ' This second round of closing covers the cases where an open failed above. A close
            ' call on an object that is still Nothing only raises an error, which Resume Next
            ' skips.
            If objSiteConnection.state Then objSiteConnection.Close()
            If objRS.state Then objRS.Close()
            If objSiteRS.state Then objSiteRS.Close()
            If objSiteCMD.state Then objSiteCMD.Close()
            If Not IsNothing(objErrorHolder) Then
                objErrorHolder = Nothing
            End If

            objSiteObject = Nothing
            objSiteConnection = Nothing
            objRS = Nothing
            objSiteRS = Nothing
            objSiteCMD = Nothing
        End Sub

        ''' <summary>
        ''' This only sets a flag. The collection loop reads it before starting the next site.
        ''' </summary>
        Private Sub RequestCancel() Handles objProcessingDlg.onReportCollectionCanceled
            _cancelRequested = True
        End Sub
#End Region
    End Class

    <ProgId("SiteLink_NET.SiteLink")> Public Class SiteLink
    End Class

    <ProgId("SiteLinkBridge_NET.SiteLinkBridge")> Public Class SiteLinkBridge
    End Class
End Namespace
