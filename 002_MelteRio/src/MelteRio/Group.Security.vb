' Builds the group permissions report by reading enumerated objects from tblADEnum in the database
' at targetPath and writing rows into _tableName in the database at sourcePath. Each enumerated
' row is bound through ADSI with targetUserId and _password, and its name, GUID, SID, canonical
' name and security descriptor are read. DescribeAce turns each entry of the discretionary ACL
' into AceEntry items, and every item becomes one report row that repeats the group's identity
' columns. On Error Resume Next is active throughout, so failures show up only through Err.Number
' or the connection and recordset state checks. _cancelRequested, a critical bind error or the end
' of the enumeration stops the loop, and a cleanup block closes whatever is still open.
Imports MelteRio.ActiveDirectory

Namespace MelteRio
Partial Public Class Group

    Private Sub CollectAccessRights(ByRef targetPath As String, ByRef sourcePath As String, ByRef targetUserId As String)
        '-------------------------------------------------------------------------------
        'Description: Collecting group owners and permissions into the report table    ' 
        'Parameters: targetPath - enumeration database, sourcePath - report database,  '
        '            targetUserId - user to bind with                                  '  
        'Return: -                                                						 ' 
        'Calls: ADsOpenObject, DescribeAce, WriteToLog                                 ' 
        '-------------------------------------------------------------------------------
        On Error Resume Next
        Dim objTargetConnection As Object = Nothing 'object with Connection to database
        Dim objSourceConnection As Object = Nothing 'object with Connection to database
        Dim objRs As Object = Nothing 'Recordset object
        Dim objRsTarget As Object = Nothing 'Recordset object
        Dim DACL As Object 'object with Discretionary Acess Control List
        Dim assAce As Object 'object with specific Acess Control Entry
        Dim AcessControlListOfObject As Object 'collection of  Acess Control Entries in DACL
        Dim lOwner As String 'owner of the object
        Dim lCanonicalName As String 'FQDN
        ' Work list filled by DescribeAce and drained into report rows after each ACE, so it is
        ' empty again before the next ACE is described.
        Dim dAceCol As System.Collections.Generic.List(Of AceEntry)
        Dim lcn As String
        Dim colProperties As Object = Nothing
        Dim oErrorDict As Object = Nothing
        Dim bytGUID As Byte() = Nothing
        Dim bytSID As Byte() = Nothing
        ' Cache keyed by string, created once per call and handed to both
        ' IsCreateOrDeleteRightPresentInACL and DescribeAce for every group processed in this run.
        Dim arrChangedAceByThisApp As System.Collections.Generic.Dictionary(Of String, AceCache)

        objTargetConnection = CreateObject("ADODB.Connection")
        objSourceConnection = CreateObject("ADODB.Connection")
        dAceCol = New System.Collections.Generic.List(Of AceEntry)()
        arrChangedAceByThisApp = New System.Collections.Generic.Dictionary(Of String, AceCache)()

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        ' The report database is the one at sourcePath; a State of zero means the open failed
        ' under On Error Resume Next, and then nothing is read or written.
        objSourceConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & sourcePath)
        If objSourceConnection.state Then 'connected to source database

            objRsTarget = CreateObject("ADODB.Recordset")
            ' The condition 1=2 matches no rows, so this recordset exists only to append new rows
            ' with AddNew, using a dynamic cursor and optimistic locking.
            lcn = "Select * from " & _tableName & " where 1=2"
            objRsTarget.Open(lcn, objSourceConnection, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic)

            If objRsTarget.state Then
                objTargetConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & targetPath)
                If objTargetConnection.state Then 'connected to target database

                    objRs = CreateObject("ADODB.Recordset")
                    'select all enumerated objects of this class
                    objRs.Open("Select * from tblADEnum where [HostName] = " & AdHelper.Quotes(_targetHost) & " And [ClassName] = " & AdHelper.Quotes(_className), objTargetConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)

                    If objRs.state Then
                        'get all objects 
                        Do While Not _cancelRequested And Not objRs.EOF
                            'check break button
                            If AdsConstants.GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()
                            Dim strPath As String = objRs("adspath").Value
                            Err.Clear()
                            ' On success colProperties holds the bound object. On failure
                            ' oErrorDict carries the values passed on to SetErrorInfo below.
                            If AdHelper.ADsOpenObject(strPath, targetUserId, _password, colProperties, oErrorDict) Then
                                'bind to group

                                objProcessingDlg.SetReportItemDescription("Processing: " & objRs("Name").Value)
                                Err.Clear()

                                'retrieve property values
                                colProperties.GetInfoEx(New Object() {"cn", "objectGUID", "objectSID", "canonicalName", "ntSecurityDescriptor"}, 0)

                                Err.Clear()
                                DACL = colProperties.Get("ntSecurityDescriptor")
                                ' If the security descriptor cannot be read, the object produces
                                ' no report rows at all and the loop moves to the next enumerated
                                ' row.
                                If Err.Number = 0 Then
                                    Err.Clear()
                                    Dim lObjectGUIDStr As String = String.Empty
                                    bytGUID = colProperties.Get("objectGUID")
                                    If Err.Number = 0 Then
                                        ' If reading objectGUID failed, lObjectGUIDStr stays empty
                                        ' and rows are still written with an empty GUID; the SID
                                        ' below is handled the same way.
                                        Call AdHelper.GetStringGUID(bytGUID, lObjectGUIDStr)
                                        If Not IsNothing(bytGUID) Then
                                            bytGUID = Nothing
                                        End If
                                    End If
                                    Err.Clear()
                                    Dim lObjectSIDStr As String = String.Empty
                                    bytSID = colProperties.Get("objectSID")
                                    If Err.Number = 0 Then
                                        Call AdHelper.GetStringSID(bytSID, lObjectSIDStr)
                                        If Not IsNothing(bytSID) Then
                                            bytSID = Nothing
                                        End If
                                    End If
                                    Err.Clear()
                                    'get object's FQDN
                                    lCanonicalName = String.Empty
                                    lCanonicalName = colProperties.Get("canonicalName")
                                    ' When canonicalName cannot be read, the distinguishedName
                                    ' stored in the enumeration table is used instead.
                                    If Err.Number <> 0 Then
                                        lCanonicalName = objRs("distinguishedName").Value
                                    End If

                                    lOwner = String.Empty
                                    'get owner
                                    lOwner = DACL.Owner

                                    ' The discretionary ACL is enumerated by the For Each below,
                                    ' one access control entry at a time.
                                    AcessControlListOfObject = DACL.DiscretionaryAcl

                                    Dim lCreateOrDeleteChildRightIsPresent As Boolean
                                    lCreateOrDeleteChildRightIsPresent = AdHelper.IsCreateOrDeleteRightPresentInACL(AcessControlListOfObject, arrChangedAceByThisApp)

                                    For Each assAce In AcessControlListOfObject

                                        ' For example, if DescribeAce leaves two entries in
                                        ' dAceCol, the inner loop writes two rows that share the
                                        ' same object columns and differ only in the ACE columns.
                                        Call DescribeAce(assAce, dAceCol, arrChangedAceByThisApp)

                                        Err.Clear()
                                        'get cn of the object
                                        Dim lAccountName As String = String.Empty
                                        ' An empty or blank cn falls back to the ADSI name of the
                                        ' bound object.
                                        lAccountName = Trim$(colProperties.Get("cn"))
                                        If Not AdHelper.ISEmpty(lAccountName) Then
                                        Else
                                            Err.Clear()
                                            lAccountName = colProperties.name
                                        End If

                                        ' Each pass writes the first entry and then removes it, so
                                        ' rows appear in the order DescribeAce added the entries.
                                        Do While dAceCol.Count > 0
                                            Err.Clear()
                                            objRsTarget.AddNew()
                                            objRsTarget("Object Name") = lAccountName
                                            objRsTarget("Object GUID") = lObjectGUIDStr
                                            objRsTarget("Object SID") = lObjectSIDStr

                                            objRsTarget("Fully qualified domain name of object") = lCanonicalName
                                            ' The Object Type column is filled only when
                                            ' _objectType is 4; otherwise it is left at whatever
                                            ' value the new row starts with.
                                            If _objectType = 4 Then
                                                objRsTarget("Object Type") = "Group"
                                            End If
                                            objRsTarget("DomainName") = _domainName
                                            objRsTarget("HostName") = _hostName
                                            objRsTarget("TargetHostName") = _targetHost
                                            objRsTarget("Owner") = lOwner

                                            objRsTarget("Name") = dAceCol(0).AccountName
                                            objRsTarget("Type") = dAceCol(0).ACEType
                                            objRsTarget("Permissions") = dAceCol(0).Permission
                                            objRsTarget("Inherited") = dAceCol(0).InheritedAce
                                            objRsTarget("Apply To") = dAceCol(0).ObjectNameToWhichACEApplies

                                            ' A failed Update is logged, and CancelUpdate discards
                                            ' the pending row so the next AddNew starts from a
                                            ' clean state.
                                            objRsTarget.Update()
                                            If Err.Number <> 0 Then
                                                Call AdHelper.WriteToLog(Err.Number, Err.Description, "Group", GetReportName(_reportName))
                                                objRsTarget.CancelUpdate()
                                            End If
                                            Err.Clear()
                                            ' The entry is removed even when its row failed, so it
                                            ' is not retried and the loop always ends.
                                            dAceCol.RemoveAt(0)
                                        Loop

                                    Next assAce

                                End If

                            Else
                                Call AdHelper.SetErrorInfo(_errorSource, _hostName, _targetHost, _reportName, "Bind to: " & strPath, oErrorDict(0), oErrorDict(1), "Group", GetReportName(_reportName))
                                ' A critical error code stops the whole enumeration. Any other
                                ' bind failure only skips this row.
                                If AdHelper.IsCriticalErrorCode(oErrorDict(0)) Then
                                    Exit Do
                                Else
                                    If Not IsNothing(oErrorDict) Then
                                        oErrorDict = Nothing
                                    End If
                                End If

                            End If

                            ' Reached after both a successful bind and a non-critical failure, so
                            ' processing continues with the next enumerated row.
                            objRs.MoveNext()

                        Loop
                    
                    End If
                    ' These closes cover the normal path. The block after them repeats every close
                    ' behind a State check, so anything left open by an early exit is still
                    ' closed.
                    objRsTarget.Close()
                    If objRs.state Then
                        objRs.Close()
                    End If
                End If
            End If

            objSourceConnection.Close()
            If objTargetConnection.state Then
                objTargetConnection.Close()
            End If
        End If
        ' The cache exists only for this call, so clearing it here releases its entries before the
        ' references are dropped below.
        arrChangedAceByThisApp.Clear()
        If Not IsNothing(oErrorDict) Then
            oErrorDict = Nothing
        End If
        If objTargetConnection.state Then
            objTargetConnection.Close()
        End If
        If objRs.state Then
            objRs.Close()
        End If
        If objSourceConnection.state Then
            objSourceConnection.Close()
        End If
        If objRsTarget.state Then
            objRsTarget.Close()
        End If

        If Not IsNothing(bytGUID) Then
            bytGUID = Nothing
        End If
        If Not IsNothing(bytSID) Then
            bytSID = Nothing
        End If

        ' Dropping these references lets the COM objects for the connections, recordsets and bound
        ' directory object be released.
        dAceCol = Nothing
        colProperties = Nothing
        objTargetConnection = Nothing
        objRs = Nothing
        objSourceConnection = Nothing
        objRsTarget = Nothing
    End Sub
End Class
End Namespace
