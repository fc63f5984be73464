' Reads directory objects listed in an enumeration database and writes one report row for each
' access control entry found in their security descriptors. CollectPermissions first opens the
' report table with no rows so it can append to it. It then reads the enumerated rows for the
' target host and class and binds to each object's LDAP path with the supplied credentials. From
' each object it reads the canonical name, owner and discretionary ACL. CollectAceDetails expands
' each ACE into a shared list, and the loop empties that list into report rows one entry at a
' time.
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
        ' Under On Error Resume Next a failing call goes on to the next line, so each step whose
        ' outcome matters clears Err first and tests Err.Number afterwards.
        On Error Resume Next
        Dim adoEnumConnection As Object, adoReportConnection As Object
        Dim strTargetLDAPPath As String, objEnumRecordset As Object, adoReportRecordset As Object

        Dim objSD As Object, objACL As Object

        Dim objACE As Object
        Dim bCreateOrDeletePermissionsPresent As Boolean
        ' Entries are added here by CollectAceDetails and removed one by one as report rows are
        ' written, so the list is empty again before the next ACE is handled.
        Dim colGroupAces As List(Of ActiveDirectory.AceEntry)
        Dim vErrorInfo As Object
        Dim objSite As Object
        ' This cache lives for the whole run and is passed to both the ACL check and
        ' CollectAceDetails. It is cleared only after every object has been processed.
        Dim dicSIDs As Dictionary(Of String, ActiveDirectory.AceCache)
        Dim strSQL As String
        Dim strObjCanonicalName As String
        Dim strObjectName As String
        Dim strOwner As String
        '
        adoEnumConnection = Nothing : objEnumRecordset = Nothing
        adoReportConnection = Nothing
        adoReportRecordset = Nothing
        '
        'Instantiate ADO object
        adoEnumConnection = CreateObject("ADODB.Connection")
        'Instantiate ADO object
        adoReportConnection = CreateObject("ADODB.Connection")
        '
        colGroupAces = New List(Of ActiveDirectory.AceEntry)
        dicSIDs = New Dictionary(Of String, ActiveDirectory.AceCache)
        '
        With objProcessingDlg
            .SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _domainName & "'")
            .EnableCancelButton(True)
        End With
        'Create connection to Access data source(collection.mdb)
        adoReportConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strReportDbPath)
        'If database is opened
        If adoReportConnection.state Then
            adoReportRecordset = CreateObject("ADODB.Recordset")
            'Open recordset
            strSQL = "Select * from " & _tableName & " where 1=2"
            adoReportRecordset.Open(strSQL, adoReportConnection, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic)
            'If database is opened
            If adoReportRecordset.state Then
                'Open connection to Access data source(EVRENORep.mdb)
                adoEnumConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strEnumDbPath)
                'If database is opened
                If adoEnumConnection.state Then
                    ' Collect Exchange or replication sites
                    ' Instantiate aDo objects
                    objEnumRecordset = CreateObject("ADODB.Recordset")
                    'Open recordset
                    objEnumRecordset.Open("Select * from tblADEnum where [HostName] = " & ActiveDirectory.AdHelper.Quotes(_targetHost) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), adoEnumConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)
                    'If recordset is opened
                    If objEnumRecordset.state Then
                        ' Cancellation is checked once per enumerated row, so the row already in
                        ' progress finishes before the loop stops.
                        While Not _cancelRequested And Not objEnumRecordset.EOF
                            ' Messages are pumped only when GetInputState reports pending input,
                            ' which keeps the dialog responsive without calling DoEvents on every
                            ' row.
                            If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                            'Save LDAP path of the Object
                            strTargetLDAPPath = objEnumRecordset("adspath").Value
                            '
                            Err.Clear()
                            ' If the bind fails, vErrorInfo carries the error code at index 0 and
                            ' its description at index 1, and the Else branch uses both.
                            If ActiveDirectory.AdHelper.ADsOpenObject(strTargetLDAPPath, strUserName, _password, objSite, vErrorInfo) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & objEnumRecordset("Name").Value)
                                Err.Clear()
                                ' GetInfoEx loads the three attributes that the following Get
                                ' calls read into the object's property cache.
                                objSite.GetInfoEx(New Object() {"cn", "canonicalName", "ntSecurityDescriptor"}, 0)
                                Err.Clear()
                                objSD = objSite.Get("ntSecurityDescriptor")
                                ' If the security descriptor cannot be read, the object produces
                                ' no report rows.
                                If Err.Number = 0 Then
                                    Err.Clear()
                                    ' The variable is reset first so that a failed Get does not
                                    ' leave the previous object's name behind. If the read fails,
                                    ' the distinguished name from the enumeration row is used
                                    ' instead.
                                    strObjCanonicalName = String.Empty
                                    strObjCanonicalName = objSite.Get("canonicalName")
                                    If Err.Number <> 0 Then
                                        strObjCanonicalName = objEnumRecordset("distinguishedName").Value
                                    End If
                                    ' Reset for the same reason; if reading Owner fails, the rows
                                    ' for this object show an empty owner.
                                    strOwner = String.Empty
                                    strOwner = objSD.Owner
                                    '
                                    objACL = objSD.DiscretionaryAcl
                                    bCreateOrDeletePermissionsPresent = ActiveDirectory.AdHelper.IsCreateOrDeleteRightPresentInACL(objACL, dicSIDs)
                                    ' CollectAceDetails is handed each ACE in the DACL and may
                                    ' append entries to colGroupAces, which the inner loop below
                                    ' then writes out.
                                    For Each objACE In objACL
                                        Call CollectAceDetails(objACE, colGroupAces, dicSIDs)
                                        strObjectName = String.Empty
                                        ' The cn is read again for every ACE. When it is empty,
                                        ' the ADSI name property is used instead.
                                        strObjectName = Trim(objSite.Get("cn"))
                                        If ActiveDirectory.AdHelper.ISEmpty(strObjectName) Then
                                            Err.Clear()
                                            strObjectName = objSite.name
                                        End If
                                        ' Rows are written from the head of the list, item 0
                                        ' followed by RemoveAt(0), so entries keep the order in
                                        ' which they were added. An ACE that yields three entries
                                        ' gives three rows.
                                        Do While colGroupAces.Count > 0
                                            ' write the data to the Access tables(collection, site, container, organization unit)
                                            Err.Clear()
                                            adoReportRecordset.AddNew()
                                            adoReportRecordset("Object Name") = strObjectName
                                            adoReportRecordset("Fully qualified domain name of " & "object") = strObjCanonicalName
                                            ' Object type 4 means a site. Only sites get an Object
                                            ' Type value, and only non-sites get TargetHostName
                                            ' and Domain Name.
                                            If _objectType = 4 Then 'If the object type is site
                                                '                                       'Object type - no locations in tblADEnumLocation table
                                                '                                       'the Site object will be listed in the Container report
                                                adoReportRecordset("Object Type") = "Site"
                                            End If
                                            adoReportRecordset("DomainName") = _domainName
                                            adoReportRecordset("HostName") = _hostName
                                            If _objectType <> 4 Then
                                                adoReportRecordset("TargetHostName") = _targetHost
                                                adoReportRecordset("Domain Name") = _domainName
                                            End If
                                            adoReportRecordset("Owner") = strOwner
                                            adoReportRecordset("Name") = colGroupAces.Item(0).AccountName
                                            adoReportRecordset("Type") = colGroupAces.Item(0).ACEType
                                            adoReportRecordset("Permissions") = colGroupAces.Item(0).Permission
                                            adoReportRecordset("Inherited") = colGroupAces.Item(0).InheritedAce
                                            adoReportRecordset("Apply To") = colGroupAces.Item(0).ObjectNameToWhichACEApplies
                                            adoReportRecordset.Update()
                                            '                                     ' Dismiss changes in a case of an error
                                            If Err.Number Then
                                                ' A failure anywhere in filling or saving the row is
                                                ' logged, and CancelUpdate discards the pending new
                                                ' row so that it does not carry over into the next
                                                ' AddNew.
                                                Call ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "Site", GetReportName(_reportName))
                                                adoReportRecordset.CancelUpdate()
                                            End If
                                            Err.Clear()
                                            ' The head entry is removed even when its row failed,
                                            ' so a bad entry cannot keep the loop running forever.
                                            colGroupAces.RemoveAt(0)
                                        Loop
                                    Next
                                End If
                            Else
                                ' Bind failures are recorded with the LDAP path that was tried.
                                Call ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHost, _reportName, "Bind to: " & strTargetLDAPPath, vErrorInfo(0), vErrorInfo(1), "Site", GetReportName(_reportName))
                                ' A critical error code ends the whole enumeration. Any other code
                                ' is cleared, and the loop moves on to the next row.
                                If ActiveDirectory.AdHelper.IsCriticalErrorCode(vErrorInfo(0)) Then
                                    Exit While
                                Else
                                    If Not IsNothing(vErrorInfo) Then
                                        vErrorInfo = Nothing
                                    End If
                                End If
                            End If
                            ' The move happens on both the success and failure paths, so every
                            ' enumerated row is visited at most once.
                            objEnumRecordset.MoveNext()
                        End While
                    End If
                End If
                'Close recordset
                adoReportRecordset.Close()
                'If recordset is opened
                If objEnumRecordset.state Then
                    'Close recordset
                    objEnumRecordset.Close()
                End If
                '
            End If
            'Close connection to Access data source
            adoReportConnection.Close()
            'If connection to data source is opened
            If adoEnumConnection.state Then
                ' The enumeration connection is opened only after both report objects are open, so
                ' it is closed here according to its own state.
                adoEnumConnection.Close()
            End If
        End If
        '
        dicSIDs.Clear()
        'close all open handles
        If adoEnumConnection.state Then adoEnumConnection.Close()
        ' This final pass closes anything the earlier branches left open, for example when an Open
        ' failed partway. The state checks prevent closing an object twice.
        If objEnumRecordset.state Then objEnumRecordset.Close()
        If adoReportConnection.state Then adoReportConnection.Close()
        If adoReportRecordset.state Then adoReportRecordset.Close()
        If Not IsNothing(vErrorInfo) Then vErrorInfo = Nothing
        ' References are dropped so the COM objects can be released once this method returns.
        colGroupAces = Nothing
        objSite = Nothing
        adoEnumConnection = Nothing
        objEnumRecordset = Nothing
        adoReportConnection = Nothing
        adoReportRecordset = Nothing
    End Sub
End Class
End Namespace
