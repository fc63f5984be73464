' Fills a Jet report table with the security settings of a domain's root object, read over LDAP.
' Both methods follow the same path: open the Jet database named by p_DBCatalog, open an empty
' updatable recordset on _tableName, bind to RootDSE on _targetHostName with p_UserName and
' _password, then rebind to the object named by defaultNamingContext. CollectAuditEntries turns
' each system ACL entry into rows through DescribeAce, while CollectDelegatedTasks groups
' discretionary ACL entries with MapAceToRights and expands each group with AddDelegatedTasks.
' Errors are handled inline under On Error Resume Next, so Err is cleared before each call whose
' outcome is checked, and failed binds or row writes are logged instead of raised.
Namespace MelteRio
Partial Public Class Domain
    ''' <summary>
    ''' Writes one report row per described entry of the domain root's system ACL, each carrying the
    ''' object's dc name, canonical name and owner.
    ''' </summary>
    Private Sub CollectAuditEntries(ByRef p_EnumDBName As String, ByRef p_DBCatalog As String, ByRef p_UserName As String)
        ' With errors resumed, every later test of Err.Number only reflects the call made since
        ' the last Err.Clear.
        On Error Resume Next
        Dim rsReport As Object
        Dim MDatabase As Object
        Dim objAcl, objACE As Object
        Dim strDomainname, strTableName, strPermissions As String
        Dim strQuery As String
        Dim objFindAllCreateChildDenyACE As Boolean
        Dim oInfo As Object
        Dim objRootDSE As String
        Dim colComputers As Object
        Dim objSDObj As Object
        Dim colSortedACL As System.Collections.Generic.List(Of ActiveDirectory.AceEntry)
        Dim oListOfCreateChildDenyACEInACL As Dictionary(Of String, ActiveDirectory.AceCache)
        objSDObj = Nothing
        rsReport = Nothing
        MDatabase = Nothing
        MDatabase = CreateObject("ADODB.Connection")
        colSortedACL = New System.Collections.Generic.List(Of ActiveDirectory.AceEntry)
        oListOfCreateChildDenyACEInACL = New Dictionary(Of String, ActiveDirectory.AceCache)
        objProcessingDlg.SetReportDescription("Collecting '" + GetReportName(_reportName) + "' report for '" + _domainName + "'")
        ' The cancel button stays usable because the DoEvents calls below pump messages between
        ' the slow LDAP steps.
        objProcessingDlg.EnableCancelButton(True)

        ' The catalog path is appended to the connection string as given.
        MDatabase.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & p_DBCatalog)
        If MDatabase.state Then
            rsReport = CreateObject("ADODB.Recordset")
            ' The condition 1=2 matches no rows, so the recordset carries only the table's columns
            ' and is used just for AddNew.
            strQuery = "Select * from " + _tableName + " where 1=2"
            ' ADO cursor type 2 (dynamic) and lock type 3 (optimistic) make the recordset
            ' updatable.
            rsReport.Open(strQuery, MDatabase, 2, 3)
            If rsReport.state Then
                colComputers = GetObject("LDAP:")
                objRootDSE = "LDAP://" + _targetHostName + "/RootDSE"
                ' Messages are pumped only when GetInputState reports pending input.
                If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                Err.Clear()
                ' On success oInfo holds the bound object; on failure the else branch reports the
                ' first two elements of objSDObj.
                If (ActiveDirectory.AdHelper.ADsOpenObject(objRootDSE, p_UserName, _password, oInfo, objSDObj)) Then

                    objRootDSE = Replace(objRootDSE, "RootDSE", "")
                    objRootDSE = objRootDSE & oInfo.Get("defaultNamingContext")
                    If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                    Err.Clear()
                    If (ActiveDirectory.AdHelper.ADsOpenObject(objRootDSE, p_UserName, _password, oInfo, objSDObj)) Then
                        If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                        Err.Clear()
                        ' The mask asks for owner, group, DACL and SACL; without the SACL bit the
                        ' SystemAcl read below has nothing to return.
                        oInfo.SetOption(ActiveDirectory.AdsConstants.AdsOption.ADS_OPTION_SECURITY_MASK, ActiveDirectory.AdsConstants.SecurityInformation.ADS_SECURITY_INFO_OWNER Or ActiveDirectory.AdsConstants.SecurityInformation.ADS_SECURITY_INFO_GROUP Or ActiveDirectory.AdsConstants.SecurityInformation.ADS_SECURITY_INFO_DACL Or ActiveDirectory.AdsConstants.SecurityInformation.ADS_SECURITY_INFO_SACL)
                        Err.Clear()

                        ' GetInfoEx loads these attributes into the property cache under the mask
                        ' just set.
                        oInfo.GetInfoEx(New Object() {"cn", "canonicalName", "ntSecurityDescriptor"}, 0)
                        Err.Clear()

                        objAcl = oInfo.Get("ntSecurityDescriptor")
                        ' If the descriptor can't be read, no rows are written, but the recordset
                        ' and connection are still closed below.
                        If Err.Number = 0 Then
                            Err.Clear()
                            strDomainname = String.Empty
                            strDomainname = oInfo.Get("canonicalName")
                            ' The owner is taken once and written into the Owner column of every
                            ' row.
                            strPermissions = objAcl.Owner
                            Dim colSystemAcl As Object
                            colSystemAcl = objAcl.SystemAcl
                            ' The dictionary is handed to IsCreateOrDeleteRightPresentInACL before
                            ' the loop, and the same dictionary is then passed to DescribeAce for
                            ' every entry.
                            objFindAllCreateChildDenyACE = ActiveDirectory.AdHelper.IsCreateOrDeleteRightPresentInACL(colSystemAcl, oListOfCreateChildDenyACEInACL)
                            For Each objACE In colSystemAcl
                                ' DescribeAce adds entries to colSortedACL; the While loop below
                                ' drains it, so the list is empty again before the next entry.
                                DescribeAce(objACE, colSortedACL, oListOfCreateChildDenyACEInACL)
                                strTableName = String.Empty
                                ' The trimmed dc attribute becomes the Object Name of each row.
                                strTableName = Trim(oInfo.Get("dc"))
                                While (colSortedACL.Count > 0)
                                    Err.Clear()
                                    rsReport.AddNew()
                                    rsReport("Object Name") = strTableName
                                    rsReport("Fully qualified domain name of object") = strDomainname
                                    ' Report type 4 fills Object Type and leaves TargetHostName
                                    ' unset; any other type does the reverse.
                                    If _reportType = 4 Then
                                        rsReport("Object Type") = "Domain"
                                    End If
                                    rsReport("DomainName") = _domainName
                                    rsReport("HostName") = _hostName
                                    If _reportType <> 4 Then
                                        rsReport("TargetHostName") = _targetHostName
                                    End If
                                    rsReport("Owner") = strPermissions
                                    rsReport("Name") = colSortedACL(0).AccountName
                                    rsReport("Type") = colSortedACL(0).ACEType
                                    rsReport("Permissions") = colSortedACL(0).Permission
                                    rsReport("Inherited") = colSortedACL(0).InheritedAce
                                    rsReport("Apply To") = colSortedACL(0).ObjectNameToWhichACEApplies
                                    rsReport.Update()
                                    ' A failed Update is logged and cancelled so the pending new
                                    ' row is dropped before the next AddNew, and the loop goes on.
                                    If Err.Number Then
                                        ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Domain", GetReportName(_reportName))
                                        rsReport.CancelUpdate()
                                    End If
                                    Err.Clear()
                                    ' The front entry is removed even after a failed row, which is
                                    ' what ends the loop.
                                    colSortedACL.RemoveAt(0)
                                End While
                            Next

                        End If
                    Else
                        'bind to failed
                        ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " + objRootDSE, objSDObj(0), objSDObj(1), "Domain", GetReportName(_reportName))
                        ' The error details in objSDObj were reported just above together with the
                        ' bind path, after which the reference is dropped.
                        If Not IsNothing(objSDObj) Then objSDObj = Nothing
                    End If
                Else
                    'bind to failed
                    ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " + objRootDSE, objSDObj(0), objSDObj(1), "Domain", GetReportName(_reportName))
                    If Not IsNothing(objSDObj) Then objSDObj = Nothing
                End If
                ' The recordset is closed whether or not the binds succeeded.
                rsReport.Close()
            End If
            MDatabase.Close()
        End If
        ' Cleanup repeats the closes guarded by state, so paths that already closed their objects
        ' do nothing here.
        oListOfCreateChildDenyACEInACL.Clear()
        If MDatabase.state Then MDatabase.Close()
        If rsReport.state Then rsReport.Close()
        If Not IsNothing(objSDObj) Then objSDObj = Nothing
        colSortedACL = Nothing
        colComputers = Nothing
        oInfo = Nothing
        MDatabase = Nothing
        rsReport = Nothing
    End Sub
    ''' <summary>
    ''' Writes one report row per delegated task found for each account in the domain root's
    ''' discretionary ACL.
    ''' </summary>
    Private Sub CollectDelegatedTasks(ByRef p_EnumDBName As String, ByRef p_DBCatalog As String, ByRef p_UserName As String)

        On Error Resume Next
        Dim rsReport As Object
        Dim MDatabase As Object
        Dim objAcl, objACE As Object
        Dim strDomainname, strTableName As String
        Dim strQuery As String
        ' Collects one AccountAccessEntry per string key, built from the DACL by MapAceToRights.
        Dim objFindAllCreateChildDenyACE As System.Collections.Generic.Dictionary(Of String, ActiveDirectory.AccountAccessEntry)
        Dim oInfo As Object
        Dim objRootDSE As String
        Dim colComputers As Object
        Dim objSDObj As Object
        Dim delegatedTask As ActiveDirectory.AccountAccessEntry
        objSDObj = Nothing
        rsReport = Nothing
        MDatabase = Nothing
        MDatabase = CreateObject("ADODB.Connection")

        objFindAllCreateChildDenyACE = New Dictionary(Of String, ActiveDirectory.AccountAccessEntry)
        objProcessingDlg.SetReportDescription("Collecting '" + GetReportName(_reportName) + "' report for '" + _domainName + "'")
        objProcessingDlg.EnableCancelButton(True)

        MDatabase.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & p_DBCatalog)
        If MDatabase.state Then
            rsReport = CreateObject("ADODB.Recordset")
            strQuery = "Select * from " + _tableName + " where 1=2"
            rsReport.Open(strQuery, MDatabase, 2, 3)
            If rsReport.state Then
                colComputers = GetObject("LDAP:")
                objRootDSE = "LDAP://" + _targetHostName + "/RootDSE"
                If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                Err.Clear()
                If (ActiveDirectory.AdHelper.ADsOpenObject(objRootDSE, p_UserName, _password, oInfo, objSDObj)) Then
                    If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                    objRootDSE = Replace(objRootDSE, "RootDSE", "")
                    objRootDSE = objRootDSE & oInfo.Get("defaultNamingContext")
                    If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                    Err.Clear()
                    If (ActiveDirectory.AdHelper.ADsOpenObject(objRootDSE, p_UserName, _password, oInfo, objSDObj)) Then
                        If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                        Err.Clear()

                        ' No security mask is set here, since only the owner-independent DACL is
                        ' read.
                        oInfo.GetInfoEx(New Object() {"ntSecurityDescriptor", "canonicalName"}, 0)
                        Err.Clear()
                        objAcl = oInfo.Get("ntSecurityDescriptor")
                        ' If the descriptor can't be read, nothing is written and control falls
                        ' through to closing the recordset.
                        If Err.Number = 0 Then
                            Err.Clear()
                            strDomainname = String.Empty
                            strDomainname = oInfo.Get("canonicalName")
                            ' Every DACL entry goes through MapAceToRights, which merges it into
                            ' the dictionary before any row is written.
                            For Each objACE In objAcl.DiscretionaryAcl
                                MapAceToRights(objACE, objFindAllCreateChildDenyACE)
                            Next
                            ' The dc attribute is read once and used as Object Name for all rows.
                            strTableName = oInfo.Get("dc")
                            For Each nextCreateChildDeniedObject As KeyValuePair(Of String, ActiveDirectory.AccountAccessEntry) In objFindAllCreateChildDenyACE
                                ' AddDelegatedTasks fills the entry's DelegatedTasks list, which
                                ' the While loop then drains into rows in list order.
                                AddDelegatedTasks(nextCreateChildDeniedObject.Value)
                                delegatedTask = nextCreateChildDeniedObject.Value
                                While (delegatedTask.DelegatedTasks.Count > 0)
                                    Err.Clear()
                                    rsReport.AddNew()
                                    rsReport("Object Name") = strTableName
                                    rsReport("Fully qualified domain name of object") = strDomainname
                                    rsReport("DomainName") = _domainName
                                    rsReport("HostName") = _hostName
                                    rsReport("TargetHostName") = _targetHostName
                                    rsReport("Name") = delegatedTask.AccountName
                                    rsReport("Delegated Task") = delegatedTask.DelegatedTasks(0)
                                    rsReport.Update()
                                    ' As in the audit report, a failed Update is logged and
                                    ' cancelled so it does not block the next AddNew.
                                    If Err.Number Then
                                        ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Domain", GetReportName(_reportName))
                                        rsReport.CancelUpdate()
                                    End If
                                    Err.Clear()
                                    ' Removing the front task whatever the outcome guarantees the
                                    ' loop ends.
                                    delegatedTask.DelegatedTasks.RemoveAt(0)
                                End While
                                Err.Clear()
                                delegatedTask = Nothing
                            Next
                            ' The dictionary is emptied only after every account's tasks have been
                            ' written.
                            objFindAllCreateChildDenyACE.Clear()
                        End If
                    Else
                        'bind to failed
                        ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " + objRootDSE, objSDObj(0), objSDObj(1), "Domain", GetReportName(_reportName))
                        ' The error details in objSDObj were reported just above together with the
                        ' bind path, after which the reference is dropped.
                        If Not IsNothing(objSDObj) Then objSDObj = Nothing
                    End If
                Else
                    'bind to failed
                    ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHostName, _reportName, "Bind to: " + objRootDSE, objSDObj(0), objSDObj(1), "Domain", GetReportName(_reportName))
                    If Not IsNothing(objSDObj) Then objSDObj = Nothing
                End If
                ' The recordset is closed whether or not the binds succeeded.
                rsReport.Close()
            End If
            MDatabase.Close()
        End If
        ' These guarded closes only act on objects still open, so they are harmless after the
        ' normal closes above.
        If MDatabase.state Then MDatabase.Close()
        If rsReport.state Then rsReport.Close()
        If Not IsNothing(objSDObj) Then objSDObj = Nothing
        colComputers = Nothing
        oInfo = Nothing
        MDatabase = Nothing
        rsReport = Nothing
    End Sub
End Class
End Namespace
