' Exports the group memberships of directory accounts into a report table. Account rows for the
' current target host and class are read from tblADEnum in one Jet database, each account is bound
' through ADSI, and rows are added to the table named by _tableName in a second Jet database. Each
' row carries the account's name, GUID, SID and canonical name; the group's display name, GUID,
' SID and FQDN; and the name found for the account's primaryGroupID through a third data source.
' Errors are detected by testing Err.Number after each call. The loop ends at the last source row,
' when _stopRequested is set, or when a bind fails with a code the helper treats as critical.
#Region "Imports statements"

Imports System.Threading.Thread
Imports System.DirectoryServices
Imports System.Array


Imports EVRENOManager60

#End Region

Namespace MelteRio

Partial Public Class User

    'class property variables

    ''' <summary>
    ''' Writes one row per group in an account's memberOf and one row with empty membership fields
    ''' when memberOf cannot be read. strUserName is passed as the bind user name, and the string
    ''' arguments are read but never reassigned.
    ''' </summary>
    Private Sub ExportUserMemberships(ByRef strConnectionString As String, ByRef strPrimaryGrpConnectionString As String, _
                                    ByRef strReportConnectionString As String, ByRef strUserName As String)

        ' Every runtime error from here on moves on to the next statement and leaves its code in
        ' Err. The method tests Err.Number right after each read it cares about and calls
        ' Err.Clear before the next one, so an earlier code is never taken for a new failure.
        On Error Resume Next

        'local variables
        Dim objConnection As Object              'ADO Connection object
        ' Connection to the Jet database that holds the report table; rows are written only
        ' through objRecordset on this connection.
        Dim objReportConnection As Object
        Dim objRecordset As Object               'Adodb recordset for table to save data to
        Dim objRs As Object                      'Adodb.recordset used for retrieving data from target domain
        Dim strAdsPath As String
        Dim strName As String
        Dim strGUID As String
        Dim strSID As String
        Dim strFQDN As String
        Dim strMemberOf As String
        Dim strDisplayName As String            'string which will contain a name from a series of names returned from GetEx operation
        Dim strParentGroupGUID As String
        Dim strParentGroupSID As String
        Dim strParentGroupFQDN As String
        Dim strPrimaryGrpName As String
        ' Error information filled in by the helper calls: element 0 is passed to the logging
        ' helpers as the code and element 1 as the description.
        Dim objError As Object
        ' Receives the directory object bound by ADsOpenObject; every attribute read in the loop
        ' goes through it.
        Dim objErrObject As Object
        ' Holds the array returned by GetEx for memberOf; For Each walks it one group DN at a
        ' time.
        Dim sArray As Object
        Dim vElement As Object
        ' Numeric primaryGroupID of the account, turned into a name by LookupPrimaryGroupName.
        Dim lngPrimaryGrpID As Integer
        Dim bteGroupGUID() As Byte
        Dim bteGroupSID() As Byte
        ' Output slots of GetObjectAttributesEx that this method receives but does not write to
        ' the report.
        Dim strBaseRetVal As String
        Dim strLevelRetVal As String
        Dim lPropertyCount As Integer
        Dim strSQL As String

        sArray = Nothing
        objError = Nothing
        objConnection = Nothing
        objRs = Nothing
        objReportConnection = Nothing
        objRecordset = Nothing

        'create objects
        objConnection = CreateObject("ADODB.Connection")
        objReportConnection = CreateObject("ADODB.Connection")

        ' Sets the report category and domain in the progress dialog once; the per-account line is
        ' set inside the loop.
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportCategory(_reportName) & "' report for '" & _domainName & "'")
        ' Cancel is enabled so the user can stop the run; the loop tests _stopRequested before
        ' each account.
        objProcessingDlg.EnableCancelButton(True)

        'open database connection for results
        objReportConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strReportConnectionString)
        'verify that the connection is open
        If CBool(objReportConnection.state) = True Then

            'open recordset and insert data
            objRecordset = CreateObject("ADODB.Recordset")
            ' The condition 1=2 matches no rows, so the recordset opens empty but with the report
            ' table's columns, ready for AddNew.
            strSQL = "Select * from " & _tableName & " where 1=2"
            ' The pessimistic lock makes the recordset updatable; with a read-only lock the AddNew
            ' and Update calls below would fail.
            objRecordset.Open(strSQL, objReportConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockPessimistic)

            'verify that recordset is open
            If CBool(objRecordset.state) = True Then

                ' The source database is opened only after the report recordset is ready, so
                ' nothing is read when there is nowhere to write it.
                objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strConnectionString)

                If CBool(objConnection.state) = True Then
                    'connection to object is open

                    'create objects
                    objRs = CreateObject("ADODB.Recordset")

                    ' Selects the enumerated rows for this target host and class, with each value
                    ' wrapped by Quotes for the SQL text. A forward-only, read-only cursor is
                    ' enough because rows are only read once, in order.
                    objRs.Open("Select * from tblADEnum where [HostName] = " & ActiveDirectory.AdHelper.Quotes(_targetHostName) & " And [ClassName] = " & ActiveDirectory.AdHelper.Quotes(_className), objConnection, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)

                    'verify that recordset is open
                    If CBool(objRs.state) = True Then
                        '------------------------------------------------
                        'process through user accounts
                        '------------------------------------------------

                        Do While Not _stopRequested And Not objRs.EOF
                            ' Messages are pumped only when input is waiting, so a Cancel click
                            ' can be handled without calling DoEvents on every row.
                            If ActiveDirectory.AdsConstants.GetInputState() <> 0 Then
                                'check if cancel button clicked
                                System.Windows.Forms.Application.DoEvents()
                            End If
                            ' The adspath column of the source row is the path the bind uses, with
                            ' strUserName and _password; the Err.Clear that follows keeps any
                            ' error from reading the row out of the bind result.
                            strAdsPath = objRs("adspath").Value
                            'clear err object
                            Err.Clear()

                            'bind to object
                            If ActiveDirectory.AdHelper.ADsOpenObject(strAdsPath, strUserName, _password, objErrObject, objError) = True Then

                                'update status bar
                                objProcessingDlg.SetReportItemDescription("Processing: " & objRs("Name").Value)

                                'clear err object
                                Err.Clear()

                                'retrieve adspath information
                                objErrObject.GetInfoEx(New Object() {"cn", "objectGUID", "objectSID", "canonicalName", "memberOf", "primaryGroupID"}, 0)

                                'clear err object
                                Err.Clear()

                                'retrieve information

                                'retrieve object name
                                strName = String.Empty
                                ' GetInfoEx has just loaded cn, objectGUID, objectSID,
                                ' canonicalName, memberOf and primaryGroupID into the property
                                ' cache in one request, so the Get and GetEx calls below read from
                                ' that cache.
                                strName = Trim(objErrObject.Get("cn"))

                                'check to make sure strName is not empty
                                If ActiveDirectory.AdHelper.ISEmpty(strName) = True Then
                                    ' Clears the error from a failed cn read before the ADSI Name
                                    ' property is used as the fallback object name.
                                    Err.Clear()
                                    strName = objErrObject.name
                                End If

                                'clear err object
                                Err.Clear()

                                'retrieve GUID information
                                strGUID = String.Empty
                                ' objectGUID comes back as a byte array. It is turned into text
                                ' only when the read raised no error; otherwise strGUID stays
                                ' empty in the row.
                                bteGroupGUID = objErrObject.Get("objectGUID")
                                If Err.Number = 0 Then

                                    'We got the binary GUID
                                    'Convert it into a string.
                                    ActiveDirectory.AdHelper.GetStringGUID(bteGroupGUID, strGUID)

                                    'clean up
                                    If Not (IsNothing(bteGroupGUID)) Then
                                        bteGroupGUID = Nothing
                                    End If
                                End If

                                'clear err object
                                Err.Clear()

                                'retrieve SID information
                                strSID = String.Empty
                                ' Same pattern as the GUID: the SID bytes are converted only on a
                                ' clean read, otherwise the Object SID column is written empty.
                                bteGroupSID = objErrObject.Get("objectSID")
                                If Err.Number = 0 Then

                                    'We got the binary SID.
                                    'Convert it into a string.
                                    ActiveDirectory.AdHelper.GetStringSID(bteGroupSID, strSID)

                                    'clean up
                                    If Not (IsNothing(bteGroupSID)) Then
                                        bteGroupSID = Nothing
                                    End If
                                End If

                                'clear err object
                                Err.Clear()

                                'retrieve FQDN information
                                strFQDN = String.Empty
                                ' When canonicalName cannot be read, the distinguishedName column
                                ' of the source row is used instead, so this column can hold
                                ' either form.
                                strFQDN = objErrObject.Get("canonicalName")
                                If Err.Number <> 0 Then
                                    strFQDN = objRs("distinguishedName").Value
                                End If

                                'clear err object
                                Err.Clear()

                                'initialize variables
                                strMemberOf = String.Empty
                                ' These start empty so that the single row written when memberOf
                                ' cannot be read has blank membership fields.
                                strDisplayName = String.Empty
                                strParentGroupGUID = String.Empty
                                strParentGroupSID = String.Empty
                                strParentGroupFQDN = String.Empty

                                'retrieve membership information
                                sArray = objErrObject.GetEx("memberOf")


                                ' GetEx raises an error when memberOf cannot be read, for example
                                ' when it holds no values. The Else branch then writes exactly one
                                ' row for the account instead of one per group.
                                If Err.Number = 0 Then

                                    'success
                                    'enumerate through members
                                    For Each vElement In sArray

                                        'clear err object
                                        Err.Clear()

                                        ' Reset for each group so that a failed
                                        ' GetObjectAttributesEx leaves these columns empty instead
                                        ' of repeating the previous group's values.
                                        strParentGroupGUID = String.Empty
                                        strParentGroupSID = String.Empty
                                        strParentGroupFQDN = String.Empty

                                        'write out property value
                                        strMemberOf = CStr(vElement)

                                        'retrieve the display name
                                        strDisplayName = ActiveDirectory.AdHelper.GetDisplayNameofDN(_hostName, strUserName, _password, strMemberOf)

                                        'retrieve parent group GUID, SID, and FQDN information
                                        If Not (ActiveDirectory.AdHelper.GetObjectAttributesEx(strMemberOf, _hostName, UserName, _password _
                                                               , strBaseRetVal, strLevelRetVal, strParentGroupGUID, strParentGroupSID, strParentGroupFQDN, lPropertyCount, objError, "", "", "")) Then
                                            ' A failed lookup is logged and the row is still
                                            ' written with the group fields empty; objError is
                                            ' cleared so the next group does not log the same
                                            ' failure again.
                                            If Not (IsNothing(objError)) Then
                                                ActiveDirectory.AdHelper.WriteToLog(objError(0), objError(1), "User", "GetObjectAttributesEx call - GetUserMemberOfProp")
                                                objError = Nothing
                                            End If
                                        End If

                                        'clear err object
                                        Err.Clear()

                                        'retrieve group category
                                        strPrimaryGrpName = String.Empty
                                        'retrieve gid
                                        lngPrimaryGrpID = 0

                                        ' primaryGroupID belongs to the account, not to the group
                                        ' being processed. It is read and looked up again for
                                        ' every group, and each row for one account carries the
                                        ' same primary group name.
                                        lngPrimaryGrpID = objErrObject.Get("primaryGroupID")
                                        'check for error
                                        If Err.Number = 0 Then
                                            ' Translates the numeric ID through the data source
                                            ' given by strPrimaryGrpConnectionString.
                                            strPrimaryGrpName = ActiveDirectory.AdHelper.LookupPrimaryGroupName(strPrimaryGrpConnectionString, lngPrimaryGrpID)
                                        Else
                                            ' On a failed read this text is written into the
                                            ' Primary Group Name column in place of a name.
                                            strPrimaryGrpName = "Error: Unable to retrieve primary group."
                                        End If

                                        'clear Err object
                                        Err.Clear()

                                        'write data out to recordset

                                        objRecordset.AddNew()
                                        ' Account values repeat on every row; only Member Of and
                                        ' the three Membership group columns change per group.
                                        ' Member Of receives the display name found for the DN,
                                        ' not the DN itself.
                                        objRecordset("DomainName") = _domainName
                                        objRecordset("HostName") = _hostName
                                        objRecordset("TargetHostName") = _targetHostName
                                        objRecordset("Object Name") = strName
                                        objRecordset("Object GUID") = strGUID
                                        objRecordset("Object SID") = strSID
                                        objRecordset("Fully qualified domain name of object") = strFQDN
                                        objRecordset("Member Of") = strDisplayName
                                        objRecordset("Primary Group Name") = strPrimaryGrpName
                                        objRecordset("Membership group GUID") = strParentGroupGUID
                                        objRecordset("Membership group SID") = strParentGroupSID
                                        objRecordset("Membership group FQDN") = strParentGroupFQDN

                                        ' Err was cleared just before AddNew, so a nonzero code in
                                        ' the check below comes from a field assignment or from
                                        ' this Update.
                                        objRecordset.Update()

                                        If Err.Number <> 0 Then
                                            'hit an error
                                            ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "User", GetReportCategory(_reportName))
                                            ' Discards the failed pending row so the next AddNew
                                            ' starts from a clean state.
                                            objRecordset.CancelUpdate()
                                        End If

                                        'clear err object
                                        Err.Clear()

                                    Next

                                Else

                                    'something happened while trying to retrieve the member of proprety
                                    'clear Err object
                                    Err.Clear()

                                    strMemberOf = String.Empty
                                    strDisplayName = String.Empty
                                    strParentGroupGUID = String.Empty
                                    strParentGroupSID = String.Empty
                                    strParentGroupFQDN = String.Empty

                                    'retrieve group category
                                    strPrimaryGrpName = String.Empty
                                    'retrieve gid
                                    lngPrimaryGrpID = 0

                                    ' Same primary group lookup as in the loop, so an account
                                    ' whose memberOf cannot be read still gets its primary group
                                    ' in its single row.
                                    lngPrimaryGrpID = objErrObject.Get("primaryGroupID")
                                    'check for error
                                    If Err.Number = 0 Then
                                        strPrimaryGrpName = ActiveDirectory.AdHelper.LookupPrimaryGroupName(strPrimaryGrpConnectionString, lngPrimaryGrpID)
                                    Else
                                        strPrimaryGrpName = "Error: Unable to retrieve primary group."
                                    End If

                                    'clear Err object
                                    Err.Clear()

                                    'write data out to recordset

                                    objRecordset.AddNew()

                                    ' The membership columns written here are the empty strings
                                    ' set above, which marks the account's single row.
                                    objRecordset("DomainName") = _domainName
                                    objRecordset("HostName") = _hostName
                                    objRecordset("TargetHostName") = _targetHostName
                                    objRecordset("Object Name") = strName
                                    objRecordset("Object GUID") = strGUID
                                    objRecordset("Object SID") = strSID
                                    objRecordset("Fully qualified domain name of object") = strFQDN
                                    objRecordset("Member Of") = strDisplayName
                                    objRecordset("Primary Group Name") = strPrimaryGrpName
                                    objRecordset("Membership group GUID") = strParentGroupGUID
                                    objRecordset("Membership group SID") = strParentGroupSID
                                    objRecordset("Membership group FQDN") = strParentGroupFQDN

                                    objRecordset.Update()
                                    If Err.Number <> 0 Then
                                        'hit an error
                                        ActiveDirectory.AdHelper.WriteToLog(Err.Number, Err.Description, "User", GetReportCategory(_reportName))
                                        ' Drops the pending row after a failed Update so the
                                        ' report recordset stays usable for the next account.
                                        objRecordset.CancelUpdate()
                                    End If

                                    'clear err object
                                    Err.Clear()


                                End If

                                ' Releases the memberOf array before the next account is
                                ' processed.
                                If Not (IsNothing(sArray)) Then
                                    sArray = Nothing
                                End If
                            Else
                                ' Records the failed bind with the path, plus the code and
                                ' description that ADsOpenObject placed in objError.
                                ActiveDirectory.AdHelper.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strAdsPath, objError(0), objError(1), "User", GetReportCategory(_reportName))
                                ' A critical code ends the whole export. Any other bind failure
                                ' skips only this account, and the loop goes on to the next row.
                                If ActiveDirectory.AdHelper.IsCriticalErrorCode(objError(0)) Then
                                    Exit Do
                                End If
                                If Not (IsNothing(objError)) Then
                                    objError = Nothing
                                End If
                            End If
                            ' Reached after a processed account and after a non-critical bind
                            ' failure alike, so neither case repeats the same row.
                            objRs.MoveNext()
                        Loop

                    End If

                End If

                ' Objects are closed inside the branches that opened them; the closes after the
                ' outer If handle the paths where an inner open failed.
                objRecordset.Close()

                If CBool(objRs.state) = True Then
                    objRs.Close()
                End If

            End If

            ' The report connection is closed after its recordset, and the source connection only
            ' if it actually opened.
            objReportConnection.Close()

            If CBool(objConnection.state) = True Then
                objConnection.Close()
            End If

        End If

        If Not (IsNothing(sArray)) Then
            sArray = Nothing
        End If

        If Not (IsNothing(objError)) Then
            objError = Nothing
        End If

        ' Second round of closes for objects left open on an early path. A closed ADO object
        ' reports state 0, which CBool turns into False, so objects closed above are skipped.
        If CBool(objConnection.state) = True Then
            objConnection.Close()
        End If

        If CBool(objRs.state) = True Then
            objRs.Close()
        End If

        If CBool(objReportConnection.state) = True Then
            objReportConnection.Close()
        End If

        If CBool(objRecordset.state) = True Then
            objRecordset.Close()
        End If

        'clean up
        If Not (IsNothing(bteGroupGUID)) Then
            bteGroupGUID = Nothing
        End If

        If Not (IsNothing(bteGroupSID)) Then
            bteGroupSID = Nothing
        End If

        ' Dropping every reference releases the COM objects created above before the method
        ' returns.
        objErrObject = Nothing
        objConnection = Nothing
        objRs = Nothing
        objReportConnection = Nothing
        objRecordset = Nothing
        Exit Sub

ErrHandler:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "GetUserMemberOfProp - Error")
        Resume Next
    End Sub
End Class

End Namespace
