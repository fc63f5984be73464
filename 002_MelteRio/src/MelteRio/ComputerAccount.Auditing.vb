' Collects the system access-control entries (SACL) of computer objects listed in an enumeration
' database and appends one report row per entry to a table in a second Jet database. Enumeration
' rows for the current host and class drive the loop. Each row's ADsPath is bound with the
' supplied credentials and its security descriptor is read. Entries gathered by
' CollectAceSecurityInfo into a shared list are then written out and removed. Errors are handled
' inline with On Error Resume Next, so Err is cleared before each step whose failure matters and
' checked right after it.
Option Strict Off
Option Explicit On

Imports EVRENOManager60

Namespace MelteRio
Partial Public Class ComputerAccount

    ''' <summary>
    ''' sTargetPath is the report database that receives rows; sEnumDBName is the database holding
    ''' the enumerated objects to visit.
    ''' </summary>
    Private Sub CollectComputerAuditing(ByRef sEnumDBName As String, ByRef sTargetPath As String, ByRef sUserName As String)
        ' Under Resume Next a failing statement is skipped and its target variable keeps its
        ' earlier value; the code relies on this by presetting strings and reading Err.Number
        ' after chosen steps.
        On Error Resume Next

        Dim adsError As Object = Nothing
        Dim tdDiscretionary As Object
        Dim AD As Object = Nothing
        Dim objAclDetailReport As Object
        Dim objAclDetailsRS As Object
        Dim objEnumRS As Object
        Dim objEnumConnection As Object
        Dim sSearchPath As String
        Dim sADsPath As String
        Dim sCanonicalName As String
        Dim sOwner As String
        Dim vAclEnum As Object
        Dim vSecDesc As Object
        Dim bCreateDelRightPresent As Boolean
        Dim aceList As System.Collections.Generic.List(Of ActiveDirectory.AceEntry)
        Dim sPermissionByTrustees As System.Collections.Generic.Dictionary(Of String, ActiveDirectory.AceCache)
        Dim sGroupName As String

        objEnumConnection = Nothing
        objEnumRS = Nothing
        objAclDetailsRS = Nothing
        objAclDetailReport = Nothing
        objEnumConnection = CreateObject("ADODB.Connection")
        ' Despite its name, objAclDetailsRS is a Connection to the report database;
        ' objAclDetailReport is the recordset opened over it.
        objAclDetailsRS = CreateObject("ADODB.Connection")
        aceList = New System.Collections.Generic.List(Of ActiveDirectory.AceEntry)
        sPermissionByTrustees = New System.Collections.Generic.Dictionary(Of String, ActiveDirectory.AceCache)

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        objAclDetailsRS.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & sTargetPath)
        If CBool(objAclDetailsRS.state) Then
            'open report
            objAclDetailReport = CreateObject("ADODB.Recordset")
            ' The condition 1=2 matches no rows, so the recordset opens empty and is used only to
            ' append with AddNew; cursor type 2 (dynamic) with lock type 3 (optimistic) makes it
            ' updatable.
            sSearchPath = "Select * from " & _tableName & " where 1=2"
            objAclDetailReport.Open(sSearchPath, objAclDetailsRS, 2, 3)
            If CBool(objAclDetailReport.state) Then
                objEnumConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & sEnumDBName)
                If CBool(objEnumConnection.state) Then
                    objEnumRS = CreateObject("ADODB.Recordset")
                    ' Enumeration rows are read with a forward-only (0), read-only (1) cursor,
                    ' since they are walked once and never changed.
                    objEnumRS.Open("Select * from tblADEnum where [HostName] = " & ActiveDirectory.AdHelper.Quotes(_hostName) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), objEnumConnection, 0, 1)
                    If CBool(objEnumRS.state) Then
                        While Not _cancelRequested And Not objEnumRS.EOF
                            ' Messages are pumped only when input is pending, which keeps the
                            ' window responsive during a long scan without calling DoEvents on
                            ' every row.
                            If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then
                                System.Windows.Forms.Application.DoEvents()
                            End If
                            sADsPath = objEnumRS("adspath").Value
                            ' Clearing here keeps an error left over from the previous row from
                            ' being taken for one raised by this bind.
                            Err.Clear()

                            If ActiveDirectory.AdHelper.ADsOpenObject(sADsPath, sUserName, _password, AD, adsError) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & objEnumRS("Name").Value)
                                Err.Clear()

                                ' The mask must include the SACL flag, otherwise the descriptor
                                ' read below carries no system ACL to enumerate.
                                AD.SetOption(ActiveDirectory.AdsConstants.AdsOption.ADS_OPTION_SECURITY_MASK, ActiveDirectory.AdsConstants.SecurityInformation.ADS_SECURITY_INFO_OWNER Or ActiveDirectory.AdsConstants.SecurityInformation.ADS_SECURITY_INFO_GROUP Or ActiveDirectory.AdsConstants.SecurityInformation.ADS_SECURITY_INFO_DACL Or ActiveDirectory.AdsConstants.SecurityInformation.ADS_SECURITY_INFO_SACL)
                                Err.Clear()

                                ' GetInfoEx loads these three attributes into the property cache;
                                ' an error here or in the descriptor Get leaves Err set, and the
                                ' object is then skipped by the check below.
                                AD.GetInfoEx(New Object() {"cn", "ntSecurityDescriptor", "canonicalName"}, 0)

                                'Get SDs RAW value
                                tdDiscretionary = AD.Get("ntSecurityDescriptor")

                                If Err.Number = 0 Then

                                    Err.Clear()
                                    ' Presetting to empty matters: if the Get fails, the
                                    ' assignment is skipped and the row's distinguishedName is
                                    ' used instead.
                                    sCanonicalName = String.Empty
                                    sCanonicalName = AD.Get("canonicalName")
                                    If Err.Number <> 0 Then
                                        sCanonicalName = objEnumRS("distinguishedName").Value
                                    End If

                                    'Reset Owner value
                                    sOwner = String.Empty
                                    ' Reset first so that a failed read leaves the owner blank
                                    ' rather than carrying over the previous object's owner.
                                    sOwner = tdDiscretionary.Owner

                                    'Get SACL rows
                                    vAclEnum = tdDiscretionary.SystemAcl

                                    ' sPermissionByTrustees is passed to this check and to every
                                    ' CollectAceSecurityInfo call, and it persists across all
                                    ' objects until it is cleared after the loop.
                                    bCreateDelRightPresent = ActiveDirectory.AdHelper.IsCreateOrDeleteRightPresentInACL(vAclEnum, sPermissionByTrustees)
                                    For Each vSecDesc In vAclEnum
                                        Call CollectAceSecurityInfo(vSecDesc, aceList, sPermissionByTrustees)
                                        Err.Clear()
                                        ' The name is read again for each ACE; if cn fails or
                                        ' comes back empty, AD.name is used instead.
                                        sGroupName = String.Empty
                                        sGroupName = AD.Get("cn")
                                        If ActiveDirectory.AdHelper.ISEmpty(sGroupName) Then
                                            Err.Clear()
                                            sGroupName = AD.name
                                        End If
                                        'here write output
                                        While aceList.Count > 0
                                            ' Rows are written from the head of the list, and each
                                            ' written entry is removed, so the list is empty
                                            ' before the next ACE. If one ACE leaves three
                                            ' entries, three rows are written and aceList drops to
                                            ' zero.
                                            Err.Clear()
                                            objAclDetailReport.AddNew()
                                            objAclDetailReport("Object Name") = sGroupName
                                            objAclDetailReport("Fully qualified domain name of object") = sCanonicalName
                                            ' Object Type is filled only when _objectType is 4;
                                            ' for any other value the column is left unset.
                                            If (_objectType = 4) Then
                                                objAclDetailReport("Object Type") = "Computer"
                                            End If
                                            objAclDetailReport("DomainName") = _domainName
                                            objAclDetailReport("HostName") = _hostName
                                            objAclDetailReport("Owner") = sOwner
                                            objAclDetailReport("Name") = aceList.Item(0).AccountName
                                            objAclDetailReport("Type") = aceList.Item(0).ACEType
                                            objAclDetailReport("Permissions") = aceList.Item(0).Permission
                                            objAclDetailReport("Inherited") = aceList.Item(0).InheritedAce
                                            objAclDetailReport("Apply To") = aceList.Item(0).ObjectNameToWhichACEApplies
                                            objAclDetailReport.Update()
                                            ' A failed Update is logged and the pending row is
                                            ' cancelled, so the next AddNew starts from a clean
                                            ' buffer; the entry is still removed and is not
                                            ' retried.
                                            If Err.Number <> 0 Then
                                                ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "ComputerAccount", GetReportTitle(_reportName))
                                                objAclDetailReport.CancelUpdate()
                                            End If
                                            Err.Clear()
                                            aceList.RemoveAt(0)
                                        End While
                                    Next vSecDesc
                                End If
                            Else
                                ' adsError holds the error details from the failed bind.
                                ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & sADsPath, adsError(0), adsError(1), "ComputerAccount", GetReportTitle(_reportName))
                                ' A critical bind error ends the whole scan and leaves the
                                ' remaining enumeration rows unvisited; other bind errors are
                                ' recorded and the next row is tried.
                                If ActiveDirectory.AdHelper.IsCriticalErrorCode(adsError(0)) Then
                                    Exit While
                                Else
                                    If Not IsNothing(adsError) Then
                                        adsError = Nothing
                                    End If
                                End If
                            End If
                            ' This is reached after successful binds and after non-critical failed
                            ' ones alike, so each of those rows advances the loop exactly once.
                            objEnumRS.MoveNext()
                        End While
                    End If
                End If
                objAclDetailReport.Close()

                If CBool(objEnumRS.state) Then
                    objEnumRS.Close()
                End If
            End If
            objAclDetailsRS.Close()
            If CBool(objEnumConnection.state) Then
                objEnumConnection.Close()
            End If
        End If
        ' How far the opens got decides which objects are still open here, so each one is closed
        ' only if its state reports it open.
        sPermissionByTrustees.Clear()
        If CBool(objEnumConnection.state) Then
            objEnumConnection.Close()
        End If
        If CBool(objEnumRS.state) Then
            objEnumRS.Close()
        End If
        If CBool(objAclDetailsRS.state) Then
            objAclDetailsRS.Close()
        End If
        If CBool(objAclDetailReport.state) Then
            objAclDetailReport.Close()
        End If
        If Not IsNothing(adsError) Then
            adsError = Nothing
        End If

        ' References are released so the COM objects behind them can be freed once the method
        ' returns.
        aceList = Nothing
        AD = Nothing
        objEnumConnection = Nothing
        objEnumRS = Nothing
        objAclDetailsRS = Nothing
        objAclDetailReport = Nothing
    End Sub

End Class
End Namespace
