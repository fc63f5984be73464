' Builds the organizational unit group membership report by reading enumerated directory rows from
' one data source and appending result rows to tblOUUsers in another. For each container row in
' tblADEnum matching _hostName and _className, it finds every user row whose distinguished name
' ends with that container's DN and binds each user through ADSI. It then writes one output row
' per memberOf value, or a single row when memberOf cannot be read. Progress and cancellation go
' through objProcessingDlg and _isCancelled, and _password supplies the credentials. Errors are
' handled inline under On Error Resume Next, so Err.Clear calls decide which failure each later
' Err.Number check sees.
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class OrganizationalUnit

#Region "Class Properties and Members"

#End Region

#Region "Class Subs and Functions"


    ''' <summary>
    ''' sDataSourceName opens the enumeration table, sConnection opens the output table, sDCName is
    ''' passed to the primary group lookup, and sUserName pairs with _password for every ADSI bind.
    ''' </summary>
    Private Sub ReportUserGroupMembership(ByRef sDataSourceName As String, ByRef sDCName As String, ByRef sConnection As String, ByRef sUserName As String)
        ' Every failing statement falls through to the next one, so the code tests Err.Number or a
        ' function's return value wherever a failure changes the result.
        On Error Resume Next

        Const ErrorTitle As String = "GetUserMemberOfProp - Error"

        Dim lGroupRID As Integer
        Dim adoConFileDS As Object
        Dim adoConSource As Object
        Dim objDirContainer As Object = Nothing
        Dim adoRsTemp As Object
        Dim adoRsUsers As Object
        Dim adoRsTempFDS As Object
        Dim objUser As Object = Nothing

        Dim sGroup As String
        Dim sPrimaryGroup As String
        Dim ObjectName As String
        Dim distinguishedName As String
        Dim PGroupName As String
        Dim sTemp As String
        Dim UserName As String

        Dim vntErrInfo As Object
        Dim vntMember As Object
        Dim vntMemberOf As Object = Nothing

        vntMember = Nothing
        vntErrInfo = Nothing
        adoConFileDS = Nothing
        adoRsTemp = Nothing
        adoConSource = Nothing
        adoRsUsers = Nothing
        adoRsTempFDS = Nothing

        ' The dialog text is set once, and the per-user text is updated inside the loop; enabling
        ' Cancel lets the DoEvents calls below raise _isCancelled.
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportTitle(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        'Open connection to the datasource
        If DirectoryUtilities.OpenConnection(adoConSource, sConnection) Then

            'Open the recordset
            If DirectoryUtilities.OpenRecordSet(adoRsUsers, "Select * from tblOUUsers where 1=2", adoConSource, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockOptimistic, DirectoryConstants.CursorLocation.adUseServer) Then

                'Open a Connection
                If DirectoryUtilities.OpenConnection(adoConFileDS, sDataSourceName) Then

                    'Open the recordset for the primary domain to enumerate from
                    If DirectoryUtilities.OpenRecordSet(adoRsTemp, "Select * from tblADEnum where [HostName] = " & DirectoryUtilities.Quotes(_hostName) & " And [ClassName] = " & DirectoryUtilities.Quotes(_className), adoConFileDS, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly, DirectoryConstants.CursorLocation.adUseServer) Then

                        'Loop through each object in the Domain
                        While (((Not _isCancelled) And (Not adoRsTemp.EOF)))

                            'Pump those messages
                            If DirectoryConstants.GetInputState() Then Application.DoEvents()

                            ' The container's DN becomes the suffix that selects its users in the
                            ' query built below.
                            distinguishedName = adoRsTemp!distinguishedName.Value

                            ' Bind the container so its "ou" attribute can be read for each user row.
                            objDirContainer = Nothing
                            ' The bind result is not checked; if it fails, objDirContainer stays
                            ' Nothing, later reads of "ou" raise ignored errors, and ObjectName
                            ' stays empty for that container's rows.
                            DirectoryUtilities.ADsOpenObject(adoRsTemp!adspath.Value, sUserName, _password, objDirContainer, vntErrInfo)
                            Err.Clear()

                            ' The leading % makes this a suffix match. For a container DN of
                            ' OU=Sales,DC=a,DC=b, it matches CN=Ann,OU=Sales,DC=a,DC=b and users
                            ' in nested OUs such as CN=Bo,OU=East,OU=Sales,DC=a,DC=b.
                            sTemp = "select * from [tblADEnum] where [ClassName] = " & DirectoryUtilities.Quotes("user") & " And [Hostname] = " & DirectoryUtilities.Quotes(_hostName) & " And [distinguishedName] like " & DirectoryUtilities.Quotes("%" & distinguishedName)

                            'Open the recordset of users
                            If DirectoryUtilities.OpenRecordSet(adoRsTempFDS, sTemp, adoConFileDS, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly, DirectoryConstants.CursorLocation.adUseServer) Then

                                ' Cancelling stops this user loop and also the container loop,
                                ' because both test _isCancelled.
                                While (((Not _isCancelled) And (Not adoRsTempFDS.EOF)))


                                    'Pump those messages
                                    If DirectoryConstants.GetInputState() Then Application.DoEvents()


                                    ' The container's "ou" attribute is reloaded into the cache
                                    ' before each user so the Get below reads current data.
                                    objDirContainer.GetInfoEx(New Object() {"ou"}, 0)
                                    Err.Clear()

                                    'Get users
                                    sGroup = adoRsTempFDS!adspath.Value
                                    ' sGroup holds the user's adspath; when the bind fails,
                                    ' vntErrInfo carries the error code and text used in the Else
                                    ' branch.
                                    If DirectoryUtilities.ADsOpenObject(sGroup, sUserName, _password, objUser, vntErrInfo) Then
                                        objProcessingDlg.SetReportItemDescription("Processing: " & adoRsTempFDS!Name.Value & " in " & adoRsTemp!Name.Value)
                                        Err.Clear()

                                        'Force a reload in order to obtain the latest group memberships from the DC
                                        objUser.GetInfoEx(New Object() {"cn", "memberOf", "primaryGroupID"}, 0)
                                        Err.Clear()

                                        ' It is reset before the Get because a failing Get skips
                                        ' the assignment, which would otherwise leave the previous
                                        ' user's value.
                                        ObjectName = String.Empty
                                        ObjectName = Trim(objDirContainer.Get("ou"))
                                        Err.Clear()

                                        UserName = String.Empty
                                        ' If cn is empty, the object's Name property is used
                                        ' instead.
                                        UserName = Trim(objUser.Get("cn"))
                                        If DirectoryUtilities.ISEmpty(UserName) Then
                                            Err.Clear()
                                            UserName = objUser.name
                                        End If
                                        Err.Clear()
                                        ' The Else branch never assigns this, so a user whose
                                        ' memberOf cannot be read gets an empty membership column.
                                        sPrimaryGroup = String.Empty

                                        ' GetEx raises an error when the attribute has no values
                                        ' or cannot be read, which sends control to the single-row
                                        ' Else branch.
                                        vntMemberOf = objUser.GetEx("memberOf")

                                        If (Err.Number = 0) Then

                                            ' One output row is written per group DN; a user in
                                            ' three groups yields three rows that share the same
                                            ' user, object and primary group values.
                                            For Each vntMember In vntMemberOf

                                                Err.Clear()
                                                sPrimaryGroup = vntMember
                                                ' The raw DN is replaced with the display name
                                                ' looked up on _hostName.
                                                sPrimaryGroup = DirectoryUtilities.GetDisplayNameofDN(_hostName, sUserName, _password, sPrimaryGroup)
                                                Err.Clear()

                                                PGroupName = String.Empty
                                                lGroupRID = 0
                                                ' primaryGroupID is a relative ID, and it is read
                                                ' again on every iteration; zeroing it first keeps a
                                                ' failed read from reusing an old value.
                                                lGroupRID = objUser.Get("primaryGroupID")
                                                If (Err.Number = 0) Then
                                                    ' The ID is resolved to a name against sDCName; on
                                                    ' failure, a fixed error text is stored in the
                                                    ' column instead.
                                                    PGroupName = DirectoryUtilities.LookupPrimaryGroupName(sDCName, lGroupRID)
                                                Else
                                                    'Unable to retrieve primary group
                                                    PGroupName = "Error: Unable to retrieve primary group."
                                                End If


                                                ' This clears any earlier error so the check after
                                                ' Update reflects only this row's write.
                                                Err.Clear()
                                                adoRsUsers.AddNew()
                                                adoRsUsers("DomainName") = _domainName
                                                adoRsUsers("HostName") = _hostName
                                                adoRsUsers("Object Name") = ObjectName
                                                adoRsUsers("User Name") = UserName
                                                adoRsUsers("User is member of") = sPrimaryGroup
                                                adoRsUsers("User Primary Group Name") = PGroupName
                                                adoRsUsers.Update()
                                                ' A failed Update is logged and the pending new row
                                                ' is cancelled so the next AddNew starts cleanly.
                                                If Err.Number Then
                                                    DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "OrganizationalUnit", GetReportTitle(_reportName))
                                                    adoRsUsers.CancelUpdate()
                                                End If
                                                Err.Clear()
                                            Next

                                        Else
                                            Err.Clear()
                                            ' In this branch the container row's Name replaces the
                                            ' "ou" value read earlier.
                                            ObjectName = adoRsTemp!Name.Value
                                            Err.Clear()

                                            PGroupName = String.Empty
                                            lGroupRID = 0
                                            lGroupRID = objUser.Get("primaryGroupID")
                                            If (Err.Number = 0) Then
                                                PGroupName = DirectoryUtilities.LookupPrimaryGroupName(sDCName, lGroupRID)
                                            Else
                                                'Unable to retrieve primary group
                                                PGroupName = "Error: Unable to retrieve primary group."
                                            End If


                                            ' This clears errors from the primary group lookup
                                            ' before the write is checked.
                                            Err.Clear()
                                            adoRsUsers.AddNew()
                                            adoRsUsers("DomainName") = _domainName
                                            adoRsUsers("HostName") = _hostName
                                            adoRsUsers("Object Name") = ObjectName
                                            adoRsUsers("User Name") = UserName
                                            adoRsUsers("User is Member Of") = sPrimaryGroup
                                            adoRsUsers("User Primary Group Name") = PGroupName
                                            adoRsUsers.Update()
                                            If Err.Number Then
                                                DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "OrganizationalUnit", GetReportTitle(_reportName))
                                                adoRsUsers.CancelUpdate()
                                            End If
                                            Err.Clear()
                                        End If

                                        ' Releasing the array keeps the next user from seeing this
                                        ' user's memberships.
                                        If Not IsNothing(vntMemberOf) Then
                                            vntMemberOf = Nothing
                                        End If

                                    Else
                                        ' A critical bind error leaves only the user loop; the
                                        ' container's user recordset is still closed, and the next
                                        ' container is processed.
                                        If DirectoryUtilities.IsCriticalErrorCode(vntErrInfo(0)) Then
                                            Exit While
                                        Else
                                            ' Non-critical bind failures are recorded with the
                                            ' user's adspath, and processing continues with the
                                            ' next user.
                                            DirectoryUtilities.SetErrorInfo(_componentName, _hostName, _hostName, _reportName, "Group Membership: " & sGroup, vntErrInfo(0), vntErrInfo(1), "OrganizationalUnit", GetReportTitle(_reportName))
                                        End If

                                        If Not IsNothing(vntErrInfo) Then
                                            vntErrInfo = Nothing
                                        End If

                                    End If

                                    ' The next user row is reached whether the bind succeeded or
                                    ' failed.
                                    adoRsTempFDS.MoveNext()
                                End While

                                ' Each container's user recordset is closed before the next
                                ' container opens a new one into the same variable.
                                DirectoryUtilities.CloseRecordset(adoRsTempFDS, True)
                            End If

                            adoRsTemp.MoveNext()

                        End While

                        'close this recordset
                        DirectoryUtilities.CloseRecordset(adoRsTemp, True)
                    End If

                    'close the filedsn connection
                    DirectoryUtilities.CloseConnection(adoConFileDS)
                End If

                'close the recordset
                DirectoryUtilities.CloseRecordset(adoRsUsers, True)
            End If

            'close the Datasource connection
            DirectoryUtilities.CloseConnection(adoConSource)
        End If


        ' This second pass releases any object still set, and errors from closing an object that
        ' is already closed are ignored under On Error Resume Next.
        If Not IsNothing(vntMemberOf) Then
            vntMemberOf = Nothing
        End If
        If Not (adoConSource Is Nothing) Then
            DirectoryUtilities.CloseConnection(adoConSource)
        End If
        If Not (adoRsUsers Is Nothing) Then
            DirectoryUtilities.CloseRecordset(adoRsUsers, True)
        End If
        If Not (adoConFileDS Is Nothing) Then
            DirectoryUtilities.CloseConnection(adoConFileDS)
        End If
        If Not (adoRsTemp Is Nothing) Then
            DirectoryUtilities.CloseRecordset(adoRsTemp, True)
        End If

        If Not IsNothing(vntErrInfo) Then
            vntErrInfo = Nothing
        End If

        objDirContainer = Nothing
        ' Exit Sub keeps normal completion from falling into the ProcError handler.
        Exit Sub

ProcError:
        ' When the handler runs, it shows the error, and Resume Next continues after the statement
        ' that failed.
        MsgBox(Err.Description, , ErrorTitle)

        Resume Next
    End Sub

#End Region


End Class
End Namespace
