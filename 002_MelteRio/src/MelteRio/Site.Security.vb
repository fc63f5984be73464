Namespace MelteRio
Partial Public Class Site

    ' Local variable(s) to hold property value(s)
    '****************************************************************************************
    '****************************************************************************************
    '*****************************************************************************************************
    '* Name:        CollectPermissions
    '* Inputs:
    '*     strEnumDbPath:
    '*     strReportDbPath:
    '*     strUserName:
    '*
    '* Purpose: Collects exchange and replication sites
    '*
    '*****************************************************************************************************
    Private Sub CollectPermissions(ByRef strEnumDbPath As String, _
                                     ByRef strReportDbPath As String, _
                                           ByRef strUserName As String)
        ' Every failing statement below is skipped rather than raised, so the Err.Clear calls
        ' before each Err.Number check decide which branch runs; moving or dropping one makes a
        ' stale error steer the next check.
        On Error Resume Next
        Dim adoHostConnection As Object, adoCollectionConnection As Object
        Dim strTargetLDAPPath As String, objLeafCn As Object, adoComputersTemplateTable As Object

        Dim objSD As Object, objACL As Object

        Dim objACE As Object
        Dim bCreateOrDeletePermissionsPresent As Boolean
        Dim colGroupAces As List(Of ActiveDirectory.AceEntry)
        Dim vReturnCode As Object
        Dim rLeafCn As Object
        Dim dicSIDs As Dictionary(Of String, ActiveDirectory.AceCache)
        Dim strReportTablePath As String
        Dim strObjCanonicalName As String
        Dim strObjectName As String
        Dim strExchangeServerFQName As String
        '
        adoHostConnection = Nothing : objLeafCn = Nothing
        adoCollectionConnection = Nothing
        adoComputersTemplateTable = Nothing
        '
        'Instantiate ADO object
        adoHostConnection = CreateObject("ADODB.Connection")
        'Instantiate ADO object
        adoCollectionConnection = CreateObject("ADODB.Connection")
        '
        colGroupAces = New List(Of ActiveDirectory.AceEntry)
        dicSIDs = New Dictionary(Of String, ActiveDirectory.AceCache)
        '
        With objProcessingDlg
            .SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _domainName & "'")
            .EnableCancelButton(True)
        End With
        'Create connection to Access data source(collection.mdb)
        adoCollectionConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strReportDbPath)
        'If database is opened
        If adoCollectionConnection.state Then
            adoComputersTemplateTable = CreateObject("ADODB.Recordset")
            'Open recordset
            strReportTablePath = "Select * from " & _tableName & " where 1=2"
            ' Cursor 2 and lock 3 are adOpenDynamic and adLockOptimistic, which let AddNew and
            ' Update write rows.
            adoComputersTemplateTable.Open(strReportTablePath, adoCollectionConnection, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic)
            'If database is opened
            If adoComputersTemplateTable.state Then
                'Open connection to Access data source(EVRENORep.mdb)
                adoHostConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strEnumDbPath)
                'If database is opened
                If adoHostConnection.state Then
                    ' Collect Exchange or replication sites
                    ' Instantiate aDo objects
                    objLeafCn = CreateObject("ADODB.Recordset")
                    'Open recordset
                    objLeafCn.Open("Select * from tblADEnum where [HostName] = " & ActiveDirectory.AdHelper.Quotes(_targetHost) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), adoHostConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)
                    'If recordset is opened
                    If objLeafCn.state Then
                        ' The run stops at the end of the enumeration or as soon as a cancel is
                        ' flagged, and only between objects.
                        While Not _cancelRequested And Not objLeafCn.EOF
                            ' Messages are pumped only when input is waiting, so the dialog stays
                            ' responsive without slowing every record.
                            If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                            'Save LDAP path of the Object
                            strTargetLDAPPath = objLeafCn("adspath").Value
                            '
                            Err.Clear()
                            If ActiveDirectory.AdHelper.ADsOpenObject(strTargetLDAPPath, strUserName, _password, rLeafCn, vReturnCode) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & objLeafCn("Name").Value)
                                Err.Clear()
                                ' All three attributes are loaded into the property cache in one
                                ' call before the Get calls read them.
                                rLeafCn.GetInfoEx(New Object() {"cn", "canonicalName", "ntSecurityDescriptor"}, 0)
                                Err.Clear()
                                objSD = rLeafCn.Get("ntSecurityDescriptor")
                                ' An object whose security descriptor cannot be read produces no
                                ' rows at all.
                                If Err.Number = 0 Then
                                    Err.Clear()
                                    ' The reset matters because a failed Get leaves the variable
                                    ' untouched, which would carry the previous object's value
                                    ' into this one.
                                    strObjCanonicalName = String.Empty
                                    strObjCanonicalName = rLeafCn.Get("canonicalName")
                                    If Err.Number <> 0 Then
                                        ' The distinguished name from the enumeration table stands
                                        ' in when canonicalName cannot be read.
                                        strObjCanonicalName = objLeafCn("distinguishedName").Value
                                    End If
                                    ' The reset keeps a failed Owner read from reusing the
                                    ' previous object's owner.
                                    strExchangeServerFQName = String.Empty
                                    strExchangeServerFQName = objSD.Owner
                                    '
                                    objACL = objSD.DiscretionaryAcl
                                    bCreateOrDeletePermissionsPresent = ActiveDirectory.AdHelper.IsCreateOrDeleteRightPresentInACL(objACL, dicSIDs)
                                    For Each objACE In objACL
                                        ' CollectAceDetails adds entries to colGroupAces, and the
                                        ' loop below writes one row for each.
                                        Call CollectAceDetails(objACE, colGroupAces, dicSIDs)
                                        strObjectName = String.Empty
                                        ' Reset first for the same reason as the canonical name,
                                        ' and the ADSI Name property is the fallback when cn is
                                        ' blank.
                                        strObjectName = Trim(rLeafCn.Get("cn"))
                                        If ActiveDirectory.AdHelper.ISEmpty(strObjectName) Then
                                            Err.Clear()
                                            strObjectName = rLeafCn.name
                                        End If
                                        ' The list is drained from the front, so it is empty again
                                        ' before the next entry is processed.
                                        Do While colGroupAces.Count > 0
                                            ' write the data to the Access tables(collection, site, container, organization unit)
                                            Err.Clear()
                                            adoComputersTemplateTable.AddNew()
                                            adoComputersTemplateTable("Object Name") = strObjectName
                                            adoComputersTemplateTable("Fully qualified domain name of " & "object") = strObjCanonicalName
                                            If _objectType = 4 Then 'If the object type is site
                                                '                                       'Object type - no locations in tblADEnumLocation table
                                                '                                       'the Site object will be listed in the Container report
                                                adoComputersTemplateTable("Object Type") = "Site"
                                            End If
                                            adoComputersTemplateTable("DomainName") = _domainName
                                            adoComputersTemplateTable("HostName") = _hostName
                                            ' Only non-site rows fill TargetHostName and Domain
                                            ' Name, and only site rows fill Object Type.
                                            If _objectType <> 4 Then
                                                adoComputersTemplateTable("TargetHostName") = _targetHost
                                                adoComputersTemplateTable("Domain Name") = _domainName
                                            End If
                                            adoComputersTemplateTable("Owner") = strExchangeServerFQName
                                            adoComputersTemplateTable("Name") = colGroupAces.Item(0).AccountName
                                            adoComputersTemplateTable("Type") = colGroupAces.Item(0).ACEType
                                            adoComputersTemplateTable("Permissions") = colGroupAces.Item(0).Permission
                                            adoComputersTemplateTable("Inherited") = colGroupAces.Item(0).InheritedAce
                                            adoComputersTemplateTable("Apply To") = colGroupAces.Item(0).ObjectNameToWhichACEApplies
                                            adoComputersTemplateTable.Update()
                                            '                                     ' Dismiss changes in a case of an error
                                            If Err.Number Then
                                                Call ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Site", GetReportName(_reportName))
                                                adoComputersTemplateTable.CancelUpdate()
                                            End If
                                            Err.Clear()
                                            ' Removal runs even after a failed write, so a row
                                            ' that keeps failing cannot loop forever.
                                            colGroupAces.RemoveAt(0)
                                        Loop
                                    Next
                                End If
                            Else
                                Call ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHost, _reportName, "Bind to: " & strTargetLDAPPath, vReturnCode(0), vReturnCode(1), "Site", GetReportName(_reportName))
                                ' A critical bind error ends the whole run, and any other bind
                                ' error only skips this object.
                                If ActiveDirectory.AdHelper.IsCriticalErrorCode(vReturnCode(0)) Then
                                    Exit While
                                Else
                                    If Not IsNothing(vReturnCode) Then
                                        vReturnCode = Nothing
                                    End If
                                End If
                            End If
                            ' The cursor advances whether or not the bind succeeded, so one failed
                            ' object never stalls the loop.
                            objLeafCn.MoveNext()
                        End While
                    End If
                End If
                'Close recordset
                adoComputersTemplateTable.Close()
                'If recordset is opened
                If objLeafCn.state Then
                    'Close recordset
                    objLeafCn.Close()
                End If
                '
            End If
            'Close connection to Access data source
            adoCollectionConnection.Close()
            'If connection to data source is opened
            If adoHostConnection.state Then
                adoHostConnection.Close()
            End If
        End If
        '
        dicSIDs.Clear()
        'close all open handles
        If adoHostConnection.state Then adoHostConnection.Close()
        If objLeafCn.state Then objLeafCn.Close()
        If adoCollectionConnection.state Then adoCollectionConnection.Close()
        If adoComputersTemplateTable.state Then adoComputersTemplateTable.Close()
        If Not IsNothing(vReturnCode) Then vReturnCode = Nothing
        colGroupAces = Nothing
        rLeafCn = Nothing
        adoHostConnection = Nothing
        objLeafCn = Nothing
        adoCollectionConnection = Nothing
        adoComputersTemplateTable = Nothing
    End Sub
End Class
End Namespace
