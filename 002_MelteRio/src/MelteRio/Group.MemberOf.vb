' Builds a group-membership report: for each group row of the target host and class in the
' enumeration database, it binds to the directory object, reads its identity attributes and
' memberOf values, and appends rows to the report table. The report database and its recordset are
' opened first, then the enumeration database, and all are closed in reverse at the end. Errors
' are handled inline rather than thrown, so each risky step clears Err beforehand and checks
' Err.Number or ErrorInfo afterwards. A bind failure with a critical error code ends the loop
' early; other failures are logged and the next group is processed.
Imports MelteRio.ActiveDirectory

Namespace MelteRio
Partial Public Class Group

    Private Sub CollectGroupMemberships(ByRef enumDbName As String, ByRef objectEnumDbName As String, ByRef reportDbName As String, ByRef bindUserName As String)

        ' With Resume Next every failing statement simply continues, so the Err.Clear calls before
        ' each read are what make each following Err.Number check describe only that one read.
        On Error Resume Next

        'MemberOf property (attribute) is an array of values.

        Dim GroupObjectGUIDarr() As Byte
        Dim GroupObjectSIDarr() As Byte
        Dim GroupMemberOfFlags As Integer
        Dim GroupObject As Object = Nothing
        Dim ErrorInfo As Object = Nothing
        Dim adsPath As String
        Dim GroupHostFQDN As String
        Dim CurrentGroupHostCn As String
        Dim GroupMemberOfDN As String
        Dim GroupObjectGUIDStr As String
        Dim GroupMemberOfAttr As String
        Dim GroupMemberOfFQDN As String
        Dim GroupMemberOfGUID As String
        Dim GroupMemberOfCN As String
        Dim GroupMemberOfSID As String
        Dim GroupHostCn As String
        Dim ReportQuery As String
        Dim GroupObjectSIDStr As String
        Dim Member As Object
        Dim GroupMemberOfProp As Object = Nothing

        Dim GroupRecordSet As Object = Nothing
        Dim adoEnumConnection As Object = Nothing
        Dim adoReportConnection As Object = Nothing
        Dim objReportRecordset As Object = Nothing

        adoEnumConnection = CreateObject("ADODB.Connection")
        adoReportConnection = CreateObject("ADODB.Connection")

        objProcessingDlg.SetReportDescription("Collecting '" & GetReportName(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        adoReportConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & reportDbName)

        ' State is nonzero only when the connection opened; if it did not, nothing is read and
        ' only the cleanup below runs.
        If adoReportConnection.state Then

            objReportRecordset = CreateObject("ADODB.Recordset")

            ' The condition 1=2 matches no rows, so this yields an empty recordset that carries
            ' the table's columns and is used only to append rows with AddNew.
            ReportQuery = "Select * from " & _tableName & " where 1=2"
            ' Pessimistic locking makes the recordset updatable; forward-only is enough because
            ' rows are only added, never revisited.
            objReportRecordset.Open(ReportQuery, adoReportConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockPessimistic)
            If objReportRecordset.state Then

                adoEnumConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & enumDbName)

                If adoEnumConnection.state Then

                    GroupRecordSet = CreateObject("ADODB.Recordset")

                    ' Only enumeration rows for this target host and class are read, once each, in
                    ' order; a read-only cursor is enough since nothing is written back.
                    GroupRecordSet.Open("Select * from tblADEnum where [HostName] = " & AdHelper.Quotes(_targetHost) & " And [ClassName] = " & AdHelper.Quotes(_className), adoEnumConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)

                    If GroupRecordSet.state Then
                        ' The cancel flag is tested once per group row, so a cancel takes effect
                        ' between groups, never in the middle of writing one group's rows.
                        While Not _cancelRequested And Not GroupRecordSet.EOF
                            ' Messages are pumped only when the input check returns nonzero, which
                            ' keeps the dialog responsive without calling DoEvents for every row.
                            If AdsConstants.GetInputState() <> 0 Then
                                Application.DoEvents()
                            End If
                            adsPath = GroupRecordSet("adspath").Value

                            Err.Clear()
                            ' On failure the helper leaves the error code in ErrorInfo(0)
                            ' and the description in ErrorInfo(1); the Else branch relies on
                            ' this.
                            If AdHelper.ADsOpenObject(adsPath, bindUserName, _password, GroupObject, ErrorInfo) Then
                                objProcessingDlg.SetReportItemDescription("Processing: " & GroupRecordSet("Name").Value)
                                Err.Clear()
                                ' GetInfoEx loads all five attributes into the ADSI property cache
                                ' in one request, so the Get and GetEx calls below read from that
                                ' cache.
                                GroupObject.GetInfoEx(New Object() {"cn", "objectGUID", "objectSID", "canonicalName", "memberOf"}, 0)
                                Err.Clear()
                                GroupHostCn = String.Empty
                                GroupHostCn = Trim(GroupObject.Get("cn"))
                                ' When cn is blank the object's Name property is used instead, so
                                ' the Object Name column is filled whenever either value can be
                                ' read.
                                If AdHelper.ISEmpty(GroupHostCn) Then
                                    Err.Clear()
                                    GroupHostCn = GroupObject.name
                                End If

                                Err.Clear()
                                GroupObjectGUIDStr = String.Empty
                                GroupObjectGUIDarr = GroupObject.Get("objectGUID")
                                ' The GUID is converted to text only if Get succeeded; otherwise
                                ' GroupObjectGUIDStr stays empty and an empty GUID is written for
                                ' this group.
                                If Err.Number = 0 Then
                                    AdHelper.GetStringGUID(GroupObjectGUIDarr, GroupObjectGUIDStr)
                                    If Not IsNothing(GroupObjectGUIDarr) Then
                                        GroupObjectGUIDarr = Nothing
                                    End If
                                End If

                                Err.Clear()
                                GroupObjectSIDStr = String.Empty
                                GroupObjectSIDarr = GroupObject.Get("objectSID")
                                ' Same pattern as the GUID: on a failed read the SID column of
                                ' every row for this group is left empty.
                                If Err.Number = 0 Then
                                    AdHelper.GetStringSID(GroupObjectSIDarr, GroupObjectSIDStr)
                                    If Not IsNothing(GroupObjectSIDarr) Then
                                        GroupObjectSIDarr = Nothing
                                    End If
                                End If

                                Err.Clear()
                                GroupHostFQDN = String.Empty
                                GroupHostFQDN = GroupObject.Get("canonicalName")
                                ' If canonicalName cannot be read, the distinguishedName stored in
                                ' the enumeration row is written in its place.
                                If Err.Number <> 0 Then
                                    GroupHostFQDN = GroupRecordSet("distinguishedName").Value
                                End If

                                Err.Clear()
                                ' These are reset for each group so values from the previous group
                                ' cannot leak into this group's rows.
                                GroupMemberOfDN = String.Empty
                                CurrentGroupHostCn = String.Empty
                                GroupMemberOfGUID = String.Empty
                                GroupMemberOfSID = String.Empty
                                GroupMemberOfFQDN = String.Empty
                                ' GetEx returns an array even when memberOf holds a single value,
                                ' so the loop below handles one and many parent groups alike.
                                GroupMemberOfProp = GroupObject.GetEx("memberOf")

                                ' On success each parent DN gets its own row; for example, a group
                                ' in two parent groups produces two rows that share the Object
                                ' columns and differ in the membership columns.
                                If Err.Number = 0 Then
                                    For Each Member In GroupMemberOfProp
                                        GroupMemberOfGUID = String.Empty
                                        GroupMemberOfSID = String.Empty
                                        GroupMemberOfFQDN = String.Empty
                                        GroupMemberOfDN = Member
                                        ' The parent's display name, not its raw DN, goes into the
                                        ' Member Of column.
                                        CurrentGroupHostCn = AdHelper.GetDisplayNameofDN(_targetHost, bindUserName, _password, GroupMemberOfDN)

                                        ' This lookup fills the parent's GUID, SID and FQDN by
                                        ' reference; any failure is reported in ErrorInfo, and the
                                        ' row is still written with whatever values were filled.
                                        Call AdHelper.GetObjectAttributesEx(GroupMemberOfDN, _targetHost, bindUserName, _password, GroupMemberOfCN, GroupMemberOfAttr, GroupMemberOfGUID, GroupMemberOfSID, GroupMemberOfFQDN, GroupMemberOfFlags, ErrorInfo, "", "", "")
                                        ' Lookup errors arrive in ErrorInfo, not Err. It is
                                        ' cleared after logging so a stale error is not seen
                                        ' later.
                                        If Not IsNothing(ErrorInfo) Then
                                            Call AdHelper.WriteToLog(ErrorInfo(0), ErrorInfo(1), "Group", "GetObjectAttributesEx call - GetGroupMemberOfProp")
                                            ErrorInfo = Nothing
                                        End If

                                        Err.Clear()

                                        ' AddNew, the field assignments and Update form one row;
                                        ' if Update fails, CancelUpdate discards the pending row
                                        ' so the next AddNew starts clean.
                                        objReportRecordset.AddNew()
                                        objReportRecordset("DomainName") = _domainName
                                        objReportRecordset("HostName") = _hostName
                                        objReportRecordset("TargetHostName") = _targetHost
                                        objReportRecordset("Object Name") = GroupHostCn
                                        objReportRecordset("Object GUID") = GroupObjectGUIDStr
                                        objReportRecordset("Object SID") = GroupObjectSIDStr
                                        objReportRecordset("Fully qualified domain name of object") = GroupHostFQDN
                                        objReportRecordset("Member Of") = CurrentGroupHostCn
                                        objReportRecordset("Membership group GUID") = GroupMemberOfGUID
                                        objReportRecordset("Membership group SID") = GroupMemberOfSID
                                        objReportRecordset("Membership group FQDN") = GroupMemberOfFQDN
                                        objReportRecordset.Update()
                                        ' Err was cleared before AddNew, so a nonzero value here
                                        ' comes from the row being written, and it is logged under
                                        ' the report's name.
                                        If Err.Number <> 0 Then
                                            Call AdHelper.WriteToLog(Err.Number, Err.Description, "Group", GetReportName(_reportName))
                                            objReportRecordset.CancelUpdate()
                                        End If
                                        Err.Clear()
                                    Next
                                Else
                                    ' Reached when GetEx raised an error, as ADSI does for an
                                    ' attribute with no values, so the group still appears in the
                                    ' report once.
                                    Err.Clear()
                                    objReportRecordset.AddNew()
                                    objReportRecordset("DomainName") = _domainName
                                    objReportRecordset("HostName") = _hostName
                                    objReportRecordset("TargetHostName") = _targetHost
                                    objReportRecordset("Object Name") = GroupHostCn
                                    objReportRecordset("Object GUID") = GroupObjectGUIDStr
                                    objReportRecordset("Object SID") = GroupObjectSIDStr
                                    objReportRecordset("Fully qualified domain name of object") = GroupHostFQDN
                                    ' GroupMemberOfDN and the three membership fields still hold
                                    ' the empty strings set before GetEx, so this row carries the
                                    ' group with blank membership columns.
                                    objReportRecordset("Member Of") = GroupMemberOfDN
                                    objReportRecordset("Membership group GUID") = GroupMemberOfGUID
                                    objReportRecordset("Membership group SID") = GroupMemberOfSID
                                    objReportRecordset("Membership group FQDN") = GroupMemberOfFQDN
                                    objReportRecordset.Update()
                                    If Err.Number <> 0 Then
                                        Call AdHelper.WriteToLog(Err.Number, Err.Description, "Group", GetReportName(_reportName))
                                        objReportRecordset.CancelUpdate()
                                    End If
                                    Err.Clear()
                                End If
                                ' The memberOf array is released before the next group so it does
                                ' not survive into the next iteration.
                                If Not IsNothing(GroupMemberOfProp) Then
                                    GroupMemberOfProp = Nothing
                                End If
                            Else
                                ' A failed bind is recorded with the path that was tried, using
                                ' the code and description the bind helper left in ErrorInfo.
                                Call AdHelper.SetErrorInfo(_errorSource,
                                                  _hostName,
                                                  _targetHost,
                                                  _reportName,
                                                  "Bind to: " & adsPath,
                                                  ErrorInfo(0),
                                                  ErrorInfo(1),
                                                  "Group",
                                                  GetReportName(_reportName))
                                ' A critical error code stops processing every remaining group;
                                ' the closing steps after the loop still run.
                                If AdHelper.IsCriticalErrorCode(ErrorInfo(0)) Then
                                    Exit While
                                Else
                                    ' For a non-critical failure ErrorInfo is cleared so the next
                                    ' bind and lookup start without a leftover error.
                                    If Not IsNothing(ErrorInfo) Then
                                        ErrorInfo = Nothing
                                    End If
                                End If
                            End If
                            ' MoveNext runs after both a successful bind and a non-critical
                            ' failure, so every row is visited once unless the loop is cancelled
                            ' or stopped.
                            GroupRecordSet.MoveNext()
                        End While
                    End If
                End If
                ' These closes cover the path where both databases opened; the checks after this
                ' block close whatever is still open on the paths where a later open failed.
                objReportRecordset.Close()
                If GroupRecordSet.state Then
                    GroupRecordSet.Close()
                End If
            End If
            adoReportConnection.Close()
            If adoEnumConnection.state Then
                adoEnumConnection.Close()
            End If
        End If

        ' Each close is guarded by its state so that an object already closed above, or never
        ' opened, is not closed a second time.
        If adoEnumConnection.state Then
            adoEnumConnection.Close()
        End If

        If GroupRecordSet.state Then
            GroupRecordSet.Close()
        End If

        If adoReportConnection.state Then
            adoReportConnection.Close()
        End If

        If objReportRecordset.state Then
            objReportRecordset.Close()
        End If

        If Not IsNothing(GroupMemberOfProp) Then
            GroupMemberOfProp = Nothing
        End If

        If Not IsNothing(ErrorInfo) Then
            ErrorInfo = Nothing
        End If

        If Not IsNothing(GroupObjectGUIDarr) Then
            GroupObjectGUIDarr = Nothing
        End If

        If Not IsNothing(GroupObjectSIDarr) Then
            GroupObjectSIDarr = Nothing
        End If

        ' Dropping the references lets the COM objects behind the connections, recordsets and
        ' bound group be released once this method returns.
        GroupObject = Nothing
        adoEnumConnection = Nothing
        GroupRecordSet = Nothing
        adoReportConnection = Nothing
        objReportRecordset = Nothing
        Exit Sub
ShowError:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetGroupMemberOfProp - Error")
        Resume Next
    End Sub

End Class
End Namespace
