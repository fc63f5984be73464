' Exports the access-control entries of directory objects into a report table. Each row of
' tblADEnum matching the target host and class name supplies an ADsPath, which is bound with the
' given user name and the _password field. For each object that binds and whose security
' descriptor can be read, its GUID, SID, canonical name, owner and DACL are fetched, and each ACE
' is expanded by AppendAceSecurityInfo into list entries that become one appended report row
' apiece. Bind failures go to SetErrorInfo, and a critical error code ends the scan early; the
' processing dialog, the _stopRequested flag and a right-mapping cache are shared across all
' objects.
Namespace MelteRio
Partial Public Class User

#Region "Diclarations"
#End Region

#Region "Methods"
    ''' <summary>
    ''' This method is used to collect user's information
    ''' sEnumDbPath input AD enumeration database path
    ''' sReportDbPath input report database path
    ''' sUserName input user name for the binds
    ''' </summary>
    ''' <param name="sEnumDbPath"></param>
    ''' <param name="sReportDbPath"></param>
    ''' <param name="sUserName"></param>
    ''' <remarks>This method will not return any value</remarks>
    Private Sub ExportPermissions(ByRef sEnumDbPath As String, ByRef sReportDbPath As String, _
        ByRef sUserName As String)

        ' Every failing statement continues at the next one, so failures are detected by clearing
        ' Err before a call and testing Err.Number after it; errors raised in cleanup, such as
        ' reading state on an object that was never created, are passed over the same way.
        On Error Resume Next

        Dim objPermissionConnection As Object


        Dim objPermissionResultset As Object = Nothing

        Dim objEnumConnection As Object = Nothing
        Dim objUser As Object = Nothing
        Dim objPermission As Object
        Dim objSecurityDescriptor As Object
        Dim objObjectSecurity As Object
        Dim objReportRecordset As Object
        Dim bCreateOrDeletePermissionFound As Boolean
        Dim sADsPath As String = String.Empty
        Dim arrObjectSid() As Byte = Nothing
        Dim arrObjectGUID() As Byte = Nothing
        Dim lstAceEntries As List(Of ActiveDirectory.AceEntry)
        ' Passed to IsCreateOrDeleteRightPresentInACL and AppendAceSecurityInfo for every object,
        ' so whatever they store in it lasts for the whole run; it is cleared only after all
        ' objects are processed.
        Dim dicIdRightMapping As New Dictionary(Of String, ActiveDirectory.AceCache)
        Dim objErrorInfo As Object = Nothing
        objPermissionConnection = Nothing
        objReportRecordset = Nothing
        objEnumConnection = CreateObject("ADODB.Connection")

        objPermissionConnection = CreateObject("ADODB.Connection")


        lstAceEntries = New List(Of ActiveDirectory.AceEntry)()

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportCategory(_reportName) & "' report for '" & _domainName & "'")
        ' Cancel is enabled before the loop so the user can stop a long scan; the loop re-checks
        ' _stopRequested before each enumeration row.
        objProcessingDlg.EnableCancelButton(True)

        objPermissionConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & sReportDbPath)
        ' An ADO state of zero means closed, so each nested If proceeds only when the previous
        ' open succeeded.
        If (objPermissionConnection.state) Then

            objReportRecordset = CreateObject("ADODB.Recordset")

            ' The condition 1=2 matches no rows, so this opens an empty, updatable recordset
            ' carrying only the table's columns, used purely for AddNew.
            Dim strSQL As String = "Select * from " & _tableName & " where 1=2"
            objReportRecordset.Open(strSQL, objPermissionConnection, DirectoryConstants.CursorType.adOpenDynamic, DirectoryConstants.LockType.adLockOptimistic)

            If (objReportRecordset.state) Then


                objEnumConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & sEnumDbPath)

                If (objEnumConnection.state) Then


                    objPermissionResultset = CreateObject("ADODB.Recordset")

                    ' Forward-only and read-only, because the enumeration rows are read once, in
                    ' order, and never changed.
                    objPermissionResultset.Open("Select * from tblADEnum" & " where [HostName] = " & _
                                                ActiveDirectory.AdHelper.Quotes(_targetHostName) & " And [ClassName] = " & _
                                                ActiveDirectory.AdHelper.Quotes(_className), objEnumConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)


                    If (objPermissionResultset.state) Then


                        While (Not _stopRequested And Not objPermissionResultset.EOF)

                            ' Pending input is pumped through DoEvents so the dialog, including
                            ' its cancel button, stays responsive during the scan.
                            If (ActiveDirectory.AdsConstants.GetInputState() <> 0) Then
                                System.Windows.Forms.Application.DoEvents()
                            End If

                            sADsPath = objPermissionResultset("adspath").Value

                            Err.Clear()
                            ' On failure objUser is not used and objErrorInfo supplies the code
                            ' and description for the error record in the Else branch.
                            If ActiveDirectory.AdHelper.ADsOpenObject(sADsPath, sUserName, _password, objUser, objErrorInfo) Then


                                objProcessingDlg.SetReportItemDescription("Processing: " & objPermissionResultset("Name").Value)

                                Err.Clear()
                                ' GetInfoEx loads all five attributes into the ADSI property cache
                                ' in one request, and the following Get calls read from that
                                ' cache; its own error is discarded because the
                                ' ntSecurityDescriptor check decides whether the object is
                                ' processed.
                                objUser.GetInfoEx(New Object() {"cn", "objectGUID", "objectSID", "canonicalName", "ntSecurityDescriptor"}, 0)
                                Err.Clear()
                                objSecurityDescriptor = objUser.[Get]("ntSecurityDescriptor")

                                ' Objects whose security descriptor cannot be read are skipped
                                ' without any report row or log entry.
                                If (Err.Number = 0) Then
                                    Err.Clear()

                                    Dim sObjectGuid As String = String.Empty

                                    ' If reading or converting the GUID fails, sObjectGuid keeps
                                    ' its initial value and the row is still written; the SID
                                    ' below is handled the same way.
                                    arrObjectGUID = CType(objUser.[Get]("objectGUID"), Byte())
                                    If (Err.Number = 0) Then
                                        ActiveDirectory.AdHelper.GetStringGUID(arrObjectGUID, sObjectGuid)

                                        If (Not IsNothing(arrObjectGUID)) Then
                                            arrObjectGUID = Nothing
                                        End If
                                    End If

                                    Err.Clear()

                                    Dim sObjectSID As String = String.Empty

                                    arrObjectSid = CType(objUser.[Get]("objectSID"), Byte())
                                    If (Err.Number = 0) Then
                                        ActiveDirectory.AdHelper.GetStringSID(arrObjectSid, sObjectSID)

                                        If (Not IsNothing(arrObjectSid)) Then
                                            arrObjectSid = Nothing
                                        End If
                                    End If

                                    Err.Clear()

                                    Dim sFQDN As String = String.Empty


                                    ' When canonicalName cannot be read, the distinguishedName
                                    ' stored in the enumeration row is used instead.
                                    sFQDN = CType(objUser.[Get]("canonicalName"), String)
                                    If Err.Number <> 0 Then
                                        sFQDN = CType(objPermissionResultset("distinguishedName").Value, String)
                                    End If


                                    Dim sOwner As String = String.Empty
                                    ' Owner and DACL are read without an Err check, so a failure
                                    ' here leaves the owner column with its initial value.
                                    sOwner = CType(objSecurityDescriptor.Owner, String)

                                    objObjectSecurity = objSecurityDescriptor.DiscretionaryAcl


                                    bCreateOrDeletePermissionFound = ActiveDirectory.AdHelper.IsCreateOrDeleteRightPresentInACL(objObjectSecurity, dicIdRightMapping)

                                    ' Each ACE may expand to several entries, and each entry is
                                    ' written as a separate report row that repeats the object's
                                    ' columns.
                                    For Each objPermission In objObjectSecurity

                                        AppendAceSecurityInfo(objPermission, lstAceEntries, dicIdRightMapping)
                                        Dim sDisplayObjectName As String = String.Empty
                                        sDisplayObjectName = Trim(objUser.[Get]("cn"))

                                        ' Falls back to the ADSI Name property when cn is empty.
                                        If (String.IsNullOrEmpty(sDisplayObjectName)) Then
                                            Err.Clear()
                                            sDisplayObjectName = objUser.Name
                                        End If

                                        ' Rows are written from the front of the list and each
                                        ' entry is removed after its attempt, whether or not the
                                        ' update succeeded, so the list is empty before the next
                                        ' ACE is appended and no entry is retried.
                                        While (lstAceEntries.Count > 0)

                                            Err.Clear()
                                            ' Err was just cleared, so the check after Update
                                            ' covers AddNew, every field assignment and the Update
                                            ' itself.
                                            objReportRecordset.AddNew()
                                            objReportRecordset("Object Name") = sDisplayObjectName
                                            objReportRecordset("Object GUID") = sObjectGuid
                                            objReportRecordset("Object SID") = sObjectSID
                                            objReportRecordset("Fully qualified domain name of object") = sFQDN

                                            ' The Object Type column is filled only when
                                            ' _objectKind is 4; for any other kind it is left
                                            ' unset.
                                            If (_objectKind = 4) Then
                                                objReportRecordset("Object Type") = "User"
                                            End If

                                            objReportRecordset("DomainName") = _domainName
                                            objReportRecordset("HostName") = _hostName
                                            objReportRecordset("TargetHostName") = _targetHostName

                                            objReportRecordset("Owner") = sOwner

                                            objReportRecordset("Name") = lstAceEntries(0).AccountName
                                            objReportRecordset("Type") = lstAceEntries(0).ACEType
                                            objReportRecordset("Permissions") = lstAceEntries(0).Permission
                                            objReportRecordset("Inherited") = lstAceEntries(0).InheritedAce
                                            objReportRecordset("Apply To") = lstAceEntries(0).ObjectNameToWhichACEApplies

                                            objReportRecordset.Update()

                                            If (Err.Number <> 0) Then

                                                ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "User", _
                                                             GetReportCategory(_reportName))

                                                ' Discarding the failed pending row keeps the next
                                                ' AddNew from inheriting it.
                                                objReportRecordset.CancelUpdate()
                                            End If

                                            Err.Clear()
                                            'remove first element from a list
                                            lstAceEntries.RemoveAt(0)

                                        End While
                                    Next
                                End If
                            Else
                                'here we are trying to collect only one BIND error for sADsPath
                                ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _
                                               _reportName, "Bind to: " & sADsPath, objErrorInfo(0), _
                                               objErrorInfo(1), "User", GetReportCategory(_reportName))

                                'If the error code is critical we stop processing the remaining objects
                                If ActiveDirectory.AdHelper.IsCriticalErrorCode(objErrorInfo(0)) Then
                                    ' Leaves the loop before MoveNext, so no later enumeration
                                    ' rows are processed; for example, a critical error on the
                                    ' first object means no report rows at all, and execution goes
                                    ' straight to cleanup.
                                    Exit While
                                End If

                                ' Dropped so that a later failed bind reports its own error
                                ' details rather than stale ones.
                                If (Not IsNothing(objErrorInfo)) Then
                                    objErrorInfo = Nothing
                                End If

                            End If
                            ' Reached both after a processed object and after a non-critical bind
                            ' failure, so one bad object does not stop the scan.
                            objPermissionResultset.MoveNext()
                        End While

                    End If
                End If

                'Close recordset.
                objReportRecordset.Close()

                ' The enumeration recordset is only open if the enumeration connection opened,
                ' hence the state check before closing.
                If (objPermissionResultset.state) Then
                    'Close the enumeration recordset if still open.
                    objPermissionResultset.Close()
                End If
            End If

            objPermissionConnection.Close()

            ' Closed here only when it was opened inside the branch above; the repeated checks
            ' below cover the paths that skipped these closes.
            If (objEnumConnection.state) Then
                objEnumConnection.Close()
            End If
        End If

        ' The cache is emptied so nothing carries over to a later call of this method.
        dicIdRightMapping.Clear()

        ' Each close is guarded by its state, so objects already closed above are not closed
        ' again, whichever branch was taken.
        If (objEnumConnection.state) Then
            objEnumConnection.Close()
        End If

        If (objPermissionResultset.state) Then
            objPermissionResultset.Close()
        End If

        If (objPermissionConnection.state) Then
            objPermissionConnection.Close()
        End If

        If (objReportRecordset.state) Then
            objReportRecordset.Close()
        End If

        If (Not IsNothing(objErrorInfo)) Then
            objErrorInfo = Nothing
        End If

        If (Not IsNothing(arrObjectGUID)) Then
            arrObjectGUID = Nothing
        End If

        If (Not IsNothing(arrObjectSid)) Then
            arrObjectSid = Nothing
        End If

        ' References are released so the COM connection, recordset and directory objects can be
        ' freed once the method returns.
        lstAceEntries = Nothing

        objUser = Nothing

        objEnumConnection = Nothing
        objPermissionResultset = Nothing
        objPermissionConnection = Nothing
        objReportRecordset = Nothing
    End Sub
#End Region

End Class
End Namespace
