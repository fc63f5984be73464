' Builds one account-options row per directory user and writes it to the collector Access table
' named by _tableName. ReadUserAccounts reads the user paths for the current host and class from
' tblADEnum in the source database and binds to each one with the supplied credentials. It reads
' identity and name attributes from that object, takes the flag columns from a second object
' returned by TryOpenUser, and gets the remaining columns from pwdLastSet, userAccountControl,
' HasEveryoneAndSelfAces and the expiration date. Every error is swallowed, so each read is
' preceded by Err.Clear and checked through Err.Number.
Imports ActiveDirectory

Namespace MelteRio
Partial Public Class User

#Region " Private Functions "

    ''' <summary>
    ''' The row is saved even when some reads fail; columns whose reads failed keep the default set
    ''' just before that read. Only a bind or TryOpenUser failure that IsCriticalErrorCode flags
    ''' stops the loop early.
    ''' </summary>
    Private Sub ReadUserAccounts(ByRef strSourceDBPath As String, ByRef strCollectorDBPath As String, ByRef strUserName As String)

        ' Execution continues past every failing statement, and a failed assignment leaves its
        ' target unchanged, which is why later code resets each variable before reading into it.
        On Error Resume Next

        Dim bytGUID() As Byte = Nothing
        Dim bytSID() As Byte = Nothing
        Dim strADSPath As String = Nothing
        Dim strName As String = Nothing
        Dim objCurDate As Date = Nothing
        Dim dblADSvalue As Double = Nothing
        Dim colError As Object = Nothing
        Dim objADObjectProp As Object = Nothing
        Dim objADObjectUPN As Object = Nothing
        Dim intUserFlags As Integer = Nothing
        Dim intUACValue As Integer = Nothing
        Dim lValuePasswordSetLow As Integer = Nothing
        Dim lValuePasswordSetHigh As Integer = Nothing
        Dim objPasswordSet As Object = Nothing
        Dim blPasswordLockout As String = Nothing
        Dim blResetPasswordLockout As String = Nothing
        Dim blPwdNeverExpire As String = Nothing
        Dim blEncExclude As String = Nothing
        Dim blActive As String = Nothing
        Dim blPwdChange As String = Nothing
        Dim acShort As String = Nothing
        Dim blSmartCard As String = Nothing
        Dim blCAD As String = Nothing
        Dim blCFD As String = Nothing
        Dim blCDPA As String = Nothing
        Dim blUF As String = Nothing
        Dim userPrincipalName As String = Nothing
        Dim samAccountName As String = Nothing
        Dim strAccount As String = Nothing
        Dim strCanonicalName As String = Nothing
        Dim strWinNTPath As String = Nothing

        Dim objADODBConnToSourceDB As Object = Nothing
        Dim objADODBConntoCollectorDB As Object = Nothing
        Dim objADRst As Object = Nothing
        Dim objADODBCollectorRst As Object = Nothing

        Dim strGUID As String = Nothing
        Dim strSID As String = Nothing

        Dim strLogonWorkstations As String = Nothing

        Dim strSQL As String = ""

        objADODBConnToSourceDB = Nothing
        objADRst = Nothing
        objADODBConntoCollectorDB = Nothing
        objADODBCollectorRst = Nothing

        ' Late-bound ADODB objects are used, so every member access below is resolved at run time
        ' and a missing member only raises a swallowed error.
        objADODBConnToSourceDB = CreateObject("ADODB.Connection")
        objADODBConntoCollectorDB = CreateObject("ADODB.Connection")

        ' The dialog is told which report and domain are being collected before any database is
        ' opened, and cancelling is enabled for the whole run.
        objProcessingDlg.SetReportDescription("Collecting '" & GetReportCategory(_reportName) & "' report for '" & _domainName & "'")
        objProcessingDlg.EnableCancelButton(True)

        'Open the collector MS Access database
        objADODBConntoCollectorDB.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strCollectorDBPath)

        ' A nonzero state means the connection opened; if Open failed it stays zero and the whole
        ' body is skipped, leading straight to cleanup.
        If objADODBConntoCollectorDB.state Then

            objADODBCollectorRst = CreateObject("ADODB.Recordset")

            ' The condition 1=2 matches no rows, so the recordset carries only the table's columns
            ' and is used solely as a target for AddNew.
            strSQL = "Select * from " & _tableName & " where 1=2"

            ' The collector recordset is opened for writing because rows are appended to it inside
            ' the loop.
            objADODBCollectorRst.Open(strSQL, objADODBConntoCollectorDB, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockPessimistic)

            If objADODBCollectorRst.state Then

                'Open source address DB
                objADODBConnToSourceDB.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & strSourceDBPath)

                If objADODBConnToSourceDB.state Then

                    objADRst = CreateObject("ADODB.Recordset")

                    ' Only enumeration rows for this target host and class are read, using a
                    ' forward-only read-only cursor, since the loop makes a single pass.
                    objADRst.Open("Select * from tblADEnum where [HostName] = " & DirectoryUtilities.Quotes(_targetHostName) & " And [ClassName] = " & DirectoryUtilities.Quotes(_className), objADODBConnToSourceDB, DirectoryConstants.CursorType.adOpenForwardOnly, DirectoryConstants.LockType.adLockReadOnly)

                    If objADRst.state Then

                        ' _stopRequested is checked before every row, so a stop takes effect
                        ' between users and never in the middle of one.
                        While Not _stopRequested And Not objADRst.EOF

                            ' DoEvents is called only when GetInputState reports pending input,
                            ' which keeps the dialog responsive without pumping messages on every
                            ' row.
                            If DirectoryConstants.GetInputState() <> 0 Then
                                Application.DoEvents()
                            End If

                            ' The adspath column gives the path that is bound with the caller's
                            ' user name and _password.
                            strADSPath = objADRst("adspath").Value

                            ' Clearing here keeps an error left over from the previous row from
                            ' being mistaken for a bind failure.
                            Err.Clear()

                            'Get an Active Directory object.

                            If DirectoryUtilities.ADsOpenObject(strADSPath, strUserName _
                            , _password, objADObjectProp, colError) Then

                                'concatenate the name of the user to the processing status dialog
                                objProcessingDlg.SetReportItemDescription("Processing: " & objADRst("Name").Value)

                                ' Loading all needed attributes in one GetInfoEx call fills the
                                ' property cache, so the Get calls below are served from it.
                                Err.Clear()

                                'Enumerate the properties of a specified user.

                                objADObjectProp.GetInfoEx(New Object() {"cn", "objectGUID", "objectSID", "canonicalName", "displayName", "userPrincipalName", "sAMAccountName", "PasswordExpired", "userWorkstations", "isAccountLocked", "userAccountControl", "accountExpires", "pwdLastSet"}, 0)

                                Err.Clear()

                                'Get name of user
                                strName = String.Empty
                                ' If cn cannot be read or is blank, the object's name property is
                                ' used instead.
                                strName = Trim(objADObjectProp.Get("cn"))

                                'try alternate attribute
                                If String.IsNullOrEmpty(strName) Then
                                    Err.Clear()
                                    strName = objADObjectProp.name

                                End If

                                Err.Clear()

                                strGUID = String.Empty

                                ' The GUID is converted only if the read raised no error;
                                ' otherwise strGUID stays empty and the column is written empty.
                                bytGUID = objADObjectProp.Get("objectGUID")

                                If Err.Number = 0 Then

                                    DirectoryUtilities.GetStringGUID(bytGUID, strGUID)

                                    If Not IsNothing(bytGUID) Then
                                        bytGUID = Nothing
                                    End If

                                End If

                                Err.Clear()

                                strSID = String.Empty

                                ' The SID follows the same pattern as the GUID: converted only
                                ' when the read succeeded, empty otherwise.
                                bytSID = objADObjectProp.Get("objectSID")

                                If Err.Number = 0 Then

                                    DirectoryUtilities.GetStringSID(bytSID, strSID)

                                    If Not IsNothing(bytSID) Then
                                        bytSID = Nothing
                                    End If

                                End If

                                Err.Clear()

                                strCanonicalName = String.Empty
                                ' If canonicalName cannot be read, the distinguishedName column
                                ' from the enumeration row is written in its place.
                                strCanonicalName = objADObjectProp.Get("canonicalName")

                                If Not Err.Number = 0 Then
                                    strCanonicalName = objADRst("distinguishedName").Value
                                End If

                                Err.Clear()

                                Dim displayName As String = String.Empty

                                ' Display name, UPN and sAMAccountName have no fallback, so a
                                ' failed read leaves each one empty.
                                displayName = Trim(objADObjectProp.Get("displayName"))

                                Err.Clear()

                                userPrincipalName = String.Empty

                                'Get the user UPN
                                userPrincipalName = Trim(objADObjectProp.Get("userPrincipalName"))

                                Err.Clear()

                                samAccountName = String.Empty

                                'Get the user account name
                                samAccountName = Trim(objADObjectProp.Get("sAMAccountName"))

                                Err.Clear()

                                strLogonWorkstations = String.Empty

                                'Get the list of workstations to which the user can log on
                                strLogonWorkstations = Trim(objADObjectProp.Get("userWorkstations"))

                                ' An error reading userWorkstations, for example when the
                                ' attribute is not set, is recorded as "All computers".
                                If Not (Err.Number = 0) Then
                                    strLogonWorkstations = "All computers"
                                End If

                                Err.Clear()

                                strAccount = String.Empty
                                ' The Account property value is copied and passed to TryOpenUser
                                ' together with the host name and sAMAccountName.
                                strAccount = Account

                                ' All flag strings are reset for every user, so a user whose flags
                                ' cannot be read gets empty columns and not values carried over
                                ' from the previous user.
                                blCAD = String.Empty
                                blResetPasswordLockout = String.Empty
                                blPwdNeverExpire = String.Empty
                                blEncExclude = String.Empty
                                blActive = String.Empty
                                blSmartCard = String.Empty
                                blCFD = String.Empty
                                blCDPA = String.Empty
                                blUF = String.Empty
                                blPasswordLockout = String.Empty

                                Err.Clear()

                                ' Flag columns come from userFlags on the object opened by
                                ' TryOpenUser, not from the bound directory object.
                                If TryOpenUser(_hostName, samAccountName, strAccount, objADObjectUPN, colError) Then

                                    objADObjectUPN.GetInfoEx(New Object() {"userFlags", "PasswordExpired"}, 0)

                                    Err.Clear()

                                    intUACValue = objADObjectUPN.Get("userFlags")

                                    Err.Clear()

                                    ' Each flag is one bit tested with And. For example, a
                                    ' userFlags value of 65538 (65536 + 2) gives "True" for
                                    ' password never expires and for disabled, and "False" for
                                    ' every other tested bit.
                                    If (intUACValue And 16) = 16 Then
                                        blCAD = "True" 'Is account locked out
                                    Else
                                        blCAD = "False" 'Is account locked out
                                    End If

                                    Err.Clear()

                                    If (intUACValue And 65536) = 65536 Then
                                        blPwdNeverExpire = "True" 'Password never expires

                                    Else
                                        blPwdNeverExpire = "False" 'Password never expires

                                    End If

                                    Err.Clear()

                                    If (intUACValue And 128) = 128 Then
                                        blEncExclude = "True" 'Store password using reversible encryption

                                    Else
                                        blEncExclude = "False" 'Store password using reversible encryption
                                    End If

                                    Err.Clear()

                                    If (intUACValue And 2) = 2 Then
                                        blActive = "True" 'Is user account disabled

                                    Else
                                        blActive = "False" 'Is user account disabled

                                    End If

                                    Err.Clear()

                                    If (intUACValue And 262144) = 262144 Then
                                        blSmartCard = "True" 'Smart card required

                                    Else
                                        blSmartCard = "False" 'Smart card required

                                    End If

                                    Err.Clear()

                                    If (intUACValue And 524288) = 524288 Then
                                        blCFD = "True" 'Trusted for delegation

                                    Else
                                        blCFD = "False" 'Trusted for delegation

                                    End If

                                    Err.Clear()

                                    If (intUACValue And 1048576) = 1048576 Then
                                        blCDPA = "True" 'Account is sensitive and cannot be delegated

                                    Else
                                        blCDPA = "False" 'Account is sensitive and cannot be delegated

                                    End If

                                    Err.Clear()

                                    If (intUACValue And 2097152) = 2097152 Then
                                        blUF = "True" 'Use DES encryption

                                    Else
                                        blUF = "False" 'Use DES encryption

                                    End If

                                    Err.Clear()

                                    If (intUACValue And 4194304) = 4194304 Then
                                        blPasswordLockout = "True" 'Kerberos pre-authentication

                                    Else
                                        blPasswordLockout = "False" 'Kerberos pre-authentication

                                    End If

                                Else

                                    ' This path is built only to identify the user in the log
                                    ' entry below.
                                    strWinNTPath = "WinNT://" & _hostName & "/" & samAccountName & ",user"

                                    ' The first two entries of colError are passed as the error
                                    ' details, and the row is still written with empty flag
                                    ' columns.
                                    DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Account options: " & strADSPath, colError(0), colError(1), "User", GetReportCategory(_reportName))

                                    DirectoryUtilities.WriteToLog(0, strWinNTPath, "User", "GetUserAccountProp")

                                    ' A critical code ends the whole loop, so later users are not
                                    ' processed; otherwise colError is released and processing
                                    ' continues with this user.
                                    If DirectoryUtilities.IsCriticalErrorCode(colError(0)) Then
                                        Exit While
                                    Else
                                        If Not IsNothing(colError) Then
                                            colError = Nothing
                                        End If
                                    End If

                                End If

                                Err.Clear()

                                blResetPasswordLockout = String.Empty
                                objPasswordSet = Nothing
                                intUserFlags = 0

                                ' userAccountControl from the bound object is read here only to
                                ' decide whether the must-change-password column is "True".
                                objPasswordSet = objADObjectProp.Get("PwdLastSet")
                                intUserFlags = objADObjectProp.Get("UserAccountControl")

                                ' pwdLastSet is a large integer read as two signed 32-bit halves.
                                lValuePasswordSetHigh = objPasswordSet.HighPart
                                lValuePasswordSetLow = objPasswordSet.LowPart

                                ' A negative low half means its top bit is set. Adding one to the
                                ' high half makes high * 2^32 + low equal the unsigned 64-bit
                                ' value: high 0 and low -1 become 1 * 4294967296 - 1 = 4294967295.
                                If lValuePasswordSetLow < 0 Then
                                    lValuePasswordSetHigh = lValuePasswordSetHigh + 1
                                End If

                                dblADSvalue = Math.Abs(lValuePasswordSetHigh * 2 ^ 32 + lValuePasswordSetLow)

                                ' The value is "True" only when pwdLastSet is zero and the 65536
                                ' never-expires bit of userAccountControl is clear. Any nonzero
                                ' pwdLastSet gives "False".
                                If dblADSvalue = 0 Then
                                    If (intUserFlags And 65536) <> 65536 Then
                                        blResetPasswordLockout = "True" 'must change password
                                    Else
                                        blResetPasswordLockout = "False" 'must change password
                                    End If
                                Else
                                    blResetPasswordLockout = "False" 'must change password
                                End If

                                Err.Clear()

                                blPwdChange = String.Empty

                                ' The result of the ACE check is written as the "User cannot
                                ' change password" column.
                                blPwdChange = HasEveryoneAndSelfAces(objADObjectProp)

                                Err.Clear()

                                ' The 1601 default remains if reading the expiration date fails,
                                ' so a failed read counts as never expiring.
                                objCurDate = New Date(1601, 1, 1)

                                objCurDate = objADObjectProp.AccountExpirationDate

                                acShort = String.Empty

                                ' The listed error code, or a date in year 1970 or 1601, is
                                ' treated as no expiration. Any other readable date marks the
                                ' account as expiring.
                                If Err.Number = -2147467259 Or Year(objCurDate) = "1970" Or Year(objCurDate) = "1601" Then
                                    acShort = "False" 'Account never expires
                                Else
                                    acShort = "True" 'Account expires
                                End If

                                Err.Clear()

                                ' Err was cleared just before AddNew, so the check after Update
                                ' covers every step from AddNew through Update.
                                objADODBCollectorRst.AddNew()

                                objADODBCollectorRst("DomainName").Value = _domainName

                                objADODBCollectorRst("HostName").Value = _hostName

                                objADODBCollectorRst("Object Name").Value = strName

                                objADODBCollectorRst("Object GUID") = strGUID

                                objADODBCollectorRst("Object SID") = strSID

                                objADODBCollectorRst("Fully qualified domain name of object") = strCanonicalName

                                objADODBCollectorRst("Display Name").Value = displayName

                                objADODBCollectorRst("User logon name").Value = userPrincipalName
                                objADODBCollectorRst("User logon name (pre-Windows 2000)").Value = samAccountName
                                ' Logon hours are not read from the directory; the column is
                                ' written as Nothing for every user.
                                objADODBCollectorRst("Logon Hours").Value = Nothing
                                objADODBCollectorRst("Log On To").Value = strLogonWorkstations
                                objADODBCollectorRst("Account is locked out").Value = blCAD
                                objADODBCollectorRst("User must change password at next logon").Value = blResetPasswordLockout
                                objADODBCollectorRst("User cannot change password").Value = blPwdChange
                                objADODBCollectorRst("Password never expires").Value = blPwdNeverExpire
                                objADODBCollectorRst("Store password using reversible encryption").Value = blEncExclude
                                objADODBCollectorRst("Account is disabled").Value = blActive
                                objADODBCollectorRst("Smart card is required for interactive logon").Value = blSmartCard
                                objADODBCollectorRst("Account is trusted for delegation").Value = blCFD
                                objADODBCollectorRst("Account is sensitive and cannot be delegated").Value = blCDPA
                                objADODBCollectorRst("Use DES encryption types for this account").Value = blUF
                                objADODBCollectorRst("Do not require Kerberos preauthentication").Value = blPasswordLockout
                                objADODBCollectorRst("Account expires").Value = acShort

                                ' The expiration date is stored only for expiring accounts, so the
                                ' column is left unset otherwise.
                                If acShort = "True" Then
                                    objADODBCollectorRst("Account expiration date").Value = objCurDate
                                End If

                                objADODBCollectorRst.Update()

                                ' When the new row fails to save, the error is logged and the
                                ' pending edit is cancelled, so the next AddNew starts from a
                                ' clean row.
                                If Err.Number Then
                                    DirectoryUtilities.WriteToLog(Err.Number, Err.Description, "User", GetReportCategory(_reportName))
                                    objADODBCollectorRst.CancelUpdate()
                                End If

                                Err.Clear()

                            Else

                                ' A failed bind writes no row for this user; only the error
                                ' details are recorded before the critical-code check.
                                DirectoryUtilities.SetErrorInfo(_errorSource, _hostName, _hostName, _reportName, "Bind to: " & strADSPath, colError(0), colError(1), "User", GetReportCategory(_reportName))

                                If DirectoryUtilities.IsCriticalErrorCode(colError(0)) Then
                                    Exit While
                                Else
                                    If Not IsNothing(colError) Then
                                        colError = Nothing
                                    End If
                                End If

                            End If

                            ' The cursor advances after both successful and failed binds unless
                            ' Exit While was taken.
                            objADRst.MoveNext()

                        End While

                    End If

                End If

            End If

        End If

        ' Each object is closed only if its state shows it open, so cleanup also works after an
        ' early exit or a failed Open.
        If objADODBConnToSourceDB.state Then
            objADODBConnToSourceDB.Close()
        End If

        If objADRst.state Then
            objADRst.Close()
        End If

        If objADODBConntoCollectorDB.state Then
            objADODBConntoCollectorDB.Close()
        End If

        If objADODBCollectorRst.state Then
            objADODBCollectorRst.Close()
        End If

        ' The byte arrays and error collection are released in case the last row left them set.
        If Not IsNothing(bytGUID) Then
            bytGUID = Nothing
        End If

        If Not IsNothing(bytSID) Then
            bytSID = Nothing
        End If

        If Not IsNothing(colError) Then
            colError = Nothing
        End If

        ' All COM references are dropped so the connections and directory objects can be released.
        objADObjectProp = Nothing
        objADObjectUPN = Nothing
        objADODBConnToSourceDB = Nothing
        objADRst = Nothing
        objADODBConntoCollectorDB = Nothing
        objADODBCollectorRst = Nothing

        ' Leaving here keeps execution from falling into the handler code below.
        Exit Sub


ErrHandler:

        MsgBox(Err.Description, vbOKOnly, "GetUserAddressProp - Error")
        Resume Next

    End Sub

#End Region

End Class
End Namespace
